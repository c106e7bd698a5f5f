Imports DevExpress.Data.Filtering
Imports Xunit

Public Class PurchaseTests
    <Fact>
    Public Sub CompletedMemoSetsProductCostAndStockAndBooksTransaction()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim product = TestStore.NewProduct(uow, "Rice", 50)
        product.BoxToPcs = 1
        ' This memo's status is left at its default and is expected to take effect, while the memo
        ' marked Pending is expected to change neither the product nor the payments.
        Dim memo As New PurchaseMemo(uow) With {.Dealer = New Dealer(uow) With {.DealerName = "Acme", .MobileNumber = "017"},
            .MemoID = "P1", .MiscExpense = 10, .Discount = 5, .Deposit = 300}
        memo.BuyRecords.Add(New BuyRecords(uow) With {.Products = product, .Rate = 40, .Quantity = 10})
        Dim pending As New PurchaseMemo(uow) With {.PurchaseMemoStatus = PurchaseMemo.MemoStatus.Pending}
        pending.BuyRecords.Add(New BuyRecords(uow) With {.Products = product, .Rate = 99, .Quantity = 7})
        uow.CommitChanges()

        Dim saved = store.NewUnitOfWork().FindObject(Of PurchaseMemo)(CriteriaOperator.Parse("MemoID = 'P1'"))
        Dim bought = saved.BuyRecords.Single().Products
        ' The product takes the completed memo's rate of 40 as LPR; with a BoxToPcs of 1 the box
        ' purchase rate is also 40, and the stock counts only the 10 bought here, not the pending
        ' memo's 7.
        Assert.Equal(40.0, bought.LPR)
        Assert.Equal(40D, bought.BoxPurchaseRate)
        Assert.Equal("Acme(017)", bought.LastPurchasedFrom)
        Assert.Equal(10.0, bought.InStock)
        Assert.Equal("Purchase from Acme MemoID P1", saved.Transaction.TransactionSummary)
        ' 405 is 10 × 40 = 400, plus the misc expense of 10, less the discount of 5; the dealer's
        ' final stand of 105 is that amount less the 300 deposit.
        Assert.Equal(405D, saved.Transaction.OptionalDeposit)
        Assert.Equal(105D, saved.Dealer.FinalStand)
        Assert.Empty(pending.Transaction.ModeOfPayments)

        Dim unsigned As New PurchaseMemo(uow) With {.Dealer = memo.Dealer, .Deposit = 20}
        ' With the memo's employee field cleared, the deposit is expected to be booked on the Cash
        ' ledger.
        unsigned._employee = Nothing
        uow.CommitChanges()
        Assert.Equal("Cash", unsigned.Transaction.ModeOfPayments.Single().AccountLedger.AccountName)
    End Sub

    ''' <summary>A line takes the chosen product's rates, and its piece count follows the product's box size.</summary>
    <Fact>
    Public Sub LinesFollowTheProductChosenLast()
        Dim uow = New TestStore().NewUnitOfWork()
        Dim salt = TestStore.NewProduct(uow, "Salt", 5)
        Dim soap = TestStore.NewProduct(uow, "Soap", 10)
        soap.BoxToPcs = 12
        soap.BoxSellRate = 120
        soap.Discount = 5
        soap.DefaultPurchaseRate = 8
        ' A new purchase line takes the product's DefaultPurchaseRate as its rate.
        Assert.Equal(8D, New BuyRecords(uow) With {.Products = soap}.Rate)
        Dim back As New ReturnToDealerLines(uow) With {.Products = salt, .Discount = 5, .BoxQuantity = 2, .PCSQuantity = 3}
        ' Switching the product recounts the pieces with the new box size: 2 boxes × 12 + 3 pieces
        ' = 27. A discount of 5 percent on the box sell rate of 120 gives the 6 per box.
        back.Products = soap
        Assert.Equal(27.0, back.Quantity)
        Assert.Equal(6D, back.DiscountAmountBox)
        Dim waste As New WastageRecord(uow) With {.BoxQuantity = 2, .PCSQuantity = 3}
        ' The wastage record recounts the same way when its product is set after the quantities.
        waste.Product = soap
        Assert.Equal(27.0, waste.Quantity)
    End Sub

    <Fact>
    Public Sub PurchaseLineSpreadsDiscountOverBonusAndAddsMiscExpense()
        Dim uow = New TestStore().NewUnitOfWork()
        Dim line As New BuyRecords(uow) With {.Products = TestStore.NewProduct(uow, "Oil", 100), .Rate = 100, .Discount = 10,
            .Quantity = 10, .BonusQuantity = 2, .MiscExpense = 5}
        ' The expected figures fit this trace: the rate of 100 less 10 is 90, spread over 12
        ' pieces for the 10 paid is 90 × 10 / 12 = 75, and adding the misc expense of 5 gives 80.
        ' The total is 10 × 90 + 10 × 5 = 950, and 25 is the percent by which the sell rate of 100
        ' stands above 80.
        Assert.Equal(80D, line.EffectiveRate)
        Assert.Equal(950D, line.Total)
        Assert.Equal(25.0, line.ProbablePP)
    End Sub

    <Fact>
    Public Sub ReturnToDealerTotalsBoxesAndPiecesAndBooksTransaction()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim product = TestStore.NewProduct(uow, "Soap", 0)
        product.BoxToPcs = 12
        product.BoxSellRate = 120
        Dim back As New ReturntoDealer(uow) With {.Dealer = New Dealer(uow) With {.DealerName = "Acme"}, .MemoID = "R1", .Discount = 6.5, .Deposit = 100}
        back.ReturnToDealerLines.Add(New ReturnToDealerLines(uow) With {.Products = product, .Discount = 5, .BoxQuantity = 2, .PCSQuantity = 3})
        ' The expected 250: 2 boxes at 120 less 5 percent make 228, 3 pieces at 120 / 12 = 10 less
        ' 5 percent make 28.5, and 256.5 less the memo discount of 6.5 is 250.
        Assert.Equal(250.0, back.Total)
        uow.CommitChanges()

        Dim booked = store.NewUnitOfWork().FindObject(Of ReturntoDealer)(Nothing).Transaction
        Assert.Equal(Transaction.trtype.ReturnToDealer, booked.TransactionType)
        Assert.Equal("Return to Acme MemoID R1", booked.TransactionSummary)
        Assert.Equal(250D, booked.OptionalDue)
        ' The return is booked as 250 due, and the dealer's final stand is the 100 deposit less
        ' the 250 returned, −150.
        Assert.Equal(-150D, booked.Dealer.FinalStand)
    End Sub
End Class
