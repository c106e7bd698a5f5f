Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Validation

''' <summary>
''' Holds one line item of an advance booking: a product, quantity, rate and percentage discount,
''' plus a Total computed from them. Choosing a product fills Rate and Discount from it, and those
''' setters in turn touch the parent. Quantity, Rate and Discount each ask the parent AdvanceBooking
''' to evaluate its Total alias when they change during editing. That parent Total is the sum of
''' line totals minus the booking-level discount.
''' </summary>
<DefaultClassOptions()>
Public Class AdvanceBookingLines
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New lines start at quantity 1.
        Quantity = 1
    End Sub
    Private _products As Products
    <Size(100)>
    Public Property Products As Products
        Get
            Return _products
        End Get
        Set(ByVal value As Products)
            ' Picking a product copies its SellRate and Discount into the line. Later edits to
            ' the product do not reach existing lines, and loading from the database does not
            ' overwrite stored values.
            SetPropertyValue(NameOf(Products), _products, value)
            If Not IsLoading Then
                If Not IsSaving Then
                    If Not value Is Nothing Then
                        ' Rate and Discount are set through their properties, not their fields, so
                        ' each also runs the parent Total evaluation.
                        Rate = Convert.ToDouble(Products.SellRate)
                        Discount = Products.Discount
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Quantity is Double, so fractional quantities are accepted; a quantity of 0 makes the line
    ''' Total 0.
    ''' </summary>
    Private _quantity As Double
    Public Property Quantity As Double
        Get
            Return _quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(NameOf(Quantity), _quantity, value)
            ' Changes while loading or saving, or on a line with no parent booking, skip the
            ' parent Total evaluation.
            If Not IsLoading Then
                If Not IsSaving Then
                    If Not AdvanceBooking Is Nothing Then
                        AdvanceBooking.EvaluateAlias("Total")
                    End If
                End If

            End If
        End Set
    End Property
    Private _rate As Double
    Public Property Rate As Double
        Get
            Return _rate
        End Get
        Set(ByVal value As Double)
            ' Uses the same guard as Quantity; a rate of 0 makes the line Total 0 whatever the
            ' discount.
            SetPropertyValue(NameOf(Rate), _rate, value)
            If Not IsLoading Then
                If Not IsSaving Then
                    If Not Me.AdvanceBooking Is Nothing Then
                        Me.AdvanceBooking.EvaluateAlias("Total")
                    End If
                End If

            End If
        End Set
    End Property
    Private _discount As Double
    Public Property Discount As Double
        Get
            Return _discount
        End Get
        Set(ByVal value As Double)
            ' A discount of 100 makes the line Total 0, and a value above 100 makes it negative.
            SetPropertyValue(NameOf(Discount), _discount, value)
            If Not IsLoading Then
                If Not IsSaving Then
                    If Not AdvanceBooking Is Nothing Then
                        AdvanceBooking.EvaluateAlias("Total")
                    End If
                End If

            End If
        End Set
    End Property
    Private _total As Double
    ''' <summary>
    ''' Discount is a percentage of Rate. For example, rate 200, discount 10 and quantity 3 give
    ''' (200 - 20) * 3 = 540.
    ''' </summary>
    <PersistentAlias("(Rate - ((Discount/100) * Rate))  * Quantity")>
    Public ReadOnly Property Total As Double
        Get
            Return EvaluateAlias("Total")
        End Get
    End Property
    Private _advanceBooking As AdvanceBooking
    <Association("AdvanceBooking-AdvanceBookingLiness")>
    Public Property AdvanceBooking As AdvanceBooking
        Get
            Return _advanceBooking
        End Get
        Set(ByVal value As AdvanceBooking)
            ' Through the XPO association, setting this adds the line to that booking's
            ' AdvanceBookingLines and removes it from the previous booking's collection.
            SetPropertyValue(NameOf(AdvanceBooking), _advanceBooking, value)
        End Set
    End Property
End Class
