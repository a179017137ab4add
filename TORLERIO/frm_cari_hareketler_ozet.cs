namespace TORLERIO
{
    // Movements summary of one firm (musterino = firm code): count, debit, credit and balance per slip type.
    public partial class frm_cari_hareketler_ozet : frm_liste
    {
        public object kullanici;
        public string musterino;

        public frm_cari_hareketler_ozet()
        {
            Name = "frm_cari_hareketler_ozet";
            Text = "Cari Hareketler Özet";
            Load += (s, e) => listele(sorgu(connection, "SELECT tbFirmaHareketi.sFisTipi, COUNT(*) AS nAdet, SUM(lBorcTutar) AS lBorcTutar, SUM(lAlacakTutar) AS lAlacakTutar, SUM(lBorcTutar - lAlacakTutar) AS lBakiye FROM tbFirmaHareketi INNER JOIN tbFirma ON tbFirmaHareketi.nFirmaID = tbFirma.nFirmaID WHERE tbFirma.sKodu = ? GROUP BY tbFirmaHareketi.sFisTipi ORDER BY tbFirmaHareketi.sFisTipi", musterino ?? ""));
        }
    }
}
