// Stands in for DevExpress: bars, tabs, printing, splash screen and bar code (XtraBars, XtraTab, XtraPrinting, XtraSplashScreen, XtraWaitForm); own small code.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraBars
{
    public partial class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; private set; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    /// <summary>A command; PerformClick raises ItemClick. Shown as a tool strip button by its BarManager.</summary>
    public partial class BarItem : Component
    {
        string caption = ""; bool enabled = true;
        internal ToolStripItem StripItem;
        public event ItemClickEventHandler ItemClick;
        public BarManager Manager { get; set; }
        public string Name { get; set; }
        public int Id { get; set; }
        public string Caption { get { return caption; } set { caption = value ?? ""; if (StripItem != null) StripItem.Text = caption; } }
        public bool Enabled { get { return enabled; } set { enabled = value; if (StripItem != null) StripItem.Enabled = value; } }
        public object Tag { get; set; }
        public Image Glyph { get; set; }
        public void PerformClick() { if (Enabled) ItemClick?.Invoke(this, new ItemClickEventArgs(this)); }
    }
    public partial class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Caption = caption; manager?.Items.Add(this); }
    }
    public partial class BarItems : NotifyingCollection<BarItem> { }

    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public partial class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public BarItem Item { get; private set; }
        public bool BeginGroup { get; set; }
    }
    public partial class LinksInfo : NotifyingCollection<LinkPersistInfo> { }

    /// <summary>A tool bar: the items linked to it are shown, in link order.</summary>
    public partial class Bar
    {
        public Bar() { LinksPersistInfo = new LinksInfo(); }
        public string BarName { get; set; }
        public string Text { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public LinksInfo LinksPersistInfo { get; private set; }
    }
    public partial class Bars : NotifyingCollection<Bar> { }

    /// <summary>Holds the bar items of a form and shows them as a tool strip on Form.</summary>
    public partial class BarManager : Component, ISupportInitialize
    {
        Control form;
        readonly ToolStrip strip = new ToolStrip { Dock = DockStyle.Top };
        public BarManager()
        {
            Items = new BarItems(); Items.Changed += (s, e) => Build();
            Bars = new Bars(); Bars.Changed += (s, e) => { foreach (var b in Bars) { b.LinksPersistInfo.Changed -= Rebuild; b.LinksPersistInfo.Changed += Rebuild; } Build(); };
        }
        void Rebuild(object sender, EventArgs e) { Build(); }
        public Bars Bars { get; private set; }
        public BarManager(IContainer container) : this() { container?.Add(this); }
        public BarItems Items { get; private set; }
        public int MaxItemId { get; set; }
        public Control Form
        {
            get { return form; }
            set
            {
                if (form != null) { form.Controls.Remove(strip); form.ControlAdded -= KeepOutermost; }
                form = value;
                if (value != null) { value.Controls.Add(strip); strip.SendToBack(); value.ControlAdded += KeepOutermost; }
                Build();
            }
        }
        /// <summary>The strip stays last in the form's controls, so it docks above everything else.</summary>
        void KeepOutermost(object sender, ControlEventArgs e) { if (e.Control != strip) strip.SendToBack();
        }
        /// <summary>
        /// Every bar's links go into one tool strip docked at the top, and DockStyle, DockRow,
        /// DockCol, BeginGroup and Bar.Text are ignored. When no bar has any link, every item in
        /// Items is shown. DevExpress instead docks each bar on its own and shows only the items
        /// linked to a bar.
        /// </summary>
        void Build()
        {
            strip.Items.Clear();
            var links = Bars.SelectMany(b => b.LinksPersistInfo).ToList();
            foreach (var it in links.Count > 0 ? links.Select(l => l.Item) : Items)
            {
                var b = new ToolStripButton(it.Caption, it.Glyph) { Enabled = it.Enabled };
                var item = it;
                b.Click += (s, e) => item.PerformClick();
                it.StripItem = b;
                it.Manager = this;
                strip.Items.Add(b);
            }
            strip.Visible = strip.Items.Count > 0;
        }
        public void BeginInit() { }
        public void EndInit() { Build(); }
    }
}

namespace DevExpress.XtraTab
{
    public partial class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; private set; }
        public XtraTabPage Page { get; private set; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public partial class XtraTabPage : TabPage { }

    /// <summary>A TabControl whose page change raises SelectedPageChanged.</summary>
    public partial class XtraTabControl : TabControl, ISupportInitialize
    {
        XtraTabPage last;
        public event TabPageChangedEventHandler SelectedPageChanged;
        public int SelectedTabPageIndex { get { return SelectedIndex; } set { SelectedIndex = value; } }
        public XtraTabPage SelectedTabPage { get { return SelectedTab as XtraTabPage; } set { SelectedTab = value; } }
        /// <summary>
        /// PrevPage is the page remembered at the last change or at EndInit. If EndInit was never
        /// called, PrevPage is null on the first change. DevExpress reports the page that was
        /// actually selected before.
        /// </summary>
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            var prev = last; last = SelectedTabPage;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, last));
        }
        public void BeginInit() { }
        public void EndInit() { last = SelectedTabPage; }
    }
}

namespace DevExpress.XtraPrinting
{
    /// <summary>Lays the rows of the linked grid out as a plain table on A4 pages (drawn into images for the preview).</summary>
    public partial class PrintingSystem : Component
    {
        public PrintingSystem() { }
        public PrintingSystem(IContainer container) : this() { container?.Add(this); }
        internal List<string[]> Rows = new List<string[]>();

        /// <summary>A preview window showing the pages.</summary>
        public DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx PreviewRibbonFormEx
        {
            get { return new DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx(RenderPages()); }
        }
        public DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx PreviewFormEx { get { return PreviewRibbonFormEx; } }

        /// <summary>The pages at 100 dpi (A4 portrait), the first row of each page repeating the captions.</summary>
        public List<Bitmap> RenderPages()
        {
            var pages = new List<Bitmap>();
            int next = 1;
            do
            {
                var bmp = new Bitmap(827, 1169);
                using (var g = Graphics.FromImage(bmp))
                using (var font = new Font("Tahoma", 8f))
                using (var bold = new Font("Tahoma", 8f, FontStyle.Bold))
                {
                    g.Clear(Color.White);
                    var area = new Rectangle(50, 50, 727, 1069);
                    int cols = Rows.Count == 0 ? 1 : Rows.Max(r => r.Length);
                    float w = area.Width / (float)Math.Max(1, cols), h = font.GetHeight(g) + 3, y = area.Top;
                    string[] header = Rows.Count > 0 ? Rows[0] : new string[0];
                    for (int i = 0; i < header.Length; i++) g.DrawString(header[i], bold, Brushes.Black, new RectangleF(area.Left + i * w, y, w - 2, h));
                    y += h; g.DrawLine(Pens.Black, area.Left, y, area.Right, y);
                    for (; next < Rows.Count && y + h <= area.Bottom; next++, y += h)
                        for (int i = 0; i < Rows[next].Length; i++) g.DrawString(Rows[next][i], font, Brushes.Black, new RectangleF(area.Left + i * w, y, w - 2, h));
                }
                pages.Add(bmp);
            } while (next < Rows.Count);
            return pages;
        }
    }

    /// <summary>Links a grid to a PrintingSystem; CreateDocument takes the grid's rows.</summary>
    public partial class PrintableComponentLink : Component
    {
        public PrintableComponentLink() { }
        public PrintableComponentLink(PrintingSystem ps) { PrintingSystem = ps; }
        public PrintableComponentLink(IContainer container) : this() { container?.Add(this); }
        public IComponent Component { get; set; }
        public PrintingSystem PrintingSystem { get; set; }
        public void CreateDocument() { CreateDocument(PrintingSystem); }
        /// <summary>
        /// Rows come only from a GridControl's main GridView or from a GridView given directly, and
        /// any other component yields an empty table. DevExpress can print any printable component.
        /// </summary>
        public void CreateDocument(PrintingSystem ps)
        {
            PrintingSystem = ps;
            var gc = Component as DevExpress.XtraGrid.GridControl;
            var view = gc?.MainView as DevExpress.XtraGrid.Views.Grid.GridView ?? Component as DevExpress.XtraGrid.Views.Grid.GridView;
            ps.Rows = view == null ? new List<string[]>() : view.TextTable();
        }
        public void ShowPreview() { if (PrintingSystem != null) { CreateDocument(PrintingSystem); PrintingSystem.PreviewRibbonFormEx.Show(); } }
    }
}

namespace DevExpress.XtraPrinting.Preview
{
    /// <summary>Print preview: the pages one under the other in a scrolling window.</summary>
    public partial class PrintPreviewRibbonFormEx : DevExpress.XtraEditors.XtraForm
    {
        public PrintPreviewRibbonFormEx() : this(new List<Bitmap>()) { }
        /// <summary>
        /// The preview is only a scrolling column of page images, with no ribbon and no print, zoom
        /// or export commands, unlike the DevExpress preview form.
        /// </summary>
        public PrintPreviewRibbonFormEx(List<Bitmap> pages)
        {
            Text = "Önizleme";
            Size = new Size(880, 700);
            var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true, FlowDirection = FlowDirection.TopDown, WrapContents = false, BackColor = Color.Gray };
            foreach (var p in pages) panel.Controls.Add(new PictureBox { Image = p, Size = p.Size, Margin = new Padding(10) });
            Controls.Add(panel);
            Pages = pages;
        }
        public List<Bitmap> Pages { get; private set; }
    }
}

namespace DevExpress.XtraPrinting.BarCode
{
    public abstract partial class BarCodeGeneratorBase { }
    public partial class EAN13Generator : BarCodeGeneratorBase { }
}

namespace DevExpress.XtraWaitForm
{
    /// <summary>A small "please wait" window.</summary>
    public partial class WaitForm : DevExpress.XtraEditors.XtraForm
    {
        readonly Label caption = new Label { Dock = DockStyle.Top, Height = 24, Font = new Font("Tahoma", 10f, FontStyle.Bold), Text = "Lütfen Bekleyiniz..." };
        readonly Label description = new Label { Dock = DockStyle.Fill, Text = "Yükleniyor..." };
        public WaitForm()
        {
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
            ClientSize = new Size(260, 64);
            Padding = new Padding(8);
            Controls.Add(description);
            Controls.Add(caption);
        }
        public virtual void SetCaption(string text) { caption.Text = text; }
        public virtual void SetDescription(string text) { description.Text = text; }
        public virtual void ProcessCommand(Enum cmd, object arg) { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    /// <summary>Shows one wait form (any Form type) without blocking the caller, and closes it.</summary>
    public partial class SplashScreenManager : Component
    {
        static Form current;
        public static bool IsSplashFormVisible { get { return current != null && !current.IsDisposed; } }
        public static void ShowForm(Type type) { ShowForm(null, type, false, false); }
        public static void ShowForm(Type type, bool useFadeIn, bool useFadeOut) { ShowForm(null, type, useFadeIn, useFadeOut); }
        /// <summary>
        /// The form is created and shown on the caller's thread, and parentForm, useFadeIn and
        /// useFadeOut are ignored. It therefore repaints only while the caller pumps messages.
        /// DevExpress shows splash forms on a separate thread.
        /// </summary>
        public static void ShowForm(Form parentForm, Type type, bool useFadeIn, bool useFadeOut)
        {
            CloseForm();
            current = (Form)Activator.CreateInstance(type);
            current.StartPosition = FormStartPosition.CenterScreen;
            current.Show();
            current.Refresh();
            Application.DoEvents();
        }
        public static void CloseForm() { CloseForm(false); }
        public static void CloseForm(bool throwExceptionIfAlreadyClosed)
        {
            var f = current; current = null;
            if (f == null) { if (throwExceptionIfAlreadyClosed) throw new InvalidOperationException("Splash form is not shown."); return; }
            if (!f.IsDisposed) { f.Close(); f.Dispose(); }
        }
        public static void SetWaitFormCaption(string text) { (current as DevExpress.XtraWaitForm.WaitForm)?.SetCaption(text); }
        public static void SetWaitFormDescription(string text) { (current as DevExpress.XtraWaitForm.WaitForm)?.SetDescription(text); }
    }
}

namespace DevExpress.XtraEditors
{
    /// <summary>Draws its Text as an EAN-13 bar code (12 digits get their check digit added) with the digits below.</summary>
    public partial class BarCodeControl : Control
    {
        static readonly string[] L = { "0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011" };
        static readonly string[] Parity = { "LLLLLL", "LLGLGG", "LLGGLG", "LLGGGL", "LGLLGG", "LGGLLG", "LGGGLL", "LGLGLG", "LGLGGL", "LGGLGL" };
        public BarCodeControl() { DoubleBuffered = true; BackColor = Color.White; Symbology = new DevExpress.XtraPrinting.BarCode.EAN13Generator(); }
        public bool AutoModule { get; set; }
        public DevExpress.XtraPrinting.BarCode.BarCodeGeneratorBase Symbology { get; set; }
        public bool ShowText { get; set; } = true;
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }

        /// <summary>The 13 digits (check digit computed when 12 are given), or null when Text is not an EAN-13.</summary>
        public static string Ean13(string text)
        {
            text = (text ?? "").Trim();
            if ((text.Length != 12 && text.Length != 13) || !text.All(char.IsDigit)) return null;
            int sum = 0;
            for (int i = 0; i < 12; i++) sum += (text[i] - '0') * (i % 2 == 0 ? 1 : 3);
            char check = (char)('0' + (10 - sum % 10) % 10);
            if (text.Length == 13 && text[12] != check) return null;
            return text.Substring(0, 12) + check;
        }

        /// <summary>The 95 modules of the code ('1' = bar).</summary>
        public static string Modules(string ean)
        {
            var s = new System.Text.StringBuilder("101");
            string parity = Parity[ean[0] - '0'];
            for (int i = 1; i <= 6; i++)
            {
                string l = L[ean[i] - '0'];
                s.Append(parity[i - 1] == 'L' ? l : new string(l.Select(c => c == '0' ? '1' : '0').Reverse().ToArray()));
            }
            s.Append("01010");
            for (int i = 7; i <= 12; i++) s.Append(new string(L[ean[i] - '0'].Select(c => c == '0' ? '1' : '0').ToArray()));
            s.Append("101");
            return s.ToString();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = new Rectangle(Padding.Left, Padding.Top, ClientSize.Width - Padding.Horizontal, ClientSize.Height - Padding.Vertical);
            // Symbology is ignored, and Text is always drawn as EAN-13, whatever generator is set.
            string ean = Ean13(Text);
            int textH = ShowText ? Font.Height : 0;
            if (ean == null) { TextRenderer.DrawText(e.Graphics, Text, Font, r, ForeColor); return; }
            string m = Modules(ean);
            float w = Math.Max(1f, AutoModule ? r.Width / 95f : Math.Max(1, r.Width / 95));
            float x0 = r.Left + (r.Width - w * 95) / 2;
            using (var b = new SolidBrush(ForeColor))
            {
                for (int i = 0; i < m.Length; i++)
                    if (m[i] == '1') e.Graphics.FillRectangle(b, x0 + i * w, r.Top, w, Math.Max(1, r.Height - textH));
                if (ShowText)
                    TextRenderer.DrawText(e.Graphics, ean, Font, new Rectangle(r.Left, r.Bottom - textH, r.Width, textH), ForeColor, TextFormatFlags.HorizontalCenter);
            }
        }
    }
}
