' Stores a named counter record that can point to one Employee and gathers AccountLedger rows
' through the Counter-AccountLedgers association. Each setter goes through SetPropertyValue, which
' stores the value and raises XPO change notification.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.ConditionalAppearance
Imports DevExpress.Persistent.Validation

<DefaultClassOptions()> _
Public Class Counter
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _counterName As String
    <Size(100)>
    Public Property CounterName() As String
        Get
            Return _counterName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CounterName", _counterName, value)
        End Set
    End Property

    Private _employee As Employee
    ''' <summary>
    ''' A plain reference with no Association attribute, so Employee gets no back-collection of
    ''' counters from this property.
    ''' </summary>
    Public Property Employee() As Employee
        Get
            Return _employee
        End Get
        Set(ByVal value As Employee)
            SetPropertyValue("Employee", _employee, value)
        End Set
    End Property

    ''' <summary>
    ''' The many side of the association. XPO fills it from the AccountLedger end that carries the
    ''' same association name.
    ''' </summary>
    <Association("Counter-AccountLedgers")>
    Public ReadOnly Property Ledgers() As XPCollection(Of AccountLedger)
        Get
            Return GetCollection(Of AccountLedger)("Ledgers")
        End Get
    End Property
End Class
