''' <summary>
''' Sale lines from StartDate to EndDate (whole days): category, product, quantity and total, with
''' the total summed.
''' </summary>
Public Class CategoryWiseSales
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
