' Persists a product category with a required, unique name and exposes its products and sell
' records through two XPO associations. ProductCount is a persistent alias that counts the related
' products, so it can also be used in criteria and sorting.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports System.Drawing

<DefaultClassOptions>
    <ImageName("BO_Category")>
Public Class Category
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _productCount As Integer
    Private _image As Image
    Private _categoryName As String
    ''' <summary>
    ''' XAF validation checks both rules on save, so a category name can't be empty and two
    ''' categories can't share a name.
    ''' </summary>
    <RuleRequiredField>
    <RuleUniqueValue>
    Public Property CategoryName() As String
        Get
            Return _categoryName
        End Get
        Set
            SetPropertyValue("CategoryName", _categoryName, Value)
        End Set
    End Property
    <PersistentAlias("Products.Count()")>
    Public ReadOnly Property ProductCount() As Integer
        Get
            Return EvaluateAlias("ProductCount")
        End Get
    End Property
    ''' <summary>
    ''' The association name must match the one declared on the Products side, and the GetCollection
    ''' argument must equal this property's name.
    ''' </summary>
    <Association("Products-Category")>
    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("Products")
        End Get
    End Property
    <Association("Category-SellRecords")>
    Public ReadOnly Property SellRecords() As XPCollection(Of SellRecord)
        Get
            Return GetCollection(Of SellRecord)("SellRecords")
        End Get
    End Property
End Class
