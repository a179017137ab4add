namespace TORLERIO
{
    partial class frm_tbMizan
    {
        private System.ComponentModel.IContainer components = null;

        public frm_tbMizan()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.BarManager1 = new DevExpress.XtraBars.BarManager(this.components);
            this.Bar1 = new DevExpress.XtraBars.Bar();
            this.BarButtonItem1 = new DevExpress.XtraBars.BarButtonItem();
            this.BarButtonItem2 = new DevExpress.XtraBars.BarButtonItem();
            this.BarButtonItem3 = new DevExpress.XtraBars.BarButtonItem();
            this.BarButtonItem4 = new DevExpress.XtraBars.BarButtonItem();
            this.BarButtonItem5 = new DevExpress.XtraBars.BarButtonItem();
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl3 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl4 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl5 = new DevExpress.XtraEditors.LabelControl();
            this.txt_dteTarih1 = new DevExpress.XtraEditors.DateEdit();
            this.txt_dteTarih2 = new DevExpress.XtraEditors.DateEdit();
            this.txt_sHesapKodu1 = new DevExpress.XtraEditors.TextEdit();
            this.txt_sHesapKodu2 = new DevExpress.XtraEditors.TextEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.SimpleButton2 = new DevExpress.XtraEditors.SimpleButton();
            this.SimpleButton3 = new DevExpress.XtraEditors.SimpleButton();
            this.XtraTabControl1 = new DevExpress.XtraTab.XtraTabControl();
            this.XtraTabPage1 = new DevExpress.XtraTab.XtraTabPage();
            this.XtraTabPage2 = new DevExpress.XtraTab.XtraTabPage();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.GridControl2 = new DevExpress.XtraGrid.GridControl();
            this.GridView2 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.SaveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.ps = new DevExpress.XtraPrinting.PrintingSystem(this.components);
            this.printlink1 = new DevExpress.XtraPrinting.PrintableComponentLink(this.components);
            this.printlink2 = new DevExpress.XtraPrinting.PrintableComponentLink(this.components);
            this.SuspendLayout();
            //
            // BarManager1
            //
            this.BarManager1.Bars.AddRange(new DevExpress.XtraBars.Bar[] { this.Bar1 });
            this.BarManager1.Form = this;
            this.BarManager1.Items.AddRange(new DevExpress.XtraBars.BarItem[] { this.BarButtonItem1, this.BarButtonItem2, this.BarButtonItem3, this.BarButtonItem4, this.BarButtonItem5 });
            this.Bar1.BarName = "Tools";
            this.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top;
            this.Bar1.LinksPersistInfo.AddRange(new DevExpress.XtraBars.LinkPersistInfo[] { new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem1), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem2), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem3), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem4), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem5) });
            this.Bar1.Text = "Tools";
            this.BarButtonItem1.Caption = "Yazdır";
            this.BarButtonItem1.Name = "BarButtonItem1";
            this.BarButtonItem1.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem1_ItemClick);
            this.BarButtonItem2.Caption = "Excel";
            this.BarButtonItem2.Name = "BarButtonItem2";
            this.BarButtonItem2.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem2_ItemClick);
            this.BarButtonItem3.Caption = "Text";
            this.BarButtonItem3.Name = "BarButtonItem3";
            this.BarButtonItem3.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem3_ItemClick);
            this.BarButtonItem4.Caption = "Pdf";
            this.BarButtonItem4.Name = "BarButtonItem4";
            this.BarButtonItem4.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem4_ItemClick);
            this.BarButtonItem5.Caption = "Büyüt";
            this.BarButtonItem5.Name = "BarButtonItem5";
            this.BarButtonItem5.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem5_ItemClick);
            //
            // PanelControl1
            //
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(800, 64);
            yerlestir(this.LabelControl1, "Başlangıç Tarihi", 8, 8);
            yerlestir(this.txt_dteTarih1, "txt_dteTarih1", 110, 8);
            yerlestir(this.LabelControl2, "Bitiş Tarihi", 230, 8);
            yerlestir(this.txt_dteTarih2, "txt_dteTarih2", 332, 8);
            yerlestir(this.LabelControl3, "Hesap Kodu", 8, 36);
            yerlestir(this.txt_sHesapKodu1, "txt_sHesapKodu1", 110, 36);
            yerlestir(this.LabelControl4, "-", 230, 36);
            yerlestir(this.txt_sHesapKodu2, "txt_sHesapKodu2", 332, 36);
            yerlestir(this.LabelControl5, "Mizan", 460, 8);
            yerlestir(this.SimpleButton1, "Listele", 560, 6);
            yerlestir(this.SimpleButton3, "Yazdır", 560, 34);
            yerlestir(this.SimpleButton2, "Kapat", 660, 6);
            this.txt_dteTarih1.EditValue = new System.DateTime(System.DateTime.Today.Year, 1, 1);
            this.txt_dteTarih2.EditValue = System.DateTime.Today;
            this.txt_sHesapKodu1.Text = "";
            this.txt_sHesapKodu2.Text = "ZZZ";
            this.SimpleButton1.Click += (s, e) => dataload();
            this.SimpleButton2.Click += new System.EventHandler(this.SimpleButton2_Click);
            this.SimpleButton3.Click += (s, e) => gorunum_yazdir();
            //
            // XtraTabControl1
            //
            this.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.XtraTabControl1.Name = "XtraTabControl1";
            this.XtraTabControl1.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] { this.XtraTabPage1, this.XtraTabPage2 });
            this.XtraTabControl1.SelectedPageChanged += new DevExpress.XtraTab.TabPageChangedEventHandler(this.XtraTabControl1_SelectedPageChanged);
            this.XtraTabPage1.Controls.Add(this.GridControl1);
            this.XtraTabPage1.Name = "XtraTabPage1";
            this.XtraTabPage1.Text = "Mizan";
            this.XtraTabPage2.Controls.Add(this.GridControl2);
            this.XtraTabPage2.Name = "XtraTabPage2";
            this.XtraTabPage2.Text = "Ana Hesap Mizanı";
            izgara(this.GridControl1, this.GridView1, "1");
            izgara(this.GridControl2, this.GridView2, "2");
            this.printlink1.Component = this.GridControl1;
            this.printlink1.PrintingSystem = this.ps;
            this.printlink2.Component = this.GridControl2;
            this.printlink2.PrintingSystem = this.ps;
            //
            // frm_tbMizan
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.XtraTabControl1);
            this.Controls.Add(this.PanelControl1);
            this.Name = "frm_tbMizan";
            this.Text = "Mizan";
            this.Load += new System.EventHandler(this.frm_tbMizan_Load);
            this.ResumeLayout(false);
        }

        private void yerlestir(System.Windows.Forms.Control c, string yazi, int x, int y)
        {
            c.Location = new System.Drawing.Point(x, y);
            c.Size = new System.Drawing.Size(96, 22);
            if (c is DevExpress.XtraEditors.BaseEdit) c.Name = yazi; else c.Text = yazi;
            this.PanelControl1.Controls.Add(c);
        }

        private static void izgara(DevExpress.XtraGrid.GridControl gc, DevExpress.XtraGrid.Views.Grid.GridView gv, string no)
        {
            gc.Dock = System.Windows.Forms.DockStyle.Fill;
            gc.MainView = gv;
            gc.Name = "GridControl" + no;
            gc.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { gv });
            gv.GridControl = gc;
            gv.Name = "GridView" + no;
            gv.OptionsBehavior.Editable = false;
            string[,] kolonlar = { { "sKodu", "Hesap Kodu" }, { "sAciklama", "Hesap Adı" }, { "lBorc", "Borç" }, { "lAlacak", "Alacak" }, { "lBorcBakiye", "Borç Bakiye" }, { "lAlacakBakiye", "Alacak Bakiye" } };
            for (int i = 0; i < kolonlar.GetLength(0); i++)
            {
                DevExpress.XtraGrid.Columns.GridColumn col = new DevExpress.XtraGrid.Columns.GridColumn();
                col.FieldName = kolonlar[i, 0];
                col.Caption = kolonlar[i, 1];
                col.Name = "col" + kolonlar[i, 0] + no;
                col.Visible = true;
                col.VisibleIndex = i;
                if (i > 1)
                {
                    col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
                    col.DisplayFormat.FormatString = "#,0.00";
                }
                gv.Columns.Add(col);
            }
        }

        private DevExpress.XtraBars.BarManager BarManager1;
        private DevExpress.XtraBars.Bar Bar1;
        private DevExpress.XtraBars.BarButtonItem BarButtonItem1, BarButtonItem2, BarButtonItem3, BarButtonItem4, BarButtonItem5;
        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.LabelControl LabelControl1, LabelControl2, LabelControl3, LabelControl4, LabelControl5;
        private DevExpress.XtraEditors.DateEdit txt_dteTarih1, txt_dteTarih2;
        private DevExpress.XtraEditors.TextEdit txt_sHesapKodu1, txt_sHesapKodu2;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1, SimpleButton2, SimpleButton3;
        private DevExpress.XtraTab.XtraTabControl XtraTabControl1;
        private DevExpress.XtraTab.XtraTabPage XtraTabPage1, XtraTabPage2;
        private DevExpress.XtraGrid.GridControl GridControl1, GridControl2;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1, GridView2;
        private System.Windows.Forms.SaveFileDialog SaveFileDialog1;
        private DevExpress.XtraPrinting.PrintingSystem ps;
        private DevExpress.XtraPrinting.PrintableComponentLink printlink1, printlink2;
    }
}
