''' <summary>
''' Account ledger statement. PrintLedgerTransactionController replaces DataSource with a
''' BindingList(Of LedgerTransaction); every row carries the same PreviousBalance (the opening
''' balance) and Balance holds the row's own effect, so the running balance is the opening
''' balance plus a running report sum of Balance. Rows print in list order.
''' </summary>
Public Class LedgerTransactionReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
