''' <summary>
''' Barcode label: product name, Code128 barcode of BarCodeID, product code and sell rate. PrintBarcode
''' replaces DataSource with a BindingList(Of ProductLabel); each row is one template.
''' </summary>
Public Class ProductBarcode
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
