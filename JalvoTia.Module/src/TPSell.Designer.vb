<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TPSell
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ApplyTPRate = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'ApplyTPRate
        '
        Me.ApplyTPRate.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ApplyTPRate.Caption = "Apply TP Rate"
        Me.ApplyTPRate.ConfirmationMessage = Nothing
        Me.ApplyTPRate.Id = "ApplyTPRate"
        Me.ApplyTPRate.TargetObjectsCriteria = "Customer.CanSellInTP=True"
        Me.ApplyTPRate.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.ApplyTPRate.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.ApplyTPRate.ToolTip = Nothing
        Me.ApplyTPRate.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'TPSell
        '
        Me.Actions.Add(Me.ApplyTPRate)

    End Sub

    Friend WithEvents ApplyTPRate As DevExpress.ExpressApp.Actions.SimpleAction
End Class
