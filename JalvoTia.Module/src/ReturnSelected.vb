Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

Partial Public Class ReturnSelected
    Inherits ViewController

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

    ''' <summary>
    ''' Each selected purchase line becomes a return line with the same quantity, discount and rate.
    ''' Dealer and memo ID come from the first selected line only. Opens a new object space for the
    ''' return, so nothing is added to the purchase memo's object space and nothing is saved until
    ''' the user saves the return view.
    ''' </summary>
    Private Sub ReturnSelectedItem_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles ReturnSelectedItem.Execute
        If (e.SelectedObjects.Count = 0) Then
            Return
        End If
        Dim os As IObjectSpace = Application.CreateObjectSpace
        Dim newRet As ReturntoDealer = os.CreateObject(Of ReturntoDealer)()
        For Each bye As BuyRecords In e.SelectedObjects
            Dim newReturnLine As ReturnToDealerLines = os.CreateObject(Of ReturnToDealerLines)()
            ' Looks the product up again by ProdID so the line refers to a Products object from
            ' the return's own object space.
            newReturnLine.Products = os.FindObject(Of Products)(New BinaryOperator("ProdID", bye.Products.ProdID))
            newReturnLine.Quantity = bye.Quantity
            newReturnLine.Discount = bye.Discount
            newReturnLine.Rate = Convert.ToDouble(bye.Rate)
            newRet.ReturnToDealerLines.Add(newReturnLine)
        Next
        Dim tempDealer As Dealer = os.FindObject(Of Dealer)(New BinaryOperator("MobileNumber", CType(e.SelectedObjects(0), BuyRecords).PurchaseMemo.Dealer.MobileNumber))
        ' A dealer whose mobile number is "0000" is never assigned, so the return is left without
        ' a dealer.
        If (tempDealer.MobileNumber <> "0000") Then
            newRet.Dealer = tempDealer
        End If
        newRet.MemoID = CType(e.SelectedObjects(0), BuyRecords).PurchaseMemo.MemoID

        Dim returnView As DetailView = Application.CreateDetailView(os, newRet)
        returnView.ViewEditMode = DevExpress.ExpressApp.Editors.ViewEditMode.Edit
        Dim svp As New ShowViewParameters()
        svp.CreatedView = returnView
        Application.ShowViewStrategy.ShowView(svp, New ShowViewSource(Nothing, Nothing))
    End Sub
End Class
