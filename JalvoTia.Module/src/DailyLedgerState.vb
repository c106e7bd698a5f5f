' Persists one snapshot of a ledger's balance figures for a date, tied to a DailyRecord and an
' Employee. The six amount figures live in public persistent fields that have no setter
' properties, so whatever fills them writes the fields directly, without change notifications. The
' read-only properties expose those fields to views and criteria. ClosingBalance is derived from
' the six figures by the data layer rather than stored.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()>
Public Class DailyLedgerState
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _recordDate As Date

    Public Property RecordDate As Date
        Get
            Return _recordDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(NameOf(RecordDate), _recordDate, value)
        End Set
    End Property

    Private _ledger As AccountLedger

    <Association("AccountLedger-DailyLedgerStates")>
    Public Property Ledger As AccountLedger
        Get
            Return _ledger
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue(NameOf(Ledger), _ledger, value)
        End Set
    End Property

    Private _isMasterLedger As Boolean

    Public Property IsMasterLedger As Boolean
        Get
            Return _isMasterLedger
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(NameOf(IsMasterLedger), _isMasterLedger, value)
        End Set
    End Property

    ''' <summary>
    ''' Each read-only amount property is a persistent alias of its backing field, so it works in
    ''' criteria and sorting while the field holds the stored value.
    ''' </summary>
    <PersistentAlias("_initialBalance")>
    Public ReadOnly Property InitialBalance As Decimal
        Get
            Return _initialBalance
        End Get
    End Property

    <PersistentAlias("_totalIn")>
    Public ReadOnly Property TotalIn As Decimal
        Get
            Return _totalIn
        End Get
    End Property

    <PersistentAlias("_totalOut")>
    Public ReadOnly Property TotalOut As Decimal
        Get
            Return _totalOut
        End Get
    End Property

    <PersistentAlias("_totalTransferIn")>
    Public ReadOnly Property TotalTransferIn As Decimal
        Get
            Return _totalTransferIn
        End Get
    End Property

    <PersistentAlias("_totalTransferOut")>
    Public ReadOnly Property TotalTransferOut As Decimal
        Get
            Return _totalTransferOut
        End Get
    End Property

    <PersistentAlias("_totalExpense")>
    Public ReadOnly Property TotalExpense As Decimal
        Get
            Return _totalExpense
        End Get
    End Property

    ''' <summary>
    ''' Closing = (initial + in + transfer in) - (out + transfer out + expense): 1000 + 500 + 200 -
    ''' (300 + 100 + 50) gives 1250.
    ''' </summary>
    <PersistentAlias("(InitialBalance+TotalIn+TotalTransferIn)-(TotalOut+TotalTransferOut+TotalExpense)")>
    Public ReadOnly Property ClosingBalance As Decimal
        Get
            Return EvaluateAlias("ClosingBalance")
        End Get
    End Property

    Private _dailyRecord As DailyRecord

    ''' <summary>
    ''' Pairs with DailyRecord's DailyLedgerStates collection, so setting it puts this row into that
    ''' collection.
    ''' </summary>
    <Association("DailyRecord-DailyLedgerStates")>
    Public Property DailyRecord As DailyRecord
        Get
            Return _dailyRecord
        End Get
        Set(ByVal value As DailyRecord)
            SetPropertyValue(NameOf(DailyRecord), _dailyRecord, value)
        End Set
    End Property

    Private _employee As Employee

    <Association("Employee-DailyLedgerStates")>
    Public Property Employee As Employee
        Get
            Return _employee
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue(NameOf(Employee), _employee, value)
        End Set
    End Property

    Private _dailyReport As DailyRecord

    ''' <summary>
    ''' Columns are named after the matching properties; the fields marked Browsable(False) are
    ''' hidden from views, leaving the read-only properties to show the values.
    ''' </summary>
    <Persistent("InitialBalance")>
    <Browsable(False)>
    Public _initialBalance As Decimal

    <Persistent("TotalIn")>
    <Browsable(False)>
    Public _totalIn As Decimal

    <Persistent("TotalOut")>
    <Browsable(False)>
    Public _totalOut As Decimal

    <Persistent("TotalTransferOut")>
    <Browsable(False)>
    Public _totalTransferOut As Decimal

    <Persistent("TotalTransferIn")>
    <Browsable(False)>
    Public _totalTransferIn As Decimal

    <Persistent("TotalExpense")>
    Public _totalExpense As Decimal
End Class
