/*
 * Lists one firm's contact tools and addresses, sorted by tool, when the form loads.
 */
using System;

namespace TORLERIO
{
    // Contacts of one firm (musterino = nFirmaID).
    public partial class frm_firma_iletisim : frm_liste
    {
        public object kullanici, musterino;

        public frm_firma_iletisim()
        {
            Name = "frm_firma_iletisim";
            Text = "Firma İletişim";
            // A null musterino converts to 0 and so lists nothing; a non-numeric string throws.
            Load += (s, e) => listele(sorgu(connection, "SELECT sIletisimAraci, sIletisimAdresi FROM tbFirmaIletisimi WHERE nFirmaID = ? ORDER BY sIletisimAraci", Convert.ToInt64(musterino)));
        }
    }
}
