// Stand-in for XtraEditors, XtraGauges, DevExpress.Utils appearances and the splash screen base: plain WinForms controls with the designer-set properties.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraGauges.Base;
using DevExpress.XtraGauges.Core.Base;
using DevExpress.XtraGauges.Core.Drawing;
using DevExpress.XtraGauges.Core.Model;
using DevExpress.XtraGauges.Win.Gauges.Digital;

namespace DevExpress.Utils {
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum WordWrap { Default, NoWrap, Wrap }
    public class AppearanceOptions { public bool UseFont { get; set; } public bool UseForeColor { get; set; } public bool UseBackColor { get; set; } public bool UseTextOptions { get; set; } }
    public class TextOptions {
        readonly AppearanceObject owner; HorzAlignment h; WordWrap w;
        internal TextOptions(AppearanceObject owner) { this.owner = owner; }
        public HorzAlignment HAlignment { get => h; set { h = value; owner.OnChanged(); } }
        public VertAlignment VAlignment { get; set; }
        public WordWrap WordWrap { get => w; set { w = value; owner.OnChanged(); } }
    }
    /// <summary>Font and colours of a control or a grid element; set on a control, they apply to it at once.</summary>
    public class AppearanceObject {
        readonly Control owner; Font font; Color fore, back;
        public AppearanceObject() { TextOptions = new TextOptions(this); }
        public AppearanceObject(Control owner) : this() { this.owner = owner; }
        public Font Font { get => font; set { font = value; if (owner != null && value != null) owner.Font = value; OnChanged(); } }
        public Color ForeColor { get => fore; set { fore = value; if (owner != null) owner.ForeColor = value; OnChanged(); } }
        public Color BackColor { get => back; set { back = value; if (owner != null) owner.BackColor = value; OnChanged(); } }
        public Color BackColor2 { get; set; }
        /// <summary>
        /// The Use flags are only stored, never set or read here, so an assigned value applies
        /// anyway; DevExpress switches the matching flag on when Font, ForeColor or BackColor is
        /// assigned.
        /// </summary>
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; }
        public event EventHandler Changed;
        internal void OnChanged() {
            // Only the horizontal alignment reaches a plain Label, and always on the top line;
            // DevExpress also applies VAlignment and WordWrap, which this stub stores but never
            // uses.
            if (owner is Label l) l.TextAlign = TextOptions.HAlignment == HorzAlignment.Center ? ContentAlignment.TopCenter : TextOptions.HAlignment == HorzAlignment.Far ? ContentAlignment.TopRight : ContentAlignment.TopLeft;
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }
}
namespace DevExpress.Utils.Frames { class NamespaceToken { } }
namespace DevExpress.Utils.Svg { class NamespaceToken { } }
namespace DevExpress.Data.Mask { public class SimpleMaskManager { } public class RegExpMaskManager { } public class NumericMaskManager { } }
namespace DevExpress.LookAndFeel {
    /// <summary>
    /// SkinName and the mask colours change nothing in this stub, whereas DevExpress paints
    /// controls that use this look and feel with the named skin.
    /// </summary>
    public class UserLookAndFeel { public string SkinName { get; set; } public bool UseDefaultLookAndFeel { get; set; } = true; public Color SkinMaskColor { get; set; } public Color SkinMaskColor2 { get; set; } }
}
namespace DevExpress.XtraEditors.Controls {
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum PictureSizeMode { Clip, Stretch, Zoom, Squeeze, StretchHorizontal, StretchVertical }
}
namespace DevExpress.XtraEditors.Mask { class NamespaceToken { } }
namespace DevExpress.XtraEditors.ViewInfo { class NamespaceToken { } }
namespace DevExpress.XtraEditors {
    using DevExpress.XtraEditors.Controls;
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
    public enum LabelLineOrientation { Default, Horizontal, Vertical }
    public enum LineLocation { Default, Top, Bottom, Left, Right, Center }
    public enum TileItemSize { Default, Small, Medium, Wide, Large }
    public class FormIconOptions { public bool ShowIcon { get; set; } = true; public Image Image { get; set; } }
    public class DxImageUri { public string Uri { get; set; } }
    public class SimpleButtonImageOptions { public DxImageUri ImageUri { get; } = new DxImageUri(); public Image Image { get; set; } }

    public class XtraForm : Form {
        public XtraForm() { Appearance = new AppearanceObject(this); }
        public FormIconOptions IconOptions { get; } = new FormIconOptions();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public AppearanceObject Appearance { get; }
    }
    public static class XtraMessageBox {
        /// <summary>
        /// Shows the standard Windows message box, not the skinned box that DevExpress draws.
        /// </summary>
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(text, caption, buttons);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
    }
    /// <summary>A label; with AllowHtmlString, &lt;br&gt; breaks the line and other tags are dropped.</summary>
    public class LabelControl : Label {
        LabelAutoSizeMode sizeMode;
        public LabelControl() { Appearance = new AppearanceObject(this); AutoSize = true; }
        public AppearanceObject Appearance { get; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool AllowHtmlString { get; set; }
        /// <summary>
        /// Vertical only turns AutoSize off here; DevExpress keeps the width, wraps the text and
        /// grows the height to fit.
        /// </summary>
        public LabelAutoSizeMode AutoSizeMode { get => sizeMode; set { sizeMode = value; AutoSize = value == LabelAutoSizeMode.Default || value == LabelAutoSizeMode.Horizontal; } }
        public Color LineColor { get; set; }
        public LineLocation LineLocation { get; set; }
        public LabelLineOrientation LineOrientation { get; set; }
        public bool LineVisible { get; set; }
        public override string Text {
            get => base.Text;
            // Every tag but <br> is removed, so bold, colour and other formatting are lost;
            // DevExpress renders these tags.
            set => base.Text = AllowHtmlString && value != null ? System.Text.RegularExpressions.Regex.Replace(value.Replace("<br>", Environment.NewLine), "<[^>]+>", "") : value;
        }
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            // Only a bottom line is drawn here; DevExpress also draws it for the other
            // LineLocation values.
            if (LineVisible && LineLocation == LineLocation.Bottom) using (var p = new Pen(LineColor.IsEmpty ? ForeColor : LineColor)) e.Graphics.DrawLine(p, 0, Height - 1, Width, Height - 1);
        }
    }
    public class HyperlinkLabelControl : LabelControl {
        /// <summary>
        /// Only the colour and cursor change, so a click opens nothing; DevExpress raises
        /// HyperlinkClick.
        /// </summary>
        public HyperlinkLabelControl() { ForeColor = Color.Blue; Cursor = Cursors.Hand; }
    }
    public class SimpleButton : Button {
        public SimpleButton() { Appearance = new AppearanceObject(this); }
        public AppearanceObject Appearance { get; }
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }
    public class MaskSettings {
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        public void Set(string key, object value) => values[key] = value;
        public object Get(string key) => values.TryGetValue(key, out var v) ? v : null;
        public string MaskExpression { get => Get("mask") as string; set => Set("mask", value); }
    }
    public class RepositoryItemTextEdit : ISupportInitialize {
        internal RepositoryItemTextEdit(Control owner) { Appearance = new AppearanceObject(owner); }
        public AppearanceObject Appearance { get; }
        public MaskSettings MaskSettings { get; } = new MaskSettings();
        public bool UseMaskAsDisplayFormat { get; set; }
        public bool ReadOnly { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
    /// <summary>The text box inside an editor; here the editor is its own mask box.</summary>
    public class TextBoxMaskBox : TextBox {
        public int MaskBoxSelectionStart { get => SelectionStart; set => SelectionStart = value; }
        public int MaskBoxSelectionLength { get => SelectionLength; set => SelectionLength = value; }
    }
    public class BaseEdit : TextBoxMaskBox {
        public object EditValue { get => Text; set => Text = Convert.ToString(value); }
    }
    /// <summary>
    /// A text editor. With a Simple mask (MaskSettings "MaskManagerType" SimpleMaskManager and "mask") its text, typed or set, keeps
    /// at each place only what the mask allows there ('a': a letter or digit; any other mask character is a literal, put in its place)
    /// and is never longer than the mask.
    /// </summary>
    public class TextEdit : BaseEdit {
        public TextEdit() { Properties = new RepositoryItemTextEdit(this); }
        public RepositoryItemTextEdit Properties { get; }
        public TextBoxMaskBox MaskBox => this;
        protected override void OnTextChanged(EventArgs e) {
            var masked = Properties.MaskSettings.Get("MaskManagerType") as Type == typeof(Data.Mask.SimpleMaskManager) ? Masked(Text, Properties.MaskSettings.MaskExpression ?? "") : Text;
            if (masked == Text) base.OnTextChanged(e);
            else { Text = masked; SelectionStart = masked.Length; }
        }
        static string Masked(string text, string mask) {
            var r = new System.Text.StringBuilder(); int i = 0;
            // Only 'a' is a placeholder here; DevExpress Simple masks also read characters such as
            // '0', '9', 'L' and 'A' as placeholders, which this stub inserts as literal text.
            foreach (var m in mask) {
                if (i >= text.Length) break;
                if (m != 'a') { r.Append(m); if (text[i] == m) i++; continue; }
                while (i < text.Length && !char.IsLetterOrDigit(text[i])) i++;
                if (i < text.Length) r.Append(text[i++]);
            }
            return r.ToString();
        }
    }
    /// <summary>
    /// A lookup editor, a text editor with a popup as XAF's LookupEdit: it shows the chosen item's text; a click, F4 or Alt+Down raises
    /// DropDown and lists the items, a click on one (or Up, Down and Enter) picks it; a typed item's text is picked when the editor is left.
    /// A pick raises SelectionChangeCommitted.
    /// </summary>
    public class LookUpEdit : TextEdit {
        readonly ListBox list = new ListBox { BorderStyle = BorderStyle.None, IntegralHeight = false };
        readonly ToolStripDropDown popup = new ToolStripDropDown { Padding = Padding.Empty };
        object selected;
        public LookUpEdit() {
            popup.Items.Add(new ToolStripControlHost(list) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false });
            list.MouseClick += (s, e) => Pick(list.SelectedItem);
        }
        public List<object> Items { get; } = new List<object>();
        public object SelectedItem { get => selected; set { selected = value; Text = value?.ToString() ?? ""; } }
        public event EventHandler DropDown, SelectionChangeCommitted;
        public void ShowPopup() {
            DropDown?.Invoke(this, EventArgs.Empty);
            list.Items.Clear(); list.Items.AddRange(Items.ToArray()); list.SelectedItem = selected; list.Font = Font;
            popup.Items[0].Size = new Size(Width, Math.Min(20, Math.Max(1, Items.Count)) * list.ItemHeight + 4);
            popup.Show(this, 0, Height);
        }
        void Pick(object item) { popup.Close(); if (item == null) return; SelectedItem = item; SelectionChangeCommitted?.Invoke(this, EventArgs.Empty); }
        protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e); if (!popup.Visible) ShowPopup(); }
        protected override void OnKeyDown(KeyEventArgs e) {
            if (e.KeyCode == Keys.F4 || e.Alt && e.KeyCode == Keys.Down) ShowPopup();
            else if (popup.Visible && (e.KeyCode == Keys.Down || e.KeyCode == Keys.Up)) list.SelectedIndex = Math.Max(0, Math.Min(list.Items.Count - 1, list.SelectedIndex + (e.KeyCode == Keys.Down ? 1 : -1)));
            else if (popup.Visible && e.KeyCode == Keys.Enter) Pick(list.SelectedItem);
            else { base.OnKeyDown(e); return; }
            e.Handled = e.SuppressKeyPress = true;
        }
        protected override void OnLeave(EventArgs e) {
            base.OnLeave(e);
            if (Text == (selected?.ToString() ?? "")) return;
            var typed = Items.FirstOrDefault(i => string.Equals(i.ToString(), Text, StringComparison.CurrentCultureIgnoreCase));
            if (typed != null) Pick(typed); else SelectedItem = selected;
        }
    }
    public class PanelControl : Panel, ISupportInitialize {
        public PanelControl() { Appearance = new AppearanceObject(this); }
        public AppearanceObject Appearance { get; }
        /// <summary>
        /// Stored only, so no border style is drawn, unlike DevExpress.
        /// </summary>
        public new BorderStyles BorderStyle { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class GroupControl : GroupBox, ISupportInitialize {
        public GroupControl() { Appearance = new AppearanceObject(this); }
        public AppearanceObject Appearance { get; }
        public BorderStyles BorderStyle { get; set; }
        /// <summary>
        /// Ignored here, so the GroupBox caption still shows when it is false; DevExpress hides it.
        /// </summary>
        public bool ShowCaption { get; set; } = true;
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class RepositoryItemPictureEdit {
        readonly PictureBox owner;
        internal RepositoryItemPictureEdit(PictureBox owner) { this.owner = owner; Appearance = new AppearanceObject(owner); }
        public AppearanceObject Appearance { get; }
        public bool AllowFocused { get; set; } public bool ShowMenu { get; set; } public bool ReadOnly { get; set; }
        /// <summary>
        /// Ignored here: the picture is always zoomed, while DevExpress sizes the image by this
        /// setting.
        /// </summary>
        public PictureSizeMode SizeMode { get; set; }
    }
    public class PictureEdit : PictureBox {
        public PictureEdit() { Properties = new RepositoryItemPictureEdit(this); SizeMode = PictureBoxSizeMode.Zoom; }
        public RepositoryItemPictureEdit Properties { get; }
        public object EditValue { get => Image; set => Image = value as Image; }
    }
    public class MarqueeProgressBarControl : ProgressBar {
        public MarqueeProgressBarControl() { Style = ProgressBarStyle.Marquee; }
        public object EditValue { get; set; }
    }
    public class TileItemElement { public string Text { get; set; } }
    public class TileItem : Component {
        public List<TileItemElement> Elements { get; } = new List<TileItemElement>();
        public int Id { get; set; }
        public TileItemSize ItemSize { get; set; }
        public string Name { get; set; }
        public string Text { get => Elements.FirstOrDefault()?.Text; set { if (Elements.Count == 0) Elements.Add(new TileItemElement()); Elements[0].Text = value; } }
    }
}
namespace DevExpress.XtraSplashScreen {
    /// <summary>A splash form; ProcessCommand receives what the application reports while it starts.</summary>
    public class SplashScreen : DevExpress.XtraEditors.XtraForm {
        public SplashScreen() { FormBorderStyle = FormBorderStyle.None; StartPosition = FormStartPosition.CenterScreen; ShowInTaskbar = false; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }
}

namespace DevExpress.XtraGauges.Base { public interface IGauge { string Name { get; set; } } }
namespace DevExpress.XtraGauges.Core.Base {
    public struct PointF2D { public PointF2D(float x, float y) { X = x; Y = y; } public float X { get; set; } public float Y { get; set; } }
    public struct TextSpacing { public TextSpacing(int left, int top, int right, int bottom) { Left = left; Top = top; Right = right; Bottom = bottom; } public int Left, Top, Right, Bottom; }
}
namespace DevExpress.XtraGauges.Core.Drawing {
    /// <summary>A solid brush given as "Color:#RRGGBB".</summary>
    public class SolidBrushObject {
        public SolidBrushObject(string value) { try { Color = ColorTranslator.FromHtml(value.Substring(value.IndexOf(':') + 1)); } catch (Exception) { Color = Color.Black; } }
        public Color Color { get; }
    }
}
namespace DevExpress.XtraGauges.Core.Model { public enum DigitalBackgroundShapeSetType { Default, Style1, Style2, Style3, Style4, Style5, Style6, Style7, Style8, Style9, Style10, Style11, Style12, Style13, Style14, Style15, Style16, Style17, Style18, Style19, Style20 } }
namespace DevExpress.XtraGauges.Win.Gauges.Digital {
    public class BaseShapeAppearance { public SolidBrushObject ContentBrush { get; set; } }
    public class DigitalBackgroundLayerComponent : ISupportInitialize {
        public PointF2D TopLeft { get; set; } public PointF2D BottomRight { get; set; }
        public string Name { get; set; } public DigitalBackgroundShapeSetType ShapeType { get; set; } public int ZOrder { get; set; }
        public void BeginInit() { } public void EndInit() { }
    }
    public class DigitalBackgroundLayerCollection : List<DigitalBackgroundLayerComponent> { }
    /// <summary>A digital read-out: its Text is drawn in Bounds by the gauge control.</summary>
    public class DigitalGauge : IGauge, ISupportInitialize {
        string text;
        public string Name { get; set; }
        public BaseShapeAppearance AppearanceOn { get; } = new BaseShapeAppearance();
        public BaseShapeAppearance AppearanceOff { get; } = new BaseShapeAppearance();
        public DigitalBackgroundLayerCollection BackgroundLayers { get; } = new DigitalBackgroundLayerCollection();
        public Rectangle Bounds { get; set; }
        public int DigitCount { get; set; }
        public TextSpacing Padding { get; set; }
        public string Text { get => text; set { text = value; Owner?.Invalidate(); } }
        internal Control Owner { get; set; }
        public void BeginInit() { } public void EndInit() { }
    }
}
namespace DevExpress.XtraGauges.Win {
    public class GaugeCollection : List<IGauge> {
        readonly GaugeControl owner;
        internal GaugeCollection(GaugeControl owner) { this.owner = owner; }
        public new void AddRange(IEnumerable<IGauge> gauges) { foreach (var g in gauges) { if (g is DigitalGauge d) d.Owner = owner; Add(g); } owner.Invalidate(); }
    }
    public class GaugeControl : Control, ISupportInitialize {
        public GaugeControl() { Gauges = new GaugeCollection(this); DoubleBuffered = true; SetStyle(ControlStyles.SupportsTransparentBackColor, true); }
        public GaugeCollection Gauges { get; }
        public bool AutoLayout { get; set; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public void BeginInit() { } public void EndInit() { }
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            // BackgroundLayers, DigitCount and Padding are ignored, and the text is drawn in a
            // font instead of DevExpress's segment-style digits.
            foreach (var g in Gauges.OfType<DigitalGauge>()) {
                var r = g.Bounds.IsEmpty ? ClientRectangle : g.Bounds;
                using (var back = new SolidBrush(g.AppearanceOff.ContentBrush?.Color ?? Color.Black)) e.Graphics.FillRectangle(back, r);
                using (var fore = new SolidBrush(g.AppearanceOn.ContentBrush?.Color ?? Color.Lime))
                using (var font = new Font("Monospace", Math.Max(8f, r.Height * 0.45f), FontStyle.Bold, GraphicsUnit.Pixel))
                using (var f = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                    e.Graphics.DrawString(g.Text ?? "", font, fore, r, f);
            }
        }
    }
}
