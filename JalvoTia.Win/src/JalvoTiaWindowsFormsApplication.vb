' Sets up and runs the Windows Forms desktop host. The shared constructor first sets process-wide
' password hashing, image and detail view flags. The instance constructor then starts a 10-second
' timer, builds and registers the framework modules and security strategy in InitializeComponent,
' and applies UI defaults. While the application runs, the framework calls
' CreateDefaultObjectSpaceProvider to register data providers, and the event handlers update an
' outdated database and add the user's UI language. On its first tick the timer disables itself
' and runs a one-time license or trial check that can close the application.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.ExpressApp.ViewVariantsModule
Imports DevExpress.ExpressApp.Dashboards
Imports DevExpress.ExpressApp.PivotGrid.Win
Imports DevExpress.ExpressApp.Dashboards.Win
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Notifications
Imports DevExpress.Utils.Svg
Imports DevExpress.ExpressApp.ReportsV2
Imports JalvoTia.Module
Imports DevExpress.ExpressApp.Utils
Imports JalvoTia.Module.Win

Public Class JalvoTiaWindowsFormsApplication
    Inherits WinApplication

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit Dispose, not during finalization, but
        ' the base class is disposed either way.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    #Region "Component Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.module1 = New DevExpress.ExpressApp.SystemModule.SystemModule()
        Me.module2 = New DevExpress.ExpressApp.Win.SystemModule.SystemWindowsFormsModule()
        Me.module3 = New JalvoTia.Module.JalvoTiaModule()
        Me.module4 = New JalvoTia.Module.Win.JalvoTiaWindowsFormsModule()
        Me.securityModule1 = New DevExpress.ExpressApp.Security.SecurityModule()
        Me.securityStrategyComplex1 = New DevExpress.ExpressApp.Security.SecurityStrategyComplex()
        Me.authenticationStandard1 = New DevExpress.ExpressApp.Security.AuthenticationStandard()
        Me.chartModule = New DevExpress.ExpressApp.Chart.ChartModule()
        Me.chartWindowsFormsModule = New DevExpress.ExpressApp.Chart.Win.ChartWindowsFormsModule()
        Me.cloneObjectModule = New DevExpress.ExpressApp.CloneObject.CloneObjectModule()
        Me.conditionalAppearanceModule = New DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule()
        Me.notificationsModule = New DevExpress.ExpressApp.Notifications.NotificationsModule()
        Me.notificationsWindowsFormsModule = New DevExpress.ExpressApp.Notifications.Win.NotificationsWindowsFormsModule()
        Me.reportsModuleV2 = New DevExpress.ExpressApp.ReportsV2.ReportsModuleV2()
        Me.reportsWindowsFormsModuleV2 = New DevExpress.ExpressApp.ReportsV2.Win.ReportsWindowsFormsModuleV2()
        Me.validationModule = New DevExpress.ExpressApp.Validation.ValidationModule()
        Me.validationWindowsFormsModule = New DevExpress.ExpressApp.Validation.Win.ValidationWindowsFormsModule()
        Me.PivotGridModule1 = New DevExpress.ExpressApp.PivotGrid.PivotGridModule()
        Me.ViewVariantsModule1 = New DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule()
        Me.DashboardsModule1 = New DevExpress.ExpressApp.Dashboards.DashboardsModule()
        Me.PivotGridWindowsFormsModule1 = New DevExpress.ExpressApp.PivotGrid.Win.PivotGridWindowsFormsModule()
        Me.DashboardsWindowsFormsModule1 = New DevExpress.ExpressApp.Dashboards.Win.DashboardsWindowsFormsModule()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'securityStrategyComplex1
        '
        Me.securityStrategyComplex1.AllowAnonymousAccess = False
        Me.securityStrategyComplex1.Authentication = Me.authenticationStandard1
        Me.securityStrategyComplex1.PermissionsReloadMode = DevExpress.ExpressApp.Security.PermissionsReloadMode.NoCache
        Me.securityStrategyComplex1.RoleType = GetType(JalvoTia.Module.EmployeeRole)
        Me.securityStrategyComplex1.UserType = GetType(JalvoTia.Module.Employee)
        '
        'authenticationStandard1
        '
        Me.authenticationStandard1.LogonParametersType = GetType(DevExpress.ExpressApp.Security.AuthenticationStandardLogonParameters)
        '
        'cloneObjectModule
        '
        Me.cloneObjectModule.ClonerType = Nothing
        '
        'notificationsModule
        '
        Me.notificationsModule.CanAccessPostponedItems = False
        Me.notificationsModule.NotificationsRefreshInterval = System.TimeSpan.Parse("00:05:00")
        Me.notificationsModule.NotificationsStartDelay = System.TimeSpan.Parse("00:00:05")
        Me.notificationsModule.ShowDismissAllAction = False
        Me.notificationsModule.ShowNotificationsWindow = True
        Me.notificationsModule.ShowRefreshAction = False
        '
        'reportsModuleV2
        '
        Me.reportsModuleV2.EnableInplaceReports = True
        Me.reportsModuleV2.ReportDataType = GetType(DevExpress.Persistent.BaseImpl.ReportDataV2)
        Me.reportsModuleV2.ReportStoreMode = DevExpress.ExpressApp.ReportsV2.ReportStoreModes.XML
        Me.reportsModuleV2.ShowAdditionalNavigation = True
        '
        'validationModule
        '
        Me.validationModule.AllowValidationDetailsAccess = True
        Me.validationModule.IgnoreWarningAndInformationRules = False
        '
        'DashboardsModule1
        '
        Me.DashboardsModule1.DashboardDataType = GetType(DevExpress.Persistent.BaseImpl.DashboardData)
        '
        'DashboardsWindowsFormsModule1
        '
        Me.DashboardsWindowsFormsModule1.DesignerFormStyle = Nothing
        '
        'JalvoTiaWindowsFormsApplication
        '
        Me.ApplicationName = "JalvoTia"
        Me.CheckCompatibilityType = DevExpress.ExpressApp.CheckCompatibilityType.DatabaseSchema
        Me.Modules.Add(Me.module1)
        Me.Modules.Add(Me.module2)
        Me.Modules.Add(Me.chartModule)
        Me.Modules.Add(Me.cloneObjectModule)
        Me.Modules.Add(Me.conditionalAppearanceModule)
        Me.Modules.Add(Me.notificationsModule)
        Me.Modules.Add(Me.reportsModuleV2)
        Me.Modules.Add(Me.validationModule)
        Me.Modules.Add(Me.PivotGridModule1)
        Me.Modules.Add(Me.ViewVariantsModule1)
        Me.Modules.Add(Me.DashboardsModule1)
        Me.Modules.Add(Me.module3)
        Me.Modules.Add(Me.chartWindowsFormsModule)
        Me.Modules.Add(Me.notificationsWindowsFormsModule)
        Me.Modules.Add(Me.reportsWindowsFormsModuleV2)
        Me.Modules.Add(Me.validationWindowsFormsModule)
        Me.Modules.Add(Me.PivotGridWindowsFormsModule1)
        Me.Modules.Add(Me.DashboardsWindowsFormsModule1)
        Me.Modules.Add(Me.module4)
        Me.Modules.Add(Me.securityModule1)
        Me.Security = Me.securityStrategyComplex1
        Me.UseOldTemplates = False
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    #End Region

    ''' <summary>
    ''' Each module field below is created in InitializeComponent and passed to Modules.Add, which
    ''' is what makes the module part of the application.
    ''' </summary>
    Private module1 As DevExpress.ExpressApp.SystemModule.SystemModule
    Private module2 As DevExpress.ExpressApp.Win.SystemModule.SystemWindowsFormsModule
    Private module3 As JalvoTia.Module.JalvoTiaModule
    Private module4 As JalvoTia.Module.Win.JalvoTiaWindowsFormsModule
    Private securityModule1 As DevExpress.ExpressApp.Security.SecurityModule
    Private securityStrategyComplex1 As DevExpress.ExpressApp.Security.SecurityStrategyComplex
    Private authenticationStandard1 As DevExpress.ExpressApp.Security.AuthenticationStandard
    Private chartModule As DevExpress.ExpressApp.Chart.ChartModule
    Private chartWindowsFormsModule As DevExpress.ExpressApp.Chart.Win.ChartWindowsFormsModule
    Private cloneObjectModule As DevExpress.ExpressApp.CloneObject.CloneObjectModule
    Private conditionalAppearanceModule As DevExpress.ExpressApp.ConditionalAppearance.ConditionalAppearanceModule
    Private notificationsModule As DevExpress.ExpressApp.Notifications.NotificationsModule
    Private notificationsWindowsFormsModule As DevExpress.ExpressApp.Notifications.Win.NotificationsWindowsFormsModule
    Private reportsModuleV2 As DevExpress.ExpressApp.ReportsV2.ReportsModuleV2
    Private reportsWindowsFormsModuleV2 As DevExpress.ExpressApp.ReportsV2.Win.ReportsWindowsFormsModuleV2
    Private validationModule As DevExpress.ExpressApp.Validation.ValidationModule
    Private validationWindowsFormsModule As DevExpress.ExpressApp.Validation.Win.ValidationWindowsFormsModule
    Friend WithEvents PivotGridModule1 As DevExpress.ExpressApp.PivotGrid.PivotGridModule
    Friend WithEvents ViewVariantsModule1 As DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule
    Friend WithEvents DashboardsModule1 As DevExpress.ExpressApp.Dashboards.DashboardsModule
    Friend WithEvents PivotGridWindowsFormsModule1 As DevExpress.ExpressApp.PivotGrid.Win.PivotGridWindowsFormsModule
    Friend WithEvents DashboardsWindowsFormsModule1 As DevExpress.ExpressApp.Dashboards.Win.DashboardsWindowsFormsModule

    ''' <summary>
    ''' Runs once, before the first instance is built, so these static settings already apply when
    ''' InitializeComponent creates the security objects.
    ''' </summary>
    Shared Sub New()
        PasswordCryptographer.EnableRfc2898 = True
        PasswordCryptographer.SupportLegacySha512 = False

        'Set BaseObjectSpace.ThrowExceptionForNotRegisteredEntityType to False to suppress a "Type is not registered in the efw model" exception when you try to create an object of the XAFTest.XAFTestType type. For more information, refer to the http://help.devexpress.com/#Xaf/CustomDocument115487 article.
        BaseObjectSpace.ThrowExceptionForNotRegisteredEntityType = True
        ImageLoader.Instance.UseSvgImages = True
        DetailView.UseAsyncLoading = True
    End Sub

    ''' <summary>
    ''' Runs after InitializeComponent, so these values override anything set during component
    ''' initialization.
    ''' </summary>
    Private Sub InitializeDefaults()
        LinkNewObjectToParentImmediately = False
        OptimizedControllersCreation = True
        UseLightStyle = True
        SplashScreen = New DevExpress.ExpressApp.Win.Utils.DXSplashScreen(GetType(XafSplashScreen), New DevExpress.ExpressApp.Win.DefaultOverlayFormOptions())
        ExecuteStartupLogicBeforeClosingLogonWindow = True
    End Sub
    Private WithEvents Timer1 As System.Windows.Forms.Timer

    Public Sub New()
        MyBase.New()
        ' 10000 ms means the check runs about 10 seconds after construction. A Windows Forms timer
        ' raises Tick through the message loop, so it cannot fire before the UI starts running.
        Timer1 = New System.Windows.Forms.Timer
        Timer1.Interval = 10000
        Timer1.Enabled = True
        InitializeComponent()
        InitializeDefaults()
    End Sub
    ''' <summary>
    ''' Persistent objects use the XPO provider built from the supplied connection string or
    ''' connection. The second provider serves non-persistent types described by the application's
    ''' TypesInfo.
    ''' </summary>
    Protected Overrides Sub CreateDefaultObjectSpaceProvider(ByVal args As CreateCustomObjectSpaceProviderEventArgs)
        args.ObjectSpaceProviders.Add(New DevExpress.ExpressApp.Xpo.XPObjectSpaceProvider(args.ConnectionString, args.Connection, False, False))
        args.ObjectSpaceProviders.Add(New DevExpress.ExpressApp.NonPersistentObjectSpaceProvider(TypesInfo, Nothing))
    End Sub
    ''' <summary>
    ''' Any schema or version mismatch runs the updater with no prompt. Setting Handled stops the
    ''' framework's default mismatch handling.
    ''' </summary>
    Private Sub JalvoTiaWindowsFormsApplication_DatabaseVersionMismatch(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.DatabaseVersionMismatchEventArgs) Handles Me.DatabaseVersionMismatch
        e.Updater.Update()
        e.Handled = True
    End Sub
    Private Shared Sub JalvoTiaWindowsFormsApplication_CustomizeLanguagesList(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.CustomizeLanguagesListEventArgs) Handles Me.CustomizeLanguagesList
        Dim userLanguageName As String = System.Threading.Thread.CurrentThread.CurrentUICulture.Name

        ' The culture is added only when it is neither en-US nor already listed. For example,
        ' bn-BD is added once, and en-US is never added.
        If userLanguageName <> "en-US" And e.Languages.IndexOf(userLanguageName) = -1 Then
            e.Languages.Add(userLanguageName)
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes the license check run only once per session.
        Timer1.Enabled = False
        Dim varSettings As New My.MySettings
        If CheckLicense.Checklicense = "True" Then
            ' A successful validation resets the count of failed attempts to zero.
            If CheckLicense.checklicensevalidity(varSettings.lickey, varSettings.mainllkey) = True Then
                varSettings.internetfailed = 0
                varSettings.Save()
            Else
                ' The server responded but rejected the key, so the stored version is marked and
                ' the application exits.
                If CheckLicense.httpsuccess = True Then
                    varSettings.FullVersion = "Forged License"
                    varSettings.Save()
                    Application.Exit()
                Else
                    ' The check uses equality, so a stored count of 9 becomes 10 and the next
                    ' session exits.
                    If varSettings.internetfailed = 10 Then
                        MsgBox("Free trial time exceeded.")
                        Application.Exit()
                    Else
                        varSettings.internetfailed += 1
                        varSettings.Save()
                    End If
                End If
            End If
        Else
            ' ShowDialog blocks until the free-version form closes, and only then is the usage
            ' counter checked.
            Dim freeVersionForm As New FreeVersion
            freeVersionForm.ShowDialog()

            ' A stored value of 50 still passes and is raised to 51. The next session then exits,
            ' which allows 51 sessions counting from zero.
            If varSettings.usedtime > 50 Then
                MsgBox("Free trial time exceeded.")
                Application.Exit()
            Else
                My.MySettings.Default.usedtime += 1
                My.MySettings.Default.Save()
            End If

        End If
    End Sub
End Class
