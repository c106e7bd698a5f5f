// Stand-in for XtraGrid (GridControl, GridView) and XAF's GridListEditor/XafGridView: a row model over a list view's collection, shown in a DataGridView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Editors;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Columns { public class GridColumn { public string FieldName { get; set; } public string Caption { get; set; } } }
namespace DevExpress.XtraGrid.Views.Base {
    public class CustomColumnDataEventArgs : EventArgs {
        public CustomColumnDataEventArgs(GridColumn column, int listSourceRowIndex, object value, bool isGetData) { Column = column; ListSourceRowIndex = listSourceRowIndex; Value = value; IsGetData = isGetData; }
        public GridColumn Column { get; } public int ListSourceRowIndex { get; } public bool IsGetData { get; } public bool IsSetData => !IsGetData; public object Value { get; set; }
    }
    public delegate void CustomColumnDataEventHandler(object sender, CustomColumnDataEventArgs e);
}
namespace DevExpress.XtraGrid {
    /// <summary>The grid control: a DataGridView in virtual mode whose cells come from its GridView.</summary>
    public class GridControl : DataGridView {
        public const int InvalidRowHandle = -2147483648, NewItemRowHandle = -2147483647;
        public GridControl() { VirtualMode = true; AllowUserToAddRows = false; AllowUserToDeleteRows = false; AllowUserToResizeRows = false; SelectionMode = DataGridViewSelectionMode.FullRowSelect; BackgroundColor = SystemColors.Window; }
        public GridView MainView { get; internal set; }
    }
}
namespace DevExpress.XtraGrid.Views.Grid {
    public class IndicatorObjectInfoArgs { public string DisplayText { get; set; } }
    public class RowIndicatorCustomDrawEventArgs : EventArgs {
        public RowIndicatorCustomDrawEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; } public IndicatorObjectInfoArgs Info { get; } = new IndicatorObjectInfoArgs(); public bool Handled { get; set; }
    }
    public delegate void RowIndicatorCustomDrawEventHandler(object sender, RowIndicatorCustomDrawEventArgs e);
    /// <summary>
    /// AllowFilter is never read, so this stub has no column filtering, unlike XtraGrid, where it
    /// puts filter buttons in the column headers; AllowSort is read by the header-click sorting and
    /// by ApplyAppearance.
    /// </summary>
    public class GridOptionsCustomization { public bool AllowSort { get; set; } = true; public bool AllowFilter { get; set; } = true; }
    /// <summary>
    /// All three options default to false here, and only EnableAppearanceOddRow is read; XtraGrid
    /// shows the group panel by default, while this stub draws neither a group panel nor a footer.
    /// </summary>
    public class GridOptionsView { public bool EnableAppearanceOddRow { get; set; } public bool ShowGroupPanel { get; set; } public bool ShowFooter { get; set; } }
    public class GridViewAppearances {
        public AppearanceObject Row { get; } = new AppearanceObject(); public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject FocusedCell { get; } = new AppearanceObject(); public AppearanceObject FocusedRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject(); public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        internal IEnumerable<AppearanceObject> All => new[] { Row, OddRow, FocusedCell, FocusedRow, HeaderPanel, FooterPanel };
    }

    /// <summary>
    /// Rows (in the order shown, row handle = index) with a column per visible member of the row type. Cells are read and
    /// written through the members, headless or in the GridControl it makes. GridControl's InvalidRowHandle / NewItemRowHandle focus no row.
    /// </summary>
    public class GridView {
        List<object> rows; int focused = GridControl.InvalidRowHandle; bool sortAscending = true; string sortField;
        readonly List<INotifyPropertyChanged> watched = new List<INotifyPropertyChanged>();
        public GridView() { foreach (var a in Appearance.All) a.Changed += (s, e) => ApplyAppearance(); }
        public object DataSource { get; set; }
        public GridControl GridControl { get; private set; }
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public int IndicatorWidth { get => GridControl?.RowHeadersWidth ?? indicatorWidth; set { indicatorWidth = value; if (GridControl != null && value > 4) GridControl.RowHeadersWidth = value; } }
        int indicatorWidth = -1;
        public event RowIndicatorCustomDrawEventHandler CustomDrawRowIndicator;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event EventHandler FocusedRowChanged, SelectionChanged;

        protected virtual IList LoadRows() => DataSource as IList ?? (DataSource as IListSource)?.GetList() ?? new object[0];
        protected virtual ITypeInfo RowTypeInfo => XafTypesInfo.Instance.FindTypeInfo(Rows.FirstOrDefault()?.GetType());
        protected virtual bool IsEditable => true;
        internal List<object> Rows => rows ?? (rows = Sorted(LoadRows().Cast<object>()).ToList());
        public int DataRowCount => Rows.Count;
        /// <summary>
        /// This stub has no group rows and no new-item row, so RowCount always equals DataRowCount,
        /// unlike XtraGrid, where RowCount also counts the visible group rows.
        /// </summary>
        public int RowCount => Rows.Count;
        public object GetRow(int rowHandle) => rowHandle >= 0 && rowHandle < Rows.Count ? Rows[rowHandle] : null;
        /// <summary>
        /// Takes the row object and gives -1 when it is absent, unlike XtraGrid, whose GetRowHandle
        /// takes a data source index and gives InvalidRowHandle when no row matches.
        /// </summary>
        public int GetRowHandle(object row) => Rows.IndexOf(row);
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        IMemberInfo Member(string fieldName) => RowTypeInfo?.FindMember(fieldName);
        public object GetRowCellValue(int rowHandle, string fieldName) { var r = GetRow(rowHandle); return r == null ? null : Member(fieldName)?.GetValue(r); }
        /// <summary>A cell of the data source's row at this index, whatever the grid's sorting.</summary>
        public object GetListSourceRowCellValue(int listSourceRowIndex, string fieldName) { var l = LoadRows(); return listSourceRowIndex >= 0 && listSourceRowIndex < l.Count ? Member(fieldName)?.GetValue(l[listSourceRowIndex]) : null; }
        public void SetRowCellValue(int rowHandle, string fieldName, object value) {
            var r = GetRow(rowHandle) ?? throw new ArgumentOutOfRangeException(nameof(rowHandle));
            (Member(fieldName) ?? throw new ArgumentException("No member " + fieldName + ".")).SetValue(r, value);
            if (GridControl != null && rowHandle < GridControl.RowCount) GridControl.InvalidateRow(rowHandle);
        }
        public int FocusedRowHandle {
            get => GridControl?.CurrentCell != null ? GridControl.CurrentCell.RowIndex : focused;
            set {
                focused = value;
                if (GridControl != null) {
                    if (value >= 0 && value < GridControl.RowCount && GridControl.ColumnCount > 0) GridControl.CurrentCell = GridControl.Rows[value].Cells[FirstVisibleColumn()];
                    else { GridControl.CurrentCell = null; }
                }
                // Raised on every set, even to the handle already focused, and with a grid the
                // CurrentCell change raises it a second time through CurrentCellChanged; XtraGrid
                // raises FocusedRowChanged only when the focus moves to another row.
                FocusedRowChanged?.Invoke(this, EventArgs.Empty);
            }
        }
        int FirstVisibleColumn() => GridControl.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Visible)?.Index ?? 0;
        public int[] GetSelectedRows() => GridControl == null ? (focused >= 0 ? new[] { focused } : new int[0]) : GridControl.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();
        public void ClearSelection() { GridControl?.ClearSelection(); SelectionChanged?.Invoke(this, EventArgs.Empty); }
        public void SelectRow(int rowHandle) { if (GridControl != null && rowHandle >= 0 && rowHandle < GridControl.RowCount) GridControl.Rows[rowHandle].Selected = true; }
        public void ShowEditor() { if (GridControl?.CurrentCell != null && !GridControl.CurrentCell.ReadOnly) GridControl.BeginEdit(true); }
        public void CloseEditor() => GridControl?.EndEdit();
        public void RefreshData() { rows = null; Bind(); DataChanged?.Invoke(this, EventArgs.Empty); }
        public void RefreshRow(int rowHandle) { if (GridControl != null && rowHandle >= 0 && rowHandle < GridControl.RowCount) GridControl.InvalidateRow(rowHandle); }

        IEnumerable<object> Sorted(IEnumerable<object> list) {
            var m = sortField == null ? null : XafTypesInfo.Instance.FindTypeInfo(list.FirstOrDefault()?.GetType())?.FindMember(sortField);
            if (m == null) return list;
            object Key(object o) { var v = m.GetValue(o); return v is IComparable && !(v is Enum) ? v : Display(v); }
            var cmp = Comparer<object>.Create((a, b) => a == null ? (b == null ? 0 : -1) : b == null ? 1 : a.GetType() == b.GetType() ? ((IComparable)a).CompareTo(b) : string.CompareOrdinal(a.ToString(), b.ToString()));
            return sortAscending ? list.OrderBy(Key, cmp) : list.OrderByDescending(Key, cmp);
        }

        // ---- the control
        List<IMemberInfo> columns = new List<IMemberInfo>();
        /// <summary>The members shown: visible, not collections, not hidden from list views.</summary>
        protected internal virtual IEnumerable<IMemberInfo> VisibleMembers(ITypeInfo ti) => ti == null ? Enumerable.Empty<IMemberInfo>() : ti.Members.Where(m => m.IsVisible && !m.IsList && !m.Name.EndsWith("!")
            && m.FindAttribute<Persistent.Base.VisibleInListViewAttribute>()?.Value != false && m.MemberType != typeof(byte[]) && m.MemberType != typeof(Type));
        public GridControl CreateGrid() {
            if (GridControl != null) return GridControl;
            var g = GridControl = new GridControl { Dock = DockStyle.Fill, MainView = this };
            g.ReadOnly = !IsEditable;
            if (indicatorWidth > 4) g.RowHeadersWidth = indicatorWidth;
            g.CellValueNeeded += (s, e) => { if (e.RowIndex < Rows.Count && e.ColumnIndex < columns.Count) e.Value = CellValue(Rows[e.RowIndex], columns[e.ColumnIndex]); };
            g.CellValuePushed += (s, e) => Push(e.RowIndex, e.ColumnIndex, e.Value);
            g.CellFormatting += (s, e) => { if (e.RowIndex >= 0 && e.RowIndex < Rows.Count && e.ColumnIndex < columns.Count) Paint(e.CellStyle, Rows[e.RowIndex], columns[e.ColumnIndex].Name); };
            g.DataError += (s, e) => { e.ThrowException = false; };
            g.ColumnHeaderMouseClick += (s, e) => SortBy(e.ColumnIndex);
            g.RowPostPaint += (s, e) => PaintIndicator(e);
            g.SelectionChanged += (s, e) => SelectionChanged?.Invoke(this, EventArgs.Empty);
            g.CurrentCellChanged += (s, e) => FocusedRowChanged?.Invoke(this, EventArgs.Empty);
            g.HandleCreated += (s, e) => ApplyAppearance();
            Bind();
            return g;
        }
        /// <summary>Rebuilds columns (when the row type is known) and the row count; each row object's changes repaint its row.</summary>
        protected void Bind() {
            foreach (var w in watched) w.PropertyChanged -= RowChanged;
            watched.Clear();
            var g = GridControl; if (g == null) return;
            var ti = RowTypeInfo;
            var members = VisibleMembers(ti).ToList();
            if (g.ColumnCount == 0 || !members.Select(m => m.Name).SequenceEqual(columns.Select(m => m.Name))) {
                g.RowCount = 0; g.Columns.Clear(); columns = members;
                foreach (var m in members) {
                    var t = Nullable.GetUnderlyingType(m.MemberType) ?? m.MemberType;
                    DataGridViewColumn c = t == typeof(bool) ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                    c.Name = m.Name; c.HeaderText = m.DisplayName; c.SortMode = DataGridViewColumnSortMode.Programmatic;
                    c.ReadOnly = m.IsReadOnly || !(t.IsPrimitive || t == typeof(string) || t == typeof(decimal) || t == typeof(DateTime));
                    if (t != typeof(string) && t != typeof(bool) && (t.IsPrimitive || t == typeof(decimal))) c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                    c.Width = t == typeof(bool) ? 60 : t == typeof(string) || !(t.IsPrimitive || t == typeof(decimal)) ? 140 : 90;
                    g.Columns.Add(c);
                }
            }
            g.RowCount = 0;
            g.RowCount = Rows.Count;
            foreach (var r in Rows.OfType<INotifyPropertyChanged>()) { r.PropertyChanged += RowChanged; watched.Add(r); }
            g.Invalidate();
        }
        void RowChanged(object sender, PropertyChangedEventArgs e) { var i = Rows.IndexOf(sender); if (i >= 0) RefreshRow(i); DataChanged?.Invoke(this, EventArgs.Empty); }
        /// <summary>A row object changed, or the rows were loaded again.</summary>
        public event EventHandler DataChanged;
        /// <summary>A value as a cell shows it; an object by its default member (a referenced object there by its own).</summary>
        public static string Display(object v) {
            switch (v) {
                case null: return "";
                case DateTime d: return d == DateTime.MinValue ? "" : d.TimeOfDay == TimeSpan.Zero ? d.ToShortDateString() : d.ToString("g");
                case decimal m: return m.ToString("#,0.##", CultureInfo.CurrentCulture);
                case double x: return x.ToString("#,0.##", CultureInfo.CurrentCulture);
                case float f: return f.ToString("#,0.##", CultureInfo.CurrentCulture);
                case Enum e: return ExpressApp.Utils.CaptionHelper.ConvertCompoundName(e.ToString());
                case string s: return s;
                case IFormattable f: return f.ToString(null, CultureInfo.CurrentCulture);
            }
            var dm = XafTypesInfo.Instance.FindTypeInfo(v.GetType()).DefaultMember;
            return dm != null ? Display(dm.GetValue(v)) : v.ToString();
        }
        object CellValue(object row, IMemberInfo m) {
            object v; try { v = m.GetValue(row); } catch (Exception x) { return "#" + x.GetBaseException().Message; }
            var e = new CustomColumnDataEventArgs(new GridColumn { FieldName = m.Name, Caption = m.DisplayName }, Rows.IndexOf(row), v, true);
            // Raised for each cell read of every member-bound column and never for writes
            // (IsGetData is always true), unlike XtraGrid, which raises CustomUnboundColumnData
            // only for unbound columns, both to get and to set their data.
            CustomUnboundColumnData?.Invoke(this, e);
            return e.Value is bool b ? (object)b : Display(e.Value);
        }
        void Push(int row, int col, object value) {
            if (row >= Rows.Count || col >= columns.Count) return;
            var m = columns[col];
            try {
                var t = Nullable.GetUnderlyingType(m.MemberType) ?? m.MemberType;
                var s = value as string;
                object v = value is bool || t == typeof(string) ? value : string.IsNullOrWhiteSpace(s) ? null
                    : t == typeof(DateTime) ? DateTime.Parse(s, CultureInfo.CurrentCulture) : Convert.ChangeType(s, t, CultureInfo.CurrentCulture);
                m.SetValue(Rows[row], v);
            }
            catch (Exception x) when (x is FormatException || x is InvalidCastException || x is OverflowException) { MessageBox.Show(GridControl?.FindForm(), "'" + value + "' is not a valid " + m.DisplayName + ".", "Invalid value", MessageBoxButtons.OK, MessageBoxIcon.Warning); }
            RefreshRow(row);
        }
        readonly Dictionary<(Font, FontStyle), Font> fonts = new Dictionary<(Font, FontStyle), Font>();
        /// <summary>The row object's ListView appearance rules on a cell.</summary>
        void Paint(DataGridViewCellStyle cell, object row, string member) {
            var (back, fore, style) = ExpressApp.Win.AppearanceRules.For(row, "ListView", member);
            if (!back.IsEmpty) cell.BackColor = back;
            if (!fore.IsEmpty) cell.ForeColor = fore;
            if (style == FontStyle.Regular) return;
            var f = cell.Font ?? GridControl.Font;
            cell.Font = fonts.TryGetValue((f, style), out var styled) ? styled : fonts[(f, style)] = new Font(f, style);
        }
        void SortBy(int col) {
            if (!OptionsCustomization.AllowSort || col < 0 || col >= columns.Count) return;
            sortAscending = sortField == columns[col].Name ? !sortAscending : true;
            sortField = columns[col].Name;
            var keep = GetFocusedRow();
            rows = Sorted(Rows).ToList();
            foreach (DataGridViewColumn c in GridControl.Columns) c.HeaderCell.SortGlyphDirection = c.Index == col ? (sortAscending ? SortOrder.Ascending : SortOrder.Descending) : SortOrder.None;
            Bind();
            if (keep != null) FocusedRowHandle = Rows.IndexOf(keep);
        }
        void PaintIndicator(DataGridViewRowPostPaintEventArgs e) {
            if (CustomDrawRowIndicator == null) return;
            var a = new RowIndicatorCustomDrawEventArgs(e.RowIndex);
            CustomDrawRowIndicator(this, a);
            // Handled is not read: the row header is painted as usual and any DisplayText is drawn
            // over it afterwards, unlike XtraGrid, where setting Handled to true skips the default
            // drawing of the indicator.
            if (string.IsNullOrEmpty(a.Info.DisplayText)) return;
            var r = new Rectangle(e.RowBounds.Left, e.RowBounds.Top, GridControl.RowHeadersWidth - 2, e.RowBounds.Height);
            TextRenderer.DrawText(e.Graphics, a.Info.DisplayText, GridControl.RowHeadersDefaultCellStyle.Font ?? GridControl.Font, r, SystemColors.ControlText, TextFormatFlags.Right | TextFormatFlags.VerticalCenter);
        }
        /// <summary>
        /// Applies only the Row and HeaderPanel fonts and the OddRow and FocusedCell back colors;
        /// FocusedRow, FooterPanel and every fore color have no effect in this stub, and with
        /// full-row selection the FocusedCell color fills each selected row rather than a single
        /// cell as in XtraGrid.
        /// </summary>
        void ApplyAppearance() {
            var g = GridControl; if (g == null) return;
            if (Appearance.Row.Font != null) { g.RowsDefaultCellStyle.Font = Appearance.Row.Font; g.RowTemplate.Height = Appearance.Row.Font.Height + 8; foreach (DataGridViewRow r in g.Rows) r.Height = g.RowTemplate.Height; }
            if (Appearance.HeaderPanel.Font != null) g.ColumnHeadersDefaultCellStyle.Font = Appearance.HeaderPanel.Font;
            if (OptionsView.EnableAppearanceOddRow && !Appearance.OddRow.BackColor.IsEmpty) g.AlternatingRowsDefaultCellStyle.BackColor = Appearance.OddRow.BackColor;
            if (!Appearance.FocusedCell.BackColor.IsEmpty) { g.DefaultCellStyle.SelectionBackColor = Appearance.FocusedCell.BackColor; g.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText; }
            foreach (DataGridViewColumn c in g.Columns) if (!OptionsCustomization.AllowSort) c.SortMode = DataGridViewColumnSortMode.NotSortable;
        }
    }
}
namespace DevExpress.ExpressApp.Win.Editors {
    /// <summary>The grid view of a list view: its rows are the list view's collection, reloaded when the collection changes.</summary>
    public class XafGridView : GridView {
        public XafGridView(GridListEditor editor) { Editor = editor; }
        public GridListEditor Editor { get; }
        ListView ListView => Editor.ListView;
        protected override IList LoadRows() => ListView?.CollectionSource.List ?? new object[0];
        protected override ITypeInfo RowTypeInfo => ListView?.ObjectTypeInfo;
        /// <summary>Nested list views edit their cells in place; root ones open a detail view instead.</summary>
        protected override bool IsEditable => ListView != null && !ListView.IsRoot && ListView.AllowEdit && ListView.Model?.AllowEdit != false;
    }
    /// <summary>
    /// The list editor of every list view: its XafGridView answers headless; CreateControls makes the grid, whose selection is
    /// the list view's selection, and whose double-click or Enter opens the current object (ListViewProcessCurrentObjectController).
    /// </summary>
    public class GridListEditor : ListEditor {
        public GridListEditor(ListView listView) {
            ListView = listView; GridView = new XafGridView(this);
            listView.CollectionSource.CollectionChanged += (s, e) => GridView.RefreshData();
        }
        public XafGridView GridView { get; }
        public GridControl Grid => GridView.GridControl;
        public IList GetSelectedObjects() => GridView.GetSelectedRows().Select(GridView.GetRow).Where(o => o != null).ToList();
        public object FocusedObject => GridView.GetFocusedRow();
        public override void Refresh() => GridView.RefreshData();
        public object CreateControls() {
            if (Control != null) return Control;
            var g = GridView.CreateGrid();
            Control = g;
            GridView.SelectionChanged += (s, e) => { var sel = GetSelectedObjects(); if (!sel.Cast<object>().SequenceEqual(ListView.SelectedObjects.Cast<object>())) ListView.SelectedObjects = sel; };
            g.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) ProcessSelected(); };
            g.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter && !g.IsCurrentCellInEditMode) { e.Handled = true; ProcessSelected(); } };
            return g;
        }
        void ProcessSelected() {
            var dialog = ListView.Frame?.GetController<ExpressApp.SystemModule.DialogController>();
            var c = ListView.Frame?.GetController<ExpressApp.SystemModule.ListViewProcessCurrentObjectController>();
            if (ListView.CurrentObject == null || dialog == null && c == null) return;
            // In a popup the current object is the choice: Enter or a double-click accepts the dialog.
            try { if (dialog != null) dialog.AcceptAction.DoExecute(); else c.ProcessCurrentObjectAction.DoExecute(); } catch (Exception x) { ListView.Application.HandleException(x); }
        }
    }
}
