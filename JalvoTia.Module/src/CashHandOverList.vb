''' <summary>
''' Builds an instance whose constructor does nothing but call InitializeComponent.
''' </summary>
Public Class CashHandOverList
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
