''' <summary>
''' Sell invoice: memo, customer and date, the SellRecords lines (product, quantity, rate, total),
''' then the invoice's discount, VAT, net total, paid and due. WinPrintInvoiceViewController narrows
''' the data source to one invoice through ISupportCriteria (Oid=?).
''' </summary>
Public Class Invoice
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
