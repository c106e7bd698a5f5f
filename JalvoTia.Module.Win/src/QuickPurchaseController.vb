' Turns the SellRecord rows selected in a list into a new, unsaved PurchaseMemo and opens it for
' editing. The memo and its BuyRecords lines live in a fresh object space, one line per selected
' record, copying product, quantity, discount and sell rate. Choice 2 does the same and then
' clears the memo's Dealer. Nothing is committed here, so the memo persists only if the user saves
' the opened view.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Partial Public Class QuickPurchaseController
    Inherits ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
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
    Private Sub Action_QuickPurchase_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles Action_QuickPurchase.Execute
        ' Data is compared with 1 and 2 by late-bound conversion; any other value falls through
        ' without effect.
        Select Case e.SelectedChoiceActionItem.Data
            Case 1
                If e.SelectedObjects.Count = 0 Then
                    Exit Sub
                End If
                ' A separate object space keeps the memo out of the list's space, so closing the
                ' view unsaved discards it.
                Dim newObjectSpace = Application.CreateObjectSpace()
                Dim newpurchasememo = newObjectSpace.CreateObject(Of PurchaseMemo)()
                For Each record As SellRecord In e.SelectedObjects
                    Dim newbuyrecord = newObjectSpace.CreateObject(Of BuyRecords)()
                    newpurchasememo.BuyRecords.Add(newbuyrecord)
                    ' Objects cannot be assigned across object spaces, so the product is
                    ' re-fetched by ProdID; no match leaves Products as Nothing.
                    newbuyrecord.Products = newObjectSpace.FindObject(Of Products)(New DevExpress.Data.Filtering.BinaryOperator("ProdID", record.Products.ProdID))
                    newbuyrecord.Quantity = record.Quantity
                    newbuyrecord.Discount = record.Discount
                    ' The purchase line is priced at the record's sell rate.
                    newbuyrecord.Rate = record.SellRate
                Next
                ' Only the first selected record's invoice supplies the MemoID, even when records
                ' come from different invoices.
                newpurchasememo.MemoID = CType(e.SelectedObjects(0), SellRecord).SellInvoice.MemoID

                Dim memoDetailView As DevExpress.ExpressApp.DetailView = Application.CreateDetailView(newObjectSpace, newpurchasememo)
                memoDetailView.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                Dim svp As ShowViewParameters = New ShowViewParameters With {.CreatedView = memoDetailView}
                ' An empty ShowViewSource gives no source frame or action, so the show-view
                ' strategy alone decides where the view opens.
                Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
            Case 2
                If e.SelectedObjects.Count = 0 Then
                    Exit Sub
                End If
                Dim newObjectSpace = Application.CreateObjectSpace()
                Dim newpurchasememo = newObjectSpace.CreateObject(Of PurchaseMemo)()
                For Each record As SellRecord In e.SelectedObjects
                    Dim newbuyrecord = newObjectSpace.CreateObject(Of BuyRecords)()
                    newpurchasememo.BuyRecords.Add(newbuyrecord)
                    newbuyrecord.Products = newObjectSpace.FindObject(Of Products)(New DevExpress.Data.Filtering.BinaryOperator("ProdID", record.Products.ProdID))
                    newbuyrecord.Quantity = record.Quantity
                    newbuyrecord.Discount = record.Discount
                    newbuyrecord.Rate = record.SellRate
                Next
                newpurchasememo.MemoID = CType(e.SelectedObjects(0), SellRecord).SellInvoice.MemoID
                ' This is the only step that differs from choice 1.
                newpurchasememo.Dealer = Nothing
                Dim memoDetailView As DevExpress.ExpressApp.DetailView = Application.CreateDetailView(newObjectSpace, newpurchasememo)
                memoDetailView.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                Dim svp As ShowViewParameters = New ShowViewParameters With {.CreatedView = memoDetailView}
                Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
        End Select

    End Sub
End Class
