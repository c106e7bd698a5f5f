Partial Class CustomerController
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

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
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Concession = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.ArchiveCustomer = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.CustomerLedger = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.BalanceWithdrawal = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'Concession
        '
        Me.Concession.AcceptButtonCaption = Nothing
        Me.Concession.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.Concession.CancelButtonCaption = Nothing
        Me.Concession.Caption = "Concession"
        Me.Concession.ConfirmationMessage = Nothing
        Me.Concession.Id = "Concession"
        Me.Concession.ImageName = "Clip_32x32"
        Me.Concession.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.Concession.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.Concession.ToolTip = Nothing
        Me.Concession.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'ArchiveCustomer
        '
        Me.ArchiveCustomer.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.ArchiveCustomer.Caption = "Archive Selected Customer"
        Me.ArchiveCustomer.Category = "Edit"
        Me.ArchiveCustomer.ConfirmationMessage = "Are you sure to mark the selected customer(s) archived?"
        Me.ArchiveCustomer.Id = "ArchiveSelectedCustomer"
        Me.ArchiveCustomer.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.ArchiveCustomer.ToolTip = Nothing
        Me.ArchiveCustomer.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'CustomerLedger
        '
        Me.CustomerLedger.Caption = "View Ledger"
        Me.CustomerLedger.ConfirmationMessage = Nothing
        Me.CustomerLedger.Id = "ViewLedger"
        Me.CustomerLedger.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.CustomerLedger.ToolTip = Nothing
        '
        'BalanceWithdrawal
        '
        Me.BalanceWithdrawal.AcceptButtonCaption = Nothing
        Me.BalanceWithdrawal.CancelButtonCaption = Nothing
        Me.BalanceWithdrawal.Caption = "Balance Withdrawal"
        Me.BalanceWithdrawal.Category = ""
        Me.BalanceWithdrawal.ConfirmationMessage = Nothing
        Me.BalanceWithdrawal.Id = "BalanceWithdrawal"
        Me.BalanceWithdrawal.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.BalanceWithdrawal.TargetObjectsCriteria = "[FinalBalance] > 0"
        Me.BalanceWithdrawal.ToolTip = Nothing
        '
        'CustomerController
        '
        Me.Actions.Add(Me.Concession)
        Me.Actions.Add(Me.ArchiveCustomer)
        Me.Actions.Add(Me.CustomerLedger)
        Me.Actions.Add(Me.BalanceWithdrawal)
        Me.TargetObjectType = GetType(JalvoTia.Module.Customer)

    End Sub

#End Region

    Friend WithEvents Concession As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents ArchiveCustomer As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents CustomerLedger As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents BalanceWithdrawal As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
