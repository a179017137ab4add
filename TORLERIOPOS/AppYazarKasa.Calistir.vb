Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Choosing a file puts its full path in txt_dosya, which the sales-reading and day-end
    ''' routines in calistir take as their input file. Cancelling the dialog leaves the previous
    ''' text in place.
    ''' </summary>
    Private Sub btn_dosya_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_dosya.Click
        Dim dlg As New OpenFileDialog
        If dlg.ShowDialog(Me) = DialogResult.OK Then txt_dosya.Text = dlg.FileName
    End Sub

    ''' <summary>
    ''' Any exception from calistir ends up here. Its message goes to lbl_durum and a warning box,
    ''' so a failed run never shows the completed text.
    ''' </summary>
    Private Sub btn_Calistir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Calistir.Click
        lbl_durum.Text = Sorgu_sDil("Lütfen Bekleyiniz...", sDil)
        ' The work below runs on the UI thread, so without this repaint the waiting text would not
        ' appear until the run had already finished.
        lbl_durum.Refresh()
        Try
            calistir(cmb_cihaz.Text)
            lbl_durum.Text = Sorgu_sDil("İşlem Tamamlandı", sDil)
        Catch ex As Exception
            lbl_durum.Text = ex.Message
            XtraMessageBox.Show(ex.Message, Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the state the routines share (progress window, index table and its sorting grid,
    ''' the stock rows of the stock list query) and runs the routine chosen on the screen.
    ''' </summary>
    Private Sub calistir(ByVal sCihaz As String)
        ' Several branches convert sFiyatTipi with CInt. A price type that is blank or not a
        ' number therefore throws, and btn_Calistir_Click reports it.
        Dim sPath As String = txt_sPath.Text, sFile As String = txt_sFile.Text, sFiyatTipi As String = txt_sFiyatTipi.Text
        Dim sGramaj As String = txt_sGramaj.Text, sDepo As String = txt_sDepo.Text, sKasa As String = txt_sKasa.Text
        ' Val reads only leading digits and gives 0 when there are none. For example, "12a" gives
        ' 12 and "abc" gives 0.
        Dim nIslem As Integer = Val(txt_nIslem.Text)

        ' The progress window and the hidden index grid are built on the first run only, and later
        ' runs reuse them.
        If Progress Is Nothing Then Progress = New frmProgress
        ' ds_Inter gets one table with seven text columns, bound to a grid that is invisible but
        ' placed on the form with multi-select enabled.
        If GridControl1 Is Nothing Then
            ds_Inter = New DataSet
            ds_Inter.Tables.Add("BTBLINTERPOSIDX")
            For Each sKolon As String In New String() {"IND", "BARKOD", "PLU", "SATIR", "REYON", "GRUP", "OZELKOD"}
                ds_Inter.Tables(0).Columns.Add(sKolon, GetType(String))
            Next
            GridControl1 = New GridControl
            GridView1 = New GridView
            GridControl1.MainView = GridView1
            GridView1.OptionsSelection.MultiSelect = True
            GridControl1.Visible = False
            Me.Controls.Add(GridControl1)
            GridControl1.DataSource = ds_Inter.Tables(0)
        End If

        ' Only these stock-based devices reload dataset1. Customer, sales-reading and turnover
        ' routines leave it holding whatever an earlier run loaded.
        Select Case sCihaz
            Case "INTER", "INTER Değişen Stoklar", "INTER Taksit", "WINCOR", "ESCORT", "CAS LP1", "Dibal", "CAS LP-15R", _
                 "Olivetti LP-15", "Ishida", "Toledo", "Bizerba", "Avery Berkel", "DIGI SM-80", "Zebra Ürün Etiketi"
                Dim fm As New frm_stok_liste_fiyat
                fm.connection = connection
                fm.islemstatus = True
                ' The text in txt_ara is the filter for the stock list. The form is disposed at
                ' once because only the returned dataset is used afterwards.
                dataset1 = fm.stok(txt_ara.Text, "Kod", "Başlar")
                fm.Dispose()
                ' The class codes 5 to 7 (REYON, GRUP, OZELKOD) of each row, from tbStokSinifi.
                For Each sKolon As String In New String() {"sSinifKodu5", "sSinifKodu6", "sSinifKodu7"}
                    dataset1.Tables(0).Columns.Add(sKolon, GetType(String))
                Next
                ' The routines read the text columns with Trim, UCase and "=", which throw on NULL.
                For Each drow As DataRow In dataset1.Tables(0).Rows
                    ' One query runs per stock row. With no tbStokSinifi row the three columns
                    ' stay DBNull, and the loop below turns them into "". With several rows, the
                    ' last one read wins.
                    For Each sinif As DataRow In sorgu_ds("SELECT sSinifKodu5, sSinifKodu6, sSinifKodu7 FROM tbStokSinifi WHERE nStokID = ?", drow("nStokID")).Tables(0).Rows
                        drow("sSinifKodu5") = sinif(0) : drow("sSinifKodu6") = sinif(1) : drow("sSinifKodu7") = sinif(2)
                    Next
                    ' Only string-typed columns are blanked, so numeric NULLs stay DBNull. This
                    ' runs after the class codes are filled, so it also covers the three added
                    ' columns.
                    For Each kolon As DataColumn In dataset1.Tables(0).Columns
                        If kolon.DataType Is GetType(String) AndAlso IsDBNull(drow(kolon)) Then drow(kolon) = ""
                    Next
                Next
        End Select

        ' A device name that matches no Case does nothing, yet the caller still reports the run as
        ' completed.
        Select Case sCihaz
            Case "INTER" : dosyaolusturINTER(sPath, sFile, sFiyatTipi, sGramaj, sDepo)
            Case "INTER Değişen Stoklar" : dosyaolusturINTER_degisen(sPath, sFile, CInt(sFiyatTipi), sGramaj)
            Case "INTER Taksit" : dosyaolusturINTER_uruntaksit(sPath, sFile, sFiyatTipi, sGramaj)
            Case "WINCOR" : dosyaolusturWINCOR(sPath, sFile, sFiyatTipi, sGramaj, sDepo, txt_sEk.Text)
            Case "ESCORT" : dosyaolusturESCORT(sPath, sFile, CInt(sFiyatTipi), sGramaj, txt_urunfile.Text)
            Case "INTER Cariler" : dosyaolusturINTER_cariler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "INTER Cariler 2" : dosyaolusturINTER_cariler2(sPath, sFile, CInt(sFiyatTipi))
            ' ESCORT customers reuse the INTER customer routine, with "Escort" passed where the
            ' register value goes.
            Case "ESCORT Cariler" : dosyaolusturINTER_cariler(sPath, sFile, CInt(sFiyatTipi), "Escort")
            Case "WINCOR Cariler" : dosyaolusturWincor_cariler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "Business Mobile Cariler" : dosyaolustur_BusinessMobile_cariler(sPath, sFile, CInt(sFiyatTipi))
            Case "SambaPos Müşteriler" : dosyaolustur_SambaPos_musteriler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "CAS LP1" : dosyaolusturCASLP1(sPath, sFile, sFiyatTipi, sGramaj, chk_bBarkodlu.Checked)
            Case "Dibal" : dosyaolusturDibal(sPath, sFile, sFiyatTipi, sGramaj)
            Case "CAS LP-15R" : dosyaolusturCASLP15R(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Olivetti LP-15" : dosyaolusturOLIVETTILP15(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Ishida" : dosyaolusturishida(sPath, sFile, sFiyatTipi, sGramaj, chk_bToledo.Checked)
            ' Toledo shares the Ishida routine with its flag forced to True, while the Ishida
            ' entry takes the flag from chk_bToledo.
            Case "Toledo" : dosyaolusturishida(sPath, sFile, sFiyatTipi, sGramaj, True)
            Case "Bizerba" : dosyaolustur_bizerba(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Avery Berkel" : dosyaolustur_AveryBarkel(sPath, sFile, sFiyatTipi, sGramaj)
            Case "DIGI SM-80" : dosyaolusturDIGISM80(sPath, sFile, sFiyatTipi, sGramaj)
            Case "INTER Satış Oku" : intersatisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem)
            ' ESCORT sales reading reuses the INTER reader and passes "escort" in place of the
            ' register from txt_sKasa.
            Case "ESCORT Satış Oku" : intersatisoku(txt_dosya.Text, "escort", sDepo, 1, kullanici, nIslem)
            Case "Siemens Satış Oku" : Simenes_satisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem)
            Case "NCR Satış Oku" : NCR_satisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            Case "SHARP Gün Sonu" : SHARP_GUNSONU(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            Case "HUGIN Gün Sonu" : HUGIN_GUNSONU(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            ' Only this turnover routine gets the file location, and it takes Today as its date.
            Case "INTER Ciro" : INTER_ciro(nIslem, sKasa, 0, 0, sPath, sFile, Today)
            Case "Saatlik Ciro" : INTER_ciro_saatlik(nIslem, sKasa)
            Case "Kasiyer Ciro" : INTER_ciro_KASİYER(nIslem, sKasa)
            Case "KDV Ciro" : INTER_ciro_Kdv(nIslem, sKasa)
            ' Val makes a blank or non-numeric quantity 0.
            Case "Zebra Ürün Etiketi" : zebra_urunetiket_secili(Val(txt_miktar.Text), txt_port.Text, txt_logo.Text)
        End Select
    End Sub

    ''' <summary>
    ''' Folder that stands for the drives and the remote-desktop shares the user types when the
    ''' program does not run on Windows. Empty means the TORLERIO folder in the user's home.
    ''' </summary>
    Public Shared sSurucu As String = Environment.GetEnvironmentVariable("TORLERIO_SURUCU")

    ''' <summary>
    ''' Program that starts a .bat file when the program does not run on Windows (stubs/cmd/cmd).
    ''' Empty means the batch file is only written.
    ''' </summary>
    Public Shared sKomut As String = Environment.GetEnvironmentVariable("TORLERIO_KOMUT")

    ''' <summary>
    ''' On Windows the path is used as typed. Elsewhere "C:\KASA\posgenel\URUN.DAT" becomes
    ''' sSurucu/C/KASA/posgenel/URUN.DAT and "\\tsclient\D\KASA\..." becomes
    ''' sSurucu/tsclient/D/KASA/..., and the folder of the file is created when it is missing.
    ''' </summary>
    Public Shared Function yol(ByVal sYol As String) As String
        ' On Windows the separator is a backslash, so the path is returned untouched and no folder
        ' is created.
        If Path.DirectorySeparatorChar = "\"c Then Return sYol
        Dim s As String = sYol.Replace("\", "/")
        ' A UNC path loses its leading slashes: "\\tsclient\D\KASA" becomes "tsclient/D/KASA".
        If s.StartsWith("//") Then
            s = s.Substring(2)
        ElseIf s.Length > 1 AndAlso s(1) = ":"c Then
            s = UCase(s.Substring(0, 1)) & "/" & s.Substring(2).TrimStart("/"c)
        Else
            ' Relative or already Unix-style paths come back unchanged, and no folder is created
            ' for them.
            Return sYol
        End If
        Dim sKok As String = sSurucu
        ' An unset environment variable gives Nothing, which VB compares equal to "", so it also
        ' falls back to the home folder.
        If sKok = "" Then sKok = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "TORLERIO")
        s = Path.Combine(sKok, s)
        ' CreateDirectory does nothing when the folder exists, so callers can delete and append to
        ' the file without checking the folder first.
        Directory.CreateDirectory(Path.GetDirectoryName(s))
        Return s
    End Function

    ''' <summary>
    ''' Starts a batch file: on Windows itself, elsewhere through sKomut with the file as argument.
    ''' </summary>
    Public Shared Function baslat(ByVal sBat As String) As Process
        ' Returns Nothing when nothing was started: outside Windows with sKomut empty, or when
        ' Process.Start returns False.
        Dim p As New Process
        p.StartInfo.FileName = sBat
        If baslat(p) Then Return p
        Return Nothing
    End Function

    ''' <summary>
    ''' The process is changed in place. Outside Windows the batch file becomes a quoted argument
    ''' and sKomut becomes the program to run. UseShellExecute must be False for
    ''' EnvironmentVariables to be applied, and passing sSurucu lets the started program map drive
    ''' paths the same way yol does.
    ''' </summary>
    Public Shared Function baslat(ByVal p As Process) As Boolean
        If Path.DirectorySeparatorChar <> "\"c Then
            If sKomut = "" Then Return False
            p.StartInfo.Arguments = """" & p.StartInfo.FileName & """"
            p.StartInfo.FileName = sKomut
            p.StartInfo.UseShellExecute = False
            If sSurucu <> "" Then p.StartInfo.EnvironmentVariables("TORLERIO_SURUCU") = sSurucu
        End If
        Return p.Start()
    End Function

    ''' <summary>
    ''' The values in degerler bind to the "?" markers in the order they are given. The result is
    ''' the DataSet that owns the returned table.
    ''' </summary>
    Private Function sorgu_ds(ByVal sql As String, ByVal ParamArray degerler() As Object) As DataSet
        Return frm_stok_envanter.tablo(connection, sql, degerler).DataSet
    End Function

    Private Sub sorgu_calistir(ByVal sql As String, ByVal ParamArray degerler() As Object)
        frm_stok_envanter.calistir(connection, sql, degerler)
    End Sub

    ' The customer accounts (cari) the register files are built from, one row per account.
    Private Const sCariSorgu As String = "SELECT nFirmaID, ISNULL(sKodu, '') AS sKodu, ISNULL(sAciklama, '') AS sAciklama, " & _
        "ISNULL(sAdres1, '') AS sAdres1, ISNULL(sVergiDairesi, '') AS sVergiDairesi, ISNULL(sVergiNo, '') AS sVergiNo, " & _
        "ISNULL(nOzelIskontosu, 0) AS nOzelIskontosu, ISNULL(CAST(nVadeGun AS VARCHAR(10)), '') AS sEhliyetNo, " & _
        "ISNULL(lKrediLimiti, 0) AS lKrediLimiti, " & _
        "ISNULL((SELECT SUM(lBorcTutar - lAlacakTutar) FROM tbFirmaHareketi WHERE tbFirmaHareketi.nFirmaID = tbFirma.nFirmaID), 0) AS lBakiye, " & _
        "ISNULL((SELECT MIN(sIletisimAdresi) FROM tbFirmaIletisimi WHERE tbFirmaIletisimi.nFirmaID = tbFirma.nFirmaID AND sIletisimAraci LIKE ?), '') AS sEvTelefonu, " & _
        "ISNULL(sOzelNot, '') AS sAciklama1, ISNULL(dteKayitTarihi, '19000101') AS dteKayitTarihi FROM tbFirma ORDER BY sKodu"

    ''' <summary>
    ''' "%Tel%" binds the query's only marker, so sEvTelefonu is the lowest contact address whose
    ''' type contains "Tel". Each call runs the query again.
    ''' </summary>
    Function intercariler() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    ''' <summary>
    ''' Returns exactly the same rows as intercariler.
    ''' </summary>
    Function intercariler2() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    Function ds_BusinessMobile_cariler() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    ''' <summary>
    ''' Text ordering sets the line order of CARIKOD.IDX, so "10" sorts before "9".
    ''' </summary>
    Function interbarkodidx() As DataSet
        Return sorgu_ds("SELECT BARKOD, SATIR FROM BTBLINTERPOSIDX ORDER BY BARKOD")
    End Function

    ''' <summary>
    ''' PLU is cast to INT so numbers sort numerically, with "9" before "10". A PLU that is not
    ''' numeric makes the whole query fail.
    ''' </summary>
    Function interpluidx() As DataSet
        Return sorgu_ds("SELECT PLU, SATIR FROM BTBLINTERPOSIDX ORDER BY CAST(PLU AS INT)")
    End Function

End Class
