Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' An expense category. The first heads are read from ExpenseHead.txt, one per line.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("ExpenseName")>
Public Class ExpenseHead
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs the session so the head is tracked and saved by its unit of work.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs only for newly created heads; nothing is defaulted, so ExpenseName and ExpenseType
    ''' start as Nothing.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _expenseName As String
    ''' <summary>
    ''' Size(100) sets the column length to 100 characters, so longer names do not fit the column.
    ''' </summary>
    <Size(100)>
    Public Property ExpenseName() As String
        Get
            Return _expenseName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ExpenseName", _expenseName, value)
        End Set
    End Property

    Private _expenseType As String
    ''' <summary>
    ''' Printed in the ledger report as "Expense [type] [subject]".
    ''' </summary>
    <Size(100)>
    Public Property ExpenseType() As String
        Get
            Return _expenseType
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ExpenseType", _expenseType, value)
        End Set
    End Property

    Private _expenseGroup As ExpenseGroup
    ''' <summary>
    ''' Reference side of a one-to-many link; ExpenseGroup exposes a collection with the same
    ''' association name, and XPO adds or removes this head there when the reference changes.
    ''' </summary>
    <Association("ExpenseGroup-ExpenseHeads")>
    Public Property ExpenseGroup() As ExpenseGroup
        Get
            Return _expenseGroup
        End Get
        Set(ByVal value As ExpenseGroup)
            SetPropertyValue("ExpenseGroup", _expenseGroup, value)
        End Set
    End Property
End Class
