Partial Class PrintLedgerTransactionController
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    '''<summary>
    ''' Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer = Nothing

    '''<summary>
    ''' Clean up any resources being used.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PopupWindowShowAction1 As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupWindowShowAction1 = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'PopupWindowShowAction1
        '
        Me.PopupWindowShowAction1.AcceptButtonCaption = Nothing
        Me.PopupWindowShowAction1.CancelButtonCaption = Nothing
        Me.PopupWindowShowAction1.Caption = "Print Ledger Report"
        Me.PopupWindowShowAction1.ConfirmationMessage = Nothing
        Me.PopupWindowShowAction1.Id = "PrintLedgerReportPopup"
        Me.PopupWindowShowAction1.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.PopupWindowShowAction1.TargetObjectType = GetType(AccountLedger)
        Me.PopupWindowShowAction1.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.PopupWindowShowAction1.ToolTip = Nothing
        Me.PopupWindowShowAction1.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'PrintLedgerTransactionController
        '
        Me.Actions.Add(Me.PopupWindowShowAction1)

    End Sub

End Class
