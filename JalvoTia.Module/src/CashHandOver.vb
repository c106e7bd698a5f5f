Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A user's request to hand over the cash of one ledger for a period. An administrator approves
''' it and books the matching AccountLedgerTransfer.
''' </summary>
<DefaultClassOptions()>
Public Class CashHandOver
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The request belongs to the signed-in user, and the security rules filter on it. The
    ''' period defaults to today; the hand-over action moves its start to the day after the
    ''' user's previous request.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        HandOverDate = DateTime.Now
        TransactionStartDate = Today
        TransactionEndDate = Today
        Synced = False
        If SecuritySystem.CurrentUserId IsNot Nothing Then
            _fromUser = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
            ' The cash handed over is, by default, that of the user's own counter.
            If _fromUser IsNot Nothing Then
                FromAccount = GetDefaultCash.returndefaultcash(_fromUser.Counter)
            End If
        End If
    End Sub

    Private _handOverDate As DateTime
    Public Property HandOverDate() As DateTime
        Get
            Return _handOverDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("HandOverDate", _handOverDate, value)
        End Set
    End Property

    <PersistentAlias("_fromUser")>
    Public ReadOnly Property FromUser() As Employee
        Get
            Return _fromUser
        End Get
    End Property

    <Persistent("FromUser")>
    <Browsable(False)>
    Public _fromUser As Employee

    Private _fromAccount As AccountLedger
    Public Property FromAccount() As AccountLedger
        Get
            Return _fromAccount
        End Get
        Set(ByVal value As AccountLedger)
            SetPropertyValue("FromAccount", _fromAccount, value)
        End Set
    End Property

    Private _transactionStartDate As Date
    Public Property TransactionStartDate() As Date
        Get
            Return _transactionStartDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("TransactionStartDate", _transactionStartDate, value)
        End Set
    End Property

    Private _transactionEndDate As Date
    Public Property TransactionEndDate() As Date
        Get
            Return _transactionEndDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("TransactionEndDate", _transactionEndDate, value)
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

    Private _transferCost As Decimal
    Public Property TransferCost() As Decimal
        Get
            Return _transferCost
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("TransferCost", _transferCost, value)
        End Set
    End Property

    Private _rateBase As AccountLedgerTransfer.TransferRateBase
    Public Property RateBase() As AccountLedgerTransfer.TransferRateBase
        Get
            Return _rateBase
        End Get
        Set(ByVal value As AccountLedgerTransfer.TransferRateBase)
            SetPropertyValue("RateBase", _rateBase, value)
        End Set
    End Property

    Private _approved As Boolean
    ''' <summary>
    ''' Approving stamps the approver with the signed-in user, unless one is already set (a
    ''' synced copy brings its own); withdrawing the approval clears it. The approval date is
    ''' written by the approve action.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property Approved() As Boolean
        Get
            Return _approved
        End Get
        Set(ByVal value As Boolean)
            If SetPropertyValue("Approved", _approved, value) AndAlso Not IsLoading AndAlso Not IsSaving Then
                If value AndAlso _approvedBy Is Nothing AndAlso SecuritySystem.CurrentUserId IsNot Nothing Then
                    _approvedBy = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
                ElseIf Not value Then
                    _approvedBy = Nothing
                End If
            End If
        End Set
    End Property

    <PersistentAlias("_approvedBy")>
    Public ReadOnly Property ApprovedBy() As Employee
        Get
            Return _approvedBy
        End Get
    End Property

    <Persistent("ApprovedBy")>
    <Browsable(False)>
    Public _approvedBy As Employee

    <PersistentAlias("_approvedOnDate")>
    Public ReadOnly Property ApprovedOnDate() As Date
        Get
            Return _approvedOnDate
        End Get
    End Property

    <Persistent("ApprovedOnDate")>
    <Browsable(False)>
    Public _approvedOnDate As Date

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
