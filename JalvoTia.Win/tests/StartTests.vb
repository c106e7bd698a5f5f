Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports JalvoTia.Module
Imports Xunit

Public Class StartTests
    ''' <summary>
    ''' The program's application class on a store of the test's own, set up, updated and logged on
    ''' as Admin the way Program.Main and the logon window do it.
    ''' </summary>
    Friend Shared Function StartApplication(Optional connectionString As String = Nothing) As JalvoTiaWindowsFormsApplication
        Dim app As New JalvoTiaWindowsFormsApplication()
        ' The free-version check that the application makes 10 s after it is made (FreeTrialTests
        ' runs it) is stopped, so that it does not come up in the middle of a later test's dialogs.
        CType(app.GetType().GetProperty("Timer1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app), Timer).Enabled = False
        ' A null string gives a ":memory:" name with a new Guid, so no two tests share one store.
        app.ConnectionString = If(connectionString, ":memory:" & Guid.NewGuid().ToString())
        ' The updaters run on every start, so a new store is seeded before Logon, which needs the
        ' seeded Admin with an empty password. The order is Setup, then CheckCompatibility, then
        ' Logon.
        app.DatabaseUpdateMode = DatabaseUpdateMode.UpdateDatabaseAlways
        app.Setup()
        app.CheckCompatibility()
        app.Logon("Admin", "")
        Return app
    End Function

    ''' <summary>A loopback port that nothing listens on.</summary>
    Friend Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free loopback port. Stopping the listener frees it again,
        ' so nothing answers there until a caller binds it.
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        ' Assigning to the function's name sets its return value.
        FreePort = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
    End Function

    Private Shared Function Count(Of T)(app As XafApplication) As Integer
        ' The object space is made for T's own type, so the count comes from the store that
        ' handles T.
        Return app.CreateObjectSpace(GetType(T)).GetObjectsCount(GetType(T), Nothing)
    End Function

    <Fact>
    Public Sub StartSeedsTheStoreAndLogsOnAsAdmin()
        Dim app = StartApplication()
        Dim user = CType(SecuritySystem.CurrentUser, Employee)
        Assert.Equal("Admin", user.UserName)
        Assert.Contains(user.EmployeeRoles, Function(r) r.IsAdministrative)
        Assert.Equal(1, Count(Of ProgramSettings)(app))
        ' The test expects one expense head for each line of ExpenseHead.txt beside the test
        ' binaries.
        Assert.Equal(System.IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExpenseHead.txt")).Length, Count(Of ExpenseHead)(app))
        Dim os = app.CreateObjectSpace(GetType(ReportDataV2))
        Assert.Equal(34, os.GetObjectsCount(GetType(ReportDataV2), Nothing))
        Assert.NotNull(os.FindObject(Of ReportDataV2)(CriteriaOperator.Parse("[DisplayName] = ?", "Customer List")))
        Assert.NotNull(os.FindObject(Of DashboardData)(New BinaryOperator("Title", "TodaySalesSummary")))

        ' A second run of the updaters adds nothing.
        Dim before = {Count(Of Customer)(app), Count(Of EmployeeRole)(app), Count(Of Employee)(app), Count(Of ExpenseHead)(app), Count(Of ReportDataV2)(app), Count(Of DashboardData)(app), Count(Of AccountLedger)(app)}
        ' The second run goes against the same store, so equal counts show that each updater looks
        ' for existing rows before it adds any.
        app.CreateDatabaseUpdater().Update()
        Dim after = {Count(Of Customer)(app), Count(Of EmployeeRole)(app), Count(Of Employee)(app), Count(Of ExpenseHead)(app), Count(Of ReportDataV2)(app), Count(Of DashboardData)(app), Count(Of AccountLedger)(app)}
        Assert.Equal(before, after)
    End Sub

    <Fact>
    Public Sub DataStaysInTheStoreFileForTheNextStart()
        Dim file = IO.Path.GetTempFileName()
        ' The temp file is deleted so that the first start creates the store at that unused path.
        IO.File.Delete(file)
        Dim app = StartApplication("Data Source=" & file)
        Dim os = app.CreateObjectSpace()
        os.CreateObject(Of Customer)().MobileNumber = "01711"
        os.CommitChanges()
        ' The second start opens the same file, and the updater must not add a second
        ' ProgramSettings row.
        Dim again = StartApplication("Data Source=" & file)
        Assert.NotNull(again.CreateObjectSpace().FindObject(Of Customer)(New BinaryOperator("MobileNumber", "01711")))
        Assert.Equal(1, Count(Of ProgramSettings)(again))
    End Sub

    <Fact>
    Public Sub SavingABrokenRuleIsRefusedWithItsMessage()
        Dim app = StartApplication()
        Dim os = app.CreateObjectSpace()
        Dim customer = os.CreateObject(Of Customer)()
        customer.BuyerName = "Second walk-in"
        ' The seeded walk-in customer already has mobile number "0000", so saving this one breaks
        ' the rule.
        customer.MobileNumber = "0000"
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateDetailView(os, customer)), Nothing)
        Dim save = app.ShowViewStrategy.LastWindow.GetController(Of ModificationsController)().SaveAction
        ' Any exception type is accepted, and its message must name the field. The count below
        ' stays 1, so only the seeded customer is stored.
        Dim refused = Assert.ThrowsAny(Of Exception)(Sub() save.DoExecute())
        Assert.Contains("Mobile Number", refused.Message)
        Assert.Equal(1, app.CreateObjectSpace().GetObjectsCount(GetType(Customer), New BinaryOperator("MobileNumber", "0000")))
    End Sub

    <Fact>
    Public Sub SummaryRowsComeFromTheModulesObjectsGettingSources()
        Dim app = StartApplication()
        Dim os = app.CreateObjectSpace()
        Dim dept = os.CreateObject(Of SubDepartment)()
        dept.SubDepartmentName = "Grocery"
        Dim product = os.CreateObject(Of Products)()
        product.ProdID = "P1"
        product.Name = "Rice"
        product.SubDepartment = dept
        product.SellRate = 50
        ' The invoice names no customer, yet its total shows up on the "0000" row of the customer
        ' list below.
        Dim invoice = os.CreateObject(Of SellInvoice)()
        Dim line = os.CreateObject(Of SellRecord)()
        line.Products = product
        line.Quantity = 3
        invoice.SellRecords.Add(line)
        os.CommitChanges()

        ' Today is passed as both operands, and the summary classes read them as the date range.
        Dim range As New GroupOperator(New OperandValue(Today), New OperandValue(Today))
        Dim rows = app.CreateObjectSpace(GetType(SubDeptSalePurchaseRec)).GetObjects(Of SubDeptSalePurchaseRec)(range)
        Dim grocery = rows.Single(Function(r) r.SubDeptName = "Grocery")
        ' 3 units × a sell rate of 50 = 150.
        Assert.Equal(150D, grocery.SalesAmount)
        Dim customers = app.CreateObjectSpace(GetType(CustomerListReport)).GetObjects(Of CustomerListReport)(range)
        Dim walkIn = customers.Single(Function(c) c.CustomerID = "0000")
        Assert.Equal(150D, walkIn.ordertotal)
        Assert.Equal(3.0, walkIn.OrderQuantity)
    End Sub
End Class
