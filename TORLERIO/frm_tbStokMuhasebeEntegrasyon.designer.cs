using System;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OleDb = System.Data.OleDb;

namespace TORLERIO
{
    public partial class frm_tbStokMuhasebeEntegrasyon
    {
        private string uzunluk_tamamla(string deger, long uzunluk, string simge = "0")
        {
            deger = Strings.FormatNumber(deger, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault);
            if (Strings.Len(deger) < uzunluk)
            {
                int i;
                int loopTo;
                loopTo = checked((int)(uzunluk - Strings.Len(deger)));
                for (i = 1; i <= loopTo; i++)
                    deger = deger.Insert(0, simge);
            }
            return deger;
        }

        public long sorgu_nSiparisID()
        {
            OleDb.OleDbConnection _Connection = new OleDb.OleDbConnection();
            OleDb.OleDbCommand _Command = new OleDb.OleDbCommand();
            OleDb.OleDbDataAdapter _DataAdapter = new OleDb.OleDbDataAdapter();
            string _str;

            object sonuc;


            _Connection.ConnectionString = Conversions.ToString(connection);
            _Command.Connection = _Connection;
            _Connection.Open();

            _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     TOP 1 ISNULL(nSiparisID + 1, 1) AS nSiparisID " + "FROM         tbSiparis " + "ORDER BY nSiparisID DESC");
            sonuc = _Command.ExecuteScalar();
            _Connection.Close();
            return Conversions.ToLong(sonuc);
        }

        public long sorgu_lSiparisNo(int nSiparisTipi)
        {
            OleDb.OleDbConnection _Connection = new OleDb.OleDbConnection();
            OleDb.OleDbCommand _Command = new OleDb.OleDbCommand();
            OleDb.OleDbDataAdapter _DataAdapter = new OleDb.OleDbDataAdapter();
            string _str;

            object sonuc;

            _Connection.ConnectionString = Conversions.ToString(connection);
            _Command.Connection = _Connection;
            _Connection.Open();

            if (nSiparisTipi == 1)
                _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     ISNULL(lSonSiparisNo,1) as lSiparisNo " + "FROM         tbParamAlSiparis");
            else if (nSiparisTipi == 2)
                _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     ISNULL(lSonSiparisNo,1) as lSiparisNo " + "FROM         tbParamVerSiparis");
            else if (nSiparisTipi == 3)
                _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     ISNULL(lSonSiparisNo,1) as lSiparisNo " + "FROM         tbParamVerSiparis");
            else if (nSiparisTipi == 4)
                _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     ISNULL(lSonSiparisNo,1) as lSiparisNo " + "FROM         tbParamVerSiparis");
            else
                _Command.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "SELECT     ISNULL(lSonSiparisNo,1) as lSiparisNo " + "FROM         tbParamVerSiparis");

            sonuc = _Command.ExecuteScalar();
            _Connection.Close();
            if (Operators.ConditionalCompareObjectEqual(sonuc, 0, false))
                sonuc = 1;

            return Conversions.ToLong(sonuc);
        }

        private void tbSiparis_kaydet_yeni(long nSiparisID, long nSiparisTipi, long lSiparisNo, long nFirmaID, long nStokID, DateTime dteSiparisTarihi, DateTime dteTeslimTarihi, string sSiparisIslem, long nReceteNo, string sSiparisiAlan, string sSiparisiVeren, string sFiyatTipi, decimal lMiktari, decimal lFiyati, decimal lTutari, string sAsortiTipi, string sAsortiMiktari, long nKdvOrani, long nIskontoYuzdesi, decimal lIskontosuzTutari, string sKullaniciAdi, DateTime dteKayitTarihi, int bKapandimi, decimal lReserveMiktari, string sHangiUygulama, long nPartiID, string sSatirAciklama, long nValorGun, string sDovizCinsi, decimal lDovizFiyati, decimal lDovizKuru, string sSaticiRumuzu)
        {
            var _Connection = new OleDb.OleDbConnection();
            var _Command = new OleDb.OleDbCommand();

            _Command.Connection = _Connection;
            _Connection.ConnectionString = Conversions.ToString(connection);
            if (_Connection.State == ConnectionState.Closed)
                _Connection.Open();

            _Command.CommandText = sorgu_query("SET DATEFORMAT DMY " + "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " + "INSERT INTO tbSiparis (nSiparisID, nSiparisTipi, lSiparisNo, nFirmaID, nStokID, dteSiparisTarihi, dteTeslimTarihi, sSiparisIslem, nReceteNo, sSiparisiAlan, sSiparisiVeren, sFiyatTipi, lMiktari, lFiyati, lTutari, sAsortiTipi, sAsortiMiktari, nKdvOrani, nIskontoYuzdesi, lIskontosuzTutari, sKullaniciAdi, dteKayitTarihi, bKapandimi, lReserveMiktari, sHangiUygulama, nPartiID, sSatirAciklama, nValorGun, sDovizCinsi, lDovizFiyati, lDovizKuru,sSaticiRumuzu) " + "VALUES     (" + Conversions.ToString(nSiparisID) + ", " + Conversions.ToString(nSiparisTipi) + ", " + Conversions.ToString(lSiparisNo) + ", " + Conversions.ToString(nFirmaID) + ", " + Conversions.ToString(nStokID) + ", '" + dteSiparisTarihi.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "', '" + dteTeslimTarihi.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "', ?, " + Conversions.ToString(nReceteNo) + ", ?, ?, ?, " + lMiktari.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + lFiyati.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + lTutari.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", ?, ?, " + Conversions.ToString(nKdvOrani) + ", " + Conversions.ToString(nIskontoYuzdesi) + ", " + lIskontosuzTutari.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", ?, '" + dteKayitTarihi.ToString("dd.MM.yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "', " + Conversions.ToString(bKapandimi) + ", " + lReserveMiktari.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", ?, " + Conversions.ToString(nPartiID) + ", ?, " + Conversions.ToString(nValorGun) + ", ?, " + lDovizFiyati.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + lDovizKuru.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",?)");
            _Command.Parameters.AddWithValue("@sSiparisIslem", sSiparisIslem ?? "");
            _Command.Parameters.AddWithValue("@sSiparisiAlan", sSiparisiAlan ?? "");
            _Command.Parameters.AddWithValue("@sSiparisiVeren", sSiparisiVeren ?? "");
            _Command.Parameters.AddWithValue("@sFiyatTipi", sFiyatTipi ?? "");
            _Command.Parameters.AddWithValue("@sAsortiTipi", sAsortiTipi ?? "");
            _Command.Parameters.AddWithValue("@sAsortiMiktari", sAsortiMiktari ?? "");
            _Command.Parameters.AddWithValue("@sKullaniciAdi", sKullaniciAdi ?? "");
            _Command.Parameters.AddWithValue("@sHangiUygulama", sHangiUygulama ?? "");
            _Command.Parameters.AddWithValue("@sSatirAciklama", sSatirAciklama ?? "");
            _Command.Parameters.AddWithValue("@sDovizCinsi", sDovizCinsi ?? "");
            _Command.Parameters.AddWithValue("@sSaticiRumuzu", sSaticiRumuzu ?? "");

            _Command.ExecuteNonQuery();

            _Connection.Close();
            _Command = null;
            _Connection = null;
        }
        private void BarButtonItem10_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            tbSiparisVer(1);
        }
    }
}
