Imports WinForms = System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.Templates
Imports JalvoTia.Module
Imports Xunit

''' <summary>
''' The actions and the printing after a save of the Windows Forms module (JalvoTia.Module.Win), run in the
''' program's windows with a user answering the dialogs.
''' </summary>
Public Class WinControllerTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own application, which
    ''' Dispose cleans up.
    ''' </summary>
    Private ReadOnly app As JalvoTiaWindowsFormsApplication = StartTests.StartApplication()

    ''' <summary>The test's windows close with their changes dropped, so that no later test meets them.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The gateway processes started by Gateway are ended, so none stays bound to its port.
        For Each server In gateways
            server.Kill()
        Next
        ' ToList takes a snapshot because closing changes Windows. Rolling back first means no
        ' window closes with pending changes.
        For Each w In app.ShowViewStrategy.Windows.ToList()
            w.View?.ObjectSpace?.Rollback()
            w.Close()
        Next
    End Sub

    ''' <summary>
    ''' Runs a step while a user answers its dialogs: an input or file box gets the next answer and OK,
    ''' a popup is filled by the next answer and accepted; a message box (answered Yes if it asks) or
    ''' a report preview is recorded (its text) and closed.
    ''' </summary>
    Friend Shared Function Answering(run As Action, ParamArray answers As Object()) As List(Of String)
        ' Records are added in the order the forms are met, once per form.
        Dim shown As New List(Of String)
        ' Answers are used in order. Popups take an Action(Of Window) and input boxes take text.
        Dim queue As New Queue(Of Object)(answers)
        ' Counts the ticks on which a dialog ignored the current text answer. At 20 the answer is
        ' dropped.
        Dim ignored = 0
        Dim answer As EventHandler =
            Sub()
                ' Only modal forms are handled. ToList guards against forms closing while the loop
                ' runs.
                For Each f In WinForms.Application.OpenForms.Cast(Of WinForms.Form)().Where(Function(x) x.Modal).ToList()
                    Dim message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    ' OrElse binds weaker than AndAlso: the input is a TextBox, or a ComboBox
                    ' whose DropDown style lets text be typed.
                    Dim input = f.Controls.Cast(Of WinForms.Control)().FirstOrDefault(Function(c) TypeOf c Is WinForms.TextBox OrElse TypeOf c Is WinForms.ComboBox AndAlso CType(c, WinForms.ComboBox).DropDownStyle = WinForms.ComboBoxStyle.DropDown)
                    ' Popups are checked first. The next answer must be an Action(Of Window), or
                    ' CType throws. Accepting through the DialogController closes the popup, so
                    ' Close is skipped.
                    If TypeOf f Is PopupForm AndAlso queue.Count > 0 Then
                        Dim popup = CType(f, PopupForm).Window
                        CType(queue.Dequeue(), Action(Of Window))(popup)
                        popup.GetController(Of DialogController)().AcceptAction.DoExecute()
                        Continue For
                    ElseIf message IsNot Nothing Then
                        ' A message box is recorded as "Message: " followed by its text.
                        shown.Add("Message: " & CStr(message.GetValue(f)))
                        ' A box with a Yes button is answered Yes, which closes it. A box without
                        ' one falls through to Close.
                        Dim yes = f.Controls.OfType(Of WinForms.Button)().FirstOrDefault(Function(b) b.Text = "Yes")
                        If yes IsNot Nothing Then yes.PerformClick() : Continue For
                    ElseIf f.AcceptButton IsNot Nothing AndAlso input IsNot Nothing AndAlso queue.Count > 0 Then
                        ' Peek rather than Dequeue, so that the same text can be typed again on
                        ' the next tick if the dialog stays open.
                        input.Text = CStr(queue.Peek())
                        f.AcceptButton.PerformClick()
                        ' A dialog that ignores the answer (a file dialog still filling) is answered again on the next
                        ' ticks, for two seconds; one that still refuses it is then closed.
                        ignored += 1
                        ' The answer is used up once the dialog sets a result or after 20 tries.
                        ' The counter resets for the next dialog.
                        If f.DialogResult <> WinForms.DialogResult.None OrElse ignored = 20 Then queue.Dequeue() : ignored = 0
                        Continue For
                    Else
                        ' A recorded form is its type name and title, then the text of its TextBox
                        ' children, one per line. Assertions such as
                        ' StartsWith("ReportPreviewForm: Small Invoice") depend on this form.
                        shown.Add(f.GetType().Name & ": " & f.Text & vbLf & String.Join(vbLf, f.Controls.OfType(Of WinForms.TextBox)().Select(Function(t) t.Text)))
                    End If
                    f.Close()
                Next
            End Sub
        ' Messages still pending (the quit that an earlier Application.Exit posts among them) go first.
        WinForms.Application.DoEvents()
        ' The handler and the step go to ControllerTests.WhileIdle, and shown is read only after
        ' it returns.
        ControllerTests.WhileIdle(answer, run)
        Return shown
    End Function

    Private Function Show(view As DevExpress.ExpressApp.View) As Window
        ' The new window becomes the strategy's LastWindow, which is returned as the shown window.
        app.ShowViewStrategy.ShowView(New ShowViewParameters(view), Nothing)
        Return app.ShowViewStrategy.LastWindow
    End Function

    Private Function Detail(Of T)(obj As T) As Window
        Dim os = app.CreateObjectSpace()
        ' The object is fetched into a new object space, so the detail view edits its own copy,
        ' not the caller's.
        Return Show(app.CreateDetailView(os, os.GetObject(obj)))
    End Function

    Private Function List(type As Type, ParamArray selected As Object()) As Window
        Dim os = app.CreateObjectSpace()
        Dim w = Show(app.CreateListView(os, type, True))
        ' The selection is mapped into the list's object space, since the view's selected objects
        ' come from that space. No arguments leave the selection empty.
        CType(w.View, ListView).SelectedObjects = selected.Select(Function(o) os.GetObject(o)).ToList()
        Return w
    End Function

    Private Shared Function Act(Of T As ActionBase)(frame As Frame, id As String) As T
        Return CType(frame.Actions.First(Function(a) a.Id = id), T)
    End Function

    Private Function Shown(Of T)() As T
        ' The current object of the latest window's view, for example the record an action has
        ' just opened.
        Return CType(app.ShowViewStrategy.LastWindow.View.CurrentObject, T)
    End Function

    Private Function Saving(obj As Object, os As IObjectSpace) As List(Of String)
        ' The detail view uses the caller's object space, so the unsaved object itself is saved.
        ' The dialogs the save shows, such as previews and messages, are returned.
        Return Answering(Sub() Show(app.CreateDetailView(os, obj)).GetController(Of ModificationsController)().SaveAction.DoExecute())
    End Function

    Private Sub Settings(change As Action(Of ProgramSettings))
        Dim os = app.CreateObjectSpace()
        ' The change is committed at once, so the views and controllers that run next read the new
        ' settings.
        change(os.FindObject(Of ProgramSettings)(Nothing))
        os.CommitChanges()
    End Sub

    Private Shared Function NewProduct(os As IObjectSpace, name As String, sellRate As Decimal) As Products
        ' If FindObject finds a product with this ProdID, it is updated instead of a new one being
        ' created. ProdID and Name both take the given name.
        Dim product = If(os.FindObject(Of Products)(New BinaryOperator("ProdID", name)), os.CreateObject(Of Products)())
        product.ProdID = name
        product.Name = name
        product.SellRate = sellRate
        Return product
    End Function

    Private Shared Function NewCustomer(os As IObjectSpace, name As String, mobile As String, Optional balance As Decimal = 0) As Customer
        Dim customer = os.CreateObject(Of Customer)()
        customer.BuyerName = name
        customer.MobileNumber = mobile
        ' InitialDeposit starts the customer's balance. The IOU test passes 300 to make a customer
        ' who is owed money.
        customer.InitialDeposit = balance
        Return customer
    End Function

    ''' <summary>A saved invoice for Karim (01711): 2 Rice at 80, 1 Oil at 150 and 3 Salt at 20, unpaid.</summary>
    Private Function SoldInvoice() As SellInvoice
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        invoice.Customer = NewCustomer(os, "Karim", "01711")
        ' Lines: 2 × 80 = 160, 1 × 150 = 150 and 3 × 20 = 60, so the invoice totals 370. Later
        ' assertions rely on this figure.
        For Each l In {("Rice", 80D, 2.0), ("Oil", 150D, 1.0), ("Salt", 20D, 3.0)}
            Dim line = os.CreateObject(Of SellRecord)()
            line.Products = NewProduct(os, l.Item1, l.Item2)
            line.Quantity = l.Item3
            invoice.SellRecords.Add(line)
        Next
        os.CommitChanges()
        Return invoice
    End Function

    ''' <summary>The invoice's lines list (nested in its detail view) with Rice and Oil selected.</summary>
    Private Function SoldLines() As Frame
        ' The lines list is the ListPropertyEditor of SellRecords in the invoice's detail view.
        Dim lines = CType(CType(Detail(SoldInvoice()).View, DetailView).FindItem("SellRecords"), ListPropertyEditor)
        ' Salt is left out, so the selection is Rice (160) and Oil (150), 310 in all.
        lines.ListView.SelectedObjects = lines.ListView.CollectionSource.List.Cast(Of SellRecord)().Where(Function(r) r.Products.Name <> "Salt").ToList()
        ' The nested frame carries the line actions QuickPurchase and QuickReturn.
        Return lines.Frame
    End Function

    <Fact>
    Public Sub SavingAnInvoiceShowsPrintsOrSkipsItAsThePrintOptionSays()
        ' The updater's print option is OnlyShow.
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        Dim line = os.CreateObject(Of SellRecord)()
        ' A single line of 2 at 80, which the preview must show as 160.
        line.Products = NewProduct(os, "Basmati Rice", 80)
        line.Quantity = 2
        invoice.SellRecords.Add(line)
        Dim w = Show(app.CreateDetailView(os, invoice))
        Dim save = w.GetController(Of ModificationsController)().SaveAction
        ' Single: saving opens exactly one form, the preview, and no message.
        Dim preview = Answering(Sub() save.DoExecute()).Single()
        Assert.StartsWith("ReportPreviewForm: Small Invoice", preview)
        Assert.Contains("Basmati Rice | 2 | 80 | 160", preview)

        ' With DoNotPrint, the quantity is changed so that the save has something to store.
        Settings(Sub(s) s.PrintInvoiceOption = ProgramSettings.invoiceprintoption.DoNotPrint)
        line.Quantity = 3
        Assert.Empty(Answering(Sub() save.DoExecute()))

        ' Straight to the default printer, without a preview; this machine has none.
        Settings(Sub(s) s.PrintInvoiceOption = ProgramSettings.invoiceprintoption.SilentPrint)
        line.Quantity = 4
        ' The printer exception comes out through Answering to the test.
        Assert.Throws(Of Drawing.Printing.InvalidPrinterException)(Sub() Answering(Sub() save.DoExecute()))
        ' Quantity 4 is in the store even though printing threw, so the save committed before
        ' printing began.
        Assert.Equal(4.0, app.CreateObjectSpace().GetObject(line).Quantity)
    End Sub

    <Fact>
    Public Sub SavingACustomerPaymentArchivesAndShowsItsReceipt()
        Dim os = app.CreateObjectSpace()
        Dim payment = os.CreateObject(Of Transaction)()
        payment.TransactionType = Transaction.trtype.CustomerPayment
        payment.Customer = NewCustomer(os, "Karim", "01711")
        payment.OptionalDeposit = 500
        Dim preview = Saving(payment, os).Single()
        Assert.Contains("Party: Karim", preview)
        Assert.Contains("Received: 500", preview)
        ' The ReportArchive row that FindObject returns carries the payment's TransactionID.
        Assert.Equal(payment.TransactionID, app.CreateObjectSpace().FindObject(Of ReportArchive)(Nothing).TransactionID)
    End Sub

    <Fact>
    Public Sub SavingAReturnShowsItsSlip()
        Dim os = app.CreateObjectSpace()
        Dim productReturn = os.CreateObject(Of ProductReturn)()
        productReturn.Customer = NewCustomer(os, "Rahim", "01811")
        Dim line = os.CreateObject(Of ProductReturnLines)()
        line.Products = NewProduct(os, "Sugar", 60)
        line.Quantity = 1
        productReturn.ProductReturnLines.Add(line)
        Dim preview = Saving(productReturn, os).Single()
        Assert.Contains("Product Return Small" & vbLf & "Contact:", preview)
        ' The return's single line, 1 Sugar at 60, appears in the slip as a row whose first and
        ' last amounts are both 60.
        Assert.Contains("Sugar | 1 | 60 | 0 | 60", preview)
    End Sub

    <Fact>
    Public Sub SavingAHandOverShowsItsReport()
        Dim os = app.CreateObjectSpace()
        Dim handOver = os.CreateObject(Of CashHandOver)()
        handOver.Amount = 1200
        Dim preview = Saving(handOver, os).Single()
        Assert.StartsWith("ReportPreviewForm: Cash Hand Over Report", preview)
        ' The amount of 1200 appears in the report as 1,200.00.
        Assert.Contains("1,200.00", preview)
    End Sub

    <Fact>
    Public Sub DeliveringABookingSavesItAndShowsItsSlip()
        Dim os = app.CreateObjectSpace()
        Dim booking = os.CreateObject(Of AdvanceBooking)()
        booking.Customer = NewCustomer(os, "Jamal", "01911")
        ' The end date is set three days ahead.
        booking.BookingEndDate = Today.AddDays(3)
        Dim line = os.CreateObject(Of AdvanceBookingLines)()
        line.Products = NewProduct(os, "Flour", 40)
        line.Quantity = 5
        booking.AdvanceBookingLines.Add(line)
        booking.Deposit = 50
        ' The booking is saved before the list opens, so the list's object space can fetch it. Its
        ' total is 5 × 40 = 200, with 50 paid in advance.
        os.CommitChanges()
        Dim bookings = List(GetType(AdvanceBooking), booking)
        ' Single: delivering shows only the slip.
        Dim preview = Answering(Sub() Act(Of SimpleAction)(bookings, "BookingDelivered").DoExecute()).Single()
        ' A new object space reads BookingDelivered as True, so the flag was committed.
        Assert.True(app.CreateObjectSpace().GetObject(booking).BookingDelivered)
        Assert.Contains("Flour | 5 | 40 | 200" & vbLf & "Discount: 0 Total: 200 Advance: 50 Due: 150", preview)

        ' Create Invoice: a new, unsaved invoice whose deposit is the booking's due.
        Act(Of SimpleAction)(bookings, "CreateInvoice").DoExecute()
        ' Create Invoice opens the new invoice in the last window.
        Dim invoice = Shown(Of SellInvoice)()
        ' The deposit of 150 is the booking's due, 200 − 50. The MemoID is carried over from the
        ' booking.
        Assert.Equal({"Jamal", booking.MemoID, "Flour", "150"}, {invoice.Customer.BuyerName, invoice.MemoID, invoice.SellRecords.Single().Products.Name, CStr(invoice.Deposit)})
        Assert.True(invoice.Session.IsNewObject(invoice))
    End Sub

    <Fact>
    Public Sub PrintTokenShowsTheCouponOnlyForACustomerOwedMoney()
        Dim os = app.CreateObjectSpace()
        ' Owed starts with 300. Even starts with 0.
        Dim owed = NewCustomer(os, "Owed", "01511", 300)
        Dim even = NewCustomer(os, "Even", "01611")
        os.CommitChanges()
        Dim customers = List(GetType(Customer), owed)
        ' The same action object is executed for both selections.
        Dim token = Act(Of SimpleAction)(customers, "PrintToken")
        Dim preview = Answering(Sub() token.DoExecute()).Single()
        Assert.Contains("I Owe You (IOU) Coupon" & vbLf & "Name: | Owed", preview)
        Assert.Contains("300.00", preview)
        ' The selection is switched inside the open list, using the list's own object space.
        CType(customers.View, ListView).SelectedObjects = {customers.View.ObjectSpace.GetObject(even)}
        Assert.Equal({"Message: I owe nothing to you."}, Answering(Sub() token.DoExecute()))
    End Sub

    <Fact>
    Public Sub QuickPurchaseMakesAMemoOfTheSelectedLinesAtTheirSellRates()
        Dim lines = SoldLines()
        Dim quick = Act(Of SingleChoiceAction)(lines, "QuickPurchase")
        ' Without credit, the memo's dealer is the walk-in dealer with number "0000".
        quick.DoExecute("PurchaseWithoutCredit")
        Assert.Equal("0000", Shown(Of PurchaseMemo)().Dealer.MobileNumber)
        quick.DoExecute("PurchaseWithCredit")
        Dim memo = Shown(Of PurchaseMemo)()
        ' With credit, no dealer is set.
        Assert.Null(memo.Dealer)
        ' Only the two selected lines are copied, each at its invoice rate and quantity.
        Assert.Equal({"Rice 2x80", "Oil 1x150"}, memo.BuyRecords.Select(Function(b) b.Products.Name & " " & b.Quantity & "x" & b.Rate))
        ' The memo's MemoID is the source invoice's MemoID.
        Assert.Equal(CType(lines.View, ListView).CollectionSource.List.Cast(Of SellRecord)().First().SellInvoice.MemoID, memo.MemoID)
    End Sub

    <Fact>
    Public Sub ReturnWithoutInvoiceCopiesTheSelectedLinesAndTheCustomer()
        ' The choice is picked by the item id Action_ReturnWithoutInvoice.
        Act(Of SingleChoiceAction)(SoldLines(), "QuickReturn").DoExecute("Action_ReturnWithoutInvoice")
        Dim productReturn = Shown(Of ProductReturn)()
        Assert.Equal("Karim", productReturn.Customer.BuyerName)
        Assert.Equal({"Rice 2x80", "Oil 1x150"}, productReturn.ProductReturnLines.Select(Function(l) l.Products.Name & " " & l.Quantity & "x" & l.Rate))
        ' 310 = 2 × 80 + 1 × 150, the selected lines only.
        Assert.Equal(310.0, productReturn.Total)
    End Sub

    <Fact>
    Public Sub ReturnWithInvoiceSavesTheExchangeInvoiceWithItsReturn()
        Act(Of SingleChoiceAction)(SoldLines(), "QuickReturn").DoExecute("Action_ReturnWithInvoice")
        Dim exchange = Shown(Of SellInvoice)()
        ' Karim owes the 370 of the sold invoice; the 310 returned leaves 60 to pay.
        Assert.Equal(60D, exchange.Deposit)
        ' The exchange invoice is saved through the window that shows it.
        Answering(Sub() app.ShowViewStrategy.LastWindow.GetController(Of ModificationsController)().SaveAction.DoExecute())
        Dim saved = app.CreateObjectSpace().GetObject(exchange)
        ' The saved invoice's ReturnFromInvoice names the return's MemoID, and the return holds
        ' both selected lines.
        Assert.Equal(saved.ReturnFromInvoice, saved.ProductReturn.MemoID)
        Assert.Equal(2, saved.ProductReturn.ProductReturnLines.Count)
    End Sub

    <Fact>
    Public Sub RewardPointsAboveTheRemainingOnesAreRefused()
        Dim sold = SoldInvoice()
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        ' The customer is fetched into this object space so that the new invoice can reference
        ' him.
        invoice.Customer = os.GetObject(sold.Customer)
        Dim line = os.CreateObject(Of SellRecord)()
        ' NewProduct finds the saved Rice and reuses it at 80.
        line.Products = NewProduct(os, "Rice", 80)
        invoice.SellRecords.Add(line)
        Dim apply = Act(Of SimpleAction)(Show(app.CreateDetailView(os, invoice)), "ApplyRewardPoint")
        ' 2% of each invoice: 7 points of the 370 sold and 2 of this one's 80.
        Assert.Equal({"Message: Customer has 9 reward point remaining. Try again with a lower value."}, Answering(Sub() apply.DoExecute(), "10"))
        ' The refused entry leaves UsedRewardPoint at 0.
        Assert.Equal(0, invoice.UsedRewardPoint)
        ' No dialog shows for an accepted value.
        Assert.Empty(Answering(Sub() apply.DoExecute(), "9"))
        Assert.Equal(9, invoice.UsedRewardPoint)
        ' 80 − 9 = 71: each point used takes one off the total.
        Assert.Equal(71D, invoice.TotalWithVAT)
    End Sub

    <Fact>
    Public Sub DiscountPercentGoesOnEveryLineAndANegativeOneIsRefused()
        Dim w = Detail(SoldInvoice())
        Dim invoice = CType(w.View.CurrentObject, SellInvoice)
        Dim apply = Act(Of SimpleAction)(w, "ApplyDiscount")
        ' A negative percent is refused: every line keeps a discount of 0.
        Answering(Sub() apply.DoExecute(), "-5")
        Assert.All(invoice.SellRecords, Sub(l) Assert.Equal(0.0, l.Discount))
        Answering(Sub() apply.DoExecute(), "10")
        Assert.All(invoice.SellRecords, Sub(l) Assert.Equal(10.0, l.Discount))
        ' 10% off each line: 370 × 0.9 = 333.
        Assert.Equal(333.0, invoice.Total)
        ' A cancelled prompt or a non-numeric entry leaves the discounts as they are.
        Answering(Sub() apply.DoExecute())
        Answering(Sub() apply.DoExecute(), "ten")
        Assert.All(invoice.SellRecords, Sub(l) Assert.Equal(10.0, l.Discount))

        ' A memo for Tea that sells at 100 and costs 80, with a single line.
        Dim memo = Detail(MemoOf("Tea", 100, 80))
        Dim memoLine = CType(memo.View.CurrentObject, PurchaseMemo).BuyRecords.Single()
        Dim memoDiscount = Act(Of SimpleAction)(memo, "PMApplyDiscount")
        ' The memo discount also refuses a negative value, and the line stays at 0.
        Answering(Sub() memoDiscount.DoExecute(), "-3")
        Assert.Equal(0.0, memoLine.Discount)
        Answering(Sub() memoDiscount.DoExecute(), "7")
        Assert.Equal(7.0, memoLine.Discount)
    End Sub

    <Fact>
    Public Sub FixDiscountVatAndCustomerBalanceSetTheInvoiceAmounts()
        Dim w = Detail(SoldInvoice())
        Dim invoice = CType(w.View.CurrentObject, SellInvoice)
        Answering(Sub() Act(Of SimpleAction)(w, "FixDiscount").DoExecute(), "20")
        ' A fixed discount of 20: 370 − 20 = 350.
        Assert.Equal(350.0, invoice.Total)
        Answering(Sub() Act(Of SimpleAction)(w, "ApplyVAT").DoExecute(), "15")
        Assert.All(invoice.SellRecords, Sub(l) Assert.Equal(15.0, l.VAT))
        ' A cancelled prompt or a non-numeric entry changes nothing.
        Answering(Sub() Act(Of SimpleAction)(w, "FixDiscount").DoExecute())
        Answering(Sub() Act(Of SimpleAction)(w, "ApplyVAT").DoExecute(), "abc")
        ' Total is still 350 after VAT 15 was applied to each line.
        Assert.Equal(350.0, invoice.Total)
        Assert.All(invoice.SellRecords, Sub(l) Assert.Equal(15.0, l.VAT))
        Act(Of SimpleAction)(w, "FixCustomerBalance").DoExecute()
        ' Karim's balance, -370, already counts this unpaid invoice.
        Assert.Equal({-370D, -720D, 720D}, {invoice.CustomerPreviousBalance, invoice.CustomerAfterBalance, invoice.Deposit})
    End Sub

    <Fact>
    Public Sub AddExpenseSavesTheExpenseAndNotesItOnTheInvoice()
        Dim w = Detail(SoldInvoice())
        ' The popup answer sets the expense Amount to 35 before the popup is accepted.
        Answering(Sub() Act(Of PopupWindowShowAction)(w, "AddExpense").DoExecute(), New Action(Of Window)(Sub(p) CType(p.View.CurrentObject, PettyCash).Amount = 35))
        Dim invoice = CType(w.View.CurrentObject, SellInvoice)
        Assert.Equal("Expense Added Total Value = 35", invoice.Notes)
        ' The saved expense's subject points back to the invoice by its MemoID.
        Assert.Equal("Invoice Ref: " & invoice.MemoID, app.CreateObjectSpace().FindObject(Of PettyCash)(Nothing).Subject)
    End Sub

    Private Function MemoOf(name As String, sellRate As Decimal, cost As Decimal) As PurchaseMemo
        Dim os = app.CreateObjectSpace()
        Dim memo = os.CreateObject(Of PurchaseMemo)()
        ' The dealer Acme is reused if found, so memos made by several calls share one dealer.
        memo.Dealer = If(os.FindObject(Of Dealer)(New BinaryOperator("DealerName", "Acme")), os.CreateObject(Of Dealer)())
        memo.Dealer.DealerName = "Acme"
        memo.Dealer.MobileNumber = "01999"
        Dim line = os.CreateObject(Of BuyRecords)()
        line.Products = NewProduct(os, name, sellRate)
        ' The line's Rate is the purchase cost. The product's SellRate is the sell value compared
        ' against it.
        line.Rate = cost
        memo.BuyRecords.Add(line)
        os.CommitChanges()
        Return memo
    End Function

    <Fact>
    Public Sub ReceivePOIsRefusedUnlessTheCostIsBelowTheSellValue()
        Dim dear = MemoOf("Tea", 100, 120)
        ' A cost of 120 against a sell rate of 100: the last dialog is the refusal message.
        Dim dialogs = Answering(Sub() Act(Of SimpleAction)(List(GetType(PurchaseMemo), dear), "ReceivePO").DoExecute())
        Assert.Equal("Message: You purchase price is higher than your sell price for this purchase memo.", dialogs.Last())
        ' The refused memo stays Pending.
        Assert.Equal(PurchaseMemo.MemoStatus.Pending, app.CreateObjectSpace().GetObject(dear).PurchaseMemoStatus)

        Dim cheap = MemoOf("Coffee", 100, 80)
        Answering(Sub() Act(Of SimpleAction)(List(GetType(PurchaseMemo), cheap), "ReceivePO").DoExecute())
        Dim received = app.CreateObjectSpace().GetObject(cheap)
        Dim product = received.BuyRecords.Single().Products
        ' The received memo sets the product's LPR to the cost and LastPurchasedFrom to the dealer
        ' name followed by its number in brackets.
        Assert.Equal({"Received", "80", "Acme(01999)"}, {received.PurchaseMemoStatus.ToString(), CStr(product.LPR), product.LastPurchasedFrom})
    End Sub

    <Fact>
    Public Sub AScaleLabelFindsItsProductAndASingleMatchOpensIt()
        Dim os = app.CreateObjectSpace()
        ' The automation setting is switched on together with the products, in a single commit.
        os.FindObject(Of ProgramSettings)(Nothing).SellRecordAutomationInInvoice = True
        NewProduct(os, "Tea", 10).BarCodeID = "1234"
        NewProduct(os, "Green Tea", 12)
        os.CommitChanges()
        Dim w = List(GetType(Products))
        Dim search = Act(Of ParametrizedAction)(w, "FullTextSearch")
        search.DoExecute("Tea")
        ' "Tea" also matches Green Tea. With two matches, no detail view opens and the list stays
        ' the last window.
        Assert.Same(w, app.ShowViewStrategy.LastWindow)
        search.DoExecute("9912345678901")
        ' The label is copied to the clipboard with the prefix "Scale,".
        Assert.Equal("Scale,9912345678901", WinForms.Clipboard.GetText())
        Assert.Equal("Products_DetailView", app.ShowViewStrategy.LastWindow.View.Id)
        ' The opened detail view shows Tea, the only product the label leads to.
        Assert.Equal("Tea", Shown(Of Products)().Name)
    End Sub

    <Fact>
    Public Sub GenerateRoleSavesUpdaterCodeThatRecreatesTheRole()
        ' A unique path, given as the answer to the save-file dialog.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".vb")
        Dim role = app.CreateObjectSpace().FindObject(Of EmployeeRole)(New BinaryOperator("Name", "Sales Operator"))
        ' The path is typed into the file box. Answering keeps trying it while the dialog is still
        ' filling.
        Answering(Sub() Act(Of SimpleAction)(List(GetType(EmployeeRole), role), "GenerateRole").DoExecute(), file)
        ' The lines are trimmed so that indentation does not affect the comparisons.
        Dim code = IO.File.ReadAllLines(file).Select(Function(l) l.Trim()).ToList()
        IO.File.Delete(file)
        ' As Updater.vb's CreateSalesOperatorRole declares them.
        Assert.Equal("Private Function CreateSalesOperatorRole() As EmployeeRole", code.First())
        Assert.Contains("role.AddTypePermission(Of Category)(""Write;Delete;Navigate"", SecurityPermissionState.Deny)", code)
        Assert.Contains("role.AddObjectPermission(Of SellRecord)(""Write"", ""[SellInvoice.MemoID] = 'Auto'"", SecurityPermissionState.Allow)", code)
        Assert.Contains("role.AddMemberPermission(Of ProductReturn)(""Write"", ""Deposit"", Nothing, SecurityPermissionState.Deny)", code)
    End Sub

    ''' <summary>
    ''' Starts the SMS gateway stand-in on a free loopback port and points the settings at it with
    ''' the given query (its {phone} and {message} placeholders); returns the gateway's record file.
    ''' </summary>
    Private Function Gateway(query As String) As String
        ' A free port, so gateways started by different tests do not collide.
        Dim number = StartTests.FreePort()
        Dim record = IO.Path.GetTempFileName()
        Dim exe = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/SmsGateway/bin/Debug/net48/SmsGateway.exe"))
        ' The gateway runs under mono with its port and record-file path as arguments. Standard
        ' output is redirected so it can be read here.
        Dim server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & number & " """ & record & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the first output line blocks until the gateway has written it, so no request is
        ' sent before then.
        server.StandardOutput.ReadLine()
        ' Registered so that Dispose kills it.
        gateways.Add(server)
        Settings(Sub(s)
                     ' The query, with its placeholders, is appended to the loopback address.
                     s.SMSApiConnectionString = "http://127.0.0.1:" & number & query
                     ' DoNotPrint keeps previews out of the saves, so the dialog lists are empty
                     ' unless sending fails.
                     s.PrintInvoiceOption = ProgramSettings.invoiceprintoption.DoNotPrint
                     s.EnableSMSOnInvoice = True
                     s.SMSTextForInvoice = "Total {InvoiceTotal}, paid {InvoiceDeposit}, due {InvoiceDue}, balance {CustomerBalance}"
                     s.EnableSMSOnCustomerPayment = True
                     s.SMSTextForCustomerPayment = "Paid {TodayPayment}, balance {CustomerBalance}"
                 End Sub)
        Return record
    End Function
    ''' <summary>
    ''' Filled by Gateway. Dispose kills each process listed here.
    ''' </summary>
    Private ReadOnly gateways As New List(Of Process)

    <Fact>
    Public Sub TheInvoiceAndPaymentMessagesReachTheGatewayFilled()
        ' The record file gets one line per message received: the number, a tab, then the text.
        Dim record = Gateway("/send?to={phone}&text={message}")
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        invoice.Customer = NewCustomer(os, "Karim", "01711")
        Dim line = os.CreateObject(Of SellRecord)()
        line.Products = NewProduct(os, "Rice", 80)
        line.Quantity = 2
        invoice.SellRecords.Add(line)
        ' An invoice of 2 × 80 = 160, unpaid, so the customer's balance becomes −160.
        Assert.Empty(Saving(invoice, os))
        os = app.CreateObjectSpace()
        Dim payment = os.CreateObject(Of Transaction)()
        payment.TransactionType = Transaction.trtype.CustomerPayment
        payment.Customer = os.GetObject(invoice.Customer)
        ' The payment of 159.5 brings the balance to −160 + 159.5 = −0.5.
        payment.OptionalDeposit = 159.5D
        Assert.Empty(Saving(payment, os))
        ' Send SMSNow texts the selected invoice's customer again; it needs a selected invoice.
        Assert.Empty(Answering(Sub() Act(Of SimpleAction)(List(GetType(SellInvoice), invoice), "SendSMSNow").DoExecute()))
        ' With nothing selected, DoExecute returns False and nothing is sent.
        Assert.False(Act(Of SimpleAction)(List(GetType(SellInvoice)), "SendSMSNow").DoExecute())
        ' Zero and amounts below one keep their leading zero.
        Assert.Equal({"01711" & vbTab & "Total 160, paid 0, due 160, balance -160",
                      "01711" & vbTab & "Paid 159.5, balance -0.5",
                      "01711" & vbTab & "Total 160, paid 0, due 160, balance -0.5"}, IO.File.ReadAllLines(record))
    End Sub

    <Fact>
    Public Sub NoMessageGoesToTheWalkInCustomer()
        ' A customer's number can't be empty (a rule); the walk-in customer's is "0000".
        Dim record = Gateway("/send?to={phone}&text={message}")
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        ' The walk-in customer, number "0000", is the one that must get no message.
        invoice.Customer = os.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        Assert.Empty(Saving(invoice, os))
        Assert.Empty(Answering(Sub() Act(Of SimpleAction)(List(GetType(SellInvoice), invoice), "SendSMSNow").DoExecute()))
        ' The record file stays empty: neither the save nor Send SMSNow reached the gateway.
        Assert.Empty(IO.File.ReadAllLines(record))
    End Sub

    <Fact>
    Public Sub AGatewayAnswerWithoutSuccessIsReportedAndTheUrlCopied()
        ' The gateway refuses a message without its text parameter.
        Gateway("/send?to={phone}&body={message}")
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        invoice.Customer = NewCustomer(os, "Karim", "01711")
        Dim shown = Saving(invoice, os)
        ' The last dialog carries the gateway's JSON answer in the error message.
        Assert.Equal("Message: Error occured. Error: {""status"":""Failed"",""error"":""number and text are required""}", shown.Last())
        ' The URL copied to the clipboard has the number and the encoded text filled in. An
        ' invoice without lines gives zeros throughout.
        Assert.EndsWith("/send?to=01711&body=Total%200%2C%20paid%200%2C%20due%200%2C%20balance%200", WinForms.Clipboard.GetText())
    End Sub

    ''' <summary>The text that the key box holds once the key is typed.</summary>
    Private typedKey As String

    ''' <summary>Opens Register from the home dashboard, types the key, presses Check and returns the messages it shows.</summary>
    Private Function Registering(key As String) As List(Of String)
        Dim shown As New List(Of String)
        ' typed makes sure the key is typed and checked only once, since the Register form stays
        ' open after Check.
        Dim typed = False
        Dim answer As EventHandler =
            Sub()
                For Each f In WinForms.Application.OpenForms.Cast(Of WinForms.Form)().Where(Function(x) x.Modal).ToList()
                    Dim message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    ' Message boxes are recorded and closed. The Register form is closed only
                    ' after a message has been recorded.
                    If message IsNot Nothing Then
                        shown.Add(CStr(message.GetValue(f)))
                        f.Close()
                    ElseIf TypeOf f Is JalvoTia.Module.Win.Register AndAlso Not typed Then
                        typed = True
                        ' The form must hold exactly one TextEdit and exactly one button labelled
                        ' Check.
                        Dim box = ControllerTests.Controls(f).OfType(Of DevExpress.XtraEditors.TextEdit)().Single()
                        box.Text = key
                        ' Reading Text back records what the box kept after it took the key.
                        typedKey = box.Text
                        ControllerTests.Controls(f).OfType(Of WinForms.Button)().Single(Function(b) b.Text = "Check").PerformClick()
                    ElseIf TypeOf f Is JalvoTia.Module.Win.Register AndAlso shown.Count > 0 Then
                        f.Close()
                    End If
                Next
            End Sub
        WinForms.Application.DoEvents()
        ' The step opens the SalesDashboard view and runs ActionShowRegister from it.
        ControllerTests.WhileIdle(answer, Sub() Act(Of SimpleAction)(Show(app.CreateDashboardView(app.CreateObjectSpace(), "SalesDashboard", True)), "ActionShowRegister").DoExecute())
        Return shown
    End Function

    <Fact>
    Public Sub RegisterCallsAKeyOfTheWrongLengthInvalidAndRefusesA20CharacterKeyTheServerRefuses()
        Dim invalid = "The license key you entered is invalid. Please check again."
        ' A short key gets exactly one message, the invalid-key text.
        Assert.Equal({invalid}, Registering("ABCD-EFGH"))
        ' The key box takes only what its mask allows: no underscores, the dashes in place, no longer than the mask. The
        ' licence server can't be reached, so the key is not bound and the program stays on the free version.
        Assert.Equal({invalid}, Registering("ABCD_EFGH_IJKL_MNOPQ_RSTU"))
        ' The underscores became dashes, and the extra characters past the mask were dropped.
        Assert.Equal("ABCD-EFGH-IJKL-MNOPQ", typedKey)
        ' The check still reports no licence after the refused key.
        Assert.False(JalvoTia.Module.Win.CheckLicense.Checklicense())
    End Sub

    <Fact>
    Public Sub TheFingerprintIsThisMachinesProcessorBiosBoardAndFirstConnectedNetworkCard()
        Dim key = JalvoTia.Win.GetComputerClass.getcomputerkey()
        ' Both classes compute the same key.
        Assert.Equal(key, New JalvoTia.Module.Win.Register().getcomputerkey())
        ' The board name is read from the Linux DMI file, and is empty when the file is missing.
        Dim board = If(IO.File.Exists("/sys/class/dmi/id/board_name"), IO.File.ReadAllText("/sys/class/dmi/id/board_name").Trim(), "")
        ' The card is the first interface, ordered by name, that is up and not loopback.
        Dim card = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Where(Function(n) n.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso n.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback).OrderBy(Function(n) n.Name).First()
        ' The key is 16 upper-case hex digits, then "bios", then the board name and the card's MAC
        ' address. Escape makes both match literally.
        Assert.Matches("^[0-9A-F]{16}bios" & Text.RegularExpressions.Regex.Escape(board & card.GetPhysicalAddress().ToString()) & "$", key)
    End Sub

    ' ---- the invoice's colour rules
    <Fact>
    Public Sub AnInvoiceShowsAGivenDiscountInRed()
        Dim os = app.CreateObjectSpace()
        Dim invoice = os.CreateObject(Of SellInvoice)()
        Dim discount = CType(CType(CType(Show(app.CreateDetailView(os, invoice)).View, DetailView).FindItem("Discount"), PropertyEditor).Control, WinForms.Control)
        ' The editor's background colour is recorded before any discount is set.
        Dim plain = discount.BackColor
        invoice.Discount = 5
        ' A discount of 5 turns the editor red with white text.
        Assert.Equal({Drawing.Color.Red, Drawing.Color.White}, {discount.BackColor, discount.ForeColor})
        invoice.Discount = 0
        ' Setting the discount back to 0 restores the original background.
        Assert.Equal(plain, discount.BackColor)
    End Sub

    ' ---- product returns
    <Fact>
    Public Sub AProductReturnShowsItsCustomerInLargeType()
        Dim os = app.CreateObjectSpace()
        Dim view = CType(Show(app.CreateDetailView(os, os.CreateObject(Of ProductReturn)())).View, DetailView)
        ' The Customer editor's control uses a 16-point font.
        Assert.Equal(16.0F, CType(CType(view.FindItem("Customer"), PropertyEditor).Control, WinForms.Control).Font.Size)
    End Sub

    ' ---- the report designer
    <Fact>
    Public Sub TheReportDesignerOpensWithCustomSqlAllowed()
        ' The report is the stored ReportDataV2 named Customer List.
        Dim report = app.CreateObjectSpace().FindObject(Of DevExpress.Persistent.BaseImpl.ReportDataV2)(New BinaryOperator("DisplayName", "Customer List"))
        Dim w = List(GetType(DevExpress.Persistent.BaseImpl.ReportDataV2), report)
        Dim form As DevExpress.ExpressApp.ReportsV2.Win.XRDesignForm = Nothing
        ' The handler keeps the designer form when the controller raises DesignFormCreated.
        AddHandler w.GetController(Of DevExpress.ExpressApp.ReportsV2.Win.WinReportServiceController)().DesignFormCreated, Sub(s, e) form = e.DesignForm
        Dim shown = Answering(Sub() Act(Of SimpleAction)(w, "ShowReportDesignerV2").DoExecute())
        ' The designer's title and its first text box come back from Answering as one record.
        Assert.StartsWith("XRDesignForm: Report Designer - Customer List" & vbLf & "Customer List", shown.Single())
        ' The captured form's SQL wizard allows custom SQL.
        Assert.True(form.DesignMdiController.SqlWizardSettings.EnableCustomSql)
    End Sub
End Class
