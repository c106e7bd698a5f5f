Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Security.Adapters
Imports System.Configuration
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Core
Imports DevExpress.ExpressApp.Win
Imports DevExpress.Persistent.Base
Public Class Program

    <STAThread()>
    Public Shared Sub Main(ByVal arguments() As String)
        ' This is set before any application object is created, so the latest framework defaults
        ' apply to both application instances.
        FrameworkSettings.DefaultSettingsCompatibilityMode = FrameworkSettingsCompatibilityMode.Latest

        Tracing.LogName = "JalvoTia"
        SecurityAdapterHelper.Enable(ReloadPermissionStrategy.SaveCurrent)

        Dim defaultApplication As New WinApplication()
        System.Windows.Forms.Application.EnableVisualStyles()
        ' Model editing is granted to everyone only while a debugger is attached.
        EditModelPermission.AlwaysGranted = System.Diagnostics.Debugger.IsAttached
        Dim winApplication = New JalvoTiaWindowsFormsApplication()
        ' Dates and numbers are formatted with the bn-BD culture, whatever the OS culture is.
        winApplication.SetFormattingCulture("bn-BD")
        SecurityAdapterHelper.Enable()

        ' Without a "ConnectionString" entry, ConnectionString is left unset.
        If ConfigurationManager.ConnectionStrings("ConnectionString") IsNot Nothing Then
            winApplication.ConnectionString = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        End If
        ' The database is checked and updated on every start, not only under a debugger.
        winApplication.DatabaseUpdateMode = DatabaseUpdateMode.UpdateDatabaseAlways
        winApplication.EnableModelCache = True
        'https://docs.devexpress.com/eXpressAppFramework/404296/debug-time-optimizations
        winApplication.RunSetupInNewThread = True
        'https://docs.devexpress.com/eXpressAppFramework/405469/optimization-settings/how-to-load-the-application-model-xml-faster
        ModelXmlReader.UseXmlReader = True
        'https://docs.devexpress.com/eXpressAppFramework/404260/optimize-controllers-creation
        ControllersManager.UseParallelBatchControllerCreation = True
        ApplicationModulesManager.UseParallelTypesCollector = True
        SecurityAdapterHelper.Enable()

        ' Refer to the https://docs.devexpress.com/eXpressAppFramework/DevExpress.ExpressApp.Win.WinApplication._members topic for examples of how to handle startup exceptions.
        ' To avoid exceptions after the application starts, handle BaseApplication.CustomHandleException, DevExpress.ExpressApp.Actions.ActionBase.CustomHandleException, etc. events.
        ' E.g. see https://docs.devexpress.com/eXpressAppFramework/DevExpress.ExpressApp.BaseApplication.CustomHandleException.
        ' Setup must finish before Start. A failure in either is passed to HandleException instead
        ' of ending Main unhandled.
        Try
            winApplication.Setup()
            winApplication.Start()
        Catch e As Exception
            winApplication.HandleException(e)
        End Try
    End Sub
End Class
