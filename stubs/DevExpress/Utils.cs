// Stands in for DevExpress: DevExpress.Utils / DevExpress.Data value types (own small code, built from the callers).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

namespace DevExpress.Data
{
    public enum ColumnSortOrder { None, Ascending, Descending }
    public enum SummaryItemType { Sum, Min, Max, Count, Average, Custom, None }
}

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum VertAlignment { Default, Top, Center, Bottom }

    /// <summary>Format string + kind, applied when a value is shown.</summary>
    public partial class FormatInfo
    {
        string formatString = "";
        FormatType formatType = FormatType.None;
        public event EventHandler Changed;
        public string FormatString { get { return formatString; } set { formatString = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); } }
        public FormatType FormatType { get { return formatType; } set { formatType = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public string GetDisplayText(object value)
        {
            if (value == null || value is DBNull) return "";
            if (formatString.Length > 0 && value is IFormattable f)
                return formatString.Contains("{") ? string.Format(formatString, value) : f.ToString(formatString, null);
            return Convert.ToString(value);
        }
    }

    public partial class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseTextOptions { get; set; }
        public bool UseBorderColor { get; set; }
        public bool UseImage { get; set; }
    }

    public partial class TextOptions
    {
        readonly AppearanceObject owner;
        HorzAlignment h; VertAlignment v;
        public TextOptions(AppearanceObject owner) { this.owner = owner; }
        public HorzAlignment HAlignment { get { return h; } set { h = value; owner?.OnChanged(); } }
        public VertAlignment VAlignment { get { return v; } set { v = value; owner?.OnChanged(); } }
        /// <summary>
        /// This helper is not part of the DevExpress TextOptions. Default maps like Near or Top,
        /// giving column 0 or row 0. For example, Center/Center gives row 1 and column 1, so the
        /// bit index is 1 * 4 + 1 = 5 and 1 &lt;&lt; 5 = 32, which is
        /// ContentAlignment.MiddleCenter.
        /// </summary>
        public ContentAlignment ToContentAlignment()
        {
            int col = h == HorzAlignment.Far ? 2 : h == HorzAlignment.Center ? 1 : 0;
            int row = v == VertAlignment.Bottom ? 2 : v == VertAlignment.Center ? 1 : 0;
            return (ContentAlignment)(1 << (row * 4 + col));
        }
    }

    /// <summary>Font and colours of a part; raises Changed so the owner can apply them.</summary>
    public partial class AppearanceObject
    {
        Font font; Color foreColor = Color.Empty, backColor = Color.Empty, backColor2 = Color.Empty;
        public AppearanceObject() { Options = new AppearanceOptions(); TextOptions = new TextOptions(this); }
        public event EventHandler Changed;
        internal void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }
        public AppearanceOptions Options { get; private set; }
        public TextOptions TextOptions { get; private set; }
        public Font Font { get { return font; } set { font = value; Options.UseFont = true; OnChanged(); } }
        /// <summary>
        /// Only the Font setter turns on its Use flag in this stub; in DevExpress, setting
        /// ForeColor or BackColor also sets UseForeColor or UseBackColor to true, but here those
        /// flags stay false.
        /// </summary>
        public Color ForeColor { get { return foreColor; } set { foreColor = value; OnChanged(); } }
        public Color BackColor { get { return backColor; } set { backColor = value; OnChanged(); } }
        public Color BackColor2 { get { return backColor2; } set { backColor2 = value; OnChanged(); } }
        public Color BorderColor { get; set; }
    }

    public abstract partial class BaseToolTipItem
    {
        public virtual string Text { get; set; }
        public int LeftIndent { get; set; }
    }
    public partial class ToolTipItem : BaseToolTipItem { }
    public partial class ToolTipTitleItem : ToolTipItem { }
    public partial class ToolTipSeparatorItem : BaseToolTipItem { }

    public partial class ToolTipItemCollection : List<BaseToolTipItem> { }

    /// <summary>A rich tooltip; shown as plain text lines through a WinForms ToolTip.</summary>
    public partial class SuperToolTip
    {
        public SuperToolTip() { Items = new ToolTipItemCollection(); }
        public ToolTipItemCollection Items { get; private set; }
        public override string ToString()
        {
            var sb = new StringBuilder();
            foreach (var i in Items)
                sb.AppendLine(i is ToolTipSeparatorItem ? "----" : new string(' ', Math.Max(0, i.LeftIndent / 3)) + i.Text);
            return sb.ToString().TrimEnd();
        }
        static System.Windows.Forms.ToolTip shared;
        internal static void Attach(System.Windows.Forms.Control c, SuperToolTip tip)
        {
            if (shared == null) shared = new System.Windows.Forms.ToolTip();
            shared.SetToolTip(c, tip == null ? null : tip.ToString());
        }
    }
}

namespace DevExpress.Utils.Win
{
    /// <summary>Only imported by the code; present so the namespace exists.</summary>
    public static partial class UtilsWinNamespace { }
}
namespace DevExpress.XtraPivotGrid { public partial class PivotGridControl : System.Windows.Forms.Control { } }
namespace DevExpress.XtraCharts { public partial class ChartControl : System.Windows.Forms.Control { } }
namespace DevExpress.XtraSpellChecker { public partial class SpellChecker : System.ComponentModel.Component { } }
namespace DevExpress.XtraTreeList { public partial class TreeList : System.Windows.Forms.Control { } }
namespace DevExpress.XtraVerticalGrid { public partial class VGridControl : System.Windows.Forms.Control { } }
namespace DevExpress.XtraPrintingLinks { public partial class CompositeLinkNamespace { } }
namespace DevExpress.XtraPrinting.Export.Pdf { public static partial class PdfExportNamespace { } }
