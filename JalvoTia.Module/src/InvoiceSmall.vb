''' <summary>
''' Invoice for a roll printer (the seeded InvoiceDisplayName "Small Invoice"): same content as
''' Invoice; WinPrintInvoiceViewController narrows the data source to one invoice (Oid=?).
''' </summary>
Public Class InvoiceSmall
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
