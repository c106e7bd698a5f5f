' Closes a business day by building one DailyRecord for a date from that day's invoices,
' transactions, purchases, expenses, ledger movements and stock movements, then committing it in a
' fresh object space. CloseDayFunction is the entry point reached from both action handlers. It
' checks that the previous day was closed, replaces any record already stored for the date, fills
' the record from the aggregation methods, and attaches the ledger states and stock rows built by
' CreateLedgerState and CreateHistoricalStockUpdated. Ledger opening balances and stock levels are
' carried forward from rows stored by earlier closes, so each close depends on what the previous
' ones left behind. The dayrecord field carries the record being built from CloseDayFunction into
' CreateHistoricalStockUpdated, which writes the stock value onto it.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo

Public Class DayCloseController
    Inherits WindowController
    ''' <summary>
    ''' Record under construction. CloseDayFunction assigns it before calling
    ''' CreateHistoricalStockUpdated, which sets TotalStockValue on it when it builds the base
    ''' snapshot, so that method relies on this field already holding a record.
    ''' </summary>
    Private dayrecord As DailyRecord
    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' Sums Total over every purchase memo whose PurchaseDate falls in the 24 hours starting at
    ''' recorddate. A date at midnight covers that calendar day, while a date with a time shifts the
    ''' window. The memos are loaded and added in a loop, so a day with none gives 0.
    ''' </summary>
    Public Function PurchaseMemoTotal(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim memos As IList(Of PurchaseMemo) = ospace.GetObjects(Of PurchaseMemo)(CriteriaOperator.Parse("PurchaseDate>=? AND PurchaseDate<?", recorddate, recorddate.AddDays(1)))
        Dim finaltotal As Decimal = 0
        For Each m In memos
            finaltotal = finaltotal + m.Total
        Next
        Return finaltotal
    End Function
    ''' <summary>
    ''' Uses the same day window and loop as PurchaseMemoTotal, adding TotalWithVAT of each sell
    ''' invoice. The profit and due totals below repeat this pattern over the same invoices with
    ''' ApprProfit and Due, each running its own query.
    ''' </summary>
    Public Function invoicetotal(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim invoices As IList(Of SellInvoice) = ospace.GetObjects(Of SellInvoice)(CriteriaOperator.Parse("SellDate>=? AND SellDate<?", recorddate, recorddate.AddDays(1)))
        Dim finaltotal As Decimal = 0
        For Each m In invoices
            finaltotal = finaltotal + m.TotalWithVAT
        Next
        Return finaltotal
    End Function
    Public Function totalapprprofit(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim invoices As IList(Of SellInvoice) = ospace.GetObjects(Of SellInvoice)(CriteriaOperator.Parse("SellDate>=? AND SellDate<?", recorddate, recorddate.AddDays(1)))
        Dim finaltotal As Decimal = 0
        For Each m In invoices
            finaltotal = finaltotal + m.ApprProfit
        Next
        Return finaltotal
    End Function
    Public Function totaldue(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim invoices As IList(Of SellInvoice) = ospace.GetObjects(Of SellInvoice)(CriteriaOperator.Parse("SellDate>=? AND SellDate<?", recorddate, recorddate.AddDays(1)))
        Dim finaltotal As Decimal = 0
        For Each m In invoices
            finaltotal = finaltotal + m.Due
        Next
        Return finaltotal
    End Function
    ''' <summary>
    ''' Aggregates through Evaluate, so the SUM comes from the criteria instead of a loop over
    ''' loaded objects. The Object it returns is converted to Decimal on return.
    ''' </summary>
    Public Function totaldepositfrominvoice(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim expression = CriteriaOperator.Parse("SUM(Deposit)")
        ' Only sale transactions are summed. With no matching rows, the total is 0.
        Dim criteria = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<? AND TransactionType=?", recorddate, recorddate.AddDays(1), Transaction.trtype.Sell)
        Return ospace.Evaluate(GetType(Transaction), expression, criteria)
    End Function
    ''' <summary>
    ''' Has the same shape as totaldepositfrominvoice but keeps only CustomerPayment transactions.
    ''' The four Transaction totals differ only in the type they filter on and the column they sum.
    ''' </summary>
    Public Function totalCustomerPayment(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim expression = CriteriaOperator.Parse("SUM(Deposit)")
        Dim criteria = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<? AND TransactionType=?", recorddate, recorddate.AddDays(1), Transaction.trtype.CustomerPayment)
        Return ospace.Evaluate(GetType(Transaction), expression, criteria)
    End Function
    Public Function totaldealerpayment(ospace As IObjectSpace, recorddate As Date) As Decimal
        ' Dealer payments sum the Due column of their transactions, not Deposit.
        Dim expression = CriteriaOperator.Parse("SUM(Due)")
        Dim criteria = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<? AND TransactionType=?", recorddate, recorddate.AddDays(1), Transaction.trtype.DealerPayment)
        Return ospace.Evaluate(GetType(Transaction), expression, criteria)
    End Function
    Public Function totalAdvanceBooking(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim expression = CriteriaOperator.Parse("SUM(Deposit)")
        Dim criteria = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<? AND TransactionType=?", recorddate, recorddate.AddDays(1), Transaction.trtype.AdvanceBooking)
        Return ospace.Evaluate(GetType(Transaction), expression, criteria)
    End Function
    ''' <summary>
    ''' Sums Amount over all petty cash entries of the day, across every ledger. CreateLedgerState
    ''' splits the same entries per ledger.
    ''' </summary>
    Public Function totalExpense(ospace As IObjectSpace, recorddate As Date) As Decimal
        Dim expression = CriteriaOperator.Parse("SUM(Amount)")
        Dim criteria = CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<?", recorddate, recorddate.AddDays(1))
        Return ospace.Evaluate(GetType(PettyCash), expression, criteria)
    End Function

    ''' <summary>
    ''' Builds one unsaved DailyLedgerState per ledger for RecordDate, plus one extra state per
    ''' employee on each ledger whose type is named UniversalCIH. The day's payments, transfers and
    ''' petty cash are fetched once, then filtered in memory per ledger by comparing Oid values. All
    ''' states are created in objos, so they are stored only when the caller commits that object
    ''' space.
    ''' </summary>
    Public Function CreateLedgerState(objos As IObjectSpace, RecordDate As Date) As List(Of DailyLedgerState)
        Dim tempstateobj As New List(Of DailyLedgerState)
        Dim Ledgers As IList(Of AccountLedger) = objos.GetObjects(Of AccountLedger)()
        Dim employees As IList(Of Employee) = objos.GetObjects(Of Employee)()
        ' Payment lines are dated through their parent Transaction, not by a date of their own.
        Dim mops As IList = objos.GetObjects(GetType(ModeOfPayment), CriteriaOperator.Parse("Transaction.TransactionDate>=? AND Transaction.TransactionDate<?", RecordDate, RecordDate.AddDays(1)))
        Dim alts As IList = objos.GetObjects(GetType(AccountLedgerTransfer), CriteriaOperator.Parse("TransferDate>=? AND TransferDate<?", RecordDate, RecordDate.AddDays(1)))
        Dim ypettycash As IList = objos.GetObjects(GetType(PettyCash), CriteriaOperator.Parse("TransactionDate>=? AND TransactionDate<?", RecordDate, RecordDate.AddDays(1)))
        For Each acc In Ledgers
            ' The ledger type is matched by its exact name. A ledger of any other type takes the
            ' Else branch, which has no per-employee split.
            If acc.LedgerType.LedgerTypeName = "UniversalCIH" Then
                ' The previous state must lie in the day before RecordDate: for a close on the
                ' 10th at midnight, the window runs from the 9th at midnight up to the 10th. Only
                ' master states are searched, so the employee rows of this ledger are never taken
                ' as its opening balance.
                Dim prevstate = objos.FindObject(Of DailyLedgerState)(CriteriaOperator.Parse("RecordDate<? AND RecordDate>=? AND Ledger.Oid=? AND IsMasterLedger=?", RecordDate, RecordDate.AddDays(-1), acc.Oid, True))
                Dim tempstateob = objos.CreateObject(Of DailyLedgerState)()
                tempstateob.Ledger = acc
                tempstateob.RecordDate = RecordDate
                tempstateob.IsMasterLedger = True
                If prevstate IsNot Nothing Then
                    ' The opening balance is yesterday's closing balance. Without one, for example
                    ' after a skipped day, it falls back to the ledger's own InitialBalance.
                    tempstateob._initialBalance = prevstate.ClosingBalance
                Else
                    tempstateob._initialBalance = acc.InitialBalance
                End If
                Dim accmops As New List(Of ModeOfPayment)
                For Each mop As ModeOfPayment In mops
                    If mop.AccountLedger.Oid = acc.Oid Then
                        accmops.Add(mop)
                    End If
                Next
                ' Amount counts as money in and AmountDebit as money out. For example, lines with
                ' Amount 500 and 200 and AmountDebit 0 and 150 give in 700 and out 150.
                tempstateob._totalIn = accmops.Sum(Function(s) s.Amount)
                tempstateob._totalOut = accmops.Sum(Function(s) s.AmountDebit)
                Dim outtransfers As New List(Of AccountLedgerTransfer)
                Dim intransfers As New List(Of AccountLedgerTransfer)
                ' A transfer with both ends on this ledger counts in both lists.
                For Each accts As AccountLedgerTransfer In alts
                    If accts.FromAccount.Oid = acc.Oid Then
                        outtransfers.Add(accts)
                    End If
                    If accts.ToAccount.Oid = acc.Oid Then
                        intransfers.Add(accts)
                    End If
                Next
                tempstateob._totalTransferIn = intransfers.Sum(Function(s) s.TotalAmount)
                tempstateob._totalTransferOut = outtransfers.Sum(Function(s) s.TotalAmount)
                Dim expensetransactions As New List(Of PettyCash)
                For Each pc As PettyCash In ypettycash
                    If pc.Ledger.Oid = acc.Oid Then
                        expensetransactions.Add(pc)
                    End If
                Next
                tempstateob._totalExpense = expensetransactions.Sum(Function(s) s.Amount)
                ' The master state is added before its employee rows, so in the list each master
                ' is followed by its breakdown.
                tempstateobj.Add(tempstateob)
                ' Every employee gets a row on this ledger, even one with no payments, whose in
                ' and out are then 0. These rows carry only in and out totals; opening balance,
                ' transfers and expense stay unset.
                For Each emp In employees
                    Dim tempmstateob = objos.CreateObject(Of DailyLedgerState)()
                    tempmstateob.Ledger = acc
                    tempmstateob.RecordDate = RecordDate
                    tempmstateob.Employee = emp
                    tempmstateob.IsMasterLedger = False

                    Dim empaccmops As New List(Of ModeOfPayment)
                    For Each mop As ModeOfPayment In mops
                        ' A payment counts for an employee only when the Employee on its
                        ' Transaction matches. The master's payment totals are thus split among
                        ' employees by that field.
                        If mop.AccountLedger.Oid = acc.Oid AndAlso (mop.Transaction.Employee).Oid = emp.Oid Then
                            empaccmops.Add(mop)
                        End If
                    Next
                    tempmstateob._totalIn = empaccmops.Sum(Function(s) s.Amount)
                    tempmstateob._totalOut = empaccmops.Sum(Function(s) s.AmountDebit)
                    tempstateobj.Add(tempmstateob)
                Next
            Else
                ' Non-master ledgers look up the previous day's state with IsMasterLedger False,
                ' within the same one-day window as the master branch.
                Dim prevstate = objos.FindObject(Of DailyLedgerState)(CriteriaOperator.Parse("RecordDate<? AND RecordDate>=? AND Ledger.Oid=? AND IsMasterLedger=?", RecordDate, RecordDate.AddDays(-1), acc.Oid, False))
                Dim tempstateob = objos.CreateObject(Of DailyLedgerState)()
                tempstateob.Ledger = acc
                tempstateob.RecordDate = RecordDate
                ' The state is tied to the employee of the ledger's counter when the ledger has
                ' one; otherwise Employee stays empty.
                If acc.Counter IsNot Nothing Then
                    tempstateob.Employee = objos.FindObject(Of Employee)(New BinaryOperator("Oid", acc.Counter.Employee.Oid))
                End If
                If prevstate IsNot Nothing Then
                    tempstateob._initialBalance = prevstate.ClosingBalance
                Else
                    ' Unlike the master branch, a missing previous state opens at 0 rather than at
                    ' the ledger's InitialBalance.
                    tempstateob._initialBalance = 0
                End If
                Dim accmops As New List(Of ModeOfPayment)
                For Each mop As ModeOfPayment In mops
                    If mop.AccountLedger.Oid = acc.Oid Then
                        accmops.Add(mop)
                    End If
                Next
                tempstateob._totalIn = accmops.Sum(Function(s) s.Amount)
                tempstateob._totalOut = accmops.Sum(Function(s) s.AmountDebit)
                ' Transfers and expenses are split exactly as for the master ledger.
                Dim outtransfers As New List(Of AccountLedgerTransfer)
                Dim intransfers As New List(Of AccountLedgerTransfer)
                For Each accts As AccountLedgerTransfer In alts
                    If accts.FromAccount.Oid = acc.Oid Then
                        outtransfers.Add(accts)
                    End If
                    If accts.ToAccount.Oid = acc.Oid Then
                        intransfers.Add(accts)
                    End If
                Next
                tempstateob._totalTransferIn = intransfers.Sum(Function(s) s.TotalAmount)
                tempstateob._totalTransferOut = outtransfers.Sum(Function(s) s.TotalAmount)
                Dim expensetransactions As New List(Of PettyCash)
                For Each pc As PettyCash In ypettycash
                    If pc.Ledger.Oid = acc.Oid Then
                        expensetransactions.Add(pc)
                    End If
                Next
                tempstateob._totalExpense = expensetransactions.Sum(Function(s) s.Amount)
                tempstateobj.Add(tempstateob)
            End If
        Next
        Return tempstateobj
    End Function

    ''' <summary>
    ''' Returns stock rows for recorddate, created in objos but not saved. With no base data it
    ''' builds the base snapshot, and only when recorddate is today's date at UTC plus six hours;
    ''' any other date gives an empty list. With base data it records, for each product that moved
    ''' on that calendar day, its level after the day's movements.
    ''' </summary>
    Public Function CreateHistoricalStockUpdated(objos As IObjectSpace, recorddate As Date) As List(Of HistoricalStockData)
        Dim tempstockobj As New List(Of HistoricalStockData)
        Dim finaltotal As Decimal = 0
        Dim basedata As HistoricalStockData = objos.FindObject(Of HistoricalStockData)(CriteriaOperator.Parse("IsBaseData=?", True))
        If basedata Is Nothing Then
            ' The date is compared with the current UTC time shifted by six hours, not with the
            ' machine's local date.
            If recorddate.Date = DateTime.UtcNow.AddHours(6).Date Then
                ' Only items of the Product type enter the base snapshot.
                Dim allproducts As IList(Of Products) = objos.GetObjects(Of Products)(CriteriaOperator.Parse("ItemType=?", Products.ProdType.Product))
                For Each product As Products In allproducts
                    Dim tempstockdata = objos.CreateObject(Of HistoricalStockData)()
                    tempstockdata.ProductOid = product.Oid
                    tempstockdata.ProductName = product.Name
                    tempstockdata.InStock = product.InStock
                    tempstockdata.LPR = product.LPR
                    tempstockdata.SellRate = product.SellRate
                    tempstockdata.StockDate = recorddate
                    tempstockdata.IsBaseData = True
                    ' Stock value is quantity times LPR summed over products: 10 units at 50 and 4
                    ' at 25 give 600.
                    finaltotal = finaltotal + (product.InStock * product.LPR)
                    tempstockobj.Add(tempstockdata)
                Next
                ' TotalStockValue is set only in this base branch.
                dayrecord.TotalStockValue = finaltotal
                Return tempstockobj
            End If
        Else
            ' newdate drops any time of day, so the earlier-row lookup below compares calendar
            ' dates.
            Dim newdate = recorddate.Date
            ' One entry per product accumulates the day's signed net change, found by a linear
            ' search on product Oid.
            Dim tempstockObjects As New List(Of TempHistoryStock)

            ' Purchases count only from memos marked Completed. GetDate compares the calendar date
            ' of BuyDate, so these queries cover the whole day whatever time recorddate carries.
            Dim cbuyrecords As IList(Of BuyRecords) = objos.GetObjects(Of BuyRecords)(CriteriaOperator.Parse("PurchaseMemo.PurchaseMemoStatus = ? AND GetDate(BuyDate)=?", PurchaseMemoStatus.Completed, recorddate.Date))
            For Each rec As BuyRecords In cbuyrecords
                Dim prodid As Products = rec.Products
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    ' The first record of a product starts its entry with that record's quantity.
                    ' Name and rates come from the product's current values, not from the record.
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = rec.Quantity, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity += rec.Quantity
                End If
            Next
            ' Customer returns add to stock, as purchases do.
            Dim cprodreturnrecords As IList(Of ProductReturnLines) = objos.GetObjects(Of ProductReturnLines)(CriteriaOperator.Parse("GetDate(ReturnDate)=?", recorddate.Date))
            For Each rec As ProductReturnLines In cprodreturnrecords
                Dim prodid As Products = rec.Products
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = rec.Quantity, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity += rec.Quantity
                End If
            Next
            ' Sales reduce stock only for invoices with status Delivered. A product's first sale
            ' starts its entry at the negated quantity.
            Dim csellrecords As IList(Of SellRecord) = objos.GetObjects(Of SellRecord)(CriteriaOperator.Parse("SellInvoice.Status = ? AND GetDate(SellDate)=?", InvoiceStatus.Delivered, recorddate.Date))
            For Each rec As SellRecord In csellrecords
                Dim prodid As Products = rec.Products
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = -rec.Quantity, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity -= rec.Quantity
                End If
            Next
            ' Returns to the dealer, and wastage below, subtract just as sales do.
            Dim creturntodealerrecords As IList(Of ReturnToDealerLines) = objos.GetObjects(Of ReturnToDealerLines)(CriteriaOperator.Parse("GetDate(ReturnDate)=?", recorddate.Date))
            For Each rec As ReturnToDealerLines In creturntodealerrecords
                Dim prodid As Products = rec.Products
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = -rec.Quantity, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity -= rec.Quantity
                End If
            Next
            Dim cwastagerecords As IList(Of WastageRecord) = objos.GetObjects(Of WastageRecord)(CriteriaOperator.Parse("GetDate(RecordDate)=?", recorddate.Date))
            For Each rec As WastageRecord In cwastagerecords
                Dim prodid As Products = rec.Product
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = -rec.Quantity, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity -= rec.Quantity
                End If
            Next
            ' Adjustments add Difference as stored, so a negative difference lowers the level.
            Dim cstockadjtrecords As IList(Of StockAdjustment) = objos.GetObjects(Of StockAdjustment)(CriteriaOperator.Parse("GetDate(AdjustmentDate)=?", recorddate.Date))
            For Each rec As StockAdjustment In cstockadjtrecords
                Dim prodid As Products = rec.Product
                Dim tmpobj = tempstockObjects.FirstOrDefault(Function(x) x.ProdID = prodid.Oid)
                If tmpobj Is Nothing Then
                    tmpobj = New TempHistoryStock With {.ProdID = prodid.Oid, .Quantity = rec.Difference, .ProductName = prodid.Name, .LPR = prodid.LPR, .SellRate = prodid.SellRate}
                    tempstockObjects.Add(tmpobj)
                Else
                    tmpobj.Quantity += rec.Difference
                End If
            Next
            ' Only products with some movement that day get a row. For the others, their latest
            ' earlier row stays their last known level.
            For Each iobj In tempstockObjects
                Dim inStock As Double = 0
                'Here we find that product from last entry of this day stock entry from earliaer than today
                Dim prevstockdata = (From o In objos.GetObjectsQuery(Of HistoricalStockData)()
                         Where (o.ProductOid = iobj.ProdID AndAlso (o.StockDate < newdate)) Order By o.StockDate Descending
                         Take 1
                         Select o).FirstOrDefault()
                ' The latest earlier row is used rather than the exact previous day, because
                ' untouched products have no row for every day. With 20 in that row, 5 bought and
                ' 8 sold, the new level is 20 + 5 - 8 = 17.
                If prevstockdata IsNot Nothing Then
                    inStock = iobj.Quantity + prevstockdata.InStock
                Else
                    ' Without any earlier row, the product's current InStock is taken as is, and
                    ' the day's net change is not applied.
                    Dim prod As Products = objos.FindObject(Of Products)(CriteriaOperator.Parse("Oid=?", iobj.ProdID))
                    inStock = prod.InStock
                End If
                Dim tempstockdata = objos.CreateObject(Of HistoricalStockData)()
                tempstockdata.ProductOid = iobj.ProdID
                tempstockdata.ProductName = iobj.ProductName
                tempstockdata.InStock = inStock
                tempstockdata.LPR = iobj.LPR
                tempstockdata.SellRate = iobj.SellRate
                ' StockDate keeps recorddate as passed, including any time part.
                tempstockdata.StockDate = recorddate
                tempstockobj.Add(tempstockdata)
            Next
            Return tempstockobj
        End If
        ' Reached only when there is no base data and recorddate is not today, so the list
        ' returned is empty.
        Return tempstockobj
    End Function

    ''' <summary>
    ''' Works in a new object space created here, so nothing in the current view's object space is
    ''' committed with it.
    ''' </summary>
    Public Sub CloseDayFunction(recorddate As Date)
        Dim ospace As IObjectSpace = Application.CreateObjectSpace()
        ' Looks for any DailyRecord outside this date's 24-hour window; finding one means earlier
        ' closes exist.
        Dim existingrecord As DailyRecord = ospace.FindObject(Of DailyRecord)(CriteriaOperator.Parse("Not (RecordDate>=? AND RecordDate<?)", recorddate, recorddate.AddDays(1)))
        ' The previous day is checked only once a DailyRecord of another day exists, so the first
        ' close needs no predecessor, also when it is closed again. The previous record must fall
        ' between recorddate minus one day and recorddate.
        If existingrecord IsNot Nothing Then
            Dim previousrecord As DailyRecord = ospace.FindObject(Of DailyRecord)(CriteriaOperator.Parse("RecordDate>=? AND RecordDate<?", recorddate.AddDays(-1), recorddate))
            If previousrecord Is Nothing Then
                ' The error shows for 3000 ms, and the method leaves before anything is deleted or
                ' created.
                Application.ShowViewStrategy.ShowMessage("Previous day record not found. Create previous day record first.", InformationType.Error, 3000, InformationPosition.Top)
                Exit Sub
            Else

            End If
        End If
        ' An existing record for this date is deleted, and that deletion is committed on its own
        ' before the new totals are computed, so closing a day again replaces its record.
        dayrecord = ospace.FindObject(Of DailyRecord)(CriteriaOperator.Parse("RecordDate>=? AND RecordDate<?", recorddate, recorddate.AddDays(1)))
        If dayrecord IsNot Nothing Then
            dayrecord.Delete()
            ospace.CommitChanges()
        End If
        ' The new record is assigned to the field here, before the stock step that writes onto it.
        ' Each total below is a separate read of the same object space and date.
        dayrecord = ospace.CreateObject(Of DailyRecord)()
        dayrecord.RecordDate = recorddate
        dayrecord.TotalCustomerServed = customerserved(ospace, recorddate)
        dayrecord.CustomerRegistration = customernewregistration(ospace, recorddate)
        dayrecord.InvoiceTotal = invoicetotal(ospace, recorddate)
        dayrecord.TotalDepositFromInvoice = totaldepositfrominvoice(ospace, recorddate)
        dayrecord.TotalApprProfit = totalapprprofit(ospace, recorddate)
        dayrecord.TotalDue = totaldue(ospace, recorddate)
        dayrecord.TotalCustomerPayment = totalCustomerPayment(ospace, recorddate)
        dayrecord.TotalDealerPayment = totaldealerpayment(ospace, recorddate)
        dayrecord.TotalAdvanceBooking = totalAdvanceBooking(ospace, recorddate)
        dayrecord.TotalExpense = totalExpense(ospace, recorddate)
        dayrecord.TotalPurchaseValue = PurchaseMemoTotal(ospace, recorddate)
        ' Ledger states are linked through the record's LedgerState collection and stored with it
        ' on commit.
        Dim states As List(Of DailyLedgerState) = CreateLedgerState(ospace, recorddate)
        dayrecord.LedgerState.AddRange(states)
        ' The base snapshot is fetched here only to decide whether stock rows are built;
        ' CreateHistoricalStockUpdated repeats the lookup itself.
        Dim prevstockdata As HistoricalStockData = ospace.FindObject(Of HistoricalStockData)(CriteriaOperator.Parse("IsBaseData=?", True))
        If prevstockdata Is Nothing Then
            ' Without base data, stock rows are built only for today's date at UTC plus six hours.
            If recorddate.Date = DateTime.UtcNow.AddHours(6).Date Then
                Dim histos As List(Of HistoricalStockData) = CreateHistoricalStockUpdated(ospace, recorddate)
                dayrecord.StockData.AddRange(histos)
            End If
        Else
            ' With base data, only dates after the base snapshot's StockDate get stock rows;
            ' closing the base day itself or an earlier one adds none.
            If recorddate.Date > prevstockdata.StockDate Then
                Dim histos As List(Of HistoricalStockData) = CreateHistoricalStockUpdated(ospace, recorddate)
                dayrecord.StockData.AddRange(histos)
            End If
        End If
        ' CommitChanges stores the record together with the ledger states and stock rows created
        ' in the same object space.
        dayrecord.Save()
        ospace.CommitChanges()
        Application.ShowViewStrategy.ShowMessage("Day has been closed successfully.", InformationType.Success, 3000, InformationPosition.Top)
    End Sub
    ''' <summary>
    ''' Counts customers whose RegistrationDate falls in the day window, without loading them.
    ''' </summary>
    Private Function customernewregistration(ospace As IObjectSpace, recorddate As Date) As Integer
        Return ospace.GetObjectsCount(GetType(Customer), CriteriaOperator.Parse("RegistrationDate>=? AND RegistrationDate<?", recorddate, recorddate.AddDays(1)))
    End Function
    ''' <summary>
    ''' Counts the day's sell invoices, so a customer with two invoices counts twice.
    ''' </summary>
    Private Function customerserved(ospace As IObjectSpace, recorddate As Date) As Integer
        Return ospace.GetObjectsCount(GetType(SellInvoice), CriteriaOperator.Parse("SellDate>=? AND SellDate<?", recorddate, recorddate.AddDays(1)))
    End Function

    ''' <summary>
    ''' Closes the current local date at midnight, taken from Today.
    ''' </summary>
    Private Sub CloseDay_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles CloseDay.Execute
        CloseDayFunction(Today)
    End Sub

    ''' <summary>
    ''' Closes the date given as the action's parameter, converted with CDate. A value with a time
    ''' of day shifts the 24-hour windows of the totals, while the stock queries still use its
    ''' calendar date.
    ''' </summary>
    Private Sub DayCloseAdmin_Execute(sender As Object, e As ParametrizedActionExecuteEventArgs) Handles DayCloseAdmin.Execute
        CloseDayFunction(CDate(e.ParameterCurrentValue))
    End Sub
End Class
