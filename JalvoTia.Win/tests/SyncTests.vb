Imports WinForms = System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports JalvoTia.Module
Imports JalvoTia.Module.Win
Imports Xunit

''' <summary>
''' Push to and pull from the central store that ProgramSettings.ServerString names:
''' a second store, opened by a second application as a second program would open it.
''' </summary>
Public Class SyncTests
    ''' <summary>
    ''' Starts an application on the store named by copyOf (or StartTests' default when it is
    ''' Nothing) and gives it a ShowViewStrategyBase, whose Messages, Windows and LastWindow the
    ''' tests read. It then points the program's settings at server as the central store.
    ''' </summary>
    Private Shared Function Local(server As String, Optional copyOf As String = Nothing) As JalvoTiaWindowsFormsApplication
        Dim app = StartTests.StartApplication(copyOf)
        app.ShowViewStrategy = New ShowViewStrategyBase(app)
        Dim os = app.CreateObjectSpace()
        ' FindObject with no criteria returns one ProgramSettings row. The change is committed at
        ' once, so every object space the sync opens later reads the new ServerString.
        os.FindObject(Of ProgramSettings)(Nothing).ServerString = server
        os.CommitChanges()
        Return app
    End Function

    ''' <summary>A central store in a file and a local application whose store starts as its copy.</summary>
    Private Shared Function CentralAndLocalCopy() As (central As JalvoTiaWindowsFormsApplication, app As JalvoTiaWindowsFormsApplication)
        ' GetTempFileName creates an empty file. Deleting it leaves a unique path with no file on
        ' it, so the central application starts its store on a fresh path.
        Dim file = IO.Path.GetTempFileName()
        IO.File.Delete(file)
        Dim central = StartTests.StartApplication("Data Source=" & file)
        ' The copy is taken only after the central application has started, so the local store
        ' holds the same rows, such as Admin and the walk-in customer.
        IO.File.Copy(file, file & ".local")
        ' The local application runs on the copy, and its ServerString names the original file as
        ' the central store.
        Dim app = Local("Data Source=" & file, "Data Source=" & file & ".local")
        Return (central, app)
    End Function

    ''' <summary>
    ''' Runs an action while the windows it opens, on any thread, are closed; returns the message
    ''' boxes' texts once done (if given) holds for them.
    ''' </summary>
    Private Shared Function Dialogs(run As Action, Optional done As Func(Of String(), Boolean) = Nothing) As List(Of String)
        ' A concurrent queue, because the Idle handler fills it while this thread reads snapshots
        ' of it in the waiting loop below.
        Dim texts As New Concurrent.ConcurrentQueue(Of String)
        ' The forms already open are remembered, so only windows that the action opens are
        ' answered and closed.
        Dim before = WinForms.Application.OpenForms.Cast(Of WinForms.Form)().ToList()
        Dim answer As EventHandler = Sub()
                                         ' ToList takes a snapshot, because closing a form removes
                                         ' it from OpenForms while the loop still runs.
                                         For Each f In WinForms.Application.OpenForms.Cast(Of WinForms.Form)().Except(before).ToList()
                                             ' A form with the non-public msgbox_text field counts
                                             ' as a message box, and its text is recorded. Any
                                             ' other new form is closed without a record.
                                             Dim box = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                             If box IsNot Nothing Then texts.Enqueue(CStr(box.GetValue(f)))
                                             f.Close()
                                         Next
                                     End Sub
        ' The handler is added before the action starts and removed in Finally, so no later test
        ' keeps answering windows with it.
        AddHandler WinForms.Application.Idle, answer
        Try
            ' On a thread of its own, whose message loop has none of the earlier tests' timers.
            Dim failure As Exception = Nothing
            ' Exceptions thrown by run are caught on that thread. After Join, they are rethrown
            ' here through ExceptionDispatchInfo, which keeps their original stack trace.
            Dim ui As New Threading.Thread(Sub()
                                               Try
                                                   run()
                                               Catch x As Exception
                                                   failure = x
                                               End Try
                                           End Sub)
            ui.Start()
            ' Join returns once run returns. Any modal box that run shows is closed by the
            ' handler, so run can go on.
            ui.Join()
            If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
            ' Boxes from background work may still appear after run returns. The loop polls every
            ' 20 ms for up to 60 seconds until done holds, and skips the wait when done is
            ' Nothing. A timeout does not throw: the texts gathered so far are returned for the
            ' caller's asserts.
            Dim until = Now.AddSeconds(60)
            While done IsNot Nothing AndAlso Now < until AndAlso Not done(texts.ToArray())
                Threading.Thread.Sleep(20)
            End While
        Finally
            RemoveHandler WinForms.Application.Idle, answer
        End Try
        Return texts.ToList()
    End Function

    ''' <summary>Start Sync from the main window, until its worker's last box: "All Syncing Task..." or the failing step's message again.</summary>
    Private Shared Function StartSync(app As XafApplication) As List(Of String)
        ' A main window (ApplicationWindow context, isMain True) carries the StartSync action
        ' among its controllers' actions.
        Dim main = app.CreateWindow(TemplateContext.ApplicationWindow, Nothing, True)
        ' Waiting stops on the completion text, or when any text repeats. For example, {"err",
        ' "err"} has 1 distinct text against a length of 2, which matches a failing step's message
        ' shown twice.
        Return Dialogs(Sub() Assert.True(Act(main, "StartSync").DoExecute()), Function(t) t.Contains("All Syncing Task has been completed.") OrElse t.Distinct().Count() < t.Length)
    End Function

    ''' <summary>An action of a root list view (by id) shown in its window.</summary>
    Private Shared Function Act(app As XafApplication, type As Type, viewId As String, id As String) As SimpleAction
        ' Builds a root list view over a new object space of the given type and shows it through
        ' the strategy. The action is then looked up in LastWindow, the window just opened.
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateListView(viewId, app.CreateCollectionSource(app.CreateObjectSpace(type), type, viewId), True)), Nothing)
        Return Act(app.ShowViewStrategy.LastWindow, id)
    End Function

    Private Shared Function Act(frame As Frame, id As String) As SimpleAction
        ' First throws if no action has that id, and CType throws if the action is not a
        ' SimpleAction.
        Return CType(frame.Actions.First(Function(a) a.Id = id), SimpleAction)
    End Function

    ''' <summary>
    ''' The product is created unsaved in os, and the caller commits it along with the rest.
    ''' </summary>
    Private Shared Function Product(os As IObjectSpace, id As String, name As String, rate As Decimal) As Products
        Dim p = os.CreateObject(Of Products)()
        p.ProdID = id
        p.Name = name
        p.SellRate = rate
        Return p
    End Function

    ''' <summary>
    ''' Makes an invoice with exactly one SellRecord line. The product may be Nothing, which gives a
    ''' line without a product.
    ''' </summary>
    Private Shared Function Invoice(os As IObjectSpace, customer As Customer, p As Products) As SellInvoice
        Dim inv = os.CreateObject(Of SellInvoice)()
        inv.Customer = customer
        Dim line = os.CreateObject(Of SellRecord)()
        line.Products = p
        inv.SellRecords.Add(line)
        Return inv
    End Function

    <Fact>
    Public Sub StartSyncCopiesEachKindOnceAndFlagsItLocally()
        ' The local store starts as a copy of the central one, so both know the same Admin (bookings need that).
        Dim stores = CentralAndLocalCopy()
        ' central is only read back here; all data is entered through app, the local side.
        Dim central = stores.central, app = stores.app
        Dim os = app.CreateObjectSpace()
        Dim karim = os.CreateObject(Of Customer)()
        karim.BuyerName = "Karim"
        karim.MobileNumber = "01711"
        Dim acme = os.CreateObject(Of Dealer)()
        acme.MobileNumber = "01811"
        ' The invoice pulls a new product P1 and the new customer Karim along with it, and both
        ' are expected in the central store afterwards.
        Invoice(os, karim, Product(os, "P1", "Rice", 50)).Notes = "sold"
        With os.CreateObject(Of PurchaseMemo)() : .Dealer = acme : .Notes = "bought" : End With
        With os.CreateObject(Of ProductReturn)() : .Customer = karim : .Notes = "returned" : End With
        With os.CreateObject(Of AdvanceBooking)() : .Customer = karim : .ChequeDetails = "booked" : End With
        With os.CreateObject(Of ReturntoDealer)() : .Dealer = acme : .Notes = "sent back" : End With
        os.CreateObject(Of PettyCash)().Subject = "tea"
        os.CreateObject(Of AccountLedgerTransfer)().TotalAmount = 7
        With os.CreateObject(Of Transaction)() : .Customer = karim : .TransactionSummary = "paid by hand" : End With
        os.CreateObject(Of CashHandOver)().Amount = 30
        ' One commit stores every kind of record, so none of them starts out flagged as synced.
        os.CommitChanges()

        Assert.Contains("All Syncing Task has been completed.", StartSync(app))
        ' Equal compares the whole sequence, so each step must post exactly one message, in this
        ' order.
        Assert.Equal({"Invoice Synced.", "Memo Synced.", "Product Return Synced.", "Booking Synced.", "Return to Dealer Synced.", "Expense Synced.", "Ledger Transfers Synced.", "Transaction Synced.", "Cash HandOver Synced."},
                     app.ShowViewStrategy.Messages.Select(Function(m) m.Message))
        ' One criterion per kind, each matching only its copy. The last two rows check the
        ' customer and the product that travelled with the invoice.
        Dim copies = {(GetType(SellInvoice), "Notes = 'sold' And SellRecords.Count() = 1 And Customer.MobileNumber = '01711'"), (GetType(PurchaseMemo), "Notes = 'bought' And Dealer.MobileNumber = '01811'"),
            (GetType(ProductReturn), "Notes = 'returned'"), (GetType(AdvanceBooking), "ChequeDetails = 'booked'"), (GetType(ReturntoDealer), "Notes = 'sent back'"), (GetType(PettyCash), "Subject = 'tea'"),
            (GetType(AccountLedgerTransfer), "TotalAmount = 7"), (GetType(Transaction), "TransactionSummary = 'paid by hand'"), (GetType(CashHandOver), "Amount = 30"),
            (GetType(Customer), "MobileNumber = '01711'"), (GetType(Products), "ProdID = 'P1'")}
        ' counts opens a new central object space on each call, so a later call sees rows
        ' committed by a later sync.
        Dim counts = Function() copies.Select(Function(c) central.CreateObjectSpace().GetObjectsCount(c.Item1, CriteriaOperator.Parse(c.Item2)))
        ' 11 kinds, each with exactly one matching central row.
        Assert.Equal(Enumerable.Repeat(1, 11), counts())
        ' The name of each kind's local "synced" flag. Several kinds share the plain name Synced.
        Dim flags = {(GetType(SellInvoice), "InvoiceSynced"), (GetType(PurchaseMemo), "MemoSynced"), (GetType(ProductReturn), "ProductReturnSynced"), (GetType(AdvanceBooking), "BookingSynced"),
            (GetType(ReturntoDealer), "ReturnToDealerSynced"), (GetType(PettyCash), "Synced"), (GetType(AccountLedgerTransfer), "Synced"), (GetType(Transaction), "Synced"), (GetType(CashHandOver), "Synced")}
        ' A count of 0 rows whose flag equals False means every local record of that kind was
        ' flagged.
        Assert.All(flags, Sub(f) Assert.Equal(0, app.CreateObjectSpace().GetObjectsCount(f.Item1, New BinaryOperator(f.Item2, False))))

        ' The second run finds nothing unsynced and copies nothing again.
        Assert.Contains("All Syncing Task has been completed.", StartSync(app))
        ' Still one row each: the flagged records are skipped, and the customer and product are
        ' not added again.
        Assert.Equal(Enumerable.Repeat(1, 11), counts())
    End Sub

    <Fact>
    Public Sub AFailingStepRollsBackTheCentralUnitOfWorkAndLeavesTheLocalFlags()
        ' A central store never set up: it knows no Admin, so the copied invoice's transaction fails at the commit.
        Dim server = ":memory:" & Guid.NewGuid().ToString()
        Dim app = Local(server)
        Dim os = app.CreateObjectSpace()
        ' The memo's new dealer makes the memo one more record the failed run must leave
        ' unflagged.
        os.CreateObject(Of PurchaseMemo)().Dealer = os.CreateObject(Of Dealer)()
        ' The walk-in customer is the one with number "0000", which the local store already holds.
        Invoice(os, os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000")), Product(os, "P1", "Rice", 50))
        os.CommitChanges()

        Dim shown = StartSync(app)
        ' Single: the failure is the only message posted. No "Synced" message comes before it.
        Dim failure = app.ShowViewStrategy.Messages.Single()
        Assert.Equal(InformationType.Error, failure.Type)
        ' The same error text appears twice among the boxes, which also ends StartSync's wait.
        Assert.Equal({failure.Message, failure.Message}, shown)
        ' A provider opened separately on the same name reads the central store as it stands.
        ' There is neither the invoice nor its product, so the whole unit of work was dropped.
        Dim store = New XPObjectSpaceProvider(server, Nothing).CreateObjectSpace()
        Assert.Empty(store.GetObjects(Of SellInvoice)())
        Assert.Empty(store.GetObjects(Of Products)())
        Dim fresh = app.CreateObjectSpace()
        ' The memo stays unflagged as well, so the next run tries both records again.
        Assert.False(fresh.GetObjects(Of SellInvoice)().Single().InvoiceSynced)
        Assert.False(fresh.GetObjects(Of PurchaseMemo)().Single().MemoSynced)
    End Sub

    <Fact>
    Public Sub StartSyncRunsOneWorkerAtATimeAndReportsAStepThatThrows()
        Dim server = ":memory:" & Guid.NewGuid().ToString()
        ' Unlike the previous test, the central application is started, so the copied invoice can
        ' commit.
        Dim central = StartTests.StartApplication(server)
        Dim app = Local(server)
        Dim os = app.CreateObjectSpace()
        Dim walkIn = os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        Invoice(os, walkIn, Product(os, "P1", "Rice", 50)).Notes = "sold"
        os.CommitChanges()
        ' A second click while the first sync still runs starts no second one, so the invoice is copied once.
        Dim main = app.CreateWindow(TemplateContext.ApplicationWindow, Nothing, True)
        ' Both clicks run on the same thread, one straight after the other, and DoExecute returns
        ' True for each. Only the invoice count shows that a single worker ran.
        Dialogs(Sub()
                    Assert.True(Act(main, "StartSync").DoExecute())
                    Assert.True(Act(main, "StartSync").DoExecute())
                End Sub, Function(t) t.Contains("All Syncing Task has been completed."))
        Assert.Equal(1, central.CreateObjectSpace().GetObjectsCount(GetType(SellInvoice), CriteriaOperator.Parse("Notes = 'sold'")))

        ' A central store that cannot be read fails the first step before its Try: the failure is shown.
        Dim unreadable = IO.Path.GetTempFileName()
        IO.File.WriteAllText(unreadable, "not a store")
        ' The same object space is reused: the settings change and the new invoice are committed
        ' together.
        os.FindObject(Of ProgramSettings)(Nothing).ServerString = "Data Source=" & unreadable
        ' The line reuses the local P1, which the first sync has already copied.
        Invoice(os, walkIn, os.FindObject(Of Products)(New BinaryOperator("ProdID", "P1"))).Notes = "unsent"
        os.CommitChanges()
        ' Opening the file directly gives the exception message that the sync is expected to show.
        Dim failure = Assert.ThrowsAny(Of Exception)(Sub() Call New XPObjectSpaceProvider("Data Source=" & unreadable, Nothing).CreateObjectSpace()).Message
        ' Waiting stops at the first box, and the list must hold exactly that one message.
        Assert.Equal({failure}, Dialogs(Sub() Assert.True(Act(main, "StartSync").DoExecute()), Function(t) t.Any()))
        ' The invoice written after the first sync stays unflagged.
        Assert.False(app.CreateObjectSpace().FindObject(Of SellInvoice)(CriteriaOperator.Parse("Notes = 'unsent'")).InvoiceSynced)
    End Sub

    <Fact>
    Public Sub SyncInvoiceDataAndSyncStoreTransferStopAtARecordTheyCannotCopyAndFlagNone()
        ' As in the first test, both stores know the same Admin, so a copy would commit.
        Dim stores = CentralAndLocalCopy()
        Dim central = stores.central, app = stores.app
        Dim os = app.CreateObjectSpace()
        ' Both invoices use the walk-in customer, which the copied store already holds.
        Dim walkIn = os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        Invoice(os, walkIn, Product(os, "P1", "Rice", 50)).Notes = "sold"
        ' The second invoice's line has no product: this is a record the copy cannot complete.
        Invoice(os, walkIn, Nothing).Notes = "line without product"
        ' One warehouse serves as both source and destination of each transfer.
        Dim store = os.GetObjects(Of Warehouse)().First()
        Dim admin = os.FindObject(Of Employee)(New BinaryOperator("UserName", "Admin"))
        With os.CreateObject(Of StoreTransfer)() : .TransferFrom = store : .TransferTo = store : .ReceivedBy = admin : End With
        ' It differs from the first transfer only in that TransferredBy is set to Nothing.
        With os.CreateObject(Of StoreTransfer)() : .TransferFrom = store : .TransferTo = store : .ReceivedBy = admin : .TransferredBy = Nothing : End With
        os.CommitChanges()

        ' No done function, so Dialogs returns as soon as the action's run returns.
        Dim shown = Dialogs(Sub() Assert.True(Act(app, GetType(SellInvoice), "SellInvoice_ToSync", "SyncInvoiceData").DoExecute()))
        shown.AddRange(Dialogs(Sub() Assert.True(Act(app, GetType(StoreTransfer), "StoreTransfer_ListView", "SyncStoreTransfer").DoExecute())))
        ' Neither a half-built copy nor a flag: every record waits for the next run.
        Assert.DoesNotContain("success", shown)
        Dim cos = central.CreateObjectSpace()
        ' Central holds none of either kind, not even the first invoice or the first transfer that
        ' were valid on their own.
        Assert.Equal({0, 0}, {cos.GetObjectsCount(GetType(SellInvoice), Nothing), cos.GetObjectsCount(GetType(StoreTransfer), Nothing)})
        Dim fresh = app.CreateObjectSpace()
        ' No local invoice or transfer carries its flag.
        Assert.Equal({0, 0}, {fresh.GetObjectsCount(GetType(SellInvoice), CriteriaOperator.Parse("InvoiceSynced")), fresh.GetObjectsCount(GetType(StoreTransfer), CriteriaOperator.Parse("TransferSynced"))})
    End Sub

    <Fact>
    Public Sub SyncProductsCreatesAMissingProductAndUpdatesAnExistingOneByProdID()
        Dim server = ":memory:" & Guid.NewGuid().ToString()
        ' The central store gets P1 in category Food and S1 with VAT 5, a product missing locally.
        Dim cos = StartTests.StartApplication(server).CreateObjectSpace()
        Dim food = cos.CreateObject(Of Category)()
        food.CategoryName = "Food"
        Product(cos, "P1", "Basmati Rice", 55).Category = food
        Product(cos, "S1", "Soybean Oil", 180).VAT = 5
        cos.CommitChanges()
        Dim app = Local(server)
        Dim os = app.CreateObjectSpace()
        ' The local P1 differs in name and rate and has no category.
        Product(os, "P1", "Rice", 50)
        os.CommitChanges()

        Dim pull = Act(app, GetType(Products), "Products_ListView", "SyncProducts")
        Assert.True(pull.DoExecute())
        ' The pull runs twice: the second run must neither add products nor add a second Food
        ' category.
        Assert.True(pull.DoExecute())
        Assert.Equal("All products has been synced.", app.ShowViewStrategy.Messages.Last().Message)
        ' One text per product. A missing category prints as empty, which leaves the double space
        ' in S1's row.
        Dim rows = app.CreateObjectSpace().GetObjects(Of Products)().OrderBy(Function(p) p.ProdID).Select(Function(p) $"{p.ProdID} {p.Name} {p.SellRate} {p.VAT} {p.Category?.CategoryName} {p.ProductSynced}")
        ' P1 took the central name, rate and category, and kept VAT 0. S1 was created with VAT 5.
        ' Both rows are flagged.
        Assert.Equal({"P1 Basmati Rice 55 0 Food True", "S1 Soybean Oil 180 5  True"}, rows)
        Assert.Equal(1, app.CreateObjectSpace().GetObjectsCount(GetType(Category), CriteriaOperator.Parse("CategoryName = 'Food'")))
    End Sub

    <Fact>
    Public Sub CloneHelperFindsReferencesByTheirNaturalKeyInsteadOfCopyingThemAgain()
        Dim server = ":memory:" & Guid.NewGuid().ToString()
        Dim central = StartTests.StartApplication(server)
        Dim cos = central.CreateObjectSpace()
        ' The central P1 is committed, so the cloner can find it by ProdID.
        Dim centralRice = Product(cos, "P1", "Rice", 50)
        cos.CommitChanges()
        ' A separate local application on StartTests' default store holds the invoices to clone.
        Dim os = StartTests.StartApplication().CreateObjectSpace()
        Dim walkIn = os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        Dim first = Invoice(os, walkIn, Product(os, "P1", "Rice", 50))
        ' P2 exists only locally and stands for a product the central store lacks.
        Dim second = Invoice(os, walkIn, Product(os, "P2", "Salt", 5))
        os.CommitChanges()

        ' The unit of work shares the central provider's data layer, so Clone's new objects are
        ' saved to the central store on its commit.
        Dim uow As New UnitOfWork(CType(New XPObjectSpaceProvider(server, Nothing).CreateObjectSpace(), XPObjectSpace).Session.DataLayer)
        Dim cloner As New CloneHelper(uow)
        Dim copy = cloner.Clone(first, True)
        Dim line = copy.SellRecords.Single()
        ' The copy belongs to the central unit of work, not to the local session.
        Assert.Same(uow, copy.Session)
        ' The line points at the existing central product, matched on ProdID, not at a new one.
        Assert.Equal(centralRice.Oid, line.Products.Oid)
        ' The customer and the measurement unit are objects the central store already has.
        Assert.False(uow.IsNewObject(copy.Customer))
        Assert.False(uow.IsNewObject(line.MeasurementUnit))
        ' The line itself is a new object with its own Oid.
        Assert.NotEqual(first.SellRecords.Single().Oid, line.Oid)
        ' A product that the central store lacks is copied.
        Dim salt = cloner.Clone(second, True).SellRecords.Single().Products
        ' P2 has no central match, so it is created in the unit of work.
        Assert.True(uow.IsNewObject(salt))
        uow.CommitChanges()
        Assert.Equal({"P1", "P2"}, central.CreateObjectSpace().GetObjects(Of Products)().Select(Function(p) p.ProdID).OrderBy(Function(x) x))
        ' A single central customer after the commit: the walk-in customer was matched, not
        ' copied, for either invoice.
        Assert.Equal(1, central.CreateObjectSpace().GetObjectsCount(GetType(Customer), Nothing))
    End Sub

    <Fact>
    Public Sub MyClonerCopiesTheMembersWithoutABoxForEach()
        Dim os = StartTests.StartApplication().CreateObjectSpace()
        Dim rice = Product(os, "P1", "Rice", 50)
        Dim copy = os.CreateObject(Of Products)()
        ' No done function. Empty asserts that copying the three members showed no box at all.
        Assert.Empty(Dialogs(Sub()
                                 For Each name In {"ProdID", "Name", "SellRate"}
                                     ' Each member is copied from rice to copy with a new
                                     ' MyCloner, the source first and the target second.
                                     Call New MyCloner().CopyMemberValue(rice.ClassInfo.GetMember(name), rice, copy)
                                 Next
                             End Sub))
        ' CStr(50D) gives "50", so the rate came through unchanged.
        Assert.Equal({"P1", "Rice", "50"}, {copy.ProdID, copy.Name, CStr(copy.SellRate)})
    End Sub

    <Fact>
    Public Sub SyncInvoiceDataCopiesTheLinesWithTheCentralProductAndUnit()
        Dim server = ":memory:" & Guid.NewGuid().ToString()
        Dim central = StartTests.StartApplication(server)
        Dim cos = central.CreateObjectSpace()
        ' The central P1 exists before the push, so the line must link to it.
        Product(cos, "P1", "Rice", 50)
        cos.CommitChanges()
        Dim app = Local(server)
        Dim os = app.CreateObjectSpace()
        Invoice(os, os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000")), Product(os, "P1", "Rice", 50)).Notes = "sold"
        os.CommitChanges()

        Dim push = Act(app, GetType(SellInvoice), "SellInvoice_ToSync", "SyncInvoiceData")
        ' A box with the text "success" appears once the push finishes.
        Assert.Contains("success", Dialogs(Sub() Assert.True(push.DoExecute())))
        Dim line = central.CreateObjectSpace().FindObject(Of SellInvoice)(CriteriaOperator.Parse("Notes = 'sold'")).SellRecords.Single()
        ' The copied line points at the central product P1 and at a unit named Pieces.
        Assert.Equal({"P1", "Pieces"}, {line.Products.ProdID, line.MeasurementUnit.MeasurementUnitName})
        ' Only after the copy succeeded is the local invoice flagged.
        Assert.True(app.CreateObjectSpace().GetObjects(Of SellInvoice)().Single().InvoiceSynced)
    End Sub
End Class
