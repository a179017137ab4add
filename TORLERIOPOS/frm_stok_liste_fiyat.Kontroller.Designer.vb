Partial Class frm_stok_liste_fiyat
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents sec_bPasif As DevExpress.XtraEditors.CheckEdit

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim colsKodu As New DevExpress.XtraGrid.Columns.GridColumn
        Dim colsAciklama As New DevExpress.XtraGrid.Columns.GridColumn
        Dim colsBarkod As New DevExpress.XtraGrid.Columns.GridColumn
        Dim colsRenk As New DevExpress.XtraGrid.Columns.GridColumn
        Dim colMevcut As New DevExpress.XtraGrid.Columns.GridColumn
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.Label1 = New DevExpress.XtraEditors.LabelControl
        Me.Label2 = New DevExpress.XtraEditors.LabelControl
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.sec_konum = New DevExpress.XtraEditors.ComboBoxEdit
        Me.sec_kriter = New DevExpress.XtraEditors.ComboBoxEdit
        Me.txt_ara = New DevExpress.XtraEditors.TextEdit
        Me.sec_bPasif = New DevExpress.XtraEditors.CheckEdit
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.sec_renk = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.colSinif1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif4 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif7 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif8 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif9 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSinif10 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT4 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFIYAT6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.BarManager1 = New DevExpress.XtraBars.BarManager
        Me.ps = New DevExpress.XtraPrinting.PrintingSystem
        Me.printlink1 = New DevExpress.XtraPrinting.PrintableComponentLink
        Me.DataSet1 = New System.Data.DataSet
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.Label2)
        Me.PanelControl1.Controls.Add(Me.Label1)
        Me.PanelControl1.Controls.Add(Me.PictureBox1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(784, 40)
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Size = New System.Drawing.Size(40, 40)
        Me.Label1.Location = New System.Drawing.Point(48, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Stok Fiyat Listesi"
        Me.Label2.Location = New System.Drawing.Point(48, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = ""
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.sec_konum)
        Me.GroupControl1.Controls.Add(Me.sec_kriter)
        Me.GroupControl1.Controls.Add(Me.txt_ara)
        Me.GroupControl1.Controls.Add(Me.SimpleButton3)
        Me.GroupControl1.Controls.Add(Me.sec_bPasif)
        Me.GroupControl1.Controls.Add(Me.SimpleButton1)
        Me.GroupControl1.Controls.Add(Me.SimpleButton2)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(784, 52)
        Me.GroupControl1.Text = "Ara"
        Me.sec_konum.Location = New System.Drawing.Point(6, 24)
        Me.sec_konum.Name = "sec_konum"
        Me.sec_konum.Size = New System.Drawing.Size(90, 20)
        Me.sec_konum.Properties.Items.AddRange(New Object() {"Kod", "Ad", "Barkod", "Gelişmiş", "Sınıf1", "Sınıf2", "Sınıf3", "Sınıf4", "Sınıf5", "Sınıf6", "Sınıf7", "Sınıf8", "Sınıf9", "Sınıf10", "Sınıf11", "Sınıf12", "Sınıf13", "Sınıf14", "Sınıf15"})
        Me.sec_konum.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.sec_kriter.Location = New System.Drawing.Point(100, 24)
        Me.sec_kriter.Name = "sec_kriter"
        Me.sec_kriter.Size = New System.Drawing.Size(80, 20)
        Me.sec_kriter.Properties.Items.AddRange(New Object() {"Başlar", "Biter", "İçerir", "Boş", "Dolu", "Farklı", "Büyük", "Küçük", "Eşittir"})
        Me.sec_kriter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.txt_ara.Location = New System.Drawing.Point(184, 24)
        Me.txt_ara.Name = "txt_ara"
        Me.txt_ara.Size = New System.Drawing.Size(220, 20)
        Me.txt_ara.EditValue = ""
        Me.SimpleButton3.Location = New System.Drawing.Point(408, 22)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(60, 24)
        Me.SimpleButton3.Text = "&Ara"
        Me.sec_bPasif.Location = New System.Drawing.Point(474, 24)
        Me.sec_bPasif.Name = "sec_bPasif"
        Me.sec_bPasif.Size = New System.Drawing.Size(100, 20)
        Me.sec_bPasif.Properties.Caption = "Pasif Stoklar"
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.Location = New System.Drawing.Point(628, 22)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(72, 24)
        Me.SimpleButton1.Text = "&Yazdır"
        Me.SimpleButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton2.Location = New System.Drawing.Point(704, 22)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(72, 24)
        Me.SimpleButton2.Text = "&Kapat"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.ContextMenu = Me.ContextMenu1
        Me.sec_renk.DisplayMember = "sRenkAdi"
        Me.sec_renk.ValueMember = "sRenk"
        Me.sec_renk.NullText = ""
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colsKodu, colsAciklama, colsBarkod, colsRenk, colMevcut, Me.colFIYAT1, Me.colFIYAT2, Me.colFIYAT3, Me.colFIYAT4, Me.colFIYAT5, Me.colFIYAT6, Me.colSinif1, Me.colSinif2, Me.colSinif3, Me.colSinif4, Me.colSinif5, Me.colSinif6, Me.colSinif7, Me.colSinif8, Me.colSinif9, Me.colSinif10})
        colsKodu.Caption = "Stok Kodu" : colsKodu.FieldName = "sKodu" : colsKodu.Visible = True
        colsAciklama.Caption = "Stok Adı" : colsAciklama.FieldName = "sAciklama" : colsAciklama.Visible = True
        colsBarkod.Caption = "Barkod" : colsBarkod.FieldName = "sBarkod" : colsBarkod.Visible = True
        colsRenk.Caption = "Renk" : colsRenk.FieldName = "sRenk" : colsRenk.ColumnEdit = Me.sec_renk : colsRenk.Visible = True
        colMevcut.Caption = "Mevcut" : colMevcut.FieldName = "Mevcut" : colMevcut.Visible = True
        Me.colFIYAT1.FieldName = "FIYAT1" : Me.colFIYAT1.Visible = True
        Me.colFIYAT2.FieldName = "FIYAT2" : Me.colFIYAT2.Visible = True
        Me.colFIYAT3.FieldName = "FIYAT3" : Me.colFIYAT3.Visible = True
        Me.colFIYAT4.FieldName = "FIYAT4"
        Me.colFIYAT5.FieldName = "FIYAT5"
        Me.colFIYAT6.FieldName = "FIYAT6"
        Me.colSinif1.FieldName = "Sinif1" : Me.colSinif1.Visible = True
        Me.colSinif2.FieldName = "Sinif2"
        Me.colSinif3.FieldName = "Sinif3"
        Me.colSinif4.FieldName = "Sinif4"
        Me.colSinif5.FieldName = "Sinif5"
        Me.colSinif6.FieldName = "Sinif6"
        Me.colSinif7.FieldName = "Sinif7"
        Me.colSinif8.FieldName = "Sinif8"
        Me.colSinif9.FieldName = "Sinif9"
        Me.colSinif10.FieldName = "Sinif10"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem16, Me.MenuItem14, Me.MenuItem10, Me.MenuItem1, Me.MenuItem5, Me.MenuItem19, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8, Me.MenuItem11, Me.MenuItem3, Me.MenuItem4, Me.MenuItem9, Me.MenuItem23, Me.MenuItem12, Me.MenuItem13})
        Me.MenuItem16.Text = "Ara" : Me.MenuItem16.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.MenuItem14.Text = "Arama Kutusu" : Me.MenuItem14.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.MenuItem10.Text = "-"
        Me.MenuItem1.Text = "Kolon Seçimi"
        Me.MenuItem5.Text = "Filtre Paneli"
        Me.MenuItem19.Text = "Otomatik Filtre Satırı"
        Me.MenuItem6.Text = "Gruplama Paneli"
        Me.MenuItem7.Text = "Grupları Aç"
        Me.MenuItem8.Text = "Grupları Kapat"
        Me.MenuItem11.Text = "-"
        Me.MenuItem3.Text = "Görünümü Kaydet"
        Me.MenuItem4.Text = "Yazdır" : Me.MenuItem4.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.MenuItem9.Text = "Tam Ekran"
        Me.MenuItem23.Text = "Sil"
        Me.MenuItem12.Text = "-"
        Me.MenuItem13.Text = "Kapat"
        '
        'printlink1
        '
        Me.printlink1.Component = Me.GridControl1
        '
        'frm_stok_liste_fiyat
        '
        Me.AcceptButton = Me.SimpleButton3
        Me.ClientSize = New System.Drawing.Size(784, 500)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Name = "frm_stok_liste_fiyat"
        Me.Text = "Stok Fiyat Listesi"
        Me.ResumeLayout(False)
    End Sub
End Class
