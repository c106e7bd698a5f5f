Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' One booking against a customer or a dealer. Money that moved through a ledger sits in the
''' ModeOfPayments lines; OptionalDeposit and OptionalDue carry amounts that moved no money, such
''' as an invoice total or a concession.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("TransactionID")>
Public Class Transaction
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The numbers are stored and compared as integers (the day close sums types 1, 3, 4 and 6),
    ''' so existing values must keep their numbers.
    ''' </summary>
    Public Enum trtype
        StartingBalance = 0
        Sell = 1
        Purchase = 2
        CustomerPayment = 3
        DealerPayment = 4
        ProductReturn = 5
        AdvanceBooking = 6
        ReturnToDealer = 7
        ReferralPayment = 8
        Concession = 9
        BalanceWithdrawal = 10
    End Enum

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Payments entered by hand keep this date; documents overwrite it with their own date.
        TransactionDate = DateTime.Now
        Synced = False
        ' The serial is taken on construction, so a discarded transaction leaves a gap. Example:
        ' serial 42 gives T0000042. The receipt PDF is named after this ID.
        Dim serial As Integer = DistributedIdGeneratorHelper.Generate(Session.DataLayer, Me.GetType().FullName, "RALLARIXShopManagement")
        TransactionID = String.Format("T{0:D7}", serial)
        ' The day close splits each ledger's totals per employee by this reference.
        If SecuritySystem.CurrentUserId IsNot Nothing Then
            Employee = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
        End If
    End Sub

    Private _transactionID As String
    <Size(100)>
    Public Property TransactionID() As String
        Get
            Return _transactionID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("TransactionID", _transactionID, value)
        End Set
    End Property

    Private _transactionDate As DateTime
    Public Property TransactionDate() As DateTime
        Get
            Return _transactionDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("TransactionDate", _transactionDate, value)
        End Set
    End Property

    Private _transactionType As trtype
    Public Property TransactionType() As trtype
        Get
            Return _transactionType
        End Get
        Set(ByVal value As trtype)
            SetPropertyValue("TransactionType", _transactionType, value)
        End Set
    End Property

    Private _transactionSummary As String
    <Size(-1)>
    Public Property TransactionSummary() As String
        Get
            Return _transactionSummary
        End Get
        Set(ByVal value As String)
            SetPropertyValue("TransactionSummary", _transactionSummary, value)
        End Set
    End Property

    Private _customer As Customer
    <Association("Transactions-Customer")>
    Public Property Customer() As Customer
        Get
            Return _customer
        End Get
        Set(ByVal value As Customer)
            SetPropertyValue("Customer", _customer, value)
        End Set
    End Property

    Private _dealer As Dealer
    <Association("Transactions-Dealer")>
    Public Property Dealer() As Dealer
        Get
            Return _dealer
        End Get
        Set(ByVal value As Dealer)
            SetPropertyValue("Dealer", _dealer, value)
        End Set
    End Property

    Private _employee As Employee
    <Association("Employee-Transactions")>
    Public Property Employee() As Employee
        Get
            Return _employee
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue("Employee", _employee, value)
        End Set
    End Property

    ''' <summary>
    ''' Back links to the document that created this transaction. They are plain references: the
    ''' documents own the transaction through their own Transaction property.
    ''' </summary>
    Private _sellInvoice As SellInvoice
    Public Property SellInvoice() As SellInvoice
        Get
            Return _sellInvoice
        End Get
        Set(ByVal value As SellInvoice)
            SetPropertyValue("SellInvoice", _sellInvoice, value)
        End Set
    End Property

    Private _purchaseMemo As PurchaseMemo
    Public Property PurchaseMemo() As PurchaseMemo
        Get
            Return _purchaseMemo
        End Get
        Set(ByVal value As PurchaseMemo)
            SetPropertyValue("PurchaseMemo", _purchaseMemo, value)
        End Set
    End Property

    Private _productReturn As ProductReturn
    Public Property ProductReturn() As ProductReturn
        Get
            Return _productReturn
        End Get
        Set(ByVal value As ProductReturn)
            SetPropertyValue("ProductReturn", _productReturn, value)
        End Set
    End Property

    Private _returnToDealer As ReturntoDealer
    Public Property ReturnToDealer() As ReturntoDealer
        Get
            Return _returnToDealer
        End Get
        Set(ByVal value As ReturntoDealer)
            SetPropertyValue("ReturnToDealer", _returnToDealer, value)
        End Set
    End Property

    Private _advanceBooking As AdvanceBooking
    Public Property AdvanceBooking() As AdvanceBooking
        Get
            Return _advanceBooking
        End Get
        Set(ByVal value As AdvanceBooking)
            SetPropertyValue("AdvanceBooking", _advanceBooking, value)
        End Set
    End Property

    Private _referralPayment As ReferralWithdraw
    Public Property ReferralPayment() As ReferralWithdraw
        Get
            Return _referralPayment
        End Get
        Set(ByVal value As ReferralWithdraw)
            SetPropertyValue("ReferralPayment", _referralPayment, value)
        End Set
    End Property

    ''' <summary>
    ''' Aggregated, so the lines are deleted with the transaction and travel with it when synced.
    ''' </summary>
    <Association("Transaction-ModeOfPayments"), Aggregated()>
    Public ReadOnly Property ModeOfPayments() As XPCollection(Of ModeOfPayment)
        Get
            Return GetCollection(Of ModeOfPayment)("ModeOfPayments")
        End Get
    End Property

    Private _optionalDeposit As Decimal
    Public Property OptionalDeposit() As Decimal
        Get
            Return _optionalDeposit
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("OptionalDeposit", _optionalDeposit, value)
        End Set
    End Property

    Private _optionalDue As Decimal
    Public Property OptionalDue() As Decimal
        Get
            Return _optionalDue
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("OptionalDue", _optionalDue, value)
        End Set
    End Property

    ''' <summary>
    ''' Money received plus OptionalDeposit. IsNull covers a transaction without payment lines,
    ''' whose Sum is null. Example: a sale paid 300 in cash gives 300; a concession of 50 gives 50.
    ''' </summary>
    <PersistentAlias("IsNull(ModeOfPayments.Sum(Amount), 0) + OptionalDeposit")>
    Public ReadOnly Property Deposit() As Decimal
        Get
            Return EvaluateAlias("Deposit")
        End Get
    End Property

    ''' <summary>
    ''' Money paid out plus OptionalDue. Example: a sale of 930 gives 930; a dealer payment of 500
    ''' gives 500.
    ''' </summary>
    <PersistentAlias("IsNull(ModeOfPayments.Sum(AmountDebit), 0) + OptionalDue")>
    Public ReadOnly Property Due() As Decimal
        Get
            Return EvaluateAlias("Due")
        End Get
    End Property

    Private _synced As Boolean
    <VisibleInDetailView(False)>
    Public Property Synced() As Boolean
        Get
            Return _synced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("Synced", _synced, value)
        End Set
    End Property
End Class
