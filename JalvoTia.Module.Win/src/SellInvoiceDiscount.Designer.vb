Partial Class SellInvoiceDiscount
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ApplyDiscount = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.FixDiscount = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.ApplyDiscount_Return = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.FixDiscount_Return = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.FixDiscount_Booking = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.ApplyDiscount_Booking = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.FixCustomerBalance = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.CreateInvoice = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.ApplyVat = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.AddExpense = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'ApplyDiscount
        '
        Me.ApplyDiscount.Caption = "Discount %"
        Me.ApplyDiscount.ConfirmationMessage = Nothing
        Me.ApplyDiscount.Id = "ApplyDiscount"
        Me.ApplyDiscount.ImageName = ""
        Me.ApplyDiscount.TargetViewId = "SellInvoice_DetailView"
        Me.ApplyDiscount.ToolTip = Nothing
        '
        'FixDiscount
        '
        Me.FixDiscount.Caption = "Fix Discount"
        Me.FixDiscount.ConfirmationMessage = Nothing
        Me.FixDiscount.Id = "FixDiscount"
        Me.FixDiscount.TargetViewId = "SellInvoice_DetailView"
        Me.FixDiscount.ToolTip = Nothing
        '
        'ApplyDiscount_Return
        '
        Me.ApplyDiscount_Return.Caption = "ApplyDiscount_Return"
        Me.ApplyDiscount_Return.ConfirmationMessage = Nothing
        Me.ApplyDiscount_Return.Id = "ApplyDiscount_Return"
        Me.ApplyDiscount_Return.ImageName = "BO_Sale_v92"
        Me.ApplyDiscount_Return.TargetViewId = "ProductReturn_DetailView"
        Me.ApplyDiscount_Return.ToolTip = Nothing
        '
        'FixDiscount_Return
        '
        Me.FixDiscount_Return.Caption = "FixDiscount_Return"
        Me.FixDiscount_Return.ConfirmationMessage = Nothing
        Me.FixDiscount_Return.Id = "FixDiscount_Return"
        Me.FixDiscount_Return.TargetViewId = "ProductReturn_DetailView"
        Me.FixDiscount_Return.ToolTip = Nothing
        '
        'FixDiscount_Booking
        '
        Me.FixDiscount_Booking.Caption = "FixDiscount_Booking"
        Me.FixDiscount_Booking.ConfirmationMessage = Nothing
        Me.FixDiscount_Booking.Id = "FixDiscount_Booking"
        Me.FixDiscount_Booking.TargetViewId = "AdvanceBooking_DetailView"
        Me.FixDiscount_Booking.ToolTip = Nothing
        '
        'ApplyDiscount_Booking
        '
        Me.ApplyDiscount_Booking.Caption = "ApplyDiscount_Booking"
        Me.ApplyDiscount_Booking.ConfirmationMessage = Nothing
        Me.ApplyDiscount_Booking.Id = "ApplyDiscount_Booking"
        Me.ApplyDiscount_Booking.ImageName = "BO_Sale_v92"
        Me.ApplyDiscount_Booking.TargetViewId = "AdvanceBooking_DetailView"
        Me.ApplyDiscount_Booking.ToolTip = Nothing
        '
        'FixCustomerBalance
        '
        Me.FixCustomerBalance.Caption = "Fix Customer Balance"
        Me.FixCustomerBalance.ConfirmationMessage = Nothing
        Me.FixCustomerBalance.Id = "FixCustomerBalance"
        Me.FixCustomerBalance.ImageName = "BO_MyDetails"
        Me.FixCustomerBalance.TargetViewId = "SellInvoice_DetailView"
        Me.FixCustomerBalance.ToolTip = Nothing
        '
        'CreateInvoice
        '
        Me.CreateInvoice.Caption = "Create Invoice"
        Me.CreateInvoice.ConfirmationMessage = Nothing
        Me.CreateInvoice.Id = "CreateInvoice"
        Me.CreateInvoice.ImageName = "BO_Invoice"
        Me.CreateInvoice.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.CreateInvoice.TargetViewId = "AdvanceBooking_ListView"
        Me.CreateInvoice.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.CreateInvoice.ToolTip = Nothing
        Me.CreateInvoice.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ApplyVat
        '
        Me.ApplyVat.Caption = "VAT %"
        Me.ApplyVat.ConfirmationMessage = Nothing
        Me.ApplyVat.Id = "ApplyVAT"
        Me.ApplyVat.ImageName = ""
        Me.ApplyVat.TargetViewId = "SellInvoice_DetailView"
        Me.ApplyVat.ToolTip = Nothing
        '
        'AddExpense
        '
        Me.AddExpense.AcceptButtonCaption = Nothing
        Me.AddExpense.CancelButtonCaption = Nothing
        Me.AddExpense.Caption = "Add Expense"
        Me.AddExpense.ConfirmationMessage = Nothing
        Me.AddExpense.Id = "AddExpense"
        Me.AddExpense.TargetObjectType = GetType(SellInvoice)
        Me.AddExpense.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.AddExpense.ToolTip = Nothing
        Me.AddExpense.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'SellInvoiceDiscount
        '
        Me.Actions.Add(Me.ApplyDiscount)
        Me.Actions.Add(Me.FixDiscount)
        Me.Actions.Add(Me.ApplyDiscount_Return)
        Me.Actions.Add(Me.FixDiscount_Return)
        Me.Actions.Add(Me.FixDiscount_Booking)
        Me.Actions.Add(Me.ApplyDiscount_Booking)
        Me.Actions.Add(Me.FixCustomerBalance)
        Me.Actions.Add(Me.CreateInvoice)
        Me.Actions.Add(Me.ApplyVat)
        Me.Actions.Add(Me.AddExpense)

    End Sub

    Friend WithEvents ApplyDiscount As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents FixDiscount As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents ApplyDiscount_Return As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents FixDiscount_Return As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents FixDiscount_Booking As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents ApplyDiscount_Booking As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents FixCustomerBalance As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents CreateInvoice As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents ApplyVat As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents AddExpense As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
