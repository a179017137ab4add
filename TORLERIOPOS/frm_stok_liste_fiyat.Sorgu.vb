Imports System.Data.OleDb

Partial Public Class frm_stok_liste_fiyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns a DataSet with one table, "Table1", holding stock items for the price list. It first
    ''' builds a WHERE clause in sql_stok from the form's filters and the ara, konum and ara_kriter
    ''' arguments. It then picks one of three SELECT texts depending on islemstatus, sDepo and
    ''' market. Last, it runs that SELECT through sorgu_query and fills the DataSet. konum names the
    ''' field being searched, ara is the search text, and ara_kriter is handed unchanged to
    ''' sorgu_kriter_string to shape each comparison.
    ''' </summary>
    Public Function stok(ByVal ara As String, ByVal konum As String, ByVal ara_kriter As String) As DataSet

        Dim komut As OleDbCommand
        Dim baglanti As OleDbConnection
        Dim adapter As OleDbDataAdapter
        Dim sql_stok As String
        Dim ds As DataSet
        ' Receives the row count reported by adapter.Fill. The method returns the DataSet whatever
        ' this count is, including zero rows.
        Dim sonuc_sayisi As Integer

        ' Starting the clause with its own WHERE and a condition that every real code meets lets
        ' each later filter be appended simply as "AND ...". Rows with an empty sKodu never appear
        ' in any branch. The trailing spaces matter because some later fragments begin with "AND"
        ' and no leading space.
        sql_stok = "WHERE tbStok.sKodu <> ''   "


        ' The sec_bPasif checkbox splits the list into two disjoint sets. Unchecked shows every
        ' item whose nStokTipi is not 5, and checked shows only items whose nStokTipi is 5. Both
        ' fragments end in a space so the next appended "AND" stays a separate token.
        If Not sec_bPasif.Checked Then
            sql_stok = sql_stok + " and tbStok.nStokTipi <> 5 "
        Else
            ' In the checked case, no item of any other type is returned, whatever the search
            ' text.
            sql_stok = sql_stok + " and tbStok.nStokTipi = 5 "

        End If

        ' The text filter applies only when ara is non-blank after trimming, so a value of only
        ' spaces adds no search condition. The TOP 1000 check further down compares ara untrimmed,
        ' so "   " skips the text filter here but does not trigger that limit.
        If Not Trim(ara).ToString = "" Then

            If konum = "Kod" Then

                ' For "Kod", the column name is followed by whatever comparison fragment
                ' sorgu_kriter_string builds from ara and ara_kriter. The parentheses keep that
                ' fragment grouped if it contains its own OR.
                sql_stok = sql_stok + " AND( " & "tbStok.sKodu " & sorgu_kriter_string(ara, ara_kriter) & " )"

            ElseIf konum = "Ad" Then

                ' "Ad" is the same pattern as "Kod", applied to the item's sAciklama column.
                sql_stok = sql_stok + " AND ( " & "tbStok.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"

            ElseIf konum = "Barkod" Then

                ' "Barkod" tests every barcode row the item owns in tbStokBarkodu, not only the
                ' nKisim = 0 barcode that the SELECT later joins for display. An item can
                ' therefore match on a secondary barcode and still show its main barcode, or a
                ' null one.
                sql_stok = sql_stok + " AND (tbStok.nStokID IN (Select nStokID from tbStokBarkodu where sBarkod " & sorgu_kriter_string(ara, ara_kriter) & ")) "

            ElseIf konum = "Gelişmiş" Then
                ' "Gelişmiş" ORs four tests inside one outer parenthesis: any barcode, the code,
                ' sAciklama and sKisaAdi. Because of that grouping, the earlier nStokTipi
                ' condition and the later restrictions still apply to every match.
                ' sorgu_kriter_string is called four times with the same arguments, so each column
                ' gets the same comparison.
                sql_stok = sql_stok + " AND (tbStok.nStokID IN (Select nStokID from tbStokBarkodu where sBarkod " & sorgu_kriter_string(ara, ara_kriter) & ") or " & _
                                    "( tbStok.sKodu " & sorgu_kriter_string(ara, ara_kriter) & " ) or " & _
                                    "( tbStok.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " ) or " & _
                                    "( tbStok.sKisaAdi " & sorgu_kriter_string(ara, ara_kriter) & " )) "
            ElseIf konum = "Sınıf1" Then
                ' Each "SınıfN" branch keeps items that have a tbStokSinifi row whose sSinifKoduN
                ' points to a tbSSinifN row with a matching sAciklama. The filter therefore works
                ' on the class description, not on the class code. The fragment has no leading
                ' space and relies on the previous fragment ending in one.
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                            "FROM         tbStokSinifi INNER JOIN tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu " & _
                                                            "WHERE tbSSinif1.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf2" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                            "FROM         tbStokSinifi INNER JOIN tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu " & _
                                                            "WHERE tbSSinif2.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf3" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                            "FROM         tbStokSinifi INNER JOIN tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu " & _
                                                            "WHERE tbSSinif3.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf4" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                            "FROM         tbStokSinifi INNER JOIN tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu " & _
                                                            "WHERE tbSSinif4.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf5" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                            "FROM         tbStokSinifi INNER JOIN tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu " & _
                                                            "WHERE tbSSinif5.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf6" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif6 ON tbStokSinifi.sSinifKodu6 = tbSSinif6.sSinifKodu " & _
                                                           "WHERE tbSSinif6.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf7" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif7 ON tbStokSinifi.sSinifKodu7 = tbSSinif7.sSinifKodu " & _
                                                           "WHERE tbSSinif7.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf8" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif8 ON tbStokSinifi.sSinifKodu8 = tbSSinif8.sSinifKodu " & _
                                                           "WHERE tbSSinif8.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf9" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif9 ON tbStokSinifi.sSinifKodu9 = tbSSinif9.sSinifKodu " & _
                                                           "WHERE tbSSinif9.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf10" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif10 ON tbStokSinifi.sSinifKodu10 = tbSSinif10.sSinifKodu " & _
                                                           "WHERE tbSSinif10.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf11" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif11 ON tbStokSinifi.sSinifKodu11 = tbSSinif11.sSinifKodu " & _
                                                           "WHERE tbSSinif11.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf12" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif12 ON tbStokSinifi.sSinifKodu12 = tbSSinif12.sSinifKodu " & _
                                                           "WHERE tbSSinif12.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf13" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif13 ON tbStokSinifi.sSinifKodu13 = tbSSinif13.sSinifKodu " & _
                                                           "WHERE tbSSinif13.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf14" Then
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif14 ON tbStokSinifi.sSinifKodu14 = tbSSinif14.sSinifKodu " & _
                                                           "WHERE tbSSinif14.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"
            ElseIf konum = "Sınıf15" Then
                ' "Sınıf15" is the last recognised value. Any konum outside "Kod", "Ad", "Barkod",
                ' "Gelişmiş" and "Sınıf1" to "Sınıf15" adds no text condition at all, even when
                ' ara is non-blank.
                sql_stok = sql_stok + "AND tbStok.nStokID IN (SELECT     tbStokSinifi.nStokID " & _
                                                           "FROM         tbStokSinifi INNER JOIN tbSSinif15 ON tbStokSinifi.sSinifKodu15 = tbSSinif15.sSinifKodu " & _
                                                           "WHERE tbSSinif15.sAciklama " & sorgu_kriter_string(ara, ara_kriter) & " )"

            End If
        End If

        ' When KeyCode.sStokSinirla is set, only items whose code starts with that prefix are
        ' listed. Single quotes in the prefix are doubled so the prefix stays inside the SQL
        ' literal. For example, a prefix of AB yields "tbStok.sKodu like 'AB%'", and O'K yields
        ' 'O''K%'.
        If Not KeyCode.sStokSinirla = "" Then
            sql_stok = sql_stok & " AND (tbStok.sKodu like '" & Replace(KeyCode.sStokSinirla, "'", "''") & "%') "

        End If

        ' When sil is set, the list keeps only items that have no row in any of the seven tables
        ' below. The first four are keyed by nStokID and the last three by STOKNO. Each NOT IN is
        ' ANDed, so a single reference anywhere drops the item.
        If sil Then
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     nStokID FROM          tbStokFisiDetayi))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     nStokID FROM          tbSiparis))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     nStokID FROM          tbStokIade))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     nStokID FROM          tbRakipFirmaFiyati))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     STOKNO FROM          TBLURERECETE))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     STOKNO FROM          TBLUREURETIM))"
            sql_stok = sql_stok + " AND (tbStok.nStokID NOT IN (SELECT     STOKNO FROM          TBLUREPLAN))"

        End If

        ' count is a field shared with the rest of the class and is spliced directly after SELECT.
        ' A positive KeyCode.nKayitSinir of 500 gives " TOP 500 ". If neither this branch nor the
        ' next one runs, count keeps whatever value it already had before this call.
        If KeyCode.nKayitSinir > 0 Then
            count = " TOP " & KeyCode.nKayitSinir & " "
        End If

        ' With islemstatus set and an empty search, the limit is forced to 1000 and overrides
        ' nKayitSinir. For example, nKayitSinir = 500 with ara = "" still yields " TOP 1000 ". The
        ' test is evaluated after the previous one so that it wins.
        If islemstatus And ara = "" Then
            count = " TOP 1000 "
        End If

        ' A new connection, command and adapter are created on each call, so nothing here carries
        ' state between searches except the count field.
        baglanti = New OleDbConnection()
        komut = New OleDbCommand()
        adapter = New OleDbDataAdapter()

        ' connection is the class-level connection string. The connection is attached to the
        ' command only after the command text has been chosen.
        baglanti.ConnectionString = connection
        ' A CommandTimeout of 0 lets the command run without a time limit. The full-list query
        ' below joins sixteen class tables and runs many correlated subqueries per row.
        komut.CommandTimeout = 0
        ' The adapter's Fill runs this command, so every CommandText assignment below directly
        ' changes what gets filled.
        adapter.SelectCommand = komut

        ' The islemstatus branches return a lighter row: item columns, main barcode, stock on
        ' hand, the configured price columns, VAT rate and colour name. They have no class
        ' descriptions and no ORDER BY, so row order is up to the server.
        If islemstatus Then
            ' With a warehouse in sDepo, Mevcut sums only movement rows for that warehouse.
            ' Otherwise the next branch sums movements across all warehouses.
            If Not Trim(sDepo) = "" Then
                ' The READ UNCOMMITTED prefix makes the read ignore other transactions' locks, so
                ' figures may include uncommitted changes. Mevcut is the sum of lGirisMiktar1
                ' minus lCikisMiktar1; for example, rows (10,0) and (0,3) give 7, and no rows give
                ' 0. Each FIYATx column is the lfiyat stored for the price type named in KeyCode,
                ' or 0 when none exists. Each such subquery must find at most one row per item and
                ' price type, or SQL Server raises an error. The LEFT OUTER JOIN keeps items that
                ' have no nKisim = 0 barcode, leaving sBarkod null.
                komut.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT " & count & _
                                   " tbStok.*, tbStokBarkodu.sBarkod AS sBarkod, " & _
                                   "(SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID and tbStokFisiDetayi.sDepo ='" & sDepo & "') AS Mevcut, " & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat1 & "'), 0) AS FIYAT1, " & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat2 & "'), 0) AS FIYAT2, " & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat3 & "'), 0) AS FIYAT3, " & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatM & "'), 0) AS FIYATM," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat4 & "'), 0) AS FIYAT4, " & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat5 & "'), 0) AS FIYAT5," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat6 & "'), 0) AS FIYAT6," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat7 & "'), 0) AS FIYAT7," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat8 & "'), 0) AS FIYAT8," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat9 & "'), 0) AS FIYAT9," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat10 & "'), 0) AS FIYAT10," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatA & "'), 0) AS FIYATA," & _
                                               "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sAktifFiyatTipi & "'), 0) AS lFiyat, " & _
                                               "(SELECT nKdvOrani FROM tbKdv WHERE sKdvTipi = tbStok.sKdvTipi) AS nKdvOrani, " & _
                                               "(SELECT sRenkAdi FROM tbRenk WHERE sRenk = tbStok.sRenk) AS sRenkAdi FROM tbStok " & _
                                               "LEFT OUTER JOIN tbStokBarkodu ON tbStok.nStokID = tbStokBarkodu.nStokID AND tbStokBarkodu.nKisim = 0 " & sql_stok & " ")
            Else

                ' This is the same column list as the warehouse version, except that Mevcut is not
                ' filtered by sDepo and so totals every warehouse. lFiyat holds the price for
                ' KeyCode.sAktifFiyatTipi.
                komut.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT " & count & _
                                      " tbStok.*, tbStokBarkodu.sBarkod AS sBarkod, " & _
                                      "(SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID) AS Mevcut, " & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat1 & "'), 0) AS FIYAT1, " & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat2 & "'), 0) AS FIYAT2, " & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat3 & "'), 0) AS FIYAT3, " & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatM & "'), 0) AS FIYATM," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat4 & "'), 0) AS FIYAT4," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat5 & "'), 0) AS FIYAT5," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat6 & "'), 0) AS FIYAT6," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat7 & "'), 0) AS FIYAT7," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat8 & "'), 0) AS FIYAT8, " & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat9 & "'), 0) AS FIYAT9," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat10 & "'), 0) AS FIYAT10," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatA & "'), 0) AS FIYATA," & _
                                                  "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sAktifFiyatTipi & "'), 0) AS lFiyat, " & _
                                                  "(SELECT nKdvOrani FROM tbKdv WHERE sKdvTipi = tbStok.sKdvTipi) AS nKdvOrani, " & _
                                                  "(SELECT sRenkAdi FROM tbRenk WHERE sRenk = tbStok.sRenk) AS sRenkAdi FROM tbStok " & _
                                                  "LEFT OUTER JOIN tbStokBarkodu ON tbStok.nStokID = tbStokBarkodu.nStokID AND tbStokBarkodu.nKisim = 0 " & sql_stok & " ")

            End If
        Else

            ' The full-list query adds unit conversion, class descriptions, extra notes and a
            ' changed-today flag, and sorts by code. nBirimCarpan is the tbStokBirimCevrimi ratio
            ' for the item's sBirimCinsi2. It is 1 when no row exists and 0 when the row exists
            ' but lOran is null. lMevcut2 divides Mevcut by that same ratio and casts the result
            ' to MONEY; for example, Mevcut 24 with lOran 12 gives 2, and with no conversion row
            ' it equals Mevcut. lBirimCarpan falls back to 1 in both cases. The INNER JOINs drop
            ' any item with no tbStokSinifi row, or with a class code that has no match in its
            ' tbSSinifN table. ISTIHBARAT joins ten description parts with spaces. Under SQL
            ' Server's default null concatenation, one null part makes the whole sum null, which
            ' ISNULL then turns into ''. bFiyatDegisti is 1 when the item has a price row dated
            ' today for sFiyat1, sFiyat2 or sFiyat3, and 0 otherwise. Today is turned into text by
            ' VB's current-culture conversion.
            komut.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT " & count & " tbStok.*," & _
                "ISNULL((SELECT     ISNULL(lOran, 0) " & _
                                                "FROM         tbStokBirimCevrimi " & _
                                                "WHERE     nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS nBirimCarpan," & _
                                                "CAST((SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID) / ISNULL((SELECT     ISNULL(lOran, 0) " & _
                                                "FROM         tbStokBirimCevrimi " & _
                                                "WHERE     nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS MONEY) as lMevcut2, " & _
                "tbStokBarkodu.sBarkod, " & _
                "tbSSinif1.sAciklama AS Sinif1, " & _
                "tbSSinif2.sAciklama AS Sinif2, " & _
                "tbSSinif3.sAciklama AS Sinif3, " & _
                "tbSSinif4.sAciklama AS Sinif4, " & _
                "tbSSinif5.sAciklama AS Sinif5, " & _
                "tbSSinif6.sAciklama AS Sinif6, " & _
                "tbSSinif7.sAciklama AS Sinif7, " & _
                "tbSSinif8.sAciklama AS Sinif8, " & _
                "tbSSinif9.sAciklama AS Sinif9, " & _
                "tbSSinif10.sAciklama AS Sinif10, " & _
                "tbSSinif11.sAciklama AS Sinif11, " & _
                "tbSSinif12.sAciklama AS Sinif12, " & _
                "tbSSinif13.sAciklama AS Sinif13, " & _
                "tbSSinif14.sAciklama AS Sinif14, " & _
                "tbSSinif15.sAciklama AS Sinif15, " & _
                "ISNULL(tbStokAciklama.sAciklama1 + ' ' + tbStokAciklama.sAciklama2 + ' ' + tbStokAciklama.sAciklama3 + ' ' + tbStokAciklama.sAciklama4 + ' ' + tbStokAciklama.sAciklama5 + ' ' + tbStokAciklama.sAciklama6 + ' ' + tbStokAciklama.sAciklama7 + ' ' + tbStokAciklama.sAciklama8 + ' ' + tbStokAciklama.sAciklama9 + ' ' + tbStokAciklama.sAciklama10, '') AS ISTIHBARAT," & _
                                "(SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID) AS Mevcut," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat1 & "'),0) AS FIYAT1, " & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat2 & "'),0) AS FIYAT2," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat3 & "'),0) AS FIYAT3," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatM & "'),0) AS FIYATM," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat4 & "'), 0) AS FIYAT4," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat5 & "'), 0) AS FIYAT5," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat6 & "'), 0) AS FIYAT6," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat7 & "'), 0) AS FIYAT7," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat8 & "'), 0) AS FIYAT8," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat9 & "'), 0) AS FIYAT9," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat10 & "'), 0) AS FIYAT10," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatA & "'),0) AS FIYATA," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sAktifFiyatTipi & "'),0) AS lFiyat," & _
                                "(SELECT     nKdvOrani " & _
                                "FROM         tbKdv Where sKdvTipi = tbStok.sKdvTipi) as nKdvOrani," & _
                                "ISNULL((SELECT ISNULL(lOran , 1) FROM tbStokBirimCevrimi WHERE nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS lBirimCarpan," & _
                                "(SELECT     sRenkAdi FROM          tbRenk WHERE      sRenk = tbStok.sRenk) AS sRenkAdi," & _
                                "(SELECT     COUNT(DISTINCT nStokID) AS nKayit FROM         tbStokFiyati WHERE     (dteFiyatTespitTarihi = '" & Today & "') AND (sFiyatTipi IN ('" & KeyCode.sFiyat1 & "', '" & KeyCode.sFiyat2 & "', '" & KeyCode.sFiyat3 & "')) and nStokID = tbStok.nStokID) bFiyatDegisti  " & _
                                "FROM tbStok " & _
                                "LEFT OUTER JOIN tbStokBarkodu ON tbStok.nStokID = tbStokBarkodu.nStokID and tbStokBarkodu.nKisim =0 " & _
                                "INNER JOIN tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID " & _
                                "INNER JOIN tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu " & _
                                "INNER JOIN tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu " & _
                                "INNER JOIN tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu " & _
                                "INNER JOIN tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu " & _
                                "INNER JOIN tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu " & _
                                "INNER JOIN tbSSinif6 ON tbStokSinifi.sSinifKodu6 = tbSSinif6.sSinifKodu " & _
                                "INNER JOIN tbSSinif7 ON tbStokSinifi.sSinifKodu7 = tbSSinif7.sSinifKodu " & _
                                "INNER JOIN tbSSinif8 ON tbStokSinifi.sSinifKodu8 = tbSSinif8.sSinifKodu " & _
                                "INNER JOIN tbSSinif9 ON tbStokSinifi.sSinifKodu9 = tbSSinif9.sSinifKodu " & _
                                "INNER JOIN tbSSinif10 ON tbStokSinifi.sSinifKodu10 = tbSSinif10.sSinifKodu " & _
                                "INNER JOIN tbSSinif11 ON tbStokSinifi.sSinifKodu11 = tbSSinif11.sSinifKodu " & _
                                "INNER JOIN tbSSinif12 ON tbStokSinifi.sSinifKodu12 = tbSSinif12.sSinifKodu " & _
                                "INNER JOIN tbSSinif13 ON tbStokSinifi.sSinifKodu13 = tbSSinif13.sSinifKodu " & _
                                "INNER JOIN tbSSinif14 ON tbStokSinifi.sSinifKodu14 = tbSSinif14.sSinifKodu " & _
                                "INNER JOIN tbSSinif15 ON tbStokSinifi.sSinifKodu15 = tbSSinif15.sSinifKodu " & _
                                "LEFT OUTER JOIN tbStokAciklama ON tbStok.nStokID = tbStokAciklama.nStokID " & _
                                sql_stok & " ORDER BY tbStok.sKodu")
        End If

        ' When market is set, this replaces whatever CommandText was chosen above with the same
        ' full-list query as the non-islemstatus branch. That query is used even when islemstatus
        ' is true, though count may still hold the TOP 1000 chosen earlier.
        If market Then
            komut.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT " & count & " tbStok.*," & _
                "ISNULL((SELECT     ISNULL(lOran, 0) " & _
                                                "FROM         tbStokBirimCevrimi " & _
                                                "WHERE     nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS nBirimCarpan," & _
                                                "CAST((SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID) / ISNULL((SELECT     ISNULL(lOran, 0) " & _
                                                "FROM         tbStokBirimCevrimi " & _
                                                "WHERE     nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS MONEY) as lMevcut2, " & _
                "tbStokBarkodu.sBarkod, " & _
                "tbSSinif1.sAciklama AS Sinif1, " & _
                "tbSSinif2.sAciklama AS Sinif2, " & _
                "tbSSinif3.sAciklama AS Sinif3, " & _
                "tbSSinif4.sAciklama AS Sinif4, " & _
                "tbSSinif5.sAciklama AS Sinif5, " & _
                "tbSSinif6.sAciklama AS Sinif6, " & _
                "tbSSinif7.sAciklama AS Sinif7, " & _
                "tbSSinif8.sAciklama AS Sinif8, " & _
                "tbSSinif9.sAciklama AS Sinif9, " & _
                "tbSSinif10.sAciklama AS Sinif10, " & _
                "tbSSinif11.sAciklama AS Sinif11, " & _
                "tbSSinif12.sAciklama AS Sinif12, " & _
                "tbSSinif13.sAciklama AS Sinif13, " & _
                "tbSSinif14.sAciklama AS Sinif14, " & _
                "tbSSinif15.sAciklama AS Sinif15, " & _
                "ISNULL(tbStokAciklama.sAciklama1 + ' ' + tbStokAciklama.sAciklama2 + ' ' + tbStokAciklama.sAciklama3 + ' ' + tbStokAciklama.sAciklama4 + ' ' + tbStokAciklama.sAciklama5 + ' ' + tbStokAciklama.sAciklama6 + ' ' + tbStokAciklama.sAciklama7 + ' ' + tbStokAciklama.sAciklama8 + ' ' + tbStokAciklama.sAciklama9 + ' ' + tbStokAciklama.sAciklama10, '') AS ISTIHBARAT," & _
                                "(SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE tbStok.nStokID = tbStokFisiDetayi.nStokID) AS Mevcut," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat1 & "'),0) AS FIYAT1, " & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat2 & "'),0) AS FIYAT2," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat3 & "'),0) AS FIYAT3," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatM & "'),0) AS FIYATM," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat4 & "'), 0) AS FIYAT4," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat5 & "'), 0) AS FIYAT5," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat6 & "'), 0) AS FIYAT6," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat7 & "'), 0) AS FIYAT7," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat8 & "'), 0) AS FIYAT8," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat9 & "'), 0) AS FIYAT9," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat10 & "'), 0) AS FIYAT10," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyatA & "'),0) AS FIYATA," & _
                                "ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = tbStok.NstokId AND sFiyatTipi = '" & KeyCode.sAktifFiyatTipi & "'),0) AS lFiyat," & _
                                "(SELECT     nKdvOrani " & _
                                "FROM         tbKdv Where sKdvTipi = tbStok.sKdvTipi) as nKdvOrani," & _
                                "ISNULL((SELECT ISNULL(lOran , 1) FROM tbStokBirimCevrimi WHERE nStokID = tbStok.nStokID AND sBirimCinsi = tbStok.sBirimCinsi2), 1) AS lBirimCarpan," & _
                                "(SELECT     sRenkAdi FROM          tbRenk WHERE      sRenk = tbStok.sRenk) AS sRenkAdi," & _
                                "(SELECT     COUNT(DISTINCT nStokID) AS nKayit FROM         tbStokFiyati WHERE     (dteFiyatTespitTarihi = '" & Today & "') AND (sFiyatTipi IN ('" & KeyCode.sFiyat1 & "', '" & KeyCode.sFiyat2 & "', '" & KeyCode.sFiyat3 & "')) and nStokID = tbStok.nStokID) bFiyatDegisti  " & _
                                "FROM tbStok " & _
                                "LEFT OUTER JOIN tbStokBarkodu ON tbStok.nStokID = tbStokBarkodu.nStokID and tbStokBarkodu.nKisim =0 " & _
                                "INNER JOIN tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID " & _
                                "INNER JOIN tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu " & _
                                "INNER JOIN tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu " & _
                                "INNER JOIN tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu " & _
                                "INNER JOIN tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu " & _
                                "INNER JOIN tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu " & _
                                "INNER JOIN tbSSinif6 ON tbStokSinifi.sSinifKodu6 = tbSSinif6.sSinifKodu " & _
                                "INNER JOIN tbSSinif7 ON tbStokSinifi.sSinifKodu7 = tbSSinif7.sSinifKodu " & _
                                "INNER JOIN tbSSinif8 ON tbStokSinifi.sSinifKodu8 = tbSSinif8.sSinifKodu " & _
                                "INNER JOIN tbSSinif9 ON tbStokSinifi.sSinifKodu9 = tbSSinif9.sSinifKodu " & _
                                "INNER JOIN tbSSinif10 ON tbStokSinifi.sSinifKodu10 = tbSSinif10.sSinifKodu " & _
                                "INNER JOIN tbSSinif11 ON tbStokSinifi.sSinifKodu11 = tbSSinif11.sSinifKodu " & _
                                "INNER JOIN tbSSinif12 ON tbStokSinifi.sSinifKodu12 = tbSSinif12.sSinifKodu " & _
                                "INNER JOIN tbSSinif13 ON tbStokSinifi.sSinifKodu13 = tbSSinif13.sSinifKodu " & _
                                "INNER JOIN tbSSinif14 ON tbStokSinifi.sSinifKodu14 = tbSSinif14.sSinifKodu " & _
                                "INNER JOIN tbSSinif15 ON tbStokSinifi.sSinifKodu15 = tbSSinif15.sSinifKodu " & _
                                "LEFT OUTER JOIN tbStokAciklama ON tbStok.nStokID = tbStokAciklama.nStokID " & _
                                sql_stok & " ORDER BY tbStok.sKodu")
        End If
        ' The connection is attached only after the final CommandText is settled, so every branch
        ' runs on the same connection string.
        komut.Connection = baglanti
        ' The connection is opened explicitly so that the Close below pairs with this call. Fill
        ' would otherwise open and close it by itself.
        baglanti.Open()

        ds = New DataSet()
        ' Fill runs the query and loads all result rows into a table named "Table1" inside the new
        ' DataSet. It creates the columns from whichever SELECT was chosen, so the column set
        ' differs between the islemstatus and full-list queries.
        sonuc_sayisi = adapter.Fill(ds, "Table1")

        ' Closing right after Fill is enough because the DataSet holds its own copy of the rows
        ' and needs no open connection.
        baglanti.Close()

        ' The caller receives the filled DataSet, possibly with zero rows in "Table1" when no item
        ' passes the filters.
        Return ds

    End Function
End Class
