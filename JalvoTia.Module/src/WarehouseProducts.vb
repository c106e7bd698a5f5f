' Holds the stock record for one product in one warehouse. The stored data is an opening stock and
' the two links. The current quantity is derived by adding inflows to the opening stock and
' subtracting outflows. Each flow sums Quantity over one of the product's related record
' collections, filtered to this record's warehouse. These sums are evaluated as criteria each time
' a property is read.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()>
Public Class WarehouseProducts
    Inherits BaseObject
    Public Sub New(session As Session)
        MyBase.New(Session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Useful for setting default values.
        PrimaryStock = 0
        'Place your initialization code here (do not use Task-based asynchronous programming).
        '--To execute Task-based asynchronous programming readjust the Platform property in the Project Properties window to .NET or Mixed.
        '--Then call your asynchronous methods at a convenient place in the program's execution flow. Alternatively, consider using 
        '----the Session.BeginLoadDataSet method or the the XPView.BeginLoadData method to create objects and load data asynchronously.
    End Sub
    Dim _productName As Products
    <Association("Products-WarehouseProductss")>
    Public Property ProductName As Products
        Get
            Return _productName
        End Get
        Set(value As Products)
            ' SetPropertyValue updates the field and raises change notification for the
            ' association property.
            SetPropertyValue(Of Products)("ProductName", _productName, value)
        End Set
    End Property
    Dim _wareHouseName As Warehouse
    <Association("Warehouse-WarehouseProductss")>
    Public Property WareHouseName As Warehouse
        Get
            Return _wareHouseName
        End Get
        Set(value As Warehouse)
            SetPropertyValue(Of Warehouse)("WareHouseName", _wareHouseName, value)
        End Set
    End Property
    Dim _primaryStock As Double
    Dim _totalSold As Double
    Dim _totalIn As Double
    Dim _returnFromCustomer As Double
    Dim _returnToDealer As Double
    Public Property PrimaryStock As Double
        Get
            Return _primaryStock
        End Get
        Set
            SetPropertyValue("PrimaryStock", _primaryStock, Value)
        End Set
    End Property
    ''' <summary>
    ''' Adds the three inflows and subtracts the three outflows. For example, with PrimaryStock 10,
    ''' TotalTransferIn 5, ReturnFromCustomer 1, TotalSold 4, TotalTransferOut 2 and ReturnToDealer
    ''' 0, the result is (10+5+1)-(4+2+0) = 10.
    ''' </summary>
    <PersistentAlias("(PrimaryStock+TotalTransferIn + ReturnFromCustomer) - (TotalSold + TotalTransferOut+ReturnToDealer )")>
    Public ReadOnly Property Quantity As Double
        Get
            Return EvaluateAlias("Quantity")
        End Get
    End Property
    Public ReadOnly Property TotalSold() As Double
        Get
            ' Sums Quantity over the product's sell records whose invoice warehouse equals this
            ' record's warehouse.
            Return Evaluate(CriteriaOperator.Parse("ProductName.SellRecords[SellInvoice.Warehouse==?].SUM(Quantity)", WareHouseName))
        End Get
    End Property
    Public ReadOnly Property TotalTransferIn As Double
        Get
            ' Purchases received into this warehouse are counted as inflow together with transfers
            ' into it, so both are summed here.
            Dim totalBuy = Evaluate(CriteriaOperator.Parse("ProductName.BuyRecords[PurchaseMemo.WareHouseName=?].SUM(Quantity)", WareHouseName))
            Dim totalTransferredIn = Evaluate(CriteriaOperator.Parse("ProductName.TransferredProducts[StoreTransferRecord.TransferTo=?].SUM(Quantity)", WareHouseName))
            Return totalBuy + totalTransferredIn
        End Get
    End Property
    Public ReadOnly Property TotalTransferOut As Double
        Get
            ' Sums transfers whose source warehouse is this one. The result is subtracted in
            ' Quantity.
            Return Evaluate(CriteriaOperator.Parse("ProductName.TransferredProducts[StoreTransferRecord.TransferFrom=?].SUM(Quantity)", WareHouseName))
        End Get
    End Property
    Public ReadOnly Property ReturnFromCustomer As Double
        Get
            ' Customer returns are counted only when the return header names this warehouse.
            Return Evaluate(CriteriaOperator.Parse("ProductName.ProductReturnLines[ProductReturnHead.WareHouseName==?].SUM(Quantity)", WareHouseName))
        End Get
    End Property
    Public ReadOnly Property ReturnToDealer As Double
        Get
            ' Returns to the dealer are filtered by the return header's warehouse. The result is
            ' subtracted in Quantity.
            Return Evaluate(CriteriaOperator.Parse("ProductName.ReturnToDealerLines[ReturnToDealerHead.WareHouseName==?].SUM(Quantity)", WareHouseName))
        End Get
    End Property
End Class
