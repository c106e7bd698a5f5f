' Adds seven toolbar actions to an XAF view controller, and each one opens a new business object
' in an editable detail view. Five actions target the dashboard view with id "SalesDashboard" and
' two target the view with id "MyBank", so which buttons appear depends on the active view. Every
' Execute handler runs the same steps: create an object space, create the object in it, build a
' detail view over that space, switch the view to edit mode, then hand the view to
' ShowViewParameters for display.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraPrinting
Imports Humanizer

Public Class NewObjectController
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Calls the parameterless constructor first, so that all seven actions exist before the
        ' controller is registered with the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The actions were constructed with this container, so disposing it also disposes them.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        NewInvoice = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewPurchaseMemo = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewCustomerPayment = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewBuyerPayment = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewProductReturn = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewAccountLedger = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        NewLedgerTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'NewInvoice
        '
        NewInvoice.Caption = "New Invoice"
        NewInvoice.ConfirmationMessage = Nothing
        NewInvoice.Id = "NewInvoice"
        NewInvoice.TargetViewId = "SalesDashboard"
        NewInvoice.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        NewInvoice.ToolTip = Nothing
        NewInvoice.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'NewPurchaseMemo
        '
        NewPurchaseMemo.Caption = "New Purchase Memo"
        NewPurchaseMemo.ConfirmationMessage = Nothing
        NewPurchaseMemo.Id = "NewPurchaseMemo"
        NewPurchaseMemo.TargetViewId = "SalesDashboard"
        NewPurchaseMemo.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        NewPurchaseMemo.ToolTip = Nothing
        NewPurchaseMemo.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'NewCustomerPayment
        '
        NewCustomerPayment.Caption = "New Customer Payment"
        NewCustomerPayment.ConfirmationMessage = Nothing
        NewCustomerPayment.Id = "NewCustomerPayment"
        NewCustomerPayment.TargetViewId = "SalesDashboard"
        NewCustomerPayment.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        NewCustomerPayment.ToolTip = Nothing
        NewCustomerPayment.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'NewBuyerPayment
        '
        NewBuyerPayment.Caption = "New Dealer Payment"
        NewBuyerPayment.ConfirmationMessage = Nothing
        NewBuyerPayment.Id = "NewBuyerPayment"
        NewBuyerPayment.TargetViewId = "SalesDashboard"
        NewBuyerPayment.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        NewBuyerPayment.ToolTip = Nothing
        NewBuyerPayment.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'NewProductReturn
        '
        NewProductReturn.Caption = "New Product Return"
        NewProductReturn.ConfirmationMessage = Nothing
        NewProductReturn.Id = "NewProductReturn"
        NewProductReturn.TargetViewId = "SalesDashboard"
        NewProductReturn.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        NewProductReturn.ToolTip = Nothing
        NewProductReturn.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'NewAccountLedger
        '
        NewAccountLedger.Caption = "New Account Ledger"
        NewAccountLedger.Category = "ObjectsCreation"
        NewAccountLedger.ConfirmationMessage = Nothing
        NewAccountLedger.Id = "NewAccountLedger"
        NewAccountLedger.ImageName = "bankdetails"
        NewAccountLedger.TargetViewId = "MyBank"
        NewAccountLedger.ToolTip = Nothing
        '
        'NewLedgerTransfer
        '
        NewLedgerTransfer.Caption = "New Ledger Transfer"
        NewLedgerTransfer.Category = "ObjectsCreation"
        NewLedgerTransfer.ConfirmationMessage = Nothing
        NewLedgerTransfer.Id = "NewLedgerTransfer"
        NewLedgerTransfer.ImageName = "bankdeposit"
        NewLedgerTransfer.TargetViewId = "MyBank"
        NewLedgerTransfer.ToolTip = Nothing
        '
        'NewObjectController
        '
        Actions.Add(NewInvoice)
        Actions.Add(NewPurchaseMemo)
        Actions.Add(NewCustomerPayment)
        Actions.Add(NewBuyerPayment)
        Actions.Add(NewProductReturn)
        Actions.Add(NewAccountLedger)
        Actions.Add(NewLedgerTransfer)
    End Sub

    ''' <summary>
    ''' These fields are WithEvents so that the Handles clauses below attach the Execute handlers;
    ''' InitializeComponent must assign them, or no handler fires.
    ''' </summary>
    Friend WithEvents NewInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewPurchaseMemo As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewCustomerPayment As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewBuyerPayment As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewProductReturn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewAccountLedger As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents NewLedgerTransfer As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Creates the actions and adds them to Actions, the collection through which the framework
    ''' shows them for matching views.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub NewInvoice_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles NewInvoice.Execute
        ' Each click gets its own object space, so the new object is committed or discarded on its
        ' own, apart from the current view's changes.
        Dim os = Application.CreateObjectSpace()
        Dim newItem = os.CreateObject(Of SellInvoice)()
        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        ' The detail view is shown only after Execute returns, when the framework reads
        ' ShowViewParameters.
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewPurchaseMemo_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewPurchaseMemo.Execute
        Dim os = Application.CreateObjectSpace()
        Dim newItem = os.CreateObject(Of PurchaseMemo)()
        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewCustomerPayment_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewCustomerPayment.Execute
        Dim os = Application.CreateObjectSpace()
        Dim newItem = os.CreateObject(Of Transaction)()
        ' Customer and dealer payments are both Transaction objects, and only this preset type
        ' tells them apart.
        newItem.TransactionType = Transaction.trtype.CustomerPayment
        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewBuyerPayment_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewBuyerPayment.Execute
        Dim os = Application.CreateObjectSpace()
        Dim newItem = os.CreateObject(Of Transaction)()
        ' The action is named BuyerPayment but is captioned "New Dealer Payment", and it presets
        ' the DealerPayment type.
        newItem.TransactionType = Transaction.trtype.DealerPayment
        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewProductReturn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewProductReturn.Execute
        Dim os = Application.CreateObjectSpace()
        ' Unlike the payment handlers, this one presets no fields, so the user fills them in the
        ' detail view.
        Dim newItem = os.CreateObject(Of ProductReturn)()

        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewAccountLedger_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewAccountLedger.Execute
        Dim os = Application.CreateObjectSpace()
        Dim newItem = os.CreateObject(Of AccountLedger)()

        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

    Private Sub NewLedgerTransfer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles NewLedgerTransfer.Execute
        Dim os = Application.CreateObjectSpace()
        ' Follows the same create-and-edit sequence for a transfer, offered only on the "MyBank"
        ' view.
        Dim newItem = os.CreateObject(Of AccountLedgerTransfer)()

        Dim dv = Application.CreateDetailView(os, newItem)
        dv.ViewEditMode = Editors.ViewEditMode.Edit
        View.CurrentObject = newItem
        e.ShowViewParameters.CreatedView = dv
    End Sub

End Class
