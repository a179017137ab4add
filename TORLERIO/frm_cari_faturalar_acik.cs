using System.Data;

namespace TORLERIO
{
    // Open invoices of one firm (musterino = nFirmaID): the part of each invoice its payments have not closed.
    public partial class frm_cari_faturalar_acik : frm_liste
    {
        public object kullanici, musterino;

        public frm_cari_faturalar_acik()
        {
            Name = "frm_cari_faturalar_acik";
            Text = "Açık Faturalar";
            Load += (s, e) =>
            {
                DataTable dt = faturalar(musterino);
                foreach (DataRow row in dt.Select("lKalan = 0")) dt.Rows.Remove(row);
                listele(dt);
            };
        }
    }
}
