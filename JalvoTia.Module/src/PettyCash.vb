Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' An expense paid out of a ledger, optionally charged to a sell invoice or a purchase memo.
''' </summary>
<DefaultClassOptions()>
Public Class PettyCash
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The expense is paid, by default, from the counter's default cash ledger of the signed-in
    ''' user, or else from the ledger named "Cash".
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Uses the local clock, whereas ProductReturn stores UTC shifted by six hours, so dates
        ' from the two classes can differ near midnight.
        TransactionDate = DateTime.Now
        ' A new expense starts unsynced, and nothing in this class sets the flag back to True.
        Synced = False
        Dim defaultcash As AccountLedger = Nothing
        ' With no signed-in user, or a user id that matches no Employee, the counter lookup is
        ' skipped and only the "Cash" name lookup below applies.
        If SecuritySystem.CurrentUserId IsNot Nothing Then
            Dim currentEmployee As Employee = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
            If currentEmployee IsNot Nothing Then
                ' A Nothing result here means the counter gave no ledger, and control falls
                ' through to the name lookup.
                defaultcash = GetDefaultCash.returndefaultcash(currentEmployee.Counter)
            End If
        End If
        If defaultcash Is Nothing Then
            ' If no ledger is named "Cash" either, Ledger is left Nothing for the user to pick.
            defaultcash = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
        End If
        ' Assigning through the property rather than the field lets XPO add this expense to the
        ' ledger's PettyCashs association collection.
        Ledger = defaultcash
    End Sub

    Private _transactionDate As DateTime
    Public Property TransactionDate() As DateTime
        Get
            Return _transactionDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("TransactionDate", _transactionDate, value)
        End Set
    End Property

    Private _expenseHead As ExpenseHead
    Public Property ExpenseHead() As ExpenseHead
        Get
            Return _expenseHead
        End Get
        Set(ByVal value As ExpenseHead)
            SetPropertyValue("ExpenseHead", _expenseHead, value)
        End Set
    End Property

    Private _subject As String
    ''' <summary>
    ''' Limits the stored subject to 200 characters.
    ''' </summary>
    <Size(200)>
    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Subject", _subject, value)
        End Set
    End Property

    Private _amount As Decimal
    Public Property Amount() As Decimal
        Get
            Return _amount
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("Amount", _amount, value)
        End Set
    End Property

    Private _ledger As AccountLedger
    ''' <summary>
    ''' Required: the day close and the ledger report take the expense out of this ledger.
    ''' </summary>
    <Association("AccountLedger-PettyCashs")>
    Public Property Ledger() As AccountLedger
        Get
            Return _ledger
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue("Ledger", _ledger, value)
        End Set
    End Property

    Private _sellInvoice As SellInvoice
    ''' <summary>
    ''' SellInvoice and PurchaseMemo are set independently, so an expense may carry either one, both
    ''' or neither.
    ''' </summary>
    <Association("SellInvoice-PettyCashs")>
    Public Property SellInvoice() As SellInvoice
        Get
            Return _sellInvoice
        End Get
        Set(ByVal value As SellInvoice)
            SetPropertyValue("SellInvoice", _sellInvoice, value)
        End Set
    End Property

    Private _purchaseMemo As PurchaseMemo
    <Association("PurchaseMemo-PettyCashs")>
    Public Property PurchaseMemo() As PurchaseMemo
        Get
            Return _purchaseMemo
        End Get
        Set(ByVal value As PurchaseMemo)
            SetPropertyValue("PurchaseMemo", _purchaseMemo, value)
        End Set
    End Property

    Private _synced As Boolean
    ''' <summary>
    ''' Hidden from the detail view, so the flag is changed only by code, never by the user on the
    ''' form.
    ''' </summary>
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
