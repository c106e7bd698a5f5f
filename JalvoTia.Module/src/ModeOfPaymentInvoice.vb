' Records one payment entry, an amount against a ledger, that belongs through six associations to
' a sales invoice, purchase memo, advance booking, product return, dealer return or referral
' withdrawal. Each parent keeps its deposit equal to the sum of its entries through its
' updatedeposit, and this class makes that call whenever an entry's Amount changes or the entry
' moves between parents. The calls are suppressed while objects load or save, so recounting
' follows edits only, not reading from or writing to the database.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.DC
<DefaultClassOptions()>
Public Class ModeOfPaymentInvoice
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _accountLedger As AccountLedger
    ''' <summary>
    ''' Limits the ledger choices in the UI to those whose type name is 'UniversalCIH' or whose
    ''' counter belongs to the signed-in employee.
    ''' </summary>
    <DataSourceCriteria("[LedgerType.LedgerTypeName] ='UniversalCIH' OR Counter.Employee.Oid=CurrentUserId()")>
    <DevExpress.Xpo.DisplayName("Ledger")>
    <RuleRequiredField>
    Public Property AccountLedger As AccountLedger
        Get
            Return _accountLedger
        End Get
        Set(value As AccountLedger)
            SetPropertyValue(NameOf(AccountLedger), _accountLedger, value)
        End Set
    End Property
    Private _referralWithdrawal As ReferralWithdraw
    Private _expense As PettyCash
    Private _returntoDealer As ReturntoDealer
    Private _productReturn As ProductReturn
    Private _advaceBooking As AdvanceBooking
    Private _purchaseMemo As PurchaseMemo
    Private _sellInvoice As SellInvoice
    Private _details As String
    Private _amount As Decimal
    Public Property Amount As Decimal
        Get
            Return _amount
        End Get
        Set(value As Decimal)
            ' Only a real change outside loading and saving recounts deposits, and every parent
            ' that is set is refreshed, not just the first. Example: a booking with entries of 300
            ' and 200, where 200 becomes 250, ends with Deposit 550 and a raised change
            ' notification for Deposit.
            If SetPropertyValue(NameOf(Amount), _amount, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If Not SellInvoice Is Nothing Then
                            SellInvoice.updatedeposit(True)
                        End If
                        If Not PurchaseMemo Is Nothing Then
                            PurchaseMemo.updatedeposit(True)
                        End If
                        If Not AdvaceBooking Is Nothing Then
                            AdvaceBooking.updatedeposit(True)
                        End If
                        If Not ProductReturn Is Nothing Then
                            ProductReturn.updatedeposit(True)
                        End If
                        If Not ReturntoDealer Is Nothing Then
                            ReturntoDealer.updatedeposit(True)
                        End If
                        If Not ReferralWithdrawal Is Nothing Then
                            ReferralWithdrawal.updatedeposit(True)
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copied into the ModeOfPayment rows that AdvanceBooking.createtransaction builds.
    ''' </summary>
    <Size(100)>
    Public Property Details As String
        Get
            Return _details
        End Get
        Set(value As String)
            SetPropertyValue(NameOf(Details), _details, value)
        End Set
    End Property

    <Association("SellInvoice-ModeOfPaymentInvoices")>
    Public Property SellInvoice As SellInvoice
        Get
            Return _sellInvoice
        End Get
        Set(value As SellInvoice)
            ' Keeps the previous parent so both sides can be recounted after the association moves
            ' this entry.
            Dim trans As SellInvoice = _sellInvoice
            If SetPropertyValue(NameOf(SellInvoice), _sellInvoice, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        ' Going from none to invoice A recounts only A; going from A to B recounts
                        ' B, then A; going from A to none recounts only A, now without this
                        ' entry's amount. The five setters below follow the same pattern.
                        If trans IsNot _sellInvoice Then
                            If IsNothing(trans) Then
                                trans = _sellInvoice
                            Else
                                If Not IsNothing(_sellInvoice) Then
                                    _sellInvoice.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If

            End If
        End Set
    End Property
    ''' <summary>
    ''' Same recount pattern as SellInvoice, for purchase memos.
    ''' </summary>
    <Association("PurchaseMemo-ModeOfPaymentInvoices")>
    Public Property PurchaseMemo As PurchaseMemo
        Get
            Return _purchaseMemo
        End Get
        Set(value As PurchaseMemo)
            Dim trans As PurchaseMemo = _purchaseMemo
            If SetPropertyValue(NameOf(PurchaseMemo), _purchaseMemo, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If trans IsNot _purchaseMemo Then
                            If IsNothing(trans) Then
                                trans = _purchaseMemo
                            Else
                                If Not IsNothing(_purchaseMemo) Then
                                    _purchaseMemo.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If

            End If
        End Set
    End Property
    ''' <summary>
    ''' Other end of AdvanceBooking.ModeOfPaymentInvoices; moving an entry here recounts the
    ''' booking's Deposit, which the booking's save rule then compares with the entries' sum.
    ''' </summary>
    <Association("AdvanceBooking-ModeOfPaymentInvoices")>
    Public Property AdvaceBooking As AdvanceBooking
        Get
            Return _advaceBooking
        End Get
        Set(value As AdvanceBooking)
            Dim trans As AdvanceBooking = _advaceBooking
            If SetPropertyValue(NameOf(AdvaceBooking), _advaceBooking, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If trans IsNot _advaceBooking Then
                            If IsNothing(trans) Then
                                trans = _advaceBooking
                            Else
                                If Not IsNothing(_advaceBooking) Then
                                    _advaceBooking.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If

            End If
        End Set
    End Property
    ''' <summary>
    ''' Same recount pattern, for product returns.
    ''' </summary>
    <Association("ProductReturn-ModeOfPaymentInvoices")>
    Public Property ProductReturn As ProductReturn
        Get
            Return _productReturn
        End Get
        Set(value As ProductReturn)
            Dim trans As ProductReturn = _productReturn
            If SetPropertyValue(NameOf(ProductReturn), _productReturn, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If trans IsNot _productReturn Then
                            If IsNothing(trans) Then
                                trans = _productReturn
                            Else
                                If Not IsNothing(_productReturn) Then
                                    _productReturn.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If

            End If
        End Set
    End Property
    ''' <summary>
    ''' Same recount pattern, for returns to a dealer.
    ''' </summary>
    <Association("ReturntoDealer-ModeOfPaymentInvoices")>
    Public Property ReturntoDealer As ReturntoDealer
        Get
            Return _returntoDealer
        End Get
        Set(value As ReturntoDealer)
            Dim trans As ReturntoDealer = _returntoDealer
            If SetPropertyValue(NameOf(ReturntoDealer), _returntoDealer, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If trans IsNot _returntoDealer Then
                            If IsNothing(trans) Then
                                trans = _returntoDealer
                            Else
                                If Not IsNothing(_returntoDealer) Then
                                    _returntoDealer.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Same recount pattern; the previous parent is taken in two steps here, with the same effect
    ''' as the other setters.
    ''' </summary>
    <Association("ReferralWithdraw-ModeOfPaymentInvoices")>
    Public Property ReferralWithdrawal As ReferralWithdraw
        Get
            Return _referralWithdrawal
        End Get
        Set(value As ReferralWithdraw)
            Dim trans As ReferralWithdraw
            trans = _referralWithdrawal
            If SetPropertyValue(NameOf(ReferralWithdrawal), _referralWithdrawal, value) Then
                If Not IsLoading Then
                    If Not IsSaving Then
                        If trans IsNot _referralWithdrawal Then
                            If IsNothing(trans) Then
                                trans = _referralWithdrawal
                            Else
                                If Not IsNothing(_referralWithdrawal) Then
                                    _referralWithdrawal.updatedeposit(True)
                                End If
                            End If
                            trans.updatedeposit(True)
                        End If
                    End If
                End If
            End If
        End Set
    End Property

End Class
