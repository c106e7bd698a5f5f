Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Someone who refers customers and earns a commission on their invoices.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("ReferralName")>
Public Class Referral
    Inherits BaseObject

    ''' <summary>
    ''' XPO calls this constructor with the owning session both when it creates a referral and when
    ''' it loads one, so each instance belongs to a single session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs only for newly created referrals, not for ones loaded from the database. It sets no
    ''' defaults, so the text fields start as Nothing and CommissionValue starts at 0.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _referralName As String
    ''' <summary>
    ''' Size(100) sets the stored column length to 100 characters, so a longer name cannot be
    ''' persisted.
    ''' </summary>
    <Size(100)>
    Public Property ReferralName() As String
        Get
            Return _referralName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value and raises the change notification that tells XPO
            ' the field must be saved; writing _referralName directly would skip that.
            SetPropertyValue("ReferralName", _referralName, value)
        End Set
    End Property

    Private _referralID As String
    <Size(100)>
    Public Property ReferralID() As String
        Get
            Return _referralID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ReferralID", _referralID, value)
        End Set
    End Property

    Private _address As String
    ''' <summary>
    ''' Address gets a wider column than the other text fields: 200 characters instead of 100.
    ''' </summary>
    <Size(200)>
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Address", _address, value)
        End Set
    End Property

    Private _mobileNumber As String
    <Size(100)>
    Public Property MobileNumber() As String
        Get
            Return _mobileNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("MobileNumber", _mobileNumber, value)
        End Set
    End Property

    Private _commissionType As Products.DiscountBaseOptions
    ''' <summary>
    ''' Whether CommissionValue is a percentage or a fixed amount, as for a product's commission.
    ''' </summary>
    Public Property CommissionType() As Products.DiscountBaseOptions
        Get
            Return _commissionType
        End Get
        Set(ByVal value As Products.DiscountBaseOptions)
            SetPropertyValue("CommissionType", _commissionType, value)
        End Set
    End Property

    Private _commissionValue As Double
    ''' <summary>
    ''' CommissionType decides whether this number is a percentage or a fixed amount. No range check
    ''' is applied here, so zero and negative values are accepted.
    ''' </summary>
    Public Property CommissionValue() As Double
        Get
            Return _commissionValue
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CommissionValue", _commissionValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Many-to-many with SellInvoice.Referrals: one referral is credited on many invoices.
    ''' </summary>
    <Association("SellInvoice-Referrals")>
    Public ReadOnly Property SellInvoices() As XPCollection(Of SellInvoice)
        Get
            ' The string must match this property's name. XPO fills the collection through the
            ' shared "SellInvoice-Referrals" association, so adding an invoice here also lists
            ' this referral in that invoice's Referrals.
            Return GetCollection(Of SellInvoice)("SellInvoices")
        End Get
    End Property
End Class
