Partial Class DealerController
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.DealerPayment = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.DealerLedger = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.DealerBalanceWithdrawalAction = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'DealerPayment
        '
        Me.DealerPayment.AcceptButtonCaption = Nothing
        Me.DealerPayment.CancelButtonCaption = Nothing
        Me.DealerPayment.Caption = "Dealer Payment"
        Me.DealerPayment.Category = "RecordEdit"
        Me.DealerPayment.ConfirmationMessage = Nothing
        Me.DealerPayment.Id = "DealerPayment"
        Me.DealerPayment.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.DealerPayment.TargetObjectType = GetType(JalvoTia.Module.Dealer)
        Me.DealerPayment.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.DealerPayment.ToolTip = Nothing
        Me.DealerPayment.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'DealerLedger
        '
        Me.DealerLedger.Caption = "Dealer Ledger"
        Me.DealerLedger.ConfirmationMessage = Nothing
        Me.DealerLedger.Id = "DealerLedger"
        Me.DealerLedger.TargetObjectType = GetType(JalvoTia.Module.Dealer)
        Me.DealerLedger.ToolTip = Nothing
        '
        'DealerBalanceWithdrawalAction
        '
        Me.DealerBalanceWithdrawalAction.AcceptButtonCaption = Nothing
        Me.DealerBalanceWithdrawalAction.CancelButtonCaption = Nothing
        Me.DealerBalanceWithdrawalAction.Caption = "Balance Withdrawal"
        Me.DealerBalanceWithdrawalAction.ConfirmationMessage = Nothing
        Me.DealerBalanceWithdrawalAction.Id = "ActionDealerBalanceWithdrawal"
        Me.DealerBalanceWithdrawalAction.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.DealerBalanceWithdrawalAction.TargetObjectsCriteria = "FinalStand<0"
        Me.DealerBalanceWithdrawalAction.TargetObjectType = GetType(JalvoTia.Module.Dealer)
        Me.DealerBalanceWithdrawalAction.ToolTip = Nothing
        '
        'DealerController
        '
        Me.Actions.Add(Me.DealerPayment)
        Me.Actions.Add(Me.DealerLedger)
        Me.Actions.Add(Me.DealerBalanceWithdrawalAction)
        Me.TargetObjectType = GetType(JalvoTia.Module.Dealer)

    End Sub

    Friend WithEvents DealerPayment As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents DealerLedger As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents DealerBalanceWithdrawalAction As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
