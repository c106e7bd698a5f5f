Partial Class Properties
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    '''<summary>
    ''' Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer = Nothing

    '''<summary>
    ''' Clean up any resources being used.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ChangeItemStatus As DevExpress.ExpressApp.Actions.SingleChoiceAction

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChoiceActionItem1 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem2 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Me.ChangeItemStatus = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        '
        'ChangeItemStatus
        '
        Me.ChangeItemStatus.Caption = "Change Item Status"
        Me.ChangeItemStatus.Category = "Options"
        Me.ChangeItemStatus.ConfirmationMessage = Nothing
        Me.ChangeItemStatus.Id = "ChangeItemStatus"
        ChoiceActionItem1.Caption = "Mark Inactive"
        ChoiceActionItem1.Data = "0"
        ChoiceActionItem1.Id = "MarkInactive"
        ChoiceActionItem1.ImageName = Nothing
        ChoiceActionItem1.Shortcut = Nothing
        ChoiceActionItem1.ToolTip = Nothing
        ChoiceActionItem2.Caption = "Mark Active"
        ChoiceActionItem2.Data = "1"
        ChoiceActionItem2.Id = "MarkActive"
        ChoiceActionItem2.ImageName = Nothing
        ChoiceActionItem2.Shortcut = Nothing
        ChoiceActionItem2.ToolTip = Nothing
        Me.ChangeItemStatus.Items.Add(ChoiceActionItem1)
        Me.ChangeItemStatus.Items.Add(ChoiceActionItem2)
        Me.ChangeItemStatus.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.ChangeItemStatus.ShowItemsOnClick = True
        Me.ChangeItemStatus.TargetObjectType = GetType(Products)
        Me.ChangeItemStatus.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ChangeItemStatus.ToolTip = Nothing
        Me.ChangeItemStatus.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'Properties
        '
        Me.Actions.Add(Me.ChangeItemStatus)

    End Sub

End Class
