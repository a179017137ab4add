' Fills a stock card's code and barcode from one of several numbering schemes, and writes a weekly
' series of training sessions for that card from a panel shown and hidden by two buttons. Four
' toggle buttons work as one choice: each one picks a scheme and calls barkod_bul. barkod_bul
' reads the next number from tbParamStok or from existing tbStok codes and puts the result in both
' the code and barcode boxes. ekle_toplu walks forward day by day from the chosen date and inserts
' one tbStokEgitimTakvimi row per ticked weekday through tbStokEgitimTakvimi_kaydet_yeni until the
' requested count is reached. The same weekday tick boxes also set each row's description and the
' card name built by SimpleButton11_Click, and enable their own time boxes.
Imports System.Data.OleDb
Partial Public Class frm_stok_kart_kisa
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds the next code for the scheme in nBarkodTipi (13, 8, 6, 7 or 5) and shows it. Any
    ''' other value leaves the string empty, so both the code and barcode boxes are cleared. Nothing
    ''' is written to the database here.
    ''' </summary>
    Private Sub barkod_bul(ByVal nBarkodTipi As Integer)
        Dim nEanSabiti As String = ""
        Dim nEanSonSiraNo As String = ""
        ' Both values are read without locks. This method only reads the sequence; saving a card
        ' with an EAN-13 or EAN-8 advances it, so the same next number comes back until then.
        nEanSabiti = sorgula_String("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED Select TOP 1 ISNULL(nEanSabiti,1) from tbParamStok")
        ' The +1 is done in SQL, so this is already the candidate number. A null sequence gives 1,
        ' and a null prefix gives 1.
        nEanSonSiraNo = sorgula_String("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED Select TOP 1 ISNULL(nEanSonSiraNo,0)+1 from tbParamStok")
        Dim sYeniBarkodString As String = ""


        If nBarkodTipi = 13 Then
            '###############EAN13 Başla###################################
            sYeniBarkodString = sYeniBarkodString & degeruzunlukkontrol(nEanSabiti, 7, "0")
            sYeniBarkodString = sYeniBarkodString & sayiuzunlukkontrol(nEanSonSiraNo, 5, 0)
            Dim ean12 As String = sYeniBarkodString
            sYeniBarkodString = ean12 & Ean13_CheckSum(Microsoft.VisualBasic.Left(sYeniBarkodString, 12)).ToString
            '###############EAN13 BİTİR###################################
        ElseIf nBarkodTipi = 8 Then
            '###############EAN8 BAŞLA###################################
            sYeniBarkodString = ""
            ' EAN-8 does not use the prefix. The sequence alone goes in with length 7, and its
            ' check digit becomes the eighth character.
            sYeniBarkodString = sYeniBarkodString & sayiuzunlukkontrol(nEanSonSiraNo, 7, 0)
            sYeniBarkodString = sYeniBarkodString & EAN8_Checksum(Microsoft.VisualBasic.Left(sYeniBarkodString, 7)).ToString
            '###############EAN8 BİTİR###################################
        ElseIf nBarkodTipi = 6 Then
            '###############SIRALI1 BAŞLA###################################
            sYeniBarkodString = sorgu_sKodu_bul("tbStok", True, "00", "", 6)
            ' The code found in tbStok is converted through sorgu_sayi, incremented and sized back
            ' to 6 characters with "0". If any of these steps throws, the result is 1 instead.
            Try
                sYeniBarkodString = sorgu_sayi(sYeniBarkodString, 0) + 1
                sYeniBarkodString = sayiuzunlukkontrol(sYeniBarkodString, 6, "0")
            Catch ex As Exception
                ' The fallback is the Integer 1, stored as the text 1 with no sizing applied.
                sYeniBarkodString = 1
            End Try
            '###############SIRALI1 BİTİR###################################
        ElseIf nBarkodTipi = 7 Then
            '###############SIRALI2 BAŞLA###################################
            sYeniBarkodString = sorgu_sKodu_bul("tbStok", True, "S.", "", 7)
            Try
                ' The S. prefix is removed so only the numeric part is parsed. For example,
                ' S.00041 is parsed from 00041, and the prefix is added back once the number is
                ' sized to 5 characters.
                sYeniBarkodString = sorgu_sayi(sYeniBarkodString.Replace("S.", ""), 0) + 1
                sYeniBarkodString = sayiuzunlukkontrol(sYeniBarkodString, 5, "0")
            Catch ex As Exception
                sYeniBarkodString = 1
            End Try
            ' The prefix is added outside the Try, so the fallback path also produces S.1.
            sYeniBarkodString = "S." & sYeniBarkodString
            '###############SIRALI2 BİTİR###################################
        ElseIf nBarkodTipi = 5 Then
            '###############SIRALI0 BAŞLA###################################
            sYeniBarkodString = sorgu_sKodu_bul("tbStok", True, "01", "", 5)
            ' Same steps as the six-character scheme, but sized to 5 characters, with the same
            ' fallback to 1.
            Try
                sYeniBarkodString = sorgu_sayi(sYeniBarkodString, 0) + 1
                sYeniBarkodString = sayiuzunlukkontrol(sYeniBarkodString, 5, "0")
            Catch ex As Exception
                sYeniBarkodString = 1
            End Try
            '###############SIRALI0 BİTİR###################################
        End If

        ' Code and barcode get the same value. Focus then moves to the name box with its text
        ' selected, so typing replaces it.
        txt_sKodu.Text = sYeniBarkodString
        txt_sBarkod.Text = sYeniBarkodString
        txt_sAdi.Focus()
        txt_sAdi.SelectAll()

    End Sub



    ''' <summary>
    ''' Checking one button first unchecks the other three. Each of those fires its own handler,
    ''' which clears the code and barcode boxes; only after that is the new code generated, so it is
    ''' not wiped. Unchecking the active button leaves both boxes empty.
    ''' </summary>
    Private Sub CheckButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckButton1.CheckedChanged
        If CheckButton1.Checked = True Then
            CheckButton2.Checked = False
            CheckButton3.Checked = False
            CheckButton4.Checked = False
            barkod_bul(13)
        Else
            txt_sKodu.Text = ""
            txt_sBarkod.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as CheckButton1, for the EAN-8 scheme.
    ''' </summary>
    Private Sub CheckButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckButton2.CheckedChanged
        If CheckButton2.Checked = True Then
            CheckButton1.Checked = False
            CheckButton3.Checked = False
            CheckButton4.Checked = False
            barkod_bul(8)
        Else
            txt_sKodu.Text = ""
            txt_sBarkod.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Same pattern, for the six-character sequence from tbStok.
    ''' </summary>
    Private Sub CheckButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckButton3.CheckedChanged
        If CheckButton3.Checked = True Then
            CheckButton1.Checked = False
            CheckButton2.Checked = False
            CheckButton4.Checked = False
            barkod_bul(6)
        Else
            txt_sKodu.Text = ""
            txt_sBarkod.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, for the five-character sequence from tbStok.
    ''' </summary>
    Private Sub CheckButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckButton4.CheckedChanged
        If CheckButton4.Checked = True Then
            CheckButton1.Checked = False
            CheckButton2.Checked = False
            CheckButton3.Checked = False
            barkod_bul(5)
        Else
            txt_sKodu.Text = ""
            txt_sBarkod.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Opens the scheduling panel and focuses the personnel picker, whose value later selects the
    ''' wage written on each row.
    ''' </summary>
    Private Sub SimpleButton12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton12.Click
        GroupControl2.Visible = True
        sec_nPersonelID.Focus()
    End Sub

    ''' <summary>
    ''' Closes the scheduling panel without writing anything.
    ''' </summary>
    Private Sub SimpleButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton10.Click
        GroupControl2.Visible = False
    End Sub

    ''' <summary>
    ''' Writes one tbStokEgitimTakvimi row per session for a run of txt_nSayi sessions, starting on
    ''' the chosen training date and using only ticked weekdays. Cost and wage are looked up once
    ''' and shared by every row. The ticked-day list is stored on each row as its description.
    ''' </summary>
    Private Sub ekle_toplu()
        Dim dteBasTarih, dteBitTarih As String
        Dim dteAraTarih As Date
        ' At most seven days are scanned per requested session. That is enough to reach the count
        ' whenever at least one weekday is ticked. With none ticked, the loop runs its full length
        ' and inserts nothing; with a count of 0 it does not run at all.
        Dim nLoopSayisi As Integer = CInt(txt_nSayi.EditValue * 7)
        ' nKalan counts the sessions still to be written. The loop exits once it reaches zero.
        Dim nKalan As Integer = CInt(txt_nSayi.EditValue)
        Dim nLoopSayac As Integer = 0
        dteAraTarih = (txt_dteEgitimTarihi.EditValue)
        dteBasTarih = dteAraTarih
        dteBitTarih = dteAraTarih
        Dim lMaliyet As Decimal = 0
        Dim lUcret As Decimal = 0
        Dim sGunCoklu As String = ""

        Dim sGun1 As String = "" : Dim sGun2 As String = "" : Dim sGun3 As String = "" : Dim sGun4 As String = "" : Dim sGun5 As String = "" : Dim sGun6 As String = "" : Dim sGun7 As String = ""
        ' Resets the form-level sGunler before rebuilding it from the seven tick boxes in
        ' Monday-to-Sunday order.
        sGunler = ""

        If sec_bPzt.Checked = True Then sGun1 = sec_bPzt.Text & "|"
        If sec_bSal.Checked = True Then sGun2 = sec_bSal.Text & "|"
        If Sec_bCar.Checked = True Then sGun3 = Sec_bCar.Text & "|"
        If Sec_bPer.Checked = True Then sGun4 = Sec_bPer.Text & "|"
        If Sec_bCum.Checked = True Then sGun5 = Sec_bCum.Text & "|"
        If Sec_bCts.Checked = True Then sGun6 = Sec_bCts.Text & "|"
        If Sec_bPzr.Checked = True Then sGun7 = Sec_bPzr.Text & "|"
        Me.sGunler = sGun1 & sGun2 & sGun3 & sGun4 & sGun5 & sGun6 & sGun7

        If sGunler <> "" Then
            ' Every appended caption ends in a separator, so this drops the final one. For
            ' example, ticked captions A and B give A|B|, which becomes A|B.
            If Microsoft.VisualBasic.Right(sGunler, 1) = "|" Then sGunler = Microsoft.VisualBasic.Left(sGunler, Len(sGunler) - 1)
        End If
        sGunCoklu = sGunler
        ' The department and personnel picker values select the cost and wage. If no row matches,
        ' the value stays 0.
        lMaliyet = sorgula_lMaliyetHesapla(sec_sDepartmanKodu.EditValue)
        lUcret = sorgula_lUcretHesapla(sec_nPersonelID.EditValue)

        ' Example: a count of 3 with Monday and Wednesday ticked, starting on a Monday, writes
        ' rows for that Monday, that Wednesday and the next Monday. It then stops after 8 of the
        ' 21 allowed days.
        For nLoopSayac = 1 To nLoopSayisi
            If dteAraTarih.DayOfWeek = System.DayOfWeek.Monday Then
                If sec_bPzt.Checked Then
                    ' Start and end are built as text: the first 10 characters of the date in the
                    ' current culture's format (the whole date part for a format such as
                    ' dd.MM.yyyy), then the day's time box text. They are converted to Date when
                    ' passed to the insert.
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPzt_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPzt_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Tuesday Then
                If sec_bSal.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sSal_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sSal_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If

            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Wednesday Then
                If Sec_bCar.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCar_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCar_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Thursday Then
                If Sec_bPer.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPer_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPer_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Friday Then
                If Sec_bCum.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCum_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCum_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Saturday Then
                If Sec_bCts.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCts_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sCts_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            ElseIf dteAraTarih.DayOfWeek = System.DayOfWeek.Sunday Then
                If Sec_bPzr.Checked Then
                    dteBasTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPzr_EgitimSaati1.Text
                    dteBitTarih = Microsoft.VisualBasic.Left(CStr(dteAraTarih), 10) & " " & txt_sPzr_EgitimSaati2.Text
                    tbStokEgitimTakvimi_kaydet_yeni(nStokID, sec_sDepo.EditValue, sec_nPersonelID.EditValue, sec_sDepartmanKodu.EditValue, dteAraTarih, dteBasTarih, dteBitTarih, lMaliyet, lUcret, sGunCoklu, Now, kullanici, Now, kullanici)
                    nKalan = nKalan - 1
                End If
            End If
            ' The date advances after every day, ticked or not, and the count is checked after
            ' that, so the loop ends right after the last session's day.
            dteAraTarih = DateAdd(DateInterval.Day, 1, dteAraTarih)
            If nKalan = 0 Then Exit For
        Next
        ' The panel closes only if every insert succeeded. An insert error leaves the rows already
        ' written in place and the panel open.
        GroupControl2.Visible = False
    End Sub

    ''' <summary>
    ''' Builds the same ticked-day list that ekle_toplu puts into sGunler, but returns it without
    ''' changing that field.
    ''' </summary>
    Private Function sorgula_sGunHesapla() As String
        Dim sGun1 As String = "" : Dim sGun2 As String = "" : Dim sGun3 As String = "" : Dim sGun4 As String = "" : Dim sGun5 As String = "" : Dim sGun6 As String = "" : Dim sGun7 As String = ""
        sorgula_sGunHesapla = ""
        If sec_bPzt.Checked = True Then sGun1 = sec_bPzt.Text & "|"
        If sec_bSal.Checked = True Then sGun2 = sec_bSal.Text & "|"
        If Sec_bCar.Checked = True Then sGun3 = Sec_bCar.Text & "|"
        If Sec_bPer.Checked = True Then sGun4 = Sec_bPer.Text & "|"
        If Sec_bCum.Checked = True Then sGun5 = Sec_bCum.Text & "|"
        If Sec_bCts.Checked = True Then sGun6 = Sec_bCts.Text & "|"
        If Sec_bPzr.Checked = True Then sGun7 = Sec_bPzr.Text & "|"
        sorgula_sGunHesapla = sGun1 & sGun2 & sGun3 & sGun4 & sGun5 & sGun6 & sGun7
        If sorgula_sGunHesapla <> "" Then
            If Microsoft.VisualBasic.Right(sorgula_sGunHesapla, 1) = "|" Then sorgula_sGunHesapla = Microsoft.VisualBasic.Left(sorgula_sGunHesapla, Len(sorgula_sGunHesapla) - 1)
        End If
    End Function

    ''' <summary>
    ''' Returns the person's unit wage only when their sSaatGunlukAylik is S. Otherwise, or when no
    ''' row matches, it returns 0. The loop does not stop at a match, so with duplicate IDs the last
    ''' matching row decides.
    ''' </summary>
    Private Function sorgula_lUcretHesapla(nPersonelID As Long) As Decimal
        Dim Row As DataRow
        sorgula_lUcretHesapla = 0
        For Each Row In ds_tbPersonel.Tables(0).Rows
            If nPersonelID = Row("nPersonelID") Then
                If Row("sSaatGunlukAylik") = "S" Then
                    sorgula_lUcretHesapla = CDec(Row("lBirimUcret"))
                End If
            End If

        Next
    End Function
    ''' <summary>
    ''' Returns lMaliyet of the matching department row through sorgu_sayi, or 0 when no row
    ''' matches. The last matching row wins.
    ''' </summary>
    Private Function sorgula_lMaliyetHesapla(sDepartmanKodu As String) As Decimal
        Dim Row As DataRow
        sorgula_lMaliyetHesapla = 0
        For Each Row In ds_tbDepartman.Tables(0).Rows
            If sDepartmanKodu = Row("sDepartmanKodu") Then
                sorgula_lMaliyetHesapla = sorgu_sayi(Row("lMaliyet"), 0)
            End If
        Next
    End Function

    ''' <summary>
    ''' Inserts one training calendar row over its own connection, which is opened and disposed on
    ''' every call. Each insert stands on its own, with no transaction covering a whole series.
    ''' </summary>
    Private Sub tbStokEgitimTakvimi_kaydet_yeni(nStokID As Long, sDepo As String, nPersonelID As Long, sDepartmanKodu As String, dteEgitimTarihi As Date, dteEgitimSaati1 As Date, dteEgitimSaati2 As Date, lMaliyet As Decimal, lUcret As Decimal, sAciklama As String, dteKayitTarihi As Date, sKullaniciAdi As String, dteSonUpdateTarihi As Date, sSonKullaniciAdi As String)
        Dim sqlcmd As New OleDbCommand
        Dim baglanti As New OleDbConnection
        sqlcmd.Connection = baglanti
        baglanti.ConnectionString = connection
        Try
        If baglanti.State = ConnectionState.Closed Then baglanti.Open()
        ' OleDb binds ? placeholders by position, not by name. The AddWithValue calls must
        ' therefore stay in the same order as the column list; the @ names are only labels.
        sqlcmd.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SET DATEFORMAT DMY INSERT INTO tbStokEgitimTakvimi " & _
                      "                      (nStokID, sDepo, nPersonelID, sDepartmanKodu, dteEgitimTarihi, dteEgitimSaati1, dteEgitimSaati2, lMaliyet,lUcret,sAciklama,dteKayitTarihi, sKullaniciAdi, dteSonUpdateTarihi, sSonKullaniciAdi) VALUES    " & _
                      " (?, ?, ?, ?, ?, ?, ?, ?,?,?,?, ?, ?, ?)")
        sqlcmd.Parameters.AddWithValue("@nStokID", nStokID)
        ' If() sends a Nothing string as empty text; the other string parameters do the same.
        sqlcmd.Parameters.AddWithValue("@sDepo", If(sDepo, ""))
        sqlcmd.Parameters.AddWithValue("@nPersonelID", nPersonelID)
        sqlcmd.Parameters.AddWithValue("@sDepartmanKodu", If(sDepartmanKodu, ""))
        sqlcmd.Parameters.AddWithValue("@dteEgitimTarihi", dteEgitimTarihi)
        sqlcmd.Parameters.AddWithValue("@dteEgitimSaati1", dteEgitimSaati1)
        sqlcmd.Parameters.AddWithValue("@dteEgitimSaati2", dteEgitimSaati2)
        sqlcmd.Parameters.AddWithValue("@lMaliyet", lMaliyet)
        sqlcmd.Parameters.AddWithValue("@lUcret", lUcret)
        sqlcmd.Parameters.AddWithValue("@sAciklama", If(sAciklama, ""))
        sqlcmd.Parameters.AddWithValue("@dteKayitTarihi", dteKayitTarihi)
        sqlcmd.Parameters.AddWithValue("@sKullaniciAdi", If(sKullaniciAdi, ""))
        sqlcmd.Parameters.AddWithValue("@dteSonUpdateTarihi", dteSonUpdateTarihi)
        sqlcmd.Parameters.AddWithValue("@sSonKullaniciAdi", If(sSonKullaniciAdi, ""))

        sqlcmd.ExecuteNonQuery()
        Finally
        ' Finally runs on failure too, so the connection is closed and disposed before the
        ' exception reaches ekle_toplu.
        baglanti.Close()
        sqlcmd.Dispose()
        baglanti.Dispose()
        End Try
        sqlcmd = Nothing
        baglanti = Nothing
    End Sub

    ''' <summary>
    ''' Fills the card fields from the panel. The name joins the four trimmed class codes, the
    ''' training date and the ticked-day list with |, cut to 60 characters. Class code 2 goes to
    ''' sBeden and class code 3 to sRenk.
    ''' </summary>
    Private Sub SimpleButton11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton11.Click
        txt_sAdi.Text = Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Trim(sec_sSinifKodu1.Text) & "|" & Microsoft.VisualBasic.Trim(sec_sSinifKodu2.Text) & "|" & Microsoft.VisualBasic.Trim(sec_sSinifKodu3.Text) & "|" & Microsoft.VisualBasic.Trim(sec_sSinifKodu4.Text) & "|" & txt_dteEgitimTarihi.EditValue & "|" & sorgula_sGunHesapla(), 60)
        txt_sKisaAdi.Text = Microsoft.VisualBasic.Trim(sec_sSinifKodu1.Text)
        ' The barcode is copied from the code box, which replaces any barcode typed separately.
        txt_sBarkod.Text = txt_sKodu.Text
        sec_sSinifKodu.EditValue = sec_sSinifKodu1.EditValue
        txt_sRenk.EditValue = sec_sSinifKodu3.EditValue
        txt_sBeden.EditValue = sec_sSinifKodu2.EditValue
        txt_sKavala.EditValue = sec_sSinifKodu4.EditValue
        GroupControl2.Visible = False
    End Sub

    ''' <summary>
    ''' A day's time boxes can be edited only while its tick box is checked. This matches
    ''' ekle_toplu, which reads them only for ticked days.
    ''' </summary>
    Private Sub sec_bPzt_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sec_bPzt.CheckStateChanged
        If sec_bPzt.Checked = True Then
            txt_sPzt_EgitimSaati1.Enabled = True
            txt_sPzt_EgitimSaati2.Enabled = True
        ElseIf sec_bPzt.Checked = False Then
            txt_sPzt_EgitimSaati1.Enabled = False
            txt_sPzt_EgitimSaati2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for Tuesday's tick box and time boxes.
    ''' </summary>
    Private Sub sec_bSal_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sec_bSal.CheckStateChanged
        If sec_bSal.Checked = True Then
            txt_sSal_EgitimSaati1.Enabled = True
            txt_sSal_EgitimSaati2.Enabled = True
        ElseIf sec_bSal.Checked = False Then
            txt_sSal_EgitimSaati1.Enabled = False
            txt_sSal_EgitimSaati2.Enabled = False
        End If
    End Sub

End Class
