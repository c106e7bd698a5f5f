Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports Xunit

Public Class SellInvoiceTests
    <Fact>
    Public Sub SavedInvoiceHasTotalsMemoNumberAndBookedTransaction()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim invoice As New SellInvoice(uow)
        ' Rice at 2 × 50 = 100 and oil at 120 with no quantity set, which the total counts once,
        ' less the discount of 20, give 200.
        Dim line1 As New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 50)}
        line1.Quantity = 2
        Dim line2 As New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Oil", 120)}
        invoice.SellRecords.Add(line1)
        invoice.SellRecords.Add(line2)
        invoice.Discount = 20
        Assert.Equal(200.0, invoice.Total)
        ' With no payment row the deposit follows the total; once a payment row is added, it
        ' follows the payments instead.
        Assert.Equal(200D, invoice.Deposit)
        Dim card = uow.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
        Dim payment As New ModeOfPaymentInvoice(uow) With {.AccountLedger = card, .Amount = 150}
        invoice.ModeOfPaymentInvoices.Add(payment)
        Assert.Equal(150.0, invoice.Deposit)
        Assert.Equal(50D, invoice.Due)
        uow.CommitChanges()

        Dim check = store.NewUnitOfWork()
        Dim saved = check.FindObject(Of SellInvoice)(Nothing)
        ' The memo number is N, then the day as yyyyMMdd, then a four-digit serial for that day.
        Assert.Equal("N" & Today.ToString("yyyyMMdd") & "0001", saved.MemoID)
        Assert.Equal(SellInvoice.invoicestatus.Completed, saved.Status)
        Assert.Equal(Transaction.trtype.Sell, saved.Transaction.TransactionType)
        ' The transaction's due is the invoice total, and the payment is booked under it; the
        ' customer ends at the 150 paid less 200, which is −50.
        Assert.Equal(200D, saved.Transaction.OptionalDue)
        Dim booked = saved.Transaction.ModeOfPayments.Single()
        Assert.Equal("Cash", booked.AccountLedger.AccountName)
        Assert.Equal(150D, booked.Amount)
        Assert.Equal(-50D, saved.Customer.FinalBalance)
    End Sub

    <Fact>
    Public Sub InvoiceReactsToCustomerDiscountTemplateAndRewardPoints()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim customer As New Customer(uow) With {.BuyerName = "Karim", .MobileNumber = "017", .DefaultDiscountPercent = 10, .InitialDeposit = 100}
        uow.CommitChanges()
        Dim invoice As New SellInvoice(uow)
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 250), .Quantity = 2})
        invoice.Customer = customer
        ' Setting the customer brings in his default discount percent: 10 percent of 2 × 250 = 500
        ' is 50, and the deposit is 450 less his earlier balance of 100.
        Assert.Equal(10.0, invoice.SpecialCustomerDiscount)
        Assert.Equal(50D, invoice.Discount)
        Assert.Equal(350.0, invoice.Deposit)
        invoice.SpecialDiscountTemplate = SellInvoice.scdvalue.Medium
        ' The Medium template replaces the discount with 25, so the deposit becomes 500 − 25 − 100
        ' = 375.
        Assert.Equal(25D, invoice.Discount)
        Assert.Equal(375.0, invoice.Deposit)
        invoice.UsedRewardPoint = 20
        ' Reward points come off the deposit one for one: 375 − 20 = 355.
        Assert.Equal(355.0, invoice.Deposit)
        ' Changing the percent recomputes the discount, 0.5 percent of 500 = 2.5, and clears the
        ' reward points used.
        invoice.SpecialCustomerDiscount = 0.5
        Assert.Equal(2D, invoice.Discount) ' 2.5 rounds to even
        Assert.Equal(0, invoice.UsedRewardPoint)
        uow.CommitChanges()

        ' loading a saved invoice sets its members without these reactions
        Dim saved = store.NewUnitOfWork().GetObjectByKey(Of SellInvoice)(invoice.Oid)
        Assert.Equal(100D, saved.CustomerPreviousBalance)
        Assert.Equal(invoice.Deposit, saved.Deposit)
    End Sub

    <Fact>
    Public Sub InvoiceSerialRestartsForEachDayKey()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        ' Each saved invoice takes its serial from the distributed id generator under the day's
        ' key, so the second invoice saved today is number 2.
        Dim first As New SellInvoice(uow)
        uow.CommitChanges()
        Dim second As New SellInvoice(uow)
        uow.CommitChanges()
        Dim day = "N" & Today.ToString("yyyyMMdd")
        Assert.Equal(day & "0001", first.MemoID)
        Assert.Equal(day & "0002", second.MemoID)
        Assert.Equal(2, second.SerialNo)
        ' The key for another day has given out no ids yet, so its first number is 1 and the
        ' serial starts again for that day.
        Assert.Equal(1, DistributedIdGeneratorHelper.Generate(store.DataLayer, "Invoice-" & Today.AddDays(1).ToShortDateString(), "RALLARIXShopManagement"))
    End Sub

    ''' <summary>The deposit follows the customer, the cash paid and the discount as they were last set.</summary>
    <Fact>
    Public Sub DepositFollowsTheLastCustomerCashAndDiscount()
        Dim uow = New TestStore().NewUnitOfWork()
        Dim karim As New Customer(uow) With {.BuyerName = "Karim", .MobileNumber = "017", .InitialDeposit = 100}
        uow.CommitChanges()
        Dim invoice As New SellInvoice(uow)
        Dim walkIn = invoice.Customer
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 400), .Quantity = 2})
        ' Karim brings a previous balance of 100, so the 2 × 400 = 800 becomes a deposit of 700;
        ' switching back to the walk-in customer restores 800.
        invoice.Customer = karim
        Assert.Equal(700D, invoice.Deposit)
        invoice.Customer = walkIn
        Assert.Equal(800D, invoice.Deposit)
        invoice.TotalCashPaid = 700
        ' The cash paid that was set last, 600, becomes the deposit.
        invoice.TotalCashPaid = 600
        Assert.Equal(600D, invoice.Deposit)
        invoice.UsedRewardPoint = 20
        ' Setting the discount last recomputes the deposit as 800 − 10 = 790; neither the cash
        ' paid nor the 20 reward points set just before show in it.
        invoice.Discount = 10
        Assert.Equal(790D, invoice.Deposit)
    End Sub
End Class
