''' <summary>
''' Its constructor runs InitializeComponent and performs no other setup of its own.
''' </summary>
Public Class SaleReturnSmall
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
