/*
 * Lists deleted invoice lines with their firm and stock names, and opens drill-downs for the
 * focused line. Firm drill-downs run through a hidden firm list, while stock drill-downs run
 * through the program's forms, which are found by type name. Both kinds receive a one-row table
 * that odak_satir builds from the focused row, so they read the same columns as their own lists.
 * The grid can also be printed or exported to Excel, text or PDF.
 */
using System;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_fatura_kalemleri_silinen : DevExpress.XtraEditors.XtraForm
    {
        public object connection, connection_orj, connection_resmi, connection_resmi1;
        public object firmano, donemno, kullanici;

        private void frm_fatura_kalemleri_silinen_Load(object sender, EventArgs e)
        {
            // Each connection fills in for the other when only one was set, so ara and the
            // drill-downs have one whenever the caller passed either.
            if (connection_orj == null) connection_orj = connection;
            if (connection == null) connection = connection_orj;
            ara();
        }

        // The invoice lines deleted on or after the date in txt_dteFisTarihi1, from the database
        // the check boxes chose.
        private void ara()
        {
            // The date's time part is dropped, so picking 15 March 14:30 lists every line deleted
            // from 15 March 00:00 on. READ UNCOMMITTED lets rows of still-open transactions
            // appear. The LEFT OUTER JOINs keep lines whose firm or stock row is gone, with null
            // codes and names.
            GridControl1.DataSource = frm_liste.sorgu(connection, "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT S.dteSilinmeTarihi, S.sKullaniciAdi, S.sFisTipi, S.lFisNo, S.dteFisTarihi, S.nFirmaID, tbFirma.sKodu AS sFirmaKodu, tbFirma.sAciklama AS sFirmaAdi, S.nStokID, tbStok.sKodu AS sStokKodu, tbStok.sAciklama AS sStokAdi, S.lMiktar, S.lFiyat, S.lTutar FROM tbStokFisiDetayiSilinen S LEFT OUTER JOIN tbFirma ON S.nFirmaID = tbFirma.nFirmaID LEFT OUTER JOIN tbStok ON S.nStokID = tbStok.nStokID WHERE S.dteSilinmeTarihi >= ? ORDER BY S.dteSilinmeTarihi, S.lFisNo", Conversions.ToDate(txt_dteFisTarihi1.EditValue).Date);
            // Clearing DataMember makes the grid show the returned source itself rather than a
            // named member of it.
            GridControl1.DataMember = null;
        }

        // The focused line as a one-row table under the column names a drill-down reads.
        private DataTable odak_satir(string kod, string ad, string id)
        {
            DataTable dt = new DataTable("TABLE1");
            // Only "nFirmaID" keeps its own name as the column; any other id gets "nStokId". Rows
            // are filled by position: id, code, name.
            dt.Columns.Add(id == "nFirmaID" ? "nFirmaID" : "nStokId");
            dt.Columns.Add("sKodu");
            dt.Columns.Add("sAciklama");
            // With no rows the table still has its three columns but stays empty.
            if (GridView1.RowCount > 0)
            {
                DataRow dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
                dt.Rows.Add(dr[id], dr[kod], dr[ad]);
            }
            return dt;
        }

        // The firm drill-downs are frm_firma_liste_yeni's, run on the focused line's firm.
        private frm_firma_liste_yeni firma_liste()
        {
            // The firm list is never shown: it only carries this form's firm, period, connection
            // and user, plus the focused firm as its grid source, so its drill-down methods act on
            // that firm.
            frm_firma_liste_yeni frm = new frm_firma_liste_yeni();
            frm.firmano = firmano;
            frm.donemno = donemno;
            frm.connection = connection;
            frm.kullanici = kullanici;
            frm.GridControl1.DataSource = odak_satir("sFirmaKodu", "sFirmaAdi", "nFirmaID");
            return frm;
        }

        /// <summary>
        /// using disposes the hidden list once its drill-down returns.
        /// </summary>
        private void analiz_Firma_karti() { using (frm_firma_liste_yeni frm = firma_liste()) frm.analiz_Firma_karti(); }
        private void analiz_cari_hareket() { using (frm_firma_liste_yeni frm = firma_liste()) frm.analiz_cari_hareket(); }
        private void analiz_iletisim() { using (frm_firma_liste_yeni frm = firma_liste()) frm.analiz_iletisim(); }

        // The stock drill-downs live in the program (TORLERIOPOS), which references this library,
        // so its forms are reached by type name.
        private Form program_formu(string ad)
        {
            // This is an assembly-qualified name; if the assembly or type can't be found, this
            // returns null and the callers do nothing.
            Type tip = Type.GetType("TORLERIO_POS." + ad + ", TORLERIOPOS");
            if (tip == null) return null;
            Form frm = (Form)Activator.CreateInstance(tip);
            // Each of the four fields is copied only when the target declares a public field of
            // that name; a string-typed field gets the value through Conversions.ToString, and any
            // other field gets the object as is.
            foreach (string alan in new string[] { "firmano", "donemno", "connection", "kullanici" })
            {
                FieldInfo fi = tip.GetField(alan);
                if (fi != null) fi.SetValue(frm, fi.FieldType == typeof(string) ? Conversions.ToString(GetType().GetField(alan).GetValue(this)) : GetType().GetField(alan).GetValue(this));
            }
            return frm;
        }

        // frm_stok's envanter / hareket drill-downs, run on the focused line's stock.
        private void frm_stok_yordami(string yordam)
        {
            Form frm = program_formu("frm_stok");
            if (frm == null) return;
            // GridView1 is read even when non-public, and its grid's source is replaced by the
            // one-row stock table, so the invoked routine sees the focused stock.
            object gv = frm.GetType().GetProperty("GridView1", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).GetValue(frm, null);
            ((DevExpress.XtraGrid.Views.Grid.GridView)gv).GridControl.DataSource = odak_satir("sStokKodu", "sStokAdi", "nStokID");
            // The routine is a non-public instance method found by name and called with no
            // arguments; this method never shows the form and disposes of it afterwards.
            frm.GetType().GetMethod(yordam, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(frm, null);
            frm.Dispose();
        }

        private void analiz_envanter() { frm_stok_yordami("analiz_envanter"); }
        private void analiz_stok_hareket() { frm_stok_yordami("analiz_stok_hareket"); }

        // The program's stock screen (Stok Zeka) listing the focused line's stock, opened as frm_stok
        // opens a filtered copy of itself; a line whose stock is gone has none to show.
        private void analiz_stok_karti()
        {
            if (GridView1.RowCount == 0) return;
            DataRow dr = GridView1.GetDataRow(GridView1.FocusedRowHandle);
            // When a deleted line's stock no longer exists, the join leaves its code null, so
            // nothing opens.
            if (dr["sStokKodu"] == DBNull.Value) return;
            Form frm = program_formu("frm_stok");
            if (frm == null) return;
            // stokkodu takes the focused code, qstokkodu the criterion "Eşittir" and aktif the
            // value 1, all before the form loads.
            frm.GetType().GetField("stokkodu").SetValue(frm, dr["sStokKodu"]);
            frm.GetType().GetField("qstokkodu").SetValue(frm, "Eşittir");
            frm.GetType().GetField("aktif").SetValue(frm, 1);
            // The dialog opens only when KeyCode.yetki_kontrol allows the user for that form's
            // name; the form is disposed either way.
            if (KeyCode.yetki_kontrol(Conversions.ToString(kullanici), frm.Name, true, 0)) frm.ShowDialog();
            frm.Dispose();
        }

        private void gorunum_yazdir()
        {
            // printlink1 is bound to GridControl1, so the document mirrors the grid; the preview
            // opens without blocking this form.
            printlink1.CreateDocument(ps);
            ps.PreviewRibbonFormEx.Show();
        }

        /// <summary>
        /// The Excel and Text bar buttons reuse the context menu's handlers, passing this form as
        /// the sender.
        /// </summary>
        private void raporla_excel() { MenuItem29_Click(this, EventArgs.Empty); }
        private void raporla_text() { MenuItem30_Click(this, EventArgs.Empty); }

        private void raporla_pdf()
        {
            // Nothing is written unless the user answers Yes and then confirms a file name; the
            // prompt text goes through KeyCode.Sorgu_sDil in the current language.
            if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sonuçları Pdf Dosyası Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                SaveFileDialog1.Filter = "Pdf Dosyaları(*.pdf) |*.pdf";
                SaveFileDialog1.InitialDirectory = "c:\\";
                SaveFileDialog1.FileName = "Rapor.pdf";
                if (SaveFileDialog1.ShowDialog() == DialogResult.OK) GridView1.ExportToPdf(SaveFileDialog1.FileName.ToString());
            }
        }
    }
}
