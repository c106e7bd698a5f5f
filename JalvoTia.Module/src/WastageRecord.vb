' Records wasted stock for a product, stamped with a creation time and the creating employee.
' While the user edits, OnChanged copies the product's LPR and recomputes Quantity in pieces from
' the box and piece counts. TotalPurchasedValue is derived as Quantity times LPR. CreatedBy is set
' once at construction through the backing field and is read-only afterwards.
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class WastageRecord
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The clock is UTC shifted by a fixed six hours, not the machine's local time zone, so it
        ' follows no daylight-saving rule.
        RecordDate = DateTime.UtcNow.AddHours(6)
        ' Looks up the Employee whose key is the current security user's id. GetObjectByKey
        ' returns Nothing when there is none. Writing the field directly raises no change
        ' notification.
        _createdBy = Session.GetObjectByKey(Of Employee)(SecuritySystem.CurrentUserId)
    End Sub

    Protected Overrides Sub OnChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.OnChanged(propertyName, oldValue, newValue)

        ' Loading and saving are skipped so that stored LPR and Quantity are not replaced by the
        ' product's current values.
        If Not IsSaving AndAlso Not IsLoading Then
            If propertyName = "Product" Then

                If Not IsNothing(newValue) Then
                    ' LPR is copied at selection time, so later changes to the product's LPR leave
                    ' this record unchanged.
                    LPR = CType(newValue, Products).LPR
                    Quantity = (BoxQuantity * CType(newValue, Products).BoxToPcs) + PCSQuantity
                End If

            ElseIf propertyName = "PCSQuantity" OrElse propertyName = "BoxQuantity" Then

                ' Without a product there is no BoxToPcs factor, so Quantity keeps its last value.
                If Not Product Is Nothing Then
                    ' Pieces: 2 boxes of 12 plus 3 pieces gives 27.
                    Quantity = (BoxQuantity * Product.BoxToPcs) + PCSQuantity
                End If

            End If

        End If
    End Sub


    Private _recordDate As DateTime

    Public Property RecordDate() As DateTime
        Get
            Return _recordDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("RecordDate", _recordDate, value)
        End Set
    End Property

    Private _product As Products

    <Association("Products-WastageRecords")>
    Public Property Product() As Products
        Get
            Return _product
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Product", _product, value)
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
            Return _Quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Quantity", _Quantity, value)
        End Set
    End Property

    Private _lpr As Decimal

    Public Property LPR() As Decimal
        Get
            Return _lpr
        End Get
        Set(ByVal value As Decimal)
            SetPropertyValue("LPR", _lpr, value)
        End Set
    End Property

    ''' <summary>
    ''' Quantity 27 at LPR 15.50 gives 418.50. The alias also lets criteria and sorting use this
    ''' value.
    ''' </summary>
    <PersistentAlias("Quantity*LPR")>
    Public ReadOnly Property TotalPurchasedValue() As Decimal
        Get
            Return CDec(EvaluateAlias("TotalPurchasedValue"))
        End Get
    End Property

    ''' <summary>
    ''' The alias targets the persisted field, so criteria on CreatedBy can be evaluated even though
    ''' the property has no setter.
    ''' </summary>
    <PersistentAlias("_createdBy")>
    Public ReadOnly Property CreatedBy() As Employee
        Get
            Return _createdBy
        End Get
    End Property

    ''' <summary>
    ''' Persistent gives the field's storage the name "CreatedBy". The field is public, so code
    ''' outside the class can also assign it.
    ''' </summary>
    <PersistentAttribute("CreatedBy")>
    Public _createdBy As Employee

    Private _notes As String

    <Size(100)>
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Notes", _notes, value)
        End Set
    End Property

End Class
