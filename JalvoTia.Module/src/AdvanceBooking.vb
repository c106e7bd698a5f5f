' Models an advance booking by a customer: its lines, discount, deposit and the payment entries
' that make up the deposit. On every save in the root session it rebuilds a linked accounting
' Transaction. AfterConstruction fills in the date, end date, memo number, employee and store for
' a new booking. Deposit is kept equal to the sum of the ModeOfPaymentInvoices amounts through
' updatedeposit, which those payment entries call when their amount or owner changes. OnSaving
' deletes any previous Transaction and calls createtransaction, which turns the payment entries
' into ModeOfPayment rows, or, when there are none, books the whole deposit as cash.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports System.Globalization

''' <summary>
''' The save rule applies only when at least one payment entry exists, and then requires their
''' amounts to add up to Deposit; a booking without entries passes, and its deposit is booked as
''' cash in createtransaction.
''' </summary>
<DefaultClassOptions()>
<ImageName("BO_Note")>
<RuleCriteria("", DefaultContexts.Save, "ModeOfPaymentInvoices.SUM(Amount)=Deposit", "Mode of payment total must be equal to deposit", SkipNullOrEmptyValues:=False, TargetCriteria:="ModeOfPaymentInvoices.Count()>0")>
Public Class AdvanceBooking
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Enum paymentmethod
        Cash
        Cheque
    End Enum
    ''' <summary>
    ''' Builds a fresh Transaction in this booking's session and saves it, replacing the Transaction
    ''' reference. Customer must be set, because BuyerName goes into the summary, and with no
    ''' payment entries Employee must be set too. Callers remove the earlier Transaction first, as
    ''' OnSaving does.
    ''' </summary>
    Public Sub createtransaction()

        Transaction = New Transaction(Me.Session)
        Transaction.TransactionDate = BookingDate
        Transaction.TransactionType = Transaction.trtype.AdvanceBooking
        Transaction.TransactionSummary = "Advance Booking from " + Customer.BuyerName + " MemoID " + MemoID
        Transaction.Customer = Customer


        ' With no payment entries the full deposit becomes one cash payment, using the ledger
        ' GetDefaultCash returns for the employee's counter or else a ledger named "Cash"; e.g.
        ' Deposit 1500 and no entries give a single ModeOfPayment of 1500.
        If ModeOfPaymentInvoices.Count = 0 Then
            Dim mop As ModeOfPayment = New ModeOfPayment(Me.Session)
            Dim defaultcash As AccountLedger = CType(GetDefaultCash.returndefaultcash(Employee.Counter), AccountLedger)
            If Not defaultcash Is Nothing Then
                mop.AccountLedger = defaultcash
            Else
                mop.AccountLedger = Me.Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
            End If
            mop.Amount = CType(Deposit, Decimal)
            mop.Details = "Advance Booking: " + MemoID
            Transaction.ModeOfPayments.Add(mop)
        Else
            ' Otherwise each entry becomes its own ModeOfPayment, with the ledger looked up again
            ' in this session by its AccountName rather than taken straight from the entry.
            For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                Dim payment As ModeOfPayment = New ModeOfPayment(Me.Session)
                payment.AccountLedger = Me.Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                payment.Amount = mpi.Amount
                payment.Details = mpi.Details
                Transaction.ModeOfPayments.Add(payment)
            Next
        End If

        Transaction.AdvanceBooking = Me
        Transaction.Synced = True

        Transaction.Save()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' Runs only in the root session and not for deletions: a nested unit of work commits into
        ' its parent, which saves again, so skipping here gives one rebuild per real save. Each
        ' such save deletes the previous Transaction and creates a new one, so edits to deposit,
        ' payments or customer reach the Transaction.
        If Not TypeOf (Session) Is NestedUnitOfWork AndAlso Not IsDeleted Then
            If Transaction IsNot Nothing Then
                Transaction.Delete()
            End If
            createtransaction()
        End If
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Formatting the current time and parsing it back drops the fractional seconds, e.g.
        ' 10:15:30.742 becomes 10:15:30; both steps use the current culture, so the date separator
        ' matches.
        BookingDate = Date.ParseExact(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"), "dd/MM/yyyy HH:mm:ss", CultureInfo.CurrentCulture)
        BookingEndDate = BookingDate.AddDays(3)
        TrNum = Guid.NewGuid.ToString()
        ' The employee is the signed-in user's Employee record and the store comes from that
        ' employee; both go into the fields directly because their properties are read-only.
        _employee = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
        _storeName = Employee.WarehouseName
        BookingDelivered = False
        ' MemoID is "N" plus the next number from a sequence kept for this type's full name,
        ' padded to seven digits: Id 42 gives "N0000042", and numbers longer than seven digits
        ' print in full.
        Dim Id As Integer = DistributedIdGeneratorHelper.Generate(Session.DataLayer, Me.GetType.FullName, "RALLARIXShopManagement")
        MemoID = String.Format("N{0:D7}", Id)
        BookingSynced = False

    End Sub
    Private _transportMedia As TransportList
    Private _transportMemoID As String
    Private _transaction As Transaction
    Private _total As Double
    ''' <summary>
    ''' Public persistent fields, set once in AfterConstruction and shown through the read-only
    ''' StoreName and Employee properties.
    ''' </summary>
    <Persistent("StoreName")>
    Public _storeName As Warehouse
    <Persistent("Employee")>
    Public _employee As Employee
    Private _bookingDate As DateTime
    <RuleRequiredField>
    Public Property BookingDate As DateTime
        Get
            Return _bookingDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(NameOf(BookingDate), _bookingDate, value)
        End Set
    End Property
    Private _bookingEndDate As DateTime
    <RuleRequiredField>
    Public Property BookingEndDate As DateTime
        Get
            Return _bookingEndDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(NameOf(BookingEndDate), _bookingEndDate, value)
        End Set
    End Property
    Private _customer As Customer
    <RuleRequiredField>
    <Size(100)>
    Public Property Customer As Customer
        Get
            Return _customer
        End Get
        Set(ByVal value As Customer)
            SetPropertyValue(NameOf(Customer), _customer, value)
        End Set
    End Property
    Private _trNum As String
    <Size(100)>
    Public Property TrNum As String
        Get
            Return _trNum
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(TrNum), _trNum, value)
        End Set
    End Property
    ''' <summary>
    ''' Computed by the data layer as the sum of line totals minus Discount, e.g. lines of 500 and
    ''' 300 with Discount 50 give 750.
    ''' </summary>
    <PersistentAlias("AdvanceBookingLines.SUM(Total)-Discount")>
    Public ReadOnly Property Total As Double
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property
    Private _discount As Double
    <ImmediatePostData>
    Public Property Discount As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(Discount), _discount, value)
        End Set
    End Property
    Private _deposit As Double
    ''' <summary>
    ''' Posts an edited deposit at once so Due refreshes; updatedeposit overwrites it whenever the
    ''' payment entries change.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property Deposit As Double
        Get
            Return _deposit
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(Deposit), _deposit, value)
        End Set
    End Property
    ''' <summary>
    ''' Recomputes Deposit as the sum of the entries' amounts. The field is written directly,
    ''' bypassing SetPropertyValue, so only forcechange True raises the change notification that
    ''' marks the object modified and refreshes views; ModeOfPaymentInvoice passes True in every
    ''' call.
    ''' </summary>
    Public Sub updatedeposit(ByVal forcechange As Boolean)
        Dim oldvalue As Decimal? = _deposit
        _deposit = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange Then
            OnChanged(NameOf(Deposit), oldvalue, _deposit)
        End If
    End Sub
    ''' <summary>
    ''' Total minus Deposit: Total 750 with Deposit 200 gives 550, and a deposit above Total gives a
    ''' negative value.
    ''' </summary>
    <PersistentAlias("Total-Deposit")>
    Public ReadOnly Property Due As Double
        Get
            Return EvaluateAlias("Due")
        End Get
    End Property
    <PersistentAlias("_storeName")>
    Public ReadOnly Property StoreName As Warehouse
        Get
            Return _storeName
        End Get
    End Property
    Private _bookingDelivered As Boolean
    <VisibleInDetailView(False)>
    Public Property BookingDelivered As Boolean
        Get
            Return _bookingDelivered
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(NameOf(BookingDelivered), _bookingDelivered, value)
        End Set
    End Property
    ''' <summary>
    ''' Aggregated, so the lines are part of this booking and are deleted along with it.
    ''' </summary>
    <Aggregated, Association("AdvanceBooking-AdvanceBookingLiness")>
    Public ReadOnly Property AdvanceBookingLines As XPCollection(Of AdvanceBookingLines)
        Get
            Return GetCollection(Of AdvanceBookingLines)(NameOf(AdvanceBookingLines))
        End Get
    End Property
    Private _memoID As String
    <Size(100)>
    Public Property MemoID As String
        Get
            Return _memoID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(MemoID), _memoID, value)
        End Set
    End Property
    Private _payMethod As paymentmethod
    <ImmediatePostData()>
    Public Property PayMethod As paymentmethod
        Get
            Return _payMethod
        End Get
        Set(ByVal value As paymentmethod)
            SetPropertyValue(NameOf(PayMethod), _payMethod, value)
        End Set
    End Property
    Private _chequeDetails As String
    Public Property ChequeDetails As String
        Get
            Return _chequeDetails
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(ChequeDetails), _chequeDetails, value)
        End Set
    End Property
    Private _bookingSynced As Boolean
    <VisibleInDetailView(False)>
    Public Property BookingSynced As Boolean
        Get
            Return _bookingSynced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(NameOf(BookingSynced), _bookingSynced, value)
        End Set
    End Property
    <PersistentAlias("_employee")>
    Public ReadOnly Property Employee As Employee
        Get
            Return _employee
        End Get
    End Property
    ''' <summary>
    ''' Holds the Transaction built by createtransaction; OnSaving deletes and replaces it on each
    ''' root-session save.
    ''' </summary>
    Public Property Transaction As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            SetPropertyValue(NameOf(Transaction), _transaction, value)
        End Set
    End Property
    ''' <summary>
    ''' Other end of ModeOfPaymentInvoice.AdvaceBooking; these amounts drive Deposit and are copied
    ''' into the Transaction.
    ''' </summary>
    <Association("AdvanceBooking-ModeOfPaymentInvoices")>
    Public ReadOnly Property ModeOfPaymentInvoices As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)(NameOf(ModeOfPaymentInvoices))
        End Get
    End Property
    <Size(100)>
    Public Property TransportMemoID As String
        Get
            Return _transportMemoID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(NameOf(TransportMemoID), _transportMemoID, value)
        End Set
    End Property
    <Association("TransportList-AdvanceBookings")>
    Public Property TransportMedia As TransportList
        Get
            Return _transportMedia
        End Get
        Set(ByVal value As TransportList)
            SetPropertyValue(NameOf(TransportMedia), _transportMedia, value)
        End Set
    End Property

End Class
