' Adds a Search By Generic action to Products list views. It reuses the frame's standard filter
' controller to run a full-text search with a value taken from the selected product's GenericName.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Public Class SearchByGenericFilterController
    Inherits ObjectViewController(Of ListView, Products)

    Private SearchByGenericAction As Actions.SimpleAction
    Private existingfiltercontroller As DevExpress.ExpressApp.SystemModule.FilterController

    Public Sub New()
        InitializeComponent()
        SearchByGenericAction = New Actions.SimpleAction(Me, "SearchByGenericAction", "View")

        SearchByGenericAction.Caption = "Search By Generic"
        ' The action is enabled only when exactly one product is selected, which the execute
        ' handler relies on when it reads the first selected object.
        SearchByGenericAction.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject

        AddHandler SearchByGenericAction.Execute, AddressOf SearchByGenericAction_Execute

    End Sub

    Private Sub SearchByGenericAction_Execute(sender As Object, e As SimpleActionExecuteEventArgs)
        Dim obj As Products = CType(e.SelectedObjects(0), Products)
        ' The null-conditional passes Nothing when GenericName is Nothing. The search runs through
        ' the existing full-text filter action, as if it had been triggered from the list view.
        existingfiltercontroller.FullTextFilterAction.DoExecute(obj.GenericName?.dp)

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The filter controller is looked up on each activation, so the execute handler depends on
        ' activation having run first.
        existingfiltercontroller = Frame.GetController(Of DevExpress.ExpressApp.SystemModule.FilterController)
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

End Class
