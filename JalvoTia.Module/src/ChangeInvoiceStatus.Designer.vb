<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeInvoiceStatus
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
        Dim ChoiceActionItem1 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem2 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem3 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem4 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Me.SingleChoiceAction1 = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        '
        'SingleChoiceAction1
        '
        Me.SingleChoiceAction1.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.SingleChoiceAction1.Caption = "Change Invoice Status"
        Me.SingleChoiceAction1.ConfirmationMessage = "Are you sure to change the selected invoice status?"
        Me.SingleChoiceAction1.Id = "ChangeInvoiceStatus"
        ChoiceActionItem1.Caption = "Processing"
        ChoiceActionItem1.Data = "1"
        ChoiceActionItem1.Id = "Processing"
        ChoiceActionItem1.ImageName = Nothing
        ChoiceActionItem1.Shortcut = Nothing
        ChoiceActionItem1.ToolTip = Nothing
        ChoiceActionItem2.Caption = "Pending"
        ChoiceActionItem2.Data = "0"
        ChoiceActionItem2.Id = "Pending"
        ChoiceActionItem2.ImageName = Nothing
        ChoiceActionItem2.Shortcut = Nothing
        ChoiceActionItem2.ToolTip = Nothing
        ChoiceActionItem3.Caption = "Completed"
        ChoiceActionItem3.Data = "2"
        ChoiceActionItem3.Id = "Completed"
        ChoiceActionItem3.ImageName = Nothing
        ChoiceActionItem3.Shortcut = Nothing
        ChoiceActionItem3.ToolTip = Nothing
        ChoiceActionItem4.Caption = "Refunded"
        ChoiceActionItem4.Data = "3"
        ChoiceActionItem4.Id = "Refunded"
        ChoiceActionItem4.ImageName = Nothing
        ChoiceActionItem4.Shortcut = Nothing
        ChoiceActionItem4.ToolTip = Nothing
        Me.SingleChoiceAction1.Items.Add(ChoiceActionItem1)
        Me.SingleChoiceAction1.Items.Add(ChoiceActionItem2)
        Me.SingleChoiceAction1.Items.Add(ChoiceActionItem3)
        Me.SingleChoiceAction1.Items.Add(ChoiceActionItem4)
        Me.SingleChoiceAction1.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.SingleChoiceAction1.ShowItemsOnClick = True
        Me.SingleChoiceAction1.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.SingleChoiceAction1.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.SingleChoiceAction1.ToolTip = Nothing
        Me.SingleChoiceAction1.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ChangeInvoiceStatus
        '
        Me.Actions.Add(Me.SingleChoiceAction1)

    End Sub

    Friend WithEvents SingleChoiceAction1 As DevExpress.ExpressApp.Actions.SingleChoiceAction
End Class
