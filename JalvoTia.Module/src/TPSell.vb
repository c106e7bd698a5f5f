Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Partial Public Class TPSell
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
    ''' Sets each line's rate to its cost plus 1, e.g. a cost of 120 gives 121, and clears all
    ''' invoice-level discounts. It is offered only when Customer.CanSellInTP is true. Nothing is
    ''' committed; the user saves.
    ''' </summary>
    Private Sub ApplyTPRate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyTPRate.Execute
        Dim CurrentInvoice As SellInvoice = CType(View.CurrentObject, SellInvoice)
        For Each sr As SellRecord In CurrentInvoice.SellRecords
            sr.SellRate = sr.CostRate + 1
        Next sr
        CurrentInvoice.Discount = 0
        CurrentInvoice.SpecialCustomerDiscount = 0
        CurrentInvoice.SpecialDiscountTemplate = SellInvoice.scdvalue.None
        Application.ShowViewStrategy.ShowMessage("TP Rate applied.", InformationType.Success, 3000, InformationPosition.Top)
    End Sub
End Class
