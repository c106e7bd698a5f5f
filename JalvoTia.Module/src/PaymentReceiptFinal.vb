''' <summary>
''' Money receipt of a transaction (WinPrintReceiptViewController narrows the data source to it
''' through ISupportCriteria, Oid=?): number, party, date, summary and amounts, then the payment
''' lines (ledger, received, paid).
''' </summary>
Public Class PaymentReceiptFinal
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
