// Stand-in for XtraReports' XtraReport: fills the bands from the data source and prints them as lines of text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DevExpress.Data.Filtering;
using DevExpress.Drawing;
using DevExpress.Drawing.Printing;
using DevExpress.Persistent.Base.ReportsV2;
using DevExpress.XtraPrinting;
using DevExpress.XtraReports.Parameters;

namespace DevExpress.XtraReports.UI {
    /// <summary>One printed band: the row it printed, the texts of its controls in reading order, and those texts
    /// as lines (controls side by side joined by " | ").</summary>
    public class PrintedBand {
        public Band Band { get; internal set; }
        public object Row { get; internal set; }
        public List<string> Texts { get; } = new List<string>();
        public List<string> Lines { get; } = new List<string>();
        public override string ToString() => string.Join(Environment.NewLine, Lines);
    }

    /// <summary>
    /// A report. CreateDocument prints: top margin, report header, page header (with the first row), then per group
    /// (GroupHeaderBand.GroupFields, rows sorted by them) its header, the detail band per row followed by the
    /// detail reports of the row, and its footer; then report footer, page footer and bottom margin (with the last
    /// row). Everything lies on one page. A control's text is its "Text" expression binding, else its legacy Text
    /// binding, else Text with [Member] / [?Parameter!format] placeholders; TextFormatString formats the value.
    /// Summary labels (sumSum(..), XRSummary) run over the rows of their group or of the report printed up to the
    /// band's row: a running total in the detail band and group footers, the total in the report footer.
    /// </summary>
    public class XtraReport : XtraReportBase, ISupportInitialize {
        readonly Dictionary<string, CriteriaOperator> parsed = new Dictionary<string, CriteriaOperator>();
        List<PrintedBand> document;

        public ParameterCollection Parameters { get; } = new ParameterCollection();
        public List<CalculatedField> CalculatedFields { get; } = new List<CalculatedField>();
        public List<IComponent> ComponentStorage { get; } = new List<IComponent>();
        public Dictionary<string, string> Extensions { get; } = new Dictionary<string, string>();
        public string DisplayName { get; set; }
        public string Version { get; set; }
        public DXMargins Margins { get; set; } = new DXMargins(100, 100, 100, 100);
        public int PageWidth { get; set; } = 850;
        public int PageHeight { get; set; } = 1100;
        public DXPaperKind PaperKind { get; set; } = DXPaperKind.Letter;
        public bool Landscape { get; set; }
        public bool RollPaper { get; set; }
        public bool RequestParameters { get; set; } = true;
        public ScriptLanguage ScriptLanguage { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Binding errors of the last CreateDocument ("control: message"), such as a member the row lacks;
        /// those controls print empty.</summary>
        public List<string> Errors { get; } = new List<string>();
        /// <summary>The bands printed by the last CreateDocument (made on first use; call it again after changing
        /// parameters or data).</summary>
        public IReadOnlyList<PrintedBand> PrintedBands => document ?? CreateDocumentCore();
        /// <summary>The printed lines of all bands, in order.</summary>
        public IReadOnlyList<string> PrintedLines => PrintedBands.SelectMany(b => b.Lines).ToList();
        public void CreateDocument() => CreateDocumentCore();

        public void ShowPreview() => new ReportPrintTool(this).ShowPreview();
        public void ShowPreviewDialog() => new ReportPrintTool(this).ShowPreviewDialog();
        public void Print() => Print(null);
        /// <summary>Sends the printed lines to the printer (the default one when the name is empty).</summary>
        public void Print(string printerName) { CreateDocument(); ReportOutput.Print(PrintedLines, Title, printerName); }
        public void ExportToPdf(string path) { using (var s = File.Create(path)) ExportToPdf(s); }
        public void ExportToPdf(Stream stream) { CreateDocument(); ReportOutput.WritePdf(PrintedLines, Title, stream); }
        internal string Title => string.IsNullOrEmpty(DisplayName) ? GetType().Name : DisplayName;

        /// <summary>A report parameter's value (boundaries of range parameters included).</summary>
        public object GetParameterValue(string name) =>
            (Parameters.All().FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
             ?? throw new InvalidOperationException("Report " + Title + " has no parameter " + name)).Value;

        /// <summary>Evaluates a report expression (calculated fields, ?parameters) for a row; [] aggregates and
        /// sumXxx(..) run over rows.</summary>
        public object Evaluate(string expression, object row, IEnumerable rows = null) =>
            CriteriaEvaluator.Evaluate(Parse(expression), row, GetParameterValue, rows);

        CriteriaOperator Parse(string expression) {
            if (!parsed.TryGetValue(expression, out var op)) parsed[expression] = op = Inline(CriteriaOperator.Parse(expression), 0);
            return op;
        }
        // Sums over no rows are 0 in a report, as in the framework's client-side evaluation.
        static CriteriaOperator ZeroIfNull(CriteriaOperator op) => new FunctionOperator("IsNull", op, new OperandValue(0));
        // Calculated fields are replaced by their expressions.
        CriteriaOperator Inline(CriteriaOperator op, int depth) {
            Func<CriteriaOperator, CriteriaOperator> I = o => Inline(o, depth);
            switch (op) {
                case OperandProperty p:
                    var f = CalculatedFields.FirstOrDefault(c => string.Equals(c.Name, p.PropertyName, StringComparison.OrdinalIgnoreCase));
                    if (f == null) return p;
                    if (depth > 20) throw new InvalidOperationException("Calculated field " + f.Name + " refers to itself");
                    return Inline(CriteriaOperator.Parse(f.Expression), depth + 1);
                case BinaryOperator b: return new BinaryOperator(I(b.LeftOperand), I(b.RightOperand), b.OperatorType);
                case UnaryOperator u: return new UnaryOperator(u.OperatorType, I(u.Operand));
                case GroupOperator g: return new GroupOperator(g.OperatorType, g.Operands.Select(I));
                case FunctionOperator fn:
                    var nf = new FunctionOperator(fn.Name, fn.Operands.Select(I));
                    return string.Equals(fn.Name, "sumSum", StringComparison.OrdinalIgnoreCase) ? ZeroIfNull(nf) : nf;
                case AggregateOperand a:
                    var na = new AggregateOperand(a.CollectionProperty, I(a.AggregatedExpression), a.AggregateType, I(a.Condition));
                    return a.AggregateType == Aggregate.Sum ? ZeroIfNull(na) : na;
                default: return op;
            }
        }

        // ---- the document ----
        // All and Group rows, and how many of each are printed up to the band's row (for running summaries).
        sealed class Scope {
            public IList All, Group; int allEnd, groupEnd;
            public Scope(IList all, IList group, int allEnd = int.MaxValue, int groupEnd = int.MaxValue) { All = all; Group = group; this.allEnd = allEnd; this.groupEnd = groupEnd; }
            public IList Run(bool group) => (group ? Group : All).Cast<object>().Take(group ? groupEnd : allEnd).ToList();
        }

        List<PrintedBand> CreateDocumentCore() {
            var doc = new List<PrintedBand>();
            document = doc; Errors.Clear(); parsed.Clear();
            if (!RaiseBeforePrint()) return doc;
            var rows = Rows(this, DataSource, DataMember, null, false);
            var s = new Scope(rows, rows);
            object first = rows.Cast<object>().FirstOrDefault(), last = rows.Cast<object>().LastOrDefault();
            Emit<TopMarginBand>(doc, this, first, s); Emit<ReportHeaderBand>(doc, this, first, s); Emit<PageHeaderBand>(doc, this, first, s);
            Body(doc, this, rows);
            Emit<ReportFooterBand>(doc, this, last, s); Emit<PageFooterBand>(doc, this, last, s); Emit<BottomMarginBand>(doc, this, last, s);
            return doc;
        }

        // The rows of a data source: a CollectionDataSource's objects, a list's items, or one object; then the
        // DataMember path of each (collections flattened), filtered by FilterString.
        IList Rows(XtraReportBase r, object source, string member, object parentRow, bool relative) {
            IEnumerable items;
            if (relative) items = new[] { parentRow };
            else if (source == null) items = new object[] { null };
            else if (source is CollectionDataSource c) items = c.GetObjects(GetParameterValue);
            else if (source is IListSource ls) items = ls.GetList();
            else if (source is IEnumerable e && !(source is string)) items = e;
            else items = new[] { source };
            var list = items.Cast<object>().ToList();
            if (!string.IsNullOrEmpty(member)) list = list.SelectMany(o => Expand(CriteriaEvaluator.GetValue(o, member))).ToList();
            if (!string.IsNullOrWhiteSpace(r.FilterString)) { var f = Parse(r.FilterString); list = list.Where(o => CriteriaEvaluator.Fit(f, o, GetParameterValue, null)).ToList(); }
            return list;
        }
        static IEnumerable<object> Expand(object v) => v == null ? Enumerable.Empty<object>() : v is IEnumerable e && !(v is string) ? e.Cast<object>() : new[] { v };

        void Body(List<PrintedBand> doc, XtraReportBase r, IList rows) {
            var heads = r.Bands.OfType<GroupHeaderBand>().OrderByDescending(g => g.Level).ToList();
            var keys = heads.SelectMany(h => h.GroupFields).Where(g => g.SortOrder != XRColumnSortOrder.None).ToList();
            if (keys.Count > 0) {
                IOrderedEnumerable<object> o = null;
                foreach (var k in keys) {
                    Func<object, object> kf = x => Evaluate("[" + k.FieldName + "]", x, rows);
                    o = o == null ? (k.SortOrder == XRColumnSortOrder.Ascending ? rows.Cast<object>().OrderBy(kf, Cmp) : rows.Cast<object>().OrderByDescending(kf, Cmp))
                        : k.SortOrder == XRColumnSortOrder.Ascending ? o.ThenBy(kf, Cmp) : o.ThenByDescending(kf, Cmp);
                }
                rows = o.ToList();
            }
            Groups(doc, r, heads, 0, rows, rows, 0);
        }
        static readonly IComparer<object> Cmp = Comparer<object>.Create((a, b) => a == null ? (b == null ? 0 : -1) : b == null ? 1
            : a.GetType() == b.GetType() && a is IComparable c ? c.CompareTo(b) : string.CompareOrdinal(a.ToString(), b.ToString()));

        // rows are all[at..]: the groups are consecutive runs of the sorted rows.
        void Groups(List<PrintedBand> doc, XtraReportBase r, List<GroupHeaderBand> heads, int i, IList all, IList rows, int at) {
            if (i == heads.Count) {
                var detail = r.Bands.OfType<DetailBand>().FirstOrDefault();
                for (int j = 0; j < rows.Count; j++) {
                    Emit(doc, detail, rows[j], new Scope(all, rows, at + j + 1, j + 1));
                    foreach (var dr in r.Bands.OfType<DetailReportBand>().OrderBy(d => d.Level)) DetailReport(doc, r, dr, rows[j]);
                }
                return;
            }
            var h = heads[i];
            var foot = r.Bands.OfType<GroupFooterBand>().FirstOrDefault(f => f.Level == h.Level);
            var runs = new List<List<object>>(); object[] prev = null;
            foreach (var row in rows) {
                var key = h.GroupFields.Select(g => Evaluate("[" + g.FieldName + "]", row, all)).ToArray();
                if (prev == null || !key.SequenceEqual(prev)) runs.Add(new List<object>());
                runs[runs.Count - 1].Add(row); prev = key;
            }
            foreach (var run in runs) {
                Emit(doc, h, run[0], new Scope(all, run));
                Groups(doc, r, heads, i + 1, all, run, at);
                Emit(doc, foot, run[run.Count - 1], new Scope(all, run, at += run.Count));
            }
        }

        void DetailReport(List<PrintedBand> doc, XtraReportBase parent, DetailReportBand dr, object parentRow) {
            if (!dr.Visible || !dr.RaiseBeforePrint()) return;
            bool relative = dr.DataSource == null || ReferenceEquals(dr.DataSource, parent.DataSource);
            var member = dr.DataMember;
            if (relative && !string.IsNullOrEmpty(parent.DataMember) && member != null && member.StartsWith(parent.DataMember + ".", StringComparison.Ordinal))
                member = member.Substring(parent.DataMember.Length + 1);
            var rows = Rows(dr, dr.DataSource, member, parentRow, relative);
            var s = new Scope(rows, rows);
            Emit<ReportHeaderBand>(doc, dr, rows.Cast<object>().FirstOrDefault(), s);
            Body(doc, dr, rows);
            Emit<ReportFooterBand>(doc, dr, rows.Cast<object>().LastOrDefault(), s);
        }

        void Emit<T>(List<PrintedBand> doc, XtraReportBase r, object row, Scope s) where T : Band => Emit(doc, r.Bands.OfType<T>().FirstOrDefault(), row, s);

        // A band's controls (panels and tables opened up) by position; controls whose tops are close share a line.
        void Emit(List<PrintedBand> doc, Band band, object row, Scope s) {
            if (band == null || !band.Visible || !band.RaiseBeforePrint()) return;
            var items = new List<(float y, float x, float h, string text)>();
            Collect(band.Controls, 0, 0, row, s, items);
            var pb = new PrintedBand { Band = band, Row = row };
            var line = new List<(float y, float x, float h, string text)>();
            foreach (var it in items.OrderBy(t => t.y).Concat(new[] { (y: float.MaxValue, x: 0f, h: 0f, text: (string)null) })) {
                if (line.Count > 0 && it.y >= line[0].y + Math.Max(4, line[0].h / 2)) {
                    var texts = line.OrderBy(t => t.x).Select(t => t.text).ToList();
                    pb.Texts.AddRange(texts); pb.Lines.Add(string.Join(" | ", texts)); line.Clear();
                }
                line.Add(it);
            }
            doc.Add(pb);
        }
        void Collect(IEnumerable<XRControl> controls, float ox, float oy, object row, Scope s, List<(float, float, float, string)> items) {
            foreach (var c in controls) {
                if (!c.Visible || !c.RaiseBeforePrint()) continue;
                float x = ox + c.LocationFloat.X, y = oy + c.LocationFloat.Y;
                if (c is XRTable t) {
                    double rw = t.Rows.Sum(r => r.Weight); float ry = y;
                    foreach (var tr in t.Rows.Where(r => r.Visible && r.RaiseBeforePrint())) {
                        float rh = (float)(t.HeightF * (rw > 0 ? tr.Weight / rw : 1.0 / t.Rows.Count)), cx = x;
                        double cw = tr.Cells.Sum(cell => cell.Weight);
                        foreach (var cell in tr.Cells) {
                            if (cell.Visible && cell.RaiseBeforePrint()) Add(items, ry, cx, rh, TextOf(cell, row, s));
                            cx += (float)(t.WidthF * (cw > 0 ? cell.Weight / cw : 0));
                        }
                        ry += rh;
                    }
                } else if (c.Controls.Count > 0) Collect(c.Controls, x, y, row, s, items);
                else Add(items, y, x, c.HeightF, TextOf(c, row, s));
            }
        }
        static void Add(List<(float, float, float, string)> items, float y, float x, float h, string text) {
            text = Regex.Replace(text ?? "", @"\s*[\r\n]+\s*", " ").Trim();
            if (text.Length > 0) items.Add((y, x, h, text));
        }

        static readonly Regex Placeholder = new Regex(@"\[([^\[\]]+)\]");
        string TextOf(XRControl c, object row, Scope s) {
            var fmt = c.TextFormatString;
            if (c is XRPageInfo pi) {
                switch (pi.PageInfo) {
                    case PageInfo.DateTime: return Format(DateTime.Now, fmt);
                    case PageInfo.UserName: return Format(Environment.UserName, fmt);
                    case PageInfo.Number: return Format(pi.StartPageNumber, fmt);
                    case PageInfo.NumberOfTotal: return string.Format(CultureInfo.CurrentCulture, string.IsNullOrEmpty(fmt) ? "{0} / {1}" : fmt, pi.StartPageNumber, pi.StartPageNumber);
                }
            }
            var sum = (c as XRLabel)?.Summary;
            var running = sum != null && sum.Running != SummaryRunning.None;
            var rows = running ? s.Run(sum.Running == SummaryRunning.Group) : s.All;
            var eb = c.ExpressionBindings.FirstOrDefault(b => string.Equals(b.PropertyName, "Text", StringComparison.OrdinalIgnoreCase));
            Func<string, object> value = e => {
                try { return Evaluate(e, row, rows); } catch (InvalidOperationException x) { Errors.Add(c.Name + ": " + x.Message); return null; }
            };
            if (eb != null) return Format(value(eb.Expression), fmt);
            var db = c.DataBindings.FirstOrDefault(b => string.Equals(b.PropertyName, "Text", StringComparison.OrdinalIgnoreCase));
            if (db != null)
                return Format(value(running ? "sum" + sum.Func + "([" + db.DataMember + "])" : "[" + db.DataMember + "]"), (running ? sum.FormatString : null) ?? db.FormatString ?? fmt);
            var text = c.Text ?? "";
            bool whole = Placeholder.Match(text) is Match m && m.Success && m.Length == text.Length;
            return Placeholder.Replace(text, p => {
                var parts = p.Groups[1].Value.Split(new[] { '!' }, 2);
                object v;
                try { v = Evaluate(parts[0].StartsWith("?") ? parts[0] : "[" + parts[0] + "]", row, s.All); }
                catch (InvalidOperationException) { return p.Value; }
                catch (CriteriaParserException) { return p.Value; }
                var f = parts.Length > 1 ? (parts[1].Contains("{0") ? parts[1] : "{0:" + parts[1] + "}") : whole ? fmt : null;
                return Format(v, f);
            });
        }
        static string Format(object v, string fmt) {
            if (v == null) return "";
            if (string.IsNullOrEmpty(fmt)) return Convert.ToString(v, CultureInfo.CurrentCulture);
            return fmt.Contains("{0") ? string.Format(CultureInfo.CurrentCulture, fmt, v) : v is IFormattable f ? f.ToString(fmt, CultureInfo.CurrentCulture) : v.ToString();
        }
    }
}
