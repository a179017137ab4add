using System;
using System.Data;

namespace TORLERIO
{
    // Account statement of one firm (musterino = firm code, musteriID = nFirmaID): its movements
    // in date order with the running balance.
    public partial class frm_cari_ekstre : frm_liste
    {
        public object kullanici, musterino, musteriID;

        public frm_cari_ekstre()
        {
            Name = "frm_cari_ekstre";
            Text = "Cari Ekstre";
            Load += (s, e) =>
            {
                DataTable dt = sorgu(connection, "SELECT dteIslemTarihi, sFisTipi, lFisNo, sAciklama, lBorcTutar, lAlacakTutar, lBorcTutar - lAlacakTutar AS lBakiye FROM tbFirmaHareketi WHERE nFirmaID = ? ORDER BY dteIslemTarihi, nFirmaHareketID", Convert.ToInt64(musteriID));
                decimal bakiye = 0;
                foreach (DataRow row in dt.Rows)
                {
                    bakiye += Convert.ToDecimal(row["lBakiye"]);
                    row["lBakiye"] = bakiye;
                }
                listele(dt);
            };
        }
    }
}
