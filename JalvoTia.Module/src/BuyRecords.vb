' Persists one purchase line: a product bought in boxes and loose pieces at a rate, with a
' discount percent, a bonus quantity and a miscellaneous expense. OnChanged keeps the entry fields
' consistent while a user edits them, copying the product's default rates and converting boxes to
' pieces. The alias properties EffectiveRate, ProbablePP and Total derive costs from those fields.
' On deletion, OnDeleting writes an adjusted average purchase rate back to the linked product,
' using the OldLPR and OldAPR snapshots when this record is the product's last buy.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data.Filtering
Imports System.ComponentModel

<DefaultClassOptions>
    <ImageName("BO_Order_Item")>
Public Class BuyRecords
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' Runs only for newly created objects, not for ones loaded from the database, so these
    ''' defaults never overwrite stored values; BuyDate keeps the date alone while CreationDate
    ''' keeps the full time.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Quantity = 1
        Discount = 0
        MiscExpense = 0
        BuyDate = Today
        CreationDate = Now.ToLocalTime
    End Sub
    Dim newitem As Boolean = False


    Private _boxRate As Decimal
    Private _pCSQuantity As Integer
    Private _boxQuantity As Integer
    Private _probablePP As Double
    Private _newQuantity As Integer
    Private _oldQuantity As Integer
    Private _oldLPR As Decimal
    Private _newAPR As Decimal
    Private _oldAPR As Decimal
    Private _bonusQuantity As Double
    Private _effectiveRate As Decimal
    Private _category As Category
    Private _trNum As String
    Private _total As String
    ''' <summary>
    ''' Takes this purchase's effect back out of the product's pricing before the record goes. On
    ''' Error Resume Next skips any statement that throws, so the deletion goes ahead even if a
    ''' product update fails.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        On Error Resume Next

        If Not Products Is Nothing Then
            ' When this record is the product's latest purchase, the snapshots kept on it are
            ' restored directly instead of being recomputed.
            If Products.LastBuyID = Me.Oid Then
                Products.LPR = OldLPR
                Products.updateapr(True, 0, Nothing, OldAPR, True)
            Else
                ' Otherwise this purchase's value is removed from the stock valuation and the rest
                ' is spread over the remaining stock. Example: InStock 100 at APR 10 is 1000; this
                ' record's 20 at Rate 12 is 240; the difference of 760 over NewStock 80 gives 9.5.
                Dim OldTotalPrice As Decimal = Quantity * Rate
                Dim TotalPriceOldApr As Decimal = Products.InStock * Products.APR
                Dim Difference As Decimal = Math.Abs(TotalPriceOldApr - OldTotalPrice)
                Dim NewStock As Integer = Products.InStock - Quantity
                ' When no stock remains (NewStock of zero or below), the new average is 0.
                Dim NewAPR As Double = IIf(NewStock > 0, Difference / NewStock, 0)
                Products.updateapr(True, 0, Nothing, NewAPR, True)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Derives dependent values as the user edits. The IsSaving/IsLoading guard keeps these rules
    ''' from firing while XPO fills or writes fields, so stored Quantity and Rate are not replaced
    ''' by recalculated ones.
    ''' </summary>
    Protected Overrides Sub OnChanged(propertyName As String, oldValue As Object, newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)
        If Not IsSaving AndAlso Not IsLoading Then

            ' newValue is typed Object, so the default-rate members are resolved by late binding.
            ' BoxRate is set first, and its own change notification derives Rate from it. The next
            ' line then overwrites Rate with the product's explicit default piece rate.
            If propertyName = "Products" Then
                If Not IsNothing(newValue) Then
                    Me.BoxRate = newValue.DefaultBoxPurchaseRate
                    Me.Rate = newValue.DefaultPurchaseRate


                End If
            ElseIf propertyName = "PCSQuantity" OrElse propertyName = "BoxQuantity" Then
                ' Total pieces are recomputed from boxes and loose pieces. For example, 2 boxes
                ' with BoxToPcs 12 plus 3 pieces give Quantity 27. Without a product, Quantity is
                ' left as it is.
                If Not Products Is Nothing Then

                    Quantity = (BoxQuantity * Products.BoxToPcs) + PCSQuantity
                End If


            ElseIf propertyName = "BoxRate" Then
                ' The piece rate follows the box rate: BoxRate 120 with BoxToPcs 12 gives Rate 10.
                ' A BoxToPcs of zero or less leaves Rate unchanged.
                If Not Products Is Nothing Then
                    If Products.BoxToPcs > 0 Then Rate = BoxRate / Products.BoxToPcs
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' The lookup list for this reference is filtered by productscriteria. SetPropertyValue raises
    ''' OnChanged, which is where the product's default rates are copied in.
    ''' </summary>
    <Association("BuyRecords-Products")>
    <DataSourceCriteriaProperty("productscriteria")>
    Public Property Products() As Products
        Get
            Return _products
        End Get
        Set
            Dim oldProducts As Products = _products
            Dim changed As Boolean = SetPropertyValue("Products", _products, Value)

            If Not IsLoading AndAlso Not IsSaving AndAlso oldProducts IsNot _products AndAlso changed Then
                If IsNothing(oldProducts) Then
                    oldProducts = _products
                Else

                    If Not IsNothing(_products) Then

                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Lookup filter for Products. If PurchaseMemo or its LoadProductsFrom is missing, the
    ''' null-conditional yields Nothing and the filter is Nothing, so every product is offered.
    ''' Otherwise it builds a criterion on LastPurchasedFrom that refers to the memo's
    ''' LoadProductsFrom dealer.
    ''' </summary>
    Private ReadOnly Property productscriteria As CriteriaOperator
        Get

            If Not PurchaseMemo?.LoadProductsFrom Is Nothing Then
                Return CriteriaOperator.Parse("LastPurchasedFrom='@This.PurchaseMemo.LoadProductsFrom.DealerWithMobile'")
            End If
            Return Nothing
        End Get
    End Property
    Public Property BoxQuantity() As Integer
        Get
            Return _boxQuantity
        End Get
        Set
            SetPropertyValue("BoxQuantity", _boxQuantity, Value)
        End Set
    End Property
    Public Property PCSQuantity() As Integer
        Get
            Return _pCSQuantity
        End Get
        Set
            SetPropertyValue("PCSQuantity", _pCSQuantity, Value)
        End Set
    End Property
    Private _quantity As Double
    Public Property Quantity() As Double
        Get
            Return _quantity
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("Quantity", _quantity, Value)
            If Not IsLoading AndAlso Not IsSaving AndAlso Not Products Is Nothing AndAlso changed Then
            End If
        End Set
    End Property
    ''' <summary>
    ''' Free pieces received with the purchase; they lower EffectiveRate by spreading the cost, but
    ''' they do not add to Total.
    ''' </summary>
    Public Property BonusQuantity() As Double
        Get
            Return _bonusQuantity
        End Get
        Set
            SetPropertyValue("BonusQuantity", _bonusQuantity, Value)
        End Set
    End Property
    Public Property BoxRate() As Decimal
        Get
            Return _boxRate
        End Get
        Set
            SetPropertyValue("BoxRate", _boxRate, Value)
        End Set
    End Property
    Private _rate As Decimal
    ''' <summary>
    ''' ImmediatePostData makes the editor post each change at once, so EffectiveRate, ProbablePP
    ''' and Total refresh without leaving the field.
    ''' </summary>
    <ImmediatePostData>
    Public Property Rate() As Decimal
        Get
            Return _rate
        End Get
        Set
            Dim changed As Boolean = SetPropertyValue("Rate", _rate, Value)
            If Not IsLoading AndAlso Not IsSaving AndAlso Not Products Is Nothing AndAlso changed Then
            End If
        End Set
    End Property
    Private _discount As Double
    Public Property Discount() As Double
        Get
            Return _discount
        End Get
        Set
            SetPropertyValue("Discount", _discount, Value)
        End Set
    End Property
    Private _miscExpense As Decimal
    Public Property MiscExpense() As Decimal
        Get
            Return _miscExpense
        End Get
        Set
            SetPropertyValue("MiscExpense", _miscExpense, Value)
        End Set
    End Property
    ''' <summary>
    ''' Cost of one piece: the discounted rate on the paid quantity, spread over paid plus bonus
    ''' pieces, plus the per-piece expense. Example: Rate 100, Discount 10, Quantity 9,
    ''' BonusQuantity 1 and MiscExpense 2 give 90 * 9 / 10 + 2 = 83.
    ''' </summary>
    <PersistentAlias("((((Rate - ((ToDecimal(Discount)/100) * Rate))*ToDecimal(Quantity))/(ToDecimal(Quantity) +ToDecimal(BonusQuantity))) + MiscExpense)")>
    Public ReadOnly Property EffectiveRate() As Decimal
        Get
            Return EvaluateAlias("EffectiveRate")
        End Get
    End Property
    ''' <summary>
    ''' Expected profit percent of the product's SellRate over EffectiveRate; a SellRate of 100
    ''' against 83 gives about 20.48. If evaluation throws, On Error Resume Next lets the getter
    ''' return 0.
    ''' </summary>
    <PersistentAlias("((Products.SellRate-EffectiveRate)/EffectiveRate)*100")>
    Public ReadOnly Property ProbablePP As Double
        Get
            On Error Resume Next
            Return EvaluateAlias("ProbablePP")
        End Get
    End Property
    ''' <summary>
    ''' Net rate plus expense, times paid Quantity only; with the numbers above, (100 - 10 + 2) * 9
    ''' = 828.
    ''' </summary>
    <PersistentAlias("(Rate - ((ToDecimal(Discount)/100) * Rate) + MiscExpense)  * ToDecimal(Quantity)")>
    Public ReadOnly Property Total() As Decimal
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property
    Private _purchaseMemo As PurchaseMemo
    <Association("BuyRecords-PurchaseMemo")>
    Public Property PurchaseMemo() As PurchaseMemo
        Get
            Return _purchaseMemo
        End Get
        Set
            SetPropertyValue("PurchaseMemo", _purchaseMemo, Value)
        End Set
    End Property
    Private _buyDate As DateTime
    Public Property BuyDate() As DateTime
        Get
            Return _buyDate
        End Get
        Set(Value As DateTime)
            SetPropertyValue("BuyDate", _buyDate, Value)
        End Set
    End Property

    ''' <summary>
    ''' OldAPR and OldLPR are snapshots of the product's rates that OnDeleting restores when this
    ''' record is the product's last buy. Both are hidden from detail and list views.
    ''' </summary>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public Property OldAPR() As Decimal
        Get
            Return _oldAPR
        End Get
        Set
            SetPropertyValue("OldAPR", _oldAPR, Value)
        End Set
    End Property
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public Property NewAPR() As Decimal
        Get
            Return _newAPR
        End Get
        Set
            SetPropertyValue("NewAPR", _newAPR, Value)
        End Set
    End Property
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public Property OldLPR() As Decimal
        Get
            Return _oldLPR
        End Get
        Set
            SetPropertyValue("OldLPR", _oldLPR, Value)
        End Set
    End Property
    Private _products As Products
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public Property OldQuantity() As Integer
        Get
            Return _oldQuantity
        End Get
        Set
            SetPropertyValue("OldQuantity", _oldQuantity, Value)
        End Set
    End Property
    ''' <summary>
    ''' Stock after this purchase: OldQuantity 50 plus Quantity 20 gives 70. The Double sum is
    ''' converted to Integer on return.
    ''' </summary>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    Public ReadOnly Property NewQuantity() As Integer
        Get
            Return OldQuantity + Quantity
        End Get

    End Property
    Private _creationDate As DateTime
    Public Property CreationDate() As DateTime
        Get
            Return _creationDate
        End Get
        Set(Value As DateTime)
            SetPropertyValue("CreationDate", _creationDate, Value)
        End Set
    End Property
    Private _notes As String
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(Value As String)
            SetPropertyValue("Notes", _notes, Value)
        End Set
    End Property
End Class
