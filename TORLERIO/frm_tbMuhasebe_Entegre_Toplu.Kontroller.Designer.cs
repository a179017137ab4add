namespace TORLERIO
{
    partial class frm_tbMuhasebe_Entegre_Toplu
    {
        private System.ComponentModel.IContainer components = null;

        public frm_tbMuhasebe_Entegre_Toplu()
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
            this.XtraTabControl1 = new DevExpress.XtraTab.XtraTabControl();
            this.XtraTabPage1 = new DevExpress.XtraTab.XtraTabPage();
            this.XtraTabPage2 = new DevExpress.XtraTab.XtraTabPage();
            this.sec_sFisTipi = new DevExpress.XtraEditors.ComboBoxEdit();
            this.txt_dteFisTarihi1 = new DevExpress.XtraEditors.DateEdit();
            this.txt_dteFisTarihi2 = new DevExpress.XtraEditors.DateEdit();
            this.txt_lFisNo1 = new DevExpress.XtraEditors.TextEdit();
            this.txt_lFisNo2 = new DevExpress.XtraEditors.TextEdit();
            this.txt_sFirmaKodu1 = new DevExpress.XtraEditors.TextEdit();
            this.txt_sFirmaKodu2 = new DevExpress.XtraEditors.TextEdit();
            this.sec_bIade = new DevExpress.XtraEditors.RadioGroup();
            this.sec_bYenile = new DevExpress.XtraEditors.CheckEdit();
            this.txt_nFirmaUzunluk = new DevExpress.XtraEditors.TextEdit();
            this.sec_bIskontolarAyriHesapta = new DevExpress.XtraEditors.CheckEdit();
            this.sec_bHareketTipi = new DevExpress.XtraEditors.RadioGroup();
            this.sec_sHareketTipi = new DevExpress.XtraEditors.LookUpEdit();
            this.txt_sAciklama1 = new DevExpress.XtraEditors.TextEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.SimpleButton4 = new DevExpress.XtraEditors.SimpleButton();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.SuspendLayout();
            //
            // XtraTabPage1: the criteria
            //
            int y = 8;
            foreach (object[] satir in new object[][] {
                new object[] { "Fiş Tipi", this.sec_sFisTipi, "sec_sFisTipi" },
                new object[] { "Fiş Tarihi", this.txt_dteFisTarihi1, "txt_dteFisTarihi1", this.txt_dteFisTarihi2, "txt_dteFisTarihi2" },
                new object[] { "Fiş No", this.txt_lFisNo1, "txt_lFisNo1", this.txt_lFisNo2, "txt_lFisNo2" },
                new object[] { "Firma Kodu", this.txt_sFirmaKodu1, "txt_sFirmaKodu1", this.txt_sFirmaKodu2, "txt_sFirmaKodu2" },
                new object[] { "İade", this.sec_bIade, "sec_bIade" },
                new object[] { "", this.sec_bYenile, "sec_bYenile" },
                new object[] { "Firma Adı Uzunluğu", this.txt_nFirmaUzunluk, "txt_nFirmaUzunluk" },
                new object[] { "", this.sec_bIskontolarAyriHesapta, "sec_bIskontolarAyriHesapta" },
                new object[] { "Hareket Tipi", this.sec_bHareketTipi, "sec_bHareketTipi", this.sec_sHareketTipi, "sec_sHareketTipi" },
                new object[] { "Açıklama", this.txt_sAciklama1, "txt_sAciklama1" } })
            {
                DevExpress.XtraEditors.LabelControl etiket = new DevExpress.XtraEditors.LabelControl();
                etiket.Text = (string)satir[0];
                etiket.Location = new System.Drawing.Point(8, y + 3);
                this.XtraTabPage1.Controls.Add(etiket);
                for (int i = 1; i < satir.Length; i += 2)
                {
                    System.Windows.Forms.Control c = (System.Windows.Forms.Control)satir[i];
                    c.Name = (string)satir[i + 1];
                    c.Location = new System.Drawing.Point(140 + (i - 1) * 110, y);
                    c.Size = new System.Drawing.Size(c is DevExpress.XtraEditors.RadioGroup ? 210 : 200, 22);
                    this.XtraTabPage1.Controls.Add(c);
                }
                y += 30;
            }
            this.sec_sFisTipi.Properties.Items.AddRange(new object[] { "FA", "FS", "DG", "DC", "HA", "HS", "MM" });
            this.sec_sFisTipi.Text = "FA";
            this.txt_dteFisTarihi1.EditValue = new System.DateTime(System.DateTime.Today.Year, System.DateTime.Today.Month, 1);
            this.txt_dteFisTarihi2.EditValue = System.DateTime.Today;
            this.txt_lFisNo1.Text = "1";
            this.txt_lFisNo2.Text = "999999999";
            this.sec_bIade.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] { new DevExpress.XtraEditors.Controls.RadioGroupItem(0, "Normal"), new DevExpress.XtraEditors.Controls.RadioGroupItem(1, "İade"), new DevExpress.XtraEditors.Controls.RadioGroupItem(2, "Tümü") });
            this.sec_bIade.SelectedIndex = 2;
            this.sec_bYenile.Properties.Caption = "Aktarılmış Fişler de";
            this.txt_nFirmaUzunluk.Text = "40";
            this.sec_bIskontolarAyriHesapta.Properties.Caption = "İskontolar Ayrı Hesapta";
            this.sec_bHareketTipi.Properties.Items.AddRange(new DevExpress.XtraEditors.Controls.RadioGroupItem[] { new DevExpress.XtraEditors.Controls.RadioGroupItem(0, "Fişteki"), new DevExpress.XtraEditors.Controls.RadioGroupItem(1, "Seçilen") });
            this.sec_bHareketTipi.SelectedIndex = 0;
            this.sec_sHareketTipi.Properties.DisplayMember = "sHareketTipi";
            this.sec_sHareketTipi.Properties.ValueMember = "sHareketTipi";
            this.SimpleButton1.Location = new System.Drawing.Point(140, y);
            this.SimpleButton1.Name = "SimpleButton1";
            this.SimpleButton1.Size = new System.Drawing.Size(90, 23);
            this.SimpleButton1.Text = "Önizle";
            this.SimpleButton1.Click += new System.EventHandler(this.SimpleButton1_Click);
            this.XtraTabPage1.Controls.Add(this.SimpleButton1);
            this.XtraTabPage1.Name = "XtraTabPage1";
            this.XtraTabPage1.Text = "Kriterler";
            //
            // XtraTabPage2: the preview
            //
            this.SimpleButton4.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.SimpleButton4.Enabled = false;
            this.SimpleButton4.Name = "SimpleButton4";
            this.SimpleButton4.Size = new System.Drawing.Size(90, 28);
            this.SimpleButton4.Text = "Muhasebeye Aktar";
            this.SimpleButton4.Click += new System.EventHandler(this.SimpleButton4_Click);
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1 });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsBehavior.Editable = false;
            this.XtraTabPage2.Controls.Add(this.GridControl1);
            this.XtraTabPage2.Controls.Add(this.SimpleButton4);
            this.XtraTabPage2.Name = "XtraTabPage2";
            this.XtraTabPage2.Text = "Önizleme";
            this.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.XtraTabControl1.Name = "XtraTabControl1";
            this.XtraTabControl1.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] { this.XtraTabPage1, this.XtraTabPage2 });
            //
            // frm_tbMuhasebe_Entegre_Toplu
            //
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.XtraTabControl1);
            this.Name = "frm_tbMuhasebe_Entegre_Toplu";
            this.Text = "Toplu Muhasebe Entegrasyonu";
            this.Load += new System.EventHandler(this.frm_tbMuhasebe_Entegre_Toplu_Load);
            this.ResumeLayout(false);
        }

        private DevExpress.XtraTab.XtraTabControl XtraTabControl1;
        private DevExpress.XtraTab.XtraTabPage XtraTabPage1, XtraTabPage2;
        private DevExpress.XtraEditors.ComboBoxEdit sec_sFisTipi;
        private DevExpress.XtraEditors.DateEdit txt_dteFisTarihi1, txt_dteFisTarihi2;
        private DevExpress.XtraEditors.TextEdit txt_lFisNo1, txt_lFisNo2, txt_sFirmaKodu1, txt_sFirmaKodu2, txt_nFirmaUzunluk, txt_sAciklama1;
        private DevExpress.XtraEditors.RadioGroup sec_bIade, sec_bHareketTipi;
        private DevExpress.XtraEditors.CheckEdit sec_bYenile, sec_bIskontolarAyriHesapta;
        private DevExpress.XtraEditors.LookUpEdit sec_sHareketTipi;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1, SimpleButton4;
        private DevExpress.XtraGrid.GridControl GridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1;
    }
}
