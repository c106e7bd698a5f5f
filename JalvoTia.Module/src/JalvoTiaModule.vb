#Region "Imports"
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Updating
Imports System.Collections.Generic
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel

#End Region

''' <summary>
''' Configures a DevExpress XAF module: the constructor sets exported types, required modules and
''' two process-wide static settings, and GetModuleUpdaters registers the application updater and a
''' set of predefined reports. At run time the hooks are chained. Setup subscribes to SetupComplete,
''' that handler subscribes to ObjectSpaceCreated, and that handler in turn subscribes each new
''' non-persistent object space to ObjectsGetting. ObjectsGetting then builds summary rows for
''' SubDeptSalePurchaseRec and CustomerListReport from a start and end date in the criteria, reading
''' persistent data through a separate object space each time.
''' </summary>
Public NotInheritable Class JalvoTiaModule
    Inherits DevExpress.ExpressApp.ModuleBase

    ''' <summary>
    ''' Designer-style container. Nothing in this class assigns it, so Dispose only acts on it if
    ''' something else fills it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, as on a finalizer path, only the base cleanup runs, and the
        ' container is left alone.
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private Sub InitializeComponent()
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.ModelDifference))
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.ModelDifferenceAspect))
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.OidGenerator))
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Xpo.XPBaseObject))
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Xpo.PersistentBase))

        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.SystemModule.SystemModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Chart.ChartModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.CloneObject.CloneObjectModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Notifications.NotificationsModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.ReportsV2.ReportsModuleV2))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Validation.ValidationModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.PivotGrid.PivotGridModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule))
        Me.RequiredModuleTypes.Add(GetType(DevExpress.ExpressApp.Dashboards.DashboardsModule))
    End Sub
    ''' <summary>
    ''' InitializeComponent runs first, so the exported types and required modules are in place
    ''' before the static settings below are applied.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' This is a static setting, so it applies to every BaseObject in the process. Oids are
        ' assigned in AfterConstruction rather than in the constructor.
        DevExpress.Persistent.BaseImpl.BaseObject.OidInitializationMode = DevExpress.Persistent.BaseImpl.OidInitializationMode.AfterConstruction
        ' Like the Oid setting above, this is a shared static, so it affects every module and
        ' model in the process, not only this one.
        DevExpress.ExpressApp.Model.Core.ModelMemberReadOnlyCalculator.AllowPersistentCustomProperties = True


        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.ModelDifference))
        Me.AdditionalExportedTypes.Add(GetType(DevExpress.Persistent.BaseImpl.ModelDifferenceAspect))

    End Sub
    ''' <summary>
    ''' Both updaters get the same object space and database version, so they work in the same
    ''' update pass.
    ''' </summary>
    Public Overrides Function GetModuleUpdaters(ByVal objectSpace As DevExpress.ExpressApp.IObjectSpace, ByVal versionFromDB As Version) As IEnumerable(Of ModuleUpdater)
        Dim updater As ModuleUpdater = New Updater(objectSpace, versionFromDB)
        ' The reports updater takes the module's Application, so this method relies on the module
        ' already being attached to an application.
        Dim reportsV2ModuleUpdater As DevExpress.ExpressApp.ReportsV2.PredefinedReportsUpdater = New DevExpress.ExpressApp.ReportsV2.PredefinedReportsUpdater(Application, objectSpace, versionFromDB)

        ' A trailing True registers the report as in-place, offered from views of the given
        ' data type. Omitted or False leaves it only in the report list.
        reportsV2ModuleUpdater.AddPredefinedReport(Of CurrentStock)("Current Stock", GetType(Products), True)
        reportsV2ModuleUpdater.AddPredefinedReport(Of CustomerList)("Customer List", GetType(Customer), True)
        reportsV2ModuleUpdater.AddPredefinedReport(Of CustomerListTimeLine)("Customer List Timeline", GetType(Customer), True)
        ' With no third argument, these reports are tied to their data type but appear only in the
        ' report list, not as in-place reports in views.
        reportsV2ModuleUpdater.AddPredefinedReport(Of SingleBuyerTransaction)("Single Buyer Transactions", GetType(Customer))
        reportsV2ModuleUpdater.AddPredefinedReport(Of CustomerLedger)("Customer Ledger", GetType(Transaction))
        reportsV2ModuleUpdater.AddPredefinedReport(Of DealerLedgerHistory)("Dealer Ledger History", GetType(Dealer))
        reportsV2ModuleUpdater.AddPredefinedReport(Of SingleDealerTransaction)("Single Dealer Transactions", GetType(Dealer))
        reportsV2ModuleUpdater.AddPredefinedReport(Of Invoice)("Invoice", GetType(SellInvoice), True)
        reportsV2ModuleUpdater.AddPredefinedReport(Of PurchaseOrder)("Purchase Order", GetType(PurchaseMemo), True)
        ' Both receipt reports use Transaction, but only the Final one is offered in place from
        ' Transaction views.
        reportsV2ModuleUpdater.AddPredefinedReport(Of PaymentReceipt)("PaymentReceiptPart", GetType(Transaction))
        reportsV2ModuleUpdater.AddPredefinedReport(Of PaymentReceiptFinal)("PaymentReceiptFinal", GetType(Transaction), True)
        reportsV2ModuleUpdater.AddPredefinedReport(Of DaySummary)("Day Summary Sales", GetType(Transaction))
        reportsV2ModuleUpdater.AddPredefinedReport(Of ProductBarcode)("Print Barcode", GetType(ProductLabel))
        reportsV2ModuleUpdater.AddPredefinedReport(Of ProductBarcode2)("Print Barcode 2", GetType(ProductLabel))
        reportsV2ModuleUpdater.AddPredefinedReport(Of IOUCoupon)("IOU Coupon", GetType(Customer))
        reportsV2ModuleUpdater.AddPredefinedReport(Of AdvanceBookingReport)("AdvanceBookingReport", GetType(AdvanceBooking))
        reportsV2ModuleUpdater.AddPredefinedReport(Of StoreTransferChallan)("StoreTransferChallanCopy", GetType(StoreTransfer), True)
        ' An explicit False behaves the same as leaving the flag out.
        reportsV2ModuleUpdater.AddPredefinedReport(Of DayClosingReport)("Day Closing Report", GetType(DailyRecord), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of MonthClosingReport)("Month Closing Report", GetType(DailyRecord), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of ReleaseInvoice)("Release Invoice", GetType(Customer), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of InvoiceSmall)("Small Invoice", GetType(SellInvoice), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of CategoryWiseSales)("Category wise sales", GetType(SellRecord), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of ReturnToDealerReport)("Return To Dealer", GetType(ReturntoDealer), True)
        reportsV2ModuleUpdater.AddPredefinedReport(Of DepartmentWiseSale)("Department Wise Sales", GetType(SellRecord))
        reportsV2ModuleUpdater.AddPredefinedReport(Of SubDeptRpt)("SubDept Report", GetType(SubDeptSalePurchaseRec))
        reportsV2ModuleUpdater.AddPredefinedReport(Of DailyTransaction)("Daily Transaction", GetType(Transaction))
        ' These two reports are registered without a data type.
        reportsV2ModuleUpdater.AddPredefinedReport(Of CashFlowReport)("Cash Flow Report")
        reportsV2ModuleUpdater.AddPredefinedReport(Of HistoricalStockReport)("Historical Stock Report")
        reportsV2ModuleUpdater.AddPredefinedReport(Of CustomerLedgerHistory)("Customer Ledger History", GetType(Customer), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of CashHandOverList)("Cash Hand Over Report", GetType(CashHandOver), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of SaleReturnReport)("Product Return Report", GetType(ProductReturn), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of SaleReturnSmall)("Product Return Small", GetType(ProductReturn), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of MonthlyExpenseReport)("Monthly Expense Report", GetType(PettyCash), False)
        reportsV2ModuleUpdater.AddPredefinedReport(Of LedgerTransactionReport)("Ledger Transaction Report", GetType(LedgerTransaction), False)

        ' Both the application updater and the predefined-reports updater run for this module.
        Return New ModuleUpdater() {updater, reportsV2ModuleUpdater}
    End Function

    ''' <summary>
    ''' The base Setup runs first so that the module's Application is set before any handler that
    ''' uses it is attached.
    ''' </summary>
    Public Overrides Sub Setup(ByVal application As XafApplication)
        MyBase.Setup(application)
        ' The ObjectSpaceCreated subscription waits until setup is complete, when Application
        ' is available to the handler.
        AddHandler application.SetupComplete, AddressOf application_setupcomplete
    End Sub

    Private Sub application_setupcomplete(ByVal sender As Object, ByVal e As EventArgs)
        ' Each completed setup adds one subscription, so every object space created afterwards
        ' passes through the handler below.
        AddHandler Application.ObjectSpaceCreated, AddressOf application_ObjectSpaceCreated
    End Sub

    ''' <summary>
    ''' Only a root composite space gets its additional object spaces populated. Composites
    ''' owned by another composite are skipped, so no space is populated twice.
    ''' </summary>
    Private Sub application_ObjectSpaceCreated(ByVal sender As Object, ByVal e As ObjectSpaceCreatedEventArgs)
        Dim composite As CompositeObjectSpace = TryCast(e.ObjectSpace, CompositeObjectSpace)

        If composite IsNot Nothing Then
            If Not (TypeOf composite.Owner Is CompositeObjectSpace) Then
                ' The sender is cast to XafApplication, which assumes the application is what
                ' raises ObjectSpaceCreated.
                composite.PopulateAdditionalObjectSpaces(CType(sender, XafApplication))
            End If
        End If

        ' Only non-persistent object spaces get the ObjectsGetting hook, since the summary
        ' types are produced here rather than loaded.
        Dim objSpace As NonPersistentObjectSpace = TryCast(e.ObjectSpace, NonPersistentObjectSpace)

        If objSpace IsNot Nothing Then
            ' Each non-persistent space gets its own subscription when it is created, so spaces
            ' created before SetupComplete are not hooked.
            AddHandler objSpace.ObjectsGetting, AddressOf ObjectSpace_ObjectsGetting
        End If

    End Sub

    ''' <summary>
    ''' Builds the rows of the non-persistent summary types on request. The criteria must be a
    ''' GroupOperator whose first two operands are OperandValue dates: start, then end. Any
    ''' other operand type throws on the cast, and any other criteria leaves e.Objects unset, so
    ''' nothing is built here.
    ''' </summary>
    Private Sub ObjectSpace_ObjectsGetting(sender As Object, e As ObjectsGettingEventArgs)
        ' Only these two types are handled. Requests for any other type return with e.Objects
        ' untouched.
        If e.ObjectType Is GetType(SubDeptSalePurchaseRec) Then
            If TypeOf e.Criteria Is GroupOperator Then
                Dim groupOperator As GroupOperator = CType(e.Criteria, GroupOperator)
                ' CDate is applied to the start value later, so it must be convertible to a date.
                ' The end value goes through CStr and DateValue, so its string form must parse as
                ' a date.
                Dim startDate As Object = CType(groupOperator.Operands.Item(0), OperandValue).Value
                Dim endDate As Object = CType(groupOperator.Operands.Item(1), OperandValue).Value

                ' A BindingList is handed back as e.Objects, so the non-persistent view binds to
                ' these built rows.
                Dim salesPurchaseRecords As New BindingList(Of SubDeptSalePurchaseRec)
                ' Sale and purchase data are read through a separate object space, because the
                ' sender is a NonPersistentObjectSpace.
                Dim os As DevExpress.ExpressApp.IObjectSpace = Application.CreateObjectSpace()
                Dim saletotal As Decimal = 0
                Dim purchasetotal As Decimal = 0
                Dim uow As New UnitOfWork()


                ' GetObjectsQuery returns queries, so the filters and joins below are composed
                ' first and run only when the loop enumerates them.
                Dim subdepartments = os.GetObjectsQuery(Of SubDepartment)(True)

                Dim sellRecord = os.GetObjectsQuery(Of SellRecord)(True)
                Dim buyRecords = os.GetObjectsQuery(Of BuyRecords)(True)
                ' The end date is made inclusive by taking its date part and adding one day.
                ' For example, an end of 31 Mar 15:30 becomes a bound of 1 Apr 00:00, so all
                ' of 31 Mar counts. The start value is used as given, so a time on it drops
                ' earlier records from that day.
                Dim filteredSellRecord = From x In sellRecord
                                     Where (x.SellDate >= CDate(startDate)) And (x.SellDate < DateValue(CStr(endDate)).AddDays(1))
                ' The purchase range uses the same bounds as the sales range. For example, a start
                ' of 1 Mar 00:00 and an end of 31 Mar 15:30 give 1 Mar 00:00 up to, but not
                ' including, 1 Apr 00:00.
                Dim filteredBuyRecords = From x In buyRecords
                                     Where (x.BuyDate >= CDate(startDate)) And (x.BuyDate < DateValue(CStr(endDate)).AddDays(1))
                'Group The Sale Records
                Dim salesRecordGroup = From s In subdepartments
                                            Group Join sr In filteredSellRecord On s Equals sr.Products.SubDepartment
                                            Into GroupSubDept = Group
                                            Select New With {
                                                                .SubDepartmentName = s.SubDepartmentName,
                                                                .SalesAmount = GroupSubDept.Sum(Function(x) x.Total)
                                            }
                'Group The Purchase Records
                Dim purchaseRecordGroup = From s In salesRecordGroup
                                            Group Join brr In filteredBuyRecords On s.SubDepartmentName Equals brr.Products.SubDepartment.SubDepartmentName
                                            Into GroupSubDept = Group
                                            Select New With {
                                                                .SubDepartmentName = s.SubDepartmentName,
                                                                .SalesAmount = s.SalesAmount,
                                                                .PurchaseAmount = GroupSubDept.Sum(Function(x) x.Total)
                                            }

                ' The Group Join keeps every subdepartment, including ones with no records in
                ' range. Purchases are matched by SubDepartmentName rather than by object, so
                ' subdepartments that share a name each collect the purchases of all of them.
                For Each record In purchaseRecordGroup
                    ' Each subdepartment yields exactly one row. For example, sales totals of 120
                    ' and 80 and a purchase total of 150 give SalesAmount 200 and PurchaseAmount
                    ' 150.
                    salesPurchaseRecords.Add(New SubDeptSalePurchaseRec With {
                                                .SubDeptName = record.SubDepartmentName,
                                                .SalesAmount = record.SalesAmount,
                                                .PurchaseAmount = record.PurchaseAmount
                    })
                Next
                ' The queries are deferred, so the object space is disposed only after the loop
                ' has fully enumerated them.
                os.Dispose()
                ' Supplying e.Objects replaces the normal fetch for this type. A new list is
                ' built on every request.
                e.Objects = salesPurchaseRecords
            End If

        ElseIf e.ObjectType Is GetType(CustomerListReport) Then
            ' The same criteria shape is required here. A non-GroupOperator criteria leaves
            ' e.Objects unset, and any other operand type throws on the cast.
            If TypeOf e.Criteria Is GroupOperator Then
                Dim CritObjects As New BindingList(Of CustomerListReport)
                Dim os As DevExpress.ExpressApp.IObjectSpace = Application.CreateObjectSpace()
                Dim totalQuantity As Double = 0
                Dim saletotal As Decimal = 0
                Dim groupOperator As GroupOperator = CType(e.Criteria, GroupOperator)
                Dim startDate As Object = CType(groupOperator.Operands.Item(0), OperandValue).Value
                Dim endDate As Object = CType(groupOperator.Operands.Item(1), OperandValue).Value
                Dim uow As New UnitOfWork()
                Dim customers = os.GetObjectsQuery(Of Customer)(True)
                Dim sellInvoices = os.GetObjectsQuery(Of SellInvoice)(True)
                ' The date bounds are the same as in the subdepartment branch: the start as given,
                ' and the end extended to the midnight after its date.
                Dim filteredSellInvoices = From x In sellInvoices
                                     Where (x.SellDate >= CDate(startDate)) And (x.SellDate < DateValue(CStr(endDate)).AddDays(1))
                ' Each Sum enumerates the filtered invoice query again against the database.
                totalQuantity = filteredSellInvoices.Sum(Function(x) x.TotalQuantity)
                saletotal = filteredSellInvoices.Sum(Function(x) x.Total)

                'Group The Sale Records
                Dim salesRecordGroup = From s In customers
                                            Group Join sr In filteredSellInvoices On s Equals sr.Customer
                                            Into GroupCustomer = Group
                                            Select s.BuyerName, s.MobileNumber, s.CustomerGroup.GroupName, SalesAmount = GroupCustomer.Sum(Function(x) x.Total), SalesQuantity = GroupCustomer.Sum(Function(x) x.TotalQuantity)

                ' Each customer gives one row, including customers with no invoices in range. For
                ' example, invoices of 500 with quantity 2 and 300 with quantity 3 give ordertotal
                ' 800 and OrderQuantity 5.
                For Each record In salesRecordGroup
                    ' CustomerID is filled from the mobile number.
                    CritObjects.Add(New CustomerListReport With {
                                                .CustomerName = record.BuyerName,
                                                .CustomerID = record.MobileNumber,
                                                 .OrderQuantity = record.SalesQuantity,
                                                .ordertotal = record.SalesAmount
                    })
                Next
                ' Disposal comes after the loop because the customer and invoice queries are only
                ' run while the loop enumerates them.
                os.Dispose()
                ' This list replaces the normal fetch for CustomerListReport and is rebuilt on
                ' every request.
                e.Objects = CritObjects
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base customization runs first, and CalculatedPersistentAliasHelper then works on the
    ''' resulting types info, so its changes sit on top of the default metadata.
    ''' </summary>
    Public Overrides Sub CustomizeTypesInfo(ByVal typesInfo As DevExpress.ExpressApp.DC.ITypesInfo)
        MyBase.CustomizeTypesInfo(typesInfo)
        CalculatedPersistentAliasHelper.CustomizeTypesInfo(typesInfo)
    End Sub
End Class
