using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_cari_hareketler_detayli : DevExpress.XtraEditors.XtraForm
    {
        public object connection, firmano, donemno, kullanici;

        public frm_cari_hareketler_detayli()
        {
            InitializeComponent();
        }

        // Every firm movement between the two dates, narrowed by the search text on the firm
        // code, the firm name or the movement text.
        private void ara()
        {
            string kosul = "";
            if (Strings.Trim(txt_ara.Text) != "")
                kosul = " AND " + (sec_konum.Text == "Kod" ? "tbFirma.sKodu" : sec_konum.Text == "Açıklama" ? "tbFirmaHareketi.sAciklama" : "tbFirma.sAciklama") + sorgu_kriter_string(txt_ara.Text, sec_kriter.Text);
            GridControl1.DataSource = frm_liste.sorgu(connection, "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT tbFirma.sKodu, tbFirma.sAciklama AS sFirmaAdi, tbFirmaHareketi.dteIslemTarihi, tbFirmaHareketi.sFisTipi, tbFirmaHareketi.lFisNo, tbFirmaHareketi.sAciklama, tbFirmaHareketi.lBorcTutar, tbFirmaHareketi.lAlacakTutar FROM tbFirmaHareketi INNER JOIN tbFirma ON tbFirmaHareketi.nFirmaID = tbFirma.nFirmaID WHERE tbFirmaHareketi.dteIslemTarihi BETWEEN ? AND ? " + kosul + " ORDER BY tbFirma.sKodu, tbFirmaHareketi.dteIslemTarihi", Conversions.ToDate(txt_dteTarih1.EditValue), Conversions.ToDate(txt_dteTarih2.EditValue).Date.AddDays(1).AddMilliseconds(-1));
            GridControl1.DataMember = null;
        }

        private void InitializeComponent()
        {
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.txt_ara = new DevExpress.XtraEditors.TextEdit();
            this.sec_konum = new DevExpress.XtraEditors.ComboBoxEdit();
            this.sec_kriter = new DevExpress.XtraEditors.ComboBoxEdit();
            this.txt_dteTarih1 = new DevExpress.XtraEditors.DateEdit();
            this.txt_dteTarih2 = new DevExpress.XtraEditors.DateEdit();
            this.SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.SuspendLayout();
            int x = 8;
            foreach (Control c in new Control[] { this.txt_ara, this.sec_konum, this.sec_kriter, this.txt_dteTarih1, this.txt_dteTarih2, this.SimpleButton1 })
            {
                c.Location = new System.Drawing.Point(x, 8);
                c.Size = new System.Drawing.Size(110, 20);
                this.PanelControl1.Controls.Add(c);
                x += 118;
            }
            this.SimpleButton1.Size = new System.Drawing.Size(75, 23);
            this.txt_ara.Name = "txt_ara";
            this.sec_konum.Name = "sec_konum";
            this.sec_konum.Properties.Items.AddRange(new object[] { "Kod", "Ad", "Açıklama" });
            this.sec_konum.Text = "Ad";
            this.sec_kriter.Name = "sec_kriter";
            this.sec_kriter.Properties.Items.AddRange(new object[] { "Başlar", "Biter", "İçerir", "Boş", "Dolu", "Farklı", "Büyük", "Küçük", "Eşittir" });
            this.sec_kriter.Text = "İçerir";
            this.txt_dteTarih1.Name = "txt_dteTarih1";
            this.txt_dteTarih1.EditValue = new DateTime(DateTime.Today.Year, 1, 1);
            this.txt_dteTarih2.Name = "txt_dteTarih2";
            this.txt_dteTarih2.EditValue = DateTime.Today;
            this.SimpleButton1.Name = "SimpleButton1";
            this.SimpleButton1.Text = "Ara";
            this.SimpleButton1.Click += (s, e) => ara();
            this.PanelControl1.Dock = DockStyle.Top;
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(800, 36);
            this.GridControl1.Dock = DockStyle.Fill;
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { this.GridView1 });
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsBehavior.Editable = false;
            this.ClientSize = new System.Drawing.Size(800, 500);
            this.Controls.Add(this.GridControl1);
            this.Controls.Add(this.PanelControl1);
            this.Name = "frm_cari_hareketler_detayli";
            this.Text = "Cari Hareketler Detaylı";
            this.Load += (s, e) => ara();
            this.ResumeLayout(false);
        }

        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.TextEdit txt_ara;
        private DevExpress.XtraEditors.ComboBoxEdit sec_konum, sec_kriter;
        private DevExpress.XtraEditors.DateEdit txt_dteTarih1, txt_dteTarih2;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1;
        private DevExpress.XtraGrid.GridControl GridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView GridView1;
    }
}
