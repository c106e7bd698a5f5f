Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.BaseImpl.PermissionPolicy
Imports DevExpress.Xpo

''' <summary>
''' The application's security role (SecurityStrategy.RoleType).
''' </summary>
<DefaultClassOptions()>
Public Class EmployeeRole
    Inherits PermissionPolicyRole

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Many-to-many: Employee.EmployeeRoles carries the same association name.
    ''' </summary>
    <Association("Employees-EmployeeRoles")>
    Public ReadOnly Property Employees() As XPCollection(Of Employee)
        Get
            Return GetCollection(Of Employee)("Employees")
        End Get
    End Property
End Class
