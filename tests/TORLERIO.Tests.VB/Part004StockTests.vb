Imports System.Windows.Forms
Imports BARKOD_DATABASE
Imports TORLERIO_POS

' 004 stock screens, opened as the main menu opens them, on rows the tests put in the stand-in
' database (stubs/SqlServer/start) under codes beginning with T004S. Needs xvfb-run -a.
Friend Module Part004Veri

    ''' <summary>
    ''' Every helper and every form in these tests is given this connection, so the tests write and
    ''' the screens read the same database.
    ''' </summary>
    Friend ReadOnly Baglanti As String = TORLERIO_POS.My.MySettings.Default.connection

    Friend Sub Calistir(ByVal sql As String, ByVal ParamArray d() As Object)
        ' Every call in these tests passes one value for each ? marker in the statement, in the
        ' order the markers appear.
        frm_stok_envanter.calistir(Baglanti, sql, d)
    End Sub

    Friend Function Tablo(ByVal sql As String, ByVal ParamArray d() As Object) As DataTable
        ' Same parameter rule as Calistir; callers read single values through Rows(0)(0).
        Return frm_stok_envanter.tablo(Baglanti, sql, d)
    End Function

    ''' <summary>
    ''' Child tables are emptied before tbStok because their rows are found through the subquery on
    ''' tbStok. Deleting by sKodu or sAciklama also removes cards saved with other codes, such as
    ''' the P and T codes, because their descriptions begin with T004S.
    ''' </summary>
    Friend Sub Temizle()
        For Each t As String In New String() {"tbStokBarkodu", "tbStokSinifi", "tbStokFiyati", "tbStokFisiDetayi", "tbStokEgitimTakvimi", "tbStokAlternatif"}
            Calistir("DELETE FROM " & t & " WHERE nStokID IN (SELECT nStokID FROM tbStok WHERE sKodu LIKE 'T004S%' OR sAciklama LIKE 'T004S%')")
        Next
        Calistir("DELETE FROM tbStok WHERE sKodu LIKE 'T004S%' OR sAciklama LIKE 'T004S%'")
        ' Delete-then-insert leaves one 'T4' row in each of tbSSinif1 to tbSSinif15, described
        ' "TEST SINIF n", so repeated runs add no duplicates and a search for "TEST SINIF 1" finds
        ' class 1.
        For i As Integer = 1 To 15
            Calistir("DELETE FROM tbSSinif" & i & " WHERE sSinifKodu LIKE 'T4%'")
            Calistir("INSERT INTO tbSSinif" & i & " (sSinifKodu, sAciklama) VALUES ('T4', 'TEST SINIF " & i & "')")
        Next
    End Sub

    ''' <summary>A stock item with its barcode, its classes (T4 in all 15) and price 1.</summary>
    Friend Function StokEkle(ByVal sKodu As String, ByVal sAciklama As String, ByVal sBarkod As String, ByVal lFiyat As Decimal, Optional ByVal nStokTipi As Integer = 0, Optional ByVal sRenk As String = "", Optional ByVal sModel As String = "") As Integer
        ' sKisaAdi repeats the description. The tests pass nStokTipi 5 for the items they expect
        ' the lists to treat as passive.
        Calistir("INSERT INTO tbStok (sKodu, sAciklama, sKisaAdi, nStokTipi, sRenk, sBeden, sKavala, sModel, sBirimCinsi1, sBirimCinsi2) VALUES (?, ?, ?, ?, ?, '', '', ?, 'AD', 'AD')", sKodu, sAciklama, sAciklama, nStokTipi, sRenk, sModel)
        ' The ID is read back by code, so each item a test adds needs a distinct sKodu, or Rows(0)
        ' may pick another row.
        Dim nStokID As Integer = Tablo("SELECT nStokID FROM tbStok WHERE sKodu = ?", sKodu).Rows(0)(0)
        ' nKisim 0 is the barcode row StokKartKisa_SavesANewStock reads back for a saved card.
        Calistir("INSERT INTO tbStokBarkodu (nStokID, sBarkod, nKisim, nFirmaID) VALUES (?, ?, 0, 0)", nStokID, sBarkod)
        ' Class code T4 in all 15 columns points at the T4 rows Temizle put in each tbSSinif
        ' table.
        Calistir("INSERT INTO tbStokSinifi (nStokID, sSinifKodu1, sSinifKodu2, sSinifKodu3, sSinifKodu4, sSinifKodu5, sSinifKodu6, sSinifKodu7, sSinifKodu8, sSinifKodu9, sSinifKodu10, sSinifKodu11, sSinifKodu12, sSinifKodu13, sSinifKodu14, sSinifKodu15) VALUES (?, 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4', 'T4')", nStokID)
        ' The price goes under KeyCode.sFiyat1. The lists show this value as FIYAT1 and PESIN; for
        ' example, 12.5 is read back as FIYAT1 for T004S-A1.
        Calistir("INSERT INTO tbStokFiyati (nStokID, sFiyatTipi, lFiyat, dteFiyatTespitTarihi, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, ?, ?, 'TEST', ?)", nStokID, KeyCode.sFiyat1, lFiyat, Today, Now)
        Return nStokID
    End Function

    ''' <summary>
    ''' Row indexes 0 to RowCount - 1 follow the view, so sorting or filtering in the grid changes
    ''' the order or the count of the result. A null cell gives "" because DBNull.ToString is empty.
    ''' </summary>
    Friend Function Satirlar(ByVal gorunum As DevExpress.XtraGrid.Views.Grid.GridView, ByVal alan As String) As List(Of String)
        Dim l As New List(Of String)
        For i As Integer = 0 To gorunum.RowCount - 1
            l.Add(gorunum.GetDataRow(i)(alan).ToString)
        Next
        Return l
    End Function

    ''' <summary>
    ''' Runs ac, which opens a dialog of type T modally; when the dialog shows, isle runs on it and
    ''' the dialog is closed. Returns whether the dialog showed.
    ''' </summary>
    Friend Function Diyalog(Of T As Form)(ByVal ac As Action, ByVal isle As Action(Of T), Optional ByVal haric As Form = Nothing) As Boolean
        ' ac does not return while the modal dialog is open. A WinForms Timer ticks on the UI
        ' thread through the dialog's own message loop, so it can find the dialog and act on it
        ' from inside that loop.
        Dim zamanlayici As New Timer With {.Interval = 50}
        Dim hata As Exception = Nothing
        Dim acildi As Boolean = False
        AddHandler zamanlayici.Tick, Sub()
                                         For Each f As Form In Application.OpenForms
                                             ' haric lets a caller skip the form that opens the
                                             ' dialog when it has the same type, as frm_stok does
                                             ' when it opens another frm_stok.
                                             If TypeOf f Is T AndAlso f IsNot haric AndAlso f.Visible Then
                                                 ' Stopped before isle runs so that a tick during
                                                 ' isle cannot handle the same dialog again.
                                                 zamanlayici.Stop()
                                                 acildi = True
                                                 Try
                                                     isle(CType(f, T))
                                                 Catch ex As Exception
                                                     ' An exception thrown inside the Tick handler would
                                                     ' surface in the modal loop, not in the test. It is
                                                     ' kept here and rethrown after ac returns, so a
                                                     ' failed assertion in isle fails the test.
                                                     hata = ex
                                                 End Try
                                                 ' Closing the dialog ends its modal loop and lets ac
                                                 ' return.
                                                 f.Close()
                                                 Exit For
                                             End If
                                         Next
                                     End Sub
        ' Started before ac because ac blocks until the dialog closes.
        zamanlayici.Start()
        Try
            ac()
        Finally
            ' Stopped and disposed even when ac throws, so the timer does not keep polling into
            ' later tests.
            zamanlayici.Stop()
            zamanlayici.Dispose()
        End Try
        If hata IsNot Nothing Then Throw hata
        ' False when ac returned without a visible form of type T other than haric ever appearing.
        Return acildi
    End Function
End Module

<Collection("004")>
Public Class Part004StockTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts after Temizle has run, and
    ''' Dispose cleans up after it, even after a failure. KeyCode.connection is set to the same
    ''' database the helpers use.
    ''' </summary>
    Public Sub New()
        KeyCode.connection = Baglanti
        Temizle()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Temizle()
    End Sub

    ' frm_stok_liste_fiyat: the search box, field and rule fill the grid through stok().
    <Theory>
    <InlineData("Kod", "Başlar", "T004S-A", "T004S-A1,T004S-A2")>
    <InlineData("Ad", "İçerir", "KALEM", "T004S-A1")>
    <InlineData("Barkod", "Eşittir", "2000000000022", "T004S-A2")>
    <InlineData("Gelişmiş", "İçerir", "SİLGİ", "T004S-A2")>
    <InlineData("Sınıf1", "Eşittir", "TEST SINIF 1", "T004S-A1,T004S-A2")>
    Public Sub StokListeFiyat_SearchesByFieldAndRule(ByVal konum As String, ByVal kriter As String, ByVal ara As String, ByVal beklenen As String)
        StokEkle("T004S-A1", "T004S KURŞUN KALEM", "2000000000011", 12.5D)
        StokEkle("T004S-A2", "T004S SİLGİ", "2000000000022", 3D)
        ' A3 has type 5. No expected list includes it, even for Kod Başlar "T004S-A", because
        ' sec_bPasif is not checked.
        StokEkle("T004S-A3", "T004S PASİF SİLGİ", "2000000000033", 3D, 5)
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            frm.txt_ara.EditValue = ara
            frm.sec_konum.Text = konum
            frm.sec_kriter.Text = kriter
            ' The search runs only on this click, after the text, field and rule are set.
            frm.SimpleButton3.PerformClick()
            ' Other rows in the database may also match, for example the name search for KALEM, so
            ' only T004S codes are compared.
            Dim kodlar = Satirlar(frm.GridView1, "sKodu").Where(Function(k) k.StartsWith("T004S")).ToList
            Assert.Equal(beklenen, String.Join(",", kodlar))
            ' The position of A1 is looked up by code so that its FIYAT1 can be compared with the
            ' 12.5 that StokEkle stored.
            If beklenen.Contains("T004S-A1") Then Assert.Equal(12.5D, CDec(frm.GridView1.GetDataRow(Satirlar(frm.GridView1, "sKodu").IndexOf("T004S-A1"))("FIYAT1")))
        End Using
    End Sub

    ' Passive items are listed only with sec_bPasif; the search field and rule are kept for the next opening.
    <Fact>
    Public Sub StokListeFiyat_ListsPassiveItemsAndKeepsTheSearchFieldAndRule()
        StokEkle("T004S-B1", "T004S AKTİF", "2000000000044", 1D)
        StokEkle("T004S-B2", "T004S PASİF", "2000000000055", 1D, 5)
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            frm.txt_ara.EditValue = "T004S-B"
            frm.sec_konum.Text = "Kod"
            frm.sec_kriter.Text = "Başlar"
            ' With sec_bPasif checked, only B2 (type 5) is listed and the active B1 is not, so the
            ' box lists passive items instead of adding them.
            frm.sec_bPasif.Checked = True
            frm.SimpleButton3.PerformClick()
            Assert.Equal({"T004S-B2"}, Satirlar(frm.GridView1, "sKodu"))
            frm.Close()
        End Using
        ' The second form sets no search field or rule; Kod and Başlar must come back from the
        ' first form, which was closed explicitly.
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            Assert.Equal("Kod", frm.sec_konum.Text)
            Assert.Equal("Başlar", frm.sec_kriter.Text)
        End Using
    End Sub

    ' The grid menu: print preview, filter row, filter and group panels, and the saved layout comes back.
    <Fact>
    Public Sub StokListeFiyat_GridMenuAndLayout()
        StokEkle("T004S-P1", "T004S YAZDIR", "2000000000189", 1D)
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            frm.txt_ara.EditValue = "T004S-P1"
            frm.sec_konum.Text = "Kod"
            frm.sec_kriter.Text = "Eşittir"
            frm.SimpleButton3.PerformClick()
            frm.SimpleButton1.PerformClick()
            ' Single requires exactly one preview window. The next line checks that its first
            ' control holds content.
            Dim onizleme = Application.OpenForms.OfType(Of DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx).Single
            Assert.NotEqual(0, onizleme.Controls(0).Controls.Count)
            onizleme.Close()
            frm.MenuItem5.PerformClick()
            frm.MenuItem6.PerformClick()
            ' After these three clicks, the view must show the group panel and the auto filter
            ' row.
            frm.MenuItem19.PerformClick()
            Assert.True(frm.GridView1.OptionsView.ShowGroupPanel)
            Assert.True(frm.GridView1.OptionsView.ShowAutoFilterRow)
            frm.colSinif2.Visible = True
            ' The layout save asks through a message box; TestAnswer answers it with OK, so no
            ' modal box blocks the test. It is reset in Finally so that other tests see ordinary
            ' boxes.
            DevExpress.XtraEditors.XtraMessageBox.TestAnswer = Function(s) DialogResult.OK
            Try
                frm.MenuItem3.PerformClick()
            Finally
                DevExpress.XtraEditors.XtraMessageBox.TestAnswer = Nothing
            End Try
        End Using
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            ' The column made visible before the save in the first form is visible on a new
            ' opening. The test hides it and saves again so that later tests start from the
            ' earlier layout.
            Assert.True(frm.colSinif2.Visible)
            frm.colSinif2.Visible = False
            DevExpress.XtraEditors.XtraMessageBox.TestAnswer = Function(s) DialogResult.OK
            Try
                frm.MenuItem3.PerformClick()
            Finally
                DevExpress.XtraEditors.XtraMessageBox.TestAnswer = Nothing
            End Try
        End Using
    End Sub

    ' frm_stok_liste_fiyat: a hidden column ticked in the column chooser shows in the grid.
    <Fact>
    Public Sub StokListeFiyat_ColumnChooserShowsATickedColumn()
        Using frm As New frm_stok_liste_fiyat
            frm.connection = Baglanti
            frm.Show()
            frm.MenuItem1.PerformClick()
            ' The column chooser is found by its title "Sütunlar", and its CheckedListBox lists
            ' the columns by caption.
            Dim secici = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Sütunlar")
            Dim kutu = secici.Controls.OfType(Of CheckedListBox).Single
            kutu.SetItemChecked(kutu.Items.IndexOf(frm.colFIYAT4.Caption), True)
            Dim sutunlar = frm.GridControl1.Controls.OfType(Of DataGridView).Single.Columns.Cast(Of DataGridViewColumn)
            ' Ticking the caption must add a column with that header to the DataGridView inside
            ' GridControl1 while the chooser is still open.
            Assert.Contains(frm.colFIYAT4.Caption, sutunlar.Select(Function(c) c.HeaderText))
            secici.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The criteria fields are set by the tests before Show because the list loads when the form is
    ''' shown.
    ''' </summary>
    Private Function StokZeka() As frm_stok
        Dim frm As New frm_stok
        frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
        frm.kullanici = "TEST"
        frm.aktif = 1
        Return frm
    End Function

    ' frm_stok: the public criteria (code rule, colour in kod9) choose the rows; passive items stay out.
    <Fact>
    Public Sub Stok_ListsByTheCriteria()
        StokEkle("T004S-C1", "T004S MAVİ", "2000000000066", 5D, 0, "MAV")
        StokEkle("T004S-C2", "T004S KIRMIZI", "2000000000077", 6D, 0, "KRM")
        ' C1 and C3 are both MAV, and C3 has type 5. Code rule Başlar with kod9 MAV Eşittir must
        ' give C1 alone: C2 (KRM) fails the colour and C3 is passive.
        StokEkle("T004S-C3", "T004S PASİF MAVİ", "2000000000088", 7D, 5, "MAV")
        Using frm = StokZeka()
            frm.stokkodu = "T004S-C" : frm.qstokkodu = "Başlar"
            frm.kod9 = "MAV" : frm.qkod9 = "Eşittir"
            frm.Show()
            Assert.Equal({"T004S-C1"}, Satirlar(frm.GridView1, "sKodu"))
            Assert.Equal(5D, CDec(frm.GridView1.GetDataRow(0)("PESIN")))
        End Using
        ' A search with no criteria takes only the first nKayitSinir rows; a later search by criteria takes all.
        Dim sinir = KeyCode.nKayitSinir
        ' nKayitSinir is shared state, so it is restored in Finally. With a limit of 1, the search
        ' without criteria shows 1 row.
        KeyCode.nKayitSinir = 1
        Try
            Using frm = StokZeka()
                frm.Show()
                Assert.Equal(1, frm.GridView1.RowCount)
                frm.stokkodu = "T004S-C" : frm.qstokkodu = "Başlar"
                ' The same form, with criteria set after Show, gets C1 and C2 (2 rows, C3 passive)
                ' from stokAlternatif despite the limit of 1.
                Assert.Equal(2, frm.stokAlternatif().Tables(0).Rows.Count)
            End Using
        Finally
            KeyCode.nKayitSinir = sinir
        End Try
    End Sub

    ' frm_stok: the inventory of the focused item per depot.
    <Fact>
    Public Sub Stok_OpensTheInventoryOfTheFocusedItem()
        Dim n = StokEkle("T004S-D1", "T004S ENVANTER", "2000000000099", 5D)
        ' In minus out per depot: D1 is 10 - 3 = 7 and D2 is 4 - 0 = 4, so the list's Mevcut is
        ' 11.
        Calistir("INSERT INTO tbStokFisiDetayi (nStokID, sDepo, lGirisMiktar1, lCikisMiktar1) VALUES (?, 'D1', 10, 3), (?, 'D2', 4, 0)", n, n)
        Using frm = StokZeka()
            frm.stokkodu = "T004S-D1" : frm.qstokkodu = "Eşittir"
            frm.Show()
            Assert.Equal(11D, CDec(frm.GridView1.GetDataRow(0)("Mevcut")))
            Dim mevcut As New List(Of String)
            ' The rows are read inside the callback because Diyalog closes the inventory form
            ' afterwards. Each depot is joined to its Mevcut, giving "D1=7" and "D2=4".
            Assert.True(Diyalog(Of frm_stok_envanter)(Sub() frm.MenuItem1.PerformClick(),
                                                      Sub(env) mevcut = Satirlar(env.GridView1, "sDepo").Zip(Satirlar(env.GridView1, "Mevcut"), Function(d, m) d & "=" & CInt(CDec(m))).ToList))
            Assert.Equal({"D1=7", "D2=4"}, mevcut)
        End Using
    End Sub

    ' frm_stok: the movements of the focused item, with the price columns hidden.
    <Fact>
    Public Sub Stok_OpensTheMovementsOfTheFocusedItem()
        Dim n = StokEkle("T004S-E1", "T004S HAREKET", "2000000000101", 5D)
        ' Two movement rows, one of them with an entry amount of 50. The movements screen must
        ' list both rows with collGirisFiyat hidden.
        Calistir("INSERT INTO tbStokFisiDetayi (nStokID, sDepo, lGirisMiktar1, lCikisMiktar1, lGirisTutar) VALUES (?, 'D1', 10, 0, 50), (?, 'D1', 0, 3, 0)", n, n)
        Using frm = StokZeka()
            frm.stokkodu = "T004S-E1" : frm.qstokkodu = "Eşittir"
            frm.Show()
            Dim satir As Integer = 0
            Dim fiyatGorunur As Boolean = True
            Assert.True(Diyalog(Of frm_stok_hareketleri)(Sub() frm.MenuItem2.PerformClick(),
                                                         Sub(h)
                                                             ' The values are copied out inside the callback,
                                                             ' before Diyalog closes the form.
                                                             satir = h.GridView1.RowCount
                                                             fiyatGorunur = h.collGirisFiyat.Visible
                                                         End Sub))
            Assert.Equal(2, satir)
            Assert.False(fiyatGorunur)
        End Using
    End Sub

    ' frm_stok: a price changed on the pricing screen is saved and the list shows it.
    <Fact>
    Public Sub Stok_PricesTheFocusedItemAndReloads()
        ' Adds price type sFiyat1 only when it is missing, so the pricing screen has a row of that
        ' type to find.
        Calistir("INSERT INTO tbFiyatTipi (sFiyatTipi, sAciklama) SELECT ?, 'PEŞİN' WHERE NOT EXISTS (SELECT 1 FROM tbFiyatTipi WHERE sFiyatTipi = ?)", KeyCode.sFiyat1, KeyCode.sFiyat1)
        Dim n = StokEkle("T004S-F1", "T004S FİYAT", "2000000000112", 5D)
        Using frm = StokZeka()
            frm.stokkodu = "T004S-F1" : frm.qstokkodu = "Eşittir"
            frm.Show()
            Assert.True(Diyalog(Of frm_stok_fiyatlandir)(Sub() frm.MenuItem3.PerformClick(),
                                                         Sub(f)
                                                             ' The row is found in the grid's DataTable by price
                                                             ' type. It must hold the 5 that StokEkle stored
                                                             ' before it is changed to 7.25 and saved.
                                                             Dim dr = CType(f.GridControl1.DataSource, DataTable).Select("sFiyatTipi = '" & KeyCode.sFiyat1 & "'")(0)
                                                             Assert.Equal(5D, CDec(dr("lFiyat")))
                                                             dr("lFiyat") = 7.25D
                                                             f.SimpleButton1.PerformClick()
                                                         End Sub))
            ' After the dialog closes, the list's PESIN shows 7.25.
            Assert.Equal(7.25D, CDec(frm.GridView1.GetDataRow(0)("PESIN")))
        End Using
        ' One price row after the save: the existing row is changed and no second row is added.
        Assert.Equal(1, Tablo("SELECT COUNT(*) FROM tbStokFiyati WHERE nStokID = ?", n).Rows(0)(0))
    End Sub

    ' frm_stok: the alternatives of the focused item open in another list.
    <Fact>
    Public Sub Stok_OpensTheAlternativesOfTheFocusedItem()
        Dim n1 = StokEkle("T004S-G1", "T004S ASIL", "2000000000123", 5D, 0, "", "T004S-G1")
        Dim n2 = StokEkle("T004S-G2", "T004S MUADİL", "2000000000134", 5D, 0, "", "T004S-G2")
        StokEkle("T004S-G3", "T004S BAŞKA", "2000000000145", 5D)
        ' The link row files G2 under model T004S-G1, the sModel of G1. G3 has no link and must
        ' not appear.
        Calistir("INSERT INTO tbStokAlternatif (nStokID, sModel) VALUES (?, 'T004S-G1')", n2)
        Using frm = StokZeka()
            frm.stokkodu = "T004S-G1" : frm.qstokkodu = "Eşittir"
            frm.Show()
            Dim kodlar As New List(Of String)
            ' The alternatives open in another frm_stok, so the opener frm is passed as haric;
            ' otherwise the visible opener would be taken as the dialog.
            Assert.True(Diyalog(Of frm_stok)(Sub() frm.MenuItem4.PerformClick(), Sub(a) kodlar = Satirlar(a.GridView1, "sKodu"), frm))
            Assert.Equal({"T004S-G2"}, kodlar)
        End Using
    End Sub

    Private Function KisaKart() As frm_stok_kart_kisa
        Dim frm As New frm_stok_kart_kisa
        frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
        frm.kullanici = "TEST"
        Return frm
    End Function

    ' frm_stok_kart_kisa: 13, 8, P and T make the code and barcode; a saved EAN advances the sequence.
    <Theory>
    <InlineData("13", "8690000000425")>
    <InlineData("8", "00000420")>
    <InlineData("P", "009999")>
    <InlineData("T", "01999")>
    Public Sub StokKartKisa_MakesCodeAndBarcode(ByVal dugme As String, ByVal beklenen As String)
        ' The parameter values are saved here and restored in Finally. Setting constant 8690000
        ' and last number 41 makes the expected codes fixed.
        Dim eski = Tablo("SELECT nEanSabiti, nEanSonSiraNo FROM tbParamStok").Rows(0)
        Calistir("UPDATE tbParamStok SET nEanSabiti = 8690000, nEanSonSiraNo = 41")
        ' 009998 and 01998 give the highest codes P and T expect (009998 + 1 = 009999, 01998 + 1 =
        ' 01999) as long as no higher code of that form exists.
        StokEkle("009998", "T004S PLU", "009998", 1D)
        StokEkle("01998", "T004S TARTILI", "01998", 1D)
        Try
            Using frm = KisaKart()
                frm.Show()
                Select Case dugme
                    Case "13" : frm.CheckButton1.Checked = True
                    Case "8" : frm.CheckButton2.Checked = True
                    Case "P" : frm.CheckButton3.Checked = True
                    Case "T" : frm.CheckButton4.Checked = True
                End Select
                Dim kod = frm.txt_sKodu.Text
                Assert.Equal(kod, frm.txt_sBarkod.Text)
                ' For 13: 8690000, then 42 as 00042, then 5. This 5 is the EAN-13 check digit of
                ' those 12 digits (8+18+9+4+6 = 45, and 10 - 5 = 5). For 8: 0000042, then 0 (4 +
                ' 3×2 = 10).
                Assert.Equal(beklenen, kod)
                ' P and T: the highest "00…" (6 digits) or "01…" (5 digits) code + 1
                If dugme = "P" Or dugme = "T" Then Return
                ' The code is replaced by a T004S one so that Temizle removes the saved card.
                frm.txt_sKodu.Text = "T004S-H1"
                frm.txt_sAdi.Text = "T004S EAN"
                frm.SimpleButton1.PerformClick()
                ' Saving the card moves the last number from 41 to 42, for both 13 and 8.
                Assert.Equal(42, CInt(Tablo("SELECT nEanSonSiraNo FROM tbParamStok").Rows(0)(0)))
            End Using
        Finally
            Calistir("UPDATE tbParamStok SET nEanSabiti = ?, nEanSonSiraNo = ?", eski(0), eski(1))
        End Try
    End Sub

    ' frm_stok_kart_kisa: Kaydet writes the stock, its class, barcode and price rows.
    <Fact>
    Public Sub StokKartKisa_SavesANewStock()
        ' Adds unit AD only when it is missing, so the unit lookup can offer it.
        Calistir("INSERT INTO tbBirim (sBirimCinsi) SELECT 'AD' WHERE NOT EXISTS (SELECT 1 FROM tbBirim WHERE sBirimCinsi = 'AD')")
        Using frm = KisaKart()
            frm.Show()
            Assert.Contains("AD", CType(frm.txt_sBirimCinsi1.Properties.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
            Assert.False(frm.SimpleButton3.Enabled)
            frm.txt_sKodu.Text = "T004S-K1"
            ' SimpleButton3 is enabled only once a code has been typed.
            Assert.True(frm.SimpleButton3.Enabled)
            frm.txt_sBarkod.Text = "2000000000156"
            frm.txt_sAdi.Text = "T004S DEFTER"
            frm.txt_sKisaAdi.Text = "DEFTER"
            frm.txt_sBirimCinsi1.EditValue = "AD"
            frm.sec_sSinifKodu.EditValue = "T4"
            frm.txt_lFiyat1.EditValue = 15.5D
            frm.txt_lFiyatA.EditValue = 9D
            frm.SimpleButton1.PerformClick()
            ' A successful save disposes the form.
            Assert.True(frm.IsDisposed)
        End Using
        Dim stok = Tablo("SELECT nStokID, sAciklama, sKisaAdi, sBirimCinsi1, sModel FROM tbStok WHERE sKodu = 'T004S-K1'").Rows(0)
        ' sModel is filled from the code, T004S-K1.
        Assert.Equal("T004S DEFTER|DEFTER|AD|T004S-K1", String.Join("|", stok(1), stok(2), stok(3), stok(4)))
        Assert.Equal("T4", Tablo("SELECT sSinifKodu1 FROM tbStokSinifi WHERE nStokID = ?", stok(0)).Rows(0)(0))
        Assert.Equal("2000000000156", Tablo("SELECT sBarkod FROM tbStokBarkodu WHERE nStokID = ? AND nKisim = 0", stok(0)).Rows(0)(0))
        Dim fiyatlar = Tablo("SELECT sFiyatTipi, lFiyat FROM tbStokFiyati WHERE nStokID = ? ORDER BY sFiyatTipi", stok(0))
        Dim beklenen As String() = {KeyCode.sFiyat1 & "=15.5", KeyCode.sFiyatA & "=9"}
        ' Both sides are sorted by price type. The invariant "0.##" format turns 15.50 into "15.5"
        ' and 9.00 into "9" on any machine culture.
        Assert.Equal(beklenen.OrderBy(Function(f) f).ToArray, fiyatlar.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "=" & CDec(r(1)).ToString("0.##", Globalization.CultureInfo.InvariantCulture)).ToArray)
        ' A price too large for its column: the save fails and leaves no transaction open.
        Using frm = KisaKart()
            frm.Show()
            frm.txt_sKodu.Text = "T004S-K2"
            frm.txt_lFiyat1.EditValue = 1000000000000000D
            ' 1000000000000000 does not fit the price column, so the save must throw.
            Assert.ThrowsAny(Of Exception)(Sub() frm.SimpleButton1.PerformClick())
        End Using
        ' No session of this database may be left idle inside a transaction, so the failed save
        ' must not leave its transaction open.
        Assert.Equal(0, Tablo("SELECT pid FROM pg_stat_activity WHERE datname = current_database() AND state LIKE 'idle in transaction%'").Rows.Count)
    End Sub

    ' frm_stok_kart_kisa: "Son" shows the last codes; the chosen one becomes the code.
    <Fact>
    Public Sub StokKartKisa_TakesTheLastCodeFromTheDialog()
        StokEkle("T004S-L1", "T004S SON 1", "2000000000167", 1D)
        StokEkle("T004S-ZZZZZ", "T004S SON 2", "2000000000178", 1D)
        Using frm = KisaKart()
            frm.Show()
            Dim kod As String = ""
            ' SimpleButton5 opens frm_tbSonKod; the label's code is kept, and SimpleButton1
            ' chooses it.
            Assert.True(Diyalog(Of frm_tbSonKod)(Sub() frm.SimpleButton5.PerformClick(),
                                                 Sub(s)
                                                     kod = s.lbl_Kod.Text
                                                     s.SimpleButton1.PerformClick()
                                                 End Sub))
            ' The code chosen in the dialog must be the card's code after the dialog closes.
            Assert.Equal(kod, frm.txt_sKodu.Text)
            Assert.NotEqual("", kod)
        End Using
    End Sub

    ' frm_stok_kart_kisa: the classification parameters join the chosen classes into the code.
    <Fact>
    Public Sub StokKartKisa_BuildsTheCodeFromTheClasses()
        Using frm = KisaKart()
            frm.Show()
            frm.SimpleButton4.PerformClick()
            Assert.True(frm.GroupControl1.Visible)
            frm.sec_sSinifKodu1.EditValue = "T4"
            frm.sec_sSinifKodu3.EditValue = "T4"
            frm.txt_sAyrac.Text = "-"
            frm.btn_Kaydet.PerformClick()
            ' Classes 1 and 3 are set and class 2 is left empty, giving "T4-T4": the empty class
            ' adds neither a part nor an extra separator.
            Assert.Equal("T4-T4", frm.txt_sKodu.Text)
            Assert.Equal("T4", frm.sec_sSinifKodu.EditValue)
            ' btn_Kaydet fills the class box and hides the group again.
            Assert.False(frm.GroupControl1.Visible)
        End Using
    End Sub

    ' frm_stok_kart_kisa: two weighed cards (T) get two codes, the second the first + 1.
    <Fact>
    Public Sub StokKartKisa_GivesEachWeighedCardTheNextCode()
        Dim kodlar As New List(Of String)
        For i As Integer = 1 To 2
            Using frm = KisaKart()
                frm.Show()
                ' MenuItem6 fills in the next weighed code. The first card is saved before the
                ' second form opens, so the second form sees it.
                frm.MenuItem6.PerformClick()
                kodlar.Add(frm.txt_sKodu.Text)
                frm.txt_sAdi.Text = "T004S TARTILI " & i
                frm.SimpleButton1.PerformClick()
            End Using
        Next
        Assert.StartsWith("01", kodlar(0))
        ' Formatted as five digits so the leading zero stays: 01500 becomes 1501, which becomes
        ' "01501".
        Assert.Equal((CInt(kodlar(0)) + 1).ToString("00000"), kodlar(1))
    End Sub

    ' frm_stok_kart_kisa, then frm_stok_liste_fiyat: cards saved with classes 1 to 4 and with none
    ' are listed by code and by name.
    <Fact>
    Public Sub StokKartKisa_SavedCardsAreListedInThePriceList()
        For Each kod In {"T004S-N1", "T004S-N2"}
            Using frm = KisaKart()
                frm.Show()
                If kod = "T004S-N1" Then
                    frm.SimpleButton4.PerformClick()
                    For Each sec In {frm.sec_sSinifKodu1, frm.sec_sSinifKodu2, frm.sec_sSinifKodu3, frm.sec_sSinifKodu4}
                        sec.EditValue = "T4"
                    Next
                    frm.btn_Kaydet.PerformClick()
                End If
                frm.txt_sKodu.Text = kod
                frm.txt_sAdi.Text = kod & " KARTTAN"
                frm.SimpleButton1.PerformClick()
            End Using
        Next
        ' ItemArray joins to "T4|T4|T4|T4|", so class 5 reads as "" whether it is empty or null.
        Assert.Equal("T4|T4|T4|T4|", String.Join("|", Tablo("SELECT sSinifKodu1, sSinifKodu2, sSinifKodu3, sSinifKodu4, sSinifKodu5 FROM tbStokSinifi WHERE nStokID IN (SELECT nStokID FROM tbStok WHERE sKodu = 'T004S-N1')").Rows(0).ItemArray))
        For Each konum In {"Kod", "Ad"}
            Using frm As New frm_stok_liste_fiyat
                frm.connection = Baglanti
                frm.Show()
                frm.txt_ara.EditValue = "T004S-N"
                frm.sec_konum.Text = konum
                frm.sec_kriter.Text = "Başlar"
                frm.SimpleButton3.PerformClick()
                ' Both names begin with their code, so Kod Başlar and Ad Başlar each list N1 and
                ' N2 in code order. Nothing else in the database may begin with T004S-N.
                Assert.Equal({"T004S-N1", "T004S-N2"}, Satirlar(frm.GridView1, "sKodu"))
            End Using
        Next
    End Sub

    ' frm_stok_kart_kisa: Ders (Ctrl+D) opens the training calendar; saving books the sessions on the checked weekdays.
    <Fact>
    Public Sub StokKartKisa_BooksTheTrainingSessionsOnTheCheckedDays()
        Using frm = KisaKart()
            frm.Show()
            frm.MenuItem1.PerformClick()
            ' MenuItem1 shows the training calendar group.
            Assert.True(frm.GroupControl2.Visible)
            frm.txt_dteEgitimTarihi.EditValue = New Date(2026, 1, 5)   ' a Monday
            frm.txt_nSayi.EditValue = 3D
            ' Monday and Wednesday are left as they were, and the test expects sessions on just
            ' those two days.
            For Each gun In New DevExpress.XtraEditors.CheckEdit() {frm.sec_bSal, frm.Sec_bPer, frm.Sec_bCum, frm.Sec_bCts, frm.Sec_bPzr}
                gun.Checked = False
            Next
            ' Only the time of day counts here; the session hour read back is 10.
            frm.txt_sPzt_EgitimSaati1.EditValue = New Date(2012, 12, 5, 10, 0, 0)
            frm.txt_sPzt_EgitimSaati2.EditValue = New Date(2012, 12, 5, 12, 0, 0)
            ' SimpleButton11 saves the calendar, and the card save then writes the sessions.
            frm.SimpleButton11.PerformClick()
            frm.txt_sKodu.Text = "T004S-M1"
            frm.SimpleButton1.PerformClick()
        End Using
        Dim oturumlar = Tablo("SELECT dteEgitimTarihi, dteEgitimSaati1, sAciklama, sKullaniciAdi FROM tbStokEgitimTakvimi WHERE nStokID IN (SELECT nStokID FROM tbStok WHERE sKodu = 'T004S-M1') ORDER BY dteEgitimTarihi")
        ' Three sessions from Monday 05.01 on the Monday and Wednesday days: 05.01, 07.01, 12.01.
        Assert.Equal({"05.01.2026", "07.01.2026", "12.01.2026"}, oturumlar.Rows.Cast(Of DataRow).Select(Function(r) CDate(r(0)).ToString("dd.MM.yyyy")))
        Assert.Equal(10, CDate(oturumlar.Rows(0)(1)).Hour)
        ' The description lists the checked days in week order.
        Assert.Equal("Pzt|Çar", oturumlar.Rows(0)(2))
        ' The user is the TEST name KisaKart gives the form.
        Assert.Equal("TEST", oturumlar.Rows(0)(3))
    End Sub
End Class
