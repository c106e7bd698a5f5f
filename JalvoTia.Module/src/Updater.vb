' Seeds the database after the application's schema update. It makes sure the following records
' exist: an administrator role, a default role, sales-operator and purchase-operator roles, an
' admin employee, ledger types, a cash ledger, a program-settings record, expense heads, a walk-in
' customer, a default dealer, measurement units and a main warehouse. Each record is created only
' when a name lookup or a count finds nothing, so a rerun reuses existing data. All steps share
' the ObjectSpace inherited from ModuleUpdater, so objects created earlier can be linked to later
' ones before anything is saved. Everything is committed once near the end, and dashboard data is
' added after that commit.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.BaseImpl.PermissionPolicy
Imports DevExpress.ExpressApp.Dashboards

''' <summary>
''' Module updater for the application database. The framework creates it with the object space and
''' the database version and then calls the two UpdateDatabase overrides around the schema update.
''' </summary>
Public Class Updater
    Inherits ModuleUpdater

    ''' <summary>
    ''' The object space and the stored database version go straight to ModuleUpdater, which exposes
    ''' them to the overrides through the ObjectSpace and CurrentDBVersion members.
    ''' </summary>
    Public Sub New(ByVal objectSpace As IObjectSpace, ByVal currentDBVersion As Version)
        MyBase.New(objectSpace, currentDBVersion)
    End Sub

    ''' <summary>
    ''' Runs after tables and columns have been brought up to date, so every persistent type used
    ''' here can be queried. Each seed block is guarded by its own lookup or count, so blocks can be
    ''' reordered only where no later block reads an earlier one's variable (DB_Admin, UserAdmin and
    ''' UniversalCIH are such links).
    ''' </summary>
    Public Overrides Sub UpdateDatabaseAfterUpdateSchema()
        MyBase.UpdateDatabaseAfterUpdateSchema()
        ' The role is found by the security strategy's administrator role name rather than by a
        ' literal, so an existing administrator role is reused instead of duplicated.
        Dim DB_Admin = ObjectSpace.FindObject(Of EmployeeRole)(New BinaryOperator("Name", SecurityStrategy.AdministratorRoleName))
        If DB_Admin Is Nothing Then
            DB_Admin = ObjectSpace.CreateObject(Of EmployeeRole)()
            DB_Admin.Name = SecurityStrategy.AdministratorRoleName
            ' An administrative role is given full access by the security system, so no type or
            ' navigation permissions are added to it here.
            DB_Admin.IsAdministrative = True

        End If
        ' CreateDefaultRole returns either the stored "Default" role or a new unsaved one. The new
        ' role stays tracked by the object space and is saved by the commit further down.
        Dim DB_User = CreateDefaultRole()
        ' The admin employee is matched by UserName "Admin". The administrator role is attached
        ' only in the creation branch, so an existing Admin account keeps whatever roles it
        ' already has.
        Dim UserAdmin = ObjectSpace.FindObject(Of Employee)(New BinaryOperator("UserName", "Admin"))
        If UserAdmin Is Nothing Then
            UserAdmin = ObjectSpace.CreateObject(Of Employee)()
            UserAdmin.UserName = "Admin"
            UserAdmin.FirstName = "Admin"
            UserAdmin.LastName = "Admin"
            UserAdmin.SetPassword("")
            UserAdmin.EmployeeRoles.Add(DB_Admin)
        End If
        ' Both helpers build a role only when no role with that name exists. Editing their
        ' permission lists therefore changes only databases where the role is still missing.
        CreateSalesOperatorRole()
        CreatePurchaseOperatorRole()

        ' CounterCIH is created inside the same branch as UniversalCIH. It is therefore added only
        ' on a run where UniversalCIH is not found, and its own absence is never checked.
        Dim UniversalCIH = ObjectSpace.FindObject(Of AccountLedgerType)(New BinaryOperator("LedgerTypeName", "UniversalCIH"))
        If UniversalCIH Is Nothing Then
            UniversalCIH = ObjectSpace.CreateObject(Of AccountLedgerType)()
            UniversalCIH.LedgerTypeName = "UniversalCIH"
            Dim CounterCIH = ObjectSpace.CreateObject(Of AccountLedgerType)()

            CounterCIH.LedgerTypeName = "CounterCIH"
        End If
        ' If UniversalCIH was created just above, it is still unsaved. Assigning it to the new
        ' Cash ledger works because both objects live in the same object space and are committed
        ' together. An existing Cash ledger keeps its current ledger type.
        Dim CashLedger = ObjectSpace.FindObject(Of AccountLedger)(New BinaryOperator("AccountName", "Cash"))
        If CashLedger Is Nothing Then
            CashLedger = ObjectSpace.CreateObject(Of AccountLedger)()
            CashLedger.AccountName = "Cash"
            CashLedger.LedgerType = UniversalCIH
        End If
        ' A Nothing criteria counts every ProgramSettings object. The defaults below are written
        ' only into an empty table and never overwrite existing settings.
        If ObjectSpace.GetObjectsCount(GetType(ProgramSettings), Nothing) = 0 Then

            ' Initial values for the settings record. Display-name properties hold strings such as
            ' "Small Invoice" or "Print Barcode", which other parts of the program use to pick
            ' report layouts by name.
            Dim MWDBProgramSettings = ObjectSpace.CreateObject(Of ProgramSettings)()
            MWDBProgramSettings.PrintInvoiceOption = ProgramSettings.invoiceprintoption.OnlyShow
            MWDBProgramSettings.EnableSMSOnCustomerPayment = False
            MWDBProgramSettings.EnableSMSOnInvoice = False
            MWDBProgramSettings.FromAddress = "RALLARIX Business Management"
            MWDBProgramSettings.FromAddress = "My Business"
            MWDBProgramSettings.InvoiceDisplayName = "Small Invoice"
            MWDBProgramSettings.ReceiptDisplayName = "PaymentReceiptFinal"
            MWDBProgramSettings.BookingDisplayName = "AdvanceBookingReport"
            MWDBProgramSettings.IOUTokenDisplayName = "IOU Coupon"
            MWDBProgramSettings.BarcodeReportDisplayName = "Print Barcode"
            MWDBProgramSettings.CustomerLedgerDisplayName = "Customer Ledger History"
            MWDBProgramSettings.DealerLedgerDisplayName = "Dealer Ledger History"
            MWDBProgramSettings.SaleReturnReportDisplayName = "Product Return Small"
            MWDBProgramSettings.CashHandOverReportName = "Cash Hand Over Report"
            MWDBProgramSettings.LedgerTransactionDisplayName = "Ledger Transaction Report"
            MWDBProgramSettings.ServerString = ""
            ' Product IDs are not generated automatically, while barcode IDs are.
            MWDBProgramSettings.AutoProductID = False
            MWDBProgramSettings.AutoBarcodeIDForProducts = True
            MWDBProgramSettings.SellRecordAutomationInInvoice = False
            ' RewardPointPercentage starts at 2. ProfitUpon uses the LPR member of the
            ' ProfitCalculationMethod enumeration, and one barcode is placed per template.
            MWDBProgramSettings.RewardPointPercentage = 2
            MWDBProgramSettings.ProfitUpon = ProgramSettings.ProfitCalculationMethod.LPR
            MWDBProgramSettings.BarcodeCountInTemplate = 1
            MWDBProgramSettings.ProcessCanHaveDue = False
        End If
        ' Expense heads are seeded only when none exist, from ExpenseHead.txt in the application
        ' folder. Each line of the file becomes one ExpenseHead, blank lines included. If the file
        ' is missing, File.ReadAllLines throws, which ends the update before the commit, so none
        ' of this run's changes are saved.
        Dim countExpenseHead = ObjectSpace.GetObjectsCount(GetType(ExpenseHead), Nothing)
        If countExpenseHead = 0 Then
            Dim filelocation = DevExpress.Persistent.Base.PathHelper.GetApplicationFolder & "\ExpenseHead.txt"
            Dim expenseHeadArry = System.IO.File.ReadAllLines(filelocation)
            ' Example: a file with the three lines "Rent", "Salary" and "Electricity" produces
            ' three ExpenseHead objects with those names, in file order.
            For Each head As String In expenseHeadArry
                Dim expensehdNew = ObjectSpace.CreateObject(Of ExpenseHead)()
                expensehdNew.ExpenseName = head
            Next
        End If
        ' The walk-in customer is found by MobileNumber "0000", not by name. Renaming it keeps it
        ' matched, but changing its number would make the next run create another one.
        Dim WalkinCustomer = ObjectSpace.FindObject(Of Customer)(New BinaryOperator("MobileNumber", "0000"))
        If WalkinCustomer Is Nothing Then
            WalkinCustomer = ObjectSpace.CreateObject(Of Customer)()
            WalkinCustomer.BuyerName = "Walk In Customer"
            WalkinCustomer.MobileNumber = "0000"
            WalkinCustomer.Save()
        End If
        ' The default dealer uses the same rule: it is matched on MobileNumber "0000",
        ' independently of the customer table.
        Dim DefaultDealer = ObjectSpace.FindObject(Of Dealer)(New BinaryOperator("MobileNumber", "0000"))
        If DefaultDealer Is Nothing Then
            DefaultDealer = ObjectSpace.CreateObject(Of Dealer)()
            DefaultDealer.DealerName = "Default Dealer"
            DefaultDealer.MobileNumber = "0000"
            DefaultDealer.Save()
        End If
        ' All units are loaded only to test for an empty table, and the four units are created
        ' together. If even one unit exists, none are added.
        Dim Units = ObjectSpace.GetObjects(Of MeasurementUnit)
        If Units.Count = 0 Then
            Dim unit1 = ObjectSpace.CreateObject(Of MeasurementUnit)()
            unit1.MeasurementUnitName = "Pieces"
            unit1.MeasurementUnitSign = "Piece"
            ' Only Pieces (1) and Kilogram (3) get an explicit UnitValue. Meter and Feet keep the
            ' property's default value.
            unit1.UnitValue = 1
            unit1.Save()
            Dim unit2 = ObjectSpace.CreateObject(Of MeasurementUnit)()
            unit2.MeasurementUnitName = "Kilogram"
            unit2.MeasurementUnitSign = "Kg"
            unit2.UnitValue = 3
            unit2.Save()
            Dim unit3 = ObjectSpace.CreateObject(Of MeasurementUnit)()
            unit3.MeasurementUnitName = "Meter"
            unit3.MeasurementUnitSign = "m"
            unit3.Save()
            Dim unit4 = ObjectSpace.CreateObject(Of MeasurementUnit)()
            unit4.MeasurementUnitName = "Feet"
            unit4.MeasurementUnitSign = "ft"
            unit4.Save()
        End If

        ' UserAdmin is never Nothing at this point, because it was either found or created above.
        ' The admin is added to Employees only when the warehouse itself is created.
        Dim MainWarehouse = ObjectSpace.FindObject(Of Warehouse)(New BinaryOperator("StoreHouseName", "MainWarehouse"))
        If MainWarehouse Is Nothing Then
            MainWarehouse = ObjectSpace.CreateObject(Of Warehouse)()
            MainWarehouse.StoreHouseName = "MainWarehouse"
            MainWarehouse.Employees.Add(UserAdmin)
            MainWarehouse.Save()
        End If
        ' This is the single commit for every object created or changed in this method. An
        ' exception in any earlier step means nothing from this run is saved.
        ObjectSpace.CommitChanges()

        ' Registers the TodaySalesSummary dashboard from the embedded resource of the same name.
        ' This runs after the commit, outside the batch saved above.
        DashboardsModule.AddDashboardData(Of DashboardData)(ObjectSpace, "TodaySalesSummary", My.Resources.TodaySalesSummary)
    End Sub
    ''' <summary>
    ''' No data changes are made before the schema update. Only the base behaviour runs.
    ''' </summary>
    Public Overrides Sub UpdateDatabaseBeforeUpdateSchema()
        MyBase.UpdateDatabaseBeforeUpdateSchema()
    End Sub
    ''' <summary>
    ''' Returns the role named "Default". When the role is missing, it is created with self-service
    ''' permissions that depend on CurrentUserId(), so each permission applies only to the logged-on
    ''' employee's own records.
    ''' </summary>
    Private Function CreateDefaultRole() As EmployeeRole
        Dim DB_User = ObjectSpace.FindObject(Of EmployeeRole)(New BinaryOperator("Name", "Default"))
        If DB_User Is Nothing Then
            DB_User = ObjectSpace.CreateObject(Of EmployeeRole)()
            DB_User.Name = "Default"


            ' Employees may read only the Employee object whose Oid matches the current user,
            ' which makes the MyDetails navigation item below show only their own record.
            DB_User.AddObjectPermission(Of Employee)("Read", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            DB_User.AddNavigationPermission("Application/NavigationItems/Items/Default/Items/MyDetails", SecurityPermissionState.Allow)
            ' Write access is limited to the two password members, and only on the user's own
            ' record. This lets users change their password without editing any other employee
            ' field.
            DB_User.AddMemberPermission(Of Employee)("Write", "ChangePasswordOnFirstLogon", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            DB_User.AddMemberPermission(Of Employee)("Write", "StoredPassword", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            ' The Recursively variant also covers types derived from EmployeeRole, so every role
            ' object can be read.
            DB_User.AddTypePermissionsRecursively(Of EmployeeRole)("Read", SecurityPermissionState.Allow)

            ' Read, write and create on model differences let each user's layout and view
            ' customizations be stored. Create is added in a separate call alongside Read;Write.
            DB_User.AddTypePermissionsRecursively(Of ModelDifference)("Read;Write", SecurityPermissionState.Allow)
            DB_User.AddTypePermissionsRecursively(Of ModelDifferenceAspect)("Read;Write", SecurityPermissionState.Allow)
            DB_User.AddTypePermissionsRecursively(Of ModelDifference)("Create", SecurityPermissionState.Allow)
            DB_User.AddTypePermissionsRecursively(Of ModelDifferenceAspect)("Create", SecurityPermissionState.Allow)
            DB_User.AddTypePermission(Of Country)("Read;Write", SecurityPermissionState.Allow)
            DB_User.AddTypePermission(Of Address)("Read;Write", SecurityPermissionState.Allow)
            DB_User.AddTypePermission(Of PhoneNumber)("Read;Write", SecurityPermissionState.Allow)

            ' Cash hand-overs sent by the current user can be edited, deleted and opened while
            ' Approved is False.
            DB_User.AddObjectPermission(Of CashHandOver)("Read;Write;Delete;Navigate", "FromUser.Oid = CurrentUserId() AND Approved=False", SecurityPermissionState.Allow)
            ' Once a hand-over is approved, the sender keeps only read and navigate access, so
            ' approval effectively locks the record for them.
            DB_User.AddObjectPermission(Of CashHandOver)("Read;Navigate", "FromUser.Oid = CurrentUserId() AND Approved=True", SecurityPermissionState.Allow)
        End If

        Return DB_User
    End Function
    ''' <summary>
    ''' Builds the "Sales Operator" role under DenyAllByDefault, so any operation not allowed below
    ''' is refused. Most types get a pair of calls: one Allow for the permitted operations and one
    ''' explicit Deny for the rest.
    ''' </summary>
    Private Sub CreateSalesOperatorRole()
        Dim DB_Sales = ObjectSpace.FindObject(Of EmployeeRole)(New BinaryOperator("Name", "Sales Operator"))
        If DB_Sales Is Nothing Then
            DB_Sales = ObjectSpace.CreateObject(Of EmployeeRole)()
            DB_Sales.Name = "Sales Operator"
            DB_Sales.PermissionPolicy = SecurityPermissionPolicy.DenyAllByDefault

            ' Example of the pattern: ledger types can be read, while write, create, delete and
            ' navigate are denied outright.
            DB_Sales.AddTypePermission(Of AccountLedgerType)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of AccountLedgerType)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Category)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Category)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of SubDepartment)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of SubDepartment)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            ' Returns can be created and edited at type level, but delete is denied.
            DB_Sales.AddTypePermission(Of ProductReturn)("Read;Write;Create;Navigate", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ProductReturn)("Delete", SecurityPermissionState.Deny)
            ' Object-level rules for returns already linked to a Transaction: they stay readable,
            ' while write, delete and navigate are denied. A posted return is therefore read-only
            ' for this role.
            DB_Sales.AddObjectPermission(Of ProductReturn)("Read", "[Transaction.Oid] Is Not Null", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of ProductReturn)("Write;Delete;Navigate", "[Transaction.Oid] Is Not Null", SecurityPermissionState.Deny)
            ' Deposit on a return is never writable by this role, whatever the object's state.
            DB_Sales.AddMemberPermission(Of ProductReturn)("Write", "Deposit", Nothing, SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Products)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Products)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of SellRecord)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of SellRecord)("Delete;Navigate", SecurityPermissionState.Deny)
            ' Sell records follow their invoice. Records whose invoice has a Transaction are
            ' readable, and write is allowed when the invoice's MemoID is 'Auto'. A record can
            ' match both the Allow rule and the Deny rule on the next line at once.
            DB_Sales.AddObjectPermission(Of SellRecord)("Read", "[SellInvoice.Transaction.Oid] Is Not Null", SecurityPermissionState.Allow)

            DB_Sales.AddObjectPermission(Of SellRecord)("Write", "[SellInvoice.MemoID] = 'Auto'", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of SellRecord)("Write;Delete;Navigate", "[SellInvoice.Transaction.Oid] Is Not Null", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of ProductReturnLines)("Read;Write;Create;Navigate", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ProductReturnLines)("Delete", SecurityPermissionState.Deny)
            ' Return lines attached to a return head get a Deny rule for write, delete and
            ' navigate, plus an Allow rule for read.
            DB_Sales.AddObjectPermission(Of ProductReturnLines)("Write;Delete;Navigate", "[ProductReturnHead.Oid] Is Not Null", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of ProductReturnLines)("Read", "[ProductReturnHead.Oid] Is Not Null", SecurityPermissionState.Allow)

            DB_Sales.AddTypePermission(Of ModeOfPayment)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ModeOfPayment)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of PermissionPolicyNavigationPermissionObject)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of PermissionPolicyNavigationPermissionObject)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Warehouse)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Warehouse)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of ModeOfPaymentInvoice)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ModeOfPaymentInvoice)("Delete;Navigate", SecurityPermissionState.Deny)
            ' "[Oid] Is Not Null" matches every stored payment-mode record. In effect, existing
            ' records get the object-level read Allow and the write/delete/navigate Deny, while
            ' creating new ones is still allowed at type level.
            DB_Sales.AddObjectPermission(Of ModeOfPaymentInvoice)("Read", "[Oid] Is Not Null", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of ModeOfPaymentInvoice)("Write;Delete;Navigate", "[Oid] Is Not Null", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Country)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Country)("Write", SecurityPermissionState.Deny)

            ' Cash hand-overs can be created. The object rules that follow combine conditions on
            ' the sender (FromUser equals the current user) and on Approved: approved records get
            ' read Allow and write/delete Deny, and the user's own records get read/write Allow
            ' plus delete/navigate Deny.
            DB_Sales.AddTypePermission(Of CashHandOver)("Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of CashHandOver)("Delete;Navigate", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of CashHandOver)("Delete;Navigate", "[FromUser.Oid] = CURRENTUSERID()", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of CashHandOver)("Read", "[Approved] = True", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of CashHandOver)("Write;Delete", "[Approved] = True", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of CashHandOver)("Read;Write", "[FromUser.Oid] = CURRENTUSERID()", SecurityPermissionState.Allow)

            ' Same self-service rules as the default role: the user can read only their own
            ' employee record and can write only its password members.
            DB_Sales.AddObjectPermission(Of Employee)("Read", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            DB_Sales.AddMemberPermission(Of Employee)("Write", "ChangePasswordOnFirstLogon", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            DB_Sales.AddMemberPermission(Of Employee)("Write", "StoredPassword", "[Oid] = CurrentUserId()", SecurityPermissionState.Allow)
            ' The Transactions member of Employee is denied for writing on every employee.
            DB_Sales.AddMemberPermission(Of Employee)("Write", "Transactions", Nothing, SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of ReportDataV2)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ReportDataV2)("Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of PermissionPolicyObjectPermissionsObject)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of PermissionPolicyObjectPermissionsObject)("Write;Delete;Navigate;Create", SecurityPermissionState.Deny)

            ' Account ledgers are denied at type level. The object rules then allow reading only
            ' ledgers whose Counter's Employee is the current user, so each operator sees their
            ' own counter's ledger and cannot change it.
            DB_Sales.AddTypePermission(Of AccountLedger)("Read;Write;Delete;Navigate;Create", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of AccountLedger)("Read", "[Counter.Employee.Oid] = CURRENTUSERID()", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of AccountLedger)("Write;Delete;Navigate", "[Counter.Employee.Oid] = CURRENTUSERID()", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Brand)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Brand)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Department)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Department)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of SellInvoice)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of SellInvoice)("Delete;Navigate", SecurityPermissionState.Deny)
            ' Credit invoices are fully blocked for this role: read, write, delete and navigate.
            ' This matches the NewCreditInvoice navigation item being denied further down.
            DB_Sales.AddObjectPermission(Of SellInvoice)("Read;Write;Delete;Navigate", "[IsCreditInvoice] = True", SecurityPermissionState.Deny)
            ' Invoices linked to a Transaction remain readable but get a Deny rule for write,
            ' delete and navigate. Invoices whose MemoID is 'Auto' get a separate write Allow.
            DB_Sales.AddObjectPermission(Of SellInvoice)("Write;Delete;Navigate", "[Transaction.Oid] Is Not Null", SecurityPermissionState.Deny)
            DB_Sales.AddObjectPermission(Of SellInvoice)("Read", "[Transaction.Oid] Is Not Null", SecurityPermissionState.Allow)
            DB_Sales.AddObjectPermission(Of SellInvoice)("Write", "[MemoID] = 'Auto'", SecurityPermissionState.Allow)
            ' MemoID and Deposit on invoices are denied for writing at member level, with no
            ' criteria, so they apply to every invoice.
            DB_Sales.AddMemberPermission(Of SellInvoice)("Write", "MemoID", Nothing, SecurityPermissionState.Deny)
            DB_Sales.AddMemberPermission(Of SellInvoice)("Write", "Deposit", Nothing, SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of SellRateCollection)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of SellRateCollection)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of PhoneNumber)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of PhoneNumber)("Delete;Navigate", SecurityPermissionState.Deny)

            ' Model differences and their aspects get full create, read, write and delete access,
            ' so operators can keep their own UI customizations.
            DB_Sales.AddTypePermission(Of ModelDifferenceAspect)("Create;Read;Write;Delete", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ModelDifferenceAspect)("Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Party)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Party)("Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of WastageRecord)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of WastageRecord)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of PermissionPolicyTypePermissionObject)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of PermissionPolicyTypePermissionObject)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Customer)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Customer)("Delete;Navigate", SecurityPermissionState.Deny)
            ' Customers can be created and edited, but RegistrationDate and RegistrationNumber are
            ' not writable by this role.
            DB_Sales.AddMemberPermission(Of Customer)("Write", "RegistrationDate", Nothing, SecurityPermissionState.Deny)
            DB_Sales.AddMemberPermission(Of Customer)("Write", "RegistrationNumber", Nothing, SecurityPermissionState.Deny)

            ' This role may read, write and create ProgramSettings. Only delete and navigate are
            ' denied.
            DB_Sales.AddTypePermission(Of ProgramSettings)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ProgramSettings)("Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of ModelDifference)("Create;Read;Write;Delete", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ModelDifference)("Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of AccountLedgerTransfer)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of AccountLedgerTransfer)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Transaction)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Transaction)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of MeasurementUnit)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of MeasurementUnit)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of Person)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Person)("Delete;Navigate", SecurityPermissionState.Deny)

            ' Role objects are readable, with no explicit Deny call for the other operations.
            DB_Sales.AddTypePermission(Of EmployeeRole)("Read", SecurityPermissionState.Allow)

            DB_Sales.AddTypePermission(Of Address)("Read", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of Address)("Write", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of CustomerGroup)("Read;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of CustomerGroup)("Write;Delete;Navigate", SecurityPermissionState.Deny)

            DB_Sales.AddTypePermission(Of ReportArchive)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Sales.AddTypePermission(Of ReportArchive)("Delete;Navigate", SecurityPermissionState.Deny)

            ' Navigation permissions are given as paths into the application model's navigation
            ' items. Only the items allowed here appear for this role, and NewCreditInvoice is
            ' explicitly denied. A path that does not match an existing item has no visible
            ' effect.
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/CustomerReturn/Items/ProductReturn_ListView", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/ProductsServices/Items/ExpiredProducts", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/ProductsServices/Items/Inventory", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Default/Items/MyDetails", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/CustomerReturn/Items/NewProductReturn", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Sales/Items/InvoiceList", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Sales/Items/NewCreditInvoice", SecurityPermissionState.Deny)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Sales/Items/NewInvoice", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Home", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/ProductsServices/Items/ExpiringSoonProducts", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Sales/Items/CustomerList", SecurityPermissionState.Allow)
            DB_Sales.AddNavigationPermission("Application/NavigationItems/Items/Ledgers/Items/CashHandOver_ListView", SecurityPermissionState.Allow)
        End If
    End Sub
    ''' <summary>
    ''' Builds the "Purchase Operator" role, also under DenyAllByDefault. Every type listed gets its
    ''' allowed operations, with delete and navigate denied for all of them except Counter and
    ''' ProgramSettings. Those two are read-only, since write, create, delete and navigate are all
    ''' denied. No object-level or member-level rules are added for this role.
    ''' </summary>
    Private Sub CreatePurchaseOperatorRole()
        Dim DB_Purchase = ObjectSpace.FindObject(Of EmployeeRole)(New BinaryOperator("Name", "Purchase Operator"))
        If DB_Purchase Is Nothing Then
            DB_Purchase = ObjectSpace.CreateObject(Of EmployeeRole)()
            DB_Purchase.Name = "Purchase Operator"
            DB_Purchase.PermissionPolicy = SecurityPermissionPolicy.DenyAllByDefault
            DB_Purchase.AddTypePermission(Of ReturntoDealer)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of ReturntoDealer)("Delete;Navigate", SecurityPermissionState.Deny)

            DB_Purchase.AddTypePermission(Of Party)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Party)("Delete;Navigate", SecurityPermissionState.Deny)
            ' Counters and program settings are read-only for purchasing: only Read is allowed.
            DB_Purchase.AddTypePermission(Of Counter)("Read", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Counter)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of ProgramSettings)("Read", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of ProgramSettings)("Write;Create;Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of Products)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Products)("Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of Department)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Department)("Delete;Navigate", SecurityPermissionState.Deny)

            DB_Purchase.AddTypePermission(Of Dealer)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Dealer)("Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of PurchaseMemo)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of PurchaseMemo)("Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of Category)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Category)("Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of ReturnToDealerLines)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of ReturnToDealerLines)("Delete;Navigate", SecurityPermissionState.Deny)
            ' Transactions can be read and created but not edited or deleted, the same as for the
            ' sales role.
            DB_Purchase.AddTypePermission(Of Transaction)("Read;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of Transaction)("Write;Delete;Navigate", SecurityPermissionState.Deny)
            DB_Purchase.AddTypePermission(Of BuyRecords)("Read;Write;Create", SecurityPermissionState.Allow)
            DB_Purchase.AddTypePermission(Of BuyRecords)("Delete;Navigate", SecurityPermissionState.Deny)

            ' The purchase role's menu is limited to Home plus the purchase memo, dealer list and
            ' supplier-return items listed here.
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/SupplierReturn/Items/ReturnToDealerLines_ListView", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/Purchase/Items/PurchaseMemo", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/SupplierReturn/Items/NewReturnToDealer", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/Purchase/Items/DealerList", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/Home", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/Purchase/Items/NewPurchaseMemo", SecurityPermissionState.Allow)
            DB_Purchase.AddNavigationPermission("Application/NavigationItems/Items/SupplierReturn/Items/ReturntoDealer_ListView", SecurityPermissionState.Allow)
        End If
    End Sub
End Class
