Imports Xunit

Public Class CustomerTests
    <Fact>
    Public Sub AdvanceBookingIsNumberedTotalledAndBooked()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim product = TestStore.NewProduct(uow, "Cake", 200)
        product.Discount = 10
        ' The booking's customer is the one customer the store already holds, which the booked
        ' summary names Walk In Customer.
        Dim booking As New AdvanceBooking(uow) With {.Customer = uow.FindObject(Of Customer)(Nothing), .Discount = 40, .Deposit = 200}
        booking.AdvanceBookingLines.Add(New AdvanceBookingLines(uow) With {.Products = product, .Quantity = 3})
        Assert.Equal("N0000001", booking.MemoID)
        ' The expected figures: 3 × 200 = 600, less the product's 10 percent gives 540, and less
        ' the booking's discount of 40 gives 500; Due is 500 less the 200 deposit, 300.
        Assert.Equal(500.0, booking.Total)
        Assert.Equal(300.0, booking.Due)
        uow.CommitChanges()

        ' The booking is read back through a new unit of work, so only what the commit saved is
        ' checked; the walk-in customer's final balance comes out at the 200 deposit.
        Dim booked = store.NewUnitOfWork().FindObject(Of AdvanceBooking)(Nothing).Transaction
        Assert.Equal(Transaction.trtype.AdvanceBooking, booked.TransactionType)
        Assert.Equal("Advance Booking from Walk In Customer MemoID N0000001", booked.TransactionSummary)
        Assert.Equal(200D, booked.Customer.FinalBalance)
    End Sub

    <Fact>
    Public Sub CustomerGetsNumberAndStartingBalanceThatASaleDraws()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim customer As New Customer(uow) With {.BuyerName = "Karim", .MobileNumber = "017", .InitialDeposit = 100}
        ' The store already holds the walk-in customer, and the new customer is expected to take
        ' the next number, P00002.
        Assert.Equal("P00002", customer.RegistrationNumber)
        uow.CommitChanges()
        Assert.Equal(Transaction.trtype.StartingBalance, customer.Transactions.Single().TransactionType)
        Assert.Equal(100D, customer.FinalBalance)

        Dim invoice As New SellInvoice(uow) With {.Customer = customer}
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 300)})
        invoice.Deposit = 150
        uow.CommitChanges()
        Dim saved = store.NewUnitOfWork().GetObjectByKey(Of Customer)(customer.Oid)
        Assert.Equal(2, saved.Transactions.Count)
        ' The initial deposit of 100 plus the 150 paid, less the 300 sale, leaves −50, and the
        ' sale adds the second transaction.
        Assert.Equal(-50D, saved.FinalBalance)
    End Sub

    <Fact>
    Public Sub PaymentRowKeepsItsInvoicesDepositInStep()
        Dim uow = New TestStore().NewUnitOfWork()
        Dim first As New SellInvoice(uow), second As New SellInvoice(uow)
        Dim row As New ModeOfPaymentInvoice(uow) With {.Amount = 100, .SellInvoice = first}
        ' Changing a payment row's amount replaces its old amount in the invoice deposit rather
        ' than adding to it, and moving the row to another invoice takes the amount away from the
        ' first.
        row.Amount = 150
        Assert.Equal(150.0, first.Deposit)
        row.SellInvoice = second
        Assert.Equal(0.0, first.Deposit)
        Assert.Equal(150.0, second.Deposit)
        Dim withdrawal As New ReferralWithdraw(uow)
        Dim paid As New ModeOfPaymentInvoice(uow) With {.Amount = 100, .ReferralWithdrawal = withdrawal}
        ' The same kind of row also drives the amount of a referral withdrawal.
        paid.Amount = 150
        Assert.Equal(150D, withdrawal.Amount)
    End Sub
End Class
