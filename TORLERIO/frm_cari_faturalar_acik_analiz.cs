/*
 * Sorts one firm's open invoices into four age bands by their nGun value, counting the invoices in
 * each band and summing what is left on them, then lists the bands.
 */
using System.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    // Open-invoice analysis of one firm (musterino = nFirmaID): the open amounts by age.
    public partial class frm_cari_faturalar_acik_analiz : frm_liste
    {
        public string kullanici, musterino;

        public frm_cari_faturalar_acik_analiz()
        {
            Name = "frm_cari_faturalar_acik_analiz";
            Text = "Açık Faturalar Analiz";
            Load += (s, e) =>
            {
                DataTable analiz = new DataTable("TABLE1");
                analiz.Columns.Add("sVade", typeof(string));
                analiz.Columns.Add("nAdet", typeof(int));
                analiz.Columns.Add("lKalan", typeof(decimal));
                string[] vadeler = { "0-30 Gün", "31-60 Gün", "61-90 Gün", "90+ Gün" };
                // Seeding every band with zeros keeps empty bands visible and gives the casts
                // below an int and a decimal to add to.
                foreach (string vade in vadeler) analiz.Rows.Add(vade, 0, 0m);
                foreach (DataRow row in faturalar(musterino).Select("lKalan > 0"))
                {
                    int gun = Conversions.ToInteger(row["nGun"]);
                    // Example: nGun 45 fails "<= 30" but passes "<= 60", so it lands in row 1
                    // ("31-60 Gün"). 90 goes to row 2, and zero or negative days go to row 0.
                    DataRow satir = analiz.Rows[gun <= 30 ? 0 : gun <= 60 ? 1 : gun <= 90 ? 2 : 3];
                    satir["nAdet"] = (int)satir["nAdet"] + 1;
                    satir["lKalan"] = (decimal)satir["lKalan"] + Conversions.ToDecimal(row["lKalan"]);
                }
                listele(analiz);
            };
        }
    }
}
