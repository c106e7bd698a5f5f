Partial Class ImportViewController
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Требуется для поддержки конструктора классов компонентов.
        Container.Add(Me)

    End Sub

    'Компонент переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Диалоговое окно конструктора классов компонентов требует следующее объявление.
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора классов компонентов
    'Для ее изменения используйте конструктор классов компонентов.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChoiceActionItem1 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem2 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem3 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ChoiceActionItem4 As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Me.ImportDataController = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        Me.ImportStockAdjustment = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'ImportDataController
        '
        Me.ImportDataController.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Cancel
        Me.ImportDataController.Caption = "Import Data View"
        Me.ImportDataController.Category = "Tools"
        Me.ImportDataController.ConfirmationMessage = Nothing
        Me.ImportDataController.Id = "ImportDataView"
        ChoiceActionItem1.Caption = "Import Product"
        ChoiceActionItem1.Data = "1"
        ChoiceActionItem1.Id = "ImportProduct"
        ChoiceActionItem1.ImageName = Nothing
        ChoiceActionItem1.Shortcut = Nothing
        ChoiceActionItem1.ToolTip = Nothing
        ChoiceActionItem2.Caption = "Import Warehouse Products"
        ChoiceActionItem2.Data = "2"
        ChoiceActionItem2.Id = "ImportWareHouseProducts"
        ChoiceActionItem2.ImageName = Nothing
        ChoiceActionItem2.Shortcut = Nothing
        ChoiceActionItem2.ToolTip = Nothing
        ChoiceActionItem3.Caption = "Import Customer"
        ChoiceActionItem3.Data = "3"
        ChoiceActionItem3.Id = "ImportCustomer"
        ChoiceActionItem3.ImageName = Nothing
        ChoiceActionItem3.Shortcut = Nothing
        ChoiceActionItem3.ToolTip = Nothing
        ChoiceActionItem4.Caption = "Import Product From Web"
        ChoiceActionItem4.Data = "4"
        ChoiceActionItem4.Id = "ImportProductFromWeb"
        ChoiceActionItem4.ImageName = Nothing
        ChoiceActionItem4.Shortcut = Nothing
        ChoiceActionItem4.ToolTip = Nothing
        Me.ImportDataController.Items.Add(ChoiceActionItem1)
        Me.ImportDataController.Items.Add(ChoiceActionItem2)
        Me.ImportDataController.Items.Add(ChoiceActionItem3)
        Me.ImportDataController.Items.Add(ChoiceActionItem4)
        Me.ImportDataController.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.ImportDataController.ShowItemsOnClick = True
        Me.ImportDataController.TargetObjectType = GetType(JalvoTia.Module.Products)
        Me.ImportDataController.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ImportDataController.ToolTip = Nothing
        Me.ImportDataController.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ImportStockAdjustment
        '
        Me.ImportStockAdjustment.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ImportStockAdjustment.Caption = "Import Stock Adjustment"
        Me.ImportStockAdjustment.Category = "Tools"
        Me.ImportStockAdjustment.ConfirmationMessage = Nothing
        Me.ImportStockAdjustment.Id = "ImportStockAdjustment"
        Me.ImportStockAdjustment.ToolTip = Nothing
        '
        'ImportViewController
        '
        Me.Actions.Add(Me.ImportDataController)
        Me.Actions.Add(Me.ImportStockAdjustment)

    End Sub
    Friend WithEvents ImportDataController As DevExpress.ExpressApp.Actions.SingleChoiceAction
    Friend WithEvents ImportStockAdjustment As DevExpress.ExpressApp.Actions.SimpleAction
End Class
