/*
 * Lists firms in an editable grid and writes edited values back to the database. On load the form
 * runs dataload_sinif and then ara, which hands the search box, location and criterion, a
 * 1900-to-system-date range and two empty filters to dataload. stok builds the firm listing: a
 * fixed base condition, an optional search condition chosen by konum, and optional depot and
 * salesperson conditions whose values are bound by position. tbFirma_kaydet_duzelt rewrites every
 * listed column of one firm, and tbFirmaSinifi_kaydet_duzelt rewrites one class code. Each write
 * opens its own OleDb connection from the connection field, and every query passes through
 * sorgu_query first.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;

namespace TORLERIO
{
    public partial class frm_firma_liste_yeni : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// connection holds the OleDb connection string and is converted with Conversions.ToString
        /// each time a command is built; firmano and donemno only feed the token substitution in
        /// sorgu_query.
        /// </summary>
        public object firmano, donemno, connection, kullanici;
        public string sModul = "";
        private bool loaded;
        private DataSet DataSet1, ds_tbFiyatTipi;

        private void frm_firma_liste_yeni_Load(object sender, EventArgs e)
        {
            // Load runs dataload_sinif first and then the first search, so the list is filled as
            // soon as the form opens.
            dataload_sinif();
            ara();
        }

        private void ara()
        {
            // The date range runs from 1 January 1900 to the system date in
            // KeyCode.dteSistemTarihi; the two trailing empty strings correspond to stok's depot
            // and salesperson parameters, where an empty string means no filter.
            dataload(txt_ara.Text, sec_konum.Text, sec_kriter.Text, new DateTime(1900, 1, 1), Conversions.ToDate(KeyCode.dteSistemTarihi), "", "");
        }

        private string sorgu_query(string query)
        {
            // Each token is replaced wherever it appears: with firmano 1 and donemno 2, *!F
            // becomes F01 and !D becomes D0002, and a query without the tokens comes back
            // unchanged.
            query = query.Replace("*!F", "F0" + Conversions.ToString(firmano));
            query = query.Replace("!D", "D000" + Conversions.ToString(donemno));
            return query;
        }

        // Lists the firms with the columns the in-grid save writes back, none of them NULL.
        public DataSet stok(string ara, string konum, string ara_kriter, DateTime tarih1, DateTime tarih2, string sDepo, string sSaticiRumuzu)
        {
            // The base condition keeps out firms with an empty code and gives every later clause
            // an AND to attach to.
            string sql_firma = "WHERE tbFirma.sKodu <> '' ";
            if (Strings.Trim(ara) != "")
            {
                // konum picks the column searched: Kod searches the firm code, a value starting
                // with Sınıf searches a class description, and anything else searches the firm
                // name.
                if (konum == "Kod")
                    sql_firma += " AND tbFirma.sKodu " + frm_cari_hareketler_detayli.sorgu_kriter_string(ara, ara_kriter);
                else if (konum.StartsWith("Sınıf"))
                    sql_firma += " AND tbFirmaSinifi.sSinifKodu" + konum.Substring(5, 1) + " IN (SELECT sSinifKodu FROM tbFSinif" + konum.Substring(5, 1) + " WHERE sAciklama " + frm_cari_hareketler_detayli.sorgu_kriter_string(ara, ara_kriter) + ")";
                else
                    sql_firma += " AND tbFirma.sAciklama " + frm_cari_hareketler_detayli.sorgu_kriter_string(ara, ara_kriter);
            }
            // The depot and salesperson conditions are added in the same order as their values
            // below, because OleDb binds the ? markers by position; an empty string adds neither
            // the condition nor its value.
            if (sDepo != "") sql_firma += " AND tbFirma.sDepo = ?";
            if (sSaticiRumuzu != "") sql_firma += " AND tbFirma.sSaticiRumuzu = ?";

            List<object> degerler = new List<object>();
            if (sDepo != "") degerler.Add(sDepo);
            if (sSaticiRumuzu != "") degerler.Add(sSaticiRumuzu);
            // The LEFT OUTER JOIN keeps firms with no tbFirmaSinifi row, and their class codes
            // come back as ''. sorgu returns a DataTable, and its DataSet property gives the
            // DataSet that Fill created for it.
            return frm_liste.sorgu(connection, sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT tbFirma.nFirmaID, tbFirma.sKodu, tbFirma.sAciklama, COALESCE(nOzelIskontosu, 0) AS nOzelIskontosu, COALESCE(lKrediLimiti, 0) AS lKrediLimiti, COALESCE(dteMutabakatTarihi, '01.01.1900') AS dteMutabakatTarihi, COALESCE(nVadeGun, 0) AS nVadeGun, COALESCE(sHitap, '') AS sHitap, COALESCE(sAdres1, '') AS sAdres1, COALESCE(sAdres2, '') AS sAdres2, COALESCE(sSemt, '') AS sSemt, COALESCE(sIl, '') AS sIl, COALESCE(sUlke, '') AS sUlke, COALESCE(sPostaKodu, '') AS sPostaKodu, COALESCE(sVergiDairesi, '') AS sVergiDairesi, COALESCE(sVergiNo, '') AS sVergiNo, COALESCE(nHesapID, 0) AS nHesapID, COALESCE(sOzelNot, '') AS sOzelNot, COALESCE(sKullaniciAdi, '') AS sKullaniciAdi, COALESCE(dteKayitTarihi, '01.01.1900') AS dteKayitTarihi, COALESCE(sFiyatTipi, '') AS sFiyatTipi, COALESCE(sSaticiRumuzu, '') AS sSaticiRumuzu, COALESCE(nOzelIskontosu2, 0) AS nOzelIskontosu2, COALESCE(nOzelIskontosu3, 0) AS nOzelIskontosu3, COALESCE(nOzelIskontosu4, 0) AS nOzelIskontosu4, COALESCE(bAktif, 1) AS bAktif, COALESCE(sDovizCinsi, '') AS sDovizCinsi, COALESCE(nEnlem, 0) AS nEnlem, COALESCE(nBoylam, 0) AS nBoylam, COALESCE(sDepo, '') AS sDepo, COALESCE(sSinifKodu1, '') AS SINIF1, COALESCE(sSinifKodu2, '') AS SINIF2, COALESCE(sSinifKodu3, '') AS SINIF3, COALESCE(sSinifKodu4, '') AS SINIF4, COALESCE(sSinifKodu5, '') AS SINIF5 FROM tbFirma LEFT OUTER JOIN tbFirmaSinifi ON tbFirma.nFirmaID = tbFirmaSinifi.nFirmaID " + sql_firma + " ORDER BY tbFirma.sKodu"), degerler.ToArray()).DataSet;
        }

        private void gorunum_kaydet()
        {
            // The layout is stored under a registry key ending in the form's Name, so each form
            // name keeps its own saved layout.
            GridView1.SaveLayoutToRegistry("SOFTWARE\\FENNOVEL\\VIEW\\MAGAZA\\" + Name.ToString() + "");
            DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Görünüm Kaydedildi", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        // Blank or NULL gives 0; anything else is read as a number (True gives -1, as in VB).
        private decimal sorgu_sayi(object deger)
        {
            if (deger == null || deger == DBNull.Value || Strings.Trim(deger.ToString()) == "") return 0;
            // Conversions.ToDecimal throws InvalidCastException for text that is not a number.
            return Conversions.ToDecimal(deger);
        }

        private void tbFirma_kaydet_duzelt(string nFirmaID, string sKodu, string sAciklama, decimal nOzelIskontosu, decimal lKrediLimiti, DateTime dteMutabakatTarihi, long nVadeGun, string sHitap, string sAdres1, string sAdres2, string sSemt, string sIl, string sUlke, string sPostaKodu, string sVergiDairesi, string sVergiNo, long nHesapID, string sOzelNot, string sKullaniciAdi, DateTime dteKayitTarihi, string sFiyatTipi, string sSaticiRumuzu, decimal nOzelIskontosu2, decimal nOzelIskontosu3, decimal nOzelIskontosu4, int bAktif, string sDovizCinsi, decimal nEnlem, decimal nBoylam, string sDepo)
        {
            // Each call opens its own connection from the connection string and closes it after
            // the single UPDATE; the State check always finds the new connection closed.
            OleDbCommand cmd = new OleDbCommand();
            OleDbConnection conn = new OleDbConnection();
            cmd.Connection = conn;
            conn.ConnectionString = Conversions.ToString(connection);
            if (conn.State == ConnectionState.Closed) conn.Open();
            // The parameters follow the SET list one for one: OleDb binds them by position.
            cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE tbFirma SET sKodu = ?, sAciklama = ?, nOzelIskontosu = ?, lKrediLimiti = ?, dteMutabakatTarihi = ?, nVadeGun = ?, sHitap = ?, sAdres1 = ?, sAdres2 = ?, sSemt = ?, sIl = ?, sUlke = ?, sPostaKodu = ?, sVergiDairesi = ?, sVergiNo = ?, nHesapID = ?, sOzelNot = ?, sKullaniciAdi = ?, dteKayitTarihi = ?, sFiyatTipi = ?, sSaticiRumuzu = ?, nOzelIskontosu2 = ?, nOzelIskontosu3 = ?, nOzelIskontosu4 = ?, bAktif = ?, sDovizCinsi = ?, nEnlem = ?, nBoylam = ?, sDepo = ? WHERE nFirmaID = ?");
            // Null strings are sent as '', the same default the listing's COALESCE gives. nFirmaID
            // is converted to a long while the array is built, so a non-numeric id throws before
            // the command runs. The names @p0 to @p29 come from the running count and only label
            // the 30 values.
            foreach (object deger in new object[] { sKodu ?? "", sAciklama ?? "", nOzelIskontosu, lKrediLimiti, dteMutabakatTarihi, nVadeGun, sHitap ?? "", sAdres1 ?? "", sAdres2 ?? "", sSemt ?? "", sIl ?? "", sUlke ?? "", sPostaKodu ?? "", sVergiDairesi ?? "", sVergiNo ?? "", nHesapID, sOzelNot ?? "", sKullaniciAdi ?? "", dteKayitTarihi, sFiyatTipi ?? "", sSaticiRumuzu ?? "", nOzelIskontosu2, nOzelIskontosu3, nOzelIskontosu4, bAktif, sDovizCinsi ?? "", nEnlem, nBoylam, sDepo ?? "", Conversions.ToLong(nFirmaID) })
                cmd.Parameters.AddWithValue("@p" + cmd.Parameters.Count, deger);
            // No row count is checked: an nFirmaID that matches no row updates nothing and raises
            // no error.
            cmd.ExecuteNonQuery();
            conn.Close();
        }

        // nSinif is an int, so only digits are joined into the column name sSinifKodu1..5.
        private void tbFirmaSinifi_kaydet_duzelt(string nFirmaID, string sSinifKodu, int nSinif)
        {
            OleDbCommand cmd = new OleDbCommand();
            OleDbConnection conn = new OleDbConnection();
            cmd.Connection = conn;
            conn.ConnectionString = Conversions.ToString(connection);
            if (conn.State == ConnectionState.Closed) conn.Open();
            // For example, nSinif 3 sets sSinifKodu3; values 1 to 5 match the SINIF1 to SINIF5
            // columns the listing reads.
            cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE tbFirmaSinifi SET sSinifKodu" + nSinif + " = ? WHERE nFirmaID = ?");
            cmd.Parameters.AddWithValue("@sSinifKodu", sSinifKodu ?? "");
            cmd.Parameters.AddWithValue("@nFirmaID", Conversions.ToLong(nFirmaID));
            // A firm with no tbFirmaSinifi row matches nothing here, so the class code is not
            // stored and no error is raised, even though the listing shows such a firm with empty
            // class codes.
            cmd.ExecuteNonQuery();
            conn.Close();
        }
    }
}

namespace TORLERIO.My { }
