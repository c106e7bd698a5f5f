' Adds customer actions: recording a concession, recording a balance withdrawal, archiving
' customers and previewing a customer ledger report. Each popup action works in two steps.
' CustomizePopupWindowParams creates an editable detail view over a new input object in a separate
' object space. Execute then reads that object, builds a Transaction for the first selected
' customer in the view's own object space and commits it. The ledger report is looked up in the
' report object space by a display name stored in ProgramSettings.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Data.Filtering

Partial Public Class CustomerController
    Inherits ViewController


    Public Sub New()
        InitializeComponent()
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

    Private Sub Concession_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles Concession.Execute
        Dim oConcession = CType(e.PopupWindowViewCurrentObject, Concession)
        ' A zero or negative amount closes the popup without creating anything.
        If oConcession.ConcessionAmount > 0 Then
            ' Only the first selected customer receives the transaction, even when several are
            ' selected.
            Dim oSelectedCustomer As Customer = DirectCast(View.SelectedObjects(0), Customer)
            Dim oTransaction = ObjectSpace.CreateObject(Of Transaction)()
            oTransaction.TransactionDate = oConcession.ConcessionDate
            ' The concession is stored as OptionalDeposit on a Concession-type transaction. A
            ' summary might read "Concession by X due to Y".
            oTransaction.OptionalDeposit = oConcession.ConcessionAmount
            oTransaction.TransactionType = Transaction.trtype.Concession
            oTransaction.TransactionSummary = "Concession by " & oConcession.ReferredBy & " due to " & oConcession.Description
            oTransaction.Customer = oSelectedCustomer


            ' Saving and then committing persists the new transaction. The refresh that follows
            ' lets the view pick up the committed data.
            oTransaction.Save()
            ObjectSpace.CommitChanges()
            View.Refresh()
        End If
    End Sub

    Private Sub Concession_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles Concession.CustomizePopupWindowParams
        ' The popup object lives in its own object space, so the Concession itself is never
        ' committed through the view's ObjectSpace. Only its values are copied in Execute.
        Dim objectSpace As IObjectSpace = Application.CreateObjectSpace(GetType(Concession))
        Dim oConcession = objectSpace.CreateObject(Of Concession)()
        oConcession.ConcessionDate = Today
        Dim detailView As DetailView = Application.CreateDetailView(objectSpace, oConcession)
        detailView.ViewEditMode = ViewEditMode.Edit
        e.View = detailView
    End Sub

    Private Sub ArchiveCustomer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles ArchiveCustomer.Execute
        ' An empty selection shows a message and changes nothing.
        If e.SelectedObjects.Count = 0 Then
            Application.ShowViewStrategy.ShowMessage("Please select one or more customer to archive their transactions.", InformationType.Success, 3000, InformationPosition.Bottom)
        Else
            For Each oCustomer As Customer In e.SelectedObjects
                oCustomer.Archived = True
            Next
            ' A single commit saves the Archived flag for all selected customers at once.
            ObjectSpace.CommitChanges()
            Application.ShowViewStrategy.ShowMessage("Selected customer has been archived.", InformationType.Success, 3000, InformationPosition.Bottom)
        End If

    End Sub

    Private Sub CustomerLedger_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles CustomerLedger.Execute
        ' With no criteria, this returns the first ProgramSettings object found. Its
        ' CustomerLedgerDisplayName selects the report by its DisplayName.
        Dim oProgramSetting = ObjectSpace.FindObject(Of ProgramSettings)(Nothing)
        Dim os As IObjectSpace = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        Dim oReport As IReportDataV2 = os.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", oProgramSetting.CustomerLedgerDisplayName))
        ' The container handle identifies the stored report for ShowPreview.
        Dim stringHandle = ReportDataProvider.ReportsStorage.GetReportContainerHandle(oReport)
        Dim oReportServiceController = Frame.GetController(Of ReportServiceController)()
        ' If the frame has no ReportServiceController, the action does nothing.
        If oReportServiceController IsNot Nothing Then
            ' Limits the report data to the first selected customer by matching its Oid.
            Dim oPrintCriteria = CriteriaOperator.Parse("[Oid] = ?", CType(e.SelectedObjects.Item(0), Customer).Oid)
            oReportServiceController.ShowPreview(stringHandle, oPrintCriteria)
        End If

    End Sub

    Private Sub BalanceWithdrawal_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles BalanceWithdrawal.Execute
        Dim oBalanceWithdrawal = CType(e.PopupWindowViewCurrentObject, BalanceWithdrawal)
        ' Only a positive amount creates a withdrawal.
        If oBalanceWithdrawal.Amount > 0 Then
            Dim oSelectedCustomer As Customer = DirectCast(View.SelectedObjects(0), Customer)
            Dim oTransaction = ObjectSpace.CreateObject(Of Transaction)()
            oTransaction.TransactionDate = oBalanceWithdrawal.WithdrawalDate
            oTransaction.TransactionType = Transaction.trtype.BalanceWithdrawal
            oTransaction.TransactionSummary = "Balance Withdrawal " & oBalanceWithdrawal.Description
            oTransaction.Customer = oSelectedCustomer
            ' The withdrawal amount is recorded as a debit in a ModeOfPayment line attached to the
            ' transaction, not as a field of the transaction itself.
            Dim oModeOfPayments = ObjectSpace.CreateObject(Of ModeOfPayment)()
            ' The ledger chosen in the popup belongs to another object space, so a ledger with the
            ' same AccountName is looked up again in this ObjectSpace before it is assigned.
            oModeOfPayments.AccountLedger = ObjectSpace.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", oBalanceWithdrawal.AccountLedger.AccountName))
            oModeOfPayments.AmountDebit = oBalanceWithdrawal.Amount
            oModeOfPayments.Details = oBalanceWithdrawal.Description
            oTransaction.ModeOfPayments.Add(oModeOfPayments)

            oTransaction.Save()
            ObjectSpace.CommitChanges()
            View.Refresh()
        End If
    End Sub

    Private Sub BalanceWithdrawal_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles BalanceWithdrawal.CustomizePopupWindowParams
        ' BalanceWithdrawal is handled in a non-persistent object space, so the popup object is
        ' never saved.
        Dim objectSpace As NonPersistentObjectSpace = TryCast(Application.CreateObjectSpace(GetType(BalanceWithdrawal)), NonPersistentObjectSpace)
        Dim oBalanceWithdrawal = objectSpace.CreateObject(Of BalanceWithdrawal)()
        oBalanceWithdrawal.WithdrawalDate = Now()
        ' The amount is prefilled with the customer's FinalBalance, so accepting the default
        ' withdraws the whole balance. For example, a balance of 250 gives a debit of 250.
        oBalanceWithdrawal.Amount = CType(View.SelectedObjects(0), Customer).FinalBalance

        Dim detailView = Application.CreateDetailView(objectSpace, oBalanceWithdrawal)
        detailView.ViewEditMode = ViewEditMode.Edit
        e.View = detailView
    End Sub
End Class
