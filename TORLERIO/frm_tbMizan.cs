/*
 * Localises the form's visible text and routes its toolbar and tab actions. gorunum_yukle passes
 * every bar item caption, every column caption in both grid views, and the fixed buttons and
 * labels through KeyCode.Sorgu_sDil with KeyCode.sDil, then restores GridView1's saved layout.
 * Printing and focus both follow the tab control's selected index: page 0 pairs with GridControl1
 * and printlink1, page 1 with GridControl2 and printlink2. Bar buttons forward to printing, to the
 * raporla_* exports, or to a window-state toggle.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using DevExpress.XtraBars;

namespace TORLERIO
{
    public partial class frm_tbMizan : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Each caption is replaced by the result of KeyCode.Sorgu_sDil on its current text, so a
        /// second call would feed the already-converted text back in.
        /// </summary>
        private void gorunum_yukle()
        {
            foreach (BarItem BB in BarManager1.Items)
            {
                BB.Caption = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(BB.Caption), KeyCode.sDil));
            }

            foreach (DevExpress.XtraGrid.Columns.GridColumn BB in GridView1.Columns)
            {
                BB.Caption = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(BB.Caption), KeyCode.sDil));
            }

            foreach (DevExpress.XtraGrid.Columns.GridColumn BB in GridView2.Columns)
            {
                BB.Caption = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(BB.Caption), KeyCode.sDil));
            }

            SimpleButton1.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(SimpleButton1.Text), KeyCode.sDil));
            SimpleButton2.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(SimpleButton2.Text), KeyCode.sDil));
            SimpleButton3.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(SimpleButton3.Text), KeyCode.sDil));
            LabelControl1.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(LabelControl1.Text), KeyCode.sDil));
            LabelControl2.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(LabelControl2.Text), KeyCode.sDil));
            LabelControl3.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(LabelControl3.Text), KeyCode.sDil));
            LabelControl4.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(LabelControl4.Text), KeyCode.sDil));
            LabelControl5.Text = Conversions.ToString(KeyCode.Sorgu_sDil(Conversions.ToString(LabelControl5.Text), KeyCode.sDil));
            // Only GridView1 gets a saved layout; the registry key ends with the form's Name, so
            // renaming the form points it at a different key. GridView2 keeps its designer layout.
            GridView1.RestoreLayoutFromRegistry("SOFTWARE\\FENNOVEL\\VIEW\\MAGAZA\\" + Name.ToString() + "");
        }

        /// <summary>
        /// Both print links write into the shared ps and show its ribbon preview; any tab index
        /// other than 0 or 1 does nothing.
        /// </summary>
        private void gorunum_yazdir()
        {
            if (XtraTabControl1.SelectedTabPageIndex == 0)
            {
                printlink1.CreateDocument(ps);
                ps.PreviewRibbonFormEx.Show();
            }
            else if (XtraTabControl1.SelectedTabPageIndex == 1)
            {
                printlink2.CreateDocument(ps);
                ps.PreviewRibbonFormEx.Show();
            }
        }

        /// <summary>
        /// Moves focus to the grid on the newly selected page so keyboard input goes straight to
        /// it.
        /// </summary>
        private void XtraTabControl1_SelectedPageChanged(object sender, DevExpress.XtraTab.TabPageChangedEventArgs e)
        {
            if (XtraTabControl1.SelectedTabPageIndex == 0)
            {
                GridControl1.Focus();
                GridControl1.Select();
            }
            else if (XtraTabControl1.SelectedTabPageIndex == 1)
            {
                GridControl2.Focus();
                GridControl2.Select();
            }
        }

        private void SimpleButton2_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void BarButtonItem1_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            gorunum_yazdir();
        }

        /// <summary>
        /// Bar items 2, 3 and 4 map to the Excel, text and PDF exports in that order.
        /// </summary>
        private void BarButtonItem2_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            raporla_excel();
        }

        private void BarButtonItem3_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            raporla_text();
        }

        private void BarButtonItem4_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            raporla_pdf();
        }

        /// <summary>
        /// Toggles only between Normal and Maximized; a Minimized window matches neither branch and
        /// is left as it is.
        /// </summary>
        private void BarButtonItem5_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            if (WindowState == FormWindowState.Normal)
                WindowState = FormWindowState.Maximized;
            else if (WindowState == FormWindowState.Maximized)
                WindowState = FormWindowState.Normal;
        }
    }
}
