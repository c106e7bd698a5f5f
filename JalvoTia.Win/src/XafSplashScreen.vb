Imports DevExpress.XtraSplashScreen

''' <summary>
''' The splash form shown while the application starts.
''' </summary>
Partial Public Class XafSplashScreen
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
