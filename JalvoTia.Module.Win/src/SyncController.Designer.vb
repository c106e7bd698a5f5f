Partial Class SyncController
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StartSync = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'StartSync
        '
        Me.StartSync.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Unknown
        Me.StartSync.Caption = "Start Sync"
        Me.StartSync.Category = "Tools"
        Me.StartSync.ConfirmationMessage = "Are you sure to start the syncing process?"
        Me.StartSync.Id = "StartSync"
        Me.StartSync.ImageName = "palette"
        Me.StartSync.PaintStyle = DevExpress.ExpressApp.Templates.ActionItemPaintStyle.CaptionAndImage
        Me.StartSync.ToolTip = Nothing
        '
        'SyncController
        '
        Me.Actions.Add(Me.StartSync)
        Me.TargetWindowType = DevExpress.ExpressApp.WindowType.Main

    End Sub

    #End Region

    Friend WithEvents StartSync As DevExpress.ExpressApp.Actions.SimpleAction
End Class
