' Holds one product line of a return-to-dealer document, priced per box and per piece. OnChanged
' keeps derived fields in step during editing. Picking a product copies its rates and discount,
' and box and piece counts roll up into Quantity. Rate or discount edits recompute the per-piece
' and per-box discount amounts. Total is a persistent alias over these fields, and after each
' relevant change the owning ReturntoDealer head re-evaluates its own Total. Assignments inside
' OnChanged go through SetPropertyValue and re-enter OnChanged, so one edit can cascade through
' several branches.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.XtraReports

<DefaultClassOptions>
Public Class ReturnToDealerLines
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The default date is UTC shifted forward six hours, not the machine's local time.
        ReturnDate = DateTime.UtcNow.AddHours(6)
    End Sub

    Protected Overrides Sub OnChanged(propertyName As String, oldValue As Object, newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)

        ' Skipped while XPO loads or saves the object, so stored values are not recalculated and
        ' products are not touched when records are read back or written.
        If Not IsSaving AndAlso Not IsLoading Then
            If propertyName = "Products" Then
                ' The product being replaced and the newly chosen one both receive
                ' UpdateReturnToDealer(True).
                If Not IsNothing(oldValue) Then
                    DirectCast(oldValue, Products).UpdateReturnToDealer(True)
                End If
                If Not IsNothing(newValue) Then
                    Dim newProduct As Products = DirectCast(newValue, Products)
                    newProduct.UpdateReturnToDealer(True)
                    ' Each assignment re-enters OnChanged. Setting BoxSellRate afterwards
                    ' overwrites Rate with BoxSellRate / BoxToPcs when BoxToPcs > 0 (e.g. 120 / 12
                    ' = 10). The copied SellRate therefore remains only when BoxToPcs is zero or
                    ' BoxSellRate did not change.
                    Rate = newProduct.SellRate
                    Discount = newProduct.Discount
                    BoxSellRate = newProduct.BoxSellRate
                    ' Total pieces, e.g. 2 boxes x 12 per box + 3 pieces = 27.
                    Quantity = BoxQuantity * newProduct.BoxToPcs + PCSQuantity
                End If
            ElseIf propertyName = "Quantity" Then
                ' Quantity is not part of the Total alias, yet the head is still asked to
                ' re-evaluate, and only when a product is set.
                If Not Products Is Nothing Then
                    If Not ReturnToDealerHead Is Nothing Then ReturnToDealerHead.EvaluateAlias("Total")
                End If
            ElseIf propertyName = "BoxSellRate" Then
                ' The guard avoids dividing by zero when the product has no box size.
                If Not Products Is Nothing AndAlso Products.BoxToPcs > 0 Then
                    Rate = BoxSellRate / Products.BoxToPcs
                End If
                ' With an amount-based discount, Discount applies as a flat value. Otherwise it is
                ' a percentage of the box rate, e.g. 5 on 120 gives 6.
                If Not Products Is Nothing Then DiscountAmountBox = IIf(Products.DiscountBase = Products.DiscountBaseOptions.Amount, Discount, (Discount / 100) * BoxSellRate)
                If Not ReturnToDealerHead Is Nothing Then ReturnToDealerHead.EvaluateAlias("Total")
            ElseIf propertyName = "Rate" OrElse propertyName = "Discount" Then
                If Not Products Is Nothing Then
                    ' The same rule per piece: 5 percent of a Rate of 10 gives 0.5. IIf evaluates
                    ' both branches before choosing one.
                    DiscountAmount = IIf(Products.DiscountBase = Products.DiscountBaseOptions.Amount, Discount, (Discount / 100) * Rate)
                    DiscountAmountBox = IIf(Products.DiscountBase = Products.DiscountBaseOptions.Amount, Discount, (Discount / 100) * BoxSellRate)
                End If
                If Not ReturnToDealerHead Is Nothing Then ReturnToDealerHead.EvaluateAlias("Total")
            ElseIf propertyName = "PCSQuantity" OrElse propertyName = "BoxQuantity" Then
                If Not Products Is Nothing Then
                    ' Without a product there is no BoxToPcs, so Quantity keeps its previous
                    ' value.
                    Quantity = BoxQuantity * Products.BoxToPcs + PCSQuantity
                    If Not ReturnToDealerHead Is Nothing Then ReturnToDealerHead.EvaluateAlias("Total")
                End If
            End If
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
    <Association("Products-ReturnToDealerLines")>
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

    Private _discountamount As Decimal
    Public Property DiscountAmount() As Decimal
        Get
            Return _discountamount
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("DiscountAmount", _discountamount, value)
        End Set
    End Property

    Private _discountAmountBox As Decimal
    Public Property DiscountAmountBox() As Decimal
        Get
            Return _discountAmountBox
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("DiscountAmountBox", _discountAmountBox, value)
        End Set
    End Property


    ''' <summary>
    ''' The box part plus the piece part after discounts, e.g. (120 - 6) x 2 + (10 - 0.5) x 3 = 228
    ''' + 28.5 = 256.5. Quantity is not used.
    ''' </summary>
    <PersistentAlias("((BoxSellRate-DiscountAmountBox) * BoxQuantity) + ((Rate-DiscountAmount) * ToDecimal(PCSQuantity))")>
    Public ReadOnly Property Total() As Double
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property

    Private _returnToDealerHead As ReturntoDealer
    ''' <summary>
    ''' Links the line into its head's collection. The head may be Nothing, which every head call in
    ''' OnChanged checks first.
    ''' </summary>
    <Association("ReturntoDealer-ReturnToDealerLiness")>
    Public Property ReturnToDealerHead() As ReturntoDealer
        Get
            Return _returnToDealerHead
        End Get
        Set(value As ReturntoDealer)
            SetPropertyValue("ReturnToDealerHead", _returnToDealerHead, value)
        End Set
    End Property
End Class
