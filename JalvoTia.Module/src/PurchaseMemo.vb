' Defines two persistent business objects: a purchase memo from a dealer and a return to a dealer.
' Each one rebuilds a linked accounting Transaction when it is saved in a top-level session.
' OnSaving deletes any existing Transaction and then calls createtransaction. That method copies
' the date, dealer and payments into a new Transaction: either one cash payment for the whole
' Deposit, or one payment per ModeOfPaymentInvoice. Totals are persistent aliases computed from
' the child collections, and updatedeposit resets Deposit to the sum of the payment invoices.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Globalization

''' <summary>
''' There are two save rules. When payment invoices exist, their amounts must add up to Deposit. A
''' memo whose dealer has mobile number '0000' (the dealer AfterConstruction assigns by default)
''' must have Deposit equal to Total, so it carries no due. The appearance rule paints Discount
''' white on red in the detail view whenever it is positive.
''' </summary>
<DefaultClassOptions, DefaultProperty("MemoID"), ImageName("BO_Contract")>
<ListViewFilter("All Invoice", "[PurchaseDate] Is Not Null")>
<ListViewFilter("Today's Invoice", "IsOutlookIntervalToday([PurchaseDate])")>
<RuleCriteria("", DefaultContexts.Save, "ModeOfPaymentInvoices.SUM(Amount)=Deposit", "Mode of payment total must be equal to deposit", SkipNullOrEmptyValues:=False, TargetCriteria:="ModeOfPaymentInvoices.Count()>0")>
<RuleCriteria("DefaultDealerDue", DefaultContexts.Save, "Deposit=Total", "Default Dealer can not have due", TargetCriteria:="Dealer.MobileNumber='0000'")>
<Appearance("MarkDiscountApplied", Criteria:="Discount > 0", AppearanceItemType:="ViewItem", FontColor:="White", BackColor:="Red", TargetItems:="Discount", Context:="DetailView")>
Public Class PurchaseMemo
    Inherits BaseObject

    Private _loadProductsFrom As Dealer

    Private _totalWithExpense As Decimal

    Private _totalExpense As Decimal

    Dim _purchaseMemoStatus As MemoStatus

    Private _transaction As Transaction

    Private _dealer As Dealer

    Dim _chequeDetails As String

    Private _deposit, _total As Double

    Private _memoID As String

    Private _notes As String

    Dim _purchaseDate As Date

    Private newitem As Boolean = False

    Private _image As System.Drawing.Image

    Public Sub New(ByVal session As Session)

        MyBase.New(session)

    End Sub

    Dim _discount As Double

    ''' <summary>
    ''' Creates a fresh Transaction and assigns it to this memo, so any earlier Transaction must
    ''' already be removed, as OnSaving does. Dealer must be set, because its DealerName is read for
    ''' the summary.
    ''' </summary>
    Public Sub createtransaction()
        Transaction = New Transaction(Session)
        Transaction.TransactionDate = PurchaseDate
        Transaction.TransactionType = Transaction.trtype.Purchase
        Transaction.TransactionSummary = "Purchase from " & Dealer.DealerName & " MemoID " & MemoID
        Transaction.Dealer = Dealer
        ' The enum is tested as a Boolean, so Pending (0) adds no payments and no OptionalDeposit,
        ' while Completed (1) and Received (2) both do.
        If PurchaseMemoStatus Then
            If ModeOfPaymentInvoices.Count = 0 Then
                Dim modofpayment As ModeOfPayment = New ModeOfPayment(Session)
                ' The null-conditional passes Nothing when the memo has no employee. If no default
                ' ledger comes back, the payment falls back to the ledger named "Cash".
                Dim defaultcash As AccountLedger = returndefaultcash(Employee?.Counter)
                If defaultcash IsNot Nothing Then
                    modofpayment.AccountLedger = defaultcash
                Else
                    modofpayment.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
                End If

                modofpayment.AmountDebit = Deposit
                modofpayment.Details = "Purchase Memo: " & MemoID
                Transaction.ModeOfPayments.Add(modofpayment)
            Else

                ' Adds one payment per invoice line. Each ledger is looked up again by its account
                ' name in this session rather than taken from the invoice object itself.
                For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                    Dim payment As ModeOfPayment = New ModeOfPayment(Session)
                    payment.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                    payment.AmountDebit = mpi.Amount
                    payment.Details = mpi.Details
                    Transaction.ModeOfPayments.Add(payment)
                Next

            End If
            Transaction.OptionalDeposit = Total

        End If

        ' Links the transaction back to this memo and marks it synced before saving it in the same
        ' session.
        Transaction.PurchaseMemo = Me

        Transaction.Synced = True
        Transaction.Save()
    End Sub

    ''' <summary>
    ''' Runs only in the outermost session. Without the parent-session and nested-unit checks,
    ''' committing a nested edit would build a transaction there as well as at the final commit.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        Dim objectLayer As SessionObjectLayer = TryCast(Session.ObjectLayer, SessionObjectLayer)

        If objectLayer IsNot Nothing AndAlso objectLayer.ParentSession IsNot Nothing Then Return

        If TypeOf Session Is NestedUnitOfWork Then Return
        If IsDeleted Then Exit Sub

        ' Deleting the old transaction before creating the new one keeps a single transaction per
        ' memo, even though every save rebuilds it.
        If _transaction IsNot Nothing Then
            _transaction.Delete()
        End If
        createtransaction()

        ' Product updates happen only for Completed, not Received, and they run again on every
        ' top-level save of a completed memo. Lines with zero or negative quantity are skipped.
        If PurchaseMemoStatus = MemoStatus.Completed Then
            For Each buyy As BuyRecords In BuyRecords
                If buyy.Quantity > 0 Then
                    buyy.Products.updateapr(True, buyy.Quantity, buyy.EffectiveRate, 0.0R, False)
                    buyy.Products.LPR = Convert.ToDouble(buyy.EffectiveRate)
                    ' The box rate is the per-piece effective rate times BoxToPcs, for example 10
                    ' × 12 = 120. It is written only when boxes were bought or a box holds a
                    ' single piece.
                    If buyy.BoxQuantity > 0 OrElse buyy.Products.BoxToPcs = 1 Then
                        buyy.Products.BoxPurchaseRate = buyy.EffectiveRate * buyy.Products.BoxToPcs
                    End If
                    buyy.Products.LastPurchasedFrom = Dealer.DealerWithMobile
                    buyy.Products.Save()
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' On Error Resume Next skips any failing statement and continues. For example, with no
    ''' ProgramSettings record, prog is Nothing, so the status assignment is skipped and the status
    ''' stays Pending.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        On Error Resume Next
        Dim prog As ProgramSettings = Session.FindObject(Of ProgramSettings)(Nothing)
        ' Formatting and parsing Now with the same pattern drops fractional seconds, for example
        ' 10:15:30.789 becomes 10:15:30.
        PurchaseDate = Date.ParseExact(Date.Now.ToString("dd/MM/yyyy HH:mm:ss"), "dd/MM/yyyy HH:mm:ss", CultureInfo.CurrentCulture)
        PurchaseMemoStatus = prog.PurchaseMemoStatus
        Deposit = 0
        ' Employee is read-only, so the backing field is set directly, keyed by the current user's
        ' ID. The warehouse is copied from that employee.
        _employee = Session.GetObjectByKey(Of Employee)(DevExpress.ExpressApp.SecuritySystem.CurrentUserId)
        If _employee IsNot Nothing Then
            _wareHouseName = Employee.WarehouseName
        End If
        MemoSynced = False
        ' Defaults to the dealer with mobile number '0000', which the DefaultDealerDue rule
        ' checks.
        Dealer = Session.FindObject(Of Dealer)(New BinaryOperator("MobileNumber", "0000"))
    End Sub

    Public Property PurchaseDate As Date
        Get
            Return _purchaseDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(NameOf(PurchaseDate), _purchaseDate, value)
            ' Copies the new date to each buy line, but not while loading from the database, so
            ' loading does not mark the lines as changed.
            If Not IsLoading Then
                For Each buyr As BuyRecords In BuyRecords
                    buyr.BuyDate = PurchaseDate
                Next
            End If

        End Set
    End Property

    ''' <summary>
    ''' MiscExpense plus the sum of line totals minus Discount, for example 50 + 1000 − 30 = 1020.
    ''' </summary>
    <PersistentAlias("MiscExpense + BuyRecords.Sum(Total)-Discount")>
    Public ReadOnly Property Total As Double
        Get
            Return EvaluateAlias(NameOf(Total))
        End Get
    End Property

    <PersistentAlias("Expenses.SUM(Amount)")>
    Public ReadOnly Property TotalExpense As Decimal
        Get
            Return EvaluateAlias(NameOf(TotalExpense))

        End Get
    End Property

    ''' <summary>
    ''' Adds petty-cash expenses to Total, for example 1020 + 200 = 1220.
    ''' </summary>
    <PersistentAlias("TotalExpense+Total")>
    Public ReadOnly Property TotalWithExpense As Decimal
        Get
            Return EvaluateAlias(NameOf(TotalWithExpense))
        End Get

    End Property

    Public Property Discount As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)

            SetPropertyValue(NameOf(Discount), _discount, value)

        End Set
    End Property

    Public Property Deposit As Double
        Get
            Return _deposit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(Deposit), _deposit, value)
        End Set
    End Property


    ''' <summary>
    ''' Writes the field directly, bypassing SetPropertyValue, so no change is raised unless
    ''' forcechange is True. In that case the old and new values are reported explicitly.
    ''' </summary>
    Public Sub updatedeposit(forcechange As Boolean)
        Dim oldval As Nullable(Of Decimal) = _deposit
        _deposit = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange Then
            OnChanged(NameOf(Deposit), oldval, _deposit)
        End If
    End Sub

    Dim _miscexpense As Double
    Public Property MiscExpense As Double
        Get
            Return _miscexpense
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(MiscExpense), _miscexpense, value)

        End Set
    End Property

    Public Property MemoID As String
        Get
            Return _memoID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(MemoID), _memoID, value)
        End Set
    End Property

    <VisibleInDetailView(False)>
    Public Property MemoSynced As Boolean
        Get
            Return _memoSynced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(NameOf(MemoSynced), _memoSynced, value)
        End Set
    End Property

    ''' <summary>
    ''' A public backing field stored in the column "WarehouseName". It is set only in
    ''' AfterConstruction and exposed read-only through WareHouseName.
    ''' </summary>
    <Persistent("WarehouseName")>
    Public _wareHouseName As Warehouse

    Private _memoSynced As Boolean

    <PersistentAlias("_wareHouseName")>
    Public ReadOnly Property WareHouseName As Warehouse
        Get
            Return _wareHouseName
        End Get
    End Property

    <Size(200)>
    Public Property Notes As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(Notes), _notes, value)
        End Set
    End Property

    <Size(100)>
    Public Property PurchaseMemoStatus As MemoStatus
        Get
            Return _purchaseMemoStatus
        End Get
        Set(ByVal value As MemoStatus)
            SetPropertyValue(NameOf(PurchaseMemoStatus), _purchaseMemoStatus, value)
        End Set
    End Property

    <RuleRequiredField()>
    <Association("PurchaseMemos-Dealer")>
    Public Property Dealer As Dealer
        Get
            Return _dealer
        End Get
        Set(ByVal value As Dealer)
            SetPropertyValue(NameOf(Dealer), _dealer, value)
        End Set
    End Property

    <Aggregated()>
    <Association("BuyRecords-PurchaseMemo")>
    Public ReadOnly Property BuyRecords As XPCollection(Of BuyRecords)
        Get
            Return GetCollection(Of BuyRecords)(NameOf(BuyRecords))
        End Get
    End Property

    <PersistentAlias("_employee")>
    Public ReadOnly Property Employee As Employee
        Get
            Return _employee
        End Get
    End Property

    ''' <summary>
    ''' Stored in the column "Employee" and filled from the current user in AfterConstruction.
    ''' </summary>
    <Persistent("Employee")>
    Public _employee As Employee

    <Aggregated()>
    Public Property Transaction As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            SetPropertyValue(NameOf(Transaction), _transaction, value)
        End Set
    End Property

    ''' <summary>
    ''' ImmediatePostData posts the choice at once. A changed, non-null value also replaces Dealer,
    ''' but only for edits, not while loading or saving.
    ''' </summary>
    <VisibleInListView(False)>
    <ImmediatePostData(True)>
    Public Property LoadProductsFrom As Dealer
        Get
            Return _loadProductsFrom
        End Get
        Set(ByVal value As Dealer)
            Dim changed As Boolean = SetPropertyValue(NameOf(LoadProductsFrom), _loadProductsFrom, value)
            If Not (IsLoading OrElse IsSaving) Then
                If changed AndAlso value IsNot Nothing Then
                    Dealer = value

                End If
            End If
        End Set
    End Property

    <Association("PurchaseMemo-ModeOfPaymentInvoices")>
    <Aggregated()>
    Public ReadOnly Property ModeOfPaymentInvoices As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)(NameOf(ModeOfPaymentInvoices))
        End Get
    End Property

    <Association("PurchaseMemo-PettyCashs")>
    Public ReadOnly Property Expenses As XPCollection(Of PettyCash)
        Get
            Return GetCollection(Of PettyCash)(NameOf(Expenses))
        End Get
    End Property

    <PersistentAlias("BuyRecords.Sum(Quantity)")>
    Public ReadOnly Property TotalQuantity As Integer
        Get
            Return EvaluateAlias(NameOf(TotalQuantity))
        End Get
    End Property

    ''' <summary>
    ''' Received is pinned to 2, so Completed is 1 and Pending is 0, which is the value
    ''' createtransaction treats as unpaid.
    ''' </summary>
    Public Enum MemoStatus
        Pending
        Completed
        Received = 2
    End Enum

End Class

''' <summary>
''' Uses the same deposit-equals-payments rule as PurchaseMemo. It has no default-dealer rule and no
''' required Dealer.
''' </summary>
<DefaultClassOptions>
<RuleCriteria("", DefaultContexts.Save, "ModeOfPaymentInvoices.SUM(Amount)=Deposit", "Mode of payment total must be equal to deposit", SkipNullOrEmptyValues:=False, TargetCriteria:="ModeOfPaymentInvoices.Count()>0")>
Public Class ReturntoDealer
    Inherits BaseObject

    Private _returnToDealerSynced As Boolean

    Dim _deposit As Double

    Private _transaction As Transaction

    Private _returnDate As Date

    Private _trNum As String

    Private _notes As String

    Private _memoID As String

    Private _total As Double

    Private _rate As Double

    Private _quantity As Double

    Private _discount As Double

    Private _dealer As Dealer

    Private _employee As Employee

    Public Sub New(ByVal session As Session)

        MyBase.New(session)

    End Sub

    Private _wareHouseName As Warehouse

    ''' <summary>
    ''' Unlike the purchase memo, payments are added whatever the state. They set Amount rather than
    ''' AmountDebit, the fallback is always the "Cash" ledger, and Total goes to OptionalDue. Dealer
    ''' must be set, because DealerName is read.
    ''' </summary>
    Public Sub createtransaction()
        Transaction = New Transaction(Session)
        Transaction.TransactionDate = ReturnDate
        Transaction.TransactionType = Transaction.trtype.ReturnToDealer
        Transaction.TransactionSummary = "Return to " & Dealer.DealerName & " MemoID " & MemoID
        Transaction.Dealer = Dealer
        If ModeOfPaymentInvoices.Count = 0 Then
            Dim modofpayment As ModeOfPayment = New ModeOfPayment(Session)
            modofpayment.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
            modofpayment.Amount = Deposit
            modofpayment.Details = "Return To Dealer: " & MemoID
            Transaction.ModeOfPayments.Add(modofpayment)
        Else

            For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                Dim payment As ModeOfPayment = New ModeOfPayment(Session)
                payment.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                payment.Amount = mpi.Amount
                payment.Details = mpi.Details
                Transaction.ModeOfPayments.Add(payment)
            Next

        End If

        Transaction.OptionalDue = Total
        Transaction.ReturnToDealer = Me

        Transaction.Synced = True

        Transaction.Save()
    End Sub

    ''' <summary>
    ''' Checks only for a nested unit of work, then deletes and rebuilds the transaction as
    ''' PurchaseMemo does, unless the object is being deleted.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        If TypeOf Session Is NestedUnitOfWork Then Return

        If IsDeleted Then Exit Sub

        If _transaction IsNot Nothing Then
            Transaction.Delete()
        End If

        createtransaction()
    End Sub

    ''' <summary>
    ''' If no employee matches the current user, reading WarehouseName fails and is skipped. The
    ''' warehouse stays empty, and its required-field rule then blocks saving.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        On Error Resume Next
        MyBase.AfterConstruction()
        Employee = Session.GetObjectByKey(Of Employee)(DevExpress.ExpressApp.SecuritySystem.CurrentUserId)
        WareHouseName = Employee.WarehouseName
        Deposit = 0
        ' The return date is UTC shifted by a fixed six hours, not the machine's local time.
        ReturnDate = Date.UtcNow.AddHours(6)

    End Sub

    Public Property ReturnDate As Date
        Get
            Return _returnDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(NameOf(ReturnDate), _returnDate, value)
        End Set
    End Property

    ''' <summary>
    ''' The sum of line totals minus Discount, for example 500 − 20 = 480. ImmediatePostData on
    ''' Discount lets the view refresh this value right away.
    ''' </summary>
    <PersistentAlias("ReturnToDealerLines.SUM(Total)-Discount")>
    Public ReadOnly Property Total As Double
        Get
            Return EvaluateAlias(NameOf(Total))
        End Get
    End Property

    <ImmediatePostData>
    Public Property Discount As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)

            SetPropertyValue(NameOf(Discount), _discount, value)

        End Set
    End Property

    Public Property Deposit As Double
        Get
            Return _deposit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(Deposit), _deposit, value)
        End Set
    End Property


    ''' <summary>
    ''' Same as PurchaseMemo.updatedeposit: it resets Deposit to the invoice sum and raises a change
    ''' only when forced.
    ''' </summary>
    Public Sub updatedeposit(forcechange As Boolean)
        Dim oldval As Nullable(Of Decimal) = _deposit
        _deposit = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange Then
            OnChanged(NameOf(Deposit), oldval, _deposit)
        End If

    End Sub

    Public Property MemoID As String
        Get
            Return _memoID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(MemoID), _memoID, value)
        End Set
    End Property

    <Size(-1)>
    Public Property Notes As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(Notes), _notes, value)
        End Set
    End Property

    <Association("ReturntoDealer-ReturnToDealerLiness")>
    <Aggregated()>
    Public ReadOnly Property ReturnToDealerLines As XPCollection(Of ReturnToDealerLines)
        Get
            Return GetCollection(Of ReturnToDealerLines)(NameOf(ReturnToDealerLines))
        End Get
    End Property

    <Association("Dealer-ReturntoDealers")>
    Public Property Dealer As Dealer
        Get
            Return _dealer
        End Get
        Set(ByVal value As Dealer)
            SetPropertyValue(NameOf(Dealer), _dealer, value)
        End Set
    End Property

    <Size(100)>
    <VisibleInDetailView(False)>
    Public Property Employee As Employee
        Get
            Return _employee
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue(NameOf(Employee), _employee, value)
        End Set
    End Property

    <Size(100)>
    <RuleRequiredField()>
    Public Property WareHouseName As Warehouse
        Get
            Return _wareHouseName
        End Get
        Set(ByVal value As Warehouse)
            SetPropertyValue(NameOf(WareHouseName), _wareHouseName, value)
        End Set
    End Property

    Public Property ReturnToDealerSynced As Boolean
        Get
            Return _returnToDealerSynced
        End Get
        Set(value As Boolean)
            SetPropertyValue(NameOf(ReturnToDealerSynced), _returnToDealerSynced, value)
        End Set
    End Property

    <Aggregated()>
    Public Property Transaction As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            SetPropertyValue(NameOf(Transaction), _transaction, value)
        End Set
    End Property
    ''' <summary>
    ''' Not marked Aggregated, unlike the purchase memo's collection, so the invoices are not
    ''' deleted together with the return.
    ''' </summary>
    <Association("ReturntoDealer-ModeOfPaymentInvoices")>
    Public ReadOnly Property ModeOfPaymentInvoices As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)(NameOf(ModeOfPaymentInvoices))
        End Get
    End Property
End Class
