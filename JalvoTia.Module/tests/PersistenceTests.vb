Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports Xunit

Public Class PersistenceTests
    <Fact>
    Public Sub AnotherUnitOfWorkSeesOnlyCommittedWork()
        Dim store As New TestStore()
        Dim writer = store.NewUnitOfWork()
        Dim tea = CriteriaOperator.Parse("Name = 'Tea'")
        Dim product = TestStore.NewProduct(writer, "Tea", 10)
        Assert.Same(product, writer.FindObject(Of Products)(PersistentCriteriaEvaluationBehavior.InTransaction, tea))
        Assert.Null(writer.FindObject(Of Products)(tea))
        Assert.Null(store.NewUnitOfWork().FindObject(Of Products)(PersistentCriteriaEvaluationBehavior.InTransaction, tea))
        writer.CommitChanges()
        ' An uncommitted change stays invisible to a fresh unit of work, which still reads 10,
        ' until the same writer commits again.
        product.SellRate = 12
        Assert.Equal(10D, store.NewUnitOfWork().FindObject(Of Products)(tea).SellRate)
        writer.CommitChanges()
        Assert.Equal(12D, store.NewUnitOfWork().FindObject(Of Products)(tea).SellRate)
    End Sub

    <Fact>
    Public Sub AnEditIsAnnouncedUnderTheEditedMember()
        Dim name As New GenericName(New TestStore().NewUnitOfWork())
        Dim announced As New List(Of String)
        AddHandler name.PropertyChanged, Sub(s, e) announced.Add(e.PropertyName)
        name.dp = "Paracetamol"
        ' The list must hold exactly one entry, so the setter raises PropertyChanged once, under
        ' the member name dp.
        Assert.Equal({"dp"}, announced)
    End Sub

    <Fact>
    Public Sub DeletedInvoiceIsHiddenUntilItsGCRecordIsCleared()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim invoice As New SellInvoice(uow)
        Dim customer = invoice.Customer
        uow.CommitChanges()
        ' Delete is a deferred deletion here: the row stays in the store with its GCRecord set,
        ' and the invoice leaves the customer's collection at once, before any commit.
        invoice.Delete()
        Assert.Empty(customer.SellInvoices)
        uow.CommitChanges()

        Dim check = store.NewUnitOfWork()
        Assert.Null(check.FindObject(Of SellInvoice)(Nothing))
        Assert.Empty(check.FindObject(Of Customer)(Nothing).SellInvoices)
        ' After the invoice is deleted, the sale's transaction is no longer among the customer's
        ' Transactions either.
        Assert.Empty(check.FindObject(Of Customer)(Nothing).Transactions)
        ' The two True arguments are selectDeleted and force, so this query returns rows marked as
        ' deleted, and it is expected to hold just the one invoice.
        Dim deleted = check.GetObjects(check.GetClassInfo(Of SellInvoice)(), Nothing, Nothing, 0, True, True).Cast(Of SellInvoice)().Single()
        ' Clearing GCRecord undoes the deferred deletion; after the commit the invoice is found
        ' again under its old Oid.
        deleted.SetMemberValue("GCRecord", Nothing)
        check.CommitChanges()
        Assert.Equal(invoice.Oid, store.NewUnitOfWork().FindObject(Of SellInvoice)(Nothing).Oid)
    End Sub

    <Fact>
    Public Sub AssociationsStayInStepBothWaysBeforeCommit()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        ' Both ends of the one-to-many SellInvoice–SellRecords link and of the many-to-many
        ' Referrals–SellInvoices link update together before any commit, so adding the line to
        ' second removes it from first.
        Dim first As New SellInvoice(uow), second As New SellInvoice(uow)
        Dim line As New SellRecord(uow) With {.SellInvoice = first}
        Assert.Same(line, first.SellRecords.Single())
        second.SellRecords.Add(line)
        Assert.Same(second, line.SellInvoice)
        Assert.Empty(first.SellRecords)
        Dim referral As New Referral(uow)
        referral.SellInvoices.Add(first)
        Assert.Same(referral, first.Referrals.Single())
        first.Referrals.Remove(referral)
        Assert.Empty(referral.SellInvoices)
        second.Referrals.Add(referral)
        uow.CommitChanges()

        ' After the commit the referral is linked to second alone, which is the link added last.
        Assert.Equal(second.Oid, store.NewUnitOfWork().GetObjectByKey(Of Referral)(referral.Oid).SellInvoices.Single().Oid)
    End Sub

    <Fact>
    Public Sub SessionSumsOneDaysDepositsOfOneTransactionType()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim sale As New SellInvoice(uow) With {.Deposit = 150}
        Dim booking As New AdvanceBooking(uow) With {.Customer = sale.Customer, .Deposit = 200}
        ' This transaction is dated yesterday, so the half-open range from Today to
        ' Today.AddDays(1) in the criterion below keeps it out of the sum.
        Dim older As New Transaction(uow) With {.TransactionDate = Today.AddDays(-1), .TransactionType = Transaction.trtype.Sell, .OptionalDeposit = 70}
        uow.CommitChanges()
        Dim check = store.NewUnitOfWork()
        Dim sales = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<? AND TransactionType=?", Today, Today.AddDays(1), 1)
        ' The sum is expected to be the sale's deposit of 150 alone.
        Assert.Equal(150D, CDec(check.Evaluate(GetType(Transaction), CriteriaOperator.Parse("SUM(Deposit)"), sales)))
        ' Evaluate gives Nothing, not a default date, when no row matches the criterion.
        Assert.Null(check.Evaluate(GetType(Transaction), CriteriaOperator.Parse("Max(TransactionDate)"), CriteriaOperator.Parse("TransactionType=?", 3)))
    End Sub

    <Fact>
    Public Sub FileStoreKeepsDataForTheNextStart()
        ' A fresh file name under the temp folder, which Finally deletes whether or not an
        ' assertion fails.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            Dim store As New TestStore(path)
            Dim uow = store.NewUnitOfWork()
            Dim invoice As New SellInvoice(uow)
            invoice.SellRecords.Add(New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 120.5D)})
            uow.CommitChanges()

            ' the next start reads the file into a new store
            Dim restarted As New UnitOfWork(New SimpleDataLayer(New InMemoryDataStore(path)))
            ' A new InMemoryDataStore loaded from the same path acts as the next start; the saved
            ' invoice, its total and the customer's balance come back from the file.
            Dim saved = restarted.FindObject(Of SellInvoice)(Nothing)
            Assert.Equal(invoice.MemoID, saved.MemoID)
            Assert.Equal(invoice.SellDate, saved.SellDate)
            Assert.Equal(120.5, saved.Total)
            Assert.Equal(-120.5D, saved.Customer.FinalBalance)
            Dim later As New SellInvoice(restarted)
            restarted.CommitChanges()
            ' The day's serial carries on across the restart, so the next invoice takes 0002 where
            ' the first one had 0001.
            Assert.Equal(invoice.MemoID.Replace("0001", "0002"), later.MemoID)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub
End Class
