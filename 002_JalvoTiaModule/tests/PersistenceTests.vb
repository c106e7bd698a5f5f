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
        product.SellRate = 12
        Assert.Equal(10D, store.NewUnitOfWork().FindObject(Of Products)(tea).SellRate)
        writer.CommitChanges()
        Assert.Equal(12D, store.NewUnitOfWork().FindObject(Of Products)(tea).SellRate)
    End Sub

    <Fact>
    Public Sub DeletedInvoiceIsHiddenUntilItsGCRecordIsCleared()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        Dim invoice As New SellInvoice(uow)
        uow.CommitChanges()
        invoice.Delete()
        Assert.Empty(invoice.Customer.SellInvoices)
        uow.CommitChanges()

        Dim check = store.NewUnitOfWork()
        Assert.Null(check.FindObject(Of SellInvoice)(Nothing))
        Dim walkIn = check.FindObject(Of Customer)(Nothing)
        Assert.Empty(walkIn.SellInvoices)
        Assert.Empty(walkIn.Transactions)
        Dim deleted = check.GetObjects(check.GetClassInfo(Of SellInvoice)(), Nothing, Nothing, 0, True, True).Cast(Of SellInvoice)().Single()
        deleted.SetMemberValue("GCRecord", Nothing)
        check.CommitChanges()
        Assert.Same(deleted, walkIn.SellInvoices.Single())
        Assert.Single(walkIn.Transactions)
        Assert.Equal(invoice.Oid, store.NewUnitOfWork().FindObject(Of SellInvoice)(Nothing).Oid)
    End Sub

    <Fact>
    Public Sub AssociationsStayInStepBothWaysBeforeCommit()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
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

        Dim saved = store.NewUnitOfWork().GetObjectByKey(Of Referral)(referral.Oid).SellInvoices.Single()
        Assert.Equal(second.Oid, saved.Oid)
        Assert.Single(saved.SellRecords)
    End Sub

    <Fact>
    Public Sub SessionSumsDepositsOfADateRange()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        For Each sale In {(-1, 100), (0, 250), (0, 50)}
            Dim invoice As New SellInvoice(uow) With {.SellDate = Today.AddDays(sale.Item1).AddHours(9), .Deposit = sale.Item2}
        Next
        uow.CommitChanges()
        Dim unsaved As New SellInvoice(uow) With {.Deposit = 1000}
        Dim thisDay = CriteriaOperator.Parse("SellDate>=? AND SellDate<?", Today, Today.AddDays(1))
        Assert.Equal(300.0, CDbl(uow.Evaluate(GetType(SellInvoice), CriteriaOperator.Parse("SUM(Deposit)"), thisDay)))
        Assert.Equal(3, CInt(uow.Evaluate(GetType(SellInvoice), CriteriaOperator.Parse("Count()"), Nothing)))
    End Sub

    <Fact>
    Public Sub FileStoreKeepsDataForTheNextStart()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            Dim store As New TestStore(path)
            Dim uow = store.NewUnitOfWork()
            Dim invoice As New SellInvoice(uow)
            invoice.SellRecords.Add(New SellRecord(uow) With {.Products = TestStore.NewProduct(uow, "Rice", 120.5D)})
            uow.CommitChanges()

            ' the next start reads the file into a new store
            Dim restarted As New UnitOfWork(New SimpleDataLayer(New InMemoryDataStore(path)))
            Dim saved = restarted.FindObject(Of SellInvoice)(Nothing)
            Assert.Equal(invoice.MemoID, saved.MemoID)
            Assert.Equal(invoice.SellDate, saved.SellDate)
            Assert.Equal(120.5, saved.Total)
            Assert.Equal(-120.5D, saved.Customer.FinalBalance)
            Dim later As New SellInvoice(restarted)
            restarted.CommitChanges()
            Assert.Equal(invoice.MemoID.Replace("0001", "0002"), later.MemoID)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub
End Class
