Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A group of customers. Synced groups are matched by GroupName.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("GroupName")>
Public Class CustomerGroup
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs the session so the group is tracked and saved by that session's unit of work.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs only when a new group is created, not when one is loaded, so defaults for new groups
    ''' would go here; none are set.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _groupName As String
    <Size(100)>
    Public Property GroupName() As String
        Get
            Return _groupName
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue raises the change notification and marks the group modified only
            ' when the name actually differs.
            SetPropertyValue("GroupName", _groupName, value)
        End Set
    End Property

    Private _groupDescription As String
    <Size(200)>
    Public Property GroupDescription() As String
        Get
            Return _groupDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue("GroupDescription", _groupDescription, value)
        End Set
    End Property

    ''' <summary>
    ''' The Customer side carries the same association name, and XPO keeps this collection and each
    ''' customer's group reference in step.
    ''' </summary>
    <Association("CustomerGroup-Customer")>
    Public ReadOnly Property Customers() As XPCollection(Of Customer)
        Get
            Return GetCollection(Of Customer)("Customers")
        End Get
    End Property
End Class
