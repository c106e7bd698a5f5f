Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

''' <summary>
''' A store of the test's own holding what the business objects look up when they are made: the
''' program settings, the walk-in customer and default dealer "0000", the "Cash" ledger, the main
''' warehouse and a logged-on employee.
''' </summary>
Public Class TestStore
    Implements ISecurityStrategyBase

    Public ReadOnly DataLayer As IDataLayer
    Private _userId As Object

    ''' <param name="connectionString">A file path keeps the store on disk; by default the store is in memory.</param>
    Public Sub New(Optional connectionString As String = Nothing)
        DataLayer = XpoDefault.GetDataLayer(If(connectionString, ":memory:" & Guid.NewGuid().ToString()), AutoCreateOption.DatabaseAndSchema)
        SecuritySystem.SetInstance(Me)
        Dim uow = NewUnitOfWork()
        Dim settings As New ProgramSettings(uow)
        settings.RewardPointPercentage = 1
        settings.PurchaseMemoStatus = PurchaseMemo.MemoStatus.Completed
        Dim warehouse As New Warehouse(uow) With {.StoreHouseName = "MainWarehouse"}
        Dim user As New Employee(uow) With {.UserName = "Admin", .WarehouseName = warehouse}
        Dim cash As New AccountLedger(uow) With {.AccountName = "Cash"}
        Dim walkIn As New Customer(uow) With {.BuyerName = "Walk In Customer", .MobileNumber = "0000"}
        Dim dealer As New Dealer(uow) With {.DealerName = "Default Dealer", .MobileNumber = "0000"}
        uow.CommitChanges()
        _userId = user.Oid
    End Sub

    Public Function NewUnitOfWork() As UnitOfWork
        Return New UnitOfWork(DataLayer)
    End Function

    Public Shared Function NewProduct(uow As Session, name As String, sellRate As Decimal) As Products
        Dim product As New Products(uow)
        product.ProdID = name
        product.Name = name
        product.SellRate = sellRate
        Return product
    End Function

    Public ReadOnly Property User As Object Implements ISecurityStrategyBase.User
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property UserId As Object Implements ISecurityStrategyBase.UserId
        Get
            Return _userId
        End Get
    End Property
    Public ReadOnly Property UserName As String Implements ISecurityStrategyBase.UserName
        Get
            Return "Admin"
        End Get
    End Property
End Class
