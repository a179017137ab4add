/*
 * Runs parameterized OleDb queries and shows the results in a read-only grid that fills the form.
 * The static sorgu is the shared query runner, and other forms call it directly: it binds the
 * given values in order to the query's ? markers, fills a new DataSet and returns its first table.
 * listele binds such a table to the grid. faturalar calls sorgu twice, once for a firm's invoices
 * and once for its credit total, and then works out in memory how much of each invoice is closed.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    // The plain list screen the firm list's drill-downs open: a grid filled by one query with
    // parameters on the connection the opener passes.
    public partial class frm_liste : DevExpress.XtraEditors.XtraForm
    {
        public object firmano, donemno, connection;
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;

        public frm_liste()
        {
            GridControl1 = new DevExpress.XtraGrid.GridControl();
            GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            SuspendLayout();
            GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            GridControl1.MainView = GridView1;
            GridControl1.Name = "GridControl1";
            GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { GridView1 });
            GridView1.GridControl = GridControl1;
            GridView1.Name = "GridView1";
            GridView1.OptionsBehavior.Editable = false;
            ClientSize = new System.Drawing.Size(760, 420);
            Controls.Add(GridControl1);
            ResumeLayout(false);
        }

        internal static DataTable sorgu(object connection, string query, params object[] degerler)
        {
            OleDbConnection conn = new OleDbConnection();
            OleDbCommand cmd = new OleDbCommand();
            OleDbDataAdapter da = new OleDbDataAdapter();
            conn.ConnectionString = Conversions.ToString(connection);
            cmd.Connection = conn;
            cmd.CommandText = query;
            foreach (object deger in degerler)
                cmd.Parameters.AddWithValue("@p" + cmd.Parameters.Count, deger);
            da.SelectCommand = cmd;
            DataSet ds = new DataSet();
            da.Fill(ds, "TABLE1");
            conn.Close();
            return ds.Tables[0];
        }

        protected void listele(DataTable dt)
        {
            GridControl1.DataSource = dt;
            // A null DataMember makes the grid show the bound table itself.
            GridControl1.DataMember = null;
        }

        // The firm's invoices (debit movements) in date order, closed first-in first-out by the
        // sum of its credit movements: lKapanan is the closed part, lKalan what stays open.
        protected DataTable faturalar(object nFirmaID)
        {
            // The aliases create lKapanan, lKalan and nGun with suitable types for the loop to
            // overwrite. Ordering by date and then nFirmaHareketID fixes which invoice is closed
            // first when two share a date.
            DataTable dt = sorgu(connection, "SELECT dteIslemTarihi, sFisTipi, lFisNo, sAciklama, lBorcTutar, lBorcTutar AS lKapanan, lBorcTutar AS lKalan, 0 AS nGun FROM tbFirmaHareketi WHERE nFirmaID = ? AND lBorcTutar > 0 ORDER BY dteIslemTarihi, nFirmaHareketID", Conversions.ToLong(nFirmaID));
            decimal odenen = Conversions.ToDecimal(sorgu(connection, "SELECT COALESCE(SUM(lAlacakTutar), 0) FROM tbFirmaHareketi WHERE nFirmaID = ?", Conversions.ToLong(nFirmaID)).Rows[0][0]);
            foreach (DataRow row in dt.Rows)
            {
                decimal tutar = Conversions.ToDecimal(row["lBorcTutar"]);
                // Example: invoices of 100, 50 and 80 against 120 of credits give kapanan 100, 20
                // and 0, and kalan 0, 30 and 80.
                decimal kapanan = Math.Min(tutar, odenen);
                odenen -= kapanan;
                row["lKapanan"] = kapanan;
                row["lKalan"] = tutar - kapanan;
                // nGun counts the days from the invoice date to the system date; the cast drops
                // any fraction.
                row["nGun"] = (int)(Conversions.ToDate(KeyCode.dteSistemTarihi) - Conversions.ToDate(row["dteIslemTarihi"])).TotalDays;
            }
            return dt;
        }
    }
}
