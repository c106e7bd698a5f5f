Partial Class DayCloseController
    Inherits DevExpress.ExpressApp.WindowController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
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
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        CloseDay = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        DayCloseAdmin = New DevExpress.ExpressApp.Actions.ParametrizedAction(components)
        '
        'CloseDay
        '
        CloseDay.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        CloseDay.Caption = "Close Day"
        CloseDay.Category = "Tools"
        CloseDay.ConfirmationMessage = Nothing
        CloseDay.Id = "CloseDay"
        CloseDay.ImageName = "Navigation_Item_Report"
        CloseDay.ToolTip = Nothing
        '
        'DayCloseAdmin
        '
        DayCloseAdmin.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        DayCloseAdmin.Caption = "Day Close Admin"
        DayCloseAdmin.Category = "Tools"
        DayCloseAdmin.ConfirmationMessage = Nothing
        DayCloseAdmin.Id = "DayCloseAdmin"
        DayCloseAdmin.NullValuePrompt = Nothing
        DayCloseAdmin.ShortCaption = Nothing
        DayCloseAdmin.ToolTip = Nothing
        DayCloseAdmin.ValueType = GetType(Date)
        '
        'DayCloseController
        '
        Actions.Add(CloseDay)
        Actions.Add(DayCloseAdmin)
        TargetWindowType = DevExpress.ExpressApp.WindowType.Child

    End Sub

    Friend WithEvents CloseDay As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents DayCloseAdmin As DevExpress.ExpressApp.Actions.ParametrizedAction

End Class
