/*
 * Previews stock slips chosen by criteria and posts the previewed lines as journal vouchers. The
 * preview button copies the criteria from the editors into fields before loading. Posting later
 * uses those fields, not the editors, to mark the slips, and it walks the rows held in dataset1.
 * sorgu is a small helper that fills a DataSet from a query over the connection string; the load
 * handler uses it to list the movement types.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_tbMuhasebe_Entegre_Toplu : global::DevExpress.XtraEditors.XtraForm
    {
        public string connection;
        public object firmano, donemno, kullanici;
        private DataSet dataset1;
        // The criteria of the last preview, which SimpleButton4 posts.
        private string sFisTipi, sFirmaKodu1, sFirmaKodu2;
        private DateTime dteFisTarihi1, dteFisTarihi2;
        private long lFisNo1, lFisNo2;
        private int bIade, nFirmaUzunluk;
        private bool bYenile;

        /// <summary>
        /// Fill opens a closed connection itself and closes it again when done. The query text runs
        /// as given, with no parameters.
        /// </summary>
        private DataSet sorgu(string query, string tablo)
        {
            OleDbConnection conn = new OleDbConnection();
            OleDbCommand cmd = new OleDbCommand();
            OleDbDataAdapter da = new OleDbDataAdapter();
            conn.ConnectionString = connection;
            cmd.Connection = conn;
            cmd.CommandText = query;
            da.SelectCommand = cmd;
            DataSet ds = new DataSet();
            da.Fill(ds, tablo);
            conn.Close();
            return ds;
        }

        private void frm_tbMuhasebe_Entegre_Toplu_Load(object sender, EventArgs e)
        {
            sec_sHareketTipi.Properties.DataSource = sorgu("SELECT DISTINCT sHareketTipi FROM tbStokFisiMaster ORDER BY sHareketTipi", "TABLE1").Tables[0];
            XtraTabControl1.SelectedTabPageIndex = 0;
        }

        private void SimpleButton1_Click(object sender, EventArgs e)
        {
            // Conversions.ToLong and ToInteger throw on empty or non-numeric text. That ends the
            // click with the fields before it already overwritten and no preview loaded.
            sFisTipi = sec_sFisTipi.Text;
            dteFisTarihi1 = Conversions.ToDate(txt_dteFisTarihi1.EditValue);
            dteFisTarihi2 = Conversions.ToDate(txt_dteFisTarihi2.EditValue);
            lFisNo1 = Conversions.ToLong(txt_lFisNo1.Text);
            lFisNo2 = Conversions.ToLong(txt_lFisNo2.Text);
            sFirmaKodu1 = txt_sFirmaKodu1.Text;
            sFirmaKodu2 = txt_sFirmaKodu2.Text;
            // This is the index of the radio item: 0 Normal, 1 İade, 2 Tümü.
            bIade = sec_bIade.SelectedIndex;
            bYenile = sec_bYenile.Checked;
            nFirmaUzunluk = Conversions.ToInteger(txt_nFirmaUzunluk.Text);
            dataload(sFisTipi, dteFisTarihi1, dteFisTarihi2, lFisNo1, lFisNo2, sFirmaKodu1, sFirmaKodu2, bIade, bYenile, nFirmaUzunluk);
        }

        // Posts the previewed lines: each voucher (lFisNo of the preview) gets the next number of
        // its voucher type, its descriptions and its lines; then the slips are marked as posted
        // and the next journal voucher number is moved on.
        private void SimpleButton4_Click(object sender, EventArgs e)
        {
            if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Fişler Muhasebeye Aktarılsın mı...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return;
            OleDbConnection cn = new OleDbConnection();
            OleDbCommand cmd = new OleDbCommand();
            cn.ConnectionString = connection;
            cmd.Connection = cn;
            cn.Open();
            // This starts as null, so the first row always opens a voucher. After that a voucher
            // starts whenever lFisNo differs from the row before. The rows must come grouped by
            // lFisNo, or a number seen again later gets a second voucher.
            object onizlemeFisNo = null;
            long lFisNo = 0;
            foreach (DataRow row in dataset1.Tables[0].Rows)
            {
                if (!row["lFisNo"].Equals(onizlemeFisNo))
                {
                    onizlemeFisNo = row["lFisNo"];
                    cmd.Parameters.Clear();
                    // The highest number of this voucher type plus one, or 1 when none exist. Each
                    // voucher's lines are inserted before the next voucher asks, so the numbers
                    // climb: with 120 as the highest FA, the previewed vouchers become 121, then
                    // 122.
                    cmd.CommandText = "SELECT COALESCE(MAX(lFisNo), 0) + 1 FROM tbMuhasebeFisi WHERE sMuhFisTipi = ?";
                    cmd.Parameters.AddWithValue("@sMuhFisTipi", Conversions.ToString(row["sFisTipi"]).Trim());
                    lFisNo = Conversions.ToLong(cmd.ExecuteScalar());
                    tbMuhasebeFisi_Aciklamasi_kaydet_yeni(Conversions.ToDate(row["dteFisTarihi"]), Conversions.ToString(row["sFisTipi"]).Trim(), lFisNo, Conversions.ToString(row["sFisAciklama1"]).Trim(), Conversions.ToString(row["sFisAciklama2"]).Trim(), Conversions.ToString(row["sFisAciklama3"]).Trim(), Conversions.ToString(row["sFisAciklama4"]).Trim(), Conversions.ToString(row["sFisAciklama5"]).Trim(), 0);
                }
                cmd.Parameters.Clear();
                // Values are added in the order of the column list. OleDb binds the ? marks by
                // position, so the names @p0 to @p16 serve only to keep the parameter names
                // distinct.
                cmd.CommandText = "INSERT INTO tbMuhasebeFisi (dteFisTarihi, sMuhFisTipi, lFisNo, nHesapID, sAciklama, lBorcTutar, lAlacakTutar, lGirenMiktar, lCikanMiktar, sHareketTipi, sMasrafMerkezi, nStokFisiID, sDovizCinsi, lDovizKuru, lDovizMiktari, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)";
                foreach (object deger in new object[] { Conversions.ToDate(row["dteFisTarihi"]), Conversions.ToString(row["sFisTipi"]).Trim(), lFisNo, Conversions.ToLong(row["nHesapID"]), Conversions.ToString(row["sSatirAciklamasi"]), Conversions.ToDecimal(row["lBorcTutar"]), Conversions.ToDecimal(row["lAlacakTutar"]), Conversions.ToDecimal(row["lGirenMiktar"]), Conversions.ToDecimal(row["lCikanMiktar"]), Conversions.ToString(row["sHareketTipi"]), Conversions.ToString(row["sMasrafMerkezi"]), Conversions.ToLong(row["nStokFisiID"]), Conversions.ToString(row["sDovizCinsi"]).Trim(), Conversions.ToDecimal(row["lDovizKuru"]), Conversions.ToDecimal(row["lDovizMiktari"]), Conversions.ToString(kullanici), DateTime.Now })
                    cmd.Parameters.AddWithValue("@p" + cmd.Parameters.Count, deger);
                cmd.ExecuteNonQuery();
            }
            cn.Close();
            // The slips are marked, and the journal number moved on, with the criteria saved at
            // preview time, after the insert connection is closed.
            bMuhasebeyeIslendimi_degistir(sFisTipi, dteFisTarihi1, dteFisTarihi2, lFisNo1, lFisNo2, sFirmaKodu1, sFirmaKodu2, bIade, bYenile, nFirmaUzunluk);
            lMuhasebeFisNo_degistir();
            // This stops the same preview from being posted again from this button.
            SimpleButton4.Enabled = false;
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("İşlem Tamamlandı...!", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
    }
}
