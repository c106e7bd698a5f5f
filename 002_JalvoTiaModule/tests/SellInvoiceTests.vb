Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports Xunit

Public Class SellInvoiceTests
    <Fact>
    Public Sub SavedInvoiceHasTotalsMemoNumberAndBookedTransaction()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim invoice As New SellInvoice(uow)
        Dim line1 As New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 50)}
        line1.Quantity = 2
        Dim line2 As New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Oil", 120)}
        invoice.SellRecords.Add(line1)
        invoice.SellRecords.Add(line2)
        invoice.Discount = 20
        Assert.Equal(200.0, invoice.Total)
        Assert.Equal(200D, invoice.Deposit)
        Dim card = uow.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
        Dim payment As New ModeOfPaymentInvoice(uow) With {.AccountLedger = card, .Amount = 150}
        invoice.ModeOfPaymentInvoices.Add(payment)
        Assert.Equal(150.0, invoice.Deposit)
        Assert.Equal(50D, invoice.Due)
        uow.CommitChanges()

        Dim check = store.NewUnitOfWork()
        Dim saved = check.FindObject(Of SellInvoice)(Nothing)
        Assert.Equal("N" & Today.Year & Today.Month & Today.Day & "0001", saved.MemoID)
        Assert.Equal(SellInvoice.invoicestatus.Completed, saved.Status)
        Assert.Equal(Transaction.trtype.Sell, saved.Transaction.TransactionType)
        Assert.Equal(200D, saved.Transaction.OptionalDue)
        Dim booked = saved.Transaction.ModeOfPayments.Single()
        Assert.Equal("Cash", booked.AccountLedger.AccountName)
        Assert.Equal(150D, booked.Amount)
        Assert.Equal(-50D, saved.Customer.FinalBalance)
    End Sub
End Class
