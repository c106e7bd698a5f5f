''' <summary>
''' Purchase memo: memo, dealer and date, the BuyRecords lines (product, quantity, rate, total), then
''' the memo's discount, total and paid.
''' </summary>
Public Class PurchaseOrder
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
