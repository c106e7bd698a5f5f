Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A cash or bank account. Its balance is InitialBalance plus its payment lines (Amount in,
''' AmountDebit out), plus transfers in, minus transfers out and expenses.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("AccountName")>
Public Class AccountLedger
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _accountName As String
    ''' <summary>
    ''' Ledgers are looked up by this name across object spaces and databases ("Cash" is the
    ''' fallback everywhere), so it is required and unique.
    ''' </summary>
    <Size(100)>
    Public Property AccountName() As String
        Get
            Return _accountName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountName", _accountName, value)
        End Set
    End Property

    Private _ledgerType As AccountLedgerType
    ''' <summary>
    ''' Required: the day close reads the type name of every ledger.
    ''' </summary>
    Public Property LedgerType() As AccountLedgerType
        Get
            Return _ledgerType
        End Get
        Set(ByVal value As AccountLedgerType)
            SetPropertyValue("LedgerType", _ledgerType, value)
        End Set
    End Property

    Private _initialBalance As Decimal
    Public Property InitialBalance() As Decimal
        Get
            Return _initialBalance
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("InitialBalance", _initialBalance, value)
        End Set
    End Property

    Private _isDefaultCash As Boolean
    ''' <summary>
    ''' Marks the ledger that takes a counter's cash when a document has no payment lines.
    ''' </summary>
    Public Property IsDefaultCash() As Boolean
        Get
            Return _isDefaultCash
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsDefaultCash", _isDefaultCash, value)
        End Set
    End Property

    Private _counter As Counter
    <Association("Counter-AccountLedgers")>
    Public Property Counter() As Counter
        Get
            Return _counter
        End Get
        Set(ByVal value As Counter)
            SetPropertyValue("Counter", _counter, value)
        End Set
    End Property

    <Association("AccountLedger-ModeOfPayments")>
    Public ReadOnly Property ModeofPayment() As XPCollection(Of ModeOfPayment)
        Get
            Return GetCollection(Of ModeOfPayment)("ModeofPayment")
        End Get
    End Property

    ''' <summary>
    ''' Transfers leaving this ledger.
    ''' </summary>
    <Association("AccountLedger-FromAccountTransfers")>
    Public ReadOnly Property FromAccountTransfer() As XPCollection(Of AccountLedgerTransfer)
        Get
            Return GetCollection(Of AccountLedgerTransfer)("FromAccountTransfer")
        End Get
    End Property

    ''' <summary>
    ''' Transfers arriving in this ledger.
    ''' </summary>
    <Association("AccountLedger-ToAccountTransfers")>
    Public ReadOnly Property ToAccountTransfers() As XPCollection(Of AccountLedgerTransfer)
        Get
            Return GetCollection(Of AccountLedgerTransfer)("ToAccountTransfers")
        End Get
    End Property

    <Association("AccountLedger-PettyCashs")>
    Public ReadOnly Property Expenses() As XPCollection(Of PettyCash)
        Get
            Return GetCollection(Of PettyCash)("Expenses")
        End Get
    End Property

    <Association("AccountLedger-DailyLedgerStates")>
    Public ReadOnly Property DailyLedgerStates() As XPCollection(Of DailyLedgerState)
        Get
            Return GetCollection(Of DailyLedgerState)("DailyLedgerStates")
        End Get
    End Property
End Class
