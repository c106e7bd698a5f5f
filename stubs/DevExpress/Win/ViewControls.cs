// Stand-in for XAF's WinForms property editors and layouts: a detail view as labelled editors, a dashboard view as its items.
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.ConditionalAppearance;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Win.Templates;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.ExpressApp.Win {
    /// <summary>
    /// A detail view: a label and an editor per property editor (a TextEdit for text and numbers, a DateTimePicker, a CheckBox, a
    /// ComboBox of the enum's values, a LookUpEdit of the referenced type's objects in the view's object space), and for a collection its nested
    /// list view's grid under the nested frame's toolbar; any other view item's own control takes the height left. An edit is written to
    /// the object at once (text when the field is left), and every editor shows the object's values again after each change.
    /// </summary>
    public class DetailViewControl : Panel {
        sealed class Row { public PropertyEditor Editor; public Label Label; public Control Control; public Action Read, Flush; public bool Wide; public int Height; public Color? Back, Fore; public FontStyle Styled; }
        readonly DetailView view; readonly List<Row> rows = new List<Row>();
        INotifyPropertyChanged watched; bool updating, writing;
        const int LabelWidth = 180, Gap = 8;
        public DetailViewControl(DetailView view) {
            this.view = view; AutoScroll = true; BackColor = SystemColors.Window;
            SuspendLayout();
            // Rows follow the order of view.Items, one under the other; XAF arranges a detail view
            // by the layout nodes of its application model (groups, tabs and columns), which this
            // stub never reads.
            foreach (var item in view.Items) {
                if (item is ListPropertyEditor lpe) AddCollection(lpe);
                else if (item is PropertyEditor pe) AddEditor(pe);
                else { item.CreateControl(); if (item.Control is Control c) { rows.Add(new Row { Control = c, Wide = true }); Controls.Add(c); } }
            }
            ResumeLayout();
            view.CurrentObjectChanged += OnCurrentObjectChanged;
            if (view.ObjectSpace != null) view.ObjectSpace.Committed += OnCommitted;
            Watch(); ReadAll(null);
        }
        /// <summary>A save may change what the object and its lines show (numbers given on saving).</summary>
        void OnCommitted(object sender, EventArgs e) {
            if (IsDisposed) return;
            ReadAll(null);
            foreach (var r in rows) if (r.Editor is ListPropertyEditor l && l.ListView.Control is Control g) g.Invalidate();
        }
        public DetailView View => view;
        /// <summary>Writes the text being typed in a field (it is written when the field is left otherwise).</summary>
        public void Flush() { foreach (var r in rows.ToList()) r.Flush?.Invoke(); }
        WinShowViewStrategy Strategy => (WinShowViewStrategy)view.Application.ShowViewStrategy;
        void OnCurrentObjectChanged(object sender, EventArgs e) { Watch(); ReadAll(null); }
        void Watch() {
            if (watched != null) watched.PropertyChanged -= OnPropertyChanged;
            watched = view.CurrentObject as INotifyPropertyChanged;
            if (watched != null) watched.PropertyChanged += OnPropertyChanged;
        }
        void OnPropertyChanged(object sender, PropertyChangedEventArgs e) { if (!writing && !IsDisposed) ReadAll(rows.FirstOrDefault(r => r.Control.ContainsFocus)); }
        protected override void Dispose(bool disposing) {
            if (disposing) {
                if (watched != null) watched.PropertyChanged -= OnPropertyChanged;
                view.CurrentObjectChanged -= OnCurrentObjectChanged;
                if (view.ObjectSpace != null) view.ObjectSpace.Committed -= OnCommitted;
            }
            base.Dispose(disposing);
        }
        void ReadAll(Row except) {
            updating = true;
            try { foreach (var r in rows) { if (r != except) r.Read?.Invoke(); Paint(r); } }
            finally { updating = false; }
        }
        /// <summary>The object's DetailView appearance rules on the editor, or its own colours and font style again.</summary>
        void Paint(Row r) {
            if (r.Editor == null || r.Editor is ListPropertyEditor) return;
            var (back, fore, style) = AppearanceRules.For(view.CurrentObject, "DetailView", r.Editor.PropertyName);
            if (r.Back == null) { if (back.IsEmpty && fore.IsEmpty && style == FontStyle.Regular) return; r.Back = r.Control.BackColor; r.Fore = r.Control.ForeColor; }
            r.Control.BackColor = back.IsEmpty ? r.Back.Value : back; r.Control.ForeColor = fore.IsEmpty ? r.Fore.Value : fore;
            if (style != r.Styled) { r.Control.Font = new Font(r.Control.Font, r.Control.Font.Style & ~r.Styled | style); r.Styled = style; }
        }
        object Value(PropertyEditor pe) { try { return pe.CurrentObject == null ? null : pe.PropertyValue; } catch (Exception) { return null; } }
        void Write(Row r, object value) {
            if (updating || view.CurrentObject == null) return;
            writing = true;
            try { r.Editor.PropertyValue = value; }
            catch (Exception x) { Strategy.Handle(x); }
            finally { writing = false; }
            ReadAll(null);
        }
        static bool IsReference(Type t) => !t.IsValueType && t != typeof(string) && XafTypesInfo.Instance.FindTypeInfo(t).IsDomainComponent;
        static bool IsNumber(Type t) => t.IsPrimitive && t != typeof(bool) && t != typeof(char) || t == typeof(decimal);
        static string Edit(object v) {
            switch (v) {
                case null: return "";
                case decimal m: return m.ToString("0.############", CultureInfo.CurrentCulture);
                case double d: return d.ToString("R", CultureInfo.CurrentCulture);
                case float f: return f.ToString("R", CultureInfo.CurrentCulture);
                case IConvertible c when IsNumber(v.GetType()) || v is string: return c.ToString(CultureInfo.CurrentCulture);
                default: return GridView.Display(v);
            }
        }
        void AddEditor(PropertyEditor pe) {
            var t = Nullable.GetUnderlyingType(pe.MemberInfo.MemberType) ?? pe.MemberInfo.MemberType;
            var readOnly = !pe.AllowEdit || !view.AllowEdit;
            var r = new Row { Editor = pe, Label = new Label { Text = pe.Caption + ":", AutoSize = false, TextAlign = ContentAlignment.MiddleRight }, Height = 24 };
            if (t == typeof(bool)) {
                var cb = new CheckBox { Enabled = !readOnly };
                cb.CheckedChanged += (s, e) => Write(r, cb.Checked);
                r.Control = cb; r.Read = () => cb.Checked = Value(pe) is true;
            }
            else if (t.IsEnum && !readOnly) {
                var combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
                combo.Items.AddRange(Enum.GetValues(t).Cast<object>().Select(v => new Choice(v, GridView.Display(v))).ToArray());
                combo.SelectionChangeCommitted += (s, e) => Write(r, (combo.SelectedItem as Choice)?.Value);
                r.Control = combo; r.Read = () => combo.SelectedItem = combo.Items.Cast<Choice>().FirstOrDefault(c => Equals(c.Value, Value(pe)));
            }
            else if (t == typeof(DateTime) && !readOnly) {
                var date = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm", ShowCheckBox = true };
                object Picked() => date.Checked ? date.Value : pe.MemberInfo.MemberType == typeof(DateTime) ? DateTime.MinValue : (object)null;
                date.ValueChanged += (s, e) => Write(r, Picked());
                // Mono's picker raises no ValueChanged when its check box is ticked: the flush before an action writes it.
                r.Flush = () => { if (!Equals(Picked(), Value(pe))) Write(r, Picked()); };
                r.Control = date;
                r.Read = () => { if (Value(pe) is DateTime d && d > DateTimePicker.MinimumDateTime && d < DateTimePicker.MaximumDateTime) { date.Value = d; date.Checked = true; } else date.Checked = false; };
            }
            else if (IsReference(t) && !readOnly) {
                var combo = new LookUpEdit();
                var filled = false;
                void Fill() {
                    if (filled || view.ObjectSpace == null) return;
                    var current = Value(pe);
                    var all = Lookup(pe, t).Select(o => new Choice(o, GridView.Display(o))).OrderBy(c => c.Text, StringComparer.CurrentCultureIgnoreCase).ToList();
                    combo.Items.Clear(); combo.Items.Add(new Choice(null, "(none)")); combo.Items.AddRange(all);
                    combo.SelectedItem = combo.Items.Cast<Choice>().FirstOrDefault(c => ReferenceEquals(c.Value, current)) ?? combo.Items[0];
                    filled = true;
                }
                combo.Enter += (s, e) => { filled = false; Fill(); }; combo.DropDown += (s, e) => Fill();
                combo.SelectionChangeCommitted += (s, e) => Write(r, (combo.SelectedItem as Choice)?.Value);
                r.Control = combo;
                r.Read = () => {
                    var v = Value(pe); filled = false;
                    var c = combo.Items.Cast<Choice>().FirstOrDefault(x => ReferenceEquals(x.Value, v));
                    if (c == null) { combo.Items.Clear(); combo.Items.Add(c = new Choice(v, v == null ? "(none)" : GridView.Display(v))); }
                    combo.SelectedItem = c;
                };
            }
            else {
                var text = new TextEdit { ReadOnly = readOnly || !(t == typeof(string) || IsNumber(t)) };
                if (IsNumber(t)) text.TextAlign = HorizontalAlignment.Right;
                if (text.ReadOnly) text.BackColor = SystemColors.Control;
                r.Flush = () => {
                    if (text.ReadOnly || updating || text.Text == Edit(Value(pe))) return;
                    object v;
                    try { v = t == typeof(string) ? text.Text : string.IsNullOrWhiteSpace(text.Text) ? null : Convert.ChangeType(text.Text.Trim(), t, CultureInfo.CurrentCulture); }
                    catch (Exception x) when (x is FormatException || x is OverflowException || x is InvalidCastException) {
                        MessageBox.Show(FindForm(), "'" + text.Text + "' is not a valid " + pe.Caption + ".", "Invalid value", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        r.Read(); return;
                    }
                    Write(r, v);
                };
                text.Leave += (s, e) => r.Flush();
                text.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; SelectNextControl(text, true, true, true, true); } };
                r.Control = text; r.Read = () => text.Text = Edit(Value(pe));
            }
            pe.Control = r.Control;
            rows.Add(r); Controls.Add(r.Label); Controls.Add(r.Control);
        }
        /// <summary>
        /// A lookup's choices, as XAF narrows them for the object being edited: the collection that DataSourceProperty names, or the
        /// objects that fit DataSourceCriteria or the criteria that DataSourceCriteriaProperty's member gives ('@This.&lt;path&gt;' read from the object).
        /// </summary>
        IEnumerable<object> Lookup(PropertyEditor pe, Type t) {
            var obj = view.CurrentObject;
            var path = pe.MemberInfo.FindAttribute<Persistent.Base.DataSourcePropertyAttribute>()?.DataSourceProperty;
            if (path != null && CriteriaEvaluator.GetValue(obj, path) is IEnumerable list) return list.Cast<object>();
            var criteria = CriteriaOperator.Parse(pe.MemberInfo.FindAttribute<Persistent.Base.DataSourceCriteriaAttribute>()?.DataSourceCriteria);
            var property = pe.MemberInfo.FindAttribute<Persistent.Base.DataSourceCriteriaPropertyAttribute>()?.PropertyName;
            if (property != null && obj != null) criteria = obj.GetType().GetProperty(property, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)?.GetValue(obj) as CriteriaOperator;
            CriteriaParameters.Bind(criteria, s => CriteriaEvaluator.GetValue(obj, s.Substring("@This.".Length)));
            return view.ObjectSpace.GetObjects(t, criteria).Cast<object>();
        }
        bool pending;
        void LinesChanged() {
            if (pending || writing || !IsHandleCreated || IsDisposed) return;
            pending = true;
            BeginInvoke((Action)(() => { pending = false; if (!IsDisposed) ReadAll(rows.FirstOrDefault(r => r.Control.ContainsFocus && !r.Wide)); }));
        }
        void AddCollection(ListPropertyEditor lpe) {
            var box = new GroupBox { Text = lpe.Caption };
            var r = new Row { Editor = lpe, Control = box, Wide = true, Height = 240 };
            try {
                var frame = lpe.Frame;
                var bar = new ActionBar(Strategy);
                bar.Bind(frame);
                if (lpe.ListView.Control is Control grid) { grid.Dock = DockStyle.Fill; box.Controls.Add(grid); }
                // The master's totals over its lines are shown again when a line changes.
                if (lpe.ListView.Editor is Editors.GridListEditor g) g.GridView.DataChanged += (s, e) => LinesChanged();
                box.Controls.Add(bar);
            }
            catch (Exception x) { box.Controls.Add(new Label { Text = x.GetBaseException().Message, Dock = DockStyle.Fill, ForeColor = Color.Firebrick }); }
            lpe.Control = box;
            rows.Add(r); Controls.Add(box);
        }
        protected override void OnLayout(LayoutEventArgs e) {
            base.OnLayout(e);
            if (rows == null) return;
            int y = Gap + AutoScrollPosition.Y, x = Gap + AutoScrollPosition.X, width = Math.Max(300, ClientSize.Width - 2 * Gap - SystemInformation.VerticalScrollBarWidth);
            foreach (var r in rows) {
                if (r.Editor == null) r.Height = Math.Max(240, ClientSize.Height - y - Gap);
                if (r.Wide) r.Control.SetBounds(x, y, width, r.Height);
                else {
                    r.Label.SetBounds(x, y, LabelWidth, r.Height);
                    r.Control.SetBounds(x + LabelWidth + Gap, y, Math.Min(480, width - LabelWidth - Gap), r.Height);
                }
                y += r.Height + (r.Wide ? Gap * 2 : 6);
            }
            AutoScrollMinSize = new Size(0, y - AutoScrollPosition.Y);
        }
        sealed class Choice { public Choice(object value, string text) { Value = value; Text = text; } public object Value { get; } public string Text { get; } public override string ToString() => Text; }
    }

    /// <summary>
    /// The conditional-appearance module: an object's class declares Appearance rules; those whose Context is the view's kind
    /// ("DetailView" or "ListView"), whose TargetItems name the member ('*': every member) and whose Criteria hold for the object give it
    /// their BackColor, FontColor and FontStyle, a rule of higher Priority over a lower one; empty colours and Regular where none says.
    /// </summary>
    static class AppearanceRules {
        static readonly ConcurrentDictionary<Type, (AppearanceAttribute rule, CriteriaOperator criteria)[]> rules = new ConcurrentDictionary<Type, (AppearanceAttribute, CriteriaOperator)[]>();
        public static (Color back, Color fore, FontStyle style) For(object obj, string context, string member) {
            Color back = Color.Empty, fore = Color.Empty; var style = FontStyle.Regular;
            if (obj == null) return (back, fore, style);
            var all = rules.GetOrAdd(obj.GetType(), t => t.GetCustomAttributes(typeof(AppearanceAttribute), true).Cast<AppearanceAttribute>().OrderBy(a => a.Priority).Select(a => (a, CriteriaOperator.Parse(a.Criteria))).ToArray());
            // Only BackColor, FontColor and FontStyle of a matching rule are applied; XAF's
            // Appearance rules can also hide or disable items through Visibility and Enabled,
            // which this method never reads.
            foreach (var (a, c) in all) {
                if (a.Context != context || !(a.TargetItems ?? "").Split(';').Select(i => i.Trim()).Any(i => i == "*" || i == member) || !Holds(c, obj)) continue;
                if (!string.IsNullOrEmpty(a.BackColor)) back = Color.FromName(a.BackColor);
                if (!string.IsNullOrEmpty(a.FontColor)) fore = Color.FromName(a.FontColor);
                if (a.FontStyle != Drawing.DXFontStyle.Regular) style = (FontStyle)(int)a.FontStyle;
            }
            return (back, fore, style);
        }
        static bool Holds(CriteriaOperator c, object o) { try { return CriteriaEvaluator.Fit(c, o); } catch (InvalidOperationException) { return false; } }
    }

    /// <summary>A dashboard view: each item's view, with its frame's toolbar, in a box of its own, one under the other.</summary>
    public class DashboardViewControl : TableLayoutPanel {
        public DashboardViewControl(DashboardView view) {
            var items = view.Items.OfType<DashboardViewItem>().ToList();
            ColumnCount = 1; RowCount = Math.Max(1, items.Count); Dock = DockStyle.Fill;
            ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            foreach (var item in items) {
                RowStyles.Add(new RowStyle(SizeType.Percent, 100f / items.Count));
                var box = new GroupBox { Text = item.Caption ?? item.Id, Dock = DockStyle.Fill };
                try {
                    var frame = item.Frame;
                    var bar = new ActionBar((WinShowViewStrategy)view.Application.ShowViewStrategy);
                    bar.Bind(frame);
                    if (item.InnerView?.Control is Control c) { c.Dock = DockStyle.Fill; box.Controls.Add(c); }
                    box.Controls.Add(bar);
                }
                catch (Exception x) { box.Controls.Add(new Label { Text = x.GetBaseException().Message, Dock = DockStyle.Fill, ForeColor = Color.Firebrick }); }
                item.Control = box;
                Controls.Add(box);
            }
        }
    }
}
