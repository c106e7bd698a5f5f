' Adds a Show Sales Package popup action to sell invoice detail views, letting the user pick a
' sales package and expand it into invoice lines. The constructor wires up the action and both of
' its handlers. CustomizePopupWindowParams builds the package list, and Execute turns each item of
' the chosen package into a new SellRecord on the current invoice. The new lines live in the
' invoice's object space and are not committed here.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.BaseImpl.Xpo

Partial Public Class SalesPackageController
    Inherits ViewController
    Private ShowSalesPackagesAction As PopupWindowShowAction
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.TargetViewType = ViewType.DetailView
        Me.TargetObjectType = GetType(SellInvoice)
        ShowSalesPackagesAction = New PopupWindowShowAction(Me, "Show Sales Package", "View")
        AddHandler ShowSalesPackagesAction.Execute, AddressOf ShowSalesPackagesAction_Execute
        AddHandler ShowSalesPackagesAction.CustomizePopupWindowParams, AddressOf ShowSalesPackagesAction_CustomizePopupWindowParams
    End Sub

    Private Sub ShowSalesPackagesAction_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs)
        Dim os As IObjectSpace = View.ObjectSpace
        ' Accepting with nothing selected adds no lines. When several packages are selected, only
        ' the first one is used.
        If e.PopupWindowViewSelectedObjects.Count = 0 Then Return
        Dim SelectedItem As SalesPackage = DirectCast(e.PopupWindowViewSelectedObjects(0), SalesPackage)
        Dim CurrentRecord As SellInvoice = CType(Me.View.CurrentObject, SellInvoice)
        Dim PackageProducts As SalesPackageItem
        ' Each package item becomes its own line, with quantity and prices copied from the item
        ' and its product. Adding the same package twice produces duplicate lines rather than
        ' larger quantities.
        For Each PackageProducts In SelectedItem.PackageItems
            Dim SellRecords As SellRecord = os.CreateObject(Of SellRecord)()
            SellRecords.SellInvoice = CurrentRecord
            ' The package comes from the popup's separate object space, so its product is
            ' re-fetched into the invoice's object space before it is assigned.
            SellRecords.Products = os.GetObject(Of Products)(PackageProducts.PackageProduct)
            SellRecords.PCSQuantity = PackageProducts.Quantity
            SellRecords.SellRate = PackageProducts.PackageProduct.SellRate
            SellRecords.Discount = PackageProducts.PackageProduct.Discount
            CurrentRecord.SellRecords.Add(SellRecords)
        Next
        Application.ShowViewStrategy.ShowMessage("Sales Package Added Successfully.", InformationType.Success, 3000, InformationPosition.Top)
    End Sub

    Private Sub ShowSalesPackagesAction_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs)
        Dim cs As CollectionSourceBase = Application.CreateCollectionSource(Application.CreateObjectSpace(GetType(SalesPackage)), GetType(SalesPackage), "SalesPackage_ListView")
        e.View = Application.CreateListView("SalesPackage_ListView", cs, True)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
End Class
