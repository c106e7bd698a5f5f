' Intercepts main-window navigation items whose ids name a new record, and opens a fresh object in
' an editable detail view in place of the default view. It also builds per-subdepartment sales and
' purchase totals for a non-persistent record type. Activation subscribes to
' ShowNavigationItemController.CustomShowNavigationItem. Each matched id gets its own object
' space, a new object and an edit-mode detail view that replaces the view the navigation would
' show. The totals path runs when a non-persistent object space raises ObjectsGetting for
' SubDeptSalePurchaseRec: it reads subdepartments through a separate object space, sums
' date-filtered product records and returns unsaved rows.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

Partial Public Class NewObjectWindowController
    Inherits WindowController
    Public Sub New()
        InitializeComponent()
        ' Activates the controller only in the main window; OnActivated then looks up the
        ' navigation controller in that window's frame.
        TargetWindowType = WindowType.Main
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim showNavigationItemController = Frame.GetController(Of ShowNavigationItemController)()
        ' Subscribing on activation puts the handler in place before the user can pick a
        ' navigation item in this window.
        AddHandler showNavigationItemController.CustomShowNavigationItem, AddressOf showNavigationItemController_CustomShowNavigationItem
    End Sub

    ''' <summary>
    ''' Only non-persistent object spaces get the ObjectsGetting handler; TryCast yields Nothing for
    ''' any other kind, which is skipped.
    ''' </summary>
    Private Sub Application_ObjectSpaceCreated(sender As Object, e As ObjectSpaceCreatedEventArgs)
        Dim os As NonPersistentObjectSpace = TryCast(e.ObjectSpace, NonPersistentObjectSpace)
        If os IsNot Nothing Then
            AddHandler os.ObjectsGetting, AddressOf nonpersistentos_objectsgetting
        End If
    End Sub
    Private Sub nonpersistentos_objectsgetting(sender As Object, e As ObjectsGettingEventArgs)
        ' For any other object type this handler leaves e.Objects unset.
        If e.ObjectType Is GetType(SubDeptSalePurchaseRec) Then
            ' Today has no time part, so the criteria below keeps records dated from the start of
            ' the current day onward; earlier records count toward neither total.
            Dim dateBefore As Date = Today
            Dim subObj As String
            If e.Criteria Is GetType(OperandValue) Then
                subObj = CType(e.Criteria, OperandValue).Value
            End If
            Dim crit As CriteriaOperator = CriteriaOperator.Parse("SellDate>=?", dateBefore)
            Dim linkedItems As New BindingList(Of SubDeptSalePurchaseRec)
            ' A separate object space reads the persistent subdepartments; the result rows are not
            ' created in it, so it can be disposed before they are handed back.
            Dim os As IObjectSpace = Application.CreateObjectSpace()
            Dim sublis As IList(Of SubDepartment) = os.GetObjects(Of SubDepartment)()
            Dim sum As Decimal = 0
            Dim sumbuy As Decimal = 0
            For Each subd As SubDepartment In sublis
                ' Totals restart for each subdepartment, so each row holds only the amounts of its
                ' own products.
                sum = 0
                sumbuy = 0
                For Each prod As Products In subd.Products
                    ' Assigning Criteria filters the collection itself, so the Sum calls below see
                    ' only records that match the date condition.
                    prod.SellRecords.Criteria = crit
                    prod.BuyRecords.Criteria = crit
                    ' For example, two products whose matching sell totals are 120 and 30 give a
                    ' sum of 150; a subdepartment with no products gets 0 for both amounts.
                    sum += prod.SellRecords.Sum(Function(x) x.Total)
                    sumbuy += prod.BuyRecords.Sum(Function(x) x.Total)
                Next
                ' One row is added per subdepartment, in the order GetObjects returned them; the
                ' rows are plain instances created with New, not through an object space.
                linkedItems.Add(New SubDeptSalePurchaseRec With {.SubDeptName = subd.SubDepartmentName, .SalesAmount = sum, .PurchaseAmount = sumbuy})
            Next
            os.Dispose()
            ' The BindingList becomes the set of objects the non-persistent space exposes for
            ' SubDeptSalePurchaseRec.
            e.Objects = linkedItems
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' Each listed navigation item id opens a new, unsaved object; an id not listed leaves Handled
    ''' unchanged, so that item goes through the navigation controller's usual handling.
    ''' </summary>
    Private Sub showNavigationItemController_CustomShowNavigationItem(ByVal sender As Object, ByVal e As CustomShowNavigationItemEventArgs)
        Select Case e.ActionArguments.SelectedChoiceActionItem.Id
            Case "NewInvoice"
                ' A fresh object space per click keeps the new object apart from the data of other
                ' open views.
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As SellInvoice = os.CreateObject(Of SellInvoice)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                ' Edit mode opens the new record ready for input rather than read-only.
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                ' Setting Handled tells the navigation controller to show the view created here
                ' instead of building its own for this item.
                e.Handled = True
            Case "NewCreditInvoice"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As SellInvoice = os.CreateObject(Of SellInvoice)()
                ' The credit variant differs from NewInvoice only in this flag and uses the same
                ' default SellInvoice detail view.
                newItem.IsCreditInvoice = True
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewProductReturn"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As ProductReturn = os.CreateObject(Of ProductReturn)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewPurchaseMemo"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As PurchaseMemo = os.CreateObject(Of PurchaseMemo)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewReturnToDealer"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As ReturntoDealer = os.CreateObject(Of ReturntoDealer)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewCustomerPayment"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As Transaction = os.CreateObject(Of Transaction)()
                ' The transaction type is set before the view is built, and a named detail view
                ' replaces the type's default, so customer and dealer payments use different view
                ' definitions over the same Transaction class.
                newItem.TransactionType = Transaction.trtype.CustomerPayment
                ' The True argument marks the created view as a root view.
                Dim dv As DetailView = Application.CreateDetailView(os, "CustomerPayment_DetailView", True, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewDealerPayment"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As Transaction = os.CreateObject(Of Transaction)()
                ' Same pattern as the customer payment, with the dealer type and the
                ' DealerPayment_DetailView definition.
                newItem.TransactionType = Transaction.trtype.DealerPayment
                Dim dv As DetailView = Application.CreateDetailView(os, "DealerPayment_DetailView", True, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewLedgerTransfer"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As AccountLedgerTransfer = os.CreateObject(Of AccountLedgerTransfer)()

                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewExpense"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As PettyCash = os.CreateObject(Of PettyCash)()

                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewCustomer"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As Customer = os.CreateObject(Of Customer)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            Case "NewDealer"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As Dealer = os.CreateObject(Of Dealer)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True
            ' Products follows the same default-detail-view pattern as the other plain entries,
            ' with no fields preset.
            Case "NewProduct"
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Dim newItem As Products = os.CreateObject(Of Products)()
                Dim dv As DetailView = Application.CreateDetailView(os, newItem)
                dv.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                e.ActionArguments.ShowViewParameters.CreatedView = dv
                e.Handled = True

        End Select
    End Sub
End Class
