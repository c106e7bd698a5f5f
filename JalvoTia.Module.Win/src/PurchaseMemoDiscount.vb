Public Class PurchaseMemoDiscount
    Public Sub New()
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

    Private Sub PMApplyDiscount_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles PMApplyDiscount.Execute
        ' Non-numeric input leaves sdisc at 0, so the check below ends the action.
        On Error Resume Next
        Dim sdisc As Double = InputBox("Enter Discount for products.", "Apply Discount", 5)
        If sdisc <= 0 Then
            Exit Sub
        End If

        Dim opurchase As PurchaseMemo = View.CurrentObject
        ' The same discount overwrites every buy record's Discount, and nothing is committed
        ' here.
        For Each obr As BuyRecords In opurchase.BuyRecords
            obr.Discount = sdisc
        Next
    End Sub
End Class
