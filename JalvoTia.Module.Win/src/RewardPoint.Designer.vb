Partial Class RewardPoint
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ApplyRewardPointAction = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'ApplyRewardPointAction
        '
        Me.ApplyRewardPointAction.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ApplyRewardPointAction.Caption = "Apply Reward Point"
        Me.ApplyRewardPointAction.ConfirmationMessage = Nothing
        Me.ApplyRewardPointAction.Id = "ApplyRewardPoint"
        Me.ApplyRewardPointAction.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.ApplyRewardPointAction.TargetViewId = "SellInvoice_DetailView"
        Me.ApplyRewardPointAction.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.ApplyRewardPointAction.ToolTip = Nothing
        Me.ApplyRewardPointAction.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'RewardPoint
        '
        Me.Actions.Add(Me.ApplyRewardPointAction)
        Me.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView

    End Sub

    Friend WithEvents ApplyRewardPointAction As DevExpress.ExpressApp.Actions.SimpleAction
End Class
