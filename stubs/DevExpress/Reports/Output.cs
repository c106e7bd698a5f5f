// Stand-in for XtraReports' preview, printing and PDF export: the printed lines in a window, on a printer, in a PDF.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraReports.Parameters;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace DevExpress.XtraReports.UI {
    /// <summary>Previews (a window of the printed lines, with editors for the visible parameters) and prints a report.</summary>
    public class ReportPrintTool : IDisposable {
        ReportPreviewForm form, ribbonForm;
        public ReportPrintTool(XtraReport report) : this(report, true) { }
        public ReportPrintTool(XtraReport report, bool createDocument) { Report = report; if (createDocument) report.CreateDocument(); }
        public XtraReport Report { get; }
        public ReportPreviewForm PreviewForm => form ?? (form = new ReportPreviewForm(Report));
        public ReportPreviewForm PreviewRibbonForm => ribbonForm ?? (ribbonForm = new ReportPreviewForm(Report));
        public void ShowPreview() { PreviewForm.Fill(); PreviewForm.Show(); }
        public void ShowPreviewDialog() { PreviewForm.Fill(); PreviewForm.ShowDialog(); }
        public void ShowRibbonPreview() { PreviewRibbonForm.Fill(); PreviewRibbonForm.Show(); }
        public void ShowRibbonPreviewDialog() { PreviewRibbonForm.Fill(); PreviewRibbonForm.ShowDialog(); }
        public void Print() => Report.Print();
        public void Print(string printerName) => Report.Print(printerName);
        public void Dispose() { form?.Dispose(); ribbonForm?.Dispose(); }
    }

    public class ReportPreviewForm : Form {
        readonly XtraReport report;
        readonly TextBox text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill, Font = new Font("Monospace", 9) };
        readonly List<(Parameter p, TextBox box)> editors = new List<(Parameter, TextBox)>();
        public ReportPreviewForm(XtraReport report) {
            this.report = report; Text = report.Title; Width = 900; Height = 700; StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(text);
            KeyPreview = true; KeyDown += (s, e) => { if (e.KeyCode == Keys.Escape) Close(); };
            var ps = report.Parameters.All().Where(p => p.Visible && !(p.ValueSourceSettings is RangeParametersSettings)).ToList();
            if (ps.Count == 0) return;
            var bar = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, WrapContents = true };
            foreach (var p in ps) {
                var box = new TextBox { Width = 150, Text = Convert.ToString(p.Value, CultureInfo.CurrentCulture) };
                bar.Controls.Add(new Label { AutoSize = true, Text = p.Description ?? p.Name, Padding = new Padding(0, 6, 0, 0) });
                bar.Controls.Add(box); editors.Add((p, box));
            }
            var submit = new Button { Text = "Submit", AutoSize = true };
            submit.Click += (s, e) => {
                try { foreach (var (p, box) in editors) p.Value = Parameter.Convert(box.Text, p.Type, CultureInfo.CurrentCulture); Fill(); }
                catch (Exception x) when (x is FormatException || x is ArgumentException || x is InvalidCastException || x is OverflowException) { MessageBox.Show(this, x.Message, Text); }
            };
            bar.Controls.Add(submit);
            Controls.Add(bar);
        }
        /// <summary>Makes the document anew and shows its lines.</summary>
        public void Fill() { report.CreateDocument(); text.Text = string.Join(Environment.NewLine, report.PrintedLines); }
    }

    static class ReportOutput {
        public static void Print(IReadOnlyList<string> lines, string title, string printerName) {
            using (var doc = new PrintDocument { DocumentName = title })
            using (var font = new Font("Sans", 9)) {
                if (!string.IsNullOrEmpty(printerName)) doc.PrinterSettings.PrinterName = printerName;
                int i = 0;
                doc.PrintPage += (s, e) => {
                    float y = e.MarginBounds.Top, h = font.GetHeight(e.Graphics);
                    for (; i < lines.Count && y + h <= e.MarginBounds.Bottom; y += h) e.Graphics.DrawString(lines[i++], font, Brushes.Black, e.MarginBounds.Left, y);
                    e.HasMorePages = i < lines.Count;
                };
                doc.Print();
            }
        }

        // A4 pages of 9 pt text, long lines wrapped at word boundaries.
        public static void WritePdf(IReadOnlyList<string> lines, string title, Stream stream) {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FileFontResolver();
            const double M = 40, LH = 12;
            var font = new XFont("Report", 9);
            using (var doc = new PdfDocument()) {
                doc.Info.Title = title;
                PdfPage page = null; XGraphics g = null; double y = 0;
                using (var measure = XGraphics.CreateMeasureContext(new XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards))
                    foreach (var line in lines.SelectMany(l => Wrap(l, w => measure.MeasureString(w, font).Width, 595 - 2 * M))) {
                        if (g == null || y + LH > page.Height.Point - M) {
                            g?.Dispose(); page = doc.AddPage(); page.Size = PdfSharp.PageSize.A4; g = XGraphics.FromPdfPage(page); y = M;
                        }
                        g.DrawString(line, font, XBrushes.Black, M, y + 9); y += LH;
                    }
                g?.Dispose();
                if (doc.PageCount == 0) doc.AddPage();
                doc.Save(stream, false);
            }
        }
        static IEnumerable<string> Wrap(string line, Func<string, double> width, double max) {
            var cur = "";
            foreach (var word in line.Split(' ')) {
                var next = cur.Length == 0 ? word : cur + " " + word;
                if (cur.Length > 0 && width(next) > max) { yield return cur; cur = word; } else cur = next;
            }
            yield return cur;
        }
        // PDFsharp's core build needs the font files: DejaVu Sans (Debian's fonts-dejavu-core) or Windows' Arial.
        sealed class FileFontResolver : IFontResolver {
            static readonly string[] Files = {
                "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf"),
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "DejaVuSans.ttf") };
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) => new FontResolverInfo("report-font");
            public byte[] GetFont(string faceName) =>
                File.ReadAllBytes(Files.FirstOrDefault(File.Exists) ?? throw new FileNotFoundException("No font for the PDF export: install fonts-dejavu-core"));
        }
    }
}
