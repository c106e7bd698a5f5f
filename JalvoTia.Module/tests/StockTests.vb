Imports Xunit

Public Class StockTests
    <Fact>
    Public Sub StockFollowsPurchaseSaleReturnWastageAndCount()
        ' Stock is counted in pieces. The product starts with 4 pieces, and each document line
        ' below adds to that count or takes from it.
        Dim uow = New TestStore().NewUnitOfWork()
        Dim product = TestStore.NewProduct(uow, "Tea", 20)
        product.BoxToPcs = 6
        product.PrimaryStock = 4
        Dim memo As New PurchaseMemo(uow)
        memo.BuyRecords.Add(New BuyRecords(uow) With {.Products = product, .Rate = 11, .Quantity = 20, .BonusQuantity = 2})
        Dim invoice As New SellInvoice(uow)
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = product, .Quantity = 5})
        Dim customerReturn As New ProductReturn(uow) With {.Customer = invoice.Customer}
        customerReturn.ProductReturnLines.Add(New ProductReturnLines(uow) With {.Products = product, .Quantity = 3})
        uow.CommitChanges()
        ' 4 at start + 20 bought + 2 bonus − 5 sold + 3 returned by the customer = 24.
        Assert.Equal(24.0, product.InStock)

        Dim waste As New WastageRecord(uow) With {.Product = product, .PCSQuantity = 2}
        Assert.Equal(20D, waste.TotalPurchasedValue)
        ' Making the wastage record is enough to take its 2 pieces off, with no commit between: 24
        ' − 2 = 22.
        Assert.Equal(22.0, product.InStock)
        ' With 6 pieces to a box, 3 boxes and 1 piece make 19 pieces. Against 22 in stock the
        ' difference is −3, and stock becomes the counted 19.
        Dim count As New StockAdjustment(uow) With {.Product = product, .FoundBoxQuantity = 3, .FoundPcsQuantity = 1}
        Assert.Equal(-3.0, count.Difference)
        Assert.Equal(19.0, product.InStock)
    End Sub

    <Fact>
    Public Sub WarehouseStockCountsOnlyThatWarehousesMovements()
        Dim uow = New TestStore().NewUnitOfWork()
        Dim product = TestStore.NewProduct(uow, "Salt", 10)
        Dim memo As New PurchaseMemo(uow)
        memo.BuyRecords.Add(New BuyRecords(uow) With {.Products = product, .Quantity = 20})
        Dim invoice As New SellInvoice(uow)
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = product, .Quantity = 5})
        Dim customerReturn As New ProductReturn(uow)
        customerReturn.ProductReturnLines.Add(New ProductReturnLines(uow) With {.Products = product, .Quantity = 3})
        Dim dealerReturn As New ReturntoDealer(uow)
        dealerReturn.ReturnToDealerLines.Add(New ReturnToDealerLines(uow) With {.Products = product, .Quantity = 1})
        Dim branch As New Warehouse(uow) With {.StoreHouseName = "Branch"}
        Dim transfer As New StoreTransfer(uow) With {.TransferTo = branch}
        transfer.ProductsTransferred.Add(New TransferredProducts(uow) With {.ProductName = product, .Quantity = 4})
        ' The main row uses the memo's own warehouse and starts at 10: 10 + 20 bought − 5 sold + 3
        ' returned − 1 sent back to the dealer − 4 transferred out = 23. The branch row counts
        ' only the 4 transferred in.
        Dim main As New WarehouseProducts(uow) With {.ProductName = product, .WareHouseName = memo.WareHouseName, .PrimaryStock = 10}
        Dim atBranch As New WarehouseProducts(uow) With {.ProductName = product, .WareHouseName = branch}
        Assert.Equal(23.0, main.Quantity)
        Assert.Equal(4.0, atBranch.Quantity)
    End Sub

    <Fact>
    Public Sub AveragePurchaseRateWeighsOldAndNewStock()
        ' The final rate weighs the old and new lots by quantity: (10 × 50 + 30 × 60) / (10 + 30)
        ' = 2300 / 40 = 57.5.
        Dim apr As New ProductsAPR(New TestStore().NewUnitOfWork()) With {.OldQuantity = 10, .OldAPR = 50, .NewRate = 60, .NewQuantity = 30}
        Assert.Equal(57.5D, apr.FinalAPR)
    End Sub

    <Fact>
    Public Sub LedgerDayClosesAndCategoryCountsItsProducts()
        Dim uow = New TestStore().NewUnitOfWork()
        ' The closing balance adds the ins and transfers in and subtracts the outs, transfers out
        ' and expenses: 1000 + 500 + 200 − 300 − 100 − 50 = 1250.
        Dim day As New DailyLedgerState(uow) With {._initialBalance = 1000, ._totalIn = 500, ._totalTransferIn = 200,
            ._totalOut = 300, ._totalTransferOut = 100, ._totalExpense = 50}
        Assert.Equal(1250D, day.ClosingBalance)
        Dim food As New Category(uow) With {.CategoryName = "Food"}
        ' Both products exist only in the unscommitted unit of work, yet the category is expected
        ' to count them.
        TestStore.NewProduct(uow, "Rice", 1).Category = food
        TestStore.NewProduct(uow, "Oil", 1).Category = food
        Assert.Equal(2, food.ProductCount)
    End Sub
End Class
