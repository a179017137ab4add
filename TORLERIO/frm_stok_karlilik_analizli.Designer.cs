namespace TORLERIO
{
    partial class frm_stok_karlilik_analizli
    {
        private System.ComponentModel.IContainer components = null;

        public frm_stok_karlilik_analizli()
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
            this.BarButtonItem10 = new DevExpress.XtraBars.BarButtonItem();
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.txt_dteFisTarihi1 = new DevExpress.XtraEditors.DateEdit();
            this.txt_dteFisTarihi2 = new DevExpress.XtraEditors.DateEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.ContextMenu1 = new System.Windows.Forms.ContextMenu();
            this.MenuItem25 = new System.Windows.Forms.MenuItem();
            this.SaveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.SuspendLayout();
            //
            // BarManager1
            //
            this.BarManager1.Bars.AddRange(new DevExpress.XtraBars.Bar[] { this.Bar1 });
            this.BarManager1.Form = this;
            this.BarManager1.Items.AddRange(new DevExpress.XtraBars.BarItem[] { this.BarButtonItem10 });
            this.Bar1.BarName = "Tools";
            this.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Top;
            this.Bar1.LinksPersistInfo.AddRange(new DevExpress.XtraBars.LinkPersistInfo[] { new DevExpress.XtraBars.LinkPersistInfo(this.BarButtonItem10) });
            this.Bar1.Text = "Tools";
            this.BarButtonItem10.Caption = "Pdf";
            this.BarButtonItem10.Name = "BarButtonItem10";
            this.BarButtonItem10.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem10_ItemClick);
            //
            // PanelControl1
            //
            this.PanelControl1.Controls.Add(this.txt_dteFisTarihi1);
            this.PanelControl1.Controls.Add(this.txt_dteFisTarihi2);
            this.PanelControl1.Controls.Add(this.SimpleButton1);
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(800, 36);
            this.txt_dteFisTarihi1.EditValue = new System.DateTime(System.DateTime.Today.Year, 1, 1);
            this.txt_dteFisTarihi1.Location = new System.Drawing.Point(8, 8);
            this.txt_dteFisTarihi1.Name = "txt_dteFisTarihi1";
            this.txt_dteFisTarihi1.Size = new System.Drawing.Size(110, 20);
            this.txt_dteFisTarihi2.EditValue = System.DateTime.Today;
            this.txt_dteFisTarihi2.Location = new System.Drawing.Point(126, 8);
            this.txt_dteFisTarihi2.Name = "txt_dteFisTarihi2";
            this.txt_dteFisTarihi2.Size = new System.Drawing.Size(110, 20);
            this.SimpleButton1.Location = new System.Drawing.Point(250, 6);
            this.SimpleButton1.Name = "SimpleButton1";
            this.SimpleButton1.Size = new System.Drawing.Size(75, 23);
            this.SimpleButton1.Text = "Listele";
            this.SimpleButton1.Click += (s, e) => dataload();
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
            this.ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] { this.MenuItem25 });
            this.MenuItem25.Text = "Filtre";
            //
            // frm_stok_karlilik_analizli
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.GridControl1);
            this.Controls.Add(this.PanelControl1);
            this.Name = "frm_stok_karlilik_analizli";
            this.Text = "Stok Karlılık Analizi";
            this.Load += (s, e) => dataload();
            this.ResumeLayout(false);
        }

        private DevExpress.XtraBars.BarManager BarManager1;
        private DevExpress.XtraBars.Bar Bar1;
        private DevExpress.XtraBars.BarButtonItem BarButtonItem10;
        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.DateEdit txt_dteFisTarihi1, txt_dteFisTarihi2;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1;
        private DevExpress.XtraGrid.GridControl GridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        private System.Windows.Forms.ContextMenu ContextMenu1;
        private System.Windows.Forms.SaveFileDialog SaveFileDialog1;
    }
}
