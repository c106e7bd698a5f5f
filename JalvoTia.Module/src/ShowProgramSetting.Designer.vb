Partial Class ShowProgramSetting
    Inherits DevExpress.ExpressApp.WindowController
    
    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
        
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    
    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PopupWindowShowAction1 = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.RemoveDuplicates = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'PopupWindowShowAction1
        '
        Me.PopupWindowShowAction1.AcceptButtonCaption = Nothing
        Me.PopupWindowShowAction1.CancelButtonCaption = Nothing
        Me.PopupWindowShowAction1.Caption = "Program Settings"
        Me.PopupWindowShowAction1.Category = "Tools"
        Me.PopupWindowShowAction1.ConfirmationMessage = Nothing
        Me.PopupWindowShowAction1.Id = "ProgramSettings"
        Me.PopupWindowShowAction1.ImageName = "BO_Appearance"
        Me.PopupWindowShowAction1.IsSizeable = False
        Me.PopupWindowShowAction1.TargetViewId = ""
        Me.PopupWindowShowAction1.ToolTip = Nothing
        Me.PopupWindowShowAction1.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'RemoveDuplicates
        '
        Me.RemoveDuplicates.Caption = "Delete Duplicates"
        Me.RemoveDuplicates.Category = "Tools"
        Me.RemoveDuplicates.ConfirmationMessage = Nothing
        Me.RemoveDuplicates.Id = "DeleteDuplicates"
        Me.RemoveDuplicates.ImageName = "Action_Deny_Set"
        Me.RemoveDuplicates.ToolTip = Nothing
        '
        'ShowProgramSetting
        '
        Me.Actions.Add(Me.PopupWindowShowAction1)
        Me.Actions.Add(Me.RemoveDuplicates)
        Me.TargetWindowType = DevExpress.ExpressApp.WindowType.Child

    End Sub
    Friend WithEvents PopupWindowShowAction1 As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents RemoveDuplicates As DevExpress.ExpressApp.Actions.SimpleAction
End Class
