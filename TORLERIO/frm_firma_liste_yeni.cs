/*
 * Lists firms (cari accounts) in a DevExpress grid, opens the detail, analysis and report forms
 * for the focused row, and writes grid edits and deletions back through OleDb. Lookup combos and
 * the grid are filled through sorgu, and a new OleDbConnection is built from the shared connection
 * value for every query or command. Each child form gets the same firmano, donemno, connection and
 * kullanici values, plus a key taken from the focused row, and is shown only when
 * KeyCode.yetki_kontrol returns true. Cell edits run through GridView1_CellValueChanged into
 * tutar_hesapla, which is gated by the loaded flag. Deletion runs through satir_sil, tbFirma_sil
 * and sorgu_nkayit_kontrol.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TORLERIO.My;
using System;
using System.Data;
using System.Data.OleDb;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace TORLERIO
{
    public partial class frm_firma_liste_yeni : DevExpress.XtraEditors.XtraForm
    {

        /// <summary>
        /// Fills the class, salutation, province, country and price-type lookup editors. Each query
        /// returns one result set, which sorgu stores as the first table of a new DataSet, so
        /// Tables[0] is that result.
        /// </summary>
        private void dataload_sinif()
        {
            sec_sSinif1.DataSource = sorgu(sorgu_query("SELECT     sSinifKodu, sAciklama  FROM         tbFSinif1 Order by sAciklama")).Tables[0];
            sec_sSinif2.DataSource = sorgu(sorgu_query("SELECT     sSinifKodu, sAciklama  FROM         tbFSinif2 Order by sAciklama")).Tables[0];
            sec_sSinif3.DataSource = sorgu(sorgu_query("SELECT     sSinifKodu, sAciklama  FROM         tbFSinif3 Order by sAciklama")).Tables[0];
            sec_sSinif4.DataSource = sorgu(sorgu_query("SELECT     sSinifKodu, sAciklama  FROM         tbFSinif4 Order by sAciklama")).Tables[0];
            sec_sSinif5.DataSource = sorgu(sorgu_query("SELECT     sSinifKodu, sAciklama  FROM         tbFSinif5 Order by sAciklama")).Tables[0];
            // The tbHitap query selects every column, so the editor gets whatever columns that
            // table has, not just a code and description pair.
            sec_sHitap.DataSource = sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     * FROM         tbHitap")).Tables[0];
            sec_sIl.DataSource = sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     sIl FROM         tbIl order by sIl")).Tables[0];

            sec_sUlke.DataSource = sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     sUlke FROM         tbUlke Order by sUlke")).Tables[0];
            sec_sFiyatTipi.DataSource = sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED Select sFiyatTipi from tbFiyatTipi")).Tables[0];
        }

        /// <summary>
        /// Reloads only the price-type list and, unlike dataload_sinif, keeps the DataSet in the
        /// ds_tbFiyatTipi field so it stays reachable after binding.
        /// </summary>
        private void dataload_tbFiyatTipi()
        {
            ds_tbFiyatTipi = sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED Select sFiyatTipi from tbFiyatTipi"));
            sec_sFiyatTipi.DataSource = ds_tbFiyatTipi.Tables[0];
        }

        /// <summary>
        /// Runs a SELECT on a fresh connection and returns its rows in a new DataSet whose single
        /// table is named TABLE1; callers read it as Tables[0].
        /// </summary>
        private DataSet sorgu(string query)
        {

            OleDbDataAdapter da;
            OleDbCommand cmd;
            OleDbConnection conn = new OleDbConnection();
            da = new OleDbDataAdapter();
            cmd = new OleDbCommand();
            // The connection string comes from the form's untyped connection value, which is
            // copied unchanged to every child form opened from this list.
            conn.ConnectionString = Conversions.ToString(connection);

            da.SelectCommand = cmd;
            cmd.CommandText = query;
            cmd.Connection = conn;
            conn.Open();
            DataSet dts = new DataSet();
            int recordsAffected = da.Fill(dts, "TABLE1");
            conn.Close();

            return dts;
        }

        /// <summary>
        /// Rebinds the grid to the DataSet returned by stok for the given search text, location,
        /// criteria, date range, depot and seller nickname.
        /// </summary>
        private void dataload(string ara, string konum, string ara_kriter, DateTime tarih1, DateTime tarih2, string sDepo, string sSaticiRumuzu)
        {
            // loaded stays false while the grid is rebound, so any CellValueChanged fired during
            // binding reaches tutar_hesapla and is ignored instead of being written back to the
            // database.
            loaded = false;
            DataSet1 = stok(ara, konum, ara_kriter, tarih1, tarih2, sDepo, sSaticiRumuzu);
            GridControl1.DataSource = DataSet1.Tables[0];
            GridControl1.DataMember = null;
            PanelControl3.Select();
            GridControl1.Focus();
            GridControl1.Select();
            // Groups start collapsed after each reload, so a grouped view shows only group headers
            // until the user expands them.
            GridView1.CollapseAllGroups();
            loaded = true;

            // In the Banka module the same list shows banks, so the code and description columns
            // get bank captions through the language lookup.
            if (Operators.CompareString(sModul, "Banka", false) == 0)
            {
                colsKodu.Caption = KeyCode.Sorgu_sDil("Banka Kodu", KeyCode.sDil);
                colsAciklama.Caption = KeyCode.Sorgu_sDil("Banka Adı", KeyCode.sDil);
            }
        }


        /// <summary>
        /// Opens the firm card without blocking: yeni marks a new record, and nFirmaID names the
        /// firm to load. The form is shown only when the permission check passes; otherwise it is
        /// never shown.
        /// </summary>
        private void tbFirma(long nFirmaID, bool yeni)
        {
            frm_firma_kart frm = new frm_firma_kart();
            frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
            frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
            frm.connection = RuntimeHelpers.GetObjectValue(connection);
            frm.kullanici = kullanici;
            frm.yeni = yeni;
            frm.nFirmaID = nFirmaID;


            if (KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0) == true) frm.Show();
            else return;

        }
        /// <summary>
        /// Opens the sales detail form modally for the focused row, passing that row's nFirmaID as
        /// stokno and an empty fistipi. The RowCount check keeps GetDataRow from being called on an
        /// empty grid.
        /// </summary>
        private void stok_satis_detay()
        {

            DataRow dr;
            bool status;
            status = GridView1.RowCount > 0;
            if (status == true)
            {

                frm_stok_cari_satis frm = new frm_stok_cari_satis();

                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm.status = true;
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.islemstatus = true;
                frm.stokno = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.fistipi = "";

                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name,  true, 0); 
                
                if( status == true) frm.ShowDialog();
                frm.Close();
                dr = null;
            }
        }
        /// <summary>
        /// Opens the firm card modally for the focused row and passes both its sKodu and its
        /// nFirmaID. After the dialog returns, the form is closed and disposed.
        /// </summary>
        internal void analiz_Firma_karti()
        {
            DataRow dr;
            bool status;
            frm_firma_kart frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);

                
                frm = new frm_firma_kart();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.sKodu = RuntimeHelpers.GetObjectValue(dr["sKodu"]);
                frm.nFirmaID = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;

            }
        }
        /// <summary>
        /// Opens the account movement summary form. It is keyed by the row's sKodu, converted to a
        /// string, not by nFirmaID.
        /// </summary>
        internal void analiz_cari_hareket()
        {
            DataRow dr;
            bool status;
            frm_cari_hareketler_ozet frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_cari_hareketler_ozet();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = Conversions.ToString(dr["sKodu"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);

                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;

            }

        }



        /// <summary>
        /// Deletes every selected grid row after a Yes/No confirmation. Each row is handed to
        /// tbFirma_sil by its nFirmaID, and the grid is reloaded once at the end.
        /// </summary>
        private void satir_sil()
        {
            int[] array;
            DataRow dr;
            int v;
            string s;
            int index;
            int[] selectedRowHandles;

            if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Seçili Kayıtları Silmek İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                array = GridView1.GetSelectedRows();
                if (array == null)
                {
                }
                else
                {
                    // Sorting puts the handles in ascending order, so firms are processed top to
                    // bottom. The handles stay valid during the loop because tbFirma_sil deletes
                    // only in the database, and the grid is not reloaded until ara runs
                    // afterwards.
                    Array.Sort<int>(array);
                    selectedRowHandles = array;
                    index = 0;
                    while (index < selectedRowHandles.Length)
                    {
                        v = selectedRowHandles[index];
                        s = v.ToString();
                        dr = GridView1.GetDataRow(Conversions.ToInteger(s));
                        tbFirma_sil(Conversions.ToString(dr["nFirmaID"]));
                        checked { index++; }
                    }
                }
                // The reload and the completion message run even if tbFirma_sil refused one or
                // more rows, since it reports refusals only through its own warning box.
                ara();
                DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("İşlem Tamamlandı...!", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                s = null;
                array = null;
                v = 0;
                dr = null;
            }
        }

        /// <summary>
        /// Deletes one firm only when sorgu_nkayit_kontrol finds no tbFirmaHareketi rows for it.
        /// For example, a count of 3 skips every delete and shows the warning instead.
        /// </summary>
        private void tbFirma_sil(string nFirmaID)
        {
            OleDbCommand cmd;
            OleDbConnection conn = new OleDbConnection();
            cmd = new OleDbCommand();
            cmd.Connection = conn;
            conn.ConnectionString = Conversions.ToString(connection);
            if ((sorgu_nkayit_kontrol(nFirmaID) == 0L))
            {

                if (conn.State == ConnectionState.Closed) conn.Open();

                // With implicit transactions on, the first DELETE opens a transaction that stays
                // open until the explicit COMMIT or ROLLBACK below, so the five deletes succeed or
                // fail together.
                cmd.CommandText = sorgu_query("set implicit_transactions on");
                cmd.ExecuteNonQuery();

                try
                {
                    cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED ");
                    cmd.ExecuteNonQuery();

                    // OleDb binds parameters by position, not by name, so this one value fills the
                    // single ? in each of the five DELETE statements that follow.
                    cmd.Parameters.AddWithValue("@nFirmaID", nFirmaID ?? "");

                    // Rows in the class, contact-person, communication and description tables that
                    // refer to the firm are removed before the tbFirma row itself.
                    cmd.CommandText = sorgu_query("delete from tbFirmaSinifi where nFirmaID = ? ");
                    cmd.ExecuteNonQuery();

                    cmd.CommandText = sorgu_query("delete tbFirmaYetkilisi where nFirmaID = ? ");
                    cmd.ExecuteNonQuery();

                    cmd.CommandText = sorgu_query("delete tbFirmaIletisimi where nFirmaID = ? ");
                    cmd.ExecuteNonQuery();

                    cmd.CommandText = sorgu_query("delete from tbFirmaAciklamasi where nFirmaID = ? ");
                    cmd.ExecuteNonQuery();

                    cmd.CommandText = sorgu_query("delete from tbFirma where nFirmaID = ?");
                    cmd.ExecuteNonQuery();

                    // The parameter is cleared before COMMIT because the commit text has no
                    // placeholder.
                    cmd.Parameters.Clear();

                    // The @@TRANCOUNT check issues COMMIT only when a transaction is actually
                    // open.
                    cmd.CommandText = sorgu_query("IF @@TRANCOUNT > 0 COMMIT TRAN");
                    cmd.ExecuteNonQuery();

                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    Exception exd = ex;
                    DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Üzgünüm,Hareket Görmüş Kaydı Silemezsiniz...!", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);

                    cmd.Parameters.Clear();
                    cmd.CommandText = sorgu_query("IF @@TRANCOUNT > 0 ROLLBACK TRAN");
                    cmd.ExecuteNonQuery();
                    ProjectData.ClearProjectError();
                }
                conn.Close();
            }
            else
            {
                DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Üzgünüm,Hareket Görmüş Kaydı Silemezsiniz...!", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }

        }

        /// <summary>
        /// Returns how many tbFirmaHareketi rows reference the firm. tbFirma_sil treats any
        /// non-zero result as a reason not to delete.
        /// </summary>
        public long sorgu_nkayit_kontrol(string nFirmaID)
        {
            object sonuc;
            // The WHERE text is appended to the SELECT and uses a positional ? placeholder, filled
            // by the single parameter added below.
            object where = (Object)"WHERE (nFirmaID = ?) ";
            OleDbConnection conn;
            OleDbCommand cmd;
            OleDbDataAdapter da;
            conn = new OleDbConnection();
            cmd = new OleDbCommand();
            da = new OleDbDataAdapter();
            conn.ConnectionString = Conversions.ToString(connection);
            cmd.Connection = conn;
            conn.Open();
            cmd.CommandText = sorgu_query(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject((Object)"SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED Select ISNULL(count(nFirmaID),0) as nKayit from tbFirmaHareketi ", RuntimeHelpers.GetObjectValue(where)), (Object)" ")));
            cmd.Parameters.AddWithValue("@nFirmaID", nFirmaID ?? "");
            sonuc = RuntimeHelpers.GetObjectValue(cmd.ExecuteScalar());
            conn.Close();
            // ExecuteScalar returns the first column of the first row, which is the count,
            // converted here to long.
            return Conversions.ToLong(sonuc);
        }

        /// <summary>
        /// Opens the open-invoice analysis form. It gets the row's nFirmaID as musterino, converted
        /// to a string, and kullanici also as a string.
        /// </summary>
        private void analiz_acik_faturalar_analiz()
        {
            DataRow dr;
            bool status;
            frm_cari_faturalar_acik_analiz frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_cari_faturalar_acik_analiz();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = Conversions.ToString(dr["nFirmaID"]);
                frm.kullanici = Conversions.ToString(kullanici);
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;
            }
        }
        /// <summary>
        /// Opens the open-invoices form with the row's nFirmaID as musterino, passed as an object
        /// without conversion.
        /// </summary>
        private void analiz_acik_faturalar()
        {
            DataRow dr;
            bool status;
            frm_cari_faturalar_acik frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_cari_faturalar_acik();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;
            }
        }

        /// <summary>
        /// Opens the firm communication form, keyed by the focused row's nFirmaID.
        /// </summary>
        internal void analiz_iletisim()
        {
            DataRow dr;
            bool status;
            frm_firma_iletisim frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_firma_iletisim();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name , true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;
            }
        }

        /// <summary>
        /// Opens the invoice-closing form with both keys: sKodu as musterino and nFirmaID as
        /// musteriID.
        /// </summary>
        private void analiz_musteri_satislar()
        {
            DataRow dr;
            bool status;
            frm_cari_faturalar_kapatma frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_cari_faturalar_kapatma();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = RuntimeHelpers.GetObjectValue(dr["sKodu"]);
                frm.musteriID = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;
            }
        }

        /// <summary>
        /// Opens the account statement form, keyed the same way as the invoice-closing form: sKodu
        /// as musterino and nFirmaID as musteriID.
        /// </summary>
        private void analiz_musteri_hareket_ekstre()
        {
            DataRow dr;
            bool status;
            frm_cari_ekstre frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {
                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                frm = new frm_cari_ekstre();
                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.musterino = RuntimeHelpers.GetObjectValue(dr["sKodu"]);
                frm.musteriID = RuntimeHelpers.GetObjectValue(dr["nFirmaID"]);
                frm.kullanici = kullanici;
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);
                
                if (status == true) frm.ShowDialog();
                frm.Close();
                frm.Dispose();
                frm = null;
            }
        }


        /// <summary>
        /// Opens the sales profitability form filtered to the focused firm. islem defaults to 2;
        /// passing 3 also runs the form with islem 2, but restricts it to fis type 'DC'.
        /// </summary>
        private void analiz_firma_KarlilikAkisTablosu(int islem = 2)
        {
            DataRow dr;
            bool status;
            frm_stok_satis_karlilik frm;
            status = GridView1.RowCount > 0;
            if (status == true)
            {

                dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);


                frm = new frm_stok_satis_karlilik();

                frm.firmano = RuntimeHelpers.GetObjectValue(firmano);
                frm.donemno = RuntimeHelpers.GetObjectValue(donemno);
                frm.connection = RuntimeHelpers.GetObjectValue(connection);
                frm.kullanici = kullanici;


                // The date range runs from 01/01/1900 to the system date, so the report covers the
                // firm's whole history up to today.
                frm.DateEdit1.EditValue = "01/01/1900";
                frm.DateEdit2.EditValue = KeyCode.dteSistemTarihi;
                frm.txt_ara.Text = "";
                frm.txt_ara_stok.Text = "";
                frm.sec_MaliyetTipi.Text = "Stok Kartından";

                // Builds an SQL fragment that the profitability form appends to its query. For an
                // nFirmaID of 42 it yields "AND tbStokFisiDetayi.nFirmaID = 42 ".
                frm.kriter_musteriID = Conversions.ToString( Operators.ConcatenateObject(Operators.ConcatenateObject((Object)"AND tbStokFisiDetayi.nFirmaID = ", dr["nFirmaID"]), (Object)" "));

                if (islem == 3)
                {
                    frm.kriter_fistipi = "'DC'";
                    frm.islem = 2;
                }
                else
                {
                    frm.islem = islem;
                }
                status = KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0);

                if (status == true) frm.ShowDialog();
                dr = null;
                frm = null;

            }
        }

        private void MenuItem3_Click(System.Object sender, System.EventArgs e)
        {
            gorunum_kaydet();
        }

        private void MenuItem16_Click(System.Object sender, System.EventArgs e)
        {
            stok_satis_detay();
        }

        /// <summary>
        /// Commits the edited cell into the focused DataRow before tutar_hesapla reads it. Any
        /// exception from the save is shown in full in a message box instead of propagating.
        /// </summary>
        private void GridView1_CellValueChanged(object sender, DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs e)
        {
            if (GridView1.RowCount > 0)
            {

                // PostEditor pushes the active editor's value into the data source, and EndEdit
                // ends the row edit, so the row holds the new value when it is read.
                GridView1.PostEditor();
                DataRow dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                dr.EndEdit();

                try
                {
                    tutar_hesapla();
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    Exception excep = ex;
                    DevExpress.XtraEditors.XtraMessageBox.Show("İşlem Hatası\r\n" + excep.ToString());
                    ProjectData.ClearProjectError();
                }

            }

        }

        /// <summary>
        /// Writes the whole focused row back to the database after a cell edit. The firm record is
        /// saved first, then the name and code of the linked tbHesapPlani account, then the firm's
        /// five class assignments.
        /// </summary>
        private void tutar_hesapla()
        {
            if (loaded == true)
            {
                DataRow dr;
                bool status;
                status = GridView1.RowCount > 0;
                if (status == true)
                {
                    dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);



                    dr.EndEdit();
                    tbFirma_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]),
                    dr["sKodu"].ToString(),
                    dr["sAciklama"].ToString(),
                sorgu_sayi(dr["nOzelIskontosu"]),
                Conversions.ToDecimal(dr["lKrediLimiti"]),
                Conversions.ToDate(dr["dteMutabakatTarihi"]),
                Conversions.ToLong(dr["nVadeGun"]),
                    Conversions.ToString(dr["sHitap"]),
                    Conversions.ToString(dr["sAdres1"]),
                    Conversions.ToString(dr["sAdres2"]),
                    Conversions.ToString(dr["sSemt"]),
                    Conversions.ToString(dr["sIl"]),
                    Conversions.ToString(dr["sUlke"]),
                    Conversions.ToString(dr["sPostaKodu"]),
                    Conversions.ToString(dr["sVergiDairesi"]),
                    Conversions.ToString(dr["sVergiNo"]),
                Conversions.ToLong(dr["nHesapID"]),
                    Conversions.ToString(dr["sOzelNot"]),
                    Conversions.ToString(dr["sKullaniciAdi"]),
                     Conversions.ToDate(dr["dteKayitTarihi"]),
                     Conversions.ToString(dr["sFiyatTipi"]),
                      dr["sSaticiRumuzu"].ToString(),

                    sorgu_sayi(dr["nOzelIskontosu2"]),
                    sorgu_sayi(dr["nOzelIskontosu3"]),
                    sorgu_sayi(dr["nOzelIskontosu4"]),
                    System.Convert.ToInt32( System.Math.Abs( sorgu_sayi(dr["bAktif"]) )),
                    dr["sDovizCinsi"].ToString(), //DEviz
                    sorgu_sayi(dr["nEnlem"]),
                    sorgu_sayi(dr["nBoylam"]),
                    Conversions.ToString(dr["sDepo"]));



                    // The ledger account row found by nHesapID is kept in step with the firm's
                    // code and description.
                    tbHesapPlani_kaydet_duzelt(
                        Conversions.ToLong(dr["nHesapID"]),
                        Conversions.ToString(dr["sKodu"]),
                        Conversions.ToString(dr["sAciklama"])
                        );

                    // Class levels 1 to 5 are saved one call each, from the SINIF1 to SINIF5
                    // columns, with the level number as the last argument.
                    tbFirmaSinifi_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]), dr["SINIF1"].ToString(), 1);
                    tbFirmaSinifi_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]), dr["SINIF2"].ToString(), 2);
                    tbFirmaSinifi_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]), dr["SINIF3"].ToString(), 3);
                    tbFirmaSinifi_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]), dr["SINIF4"].ToString(), 4);
                    tbFirmaSinifi_kaydet_duzelt(Conversions.ToString(dr["nFirmaID"]), dr["SINIF5"].ToString(), 5);

                }

            }


        }


        /// <summary>
        /// Updates the code and description of one tbHesapPlani row. The three parameters are added
        /// in the same order as the ? placeholders, because OleDb matches them by position and
        /// ignores the names.
        /// </summary>
        private void tbHesapPlani_kaydet_duzelt(
        long nHesapID,
        string sKodu,
        string sAciklama)
        {
            OleDbCommand cmd;
            OleDbConnection conn = new OleDbConnection();
            cmd = new OleDbCommand();
            cmd.Connection = conn;
            conn.ConnectionString = Conversions.ToString(connection);
            if (conn.State == ConnectionState.Closed) conn.Open();
            cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE    tbHesapPlani SET              sKodu = ?, sAciklama = ?  Where nHesapID = ?");
            cmd.Parameters.AddWithValue("@sKodu", sKodu ?? "");
            cmd.Parameters.AddWithValue("@sAciklama", sAciklama ?? "");
            // nHesapID is bound as a string rather than a number.
            cmd.Parameters.AddWithValue("@nHesapID", Conversions.ToString(nHesapID));
            cmd.ExecuteNonQuery();
            conn.Close();
            conn = null;
            cmd = null;
        }
    }
}
