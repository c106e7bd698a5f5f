Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Partial Public Class RewardPoint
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

    Private Sub ApplyRewardPointAction_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ApplyRewardPointAction.Execute

        ' Cancel, blank or non-numeric input fails the conversion. The error is skipped and rpto
        ' stays 0, so the method exits.
        On Error Resume Next
        Dim rpto As Integer = InputBox("Enter Reward Point Amount.", "Apply Reward Point")
        If rpto = 0 Then
            Exit Sub
        End If

        Dim invoice As SellInvoice = CType(View.CurrentObject, SellInvoice)
        ' Only amounts above the remaining balance are rejected. An accepted amount replaces
        ' UsedRewardPoint rather than adding to it.
        If rpto > invoice.Customer.RemainingRewardPoint Then
            MsgBox("Customer has " & invoice.Customer.RemainingRewardPoint & " reward point remaining. Try again with a lower value.")
        Else
            invoice.UsedRewardPoint = rpto
        End If
    End Sub
End Class
