' Attaches a product return to the sell invoice shown in the current view through a popup dialog.
' CustomizePopupWindowParams runs first and either reuses the invoice's existing return or creates
' a new one. Execute then links the return, copies its MemoID and calls calculatedeposit. Both
' handlers work in the view's own object space, so the return is edited alongside the invoice and
' saved with it, not by the dialog.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl.Xpo
Partial Public Class InvoiceReturnController
    Inherits ViewController
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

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

    ''' <summary>
    ''' Runs when the dialog is accepted. The popup's current object is the same return prepared
    ''' below, because both handlers share the view's object space.
    ''' </summary>
    Private Sub ActCreateProductReturn_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles ActCreateProductReturn.Execute
        Dim CurrentInvoice As SellInvoice = CType(Me.View.CurrentObject, SellInvoice)
        CurrentInvoice.ProductReturn = CType(e.PopupWindowViewCurrentObject, ProductReturn)
        CurrentInvoice.ReturnFromInvoice = CType(e.PopupWindowViewCurrentObject, ProductReturn).MemoID
        CurrentInvoice.calculatedeposit()
        Me.View.Refresh()
    End Sub

    Private Sub ActCreateProductReturn_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles ActCreateProductReturn.CustomizePopupWindowParams
        Dim Record As SellInvoice = CType(Me.View.CurrentObject, SellInvoice)
        Dim os As IObjectSpace = Me.View.ObjectSpace
        Dim ProductReturn As ProductReturn
        If Record.ProductReturn IsNot Nothing Then
            ProductReturn = Record.ProductReturn
        Else
            ProductReturn = os.CreateObject(Of ProductReturn)()
            ' Only a freshly created return is deleted on cancel, so cancelling never removes a
            ' return that is already linked to the invoice.
            AddHandler e.DialogController.Cancelling, Sub() os.Delete(ProductReturn)
        End If
        ProductReturn.Customer = CType(Me.View.CurrentObject, SellInvoice).Customer
        Dim ProductReturnDV As DetailView = Application.CreateDetailView(os, "ProductReturnInvoice_DetailView", False, ProductReturn)
        e.DialogController.SaveOnAccept = False
        e.View = ProductReturnDV
    End Sub
End Class
