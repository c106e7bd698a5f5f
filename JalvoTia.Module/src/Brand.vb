' Persists a brand with a name and a description, each stored in up to 100 characters, and exposes
' the Products objects linked to it through the "Brand-Products" association.
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class Brand
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _brandName As String
    Private _brandDescription As String

    <Size(100)>
    Public Property BrandName() As String
        Get
            Return _BrandName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BrandName", _BrandName, value)
        End Set
    End Property

    <Size(100)>
    Public Property BrandDescription() As String
        Get
            Return _BrandDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("BrandDescription", _BrandDescription, value)
        End Set
    End Property
    ''' <summary>
    ''' The name passed to GetCollection must match this property's name so XPO finds the
    ''' collection's association metadata. The Products side must declare the same association name
    ''' for the link to resolve.
    ''' </summary>
    <Association("Brand-Products")>
    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("Products")
        End Get
    End Property
End Class
