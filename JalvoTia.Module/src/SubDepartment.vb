' Persists a sub-department with a name of up to 100 characters. It sits between Department, its
' parent through "Department-SubDepartments", and the Products linked to it through
' "SubDepartment-Products".
Imports System.ComponentModel
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

<DefaultClassOptions()>
Public Class SubDepartment
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _subDepartmentName As String

    <Size(100)>
    Public Property SubDepartmentName() As String
        Get
            Return _SubDepartmentName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SubDepartmentName", _SubDepartmentName, value)
        End Set
    End Property

    Private _department As Department

    ''' <summary>
    ''' Reference end of the parent link. Setting it adds this sub-department to that Department's
    ''' SubDepartments collection.
    ''' </summary>
    <Association("Department-SubDepartments")>
    Public Property Department() As Department
        Get
            Return _department
        End Get
        Set(ByVal value As Department)
            SetPropertyValue(Of Department)("Department", _department, value)
        End Set
    End Property
    ''' <summary>
    ''' The name passed to GetCollection must equal the property name for XPO to resolve the
    ''' association.
    ''' </summary>
    <Association("SubDepartment-Products")>
    Public ReadOnly Property Products() As XPCollection(Of Products)
        Get
            Return GetCollection(Of Products)("Products")
        End Get
    End Property
End Class
