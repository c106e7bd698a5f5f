Imports System.ComponentModel
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.XtraReports.UI
Imports Xunit
Imports Expected = System.Collections.Generic.Dictionary(Of System.Type, String)

''' <summary>Each report class prints the rows of a small shop, read through its data source.</summary>
Public Class ReportTests
    ''' <summary>
    ''' These fields are set in the constructor; xUnit builds a new instance for each test, so each
    ''' test gets a new store.
    ''' </summary>
    Private ReadOnly karim As Customer, invoice As SellInvoice, booking As AdvanceBooking

    ''' <summary>
    ''' Builds a small shop whose figures the expected report lines rest on. The invoice is 2 rice
    ''' at 50 plus 1 oil at 120, 220 in all with 150 paid; Acme's purchase is 10 rice at 40 with 300
    ''' paid; and the booking is 2 oil at 120 with 100 paid.
    ''' </summary>
    Public Sub New()
        Dim store As New TestStore()
        Dim uow = store.NewUnitOfWork()
        ' The store's first account ledger serves as the cash ledger, and the report lines print
        ' it as Cash.
        Dim cash = uow.FindObject(Of AccountLedger)(Nothing)
        Dim rice = TestStore.NewProduct(uow, "Rice", 50), oil = TestStore.NewProduct(uow, "Oil", 120)
        rice.Category = New Category(uow) With {.CategoryName = "Grocery"}
        rice.Department = New Department(uow) With {.DepartmentName = "Food"}
        oil.Department = New Department(uow) With {.DepartmentName = "Non Food"}
        karim = New Customer(uow) With {.BuyerName = "Karim", .MobileNumber = "017"}
        Dim acme As New Dealer(uow) With {.DealerName = "Acme", .MobileNumber = "018"}
        Dim memo As New PurchaseMemo(uow) With {.Dealer = acme, .MemoID = "P1", .Deposit = 300}
        memo.BuyRecords.Add(New BuyRecords(uow) With {.Products = rice, .Rate = 40, .Quantity = 10})
        invoice = New SellInvoice(uow) With {.Customer = karim}
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = rice, .Quantity = 2})
        invoice.SellRecords.Add(New SellRecord(uow) With {.Products = oil})
        invoice.ModeOfPaymentInvoices.Add(New ModeOfPaymentInvoice(uow) With {.AccountLedger = cash, .Amount = 150})
        Dim back As New ProductReturn(uow) With {.Customer = karim}
        back.ProductReturnLines.Add(New ProductReturnLines(uow) With {.Products = oil, .Quantity = 1})
        Dim toDealer As New ReturntoDealer(uow) With {.Dealer = acme, .MemoID = "R1"}
        toDealer.ReturnToDealerLines.Add(New ReturnToDealerLines(uow) With {.Products = rice, .PCSQuantity = 1})
        booking = New AdvanceBooking(uow) With {.Customer = karim, .Deposit = 100}
        booking.AdvanceBookingLines.Add(New AdvanceBookingLines(uow) With {.Products = oil, .Quantity = 2})
        Dim transfer As New StoreTransfer(uow) With {.TransferTo = New Warehouse(uow) With {.StoreHouseName = "Branch"}}
        transfer.ProductsTransferred.Add(New TransferredProducts(uow) With {.ProductName = rice, .Quantity = 4})
        Dim day As New DailyRecord(uow) With {.RecordDate = Today, .InvoiceTotal = 220, .TotalExpense = 30}
        ' A master ledger state that opens at 1000 and takes in 150, which the day closing and
        ' cash flow reports show with a closing of 1150.
        day.LedgerState.Add(New DailyLedgerState(uow) With {.RecordDate = Today, .Ledger = cash, .IsMasterLedger = True, ._initialBalance = 1000, ._totalIn = 150})
        ' The mode of payment of 77 is dated tomorrow, and PaymentReport below is expected to
        ' print only the one of 66.
        Dim more = {New HistoricalStockData(uow) With {.StockDate = Today, .ProductName = "Rice", .InStock = 7, .LPR = 40},
            New PettyCash(uow) With {.TransactionDate = Today, .Subject = "Tea", .Amount = 30, .ExpenseHead = New ExpenseHead(uow) With {.ExpenseName = "Office"}},
            New CashHandOver(uow) With {.FromAccount = cash, .Amount = 500}, New CashHandOver(uow) With {.FromAccount = cash, .Amount = 250},
            New ModeOfPayment(uow) With {.AccountLedger = cash, .Amount = 66, .TransactionDate = Today, .Details = "Tea"},
            New ModeOfPayment(uow) With {.AccountLedger = cash, .Amount = 77, .TransactionDate = Today.AddDays(1)}}
        uow.CommitChanges()
        CollectionDataSource.UseSession(store.NewUnitOfWork())
    End Sub

    ''' <summary>
    ''' Every check prints through here, so a report that records any error fails even when its text
    ''' would match; the printed lines are joined with line feeds, which the expected strings use to
    ''' span several lines.
    ''' </summary>
    Private Shared Function Print(report As XtraReport) As String
        report.CreateDocument()
        Assert.Empty(report.Errors)
        Return String.Join(vbLf, report.PrintedLines)
    End Function

    ''' <summary>Prints each report (made ready by prepare) and checks that its lines hold the expected text.</summary>
    Private Shared Sub Check(expected As Expected, Optional prepare As Action(Of XtraReport) = Nothing)
        For Each pair In expected
            ' Each report is made by its parameterless constructor, and prepare then sets
            ' parameters or a data source on it before printing.
            Dim report = CType(Activator.CreateInstance(pair.Key), XtraReport)
            prepare?.Invoke(report)
            ' The expected text only has to appear somewhere in the printed lines.
            Assert.Contains(pair.Value, Print(report))
        Next
    End Sub

    <Fact>
    Public Sub SaleReportsPrintTheInvoiceAndItsPayments()
        ' Oil is 1 × 120, and the net total of 220 less the 150 paid leaves 70 due.
        Dim lines = "Oil | 1 | 120 | 120" & vbLf & "Discount: 0 VAT: 0 Net Total: 220 Paid: 150 Due: 70"
        Check(New Expected From {{GetType(Invoice), lines}, {GetType(InvoiceSmall), lines},
            {GetType(DaySummary), invoice.MemoID & " | Karim | 220 | 150"}, {GetType(CategoryWiseSales), "Grocery | Rice | 2 | 100"},
            {GetType(DailyTransaction), "| Purchase | Purchase from Acme MemoID P1 | 300 | 400"},
            {GetType(PaymentReceipt), "Received: 150   Paid: 220"}, {GetType(PaymentReceiptFinal), "Cash | 0 | 300"}})
    End Sub

    <Fact>
    Public Sub CustomerAndDealerReportsPrintTheirLedgersAndDocuments()
        ' Karim's balance of 150 is the invoice's −70, plus 120 for the returned oil, plus the 100
        ' booking deposit. Acme's 50 is 400 bought, less 300 paid, less the one rice piece of 50
        ' returned. The booking's due is 2 × 120 − 100 = 140.
        Check(New Expected From {{GetType(CustomerLedger), vbLf & "220 | 370"},
            {GetType(CustomerList), "Karim | 017 | 150"}, {GetType(CustomerListTimeLine), "Karim | 017 | 1 | 220"},
            {GetType(CustomerLedgerHistory), "Karim - 017   Balance: 150"},
            {GetType(SingleBuyerTransaction), invoice.MemoID & " | 220 | 70"}, {GetType(ReleaseInvoice), "Karim 017 220 370 150"},
            {GetType(DealerLedgerHistory), "Acme - 018   Balance: 50"},
            {GetType(SingleDealerTransaction), "| P1 | 400 | 300"}, {GetType(PurchaseOrder), "Rice | 10 | 40 | 400"},
            {GetType(ReturnToDealerReport), "Rice | 1 | 50 | 50"}, {GetType(SaleReturnReport), "Oil | 1 | 120 | 120"},
            {GetType(AdvanceBookingReport), "Advance: 100 Due: 140"}},
            Sub(r) If TypeOf r Is AdvanceBookingReport Then r.Parameters("oid").Value = booking.Oid)
    End Sub

    <Fact>
    Public Sub StockBarcodeDayAndExpenseReportsPrintTheirRows()
        Dim label As New ProductLabel With {.ProductName = "Rice", .SellRate = 50, .ProductID = "R-1", .BarCodeID = "R-1"}
        Dim subDept As New SubDeptSalePurchaseRec With {.SubDeptName = "Dry", .SalesAmount = 220, .PurchaseAmount = 400}
        ' SubDeptRpt and both barcode reports print the in-memory objects made above instead of
        ' stored data; the stock value of 280 is 7 × 40.
        Check(New Expected From {{GetType(CurrentStock), "Rice | 7 | 50 | 280"},
            {GetType(ProductBarcode), "Rice" & vbLf & "R-1" & vbLf & "R-1  Price: 50"},
            {GetType(ProductBarcode2), "R-1  Price: 50 | R-1  Price: 50"}, {GetType(HistoricalStockReport), "Rice | 7 | 40 | 280"},
            {GetType(StoreTransferChallan), vbLf & "Rice | 4" & vbLf & "4"},
            {GetType(DayClosingReport), "Cash | 1000 | 150 | 0 | 1150"}, {GetType(MonthClosingReport), "| 220 | 0 | 30 | 0"},
            {GetType(CashFlowReport), "| Cash | 1000 | 150 | 0 | 1150"}, {GetType(MonthlyExpenseReport), "| Office | Tea | 30"},
            {GetType(SubDeptRpt), "Dry | 220 | 400"}},
            Sub(r) If TypeOf r Is SubDeptRpt Then r.DataSource = {subDept} Else If r.GetType().Name.StartsWith("ProductBarcode") Then r.DataSource = {label})
    End Sub

    ''' <summary>With what they rest on: parameters in a criterion and a date range, calculated fields, footer sums.</summary>
    <Fact>
    Public Sub ReportsFilterByParametersCalculateAndSum()
        ' Amounts are formatted with "C" in the current culture, matching how these reports print
        ' them, so the test does not rest on one culture; 750 is the two hand-overs of 500 and
        ' 250.
        Check(New Expected From {{GetType(CashHandOverList), "COUNT | 2 | SUM | " & 750D.ToString("C")},
            {GetType(DepartmentWiseSale), "Grand Total | " & 220D.ToString("C")},
            {GetType(IOUCoupon), "Name: | Karim" & vbLf & "Mobile: | 017" & vbLf & "Value: | " & 150D.ToString("C")},
            {GetType(SaleReturnSmall), "Oil | 1 | 120 | 0 | 120"}},
            Sub(r)
                If TypeOf r Is IOUCoupon Then r.Parameters("CustomerOid").Value = karim.Oid
                ' In a single-line If, the statement after the colon belongs to the If as well, so
                ' both dates are set only for DepartmentWiseSale.
                If TypeOf r Is DepartmentWiseSale Then r.Parameters("StartDate").Value = invoice.SellDate : r.Parameters("EndDate").Value = Today.AddDays(1)
            End Sub)
        Dim payments As New PaymentReport()
        ' Only ToDate is set here, and the expected output is exactly the one row of 66.
        payments.Parameters("ToDate").Value = Today.AddDays(1)
        Assert.Equal("Cash | 66 | Tea", Print(payments))
    End Sub

    <Fact>
    Public Sub LedgerStatementRunsItsBalanceAndExportsToPdf()
        Dim report As New LedgerTransactionReport()
        ' Each row's Balance is only its own credit less its debit, yet the report is expected to
        ' print a running balance from the previous balance of 1000: 1000 + 150 = 1150, then − 300
        ' = 850, then − 30 = 820.
        Dim row = Function(details As String, debit As Decimal, credit As Decimal) New LedgerTransaction With {.LedgerName = "Cash",
            .TransactionDetails = details, .Debit = debit, .Credit = credit, .Balance = credit - debit, .PreviousBalance = 1000}
        report.DataSource = New BindingList(Of LedgerTransaction) From {row("Sale", 0, 150), row("Purchase", 300, 0), row("Tea", 30, 0)}
        Dim text = Print(report)
        Assert.Contains("| Sale | 0 | 150 | 1150", text)
        Assert.Contains("| Purchase | 300 | 0 | 850", text)
        ' The footer totals the debits, 300 + 30 = 330, and the credits, 150, and repeats the last
        ' balance of 820.
        Assert.EndsWith("| Tea | 30 | 0 | 820" & vbLf & "330 | 150 | 820", text)

        ' GetTempFileName creates an empty file, which the export then writes into; the file is
        ' deleted as soon as it has been read.
        Dim pdf = IO.Path.GetTempFileName()
        report.ExportToPdf(pdf)
        Dim bytes = IO.File.ReadAllBytes(pdf)
        IO.File.Delete(pdf)
        ' A PDF file starts with the ASCII bytes %PDF.
        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(bytes, 0, 4))
        Assert.InRange(bytes.Length, 5000, Integer.MaxValue)
    End Sub
End Class
