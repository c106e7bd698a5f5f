Imports System.Configuration
Imports System.Windows.Forms
Imports JalvoTia.Module.Win
Imports Xunit

Public Class FreeTrialTests
    ''' <summary>
    ''' Runs the application's check that comes ten seconds after start, closing each dialog it
    ''' opens; returns the dialogs shown and whether the application was told to exit, which
    ''' asks every open window, the test's own among them, to close.
    ''' </summary>
    Private Shared Function RunStartupCheck(app As JalvoTiaWindowsFormsApplication, ByRef exited As Boolean) As List(Of String)
        Dim shown As New List(Of String)
        Dim mainWindow As New Form()
        Dim closed = False
        AddHandler mainWindow.FormClosing, Sub() closed = True
        mainWindow.Show()
        Dim closer As EventHandler = Sub()
                                         For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot mainWindow).ToList()
                                             shown.Add(form.GetType().Name & ": " & String.Join(" ", form.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                             form.Close()
                                         Next
                                     End Sub
        ControllerTests.WhileIdle(closer, Sub() app.GetType().GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(app, {Nothing, EventArgs.Empty}))
        exited = closed
        mainWindow.Dispose()
        ' The quit message that Application.Exit posts is taken here, so it closes no later dialog.
        Application.DoEvents()
        Return shown
    End Function

    Private Shared ReadOnly Property Settings As ApplicationSettingsBase
        Get
            Return CType(GetType(JalvoTiaWindowsFormsApplication).Assembly.GetType("JalvoTia.Win.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        End Get
    End Property

    <Fact>
    Public Sub WithoutALicenceEachStartCountsAUseAndTheFiftyFirstEndsTheTrial()
        Assert.False(CheckLicense.Checklicense())
        Dim app As New JalvoTiaWindowsFormsApplication()
        Settings("usedtime") = 7
        Settings("internetfailed") = 0
        Settings.Save()
        Dim exited As Boolean
        Dim shown = RunStartupCheck(app, exited)
        Assert.Contains(shown, Function(s) s.StartsWith("FreeVersion"))
        Assert.Equal(8, Settings("usedtime"))
        Assert.False(exited)

        Settings("usedtime") = 51
        Settings.Save()
        shown = RunStartupCheck(app, exited)
        Assert.Contains("MessageBoxForm: OK", shown)
        Assert.True(exited)
        Assert.Equal(51, Settings("usedtime"))
        ' The licensed branches never ran: no online check was counted or marked.
        Assert.Equal(0, Settings("internetfailed"))
        Assert.NotEqual("Forged License", Settings("FullVersion"))
    End Sub
End Class
