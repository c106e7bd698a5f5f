Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A unit products are sold in, e.g. Pieces (Piece, 1) or Kilogram (Kg, 3). Synced units are
''' matched by name, imported ones by sign.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("MeasurementUnitName")>
Public Class MeasurementUnit
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _measurementUnitName As String
    <Size(100)>
    Public Property MeasurementUnitName() As String
        Get
            Return _measurementUnitName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("MeasurementUnitName", _measurementUnitName, value)
        End Set
    End Property

    Private _measurementUnitSign As String
    <Size(100)>
    Public Property MeasurementUnitSign() As String
        Get
            Return _measurementUnitSign
        End Get
        Set(ByVal value As String)
            SetPropertyValue("MeasurementUnitSign", _measurementUnitSign, value)
        End Set
    End Property

    Private _unitValue As Integer
    ''' <summary>
    ''' Code copied into each product of this unit (Products.DefaultMCode).
    ''' </summary>
    Public Property UnitValue() As Integer
        Get
            Return _unitValue
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("UnitValue", _unitValue, value)
        End Set
    End Property

    <Association("MeasurementUnit-Products")>
    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("Products")
        End Get
    End Property
End Class
