''' <summary>
''' Customer return memo (full page): memo, customer, date, the ProductReturnLines (product, quantity,
''' rate, total), then the return's discount, total and refund.
''' </summary>
Public Class SaleReturnReport
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
