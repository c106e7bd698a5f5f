' Persists a single name of up to 100 characters, exposed as dp, and the Products objects linked
' to it through "GenericName-ProductList".
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
<ImageName("InsertTreeView")>
Public Class GenericName
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _genericName As String

    ''' <summary>
    ''' The value lives in _genericName. SetPropertyValue is given "dp", so change notifications
    ''' carry the property's name.
    ''' </summary>
    <Size(100)>
    Public Property dp() As String
        Get
            Return _GenericName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("dp", _GenericName, value)
        End Set
    End Property

    ''' <summary>
    ''' The key "ProductList" must equal this property's name for XPO to resolve the association.
    ''' </summary>
    <Association("GenericName-ProductList")>
    Public ReadOnly Property ProductList() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("ProductList")
        End Get
    End Property
    
End Class
