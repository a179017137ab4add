''' <summary>
''' Ana menü: programın başlangıç formu. Her giriş kendi ekranını, açanların başka yerde verdiği
''' public alanlarla (connection, firmano, donemno, kullanici ...) açar.
''' </summary>
Public Class frm_ana
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Untyped values read from My.Settings in New and copied onto each screen just before it
    ''' opens. A screen keeps what it got, so changing them later affects only screens opened
    ''' afterwards.
    ''' </summary>
    Public connection, connection_resmi, connection_resmi1, firmano, donemno, kullanici As Object
    Friend WithEvents MenuStrip1 As New MenuStrip
    Friend WithEvents mnuStok As New ToolStripMenuItem("Stok")
    Friend WithEvents mnuStokListeFiyat As New ToolStripMenuItem("Stok Fiyat Listesi")
    Friend WithEvents mnuStok_Zeka As New ToolStripMenuItem("Stok Zeka")
    Friend WithEvents mnuStokKartKisa As New ToolStripMenuItem("Stok Kayıt...")
    Friend WithEvents mnuMusteri As New ToolStripMenuItem("Müşteri")
    Friend WithEvents mnuMusteriListe As New ToolStripMenuItem("Müşteri Listesi")
    Friend WithEvents mnuMusteriKart As New ToolStripMenuItem("Yeni Müşteri")
    Friend WithEvents mnuTbSinif As New ToolStripMenuItem("Sınıf Tanımları")
    Friend WithEvents mnuMuhasebe As New ToolStripMenuItem("Muhasebe")
    Friend WithEvents mnuFirmaListe As New ToolStripMenuItem("Firma Listesi")
    Friend WithEvents mnuCariHareketler As New ToolStripMenuItem("Cari Hareketler (Detaylı)")
    Friend WithEvents mnuFaturaKalemleriSilinen As New ToolStripMenuItem("Silinen Fatura Kalemleri")
    Friend WithEvents mnuStokKarlilik As New ToolStripMenuItem("Stok Karlılık Analizi")
    Friend WithEvents mnuMizan As New ToolStripMenuItem("Mizan")
    Friend WithEvents mnuMuhasebeEntegreToplu As New ToolStripMenuItem("Toplu Muhasebe Entegrasyonu")
    Friend WithEvents mnuStokMuhasebeEntegrasyon As New ToolStripMenuItem("Stok Muhasebe Entegrasyonu")
    Friend WithEvents mnuAraclar As New ToolStripMenuItem("Araçlar")
    Friend WithEvents mnuYazarKasa As New ToolStripMenuItem("Yazar Kasa Entegrasyonu")
    Friend WithEvents mnuSistemBilgisi As New ToolStripMenuItem("Sistem Bilgisi")
    Friend WithEvents mnuRegister As New ToolStripMenuItem("Bileşen Kaydet...")

    Public Sub New()
        ' Builds the four top menus. Each item is a WithEvents field, so its Click handler below
        ' is attached through its Handles clause.
        MenuStrip1.Items.AddRange(New ToolStripItem() {mnuStok, mnuMusteri, mnuMuhasebe, mnuAraclar})
        mnuMuhasebe.DropDownItems.AddRange(New ToolStripItem() {mnuFirmaListe, mnuCariHareketler, mnuFaturaKalemleriSilinen, mnuStokKarlilik, mnuMizan, mnuMuhasebeEntegreToplu, mnuStokMuhasebeEntegrasyon})
        mnuStok.DropDownItems.AddRange(New ToolStripItem() {mnuStokListeFiyat, mnuStok_Zeka, mnuStokKartKisa})
        mnuMusteri.DropDownItems.AddRange(New ToolStripItem() {mnuMusteriListe, mnuMusteriKart, mnuTbSinif})
        mnuAraclar.DropDownItems.AddRange(New ToolStripItem() {mnuYazarKasa, mnuSistemBilgisi, mnuRegister})
        Me.Controls.Add(MenuStrip1)
        Me.MainMenuStrip = MenuStrip1
        ' Required for ac, which sets each opened screen's MdiParent to this form; a parent that
        ' is not an MDI container would make that assignment throw.
        Me.IsMdiContainer = True
        Me.ClientSize = New Size(800, 550)
        Me.Name = "frm_ana"
        Me.Text = "TORLERIO POS"
        ' Ayarlar: bağlantı, kullanıcı, firma, dönem; KeyCode'un değerleri de buradan dolar.
        connection = My.Settings.connection
        connection_resmi = My.Settings.connection_resmi
        connection_resmi1 = My.Settings.connection_resmi1
        firmano = My.Settings.firmano
        donemno = My.Settings.donemno
        kullanici = My.Settings.kullanici
        ' Filled in the constructor, so KeyCode already holds these values before any menu item
        ' can open a screen.
        KeyCode.connection = connection : KeyCode.firmano = firmano : KeyCode.donemno = donemno
        KeyCode.kullanici = kullanici
        KeyCode.sDil = My.Settings.sDil
        KeyCode.sDepo = My.Settings.sDepo
    End Sub

    ''' <summary>
    ''' Opens the screen inside the main window if the user may open it.
    ''' </summary>
    Private Sub ac(ByVal frm As Form)
        ' The permission check keys on the user and frm.Name. When it fails, the screen has been
        ' built but is neither shown nor given a parent.
        If Not yetki_kontrol(kullanici, frm.Name, True, 0) Then Return
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub mnuStokListeFiyat_Click(sender As Object, e As EventArgs) Handles mnuStokListeFiyat.Click
        ' Each handler below builds its screen, sets the public fields that screen reads, then
        ' passes it to ac.
        Dim frm As New frm_stok_liste_fiyat
        frm.connection = connection
        ac(frm)
    End Sub

    Private Sub mnuStok_Zeka_Click(sender As Object, e As EventArgs) Handles mnuStok_Zeka.Click
        Dim frm As New frm_stok
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        frm.aktif = 1
        ac(frm)
    End Sub

    Private Sub mnuStokKartKisa_Click(sender As Object, e As EventArgs) Handles mnuStokKartKisa.Click
        Dim frm As New frm_stok_kart_kisa
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        ac(frm)
    End Sub

    Private Sub mnuMusteriListe_Click(sender As Object, e As EventArgs) Handles mnuMusteriListe.Click
        Dim frm As New frm_musteri_liste
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        ac(frm)
    End Sub

    Private Sub mnuMusteriKart_Click(sender As Object, e As EventArgs) Handles mnuMusteriKart.Click
        Dim frm As New frm_musteri_kart
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        ' An ID of 0 with an empty code makes frm_musteri_kart save a new empty customer in its
        ' Load and then edit that row.
        frm.nMusteriID = 0 : frm.lKodu = ""
        ac(frm)
    End Sub

    Private Sub mnuTbSinif_Click(sender As Object, e As EventArgs) Handles mnuTbSinif.Click
        Dim frm As New frm_tbSinif
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        ' Table picks which class table the editor works on; the customer card opens the same
        ' editor with tbMSinif.
        frm.Table = "tbSSinif5"
        ac(frm)
    End Sub

    ''' <summary>
    ''' One handler serves the seven accounting items, and sender tells them apart. frm is Object,
    ''' so the field assignments after the If are late bound, and a screen lacking one of those
    ''' members fails at run time with MissingMemberException.
    ''' </summary>
    Private Sub mnuMuhasebe_Click(sender As Object, e As EventArgs) Handles mnuFirmaListe.Click, mnuCariHareketler.Click, mnuFaturaKalemleriSilinen.Click, mnuStokKarlilik.Click, mnuMizan.Click, mnuMuhasebeEntegreToplu.Click, mnuStokMuhasebeEntegrasyon.Click
        Dim frm As Object
        If sender Is mnuFirmaListe Then
            frm = New TORLERIO.frm_firma_liste_yeni
        ElseIf sender Is mnuCariHareketler Then
            frm = New TORLERIO.frm_cari_hareketler_detayli
        ElseIf sender Is mnuFaturaKalemleriSilinen Then
            frm = New TORLERIO.frm_fatura_kalemleri_silinen
            ' Only the screen of mnuFaturaKalemleriSilinen receives the two Resmi connections.
            frm.connection_resmi = connection_resmi : frm.connection_resmi1 = connection_resmi1
        ElseIf sender Is mnuStokKarlilik Then
            frm = New TORLERIO.frm_stok_karlilik_analizli
        ElseIf sender Is mnuMizan Then
            frm = New TORLERIO.frm_tbMizan
        ElseIf sender Is mnuMuhasebeEntegreToplu Then
            frm = New TORLERIO.frm_tbMuhasebe_Entegre_Toplu
        Else
            ' Reached only for mnuStokMuhasebeEntegrasyon, the one item of the Handles list not
            ' tested above.
            frm = New TORLERIO.frm_tbStokMuhasebeEntegrasyon
        End If
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        ac(frm)
    End Sub

    Private Sub mnuYazarKasa_Click(sender As Object, e As EventArgs) Handles mnuYazarKasa.Click
        AppYazarKasa.connection = connection
        ac(New AppYazarKasa)
    End Sub

    Private Sub mnuSistemBilgisi_Click(sender As Object, e As EventArgs) Handles mnuSistemBilgisi.Click
        Dim frm As New BARKOD_INSTALL.Form2
        ' The system information screen takes its connection string through sBaglanti.
        frm.sBaglanti = connection
        ac(frm)
    End Sub

    Private Sub mnuRegister_Click(sender As Object, e As EventArgs) Handles mnuRegister.Click
        ' Nothing is registered unless the user picks a file and presses OK.
        Dim dlg As New OpenFileDialog
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ' Register returns a status code. The message shows the code and, after CInt and a
            ' cast to stRegisterStatus, its enum name; for a value outside the enum, that name is
            ' just the number again.
            Dim sonuc As Object = BARKOD_DATABASE.Module1.Register(dlg.FileName)
            MsgBox(dlg.FileName & vbNewLine & sonuc & " " & CType(CInt(sonuc), BARKOD_DATABASE.Module1.stRegisterStatus).ToString, MsgBoxStyle.Information)
        End If
    End Sub
End Class
