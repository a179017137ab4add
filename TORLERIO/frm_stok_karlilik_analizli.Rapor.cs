/*
 * Fills the grid with a per-stock profitability query over the chosen date range and exports the
 * grid to PDF. dataload runs on Load and on the Listele button and reads both DateEdits each time.
 * raporla_pdf asks for confirmation and then for a file name before exporting the grid view.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_stok_karlilik_analizli : DevExpress.XtraEditors.XtraForm
    {
        public object connection, firmano, donemno, kullanici;
        private MenuItem _MenuItem25;

        // Per stock item sold between the two dates: quantity, sales, the cost at the average
        // purchase price, profit and margin.
        private void dataload()
        {
            // The end date is moved to one millisecond before the next midnight, so slips dated
            // later on that day still fall within BETWEEN. The average purchase price covers all
            // purchase entries of the stock regardless of date; NULLIF turns it into NULL when no
            // quantity was bought, and COALESCE then gives a cost of 0. Example: sales of 200 at a
            // cost of 150 give lKar 50 and nKarYuzdesi 25, and zero sales give a margin of 0.
            GridControl1.DataSource = frm_liste.sorgu(connection, "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT K.sModel, K.sAciklama, K.lMiktar, K.lSatisTutari, K.lMaliyet, K.lSatisTutari - K.lMaliyet AS lKar, CASE WHEN K.lSatisTutari <> 0 THEN (K.lSatisTutari - K.lMaliyet) * 100 / K.lSatisTutari ELSE 0 END AS nKarYuzdesi FROM (SELECT tbStok.sModel, tbStok.sAciklama, SUM(D.lCikisMiktar1) AS lMiktar, SUM(D.lCikisTutar) AS lSatisTutari, SUM(D.lCikisMiktar1) * COALESCE((SELECT SUM(A.lGirisTutar) / NULLIF(SUM(A.lGirisMiktar1), 0) FROM tbStokFisiDetayi A WHERE A.nStokID = tbStok.nStokID), 0) AS lMaliyet FROM tbStokFisiDetayi D INNER JOIN tbStokFisiMaster M ON D.nStokFisiID = M.nStokFisiID INNER JOIN tbStok ON D.nStokID = tbStok.nStokID WHERE D.lCikisMiktar1 <> 0 AND M.dteFisTarihi BETWEEN ? AND ? GROUP BY tbStok.nStokID, tbStok.sModel, tbStok.sAciklama) K ORDER BY K.sModel", Conversions.ToDate(txt_dteFisTarihi1.EditValue), Conversions.ToDate(txt_dteFisTarihi2.EditValue).Date.AddDays(1).AddMilliseconds(-1));
            GridControl1.DataMember = null;
        }

        private void raporla_pdf()
        {
            if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sonuçları Pdf Dosyası Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                SaveFileDialog1.Filter = "Pdf Dosyaları(*.pdf) |*.pdf";
                SaveFileDialog1.InitialDirectory = "c:\\";
                SaveFileDialog1.FileName = "Rapor.pdf";
                // Nothing is written if the dialog is cancelled.
                if (SaveFileDialog1.ShowDialog() == DialogResult.OK) GridView1.ExportToPdf(SaveFileDialog1.FileName.ToString());
            }
        }
    }
}
