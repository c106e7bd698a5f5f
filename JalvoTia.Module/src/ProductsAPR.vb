Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' Average purchase rate worked out from existing stock and a new purchase.
''' </summary>
<DefaultClassOptions()>
Public Class ProductsAPR
    Inherits BaseObject

    ''' <summary>
    ''' Holds one weighted-average calculation as an XPO persistent object: the product name, the
    ''' rate and quantity of stock already held, and the rate and quantity of a new purchase. Each
    ''' setter goes through SetPropertyValue, so edits are change-tracked and saved with the
    ''' session. FinalAPR is not stored; XPO computes it from the four numeric inputs, which must be
    ''' set before it is read.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' No defaults are set, so a new record starts with both quantities at zero and FinalAPR has
    ''' nothing valid to divide by until one is entered.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _productName As String
    <Size(100)>
    Public Property ProductName() As String
        Get
            Return _productName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ProductName", _productName, value)
        End Set
    End Property

    ''' <summary>
    ''' Per-unit rate of the stock already held; its weight in FinalAPR is OldQuantity.
    ''' </summary>
    Private _OldAPR As Decimal

    Public Property OldAPR() As Decimal
        Get
            Return _OldAPR
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("OldAPR", _OldAPR, value)
        End Set
    End Property

    Private _OldQuantity As Double
    Public Property OldQuantity() As Double
        Get
            Return _OldQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("OldQuantity", _OldQuantity, value)
        End Set
    End Property

    Private _newRate As Decimal

    Public Property NewRate() As Decimal
        Get
            Return _newRate
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("NewRate", _newRate, value)
        End Set
    End Property

    Private _NewQuantity As Double

    Public Property NewQuantity() As Double
        Get
            Return _NewQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("NewQuantity", _NewQuantity, value)
        End Set
    End Property

    Private _finalAPR As Decimal

    ''' <summary>
    ''' Quantity-weighted average: 10 units at 50 plus 30 units at 60 gives (500 + 1800) / 40 =
    ''' 57.5. OldQuantity + NewQuantity must not be zero. Because XPO evaluates it, the value
    ''' can be used in queries.
    ''' </summary>
    <PersistentAlias("((OldQuantity*OldAPR)+(NewRate * NewQuantity))/(OldQuantity+NewQuantity)")>
    Public ReadOnly Property FinalAPR() As Decimal
        Get
            ' The alias is evaluated against the object's current property values, so unsaved
            ' edits show up here, and CDec turns the result into the Decimal return type.
            Return CDec(EvaluateAlias("FinalAPR"))
        End Get
    End Property

End Class
