' Copies records that are stored locally and not yet marked as synced into a second database,
' whose connection string comes from the ProgramSettings row. A BackgroundWorker runs the copying
' after the StartSync action fires. Each Sync function reads unsynced rows through a fresh local
' object space and builds copies in a UnitOfWork bound to the target's data layer. It commits the
' target first, then flags and commits the local originals, and returns either "Success" or an
' exception message. DoWork calls the steps in a fixed order, reports each outcome with a code
' that ProgressChanged turns into a toast, and stops at the first result that is not "Success".
' RunWorkerCompleted shows that stopping result.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Utils.Frames
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Helpers
Imports JalvoTia.[Module]
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraEditors.ViewInfo
Partial Public Class SyncController
    Inherits WindowController
    ''' <summary>
    ''' Nothing is connected at construction; the worker is made per click and every database
    ''' connection per sync step.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub StartSync_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles StartSync.Execute
        ' A new worker is created per click, but not while the last one still runs: two workers
        ' would copy the same unsynced rows twice. Because myworker is declared WithEvents,
        ' assigning it moves the Handles bindings to the new worker.
        If myworker IsNot Nothing AndAlso myworker.IsBusy Then Exit Sub
        myworker = New BackgroundWorker
        ' ReportProgress throws InvalidOperationException unless this is True, so every step of
        ' DoWork depends on it.
        myworker.WorkerReportsProgress = True
        ' DoWork runs on a thread-pool thread, while ProgressChanged and RunWorkerCompleted are
        ' raised back on the thread that called RunWorkerAsync, here the UI thread, which is where
        ' the toasts are shown.
        myworker.RunWorkerAsync()

    End Sub
    ''' <summary>
    ''' Holds the current run's worker; StartSync_Execute reads IsBusy on it to refuse a second
    ''' concurrent run.
    ''' </summary>
    Private WithEvents myworker As BackgroundWorker
    ''' <summary>
    ''' Runs the steps in a fixed order and stops at the first one that does not return "Success".
    ''' The first argument of ReportProgress selects the toast text in ProgressChanged and is not a
    ''' percentage, so the codes go 2, 3, 5, 6, 10, 8, 11, 7, 12 in call order. For example, if
    ''' SyncMemo returns a connection error, code 3 shows that text as an error toast and e.Result
    ''' receives it. Product returns and every later step are then not attempted in this run.
    ''' </summary>
    Private Sub myworker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles myworker.DoWork
        ' This object space only reads the settings; each step opens its own. FindObject with no
        ' criteria returns some ProgramSettings row. When there is none, ps is Nothing, so
        ' ps.ServerString throws and the run ends with e.Error set.
        Dim objspace = Application.CreateObjectSpace
        Dim ps = objspace.FindObject(Of ProgramSettings)(Nothing)

        Dim result As String

        'All Syncing  ----> 
        result = SyncInvoice(ps.ServerString)
        ' The outcome is reported before it is checked, so a failed step still gets its own error
        ' toast before the chain stops.
        myworker.ReportProgress(2, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncMemo(ps.ServerString)
        myworker.ReportProgress(3, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncProductReturn(ps.ServerString)
        myworker.ReportProgress(5, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncBooking(ps.ServerString)
        myworker.ReportProgress(6, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncReturnToDealer(ps.ServerString)
        myworker.ReportProgress(10, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncExpense(ps.ServerString)
        myworker.ReportProgress(8, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncLedgerTransfer(ps.ServerString)
        myworker.ReportProgress(11, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncTransaction(ps.ServerString)
        myworker.ReportProgress(7, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        result = SyncCashHandOver(ps.ServerString)
        myworker.ReportProgress(12, result)
        If result <> "Success" Then
            e.Result = result
            Exit Sub
        End If

        ' Reached only when all nine steps returned "Success".
        e.Result = "Success"
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. UserState is the step's return string. ProgressPercentage only
    ''' selects which success text to show; any other string is shown as the error itself.
    ''' </summary>
    Private Sub myworker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles myworker.ProgressChanged
        Dim result = e.UserState.ToString
        Select Case e.ProgressPercentage
            Case 1 ' Products Sync
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Products Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    ' An error under code 1 stays on screen for 10000 ms; every other error toast
                    ' uses 3000 ms, like the success ones.
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 10000, InformationPosition.Bottom)
                End If
            Case 2 ' Invoice

                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Invoice Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 3 ' Memo
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Memo Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 4 ' Transfer
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Transfer Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 5 'PR
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Product Return Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 6 ' Booking
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Booking Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 7 ' txn
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Transaction Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 8 ' Expense
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Expense Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 9 ' Referral Withdrawal
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Referral Withdrawal Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 10 'RD
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Return to Dealer Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 11 'Ledger Transfer
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Ledger Transfers Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If
            Case 12
                If result = "Success" Then
                    Application.ShowViewStrategy.ShowMessage("Cash HandOver Synced.", InformationType.Success, 3000, InformationPosition.Bottom)
                Else
                    Application.ShowViewStrategy.ShowMessage(result, InformationType.Error, 3000, InformationPosition.Bottom)
                End If

        End Select
    End Sub

    Private Sub myworker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles myworker.RunWorkerCompleted
        ' "Success" is the marker the steps return. Any other value is the error text from the
        ' step that stopped the chain; a step that threw outside its Try leaves Error instead.
        If e.Error IsNot Nothing Then
            ' Error is checked first because reading Result when Error is set throws. Exceptions
            ' raised in DoWork itself, such as a missing ProgramSettings row, land here.
            MsgBox(e.Error.Message)
        ElseIf e.Result = "Success" Then
            MsgBox("All Syncing Task has been completed.")
        Else
            MsgBox(e.Result)
        End If


    End Sub

    ''' <summary>
    ''' Builds a copy of a customer inside the given unit of work without committing it; the
    ''' caller's CommitChanges writes it. The group is matched by GroupName with InTransaction, so
    ''' groups created earlier in the same uncommitted unit of work are found too. For two customers
    ''' in a group "A" that the target lacks, the first call creates group "A" and the second reuses
    ''' that new object, giving one group row instead of two.
    ''' </summary>
    Public Function CreateNewCustomer(uow As UnitOfWork, customer As Customer) As Customer
        Dim cus As New Customer(uow)
        cus.BuyerName = customer.BuyerName
        cus.Address = customer.Address
        cus.MobileNumber = customer.MobileNumber
        cus.RegistrationNumber = customer.RegistrationNumber
        cus.InitialDeposit = customer.InitialDeposit
        cus.InitialDue = customer.InitialDue
        cus.DueDepositRef = customer.DueDepositRef
        cus.NextPaymentDate = customer.NextPaymentDate
        If customer.CustomerGroup IsNot Nothing Then

            Dim cg = uow.FindObject(Of CustomerGroup)(PersistentCriteriaEvaluationBehavior.InTransaction, New BinaryOperator("GroupName", customer.CustomerGroup.GroupName))
            If cg IsNot Nothing Then
                cus.CustomerGroup = cg
            Else
                Dim ncg = New CustomerGroup(uow)
                ncg.GroupName = customer.CustomerGroup.GroupName
                ncg.GroupDescription = customer.CustomerGroup.GroupDescription
                cus.CustomerGroup = ncg
            End If
        End If
        Return cus
    End Function

    ''' <summary>
    ''' Copies the dealer's plain fields into a new object in the given unit of work. Unlike the
    ''' customer copy, no existing dealer is looked up, so every call adds a new dealer, even for a
    ''' DealerID already present on the target.
    ''' </summary>
    Public Function CreateNewDealer(uow As UnitOfWork, dealer As Dealer) As Dealer
        Dim ds As New Dealer(uow)
        ds.DealerName = dealer.DealerName

        ds.Address = dealer.Address
        ds.DealerID = dealer.DealerID
        ds.InitialCredit = dealer.InitialCredit
        ds.InitialDebit = dealer.InitialDebit
        ds.MobileNumber = dealer.MobileNumber
        Return ds
    End Function


    ''' <summary>
    ''' Copies every local invoice whose InvoiceSynced is False to the target database, then marks
    ''' those invoices synced locally. Two stores are involved: objspace reads and flags the local
    ''' rows, while uow is bound to the target's data layer, so the copies exist only there. Nothing
    ''' is written to either side before the Try block.
    ''' </summary>
    Public Function SyncInvoice(serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace

        Dim result As String
        ' Type metadata is prepared and the entity registered before the provider is built from
        ' the connection string, so the target session knows the SellInvoice mapping.
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(SellInvoice))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        ' The unit of work shares the data layer of the target object space, so CommitChanges on
        ' it writes to the database named by serverstring, not to the local one.
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        ' Only rows whose InvoiceSynced is False are read, so rows flagged by an earlier
        ' successful run are skipped.
        Dim inv = objspace.GetObjects(Of SellInvoice)(New BinaryOperator("InvoiceSynced", False))

        ' Clones are created in uow, the target session; the originals stay in the local object
        ' space.
        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To inv.Count - 1

            Dim newinvoice = cloninghelper.Clone(inv(i), True)
            ' These three values are set again from the source after cloning, so the target row
            ' carries the local values whatever the clone produced for them.
            newinvoice.SpecialCustomerDiscount = inv(i).SpecialCustomerDiscount
            newinvoice.Discount = inv(i).Discount
            newinvoice.Deposit = inv(i).Deposit
            ' The employee is looked up by UserName among committed target rows and is Nothing
            ' when there is no match. An invoice with no Employee makes this line throw outside
            ' the Try, so the step returns no string and the run ends through e.Error.
            newinvoice._employee = uow.FindObject(Of Employee)(New BinaryOperator("UserName", inv(i).Employee.UserName))

            newinvoice.Save()
        Next
        ' The target commit comes first, and the local flags are set only after it succeeds. If it
        ' fails, the local flags are never touched, so the same rows are picked up next run. If
        ' the later local commit fails instead, the copies stay on the target while the rows
        ' remain unsynced, and the next run copies them again.
        Try
            uow.CommitChanges()
            For Each oldinv In inv
                oldinv.InvoiceSynced = True
                oldinv.Save()

            Next


            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            ' The exception text becomes the step's result, which DoWork reports and stores as the
            ' final result.
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Follows the same sequence as SyncInvoice for purchase memos flagged MemoSynced = False. Only
    ''' the employee is re-resolved by UserName after cloning.
    ''' </summary>
    Public Function SyncMemo(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(PurchaseMemo))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of PurchaseMemo)(New BinaryOperator("MemoSynced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim cachedobject = myObjSpace.GetObject(Of PurchaseMemo)(items(i))

            Dim newmemo = cloninghelper.Clone(items(i), True)
            ' A memo with no Employee throws here outside the Try; a UserName unknown on the
            ' target leaves the copy with no employee.
            newmemo._employee = uow.FindObject(Of Employee)(New BinaryOperator("UserName", items(i).Employee.UserName))
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.MemoSynced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Copies unsynced products by hand instead of cloning them. A check on product IDs runs first
    ''' and makes the whole step all-or-nothing.
    ''' </summary>
    Public Function SyncProduct(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(Products))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of Products)(New BinaryOperator("ProductSynced", False))
        Dim cachedobject As Products

        For i = 0 To items.Count - 1
            cachedobject = items(i)
            ' In Visual Basic a Nothing string equals "", so a product whose ProdID is unset also
            ' aborts. The check covers all rows before anything is built: with 10 unsynced
            ' products and one empty ID, no product is sent and none is flagged.
            If cachedobject.ProdID = "" Then
                result = "Some products are there with No ID. Can't sync."
                Return result
            End If
        Next

        Dim pc = items.Count()
        Dim cloner As New DevExpress.Persistent.Base.Cloner

        For i = 0 To pc - 1

            Dim itm = items(i)

            Dim np = New Products(uow)
            np.Name = itm.Name
            ' ProdID is carried over because target lookups elsewhere, such as the transferred
            ' product lines, match products by ProdID.
            np.ProdID = itm.ProdID
            np.BarCodeID = itm.BarCodeID
            np.SellRate = itm.SellRate
            np.Discount = itm.Discount
            np.LPR = itm.LPR
            np.PrimaryStock = itm.PrimaryStock
            np.WarningLevel = itm.WarningLevel
            np.ItemType = itm.ItemType
            np.VAT = itm.VAT
            If itm.Category IsNot Nothing Then
                ' InTransaction lets products in the same new category share one Category created
                ' earlier in this loop rather than each creating its own.
                Dim cat = uow.FindObject(Of Category)(PersistentCriteriaEvaluationBehavior.InTransaction, New BinaryOperator("CategoryName", itm.Category.CategoryName))
                If cat IsNot Nothing Then
                    np.Category = cat
                Else
                    Dim ncat = New Category(uow)
                    ncat.CategoryName = itm.Category.CategoryName
                    np.Category = ncat
                End If
            End If

            np.Save()

        Next
        ' Uses the same commit order as the other steps: target first, local flags only
        ' afterwards.
        Try
            uow.CommitChanges()
            For i = 0 To items.Count - 1
                items(i).ProductSynced = True
                items(i).Save()
            Next
            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            Dim x = uow.GetObjectsToSave
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds each store transfer by hand, resolving employees and warehouses on the target by
    ''' UserName and StoreHouseName.
    ''' </summary>
    Public Function SyncStoreTransfer(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(StoreTransfer))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim transfer = objspace.GetObjects(Of StoreTransfer)(New BinaryOperator("TransferSynced", False))

        For i = 0 To transfer.Count - 1

            ' Each transfer is built inside its own Try. A failure returns at once with the
            ' transfer's ChallanID, before uow is committed, so nothing from this call reaches the
            ' target and no local flag changes. For example, a transfer with no ReceivedBy throws
            ' NullReferenceException and yields "Error occured :" followed by its ChallanID and
            ' the message.
            Try
                Dim newtransfer = New StoreTransfer(uow)
                newtransfer.ReceivedBy = uow.FindObject(Of Employee)(New BinaryOperator("UserName", transfer(i).ReceivedBy.UserName))
                newtransfer.ReceivedDate = transfer(i).ReceivedDate
                newtransfer.TransferComplete = transfer(i).TransferComplete
                newtransfer.TransferDate = transfer(i).TransferDate
                newtransfer.TransferFrom = uow.FindObject(Of Warehouse)(New BinaryOperator("StoreHouseName", transfer(i).TransferFrom.StoreHouseName))
                newtransfer.TransferredBy = uow.FindObject(Of Employee)(New BinaryOperator("UserName", transfer(i).TransferredBy.UserName))
                ' The target copy starts unsynced regardless of the local value.
                newtransfer.TransferSynced = False
                newtransfer.TransferTo = uow.FindObject(Of Warehouse)(New BinaryOperator("StoreHouseName", transfer(i).TransferTo.StoreHouseName))

                For Each item In transfer(i).ProductsTransferred
                    Dim invDetail = New TransferredProducts(uow)
                    ' Products are matched by ProdID among committed target rows; an unknown ID
                    ' leaves ProductName as Nothing.
                    invDetail.ProductName = uow.FindObject(Of Products)(New BinaryOperator("ProdID", item.ProductName.ProdID))
                    invDetail.Quantity = item.Quantity
                    newtransfer.ProductsTransferred.Add(invDetail)
                Next

                newtransfer.Save()
            Catch ex As Exception
                result = "Error occured :" & transfer(i).ChallanID & " Error:" & ex.Message
                Return result
            End Try

        Next
        Try
            uow.CommitChanges()
            For Each oldtransfer In transfer
                oldtransfer.TransferSynced = True
                oldtransfer.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            Dim x = uow.GetObjectsToSave
            uow.RollbackTransaction()
            result = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Clones unsynced product returns. Unlike invoices and memos, no employee or other reference
    ''' is re-resolved on the target after cloning.
    ''' </summary>
    Public Function SyncProductReturn(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(ProductReturn))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of ProductReturn)(New BinaryOperator("ProductReturnSynced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim cachedobject = myObjSpace.GetObject(Of ProductReturn)(items(i))

            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.ProductReturnSynced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Works like SyncMemo for advance bookings flagged BookingSynced = False, including the
    ''' employee lookup by UserName.
    ''' </summary>
    Public Function SyncBooking(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(AdvanceBooking))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of AdvanceBooking)(New BinaryOperator("BookingSynced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim cachedobject = myObjSpace.GetObject(Of AdvanceBooking)(items(i))

            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo._employee = uow.FindObject(Of Employee)(New BinaryOperator("UserName", items(i).Employee.UserName))
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.BookingSynced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Clones unsynced returns to dealer with no reference re-resolved, then follows the shared
    ''' commit order.
    ''' </summary>
    Public Function SyncReturnToDealer(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(ReturntoDealer))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of ReturntoDealer)(New BinaryOperator("ReturnToDealerSynced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim cachedobject = myObjSpace.GetObject(Of ReturntoDealer)(items(i))

            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.ReturnToDealerSynced = True
                oldmemo.Save()

            Next


            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Transactions, ledger transfers, cash handovers and expenses all use a flag named Synced and
    ''' the same clone-then-commit sequence.
    ''' </summary>
    Public Function SyncTransaction(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(Transaction))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of Transaction)(New BinaryOperator("Synced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.Synced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Handles ledger transfers flagged Synced = False, cloned without any lookups.
    ''' </summary>
    Public Function SyncLedgerTransfer(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(AccountLedgerTransfer))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of AccountLedgerTransfer)(New BinaryOperator("Synced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.Synced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Handles cash handovers flagged Synced = False, cloned without lookups.
    ''' </summary>
    Public Function SyncCashHandOver(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(CashHandOver))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of CashHandOver)(New BinaryOperator("Synced", False))
        ' MsgBox is modal, so the worker thread waits here until the count box is closed before
        ' copying starts.
        MsgBox(items.Count)
        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.Synced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Copies PettyCash rows with Synced = False; DoWork reports this step under the Expense code
    ''' 8.
    ''' </summary>
    Public Function SyncExpense(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(PettyCash))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of PettyCash)(New BinaryOperator("Synced", False))

        Dim cloninghelper As New CloneHelper(uow)
        For i = 0 To items.Count - 1
            Dim newmemo = cloninghelper.Clone(items(i), True)
            newmemo.Save()
        Next
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.Synced = True
                oldmemo.Save()

            Next

            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            MsgBox(ex.Message)
            uow.RollbackTransaction()
            result = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds referral withdrawals by hand, and each copy is created already marked Synced. Its
    ''' referral is matched by ReferralName with InTransaction. When none exists, a new Referral is
    ''' built from the local one's fields, so two withdrawals of one new referral share a single new
    ''' Referral.
    ''' </summary>
    Public Function SyncReferralPayment(ByVal serverstring As String) As String
        Dim objspace = Application.CreateObjectSpace
        Dim result As String
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(ReferralWithdraw))

        Dim myProvider As XPObjectSpaceProvider = New XPObjectSpaceProvider(serverstring, Nothing)

        Dim myObjSpace As IObjectSpace = myProvider.CreateObjectSpace
        Dim uow = New UnitOfWork(DirectCast(myObjSpace, XPObjectSpace).Session.DataLayer)

        Dim items = objspace.GetObjects(Of ReferralWithdraw)(New BinaryOperator("Synced", False))

        For i = 0 To items.Count - 1
            Dim withdrawal = New ReferralWithdraw(uow)
            withdrawal.Amount = items(i).Amount
            withdrawal.Synced = True
            withdrawal.WithdrawalDate = items(i).WithdrawalDate
            ' A withdrawal with no Referral throws here outside the Try, so the caller receives
            ' that exception instead of a result string.
            Dim rf = uow.FindObject(Of Referral)(PersistentCriteriaEvaluationBehavior.InTransaction, New BinaryOperator("ReferralName", items(i).Referral.ReferralName))
            If rf IsNot Nothing Then
                withdrawal.Referral = rf
            Else
                Dim newrf As New Referral(uow)
                newrf.ReferralID = items(i).Referral.ReferralID
                newrf.ReferralName = items(i).Referral.ReferralName
                newrf.Address = items(i).Referral.Address
                newrf.MobileNumber = items(i).Referral.MobileNumber
                newrf.CommissionType = items(i).Referral.CommissionType
                newrf.CommissionValue = items(i).Referral.CommissionValue
                withdrawal.Referral = newrf
            End If
        Next

        ' Once the target commit succeeds, the local rows are flagged and committed. On failure,
        ' the unit of work is rolled back and only the message is returned.
        Try
            uow.CommitChanges()
            For Each oldmemo In items
                oldmemo.Synced = True
                oldmemo.Save()

            Next
            objspace.CommitChanges()
            result = "Success"
        Catch ex As Exception
            uow.RollbackTransaction()
            result = ex.Message
        End Try


        Return result

    End Function

End Class
