Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' One product line of a sell invoice. Edits keep the rate, discount amount, quantity and cost
''' in step; the money totals are computed.
''' </summary>
<DefaultClassOptions()>
<ImageName("BO_Order_Item")>
Public Class SellRecord
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' A new line sells one piece.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Quantity = 1
    End Sub

    Protected Overrides Sub OnChanged(propertyName As String, oldValue As Object, newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)

        ' Skipped while XPO loads or saves, so stored rates, costs and discounts are not re-derived
        ' from current product data.
        If Not IsSaving AndAlso Not IsLoading Then
            If propertyName = "Products" Then
                If Not IsNothing(oldValue) Then
                    DirectCast(oldValue, Products).UpdateTotalOut(True)
                End If
                If Not IsNothing(newValue) Then
                    Dim newProduct As Products = DirectCast(newValue, Products)
                    newProduct.UpdateTotalOut(True)
                    ' Each assignment re-enters OnChanged, so the discount amount follows. Callers
                    ' that set their own rate or discount do so after choosing the product.
                    SellRate = newProduct.SellRate
                    Discount = newProduct.Discount
                    BoxSellRate = newProduct.BoxSellRate
                    Category = newProduct.Category
                    MeasurementUnit = newProduct.MeasurementUnit
                    updatecostrate()
                    updatediscountamount()
                End If
            ElseIf propertyName = "SellInvoice" Then
                ' A line takes its invoice's date; later edits of the invoice date are copied by
                ' the invoice.
                If Not SellInvoice Is Nothing Then
                    SellDate = SellInvoice.SellDate
                End If
            ElseIf propertyName = "BoxSellRate" Then
                ' E.g. BoxSellRate 120 with BoxToPcs 12 gives SellRate 10. A cleared box rate
                ' leaves SellRate alone.
                If Not Products Is Nothing AndAlso Products.BoxToPcs > 0 AndAlso BoxSellRate > 0 Then
                    SellRate = BoxSellRate / Products.BoxToPcs
                End If
            ElseIf propertyName = "SellRate" OrElse propertyName = "Discount" Then
                updatediscountamount()
            ElseIf propertyName = "PCSQuantity" OrElse propertyName = "BoxQuantity" Then
                If Not Products Is Nothing Then
                    ' E.g. 2 boxes of 12 plus 3 pieces gives Quantity 27.
                    Quantity = BoxQuantity * Products.BoxToPcs + PCSQuantity
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With DiscountBase Amount, Discount is a fixed amount per piece; otherwise it is a percent
    ''' of SellRate. Example: Discount 10 on SellRate 250 gives 25. The administrative task
    ''' FixDiscountAmount recomputes stored lines the same way.
    ''' </summary>
    Private Sub updatediscountamount()
        If Not Products Is Nothing Then
            DiscountAmount = IIf(Products.DiscountBase = Products.DiscountBaseOptions.Amount, Discount, Discount / 100 * SellRate)
        End If
    End Sub

    ''' <summary>
    ''' The cost per piece follows the profit method in the program settings: the product's last
    ''' purchase rate (LPR) or its average purchase rate (APR). Without settings, LPR is used.
    ''' </summary>
    Private Sub updatecostrate()
        Dim ps As ProgramSettings = Session.FindObject(Of ProgramSettings)(Nothing)
        If ps IsNot Nothing AndAlso ps.ProfitUpon = ProgramSettings.ProfitCalculationMethod.APR Then
            CostRate = Products.APR
        Else
            CostRate = Products.LPR
        End If
    End Sub

    Private _sellInvoice As SellInvoice
    <Association("SellRecords-SellInvoice")>
    Public Property SellInvoice() As SellInvoice
        Get
            Return _sellInvoice
        End Get
        Set(ByVal value As SellInvoice)
            SetPropertyValue("SellInvoice", _sellInvoice, value)
        End Set
    End Property

    Private _products As Products
    <Association("SellRecords-Products")>
    Public Property Products() As Products
        Get
            Return _products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _products, value)
        End Set
    End Property

    Private _category As Category
    <Association("Category-SellRecords")>
    Public Property Category() As Category
        Get
            Return _category
        End Get
        Set(ByVal value As Category)
            SetPropertyValue("Category", _category, value)
        End Set
    End Property

    Private _measurementUnit As MeasurementUnit
    Public Property MeasurementUnit() As MeasurementUnit
        Get
            Return _measurementUnit
        End Get
        Set(ByVal value As MeasurementUnit)
            SetPropertyValue("MeasurementUnit", _measurementUnit, value)
        End Set
    End Property

    Private _sellDate As DateTime
    Public Property SellDate() As DateTime
        Get
            Return _sellDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("SellDate", _sellDate, value)
        End Set
    End Property

    Private _boxQuantity As Integer
    Public Property BoxQuantity() As Integer
        Get
            Return _boxQuantity
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("BoxQuantity", _boxQuantity, value)
        End Set
    End Property

    Private _pCSQuantity As Integer
    Public Property PCSQuantity() As Integer
        Get
            Return _pCSQuantity
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("PCSQuantity", _pCSQuantity, value)
        End Set
    End Property

    Private _quantity As Double
    ''' <summary>
    ''' Pieces sold. Bonus pieces are counted apart and leave stock too.
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Return _quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Quantity", _quantity, value)
        End Set
    End Property

    Private _bonusQuantity As Double
    Public Property BonusQuantity() As Double
        Get
            Return _bonusQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BonusQuantity", _bonusQuantity, value)
        End Set
    End Property

    Private _sellRate As Decimal
    ''' <summary>
    ''' Price per piece.
    ''' </summary>
    Public Property SellRate() As Decimal
        Get
            Return _sellRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("SellRate", _sellRate, value)
        End Set
    End Property

    Private _boxSellRate As Decimal
    Public Property BoxSellRate() As Decimal
        Get
            Return _boxSellRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("BoxSellRate", _boxSellRate, value)
        End Set
    End Property

    Private _discount As Double
    Public Property Discount() As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Discount", _discount, value)
        End Set
    End Property

    Private _discountAmount As Decimal
    ''' <summary>
    ''' Discount per piece in money, kept in step with SellRate, Discount and the product's
    ''' DiscountBase.
    ''' </summary>
    Public Property DiscountAmount() As Decimal
        Get
            Return _discountAmount
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("DiscountAmount", _discountAmount, value)
        End Set
    End Property

    Private _costRate As Decimal
    <VisibleInListView(False)>
    Public Property CostRate() As Decimal
        Get
            Return _costRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("CostRate", _costRate, value)
        End Set
    End Property

    Private _vAT As Double
    ''' <summary>
    ''' VAT percentage on the line total.
    ''' </summary>
    Public Property VAT() As Double
        Get
            Return _vAT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("VAT", _vAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Net line value. Example: SellRate 250, DiscountAmount 25 and 3 pieces give 675.
    ''' </summary>
    <PersistentAlias("(SellRate - DiscountAmount) * ToDecimal(Quantity)")>
    Public ReadOnly Property Total() As Decimal
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property

    ''' <summary>
    ''' Example: a Total of 675 at 15% VAT gives 101.25.
    ''' </summary>
    <PersistentAlias("Total * ToDecimal(VAT) / 100")>
    Public ReadOnly Property VATTotal() As Decimal
        Get
            Return EvaluateAlias("VATTotal")
        End Get
    End Property

    <PersistentAlias("Total + VATTotal")>
    Public ReadOnly Property TotalWithVAT() As Decimal
        Get
            Return EvaluateAlias("TotalWithVAT")
        End Get
    End Property

    ''' <summary>
    ''' Net value less the cost of every piece that left stock, bonus pieces included. Example:
    ''' Total 675 for 3 pieces costing 200 gives 75.
    ''' </summary>
    <PersistentAlias("Total - CostRate * ToDecimal(Quantity + BonusQuantity)")>
    Public ReadOnly Property ApprProfit() As Double
        Get
            Return EvaluateAlias("ApprProfit")
        End Get
    End Property
End Class
