Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' One product a customer returned. Edits keep rate, discount amount and quantity in step, as on
''' ReturnToDealerLines.
''' </summary>
<DefaultClassOptions()>
Public Class ProductReturnLines
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Stored as UTC shifted by a fixed six hours; a line added to a return takes the
        ' return's date instead.
        ReturnDate = DateTime.UtcNow.AddHours(6)
    End Sub

    Protected Overrides Sub OnChanged(propertyName As String, oldValue As Object, newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)

        ' Skipped while XPO loads or saves, so stored rates and discounts are not re-derived.
        If Not IsSaving AndAlso Not IsLoading Then
            If propertyName = "Products" Then
                If Not IsNothing(oldValue) Then
                    DirectCast(oldValue, Products).UpdateTotalReturn(True)
                End If
                If Not IsNothing(newValue) Then
                    Dim newProduct As Products = DirectCast(newValue, Products)
                    newProduct.UpdateTotalReturn(True)
                    ' Each assignment re-enters OnChanged, so the discount amount follows.
                    Rate = Convert.ToDouble(newProduct.SellRate)
                    Discount = newProduct.Discount
                    BoxSellRate = newProduct.BoxSellRate
                    updatediscountamount()
                End If
            ElseIf propertyName = "ProductReturnHead" Then
                If Not ProductReturnHead Is Nothing Then
                    ReturnDate = ProductReturnHead.ReturnDate
                End If
            ElseIf propertyName = "BoxSellRate" Then
                ' E.g. BoxSellRate 120 with BoxToPcs 12 gives Rate 10. A cleared box rate leaves
                ' Rate alone.
                If Not Products Is Nothing AndAlso Products.BoxToPcs > 0 AndAlso BoxSellRate > 0 Then
                    Rate = BoxSellRate / Products.BoxToPcs
                End If
            ElseIf propertyName = "Rate" OrElse propertyName = "Discount" Then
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
    ''' of Rate. Example: Discount 5 on Rate 10 gives 0.5.
    ''' </summary>
    Private Sub updatediscountamount()
        If Not Products Is Nothing Then
            DiscountAmount = IIf(Products.DiscountBase = Products.DiscountBaseOptions.Amount, Discount, (Discount / 100) * Rate)
        End If
    End Sub

    Private _returnDate As DateTime
    Public Property ReturnDate() As DateTime
        Get
            Return _returnDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ReturnDate", _returnDate, value)
        End Set
    End Property

    Private _products As Products
    <Association("Products-ProductReturnLiness")>
    Public Property Products() As Products
        Get
            Return _products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _products, value)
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
    ''' Pieces returned; these go back into stock.
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Return _quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Quantity", _quantity, value)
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

    Private _rate As Double
    ''' <summary>
    ''' Price per piece.
    ''' </summary>
    Public Property Rate() As Double
        Get
            Return _rate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Rate", _rate, value)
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
    ''' Discount per piece in money, kept in step with Rate, Discount and the product's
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

    ''' <summary>
    ''' Value credited for the line. Example: Rate 10, DiscountAmount 0.5 and 27 pieces give 256.5.
    ''' </summary>
    <PersistentAlias("(ToDecimal(Rate) - DiscountAmount) * ToDecimal(Quantity)")>
    Public ReadOnly Property Total() As Decimal
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property

    Private _productReturnHead As ProductReturn
    <Association("ProductReturn-ProductReturnLiness")>
    Public Property ProductReturnHead() As ProductReturn
        Get
            Return _productReturnHead
        End Get
        Set(ByVal value As ProductReturn)
            SetPropertyValue("ProductReturnHead", _productReturnHead, value)
        End Set
    End Property
End Class
