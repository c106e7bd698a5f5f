Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.BaseImpl.PermissionPolicy
Imports DevExpress.Xpo

''' <summary>
''' The application's security user (SecurityStrategy.UserType). Its roles are the EmployeeRoles
''' collection.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("UserName")>
Public Class Employee
    Inherits PermissionPolicyUser

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _firstName As String
    <Size(100)>
    Public Property FirstName() As String
        Get
            Return _firstName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("FirstName", _firstName, value)
        End Set
    End Property

    Private _lastName As String
    <Size(100)>
    Public Property LastName() As String
        Get
            Return _lastName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LastName", _lastName, value)
        End Set
    End Property

    ''' <summary>
    ''' Example: "Rahim" and "Uddin" give "Rahim Uddin"; a missing part leaves no stray space.
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Return (FirstName & " " & LastName).Trim()
        End Get
    End Property

    ''' <summary>
    ''' The counter whose Employee is this user. Counter.Employee is the only stored link, so this
    ''' is looked up rather than kept twice.
    ''' </summary>
    Public ReadOnly Property Counter() As Counter
        Get
            Return Session.FindObject(Of Counter)(CriteriaOperator.Parse("Employee.Oid = ?", Oid))
        End Get
    End Property

    Private _warehouseName As Warehouse
    ''' <summary>
    ''' New invoices, memos, bookings and returns take their warehouse from here.
    ''' </summary>
    <Association("Warehouse-Employees")>
    Public Property WarehouseName() As Warehouse
        Get
            Return _warehouseName
        End Get
        Set(ByVal value As Warehouse)
            SetPropertyValue("WarehouseName", _warehouseName, value)
        End Set
    End Property

    Private _disableFilterAutomation As Boolean
    ''' <summary>
    ''' When True, the product search in invoices does not auto-open results for this user.
    ''' </summary>
    Public Property DisableFilterAutomation() As Boolean
        Get
            Return _disableFilterAutomation
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DisableFilterAutomation", _disableFilterAutomation, value)
        End Set
    End Property

    ''' <summary>
    ''' Many-to-many: EmployeeRole.Employees carries the same association name.
    ''' </summary>
    <Association("Employees-EmployeeRoles")>
    Public ReadOnly Property EmployeeRoles() As XPCollection(Of EmployeeRole)
        Get
            Return GetCollection(Of EmployeeRole)("EmployeeRoles")
        End Get
    End Property

    ''' <summary>
    ''' The roles the security system checks are the EmployeeRoles.
    ''' </summary>
    Public Overrides ReadOnly Property Roles() As IList(Of ISecurityRole)
        Get
            Return EmployeeRoles.Cast(Of ISecurityRole)().ToList()
        End Get
    End Property

    <Association("Employee-Transactions")>
    Public ReadOnly Property Transactions() As XPCollection(Of Transaction)
        Get
            Return GetCollection(Of Transaction)("Transactions")
        End Get
    End Property

    <Association("Employee-DailyLedgerStates")>
    Public ReadOnly Property DailyLedgerStates() As XPCollection(Of DailyLedgerState)
        Get
            Return GetCollection(Of DailyLedgerState)("DailyLedgerStates")
        End Get
    End Property
End Class
