Imports System.Windows.Forms
Imports BARKOD_DATABASE
Imports TORLERIO_POS
Imports DevExpress.XtraEditors

' 004 customer screens (customer list, customer card, class definitions), opened as the main menu
' opens them, on rows the tests put in the stand-in database (stubs/SqlServer/start) under customer
' codes beginning with T004M. Needs xvfb-run -a.
<Collection("004")>
Public Class Part004CustomerTests
    Implements IDisposable

    ''' <summary>
    ''' The forms under test get this same connection string, so test rows and form reads use one
    ''' database.
    ''' </summary>
    Private ReadOnly Baglanti As String = TORLERIO_POS.My.MySettings.Default.connection
    ''' <summary>
    ''' These child tables hold rows by nMusteriID, and Temizle clears them before tbMusteri.
    ''' </summary>
    Private ReadOnly Bolumler As String() = {"tbMusteriSinifi", "tbMusteriKredisi", "tbMusteriKefil1", "tbMusteriKefil2", "tbMusteriNufusu", "tbMusteriCocugu", "tbMusteriKarti", "tbMusteriEkKart", "tbMusteriOzelNot", "tbMusteriResim", "tbMusteriReferans"}

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor and Dispose run around each
    ''' test.
    ''' </summary>
    Public Sub New()
        ' With tr-TR, parsing, formatting and case mapping follow Turkish rules during the test,
        ' for example i ↔ İ.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        KeyCode.connection = Baglanti
        ' Also clears T004M rows left by a run that stopped before Dispose.
        Temizle()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Resets the canned message box answer so it does not carry into the next test.
        XtraMessageBox.TestAnswer = Nothing
        ' OpenForms is copied first because Close removes forms from it during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If TypeOf f Is frm_musteri_kart OrElse TypeOf f Is frm_musteri_liste OrElse TypeOf f Is frm_tbSinif Then f.Close()
        Next
        Temizle()
    End Sub

    Private Sub Temizle()
        For Each t As String In Bolumler
            ' The subquery finds the customers through tbMusteri, so these deletes must run before
            ' tbMusteri's own rows go.
            Calistir("DELETE FROM " & t & " WHERE nMusteriID IN (SELECT nMusteriID FROM tbMusteri WHERE lKodu LIKE 'T004M%')")
        Next
        Calistir("DELETE FROM tbMusteri WHERE lKodu LIKE 'T004M%'")
        Calistir("DELETE FROM tbMSinif WHERE sSinifKodu LIKE 'T004M%'")
    End Sub

    Private Sub Calistir(ByVal sql As String, ByVal ParamArray d() As Object)
        ' Tablo's result is dropped. Fill also executes INSERT, UPDATE and DELETE, and gives an
        ' empty table for them.
        Tablo(sql, d)
    End Sub

    Private Function Tablo(ByVal sql As String, ByVal ParamArray d() As Object) As DataTable
        ' Each call opens and disposes its own connection, so no connection is shared with the
        ' forms.
        Using c As New SqlServer.OleDbConnection(Baglanti)
            c.Open()
            Dim k As New SqlServer.OleDbCommand(sql, c)
            For Each x As Object In d
                ' Every parameter is named "?" and binds by position, in the order of d.
                k.Parameters.AddWithValue("?", x)
            Next
            Dim t As New DataTable
            Call New SqlServer.OleDbDataAdapter(k).Fill(t)
            Return t
        End Using
    End Function

    Private Function MusteriEkle(ByVal lKodu As String, ByVal sAdi As String, ByVal sSoyadi As String) As Integer
        Calistir("INSERT INTO tbMusteri (sMagaza, lKodu, sAdi, sSoyadi) VALUES ('', ?, ?, ?)", lKodu, sAdi, sSoyadi)
        ' Reads back the generated ID by code, so each code must be inserted only once for Rows(0)
        ' to be that customer.
        Return Tablo("SELECT nMusteriID FROM tbMusteri WHERE lKodu = ?", lKodu).Rows(0)(0)
    End Function

    Private Function Kart(ByVal nMusteriID As Object, Optional ByVal lKodu As Object = "") As frm_musteri_kart
        Dim frm As New frm_musteri_kart
        frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
        frm.kullanici = "TEST"
        ' An nMusteriID of 0 opens the card for a new customer, as in
        ' MusteriKart_NewCustomerCreatesTheCustomerAndItsSections.
        frm.nMusteriID = nMusteriID : frm.lKodu = lKodu
        ' Show runs Load, so the card has read its data when Kart returns. Liste behaves the same
        ' way.
        frm.Show()
        Return frm
    End Function

    Private Function Liste() As frm_musteri_liste
        Dim frm As New frm_musteri_liste
        frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
        frm.kullanici = "TEST"
        frm.Show()
        Return frm
    End Function

    ' Types into a grid cell as the user does: the cell's own editor takes the text (a lookup, the
    ' item shown by that text) and is left.
    Private Sub Yaz(ByVal gorunum As DevExpress.XtraGrid.Views.Grid.GridView, ByVal satir As Integer, ByVal alan As String, ByVal metin As String)
        ' Editing goes through the DataGridView inside the GridControl. First throws if there is
        ' none.
        Dim izgara = gorunum.GridControl.Controls.OfType(Of DataGridView).First
        izgara.CurrentCell = izgara.Rows(satir).Cells(alan)
        ' BeginEdit(True) selects the cell's text, so the assigned text replaces it. EndEdit then
        ' commits it to the row.
        izgara.BeginEdit(True)
        izgara.EditingControl.Text = metin
        izgara.EndEdit()
    End Sub

    ' A left click on a row's header, through the grid's window messages.
    Private Sub BasligaTikla(ByVal gorunum As DevExpress.XtraGrid.Views.Grid.GridView, ByVal satir As Integer)
        Dim izgara = gorunum.GridControl.Controls.OfType(Of DataGridView).First
        Dim r = izgara.GetRowDisplayRectangle(satir, False)
        ' lParam holds y in the high 16 bits and x in the low 16. For example, a row at Y 22 with
        ' Height 22 and a header width of 41 gives (33 << 16) Or 20 = 2162708.
        Dim yer As New IntPtr((r.Y + r.Height \ 2) << 16 Or izgara.RowHeadersWidth \ 2)
        ' WndProc is protected, so reflection calls it to deliver the messages without real mouse
        ' input.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        ' &H201 is WM_LBUTTONDOWN, with wParam 1 for MK_LBUTTON. &H202 is WM_LBUTTONUP, which ends
        ' the click.
        wndProc.Invoke(izgara, {Message.Create(izgara.Handle, &H201, New IntPtr(1), yer)})
        wndProc.Invoke(izgara, {Message.Create(izgara.Handle, &H202, IntPtr.Zero, yer)})
    End Sub

    Private Function Kodlar(ByVal gorunum As DevExpress.XtraGrid.Views.Grid.GridView) As List(Of String)
        Dim l As New List(Of String)
        For i As Integer = 0 To gorunum.RowCount - 1
            ' Only T004M codes are kept, in view order, so other customers in the database cannot
            ' change the result.
            If gorunum.GetDataRow(i)("lKodu").ToString.StartsWith("T004M") Then l.Add(gorunum.GetDataRow(i)("lKodu").ToString)
        Next
        Return l
    End Function

    ' frm_musteri_liste: every customer of tbMusteri, ordered by code, with the name column.
    <Fact>
    Public Sub MusteriListe_ListsTheCustomers()
        ' L2 is inserted before L1, so the expected order can only come from the list's sort.
        MusteriEkle("T004M-L2", "AYŞE", "KAYA")
        MusteriEkle("T004M-L1", "ALİ", "VELİ")
        Using frm = Liste()
            Assert.Equal({"T004M-L1", "T004M-L2"}, Kodlar(frm.GridView1))
            Assert.Contains("ALİ VELİ", Enumerable.Range(0, frm.GridView1.RowCount).Select(Function(r) frm.GridView1.GetDataRow(r)("Musteri").ToString))
        End Using
    End Sub

    ' frm_musteri_liste: a double click on a row opens that customer's card.
    <Fact>
    Public Sub MusteriListe_DoubleClickOpensTheFocusedCustomersCard()
        MusteriEkle("T004M-D1", "ALİ", "VELİ")
        Dim nID = MusteriEkle("T004M-D2", "AYŞE", "KAYA")
        Using frm = Liste()
            For i As Integer = 0 To frm.GridView1.RowCount - 1
                If frm.GridView1.GetDataRow(i)("lKodu").ToString = "T004M-D2" Then frm.GridView1.FocusedRowHandle = i
            Next
            ' Reads the event's non-public backing delegate and invokes it, so the handlers run as
            ' on a double click.
            Dim cift = CType(GetType(DevExpress.XtraGrid.Views.Grid.GridView).GetField("DoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm.GridView1), EventHandler)
            ' The cards open before the double click are recorded, so Except leaves only the new
            ' card. Single fails if none or more than one was opened.
            Dim onceki = Application.OpenForms.OfType(Of frm_musteri_kart).ToList
            cift.Invoke(frm.GridView1, EventArgs.Empty)
            Dim kart = Application.OpenForms.OfType(Of frm_musteri_kart).Except(onceki).Single
            Assert.Equal(nID, CInt(kart.nMusteriID))
            Assert.Equal("AYŞE", kart.ds_tbMusteri.Tables(0).Rows(0)("sAdi"))
        End Using
    End Sub

    ' frm_musteri_kart opened for a new customer (nMusteriID 0): the customer and every one-row
    ' section are saved, with the credit limit date 31/12/2048.
    <Fact>
    Public Sub MusteriKart_NewCustomerCreatesTheCustomerAndItsSections()
        Using frm = Kart(0, "T004M-N1")
            Dim musteri = Tablo("SELECT nMusteriID FROM tbMusteri WHERE lKodu = 'T004M-N1'")
            Assert.Equal(1, musteri.Rows.Count)
            Assert.Equal(CInt(musteri.Rows(0)("nMusteriID")), CInt(frm.nMusteriID))
            ' These five sections are expected to hold exactly one row each for a new customer.
            For Each t As String In {"tbMusteriSinifi", "tbMusteriKredisi", "tbMusteriKefil1", "tbMusteriKefil2", "tbMusteriNufusu"}
                Assert.Equal(1, Tablo("SELECT * FROM " & t & " WHERE nMusteriID = ?", frm.nMusteriID).Rows.Count)
            Next
            ' A VB date literal is month/day/year in every culture.
            Assert.Equal(#12/31/2048#, CDate(frm.ds_tbMusteriKredisi.Tables(0).Rows(0)("dteSonKullanmaTarihi")))
            Assert.Equal(1, frm.GridView2.RowCount)
        End Using
    End Sub

    ' frm_musteri_kart, Kaydet: the customer, credit, both guarantors and civil registry rows are saved
    ' (with the notes and picture name of the customer) and the card closes.
    <Fact>
    Public Sub MusteriKart_SaveAllWritesEverySection()
        ' Not in a Using block, because Kaydet closes and disposes the card, as the next assert
        ' checks.
        Dim frm = Kart(0, "T004M-K1")
        Dim nID = frm.nMusteriID
        frm.ds_tbMusteri.Tables(0).Rows(0)("sAdi") = "AYŞE"
        frm.ds_tbMusteri.Tables(0).Rows(0)("sAciklama1") = "İYİ MÜŞTERİ"
        frm.ds_tbMusteri.Tables(0).Rows(0)("sResimAdi") = "ayse.jpg"
        frm.ds_tbMusteriKredisi.Tables(0).Rows(0)("lKrediLimiti") = 1500.5D
        frm.ds_tbMusteriKefil1.Tables(0).Rows(0)("sAdi") = "KEFİL BİR"
        frm.ds_tbMusteriKefil2.Tables(0).Rows(0)("sAdi") = "KEFİL İKİ"
        frm.ds_tbMusteriNufusu.Tables(0).Rows(0)("sAnneAdi") = "FATMA"
        frm.BarButtonItem1.PerformClick()
        Assert.True(frm.IsDisposed)
        Dim r = Tablo("SELECT sAdi, sAciklama1, sResimAdi, lKodu FROM tbMusteri WHERE nMusteriID = ?", nID).Rows(0)
        ' The ItemArray order follows the SELECT column order.
        Assert.Equal({"AYŞE", "İYİ MÜŞTERİ", "ayse.jpg", "T004M-K1"}, r.ItemArray.Select(Function(x) x.ToString).ToArray)
        Assert.Equal(1500.5D, CDec(Tablo("SELECT lKrediLimiti FROM tbMusteriKredisi WHERE nMusteriID = ?", nID).Rows(0)(0)))
        Assert.Equal("KEFİL BİR", Tablo("SELECT sAdi FROM tbMusteriKefil1 WHERE nMusteriID = ?", nID).Rows(0)(0))
        Assert.Equal("KEFİL İKİ", Tablo("SELECT sAdi FROM tbMusteriKefil2 WHERE nMusteriID = ?", nID).Rows(0)(0))
        Assert.Equal("FATMA", Tablo("SELECT sAnneAdi FROM tbMusteriNufusu WHERE nMusteriID = ?", nID).Rows(0)(0))
    End Sub

    ' frm_musteri_kart, Satırı Sil: the focused row of the open page's list goes only after a Yes.
    <Theory>
    <InlineData(6, "tbMusteriKarti", "nKartNo", "INSERT INTO tbMusteriKarti (nMusteriID, nKartNo, sAciklama, dteSonKullanmaTarihi, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, '', '2030-01-01', 'TEST', '2020-01-01')")>
    <InlineData(7, "tbMusteriEkKart", "sAdi", "INSERT INTO tbMusteriEkKart (nMusteriID, sAdi, sSoyadi) VALUES (?, ?, 'X')")>
    <InlineData(8, "tbMusteriCocugu", "sAdi", "INSERT INTO tbMusteriCocugu (nMusteriID, sAdi, sSoyadi, nCinsiyet, dteDogumTarihi, sDogumYeri, sOzelNot) VALUES (?, ?, 'X', 0, '2010-01-01', NULL, NULL)")>
    <InlineData(9, "tbMusteriOzelNot", "sText", "INSERT INTO tbMusteriOzelNot (nMusteriID, dteGirisTarihi, sText, sKullaniciAdi, dteKayitTarihi) VALUES (?, '2020-01-01', ?, 'TEST', '2020-01-01')")>
    <InlineData(10, "tbMusteriResim", "sAciklama", "INSERT INTO tbMusteriResim (nMusteriID, sAciklama, nSira, dteKayitTarihi) VALUES (?, ?, 1, '2020-01-01')")>
    Public Sub MusteriKart_DeletesTheFocusedRowAfterConfirmation(ByVal nSayfa As Integer, ByVal sTablo As String, ByVal sAlan As String, ByVal sEkle As String)
        Dim nID = MusteriEkle("T004M-S1", "ALİ", "VELİ")
        ' Adds two rows, A and B, with nID and the value bound by position.
        Calistir(sEkle, nID, "A")
        Calistir(sEkle, nID, "B")
        Using frm = Kart(nID)
            ' nSayfa picks the page of the section under test, as given in InlineData.
            frm.XtraTabControl1.SelectedTabPageIndex = nSayfa
            ' The first control of the page is expected to be its GridControl.
            Dim gorunum = CType(CType(frm.XtraTabControl1.SelectedTabPage.Controls(0), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Focuses row A whatever order the page loaded the two rows in.
            gorunum.FocusedRowHandle = If(gorunum.GetDataRow(0)(sAlan).ToString = "A", 0, 1)
            ' The confirmation gets No without showing a box, so both rows must remain after this
            ' click.
            XtraMessageBox.TestAnswer = Function(s) DialogResult.No
            frm.BarButtonItem2.PerformClick()
            Assert.Equal(2, Tablo("SELECT * FROM " & sTablo & " WHERE nMusteriID = ?", nID).Rows.Count)
            XtraMessageBox.TestAnswer = Function(s) DialogResult.Yes
            frm.BarButtonItem2.PerformClick()
            Assert.Equal({"B"}, Tablo("SELECT " & sAlan & " FROM " & sTablo & " WHERE nMusteriID = ?", nID).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray)
            ' The view is read again before counting its rows, because the page's list may be
            ' rebound after the delete.
            gorunum = CType(CType(frm.XtraTabControl1.SelectedTabPage.Controls(0), DevExpress.XtraGrid.GridControl).MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            Assert.Equal(1, gorunum.RowCount)
        End Using
    End Sub

    ' frm_musteri_kart, Sınıf Tanımları: the class editor opens on tbMSinif and the customer's
    ' classes are read again when it closes.
    <Fact>
    Public Sub MusteriKart_ClassEditorOpensOnTheCustomerClassTableAndReloadsTheClasses()
        Dim nID = MusteriEkle("T004M-C1", "ALİ", "VELİ")
        Using frm = Kart(nID)
            Dim sTablo As String = Nothing
            ' The class editor is expected to open modally, so PerformClick returns only after it
            ' closes. The timer ticks inside that modal loop to inspect and close the editor.
            Dim zamanlayici As New Timer With {.Interval = 50}
            AddHandler zamanlayici.Tick, Sub()
                                             Dim editor = Application.OpenForms.OfType(Of frm_tbSinif).FirstOrDefault
                                             If editor Is Nothing OrElse Not editor.Visible Then Return
                                             ' Stopped on the first tick that finds the editor
                                             ' visible, so the update and Close run only once.
                                             zamanlayici.Stop()
                                             sTablo = editor.Table
                                             ' The database is changed behind the editor, so M1 on
                                             ' the card proves the classes were read again after
                                             ' it closed.
                                             Calistir("UPDATE tbMusteriSinifi SET sSinifKodu1 = 'M1' WHERE nMusteriID = ?", nID)
                                             editor.Close()
                                         End Sub
            zamanlayici.Start()
            frm.BarButtonItem12.PerformClick()
            zamanlayici.Dispose()
            Assert.Equal("tbMSinif", sTablo)
            Assert.Equal("M1", frm.ds_tbMusteriSinifi.Tables(0).Rows(0)("sSinifKodu1"))
        End Using
    End Sub

    ' frm_tbSinif on its Table: a class typed into a new row, one changed and one deleted (picked by a
    ' click on its row header) are written by Kaydet.
    <Fact>
    Public Sub TbSinif_EditsTheClassesOfItsTable()
        ' T004M1 is to be changed and T004M2 is to be deleted.
        Calistir("INSERT INTO tbMSinif (sSinifKodu, sAciklama) VALUES ('T004M1', 'ESKİ'), ('T004M2', 'SİLİNECEK')")
        Using frm As New frm_tbSinif
            frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
            frm.kullanici = "TEST"
            frm.Table = "tbMSinif"
            frm.Show()
            ' Row indexes are looked up by code when needed, because adding a row can shift them.
            Dim satir = Function(kod As String) Enumerable.Range(0, frm.GridView1.RowCount).First(Function(i) frm.GridView1.GetDataRow(i)("sSinifKodu").ToString = kod)
            ' BarButtonItem1 adds the empty row at the end, so the two Yaz calls type into the
            ' last row.
            frm.BarButtonItem1.PerformClick()
            Yaz(frm.GridView1, frm.GridView1.RowCount - 1, "sSinifKodu", "T004M3")
            Yaz(frm.GridView1, frm.GridView1.RowCount - 1, "sAciklama", "YENİ")
            Yaz(frm.GridView1, satir("T004M1"), "sAciklama", "DEĞİŞTİ")
            ' The header click makes T004M2 the focused row, which BarButtonItem2 then deletes.
            BasligaTikla(frm.GridView1, satir("T004M2"))
            frm.BarButtonItem2.PerformClick()
            frm.BarButtonItem3.PerformClick()
        End Using
        ' The check runs after Using has closed the form. T004M2 must be gone, T004M1 changed and
        ' T004M3 added.
        Assert.Equal({"T004M1 DEĞİŞTİ", "T004M3 YENİ"}, Tablo("SELECT sSinifKodu, sAciklama FROM tbMSinif WHERE sSinifKodu LIKE 'T004M%' ORDER BY sSinifKodu").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)).ToArray)
    End Sub

    ' frm_musteri_kart, Sınıflar: a class picked in the list by its description is saved as its code.
    <Fact>
    Public Sub MusteriKart_SavesTheClassPickedInTheList()
        Calistir("INSERT INTO tbMSinif (sSinifKodu, sAciklama) VALUES ('T004M1', 'DOSTLAR')")
        Dim nID = MusteriEkle("T004M-C2", "ALİ", "VELİ")
        Using frm = Kart(nID)
            frm.XtraTabControl1.SelectedTabPage = frm.XtraTabPage6
            ' DOSTLAR is typed into the lookup as a description, and the assert expects its code
            ' T004M1 in tbMusteriSinifi.
            Yaz(frm.GridView11, 0, "sSinifKodu2", "DOSTLAR")
        End Using
        ' Checked after the card closed at End Using, so the pick must be saved by then.
        Assert.Equal("T004M1", Tablo("SELECT sSinifKodu2 FROM tbMusteriSinifi WHERE nMusteriID = ?", nID).Rows(0)(0))
    End Sub

    ' frm_musteri_kart, Çocuklar: Satır Ekle saves a new child; the names typed over it are saved
    ' under the name it had.
    <Fact>
    Public Sub MusteriKart_AddsAChildAndRenamesIt()
        Dim nID = MusteriEkle("T004M-C3", "ALİ", "VELİ")
        Using frm = Kart(nID)
            frm.XtraTabControl1.SelectedTabPage = frm.XtraTabPage9
            ' On the children page, BarButtonItem3 adds a child row that the next two Yaz calls
            ' rename.
            frm.BarButtonItem3.PerformClick()
            Yaz(frm.GridView3, 0, "sAdi", "AYŞE")
            Yaz(frm.GridView3, 0, "sSoyadi", "KAYA")
        End Using
        ' Exactly one child row must remain, carrying the typed names.
        Assert.Equal({"AYŞE KAYA"}, Tablo("SELECT sAdi, sSoyadi FROM tbMusteriCocugu WHERE nMusteriID = ?", nID).Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)).ToArray)
    End Sub

    ' frm_musteri_kart, Resimler: a caption typed in the list is saved.
    <Fact>
    Public Sub MusteriKart_SavesAPicturesCaptionTypedInTheList()
        Dim nID = MusteriEkle("T004M-C4", "ALİ", "VELİ")
        Calistir("INSERT INTO tbMusteriResim (nMusteriID, sAciklama, nSira, dteKayitTarihi) VALUES (?, 'ÖN', 1, '2020-01-01')", nID)
        Using frm = Kart(nID)
            frm.XtraTabControl1.SelectedTabPage = frm.XtraTabPage11
            Yaz(frm.GridView6, 0, "sAciklama", "ARKA")
        End Using
        ' Checked after the card closed, so the typed caption must have been saved by then.
        Assert.Equal("ARKA", Tablo("SELECT sAciklama FROM tbMusteriResim WHERE nMusteriID = ?", nID).Rows(0)(0))
    End Sub

    ' frm_tbSinif, Ürün Ağacını Oluştur: the 387 groups under ANA, each linked to its parent by ID,
    ' padded parent codes too.
    <Fact>
    Public Sub TbSinif_BuildsTheProductGroupTree()
        Const Agac As String = "FROM tbSSinif5 WHERE sSinifKodu = 'ANA' OR (sSinifKodu >= '1' AND sSinifKodu < '8')"
        ' Clears the tree first. Temizle removes only T004M rows, and a failed earlier run could
        ' leave tree rows behind.
        Calistir("DELETE " & Agac)
        ' The build's confirmation is answered Yes without a box being shown.
        XtraMessageBox.TestAnswer = Function(s) DialogResult.Yes
        Using frm As New frm_tbSinif
            frm.firmano = 1 : frm.donemno = 1 : frm.connection = Baglanti
            frm.kullanici = "TEST"
            frm.Table = "tbSSinif5"
            frm.Show()
            frm.BarButtonItem9.PerformClick()
            Assert.Equal(387, CInt(Tablo("SELECT COUNT(*) " & Agac).Rows(0)(0)))
            For Each kod As String In {"1", "2.18.2.1", "2.25.1", "7"}
                ' Each listed code must have exactly one parent whose ID equals its ParentID and
                ' whose code equals its sUstSinifKodu.
                Assert.Equal(1, Tablo("SELECT * FROM tbSSinif5 c JOIN tbSSinif5 p ON c.ParentID = p.ID AND p.sSinifKodu = c.sUstSinifKodu WHERE c.sSinifKodu = ?", kod).Rows.Count)
            Next
        End Using
        ' Removes the built tree, because Dispose's Temizle does not touch tbSSinif5.
        Calistir("DELETE " & Agac)
    End Sub

End Class
