' Persists a customer keyed by a database-generated integer, with contact details, a generated
' registration number and balances derived from its transactions. On construction it fills in
' defaults and draws the next serial for RegistrationNumber. On its first save it creates a
' StartingBalance Transaction seeded from InitialDeposit and InitialDue. Credit, Debit and
' FinalBalance aggregate the Transactions collection, the reward-point totals aggregate
' SellInvoices, and DaysPassed counts days since the latest transaction.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel

<DefaultClassOptions>
    <ImageName("BO_Customer")>
    <XafDefaultProperty("NameWithMobile")>
Public Class Customer
    Inherits XPBaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Private _remainingRewardPoint As Integer
    Private _usedRewardPoint As Integer
    Private _totalRewardPoint As Integer
    ''' <summary>
    ''' Persistent stores these private fields in columns named Debit, Credit, FinalBalance and
    ''' LastTranDate. The public properties of the same names are aliases computed from Transactions
    ''' and do not read these fields.
    ''' </summary>
    <Persistent("Debit")>
    Private _debit As Decimal
    <Persistent("Credit")>
    Private _credit As Decimal
    Private _nameWithMobile As String
    Private _daysPassed As Integer
    <Persistent("FinalBalance")>
    Private _finalBalance As Decimal
    Private _notes As String
    Private _trNum As String
    <Persistent("LastTranDate")>
    Private _lastTranDate As DateTime
    ''' <summary>
    ''' Creates the opening balance entry the first time a customer with no transactions is saved.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The walk-in customer, matched by exact name, gets no starting balance. Inside a nested
        ' unit of work the method returns early, so the transaction is created only when the save
        ' reaches the outer session.
        If BuyerName = "Walk In Customer" Then Return
        If TypeOf Me.Session Is DevExpress.Xpo.NestedUnitOfWork Then Return

        ' Because this runs only while the collection is empty, a customer gets a single
        ' StartingBalance transaction. Later edits of InitialDeposit or InitialDue are not copied
        ' into it.
        If Transactions Is Nothing OrElse Transactions.Count = 0 Then
            Dim tr As New Transaction(Session)
            tr.TransactionDate = Today
            tr.TransactionType = Transaction.trtype.StartingBalance
            tr.TransactionSummary = "Customer Starting Balance"
            tr.Customer = Me

            tr.OptionalDeposit = InitialDeposit
            tr.OptionalDue = InitialDue
            ' The entry is marked Synced and saved in the same session as the customer.
            tr.Synced = True
            tr.Save()

            UpdateCustomerBalance(True)
        End If

    End Sub

    ''' <summary>
    ''' Whenever any customer property changes outside loading, saving and deletion, each
    ''' StartingBalance transaction of this customer is saved again.
    ''' </summary>
    Protected Overrides Sub OnChanged(propertyName As String, oldValue As Object, newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)
        If Not IsLoading AndAlso Not IsSaving AndAlso Not IsDeleted Then
            If Not Transactions Is Nothing Then
                For Each tran As Transaction In Transactions
                    If tran.TransactionType = Transaction.trtype.StartingBalance Then
                        tran.Save()
                    End If
                Next
            End If
        End If
    End Sub
    Private _customergroup As CustomerGroup
    ''' <summary>
    ''' Reference side of the CustomerGroup-Customer association; setting it also places this
    ''' customer in that group's collection.
    ''' </summary>
    <Association("CustomerGroup-Customer")>
    Public Property CustomerGroup() As CustomerGroup
        Get
            Return _customerGroup
        End Get
        Set
            SetPropertyValue(Of CustomerGroup)("CustomerGroup", _customerGroup, Value)

        End Set
    End Property

    Private _customerSynced As Boolean


    Public Sub UpdateCustomerBalance(forcechange As Boolean)

    End Sub


    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        InitialDue = 0
        InitialDeposit = 0
        CustomerSynced = False
        ' Runs only for new objects. The serial comes from XAF's DistributedIdGeneratorHelper,
        ' keyed by this type's full name and "PatientReg". It is drawn at construction, so a
        ' customer discarded without saving still uses up a number.
        Dim Serial As Integer = DevExpress.Persistent.BaseImpl.DistributedIdGeneratorHelper.Generate(Session.DataLayer, Me.GetType().FullName, "PatientReg")
        ' D5 pads to five digits, so serial 42 becomes "P00042"; serials above 99999 simply get
        ' more digits.
        RegistrationNumber = String.Format("P{0:D5}", Serial)
        ' The registration time is UTC shifted by a fixed six hours, not the machine's local time
        ' zone.
        RegistrationDate = DateTime.UtcNow.AddHours(6)
        Archived = False
        DefaultDiscountPercent = 0
        CanHaveDue = False
        CanSellInTP = False
    End Sub

    Private _oid As Integer
    ''' <summary>
    ''' The database assigns this integer key on insert; Browsable(False) hides it from the UI.
    ''' </summary>
    <Key(AutoGenerate:=True)>
    <Browsable(False)>
    Public Property Oid() As Integer
        Get
            Return _oid
        End Get
        Set(value As Integer)
            SetPropertyValue("Oid", _oid, value)
        End Set
    End Property
    Private _buyerName As String
    Public Property BuyerName() As String
        Get
            Return _buyerName
        End Get
        Set
            SetPropertyValue("BuyerName", _buyerName, Value)
        End Set
    End Property
    Private _address As String
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set
            SetPropertyValue("Address", _address, Value)
        End Set
    End Property
    Private _postOffice As String

    <Size(100)>
    Public Property PostOffice() As String
        Get
            Return _postOffice
        End Get
        Set
            SetPropertyValue("PostOffice", _postOffice, Value)
        End Set
    End Property
    Private _policeStation As String

    <Size(100)>
    Public Property PoliceStation() As String
        Get
            Return _policeStation
        End Get
        Set
            SetPropertyValue("PoliceStation", _policeStation, Value)
        End Set
    End Property
    Private _zipCode As String
    <Size(100)>
    Public Property ZipCode() As String
        Get
            Return _zipCode
        End Get
        Set
            SetPropertyValue("ZipCode", _zipCode, Value)
        End Set
    End Property
    Private _city As String
    <Size(100)>
    Public Property City() As String
        Get
            Return _city
        End Get
        Set
            SetPropertyValue("City", _city, Value)
        End Set
    End Property
    Private _country As String
    <Size(100)>
    Public Property Country() As String
        Get
            Return _country
        End Get
        Set
            SetPropertyValue("Country", _country, Value)
        End Set
    End Property
    Private _mobileNumber As String
    ''' <summary>
    ''' Required and unique under XAF validation on save, so the mobile number tells customers apart
    ''' and forms part of NameWithMobile.
    ''' </summary>
    <RuleRequiredField>
    <RuleUniqueValue>
    Public Property MobileNumber() As String
        Get
            Return _mobileNumber
        End Get
        Set
            SetPropertyValue("MobileNumber", _mobileNumber, Value)
        End Set
    End Property
    ''' <summary>
    ''' Display text chosen by XafDefaultProperty for lookups and captions. It is built as the name
    ''' followed by the mobile number in parentheses with no space, e.g. "Name(0123)".
    ''' </summary>
    <Size(100)>
    Public ReadOnly Property NameWithMobile As String
        Get
            Return BuyerName & "(" & MobileNumber & ")"
        End Get
    End Property
    Private _registrationNumber As String
    <Size(100)>
    Public Property RegistrationNumber() As String
        Get
            Return _registrationNumber
        End Get
        Set
            SetPropertyValue("RegistrationNumber", _registrationNumber, Value)
        End Set
    End Property
    Private _initialDue As Decimal

    ''' <summary>
    ''' InitialDue and InitialDeposit are read only in OnSaving, when the starting balance
    ''' transaction is first created.
    ''' </summary>
    Public Property InitialDue() As Decimal
        Get
            Return _initialDue
        End Get
        Set
            SetPropertyValue("InitialDue", _initialDue, Value)
        End Set
    End Property
    Private _initialDeposit As Decimal

    Public Property InitialDeposit() As Decimal
        Get
            Return _initialDeposit
        End Get
        Set
            SetPropertyValue("InitialDeposit", _initialDeposit, Value)
        End Set
    End Property
    Private _defaultDiscountPercent As Double

    Public Property DefaultDiscountPercent() As Double
        Get
            Return _defaultDiscountPercent
        End Get
        Set
            SetPropertyValue("DefaultDiscountPercent", _defaultDiscountPercent, Value)
        End Set
    End Property
    Private _dueDepositRef As String
    <Size(100)>
    Public Property DueDepositRef() As String
        Get
            Return _dueDepositRef
        End Get
        Set
            SetPropertyValue("DueDepositRef", _dueDepositRef, Value)
        End Set
    End Property
    <Association("SellInvoices-Customer")>
    Public ReadOnly Property SellInvoices() As XPCollection(Of SellInvoice)
        Get
            Return GetCollection(Of SellInvoice)("SellInvoices")
        End Get
    End Property
    <Association("ProductReturns-Customer")>
    Public ReadOnly Property ProductReturns() As XPCollection(Of ProductReturn)
        Get
            Return GetCollection(Of ProductReturn)("ProductReturns")
        End Get
    End Property

    <Association("Customer-SecurityMoneys")>
    Public ReadOnly Property SecurityMoney() As XPCollection(Of SecurityMoney)
        Get
            Return GetCollection(Of SecurityMoney)("SecurityMoney")
        End Get
    End Property

    ''' <summary>
    ''' The GetCollection argument must equal the property name, and the association name must match
    ''' the Transaction side. The balance aliases below aggregate this collection.
    ''' </summary>
    <Association("Transactions-Customer")>
    Public ReadOnly Property Transactions() As XPCollection(Of Transaction)
        Get
            Return GetCollection(Of Transaction)("Transactions")
        End Get
    End Property
    ''' <summary>
    ''' Sums Deposit over all transactions. With deposits of 500 and dues of 800, Credit is 500,
    ''' Debit is 800 and FinalBalance is -300.
    ''' </summary>
    <PersistentAlias("Transactions.Sum(Deposit)")>
    Public ReadOnly Property Credit() As Decimal
        Get
            Return EvaluateAlias("Credit")
        End Get
    End Property

    <PersistentAlias("Transactions.Sum(Due)")>
    Public ReadOnly Property Debit() As Decimal
        Get
            Return EvaluateAlias("Debit")
        End Get
    End Property
    <PersistentAlias("Credit - Debit")>
    Public ReadOnly Property FinalBalance() As Decimal
        Get
            Return EvaluateAlias("FinalBalance")
        End Get
    End Property
    <PersistentAlias("SellInvoices.SUM(RewardPointAmount)")>
    Public ReadOnly Property TotalRewardPoint As Integer
        Get
            Return EvaluateAlias("TotalRewardPoint")
        End Get
    End Property
    <PersistentAlias("SellInvoices.SUM(UsedRewardPoint)")>
    Public ReadOnly Property UsedRewardPoint As Integer
        Get
            Return EvaluateAlias("UsedRewardPoint")
        End Get
    End Property
    ''' <summary>
    ''' Points earned across invoices minus points spent; 120 earned and 45 used leave 75.
    ''' </summary>
    <PersistentAlias("TotalRewardPoint-UsedRewardPoint")>
    Public ReadOnly Property RemainingRewardPoint As Integer
        Get
            Return EvaluateAlias("RemainingRewardPoint")
        End Get
    End Property
    ''' <summary>
    ''' Latest TransactionDate, which DaysPassed counts from.
    ''' </summary>
    <PersistentAlias("Transactions.Max(TransactionDate)")>
    Public ReadOnly Property LastTranDate As Date
        Get
            Return EvaluateAlias("LastTranDate")
        End Get
    End Property
    Public Sub UpdateLastTranDate(forcechange As Boolean)

    End Sub
    ''' <summary>
    ''' Computed in code on every read rather than stored: the whole days from LastTranDate to
    ''' today, so a last transaction ten days ago gives 10.
    ''' </summary>
    Public ReadOnly Property DaysPassed As Integer
        Get
            Return DateDiff(DateInterval.Day, LastTranDate, Today)
        End Get

    End Property
    Private _nextPaymentDate As Date

    Public Property NextPaymentDate() As Date
        Get
            Return _nextPaymentDate
        End Get
        Set
            SetPropertyValue("NextPaymentDate", _nextPaymentDate, Value)
        End Set
    End Property

    Public Property CustomerSynced() As Boolean
        Get
            Return _customerSynced
        End Get
        Set
            SetPropertyValue("CustomerSynced", _customerSynced, Value)
        End Set
    End Property
    Private _archived As Boolean

    Public Property Archived() As Boolean
        Get
            Return _archived
        End Get
        Set
            SetPropertyValue("Archived", _archived, Value)
        End Set
    End Property
    Private _registrationDate As DateTime

    Public Property RegistrationDate() As DateTime
        Get
            Return _registrationDate
        End Get
        Set
            SetPropertyValue("RegistrationDate", _registrationDate, Value)
        End Set
    End Property

    <Association("Customer-ReportArchives")>
    Public ReadOnly Property ReportArchives() As XPCollection(Of ReportArchive)
        Get
            Return GetCollection(Of ReportArchive)("ReportArchives")
        End Get
    End Property


    Private _customField1 As String
    <Size(100)>
    Public Property CustomField1() As String
        Get
            Return _customField1
        End Get
        Set
            SetPropertyValue("CustomField1", _customField1, Value)
        End Set
    End Property
    Private _customField2 As String
    <Size(100)>
    Public Property CustomField2() As String
        Get
            Return _customField2
        End Get
        Set
            SetPropertyValue("CustomField2", _customField2, Value)
        End Set
    End Property
    Private _customField3 As String
    <Size(100)>
    Public Property CustomField3() As String
        Get
            Return _customField3
        End Get
        Set
            SetPropertyValue("CustomField3", _customField3, Value)
        End Set
    End Property
    Private _customField4 As String
    <Size(100)>
    Public Property CustomField4() As String
        Get
            Return _customField4
        End Get
        Set
            SetPropertyValue("CustomField4", _customField4, Value)
        End Set
    End Property
    Private _customField5 As String
    <Size(100)>
    Public Property CustomField5() As String
        Get
            Return _customField5
        End Get
        Set
            SetPropertyValue("CustomField5", _customField5, Value)
        End Set
    End Property
    Private _canHaveDue As Boolean
    Public Property CanHaveDue() As Boolean
        Get
            Return _canHaveDue
        End Get
        Set
            SetPropertyValue("CanHaveDue", _canHaveDue, Value)
        End Set
    End Property
    Private _canSellInTP As Boolean
    Public Property CanSellInTP() As Boolean
        Get
            Return _canSellInTP
        End Get
        Set
            SetPropertyValue("CanSellInTP", _canSellInTP, Value)
        End Set
    End Property

End Class
