' Defines a named, numbered sales package and the line items inside it. Each SalesPackageItem
' points to one product with a quantity and belongs to one package. XPO keeps
' SalesPackage.PackageItems and SalesPackageItem.Package in step through the shared association
' name.
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class SalesPackage
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    ''' <summary>
    ''' A separate integer identifier alongside the inherited Oid. Nothing here enforces that it is
    ''' unique.
    ''' </summary>
    Private _packageID As Integer

    Public Property PackageID() As Integer
        Get
            Return _packageID
        End Get
        Set(ByVal Value As Integer)
            SetPropertyValue("PackageID", _packageID, Value)
        End Set
    End Property

    Private _packageName As String
    <Size(100)>
    Public Property PackageName() As String
        Get
            Return _packageName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("PackageName", _packageName, value)
        End Set
    End Property

    ''' <summary>
    ''' Collection end of "SalesPackage-SalesPackageItems". Items appear here when their Package is
    ''' set to this package.
    ''' </summary>
    <Association("SalesPackage-SalesPackageItems")>
    Public ReadOnly Property PackageItems() As XPCollection(Of SalesPackageItem)
        Get
            Return GetCollection(Of SalesPackageItem)("PackageItems")
        End Get
    End Property
End Class

''' <summary>
''' Unlike SalesPackage, this class lacks DefaultClassOptions, so it gets no navigation item by
''' default and is reached through a package's PackageItems.
''' </summary>
Public Class SalesPackageItem
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' This backing field is declared before the properties. _packageProduct is declared at the end
    ''' of the class, which Visual Basic allows.
    ''' </summary>
    Private _package As SalesPackage

    <Size(100)>
    Public Property PackageProduct() As Products
        Get
            Return _packageProduct
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("PackageProduct", _packageProduct, value)
        End Set
    End Property

    Private _quantity As Integer
    Public Property Quantity() As Integer
        Get
            Return _Quantity
        End Get
        Set(ByVal value As Integer)
            SetPropertyValue("Quantity", _Quantity, value)
        End Set
    End Property

    ''' <summary>
    ''' Reference end of the one-to-many link. Assigning a package here adds the item to that
    ''' package's PackageItems, and assigning Nothing removes it.
    ''' </summary>
    <Association("SalesPackage-SalesPackageItems")>
    Public Property Package() As SalesPackage
        Get
            Return _package
        End Get
        Set(ByVal value As SalesPackage)
            SetPropertyValue(Of SalesPackage)("Package", _package, value)

        End Set
    End Property
    Private _packageProduct As Products

End Class
