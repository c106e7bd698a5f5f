Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' A store house. Synced copies are matched by StoreHouseName, so the name must be unique.
''' </summary>
<DefaultClassOptions()>
<XafDefaultProperty("StoreHouseName")>
Public Class Warehouse
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _storeHouseName As String
    <Size(100)>
    Public Property StoreHouseName() As String
        Get
            Return _storeHouseName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("StoreHouseName", _storeHouseName, value)
        End Set
    End Property

    ''' <summary>
    ''' The employees working from this warehouse; the other end is Employee.WarehouseName.
    ''' </summary>
    <Association("Warehouse-Employees")>
    Public ReadOnly Property Employees() As XPCollection(Of Employee)
        Get
            Return GetCollection(Of Employee)("Employees")
        End Get
    End Property

    <Association("Warehouse-WarehouseProductss")>
    Public ReadOnly Property WarehouseProducts() As XPCollection(Of WarehouseProducts)
        Get
            Return GetCollection(Of WarehouseProducts)("WarehouseProducts")
        End Get
    End Property
End Class
