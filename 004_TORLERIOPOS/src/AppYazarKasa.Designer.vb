Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TORLERIO.Tests.VB")>

Partial Public Class AppYazarKasa

    Public kullanici As Object = ""

    Friend WithEvents cmb_cihaz As ComboBox
    Friend WithEvents txt_sPath, txt_sFile, txt_sFiyatTipi, txt_sGramaj, txt_sDepo, txt_sEk, txt_urunfile, txt_sKasa As TextBox
    Friend WithEvents txt_ara, txt_dosya, txt_nIslem, txt_miktar, txt_port, txt_logo As TextBox
    Friend WithEvents chk_bBarkodlu, chk_bToledo As CheckBox
    Friend WithEvents btn_dosya, btn_Calistir As Button
    Friend WithEvents lbl_durum As Label

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim tablo As New TableLayoutPanel
        tablo.ColumnCount = 2
        tablo.AutoSize = True
        tablo.Dock = DockStyle.Fill
        cmb_cihaz = New ComboBox
        cmb_cihaz.DropDownStyle = ComboBoxStyle.DropDownList
        cmb_cihaz.Width = 260
        cmb_cihaz.Items.AddRange(New Object() {"INTER", "INTER Değişen Stoklar", "INTER Taksit", "WINCOR", "ESCORT", _
            "INTER Cariler", "INTER Cariler 2", "ESCORT Cariler", "WINCOR Cariler", "Business Mobile Cariler", "SambaPos Müşteriler", _
            "CAS LP1", "Dibal", "CAS LP-15R", "Olivetti LP-15", "Ishida", "Toledo", "Bizerba", "Avery Berkel", "DIGI SM-80", _
            "INTER Satış Oku", "ESCORT Satış Oku", "Siemens Satış Oku", "NCR Satış Oku", "SHARP Gün Sonu", "HUGIN Gün Sonu", _
            "INTER Ciro", "Saatlik Ciro", "Kasiyer Ciro", "KDV Ciro", "Zebra Ürün Etiketi"})
        cmb_cihaz.SelectedIndex = 0
        txt_sPath = New TextBox : txt_sPath.Text = "C"
        txt_sFile = New TextBox : txt_sFile.Text = "\KASA"
        txt_sFiyatTipi = New TextBox : txt_sFiyatTipi.Text = "1"
        txt_sGramaj = New TextBox : txt_sGramaj.Text = "27"
        txt_sDepo = New TextBox : txt_sDepo.Text = "" & sDepo
        txt_sEk = New TextBox
        txt_urunfile = New TextBox : txt_urunfile.Text = "URUN.DAT"
        txt_sKasa = New TextBox
        txt_ara = New TextBox
        txt_dosya = New TextBox
        txt_nIslem = New TextBox : txt_nIslem.Text = "1"
        txt_miktar = New TextBox : txt_miktar.Text = "1"
        txt_port = New TextBox : txt_port.Text = "LPT1"
        txt_logo = New TextBox
        chk_bBarkodlu = New CheckBox : chk_bBarkodlu.Text = "Barkodlu"
        chk_bToledo = New CheckBox : chk_bToledo.Text = "Toledo"
        btn_dosya = New Button : btn_dosya.Text = "Dosya Seç..." : btn_dosya.AutoSize = True
        btn_Calistir = New Button : btn_Calistir.Text = "Çalıştır" : btn_Calistir.AutoSize = True
        lbl_durum = New Label : lbl_durum.AutoSize = True
        Dim satirlar As Object(,) = { _
            {"Cihaz / İşlem", cmb_cihaz}, {"Sürücü (sPath)", txt_sPath}, {"Klasör / Dosya (sFile)", txt_sFile}, _
            {"Fiyat Tipi", txt_sFiyatTipi}, {"Gramaj Öneki", txt_sGramaj}, {"Depo / Mağaza", txt_sDepo}, {"Dosya Eki (sEk)", txt_sEk}, _
            {"Ürün Dosyası", txt_urunfile}, {"Kasa", txt_sKasa}, {"", chk_bBarkodlu}, {"", chk_bToledo}, _
            {"Stok Kodu (Başlar)", txt_ara}, {"Satış Dosyası", txt_dosya}, {"", btn_dosya}, {"İşlem (nIslem)", txt_nIslem}, _
            {"Etiket Adedi", txt_miktar}, {"Yazıcı Portu", txt_port}, {"Logo", txt_logo}, {"", btn_Calistir}, {"", lbl_durum}}
        For i As Integer = 0 To satirlar.GetLength(0) - 1
            Dim lbl As New Label
            lbl.Text = satirlar(i, 0)
            lbl.AutoSize = True
            tablo.Controls.Add(lbl, 0, i)
            tablo.Controls.Add(satirlar(i, 1), 1, i)
            If TypeOf satirlar(i, 1) Is TextBox Then satirlar(i, 1).Width = 260
        Next
        Me.Controls.Add(tablo)
        Me.Text = "Yazar Kasa Entegrasyonu"
        Me.AutoSize = True
        Me.AcceptButton = btn_Calistir
    End Sub

    Private Sub btn_dosya_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_dosya.Click
        Dim dlg As New OpenFileDialog
        If dlg.ShowDialog(Me) = DialogResult.OK Then txt_dosya.Text = dlg.FileName
    End Sub

    Private Sub btn_Calistir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Calistir.Click
        lbl_durum.Text = Sorgu_sDil("Lütfen Bekleyiniz...", sDil)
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
        Dim sPath As String = txt_sPath.Text, sFile As String = txt_sFile.Text, sFiyatTipi As String = txt_sFiyatTipi.Text
        Dim sGramaj As String = txt_sGramaj.Text, sDepo As String = txt_sDepo.Text, sKasa As String = txt_sKasa.Text
        Dim nIslem As Integer = Val(txt_nIslem.Text)

        If Progress Is Nothing Then Progress = New frmProgress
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

        Select Case sCihaz
            Case "INTER", "INTER Değişen Stoklar", "INTER Taksit", "WINCOR", "ESCORT", "CAS LP1", "Dibal", "CAS LP-15R", _
                 "Olivetti LP-15", "Ishida", "Toledo", "Bizerba", "Avery Berkel", "DIGI SM-80", "Zebra Ürün Etiketi"
                Dim fm As New frm_stok_liste_fiyat
                fm.connection = connection
                fm.islemstatus = True
                dataset1 = fm.stok(txt_ara.Text, "Kod", "Başlar")
                fm.Dispose()
                ' The routines read the text columns with Trim, UCase and "=", which throw on NULL.
                For Each drow As DataRow In dataset1.Tables(0).Rows
                    For Each kolon As DataColumn In dataset1.Tables(0).Columns
                        If kolon.DataType Is GetType(String) AndAlso IsDBNull(drow(kolon)) Then drow(kolon) = ""
                    Next
                Next
        End Select

        Select Case sCihaz
            Case "INTER" : dosyaolusturINTER(sPath, sFile, sFiyatTipi, sGramaj, sDepo)
            Case "INTER Değişen Stoklar" : dosyaolusturINTER_degisen(sPath, sFile, CInt(sFiyatTipi), sGramaj)
            Case "INTER Taksit" : dosyaolusturINTER_uruntaksit(sPath, sFile, sFiyatTipi, sGramaj)
            Case "WINCOR" : dosyaolusturWINCOR(sPath, sFile, sFiyatTipi, sGramaj, sDepo, txt_sEk.Text)
            Case "ESCORT" : dosyaolusturESCORT(sPath, sFile, CInt(sFiyatTipi), sGramaj, txt_urunfile.Text)
            Case "INTER Cariler" : dosyaolusturINTER_cariler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "INTER Cariler 2" : dosyaolusturINTER_cariler2(sPath, sFile, CInt(sFiyatTipi))
            Case "ESCORT Cariler" : dosyaolusturINTER_cariler(sPath, sFile, CInt(sFiyatTipi), "Escort")
            Case "WINCOR Cariler" : dosyaolusturWincor_cariler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "Business Mobile Cariler" : dosyaolustur_BusinessMobile_cariler(sPath, sFile, CInt(sFiyatTipi))
            Case "SambaPos Müşteriler" : dosyaolustur_SambaPos_musteriler(sPath, sFile, CInt(sFiyatTipi), sKasa)
            Case "CAS LP1" : dosyaolusturCASLP1(sPath, sFile, sFiyatTipi, sGramaj, chk_bBarkodlu.Checked)
            Case "Dibal" : dosyaolusturDibal(sPath, sFile, sFiyatTipi, sGramaj)
            Case "CAS LP-15R" : dosyaolusturCASLP15R(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Olivetti LP-15" : dosyaolusturOLIVETTILP15(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Ishida" : dosyaolusturishida(sPath, sFile, sFiyatTipi, sGramaj, chk_bToledo.Checked)
            Case "Toledo" : dosyaolusturishida(sPath, sFile, sFiyatTipi, sGramaj, True)
            Case "Bizerba" : dosyaolustur_bizerba(sPath, sFile, sFiyatTipi, sGramaj)
            Case "Avery Berkel" : dosyaolustur_AveryBarkel(sPath, sFile, sFiyatTipi, sGramaj)
            Case "DIGI SM-80" : dosyaolusturDIGISM80(sPath, sFile, sFiyatTipi, sGramaj)
            Case "INTER Satış Oku" : intersatisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem)
            Case "ESCORT Satış Oku" : intersatisoku(txt_dosya.Text, "escort", sDepo, 1, kullanici, nIslem)
            Case "Siemens Satış Oku" : Simenes_satisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem)
            Case "NCR Satış Oku" : NCR_satisoku(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            Case "SHARP Gün Sonu" : SHARP_GUNSONU(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            Case "HUGIN Gün Sonu" : HUGIN_GUNSONU(txt_dosya.Text, sKasa, sDepo, 1, kullanici, nIslem, sGramaj)
            Case "INTER Ciro" : INTER_ciro(nIslem, sKasa, 0, 0, sPath, sFile, Today)
            Case "Saatlik Ciro" : INTER_ciro_saatlik(nIslem, sKasa)
            Case "Kasiyer Ciro" : INTER_ciro_KASİYER(nIslem, sKasa)
            Case "KDV Ciro" : INTER_ciro_Kdv(nIslem, sKasa)
            Case "Zebra Ürün Etiketi" : zebra_urunetiket_secili(Val(txt_miktar.Text), txt_port.Text, txt_logo.Text)
        End Select
    End Sub

End Class
