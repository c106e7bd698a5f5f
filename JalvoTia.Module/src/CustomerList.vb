''' <summary>
''' Every customer with mobile number, address and final balance.
''' </summary>
Public Class CustomerList
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
