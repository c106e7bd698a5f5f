Partial Class DatabaseBackupController
    Inherits DevExpress.ExpressApp.WindowController

    <System.Diagnostics.DebuggerNonUserCode()> _
Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the component designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Action_BackupNow = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.CopyBackupArgumentsAction = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'Action_BackupNow
        '
        Me.Action_BackupNow.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.Action_BackupNow.Caption = "Perform Backup Now"
        Me.Action_BackupNow.Category = "Tools"
        Me.Action_BackupNow.ConfirmationMessage = "Are you sure to perform database backup operation now?"
        Me.Action_BackupNow.Id = "BackupNowAction"
        Me.Action_BackupNow.ToolTip = Nothing
        '
        'CopyBackupArgumentsAction
        '
        Me.CopyBackupArgumentsAction.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        Me.CopyBackupArgumentsAction.Caption = "Copy Backup Arguments"
        Me.CopyBackupArgumentsAction.Category = "Tools"
        Me.CopyBackupArgumentsAction.ConfirmationMessage = Nothing
        Me.CopyBackupArgumentsAction.Id = "ActionCopyBackupArguments"
        Me.CopyBackupArgumentsAction.ToolTip = Nothing
        '
        'DatabaseBackupController
        '
        Me.Actions.Add(Me.Action_BackupNow)
        Me.Actions.Add(Me.CopyBackupArgumentsAction)

    End Sub

    Friend WithEvents Action_BackupNow As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents CopyBackupArgumentsAction As DevExpress.ExpressApp.Actions.SimpleAction
End Class
