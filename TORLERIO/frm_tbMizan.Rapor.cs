/*
 * Shows a trial balance of the posted voucher lines for a date range and an account-code range in
 * two grids. gorunum_yukle runs first, then dataload fills both grids from mizan, which reads its
 * criteria straight from the editors. The three export actions share raporla, which asks for
 * confirmation and a file name and then writes the grid of the active tab.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_tbMizan : DevExpress.XtraEditors.XtraForm
    {
        public object connection, firmano, donemno, kullanici;

        private void frm_tbMizan_Load(object sender, EventArgs e)
        {
            gorunum_yukle();
            dataload();
        }

        // Trial balance of the posted voucher lines between the two dates and account codes:
        // per account on the first tab, per main account (first three characters) on the second.
        private void dataload()
        {
            GridControl1.DataSource = mizan("P.sKodu");
            GridControl2.DataSource = mizan("SUBSTRING(P.sKodu, 1, 3)");
        }

        /// <summary>
        /// kod is pasted as SQL into both the SELECT and the GROUP BY, so the key shown is the key
        /// grouped on. With the three-character key, 120.01 and 120.02 add up in one row 120, and
        /// its name comes from the plan only if an account coded exactly 120 exists; otherwise the
        /// name is empty.
        /// </summary>
        private DataTable mizan(string kod)
        {
            // Debit 500 and credit 200 give a debit balance of 300 and a credit balance of 0. The
            // end date is moved to the last millisecond of its day, so 31.01 becomes 31.01
            // 23:59:59.999. The code range always filters the full code. READ UNCOMMITTED reads
            // rows without waiting on the locks of other transactions.
            return frm_liste.sorgu(connection, "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT A.sKodu, COALESCE(H.sAciklama, '') AS sAciklama, A.lBorc, A.lAlacak, CASE WHEN A.lBorc > A.lAlacak THEN A.lBorc - A.lAlacak ELSE 0 END AS lBorcBakiye, CASE WHEN A.lAlacak > A.lBorc THEN A.lAlacak - A.lBorc ELSE 0 END AS lAlacakBakiye FROM (SELECT " + kod + " AS sKodu, SUM(F.lBorcTutar) AS lBorc, SUM(F.lAlacakTutar) AS lAlacak FROM tbMuhasebeFisi F INNER JOIN tbHesapPlani P ON F.nHesapID = P.nHesapID WHERE F.dteFisTarihi BETWEEN ? AND ? AND P.sKodu BETWEEN ? AND ? GROUP BY " + kod + ") A LEFT OUTER JOIN tbHesapPlani H ON H.sKodu = A.sKodu ORDER BY A.sKodu", Conversions.ToDate(txt_dteTarih1.EditValue), Conversions.ToDate(txt_dteTarih2.EditValue).Date.AddDays(1).AddMilliseconds(-1), txt_sHesapKodu1.Text, txt_sHesapKodu2.Text);
        }

        // Writes the grid of the active tab to the file the user picks.
        private void raporla(string tur, string filtre)
        {
            if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sonuçları " + tur + " Dosyası Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return;
            SaveFileDialog1.Filter = tur + " Dosyaları(*." + filtre + ") |*." + filtre;
            SaveFileDialog1.InitialDirectory = "c:\\";
            SaveFileDialog1.FileName = "Rapor." + filtre;
            if (SaveFileDialog1.ShowDialog() != DialogResult.OK) return;
            // Any tab other than the first exports GridView2.
            DevExpress.XtraGrid.Views.Grid.GridView gv = XtraTabControl1.SelectedTabPageIndex == 0 ? GridView1 : GridView2;
            // Any filtre other than xls or txt writes PDF.
            if (filtre == "xls") gv.ExportToXls(SaveFileDialog1.FileName);
            else if (filtre == "txt") gv.ExportToText(SaveFileDialog1.FileName);
            else gv.ExportToPdf(SaveFileDialog1.FileName);
        }

        private void raporla_excel() { raporla("Excel", "xls"); }
        private void raporla_text() { raporla("Text", "txt"); }
        private void raporla_pdf() { raporla("Pdf", "pdf"); }
    }
}
