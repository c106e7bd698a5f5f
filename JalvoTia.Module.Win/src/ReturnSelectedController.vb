' Builds an unsaved product return from SellRecord rows selected in a list and opens it for
' editing. The work happens in a fresh object space. Each selected record becomes a
' ProductReturnLines row that copies the product (re-fetched by ProdID), quantities, discount and
' rates. The first record's invoice supplies the memo ID and special discount, and its customer is
' found again by mobile number. Choice 1 opens the return itself. Choice 2 also copies
' DiscountAmount and wraps the return in a new SellInvoice that records the source memo ID and
' recalculates its deposit, then opens that invoice instead.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Partial Public Class ReturnSelectedController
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
    Private Sub Action_QuickReturn_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles Action_QuickReturn.Execute

        ' Choice values other than 1 and 2 do nothing; an empty selection exits before any object
        ' space is created.
        Select Case e.SelectedChoiceActionItem.Data
            Case 1
                If e.SelectedObjects.Count = 0 Then
                    Exit Sub
                End If
                Dim newObjectSpace = Application.CreateObjectSpace()
                Dim newproductreturn = newObjectSpace.CreateObject(Of ProductReturn)()
                For Each record As SellRecord In e.SelectedObjects
                    Dim newproductreturnrow = newObjectSpace.CreateObject(Of ProductReturnLines)()
                    newproductreturn.ProductReturnLines.Add(newproductreturnrow)
                    ' The product is looked up inside the new space because objects from the
                    ' list's space cannot be attached there.
                    newproductreturnrow.Products = newObjectSpace.FindObject(Of Products)(New DevExpress.Data.Filtering.BinaryOperator("ProdID", record.Products.ProdID))
                    newproductreturnrow.Quantity = record.Quantity
                    newproductreturnrow.BoxQuantity = record.BoxQuantity
                    newproductreturnrow.PCSQuantity = record.PCSQuantity
                    newproductreturnrow.Discount = record.Discount
                    newproductreturnrow.Rate = record.SellRate
                    newproductreturnrow.BoxSellRate = record.BoxSellRate
                Next
                ' The customer is matched by the MobileNumber of the first selected record's
                ' invoice customer; FindObject returns the first match found.
                Dim newCustomer = newObjectSpace.FindObject(Of Customer)(New DevExpress.Data.Filtering.BinaryOperator("MobileNumber", CType(e.SelectedObjects(0), SellRecord).SellInvoice.Customer.MobileNumber))

                ' A customer whose MobileNumber is "0000" is not attached, so the return's
                ' Customer stays unset.
                If newCustomer.MobileNumber <> "0000" Then
                    newproductreturn.Customer = newCustomer
                End If
                ' MemoID and SpecialCustomerDiscount come from the first record's invoice only.
                newproductreturn.MemoID = CType(e.SelectedObjects(0), SellRecord).SellInvoice.MemoID
                newproductreturn.SpecialCustomerDiscount = CType(e.SelectedObjects(0), SellRecord).SellInvoice.SpecialCustomerDiscount
                Dim returnDetailView As DevExpress.ExpressApp.DetailView = Application.CreateDetailView(newObjectSpace, newproductreturn)
                returnDetailView.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                Dim svp As ShowViewParameters = New ShowViewParameters With {.CreatedView = returnDetailView}
                Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
            Case 2
                If e.SelectedObjects.Count = 0 Then
                    Exit Sub
                End If
                Dim newObjectSpace = Application.CreateObjectSpace()
                ' The invoice and the return share the new object space, so they are saved or
                ' discarded together with the invoice view.
                Dim newSellInvoice = newObjectSpace.CreateObject(Of SellInvoice)()
                Dim newproductreturn = newObjectSpace.CreateObject(Of ProductReturn)()
                For Each record As SellRecord In e.SelectedObjects
                    Dim newproductreturnrow = newObjectSpace.CreateObject(Of ProductReturnLines)()
                    newproductreturn.ProductReturnLines.Add(newproductreturnrow)
                    newproductreturnrow.Products = newObjectSpace.FindObject(Of Products)(New DevExpress.Data.Filtering.BinaryOperator("ProdID", record.Products.ProdID))
                    newproductreturnrow.Quantity = record.Quantity
                    newproductreturnrow.BoxQuantity = record.BoxQuantity
                    newproductreturnrow.PCSQuantity = record.PCSQuantity
                    newproductreturnrow.Discount = record.Discount
                    ' Unlike choice 1, this branch also carries each record's DiscountAmount.
                    newproductreturnrow.DiscountAmount = record.DiscountAmount
                    newproductreturnrow.Rate = record.SellRate
                    newproductreturnrow.BoxSellRate = record.BoxSellRate
                Next
                Dim newCustomer = newObjectSpace.FindObject(Of Customer)(New DevExpress.Data.Filtering.BinaryOperator("MobileNumber", CType(e.SelectedObjects(0), SellRecord).SellInvoice.Customer.MobileNumber))
                ' This branch compares against "00003" rather than "0000"; the matched customer is
                ' set on the invoice below either way.
                If newCustomer.MobileNumber <> "00003" Then
                    newproductreturn.Customer = newCustomer
                End If
                newproductreturn.MemoID = CType(e.SelectedObjects(0), SellRecord).SellInvoice.MemoID
                newproductreturn.SpecialCustomerDiscount = CType(e.SelectedObjects(0), SellRecord).SellInvoice.SpecialCustomerDiscount
                newSellInvoice.ProductReturn = newproductreturn
                newSellInvoice.Customer = newCustomer
                ' ReturnFromInvoice records the MemoID of the invoice the goods came from.
                newSellInvoice.ReturnFromInvoice = CType(e.SelectedObjects(0), SellRecord).SellInvoice.MemoID
                ' calculatedeposit runs only after ProductReturn and Customer are set on the
                ' invoice, so it can use both.
                newSellInvoice.calculatedeposit()
                Dim invoiceDetailView As DevExpress.ExpressApp.DetailView = Application.CreateDetailView(newObjectSpace, newSellInvoice)
                invoiceDetailView.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
                Dim svp As ShowViewParameters = New ShowViewParameters With {.CreatedView = invoiceDetailView}
                Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
        End Select
    End Sub

End Class
