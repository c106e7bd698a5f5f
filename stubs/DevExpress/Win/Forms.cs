// Stand-in for XAF's WinForms templates: the main window (navigation, toolbar, view area, status bar), view windows, popup dialogs and the action toolbar.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.XtraGrid;

namespace DevExpress.ExpressApp.Win.Templates {
    /// <summary>
    /// A toolbar of the actions of one or more frames: a button per SimpleAction and PopupWindowShowAction, a drop-down of the
    /// items of a SingleChoiceAction (a plain button when it has one item), a text box and button per ParametrizedAction.
    /// Each item follows its action's Active (shown) and Enabled; running one first ends the editing in its form.
    /// </summary>
    public class ActionBar : ToolStrip {
        static readonly string[] order = { "ObjectsCreation", "Save", "Edit", "RecordEdit", "View", "Reports", "Export", "Tools", "Filters", "Options", "Unspecified", "", "PopupActions", "Close" };
        readonly WinShowViewStrategy strategy; readonly Func<ActionBase, bool> filter;
        readonly Dictionary<ActionBase, ToolStripItem[]> items = new Dictionary<ActionBase, ToolStripItem[]>();
        readonly List<(ToolStripSeparator separator, List<ActionBase> group)> separators = new List<(ToolStripSeparator, List<ActionBase>)>();
        public ActionBar(WinShowViewStrategy strategy, Func<ActionBase, bool> filter = null) {
            this.strategy = strategy; this.filter = filter ?? (a => true);
            GripStyle = ToolStripGripStyle.Hidden; Dock = DockStyle.Top; ImageScalingSize = new Size(16, 16); Padding = new Padding(4, 2, 4, 2);
            LayoutStyle = ToolStripLayoutStyle.Flow; AutoSize = true;
        }
        public IEnumerable<ActionBase> Actions => items.Keys;
        public ToolStripItem[] ItemsOf(ActionBase action) => items.TryGetValue(action, out var i) ? i : new ToolStripItem[0];
        /// <summary>Navigation is the tree, OK/Cancel are dialog buttons; a root list view (not edited in place) has no Save or Cancel.</summary>
        static bool Shown(ActionBase a) => !(a.Controller is ShowNavigationItemController) && !(a.Controller is DialogController) && !(a.Controller is ModificationsController && a.Controller.Frame?.View is ListView);
        public void Bind(params Frame[] frames) {
            Unbind();
            SuspendLayout();
            var actions = frames.Where(f => f != null).SelectMany(f => f.Actions).Where(a => Shown(a) && filter(a)).Distinct().ToList();
            var groups = actions.GroupBy(a => Array.IndexOf(order, a.Category ?? "") is int i && i >= 0 ? i : Array.IndexOf(order, "")).OrderBy(g => g.Key).ToList();
            foreach (var g in groups) {
                if (Items.Count > 0) { var s = new ToolStripSeparator(); Items.Add(s); separators.Add((s, g.ToList())); }
                foreach (var a in g) { var made = Make(a); items[a] = made; Items.AddRange(made); a.Changed += OnChanged; Update(a); }
            }
            UpdateSeparators();
            ResumeLayout();
        }
        public void Unbind() { foreach (var a in items.Keys) a.Changed -= OnChanged; items.Clear(); separators.Clear(); Items.Clear(); }
        protected override void Dispose(bool disposing) { if (disposing) Unbind(); base.Dispose(disposing); }
        void OnChanged(object sender, EventArgs e) {
            if (IsDisposed) return;
            if (InvokeRequired) { BeginInvoke((Action)(() => OnChanged(sender, e))); return; }
            Update((ActionBase)sender); UpdateSeparators();
        }
        void UpdateSeparators() {
            var first = true;
            foreach (var (s, g) in separators) { var any = g.Any(a => a.Active); s.Visible = any && !first; first &= !any; }
            if (separators.Count > 0) separators[0].separator.Visible = items.Keys.Except(separators.SelectMany(x => x.group)).Any(a => a.Active) && separators[0].group.Any(a => a.Active);
        }
        ToolStripItem[] Make(ActionBase a) {
            switch (a) {
                case ParametrizedAction p:
                    // No border: Mono paints a focused box's border through its parent toolbar, which a wrapped toolbar doesn't give it (NullReferenceException).
                    var box = new ToolStripTextBox { AutoSize = false, Width = 160, ToolTipText = p.ToolTip ?? p.Caption, BorderStyle = BorderStyle.None };
                    GC.SuppressFinalize(box); // Mono's control host disposes its text box from the finalizer, after the box's parents are gone; the toolbar disposes it.
                    var go = new ToolStripButton(p.ShortCaption ?? p.Caption) { ToolTipText = p.ToolTip };
                    go.Click += (s, e) => Run(() => p.DoExecute(box.Text));
                    box.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; Run(() => p.DoExecute(box.Text)); } };
                    return new ToolStripItem[] { box, go };
                case SingleChoiceAction c:
                    var drop = new ToolStripDropDownButton(c.Caption) { ToolTipText = c.ToolTip };
                    drop.Click += (s, e) => { if (SingleLeaf(c) is ChoiceActionItem only) Run(() => c.DoExecute(only)); };
                    return new ToolStripItem[] { drop };
                case PopupWindowShowAction w:
                    var popup = new ToolStripButton(w.Caption + "...") { ToolTipText = w.ToolTip };
                    popup.Click += (s, e) => Run(() => w.ShowPopupWindow());
                    return new ToolStripItem[] { popup };
                case SimpleAction sa:
                    var button = new ToolStripButton(sa.Caption) { ToolTipText = sa.ToolTip };
                    button.Click += (s, e) => Run(() => sa.DoExecute());
                    return new ToolStripItem[] { button };
                default: return new ToolStripItem[0];
            }
        }
        static IEnumerable<ChoiceActionItem> Visible(IEnumerable<ChoiceActionItem> list) => list.Where(i => i.IsVisible);
        static ChoiceActionItem SingleLeaf(SingleChoiceAction c) { var v = Visible(c.Items).ToList(); return v.Count == 1 && !Visible(v[0].Items).Any() ? v[0] : null; }
        void Update(ActionBase a) {
            if (!items.TryGetValue(a, out var made)) return;
            foreach (var i in made) { i.Visible = a.Active; i.Enabled = a.Enabled; }
            if (a is SingleChoiceAction c && made[0] is ToolStripDropDownButton drop) {
                drop.DropDownItems.Clear();
                var only = SingleLeaf(c);
                drop.ShowDropDownArrow = only == null;
                if (only == null) Fill(drop.DropDownItems, c, c.Items);
                drop.Enabled = a.Enabled && Visible(c.Items).Any();
            }
        }
        void Fill(ToolStripItemCollection target, SingleChoiceAction c, IEnumerable<ChoiceActionItem> list) {
            foreach (var item in Visible(list)) {
                var m = new ToolStripMenuItem(item.Caption ?? item.Id) { Enabled = item.Enabled, ToolTipText = item.ToolTip, Checked = c.ItemType == SingleChoiceActionItemType.ItemIsMode && c.SelectedItem == item };
                if (Visible(item.Items).Any()) Fill(m.DropDownItems, c, item.Items);
                else { var it = item; m.Click += (s, e) => Run(() => { c.SelectedItem = it; c.DoExecute(it); }); }
                target.Add(m);
            }
        }
        /// <summary>Ends the cell and field editing of the toolbar's form, then runs the action; an error is shown.</summary>
        void Run(Action action) {
            try { FlushEdits(FindForm()); action(); }
            catch (Exception x) { strategy.Handle(x); }
        }
        /// <summary>Writes what is being typed (a grid cell, a detail view's text field) to its object.</summary>
        internal static void FlushEdits(Control root) {
            if (root == null) return;
            foreach (var c in Descendants(root)) if (c is GridControl g && g.IsCurrentCellInEditMode) g.EndEdit(); else if (c is DetailViewControl d) d.Flush();
        }
        static IEnumerable<Control> Descendants(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Descendants(x)));
    }

    /// <summary>Shows the control of a frame's view, following the frame's view changes.</summary>
    public class ViewHost : Panel {
        Frame frame;
        public ViewHost() { Dock = DockStyle.Fill; }
        public Frame Frame => frame;
        public void Bind(Frame f) {
            if (frame != null) frame.ViewChanged -= OnViewChanged;
            frame = f;
            if (f != null) f.ViewChanged += OnViewChanged;
            OnViewChanged(this, EventArgs.Empty);
        }
        void OnViewChanged(object sender, EventArgs e) {
            SuspendLayout(); Controls.Clear();
            if (frame?.View?.Control is Control c) { c.Dock = DockStyle.Fill; Controls.Add(c); }
            ResumeLayout();
        }
        /// <summary>Takes the shown control out (it is not disposed with the host).</summary>
        public Control Release() { var c = Controls.Cast<Control>().FirstOrDefault(); Bind(null); return c; }
        protected override void Dispose(bool disposing) { if (disposing && frame != null) { frame.ViewChanged -= OnViewChanged; frame = null; } base.Dispose(disposing); }
    }

    static class WindowHelper {
        public static string Title(View v) {
            if (v == null) return "";
            var caption = v.Caption;
            if (v is DetailView d && d.CurrentObject != null) { var text = XtraGrid.Views.Grid.GridView.Display(d.CurrentObject); if (!string.IsNullOrEmpty(text) && text != caption) caption += " - " + text; }
            return caption;
        }
        /// <summary>A root view with unsaved changes asks Save / Discard / Cancel; false keeps the window.</summary>
        public static bool ConfirmClose(WinShowViewStrategy strategy, Window w) {
            if (!(w?.View is ObjectView v) || !v.IsRoot || v.ObjectSpace?.IsModified != true) return true;
            var answer = MessageBox.Show(WinShowViewStrategy.ActiveOwner, "Do you want to save changes?", WindowHelper.Title(v), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            if (answer == DialogResult.Cancel) return false;
            try { if (answer == DialogResult.Yes) v.ObjectSpace.CommitChanges(); else v.ObjectSpace.Rollback(); return true; }
            catch (Exception x) { strategy.Handle(x); return false; }
        }
        public static void DisposeControl(View v) { if (v?.Control is Control c && !c.IsDisposed) c.Dispose(); }
    }

    /// <summary>The main window: the navigation tree, the toolbar of the shown view's and the main window's actions, the view area and a status bar.</summary>
    public class MainForm : Form {
        readonly WinApplication app; readonly Window main; readonly WinShowViewStrategy strategy;
        /// <summary>
        /// Navigation here is a plain WinForms TreeView filled from the navigation action's items,
        /// unlike XAF's WinForms main form templates, which show navigation with DevExpress
        /// navigation controls rather than a TreeView.
        /// </summary>
        readonly TreeView navigation = new TreeView { Dock = DockStyle.Fill, HideSelection = false, FullRowSelect = true, ShowLines = false, BorderStyle = BorderStyle.None };
        readonly ActionBar bar; readonly ViewHost host = new ViewHost();
        readonly ToolStripStatusLabel message = new ToolStripStatusLabel { Spring = true, TextAlign = ContentAlignment.MiddleLeft }, user = new ToolStripStatusLabel();
        readonly Timer clear = new Timer();
        readonly ShowNavigationItemController nav;
        Window hosted; bool filling;
        public MainForm(WinApplication application, Window mainWindow) {
            app = application; main = mainWindow; strategy = (WinShowViewStrategy)app.ShowViewStrategy;
            Text = app.Title ?? app.Model?.Title ?? app.ApplicationName; Size = new Size(1200, 780); StartPosition = FormStartPosition.CenterScreen;
            bar = new ActionBar(strategy);
            var split = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel1 };
            var navTitle = new Label { Text = "Navigation", Dock = DockStyle.Top, Height = 24, TextAlign = ContentAlignment.MiddleLeft, Font = new Font(Font, FontStyle.Bold), Padding = new Padding(4, 0, 0, 0) };
            split.Panel1.Controls.Add(navigation); split.Panel1.Controls.Add(navTitle);
            split.Panel2.Controls.Add(host);
            var status = new StatusStrip(); status.Items.Add(message); status.Items.Add(user);
            Controls.Add(split); Controls.Add(bar); Controls.Add(status);
            Load += (s, e) => { split.SplitterDistance = 240; };
            user.Text = SecuritySystem.CurrentUserName is string n ? "User: " + n : "";
            clear.Tick += (s, e) => { clear.Stop(); message.Text = ""; };
            nav = main.GetController<ShowNavigationItemController>();
            if (nav != null) nav.ItemsInitialized += (s, e) => FillNavigation();
            FillNavigation();
            navigation.AfterSelect += (s, e) => { if (!filling && e.Action != TreeViewAction.Unknown) Navigate(e.Node?.Tag as ChoiceActionItem); };
            navigation.NodeMouseClick += (s, e) => { if (e.Node == navigation.SelectedNode && e.Node.Tag is ChoiceActionItem i && i.Data != null && (hosted ?? main).View == null) Navigate(i); };
            bar.Bind(main); host.Bind(main);
            main.ViewChanged += (s, e) => { if (hosted == null) { bar.Bind(main); Text = Caption(main); } };
            FormClosing += (s, e) => {
                IsClosing = true;
                if (!WindowHelper.ConfirmClose(strategy, hosted ?? main)) { e.Cancel = true; IsClosing = false; return; }
                foreach (var w in strategy.Windows.ToList()) if (w != hosted) w.Close();
                hosted?.Close(); main.Close();
            };
        }
        internal bool IsClosing { get; private set; }
        public Window HostedWindow => hosted;
        public TreeView Navigation => navigation;
        public ActionBar ActionBar => bar;
        void FillNavigation() {
            filling = true;
            navigation.BeginUpdate(); navigation.Nodes.Clear();
            if (nav != null) Add(navigation.Nodes, nav.ShowNavigationItemAction.Items);
            navigation.ExpandAll(); navigation.EndUpdate();
            filling = false;
        }
        static void Add(TreeNodeCollection target, IEnumerable<ChoiceActionItem> items) {
            foreach (var i in items.Where(i => i.IsVisible)) { var n = target.Add(i.Caption ?? i.Id); n.Tag = i; Add(n.Nodes, i.Items); }
        }
        IEnumerable<TreeNode> AllNodes(TreeNodeCollection nodes) => nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(AllNodes(n.Nodes)));
        /// <summary>Shows a navigation item's view here, once the shown view may be left.</summary>
        public void Navigate(ChoiceActionItem item) {
            if (item?.Data == null || nav == null) return;
            if (!WindowHelper.ConfirmClose(strategy, hosted ?? main)) return;
            try { ActionBar.FlushEdits(this); nav.ShowNavigationItemAction.DoExecute(item); } catch (Exception x) { strategy.Handle(x); }
            filling = true; navigation.SelectedNode = AllNodes(navigation.Nodes).FirstOrDefault(n => n.Tag == item); filling = false;
        }
        /// <summary>The model's startup navigation item, else the first item with a view.</summary>
        public void ShowStartupItem() {
            if (nav == null) return;
            var id = app.Model?.NavigationItems.StartupNavigationItem;
            var item = (id == null ? null : nav.ShowNavigationItemAction.Items.Find(id)) ?? AllNodes(navigation.Nodes).Select(n => (ChoiceActionItem)n.Tag).FirstOrDefault(i => i.Data != null);
            Navigate(item);
        }
        /// <summary>Puts a window's view in the view area (the one shown before closes); the toolbar shows its actions and the main window's.</summary>
        public void Host(Window w) {
            var old = hosted; hosted = w;
            host.Bind(w); bar.Bind(w, main);
            w.ViewChanged += (s, e) => { if (hosted == w) Text = Caption(w); };
            w.Closed += (s, e) => { if (hosted == w) { hosted = null; host.Release()?.Dispose(); bar.Bind(main); host.Bind(main); Text = Caption(main); } };
            var oldView = old?.View;
            if (old != null) { old.Close(); WindowHelper.DisposeControl(oldView); }
            Text = Caption(w);
        }
        string Caption(Window w) { var t = app.Title ?? app.Model?.Title ?? app.ApplicationName; var v = WindowHelper.Title(w?.View); return string.IsNullOrEmpty(v) ? t : v + " - " + t; }
        /// <summary>
        /// In this stub a message is only set as status bar text in the message's type colour and
        /// cleared by a timer; XAF on WinForms shows such messages as notifications, such as a
        /// toast or an alert.
        /// </summary>
        public void ShowStatus(MessageOptions o) {
            message.Text = o.Message;
            message.ForeColor = o.Type == InformationType.Warning ? Color.DarkOrange : o.Type == InformationType.Success ? Color.DarkGreen : SystemColors.ControlText;
            clear.Stop(); if (o.Duration > 0) { clear.Interval = Math.Max(1000, o.Duration); clear.Start(); }
        }
        public string StatusText => message.Text;
        protected override void Dispose(bool disposing) { if (disposing) clear.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>A window of its own for a view, with the toolbar of the window's actions; it closes with its Window.</summary>
    public class ViewForm : Form {
        readonly Window window; readonly ActionBar bar; readonly ViewHost host = new ViewHost();
        public ViewForm(WinShowViewStrategy strategy, Window window) {
            this.window = window;
            Size = new Size(980, 700); StartPosition = FormStartPosition.CenterScreen; ShowInTaskbar = true;
            bar = new ActionBar(strategy); bar.Bind(window); host.Bind(window);
            Controls.Add(host); Controls.Add(bar);
            window.ViewChanged += (s, e) => Text = WindowHelper.Title(window.View);
            Text = WindowHelper.Title(window.View);
            window.Closed += (s, e) => { if (!IsDisposed && !Disposing) Close(); };
            FormClosing += (s, e) => {
                if (window.IsClosed) return;
                if (!WindowHelper.ConfirmClose(strategy, window) || !window.Close()) e.Cancel = true;
            };
            FormClosed += (s, e) => bar.Unbind();
            Shown += (s, e) => Text = WindowHelper.Title(window.View);
        }
        public Window Window => window;
        public ActionBar ActionBar => bar;
    }

    /// <summary>A popup window as a modal dialog: its view's actions, and OK and Cancel running the DialogController's; an error keeps it open.</summary>
    public class PopupForm : Form {
        readonly Window window; readonly ActionBar bar; readonly ViewHost host = new ViewHost();
        public PopupForm(WinShowViewStrategy strategy, Window window) {
            this.window = window;
            var dialog = window.GetController<DialogController>();
            Text = WindowHelper.Title(window.View); Size = new Size(860, 600); StartPosition = FormStartPosition.CenterParent; MinimizeBox = false; ShowInTaskbar = false;
            bar = new ActionBar(strategy, a => !(a.Controller is CloseWindowController) && !(a.Controller is ModificationsController)); bar.Bind(window); host.Bind(window);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 44, FlowDirection = FlowDirection.RightToLeft, Padding = new Padding(6) };
            var cancel = new Button { Text = dialog?.CancelAction.Caption ?? "Cancel", Width = 110, Height = 30 };
            var ok = new Button { Text = dialog?.AcceptAction.Caption ?? "OK", Width = 110, Height = 30 };
            buttons.Controls.Add(cancel); buttons.Controls.Add(ok);
            Controls.Add(host); Controls.Add(bar); Controls.Add(buttons);
            ok.Click += (s, e) => {
                try { ActionBar.FlushEdits(this); if (dialog != null) dialog.AcceptAction.DoExecute(); else window.Close(); }
                catch (Exception x) { strategy.Handle(x); }
                if (window.IsClosed) DialogResult = DialogResult.OK;
            };
            cancel.Click += (s, e) => {
                try { if (dialog != null) dialog.CancelAction.DoExecute(); } catch (Exception x) { strategy.Handle(x); }
                if (!window.IsClosed) window.Close();
                DialogResult = DialogResult.Cancel;
            };
            window.Closed += (s, e) => { if (!IsDisposed && Visible && DialogResult == DialogResult.None) DialogResult = DialogResult.OK; };
            FormClosing += (s, e) => {
                if (window.IsClosed) return;
                try { if (dialog != null) dialog.CancelAction.DoExecute(); } catch (Exception x) { strategy.Handle(x); }
                if (!window.IsClosed) window.Close();
            };
            FormClosed += (s, e) => bar.Unbind();
        }
        public Window Window => window;
    }
}
