Imports System
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Shop-wide settings, meant to exist as a single record. Products reads the first one it finds
''' when a new product is created.
''' </summary>
<DefaultClassOptions>
<RuleObjectExists("AnotherSingletonExists", DefaultContexts.Save, "True", InvertResult:=True, CustomMessageTemplate:="Another Singleton already exists.")>
<RuleCriteria("CannotDeleteSingleton", DefaultContexts.Delete, "False", CustomMessageTemplate:="Cannot delete Singleton.")>
Public Class ProgramSettings
    Inherits BaseObject

    ''' <summary>
    ''' XPO creates and loads these records through a Session, so every instance belongs to the
    ''' session passed here. The delete rule on the class uses the criteria "False", which no object
    ''' can meet, so any delete that is validated in the Delete context fails with its message.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        ' BaseObject supplies the Guid key Oid and the change tracking that the SetPropertyValue
        ' calls below rely on.
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Stored as an integer. SilentPrint, being first, is the value a new record starts with.
    ''' </summary>
    Public Enum invoiceprintoption
        ''' <summary>
        ''' The members take the implicit values 0, 1 and 2 in this order, so SilentPrint = 0,
        ''' DoNotPrint = 1 and OnlyShow = 2. Inserting a member above OnlyShow would change what
        ''' existing rows mean.
        ''' </summary>
        SilentPrint
        DoNotPrint
        OnlyShow
    End Enum

    ''' <summary>
    ''' Nothing in this class assigns a starting value, so the field holds 0, which is SilentPrint,
    ''' until it is set.
    ''' </summary>
    Private _printInvoiceOption As invoiceprintoption
    <Size(100)>
    Public Property PrintInvoiceOption As invoiceprintoption
        Get
            Return _printInvoiceOption
        End Get
        Set(ByVal value As invoiceprintoption)
            ' SetPropertyValue writes value into the field passed ByRef and raises the change
            ' notification under the given name when the value differs. The string must match the
            ' property name, or bindings and change tracking see the wrong property.
            SetPropertyValue("PrintInvoiceOption", _printInvoiceOption, value)
        End Set
    End Property

    ''' <summary>
    ''' The Double starts at 0. Nothing here checks its range, so negative values or values over 100
    ''' are stored as given.
    ''' </summary>
    Private _rewardPointPercentage As Double
    Public Property RewardPointPercentage As Double
        Get
            Return _rewardPointPercentage
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("RewardPointPercentage", _rewardPointPercentage, value)
        End Set
    End Property

    ''' <summary>
    ''' Products reads this in AfterConstruction, so changing it affects only products created
    ''' afterwards. Existing codes keep their form.
    ''' </summary>
    Private _autoProductID As Boolean
    ''' <summary>
    ''' Starts as False, because this class assigns no default.
    ''' </summary>
    Public Property AutoProductID As Boolean
        Get
            Return _autoProductID
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("AutoProductID", _autoProductID, value)
        End Set
    End Property

    ''' <summary>
    ''' When both this and AutoProductID are on, new products get the "[NB]" code, because that
    ''' branch is assigned last.
    ''' </summary>
    Private _autoBarcodeIDForProducts As Boolean
    ''' <summary>
    ''' Starts as False. Switching it on does not clear AutoProductID, so both can be on at once.
    ''' </summary>
    Public Property AutoBarcodeIDForProducts As Boolean
        Get
            Return _autoBarcodeIDForProducts
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("AutoBarcodeIDForProducts", _autoBarcodeIDForProducts, value)
        End Set
    End Property

    ''' <summary>
    ''' A plain flag that starts as False; nothing in this class reads it.
    ''' </summary>
    Private _sellRecordAutomationInInvoice As Boolean
    Public Property SellRecordAutomationInInvoice As Boolean
        Get
            Return _sellRecordAutomationInInvoice
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("SellRecordAutomationInInvoice", _sellRecordAutomationInInvoice, value)
        End Set
    End Property

    Private _fromAddress As String
    ''' <summary>
    ''' Size(100) creates the column with room for 100 characters. The same length applies to each
    ''' display-name property below.
    ''' </summary>
    <Size(100)>
    Public Property FromAddress As String
        Get
            Return _fromAddress
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FromAddress", _fromAddress, value)
        End Set
    End Property

    ''' <summary>
    ''' Like the other names below, this starts as Nothing until a user fills it in, so readers must
    ''' allow for a missing value.
    ''' </summary>
    Private _invoiceDisplayName As String
    <Size(100)>
    Public Property InvoiceDisplayName As String
        Get
            Return _invoiceDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("InvoiceDisplayName", _invoiceDisplayName, value)
        End Set
    End Property

    Private _ledgerTransactionDisplayName As String
    <Size(100)>
    Public Property LedgerTransactionDisplayName As String
        Get
            Return _ledgerTransactionDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LedgerTransactionDisplayName", _ledgerTransactionDisplayName, value)
        End Set
    End Property

    Private _receiptDisplayName As String
    <Size(100)>
    Public Property ReceiptDisplayName As String
        Get
            Return _receiptDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ReceiptDisplayName", _receiptDisplayName, value)
        End Set
    End Property

    Private _bookingDisplayName As String
    <Size(100)>
    Public Property BookingDisplayName As String
        Get
            Return _bookingDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BookingDisplayName", _bookingDisplayName, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, the name ends in ReportName rather than DisplayName, but it is stored
    ''' the same way with the same 100-character limit.
    ''' </summary>
    Private _cashHandOverReportName As String
    <Size(100)>
    Public Property CashHandOverReportName As String
        Get
            Return _cashHandOverReportName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CashHandOverReportName", _cashHandOverReportName, value)
        End Set
    End Property

    Private _iOUTokenDisplayName As String
    <Size(100)>
    Public Property IOUTokenDisplayName As String
        Get
            Return _iOUTokenDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("IOUTokenDisplayName", _iOUTokenDisplayName, value)
        End Set
    End Property

    Private _customerLedgerDisplayName As String
    <Size(100)>
    Public Property CustomerLedgerDisplayName As String
        Get
            Return _customerLedgerDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CustomerLedgerDisplayName", _customerLedgerDisplayName, value)
        End Set
    End Property

    Private _dealerLedgerDisplayName As String
    <Size(100)>
    Public Property DealerLedgerDisplayName As String
        Get
            Return _dealerLedgerDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DealerLedgerDisplayName", _dealerLedgerDisplayName, value)
        End Set
    End Property

    Private _saleReturnReportDisplayName As String
    <Size(100)>
    Public Property SaleReturnReportDisplayName As String
        Get
            Return _saleReturnReportDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SaleReturnReportDisplayName", _saleReturnReportDisplayName, value)
        End Set
    End Property

    Private _barcodeReportDisplayName As String
    <Size(100)>
    Public Property BarcodeReportDisplayName As String
        Get
            Return _barcodeReportDisplayName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BarcodeReportDisplayName", _barcodeReportDisplayName, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 and accepts any Integer, including zero or negative counts, because no rule
    ''' checks it.
    ''' </summary>
    Private _barcodeCountInTemplate As Integer
    Public Property BarcodeCountInTemplate As Integer
        Get
            Return _barcodeCountInTemplate
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("BarcodeCountInTemplate", _barcodeCountInTemplate, value)
        End Set
    End Property

    ''' <summary>
    ''' Pending is 0 and Completed is 1. Reordering the values would change the meaning of
    ''' stored rows.
    ''' </summary>
    Public Enum MemoStatus
        Pending
        Completed

    End Enum

    ''' <summary>
    ''' With no default set, the field starts at 0, which is Pending.
    ''' </summary>
    Private _purchaseMemoStatus As MemoStatus
    ''' <summary>
    ''' The enum is stored as its integer value, so this length attribute does not limit what
    ''' Pending or Completed store.
    ''' </summary>
    <Size(100)>
    Public Property PurchaseMemoStatus As MemoStatus
        Get
            Return _purchaseMemoStatus
        End Get
        Set(ByVal value As MemoStatus)
            SetPropertyValue("PurchaseMemoStatus", _purchaseMemoStatus, value)
        End Set
    End Property

    ''' <summary>
    ''' Selects whether profit is based on APR or LPR. A new record starts at APR, the first
    ''' value.
    ''' </summary>
    Public Enum ProfitCalculationMethod
        ''' <summary>
        ''' APR is 0 and LPR is 1. Stored rows hold these integers, so the order must stay as it is.
        ''' </summary>
        APR
        LPR
    End Enum

    ''' <summary>
    ''' Starts at 0, which is APR, the same starting value the enum comment describes.
    ''' </summary>
    Private _profitUpon As ProfitCalculationMethod
    Public Property ProfitUpon As ProfitCalculationMethod
        Get
            Return _profitUpon
        End Get
        Set(ByVal value As ProfitCalculationMethod)
            SetPropertyValue("ProfitUpon", _profitUpon, value)
        End Set
    End Property

    Private _serverString As String
    ''' <summary>
    ''' Size(-1) maps to an unlimited text column, so long connection strings are not truncated.
    ''' </summary>
    <Size(-1)>
    Public Property ServerString As String
        Get
            Return _serverString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ServerString", _serverString, value)
        End Set
    End Property

    ''' <summary>
    ''' Also declared with Size(-1) so that a long value is stored in full. Like ServerString, it
    ''' starts as Nothing.
    ''' </summary>
    Private _localServerString As String
    <Size(-1)>
    Public Property LocalServerString As String
        Get
            Return _localServerString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LocalServerString", _localServerString, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts as False. The flag is only stored here, and nothing in this class acts on it.
    ''' </summary>
    Private _processCanHaveDue As Boolean
    Public Property ProcessCanHaveDue As Boolean
        Get
            Return _processCanHaveDue
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ProcessCanHaveDue", _processCanHaveDue, value)
        End Set
    End Property

    ''' <summary>
    ''' Size(-1) keeps long API connection values from being cut to a fixed length.
    ''' </summary>
    Private _sMSApiConnectionString As String
    <Size(-1)>
    Public Property SMSApiConnectionString As String
        Get
            Return _sMSApiConnectionString
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMSApiConnectionString", _sMSApiConnectionString, value)
        End Set
    End Property

    ''' <summary>
    ''' No rule ties this flag to SMSTextForInvoice, so it can be on while the message text is still
    ''' Nothing.
    ''' </summary>
    Private _enableSMSOnInvoice As Boolean
    Public Property EnableSMSOnInvoice As Boolean
        Get
            Return _enableSMSOnInvoice
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("EnableSMSOnInvoice", _enableSMSOnInvoice, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the message template for invoices. It starts as Nothing and must fit the 400-character
    ''' column.
    ''' </summary>
    Private _sMSTextForInvoice As String
    ''' <summary>
    ''' The column holds at most 400 characters. A longer message template cannot be stored.
    ''' </summary>
    <Size(400)>
    Public Property SMSTextForInvoice As String
        Get
            Return _sMSTextForInvoice
        End Get
        Set(ByVal value As String)
            ' The comparison inside SetPropertyValue means that assigning the same text again
            ' raises no change.
            SetPropertyValue("SMSTextForInvoice", _sMSTextForInvoice, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts as False. As with the invoice flag, it can be on while the matching text is empty.
    ''' </summary>
    Private _enableSMSOnCustomerPayment As Boolean
    Public Property EnableSMSOnCustomerPayment As Boolean
        Get
            Return _enableSMSOnCustomerPayment
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("EnableSMSOnCustomerPayment", _enableSMSOnCustomerPayment, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the message template for customer payments and starts as Nothing.
    ''' </summary>
    Private _sMSTextForCustomerPayment As String
    ''' <summary>
    ''' Capped at 400 characters, the same as the invoice message.
    ''' </summary>
    <Size(400)>
    Public Property SMSTextForCustomerPayment As String
        Get
            Return _sMSTextForCustomerPayment
        End Get
        Set(ByVal value As String)
            ' Saving this record is still subject to the class-level save rule, so an edit here is
            ' stored only if that check passes.
            SetPropertyValue("SMSTextForCustomerPayment", _sMSTextForCustomerPayment, value)
        End Set
    End Property
End Class
