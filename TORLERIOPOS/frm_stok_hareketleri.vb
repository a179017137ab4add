''' <summary>
''' Stok hareketleri: açanın verdiği stok kodunun (musterino) fiş satırları; sec_firma işaretliyse
''' yalnız nFirmaID'nin fişleri, sec_giris ile yalnız girişler ya da çıkışlar.
''' </summary>
Public Class frm_stok_hareketleri
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' musterino is the stock code matched against tbStok.sKodu. nFirmaID is read only while the
    ''' Firma box is checked.
    ''' </summary>
    Public firmano, donemno, connection, musterino, nFirmaID, kullanici As Object
    Friend WithEvents Label1 As New DevExpress.XtraEditors.LabelControl
    Friend WithEvents sec_firma As New DevExpress.XtraEditors.CheckEdit
    Friend WithEvents sec_giris As New DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControl1 As New DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As New DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents collGirisFiyat, collCikisFiyat, collBrutFiyat, collBrutTutar, colnKdvOrani, collIskontoTutari, colnGirisCikis As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MenuItem16 As New System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As New System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As New System.Windows.Forms.MenuItem

    Public Sub New()
        GridControl1.MainView = GridView1
        GridView1.GridControl = GridControl1
        GridView1.OptionsBehavior.Editable = False
        GridControl1.Dock = DockStyle.Fill
        ' Columns are created by field name before any data arrives. Each name must match an alias
        ' returned by dataload's query, or the column stays empty.
        For Each alan As String In New String() {"dteFisTarihi", "sFisTipi", "lFisNo", "sDepo", "lGirisMiktar1", "lCikisMiktar1"}
            GridView1.Columns.AddVisible(alan)
        Next
        collGirisFiyat = GridView1.Columns.AddVisible("lGirisFiyat")
        collCikisFiyat = GridView1.Columns.AddVisible("lCikisFiyat")
        collBrutFiyat = GridView1.Columns.AddVisible("lBrutFiyat")
        collBrutTutar = GridView1.Columns.AddVisible("lBrutTutar")
        colnKdvOrani = GridView1.Columns.AddVisible("nKdvOrani")
        collIskontoTutari = GridView1.Columns.AddVisible("lIskontoTutari")
        colnGirisCikis = GridView1.Columns.AddVisible("nGirisCikis")
        Dim ust As New DevExpress.XtraEditors.PanelControl
        ust.Dock = DockStyle.Top
        ust.Height = 48
        Label1.Location = New Point(8, 6)
        Label1.Text = "Stok Hareketleri"
        sec_firma.Properties.Caption = "Firma"
        sec_firma.Location = New Point(300, 4)
        ' [Tümü] is the starting choice and adds no movement condition in dataload.
        sec_giris.Properties.Items.AddRange(New Object() {"[Tümü]", "Giriş", "Çıkış"})
        sec_giris.Location = New Point(300, 24)
        sec_giris.Text = "[Tümü]"
        ust.Controls.AddRange(New Control() {Label1, sec_firma, sec_giris})
        Controls.Add(GridControl1)
        Controls.Add(ust)
        ClientSize = New Size(640, 400)
        Name = "frm_stok_hareketleri"
        Text = "Stok Hareketleri"
    End Sub

    Private Sub frm_stok_hareketleri_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        dataload()
    End Sub

    Private Sub dataload()
        ' Unit prices are amount divided by quantity. NULLIF turns a zero quantity into NULL, so a
        ' line with 0 out shows a NULL lCikisFiyat instead of failing. A line with lGirisTutar 50
        ' over 10 in shows 5. The LEFT join keeps detail lines that have no master row, with empty
        ' master columns.
        Dim sql As String = "SELECT tbStokFisiMaster.dteFisTarihi, tbStokFisiMaster.sFisTipi, tbStokFisiMaster.lFisNo, tbStokFisiDetayi.sDepo, tbStokFisiDetayi.lGirisMiktar1, tbStokFisiDetayi.lCikisMiktar1, " & _
            "tbStokFisiDetayi.lGirisTutar / NULLIF(tbStokFisiDetayi.lGirisMiktar1, 0) AS lGirisFiyat, tbStokFisiDetayi.lCikisTutar / NULLIF(tbStokFisiDetayi.lCikisMiktar1, 0) AS lCikisFiyat, " & _
            "tbStokFisiDetayi.lBrutTutar / NULLIF(tbStokFisiDetayi.lGirisMiktar1 + tbStokFisiDetayi.lCikisMiktar1, 0) AS lBrutFiyat, tbStokFisiDetayi.lBrutTutar, tbStokFisiDetayi.nKdvOrani, tbStokFisiDetayi.lIskontoTutari, tbStokFisiMaster.nGirisCikis " & _
            "FROM tbStokFisiDetayi INNER JOIN tbStok ON tbStokFisiDetayi.nStokID = tbStok.nStokID LEFT OUTER JOIN tbStokFisiMaster ON tbStokFisiDetayi.nStokFisiID = tbStokFisiMaster.nStokFisiID " & _
            "WHERE tbStok.sKodu = ?"
        ' The texts must equal the combo items exactly; any other text leaves both directions in.
        If sec_giris.Text = "Giriş" Then sql = sql & " AND tbStokFisiDetayi.lGirisMiktar1 <> 0"
        If sec_giris.Text = "Çıkış" Then sql = sql & " AND tbStokFisiDetayi.lCikisMiktar1 <> 0"
        ' The firm condition is appended after the movement filter, so its "?" comes second and
        ' matches nFirmaID's place in the values. Because it tests a master column, it also drops
        ' the lines without a master row that the LEFT join kept.
        If sec_firma.Checked Then
            GridControl1.DataSource = frm_stok_envanter.tablo(connection, sql & " AND tbStokFisiMaster.nFirmaID = ? ORDER BY tbStokFisiMaster.dteFisTarihi", musterino, nFirmaID)
        Else
            GridControl1.DataSource = frm_stok_envanter.tablo(connection, sql & " ORDER BY tbStokFisiMaster.dteFisTarihi", musterino)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both controls. The Visible check stops changes made while the form is
    ''' still hidden, such as the default combo text set in the constructor, from querying the
    ''' database. Load does the first fill.
    ''' </summary>
    Private Sub sec_giris_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles sec_giris.SelectedIndexChanged, sec_firma.CheckedChanged
        If Visible Then dataload()
    End Sub
End Class
