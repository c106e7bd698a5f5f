Imports WinForms = System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports JalvoTia.Module
Imports Xunit

''' <summary>
''' The actions of JalvoTia.Module's controllers, run on the program's application as its
''' windows run them: views in windows, selections, popups accepted, choice items, typed values.
''' </summary>
Public Class ControllerTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own application, object
    ''' space and recording strategy.
    ''' </summary>
    Private ReadOnly app As JalvoTiaWindowsFormsApplication = StartTests.StartApplication()
    ''' <summary>
    ''' The helpers below create test data in this object space. Views open in object spaces of
    ''' their own, so a test must call os.CommitChanges before it opens a view on that data. Fresh
    ''' reads results back from a new space.
    ''' </summary>
    Private ReadOnly os As IObjectSpace = app.CreateObjectSpace()

    Public Sub New()
        ' This is set in the constructor, before any test shows a view, so every view and message
        ' in a test goes through Headless.
        app.ShowViewStrategy = New Headless(app)
    End Sub

    ''' <summary>
    ''' Shows views as the window layer does, without its forms: popups and messages are recorded,
    ''' not shown; a window gets a form (Template) and a detail view its editors, never shown.
    ''' </summary>
    Private Class Headless
        Inherits ShowViewStrategyBase
        Public Sub New(app As XafApplication)
            MyBase.New(app)
        End Sub
        ''' <summary>
        ''' When the base class decides the view belongs in the source frame, that window is reused;
        ''' this is how navigation from Main lands in the main window. Any other view gets a new
        ''' view window.
        ''' </summary>
        Protected Overrides Function ShowViewCore(p As ShowViewParameters, source As ShowViewSource) As Window
            If ShowInMainWindow(p.CreatedView, source) Then Return CType(source.SourceFrame, Window)
            Dim w = Application.CreateWindow(TemplateContext.View, p.Controllers, False)
            ' The form serves only as the window's template and is never shown.
            w.Template = New WinForms.Form()
            w.SetView(p.CreatedView)
            ' Adding the window to Windows is what lets the helpers and tests read it back through
            ' LastWindow, or by position through Windows(index).
            Windows.Add(w)
            Return w
        End Function
        Public Overrides Function CreateViewControls(view As View) As Object
            ' Only detail views get real WinForms editors, built by the windowed strategy. Choices
            ' needs those editors to reach a lookup control. List views get no controls.
            Return If(TypeOf view Is DetailView, New DevExpress.ExpressApp.Win.WinShowViewStrategy(Application).CreateViewControls(view), Nothing)
        End Function
    End Class

    ''' <summary>A root list view (by id) in a window, with the given objects selected.</summary>
    Private Function List(type As Type, Optional id As String = Nothing, Optional selected As Object() = Nothing) As Window
        ' The list gets an object space of its own. The objects to select must already be
        ' committed, or GetObject cannot bring them into that space.
        Dim los = app.CreateObjectSpace(type)
        id = If(id, app.FindListViewId(type))
        ' A Nothing id falls back to the type's default list view. The strategy records the new
        ' window, which the next line reads back.
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateListView(id, app.CreateCollectionSource(los, type, id), True)), Nothing)
        Dim w = app.ShowViewStrategy.LastWindow
        ' An omitted selection becomes an empty array, so the list starts with nothing selected.
        ' Each object is mapped into the list's own space, because objects of os cannot be
        ' selected there.
        Lv(w).SelectedObjects = If(selected, {}).Select(Function(o) los.GetObject(o)).ToList()
        Return w
    End Function

    Private Shared Function Lv(f As Frame) As ListView
        Return CType(f.View, ListView)
    End Function

    Private Function Detail(obj As Object) As Window
        Dim dos = app.CreateObjectSpace(obj.GetType())
        ' Like List, this needs obj committed first, since the detail view reads it from a new
        ' object space.
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateDetailView(dos, dos.GetObject(obj))), Nothing)
        Return app.ShowViewStrategy.LastWindow
    End Function

    ''' <summary>The nested grid of a document's collection in its detail view.</summary>
    Private Function Lines(obj As Object, member As String) As NestedFrame
        ' Each call opens a new detail window. The nested frame of the collection editor is where
        ' line actions such as ProductByTag live.
        Return CType(CType(Detail(obj).View, DetailView).FindItem(member), ListPropertyEditor).Frame
    End Function

    ''' <summary>The main window showing a navigation item's view.</summary>
    Private Function Main(item As String) As Window
        ' A window with a form template is built for each call, and the navigation item is
        ' executed in it. The tests then expect the navigated view to be this window's own view.
        Dim w = app.CreateWindow(TemplateContext.ApplicationWindow, Nothing, True)
        w.Template = New WinForms.Form()
        w.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction.DoExecute(item)
        Return w
    End Function

    Private Shared Function Act(Of T As ActionBase)(f As Frame, id As String) As T
        ' First throws when the frame has no action with that id, so a missing action fails the
        ' test at once.
        Return CType(f.Actions.First(Function(a) a.Id = id), T)
    End Function

    Private Function Message() As String
        ' Last throws when nothing has been recorded, so a call here also checks that some message
        ' was shown.
        Return app.ShowViewStrategy.Messages.Last().Message
    End Function

    Private Function Fresh(Of T)(obj As T) As T
        ' Each call uses a new object space, so it returns what was committed, not the instance
        ' cached in os or in a view's space.
        Return app.CreateObjectSpace().GetObject(obj)
    End Function

    ''' <summary>
    ''' Runs code that opens modal dialogs (message boxes, the input box, report previews), types
    ''' the input in each and presses the named button (or closes it); returns their texts.
    ''' </summary>
    Private Shared Function Dialogs(run As Action, Optional button As String = "OK", Optional input As String = Nothing) As List(Of String)
        ' The list collects one text per dialog answered, in the order the dialogs opened.
        Dim texts As New List(Of String)
        Dim answer As EventHandler =
            Sub()
                ' The modal forms are copied to a list first, because closing or answering a form
                ' changes OpenForms during the loop.
                For Each f In WinForms.Application.OpenForms.Cast(Of WinForms.Form)().Where(Function(x) x.Modal).ToList()
                    Dim all = Controls(f)
                    ' Message boxes keep their text in a non-public field. When a form has no such
                    ' field, GetField returns Nothing, and the joined text of its text boxes is
                    ' recorded instead; report previews are read this way.
                    Dim box = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Dim edit = all.OfType(Of WinForms.TextBox)()
                    texts.Add(If(box?.GetValue(f), String.Join(" ", edit.Select(Function(c) c.Text))))
                    ' Only the first text box gets the input, and only when input was given.
                    If input IsNot Nothing AndAlso edit.Any() Then edit.First().Text = input
                    Dim b = all.OfType(Of WinForms.Button)().FirstOrDefault(Function(x) x.Text = button)
                    ' The button must match the given text exactly. A dialog without such a button
                    ' is closed instead.
                    If b IsNot Nothing Then b.PerformClick() Else f.Close()
                Next
            End Sub
        WhileIdle(answer, run)
        Return texts
    End Function

    ''' <summary>
    ''' Runs code with answer handling Application.Idle; a timer's ticks keep Idle coming while a
    ''' dialog waits for its answer.
    ''' </summary>
    Friend Shared Sub WhileIdle(answer As EventHandler, run As Action)
        ' Each tick of the WinForms timer posts a message to the thread's loop, including the loop
        ' of a modal dialog. Once that message is handled, Idle is raised again, so answer keeps
        ' running while a dialog blocks run.
        Dim pump As New WinForms.Timer With {.Interval = 100, .Enabled = True}
        AddHandler WinForms.Application.Idle, answer
        Try
            run()
        Finally
            ' The handler is removed and the timer disposed even when run throws, so no later code
            ' on this thread answers dialogs by accident.
            RemoveHandler WinForms.Application.Idle, answer
            pump.Dispose()
        End Try
    End Sub

    Friend Shared Function Controls(c As WinForms.Control) As List(Of WinForms.Control)
        ' This flattens the tree depth first, each control before its children. The root control
        ' itself is left out.
        Return c.Controls.Cast(Of WinForms.Control)().SelectMany(Function(x) {x}.Concat(Controls(x))).ToList()
    End Function

    ''' <summary>
    ''' The product is only created in os, not committed. A Nothing name leaves both ProdID and Name
    ''' empty, which the barcode test relies on.
    ''' </summary>
    Private Function Product(name As String, sellRate As Decimal, Optional lpr As Decimal = 0) As Products
        Dim p = os.CreateObject(Of Products)()
        p.ProdID = name : p.Name = name : p.SellRate = sellRate : p.LPR = lpr
        Return p
    End Function

    Private Function Invoice(customer As Customer, ParamArray lines As (p As Products, q As Double)()) As SellInvoice
        Dim i = os.CreateObject(Of SellInvoice)()
        ' With Nothing the invoice keeps its default customer. The tests expect that to be the
        ' walk-in customer, as the summary checked in FixTransaction shows.
        If customer IsNot Nothing Then i.Customer = customer
        For Each l In lines
            Dim r = os.CreateObject(Of SellRecord)()
            r.Products = l.p : r.Quantity = l.q
            i.SellRecords.Add(r)
        Next
        Return i
    End Function

    ''' <summary>A Completed memo of dealer Acme, its lines at rate 10.</summary>
    Private Function Memo(ParamArray lines As (p As Products, q As Double)()) As PurchaseMemo
        Dim m = os.CreateObject(Of PurchaseMemo)()
        ' Each memo gets a new dealer from Dealer(), so two memos mean two dealers with the same
        ' name and id.
        m.Dealer = Dealer() : m.PurchaseMemoStatus = PurchaseMemo.MemoStatus.Completed
        For Each l In lines
            Dim r = os.CreateObject(Of BuyRecords)()
            ' Every line costs 10, whatever the product's LPR. Several tests read this 10 back as
            ' the new LPR or a carried rate.
            r.Products = l.p : r.Quantity = l.q : r.Rate = 10
            m.BuyRecords.Add(r)
        Next
        Return m
    End Function

    Private Function Dealer() As Dealer
        Dim d = os.CreateObject(Of Dealer)()
        d.DealerName = "Acme" : d.DealerID = "AC" : d.MobileNumber = "01811"
        Return d
    End Function

    Private Function Customer(name As String, Optional deposit As Decimal = 0) As Customer
        Dim c = os.CreateObject(Of Customer)()
        c.BuyerName = name : c.MobileNumber = name : c.InitialDeposit = deposit
        Return c
    End Function

    Private Function WalkIn() As Customer
        ' This finds the walk-in customer made by TestStore. The default dealer shares the number
        ' "0000", but the search covers customers only.
        Return os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
    End Function

    Private Function Cash(Optional space As IObjectSpace = Nothing) As AccountLedger
        ' Popups pass their own object space, because a reference set on an object must come from
        ' that object's space.
        Return If(space, os).FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
    End Function

    Private Function TransactionOf(invoice As SellInvoice) As Transaction
        ' This returns Nothing when no committed transaction refers to the invoice, which
        ' FixTransaction's test checks before the repair.
        Return app.CreateObjectSpace().FindObject(Of Transaction)(New BinaryOperator("SellInvoice", invoice))
    End Function

    ' ---- products into the lines of a document
    <Fact>
    Public Sub AddProductByTagRaisesARowOrAddsALine()
        Dim rice = Product("Rice", 50)
        ' The tag "rain" matches "grain food" and "grain" as substrings but not "spice". Rice
        ' already has a line, so its quantity goes from 3 to 4. Oats gets a new line of 1 at its
        ' sell rate of 30.
        rice.SalesTag = "grain food"
        Product("Oats", 30).SalesTag = "grain"
        Product("Salt", 5).SalesTag = "spice"
        Dim inv = Invoice(Nothing, (rice, 3))
        os.CommitChanges()
        Dim grid = Lines(inv, "SellRecords")
        ' A blank line is added first. It stays blank, is left out by the filter at the Products
        ' check, and is still counted in the 3 rows at the end.
        Lv(grid).CollectionSource.Add(grid.View.ObjectSpace.CreateObject(Of SellRecord)())
        Dim byTag = Act(Of PopupWindowShowAction)(grid, "ProductByTag")
        Dim popup = byTag.ShowPopupWindow()
        CType(popup.View.CurrentObject, CollectProductTag).ProductTag = "rain"
        Assert.True(byTag.DoExecute(popup))
        Dim rows = Lv(grid).CollectionSource.List.Cast(Of SellRecord)().Where(Function(r) r.Products IsNot Nothing)
        Assert.Equal({"Rice 4 50", "Oats 1 30"}, rows.Select(Function(r) r.Products.Name & " " & r.Quantity & " " & r.SellRate))

        ' An untouched popup has no tag. The test expects a message and no new rows: Rice, Oats
        ' and the blank row make 3.
        Assert.True(byTag.DoExecute(byTag.ShowPopupWindow()))
        Assert.Equal("No tag inserted. Existing...", Message())
        Assert.Equal(3, Lv(grid).CollectionSource.List.Count)
    End Sub

    <Fact>
    Public Sub ProductListAddsPurchaseLinesAtLPR()
        Dim rice = Product("Rice", 50, 40)
        Product("Oats", 30, 22)
        Dim m = Memo((rice, 2))
        os.CommitChanges()
        Dim grid = Lines(m, "BuyRecords")
        Lv(grid).CollectionSource.Add(grid.View.ObjectSpace.CreateObject(Of BuyRecords)())
        Dim pick = Act(Of PopupWindowShowAction)(grid, "OpenProductList")
        Dim popup = pick.ShowPopupWindow()
        Assert.Equal("Products_ListView_SellRecords", popup.View.Id)
        ' Every product in the popup is selected. Rice is already on the memo at 2, so it becomes
        ' 3 and keeps the memo's rate of 10. Oats is new and comes in at its LPR of 22.
        Lv(popup).SelectedObjects = Lv(popup).CollectionSource.List
        Assert.True(pick.DoExecute(popup))
        Dim rows = Lv(grid).CollectionSource.List.Cast(Of BuyRecords)().Where(Function(r) r.Products IsNot Nothing)
        Assert.Equal({"Rice 3 10", "Oats 1 22"}, rows.Select(Function(r) r.Products.Name & " " & r.Quantity & " " & r.Rate))
    End Sub

    ' ---- the admin tasks on the main window's dashboard
    ''' <summary>Runs an admin task on the main window's dashboard; it shows the message given.</summary>
    Private Sub AdminTask(item As String, Optional shown As String = Nothing)
        ' Each call opens a new main window on Home and runs the task by its item id. A Nothing
        ' message skips the message check.
        Assert.True(Act(Of SingleChoiceAction)(Main("Home"), "AdminTask").DoExecute(item))
        If shown IsNot Nothing Then Assert.Equal(shown, Message())
    End Sub

    <Fact>
    Public Sub FixCustomerBalanceAndFixStartingBalanceBookStartingBalances()
        Dim ann = Customer("Ann")
        os.CommitChanges()
        ' Whatever transactions committing the customer booked are removed, so the fix must
        ' rebuild the balance from InitialDeposit alone, giving 70.
        os.Delete(ann.Transactions.ToList())
        ann.InitialDeposit = 70
        os.CommitChanges()
        AdminTask("FixCustomerBalance", "Customer balance fixed.")
        Assert.Equal(70D, Fresh(ann).FinalBalance)
        ' With a due of 30 against the deposit of 70, the starting-balance fix is expected to give
        ' 70 − 30 = 40.
        ann.InitialDue = 30
        WalkIn().InitialDeposit = 20
        os.CommitChanges()
        AdminTask("FixStartingBalance")
        Assert.Equal(40D, Fresh(ann).FinalBalance)
        Dim made = Fresh(WalkIn()).Transactions.Single()
        ' For the walk-in customer the fix is expected to book exactly one transaction, carrying
        ' the deposit of 20 and dated five years before today.
        Assert.Equal({20D, Today.AddYears(-5)}, {CObj(made.OptionalDeposit), made.TransactionDate})
    End Sub

    <Fact>
    Public Sub FixProductStockActivatesEveryItemAsProduct()
        Dim massage = Product("Massage", 100)
        massage.ItemType = Products.ProdType.Service
        massage.ItemStatus = Products.ProdStatus.Inactive
        os.CommitChanges()
        AdminTask("FixProductStock", "Product Stock fixed.")
        ' Both enums are compared as numbers, and both are expected back at 0 after the fix, away
        ' from Service and Inactive.
        Assert.Equal({0, 0}, {CInt(Fresh(massage).ItemType), CInt(Fresh(massage).ItemStatus)})
        AdminTask("FixAPR", "APR fixed.")
    End Sub

    <Fact>
    Public Sub MarkSyncedItemsFlagEveryRecord()
        Dim rice = Product("Rice", 50)
        Dim inv = Invoice(Nothing, (rice, 1))
        Dim m = Memo((rice, 1))
        Dim ret = os.CreateObject(Of ProductReturn)()
        ret.Customer = WalkIn()
        Dim expense = os.CreateObject(Of PettyCash)()
        os.CommitChanges()
        ' All six mark tasks run in turn before anything is checked. The last assertion counts
        ' transactions left with Synced = False and expects none.
        For Each item In {"MarkAllInvoiceSynced", "MarkMemoSynced", "MarkReturnSynced", "MarkExpenseSynced", "MarkProductSynced", "MarkTransactionSynced"}
            AdminTask(item)
        Next
        Assert.Equal({True, True, True, True, True}, {Fresh(inv).InvoiceSynced, Fresh(m).MemoSynced, Fresh(ret).ProductReturnSynced, Fresh(expense).Synced, Fresh(rice).ProductSynced})
        Assert.Equal(0, app.CreateObjectSpace().GetObjectsCount(GetType(Transaction), CriteriaOperator.Parse("Synced = False")))
    End Sub

    <Fact>
    Public Sub FixTransactionRestoresAnInvoicesTransaction()
        Dim inv = Invoice(Nothing, (Product("Rice", 50), 1))
        os.CommitChanges()
        ' Only the invoice's transaction is deleted and committed, so the invoice itself stays for
        ' FixTransaction to find.
        os.Delete(inv.Transaction)
        os.CommitChanges()
        Assert.Null(TransactionOf(inv))
        AdminTask("FixTransaction", "Transactions Fixed.")
        ' The rebuilt summary joins the walk-in customer's name with the invoice's MemoID.
        Assert.Equal("Sell to Walk In Customer MemoID " & inv.MemoID, TransactionOf(inv).TransactionSummary)
    End Sub

    <Fact>
    Public Sub MarkMemoCompletedBooksStockAndRates()
        Dim rice = Product("Rice", 50, 30)
        ' The memo is turned back to Pending, overriding the Completed that Memo sets, so
        ' committing it books no stock.
        Memo((rice, 4)).PurchaseMemoStatus = PurchaseMemo.MemoStatus.Pending
        os.CommitChanges()
        Assert.Equal(0.0, Fresh(rice).InStock)
        AdminTask("MarkPurchaseMemoCompleted", "Purchase Memo Status has been marked as Completed successfully.")
        ' Completing the memo books its 4 pieces. LPR becomes the memo's rate of 10, replacing 30.
        Assert.Equal({4.0, 10.0}, {Fresh(rice).InStock, Fresh(rice).LPR})
    End Sub

    <Fact>
    Public Sub ApplyProfitAndFixDiscountRewriteSaleLines()
        Dim rice = Product("Rice", 200, 120)
        Dim inv = Invoice(Nothing, (rice, 1))
        ' With quantity 1 at 200, the DiscountAmount of 20 expected later is 10 percent of the
        ' line.
        inv.SellRecords(0).Discount = 10
        os.CommitChanges()
        ' LPR moves to 150 after the sale, and the stored discount amount is zeroed, so both tasks
        ' have something to rewrite.
        rice.LPR = 150
        inv.SellRecords(0).DiscountAmount = 0
        os.CommitChanges()
        AdminTask("ApplyProfitToSales", "Profit Updated.")
        AdminTask("FixDiscountAmount", "Discount Amount has been updated.")
        Assert.Equal({150D, 20D}, {Fresh(inv).SellRecords(0).CostRate, Fresh(inv).SellRecords(0).DiscountAmount})

        ' An empty sale line is committed. With it present, ApplyProfitToSales is expected to
        ' report a "Profit Update: " message and leave the old line's cost at 150, not the new LPR
        ' of 160.
        os.CreateObject(Of SellRecord)()
        rice.LPR = 160
        os.CommitChanges()
        AdminTask("ApplyProfitToSales")
        Assert.StartsWith("Profit Update: ", Message())
        Assert.Equal(150D, Fresh(inv).SellRecords(0).CostRate)
    End Sub

    <Fact>
    Public Sub FixWastageAndReturnDateCopyLprAndDate()
        Dim rice = Product("Rice", 50, 30)
        Dim waste = os.CreateObject(Of WastageRecord)()
        waste.Product = rice
        Dim ret = os.CreateObject(Of ProductReturn)()
        ret.Customer = WalkIn()
        Dim line = os.CreateObject(Of ProductReturnLines)()
        line.Products = rice
        ret.ProductReturnLines.Add(line)
        os.CommitChanges()
        ' LPR changes only after the wastage record is committed, so FixWastageRecord must copy
        ' the new 33 onto it.
        rice.LPR = 33
        ret.ReturnDate = New Date(2024, 3, 1)
        ' The line's date is made to differ from its return's date. FixReturnDate is expected to
        ' copy the return's date onto the line.
        line.ReturnDate = Today
        os.CommitChanges()
        AdminTask("FixWastageRecord", "Wastage records updated.")
        AdminTask("FixReturnDate", "Product Return Date and Dealer Return Date has been fixed.")
        Assert.Equal(33.0, CDbl(Fresh(waste).LPR))
        Assert.Equal(New Date(2024, 3, 1), Fresh(line).ReturnDate)
    End Sub

    ' ---- cash hand-over
    <Fact>
    Public Sub HandOverAndApprovalBookTheTransfer()
        Dim bank = os.CreateObject(Of AccountLedger)()
        bank.AccountName = "Bank"
        Dim first = os.CreateObject(Of CashHandOver)()
        ' The earlier hand-over ends two days ago, and the new request is expected to start the
        ' day after, which is yesterday.
        first.HandOverDate = Today.AddDays(-3) : first.TransactionEndDate = Today.AddDays(-2) : first.FromAccount = Cash()
        os.CommitChanges()
        Dim handOver = Act(Of PopupWindowShowAction)(Detail(first), "HandOverCash")
        Dim popup = handOver.ShowPopupWindow()
        Assert.Equal("CashHandOver_DetailView_By_User", popup.View.Id)
        Dim request = CType(popup.View.CurrentObject, CashHandOver)
        Assert.Equal(Today.AddDays(-1), request.TransactionStartDate)
        request.Amount = 500 : request.FromAccount = Cash(popup.View.ObjectSpace)
        ' Dialogs presses OK on any confirmation the action raises.
        Dialogs(Sub() handOver.DoExecute(popup))
        Assert.Equal("Cash hand over request has been submitted.", Message())

        Dim approve = Act(Of PopupWindowShowAction)(Detail(request), "AdminApprovePopup")
        popup = approve.ShowPopupWindow()
        Assert.Equal("AccountLedgerTransfer_CashHandOver", popup.View.Id)
        ' The approval popup is expected to arrive filled with the request's 500 from Cash. Only
        ' the target ledger is set, using bank taken into the popup's space.
        Dim transfer = CType(popup.View.CurrentObject, AccountLedgerTransfer)
        Assert.Equal({500D, "Cash"}, {CObj(transfer.TotalAmount), transfer.FromAccount.AccountName})
        transfer.ToAccount = popup.View.ObjectSpace.GetObject(bank)
        Dialogs(Sub() approve.DoExecute(popup))
        Assert.Equal("Cash Hand Over request has been approved.", Message())
        Assert.Equal({True, Today}, {CObj(Fresh(request).Approved), Fresh(request).ApprovedOnDate})
        ' FindObject with no criteria returns the first transfer, which is the only one in the
        ' database.
        Assert.Equal(500D, app.CreateObjectSpace().FindObject(Of AccountLedgerTransfer)(Nothing).TotalAmount)
    End Sub

    ' ---- invoice status
    <Fact>
    Public Sub ChangeInvoiceStatusRebooksTheInvoices()
        ' The invoice is worth 2 × 50 = 100.
        Dim inv = Invoice(Nothing, (Product("Rice", 50), 2))
        os.CommitChanges()
        Dim change = Act(Of SingleChoiceAction)(List(GetType(SellInvoice), selected:={inv}), "ChangeInvoiceStatus")
        Assert.True(change.DoExecute("Pending"))
        Assert.Equal("Operation completed.", Message())
        ' After Pending, the transaction is expected to show no due and no payment rows, while the
        ' invoice's stored status still reads Completed.
        Assert.Equal({0D, 0}, {CObj(TransactionOf(inv).Due), TransactionOf(inv).ModeOfPayments.Count})
        Assert.Equal(SellInvoice.invoicestatus.Completed, Fresh(inv).Status)
        Assert.True(change.DoExecute("Processing"))
        ' Processing is expected to book the whole 100 as due.
        Assert.Equal(100D, TransactionOf(inv).Due)
    End Sub

    ' ---- customers
    <Fact>
    Public Sub ConcessionBooksAPositiveAmount()
        Dim ann = Customer("Ann")
        os.CommitChanges()
        Dim concession = Act(Of PopupWindowShowAction)(List(GetType(Customer), selected:={ann}), "Concession")
        ' Even an untouched concession popup is expected to book one transaction.
        Assert.True(concession.DoExecute(concession.ShowPopupWindow()))
        Assert.Equal(1, Fresh(ann).Transactions.Count)
        Dim popup = concession.ShowPopupWindow()
        With CType(popup.View.CurrentObject, Concession)
            .ConcessionAmount = 40 : .ReferredBy = "Boss" : .Description = "loyalty"
        End With
        Assert.True(concession.DoExecute(popup))
        Dim t = Fresh(ann).Transactions.Single(Function(x) x.TransactionType = Transaction.trtype.Concession)
        ' A concession of 40 raises a zero balance to 40, and its summary names who referred it
        ' and why.
        Assert.Equal({"Concession by Boss due to loyalty", "40"}, {t.TransactionSummary, CStr(Fresh(ann).FinalBalance)})
    End Sub

    <Fact>
    Public Sub ArchiveMarksTheSelectedCustomers()
        Dim ann = Customer("Ann")
        os.CommitChanges()
        Dim w = List(GetType(Customer))
        Dim archive = Act(Of SimpleAction)(w, "ArchiveSelectedCustomer")
        Assert.True(archive.DoExecute())
        ' Running the action with nothing selected only shows a message.
        Assert.Equal("Please select one or more customer to archive their transactions.", Message())
        Lv(w).SelectedObjects = {w.View.ObjectSpace.GetObject(ann)}
        Assert.True(archive.DoExecute())
        Assert.Equal("Selected customer has been archived.", Message())
        Assert.True(Fresh(ann).Archived)
    End Sub

    <Fact>
    Public Sub ViewLedgerPreviewsTheCustomersLedger()
        Dim ann = Customer("Ann", 25)
        os.CommitChanges()
        Dim w = List(GetType(Customer), selected:={ann})
        ' Dialogs closes the report preview and returns its text. The customer's deposit of 25
        ' shows as the balance.
        Dim shown = Dialogs(Sub() Assert.True(Act(Of SimpleAction)(w, "ViewLedger").DoExecute())).Single()
        Assert.Contains("Ann - Ann   Balance: 25", shown)
        Dim criteria = w.GetController(Of DevExpress.ExpressApp.ReportsV2.ReportServiceController)().LastCriteria
        ' The criteria the controller last used must compare against this customer's Oid.
        Assert.Equal(ann.Oid, CType(CType(criteria, BinaryOperator).RightOperand, OperandValue).Value)
    End Sub

    <Fact>
    Public Sub BalanceWithdrawalPaysOutOfTheLedger()
        Dim ann = Customer("Ann", 90)
        Dim bob = Customer("Bob")
        os.CommitChanges()
        Dim w = List(GetType(Customer), selected:={bob})
        Dim withdraw = Act(Of PopupWindowShowAction)(w, "BalanceWithdrawal")
        ' Bob has a zero balance, and with him selected the action is expected to stay disabled.
        Assert.False(withdraw.Enabled)
        Lv(w).SelectedObjects = {w.View.ObjectSpace.GetObject(ann)}
        Dim popup = withdraw.ShowPopupWindow()
        Dim bw = CType(popup.View.CurrentObject, BalanceWithdrawal)
        ' The popup is expected to offer the whole balance of 90. Taking 60 leaves 30, and the
        ' Cash ledger gets one payment debited 60.
        Assert.Equal(90D, bw.Amount)
        bw.Amount = 60 : bw.AccountLedger = Cash(popup.View.ObjectSpace)
        Assert.True(withdraw.DoExecute(popup))
        Assert.Equal(30D, Fresh(ann).FinalBalance)
        Assert.Equal(60D, Fresh(Cash()).ModeofPayment.Single().AmountDebit)
    End Sub

    ' ---- day close
    <Fact>
    Public Sub CloseDayRecordsTotalsLedgersAndStock()
        Dim rice = Product("Rice", 50, 30)
        ' Ten pieces bought at 10 make a purchase value of 100. Two sold at 50 make 100, all of it
        ' paid by the deposit.
        Memo((rice, 10))
        Dim inv = Invoice(Nothing, (rice, 2))
        inv.Deposit = 100
        os.CommitChanges()
        Dim w = Detail(inv)
        Assert.True(Act(Of SimpleAction)(w, "CloseDay").DoExecute())
        Assert.Equal("Day has been closed successfully.", Message())
        Dim closeDay = Act(Of ParametrizedAction)(w, "DayCloseAdmin")
        ' The date is passed as text in the current culture's short format. Two days ahead fails
        ' because tomorrow has no record yet.
        Assert.True(closeDay.DoExecute(Today.AddDays(2).ToShortDateString()))
        Assert.Equal("Previous day record not found. Create previous day record first.", Message())
        ' Closing tomorrow succeeds, because today's record was made by CloseDay.
        Assert.True(closeDay.DoExecute(Today.AddDays(1).ToShortDateString()))
        Dim days = app.CreateObjectSpace().GetObjects(Of DailyRecord)().OrderBy(Function(d) d.RecordDate).ToList()
        Assert.Equal({Today, Today.AddDays(1)}, days.Select(Function(d) d.RecordDate))
        Assert.Equal({1D, 100D, 100D, 100D}, {CDec(days(0).TotalCustomerServed), days(0).InvoiceTotal, days(0).TotalDepositFromInvoice, days(0).TotalPurchaseValue})
        Dim cash = days(0).LedgerState.Single(Function(s) s.IsMasterLedger)
        ' Cash took in the 100 deposit, and with no opening amount it closes at 100. That closing
        ' balance is expected to carry into tomorrow's opening.
        Assert.Equal({100D, 100D}, {cash.TotalIn, cash.ClosingBalance})
        Assert.Equal(100D, days(1).LedgerState.Single(Function(s) s.IsMasterLedger).InitialBalance)
        ' The first stock snapshot is taken on the day that is today at UTC+6.
        Dim based = days.Single(Function(d) d.RecordDate = Date.UtcNow.AddHours(6).Date)
        ' 10 bought − 2 sold leaves 8 pieces, and 8 at the purchase rate of 10 gives the stock
        ' value of 80.
        Assert.Equal({80D, 8D}, {based.TotalStockValue, CDec(based.StockData.Single().InStock)})
    End Sub

    ' ---- dealers
    <Fact>
    Public Sub DealerLedgerAndWithdrawal()
        Dim acme = Dealer()
        acme.InitialDebit = 80
        os.CommitChanges()
        Dim w = List(GetType(Dealer), selected:={acme})
        ' The ledger preview's text must contain the dealer's name.
        Assert.Contains("Acme", Dialogs(Sub() Assert.True(Act(Of SimpleAction)(w, "DealerLedger").DoExecute())).Single())
        Dim withdraw = Act(Of PopupWindowShowAction)(w, "ActionDealerBalanceWithdrawal")
        Dim popup = withdraw.ShowPopupWindow()
        Dim dw = CType(popup.View.CurrentObject, DealerBalanceWithdrawal)
        ' The withdrawal is expected to offer the whole initial debit of 80. Paying it brings the
        ' dealer to 0 and books 80 on the Cash ledger.
        Assert.Equal(80D, dw.Amount)
        dw.AccountLedger = Cash(popup.View.ObjectSpace)
        Assert.True(withdraw.DoExecute(popup))
        Assert.Equal(0D, Fresh(acme).FinalStand)
        Assert.Equal(80D, Fresh(Cash()).ModeofPayment.Single().Amount)
    End Sub

    ' ---- invoice returns
    <Fact>
    Public Sub ReturnProductAttachesAReturnToTheInvoice()
        Dim rice = Product("Rice", 50)
        Dim inv = Invoice(Customer("Ann"), (rice, 2))
        Dim walkIns = Invoice(Nothing)
        os.CommitChanges()
        Dim w = Detail(inv)
        Dim returnProduct = Act(Of PopupWindowShowAction)(w, "CreateProductReturn")
        ' The first popup is cancelled. The later count of one ProductReturn shows that a
        ' cancelled popup creates nothing.
        returnProduct.ShowPopupWindow().GetController(Of DialogController)().CancelAction.DoExecute()
        Dim popup = returnProduct.ShowPopupWindow()
        Assert.Equal("ProductReturnInvoice_DetailView", popup.View.Id)
        Dim ret = CType(popup.View.CurrentObject, ProductReturn)
        Dim line = popup.View.ObjectSpace.CreateObject(Of ProductReturnLines)()
        line.Products = popup.View.ObjectSpace.GetObject(rice) : line.PCSQuantity = 1
        ret.ProductReturnLines.Add(line)
        ' Returning 1 piece at 50 is expected to attach the same return object to the invoice and
        ' reduce its deposit from 100 to 50.
        Assert.True(returnProduct.DoExecute(popup))
        Dim current = CType(w.View.CurrentObject, SellInvoice)
        Assert.Same(ret, current.ProductReturn)
        Assert.Equal(50D, current.Deposit)
        ' Saving goes through Dialogs, so any confirmation raised on save is answered OK.
        Dialogs(Sub() Act(Of SimpleAction)(w, "Save").DoExecute())
        Assert.Equal(ret.MemoID, Fresh(inv).ReturnFromInvoice)
        Assert.Equal(1, app.CreateObjectSpace().GetObjects(Of ProductReturn)().Count)
        ' An invoice of the walk-in customer is expected to offer no return popup at all.
        Assert.Null(Act(Of PopupWindowShowAction)(Detail(walkIns), "CreateProductReturn").ShowPopupWindow())
    End Sub

    ' ---- the dashboard's new-object buttons
    <Fact>
    Public Sub DashboardButtonsOpenNewObjects()
        ' Each button is run on a new main window. It must open a detail view on a new object of
        ' the listed type, in edit mode.
        For Each c In {("Home", "NewInvoice", GetType(SellInvoice)), ("Home", "NewPurchaseMemo", GetType(PurchaseMemo)), ("Home", "NewCustomerPayment", GetType(Transaction)),
                       ("Home", "NewBuyerPayment", GetType(Transaction)), ("Home", "NewProductReturn", GetType(ProductReturn)),
                       ("MyBank", "NewAccountLedger", GetType(AccountLedger)), ("MyBank", "NewLedgerTransfer", GetType(AccountLedgerTransfer))}
            Assert.True(Act(Of SimpleAction)(Main(c.Item1), c.Item2).DoExecute())
            Dim shown = CType(app.ShowViewStrategy.LastWindow.View, DetailView)
            Assert.IsType(c.Item3, shown.CurrentObject)
            Assert.True(shown.ObjectSpace.IsNewObject(shown.CurrentObject) And shown.ViewEditMode = ViewEditMode.Edit)
        Next
        ' Main windows are not added to Windows, so Windows(3) is the fourth detail view opened,
        ' the one from NewBuyerPayment. It is expected to be a dealer payment.
        Assert.Equal(Transaction.trtype.DealerPayment, CType(app.ShowViewStrategy.Windows(3).View.CurrentObject, Transaction).TransactionType)
    End Sub

    <Fact>
    Public Sub NewNavigationItemsOpenBlankForms()
        ' Navigation items open their view in the main window itself, so the view is read straight
        ' from it.
        Assert.True(CType(Main("NewCreditInvoice").View.CurrentObject, SellInvoice).IsCreditInvoice)
        Dim w = Main("NewDealerPayment")
        Assert.Equal("DealerPayment_DetailView", w.View.Id)
        Assert.Equal(Transaction.trtype.DealerPayment, CType(w.View.CurrentObject, Transaction).TransactionType)
        For Each c In {("NewExpense", GetType(PettyCash)), ("NewReturnToDealer", GetType(ReturntoDealer)), ("NewProduct", GetType(Products))}
            w = Main(c.Item1)
            Assert.IsType(c.Item2, w.View.CurrentObject)
            Assert.True(w.View.ObjectSpace.IsNewObject(w.View.CurrentObject))
        Next
        Assert.Equal("SellInvoice_ListView", Main("InvoiceList").View.Id)
    End Sub

    ' ---- barcode labels
    <Fact>
    Public Sub PrintBarcodeLabelsTheMemosPieces()
        Dim rice = Product("[NB]00009", 50)
        ' The memo lines have quantities 2 and 1, so labels are expected as 2 for rice and 1 for
        ' oats.
        Dim m = Memo((rice, 2), (Product("OATS-0001234", 30), 1))
        m.PurchaseDate = New Date(2025, 3, 7)
        os.CommitChanges()
        Dim w = List(GetType(PurchaseMemo), "PurchaseMemo_ListView")
        Dim print = Act(Of SimpleAction)(w, "PrintBarcode")
        ' Printing with no memo selected shows only the message box.
        Assert.Equal({"No purchase memo selected. Select one or more purchase memo and try again."}, Dialogs(Sub() print.DoExecute()))
        Lv(w).SelectedObjects = {w.View.ObjectSpace.GetObject(m)}
        Dim preview = Dialogs(Sub() print.DoExecute()).Single().Split(CChar(vbLf))
        Dim code = Fresh(rice).ProdID
        ' The rice product's code "[NB]00009" is expected to be replaced. The new code starts with
        ' the dealer id AC, followed by the purchase date's day, month and year.
        Assert.StartsWith("AC-732025-", code)
        Assert.Equal(2, preview.Count(Function(l) l.StartsWith(code & "  Price: 50")))
        ' A code already of the form OATS-0001234 is expected to keep its id on the label.
        Assert.Equal(1, preview.Count(Function(l) l.StartsWith("OATS-0001234  Price: 30")))
    End Sub

    <Fact>
    Public Sub PrintBarcodeByProductsAsksTheQuantity()
        Dim rice = Product("RICE-0012345", 50)
        os.CommitChanges()
        Dim w = List(GetType(Products), "Products_ListView")
        Dim print = Act(Of SimpleAction)(w, "PrintBarcodeByProducts")
        Assert.Equal({"No products selected. Select one or more products and try again."}, Dialogs(Sub() print.DoExecute()))
        Lv(w).SelectedObjects = {w.View.ObjectSpace.GetObject(rice)}
        ' Both 0 and text that is not a number are refused with the same message. Last skips any
        ' earlier dialog texts.
        Assert.Equal("Quantity must be greater than 0", Dialogs(Sub() print.DoExecute(), input:="0").Last())
        Assert.Equal("Quantity must be greater than 0", Dialogs(Sub() print.DoExecute(), input:="abc").Last())
        Dim preview = Dialogs(Sub() print.DoExecute(), input:="3").Last()
        ' The three labels are expected to show the code's part after the dash.
        Assert.Equal(3, preview.Split(CChar(vbLf)).Count(Function(l) l.Trim() = "0012345"))

        ' These 31 products have no ProdID. After printing one label each, every one is expected
        ' to hold a different, non-empty id.
        Dim uncoded = Enumerable.Range(1, 31).Select(Function(i) Product(Nothing, i)).ToList()
        os.CommitChanges()
        Lv(w).SelectedObjects = uncoded.Select(Function(p) w.View.ObjectSpace.GetObject(p)).ToList()
        Dialogs(Sub() print.DoExecute(), input:="1")
        Assert.Equal(31, uncoded.Select(Function(p) Fresh(p).ProdID).Distinct().Count(Function(id) id IsNot Nothing))
    End Sub

    ' ---- ledger report
    <Fact>
    Public Sub PrintLedgerReportListsTheRange()
        ' Cash opens at 1000. The sale's 70 and a 25 transfer from Cash to Cash should both appear
        ' as rows in today's report.
        Cash().InitialBalance = 1000
        Invoice(Nothing, (Product("Rice", 70), 1)).Deposit = 70
        Dim transfer = os.CreateObject(Of AccountLedgerTransfer)()
        transfer.FromAccount = Cash() : transfer.ToAccount = Cash() : transfer.TotalAmount = 25
        os.CommitChanges()
        Dim print = Act(Of PopupWindowShowAction)(List(GetType(AccountLedger), selected:={Cash()}), "PrintLedgerReportPopup")
        Dim popup = print.ShowPopupWindow()
        With CType(popup.View.CurrentObject, LedgerDateParameter)
            .StartDate = Today : .EndDate = Today
        End With
        Dim preview = Dialogs(Sub() print.DoExecute(popup)).Single()
        Assert.Contains("Opening balance: 1000", preview)
        Assert.Contains("Sell to Walk In Customer MemoID Auto | 0 | 70", preview)
        Assert.Contains("Cash to Cash transfer. | 25 | 0", preview)
    End Sub

    ' ---- item status
    <Fact>
    Public Sub ChangeItemStatusAsksFirst()
        Dim rice = Product("Rice", 50)
        os.CommitChanges()
        Dim status = Act(Of SingleChoiceAction)(List(GetType(Products), selected:={rice}), "ChangeItemStatus")
        ' Answering No leaves the item active, so the change happens only after Yes.
        Dialogs(Sub() status.DoExecute("MarkInactive"), "No")
        Assert.Equal(Products.ProdStatus.Active, Fresh(rice).ItemStatus)
        Assert.Equal({"Do you really want to deactive the selected item(s) "}, Dialogs(Sub() status.DoExecute("MarkInactive"), "Yes"))
        Assert.Equal(Products.ProdStatus.Inactive, Fresh(rice).ItemStatus)
        Dialogs(Sub() status.DoExecute("MarkActive"), "Yes")
        Assert.Equal(Products.ProdStatus.Active, Fresh(rice).ItemStatus)
    End Sub

    ' ---- store transfers
    <Fact>
    Public Sub ReceiveTransferMakesStockRows()
        Dim rice = Product("Rice", 50)
        Dim transfer = os.CreateObject(Of StoreTransfer)()
        transfer.TransferTo = os.CreateObject(Of Warehouse)()
        transfer.TransferTo.StoreHouseName = "Shop"
        Dim moved = os.CreateObject(Of TransferredProducts)()
        moved.ProductName = rice : moved.Quantity = 4
        transfer.ProductsTransferred.Add(moved)
        os.CommitChanges()
        Dim w = List(GetType(StoreTransfer), "StoreTransfer_Receive", {transfer})
        Assert.True(Act(Of SimpleAction)(w, "ReceiveTransfer").DoExecute())
        Assert.Equal("Store Transfer has been received.", Message())
        Assert.True(Fresh(transfer).TransferComplete)
        ' Receiving is expected to give the product a stock row in the main warehouse and one in
        ' the receiving shop.
        Assert.Equal({"MainWarehouse", "Shop"}, Fresh(rice).WarehouseProducts.Select(Function(r) r.WareHouseName.StoreHouseName).OrderBy(Function(n) n))
        ' The completed transfer is expected to drop out of the receive list.
        Assert.Empty(Lv(w).CollectionSource.List)
    End Sub

    ' ---- returns to dealers
    <Fact>
    Public Sub ReturnSelectedItemOpensADealerReturn()
        Dim m = Memo((Product("Rice", 50), 5), (Product("Oats", 30), 2))
        os.CommitChanges()
        Dim grid = Lines(m, "BuyRecords")
        ' Only the rice line is selected, so only it may reach the dealer return, with its
        ' quantity of 5 and memo rate of 10.
        Lv(grid).SelectedObjects = Lv(grid).CollectionSource.List.Cast(Of BuyRecords)().Where(Function(r) r.Products.Name = "Rice").ToList()
        Assert.True(Act(Of SimpleAction)(grid, "ReturnSelectedItem").DoExecute())
        Dim ret = CType(app.ShowViewStrategy.LastWindow.View.CurrentObject, ReturntoDealer)
        ' The new return is expected to carry the memo's dealer and MemoID.
        Assert.Equal({"Acme", m.MemoID}, {ret.Dealer.DealerName, ret.MemoID})
        Assert.Equal({"Rice 5 10"}, ret.ReturnToDealerLines.Select(Function(l) l.Products.Name & " " & l.Quantity & " " & l.Rate))
    End Sub

    ' ---- sales packages
    <Fact>
    Public Sub SalesPackageAddsItsItems()
        Dim rice = Product("Rice", 50)
        Dim pack = os.CreateObject(Of SalesPackage)()
        Dim item = os.CreateObject(Of SalesPackageItem)()
        item.PackageProduct = rice : item.Quantity = 3
        pack.PackageItems.Add(item)
        Dim inv = Invoice(Nothing, (rice, 1))
        os.CommitChanges()
        Dim w = Detail(inv)
        Dim shown = CType(CType(w.View, DetailView).FindItem("SellRecords"), ListPropertyEditor).ListView.CollectionSource
        Assert.Single(shown.List)
        Dim add = Act(Of PopupWindowShowAction)(w, "Show Sales Package")
        Dim popup = add.ShowPopupWindow()
        popup.View.CurrentObject = popup.View.ObjectSpace.GetObject(pack)
        ' The package's 3 rice are expected as a separate line next to the existing line of 1, not
        ' merged into it.
        Assert.True(add.DoExecute(popup))
        Assert.Equal("Sales Package Added Successfully.", Message())
        Assert.Equal({1.0, 3.0}, shown.List.Cast(Of SellRecord)().Select(Function(r) r.Quantity).OrderBy(Function(q) q))
        ' A popup with no package chosen is expected to add nothing, so the grid keeps 2 lines.
        add.DoExecute(add.ShowPopupWindow())
        Assert.Equal(2, shown.List.Count)
    End Sub

    ' ---- generic-name search
    <Fact>
    Public Sub SearchByGenericFindsTheGenericsProducts()
        Dim para = os.CreateObject(Of GenericName)()
        para.dp = "Paracetamol"
        Dim napa = Product("Napa", 2)
        napa.GenericName = para
        Product("Ace", 2).GenericName = para
        Product("Rice", 50)
        os.CommitChanges()
        Dim w = List(GetType(Products), selected:={napa})
        Assert.True(Act(Of SimpleAction)(w, "SearchByGenericAction").DoExecute())
        ' The list is expected to be narrowed to the products sharing Napa's generic name, so Rice
        ' drops out.
        Assert.Equal({"Ace", "Napa"}, Lv(w).CollectionSource.List.Cast(Of Products)().Select(Function(p) p.Name).OrderBy(Function(n) n))
    End Sub

    ' ---- program settings
    <Fact>
    Public Sub ProgramSettingsEditsTheSettings()
        Dim w = List(GetType(Customer), selected:={WalkIn()})
        Dim settings = Act(Of PopupWindowShowAction)(w, "ProgramSettings")
        Dim popup = settings.ShowPopupWindow()
        CType(popup.View.CurrentObject, ProgramSettings).BarcodeCountInTemplate = 24
        Assert.True(settings.DoExecute(popup))
        ' Single confirms that editing the settings keeps the one settings row made by TestStore.
        Assert.Equal(24, app.CreateObjectSpace().GetObjects(Of ProgramSettings)().Single().BarcodeCountInTemplate)
    End Sub

    <Fact>
    Public Sub DeleteDuplicatesKeepsTheFirst()
        ' Only one of the four products may go: the second copy matching the first on ProdID, name
        ' and rate. The copy at 55 and the one under ProdID Rice2 stay.
        Product("Rice", 50)
        Product("Rice", 50)
        Product("Rice", 55)
        Product("Rice2", 50).Name = "Rice"
        os.CommitChanges()
        Assert.True(Act(Of SimpleAction)(List(GetType(Customer)), "DeleteDuplicates").DoExecute())
        Assert.Equal(3, app.CreateObjectSpace().GetObjectsCount(GetType(Products), Nothing))
    End Sub

    ' ---- the actions follow the customer of a new invoice
    <Fact>
    Public Sub ApplyTPRateSellsAtCostPlusOne()
        Dim ann = Customer("Ann")
        ann.CanSellInTP = True
        Dim rice = Product("Rice", 50, 30)
        os.CommitChanges()
        Dim dos = app.CreateObjectSpace(GetType(SellInvoice))
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateDetailView(dos, dos.CreateObject(Of SellInvoice)())), Nothing)
        Dim w = app.ShowViewStrategy.LastWindow
        Dim current = CType(w.View.CurrentObject, SellInvoice)
        Dim tp = Act(Of SimpleAction)(w, "ApplyTPRate")
        Dim returnProduct = Act(Of PopupWindowShowAction)(w, "CreateProductReturn")
        ' A new invoice without a customer is expected to disable both actions. They follow the
        ' customer as it changes, before anything is committed.
        Assert.Equal({False, False}, {tp.Enabled.ResultValue, returnProduct.Enabled.ResultValue})
        current.Customer = dos.GetObject(ann)
        Assert.Equal({True, True}, {tp.Enabled.ResultValue, returnProduct.Enabled.ResultValue})
        Dim line = dos.CreateObject(Of SellRecord)()
        line.Products = dos.GetObject(rice) : line.Quantity = 2
        current.SellRecords.Add(line)
        current.Discount = 5
        Assert.True(tp.DoExecute())
        Assert.Equal("TP Rate applied.", Message())
        ' The TP rate is the LPR plus one, 30 + 1 = 31, and applying it clears the invoice
        ' discount.
        Assert.Equal({31D, 0D}, {current.SellRecords(0).SellRate, current.Discount})
        current.Customer = dos.GetObject(WalkIn())
        ' Going back to the walk-in customer is expected to disable both actions again.
        Assert.Equal({False, False}, {tp.Enabled.ResultValue, returnProduct.Enabled.ResultValue})
    End Sub

    ' ---- lookups narrowed by their criteria, read again for the object being edited
    <Fact>
    Public Sub LookupsOfferWhatTheirCriteriaName()
        Dim acme = Dealer()
        Dim rice = Product("Rice", 50)
        ' Only rice names this dealer as its last source, so a memo loading from that dealer
        ' offers rice alone.
        rice.LastPurchasedFrom = acme.DealerWithMobile
        Product("Oats", 30).LastPurchasedFrom = "Other(017)"
        Dim m = Memo((rice, 1))
        m.LoadProductsFrom = acme
        Dim bank = os.CreateObject(Of AccountLedger)()
        bank.AccountName = "Bank"
        os.CommitChanges()
        Dim lineView = CType(Detail(m.BuyRecords(0)).View, DetailView)
        ' Each choices list begins with the lookup's "(none)" entry.
        Assert.Equal({"(none)", "Rice"}, Choices(lineView, "Products"))
        CType(lineView.CurrentObject, BuyRecords).PurchaseMemo.LoadProductsFrom = Nothing
        ' With no dealer to load from, the lookup is expected to offer all products.
        Assert.Equal({"(none)", "Oats", "Rice"}, Choices(lineView, "Products"))
        Dim pos = app.CreateObjectSpace(GetType(ModeOfPaymentInvoice))
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateDetailView(pos, pos.CreateObject(Of ModeOfPaymentInvoice)())), Nothing)
        ' The payment's ledger lookup is expected to offer Cash but not the new Bank ledger.
        Assert.Equal({"(none)", "Cash"}, Choices(CType(app.ShowViewStrategy.LastWindow.View, DetailView), "AccountLedger"))
        Dim bos = app.CreateObjectSpace(GetType(BuyRecords))
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateDetailView(bos, bos.CreateObject(Of BuyRecords)())), Nothing)
        ' A new purchase line without a memo is expected to offer all products.
        Assert.Equal({"(none)", "Oats", "Rice"}, Choices(CType(app.ShowViewStrategy.LastWindow.View, DetailView), "Products"))
    End Sub

    ''' <summary>The texts of a lookup's choices as the user opens it.</summary>
    Private Shared Function Choices(view As DetailView, member As String) As String()
        Dim lookup = CType(CType(view.FindItem(member), PropertyEditor).Control, DevExpress.XtraEditors.LookUpEdit)
        ' OnEnter is protected, so it is invoked through reflection. It raises Enter as if the
        ' user had focused the lookup, and the lookup then reads its choices for the object being
        ' edited.
        GetType(WinForms.Control).GetMethod("OnEnter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lookup, {EventArgs.Empty})
        Return lookup.Items.Select(Function(c) c.ToString()).ToArray()
    End Function
End Class
