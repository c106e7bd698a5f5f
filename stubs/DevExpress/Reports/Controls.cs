// Stand-in for XtraReports bands, controls, bindings, summaries, calculated fields and parameters.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using DevExpress.Data.Filtering;
using DevExpress.Drawing;
using DevExpress.Utils;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrinting.BarCode;
using DevExpress.XtraReports.Expressions;
using DevExpress.XtraPrinting.Drawing;

namespace DevExpress.XtraReports.Expressions {
    public class BasicExpressionBinding {
        public BasicExpressionBinding() { }
        public BasicExpressionBinding(string propertyName, string expression) { PropertyName = propertyName; Expression = expression; }
        public string PropertyName { get; set; }
        public string Expression { get; set; }
    }
}

namespace DevExpress.XtraReports.UI {
    public class ExpressionBinding : BasicExpressionBinding {
        public ExpressionBinding() { }
        public ExpressionBinding(string propertyName, string expression) : this("BeforePrint", propertyName, expression) { }
        public ExpressionBinding(string eventName, string propertyName, string expression) : base(propertyName, expression) { EventName = eventName; }
        public string EventName { get; set; }
    }
    /// <summary>Legacy binding: the value of DataMember (a member path of the row), formatted by FormatString.</summary>
    public class XRBinding {
        public XRBinding(string propertyName, object dataSource, string dataMember) : this(propertyName, dataSource, dataMember, null) { }
        public XRBinding(string propertyName, object dataSource, string dataMember, string formatString) {
            PropertyName = propertyName; DataSource = dataSource; DataMember = dataMember; FormatString = formatString;
        }
        public string PropertyName { get; set; }
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string FormatString { get; set; }
    }
    public enum SummaryRunning { None, Group, Page, Report }
    /// <summary>
    /// This stub has only five summary functions; XtraReports' SummaryFunc also offers others, such
    /// as Median and RunningSum.
    /// </summary>
    public enum SummaryFunc { Avg, Count, Sum, Max, Min }
    /// <summary>Makes a label's binding (sumSum(..) expression or legacy DataBinding with Func) run over the rows of Running.</summary>
    public class XRSummary {
        public XRSummary() { }
        public XRSummary(SummaryRunning running, SummaryFunc func, string formatString) { Running = running; Func = func; FormatString = formatString; }
        public SummaryRunning Running { get; set; }
        public SummaryFunc Func { get; set; } = SummaryFunc.Sum;
        public string FormatString { get; set; }
        public bool IgnoreNullValues { get; set; }
    }
    public class CalculatedField : Component {
        public string Name { get; set; }
        public string Expression { get; set; }
        public string DataMember { get; set; }
        public string DisplayName { get; set; }
        public FieldType FieldType { get; set; }
    }
    public enum FieldType { None, String, DateTime, TimeSpan, Byte, Int16, Int32, Float, Double, Decimal, Boolean, Guid }
    public enum LineDirection { Horizontal, Vertical, Slant, BackSlant }
    public enum XRColumnSortOrder { None, Ascending, Descending }
    public class StylePriority {
        public bool UseFont { get; set; } = true;
        public bool UseTextAlignment { get; set; } = true;
        public bool UseBorders { get; set; } = true;
        public bool UseBackColor { get; set; } = true;
        public bool UseForeColor { get; set; } = true;
        public bool UseBorderDashStyle { get; set; } = true;
        public bool UseBorderColor { get; set; } = true;
        public bool UsePadding { get; set; } = true;
    }
    /// <summary>
    /// Adding a control here sets no parent, unlike XtraReports, whose control collection makes its
    /// owner the added control's Parent.
    /// </summary>
    public class XRControlCollection : List<XRControl> { }
    public class BandCollection : List<Band> { }

    /// <summary>A report element; its printed text comes from ExpressionBindings, DataBindings or Text (see XtraReport).</summary>
    public class XRControl : Component {
        public string Name { get; set; }
        public PointFloat LocationFloat { get; set; }
        public SizeF SizeF { get; set; } = new SizeF(100, 23);
        public float HeightF { get => SizeF.Height; set => SizeF = new SizeF(SizeF.Width, value); }
        public float WidthF { get => SizeF.Width; set => SizeF = new SizeF(value, SizeF.Height); }
        public DXFont Font { get; set; }
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public BorderSide Borders { get; set; }
        public BorderDashStyle BorderDashStyle { get; set; }
        public float BorderWidth { get; set; }
        public PaddingInfo Padding { get; set; }
        public float Dpi { get; set; } = 100f;
        public string Text { get; set; }
        public TextAlignment TextAlignment { get; set; } = TextAlignment.TopLeft;
        public string TextFormatString { get; set; }
        public bool Multiline { get; set; }
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool WordWrap { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool KeepTogether { get; set; }
        public object Tag { get; set; }
        public StylePriority StylePriority { get; } = new StylePriority();
        public List<ExpressionBinding> ExpressionBindings { get; } = new List<ExpressionBinding>();
        public List<XRBinding> DataBindings { get; } = new List<XRBinding>();
        public XRControlCollection Controls { get; } = new XRControlCollection();
        /// <summary>Raised before the control (or band, or report) prints; Cancel leaves it out.</summary>
        public event CancelEventHandler BeforePrint;
        internal bool RaiseBeforePrint() { var e = new CancelEventArgs(); BeforePrint?.Invoke(this, e); return !e.Cancel; }
    }
    public class XRLabel : XRControl { public XRSummary Summary { get; set; } }
    public class XRTableCell : XRLabel { public double Weight { get; set; } = 1; }
    public class XRTableRow : XRControl {
        public List<XRTableCell> Cells { get; } = new List<XRTableCell>();
        public double Weight { get; set; } = 1;
    }
    public class XRTable : XRControl, ISupportInitialize {
        public List<XRTableRow> Rows { get; } = new List<XRTableRow>();
        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, while in XtraReports they mark the start
        /// and end of the table's initialization.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class XRPanel : XRControl { }
    public class XRLine : XRControl {
        public LineDirection LineDirection { get; set; }
        public float LineWidth { get; set; } = 1;
    }
    public class XRPictureBox : XRControl {
        public ImageSource ImageSource { get; set; }
        public Image Image { get; set; }
        public ImageSizeMode Sizing { get; set; }
        public string ImageUrl { get; set; }
    }
    /// <summary>Prints the page number (this stand-in lays everything on one page: "1 of 1") or the date and time.</summary>
    public class XRPageInfo : XRLabel {
        public PageInfo PageInfo { get; set; } = PageInfo.NumberOfTotal;
        public int StartPageNumber { get; set; } = 1;
    }
    public class XRBarCode : XRControl {
        public bool AutoModule { get; set; }
        public bool ShowText { get; set; } = true;
        public float Module { get; set; } = 2;
        public BarCodeGeneratorBase Symbology { get; set; }
    }

    public abstract class Band : XRControl { }
    public class TopMarginBand : Band { }
    public class BottomMarginBand : Band { }
    public class DetailBand : Band { }
    public class ReportHeaderBand : Band { }
    public class ReportFooterBand : Band { }
    public class PageHeaderBand : Band { }
    public class PageFooterBand : Band { }
    /// <summary>A group level: a higher Level is farther from the detail band.</summary>
    public abstract class GroupBand : Band { public int Level { get; set; } }
    public class GroupHeaderBand : GroupBand { public List<GroupField> GroupFields { get; } = new List<GroupField>(); }
    public class GroupFooterBand : GroupBand { }
    public class GroupField {
        public GroupField() { }
        public GroupField(string fieldName) : this(fieldName, XRColumnSortOrder.Ascending) { }
        public GroupField(string fieldName, XRColumnSortOrder sortOrder) { FieldName = fieldName; SortOrder = sortOrder; }
        public string FieldName { get; set; }
        public XRColumnSortOrder SortOrder { get; set; } = XRColumnSortOrder.Ascending;
    }
    /// <summary>A report or a detail report: bands over the rows of DataSource/DataMember that fit FilterString.</summary>
    public abstract class XtraReportBase : Band {
        public BandCollection Bands { get; } = new BandCollection();
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public string FilterString { get; set; }
    }
    /// <summary>
    /// Prints its bands once per row of DataMember (a collection member path) of the parent report's current row
    /// when DataSource is null or the parent's; over its own DataSource otherwise.
    /// </summary>
    public class DetailReportBand : XtraReportBase { public int Level { get; set; } }
}

namespace DevExpress.XtraReports.Parameters {
    public abstract class ValueSourceSettings { }
    public class RangeParametersSettings : ValueSourceSettings {
        public RangeParametersSettings() : this(new RangeStartParameter(), new RangeEndParameter()) { }
        public RangeParametersSettings(RangeStartParameter startParameter, RangeEndParameter endParameter) { StartParameter = startParameter; EndParameter = endParameter; }
        public RangeStartParameter StartParameter { get; }
        public RangeEndParameter EndParameter { get; }
    }
    /// <summary>
    /// A report parameter (?Name in expressions). Value is the one set, else its "Value" expression binding (such as
    /// Today()), else ValueInfo read as Type; a range parameter's value is {start, end}, its boundaries are
    /// parameters of their own (?DateRange_Start).
    /// </summary>
    public class Parameter : Component {
        object value; bool hasValue; Type type; ValueSourceSettings settings; internal Parameter Owner;
        public string Name { get; set; }
        public string Description { get; set; }
        public bool Visible { get; set; } = true;
        public bool MultiValue { get; set; }
        public bool AllowNull { get; set; }
        public string ValueInfo { get; set; }
        public Type Type { get => type ?? Owner?.Type ?? typeof(string); set => type = value; }
        public List<BasicExpressionBinding> ExpressionBindings { get; } = new List<BasicExpressionBinding>();
        public ValueSourceSettings ValueSourceSettings {
            get => settings;
            set { settings = value; if (value is RangeParametersSettings r) r.StartParameter.Owner = r.EndParameter.Owner = this; }
        }
        public object Value {
            get {
                if (hasValue) return value;
                if (settings is RangeParametersSettings r) return new[] { r.StartParameter.Value, r.EndParameter.Value };
                var b = ExpressionBindings.FirstOrDefault(x => string.Equals(x.PropertyName, "Value", StringComparison.OrdinalIgnoreCase));
                if (b != null) return Convert(CriteriaEvaluator.Evaluate(CriteriaOperator.Parse(b.Expression), null), Type, CultureInfo.InvariantCulture);
                if (ValueInfo != null) return Convert(ValueInfo, Type, CultureInfo.InvariantCulture);
                return Type.IsValueType ? Activator.CreateInstance(Type) : null;
            }
            set {
                if (settings is RangeParametersSettings r && value is object[] a && a.Length == 2) { r.StartParameter.Value = a[0]; r.EndParameter.Value = a[1]; }
                else { this.value = value; hasValue = true; }
            }
        }
        public void ResetValue() { value = null; hasValue = false; }
        /// <summary>A value (or text) as the parameter's type.</summary>
        public static object Convert(object v, Type t, CultureInfo culture) {
            if (v == null || t.IsInstanceOfType(v)) return v;
            var s = v as string;
            if (t == typeof(Guid)) return s != null ? Guid.Parse(s) : v;
            if (t == typeof(DateTime) && s != null) return DateTime.Parse(s, culture);
            if (t.IsEnum) return s != null ? Enum.Parse(t, s, true) : Enum.ToObject(t, v);
            return v is IConvertible ? System.Convert.ChangeType(v, Nullable.GetUnderlyingType(t) ?? t, culture) : v;
        }
    }
    public abstract class RangeBoundaryParameter : Parameter { }
    public class RangeStartParameter : RangeBoundaryParameter { }
    public class RangeEndParameter : RangeBoundaryParameter { }
    public class ParameterCollection : Collection<Parameter> {
        public void AddRange(IEnumerable<Parameter> parameters) { foreach (var p in parameters) Add(p); }
        public Parameter this[string name] => this.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        /// <summary>The parameters and the boundaries of range parameters.</summary>
        public IEnumerable<Parameter> All() => this.SelectMany(p => p.ValueSourceSettings is RangeParametersSettings r ? new Parameter[] { p, r.StartParameter, r.EndParameter } : new[] { p });
    }
}
