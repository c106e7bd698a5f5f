' Persists a department with a name of up to 100 characters. It is the parent end of two
' associations: its sub-departments and its products.
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class Department
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _departmentName As String

    <Size(100)>
    Public Property DepartmentName() As String
        Get
            Return _DepartmentName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DepartmentName", _DepartmentName, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO pairs this collection with SubDepartment.Department by the shared name
    ''' "Department-SubDepartments". Assigning a SubDepartment's Department puts it in this list.
    ''' </summary>
    <Association("Department-SubDepartments")>
    Public ReadOnly Property SubDepartments() As XPCollection(Of SubDepartment)
        Get
            Return GetCollection(Of SubDepartment)("SubDepartments")
        End Get
    End Property
    ''' <summary>
    ''' Same pattern for products, matched on "Department-Products". The string passed to
    ''' GetCollection must equal the property name.
    ''' </summary>
    <Association("Department-Products")>
    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("Products")
        End Get
    End Property
End Class
