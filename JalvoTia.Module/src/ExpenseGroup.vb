' A persistent XPO expense group that owns a collection of expense heads through a named
' association. DefaultClassOptions places it in XAF navigation and reporting. The GroupName setter
' goes through SetPropertyValue, so XPO tracks the change and raises notifications.
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions>
Public Class ExpenseGroup
    Inherits BaseObject

    Sub New(session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _groupName As String
    ''' <summary>
    ''' Size(100) limits the stored column to 100 characters.
    ''' </summary>
    <Size(100)>
    Public Property GroupName() As String
        Get
            Return _groupName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("GroupName", _groupName, value)
        End Set
    End Property

    ''' <summary>
    ''' This name must match the Association attribute on ExpenseHead's reference back to the group,
    ''' or XPO cannot pair the two ends. GetCollection returns the related heads for this group.
    ''' </summary>
    <Association("ExpenseGroup-ExpenseHeads")>
    Public ReadOnly Property ExpenseHeads() As XPCollection(Of ExpenseHead)
        Get
            Return GetCollection(Of ExpenseHead)("ExpenseHeads")
        End Get
    End Property
End Class
