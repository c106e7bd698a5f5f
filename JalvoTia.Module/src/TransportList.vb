' Keeps a transport name and address and gathers the sell invoices and advance bookings that
' reference it through two associations.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
Public Class TransportList
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _transportName As String
    ''' <summary>
    ''' RuleUniqueValue makes XAF validation refuse to save a second transport with the same name.
    ''' Size(100) sets the stored column length to 100 characters.
    ''' </summary>
    <Size(100), RuleUniqueValue>
    Public Property TransportName() As String
        Get
            Return _transportName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("TransportName", _transportName, value)
        End Set
    End Property

    Private _address As String
    <Size(100)>
    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Address", _address, value)
        End Set
    End Property

    ''' <summary>
    ''' Both collections are filled from the SellInvoice and AdvanceBooking ends of the same-named
    ''' associations. Neither property has a setter, so membership changes only through those
    ''' objects or through Add and Remove on the collection.
    ''' </summary>
    <Association("TransportList-SellInvoices")>
    Public ReadOnly Property SellInvoices() As XPCollection(Of SellInvoice)
        Get
            Return GetCollection(Of SellInvoice)("SellInvoices")
        End Get
    End Property

    <Association("TransportList-AdvanceBookings")>
    Public ReadOnly Property Bookings() As XPCollection(Of AdvanceBooking)
        Get
            Return GetCollection(Of AdvanceBooking)("Bookings")
        End Get
    End Property

End Class
