Imports System.Data.OleDb
Imports DevExpress.XtraGrid.Views
Partial Public Class frm_stok
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Label1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents sKavala As DevExpress.XtraGrid.Columns.GridColumn

#Region "public alanlar"

    Public status As Boolean
    Public connection, firmano, donemno, stokno, kullanici, stokkodu, malincinsi, barkod, muadilbarkod, depo As Object
    Public kod1, kod2, kod3, kod4, kod5, kod6, kod7, kod8, kod9, kod10, kayitno, aktif, gelismis, secenek As Object
    Public alternatif, sKdvTipi As String
    Public qkayitno, qstokkodu, qmalincinsi, qbarkod, qmuadilbarkod, qkod1, qkod2, qkod3, qkod4 As Object
    Public qkod5, qkod6, qkod7, qkod8, qkod9, qkod10, qdepo, qgelismis As Object
    Public qalternatif As String

#End Region
#Region "private alanlar"

    Private dr As DataRow
    Private count As Object
    Public bFatura As Boolean
    Public okut As Boolean
    Public sFiyatTipi As String
#End Region
#Region "Stok Zeka"
    ''' <summary>
    ''' Builds one SQL SELECT from the form's public filter fields, runs it on a new OLE DB
    ''' connection opened and closed inside this call, and returns a DataSet whose single table
    ''' "Table1" holds one row per stock with computed Mevcut and PESIN columns. With bAlternatif
    ''' True only sAlternatif is used; otherwise every non-empty field adds one AND clause. The
    ''' Object fields are compared late-bound, so an unset (Nothing) field compares equal to "" and
    ''' adds no clause.
    ''' </summary>
    Public Function stokAlternatif(Optional ByVal bAlternatif As Boolean = False, Optional ByVal sAlternatif As String = "") As DataSet
        Dim where, having, where_dep, where_alisveris As String
        where = ""
        having = ""
        count = ""
        where_dep = ""
        where_alisveris = ""
        ' This exact base text, plus the active-stock clause, is what the TOP check further down
        ' compares against, so changing its spacing or wording silently disables the row limit.
        where = "WHERE (stok.skodu is not null ) "

        'stok envanterinden alternatif geliyorsa kriterler silinsin.
        If bAlternatif = True Then
            ' In alternative mode the other filters, aktif, depo and secenek are all ignored. With
            ' an empty sAlternatif the WHERE stays at the base clause, which never equals the TOP
            ' check string, so every stock is returned with no limit.
            If sAlternatif <> "" Then
                where += " AND (stok.nStokID IN (Select nStokID from tbStokAlternatif where sModel " & sorgu_kriter_string(sAlternatif, qalternatif) & ")"
                where += " OR stok.sModel IN (SELECT tbStokAlternatif.sModel FROM tbStokAlternatif INNER JOIN tbStok ON tbStokAlternatif.nStokID = tbStok.nStokID WHERE (tbStok.sModel  " & sorgu_kriter_string(sAlternatif, qalternatif) & ")))"
            End If
        Else

            If stokkodu <> "" Then
                where += " AND (stok.skodu " & sorgu_kriter_string(stokkodu, qstokkodu) & ")"
            End If
            If malincinsi <> "" Then
                where += " AND (stok.saciklama " & sorgu_kriter_string(malincinsi, qmalincinsi) & ") "
            End If

            ' Barcodes live in tbStokBarkodu, so the match goes through a subquery on nStokID;
            ' okut records whether a barcode filter was applied on this call.
            If barkod <> "" Then
                where += " AND stok.nStokID IN (Select nStokID from tbStokBarkodu where sBarkod " & sorgu_kriter_string(barkod, qbarkod) & ")"
                okut = True
            Else
                okut = False
            End If
            If alternatif <> "" Then
                where += " AND (stok.nStokID IN (Select nStokID from tbStokAlternatif where sModel " & sorgu_kriter_string(alternatif, qalternatif) & ")"
                where += " OR stok.sModel IN (SELECT tbStokAlternatif.sModel FROM tbStokAlternatif INNER JOIN tbStok ON tbStokAlternatif.nStokID = tbStok.nStokID WHERE (tbStok.sModel  " & sorgu_kriter_string(alternatif, qalternatif) & ")))"
            End If
            ' Colour and size are plain columns on tbStok, so kod9 and kod10 need no join.
            If kod9 <> "" Then where += " AND (stok.srenk " & sorgu_kriter_string(kod9, qkod9) & " )"
            If kod10 <> "" Then where += " AND (stok.sbeden " & sorgu_kriter_string(kod10, qkod10) & ")"

            ' Each class filter kod1 to kod5 uses the same subquery joining all five class tables
            ' with INNER JOIN. A stock therefore matches only if all five of its class codes
            ' resolve, even when only one description is filtered; for example, kod3 filters on
            ' tbSSinif3.sAciklama but still needs rows in tbSSinif1 to tbSSinif5.
            If kod1 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu" & _
                        " WHERE tbSSinif1.sAciklama " & sorgu_kriter_string(kod1, qkod1) & " )"
            End If

            If kod2 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu" & _
                        " WHERE tbSSinif2.sAciklama " & sorgu_kriter_string(kod2, qkod2) & " )"

            End If
            If kod3 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu" & _
                        " WHERE tbSSinif3.sAciklama " & sorgu_kriter_string(kod3, qkod3) & " )"
            End If
            If kod4 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu" & _
                        " WHERE tbSSinif4.sAciklama " & sorgu_kriter_string(kod4, qkod4) & " )"
            End If
            If kod5 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu" & _
                        " WHERE tbSSinif5.sAciklama " & sorgu_kriter_string(kod5, qkod5) & " )"
            End If

            ' kod6 to kod8 join the first five class tables plus their own table, so a matching
            ' stock also needs valid codes in classes one to five.
            If kod6 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu INNER JOIN" & _
                        " tbSSinif6 ON tbStokSinifi.sSinifKodu6 = tbSSinif6.sSinifKodu" & _
                        " WHERE tbSSinif6.sAciklama " & sorgu_kriter_string(kod6, qkod6) & " )"
            End If
            If kod7 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu INNER JOIN" & _
                        " tbSSinif7 ON tbStokSinifi.sSinifKodu7 = tbSSinif7.sSinifKodu" & _
                        " WHERE tbSSinif7.sAciklama " & sorgu_kriter_string(kod7, qkod7) & " )"
            End If
            If kod8 <> "" Then
                where += " AND Stok.nStokID IN ( SELECT     tbStok.nStokID" & _
                        " FROM         tbStok INNER JOIN " & _
                        " tbStokSinifi ON tbStok.nStokID = tbStokSinifi.nStokID INNER JOIN" & _
                        " tbSSinif1 ON tbStokSinifi.sSinifKodu1 = tbSSinif1.sSinifKodu INNER JOIN" & _
                        " tbSSinif2 ON tbStokSinifi.sSinifKodu2 = tbSSinif2.sSinifKodu INNER JOIN " & _
                        " tbSSinif3 ON tbStokSinifi.sSinifKodu3 = tbSSinif3.sSinifKodu INNER JOIN" & _
                        " tbSSinif4 ON tbStokSinifi.sSinifKodu4 = tbSSinif4.sSinifKodu INNER JOIN" & _
                        " tbSSinif5 ON tbStokSinifi.sSinifKodu5 = tbSSinif5.sSinifKodu INNER JOIN" & _
                        " tbSSinif8 ON tbStokSinifi.sSinifKodu8 = tbSSinif8.sSinifKodu" & _
                        " WHERE tbSSinif8.sAciklama " & sorgu_kriter_string(kod8, qkod8) & " )"
            End If

            ' kayitno filters on the numeric nStokID, using whatever comparison qkayitno selects.
            If kayitno <> "" Then
                where += " AND (stok.nStokID " & sorgu_kriter_string(kayitno, qkayitno) & ")"
            End If
            ' The single gelismis value is tested with the same mode against code, description,
            ' sOzelNot, sKisaAdi, any barcode, colour and size; a match in any one of them keeps
            ' the stock.
            If gelismis <> "" Then
                where += " AND ((stok.skodu " & sorgu_kriter_string(gelismis, qgelismis) & ") OR  (stok.saciklama " & sorgu_kriter_string(gelismis, qgelismis) _
                  & ") OR  (stok.sOzelNot " & sorgu_kriter_string(gelismis, qgelismis) _
                  & ")OR  (stok.sKisaAdi " & sorgu_kriter_string(gelismis, qgelismis) _
                  & ") OR stok.nStokID IN (Select nStokID from tbStokBarkodu where sBarkod " & sorgu_kriter_string(gelismis, qgelismis) _
                  & ")  OR (stok.srenk " & sorgu_kriter_string(gelismis, qgelismis) & ") OR (stok.sbeden " & sorgu_kriter_string(gelismis, qgelismis) & ")) "

            End If
            ' muadilbarkod is compared against the sKisaAdi column, not the barcode table.
            If muadilbarkod <> "" Then
                where += " AND (stok.sKisaAdi " & sorgu_kriter_string(muadilbarkod, qmuadilbarkod) & ")"
            End If
            ' Stock type 5 is treated as passive. aktif = 0 lists only type 5 and any other value
            ' excludes it; an unset aktif compares equal to 0 under late binding.
            If (aktif = 0) Then
                where += " AND (stok.nStokTipi =5) " 'pasif
            Else
                where += " AND (stok.nStokTipi <> 5) " 'aktif
            End If
            ' Global code-prefix restriction: single quotes are doubled so the value stays inside
            ' the literal; for example, "AB" becomes sKodu like 'AB%'.
            If KeyCode.sStokSinirla <> "" Then
                where += " AND (stok.sKodu like '" & Replace(KeyCode.sStokSinirla, "'", "''") & "%') "
            End If
            If sKdvTipi <> "" Then
                where += " AND (stok.sKdvTipi like '" & Replace(sKdvTipi, "'", "''") & "%') "
            End If

            ' The depot filter goes only into where_dep, which narrows the Mevcut stock sum, not
            ' which stocks are listed.
            If depo <> "" Then where_dep += " AND (tbStokFisiDetayi.sDepo " & sorgu_kriter_string(depo, qdepo) & ")"

            ' Invoice mode overwrites the public depo and qdepo fields, so they persist for later
            ' calls. It assigns where_dep with = rather than +=, which drops any user depot filter
            ' in favour of KeyCode.sDepo with the "Başlar" mode.
            If bFatura = True Then
                depo = KeyCode.sDepo : qdepo = "Başlar"
                where_dep = " AND (tbStokFisiDetayi.sDepo " & sorgu_kriter_string(depo, qdepo) & ")"
                where_alisveris += " AND (tbAlisVeris.sMagaza " & sorgu_kriter_string(depo, qdepo) & ")"


            End If
            ' Mevcut is an alias computed in the inner SELECT, so this condition is written as a
            ' WHERE on the outer derived table T. "[Tümü]" and any unrecognised value leave it
            ' empty, and all stock levels are shown.
            If secenek <> "" Then
                If secenek = "[Tümü]" Then

                ElseIf secenek = "Artılar" Then
                    having = " WHERE Mevcut > 0 "
                ElseIf secenek = "Eksiler" Then
                    having = " WHERE Mevcut < 0 "
                ElseIf secenek = "Bitenler" Then
                    having = " WHERE Mevcut = 0 "
                End If
            End If

        End If
        ' The row limit applies only when no filter beyond the default active-stock clause was
        ' added. For example, with only aktif = 1 set, the string matches and the result is TOP
        ' nKayitSinir, or TOP 1000 when that is 0 or less. Any added clause, including
        ' sStokSinirla or sKdvTipi, returns all matching rows.
        If where = "WHERE (stok.skodu is not null )  AND (stok.nStokTipi <> 5) " Then
            If KeyCode.nKayitSinir > 0 Then
                count = " TOP " & KeyCode.nKayitSinir & " "
            Else
                count = " TOP 1000 "
            End If
        End If


        Dim baglanti As OleDbConnection
        Dim cmd As OleDbCommand
        Dim da As OleDbDataAdapter
        baglanti = New OleDb.OleDbConnection
        cmd = New OleDbCommand()
        da = New OleDbDataAdapter
        ' A timeout of 0 makes the command wait with no limit, so large unfiltered lists are not
        ' cut off.
        cmd.CommandTimeout = 0
        baglanti.ConnectionString = connection
        da.SelectCommand = cmd
        ' DATEFORMAT DMY and READ UNCOMMITTED are sent in the same batch, so the read does not
        ' wait on locks. Mevcut sums quantity-in minus quantity-out over slip details, giving 0
        ' when there are none. PESIN is the price for price type KeyCode.sFiyat1, also 0 when
        ' missing. The inner query is wrapped as T so having can filter on Mevcut, and the rows
        ' are ordered by sKodu.
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT " & count & " * FROM (SELECT     nStokID, sKodu, sAciklama, ISNULL(sModel, '') AS sModel, ISNULL(sRenk, '') AS sRenk, ISNULL(sBeden, '') AS sBeden, ISNULL(sKavala, '') AS sKavala,(SELECT isnull(SUM(tbStokFisiDetayi.lGirisMiktar1 - tbStokFisiDetayi.lCikisMiktar1) , 0) FROM tbStokFisiDetayi WHERE Stok.nStokID = tbStokFisiDetayi.nStokID " & where_dep & ") AS Mevcut,ISNULL((SELECT isnull(lfiyat , 0) FROM tbstokfiyati WHERE nStokId = stok.NstokId AND sFiyatTipi = '" & KeyCode.sFiyat1 & "'),0) AS PESIN" & " FROM         tbStok stok " & where & ") AS T " & having & " ORDER BY sKodu")
        cmd.Connection = baglanti
        baglanti.Open()
        Dim final As DataSet
        final = New DataSet
        ' Fill leaves the connection in the state it found it, so the explicit Open above requires
        ' the Close that follows.
        Dim kayitSayisi As Integer = da.Fill(final, "Table1")


        baglanti.Close()

        Return final
    End Function
    ''' <summary>
    ''' Replaces "*!F" first and then "!D". For example, firmano 12 and donemno 3 produce "F012" and
    ''' "D0003" in the query text.
    ''' </summary>
    Private Function sorgu_query(ByVal query As String) As String
        query = Replace(query, "*!F", "F0" & firmano.ToString)
        query = Replace(query, "!D", "D000" & donemno.ToString)
        Return query.ToString
    End Function

    ''' <summary>
    ''' Opens the inventory form for the focused stock. An empty grid does nothing, and the dialog
    ''' is shown only if yetki_kontrol allows this user on that form's Name, but the form is
    ''' disposed either way.
    ''' </summary>
    Private Sub analiz_envanter()

        If GridView1.RowCount > 0 Then
            dr = GridView1.GetDataRow(GridView1.FocusedRowHandle)
            Dim giris As New frm_stok_envanter
            giris.firmano = firmano : giris.donemno = donemno : giris.connection = connection
            giris.stokno = dr("nStokId") : giris.stokkodu = dr("sKodu") : giris.kullanici = kullanici
            If KeyCode.yetki_kontrol(kullanici, giris.Name, True, 0) Then giris.ShowDialog()
            giris.Close()
            giris.Dispose()
            giris = Nothing
        End If
    End Sub

    Private Sub analiz_hareket_transfer()
    End Sub

    ''' <summary>
    ''' Opens the stock movement form for the focused stock's code, with firm 0 and all entry types.
    ''' A local dr shadows the shared field, so the field keeps its previous row.
    ''' </summary>
    Private Sub analiz_stok_hareket()
        If GridView1.RowCount > 0 Then
            Dim dr As DataRow
            dr = GridView1.GetDataRow(GridView1.FocusedRowHandle)

            Dim baskasi As New frm_stok_hareketleri

            baskasi.firmano = firmano : baskasi.donemno = donemno : baskasi.connection = connection

            baskasi.musterino = dr("sKodu") : baskasi.nFirmaID = 0
            baskasi.sec_firma.Checked = False : baskasi.sec_giris.Text = "[Tümü]"


            ' Price, gross, VAT and discount columns are hidden and also removed from the
            ' customization form, so the user cannot add them back from the grid menu.
            baskasi.collGirisFiyat.Visible = False : baskasi.collGirisFiyat.OptionsColumn.ShowInCustomizationForm = False
            baskasi.collCikisFiyat.Visible = False : baskasi.collCikisFiyat.OptionsColumn.ShowInCustomizationForm = False
            baskasi.collBrutFiyat.Visible = False : baskasi.collBrutFiyat.OptionsColumn.ShowInCustomizationForm = False
            baskasi.collBrutTutar.Visible = False : baskasi.collBrutTutar.OptionsColumn.ShowInCustomizationForm = False
            baskasi.colnKdvOrani.Visible = False : baskasi.colnKdvOrani.OptionsColumn.ShowInCustomizationForm = False

            baskasi.collIskontoTutari.Visible = False : baskasi.collIskontoTutari.OptionsColumn.ShowInCustomizationForm = False
            baskasi.colnGirisCikis.Visible = False
            baskasi.MenuItem16.Enabled = False : baskasi.MenuItem17.Enabled = False : baskasi.MenuItem20.Enabled = False

            ' The stock description is prepended to the form's existing label text, on its own
            ' line.
            baskasi.Label1.Text = dr("sAciklama") & vbNewLine & baskasi.Label1.Text
            baskasi.kullanici = kullanici
            If KeyCode.yetki_kontrol(kullanici, baskasi.Name, True, 0) Then baskasi.ShowDialog()

            baskasi.Close() : baskasi.Dispose() : baskasi = Nothing

        End If
    End Sub

    Private Sub analiz_envanter_model()

    End Sub

    ''' <summary>
    ''' Only refreshes the shared dr field from the focused row; nothing else uses it here.
    ''' </summary>
    Private Sub analiz_hareket()
        dr = GridView1.GetDataRow(GridView1.FocusedRowHandle)
    End Sub

    Private Sub analiz_stok_KarlilikAkisTablosu()

    End Sub

    ''' <summary>
    ''' Opens a second frm_stok in normal filter mode with alternatif set to the focused stock code
    ''' and "Eşittir". Its Load then lists active stocks linked to that model through
    ''' tbStokAlternatif. Permission is checked against the fixed name "frm_Stok_Alternatif", not
    ''' the form's Name.
    ''' </summary>
    Private Sub analiz_stok_Alternatif()
        If GridView1.RowCount > 0 Then
            Dim dr As DataRow = GridView1.GetDataRow(GridView1.FocusedRowHandle)
            Dim baskasi As New frm_stok
            baskasi.firmano = firmano : baskasi.donemno = donemno : baskasi.connection = connection
            baskasi.kullanici = kullanici
            baskasi.aktif = 1
            baskasi.alternatif = dr("sKodu")
            baskasi.qalternatif = "Eşittir"
            baskasi.status = True
            If KeyCode.yetki_kontrol(kullanici, "frm_Stok_Alternatif", True, 0) Then baskasi.ShowDialog()

        End If
    End Sub
    Private Sub analiz_protokol()

    End Sub

    Private Sub analiz_RakipFiyatlar()

    End Sub

    Private Sub analiz_Iadeler()

    End Sub

    Private Sub analiz_EgitimTakvimi()

    End Sub

    Private Sub analiz_resim()

    End Sub
#End Region
    ''' <summary>
    ''' Opens the pricing form for the focused stock. After it closes, the grid is reloaded so PESIN
    ''' reflects any price change.
    ''' </summary>
    Private Sub stok_fiyat()
        If GridView1.RowCount > 0 Then
            dr = GridView1.GetDataRow(GridView1.FocusedRowHandle)
            Dim giris As New frm_stok_fiyatlandir
            Dim txt As Integer
            giris.firmano = firmano : giris.donemno = donemno : giris.connection = connection
            giris.nStokID = dr("nStokId") : giris.sModel = dr("sModel") : giris.sKodu = dr("sKodu")
            ' The query wraps sModel, sRenk, sBeden and sKavala in ISNULL(...,''), so these reads
            ' never see DBNull.
            giris.sRenk = dr("sRenk") : giris.sBeden = dr("sBeden") : giris.sKavala = dr("sKavala")
            giris.txt_musteriNo.Text = dr("sModel")
            giris.kullanici = kullanici
            If KeyCode.yetki_kontrol(kullanici, giris.Name, True, 0) Then giris.ShowDialog()
            giris.Close() : giris.Dispose() : giris = Nothing
            ' The focused row handle is a position, not a stock id; after the reload, focus
            ' returns to the same position, which holds the same stock only if the list order and
            ' count are unchanged.
            txt = GridView1.FocusedRowHandle
            dataload()
            GridView1.FocusedRowHandle = txt
            txt = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Loading runs the query at once, so callers must set connection, firmano, donemno and the
    ''' filter fields before showing the form.
    ''' </summary>
    Private Sub frm_stok_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        dataload()
    End Sub

    ''' <summary>
    ''' Calls stokAlternatif with its defaults, which is always normal filter mode, and binds the
    ''' single returned table directly. DataMember is cleared because the source is a DataTable, not
    ''' the DataSet.
    ''' </summary>
    Private Sub dataload()
        GridControl1.DataSource = stokAlternatif().Tables(0)
        GridControl1.DataMember = Nothing
    End Sub

    ''' <summary>
    ''' Delegates to frm_stok_liste_fiyat. Its result is appended right after a column name, so it
    ''' must yield an operator plus operand built from deger and the mode name in kriter.
    ''' </summary>
    Private Function sorgu_kriter_string(ByVal deger As String, ByVal kriter As String) As String
        Return frm_stok_liste_fiyat.sorgu_kriter_string(deger, kriter)
    End Function

    ''' <summary>
    ''' Context menu items 1 to 4 open inventory, movements, pricing and alternatives for the
    ''' focused row, and item 5 closes the form.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        analiz_envanter()
    End Sub
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        analiz_stok_hareket()
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        stok_fiyat()
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        analiz_stok_Alternatif()
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Me.Close()
    End Sub
End Class
