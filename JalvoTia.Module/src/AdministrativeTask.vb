Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

''' <summary>
''' Window controller for the main window. It adds the AdminTask single-choice action to the Tools
''' category, and the action only appears on dashboard views.
''' </summary>
Public Class AdministrativeTask
    Inherits WindowController
    ''' <summary>
    ''' The parameterless constructor builds everything through InitializeComponent: the sixteen
    ''' choice items, the AdminTask action that holds them, its registration in Actions and the
    ''' limit to the main window. Every instance therefore carries the full menu before it is
    ''' activated.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Both constructors end in the same state. This one also places the controller in a designer
    ''' container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' Me.New() runs first, so InitializeComponent has built the action before the controller
        ' joins the container. The container then disposes the controller together with its other
        ' components.
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components holds what InitializeComponent created with it, including AdminTask, which
        ' was constructed with Me.components. It is released only on an explicit dispose, where
        ' disposing is True, and never from a finalizer call.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not components existed, so the controller's own cleanup
        ' always happens.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim FixCustomerBalance As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixProductStock As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkAllInvoiceSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixTransaction As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixStartingBalance As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkMemoSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkReturnSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkExpenseSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkProductSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkTransactionSynced As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim MarkPurchaseMemoCompleted As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixAPR As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim ApplyProfitToSales As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixDiscountAmount As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixWastageRecord As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Dim FixReturnDate As DevExpress.ExpressApp.Actions.ChoiceActionItem = New DevExpress.ExpressApp.Actions.ChoiceActionItem()
        Me.AdminTask = New DevExpress.ExpressApp.Actions.SingleChoiceAction(Me.components)
        '
        'AdminTask
        '
        Me.AdminTask.Caption = "AdminTask"
        Me.AdminTask.Category = "Tools"
        Me.AdminTask.ConfirmationMessage = Nothing
        Me.AdminTask.Id = "AdminTask"
        FixCustomerBalance.Caption = "Fix Customer Balance"
        FixCustomerBalance.Id = "FixCustomerBalance"
        FixCustomerBalance.ImageName = Nothing
        FixCustomerBalance.Shortcut = Nothing
        FixCustomerBalance.ToolTip = Nothing
        FixProductStock.BeginGroup = True
        FixProductStock.Caption = "Fix Product Stock"
        FixProductStock.Id = "FixProductStock"
        FixProductStock.ImageName = Nothing
        FixProductStock.Shortcut = Nothing
        FixProductStock.ToolTip = Nothing
        MarkAllInvoiceSynced.Caption = "Mark Invoice Synced"
        MarkAllInvoiceSynced.Id = "MarkAllInvoiceSynced"
        MarkAllInvoiceSynced.ImageName = Nothing
        MarkAllInvoiceSynced.Shortcut = Nothing
        MarkAllInvoiceSynced.ToolTip = Nothing
        FixTransaction.Caption = "Fix Transaction"
        FixTransaction.Id = "FixTransaction"
        FixTransaction.ImageName = Nothing
        FixTransaction.Shortcut = Nothing
        FixTransaction.ToolTip = Nothing
        FixStartingBalance.Caption = "Fix Starting Balance"
        FixStartingBalance.Id = "FixStartingBalance"
        FixStartingBalance.ImageName = Nothing
        FixStartingBalance.Shortcut = Nothing
        FixStartingBalance.ToolTip = Nothing
        MarkMemoSynced.Caption = "Mark Purchase Memo Synced"
        MarkMemoSynced.Id = "MarkMemoSynced"
        MarkMemoSynced.ImageName = Nothing
        MarkMemoSynced.Shortcut = Nothing
        MarkMemoSynced.ToolTip = Nothing
        MarkReturnSynced.Caption = "Mark Product Return Synced"
        MarkReturnSynced.Id = "MarkReturnSynced"
        MarkReturnSynced.ImageName = Nothing
        MarkReturnSynced.Shortcut = Nothing
        MarkReturnSynced.ToolTip = Nothing
        MarkExpenseSynced.Caption = "Mark Expense Synced"
        MarkExpenseSynced.Id = "MarkExpenseSynced"
        MarkExpenseSynced.ImageName = Nothing
        MarkExpenseSynced.Shortcut = Nothing
        MarkExpenseSynced.ToolTip = Nothing
        MarkProductSynced.Caption = "Mark Product Synced"
        MarkProductSynced.Id = "MarkProductSynced"
        MarkProductSynced.ImageName = Nothing
        MarkProductSynced.Shortcut = Nothing
        MarkProductSynced.ToolTip = Nothing
        MarkTransactionSynced.Caption = "Mark Transaction Synced"
        MarkTransactionSynced.Id = "MarkTransactionSynced"
        MarkTransactionSynced.ImageName = Nothing
        MarkTransactionSynced.Shortcut = Nothing
        MarkTransactionSynced.ToolTip = Nothing
        MarkPurchaseMemoCompleted.Caption = "Mark Purchase Memo Completed"
        MarkPurchaseMemoCompleted.Id = "MarkPurchaseMemoCompleted"
        MarkPurchaseMemoCompleted.ImageName = Nothing
        MarkPurchaseMemoCompleted.Shortcut = Nothing
        MarkPurchaseMemoCompleted.ToolTip = Nothing
        FixAPR.Caption = "Fix APR"
        FixAPR.Id = "FixAPR"
        FixAPR.ImageName = Nothing
        FixAPR.Shortcut = Nothing
        FixAPR.ToolTip = Nothing
        ApplyProfitToSales.Caption = "Apply Profit To Sales"
        ApplyProfitToSales.Id = "ApplyProfitToSales"
        ApplyProfitToSales.ImageName = Nothing
        ApplyProfitToSales.Shortcut = Nothing
        ApplyProfitToSales.ToolTip = Nothing
        FixDiscountAmount.Caption = "Fix Discount Amount"
        FixDiscountAmount.Id = "FixDiscountAmount"
        FixDiscountAmount.ImageName = Nothing
        FixDiscountAmount.Shortcut = Nothing
        FixDiscountAmount.ToolTip = Nothing
        FixWastageRecord.Caption = "Fix Wastage Record"
        FixWastageRecord.Id = "FixWastageRecord"
        FixWastageRecord.ImageName = Nothing
        FixWastageRecord.Shortcut = Nothing
        FixWastageRecord.ToolTip = Nothing
        FixReturnDate.Caption = "Fix Return Date"
        FixReturnDate.Id = "FixReturnDate"
        FixReturnDate.ImageName = Nothing
        FixReturnDate.Shortcut = Nothing
        FixReturnDate.ToolTip = Nothing
        Me.AdminTask.Items.Add(FixCustomerBalance)
        Me.AdminTask.Items.Add(FixProductStock)
        Me.AdminTask.Items.Add(MarkAllInvoiceSynced)
        Me.AdminTask.Items.Add(FixTransaction)
        Me.AdminTask.Items.Add(FixStartingBalance)
        Me.AdminTask.Items.Add(MarkMemoSynced)
        Me.AdminTask.Items.Add(MarkReturnSynced)
        Me.AdminTask.Items.Add(MarkExpenseSynced)
        Me.AdminTask.Items.Add(MarkProductSynced)
        Me.AdminTask.Items.Add(MarkTransactionSynced)
        Me.AdminTask.Items.Add(MarkPurchaseMemoCompleted)
        Me.AdminTask.Items.Add(FixAPR)
        Me.AdminTask.Items.Add(ApplyProfitToSales)
        Me.AdminTask.Items.Add(FixDiscountAmount)
        Me.AdminTask.Items.Add(FixWastageRecord)
        Me.AdminTask.Items.Add(FixReturnDate)
        Me.AdminTask.ItemType = DevExpress.ExpressApp.Actions.SingleChoiceActionItemType.ItemIsOperation
        Me.AdminTask.ShowItemsOnClick = True
        Me.AdminTask.TargetViewType = DevExpress.ExpressApp.ViewType.DashboardView
        Me.AdminTask.ToolTip = Nothing
        Me.AdminTask.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        '
        'AdministrativeTask
        '
        Me.Actions.Add(Me.AdminTask)
        Me.TargetWindowType = DevExpress.ExpressApp.WindowType.Main

    End Sub

    ''' <summary>
    ''' WithEvents lets AdminTask_Execute attach to the action through its Handles clause.
    ''' </summary>
    Friend WithEvents AdminTask As SingleChoiceAction

    ''' <summary>
    ''' Activation adds nothing beyond the base. Where the action appears is set by
    ''' TargetWindowType, TargetViewType and TypeOfView in InitializeComponent.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    ''' <summary>
    ''' Dispatch is by item Id, so each Case string must match an Id set in InitializeComponent
    ''' exactly. An item with no matching Case does nothing.
    ''' </summary>
    Private Sub AdminTask_Execute(sender As Object, e As SingleChoiceActionExecuteEventArgs) Handles AdminTask.Execute
        ' ItemType is ItemIsOperation, so picking an item raises Execute at once with that item.
        ' All sixteen Ids set in InitializeComponent have a Case below, though in a different
        ' order from the menu. Every Case calls Application.CreateObjectSpace once and reads its
        ' types with no filter, so the work grows with the size of those tables.
        Select Case e.SelectedChoiceActionItem.Id
            Case "FixCustomerBalance"
                ' The Try covers loading, every update and the commit, so a failure at any of
                ' these steps ends in the one Catch below.
                Try
                    ' Each case works in its own object space and loads every row of the target
                    ' type. All changes go out in one CommitChanges at the end, so an exception
                    ' inside the loop leaves nothing saved.
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of Customer) = os.GetObjects(Of Customer)
                    For Each THIS As Customer In All
                        ' Balance and last-transaction date are recalculated for every customer,
                        ' whether or not they changed.
                        THIS.UpdateCustomerBalance(True)
                        ' Both updates get True and run before Save, so whatever they set on the
                        ' customer is included in the save.
                        THIS.UpdateLastTranDate(True)
                        THIS.Save()
                    Next
                    ' If CommitChanges throws, control moves to the Catch and the success message
                    ' is never shown.
                    os.CommitChanges()
                    ' The message stays up for 3000 milliseconds at the bottom of the window, as
                    ' do all messages here.
                    Application.ShowViewStrategy.ShowMessage("Customer balance fixed.", InformationType.Success, 3000, InformationPosition.Bottom)

                Catch ex As Exception
                    ' The error shows only the exception text, without naming the task. The
                    ' changes still pending in os are not committed.
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "FixAPR"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of Products) = os.GetObjects(Of Products)
                    ' The loop variable is declared without As, so its type, Products, is inferred
                    ' from the list. The Mark cases below rely on the same inference.
                    For Each prod In All
                        ' Only items of the Product type get their APR recalculated; every item is
                        ' still saved.
                        If prod.ItemType = Products.ProdType.Product Then
                            ' updateapr gets the same literal arguments for every product. The
                            ' only thing that differs from call to call is the product it runs on.
                            prod.updateapr(True, 0.0, 0D, 0.0, False)
                        End If
                        prod.Save()
                    Next
                    os.CommitChanges()
                    Application.ShowViewStrategy.ShowMessage("APR fixed.", InformationType.Success, 3000, InformationPosition.Bottom)

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "FixProductStock"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of Products) = os.GetObjects(Of Products)
                    For Each THIS As Products In All
                        ' Every product is forced to Active and to the Product type, whatever it
                        ' was before. A later FixAPR run therefore treats all products as
                        ' products.
                        THIS.ItemStatus = Products.ProdStatus.Active
                        THIS.ItemType = Products.ProdType.Product
                        ' ItemStatus and ItemType are assigned before the four Update calls. Any
                        ' of those calls that reads status or type therefore sees the forced
                        ' values, not the old ones.
                        THIS.UpdateReturnToDealer(True)
                        THIS.UpdateTotalIn(True)
                        THIS.UpdateTotalOut(True)
                        THIS.UpdateTotalReturn(True)
                        THIS.Save()
                    Next
                    os.CommitChanges()
                    ' The success message appears only after every product has been updated and
                    ' the single commit has gone through.
                    Application.ShowViewStrategy.ShowMessage("Product Stock fixed.", InformationType.Success, 3000, InformationPosition.Bottom)

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' The Mark cases set the flag on every row without a filter and show a message only
            ' when an error occurs.
            Case "MarkAllInvoiceSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of SellInvoice) = os.GetObjects(Of SellInvoice)
                    For Each selectedObject In All
                        ' The Case matches the Id MarkAllInvoiceSynced, while the menu caption
                        ' reads "Mark Invoice Synced". Changing the Id means changing this Case
                        ' string too.
                        selectedObject.InvoiceSynced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' The purchase-memo item sets MemoSynced. MarkPurchaseMemoCompleted writes a separate
            ' field, PurchaseMemoStatus, on these same PurchaseMemo rows.
            Case "MarkMemoSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of PurchaseMemo) = os.GetObjects(Of PurchaseMemo)
                    For Each selectedObject In All
                        selectedObject.MemoSynced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "MarkReturnSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of ProductReturn) = os.GetObjects(Of ProductReturn)
                    For Each selectedObject In All
                        ' Product returns carry their own flag, ProductReturnSynced.
                        ' FixTransaction reads these same rows to build transactions.
                        selectedObject.ProductReturnSynced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' The Expense item works on PettyCash rows. Their flag is named Synced, as on
            ' Transaction, rather than after the type as on invoices, memos, returns and products.
            Case "MarkExpenseSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of PettyCash) = os.GetObjects(Of PettyCash)
                    For Each selectedObject In All
                        selectedObject.Synced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "MarkProductSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of Products) = os.GetObjects(Of Products)
                    For Each selectedObject In All
                        ' These are the same Products rows that FixAPR and FixProductStock load.
                        ' Setting ProductSynced runs none of their recalculations.
                        selectedObject.ProductSynced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "MarkTransactionSynced"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of Transaction) = os.GetObjects(Of Transaction)
                    For Each selectedObject In All
                        ' This Synced is the flag that FixTransaction sets to True on every
                        ' transaction it creates or rewrites. Running FixTransaction afterwards
                        ' therefore keeps those transactions marked.
                        selectedObject.Synced = True
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' The sections below share one object space and each ends with its own CommitChanges,
            ' so a failure stops at that section: earlier sections stay saved, later sections
            ' never run, and no success message is shown.
            Case "FixTransaction"
                ' os is declared before the first Try so that all six sections can reach it. It
                ' serves the whole case, not one section.
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Try
                    ' Only invoices are read here. Transactions are reached through each invoice's
                    ' Transaction reference and never loaded on their own, so a transaction that
                    ' no invoice points to is left untouched.
                    Dim allSellInvoice As IList(Of SellInvoice) = os.GetObjects(Of SellInvoice)
                    For Each si As SellInvoice In allSellInvoice
                        ' A new transaction is linked from both sides (transaction to invoice and
                        ' invoice to transaction), so the next run finds it and rewrites it rather
                        ' than creating another one.
                        If si.Transaction Is Nothing Then
                            ' The new Transaction is created in os, the same object space that
                            ' loaded the invoice. That lets the two reference each other and be
                            ' committed together.
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            mem.TransactionDate = si.SellDate
                            mem.TransactionType = mem.trtype.Sell
                            ' Customer must be set on every invoice; a missing one throws here and
                            ' aborts the whole invoice section before anything in it is committed.
                            mem.TransactionSummary = "Sell to " & si.Customer.BuyerName & " MemoID " & si.MemoID
                            mem.Customer = si.Customer
                            mem.SellInvoice = si
                            ' Synced is set to True on every transaction this case writes, whether
                            ' it is new or already existed.
                            mem.Synced = True
                            mem.Save()
                            si.Transaction = mem
                            si.Save()
                        Else
                            ' Clearing GCRecord restores a transaction that XPO had marked as
                            ' deferred-deleted, so an invoice that still points at it gets it back
                            ' instead of a duplicate.
                            si.Transaction.SetMemberValue("GCRecord", Nothing)
                            ' Every field of the existing transaction is overwritten from the
                            ' invoice. Hand edits to its date, type, summary or customer are
                            ' replaced on each run.
                            si.Transaction.TransactionDate = si.SellDate
                            si.Transaction.TransactionType = si.Transaction.trtype.Sell
                            ' With BuyerName B1 and MemoID M7, the summary becomes "Sell to B1
                            ' MemoID M7". The new-transaction branch builds the same text.
                            si.Transaction.TransactionSummary = "Sell to " & si.Customer.BuyerName & " MemoID " & si.MemoID
                            si.Transaction.Customer = si.Customer
                            si.Transaction.SellInvoice = si
                            si.Transaction.Synced = True
                            si.Transaction.Save()
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    ' The prefix names the section that failed. That is how the user can tell
                    ' which earlier sections were already committed.
                    Application.ShowViewStrategy.ShowMessage("Invoice To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                Try
                    ' Purchase memos are loaded only after the invoice commit has succeeded, and
                    ' from the same object space.
                    Dim allPurchaseMemo As IList(Of PurchaseMemo) = os.GetObjects(Of PurchaseMemo)
                    For Each pm As PurchaseMemo In allPurchaseMemo
                        If pm.Transaction Is Nothing Then
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            mem.TransactionDate = pm.PurchaseDate
                            mem.TransactionType = mem.trtype.Purchase
                            ' Dealer must be set on every purchase memo, or this section aborts
                            ' and nothing after it runs.
                            mem.TransactionSummary = "Purchase from " & pm.Dealer.DealerName & " MemoID " & pm.MemoID
                            ' Purchases are linked to a Dealer rather than a Customer, which
                            ' matches the "Purchase from" summary.
                            mem.Dealer = pm.Dealer
                            mem.PurchaseMemo = pm
                            mem.Synced = True
                            mem.Save()
                            pm.Transaction = mem
                            pm.Save()
                        Else
                            pm.Transaction.SetMemberValue("GCRecord", Nothing)
                            pm.Transaction.TransactionDate = pm.PurchaseDate
                            pm.Transaction.TransactionType = pm.Transaction.trtype.Purchase
                            ' With DealerName D1 and MemoID 12, the summary reads "Purchase from
                            ' D1 MemoID 12".
                            pm.Transaction.TransactionSummary = "Purchase from " & pm.Dealer.DealerName & " MemoID " & pm.MemoID
                            pm.Transaction.Dealer = pm.Dealer
                            pm.Transaction.PurchaseMemo = pm
                            pm.Transaction.Synced = True
                            pm.Transaction.Save()
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("PurchaseMemo To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                Try
                    Dim allProductReturn As IList(Of ProductReturn) = os.GetObjects(Of ProductReturn)
                    For Each pr As ProductReturn In allProductReturn
                        ' Product returns follow the same pattern as invoices: a missing link
                        ' creates a transaction, and an existing one is restored and rewritten.
                        If pr.Transaction Is Nothing Then
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            mem.TransactionDate = pr.ReturnDate
                            mem.TransactionType = mem.trtype.ProductReturn
                            ' Customer must be set on every product return, or this section aborts
                            ' and the later sections do not run.
                            mem.TransactionSummary = "Return from " & pr.Customer.BuyerName & " MemoID " & pr.MemoID
                            mem.Customer = pr.Customer
                            mem.ProductReturn = pr
                            mem.Synced = True
                            mem.Save()
                            pr.Transaction = mem
                            pr.Save()
                        Else
                            pr.Transaction.SetMemberValue("GCRecord", Nothing)
                            pr.Transaction.TransactionDate = pr.ReturnDate
                            pr.Transaction.TransactionType = pr.Transaction.trtype.ProductReturn
                            ' Product returns are linked to Customer, like invoices and advance
                            ' bookings. Purchases and dealer returns are linked to Dealer.
                            pr.Transaction.TransactionSummary = "Return from " & pr.Customer.BuyerName & " MemoID " & pr.MemoID
                            pr.Transaction.Customer = pr.Customer
                            pr.Transaction.ProductReturn = pr
                            pr.Transaction.Synced = True
                            pr.Transaction.Save()
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("ProductReturn To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                Try
                    Dim allReturntoDealer As IList(Of ReturntoDealer) = os.GetObjects(Of ReturntoDealer)
                    For Each rd As ReturntoDealer In allReturntoDealer
                        ' Dealer returns repeat the purchase pattern: a Dealer link, a ReturnDate
                        ' for the transaction date and a "Return to" summary.
                        If rd.Transaction Is Nothing Then
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            mem.TransactionDate = rd.ReturnDate
                            mem.TransactionType = mem.trtype.ReturnToDealer
                            ' Dealer must be set on every return to a dealer, or this section
                            ' aborts and the later sections do not run.
                            mem.TransactionSummary = "Return to " & rd.Dealer.DealerName & " MemoID " & rd.MemoID
                            mem.Dealer = rd.Dealer
                            mem.ReturnToDealer = rd
                            mem.Synced = True
                            mem.Save()
                            rd.Transaction = mem
                            rd.Save()
                        Else
                            rd.Transaction.SetMemberValue("GCRecord", Nothing)
                            rd.Transaction.TransactionDate = rd.ReturnDate
                            rd.Transaction.TransactionType = rd.Transaction.trtype.ReturnToDealer
                            ' With DealerName D1 and MemoID 5, the summary reads "Return to D1
                            ' MemoID 5".
                            rd.Transaction.TransactionSummary = "Return to " & rd.Dealer.DealerName & " MemoID " & rd.MemoID
                            rd.Transaction.Dealer = rd.Dealer
                            rd.Transaction.ReturnToDealer = rd
                            rd.Transaction.Synced = True
                            rd.Transaction.Save()
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("ReturntoDealer To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                Try
                    ' Advance bookings need a Customer set, or this section aborts and referral
                    ' payments are not processed.
                    Dim allAdvanceBooking As IList(Of AdvanceBooking) = os.GetObjects(Of AdvanceBooking)
                    For Each ab As AdvanceBooking In allAdvanceBooking
                        If ab.Transaction Is Nothing Then
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            ' The booking date becomes the transaction date, both when a
                            ' transaction is created and when one is rewritten.
                            mem.TransactionDate = ab.BookingDate
                            mem.TransactionType = mem.trtype.AdvanceBooking
                            mem.TransactionSummary = "Advance Booking from " & ab.Customer.BuyerName & " MemoID " & ab.MemoID
                            mem.Customer = ab.Customer
                            mem.AdvanceBooking = ab
                            mem.Synced = True
                            mem.Save()
                            ab.Transaction = mem
                            ab.Save()
                        Else
                            ab.Transaction.SetMemberValue("GCRecord", Nothing)
                            ab.Transaction.TransactionDate = ab.BookingDate
                            ab.Transaction.TransactionType = ab.Transaction.trtype.AdvanceBooking
                            ab.Transaction.TransactionSummary = "Advance Booking from " & ab.Customer.BuyerName & " MemoID " & ab.MemoID
                            ab.Transaction.Customer = ab.Customer
                            ab.Transaction.AdvanceBooking = ab
                            ab.Transaction.Synced = True
                            ab.Transaction.Save()
                        End If
                    Next
                    ' This commit saves the advance-booking work before referral withdrawals are
                    ' read, so a referral failure cannot undo it.
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("AdvanceBooking To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                Try
                    Dim allReferralWithdraw As IList(Of ReferralWithdraw) = os.GetObjects(Of ReferralWithdraw)
                    ' The loop variable keeps the name ab from the section above. It is a separate
                    ' variable, scoped to this loop, that holds ReferralWithdraw rows.
                    For Each ab As ReferralWithdraw In allReferralWithdraw
                        If ab.Transaction Is Nothing Then
                            Dim mem As Transaction = os.CreateObject(Of Transaction)
                            mem.TransactionDate = ab.WithdrawalDate
                            mem.TransactionType = mem.trtype.ReferralPayment
                            ' Referral payments carry no Customer or Dealer link, only the
                            ' ReferralWithdraw itself; Referral must be set or this section
                            ' aborts.
                            mem.TransactionSummary = "Referral Payment to " & ab.Referral.ReferralName & " Amount=" & ab.Amount
                            mem.ReferralPayment = ab
                            mem.Synced = True
                            mem.Save()
                            ab.Transaction = mem
                            ab.Save()
                        Else
                            ab.Transaction.SetMemberValue("GCRecord", Nothing)
                            ab.Transaction.TransactionDate = ab.WithdrawalDate
                            ab.Transaction.TransactionType = ab.Transaction.trtype.ReferralPayment
                            ' A referral named R1 with Amount 500 gives "Referral Payment to R1
                            ' Amount=500". The & operator converts the amount to text.
                            ab.Transaction.TransactionSummary = "Referral Payment to " & ab.Referral.ReferralName & " Amount=" & ab.Amount
                            ' The rewrite sets no Customer or Dealer, so any such link already on
                            ' the transaction stays as it was.
                            ab.Transaction.ReferralPayment = ab
                            ab.Transaction.Synced = True
                            ab.Transaction.Save()
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("ReferralPayment To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                    Exit Sub
                End Try
                ' This message is reached only when all six sections have committed.
                Application.ShowViewStrategy.ShowMessage("Transactions Fixed.", InformationType.Success, 3000, InformationPosition.Bottom)
            Case "FixStartingBalance"
                ' As in FixTransaction, the object space sits outside the Try. This case has a
                ' single commit, though, so a failure leaves no starting balance saved.
                Dim os As IObjectSpace = Application.CreateObjectSpace()
                Try
                    Dim allcust As IList(Of Customer) = os.GetObjects(Of Customer)
                    For Each cust As Customer In allcust
                        ' Customers whose InitialDeposit and InitialDue are both zero or less are
                        ' skipped, so an existing starting-balance entry for them keeps its old
                        ' amounts.
                        If cust.InitialDeposit > 0 OrElse cust.InitialDue > 0 Then
                            ' For InitialDeposit 0 and InitialDue 150, the customer passes the
                            ' test above. The starting-balance entry ends up with OptionalDeposit
                            ' 0 and OptionalDue 150.
                            Dim hasStartingBalance As Boolean = False
                            ' Only the first StartingBalance transaction is updated, because Exit
                            ' For stops the loop. The Else reset is harmless, since the flag can
                            ' become True only just before that exit.
                            For Each t As Transaction In cust.Transactions
                                If t.TransactionType = Transaction.trtype.StartingBalance Then
                                    hasStartingBalance = True
                                    ' Both amounts are overwritten even when one of them is zero,
                                    ' so the entry always matches the customer's current initial
                                    ' values.
                                    t.OptionalDeposit = cust.InitialDeposit
                                    t.OptionalDue = cust.InitialDue
                                    t.Save()
                                    Exit For
                                Else
                                    hasStartingBalance = False
                                End If
                            Next
                            ' A customer with no StartingBalance transaction gets a new one. That
                            ' includes a customer with no transactions at all.
                            If Not hasStartingBalance Then
                                Dim cb As Transaction = os.CreateObject(Of Transaction)
                                ' The date is five years before the day the task runs, so the
                                ' entry falls earlier than anything dated within that span.
                                cb.TransactionDate = Today.AddYears(-5)
                                cb.TransactionType = Transaction.trtype.StartingBalance
                                cb.TransactionSummary = "Customer Starting Balance"
                                ' Customer is the only link set on this transaction.
                                ' FixTransaction reaches transactions only through invoices,
                                ' memos, returns, bookings and withdrawals, so it leaves this one
                                ' alone unless one of those documents points to it.
                                cb.Customer = cust
                                cb.OptionalDue = cust.InitialDue
                                cb.OptionalDeposit = cust.InitialDeposit
                                ' New starting-balance entries are marked Synced, like the
                                ' transactions FixTransaction writes. The update branch above
                                ' leaves Synced as it was.
                                cb.Synced = True
                                cb.Save()
                            End If
                        End If
                    Next
                    os.CommitChanges()

                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("Customer To Transaction: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' Every purchase memo is set to Completed, whatever its current status. Unlike the
            ' Synced cases, a success message follows.
            Case "MarkPurchaseMemoCompleted"
                Try
                    Dim os As IObjectSpace = Application.CreateObjectSpace
                    Dim All As IList(Of PurchaseMemo) = os.GetObjects(Of PurchaseMemo)
                    For Each selectedObject In All
                        selectedObject.PurchaseMemoStatus = PurchaseMemo.MemoStatus.Completed
                        selectedObject.Save()
                    Next
                    os.CommitChanges()
                    Application.ShowViewStrategy.ShowMessage("Purchase Memo Status has been marked as Completed successfully.", InformationType.Success, 3000, InformationPosition.Bottom)
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage(ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            Case "ApplyProfitToSales"
                ' The object space is created before the Try, but there is a single commit, so a
                ' failure anywhere leaves every sale line unchanged.
                Dim os As IObjectSpace = Application.CreateObjectSpace

                Try
                    ' Every SellRecord is loaded, so the cost on the whole sales history is
                    ' rewritten in one commit.
                    Dim All As IList(Of SellRecord) = os.GetObjects(Of SellRecord)
                    For Each line As SellRecord In All
                        ' Every past sale line gets the product's current LPR as its cost, so
                        ' profit on old sales is recomputed at today's cost, not the cost at the
                        ' time of sale.
                        line.CostRate = line.Products.LPR
                        ' A line whose product now has LPR 80 gets CostRate 80, even if it was
                        ' sold when LPR was 70. A line with no Products throws, and nothing in the
                        ' case is committed.
                        line.Save()
                    Next
                    os.CommitChanges()
                    Application.ShowViewStrategy.ShowMessage("Profit Updated.", InformationType.Success, 3000, InformationPosition.Bottom)
                Catch ex As Exception
                    Application.ShowViewStrategy.ShowMessage("Profit Update: " & ex.Message, InformationType.Error, 3000, InformationPosition.Bottom)
                End Try
            ' This case has no Try, so an exception goes straight to the caller and nothing in
            ' this run is committed.
            Case "FixDiscountAmount"
                Dim os As IObjectSpace = Application.CreateObjectSpace
                Dim All As IList(Of SellRecord) = os.GetObjects(Of SellRecord)
                For Each line As SellRecord In All
                    ' Zero and negative discounts both go to the Else branch. A Discount of -5,
                    ' for example, gives a DiscountAmount of 0.
                    If line.Discount > 0 Then
                        ' IIf evaluates both branches, and line.Products must be set for every
                        ' line with a positive Discount. With a percent base, Discount 10 and
                        ' SellRate 250 give 10 / 100 * 250 = 25; with the Amount base the result
                        ' is 10.
                        line.DiscountAmount = IIf(line.Products.DiscountBase = Products.DiscountBaseOptions.Amount, line.Discount, line.Discount / 100 * line.SellRate)
                    Else
                        line.DiscountAmount = 0D
                    End If
                    ' Every line is saved, including lines whose DiscountAmount already had the
                    ' value just assigned.
                    line.Save()
                Next
                ' Reaching this commit means no line threw. An exception above leaves everything
                ' unsaved, and this code shows no message for it.
                os.CommitChanges()
                Application.ShowViewStrategy.ShowMessage("Discount Amount has been updated.", InformationType.Success, 3000, InformationPosition.Bottom)
            ' Like FixDiscountAmount, this case and FixReturnDate have no Try, so an exception
            ' goes to the caller without any message here.
            Case "FixWastageRecord"
                Dim os As IObjectSpace = Application.CreateObjectSpace
                Dim All As IList(Of WastageRecord) = os.GetObjects(Of WastageRecord)
                For Each line As WastageRecord In All
                    ' Wastage records without a product are skipped and left unsaved.
                    If line.Product IsNot Nothing Then
                        ' The record's LPR is replaced by the product's current LPR. With a
                        ' product LPR of 45, the wastage record gets 45, whatever it held before.
                        line.LPR = line.Product.LPR
                        line.Save()
                    End If
                Next
                os.CommitChanges()
                Application.ShowViewStrategy.ShowMessage("Wastage records updated.", InformationType.Success, 3000, InformationPosition.Bottom)
            Case "FixReturnDate"
                Dim os As IObjectSpace = Application.CreateObjectSpace
                ' Customer-return lines and dealer-return lines are loaded separately but from the
                ' same object space, which the single commit below relies on.
                Dim allProductReturnLines As IList(Of ProductReturnLines) = os.GetObjects(Of ProductReturnLines)
                For Each Line As ProductReturnLines In allProductReturnLines
                    ' Lines without a head are skipped. Both loops share one commit, so
                    ' customer-return and dealer-return lines are saved together or not at all.
                    If Line.ProductReturnHead IsNot Nothing Then
                        ' The head's date always wins. A line dated differently from its head is
                        ' overwritten, so after a head's date is edited, running this brings all
                        ' its lines into agreement.
                        Line.ReturnDate = Line.ProductReturnHead.ReturnDate
                        Line.Save()
                    End If
                Next
                Dim allReturnToDealerLines As IList(Of ReturnToDealerLines) = os.GetObjects(Of ReturnToDealerLines)
                For Each Line As ReturnToDealerLines In allReturnToDealerLines
                    ' Dealer-return lines follow the same rule, taking ReturnDate from their
                    ' ReturnToDealerHead. Lines without a head are skipped.
                    If Line.ReturnToDealerHead IsNot Nothing Then
                        Line.ReturnDate = Line.ReturnToDealerHead.ReturnDate
                        Line.Save()
                    End If
                Next
                os.CommitChanges()
                ' This message appears only after both loops and the shared commit have completed.
                Application.ShowViewStrategy.ShowMessage("Product Return Date and Dealer Return Date has been fixed.", InformationType.Success, 3000, InformationPosition.Bottom)
        End Select
    End Sub
End Class
