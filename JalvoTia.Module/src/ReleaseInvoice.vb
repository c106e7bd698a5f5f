''' <summary>
''' Release statement of a customer: name, mobile, address, total debit, total credit and the
''' final balance.
''' </summary>
Public Class ReleaseInvoice
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
