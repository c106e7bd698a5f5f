Imports WinForms = System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports Xunit

''' <summary>
''' Perform Backup Now and Copy Backup Arguments in the program's main window: without a
''' licence each shows the subscription message, and no folder dialog, launch or copy follows.
''' </summary>
Public Class BackupTests
    <Fact>
    Public Sub BothBackupActionsStopAtTheLicenceWithTheSubscriptionMessage()
        Dim app = StartTests.StartApplication()
        ' Headless, Perform Backup Now's confirmation is answered yes without a box.
        app.ShowViewStrategy = New ShowViewStrategyBase(app)
        Dim main = app.CreateWindow(TemplateContext.ApplicationWindow, Nothing, True)
        For Each id In {"BackupNowAction", "ActionCopyBackupArguments"}
            Dim shown As New List(Of String)
            Dim answer As EventHandler =
                Sub()
                    For Each f In WinForms.Application.OpenForms.Cast(Of WinForms.Form)().Where(Function(x) x.Modal).ToList()
                        Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        shown.Add(If(text?.GetValue(f), f.GetType().Name))
                        f.Close()
                    Next
                End Sub
            ControllerTests.WhileIdle(answer, Sub() CType(main.Actions.First(Function(a) a.Id = id), SimpleAction).DoExecute())
            Assert.Equal({"You must subscribe to database backup service. Contact 555-0100 for more details."}, shown)
            Assert.Empty(app.ShowViewStrategy.Messages)
        Next
    End Sub
End Class
