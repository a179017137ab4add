using System;

namespace TORLERIO
{
    // Sales detail: the sold lines (stock, quantity, amount) of one firm (stokno = nFirmaID),
    // of one slip type when fistipi is given.
    public partial class frm_stok_cari_satis : frm_liste
    {
        public bool status, islemstatus;
        public object stokno, kullanici;
        public string fistipi = "";

        public frm_stok_cari_satis()
        {
            Name = "frm_stok_cari_satis";
            Text = "Satış Detayı";
            Load += (s, e) => listele(sorgu(connection, "SELECT tbStokFisiMaster.dteFisTarihi, tbStokFisiMaster.sFisTipi, tbStokFisiMaster.lFisNo, tbStok.sModel, tbStok.sAciklama, tbStokFisiDetayi.lCikisMiktar1, tbStokFisiDetayi.lCikisTutar FROM tbStokFisiMaster INNER JOIN tbStokFisiDetayi ON tbStokFisiMaster.nStokFisiID = tbStokFisiDetayi.nStokFisiID INNER JOIN tbStok ON tbStokFisiDetayi.nStokID = tbStok.nStokID WHERE tbStokFisiMaster.nFirmaID = ? AND tbStokFisiDetayi.lCikisMiktar1 <> 0 AND (? = '' OR tbStokFisiMaster.sFisTipi = ?) ORDER BY tbStokFisiMaster.dteFisTarihi, tbStokFisiMaster.lFisNo", Convert.ToInt64(stokno), fistipi ?? "", fistipi ?? ""));
        }
    }
}
