' Adds two actions to views of dealers: a ledger report preview and a balance withdrawal. The
' ledger action finds its report by the display name stored in the program settings, then previews
' it filtered to the first selected dealer. The withdrawal popup is built in its own
' non-persistent object space and proposes an amount from the dealer's balance. On confirmation,
' the view's object space records a transaction with one payment line, commits it and refreshes
' the view.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports Microsoft.VisualBasic.DateAndTime
Imports DevExpress.ExpressApp.Model.NodeGenerators


Partial Public Class DealerController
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

    Private Sub DealerLedger_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles DealerLedger.Execute
        ' Nothing as the criteria takes whichever settings object is found first; its display name
        ' selects the ledger report.
        Dim progvar As ProgramSettings = ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        Dim reportObjectSpace As IObjectSpace = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        Dim reportData As IReportDataV2 = reportObjectSpace.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", progvar.DealerLedgerDisplayName))
        Dim repHandle As String = ReportDataProvider.ReportsStorage.GetReportContainerHandle(reportData)

        Dim reportController As ReportServiceController = Frame.GetController(Of ReportServiceController)()

        If reportController IsNot Nothing Then
            ' Only the first selected dealer is used, so the preview shows a single dealer's
            ' ledger by Oid.
            Dim dealerFilter As CriteriaOperator = CriteriaOperator.Parse("[Oid] = ?", CType(e.SelectedObjects(0), Dealer).Oid)
            reportController.ShowPreview(repHandle, dealerFilter)
        End If
    End Sub
    Private Sub DealerBalanceWithdrawalAction_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles DealerBalanceWithdrawalAction.Execute
        Dim withdrawalObj = CType(e.PopupWindowViewCurrentObject, DealerBalanceWithdrawal)
        ' A zero or negative amount records nothing and commits nothing.
        If withdrawalObj.Amount > 0 Then
            Dim selectedDealer As Dealer = CType(View.SelectedObjects(0), Dealer)

            Dim newTransaction As Transaction = ObjectSpace.CreateObject(Of Transaction)()
            newTransaction.TransactionDate = withdrawalObj.WithdrawalDate
            newTransaction.TransactionType = Transaction.trtype.BalanceWithdrawal
            newTransaction.TransactionSummary = "Balance Withdrawal " & withdrawalObj.Description
            newTransaction.Dealer = selectedDealer
            Dim payment = ObjectSpace.CreateObject(Of ModeOfPayment)()
            ' The popup's ledger belongs to another object space, so the same account is looked up
            ' here by AccountName and must match a stored name.
            payment.AccountLedger = ObjectSpace.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", withdrawalObj.AccountLedger.AccountName))
            payment.Amount = withdrawalObj.Amount
            payment.Details = withdrawalObj.Description
            newTransaction.ModeOfPayments.Add(payment)
            newTransaction.Save()
            ObjectSpace.CommitChanges()

            ' The refresh shows the new transaction's effect on the dealer.
            View.Refresh()
        End If
    End Sub
    Private Sub DealerBalanceWithdrawalAction_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles DealerBalanceWithdrawalAction.CustomizePopupWindowParams
        Dim popupObjectSpace = TryCast(Application.CreateObjectSpace(GetType(DealerBalanceWithdrawal)), NonPersistentObjectSpace)
        Dim NewWithdrawal = popupObjectSpace.CreateObject(Of DealerBalanceWithdrawal)()
        NewWithdrawal.WithdrawalDate = Now
        ' The dealer's balance is negated, so a FinalStand of -250 proposes 250, while a positive
        ' balance proposes a negative amount.
        NewWithdrawal.Amount = CType(View.SelectedObjects(0), Dealer).FinalStand * -1
        Dim createdView = Application.CreateDetailView(popupObjectSpace, NewWithdrawal)
        ' Edit mode lets the user change the date, amount, description and ledger before
        ' confirming.
        createdView.ViewEditMode = ViewEditMode.Edit
        e.View = createdView
    End Sub

End Class
