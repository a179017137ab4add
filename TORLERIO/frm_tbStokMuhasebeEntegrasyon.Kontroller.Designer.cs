namespace TORLERIO
{
    partial class frm_tbStokMuhasebeEntegrasyon
    {
        private System.ComponentModel.IContainer components = null;

        public frm_tbStokMuhasebeEntegrasyon()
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
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.sec_nFirmaID = new DevExpress.XtraEditors.LookUpEdit();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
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
            this.BarButtonItem10.Caption = "Sipariş Ver";
            this.BarButtonItem10.Name = "BarButtonItem10";
            this.BarButtonItem10.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.BarButtonItem10_ItemClick);
            //
            // PanelControl1
            //
            this.PanelControl1.Controls.Add(this.LabelControl1);
            this.PanelControl1.Controls.Add(this.sec_nFirmaID);
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(800, 36);
            this.LabelControl1.Location = new System.Drawing.Point(8, 11);
            this.LabelControl1.Name = "LabelControl1";
            this.LabelControl1.Text = "Firma";
            this.sec_nFirmaID.Location = new System.Drawing.Point(80, 8);
            this.sec_nFirmaID.Name = "sec_nFirmaID";
            this.sec_nFirmaID.Properties.DisplayMember = "sAciklama";
            this.sec_nFirmaID.Properties.ValueMember = "nFirmaID";
            this.sec_nFirmaID.Size = new System.Drawing.Size(260, 20);
            //
            // GridControl1
            //
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1 });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsSelection.MultiSelect = true;
            //
            // frm_tbStokMuhasebeEntegrasyon
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.GridControl1);
            this.Controls.Add(this.PanelControl1);
            this.Name = "frm_tbStokMuhasebeEntegrasyon";
            this.Text = "Stok Muhasebe Entegrasyonu";
            this.Load += new System.EventHandler(this.frm_tbStokMuhasebeEntegrasyon_Load);
            this.ResumeLayout(false);
        }

        private DevExpress.XtraBars.BarManager BarManager1;
        private DevExpress.XtraBars.Bar Bar1;
        private DevExpress.XtraBars.BarButtonItem BarButtonItem10;
        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.LabelControl LabelControl1;
        private DevExpress.XtraEditors.LookUpEdit sec_nFirmaID;
        private DevExpress.XtraGrid.GridControl GridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1;
    }
}
