namespace TORLERIO
{
    // Invoice closing of one firm (musterino = firm code, musteriID = nFirmaID): each invoice with
    // the part its payments close and the part left open.
    public partial class frm_cari_faturalar_kapatma : frm_liste
    {
        public object kullanici, musterino, musteriID;

        public frm_cari_faturalar_kapatma()
        {
            Name = "frm_cari_faturalar_kapatma";
            Text = "Fatura Kapatma";
            Load += (s, e) => listele(faturalar(musteriID));
        }
    }
}
