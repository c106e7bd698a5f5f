''' <summary>
''' Barcode labels two across: each ProductLabel row prints its label twice side by side (product
''' name, Code128 barcode of BarCodeID, product code, sell rate).
''' </summary>
Public Class ProductBarcode2
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
