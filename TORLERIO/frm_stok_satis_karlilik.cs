/*
 * Builds a filter panel above frm_liste's read-only grid and wires both Load and the Listele
 * button to dataload. dataload reads the panel controls each time it runs. The cost combo picks
 * the cost expression, islem picks the grouping columns, and the date range and the two search
 * boxes become query parameters. The opener's criteria strings are spliced into the SQL text, and
 * the result goes through the base class's sorgu and listele.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    // Sales profitability of the sold stock between DateEdit1 and DateEdit2: quantity, sales,
    // cost (purchase price of the stock card, or the average purchase price) and profit, per
    // stock (islem 2) or per firm (any other islem). The opener adds its own conditions
    // (kriter_musteriID, kriter_fistipi); txt_ara / txt_ara_stok narrow by firm / stock name.
    public partial class frm_stok_satis_karlilik : frm_liste
    {
        public object kullanici;
        /// <summary>
        /// Both criteria are empty by default, which adds no condition. kriter_fistipi is placed
        /// inside IN ( ), so it must be a list of SQL values.
        /// </summary>
        public string kriter_musteriID = "", kriter_fistipi = "";
        public int islem = 2;
        public DevExpress.XtraEditors.DateEdit DateEdit1, DateEdit2;
        public DevExpress.XtraEditors.TextEdit txt_ara, txt_ara_stok;
        public DevExpress.XtraEditors.ComboBoxEdit sec_MaliyetTipi;
        private DevExpress.XtraEditors.PanelControl PanelControl1;
        private DevExpress.XtraEditors.SimpleButton SimpleButton1;

        public frm_stok_satis_karlilik()
        {
            PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            DateEdit1 = new DevExpress.XtraEditors.DateEdit();
            DateEdit2 = new DevExpress.XtraEditors.DateEdit();
            txt_ara = new DevExpress.XtraEditors.TextEdit();
            txt_ara_stok = new DevExpress.XtraEditors.TextEdit();
            sec_MaliyetTipi = new DevExpress.XtraEditors.ComboBoxEdit();
            SimpleButton1 = new DevExpress.XtraEditors.SimpleButton();
            PanelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            PanelControl1.Size = new System.Drawing.Size(760, 36);
            // The six controls are laid out left to right at x = 8, 126, 244, 362, 480 and 598,
            // each 110 wide with an 8-pixel gap.
            int x = 8;
            foreach (System.Windows.Forms.Control c in new System.Windows.Forms.Control[] { DateEdit1, DateEdit2, txt_ara, txt_ara_stok, sec_MaliyetTipi, SimpleButton1 })
            {
                c.Location = new System.Drawing.Point(x, 8);
                c.Size = new System.Drawing.Size(110, 20);
                PanelControl1.Controls.Add(c);
                x += 118;
            }
            sec_MaliyetTipi.Properties.Items.AddRange(new object[] { "Stok Kartından", "Ortalama Alış" });
            // The default text selects the stock card's purchase price, and dataload compares
            // against this exact text.
            sec_MaliyetTipi.Text = "Stok Kartından";
            DateEdit1.EditValue = new DateTime(DateTime.Today.Year, 1, 1);
            DateEdit2.EditValue = DateTime.Today;
            SimpleButton1.Text = "Listele";
            SimpleButton1.Click += (s, e) => dataload();
            Controls.Add(PanelControl1);
            Name = "frm_stok_satis_karlilik";
            Text = "Satış Karlılık";
            Load += (s, e) => dataload();
        }

        private void dataload()
        {
            // Any combo text other than Stok Kartından selects the average purchase price over all
            // purchase entries of the stock, which is 0 when the stock has no purchase quantity.
            string maliyet = sec_MaliyetTipi.Text == "Stok Kartından" ? "tbStok.lAlisFiyati" : "COALESCE((SELECT SUM(A.lGirisTutar) / NULLIF(SUM(A.lGirisMiktar1), 0) FROM tbStokFisiDetayi A WHERE A.nStokID = tbStok.nStokID), 0)";
            // The same column pair is used in SELECT, GROUP BY and ORDER BY, so the three stay
            // consistent.
            string grup = islem == 2 ? "tbStok.sModel, tbStok.sAciklama" : "tbFirma.sKodu, tbFirma.sAciklama";
            // Profit is summed per line as amount minus quantity times cost; for example, a line
            // of 4 units sold for 100 at a cost of 20 adds 20. The four values bind in ? order:
            // start date, the end date moved to one millisecond before the next midnight, then the
            // firm and stock patterns. An empty search box gives %%, which matches any non-NULL
            // name. kriter_musteriID is inserted as raw SQL text just before GROUP BY.
            listele(sorgu(connection, "SELECT " + grup + ", SUM(tbStokFisiDetayi.lCikisMiktar1) AS lMiktar, SUM(tbStokFisiDetayi.lCikisTutar) AS lSatisTutari, SUM(tbStokFisiDetayi.lCikisMiktar1 * " + maliyet + ") AS lMaliyet, SUM(tbStokFisiDetayi.lCikisTutar - tbStokFisiDetayi.lCikisMiktar1 * " + maliyet + ") AS lKar FROM tbStokFisiDetayi INNER JOIN tbStokFisiMaster ON tbStokFisiDetayi.nStokFisiID = tbStokFisiMaster.nStokFisiID INNER JOIN tbStok ON tbStokFisiDetayi.nStokID = tbStok.nStokID INNER JOIN tbFirma ON tbStokFisiMaster.nFirmaID = tbFirma.nFirmaID WHERE tbStokFisiDetayi.lCikisMiktar1 <> 0 AND tbStokFisiMaster.dteFisTarihi BETWEEN ? AND ? AND tbFirma.sAciklama LIKE ? AND tbStok.sAciklama LIKE ? "
                + kriter_musteriID + (kriter_fistipi != "" ? " AND tbStokFisiMaster.sFisTipi IN (" + kriter_fistipi + ") " : "") + " GROUP BY " + grup + " ORDER BY " + grup,
                Conversions.ToDate(DateEdit1.EditValue), Conversions.ToDate(DateEdit2.EditValue).Date.AddDays(1).AddMilliseconds(-1), "%" + txt_ara.Text + "%", "%" + txt_ara_stok.Text + "%"));
        }
    }
}
