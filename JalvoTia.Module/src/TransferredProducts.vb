Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' One product line of a store transfer, in pieces.
''' </summary>
<DefaultClassOptions()>
Public Class TransferredProducts
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Nothing is initialised, so a new line has Quantity 0 and no product or transfer until they
    ''' are assigned.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _productName As Products
    ''' <summary>
    ''' Pairs with a collection on Products under the same name, so setting ProductName also lists
    ''' this line under that product.
    ''' </summary>
    <Association("Products-TransferredProductss")>
    Public Property ProductName() As Products
        Get
            Return _productName
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("ProductName", _productName, value)
        End Set
    End Property

    Private _quantity As Double
    ''' <summary>
    ''' Counted in pieces as a Double, like SellRecord's Quantity; nothing here limits its sign or
    ''' range.
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Return _quantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Quantity", _quantity, value)
        End Set
    End Property

    Private _storeTransferRecord As StoreTransfer
    ''' <summary>
    ''' This is the back end of StoreTransfer.ProductsTransferred, which is Aggregated, so the line
    ''' is deleted together with its transfer.
    ''' </summary>
    <Association("StoreTransfer-TransferredProductss")>
    Public Property StoreTransferRecord() As StoreTransfer
        Get
            Return _storeTransferRecord
        End Get
        Set(ByVal value As StoreTransfer)
            SetPropertyValue("StoreTransferRecord", _storeTransferRecord, value)
        End Set
    End Property
End Class
