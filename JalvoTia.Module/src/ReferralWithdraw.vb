Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A commission payout to a referral. Amount is the money paid; with payment lines it is their
''' sum.
''' </summary>
<DefaultClassOptions()>
Public Class ReferralWithdraw
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Books the payout as money paid out of the ledgers (AmountDebit). It concerns no customer
    ''' or dealer. Referral must be set.
    ''' </summary>
    Public Sub createtransaction()
        Transaction = New Transaction(Session)
        Transaction.TransactionDate = WithdrawalDate
        Transaction.TransactionType = Transaction.trtype.ReferralPayment
        Transaction.TransactionSummary = "Referral Payment to " & Referral.ReferralName & " Amount=" & Amount

        If ModeOfPaymentInvoices.Count = 0 Then
            ' Without payment lines the whole Amount is paid from the counter's default cash
            ' ledger, or else the ledger named "Cash".
            Dim payout As New ModeOfPayment(Session)
            Dim defaultcash As AccountLedger = Nothing
            If Transaction.Employee IsNot Nothing Then
                defaultcash = GetDefaultCash.returndefaultcash(Transaction.Employee.Counter)
            End If
            If defaultcash IsNot Nothing Then
                payout.AccountLedger = defaultcash
            Else
                payout.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
            End If
            payout.AmountDebit = Amount
            payout.Details = "Referral Payment: " & Referral.ReferralName
            Transaction.ModeOfPayments.Add(payout)
        Else
            For Each mpi As ModeOfPaymentInvoice In ModeOfPaymentInvoices
                Dim payout As New ModeOfPayment(Session)
                payout.AccountLedger = Session.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", mpi.AccountLedger.AccountName))
                payout.AmountDebit = mpi.Amount
                payout.Details = mpi.Details
                Transaction.ModeOfPayments.Add(payout)
            Next
        End If

        Transaction.ReferralPayment = Me
        Transaction.Synced = True
        Transaction.Save()
    End Sub

    ''' <summary>
    ''' Only the outermost save deletes and rebuilds the transaction, and never for a deleted
    ''' payout.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        Dim objectLayer = TryCast(Session.ObjectLayer, SessionObjectLayer)
        If objectLayer Is Nothing OrElse objectLayer.ParentSession Is Nothing Then
            If Not (TypeOf Session Is NestedUnitOfWork) AndAlso Not IsDeleted Then
                If Transaction IsNot Nothing Then Transaction.Delete()
                createtransaction()
            End If
        End If
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        WithdrawalDate = DateTime.Now
        Synced = False
    End Sub

    Private _referral As Referral
    Public Property Referral() As Referral
        Get
            Return _referral
        End Get
        Set(ByVal value As Referral)
            SetPropertyValue("Referral", _referral, value)
        End Set
    End Property

    Private _withdrawalDate As DateTime
    Public Property WithdrawalDate() As DateTime
        Get
            Return _withdrawalDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("WithdrawalDate", _withdrawalDate, value)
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

    ''' <summary>
    ''' Sets Amount to the sum of the payment lines, writing the field directly. The change is
    ''' raised only when forcechange is True.
    ''' </summary>
    Public Sub updatedeposit(ByVal forcechange As Boolean)
        Dim previousamount As Nullable(Of Decimal) = _amount
        _amount = Evaluate(CriteriaOperator.Parse("ModeOfPaymentInvoices.SUM(Amount)"))
        If forcechange Then
            OnChanged("Amount", previousamount, _amount)
        End If
    End Sub

    <Association("ReferralWithdraw-ModeOfPaymentInvoices"), Aggregated()>
    Public ReadOnly Property ModeOfPaymentInvoices() As XPCollection(Of ModeOfPaymentInvoice)
        Get
            Return GetCollection(Of ModeOfPaymentInvoice)("ModeOfPaymentInvoices")
        End Get
    End Property

    Private _transaction As Transaction
    <Aggregated()>
    Public Property Transaction() As Transaction
        Get
            Return _transaction
        End Get
        Set(ByVal value As Transaction)
            SetPropertyValue("Transaction", _transaction, value)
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
