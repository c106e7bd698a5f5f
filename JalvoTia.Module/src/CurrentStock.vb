''' <summary>
''' Stock of every product: name, quantity in stock, sell rate and stock value (LPR x InStock), with
''' the stock value summed in the report footer.
''' </summary>
Public Class CurrentStock
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
