/*
 * Turns a criterion keyword and a value into the right-hand part of a SQL condition (a LIKE
 * pattern, a comparison, a null test or a non-empty test) for a caller to append after a column
 * name. The value goes in as a quoted literal, so its single quotes are doubled first.
 */
using DevExpress.XtraEditors;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data.SqlClient;
using System.Drawing.Text;
using System.Windows.Forms;

namespace TORLERIO
{
    public partial class frm_cari_hareketler_detayli : DevExpress.XtraEditors.XtraForm
    {
        /// <summary>
        /// Keywords are matched exactly and case-sensitively, because CompareString with false does
        /// a binary comparison; a keyword outside this set returns an empty string.
        /// </summary>
        internal static string sorgu_kriter_string(string deger, string kriter)
        {
            string sonuc = "";
            // A null value is left null and concatenates as empty text, so "Başlar" with null
            // gives " LIKE '%' ".
            if (deger != null)
            {
                // Doubling keeps the value inside its literal, so O'Neil with "Eşittir" yields " =
                // 'O''Neil' ".
                deger = deger.Replace("'", "''");
            }
            if (Operators.CompareString(kriter, "Başlar", false) == 0)
            {
                // For example, "ab" gives " LIKE 'ab%' ", which matches text starting with ab.
                sonuc = " LIKE '" + deger + "%' ";
            }
            else
            {
                if (Operators.CompareString(kriter, "Biter", false) == 0)
                {
                    sonuc = " LIKE '%" + deger + "' ";
                }
                else
                {
                    if (Operators.CompareString(kriter, "İçerir", false) == 0)
                    {
                        sonuc = " LIKE '%" + deger + "%' ";
                    }
                    else
                    {
                        // This branch and the next one ignore the value entirely.
                        if (Operators.CompareString(kriter, "Boş", false) == 0)
                        {
                            sonuc = " IS NULL ";
                        }
                        else
                        {
                            if (Operators.CompareString(kriter, "Dolu", false) == 0)
                            {
                                sonuc = " <> '' ";
                            }
                            else
                            {
                                if (Operators.CompareString(kriter, "Farklı", false) == 0)
                                {
                                    sonuc = " <> '" + deger + "' ";
                                }
                                else
                                {
                                    // The value is quoted here as well, so even numbers are passed
                                    // as string literals.
                                    if (Operators.CompareString(kriter, "Büyük", false) == 0)
                                    {
                                        sonuc = " >  '" + deger + "' ";
                                    }
                                    else
                                    {
                                        if (Operators.CompareString(kriter, "Küçük", false) == 0)
                                        {
                                            sonuc = " < '" + deger + "' ";
                                        }
                                        else
                                        {
                                            if (Operators.CompareString(kriter, "Eşittir", false) == 0)
                                            {
                                                sonuc = " = '" + deger + "' ";
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return sonuc;
        }
    }
}
