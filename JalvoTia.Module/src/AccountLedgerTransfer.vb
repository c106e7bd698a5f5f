Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Moves TotalAmount from FromAccount to ToAccount: the day close and the ledger report count it
''' out of the one and into the other. TransferCost and RateBase record what the transfer cost.
''' </summary>
<DefaultClassOptions()>
Public Class AccountLedgerTransfer
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Whether TransferCost is a percentage of TotalAmount or a fixed amount. CashHandOver uses
    ''' the same enum, so a hand-over's rate base copies over unchanged.
    ''' </summary>
    Public Enum TransferRateBase
        Percentage
        Amount
    End Enum

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        TransferDate = DateTime.Now
        Synced = False
    End Sub

    Private _transferDate As DateTime
    Public Property TransferDate() As DateTime
        Get
            Return _transferDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("TransferDate", _transferDate, value)
        End Set
    End Property

    Private _fromAccount As AccountLedger
    ''' <summary>
    ''' Both ends are required: the day close reads them for every transfer of the day.
    ''' </summary>
    <Association("AccountLedger-FromAccountTransfers")>
    Public Property FromAccount() As AccountLedger
        Get
            Return _fromAccount
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue("FromAccount", _fromAccount, value)
        End Set
    End Property

    Private _toAccount As AccountLedger
    <Association("AccountLedger-ToAccountTransfers")>
    Public Property ToAccount() As AccountLedger
        Get
            Return _toAccount
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue("ToAccount", _toAccount, value)
        End Set
    End Property

    Private _totalAmount As Decimal
    Public Property TotalAmount() As Decimal
        Get
            Return _totalAmount
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TotalAmount", _totalAmount, value)
        End Set
    End Property

    Private _transferCost As Decimal
    Public Property TransferCost() As Decimal
        Get
            Return _transferCost
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TransferCost", _transferCost, value)
        End Set
    End Property

    Private _rateBase As TransferRateBase
    Public Property RateBase() As TransferRateBase
        Get
            Return _rateBase
        End Get
        Set(ByVal value As TransferRateBase)
            SetPropertyValue("RateBase", _rateBase, value)
        End Set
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
