Imports TORLERIO_POS.KeyCode
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Management
Imports System.Net.Dns
Imports System.Net.IPAddress
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Partial Public Class frm_musteri_kart
    Inherits DevExpress.XtraEditors.XtraForm
    Public firmano
    Public donemno

#Region "Personal"
    Private Sub tbSinif(tablo As String)
        Dim a As New frm_tbSinif
        a.firmano = firmano
        a.donemno = donemno
        a.connection = connection
        a.kullanici = kullanici
        a.Table = tablo
        ' Permission is checked against the editor form's Name; without it, nothing opens and
        ' nothing reloads.
        If yetki_kontrol(kullanici, a.Name, True, 0) Then
            a.ShowDialog()
            ' ShowDialog blocks, so this reload runs only after the editor closes.
            Dataload_tbMusteriSinifi(nMusteriID)
        End If
    End Sub
#End Region

#Region "Kart"
    Private Sub frm_musteri_kart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A new customer (nMusteriID 0) is saved first with empty fields; every section then loads
        ' as for an existing one.
        If Val(nMusteriID & "") = 0 Then nMusteriID = tbMusteri_kaydet_yeni(sDepo, lKodu, "", "", 0, 0, Today, 0, 0, "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 0, #1/1/1900#, #1/1/1900#, "", "", "", "", kullanici, Now, "", "", "", "", "", "", "", "")
        dataload(nMusteriID)
        GridControl2.DataSource = ds_tbMusteri.Tables(0)
        GridControl7.DataSource = ds_tbMusteriKredisi.Tables(0)
        GridControl8.DataSource = ds_tbMusteriKefil1.Tables(0)
        GridControl9.DataSource = ds_tbMusteriKefil2.Tables(0)
        GridControl10.DataSource = ds_tbMusteriNufusu.Tables(0)
        GridControl11.DataSource = ds_tbMusteriSinifi.Tables(0)
        ' The keys of the lists that are edited in place are not typed over.
        For Each kolon In {GridView11.Columns("nMusteriID"), GridView3.Columns("nMusteriID"), GridView6.Columns("nMusteriID"), GridView6.Columns("nMusteriResimID")}
            kolon.OptionsColumn.AllowEdit = False
        Next
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' A cell still being typed in reaches its row only when its editor is posted.
        For Each gorunum In {GridView2, GridView7, GridView8, GridView9, GridView10, GridView11, GridView3, GridView6}
            gorunum.PostEditor()
        Next
        kaydet_tumu()
    End Sub

    ' Adds a row to the list on the open page (Çocuklar).
    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        If XtraTabControl1.SelectedTabPage Is XtraTabPage9 Then tbMusteriCocugu_ekle()
    End Sub

    ' Deletes the focused row of the list on the open page, after confirmation.
    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        If XtraTabControl1.SelectedTabPage Is XtraTabPage7 Then
            tbMuseriKarti_Satir_sil()
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage8 Then
            tbMuseriEkKart_Satir_sil()
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage9 Then
            tbMusteriCocugu_Satir_sil()
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage10 Then
            tbMusteriOzelNot_Satir_sil()
        ElseIf XtraTabControl1.SelectedTabPage Is XtraTabPage11 Then
            tbMusteriResim_Satir_sil()
        End If
    End Sub
#End Region

#Region "Sınıf"
    Private Sub BarButtonItem12_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem12.ItemClick
        tbSinif("tbMSinif")
    End Sub
#End Region

End Class
