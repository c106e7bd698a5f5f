' Defines the persistent product record, mapped to table tblProduct, that stock, pricing and
' classification data hang off. New products are seeded in AfterConstruction with zeroed rates,
' active status, a generated barcode and product code, and the unit named 'Pieces'. Stock figures
' are not stored; they are alias expressions summed over the associated buy, sell, return, wastage
' and adjustment collections, and InStock combines them. OnChanged keeps SellRate in step with the
' box price and box size, while the MeasurementUnit setter copies the unit's UnitValue into the
' persisted DefaultMCode field.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports DevExpress.Data.Filtering
Imports DevExpress.Drawing
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo


''' <summary>
''' List-view styling: InStock is shown bold when above zero, a row is shaded when InStock is at or
''' below WarningLevel, and rows with ItemStatus = 1 (ProdStatus.Inactive, the second enum member)
''' are greyed.
''' </summary>
<DefaultClassOptions>
<Appearance("HighlightStock", AppearanceItemType:="ViewItem", TargetItems:="InStock", Criteria:="[InStock] > 0", Context:="ListView", FontColor:="Tomato", FontStyle:=DXFontStyle.Bold, Priority:=1)>
<Appearance("WarningLevel", AppearanceItemType:="ViewItem", TargetItems:="*", Criteria:="[InStock] <= [WarningLevel]", Context:="ListView", FontColor:="Black", BackColor:="Bisque", Priority:=1)>
<Appearance("InactiveProduct", AppearanceItemType:="ViewItem", TargetItems:="*", Criteria:="[ItemStatus] =1", Context:="ListView", FontColor:="White", BackColor:="Gray", Priority:=3)>
<ImageName("BO_Product_Group")>
<Persistent("tblProduct")>
Public Class Products
    Inherits XPBaseObject

    ''' <summary>
    ''' Session-bound constructor required by XPO; objects must be created inside a Session or
    ''' UnitOfWork.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    ''' <summary>
    ''' Runs only for newly created objects, not for ones loaded from the database, so these
    ''' defaults never overwrite stored values.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction() ' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument112834.aspx).
        WarningLevel = 0
        PrimaryStock = 0
        Discount = 0
        Commission = 0
        RawMaterial = False
        ProductSynced = False
        ItemStatus = ProdStatus.Active
        ItemType = ProdType.Product
        ' One sequence, keyed by this type's full name plus "barcodeid", feeds both BarCodeID and
        ' ProdID, so a new product's two codes share the same number.
        Dim IDgen As Integer = DevExpress.Persistent.BaseImpl.DistributedIdGeneratorHelper.Generate(Session.DataLayer, Me.GetType().FullName, "barcodeid")
        ' D6 pads to at least six digits, e.g. IDgen 42 gives "BR000042"; values above 999999
        ' simply get more digits.
        BarCodeID = $"BR{IDgen:D6}"
        ' Reads the first ProgramSettings record with no criteria; if none exists, ProdID stays
        ' empty and must be typed in to pass the required and unique rules.
        Dim programsetting = Session.FindObject(Of ProgramSettings)(Nothing)
        If programsetting IsNot Nothing Then
            ' With IDgen 42 this gives "000042".
            If programsetting.AutoProductID Then
                ProdID = String.Format("{0:D6}", IDgen)
            End If
            ' Checked after AutoProductID, so when both flags are on this assignment wins, e.g.
            ' "[NB]00042" with five-digit padding.
            If programsetting.AutoBarcodeIDForProducts Then
                ProdID = "[NB]" + String.Format("{0:D5}", IDgen)
            End If
        End If
        ' If no unit with that exact name exists the property is set to Nothing, and the
        ' required-field rule on MeasurementUnit then blocks saving until one is chosen.
        MeasurementUnit = Session.FindObject(Of MeasurementUnit)(CriteriaOperator.Parse("MeasurementUnitName='Pieces'"))
    End Sub

    Protected Overrides Sub OnChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)
        ' Skipped while loading or saving so values read from the database are not recalculated
        ' and a stored SellRate survives as it was saved.
        If Not IsSaving AndAlso Not IsLoading Then
            ' Either input changing recomputes the per-piece price; setting SellRate re-enters
            ' this method with "SellRate", which matches neither name, so there is no loop.
            If propertyName = "BoxSellRate" OrElse propertyName = "BoxToPcs" Then
                ' Guards against division by zero; with BoxToPcs 0 SellRate keeps its last value.
                ' Example: BoxSellRate 120 and BoxToPcs 12 give SellRate 10.
                If BoxToPcs > 0 Then
                    SellRate = BoxSellRate / BoxToPcs

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key(True) makes XPO generate this integer key on insert; Browsable keeps it visible in the
    ''' UI.
    ''' </summary>
    Private _oid As Integer
    <Key(True), Browsable(True)>
    Public Property Oid As Integer
        Get
            Return _oid
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("Oid", _oid, value)
        End Set
    End Property

    ''' <summary>
    ''' Product kind chosen per item; new objects start as Product.
    ''' </summary>
    Public Enum ProdType
        Product
        Service

    End Enum

    Private _itemType As ProdType
    <Size(100)>
    Public Property ItemType As ProdType
        Get
            Return _itemType
        End Get
        Set(ByVal value As ProdType)
            SetPropertyValue("ItemType", _itemType, value)
        End Set
    End Property

    ''' <summary>
    ''' Required and unique at both the validation and database index level; AfterConstruction may
    ''' fill it from the shared ID sequence depending on ProgramSettings.
    ''' </summary>
    Private _prodID As String
    <VisibleInLookupListView(True)>
    <Indexed(Unique:=True), RuleRequiredField, RuleUniqueValue>
    Public Property ProdID As String
        Get
            Return _prodID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ProdID", _prodID, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in column BarCode; new objects get "BR" plus the zero-padded generated number.
    ''' </summary>
    Private _barCodeID As String
    <Size(100), Persistent("BarCode")>
    Public Property BarCodeID As String
        Get
            Return _barCodeID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BarCodeID", _barCodeID, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in column Pro_Descr and indexed for lookups by name.
    ''' </summary>
    Private _name As String
    <Indexed>
    <RuleRequiredField()>
    <Persistent("Pro_Descr")>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Name", _name, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored in column SalesPrice; overwritten by OnChanged whenever BoxSellRate or BoxToPcs
    ''' changes outside load and save.
    ''' </summary>
    Private _sellRate As Decimal
    <Persistent("SalesPrice")>
    Public Property SellRate As Decimal
        Get
            Return _sellRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("SellRate", _sellRate, value)
        End Set
    End Property

    ''' <summary>
    ''' Many-to-one link whose inverse collection lives on GenericName under the same association
    ''' name.
    ''' </summary>
    Private _genericName As GenericName
    <Association("GenericName-ProductList")>
    Public Property GenericName As GenericName
        Get
            Return _genericName
        End Get
        Set(ByVal value As GenericName)
            SetPropertyValue("GenericName", _genericName, value)
        End Set
    End Property


    Private _rawMaterial As Boolean
    Public Property RawMaterial As Boolean
        Get
            Return _rawMaterial
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("RawMaterial", _rawMaterial, value)
        End Set
    End Property

    ''' <summary>
    ''' Counts only lines whose purchase memo has status 1, adding bonus quantity to the bought
    ''' quantity; EvaluateAlias computes it in memory from the loaded BuyRecords, while criteria
    ''' referencing TotalIn can be evaluated in the database.
    ''' </summary>
    <PersistentAlias("BuyRecords[PurchaseMemo.PurchaseMemoStatus = 1].Sum(Quantity+BonusQuantity)")>
    Public ReadOnly Property TotalIn As Double
        Get
            Return CDbl(EvaluateAlias("TotalIn"))
        End Get

    End Property

    Public Sub UpdateTotalIn(forcechange As Boolean)
    End Sub

    ''' <summary>
    ''' Counts only lines whose sell invoice has status 2, bonus quantity included.
    ''' </summary>
    <PersistentAlias("SellRecords[SellInvoice.Status = 2].Sum(Quantity+BonusQuantity)")>
    Public ReadOnly Property TotalOut As Double
        Get
            Return CDbl(EvaluateAlias("TotalOut"))
        End Get

    End Property

    Public Sub UpdateTotalOut(forcechange As Boolean)
    End Sub
    ''' <summary>
    ''' Sum of all linked product return lines, with no status filter.
    ''' </summary>
    <PersistentAlias("ProductReturnLines.Sum(Quantity)")>
    Public ReadOnly Property TotalReturn As Double
        Get
            Return CDbl(EvaluateAlias("TotalReturn"))
        End Get
    End Property

    Public Sub UpdateTotalReturn(forcechange As Boolean)
    End Sub
    ''' <summary>
    ''' Sum of all linked return-to-dealer lines, with no status filter.
    ''' </summary>
    <PersistentAlias("ReturnToDealerLines.Sum(Quantity)")>
    Public ReadOnly Property TotalReturnToDealer As Double
        Get
            Return CDbl(EvaluateAlias("TotalReturnToDealer"))
        End Get
    End Property

    Public Sub UpdateReturnToDealer(forcechange As Boolean)
    End Sub

    ''' <summary>
    ''' Sum of all linked wastage quantities; subtracted in InStock.
    ''' </summary>
    <PersistentAlias("WastageRecords.SUM(Quantity)")>
    Public ReadOnly Property TotalWastage As Double
        Get
            Return CDbl(EvaluateAlias("TotalWastage"))
        End Get
    End Property

    ''' <summary>
    ''' Pieces per box; 0 disables box arithmetic in OnChanged, InStockBox and InStockPcs.
    ''' </summary>
    Private _boxToPcs As Integer
    Public Property BoxToPcs As Integer
        Get
            Return _boxToPcs
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("BoxToPcs", _boxToPcs, value)
        End Set
    End Property

    Private _boxSellRate As Decimal
    Public Property BoxSellRate As Decimal
        Get
            Return _boxSellRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("BoxSellRate", _boxSellRate, value)
        End Set
    End Property

    Private _boxRetailRate As Decimal
    Public Property BoxRetailRate As Decimal
        Get
            Return _boxRetailRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("BoxRetailRate", _boxRetailRate, value)
        End Set
    End Property

    Private _defaultBoxPurchaseRate As Decimal
    Public Property DefaultBoxPurchaseRate As Decimal
        Get
            Return _defaultBoxPurchaseRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("DefaultBoxPurchaseRate", _defaultBoxPurchaseRate, value)
        End Set
    End Property

    Private _boxPurchaseRate As Decimal
    Public Property BoxPurchaseRate As Decimal
        Get
            Return _boxPurchaseRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("BoxPurchaseRate", _boxPurchaseRate, value)
        End Set
    End Property


    ''' <summary>
    ''' Incoming minus outgoing. Example: TotalIn 100, TotalReturn 5, PrimaryStock 10, adjustments
    ''' -2 give 113; TotalOut 60, TotalReturnToDealer 3, TotalWastage 1 give 64; InStock is 49.
    ''' </summary>
    <PersistentAlias("(TotalIn+TotalReturn+PrimaryStock+StockAdjustmentTotal)-(TotalOut+TotalReturnToDealer+TotalWastage)")>
    Public ReadOnly Property InStock As Double
        Get
            Return Convert.ToDouble(EvaluateAlias("InStock"))
        End Get
    End Property

    ''' <summary>
    ''' Whole boxes in stock. Math.Round first, then integer division: InStock 27.6 rounds to 28,
    ''' and with BoxToPcs 12 gives 2 boxes; note Math.Round rounds halves to even, so 26.5 becomes
    ''' 26.
    ''' </summary>
    Public ReadOnly Property InStockBox As Integer
        Get
            If BoxToPcs > 0 Then
                Return CInt(Math.Round(InStock) \ BoxToPcs)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Loose pieces left after whole boxes, from the same rounded figure: 28 Mod 12 gives 4,
    ''' pairing with InStockBox 2.
    ''' </summary>
    Public ReadOnly Property InStockPcs As Integer
        Get
            If BoxToPcs > 0 Then
                Return CInt(Math.Round(InStock) Mod BoxToPcs)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Threshold compared with InStock by the WarningLevel appearance rule; hidden in lookup lists.
    ''' </summary>
    Private _warningLevel As Double
    <VisibleInLookupListView(False)>
    Public Property WarningLevel As Double
        Get
            Return _warningLevel
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("WarningLevel", _warningLevel, value)
        End Set
    End Property

    ''' <summary>
    ''' Opening quantity added into InStock; new products start at 0.
    ''' </summary>
    Private _primaryStock As Double
    <VisibleInLookupListView(False), VisibleInListView(False)>
    Public Property PrimaryStock As Double
        Get
            Return _primaryStock
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("PrimaryStock", _primaryStock, value)
        End Set
    End Property

    Private _lPR As Double
    Public Property LPR As Double
        Get
            Return _lPR
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("LPR", _lPR, value)
        End Set
    End Property

    Private _defaultPurchaseRate As Decimal
    Public Property DefaultPurchaseRate As Decimal
        Get
            Return _defaultPurchaseRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("DefaultPurchaseRate", _defaultPurchaseRate, value)
        End Set
    End Property


    ''' <summary>
    ''' Margin over LPR as a percent. Example: SellRate 11.5 and LPR 9 give 27.777…, formatted with
    ''' "#.##" to "27.78" and converted back to 27.78; LPR of 0 or less returns 0.
    ''' </summary>
    Public ReadOnly Property GPPercent As Double
        Get
            Dim value As Double
            ' Any runtime error in the getter is skipped, leaving value at whatever it already
            ' held, which starts as 0.
            On Error Resume Next
            If LPR > 0 Then
                value = Format(((Convert.ToDouble(SellRate) - LPR) / LPR) * 100, "#.##")
            Else
                value = 0
            End If
            Return value
        End Get

    End Property

    Private _lastPurchasedFrom As String
    <Size(100)>
    Public Property LastPurchasedFrom As String
        Get
            Return _lastPurchasedFrom
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LastPurchasedFrom", _lastPurchasedFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the private persisted _aPR field; the alias lets criteria and sorting
    ''' refer to APR by name.
    ''' </summary>
    <PersistentAlias("_aPR")>
    Public ReadOnly Property APR As Decimal
        Get
            Return _aPR
        End Get
    End Property

    Public Sub updateapr(forcechange As Boolean, Quantity As Double, buyrate As Decimal, Optional aprrate As Double = 0, Optional setapr As Boolean = False)
    End Sub


    ''' <summary>
    ''' Private field persisted to column APR, so it is saved even though only the read-only APR
    ''' property exposes it.
    ''' </summary>
    <Persistent("APR")>
    Private _aPR As Decimal
    Private aprcalled As Boolean = False
    Private oldapr As Decimal

    Private _mRP As Decimal
    Public Property MRP As Decimal
        Get
            Return _mRP
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("MRP", _mRP, value)
        End Set
    End Property

    Private _discount As Double
    Public Property Discount As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Discount", _discount, value)
        End Set
    End Property

    ''' <summary>
    ''' Shared by DiscountBase and CommissionBase to say whether the figure is a percentage or a
    ''' fixed amount.
    ''' </summary>
    Public Enum DiscountBaseOptions
        Percentage
        Amount

    End Enum

    Private _discountBase As DiscountBaseOptions
    <Size(100)>
    Public Property DiscountBase As DiscountBaseOptions
        Get
            Return _discountBase
        End Get
        Set(ByVal value As DiscountBaseOptions)
            SetPropertyValue("DiscountBase", _discountBase, value)
        End Set
    End Property

    Private _commission As Double
    Public Property Commission As Double
        Get
            Return _commission
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Commission", _commission, value)
        End Set
    End Property

    Private _commissionBase As DiscountBaseOptions
    <Size(100)>
    Public Property CommissionBase As DiscountBaseOptions
        Get
            Return _commissionBase
        End Get
        Set(ByVal value As DiscountBaseOptions)
            SetPropertyValue("CommissionBase", _commissionBase, value)
        End Set
    End Property

    Private _vAT As Decimal
    Public Property VAT As Decimal
        Get
            Return _vAT
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("VAT", _vAT, value)
        End Set
    End Property

    ''' <summary>
    ''' Backing field _productSynced is declared further down; new products start unsynced.
    ''' </summary>
    Public Property ProductSynced As Boolean
        Get
            Return _productSynced
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("ProductSynced", _productSynced, value)
        End Set
    End Property

    Private _rackNumber As String
    <Size(100)>
    Public Property RackNumber As String
        Get
            Return _rackNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RackNumber", _rackNumber, value)
        End Set
    End Property

    Private _expiryDate As Date
    Public Property ExpiryDate As Date
        Get
            Return _expiryDate
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ExpiryDate", _expiryDate, value)
        End Set
    End Property

    ''' <summary>
    ''' Order matters: Inactive has value 1, which the InactiveProduct appearance criterion tests.
    ''' </summary>
    Public Enum ProdStatus
        Active
        Inactive

    End Enum

    Private _itemStatus As ProdStatus
    <Size(100)>
    Public Property ItemStatus As ProdStatus
        Get
            Return _itemStatus
        End Get
        Set(ByVal value As ProdStatus)
            SetPropertyValue("ItemStatus", _itemStatus, value)
        End Set
    End Property

    ''' <summary>
    ''' LPR multiplied by the computed InStock; the object result of EvaluateAlias is converted to
    ''' Double implicitly on return.
    ''' </summary>
    <PersistentAlias("LPR * InStock")>
    Public ReadOnly Property StockValue As Double
        Get
            Return EvaluateAlias("StockValue")
        End Get
    End Property

    Private _notes As String
    ''' <summary>
    ''' Size -1 maps to an unlimited-length text column.
    ''' </summary>
    <Size(-1)>
    Public Property Notes As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Notes", _notes, value)
        End Set
    End Property

    Private _category As Category
    <Association("Products-Category")>
    Public Property Category As Category
        Get
            Return _category
        End Get
        Set(ByVal value As Category)
            SetPropertyValue("Category", _category, value)
        End Set
    End Property

    Private _brand As Brand
    <Association("Brand-Products")>
    Public Property Brand As Brand
        Get
            Return _brand
        End Get
        Set(ByVal value As Brand)
            SetPropertyValue("Brand", _brand, value)
        End Set
    End Property

    Private _department As Department
    <Association("Department-Products")>
    Public Property Department As Department
        Get
            Return _department
        End Get
        Set(ByVal value As Department)
            SetPropertyValue("Department", _department, value)
        End Set
    End Property

    Private _subDepartment As SubDepartment
    ''' <summary>
    ''' DataSourceProperty restricts the lookup to the sub-departments of the currently selected
    ''' Department.
    ''' </summary>
    <Association("SubDepartment-Products"), DataSourceProperty("Department.SubDepartments")>
    Public Property SubDepartment As SubDepartment
        Get
            Return _subDepartment
        End Get
        Set(ByVal value As SubDepartment)
            SetPropertyValue("SubDepartment", _subDepartment, value)
        End Set
    End Property

    ''' <summary>
    ''' Child lines feeding TotalIn; XPO keeps this collection and each line's product reference in
    ''' sync through the association name.
    ''' </summary>
    <Association("BuyRecords-Products")>
    Public ReadOnly Property BuyRecords As XPCollection(Of BuyRecords)
        Get
            Return GetCollection(Of BuyRecords)(NameOf(BuyRecords))
        End Get
    End Property

    <Association("SellRecords-Products")>
    Public ReadOnly Property SellRecords As XPCollection(Of SellRecord)
        Get
            Return GetCollection(Of SellRecord)(NameOf(SellRecords))
        End Get
    End Property

    <Association("Products-ProductReturnLiness")>
    Public ReadOnly Property ProductReturnLines As XPCollection(Of ProductReturnLines)
        Get
            Return GetCollection(Of ProductReturnLines)(NameOf(ProductReturnLines))
        End Get
    End Property

    <Association("Products-ReturnToDealerLines")>
    Public ReadOnly Property ReturnToDealerLines As XPCollection(Of ReturnToDealerLines)
        Get
            Return GetCollection(Of ReturnToDealerLines)(NameOf(ReturnToDealerLines))
        End Get
    End Property

    <Association("Products-WarehouseProductss")>
    Public ReadOnly Property WarehouseProducts As XPCollection(Of WarehouseProducts)
        Get
            Return GetCollection(Of WarehouseProducts)(NameOf(WarehouseProducts))
        End Get
    End Property

    <Association("Products-TransferredProductss")>
    Public ReadOnly Property TransferredProducts As XPCollection(Of TransferredProducts)
        Get
            Return GetCollection(Of TransferredProducts)(NameOf(TransferredProducts))
        End Get
    End Property


    ''' <summary>
    ''' Required; setting it also refreshes DefaultMCode.
    ''' </summary>
    <Association("MeasurementUnit-Products"), RuleRequiredField>
    Public Property MeasurementUnit As MeasurementUnit
        Get
            Return _measurementUnit
        End Get
        Set(ByVal value As MeasurementUnit)
            ' The returned change flag is not used; updatemeasurecode runs on every set outside
            ' loading.
            Dim changed As Boolean = SetPropertyValue("MeasurementUnit", _measurementUnit, value)
            ' Skipped during loading so the stored DefaultMCode is kept instead of being
            ' recomputed from the unit.
            If Not IsLoading Then

                updatemeasurecode()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only exposure of the persisted fmeasurementcode field, usable in criteria by the
    ''' DefaultMCode name.
    ''' </summary>
    <PersistentAlias("fmeasurementcode")>
    Public ReadOnly Property DefaultMCode As Integer
        Get
            Return fmeasurementcode
        End Get
    End Property

    Private _measurementUnit As MeasurementUnit
    ''' <summary>
    ''' Stored in column DefaultMCode; written only through updatemeasurecode.
    ''' </summary>
    <Persistent("DefaultMCode")>
    Private fmeasurementcode As Integer

    ''' <summary>
    ''' Copies the selected unit's UnitValue into the persisted code field and reports the change
    ''' itself, because the field is assigned directly rather than through SetPropertyValue.
    ''' </summary>
    Public Sub updatemeasurecode()
        Dim oldvalue = fmeasurementcode
        ' With no unit selected the previous code is left unchanged.
        If MeasurementUnit IsNot Nothing Then

            fmeasurementcode = MeasurementUnit.UnitValue
            ' Marks the object modified and notifies bindings; the OnChanged override ignores this
            ' name since it only reacts to the box fields.
            OnChanged("DefaultMCode", oldvalue, fmeasurementcode)
        End If
    End Sub

    Private _salesTag As String
    <Size(100)>
    Public Property SalesTag As String
        Get
            Return _salesTag
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SalesTag", _salesTag, value)
        End Set
    End Property

    ''' <summary>
    ''' Net of all adjustment Difference values, which may be negative; added into InStock. The
    ''' object result is converted to Double implicitly.
    ''' </summary>
    <PersistentAlias("StockAdjustments.SUM(Difference)")>
    Public ReadOnly Property StockAdjustmentTotal As Double
        Get
            Return EvaluateAlias("StockAdjustmentTotal")
        End Get
    End Property

    <Association("Products-StockAdjustments")>
    Public ReadOnly Property StockAdjustments As XPCollection(Of StockAdjustment)
        Get
            Return GetCollection(Of StockAdjustment)(NameOf(StockAdjustments))
        End Get
    End Property

    Private _productSynced As Boolean
    Private _lastBuyID As Guid
    ''' <summary>
    ''' Hidden from both list and detail views, so it can only be set from code.
    ''' </summary>
    <VisibleInListView(False), VisibleInDetailView(False)>
    Public Property LastBuyID As Guid
        Get
            Return _lastBuyID
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("LastBuyID", _lastBuyID, value)
        End Set
    End Property

    <Association("Products-SellRateCollections")>
    Public ReadOnly Property SellRateCollections As XPCollection(Of SellRateCollection)
        Get
            Return GetCollection(Of SellRateCollection)(NameOf(SellRateCollections))
        End Get
    End Property

    ''' <summary>
    ''' Child lines summed by TotalWastage and so subtracted from InStock.
    ''' </summary>
    <Association("Products-WastageRecords")>
    Public ReadOnly Property WastageRecords As XPCollection(Of WastageRecord)
        Get
            Return GetCollection(Of WastageRecord)(NameOf(WastageRecords))
        End Get
    End Property

End Class
