Partial Class CashHandOverController

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New(ByVal Container As System.ComponentModel.IContainer)
		MyClass.New()
		Container.Add(Me)
	End Sub

	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso (components IsNot Nothing) Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.HandOverCash = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
		Me.AdminApprovePopup = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
		'
		'HandOverCash
		'
		Me.HandOverCash.AcceptButtonCaption = Nothing
		Me.HandOverCash.CancelButtonCaption = Nothing
		Me.HandOverCash.Caption = "Hand Over Cash"
		Me.HandOverCash.ConfirmationMessage = Nothing
		Me.HandOverCash.Id = "HandOverCash"
		Me.HandOverCash.ToolTip = Nothing
		'
		'AdminApprovePopup
		'
		Me.AdminApprovePopup.AcceptButtonCaption = Nothing
		Me.AdminApprovePopup.CancelButtonCaption = Nothing
		Me.AdminApprovePopup.Caption = "Approve Transfer"
		Me.AdminApprovePopup.ConfirmationMessage = Nothing
		Me.AdminApprovePopup.Id = "AdminApprovePopup"
		Me.AdminApprovePopup.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
		Me.AdminApprovePopup.TargetObjectsCriteria = "Approved=False"
		Me.AdminApprovePopup.TargetObjectType = GetType(CashHandOver)
		Me.AdminApprovePopup.ToolTip = Nothing
		'
		'CashHandOverController
		'
		Me.Actions.Add(Me.HandOverCash)
		Me.Actions.Add(Me.AdminApprovePopup)
		Me.TargetObjectType = GetType(CashHandOver)
		Me.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView

	End Sub
	Friend WithEvents HandOverCash As DevExpress.ExpressApp.Actions.PopupWindowShowAction
	Friend WithEvents AdminApprovePopup As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
