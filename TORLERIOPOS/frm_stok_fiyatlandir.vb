''' <summary>
''' Stok fiyatlandırma: açanın verdiği stoğun her fiyat tipindeki fiyatı; değişenler Kaydet ile yazılır.
''' </summary>
Public Class frm_stok_fiyatlandir
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' connection and nStokID drive both loading and saving. kullanici is stored with every saved
    ''' price, and sKodu names the window.
    ''' </summary>
    Public firmano, donemno, connection, nStokID, sModel, sKodu, sRenk, sBeden, sKavala, kullanici As Object
    Friend WithEvents txt_musteriNo As New DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridControl1 As New DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As New DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SimpleButton1 As New DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As New DevExpress.XtraEditors.SimpleButton

    Public Sub New()
        GridControl1.MainView = GridView1
        GridView1.GridControl = GridControl1
        GridControl1.Dock = DockStyle.Fill
        Dim alt As New DevExpress.XtraEditors.PanelControl
        alt.Dock = DockStyle.Bottom
        alt.Height = 36
        txt_musteriNo.Location = New Point(8, 8) : txt_musteriNo.Size = New Size(160, 20)
        txt_musteriNo.Properties.ReadOnly = True
        SimpleButton1.Text = "&Kaydet"
        SimpleButton1.Location = New Point(220, 6) : SimpleButton1.Size = New Size(75, 24)
        SimpleButton2.Text = "&Vazgeç"
        SimpleButton2.Location = New Point(300, 6) : SimpleButton2.Size = New Size(75, 24)
        alt.Controls.AddRange(New Control() {txt_musteriNo, SimpleButton1, SimpleButton2})
        Controls.Add(GridControl1)
        Controls.Add(alt)
        ClientSize = New Size(384, 300)
        Name = "frm_stok_fiyatlandir"
        Text = "Stok Fiyatlandır"
    End Sub

    Private Sub frm_stok_fiyatlandir_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = Text & " - " & sKodu
        ' Every price type gets a row even when this stock has no stored price for it. ISNULL
        ' shows such a type as 0, so a price can be typed in. The subquery expects at most one
        ' tbStokFiyati row per stock and type.
        GridControl1.DataSource = frm_stok_envanter.tablo(connection, "SELECT tbFiyatTipi.sFiyatTipi, tbFiyatTipi.sAciklama, ISNULL((SELECT lFiyat FROM tbStokFiyati WHERE nStokID = ? AND sFiyatTipi = tbFiyatTipi.sFiyatTipi), 0) AS lFiyat FROM tbFiyatTipi ORDER BY tbFiyatTipi.sFiyatTipi", nStokID)
        ' Only lFiyat is left editable.
        GridView1.Columns("sFiyatTipi").OptionsColumn.AllowEdit = False
        GridView1.Columns("sAciklama").OptionsColumn.AllowEdit = False
    End Sub

    Private Sub SimpleButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SimpleButton1.Click
        For Each dr As DataRow In CType(GridControl1.DataSource, DataTable).Rows
            ' Only rows the user edited are written, so an untouched grid saves nothing. Changing
            ' a type from 0 to 12.5 replaces its row with one holding 12.5.
            If dr.RowState = DataRowState.Modified Then
                ' Deleting before inserting covers both cases: a type that already had a price,
                ' and one that showed 0 because it had none.
                frm_stok_envanter.calistir(connection, "DELETE FROM tbStokFiyati WHERE nStokID = ? AND sFiyatTipi = ?", nStokID, dr("sFiyatTipi"))
                ' Today gives the price's fixing date without a time, and Now gives the record
                ' time.
                frm_stok_envanter.calistir(connection, "INSERT INTO tbStokFiyati (nStokID, sFiyatTipi, lFiyat, dteFiyatTespitTarihi, sKullaniciAdi, dteKayitTarihi) VALUES (?, ?, ?, ?, ?, ?)", nStokID, dr("sFiyatTipi"), dr("lFiyat"), Today, kullanici, Now)
            End If
        Next
        Me.Close()
    End Sub

    Private Sub SimpleButton2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub
End Class
