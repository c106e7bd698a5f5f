Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A supplier. The dealer with mobile number "0000" is the default dealer of new purchase memos.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("DealerWithMobile")>
Public Class Dealer
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        InitialCredit = 0
        InitialDebit = 0
    End Sub

    Private _dealerName As String
    <Size(100)>
    Public Property DealerName() As String
        Get
            Return _dealerName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DealerName", _dealerName, value)
        End Set
    End Property

    Private _dealerID As String
    ''' <summary>
    ''' Prefix of the product IDs generated from this dealer's purchases.
    ''' </summary>
    <Size(100)>
    Public Property DealerID() As String
        Get
            Return _dealerID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DealerID", _dealerID, value)
        End Set
    End Property

    Private _mobileNumber As String
    ''' <summary>
    ''' Dealers are matched by mobile number when synced, so it is required and unique.
    ''' </summary>
    <Size(100)>
    Public Property MobileNumber() As String
        Get
            Return _mobileNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("MobileNumber", _mobileNumber, value)
        End Set
    End Property

    Private _address As String
    <Size(200)>
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Address", _address, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in Products.LastPurchasedFrom and compared against it. There is no space before the
    ''' parenthesis, as in Customer.NameWithMobile.
    ''' </summary>
    Public ReadOnly Property DealerWithMobile() As String
        Get
            Return DealerName & "(" & MobileNumber & ")"
        End Get
    End Property

    Private _initialCredit As Decimal
    ''' <summary>
    ''' Opening balance owed to the dealer; InitialDebit is what the dealer owed at the start.
    ''' </summary>
    Public Property InitialCredit() As Decimal
        Get
            Return _initialCredit
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("InitialCredit", _initialCredit, value)
        End Set
    End Property

    Private _initialDebit As Decimal
    Public Property InitialDebit() As Decimal
        Get
            Return _initialDebit
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("InitialDebit", _initialDebit, value)
        End Set
    End Property

    ''' <summary>
    ''' What is owed to the dealer: positive when the shop owes the dealer, negative when the
    ''' dealer owes the shop. A purchase adds its total (OptionalDeposit) and what was paid for it
    ''' comes off (AmountDebit); a return to the dealer takes its total off (OptionalDue) and cash
    ''' refunded by the dealer adds back. Example: opening 0, purchase 1000 paid 600, gives 400.
    ''' </summary>
    <PersistentAlias("InitialCredit - InitialDebit + IsNull(Transactions.Sum(Deposit), 0) - IsNull(Transactions.Sum(Due), 0)")>
    Public ReadOnly Property FinalStand() As Decimal
        Get
            Return EvaluateAlias("FinalStand")
        End Get
    End Property

    <Association("Transactions-Dealer")>
    Public ReadOnly Property Transactions() As XPCollection(Of Transaction)
        Get
            Return GetCollection(Of Transaction)("Transactions")
        End Get
    End Property

    <Association("PurchaseMemos-Dealer")>
    Public ReadOnly Property PurchaseMemos() As XPCollection(Of PurchaseMemo)
        Get
            Return GetCollection(Of PurchaseMemo)("PurchaseMemos")
        End Get
    End Property

    <Association("Dealer-ReturntoDealers")>
    Public ReadOnly Property ReturntoDealers() As XPCollection(Of ReturntoDealer)
        Get
            Return GetCollection(Of ReturntoDealer)("ReturntoDealers")
        End Get
    End Property
End Class
