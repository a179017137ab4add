<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TORLERIO.Tests.VB")>

Partial Public Class AppYazarKasa

    Public kullanici As Object = KeyCode.kullanici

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

End Class
