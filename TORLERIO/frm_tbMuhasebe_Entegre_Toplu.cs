/*
 * Three database routines, each opening its own OleDb connection from the connection field,
 * running one SQL Server statement built through KeyCode.sorgu_query, and closing the connection.
 * One stores the next voucher number in tbMuhasebeFisNo, one inserts a voucher description row,
 * and one flags matching completed stock slips in tbStokFisiMaster as posted. They share only the
 * connection string, and their SQL mixes values written into the text with positional ?
 * parameters.
 */
using System;
using System.Data;
using System.Data.OleDb;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TORLERIO
{
    public partial class frm_tbMuhasebe_Entegre_Toplu : global::DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Sets lSonMahsupNo1 on all tbMuhasebeFisNo rows, since the UPDATE has no WHERE, to one
        /// past the highest lFisNo among tbMuhasebeFisi rows with sMuhFisTipi 3. If that highest
        /// number is 41 the stored value becomes 42; with no such rows the outer ISNULL yields 1.
        /// </summary>
        private void lMuhasebeFisNo_degistir()
        {
            OleDbConnection cn = new OleDbConnection();
            OleDbCommand cmd;
            OleDbDataAdapter ada;
            cn.ConnectionString = connection;
            cmd = new OleDbCommand();
            ada = new OleDbDataAdapter();
            cmd.Connection = cn;
            if (cn.State == ConnectionState.Closed) cn.Open();
            // The subquery runs under READ UNCOMMITTED, so it can also see vouchers that other
            // transactions have not yet committed.
            cmd.CommandText = (KeyCode.sorgu_query("SET DATEFORMAT " + "DMY" + " SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED" + " UPDATE tbMuhasebeFisNo" + " SET lSonMahsupNo1 = ISNULL((SELECT TOP 1" + " ISNULL(lFisno + 1 , 1) AS lFisNo" + " FROM tbMuhasebeFisi" + " WHERE (sMuhFisTipi = 3) Order by lFisNo desc),1)"));
            cmd.ExecuteNonQuery();
            cn.Close();
        }

        /// <summary>
        /// Inserts one tbMuhasebeFisiAciklamasi row. The date, voucher number and lock flag are
        /// written into the SQL text. The type and the five description texts are passed as
        /// parameters, with null turned into an empty string.
        /// </summary>
        private void tbMuhasebeFisi_Aciklamasi_kaydet_yeni(DateTime dteFisTarihi, string sMuhFisTipi, long lFisno, string sAciklama1, string sAciklama2, string sAciklama3, string sAciklama4, string sAciklama5, byte bKilitli)
        {
            OleDbConnection cn = new OleDbConnection();
            OleDbCommand cmd;
            cmd = new OleDbCommand();
            cmd.Connection = cn;
            cn.ConnectionString = connection;
            if (cn.State == ConnectionState.Closed) cn.Open();
            cmd.CommandText = (KeyCode.sorgu_query("SET DATEFORMAT " + "DMY" + "  INSERT INTO tbMuhasebeFisiAciklamasi (dteFisTarihi, sMuhFisTipi, lFisno, sAciklama1, sAciklama2, sAciklama3, sAciklama4, sAciklama5,bKilitli) VALUES " + "    ('" + dteFisTarihi.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture) + "', ?, " + Conversions.ToString(lFisno) + ", ?, ?, ?, ?, ?," + Conversions.ToString(bKilitli) + ")"));
            // OleDb binds ? placeholders by position, not by name, so these six additions must
            // follow the order of the ? marks in VALUES: the type first, then descriptions one to
            // five.
            cmd.Parameters.AddWithValue("@sMuhFisTipi", sMuhFisTipi ?? "");
            cmd.Parameters.AddWithValue("@sAciklama1", sAciklama1 ?? "");
            cmd.Parameters.AddWithValue("@sAciklama2", sAciklama2 ?? "");
            cmd.Parameters.AddWithValue("@sAciklama3", sAciklama3 ?? "");
            cmd.Parameters.AddWithValue("@sAciklama4", sAciklama4 ?? "");
            cmd.Parameters.AddWithValue("@sAciklama5", sAciklama5 ?? "");
            // An insert failure is recorded and then cleared through ProjectData, so the method
            // returns normally and still closes the connection.
            try
            {
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            cn.Close();
        }

        /// <summary>
        /// Sets bMuhasebeyeIslendimi to 1 on stock slips that match all of these: the given type, a
        /// nonzero net total, completed status, and slip number and date inside the inclusive
        /// ranges. The direction and firm-code range filters are optional, and the firm codes are
        /// matched through tbFirma.
        /// </summary>
        private void bMuhasebeyeIslendimi_degistir(string sFisTipi, DateTime dteFisTarihi1, DateTime dteFisTarihi2, long lFisNo1, long lFisNo2, string sFirmaKodu1, string sFirmaKodu2, int bIade, bool bYenile, int nFirmaUzunluk)
        {
            OleDbConnection cn = new OleDbConnection();
            OleDbCommand cmd;
            OleDbDataAdapter ada;
            string strWhere;
            bool bFirmaFiltresi = false;
            int nGirisCikis = 1;
            int nGirisCikisI = 2;

            strWhere = ("WHERE" + " tbStokFisiMaster.sFistipi = ?" + " AND tbStokFisiMaster.lNetTutar <> 0") + " AND tbFirma.nFirmaID = tbStokFisiMaster.nFirmaID AND tbStokFisiMaster.bFisTamamlandiMi = 1";
            // Picks the two nGirisCikis values for the slip type. FS, DC, HS and MM use 3 and 4.
            // FA, DG and HA use 1 and 2, and so does any other type, through the initial values.
            switch (sFisTipi)
            {
                case "FS":
                case "DC":
                case "HS":
                case "MM":
                    {
                        nGirisCikis = 3;
                        nGirisCikisI = 4;
                        break;
                    }

                default:
                    {
                        switch (sFisTipi)
                        {
                            case "FA":
                            case "DG":
                            case "HA":
                                {
                                    nGirisCikis = 1;
                                    nGirisCikisI = 2;
                                    break;
                                }
                        }

                        break;
                    }

            }

            // bIade 0 keeps the first direction, 1 the second, and 2 either one; for example, FS
            // with 2 gives nGirisCikis = 3 OR 4. Any other bIade adds no direction filter.
            if (bIade == 0)
            {
                strWhere = (strWhere + " AND tbStokFisiMaster.nGirisCikis = " + Conversions.ToString(nGirisCikis));
            }
            else if (bIade == 1)
            {
                strWhere = (strWhere + " AND tbStokFisiMaster.nGirisCikis = " + Conversions.ToString(nGirisCikisI));
            }
            else if (bIade == 2)
            {
                strWhere = (strWhere + " AND (tbStokFisiMaster.nGirisCikis = " + Conversions.ToString(nGirisCikis) + " OR tbStokFisiMaster.nGirisCikis = " + Conversions.ToString(nGirisCikisI) + ")");
            }

            // When bYenile is false, only slips not yet flagged match. When it is true, flagged
            // slips match too and are simply set to 1 again.
            if (bYenile == false)
                strWhere += " and tbStokFisiMaster.bMuhasebeyeIslendimi = 0";
            else
            {
            }

            // Both BETWEEN ranges include their bounds. The dates are written day-month-year, as
            // SET DATEFORMAT DMY reads them.
            strWhere = (strWhere + " AND tbStokFisiMaster.lFisNo BETWEEN " + Conversions.ToString(lFisNo1) + " AND " + Conversions.ToString(lFisNo2) + "");
            strWhere = (strWhere + " AND tbStokFisiMaster.dteFisTarihi BETWEEN '" + dteFisTarihi1.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture) + "' AND '" + dteFisTarihi2.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture) + "'");
            // The firm-code filter is skipped only when both firm codes are blank.
            if (Operators.CompareString(Strings.Trim(sFirmaKodu1), "", false) == 0 & Operators.CompareString(Strings.Trim(sFirmaKodu2), "", false) == 0)
            {
            }
            else
            {
                strWhere = (strWhere + " and tbFirma.sKodu between ? and ? ");
                bFirmaFiltresi = true;
            }

            cn = new OleDbConnection();
            cn.ConnectionString = connection;
            cmd = new OleDbCommand();
            cmd.Connection = cn;
            ada = new OleDbDataAdapter();
            if (cn.State == ConnectionState.Closed)
                cn.Open();
            // The UPDATE ... FROM tbFirma joins each slip to its firm through the nFirmaID
            // condition in the WHERE, which is what lets tbFirma.sKodu filter the slips.
            cmd.CommandText = KeyCode.sorgu_query("SET DATEFORMAT " + "DMY" + " SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED UPDATE tbStokFisiMaster" + " SET" + " bMuhasebeyeIslendimi = 1 FROM tbFirma" + " " + strWhere + "");
            // The type ? comes first in the WHERE and the two firm-code ? marks come at its end.
            // So the firm codes are added after the type, and only when their clause was appended.
            cmd.Parameters.AddWithValue("@sFisTipi", sFisTipi ?? "");
            if (bFirmaFiltresi)
            {
                cmd.Parameters.AddWithValue("@sFirmaKodu1", sFirmaKodu1 ?? "");
                cmd.Parameters.AddWithValue("@sFirmaKodu2", sFirmaKodu2 ?? "");
            }
            cmd.ExecuteNonQuery();
            cn.Close();
        }
    }
}
