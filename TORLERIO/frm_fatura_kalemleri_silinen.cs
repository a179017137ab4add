/*
 * Handles user actions on a DevExpress form built around GridView1. Two check boxes pick which of
 * three connections the shared connection field holds and reload with ara(), keeping at most one
 * box checked. Menu items switch the grid's filter tools on or off together, and export the grid
 * to .xls or .txt through the shared SaveFileDialog1 after a Yes/No prompt. Bar buttons forward to
 * the form's analysis, print and report methods.
 */
#pragma warning disable 1591

namespace TORLERIO
{
	public partial class frm_fatura_kalemleri_silinen : DevExpress.XtraEditors.XtraForm
	{

		private void sec_resmi_CheckStateChanged(object sender, System.EventArgs e)
		{
			// Checking this box switches to connection_resmi and reloads with ara(); unchecking it
			// returns to connection_orj and reloads, unless the other box is the one now checked.
			if (sec_resmi.Checked) {
				connection = connection_resmi;
				ara();
				// The other box is cleared only after ara() has run, and that box's handler then
				// finds this box checked, so its else branch neither falls back to connection_orj
				// nor reloads a second time.
				sec_resmi1.Checked = false;
			} else if (!sec_resmi.Checked && !sec_resmi1.Checked) {
				connection = connection_orj;
				ara();
			}
		}

		private void sec_resmi1_CheckStateChanged(object sender, System.EventArgs e)
		{
			// Mirror of sec_resmi: connection_resmi1 while checked, connection_orj when cleared
			// while sec_resmi is clear too, with a reload either way.
			if (sec_resmi1.Checked) {
				connection = connection_resmi1;
				ara();
				sec_resmi.Checked = false;
			} else if (!sec_resmi1.Checked && !sec_resmi.Checked) {
				connection = connection_orj;
				ara();
			}
		}

		private void MenuItem27_Click(object sender, System.EventArgs e)
		{
			// One menu item toggles three grid settings at once: the auto-filter row, the filter
			// panel and user filtering all turn on together or off together, and the item's check
			// mark records which state is active.
			if (!MenuItem27.Checked) {
				GridView1.OptionsView.ShowAutoFilterRow = true;
				GridView1.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Default;
				GridView1.OptionsCustomization.AllowFilter = true;
				MenuItem27.Checked = true;
			} else if (MenuItem27.Checked) {
				GridView1.OptionsView.ShowAutoFilterRow = false;
				GridView1.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never;
				GridView1.OptionsCustomization.AllowFilter = false;
				MenuItem27.Checked = false;
			}
		}

		private void MenuItem29_Click(object sender, System.EventArgs e)
		{
			// Only a Yes answer goes on to the save dialog; the prompt and caption text pass
			// through KeyCode.Sorgu_sDil with KeyCode.sDil before display.
			if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sonuçları Excel Dosyası Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes) {
				// SaveFileDialog1 is shared with the text export, so its filter, folder and
				// default name are set again on every use.
				SaveFileDialog1.Filter = "Excel Dosyaları(*.xls) |*.xls";
				SaveFileDialog1.InitialDirectory = "c:\\";
				SaveFileDialog1.FileName = "Rapor.xls";
				if (SaveFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
					// Cancelling the dialog writes nothing.
					GridView1.ExportToXls(SaveFileDialog1.FileName.ToString());
				}
			}
		}

		private void MenuItem30_Click(object sender, System.EventArgs e)
		{
			if (DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Sonuçları Text Dosyası Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes) {
				SaveFileDialog1.Filter = "Text Dosyaları(*.txt) |*.txt";
				SaveFileDialog1.InitialDirectory = "c:\\";
				SaveFileDialog1.FileName = "Rapor.txt";
				if (SaveFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
					GridView1.ExportToText(SaveFileDialog1.FileName.ToString());
				}
			}
		}

		/// <summary>
		/// Selecting the whole text after focusing lets typing replace the current date value at
		/// once.
		/// </summary>
		private void BarButtonItem1_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			txt_dteFisTarihi1.Focus();
			txt_dteFisTarihi1.SelectAll();
		}

		private void BarButtonItem2_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			// This and the remaining bar buttons only forward to form methods, so their behaviour
			// is changed in those methods rather than here.
			analiz_stok_karti();
		}

		private void BarButtonItem3_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			analiz_envanter();
		}

		private void BarButtonItem4_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			analiz_stok_hareket();
		}

		private void BarButtonItem5_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			analiz_Firma_karti();
		}

		private void BarButtonItem6_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			analiz_cari_hareket();
		}

		private void BarButtonItem7_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			analiz_iletisim();
		}

		private void BarButtonItem8_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			gorunum_yazdir();
		}

		private void BarButtonItem9_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			raporla_excel();
		}

		private void BarButtonItem10_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			raporla_text();
		}

		private void BarButtonItem11_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{
			raporla_pdf();
		}
	}
}
