// Stand-in for XAF's WinForms dashboards module: the viewer of a dashboard (a grid per object data source, filled through the
// dashboards module's fill services), a plain designer that makes a new dashboard, and the model's dashboard navigation items.
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.DashboardCommon;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.ExpressApp.Dashboards.Win {
    public enum DashboardDesignerFormStyle { Ribbon, Bars }
    /// <summary>Adds the viewer to the dashboard viewer's detail view, the designer to the New of a dashboard, and the "DashboardNavigationItem" model nodes.</summary>
    public sealed class DashboardsWindowsFormsModule : ModuleBase {
        public DashboardsWindowsFormsModule() { RequiredModuleTypes.Add(typeof(DashboardsModule)); }
        public DashboardDesignerFormStyle? DesignerFormStyle { get; set; }
        public override void Setup(XafApplication application) {
            base.Setup(application);
            ModelNode.NodeKinds["DashboardNavigationItem"] = (id, parent) => new ModelDashboardNavigationItem(id, parent);
        }
        protected override IEnumerable<Type> GetDeclaredControllerTypes() => new[] { typeof(WinNewDashboardController), typeof(DashboardViewerController) };
    }
    /// <summary>A navigation item of the model ("DashboardNavigationItem" in .xafml) that opens the dashboard whose title DashboardTitle names.</summary>
    public class ModelDashboardNavigationItem : ModelNode, IModelDashboardNavigationItem {
        public ModelDashboardNavigationItem(string id, ModelNode parent) : base("DashboardNavigationItem", id, parent) { }
        public string DashboardTitle { get => GetValue<string>("DashboardTitle"); set => SetValue("DashboardTitle", value); }
    }
    /// <summary>New of a dashboard: the designer makes it; saved there, it is committed and the list shows it.</summary>
    public class WinNewDashboardController : NewDashboardController {
        protected override void ProcessObjectCreating(ObjectCreatingEventArgs e) {
            e.Cancel = true;
            var data = (IDashboardData)e.ObjectSpace.CreateObject(e.ObjectType);
            using (var designer = new DashboardDesignerForm(Application, data))
                if (designer.ShowDialog(Form.ActiveForm) != DialogResult.OK) return;
            e.ObjectSpace.CommitChanges();
            ObjectSpace.Refresh(); View.Refresh();
        }
    }
    /// <summary>In the dashboard viewer's detail view, the "DashboardViewer" item (the viewer of the view's dashboard) takes the place of the member editors.</summary>
    public class DashboardViewerController : ObjectViewController<DetailView, IDashboardData> {
        public DashboardViewerController() { TargetViewId = DashboardsModule.DashboardDetailViewName; }
        protected override void OnActivated() {
            base.OnActivated();
            if (View.FindItem(DashboardsModule.DashboardViewItemId) != null) return;
            View.Items.Clear(); View.Items.Add(new DashboardViewerViewItem(View));
        }
    }
    public class DashboardViewerViewItem : ViewItem {
        public DashboardViewerViewItem(DetailView view) : base(view, DashboardsModule.DashboardViewItemId) { }
        protected override object CreateControlCore() {
            var data = (IDashboardData)View.CurrentObject;
            var viewer = new DashboardViewer();
            DashboardsModule.DataProvider.AttachViewService(viewer.Services, data);
            viewer.Dashboard = data.LoadDashboard();
            return viewer;
        }
    }
    /// <summary>
    /// The viewer of a dashboard: a grid per object data source, filled through the IObjectDataSourceCustomFillService of its
    /// Services; the columns are the browsable properties of the data (collections left out), shown as the list views show them.
    /// </summary>
    public class DashboardViewer : TableLayoutPanel {
        Dashboard dashboard;
        public DashboardViewer() { Dock = DockStyle.Fill; ColumnCount = 1; }
        public ServiceContainer Services { get; } = new ServiceContainer();
        public Dashboard Dashboard {
            get => dashboard;
            set {
                dashboard = value;
                Controls.Clear(); RowStyles.Clear();
                var sources = value?.DataSources ?? new List<DashboardObjectDataSource>();
                RowCount = Math.Max(1, sources.Count);
                foreach (var source in sources) {
                    RowStyles.Add(new RowStyle(SizeType.Percent, 100f / sources.Count));
                    var box = new GroupBox { Text = source.Name, Dock = DockStyle.Fill };
                    try { box.Controls.Add(Grid(source.Fill((IObjectDataSourceCustomFillService)Services.GetService(typeof(IObjectDataSourceCustomFillService))))); }
                    catch (Exception x) { box.Controls.Add(new Label { Text = x.GetBaseException().Message, Dock = DockStyle.Fill, ForeColor = Color.Firebrick }); }
                    Controls.Add(box);
                }
            }
        }
        static DataGridView Grid(object data) {
            var grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false, BackgroundColor = SystemColors.Window };
            foreach (PropertyDescriptor p in (data as ITypedList)?.GetItemProperties(null) ?? new PropertyDescriptorCollection(null))
                if (p.IsBrowsable && (p.PropertyType == typeof(string) || !typeof(IEnumerable).IsAssignableFrom(p.PropertyType)))
                    grid.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = p.Name, HeaderText = (p as XafPropertyDescriptor)?.MemberInfo.DisplayName ?? p.DisplayName });
            grid.CellFormatting += (s, e) => { e.Value = GridView.Display(e.Value); e.FormattingApplied = true; };
            grid.DataSource = data;
            return grid;
        }
        protected override void Dispose(bool disposing) {
            if (disposing) { dashboard?.Dispose(); (Services.GetService(typeof(IObjectDataSourceCustomFillService)) as IDisposable)?.Dispose(); }
            base.Dispose(disposing);
        }
    }
    /// <summary>
    /// The designer of a new dashboard: its title and the types visible in dashboards; each checked type is an object data source of
    /// the dashboard, previewed through the designer's fill service. Save writes the dashboard to its data.
    /// </summary>
    public class DashboardDesignerForm : Form {
        public DashboardDesignerForm(XafApplication application, IDashboardData data) {
            Text = "Dashboard Designer"; Size = new Size(900, 600); StartPosition = FormStartPosition.CenterParent;
            var title = new TextBox { Dock = DockStyle.Fill, Text = data.Title };
            var top = new Panel { Dock = DockStyle.Top, Height = 30, Padding = new Padding(4) };
            top.Controls.Add(title); top.Controls.Add(new Label { Text = "Title:", Dock = DockStyle.Left, Width = 60, TextAlign = ContentAlignment.MiddleLeft });
            var captions = DashboardsVisibleTypesProvider.GetTypesCaptions(application).OrderBy(c => c.Value).ToList();
            var types = new CheckedListBox { Dock = DockStyle.Left, Width = 220, CheckOnClick = true };
            types.Items.AddRange(captions.Select(c => (object)c.Value).ToArray());
            var viewer = new DashboardViewer();
            DashboardsModule.DataProvider.AttachService(viewer.Services, data);
            Dashboard Build() {
                var d = new Dashboard(); d.Title.Text = title.Text;
                d.DataSources.AddRange(types.CheckedIndices.Cast<int>().Select((i, n) => new DashboardObjectDataSource { Name = captions[i].Value, ComponentName = "dashboardObjectDataSource" + (n + 1), DataSource = captions[i].Key }));
                return d;
            }
            types.ItemCheck += (s, e) => BeginInvoke((Action)(() => viewer.Dashboard = Build()));
            var save = new Button { Text = "Save" }; var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            save.Click += (s, e) => { data.SaveDashboard(Build()); DialogResult = DialogResult.OK; };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
            buttons.Controls.AddRange(new Control[] { cancel, save });
            Controls.AddRange(new Control[] { viewer, types, top, buttons });
            CancelButton = cancel;
        }
    }
}
