''' <summary>
''' Ledger of a customer (CustomerController previews it with [Oid] = the customer): name, mobile
''' and final balance, then the transactions with debit (Due) and credit (Deposit) summed.
''' </summary>
Public Class CustomerLedgerHistory
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
