namespace TORLERIO
{
    partial class frm_firma_liste_yeni
    {
        private System.ComponentModel.IContainer components = null;

        public frm_firma_liste_yeni()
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
            this.PanelControl3 = new DevExpress.XtraEditors.PanelControl();
            this.txt_ara = new DevExpress.XtraEditors.TextEdit();
            this.sec_konum = new DevExpress.XtraEditors.ComboBoxEdit();
            this.sec_kriter = new DevExpress.XtraEditors.ComboBoxEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.colsKodu = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colsAciklama = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colsHitap = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colsIl = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colsUlke = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colsFiyatTipi = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colnOzelIskontosu = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colSINIF1 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colSINIF2 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colSINIF3 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colSINIF4 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.colSINIF5 = new DevExpress.XtraGrid.Columns.GridColumn();
            this.sec_sSinif1 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sSinif2 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sSinif3 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sSinif4 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sSinif5 = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sHitap = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sIl = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sUlke = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.sec_sFiyatTipi = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.ContextMenu1 = new System.Windows.Forms.ContextMenu();
            this.MenuItem1 = new System.Windows.Forms.MenuItem();
            this.MenuItem4 = new System.Windows.Forms.MenuItem();
            this.MenuItem5 = new System.Windows.Forms.MenuItem();
            this.MenuItem6 = new System.Windows.Forms.MenuItem();
            this.MenuItem7 = new System.Windows.Forms.MenuItem();
            this.MenuItem8 = new System.Windows.Forms.MenuItem();
            this.MenuItem9 = new System.Windows.Forms.MenuItem();
            this.MenuItem10 = new System.Windows.Forms.MenuItem();
            this.MenuItem11 = new System.Windows.Forms.MenuItem();
            this.MenuItem12 = new System.Windows.Forms.MenuItem();
            this.MenuItem16 = new System.Windows.Forms.MenuItem();
            this.MenuItem3 = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            //
            // PanelControl3
            //
            this.PanelControl3.Controls.Add(this.txt_ara);
            this.PanelControl3.Controls.Add(this.sec_konum);
            this.PanelControl3.Controls.Add(this.sec_kriter);
            this.PanelControl3.Controls.Add(this.SimpleButton1);
            this.PanelControl3.Dock = System.Windows.Forms.DockStyle.Top;
            this.PanelControl3.Name = "PanelControl3";
            this.PanelControl3.Size = new System.Drawing.Size(800, 36);
            this.txt_ara.Location = new System.Drawing.Point(8, 8);
            this.txt_ara.Name = "txt_ara";
            this.txt_ara.Size = new System.Drawing.Size(220, 20);
            this.sec_konum.Location = new System.Drawing.Point(236, 8);
            this.sec_konum.Name = "sec_konum";
            this.sec_konum.Properties.Items.AddRange(new object[] { "Kod", "Ad", "Sınıf1", "Sınıf2", "Sınıf3", "Sınıf4", "Sınıf5" });
            this.sec_konum.Size = new System.Drawing.Size(100, 20);
            this.sec_konum.Text = "Ad";
            this.sec_kriter.Location = new System.Drawing.Point(344, 8);
            this.sec_kriter.Name = "sec_kriter";
            this.sec_kriter.Properties.Items.AddRange(new object[] { "Başlar", "Biter", "İçerir", "Boş", "Dolu", "Farklı", "Büyük", "Küçük", "Eşittir" });
            this.sec_kriter.Size = new System.Drawing.Size(100, 20);
            this.sec_kriter.Text = "İçerir";
            this.SimpleButton1.Location = new System.Drawing.Point(452, 6);
            this.SimpleButton1.Name = "SimpleButton1";
            this.SimpleButton1.Size = new System.Drawing.Size(75, 23);
            this.SimpleButton1.Text = "Ara";
            this.SimpleButton1.Click += (s, e) => ara();
            //
            // GridControl1
            //
            this.GridControl1.ContextMenu = this.ContextMenu1;
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] { this.sec_sSinif1, this.sec_sSinif2, this.sec_sSinif3, this.sec_sSinif4, this.sec_sSinif5, this.sec_sHitap, this.sec_sIl, this.sec_sUlke, this.sec_sFiyatTipi });
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1 });
            //
            // GridView1
            //
            this.GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] { this.colsKodu, this.colsAciklama, this.colsHitap, this.colsIl, this.colsUlke, this.colsFiyatTipi, this.colnOzelIskontosu, this.colSINIF1, this.colSINIF2, this.colSINIF3, this.colSINIF4, this.colSINIF5 });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsSelection.MultiSelect = true;
            this.GridView1.CellValueChanged += new DevExpress.XtraGrid.Views.Base.CellValueChangedEventHandler(this.GridView1_CellValueChanged);
            kolon(this.colsKodu, "sKodu", "Firma Kodu", null, 0);
            kolon(this.colsAciklama, "sAciklama", "Firma Adı", null, 1);
            kolon(this.colsHitap, "sHitap", "Hitap", this.sec_sHitap, 2);
            kolon(this.colsIl, "sIl", "İl", this.sec_sIl, 3);
            kolon(this.colsUlke, "sUlke", "Ülke", this.sec_sUlke, 4);
            kolon(this.colsFiyatTipi, "sFiyatTipi", "Fiyat Tipi", this.sec_sFiyatTipi, 5);
            kolon(this.colnOzelIskontosu, "nOzelIskontosu", "Özel İskonto", null, 6);
            kolon(this.colSINIF1, "SINIF1", "Sınıf 1", this.sec_sSinif1, 7);
            kolon(this.colSINIF2, "SINIF2", "Sınıf 2", this.sec_sSinif2, 8);
            kolon(this.colSINIF3, "SINIF3", "Sınıf 3", this.sec_sSinif3, 9);
            kolon(this.colSINIF4, "SINIF4", "Sınıf 4", this.sec_sSinif4, 10);
            kolon(this.colSINIF5, "SINIF5", "Sınıf 5", this.sec_sSinif5, 11);
            foreach (DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit sec in new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit[] { this.sec_sSinif1, this.sec_sSinif2, this.sec_sSinif3, this.sec_sSinif4, this.sec_sSinif5 })
            {
                sec.DisplayMember = "sAciklama";
                sec.ValueMember = "sSinifKodu";
            }
            this.sec_sHitap.DisplayMember = "sHitap";
            this.sec_sHitap.ValueMember = "sHitap";
            this.sec_sIl.DisplayMember = "sIl";
            this.sec_sIl.ValueMember = "sIl";
            this.sec_sUlke.DisplayMember = "sUlke";
            this.sec_sUlke.ValueMember = "sUlke";
            this.sec_sFiyatTipi.DisplayMember = "sFiyatTipi";
            this.sec_sFiyatTipi.ValueMember = "sFiyatTipi";
            //
            // ContextMenu1
            //
            this.ContextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] { this.MenuItem1, this.MenuItem4, this.MenuItem5, this.MenuItem6, this.MenuItem7, this.MenuItem8, this.MenuItem9, this.MenuItem10, this.MenuItem11, this.MenuItem12, this.MenuItem16, this.MenuItem3 });
            this.MenuItem1.Text = "Firma Kartı";
            this.MenuItem1.Click += (s, e) => analiz_Firma_karti();
            this.MenuItem4.Text = "Seçili Kayıtları Sil";
            this.MenuItem4.Click += (s, e) => satir_sil();
            this.MenuItem5.Text = "Cari Hareketler Özet";
            this.MenuItem5.Click += (s, e) => analiz_cari_hareket();
            this.MenuItem6.Text = "İletişim";
            this.MenuItem6.Click += (s, e) => analiz_iletisim();
            this.MenuItem7.Text = "Açık Faturalar";
            this.MenuItem7.Click += (s, e) => analiz_acik_faturalar();
            this.MenuItem8.Text = "Açık Faturalar Analiz";
            this.MenuItem8.Click += (s, e) => analiz_acik_faturalar_analiz();
            this.MenuItem9.Text = "Fatura Kapatma";
            this.MenuItem9.Click += (s, e) => analiz_musteri_satislar();
            this.MenuItem10.Text = "Cari Ekstre";
            this.MenuItem10.Click += (s, e) => analiz_musteri_hareket_ekstre();
            this.MenuItem11.Text = "Karlılık Akış Tablosu";
            this.MenuItem11.Click += (s, e) => analiz_firma_KarlilikAkisTablosu();
            this.MenuItem12.Text = "Karlılık Akış Tablosu (DC)";
            this.MenuItem12.Click += (s, e) => analiz_firma_KarlilikAkisTablosu(3);
            this.MenuItem16.Text = "Satış Detayı";
            this.MenuItem16.Click += new System.EventHandler(this.MenuItem16_Click);
            this.MenuItem3.Text = "Görünümü Kaydet";
            this.MenuItem3.Click += new System.EventHandler(this.MenuItem3_Click);
            //
            // frm_firma_liste_yeni
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.GridControl1);
            this.Controls.Add(this.PanelControl3);
            this.Name = "frm_firma_liste_yeni";
            this.Text = "Firma Listesi";
            this.Load += new System.EventHandler(this.frm_firma_liste_yeni_Load);
            this.ResumeLayout(false);
        }

        private static void kolon(DevExpress.XtraGrid.Columns.GridColumn col, string alan, string baslik, DevExpress.XtraEditors.Repository.RepositoryItem editor, int sira)
        {
            col.FieldName = alan;
            col.Caption = baslik;
            col.Name = "col" + alan;
            col.ColumnEdit = editor;
            col.Visible = true;
            col.VisibleIndex = sira;
        }

        private DevExpress.XtraEditors.PanelControl PanelControl3;
        private DevExpress.XtraEditors.TextEdit txt_ara;
        private DevExpress.XtraEditors.ComboBoxEdit sec_konum;
        private DevExpress.XtraEditors.ComboBoxEdit sec_kriter;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1;
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        private DevExpress.XtraGrid.Columns.GridColumn colsKodu, colsAciklama, colsHitap, colsIl, colsUlke, colsFiyatTipi, colnOzelIskontosu, colSINIF1, colSINIF2, colSINIF3, colSINIF4, colSINIF5;
        private DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit sec_sSinif1, sec_sSinif2, sec_sSinif3, sec_sSinif4, sec_sSinif5, sec_sHitap, sec_sIl, sec_sUlke, sec_sFiyatTipi;
        private System.Windows.Forms.ContextMenu ContextMenu1;
        private System.Windows.Forms.MenuItem MenuItem1, MenuItem3, MenuItem4, MenuItem5, MenuItem6, MenuItem7, MenuItem8, MenuItem9, MenuItem10, MenuItem11, MenuItem12, MenuItem16;
    }
}
