' The controller runs two popup actions on CashHandOver records. HandOverCash opens a new
' hand-over in its own object space, prefilled to start the day after the current user's latest
' hand-over ended. AdminApprovePopup first shows an AccountLedgerTransfer built from the selected
' hand-over, then, when confirmed, marks that hand-over approved with today's date and commits the
' view's object space.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Public Class CashHandOverController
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

    Private Sub HandOverCash_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles HandOverCash.CustomizePopupWindowParams
        Dim Os As IObjectSpace = Application.CreateObjectSpace()
        Dim handover As CashHandOver = Os.CreateObject(Of CashHandOver)()

        ' The maximum HandOverDate is taken only over hand-overs whose FromUser is the current
        ' user; it is null when that user has none, and the start date then keeps its default.
        Dim lastHandoverDate As Date? = CType(Os.Evaluate(GetType(CashHandOver), CriteriaOperator.Parse("Max(HandOverDate)"), CriteriaOperator.Parse("FromUser.Oid=CurrentUserID()")), Date?)
        Dim handedOverCash As CashHandOver = Nothing

        If lastHandoverDate.HasValue Then
            ' This reloads the record that carries the latest date, so its end date can be read.
            handedOverCash = Os.FindObject(Of CashHandOver)(CriteriaOperator.Parse("HandOverDate=? AND FromUser.Oid=CurrentUserID()", lastHandoverDate))
        End If

        If handedOverCash IsNot Nothing Then
            ' A previous period ending on the 10th makes the new one start on the 11th.
            handover.TransactionStartDate = handedOverCash.TransactionEndDate.AddDays(1)
        End If

        e.View = Application.CreateDetailView(Os, "CashHandOver_DetailView_By_User", True, handover)
    End Sub

    Private Sub AdminApprovePopup_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles AdminApprovePopup.Execute
        Dim handover As CashHandOver = CType(e.SelectedObjects(0), CashHandOver)
        handover.Approved = True
        handover._approvedOnDate = Today
        handover.Save()
        View.ObjectSpace.CommitChanges()
        Application.ShowViewStrategy.ShowMessage("Cash Hand Over request has been approved.", InformationType.Success, 3000, InformationPosition.Top)
        View.Refresh()
    End Sub

    Private Sub AdminApprovePopup_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles AdminApprovePopup.CustomizePopupWindowParams
        Dim osLocal As IObjectSpace = Application.CreateObjectSpace()
        Dim handover As CashHandOver = CType(View.SelectedObjects(0), CashHandOver)

        ' The transfer lives in a separate object space, so cancelling the popup discards it.
        Dim transfer As AccountLedgerTransfer = osLocal.CreateObject(Of AccountLedgerTransfer)()
        transfer.TransferDate = Today
        transfer.TotalAmount = handover.Amount
        transfer.TransferCost = handover.TransferCost
        transfer.RateBase = handover.RateBase
        ' FromAccount is looked up again by Oid because the hand-over belongs to the view's object
        ' space, not to osLocal.
        transfer.FromAccount = osLocal.FindObject(Of AccountLedger)(New BinaryOperator("Oid", handover.FromAccount.Oid))

        e.View = Application.CreateDetailView(osLocal, "AccountLedgerTransfer_CashHandOver", True, transfer)
    End Sub

    Private Sub HandOverCash_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles HandOverCash.Execute
        View.Refresh()
        Application.ShowViewStrategy.ShowMessage("Cash hand over request has been submitted.", InformationType.Success, 3000, InformationPosition.Top)
    End Sub
End Class
