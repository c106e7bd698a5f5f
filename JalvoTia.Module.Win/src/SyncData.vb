' Copies business records between the local database and a remote server, one action per record
' type. The remote connection string comes from ProgramSettings.ServerString. Each handler builds
' a standalone XPObjectSpaceProvider for the server and works through a fresh UnitOfWork on its
' data layer. SyncProducts pulls unsynced products from the server and inserts or updates them
' locally by ProdID. The other handlers push local records not yet flagged as synced: each record
' and its lines are rebuilt in the server session, and referenced customers, dealers, employees,
' warehouses and products are matched by a natural key such as MobileNumber, UserName,
' StoreHouseName or ProdID. The server session is committed first, and the local originals are
' flagged and committed only after that commit succeeds, so a failed push leaves them unflagged
' for the next run.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports System
Imports System.ComponentModel
Imports System.Linq

Partial Public Class SyncData
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        'Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim user As ISecurityUserWithRoles = CType(SecuritySystem.CurrentUser, ISecurityUserWithRoles)
        ' Perform various tasks depending on the target View.
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' Runs the pull direction. The server is only read through session, and the local database is
    ''' written through mySession, a separate unit of work on the view's data layer. Changes
    ''' therefore reach the view only after the commit and the Refresh at the end.
    ''' </summary>
    Private Sub SyncProducts_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncProducts.Execute
        Dim objSpace As IObjectSpace = Me.View.ObjectSpace
        ' ProgramSettings is read from the local database, and its ServerString is the connection
        ' string for the remote side. If no settings object is found, settings is Nothing and the
        ' provider line below throws.
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        ' XPO type info is initialized and the entity type is registered with XAF's types info
        ' before the provider is built, so the standalone provider can map that type. The same
        ' pair of calls opens every handler below.
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.Products))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        ' Only the data layer of objSpace1 is used. A separate UnitOfWork over it does the server
        ' reads here and, in the push handlers, collects all server writes until CommitChanges.
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)
        Dim p As Products
        Dim clsProd As XPClassInfo
        clsProd = session.GetClassInfo(GetType(Products))

        ' The arguments after the criteria mean: no sorting, 0 for no row limit, deleted rows
        ' excluded, and True to force a fresh load from the server. The result is used late-bound,
        ' so its items' members are resolved at run time and names such as barcodeid, category and
        ' vat match regardless of case.
        Dim collection = session.GetObjects(clsProd, New BinaryOperator("ProductSynced", False), Nothing, 0, False, True)

        ' prodList is a snapshot of every local product, taken once before the loop. Its only job
        ' is to decide between the insert branch and the update branch.
        Dim prodList As New List(Of JalvoTia.Module.Products)
        Dim plist As IList(Of JalvoTia.Module.Products) = objSpace.GetObjects(Of JalvoTia.Module.Products)()
        For Each pitem As JalvoTia.Module.Products In plist
            prodList.Add(pitem)
        Next
        ' All inserts and updates below are held in mySession and go out together in the single
        ' CommitChanges after the loop.
        Dim mySession = New UnitOfWork(CType(objSpace, XPObjectSpace).Session.DataLayer)
        For i As Integer = 0 To collection.Count - 1
            ' Example: a server product with ProdID P7 takes the insert branch when no local
            ' product has ProdID P7, and the update branch when one does. With an empty local list
            ' the Exists call is skipped and every server product is inserted.
            If prodList.Count = 0 OrElse prodList.Exists(Function(x) x.ProdID = collection(i).ProdID) = False Then
                p = New Products(mySession)
                p.Name = collection(i).Name
                p.ProdID = collection(i).ProdID
                p.BarCodeID = collection(i).barcodeid
                If collection(i).category IsNot Nothing Then
                    ' InTransaction also searches objects created in mySession but not yet
                    ' committed. When two new products share a category name not yet stored, the
                    ' second reuses the Category created for the first instead of adding a
                    ' duplicate.
                    Dim cat As Category = mySession.FindObject(Of Category)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("CategoryName=?", collection(i).Category.CategoryName))
                    If cat IsNot Nothing Then
                        p.Category = cat
                    Else
                        Dim newcat As New Category(mySession)
                        newcat.CategoryName = collection(i).Category.CategoryName
                        p.Category = newcat
                    End If
                End If
                p.SellRate = collection(i).SellRate
                p.Discount = collection(i).Discount
                p.LPR = collection(i).LPR
                p.PrimaryStock = collection(i).PrimaryStock
                p.WarningLevel = collection(i).WarningLevel
                ' The server's ItemType value is cast to the local ProdType enum, so both sides
                ' must use the same underlying numbers for each member.
                p.ItemType = CType(collection(i).ItemType, JalvoTia.Module.Products.ProdType)
                p.VAT = collection(i).vat
                ' Only the local copy is flagged, and nothing is written back to the server. The
                ' server row keeps ProductSynced False, so it is pulled again on the next run and
                ' then takes the update branch.
                p.ProductSynced = True
            Else
                ' The snapshot showed this ProdID existing locally, so the lookup normally finds
                ' it. InTransaction lets it see the row as currently held in mySession.
                p = mySession.FindObject(Of Products)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ProdID=?", collection(i).ProdID))
                p.Name = collection(i).Name
                p.BarCodeID = collection(i).barcodeid
                If collection(i).category IsNot Nothing Then
                    Dim cat As Category = mySession.FindObject(Of Category)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("CategoryName=?", collection(i).Category.CategoryName))
                    If cat IsNot Nothing Then
                        p.Category = cat
                    Else
                        cat = New Category(mySession)
                        cat.CategoryName = collection(i).Category.CategoryName
                        p.Category = cat
                    End If
                End If
                p.SellRate = collection(i).SellRate
                p.Discount = collection(i).Discount
                p.LPR = collection(i).LPR
                p.PrimaryStock = collection(i).PrimaryStock
                p.WarningLevel = collection(i).WarningLevel
                p.ItemType = CType(collection(i).ItemType, JalvoTia.Module.Products.ProdType)
                p.VAT = collection(i).VAT
                p.ProductSynced = True
            End If
            ' Save only marks p within mySession. Nothing reaches the database until CommitChanges
            ' after the loop.
            p.Save()
        Next
        mySession.CommitChanges()
        ' Refresh reloads the view so it shows the rows committed through mySession, which the
        ' view's own object space did not track.
        Me.View.Refresh()
        Application.ShowViewStrategy.ShowMessage("All products has been synced.", InformationType.Success, 4000, InformationPosition.Top)
    End Sub
    ''' <summary>
    ''' Pushes local purchase memos whose MemoSynced is False and PurchaseMemoStatus is 2 to the
    ''' server, rebuilding each memo with its BuyRecords in session. The copy loop is outside the
    ''' Try, so an exception there leaves the handler with nothing committed and nothing flagged.
    ''' </summary>
    Private Sub SyncMemo_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncMemo.Execute
        Dim objSpace As IObjectSpace = Me.View.ObjectSpace
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.PurchaseMemo))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)

        Dim pmList As IList(Of JalvoTia.Module.PurchaseMemo) = objSpace.GetObjects(Of JalvoTia.Module.PurchaseMemo)(CriteriaOperator.Parse("MemoSynced=False AND PurchaseMemoStatus=2"))
        ' MsgBox is modal, so the copy starts only after the user closes it.
        MsgBox("Starting to sync " & pmList.Count & " memo(s).")
        For i As Integer = 0 To pmList.Count - 1
            Dim newPm As New PurchaseMemo(session)
            ' The dealer is matched by MobileNumber with InTransaction, so a dealer created for an
            ' earlier memo in the same run is reused. Each memo must have a Dealer, or reading its
            ' MobileNumber throws.
            Dim newDealer As Dealer = session.FindObject(Of Dealer)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("MobileNumber=?", pmList(i).Dealer.MobileNumber))
            If newDealer IsNot Nothing Then
                newPm.Dealer = newDealer
            Else
                newDealer = New Dealer(session)
                newDealer.DealerName = pmList(i).Dealer.DealerName
                newDealer.Address = pmList(i).Dealer.Address
                newDealer.DealerID = pmList(i).Dealer.DealerID
                newDealer.InitialCredit = pmList(i).Dealer.InitialCredit
                newDealer.InitialDebit = pmList(i).Dealer.InitialDebit
                newDealer.MobileNumber = pmList(i).Dealer.MobileNumber
                newPm.Dealer = newDealer

            End If
            newPm.Deposit = pmList(i).Deposit
            newPm.Discount = pmList(i).Discount
            ' The employee, product and warehouse lookups omit InTransaction, so they match only
            ' rows already stored on the server and are never created here. An unmatched name
            ' leaves the reference Nothing. The employee is assigned through the _employee field,
            ' so any logic in the Employee property setter does not run.
            newPm._employee = session.FindObject(Of Employee)(CriteriaOperator.Parse("UserName=?", pmList(i).Employee.UserName))
            newPm.MemoID = pmList(i).MemoID
            newPm.Notes = pmList(i).Notes
            newPm.PurchaseDate = pmList(i).PurchaseDate
            ' Each BuyRecord is copied into a new object in session and added to the new memo's
            ' collection. The local originals stay attached to the local memo.
            For Each br As BuyRecords In pmList(i).BuyRecords
                Dim newBr As New BuyRecords(session)
                newBr.Discount = br.Discount
                newBr.Quantity = br.Quantity
                newBr.Products = session.FindObject(Of Products)(CriteriaOperator.Parse("ProdID=?", br.Products.ProdID))
                newBr.BuyDate = br.BuyDate
                newBr.Rate = br.Rate
                newPm.BuyRecords.Add(newBr)
            Next
            ' The warehouse is also set through its backing field, with the server row matched by
            ' StoreHouseName.
            newPm._wareHouseName = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", pmList(i).WareHouseName.StoreHouseName))

            newPm.Save()
        Next
        Try
            session.CommitChanges()
            ' pmList was fetched before the copy, so exactly the memos that were copied are the
            ' ones flagged here.
            For Each pm As PurchaseMemo In pmList
                pm.MemoSynced = True
                pm.Save()
            Next
            objSpace.CommitChanges()
            Me.View.Refresh()
            Application.ShowViewStrategy.ShowMessage("All Memos has been synced.", InformationType.Success, 4000, InformationPosition.Bottom)
        Catch ex As Exception
            Dim changes As ICollection = session.GetObjectsToSave()
            MsgBox(ex.Message)
            ' RollbackTransaction discards whatever is still pending in session before the error
            ' is shown.
            session.RollbackTransaction()
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try

    End Sub
    ''' <summary>
    ''' Pushes local store transfers whose TransferSynced is False to the server, together with
    ''' their TransferredProducts lines.
    ''' </summary>
    Private Sub SyncStoreTransfer_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncStoreTransfer.Execute
        Dim objSpace As IObjectSpace = Me.View.ObjectSpace
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.StoreTransfer))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)

        Dim trnList As IList(Of JalvoTia.Module.StoreTransfer) = objSpace.GetObjects(Of JalvoTia.Module.StoreTransfer)(CriteriaOperator.Parse("TransferSynced=False"))
        MsgBox("Starting to sync " & trnList.Count & " transfer record(s).")
        For i As Integer = 0 To trnList.Count - 1
            ' Each transfer has its own Try. A failing record is reported and the sync stops
            ' before the commit, so no half-built copy reaches the server and no record is flagged.
            Try
                Dim newTrn As New StoreTransfer(session)
                ' Employees and warehouses are looked up on the server by UserName and
                ' StoreHouseName and are never created. A local transfer with no ReceivedBy,
                ' TransferFrom, TransferredBy or TransferTo throws into the Catch below.
                newTrn.ReceivedBy = session.FindObject(Of Employee)(CriteriaOperator.Parse("UserName=?", trnList(i).ReceivedBy.UserName))
                newTrn.ReceivedDate = trnList(i).ReceivedDate
                newTrn.TransferComplete = trnList(i).TransferComplete
                newTrn.TransferDate = trnList(i).TransferDate
                newTrn.TransferFrom = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", trnList(i).TransferFrom.StoreHouseName))
                newTrn.TransferredBy = session.FindObject(Of Employee)(CriteriaOperator.Parse("UserName=?", trnList(i).TransferredBy.UserName))
                ' The server copy is stored with TransferSynced False. Only the local original
                ' gets the flag, after the commit.
                newTrn.TransferSynced = False
                newTrn.TransferTo = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", trnList(i).TransferTo.StoreHouseName))


                For Each pTr As TransferredProducts In trnList(i).ProductsTransferred
                    Dim newTrp As New TransferredProducts(session)
                    ' ProductName holds a Products reference, which is matched on the server by
                    ' ProdID.
                    newTrp.ProductName = session.FindObject(Of Products)(CriteriaOperator.Parse("ProdID=?", pTr.ProductName.ProdID))
                    newTrp.Quantity = pTr.Quantity


                    newTrn.ProductsTransferred.Add(newTrp)
                Next

                newTrn.Save()
            Catch ex As Exception
                ' ChallanID identifies the failing transfer in the message. Objects already built
                ' for earlier transfers are left uncommitted in session.
                MsgBox("Error occured :" & trnList(i).ChallanID & " Error:" & ex.Message)
                Exit Sub
            End Try

        Next
        MsgBox("Committing changes...")
        Try
            session.CommitChanges()
            ' Every record in trnList was copied, since a failing one ends the sync above.
            For Each trn As StoreTransfer In trnList
                trn.TransferSynced = True
                trn.Save()
            Next
            objSpace.CommitChanges()
            Me.View.Refresh()
            Application.ShowViewStrategy.ShowMessage("All Transfer record has been synced.", InformationType.Success, 4000, InformationPosition.Bottom)
        Catch ex As Exception
            Dim changes As ICollection = session.GetObjectsToSave()
            ' Shows how many objects are still pending in session before they are discarded.
            MsgBox(changes.Count)
            session.RollbackTransaction()
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try
    End Sub
    ''' <summary>
    ''' Pushes local product returns whose ProductReturnSynced is False to the server, each with its
    ''' ProductReturnLines. The copy loop is outside the Try, so an exception there, such as a
    ''' return with no Customer, leaves before anything is committed or flagged.
    ''' </summary>
    Private Sub SyncProductReturn_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncProductReturn.Execute
        Dim objSpace As IObjectSpace = Me.View.ObjectSpace
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.ProductReturn))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)

        Dim prList As IList(Of JalvoTia.Module.ProductReturn) = objSpace.GetObjects(Of JalvoTia.Module.ProductReturn)(New BinaryOperator("ProductReturnSynced", False))
        MsgBox("Starting to sync " & prList.Count & " record(s).")
        For i As Integer = 0 To prList.Count - 1

            Dim newProd As New ProductReturn(session)
            ' The customer is matched by MobileNumber with InTransaction, so a customer created
            ' for an earlier return in this run is reused.
            Dim newCustomer As Customer = session.FindObject(Of Customer)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("MobileNumber=?", prList(i).Customer.MobileNumber))
            If newCustomer IsNot Nothing Then
                newProd.Customer = newCustomer
            Else
                newCustomer = New Customer(session)
                newCustomer.BuyerName = prList(i).Customer.BuyerName
                newCustomer.Address = prList(i).Customer.Address
                newCustomer.MobileNumber = prList(i).Customer.MobileNumber
                newCustomer.InitialDeposit = prList(i).Customer.InitialDeposit
                newCustomer.InitialDue = prList(i).Customer.InitialDue
                newProd.Customer = newCustomer

            End If
            newProd.Deposit = prList(i).Deposit
            newProd.MemoID = prList(i).MemoID
            newProd.Notes = prList(i).Notes
            newProd.ReturnDate = prList(i).ReturnDate
            ' Unlike the memo and booking handlers, the warehouse here is assigned through the
            ' WareHouseName property rather than a field.
            newProd.WareHouseName = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", prList(i).WareHouseName.StoreHouseName))
            For Each prln As ProductReturnLines In prList(i).ProductReturnLines
                Dim newPrtLine As New ProductReturnLines(session)
                newPrtLine.Quantity = prln.Quantity
                newPrtLine.Products = session.FindObject(Of Products)(CriteriaOperator.Parse("ProdID=?", prln.Products.ProdID))
                newPrtLine.Rate = prln.Rate
                newPrtLine.Discount = prln.Discount

                newProd.ProductReturnLines.Add(newPrtLine)
            Next

            newProd.Save()
        Next
        MsgBox("Committing changes...")
        Try
            session.CommitChanges()
            For Each pr As ProductReturn In prList
                pr.ProductReturnSynced = True
                pr.Save()
            Next
            objSpace.CommitChanges()
            Me.View.Refresh()
            Application.ShowViewStrategy.ShowMessage("All records has been synced.", InformationType.Success, 4000, InformationPosition.Bottom)
        Catch ex As Exception
            Dim changes As ICollection = session.GetObjectsToSave()
            MsgBox(ex.Message)
            session.RollbackTransaction()
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try
    End Sub
    ''' <summary>
    ''' Pushes local advance bookings whose BookingSynced is False to the server, together with
    ''' their AdvanceBookingLines. It follows the same copy, commit and flag order as
    ''' SyncProductReturn.
    ''' </summary>
    Private Sub SyncBooking_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncBooking.Execute
        Dim objSpace As IObjectSpace = Me.View.ObjectSpace
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.AdvanceBooking))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)

        Dim Invlist As IList(Of JalvoTia.Module.AdvanceBooking) = objSpace.GetObjects(Of JalvoTia.Module.AdvanceBooking)(New BinaryOperator("BookingSynced", False))
        MsgBox("Starting to sync " & Invlist.Count & " Advance Booking(s).")
        For i As Integer = 0 To Invlist.Count - 1

            Dim newInv As New AdvanceBooking(session)
            newInv.ChequeDetails = Invlist(i).ChequeDetails
            Dim newCustomer As Customer = session.FindObject(Of Customer)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("MobileNumber=?", Invlist(i).Customer.MobileNumber))
            If newCustomer IsNot Nothing Then
                newInv.Customer = newCustomer
            Else
                newCustomer = New Customer(session)
                newCustomer.BuyerName = Invlist(i).Customer.BuyerName
                newCustomer.Address = Invlist(i).Customer.Address
                newCustomer.MobileNumber = Invlist(i).Customer.MobileNumber
                newCustomer.InitialDeposit = Invlist(i).Customer.InitialDeposit
                newCustomer.InitialDue = Invlist(i).Customer.InitialDue
                newInv.Customer = newCustomer
            End If
            newInv.Deposit = Invlist(i).Deposit
            newInv.TrNum = Invlist(i).TrNum
            ' The store and employee are set through their backing fields, so any logic in the
            ' StoreName and Employee property setters is bypassed.
            newInv._storeName = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", Invlist(i).StoreName.StoreHouseName))
            newInv._employee = session.FindObject(Of Employee)(CriteriaOperator.Parse("UserName=?", Invlist(i).Employee.UserName))
            newInv.MemoID = Invlist(i).MemoID
            newInv.BookingDelivered = Invlist(i).BookingDelivered
            newInv.PayMethod = Invlist(i).PayMethod
            newInv.BookingDate = Invlist(i).BookingDate
            newInv.BookingEndDate = Invlist(i).BookingEndDate

            For Each invLn As AdvanceBookingLines In Invlist(i).AdvanceBookingLines
                Dim newInvLine As New AdvanceBookingLines(session)
                newInvLine.Quantity = invLn.Quantity
                newInvLine.Products = session.FindObject(Of Products)(CriteriaOperator.Parse("ProdID=?", invLn.Products.ProdID))
                newInvLine.Rate = invLn.Rate
                newInvLine.Discount = invLn.Discount
                newInv.AdvanceBookingLines.Add(newInvLine)
            Next

            newInv.Save()
        Next
        MsgBox("Committing changes...")
        Try
            session.CommitChanges()
            For Each inv As AdvanceBooking In Invlist
                inv.BookingSynced = True
                inv.Save()
            Next
            objSpace.CommitChanges()
            Me.View.Refresh()
            Application.ShowViewStrategy.ShowMessage("All Invoices has been synced.", InformationType.Success, 4000, InformationPosition.Bottom)
        Catch ex As Exception
            Dim changes As ICollection = session.GetObjectsToSave()
            ' Shows the count of objects still pending in session, not the exception text, which
            ' appears in the message that follows.
            MsgBox(changes.Count)
            session.RollbackTransaction()
            Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Top)
        End Try
    End Sub
    ''' <summary>
    ''' Pushes local sell invoices whose InvoiceSynced is False to the server, along with their sell
    ''' records and referrals. It works on a new object space from Application rather than the
    ''' view's, so the flags are committed apart from any unsaved edits in the current view, and the
    ''' view is not refreshed afterwards.
    ''' </summary>
    Private Sub SyncInvoiceData_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles SyncInvoiceData.Execute
        Dim objSpace As IObjectSpace = Application.CreateObjectSpace
        Dim settings As ProgramSettings = objSpace.FindObject(Of ProgramSettings)(CriteriaOperator.Parse(""))
        XpoTypesInfoHelper.GetXpoTypeInfoSource()
        XafTypesInfo.Instance.RegisterEntity(GetType(JalvoTia.Module.SellInvoice))
        Dim objectSpaceProvider As New XPObjectSpaceProvider(settings.ServerString, Nothing)
        Dim objSpace1 As IObjectSpace = objectSpaceProvider.CreateObjectSpace()
        Dim session As New UnitOfWork(CType(objSpace1, XPObjectSpace).Session.DataLayer)

        Dim Invlist As IList(Of JalvoTia.Module.SellInvoice) = objSpace.GetObjects(Of JalvoTia.Module.SellInvoice)(New BinaryOperator("InvoiceSynced", False))

        ' One Try covers the whole copy loop. The first exception stops copying and the sync, so
        ' nothing is committed below and every invoice stays unsynced for the next run.
        Try


            For i As Integer = 0 To Invlist.Count - 1

                Dim newInv As New SellInvoice(session)
                newInv.ChequeDetails = Invlist(i).ChequeDetails
                ' Example: two unsynced invoices for a mobile number not yet on the server. The
                ' first creates a Customer in session, and the second's InTransaction lookup finds
                ' that object, so one Customer is committed.
                Dim newCustomer As Customer = session.FindObject(Of Customer)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("MobileNumber=?", Invlist(i).Customer.MobileNumber))
                If newCustomer IsNot Nothing Then
                    newInv.Customer = newCustomer
                Else
                    newCustomer = New Customer(session)
                    newCustomer.BuyerName = Invlist(i).Customer.BuyerName
                    newCustomer.Address = Invlist(i).Customer.Address
                    newCustomer.MobileNumber = Invlist(i).Customer.MobileNumber
                    newCustomer.RegistrationNumber = Invlist(i).Customer.RegistrationNumber
                    newCustomer.InitialDeposit = Invlist(i).Customer.InitialDeposit
                    newCustomer.InitialDue = Invlist(i).Customer.InitialDue
                    newCustomer.DueDepositRef = Invlist(i).Customer.DueDepositRef
                    ' A customer group is resolved only for newly created customers, matched by
                    ' GroupName and created if missing. A customer found on the server keeps its
                    ' existing group.
                    If Invlist(i).Customer.CustomerGroup IsNot Nothing Then
                        Dim newGroup As CustomerGroup = session.FindObject(Of CustomerGroup)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("GroupName=?", Invlist(i).Customer.CustomerGroup.GroupName))
                        If newGroup IsNot Nothing Then
                            newCustomer.CustomerGroup = newGroup
                        Else
                            newGroup = New CustomerGroup(session)
                            newGroup.GroupName = Invlist(i).Customer.CustomerGroup.GroupName
                            newGroup.GroupDescription = Invlist(i).Customer.CustomerGroup.GroupDescription
                            newCustomer.CustomerGroup = newGroup
                        End If
                    End If

                    newInv.Customer = newCustomer

                End If

                For Each srd As SellRecord In Invlist(i).SellRecords
                    Dim newSrd As New SellRecord(session)
                    newSrd.Quantity = srd.Quantity
                    newSrd.Products = session.FindObject(Of Products)(CriteriaOperator.Parse("ProdID=?", srd.Products.ProdID))
                    newSrd.SellDate = srd.SellDate
                    newSrd.SellRate = srd.SellRate
                    newSrd.Discount = srd.Discount
                    ' The null-conditional gives Nothing as the parameter when a sell record has
                    ' no MeasurementUnit, instead of throwing.
                    newSrd.MeasurementUnit = session.FindObject(Of MeasurementUnit)(CriteriaOperator.Parse("MeasurementUnitName=?", srd.MeasurementUnit?.MeasurementUnitName))
                    newSrd.VAT = srd.VAT

                    newInv.SellRecords.Add(newSrd)
                Next

                newInv.Discount = Invlist(i).Discount
                ' Employee and warehouse are set through their backing fields and matched only
                ' against rows already stored on the server.
                newInv._employee = session.FindObject(Of Employee)(CriteriaOperator.Parse("UserName=?", Invlist(i).Employee.UserName))
                newInv.MemoID = Invlist(i).MemoID
                newInv.Notes = Invlist(i).Notes
                newInv.SellDate = Invlist(i).SellDate
                newInv._warehouse = session.FindObject(Of Warehouse)(CriteriaOperator.Parse("StoreHouseName=?", Invlist(i).Warehouse.StoreHouseName))
                newInv.Deposit = Invlist(i).Deposit

                ' Each referral is matched by ReferralName with InTransaction and created if
                ' missing. In both cases it is added to the new invoice, so a referral shared by
                ' several invoices in one run is created once.
                For ici As Integer = 0 To Invlist(i).Referrals.Count - 1
                    Dim newRef As Referral = session.FindObject(Of Referral)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ReferralName=?", Invlist(i).Referrals(ici).ReferralName))
                    If newRef IsNot Nothing Then
                        newInv.Referrals.Add(newRef)
                    Else
                        newRef = New Referral(session)
                        newRef.ReferralID = Invlist(i).Referrals(ici).ReferralID
                        newRef.ReferralName = Invlist(i).Referrals(ici).ReferralName
                        newRef.Address = Invlist(i).Referrals(ici).Address
                        newRef.MobileNumber = Invlist(i).Referrals(ici).MobileNumber
                        newRef.CommissionType = Invlist(i).Referrals(ici).CommissionType
                        newRef.CommissionValue = Invlist(i).Referrals(ici).CommissionValue
                        newInv.Referrals.Add(newRef)
                    End If
                Next


                newInv.Save()

            Next
        Catch ex As Exception
            ' The message shows the MemoID of the first invoice in the list. The objects built so
            ' far stay uncommitted in session.
            MsgBox(Invlist(0).MemoID)
            Exit Sub
        End Try


        Try
            session.CommitChanges()
            ' Invlist holds exactly the invoices copied above, since any failure during copying
            ' returned before this point.
            For Each inv As SellInvoice In Invlist
                inv.InvoiceSynced = True
                inv.Save()
            Next
            objSpace.CommitChanges()
            MsgBox("success")
        Catch ex As Exception
            Dim changes As ICollection = session.GetObjectsToSave()

            MsgBox(ex.Message)
            ' RollbackTransaction discards what is still pending in session. Unlike the other
            ' handlers, no status message is shown here beyond the MsgBox.
            session.RollbackTransaction()
        End Try
    End Sub

End Class
