// Stand-in for XAF's WinForms application: WinApplication, the WinForms modules, the splash screen, the logon dialog and the show-view strategy of the window shell.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Security;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Win.Templates;
using DevExpress.ExpressApp.Win.Utils;
using DevExpress.XtraReports.UI;

namespace DevExpress.ExpressApp.Win {
    public class DefaultOverlayFormOptions { }
    /// <summary>
    /// The WinForms application. Start: setup and database update (behind the splash form), the logon dialog until a logon
    /// succeeds or is cancelled, then the main window and the message loop until it closes. Errors go to a message box.
    /// </summary>
    public class WinApplication : XafApplication {
        MainForm mainForm;
        /// <summary>
        /// ShowViewStrategy is always the window shell's strategy here; other parts of this stub
        /// cast it to WinShowViewStrategy without checking.
        /// </summary>
        public WinApplication() { ShowViewStrategy = new WinShowViewStrategy(this); }
        /// <summary>
        /// Only stored here; in XAF this chooses between the old and the new window templates.
        /// </summary>
        public bool UseOldTemplates { get; set; }
        /// <summary>
        /// Only stored here; in XAF, true switches the window templates to the light style.
        /// </summary>
        public bool UseLightStyle { get; set; }
        public bool RunSetupInNewThread { get; set; }
        public Form MainForm => mainForm;
        /// <summary>Dates and numbers of this thread (and of threads made later) are formatted with the culture.</summary>
        public void SetFormattingCulture(string cultureName) {
            try { var c = CultureInfo.GetCultureInfo(cultureName); Thread.CurrentThread.CurrentCulture = c; CultureInfo.DefaultThreadCurrentCulture = c; }
            catch (CultureNotFoundException) { }
        }
        public override void Start() {
            System.Windows.Forms.Application.ThreadException += (s, e) => HandleException(e.Exception);
            var splash = SplashScreen as DXSplashScreen;
            try { splash?.Show(); Setup(); splash?.SetDescription("Updating the database..."); CheckCompatibility(); }
            finally { splash?.Close(); }
            if (Security != null && !IsLoggedOn && !ShowLogonWindow()) { Exit(); return; }
            ShowStartupWindow();
            if (mainForm != null && !mainForm.IsDisposed) System.Windows.Forms.Application.Run(mainForm);
        }
        /// <summary>The logon dialog: the user name and password are checked by Logon; a failure is shown and the dialog stays.</summary>
        protected override bool ShowLogonWindow() {
            // XAF shows the logon parameters object in a detail view of a popup window; this stub
            // uses a plain form that passes the trimmed user name and the password straight to
            // Logon and turns its exception into the message the form shows.
            using (var f = new LogonForm(Title ?? ApplicationName ?? "Log On", (u, p) => { try { Logon(u, p); return null; } catch (Exception x) { return x.GetBaseException().Message; } }))
                return f.ShowDialog() == DialogResult.OK;
        }
        protected override void ShowStartupWindow() {
            base.ShowStartupWindow();
            mainForm = new MainForm(this, MainWindow);
            MainWindow.Template = mainForm;
            mainForm.Load += (s, e) => mainForm.ShowStartupItem();
        }
        public override void Exit() {
            base.Exit();
            if (mainForm != null && !mainForm.IsDisposed && !mainForm.IsClosing) mainForm.Close();
            System.Windows.Forms.Application.Exit();
        }
        /// <summary>The error goes to a message box (through ShowMessage) and, with its stack, to the error output.</summary>
        public override void HandleException(Exception e) { Console.Error.WriteLine(e); base.HandleException(e); }
        protected override void Dispose(bool disposing) { if (disposing) mainForm?.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>
    /// The window shell's strategy. A view from a navigation item replaces the one in the main window; TargetWindow.Current
    /// replaces the source frame's view; any other view opens in a window of its own (modal for NewModalWindow). Popups are
    /// modal dialogs; errors are message boxes, other messages go to the main window's status bar.
    /// </summary>
    public class WinShowViewStrategy : ShowViewStrategyBase {
        public WinShowViewStrategy(XafApplication application) : base(application) { }
        MainForm Main => (Application as WinApplication)?.MainForm as MainForm;
        internal static Form ActiveOwner => Form.ActiveForm ?? System.Windows.Forms.Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
        protected override Window ShowViewCore(ShowViewParameters parameters, ShowViewSource source) {
            var view = parameters.CreatedView;
            if (parameters.TargetWindow == TargetWindow.Current && source?.SourceFrame != null && !(source.SourceFrame is Window m && m.IsMain)) {
                source.SourceFrame.SetView(view, source.SourceFrame); return source.SourceFrame as Window;
            }
            var shown = source?.SourceFrame?.View;
            if (ShowInMainWindow(view, source)) { WindowHelper.DisposeControl(shown); return (Window)source.SourceFrame; }
            var fromNavigation = source?.SourceAction?.Controller is ShowNavigationItemController && Main != null;
            var w = Application.CreateWindow(parameters.Context ?? TemplateContext.View, parameters.Controllers, false);
            ViewForm form = null;
            if (fromNavigation) w.Template = Main; else w.Template = form = new ViewForm(this, w);
            Windows.Add(w); w.Closed += (s, e) => Windows.Remove(w);
            if (view.ObjectSpace != null) view.ObjectSpace.Committed += (s, e) => RefreshOtherLists(w);
            w.SetView(view, source?.SourceFrame);
            if (fromNavigation) Main.Host(w);
            else if (parameters.TargetWindow == TargetWindow.NewModalWindow) { form.ShowDialog(ActiveOwner); form.Dispose(); }
            else { form.Show(Main); form.Activate(); }
            return w;
        }
        /// <summary>After a commit, the root list views of the other windows whose object spaces hold no changes show the stored data again.</summary>
        void RefreshOtherLists(Window source) {
            var views = Windows.Append(Application.MainWindow).Where(w => w != null && w != source).Select(w => w.View).SelectMany(v => v is DashboardView d ? d.Items.OfType<DashboardViewItem>().Select(i => i.InnerView) : new[] { v });
            foreach (var lv in views.OfType<ListView>().ToList())
                if (lv.IsRoot && lv.ObjectSpace != null && !lv.ObjectSpace.IsModified && lv.ObjectSpace != source.View?.ObjectSpace) lv.ObjectSpace.Refresh();
        }
        public override void ShowPopupWindow(Window popupWindow) {
            using (var f = new PopupForm(this, popupWindow)) { popupWindow.Template = f; f.ShowDialog(ActiveOwner); }
        }
        public override bool AskConfirmation(string message) =>
            MessageBox.Show(ActiveOwner, message, Application.Title ?? Application.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        public override void ShowMessage(MessageOptions options) {
            base.ShowMessage(options);
            if (options.Type == InformationType.Error || Main == null || Main.IsDisposed) MessageBox.Show(ActiveOwner, options.Message, Application.Title ?? Application.ApplicationName,
                MessageBoxButtons.OK, options.Type == InformationType.Error ? MessageBoxIcon.Error : options.Type == InformationType.Warning ? MessageBoxIcon.Warning : MessageBoxIcon.Information);
            else Main.ShowStatus(options);
        }
        public override object CreateViewControls(View view) {
            switch (view) {
                case ListView lv: return (lv.Editor as Editors.GridListEditor)?.CreateControls();
                case DetailView dv: return new DetailViewControl(dv);
                case DashboardView d: return new DashboardViewControl(d);
                default: return null;
            }
        }
        internal void Handle(Exception x) => Application.HandleException(x);
    }
}
namespace DevExpress.ExpressApp.Win.Utils {
    /// <summary>Shows a splash form (a Form type) while the application sets up.</summary>
    public class DXSplashScreen {
        readonly Type formType; Form form;
        /// <summary>
        /// The options argument is dropped, unlike XAF's DXSplashScreen, which uses it to set up
        /// the overlay form it shows.
        /// </summary>
        public DXSplashScreen(Type splashFormType, object options) { formType = splashFormType; }
        public DXSplashScreen(Type splashFormType) : this(splashFormType, null) { }
        public void Show() {
            try { form = typeof(Form).IsAssignableFrom(formType) ? (Form)Activator.CreateInstance(formType) : null; }
            catch (Exception) { form = null; }
            if (form == null) return;
            form.StartPosition = FormStartPosition.CenterScreen; form.TopMost = true; form.Show(); form.Refresh(); System.Windows.Forms.Application.DoEvents();
        }
        public void SetDescription(string text) {
            (form as XtraSplashScreen.SplashScreen)?.ProcessCommand(UpdateSplashCommand.Description, text);
            if (form != null) { form.Refresh(); System.Windows.Forms.Application.DoEvents(); }
        }
        public void Close() { form?.Close(); form?.Dispose(); form = null; }
    }
    public enum UpdateSplashCommand { Caption, Description }
}
namespace DevExpress.ExpressApp.Win.Templates {
    /// <summary>User name and password with OK and Cancel; OK asks the logon check, whose error keeps the dialog open.</summary>
    public class LogonForm : Form {
        readonly TextBox user = new TextBox(), password = new TextBox { UseSystemPasswordChar = true, PasswordChar = '*' };
        readonly Label error = new Label { ForeColor = Color.Firebrick, AutoSize = false };
        public LogonForm(string title, Func<string, string, string> logon) {
            Text = "Log On - " + title; FormBorderStyle = FormBorderStyle.FixedDialog; MaximizeBox = MinimizeBox = false; StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(380, 190); ShowInTaskbar = true;
            var caption = new Label { Text = "Welcome! Please enter your user name and password below.", Location = new Point(16, 12), Size = new Size(350, 32) };
            var l1 = new Label { Text = "User Name:", Location = new Point(16, 54), AutoSize = true };
            var l2 = new Label { Text = "Password:", Location = new Point(16, 86), AutoSize = true };
            user.SetBounds(110, 50, 250, 24); password.SetBounds(110, 82, 250, 24); error.SetBounds(16, 112, 350, 34);
            var ok = new Button { Text = "Log On", DialogResult = DialogResult.None, Location = new Point(190, 150), Size = new Size(80, 28) };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(280, 150), Size = new Size(80, 28) };
            ok.Click += (s, e) => {
                error.Text = ""; Cursor = Cursors.WaitCursor;
                var message = logon(user.Text.Trim(), password.Text);
                Cursor = Cursors.Default;
                if (message == null) { DialogResult = DialogResult.OK; return; }
                error.Text = message; password.Text = ""; password.Focus();
            };
            Controls.AddRange(new Control[] { caption, l1, user, l2, password, error, ok, cancel });
            CancelButton = cancel; KeyPreview = true;
            KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; ok.PerformClick(); } };
            Shown += (s, e) => user.Focus();
        }
        public string UserName => user.Text;
        public string ErrorText => error.Text;
    }
}
namespace DevExpress.ExpressApp.Win.SystemModule { public sealed class SystemWindowsFormsModule : ModuleBase { public SystemWindowsFormsModule() { RequiredModuleTypes.Add(typeof(ExpressApp.SystemModule.SystemModule)); } } }
namespace DevExpress.ExpressApp.Chart.Win { public sealed class ChartWindowsFormsModule : ModuleBase { public ChartWindowsFormsModule() { RequiredModuleTypes.Add(typeof(ChartModule)); } } }
namespace DevExpress.ExpressApp.Notifications.Win { public sealed class NotificationsWindowsFormsModule : ModuleBase { public NotificationsWindowsFormsModule() { RequiredModuleTypes.Add(typeof(NotificationsModule)); } } }
namespace DevExpress.ExpressApp.Validation.Win { public sealed class ValidationWindowsFormsModule : ModuleBase { public ValidationWindowsFormsModule() { RequiredModuleTypes.Add(typeof(ValidationModule)); } } }
namespace DevExpress.ExpressApp.PivotGrid.Win { public sealed class PivotGridWindowsFormsModule : ModuleBase { public PivotGridWindowsFormsModule() { RequiredModuleTypes.Add(typeof(PivotGridModule)); } } }
namespace DevExpress.ExpressApp.ReportsV2.Win {
    public sealed class ReportsWindowsFormsModuleV2 : ModuleBase {
        public ReportsWindowsFormsModuleV2() { RequiredModuleTypes.Add(typeof(ReportsModuleV2)); }
        protected override IEnumerable<Type> GetDeclaredControllerTypes() => new[] { typeof(WinReportServiceController) };
    }
    public class SqlWizardSettings { public bool EnableCustomSql { get; set; } }
    public class XRDesignMdiController { public SqlWizardSettings SqlWizardSettings { get; } = new SqlWizardSettings(); }
    /// <summary>A plain design form, no designer: the report's name, its layout as the preview shows it, and whether its SQL data source wizard allows custom SQL.</summary>
    public class XRDesignForm : Form {
        readonly Label customSql = new Label { Dock = DockStyle.Bottom, Height = 24, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };
        public XRDesignForm(XtraReport report, string name) {
            report.CreateDocument();
            Text = "Report Designer - " + name; Width = 900; Height = 700; StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new System.Drawing.Font("Monospace", 9), Text = string.Join(Environment.NewLine, report.PrintedLines) });
            Controls.Add(customSql);
            KeyPreview = true; KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) Close(); };
        }
        public XRDesignMdiController DesignMdiController { get; } = new XRDesignMdiController();
        protected override void OnLoad(EventArgs e) { customSql.Text = "Custom SQL in the data source wizard: " + (DesignMdiController.SqlWizardSettings.EnableCustomSql ? "enabled" : "disabled"); base.OnLoad(e); }
    }
    public class DesignFormEventArgs : EventArgs { public DesignFormEventArgs(XRDesignForm form) { DesignForm = form; } public XRDesignForm DesignForm { get; } }
    /// <summary>The report service of the window shell: the preview is the report stand-in's preview dialog; "Show Report Designer" opens the report list's selected report in a design form, raising DesignFormCreated first.</summary>
    public class WinReportServiceController : ReportServiceController {
        public WinReportServiceController() {
            var design = new SimpleAction(this, "ShowReportDesignerV2", "RecordEdit") { Caption = "Show Report Designer", TargetObjectType = typeof(Persistent.Base.ReportsV2.IReportDataV2), TargetViewType = ViewType.ListView, SelectionDependencyType = SelectionDependencyType.RequireSingleObject };
            design.Execute += (s, e) => ShowDesigner((Persistent.Base.ReportsV2.IReportDataV2)e.CurrentObject);
        }
        public event EventHandler<DesignFormEventArgs> DesignFormCreated;
        protected override void ShowPreviewCore(XtraReport report) { using (var tool = new ReportPrintTool(report)) tool.ShowPreviewDialog(); }
        protected void OnDesignFormCreated(XRDesignForm form) => DesignFormCreated?.Invoke(this, new DesignFormEventArgs(form));
        void ShowDesigner(Persistent.Base.ReportsV2.IReportDataV2 data) {
            var report = ReportDataProvider.ReportsStorage.LoadReport(ReportDataProvider.ReportsStorage.GetReportContainerHandle(data));
            ReportsModuleV2.FindReportsModule(Application.Modules)?.ReportsDataSourceHelper.SetupBeforePrint(report);
            using (var form = new XRDesignForm(report, data.DisplayName)) { OnDesignFormCreated(form); form.ShowDialog(); }
        }
    }
}
