' Records one payment entry against an AccountLedger, optionally tied to a Transaction, with two
' amounts, a free-text detail and a cheque number and date. Both references are association ends,
' so setting AccountLedger or Transaction also places the record in the matching collection on
' that object. The class only holds values; no code here computes or checks amounts.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
Public Class ModeOfPayment
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Not initialised in AfterConstruction, so a new record keeps DateTime.MinValue until it is
    ''' assigned.
    ''' </summary>
    Private _transactionDate As DateTime
    Public Property TransactionDate() As DateTime
        Get
            Return _transactionDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("TransactionDate", _transactionDate, value)
        End Set
    End Property

    Private _accountledger As AccountLedger
    ''' <summary>
    ''' RuleRequiredField makes XAF validation reject a save while this is empty. The association
    ''' links the record into the ledger's ModeOfPayments collection.
    ''' </summary>
    <Association("AccountLedger-ModeOfPayments"), RuleRequiredField>
    Public Property AccountLedger() As AccountLedger
        Get
            Return _accountledger
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue("AccountLedger", _accountledger, value)
        End Set
    End Property

    ''' <summary>
    ''' Amount and AmountDebit are stored independently; nothing in this class derives one from the
    ''' other or keeps them in step.
    ''' </summary>
    Private _amount As Decimal
    Public Property Amount() As Decimal
        Get
            Return _amount
        End Get
        Set(ByVal value As Decimal)
            Dim isChanged As Boolean = SetPropertyValue("Amount", _amount, value)
        End Set
    End Property

    Private _amountDebit As Decimal
    Public Property AmountDebit() As Decimal
        Get
            Return _amountDebit
        End Get
        Set(ByVal value As Decimal)
            Dim isChanged As Boolean = SetPropertyValue("AmountDebit", _amountDebit, value)
        End Set
    End Property

    Private _details As String
    <Size(100)>
    Public Property Details() As String
        Get
            Return _details
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Details", _details, value)
        End Set
    End Property

    Private _chequeNumber As String
    <Size(100)>
    Public Property ChequeNumber() As String
        Get
            Return _chequeNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ChequeNumber", _chequeNumber, value)
        End Set
    End Property

    ''' <summary>
    ''' Like TransactionDate, this stays DateTime.MinValue when no cheque date is entered.
    ''' </summary>
    Private _chequeDate As DateTime
    Public Property ChequeDate() As DateTime
        Get
            Return _chequeDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ChequeDate", _chequeDate, value)
        End Set
    End Property

    Private _transaction As Transaction
    ''' <summary>
    ''' An optional link: unlike AccountLedger it has no required rule, so a payment may be saved
    ''' without a Transaction.
    ''' </summary>
    <Association("Transaction-ModeOfPayments")>
    Public Property Transaction() As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            Dim isChanged As Boolean = SetPropertyValue("Transaction", _transaction, value)
        End Set
    End Property
End Class
