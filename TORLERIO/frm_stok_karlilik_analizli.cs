/*
 * Part of a DevExpress form that wires two UI events: a bar button that calls raporla_pdf, and a
 * menu item that toggles filtering on GridView1, with the menu item's Checked flag as the only
 * record of whether filtering is on.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraPrinting;
using DevExpress.XtraPrintingLinks;
using FastReport;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraPivotGrid;
using System.Drawing.Printing;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using DevExpress.XtraCharts;
using System.IO.Ports;
using DevExpress.XtraBars;
using DevExpress.XtraSpellChecker;
using DevExpress.XtraTreeList;

namespace TORLERIO
{
	[DesignerGenerated()]
	public partial class frm_stok_karlilik_analizli : DevExpress.XtraEditors.XtraForm
	{
		private void BarButtonItem10_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
		{			
			raporla_pdf();
		}

		private void MenuItem25_Click(object sender, System.EventArgs e)
		{
			// Checked is read before it is changed, so it still holds the state from before the
			// click; unchecked means filtering is off and is now switched on.
			if (MenuItem25.Checked == false) {
				GridView1.OptionsView.ShowAutoFilterRow = true;
				GridView1.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Default;
				GridView1.OptionsCustomization.AllowFilter = true;
				MenuItem25.Checked = true;
				// This return is needed because without it the next check would see Checked as
				// true and undo the change at once.
				return;
			}
			if (MenuItem25.Checked == true) {
				GridView1.OptionsView.ShowAutoFilterRow = false;
				GridView1.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never;
				GridView1.OptionsCustomization.AllowFilter = false;
				MenuItem25.Checked = false;
				return;
			}
		}
	}
}
