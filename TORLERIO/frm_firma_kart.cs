/*
 * Shows one firm's full record, along with its five class codes, when the form loads.
 */
using System;

namespace TORLERIO
{
    // Firm card: the firm's record as the firm list's drill-down passes it (nFirmaID).
    public partial class frm_firma_kart : frm_liste
    {
        public object kullanici, nFirmaID, sKodu;
        public bool yeni;

        public frm_firma_kart()
        {
            Name = "frm_firma_kart";
            Text = "Firma Kartı";
            // The LEFT OUTER JOIN keeps a firm that has no class row, leaving its class codes
            // null; a null nFirmaID converts to 0.
            Load += (s, e) => listele(sorgu(connection, "SELECT tbFirma.*, tbFirmaSinifi.sSinifKodu1, tbFirmaSinifi.sSinifKodu2, tbFirmaSinifi.sSinifKodu3, tbFirmaSinifi.sSinifKodu4, tbFirmaSinifi.sSinifKodu5 FROM tbFirma LEFT OUTER JOIN tbFirmaSinifi ON tbFirma.nFirmaID = tbFirmaSinifi.nFirmaID WHERE tbFirma.nFirmaID = ?", Convert.ToInt64(nFirmaID)));
        }
    }
}
