' Persists one snapshot of a product's stock: quantity on hand, sell rate, LPR, and running totals
' per kind of movement. Each snapshot can belong to a DailyRecord. A new snapshot is stamped with
' the current time and marked as not base data. StockValue is derived from InStock and LPR, not
' stored. The product is kept as a bare integer and name rather than an object reference.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class HistoricalStockData
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Formatting the current time with a seconds-only pattern and parsing it back drops the
        ' fractional seconds, so 14:05:09.734 becomes 14:05:09.000. Both steps use the current
        ' culture's separators, so the round trip stays consistent.
        StockDate = DateTime.ParseExact(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss"), "dd/MM/yyyy HH:mm:ss", CultureInfo.CurrentCulture)
        ' New snapshots start as ordinary records. Only code that explicitly sets the flag marks
        ' one as base data.
        IsBaseData = False
    End Sub

    Private _stockDate As DateTime

    Public Property StockDate() As DateTime
        Get
            Return _stockDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("StockDate", _stockDate, value)
        End Set
    End Property

    ''' <summary>
    ''' This is a plain integer, not an association. Nothing here checks that a product with this
    ''' key exists.
    ''' </summary>
    Private _productOid As Integer

    Public Property ProductOid() As Integer
        Get
            Return _productOid
        End Get
        Set(ByVal Value As Integer)
            SetPropertyValue("ProductOid", _productOid, Value)
        End Set
    End Property
    Private _productName As String

    <Size(100)>
    Public Property ProductName() As String
        Get
            Return _ProductName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ProductName", _ProductName, value)
        End Set
    End Property

    Private _inStock As Double

    Public Property InStock() As Double
        Get
            Return _instock
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("InStock", _InStock, value)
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


    ''' <summary>
    ''' InStock is converted to Decimal before multiplying by the Decimal LPR, so the result stays
    ''' Decimal. For example, InStock 12.5 and LPR 40 give 500. Because this is a persistent alias,
    ''' the same expression can also be used in criteria and sorting.
    ''' </summary>
    <PersistentAlias("ToDecimal(InStock)*LPR")>
    Public ReadOnly Property StockValue() As Decimal
        Get
            ' EvaluateAlias computes the expression from the object's current in-memory values.
            Return CDec(EvaluateAlias("StockValue"))

        End Get
    End Property


    Private _isBaseData As Boolean
    ''' <summary>
    ''' Hidden from the detail view, but still persisted and settable from code.
    ''' </summary>
    <VisibleInDetailView(False)>
    Public Property IsBaseData() As Boolean
        Get
            Return _IsBaseData
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsBaseData", _IsBaseData, value)
        End Set
    End Property

    Private _dayRecord As DailyRecord
    ''' <summary>
    ''' Reference end of the "DailyRecord-StockData" link. Setting it places the snapshot in the
    ''' matching collection on that DailyRecord.
    ''' </summary>
    <Association("DailyRecord-StockData")>
    Public Property DayRecord() As DailyRecord
        Get
            Return _dayRecord
        End Get
        Set(ByVal value As DailyRecord)
            SetPropertyValue(Of DailyRecord)("DayRecord", _dayRecord, value)
        End Set
    End Property

    ''' <summary>
    ''' TotalIn and the totals below are independent stored counters, one per movement kind. Nothing
    ''' in this class combines them into InStock, so callers keep them consistent.
    ''' </summary>
    Private _TotalIn As Double
    Public Property TotalIn() As Double
        Get
            Return _TotalIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalIn", _TotalIn, value)
        End Set
    End Property

    Private _TotalOut As Double

    Public Property TotalOut() As Double
        Get
            Return _TotalOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalOut", _TotalOut, value)
        End Set
    End Property

    Private _TotalReturn As Double

    Public Property TotalReturn() As Double
        Get
            Return _TotalReturn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalReturn", _TotalReturn, value)
        End Set
    End Property

    Private _TotalReturnToDealer As Double
    Public Property TotalReturnToDealer() As Double
        Get
            Return _TotalReturnToDealer
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalReturnToDealer", _TotalReturnToDealer, value)
        End Set
    End Property

    Private _TotalWastage As Double
    Public Property TotalWastage() As Double
        Get
            Return _TotalWastage
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalWastage", _TotalWastage, value)
        End Set
    End Property

    Private _TotalStockAdjustment As Double
    Public Property TotalStockAdjustment() As Double
        Get
            Return _TotalStockAdjustment
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalStockAdjustment", _TotalStockAdjustment, value)
        End Set
    End Property
End Class
