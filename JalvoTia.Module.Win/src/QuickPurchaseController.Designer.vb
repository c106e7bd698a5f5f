Partial Class QuickPurchaseController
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
        Dim ChoiceActionItem1 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem2 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Me.Action_QuickPurchase = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        '
        'Action_QuickPurchase
        '
        Me.Action_QuickPurchase.Caption = "Quick Purchase"
        Me.Action_QuickPurchase.ConfirmationMessage = Nothing
        Me.Action_QuickPurchase.Id = "QuickPurchase"
        ChoiceActionItem1.Caption = "Purchase Without Credit"
        ChoiceActionItem1.Data = "1"
        ChoiceActionItem1.Id = "PurchaseWithoutCredit"
        ChoiceActionItem1.ImageName = Nothing
        ChoiceActionItem1.Shortcut = Nothing
        ChoiceActionItem1.ToolTip = Nothing
        ChoiceActionItem2.Caption = "Purchase With Credit"
        ChoiceActionItem2.Data = "2"
        ChoiceActionItem2.Id = "PurchaseWithCredit"
        ChoiceActionItem2.ImageName = Nothing
        ChoiceActionItem2.Shortcut = Nothing
        ChoiceActionItem2.ToolTip = Nothing
        Me.Action_QuickPurchase.Items.Add(ChoiceActionItem1)
        Me.Action_QuickPurchase.Items.Add(ChoiceActionItem2)
        Me.Action_QuickPurchase.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.Action_QuickPurchase.ShowItemsOnClick = True
        Me.Action_QuickPurchase.TargetObjectType = GetType(JalvoTia.Module.SellRecord)
        Me.Action_QuickPurchase.TargetViewId = "SellInvoice_SellRecords_ListView"
        Me.Action_QuickPurchase.ToolTip = Nothing
        '
        'QuickPurchaseController
        '
        Me.Actions.Add(Me.Action_QuickPurchase)

    End Sub

    Friend WithEvents Action_QuickPurchase As DevExpress.ExpressApp.Actions.SingleChoiceAction
End Class
