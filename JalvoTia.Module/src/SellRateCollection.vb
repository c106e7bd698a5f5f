' Records one sell rate and LPR pair for a product, stamped with the time it was created. Several
' records can hang off the same product through "Products-SellRateCollections", building a dated
' list of rates for it.
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
<ImageName("CustomerQuickSales")>
Public Class SellRateCollection
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' DateTime.Now keeps full local precision. HistoricalStockData, by contrast, truncates to
        ' whole seconds.
        SetDate = DateTime.Now
    End Sub


    Private _setDate As DateTime

    Public Property SetDate() As DateTime
        Get
            Return _setDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("SetDate", _setDate, value)
        End Set
    End Property

    Private _product As Products
    ''' <summary>
    ''' Reference end of "Products-SellRateCollections". Setting it places this record in that
    ''' product's collection.
    ''' </summary>
    <Association("Products-SellRateCollections")>
    Public Property Product() As Products
        Get
            Return _product
        End Get
        Set(Value As Products)
            SetPropertyValue("Product", _product, Value)
        End Set
    End Property

    Private _sellRate As Decimal
    Public Property SellRate() As Decimal
        Get
            Return _SellRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("SellRate", _SellRate, value)
        End Set
    End Property

    Private _lPR As Decimal
    Public Property LPR() As Decimal
        Get
            Return _LPR
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("LPR", _LPR, value)
        End Set
    End Property


End Class
