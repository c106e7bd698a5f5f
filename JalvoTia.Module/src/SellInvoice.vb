' Models a sales invoice whose totals, VAT, due and profit are computed from its sell records
' through persistent aliases. Changes to the customer, discount percentages, reward points or cash
' paid pass through setters that recompute Discount and then Deposit, using calculatedeposit or
' updatedeposit. AfterConstruction fills in defaults: the walk-in customer, the current employee
' and warehouse, and the placeholder memo "Auto". In a root session only, OnSaving rebuilds the
' linked Transaction from the payment rows and turns the placeholder into a daily serial memo. The
' cached program settings field is shared by construction and the due check.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security.Strategy
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports Humanizer
Imports System.Globalization

''' <summary>
''' Save-time checks: when any payment rows exist, their amounts must add up to Deposit, and a
''' linked product return must belong to the invoice's own customer. The appearance rules that
''' follow only color fields in views.
''' </summary>
<RuleCriteria("", DefaultContexts.Save, "ModeOfPaymentInvoices.SUM(Amount)=Deposit", "Mode of payment total must be equal to deposit",
 SkipNullOrEmptyValues:=False, TargetCriteria:="ModeOfPaymentInvoices.Count()>0")>
<RuleCriteria("ReturnCustomerDiffered", DefaultContexts.Save, "Customer=ProductReturn.Customer", "Invoice Customer and Return Customer must be same. Press Return Product to fix.", SkipNullOrEmptyValues:=True)>
<Appearance("MarkDiscountApplied", AppearanceItemType:="ViewItem", TargetItems:="Discount", Criteria:="Discount <> 0", Context:="DetailView", FontColor:="White", BackColor:="Red")>
<Appearance("MarkChangePositive", AppearanceItemType:="ViewItem", TargetItems:="ChangeCalculated", Criteria:="ChangeCalculated > 0", Context:="DetailView", FontColor:="White", BackColor:="Green")>
<Appearance("MarkChangeNegative", AppearanceItemType:="ViewItem", TargetItems:="ChangeCalculated", Criteria:="ChangeCalculated < 0", Context:="DetailView", FontColor:="White", BackColor:="Red")>
<Appearance("PreviousBalancePositive", AppearanceItemType:="ViewItem", TargetItems:="CustomerPreviousBalance", Criteria:="CustomerPreviousBalance > 0", Context:="DetailView", FontColor:="White", FontStyle:=DevExpress.Drawing.DXFontStyle.Bold, BackColor:="Green")>
<Appearance("PreviousBalanceNegative", AppearanceItemType:="ViewItem", TargetItems:="CustomerPreviousBalance", Criteria:="CustomerPreviousBalance < 0", Context:="DetailView", FontColor:="White", FontStyle:=DevExpress.Drawing.DXFontStyle.Bold, BackColor:="Red")>
<Appearance("MarkRewardPointApplied", AppearanceItemType:="ViewItem", TargetItems:="UsedRewardPoint", Criteria:="UsedRewardPoint <> 0", Context:="DetailView", FontColor:="White", BackColor:="Red")>
<Appearance("HasProductReturn", AppearanceItemType:="ViewItem", TargetItems:="ProductReturn", Criteria:="ProductReturn Is Not Null", Context:="ListView", FontColor:="White", BackColor:="Red")>
<ListViewFilter("All Invoice", "[SellDate] Is Not Null")>
<ListViewFilter("Today's Invoice", "IsOutlookIntervalToday([SellDate])")>
<DefaultClassOptions()>
<ImageName("BO_Invoice")>
<XafDefaultProperty("MemoID")>
Public Class SellInvoice : Inherits BaseObject
    Private _discountOnTP As Nullable(Of Double)
    Private _isRetailInvoice As Boolean
    Private _customerAfterBalance As Decimal
    Private _isCreditInvoice As Boolean
    Private _marketingPerson As MarketingOfficer
    Private _returnFromInvoice As String
    Private _totalReturnValue As Decimal
    Private _productReturn As ProductReturn
    Private _customerPreviousBalance As Decimal
    Private _changeCalculated As Decimal
    Private _totalCashPaid As Decimal
    Private _usedRewardPoint As Integer
    Private _rewardPointAmount As Double
    Private _rewardPointPercent As Double
    Private _specialDiscountDetails As String
    Private _specialCustomerDiscount As Nullable(Of Double)
    Private _transportMedia As TransportList
    Private _transportMemoID As String
    Private _transport As TransportList
    Private _status As invoicestatus
    Private _referredByDoctor As String
    Private _cashDeposit As Decimal
    Private _transaction As Transaction
    Private _vATTotal As Decimal
    Private _due As Decimal
    Private _totalWithVAT As Decimal
    Private _totalWithoutVAT As Decimal
    Private _referral As Referral
    Private _propertyName As Integer
    Private _customer As Customer
    Private _trNum As String
    Private _notes As String
    Private _memoID As String
    Private _chequeDetails As String
    Private _total As Double
    Private _deposit As Double
    Private _sellDate As Date
    ''' <summary>
    ''' Program settings cached on the object. As a private field it is not stored and is Nothing
    ''' again after the invoice is loaded, so the due check fetches it when needed.
    ''' </summary>
    Private ps As ProgramSettings
    ''' <summary>
    ''' This public persistent field and the two below are exposed only through read-only alias
    ''' properties, so code alone fills them: the serial at first save, and the employee and
    ''' warehouse at construction.
    ''' </summary>
    <Persistent("SerialNo")> Public _serialNo As Integer
    Private _discount As Decimal
    Private _specialDiscountTemplate As scdvalue
    Private _invoiceSynced As Boolean
    <Persistent("Employee")> Public _employee As Employee
    <Persistent("Warehouse")> Public _warehouse As Warehouse

    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Builds a Sell transaction for the invoice. It requires Customer to be set, and when no
    ''' payment rows exist it also requires Employee. Pending invoices get a transaction with no
    ''' payments and no optional due.
    ''' </summary>
    Public Sub createtransaction()
        Transaction = New Transaction(Session)
        Transaction.TransactionDate = DateTime.Now
        Transaction.TransactionType = Transaction.trtype.Sell
        Transaction.TransactionSummary = "Sell to " + Customer.BuyerName + " MemoID " + MemoID
        Transaction.Customer = Customer

        If Status <> invoicestatus.Pending Then
            ' With no payment rows, the whole Deposit is posted as one cash payment. Otherwise
            ' each invoice payment row is copied one for one.
            If ModeOfPaymentInvoices.Count = 0 Then
                Dim insertdeposit As New ModeOfPayment(Session)
                ' Uses the default cash ledger for the employee's counter, and falls back to the
                ' ledger named "Cash" when none is returned.
                Dim defaultcash As AccountLedger = GetDefaultCash.returndefaultcash(Employee.Counter)

                If defaultcash IsNot Nothing Then
                    insertdeposit.AccountLedger = defaultcash
                Else
                    insertdeposit.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
                End If
                insertdeposit.Amount = Deposit
                insertdeposit.Details = "Sell Invoice: " + MemoID
                Transaction.ModeOfPayments.Add(insertdeposit)
            Else
                For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                    Dim modeofpayment As New ModeOfPayment(Session)
                    ' The ledger is looked up again by account name in this session, so two
                    ' ledgers with the same name would resolve to whichever one FindObject
                    ' returns.
                    modeofpayment.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                    modeofpayment.Amount = mpi.Amount
                    modeofpayment.Details = mpi.Details
                    Transaction.ModeOfPayments.Add(modeofpayment)
                Next
            End If

            ' The optional due is the full total after discount and reward points, not Due.
            Transaction.OptionalDue = TotalWithVAT
        End If

        Transaction.SellInvoice = Me
        Transaction.Synced = True
        Transaction.Save()
    End Sub

    ''' <summary>
    ''' Stamps each sell record's cost rate from its product, using LPR or APR according to the
    ''' profit method in the first ProgramSettings object. It needs settings to exist and every
    ''' record to have a product.
    ''' </summary>
    Public Sub setcostrate()
        Dim settings As ProgramSettings = Session.FindObject(Of ProgramSettings)(Nothing)
        For Each sr As SellRecord In SellRecords
            If settings.ProfitUpon = ProgramSettings.ProfitCalculationMethod.LPR Then
                sr.CostRate = sr.Products.LPR
            Else
                sr.CostRate = sr.Products.APR
            End If
        Next
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        Dim objectLayer = TryCast(Session.ObjectLayer, SessionObjectLayer)
        ' Runs only in a root session, not inside a nested unit of work or a child object layer,
        ' so the transaction is built once, when changes reach the database.
        If objectLayer Is Nothing OrElse objectLayer.ParentSession Is Nothing Then
            If Not (TypeOf Session Is NestedUnitOfWork) AndAlso Not IsDeleted Then
                ' The old transaction is deleted before a new one is created, so saving again
                ' replaces the postings instead of adding a second set.
                If Transaction IsNot Nothing Then Transaction.Delete()
                createtransaction()
                ' Status is set after createtransaction, which therefore sees the status held
                ' before this save. An invoice still Pending is posted without payments and then
                ' leaves as Completed.
                Status = invoicestatus.Completed
                If MemoID = "Auto" Then
                    ' DistributedIdGeneratorHelper keeps a counter per key. The key includes
                    ' today's short date, so serials restart with each new date string. Only a
                    ' memo still at "Auto" gets a number.
                    Dim serialNumber As Integer = DistributedIdGeneratorHelper.Generate(Session.DataLayer, "Invoice-" + Today.ToShortDateString, "RALLARIXShopManagement")
                    ' Month, day and serial are zero-padded, for example 7 becomes 07 and
                    ' 0007.
                    MemoID = "N" & Today.Year & Today.Month.ToString("00") & Today.Day.ToString("00") & String.Format("{0:D4}", serialNumber)
                    _serialNo = serialNumber
                End If
            End If
        End If
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Any error in the defaults below is skipped and construction moves on to the next line,
        ' for example when no walk-in customer or no settings row exists.
        On Error Resume Next
        ' Formatting and then parsing with the same pattern drops the fractional seconds, so a
        ' time of 10:15:30.789 is stored as 10:15:30.
        Dim invoicedatetime As String = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")
        SellDate = DateTime.ParseExact(invoicedatetime, "dd/MM/yyyy HH:mm:ss", CultureInfo.CurrentCulture)
        MemoID = "Auto"

        ' The walk-in customer, the one with mobile number "0000", is the default buyer. Its
        ' setter already runs the discount and deposit recalculation.
        Customer = Session.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        ' The employee is looked up with the signed-in user's id as its key, so an Employee object
        ' shares its key with the security user.
        _employee = Session.GetObjectByKey(Of Employee)(DevExpress.ExpressApp.SecuritySystem.CurrentUserId)
        If _employee IsNot Nothing Then
            _warehouse = _employee.WarehouseName
        End If
        InvoiceSynced = False
        Status = invoicestatus.Processing

        ' This runs after Customer is assigned, so it overrides the customer's default discount
        ' percent with 0. Through the setter chain, that sets Discount to 0 and recalculates the
        ' deposit.
        SpecialCustomerDiscount = 0.0
        SpecialDiscountDetails = "Special Customer Discount "

        ps = Session.FindObject(Of ProgramSettings)(Nothing)
        RewardPointPercent = ps.RewardPointPercentage
    End Sub

    ''' <summary>
    ''' Validation hook: the save fails only when settings enforce due limits, the customer may not
    ''' carry a due, and Due is still above zero after rounding to two places. For example, a due of
    ''' 0.004 becomes 0.00 and passes.
    ''' </summary>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <RuleFromBoolProperty("CustomerHaveDue", DefaultContexts.Save, "Clear the due first then try again.")>
    Public ReadOnly Property CustomerCanHaveDue() As Boolean
        Get
            If ps Is Nothing Then
                ps = Session.FindObject(Of ProgramSettings)(Nothing)
            End If
            If ps.ProcessCanHaveDue = True Then
                If Customer.CanHaveDue = False Then
                    If CDbl(FormatCurrency(Due, 2)) > 0 Then
                        Return False
                    End If
                End If
            End If
            Return True
        End Get
    End Property

    <PersistentAlias("_serialNo")>
    Public ReadOnly Property SerialNo As Integer
        Get
            Return _serialNo
        End Get
    End Property

    ''' <summary>
    ''' Changing the date in the UI copies it to every sell record. Loading and saving skip that, so
    ''' stored record dates stay as they were.
    ''' </summary>
    <XafDisplayName("Date")>
    Public Property SellDate() As Date
        Get
            Return _sellDate
        End Get
        Set
            SetPropertyValue("SellDate", _sellDate, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                For Each sellrecord As SellRecord In SellRecords
                    sellrecord.SellDate = SellDate
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sum of record totals less Discount; the reward points used are not taken off here.
    ''' </summary>
    <PersistentAlias("SellRecords.Sum(Total)-Discount")>
    Public ReadOnly Property Total() As Double
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property

    <PersistentAlias("SellRecords.SUM(VATTotal)")>
    Public ReadOnly Property VATTotal() As Decimal
        Get
            Return EvaluateAlias("VATTotal")
        End Get
    End Property

    ''' <summary>
    ''' Net payable before balance and returns. For example, records with VAT of 1000, a discount of
    ''' 50 and 20 reward points give 930.
    ''' </summary>
    <PersistentAlias("SellRecords.SUM(TotalWithVAT)-Discount-UsedRewardPoint")>
    Public ReadOnly Property TotalWithVAT() As Decimal
        Get
            Return EvaluateAlias("TotalWithVAT")
        End Get
    End Property
    ''' <summary>
    ''' Fix drops the fraction before conversion, so 930.75 is spelled as 930. Convert.ToInt32
    ''' throws for totals beyond the Integer range.
    ''' </summary>
    <Size(-1)>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property TotalWithVATInWords() As String
        Get
            Return NumberToWordsExtension.ToWords(Convert.ToInt32(Fix(TotalWithVAT))).Titleize()
        End Get
    End Property

    ''' <summary>
    ''' ImmediatePostData makes a discount typed in the view apply at once, so the deposit and due
    ''' refresh while editing.
    ''' </summary>
    <ImmediatePostData()>
    Public Property Discount() As Decimal
        Get
            Return _discount
        End Get
        Set
            SetPropertyValue("Discount", _discount, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                ' Discount and used reward points are kept apart; setting a discount clears
                ' the points before the deposit is recalculated.
                UsedRewardPoint = 0
                calculatedeposit()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Turns a percentage into Discount. Total plus Discount recovers the undiscounted sum, so
    ''' re-entering a percent does not compound. For example, with records of 1000 and a current
    ''' discount of 50, the base is 1000 and 5 percent gives 50.
    ''' </summary>
    Public Property DiscountOnTP() As Nullable(Of Double)
        Get
            Return _discountOnTP
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("DiscountOnTP", _discountOnTP, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                If Value.HasValue Then
                    Dim cdiscount As Double = Total + Discount
                    Dim scd As Double = cdiscount * Value / 100
                    ' Math.Round uses banker's rounding, so 12.5 becomes 12 and 13.5 becomes 14. A
                    ' null percent leaves Discount unchanged.
                    Discount = Math.Round(scd)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Works the same way as DiscountOnTP. It is also set from the customer's default percent and
    ''' from the template below.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property SpecialCustomerDiscount() As Nullable(Of Double)
        Get
            Return _specialCustomerDiscount
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("SpecialCustomerDiscount", _specialCustomerDiscount, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                If Value.HasValue Then
                    Dim cdiscount As Double = Total + Discount
                    Dim scd As Double = cdiscount * Value / 100
                    Discount = Math.Round(scd)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each member's numeric value is used directly as a percentage; for example, Medium applies 5
    ''' percent.
    ''' </summary>
    Public Enum scdvalue
        None = 0
        Basic = 2
        Medium = 5
        High = 10
    End Enum

    <ImmediatePostData(True)>
    <DevExpress.Xpo.DisplayName("Special Discount")>
    Public Property SpecialDiscountTemplate() As scdvalue
        Get
            Return _specialDiscountTemplate
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("SpecialDiscountTemplate", _specialDiscountTemplate, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                ' The enum converts to its number and flows on through SpecialCustomerDiscount
                ' into Discount and Deposit.
                SpecialCustomerDiscount = Value
            End If
        End Set
    End Property


    <Size(100)>
    Public Property SpecialDiscountDetails() As String
        Get
            Return _specialDiscountDetails
        End Get
        Set
            SetPropertyValue("SpecialDiscountDetails", _specialDiscountDetails, Value)
        End Set
    End Property

    ''' <summary>
    ''' Deposit is the amount payable now: for example, a total with VAT of 930, a previous balance
    ''' of 100 and a return value of 30 give 800. Credit invoices keep whatever deposit they have.
    ''' </summary>
    Public Sub calculatedeposit()
        If IsCreditInvoice = False Then
            Deposit = EvaluateAlias("TotalWithVAT") - CustomerPreviousBalance - TotalReturnValue
        End If
    End Sub

    ''' <summary>
    ''' Entering the cash handed over computes the change and then either records a cash payment row
    ''' or adjusts Deposit. A value equal to the current one does nothing, because changed is False.
    ''' </summary>
    Public Property TotalCashPaid() As Decimal
        Get
            Return _totalCashPaid
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("TotalCashPaid", _totalCashPaid, Value)
            If Not IsLoading AndAlso Not IsSaving AndAlso changed Then
                ' The payable amount uses the same formula as calculatedeposit. The existing
                ' payment rows are then taken off to get what this cash must still cover.
                Dim cashpayable As Decimal = EvaluateAlias("TotalWithVAT") - CustomerPreviousBalance - TotalReturnValue
                Dim modeofpaymentsum As Decimal = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
                Dim invoicedue As Decimal = cashpayable - modeofpaymentsum
                ChangeCalculated = Value - invoicedue

                ' When payment rows exist, the cash becomes one more row. For example: payable
                ' 800, rows of 300, paid 600 gives change 100 and a row of 500; paid 400 gives
                ' change -100 and a row of 400. Each distinct value entered adds a further row,
                ' and rows added earlier count toward modeofpaymentsum next time.
                If modeofpaymentsum > 0 Then
                    Dim insertdeposit As New ModeOfPaymentInvoice(Session)
                    Dim defaultcash As AccountLedger = GetDefaultCash.returndefaultcash(Employee.Counter)

                    If defaultcash IsNot Nothing Then
                        insertdeposit.AccountLedger = defaultcash
                    Else
                        insertdeposit.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
                    End If

                    If ChangeCalculated > 0 Then
                        insertdeposit.Amount = invoicedue
                    Else
                        insertdeposit.Amount = Value
                    End If

                    insertdeposit.Details = "Sell Invoice: " + MemoID
                    ModeOfPaymentInvoices.Add(insertdeposit)
                    ' Deposit then equals the row sum, which keeps the first save rule satisfied.
                    updatedeposit(True)
                Else

                    ' With no payment rows, a short payment sets the deposit to the cash
                    ' payable less the shortfall. Example: 800 due and 700 paid gives change
                    ' -100, so the deposit is 700. The field is written directly, with the
                    ' change raised by hand.
                    If ChangeCalculated < 0 Then
                        Dim previousdeposit As Decimal = _deposit
                        _deposit = cashpayable + ChangeCalculated
                        OnChanged("Deposit", previousdeposit, _deposit)
                    Else
                        calculatedeposit()
                    End If
                End If
            End If
        End Set
    End Property

    Public Property ChangeCalculated() As Decimal
        Get
            Return _changeCalculated
        End Get
        Set
            SetPropertyValue("ChangeCalculated", _changeCalculated, Value)
        End Set
    End Property

    Public Property Deposit() As Double
        Get
            Return _deposit
        End Get
        Set
            SetPropertyValue("Deposit", _deposit, Value)
        End Set
    End Property

    ''' <summary>
    ''' Sets Deposit to the sum of the payment rows by writing the field directly, so
    ''' SetPropertyValue's checks are bypassed. The view hears about the change only when
    ''' forcechange is True.
    ''' </summary>
    Public Sub updatedeposit(ByVal forcechange As Boolean)
        Dim previousdeposit As Nullable(Of Decimal) = _deposit
        _deposit = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange = True Then
            OnChanged("Deposit", previousdeposit, _deposit)
        End If
    End Sub

    ''' <summary>
    ''' Taken from the customer's final balance when the customer is chosen, and 0 for the walk-in
    ''' customer. It is subtracted from what is payable now.
    ''' </summary>
    Public Property CustomerPreviousBalance() As Decimal
        Get
            Return _customerPreviousBalance
        End Get
        Set
            SetPropertyValue("CustomerPreviousBalance", _customerPreviousBalance, Value)
        End Set
    End Property
    Public Property CustomerAfterBalance() As Decimal
        Get
            Return _customerAfterBalance
        End Get
        Set
            SetPropertyValue("CustomerAfterBalance", _customerAfterBalance, Value)
        End Set
    End Property
    ''' <summary>
    ''' What is left after the deposit and the return value. For example, 930 less a deposit of 800
    ''' and a return value of 30 gives 100.
    ''' </summary>
    <PersistentAlias("TotalWithVAT - Deposit-TotalReturnValue")>
    Public ReadOnly Property Due() As Decimal
        Get
            Return EvaluateAlias("Due")
        End Get
    End Property

    <PersistentAlias("SellRecords.Sum(Quantity)")>
    Public ReadOnly Property TotalQuantity() As Integer
        Get
            Return EvaluateAlias("TotalQuantity")
        End Get
    End Property

    ''' <summary>
    ''' Profit estimate: the records' approximate profit less the invoice discount. Reward points
    ''' are not deducted.
    ''' </summary>
    <PersistentAlias("SellRecords.Sum(ApprProfit)-Discount")>
    Public ReadOnly Property ApprProfit() As Double
        Get
            Return EvaluateAlias("ApprProfit")
        End Get
    End Property

    Public Property ChequeDetails() As String
        Get
            Return _chequeDetails
        End Get
        Set
            SetPropertyValue("ChequeDetails", _chequeDetails, Value)
        End Set
    End Property
    <XafDisplayName("Memo")>
    <RuleRequiredField()>
    Public Property MemoID() As String
        Get
            Return _memoID
        End Get
        Set
            SetPropertyValue("MemoID", _memoID, Value)
        End Set
    End Property
    <VisibleInDetailView(False)>
    Public Property InvoiceSynced() As Boolean
        Get
            Return _invoiceSynced
        End Get
        Set
            SetPropertyValue("InvoiceSynced", _invoiceSynced, Value)
        End Set
    End Property
    <Size(200)>
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set
            SetPropertyValue("Notes", _notes, Value)
        End Set
    End Property

    ''' <summary>
    ''' Invoices start as Processing at construction and become Completed on each root-session save.
    ''' Pending skips payment posting in createtransaction.
    ''' </summary>
    Public Enum invoicestatus
        Pending
        Processing
        Completed
        Refunded
    End Enum

    <Size(100)>
    Public Property Status() As invoicestatus
        Get
            Return _status
        End Get
        Set
            SetPropertyValue("Status", _status, Value)
        End Set
    End Property

    ''' <summary>
    ''' Picking a customer loads their default discount percent and previous balance and then
    ''' recalculates the deposit. Setting Nothing changes only the reference.
    ''' </summary>
    <Association("SellInvoices-Customer")>
    <ImmediatePostData(True)>
    <RuleRequiredField()>
    Public Property Customer() As Customer
        Get
            Return _customer
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("Customer", _customer, Value)
            If Not IsLoading AndAlso Not IsSaving Then
                If changed AndAlso Value IsNot Nothing Then
                    SpecialCustomerDiscount = Value.DefaultDiscountPercent
                    ' The walk-in customer "0000" carries no balance.
                    If Value.MobileNumber <> "0000" Then
                        CustomerPreviousBalance = Value.FinalBalance
                    Else
                        CustomerPreviousBalance = 0
                    End If
                    calculatedeposit()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Aggregated, so records belong to the invoice and are deleted with it. Every total alias
    ''' above sums over this collection.
    ''' </summary>
    <Association("SellRecords-SellInvoice")>
    <Aggregated()>
    Public ReadOnly Property SellRecords() As XPCollection(Of SellRecord)
        Get
            Return GetCollection(Of SellRecord)("SellRecords")
        End Get
    End Property

    <PersistentAlias("_employee")>
    Public ReadOnly Property Employee() As Employee
        Get
            Return _employee
        End Get
    End Property

    <PersistentAlias("_warehouse")>
    Public ReadOnly Property Warehouse() As Warehouse
        Get
            Return _warehouse
        End Get
    End Property

    <Association("SellInvoice-Referrals")>
    Public ReadOnly Property Referrals() As XPCollection(Of Referral)
        Get
            Return GetCollection(Of Referral)("Referrals")
        End Get
    End Property

    ''' <summary>
    ''' Aggregated, so it is deleted with the invoice. OnSaving replaces it on each root save.
    ''' </summary>
    <Aggregated()>
    Public Property Transaction() As Transaction
        Get
            Return _transaction
        End Get
        Set
            SetPropertyValue("Transaction", _transaction, Value)
        End Set
    End Property

    <Aggregated(), ImmediatePostData()>
    Public Property ProductReturn() As ProductReturn
        Get
            Return _productReturn
        End Get
        Set
            SetPropertyValue("ProductReturn", _productReturn, Value)
        End Set
    End Property

    ''' <summary>
    ''' The part of the linked return not paid out by its own deposit. With no return, the alias
    ''' yields Nothing, which converts to 0.
    ''' </summary>
    <PersistentAlias("ProductReturn.Total-ProductReturn.Deposit")>
    Public ReadOnly Property TotalReturnValue() As Decimal
        Get
            Return EvaluateAlias("TotalReturnValue")
        End Get
    End Property

    <Size(100)>
    <VisibleInDetailView(False)>
    Public Property ReturnFromInvoice() As String
        Get
            Return _returnFromInvoice
        End Get
        Set
            SetPropertyValue("ReturnFromInvoice", _returnFromInvoice, Value)
        End Set
    End Property


    ''' <summary>
    ''' Payment rows entered on the invoice. createtransaction copies them into the transaction, and
    ''' updatedeposit sums them.
    ''' </summary>
    <Association("SellInvoice-ModeOfPaymentInvoices"), Aggregated()>
    Public ReadOnly Property ModeOfPaymentInvoices() As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)("ModeOfPaymentInvoices")
        End Get
    End Property

    <Association("SellInvoice-PettyCashs"), Aggregated()>
    Public ReadOnly Property Expenses() As XPCollection(Of PettyCash)
        Get
            Return GetCollection(Of PettyCash)("Expenses")
        End Get
    End Property

    <Association("TransportList-SellInvoices")>
    Public Property TransportMedia() As TransportList
        Get
            Return _transportMedia
        End Get
        Set
            SetPropertyValue("TransportMedia", _transportMedia, Value)
        End Set
    End Property


    <Size(100)>
    Public Property TransportMemoID() As String
        Get
            Return _transportMemoID
        End Get
        Set
            SetPropertyValue("TransportMemoID", _transportMemoID, Value)
        End Set
    End Property

    <Browsable(False)>
    Public Property RewardPointPercent() As Double
        Get
            Return _rewardPointPercent
        End Get
        Set
            SetPropertyValue("RewardPointPercent", _rewardPointPercent, Value)
        End Set
    End Property
    ''' <summary>
    ''' Points earned are zero when a discount is given. Otherwise they are the stated percent of
    ''' TotalWithVAT, rounded to a whole number on return; for example, 930 at 1 percent gives 9.
    ''' </summary>
    Public ReadOnly Property RewardPointAmount() As Integer
        Get
            Return IIf(Discount > 0, 0, Evaluate("((TotalWithVAT * RewardPointPercent) / 100)"))
        End Get
    End Property
    ''' <summary>
    ''' Only a non-zero, changed value recalculates the deposit. Resetting it to 0 from the Discount
    ''' setter relies on that setter's own recalculation.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property UsedRewardPoint() As Integer
        Get
            Return _usedRewardPoint
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("UsedRewardPoint", _usedRewardPoint, Value)
            If Not IsLoading AndAlso Not IsSaving AndAlso Value <> 0 AndAlso changed Then
                calculatedeposit()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hidden in views. When set, calculatedeposit leaves Deposit untouched, so the deposit stays
    ''' as entered.
    ''' </summary>
    <VisibleInDetailView(False), VisibleInListView(False)>
    Public Property IsCreditInvoice() As Boolean
        Get
            Return _isCreditInvoice
        End Get
        Set
            SetPropertyValue("IsCreditInvoice", _isCreditInvoice, Value)
        End Set
    End Property

    Public Property IsRetailInvoice() As Boolean
        Get
            Return _isRetailInvoice
        End Get
        Set
            SetPropertyValue("IsRetailInvoice", _isRetailInvoice, Value)
        End Set
    End Property

    <Association("MarketingOfficer-SellInvoices")>
    Public Property MarketingPerson() As MarketingOfficer
        Get
            Return _marketingPerson
        End Get
        Set
            SetPropertyValue("MarketingPerson", _marketingPerson, Value)
        End Set
    End Property
End Class
