Partial Public Class frm_stok_kart_kisa
    Inherits DevExpress.XtraEditors.XtraForm

    Private sGunler As String
    ''' <summary>
    ''' Kept at form level after Load. Their tables feed the personnel and department lookups, which
    ''' carry extra columns beside the key: sSaatGunlukAylik, lBirimUcret and lMaliyet.
    ''' </summary>
    Private ds_tbPersonel, ds_tbDepartman As DataSet

    ''' <summary>
    ''' Fills every lookup editor from its reference table, each sorted by its key column, and adds
    ''' one empty row to Table1 so the bound editors have a row to write into.
    ''' </summary>
    Private Sub frm_stok_kart_kisa_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Yeni kart: bağlı editörler Table1'in tek satırına yazar.
        ds_tbStok.Tables("Table1").Rows.Add(ds_tbStok.Tables("Table1").NewRow())
        txt_sBirimCinsi1.Properties.DataSource = sorgu("SELECT sBirimCinsi FROM tbBirim ORDER BY sBirimCinsi").Tables(0)
        txt_sKdvTipi.Properties.DataSource = sorgu("SELECT sKdvTipi, nKdvOrani FROM tbKdv ORDER BY sKdvTipi").Tables(0)
        txt_sOTVtipi.Properties.DataSource = sorgu("SELECT sOTVTipi FROM tbOTV ORDER BY sOTVTipi").Tables(0)
        txt_sRenk.Properties.DataSource = sorgu("SELECT sRenk, sRenkAdi FROM tbRenk ORDER BY sRenk").Tables(0)
        txt_sBeden.Properties.DataSource = sorgu("SELECT sBeden FROM tbBeden ORDER BY sBeden").Tables(0)
        txt_sKavala.Properties.DataSource = sorgu("SELECT sKavala FROM tbKavala ORDER BY sKavala").Tables(0)
        ' One query serves all six price-type lookups, so they share the same DataTable and the
        ' list is read once; each editor then starts on the value of its own sFiyat field.
        Dim dt_FiyatTipi As DataTable = sorgu("SELECT sFiyatTipi, sAciklama FROM tbFiyatTipi ORDER BY sFiyatTipi").Tables(0)
        sec_sFiyatTipi1.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipi1.EditValue = sFiyat1
        sec_sFiyatTipi2.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipi2.EditValue = sFiyat2
        sec_sFiyatTipi3.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipi3.EditValue = sFiyat3
        sec_sFiyatTipi4.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipi4.EditValue = sFiyat4
        sec_sFiyatTipiM.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipiM.EditValue = sFiyatM
        sec_sFiyatTipiA.Properties.DataSource = dt_FiyatTipi : sec_sFiyatTipiA.EditValue = sFiyatA
        ' dataload_sinif runs again after a class table is edited in tbSinif, so the class lists
        ' show new codes without reopening the form.
        dataload_sinif()
        ds_tbPersonel = sorgu("SELECT nPersonelID, sAdiSoyadi, sSaatGunlukAylik, lBirimUcret FROM tbPersonel ORDER BY sAdiSoyadi")
        sec_nPersonelID.Properties.DataSource = ds_tbPersonel.Tables(0)
        ds_tbDepartman = sorgu("SELECT sDepartmanKodu, lMaliyet FROM tbDepartman ORDER BY sDepartmanKodu")
        sec_sDepartmanKodu.Properties.DataSource = ds_tbDepartman.Tables(0)
        sec_sDepo.Properties.DataSource = sorgu("SELECT sDepo, sAciklama FROM tbDepo ORDER BY sDepo").Tables(0)
        sec_sDepo.EditValue = sDepo
    End Sub

    ''' <summary>
    ''' Level 1 feeds two editors: sec_sSinifKodu on the card and sec_sSinifKodu1 in the
    ''' code-builder panel, which share one DataTable; levels 2 to 4 each read their own table.
    ''' </summary>
    Private Sub dataload_sinif()
        sec_sSinifKodu.Properties.DataSource = sorgu("SELECT sSinifKodu, sAciklama FROM tbSSinif1 ORDER BY sSinifKodu").Tables(0)
        sec_sSinifKodu1.Properties.DataSource = sec_sSinifKodu.Properties.DataSource
        sec_sSinifKodu2.Properties.DataSource = sorgu("SELECT sSinifKodu, sAciklama FROM tbSSinif2 ORDER BY sSinifKodu").Tables(0)
        sec_sSinifKodu3.Properties.DataSource = sorgu("SELECT sSinifKodu, sAciklama FROM tbSSinif3 ORDER BY sSinifKodu").Tables(0)
        sec_sSinifKodu4.Properties.DataSource = sorgu("SELECT sSinifKodu, sAciklama FROM tbSSinif4 ORDER BY sSinifKodu").Tables(0)
    End Sub

    ''' <summary>
    ''' Every lookup query goes through frm_stok_envanter.tablo with this form's connection; callers
    ''' read the first table of the DataSet returned here.
    ''' </summary>
    Private Function sorgu(ByVal query As String) As DataSet
        Return frm_stok_envanter.tablo(connection, query).DataSet
    End Function

    ''' <summary>
    ''' Kartı kaydeder: stok, sınıf, barkod ve fiyat satırları; ders takvimi girildiyse oturumlar da.
    ''' </summary>
    Private Sub kaydet()
        ' Runs first because the other inserts need the id it returns in nStokID. The code goes in
        ' as both sKodu and sModel, and the price inserts below match on sModel. txt_sBirimCinsi1
        ' fills both unit columns, and appending "" turns an empty editor value into an empty
        ' string.
        nStokID = tbStok_kaydet_yeni(txt_sKodu.Text, txt_sAdi.Text, txt_sKisaAdi.Text, 0, "", "", txt_sRenk.EditValue & "", txt_sBeden.EditValue & "", txt_sKavala.EditValue & "", txt_sBirimCinsi1.EditValue & "", txt_sBirimCinsi1.EditValue & "", 0, txt_sKdvTipi.EditValue & "", 0, 0, sorgu_sayi(txt_lAzamiMiktar.EditValue & "", 0), "", 0, txt_sKodu.Text, kullanici, Now, 1, "", 0, IIf(txt_OTVvar.Checked, 1, 0), txt_sOTVtipi.EditValue & "", 0, 0, "0", sorgu_sayi(txt_nAgirlik.EditValue & "", 0))
        ' Only four class codes come from the form and the other eleven go in empty; code 1 comes
        ' from sec_sSinifKodu, which btn_Kaydet fills from the builder's first level.
        tbStokSinifi_kaydet_yeni(nStokID, sec_sSinifKodu.EditValue & "", sec_sSinifKodu2.EditValue & "", sec_sSinifKodu3.EditValue & "", sec_sSinifKodu4.EditValue & "", "", "", "", "", "", "", "", "", "", "", "")
        ' A barcode row is written only when the barcode text is not empty.
        If txt_sBarkod.Text <> "" Then tbStokBarkodu_kaydet_yeni(nStokID, txt_sBarkod.Text, 0, 0, "", "")
        ' The two arrays pair by index: fiyatlar(i) is stored under the type chosen in tipler(i),
        ' so index 4 pairs txt_lFiyatM with sec_sFiyatTipiM.
        Dim fiyatlar() As DevExpress.XtraEditors.CalcEdit = {txt_lFiyat1, txt_lFiyat2, txt_lFiyat3, txt_lFiyat4, txt_lFiyatM, txt_lFiyatA}
        Dim tipler() As DevExpress.XtraEditors.LookUpEdit = {sec_sFiyatTipi1, sec_sFiyatTipi2, sec_sFiyatTipi3, sec_sFiyatTipi4, sec_sFiyatTipiM, sec_sFiyatTipiA}
        For i As Integer = 0 To fiyatlar.Length - 1
            ' An empty or zero price is skipped, since sorgu_sayi turns "" into 0. Mode 0 with the
            ' card code as model writes one row for every tbStok item whose sModel equals that
            ' code, the new item included.
            If sorgu_sayi(fiyatlar(i).EditValue & "", 0) <> 0 Then tbStokFiyati_ekle_yeni(0, txt_sKodu.Text, "", "", tipler(i).EditValue & "", sorgu_sayi(fiyatlar(i).EditValue & "", 0), Today, kullanici)
        Next
        ' Üretilen EAN'ın sıra numarası kullanıldı: bir sonraki kart bir sonrakini alır.
        If CheckButton1.Checked Or CheckButton2.Checked Then frm_stok_envanter.calistir(connection, "UPDATE tbParamStok SET nEanSonSiraNo = ISNULL(nEanSonSiraNo, 0) + 1")
        ' The session rows are added only when the training-date editor holds a value that IsDate
        ' accepts.
        If IsDate(txt_dteEgitimTarihi.EditValue) Then ekle_toplu()
    End Sub

    ''' <summary>
    ''' If kaydet throws, DialogResult is not set and the form stays open.
    ''' </summary>
    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        kaydet()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Diğer bilgiler: kart kaydedilir, stoğun bütün fiyatları fiyatlandırma ekranında girilir.
    ''' </summary>
    Private Sub SimpleButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton3.Click
        ' Saving first puts the new id in nStokID before it is handed to the pricing form.
        kaydet()
        Dim giris As New frm_stok_fiyatlandir
        giris.firmano = firmano : giris.donemno = donemno : giris.connection = connection
        giris.nStokID = nStokID : giris.sModel = txt_sKodu.Text : giris.sKodu = txt_sKodu.Text
        giris.txt_musteriNo.Text = txt_sKodu.Text
        giris.kullanici = kullanici
        ' Without permission the pricing dialog is skipped, yet the card is already saved and the
        ' form still closes with OK.
        If yetki_kontrol(kullanici, giris.Name, True, 0) Then giris.ShowDialog()
        giris.Dispose()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SimpleButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton4.Click
        ' Opens the code-builder panel; its result reaches the card only through btn_Kaydet.
        GroupControl1.Visible = True
        sec_sSinifKodu1.Focus()
    End Sub

    Private Sub SimpleButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton5.Click
        ' tbSonKod returns "" when its dialog is not confirmed, so the current code is kept.
        Dim sKod As String = tbSonKod("tbStok")
        If sKod <> "" Then txt_sKodu.Text = sKod
    End Sub

    ''' <summary>
    ''' Sınıflandırma parametreleri: seçilen sınıf kodları ayraçla birleşip stok kodu olur.
    ''' </summary>
    Private Sub btn_Kaydet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Kaydet.Click
        ' Blank levels are skipped, and the separator goes only between filled parts: "A", "",
        ' "12", "X" with separator "-" give "A-12-X".
        Dim sKod As String = ""
        For Each sec As DevExpress.XtraEditors.GridLookUpEdit In New DevExpress.XtraEditors.GridLookUpEdit() {sec_sSinifKodu1, sec_sSinifKodu2, sec_sSinifKodu3, sec_sSinifKodu4}
            If Trim(sec.EditValue & "") <> "" Then sKod = sKod & IIf(sKod = "", "", txt_sAyrac.Text) & Trim(sec.EditValue & "")
        Next
        lbl_sKod.Text = sKod
        ' Setting the text raises TextChanged, which enables both save buttons when the code is
        ' not empty.
        txt_sKodu.Text = sKod
        ' Copies level 1 to the card's class editor so that kaydet stores it as class code 1.
        sec_sSinifKodu.EditValue = sec_sSinifKodu1.EditValue
        GroupControl1.Visible = False
    End Sub

    Private Sub btn_Vazgec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Vazgec.Click
        GroupControl1.Visible = False
    End Sub

    Private Sub SimpleButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton6.Click
        tbSinif("tbSSinif1")
    End Sub
    Private Sub SimpleButton7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton7.Click
        tbSinif("tbSSinif2")
    End Sub
    Private Sub SimpleButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton8.Click
        tbSinif("tbSSinif3")
    End Sub
    Private Sub SimpleButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton9.Click
        tbSinif("tbSSinif4")
    End Sub

    ''' <summary>
    ''' Opens the class editor for one of the four tbSSinif tables; the class lookups are reloaded
    ''' only when permission allowed the dialog to open.
    ''' </summary>
    Private Sub tbSinif(ByVal tablo As String)
        Dim a As New frm_tbSinif
        a.firmano = firmano : a.donemno = donemno : a.connection = connection
        a.kullanici = kullanici
        a.Table = tablo
        If yetki_kontrol(kullanici, a.Name, True, 0) Then
            a.ShowDialog()
            dataload_sinif()
        End If
    End Sub

    ''' <summary>
    ''' Both save paths use the code as stock code and model, so they stay disabled while it is
    ''' empty.
    ''' </summary>
    Private Sub txt_sKodu_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_sKodu.TextChanged
        SimpleButton1.Enabled = txt_sKodu.Text <> ""
        SimpleButton3.Enabled = SimpleButton1.Enabled
    End Sub

    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        ' The menu shortcut saves only when the save button is enabled.
        If SimpleButton1.Enabled Then SimpleButton1.PerformClick()
    End Sub
    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        Me.Close()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        SimpleButton12_Click(sender, e)
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' MenuItem3 to MenuItem6 each check one CheckButton; kaydet advances the EAN sequence when
        ' CheckButton1 or CheckButton2 is checked.
        CheckButton1.Checked = True
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        CheckButton2.Checked = True
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        CheckButton3.Checked = True
    End Sub
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        CheckButton4.Checked = True
    End Sub

    ''' <summary>
    ''' Pads the text on the right with sEkle up to uzunluk, or cuts it: "869", 7, "0" gives "8690000".
    ''' </summary>
    Private Function degeruzunlukkontrol(ByVal deger As String, ByVal uzunluk As Integer, ByVal sEkle As String) As String
        ' StrDup repeats only the first character of sEkle; text at the target length or longer is
        ' cut to its first uzunluk characters.
        If Len(deger) < uzunluk Then Return deger & StrDup(uzunluk - Len(deger), sEkle)
        Return Strings.Left(deger, uzunluk)
    End Function

    ''' <summary>
    ''' Pads on the left with sEkle: "42", 5 gives "00042"; a longer number keeps its left part.
    ''' </summary>
    Private Function sayiuzunlukkontrol(ByVal deger As String, ByVal uzunluk As Integer, Optional ByVal sEkle As String = "0") As String
        ' A value longer than uzunluk keeps its leftmost digits: "123456" with 4 gives "1234".
        If Len(deger) < uzunluk Then Return StrDup(uzunluk - Len(deger), sEkle) & deger
        Return Strings.Left(deger, uzunluk)
    End Function

    ''' <summary>
    ''' Callers pass EditValue &amp; "", so deger is never Nothing. Blank or whitespace-only text
    ''' becomes sonuc, and any other text is converted to Decimal on return, so non-numeric text
    ''' throws.
    ''' </summary>
    Private Function sorgu_sayi(ByVal deger As Object, ByVal sonuc As Long) As Decimal
        If Trim(deger.ToString) = "" Then
            deger = sonuc
        End If
        Return deger
    End Function
End Class
