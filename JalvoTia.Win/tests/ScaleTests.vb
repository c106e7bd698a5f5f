Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports JalvoTia.Module
Imports JalvoTia.Module.Win
Imports Xunit

Public Class ScaleTests
    <Fact>
    Public Sub TheTestActionShowsTheDriversStringOfThePluRecord()
        ' Each call gets a new application on a store of its own, logged on as Admin.
        Dim app = StartTests.StartApplication()
        Dim os = app.CreateObjectSpace()
        app.ShowViewStrategy.ShowView(New ShowViewParameters(app.CreateListView(os, GetType(Customer), True)), Nothing)
        ' The action is found by its id string and cast to SimpleAction so that DoExecute can run
        ' it; the cast fails if the action with that id is of another kind.
        Dim action = CType(app.ShowViewStrategy.LastWindow.GetController(Of rongtasdk)().Actions("b6fa9ddd-70a0-459a-a8e1-1688328ff169"), DevExpress.ExpressApp.Actions.SimpleAction)
        ' The message is shown as an error, which the window shows in a message box: close it.
        Dim closer As EventHandler = Sub()
                                         ' Only modal forms are closed, so the list view's window
                                         ' stays open. ToList copies the forms first, because
                                         ' closing one changes OpenForms while it is being walked.
                                         For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                             form.Close()
                                         Next
                                     End Sub
        ControllerTests.WhileIdle(closer, Sub() Assert.True(action.DoExecute()))
        ' The test checks only the start of the last message the action showed.
        Assert.StartsWith("plunametest1,100001,100001,40,1000,", app.ShowViewStrategy.Messages.Last().Message)
    End Sub
End Class
