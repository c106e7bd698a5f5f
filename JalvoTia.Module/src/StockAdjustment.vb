' Records a physical stock count for a product against the stock the system believed it had.
' Choosing a product interactively copies its InStock into CalculatedStock. Entering found boxes
' or pieces recomputes FoundStock from the product's BoxToPcs. Difference is derived as FoundStock
' minus CalculatedStock. The product should be chosen before the quantities: OnChanged recomputes
' FoundStock only when a quantity changes and a product is already set.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class StockAdjustment
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' Today carries a midnight time part, so adjustments on the same day share one timestamp.
        AdjustmentDate = Today
        FoundBoxQuantity = 0
        FoundPcsQuantity = 0
    End Sub

    ''' <summary>
    ''' Runs after every persistent property change, including changes made during loading. The
    ''' recalculation below depends only on which property changed.
    ''' </summary>
    Protected Overrides Sub OnChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)

        ' For example, 3 boxes with BoxToPcs 12 plus 5 pieces gives FoundStock 41. If no product
        ' is set, FoundStock keeps its previous value.
        If propertyName = "FoundBoxQuantity" OrElse propertyName = "FoundPcsQuantity" Then
            If Not Product Is Nothing Then
                FoundStock = (FoundBoxQuantity * Product.BoxToPcs) + FoundPcsQuantity
            End If
        End If
    End Sub


    Private _adjustmentDate As DateTime

    Public Property AdjustmentDate() As DateTime
        Get
            Return _adjustmentDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("AdjustmentDate", _adjustmentDate, value)
        End Set
    End Property

    Private _product As Products

    <DevExpress.Xpo.Association("Products-StockAdjustments"), RuleRequiredField()>
    Public Property Product() As Products
        Get
            Return _product
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Product", _product, value)
            ' The guard stops loading or saving from overwriting the stored snapshot with the
            ' product's current stock. CalculatedStock therefore reflects stock at the moment the
            ' product was picked.
            If IsSaving = False AndAlso IsLoading = False Then

                If Not value Is Nothing Then
                    CalculatedStock = value.InStock

                End If
            End If
        End Set
    End Property

    Private _foundBoxQuantity As Integer

    ''' <summary>
    ''' ImmediatePostData pushes each edit to the object at once, so the FoundStock recalculation in
    ''' OnChanged shows while the user types.
    ''' </summary>
    <ImmediatePostData>
    Public Property FoundBoxQuantity() As Integer
        Get
            Return _foundBoxQuantity
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("FoundBoxQuantity", _foundBoxQuantity, value)
        End Set
    End Property

    Private _foundPcsQuantity As Integer

    <ImmediatePostData>
    Public Property FoundPcsQuantity() As Integer
        Get
            Return _foundPcsQuantity
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("FoundPcsQuantity", _foundPcsQuantity, value)
        End Set
    End Property

    Private _calculatedStock As Double

    ''' <summary>
    ''' Read-only in the UI because it is filled from the product's stock when the product is set.
    ''' </summary>
    <Editable(False)>
    Public Property CalculatedStock() As Double
        Get
            Return _calculatedStock
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CalculatedStock", _calculatedStock, value)
        End Set
    End Property

    Private _foundStock As Double

    Public Property FoundStock() As Double
        Get
            Return _foundStock
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FoundStock", _foundStock, value)
        End Set
    End Property

    Private _difference As Double

    ''' <summary>
    ''' For example, FoundStock 41 against CalculatedStock 45 gives -4, meaning four pieces fewer
    ''' than recorded.
    ''' </summary>
    <PersistentAlias("FoundStock-CalculatedStock")>
    Public ReadOnly Property Difference() As Double
        Get
            Return CDbl(EvaluateAlias("Difference"))
        End Get
    End Property


End Class
