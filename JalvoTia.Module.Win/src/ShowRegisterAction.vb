' Adds a Register accept action to dashboard views that opens a Register window as a modal dialog.
Imports DevExpress.ExpressApp

Public Class ShowRegisterAction
    Inherits ViewController

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ActionShowRegister As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor so the action and targeting are set up, then adds
        ' itself to the container so it is disposed along with it.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        ActionShowRegister = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        ActionShowRegister.ActionMeaning = DevExpress.ExpressApp.Actions.ActionMeaning.Accept
        ActionShowRegister.Caption = "Register"
        ActionShowRegister.ConfirmationMessage = Nothing
        ActionShowRegister.Id = "ActionShowRegister"
        ActionShowRegister.ImageName = "ModelEditor_Views"
        ActionShowRegister.TargetViewType = ViewType.DashboardView
        ActionShowRegister.ToolTip = Nothing
        ActionShowRegister.TypeOfView = GetType(DevExpress.ExpressApp.DashboardView)
        Actions.Add(ActionShowRegister)
        TargetViewType = ViewType.DashboardView
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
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
    ''' Builds a new Register form on every execution. ShowDialog blocks this handler until the user
    ''' closes the form, and the dialog result is not used.
    ''' </summary>
    Private Sub ActionShowRegister_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles ActionShowRegister.Execute

        Dim register As New Register()
        register.ShowDialog()
    End Sub
End Class
