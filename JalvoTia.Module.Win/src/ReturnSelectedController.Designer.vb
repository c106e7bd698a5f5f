Partial Class ReturnSelectedController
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
        Me.Action_QuickReturn = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        '
        'Action_QuickReturn
        '
        Me.Action_QuickReturn.Caption = "Quick Return"
        Me.Action_QuickReturn.ConfirmationMessage = Nothing
        Me.Action_QuickReturn.Id = "QuickReturn"
        ChoiceActionItem1.Caption = "Return Without Invoice"
        ChoiceActionItem1.Data = "1"
        ChoiceActionItem1.Id = "Action_ReturnWithoutInvoice"
        ChoiceActionItem1.ImageName = Nothing
        ChoiceActionItem1.Shortcut = Nothing
        ChoiceActionItem1.ToolTip = Nothing
        ChoiceActionItem2.Caption = "Return With Invoice"
        ChoiceActionItem2.Data = "2"
        ChoiceActionItem2.Id = "Action_ReturnWithInvoice"
        ChoiceActionItem2.ImageName = Nothing
        ChoiceActionItem2.Shortcut = Nothing
        ChoiceActionItem2.ToolTip = Nothing
        Me.Action_QuickReturn.Items.Add(ChoiceActionItem1)
        Me.Action_QuickReturn.Items.Add(ChoiceActionItem2)
        Me.Action_QuickReturn.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.Action_QuickReturn.ShowItemsOnClick = True
        Me.Action_QuickReturn.TargetObjectType = GetType(JalvoTia.Module.SellRecord)
        Me.Action_QuickReturn.TargetViewId = "SellInvoice_SellRecords_ListView"
        Me.Action_QuickReturn.ToolTip = Nothing
        '
        'ReturnSelectedController
        '
        Me.Actions.Add(Me.Action_QuickReturn)
        Me.TargetObjectType = GetType(JalvoTia.Module.SellRecord)
        Me.TargetViewId = "SellInvoice_SellRecords_ListView"
        Me.TargetViewType = DevExpress.ExpressApp.ViewType.ListView

    End Sub

    Friend WithEvents Action_QuickReturn As DevExpress.ExpressApp.Actions.SingleChoiceAction
End Class
