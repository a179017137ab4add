namespace TORLERIO
{
    partial class frm_fatura_kalemleri_silinen
    {
        private System.ComponentModel.IContainer components = null;

        public frm_fatura_kalemleri_silinen()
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
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.txt_dteFisTarihi1 = new DevExpress.XtraEditors.DateEdit();
            this.sec_resmi = new DevExpress.XtraEditors.CheckEdit();
            this.sec_resmi1 = new DevExpress.XtraEditors.CheckEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.ContextMenu1 = new System.Windows.Forms.ContextMenu();
            this.MenuItem27 = new System.Windows.Forms.MenuItem();
            this.MenuItem29 = new System.Windows.Forms.MenuItem();
            this.MenuItem30 = new System.Windows.Forms.MenuItem();
            this.SaveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.ps = new DevExpress.XtraPrinting.PrintingSystem(this.components);
            this.printlink1 = new DevExpress.XtraPrinting.PrintableComponentLink(this.components);
            this.SuspendLayout();
            //
            // BarManager1
            //
            this.BarButtonItem1 = dugme(1, "Tarih");
            this.BarButtonItem2 = dugme(2, "Stok Kartı");
            this.BarButtonItem3 = dugme(3, "Envanter");
            this.BarButtonItem4 = dugme(4, "Stok Hareketleri");
            this.BarButtonItem5 = dugme(5, "Firma Kartı");
            this.BarButtonItem6 = dugme(6, "Cari Hareketler");
            this.BarButtonItem7 = dugme(7, "İletişim");
            this.BarButtonItem8 = dugme(8, "Yazdır");
            this.BarButtonItem9 = dugme(9, "Excel");
            this.BarButtonItem10 = dugme(10, "Text");
            this.BarButtonItem11 = dugme(11, "Pdf");
            this.BarManager1.Bars.AddRange(new DevExpress.XtraBars.Bar[] { this.Bar1 });
            this.BarManager1.Form = this;
            this.BarManager1.Items.AddRange(new DevExpress.XtraBars.BarItem[] { this.BarButtonItem1, this.BarButtonItem2, this.BarButtonItem3, this.BarButtonItem4, this.BarButtonItem5, this.BarButtonItem6, this.BarButtonItem7, this.BarButtonItem8, this.BarButtonItem9, this.BarButtonItem10, this.BarButtonItem11 });
            this.Bar1.BarName = "Tools";
            this.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top;
            this.Bar1.LinksPersistInfo.AddRange(new DevExpress.XtraBars.LinkPersistInfo[] { new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem1), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem2), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem3), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem4), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem5), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem6), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem7), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem8), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem9), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem10), new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem11) });
            this.Bar1.Text = "Tools";
            this.BarButtonItem1.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem1_ItemClick);
            this.BarButtonItem2.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem2_ItemClick);
            this.BarButtonItem3.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem3_ItemClick);
            this.BarButtonItem4.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem4_ItemClick);
            this.BarButtonItem5.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem5_ItemClick);
            this.BarButtonItem6.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem6_ItemClick);
            this.BarButtonItem7.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem7_ItemClick);
            this.BarButtonItem8.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem8_ItemClick);
            this.BarButtonItem9.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem9_ItemClick);
            this.BarButtonItem10.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem10_ItemClick);
            this.BarButtonItem11.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem11_ItemClick);
            //
            // PanelControl1
            //
            this.PanelControl1.Controls.Add(this.txt_dteFisTarihi1);
            this.PanelControl1.Controls.Add(this.sec_resmi);
            this.PanelControl1.Controls.Add(this.sec_resmi1);
            this.PanelControl1.Controls.Add(this.SimpleButton1);
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(800, 36);
            this.txt_dteFisTarihi1.EditValue = System.DateTime.Today.AddMonths(-1);
            this.txt_dteFisTarihi1.Location = new System.Drawing.Point(8, 8);
            this.txt_dteFisTarihi1.Name = "txt_dteFisTarihi1";
            this.txt_dteFisTarihi1.Size = new System.Drawing.Size(110, 20);
            this.sec_resmi.Location = new System.Drawing.Point(130, 8);
            this.sec_resmi.Name = "sec_resmi";
            this.sec_resmi.Properties.Caption = "Resmi";
            this.sec_resmi.Size = new System.Drawing.Size(90, 20);
            this.sec_resmi.CheckStateChanged += new System.EventHandler(this.sec_resmi_CheckStateChanged);
            this.sec_resmi1.Location = new System.Drawing.Point(226, 8);
            this.sec_resmi1.Name = "sec_resmi1";
            this.sec_resmi1.Properties.Caption = "Resmi 1";
            this.sec_resmi1.Size = new System.Drawing.Size(90, 20);
            this.sec_resmi1.CheckStateChanged += new System.EventHandler(this.sec_resmi1_CheckStateChanged);
            this.SimpleButton1.Location = new System.Drawing.Point(330, 6);
            this.SimpleButton1.Name = "SimpleButton1";
            this.SimpleButton1.Size = new System.Drawing.Size(75, 23);
            this.SimpleButton1.Text = "Listele";
            this.SimpleButton1.Click += (s, e) => ara();
            //
            // GridControl1
            //
            this.GridControl1.ContextMenu = this.ContextMenu1;
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1 });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsBehavior.Editable = false;
            this.printlink1.Component = this.GridControl1;
            this.printlink1.PrintingSystem = this.ps;
            //
            // ContextMenu1
            //
            this.ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] { this.MenuItem27, this.MenuItem29, this.MenuItem30 });
            this.MenuItem27.Text = "Filtre";
            this.MenuItem27.Click += new System.EventHandler(this.MenuItem27_Click);
            this.MenuItem29.Text = "Excel'e Aktar";
            this.MenuItem29.Click += new System.EventHandler(this.MenuItem29_Click);
            this.MenuItem30.Text = "Text'e Aktar";
            this.MenuItem30.Click += new System.EventHandler(this.MenuItem30_Click);
            //
            // frm_fatura_kalemleri_silinen
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.GridControl1);
            this.Controls.Add(this.PanelControl1);
            this.Name = "frm_fatura_kalemleri_silinen";
            this.Text = "Silinen Fatura Kalemleri";
            this.Load += new System.EventHandler(this.frm_fatura_kalemleri_silinen_Load);
            this.ResumeLayout(false);
        }

        private DevExpress.XtraBars.BarButtonItem dugme(int no, string baslik)
        {
            DevExpress.XtraBars.BarButtonItem item = new DevExpress.XtraBars.BarButtonItem();
            item.Caption = baslik;
            item.Id = no - 1;
            item.Name = "BarButtonItem" + no;
            return item;
        }

        private DevExpress.XtraBars.BarManager BarManager1;
        private DevExpress.XtraBars.Bar Bar1;
        private DevExpress.XtraBars.BarButtonItem BarButtonItem1, BarButtonItem2, BarButtonItem3, BarButtonItem4, BarButtonItem5, BarButtonItem6, BarButtonItem7, BarButtonItem8, BarButtonItem9, BarButtonItem10, BarButtonItem11;
        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.DateEdit txt_dteFisTarihi1;
        private DevExpress.XtraEditors.CheckEdit sec_resmi, sec_resmi1;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1;
        private DevExpress.XtraGrid.GridControl GridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        private System.Windows.Forms.ContextMenu ContextMenu1;
        private System.Windows.Forms.MenuItem MenuItem27, MenuItem29, MenuItem30;
        private System.Windows.Forms.SaveFileDialog SaveFileDialog1;
        private DevExpress.XtraPrinting.PrintingSystem ps;
        private DevExpress.XtraPrinting.PrintableComponentLink printlink1;
    }
}
