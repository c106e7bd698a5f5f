Partial Class SyncData
    ''' <summary>
    ''' Required member
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    ''' <summary>
    ''' Clean up any resouces used
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SyncMemo = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.SyncStoreTransfer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.SyncProductReturn = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.SyncBooking = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.SyncInvoiceData = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.SyncProducts = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'SyncMemo
        '
        Me.SyncMemo.Caption = "Sync Memo"
        Me.SyncMemo.ConfirmationMessage = Nothing
        Me.SyncMemo.Id = "SyncMemo"
        Me.SyncMemo.ImageName = "Action_StateMachine"
        Me.SyncMemo.TargetViewId = "PurchaseMemo_ToSync"
        Me.SyncMemo.ToolTip = Nothing
        '
        'SyncStoreTransfer
        '
        Me.SyncStoreTransfer.Caption = "Sync Store Transfer"
        Me.SyncStoreTransfer.ConfirmationMessage = Nothing
        Me.SyncStoreTransfer.Id = "SyncStoreTransfer"
        Me.SyncStoreTransfer.ImageName = "Action_StateMachine"
        Me.SyncStoreTransfer.TargetViewId = "StoreTransfer_ListView"
        Me.SyncStoreTransfer.ToolTip = Nothing
        '
        'SyncProductReturn
        '
        Me.SyncProductReturn.Caption = "Sycn Product Return"
        Me.SyncProductReturn.ConfirmationMessage = Nothing
        Me.SyncProductReturn.Id = "SycnProductReturn"
        Me.SyncProductReturn.ImageName = "Action_StateMachine"
        Me.SyncProductReturn.TargetViewId = "ProductReturn_ListView"
        Me.SyncProductReturn.ToolTip = Nothing
        '
        'SyncBooking
        '
        Me.SyncBooking.Caption = "Sync Advance Booking"
        Me.SyncBooking.ConfirmationMessage = Nothing
        Me.SyncBooking.Id = "SyncAdvanceBooking"
        Me.SyncBooking.ImageName = "Action_StateMachine"
        Me.SyncBooking.TargetViewId = "AdvanceBooking_ListView"
        Me.SyncBooking.ToolTip = Nothing
        '
        'SyncInvoiceData
        '
        Me.SyncInvoiceData.Caption = "Sync Invoice Data"
        Me.SyncInvoiceData.ConfirmationMessage = Nothing
        Me.SyncInvoiceData.Id = "SyncInvoiceData"
        Me.SyncInvoiceData.ImageName = "Action_StateMachine"
        Me.SyncInvoiceData.TargetObjectType = GetType(JalvoTia.Module.SellInvoice)
        Me.SyncInvoiceData.TargetViewId = "SellInvoice_ToSync"
        Me.SyncInvoiceData.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.SyncInvoiceData.ToolTip = Nothing
        Me.SyncInvoiceData.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'SyncProducts
        '
        Me.SyncProducts.Caption = "Sync Products"
        Me.SyncProducts.ConfirmationMessage = Nothing
        Me.SyncProducts.Id = "SyncProducts"
        Me.SyncProducts.ImageName = "Action_StateMachine"
        Me.SyncProducts.TargetObjectsCriteria = ""
        Me.SyncProducts.TargetObjectType = GetType(JalvoTia.Module.Products)
        Me.SyncProducts.TargetViewId = "Products_ListView"
        Me.SyncProducts.ToolTip = Nothing
        '
        'SyncData
        '
        Me.Actions.Add(Me.SyncMemo)
        Me.Actions.Add(Me.SyncStoreTransfer)
        Me.Actions.Add(Me.SyncProductReturn)
        Me.Actions.Add(Me.SyncBooking)
        Me.Actions.Add(Me.SyncInvoiceData)
        Me.Actions.Add(Me.SyncProducts)

    End Sub

    Friend WithEvents SyncInvoiceData As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents SyncProducts As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents SyncMemo As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents SyncStoreTransfer As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents SyncProductReturn As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents SyncBooking As DevExpress.ExpressApp.Actions.SimpleAction
End Class
