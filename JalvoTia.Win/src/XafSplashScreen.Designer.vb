<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class XafSplashScreen
    Inherits DevExpress.XtraSplashScreen.SplashScreen

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.labelCaption = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        Me.labelCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.labelCaption.Text = "JalvoTia is starting..."
        Me.labelCaption.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ClientSize = New System.Drawing.Size(360, 120)
        Me.Controls.Add(Me.labelCaption)
        Me.Name = "XafSplashScreen"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents labelCaption As System.Windows.Forms.Label
End Class
