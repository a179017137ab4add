/*
 * Lets the user pick a firm, type order quantities for stock items in a grid and place one order
 * from the selected rows. Each query goes through sorgu_query, which puts the firm and period
 * numbers into the placeholders of the text. The grid lists each stock item with its purchase and
 * sale account codes, its purchase price and a zero quantity column to fill in.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_tbStokMuhasebeEntegrasyon : DevExpress.XtraEditors.XtraForm
    {
        public object connection, firmano, donemno, kullanici;

        private string sorgu_query(string query)
        {
            // No padding is added: firmano 12 and donemno 1 turn *!F into F012 and !D into D0001,
            // while firmano 5 gives F05.
            query = query.Replace("*!F", "F0" + Conversions.ToString(firmano));
            query = query.Replace("!D", "D000" + Conversions.ToString(donemno));
            return query;
        }

        private DataTable sorgu(string query)
        {
            return frm_liste.sorgu(connection, sorgu_query(query));
        }

        // The stock items with the accounts they post to (purchase 6, sale 13), an order quantity
        // to fill in, and the firms to order from.
        private void frm_tbStokMuhasebeEntegrasyon_Load(object sender, EventArgs e)
        {
            sec_nFirmaID.Properties.DataSource = sorgu("SELECT nFirmaID, sKodu, sAciklama FROM tbFirma ORDER BY sAciklama");
            // Each account subquery takes the link with no branch and no movement type; a stock
            // item without one shows an empty code. lMiktar is a numeric(18,4) zero, so the column
            // holds a decimal the user types into.
            GridControl1.DataSource = sorgu("SELECT tbStok.nStokID, tbStok.sModel, tbStok.sAciklama, COALESCE((SELECT H.sKodu FROM tbStokMuhasebeEntegrasyon E INNER JOIN tbHesapPlani H ON E.nHesapID = H.nHesapID WHERE E.nStokID = tbStok.nStokID AND E.nSubeMagazaHesapTipi = 6 AND E.sSubeMagaza = '' AND E.sHareketTipi = ''), '') AS sAlisHesabi, COALESCE((SELECT H.sKodu FROM tbStokMuhasebeEntegrasyon E INNER JOIN tbHesapPlani H ON E.nHesapID = H.nHesapID WHERE E.nStokID = tbStok.nStokID AND E.nSubeMagazaHesapTipi = 13 AND E.sSubeMagaza = '' AND E.sHareketTipi = ''), '') AS sSatisHesabi, COALESCE(tbStok.lAlisFiyati, 0) AS lFiyat, CAST(0 AS numeric(18, 4)) AS lMiktar FROM tbStok ORDER BY tbStok.sModel");
        }

        // Places one order (the next order number of the type) for the firm chosen, with a line
        // for each selected stock item that has a quantity; then moves the order number on.
        private void tbSiparisVer(int nSiparisTipi)
        {
            // This commits the cell being edited, so a quantity typed but not yet left is read
            // below.
            GridView1.PostEditor();
            if (sec_nFirmaID.EditValue == null || sec_nFirmaID.EditValue == DBNull.Value)
            {
                DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Firma Seçiniz...!", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            long lSiparisNo = sorgu_lSiparisNo(nSiparisTipi);
            int satir = 0;
            foreach (int handle in GridView1.GetSelectedRows())
            {
                DataRow dr = GridView1.GetDataRow(handle);
                decimal lMiktari = Conversions.ToDecimal(dr["lMiktar"]);
                // Each other selected row becomes a line at the purchase price: 3 × 12.50 gives
                // 37.50, passed as both amounts of the line.
                if (lMiktari == 0) continue;
                decimal lFiyati = Conversions.ToDecimal(dr["lFiyat"]);
                tbSiparis_kaydet_yeni(sorgu_nSiparisID(), nSiparisTipi, lSiparisNo, Conversions.ToLong(sec_nFirmaID.EditValue), Conversions.ToLong(dr["nStokID"]), DateTime.Today, DateTime.Today, "", 0, Conversions.ToString(kullanici), "", "", lMiktari, lFiyati, lMiktari * lFiyati, "", "", 0, 0, lMiktari * lFiyati, Conversions.ToString(kullanici), DateTime.Now, 0, 0, "TORLERIO", 0, "", 0, "", 0, 0, "");
                satir++;
            }
            // With no line written, the order number is not moved on.
            if (satir == 0) return;
            OleDbConnection conn = new OleDbConnection();
            OleDbCommand cmd = new OleDbCommand();
            conn.ConnectionString = Conversions.ToString(connection);
            cmd.Connection = conn;
            conn.Open();
            // Type 1 updates tbParamAlSiparis and any other type tbParamVerSiparis. There is no
            // WHERE, so every row of that table gets the number after this order, e.g. 42 after
            // order 41.
            cmd.CommandText = sorgu_query("UPDATE " + (nSiparisTipi == 1 ? "tbParamAlSiparis" : "tbParamVerSiparis") + " SET lSonSiparisNo = ?");
            cmd.Parameters.AddWithValue("@lSonSiparisNo", lSiparisNo + 1);
            cmd.ExecuteNonQuery();
            conn.Close();
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sipariş Verildi", KeyCode.sDil) + ": " + lSiparisNo, KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
    }
}
