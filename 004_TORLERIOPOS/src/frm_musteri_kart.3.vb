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

#Region "Sınıf"
    Private Sub BarButtonItem12_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem12.ItemClick
        tbSinif("tbMSinif")
    End Sub
#End Region

End Class
