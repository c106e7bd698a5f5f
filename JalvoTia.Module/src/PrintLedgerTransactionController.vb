' Builds a printable statement for one account ledger over a date range the user picks, and shows
' it in a report preview. The popup's parameter handler supplies an unsaved LedgerDateParameter in
' a detail view. When the user confirms, the execute handler reads its start and end dates and
' computes an opening balance from every entry dated before the start. It then turns each payment,
' outgoing transfer, incoming transfer and expense inside the range into a LedgerTransaction row.
' Those rows become the data source of a stored report whose display name comes from
' ProgramSettings.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.ReportsV2
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraReports.UI

Public Class PrintLedgerTransactionController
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
    ''' Runs after the popup is confirmed, so the dialog object prepared in
    ''' CustomizePopupWindowParams is available as the popup view's current object.
    ''' </summary>
    Private Sub PopupWindowShowAction1_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles PopupWindowShowAction1.Execute


        Dim DateParameter = CType(e.PopupWindowViewCurrentObject, LedgerDateParameter)
        Dim fdate As Date = DateParameter.StartDate
        Dim ldate As Date = DateParameter.EndDate

        Dim LedgerObjectspace = Application.CreateObjectSpace
        ' Passing Nothing as the criteria returns a ProgramSettings object without any filtering.
        ' Its LedgerTransactionDisplayName later picks which stored report layout is loaded.
        Dim ProgramSetting As ProgramSettings = LedgerObjectspace.FindObject(Of ProgramSettings)(Nothing)


        ' Only the first selected ledger is reported, even when several rows are selected.
        Dim CurrentLedger As AccountLedger = CType(e.SelectedObjects(0), AccountLedger)

        ' Rows are plain in-memory objects collected here and handed to the report. They are not
        ' added to any object space.
        Dim ListofTransactions As New BindingList(Of LedgerTransaction)

        ' Each source sums only the entries dated strictly before the start date. Mode-of-payment
        ' entries add their Amount and subtract AmountDebit, the same way in-range rows treat them
        ' as credit and debit.
        Dim openingModeOfPaymentBalance = Aggregate x In CurrentLedger.ModeofPayment Where x.Transaction.TransactionDate < fdate Into bal = Sum(x.Amount - x.AmountDebit)
        Dim openingFromAccountTransferBalance = Aggregate x In CurrentLedger.FromAccountTransfer Where x.TransferDate < fdate Into bal = Sum(x.TotalAmount)
        Dim openingToAccountTransferBalance = Aggregate x In CurrentLedger.ToAccountTransfers Where x.TransferDate < fdate Into bal = Sum(x.TotalAmount)
        Dim openingexpensebalance = Aggregate x In CurrentLedger.Expenses Where x.TransactionDate < fdate Into bal = Sum(x.Amount)

        ' Payment net amounts and incoming transfers raise the opening figure, while outgoing
        ' transfers and expenses lower it, all on top of InitialBalance. Example: payments net
        ' 500, transfers out 200, transfers in 100, expenses 50 and initial balance 1000 give 500
        ' - 200 + 100 - 50 + 1000 = 1350.
        Dim BeginningBalance = ((openingModeOfPaymentBalance - openingFromAccountTransferBalance) + openingToAccountTransferBalance) - openingexpensebalance + CurrentLedger.InitialBalance

        ' The upper bound is midnight after EndDate, so entries with a time of day on the last day
        ' are still included. For example, an EndDate of 10 March at 00:00 keeps anything before
        ' 11 March at 00:00.
        For Each mop In CurrentLedger.ModeofPayment.Where(Function(x) x.Transaction.TransactionDate >= fdate And x.Transaction.TransactionDate < ldate.AddDays(1))
            Dim trans = New LedgerTransaction
            trans.TransactionDate = mop.Transaction.TransactionDate
            trans.TransactionDetails = mop.Transaction.TransactionSummary
            trans.Debit = mop.AmountDebit
            trans.Credit = mop.Amount
            ' Balance holds only this entry's net movement, and every row carries the same
            ' PreviousBalance. Any running total has to be formed from these two fields.
            trans.Balance = mop.Amount - mop.AmountDebit
            trans.PreviousBalance = BeginningBalance
            trans.LedgerName = CurrentLedger.AccountName
            ListofTransactions.Add(trans)
        Next

        ' Transfers leaving this ledger become debit rows with a negative movement.
        For Each trans In CurrentLedger.FromAccountTransfer.Where(Function(x) x.TransferDate >= fdate And x.TransferDate < ldate.AddDays(1))
            Dim ledgtran As New LedgerTransaction
            ledgtran.TransactionDate = trans.TransferDate
            ledgtran.TransactionDetails = trans.FromAccount.AccountName & " to " & trans.ToAccount.AccountName & " transfer."
            ledgtran.Debit = trans.TotalAmount
            ledgtran.Credit = 0D
            ledgtran.Balance = 0D - trans.TotalAmount
            ledgtran.PreviousBalance = BeginningBalance
            ledgtran.LedgerName = CurrentLedger.AccountName
            ListofTransactions.Add(ledgtran)
        Next

        ' Transfers arriving at this ledger become credit rows with a positive movement.
        For Each trans In CurrentLedger.ToAccountTransfers.Where(Function(x) x.TransferDate >= fdate And x.TransferDate < ldate.AddDays(1))
            Dim ledgtran As New LedgerTransaction
            ledgtran.TransactionDate = trans.TransferDate
            ledgtran.TransactionDetails = trans.FromAccount.AccountName & " to " & trans.ToAccount.AccountName & " transfer."
            ledgtran.Credit = trans.TotalAmount
            ledgtran.Debit = 0D
            ledgtran.Balance = trans.TotalAmount
            ledgtran.PreviousBalance = BeginningBalance
            ledgtran.LedgerName = CurrentLedger.AccountName
            ListofTransactions.Add(ledgtran)
        Next

        ' Rows are appended by source group, with payments first and expenses last, rather than
        ' sorted by date.
        For Each expensetran In CurrentLedger.Expenses.Where(Function(x) x.TransactionDate >= fdate And x.TransactionDate < ldate.AddDays(1))
            Dim ledgtran As New LedgerTransaction
            ledgtran.TransactionDate = expensetran.TransactionDate
            ledgtran.TransactionDetails = "Expense " & expensetran.ExpenseHead.ExpenseType & " " & expensetran.Subject
            ledgtran.Debit = expensetran.Amount
            ledgtran.Credit = 0D
            ledgtran.Balance = 0 - expensetran.Amount
            ledgtran.PreviousBalance = BeginningBalance
            ledgtran.LedgerName = CurrentLedger.AccountName
            ListofTransactions.Add(ledgtran)
        Next

        ' Commits the current view's object space. The ledger rows built above are not part of it.
        View.ObjectSpace.CommitChanges()


        ' Report definitions live in their own object space from the reports module. The stored
        ' report is found by matching DisplayName against the configured name.
        Dim rosObjectspace = ReportDataProvider.ReportObjectSpaceProvider.CreateObjectSpace(GetType(ReportDataV2))
        Dim ReportData = rosObjectspace.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", ProgramSetting.LedgerTransactionDisplayName))
        Dim report = ReportDataProvider.ReportsStorage.LoadReport(ReportData)
        ' Binding the in-memory list replaces whatever data source the stored layout had.
        report.DataSource = ListofTransactions
        report.ShowPreviewDialog()

    End Sub

    ''' <summary>
    ''' Runs before the popup opens. A non-persistent object space hosts a fresh LedgerDateParameter
    ''' so the entered dates are never saved, and its detail view becomes the popup content.
    ''' </summary>
    Private Sub PopupWindowShowAction1_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles PopupWindowShowAction1.CustomizePopupWindowParams
        Dim objectSpace As NonPersistentObjectSpace = CType(Application.CreateObjectSpace(GetType(LedgerDateParameter)), NonPersistentObjectSpace)
        Dim details As LedgerDateParameter = objectSpace.CreateObject(Of LedgerDateParameter)()
        Dim detailView As DetailView = Application.CreateDetailView(details)
        e.View = detailView

    End Sub
End Class
