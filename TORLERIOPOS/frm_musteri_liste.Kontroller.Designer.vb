Partial Class frm_musteri_liste
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colnMusteriID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colsMagaza = New DevExpress.XtraGrid.Columns.GridColumn
        Me.collKodu = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colsAdi = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colsSoyadi = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colMusteri = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colnCinsiyet = New DevExpress.XtraGrid.Columns.GridColumn
        Me.collAylikGelir = New DevExpress.XtraGrid.Columns.GridColumn
        Me.coldteKartAcilisTarihi = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colnIskontoPesin = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colnIskontoKredili = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colsUnvan = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.MenuItem30 = New System.Windows.Forms.MenuItem
        Me.MenuItem31 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarButtonItem8 = New DevExpress.XtraBars.BarButtonItem
        Me.BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem
        Me.BarButtonItem10 = New DevExpress.XtraBars.BarButtonItem
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton
        Me.ps = New DevExpress.XtraPrinting.PrintingSystem
        Me.printlink1 = New DevExpress.XtraPrinting.PrintableComponentLink
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.DataSet1 = New System.Data.DataSet
        Me.DataTable1 = New System.Data.DataTable
        Me.DataColumn1 = New System.Data.DataColumn
        Me.DataColumn2 = New System.Data.DataColumn
        Me.DataColumn3 = New System.Data.DataColumn
        Me.DataColumn4 = New System.Data.DataColumn
        Me.DataColumn5 = New System.Data.DataColumn
        Me.DataColumn6 = New System.Data.DataColumn
        Me.DataColumn7 = New System.Data.DataColumn
        Me.DataColumn8 = New System.Data.DataColumn
        Me.DataColumn9 = New System.Data.DataColumn
        Me.DataColumn10 = New System.Data.DataColumn
        Me.DataColumn11 = New System.Data.DataColumn
        Me.DataColumn12 = New System.Data.DataColumn
        Me.DataColumn13 = New System.Data.DataColumn
        Me.DataColumn14 = New System.Data.DataColumn
        Me.DataColumn15 = New System.Data.DataColumn
        Me.DataColumn16 = New System.Data.DataColumn
        Me.DataColumn17 = New System.Data.DataColumn
        Me.DataColumn18 = New System.Data.DataColumn
        Me.DataColumn19 = New System.Data.DataColumn
        Me.DataColumn20 = New System.Data.DataColumn
        Me.DataColumn21 = New System.Data.DataColumn
        Me.DataColumn22 = New System.Data.DataColumn
        Me.DataColumn23 = New System.Data.DataColumn
        Me.DataColumn24 = New System.Data.DataColumn
        Me.DataColumn25 = New System.Data.DataColumn
        Me.DataColumn26 = New System.Data.DataColumn
        Me.DataColumn27 = New System.Data.DataColumn
        Me.DataColumn28 = New System.Data.DataColumn
        Me.DataColumn29 = New System.Data.DataColumn
        Me.DataColumn30 = New System.Data.DataColumn
        Me.DataColumn31 = New System.Data.DataColumn
        Me.DataColumn32 = New System.Data.DataColumn
        Me.DataColumn33 = New System.Data.DataColumn
        Me.DataColumn34 = New System.Data.DataColumn
        Me.DataColumn35 = New System.Data.DataColumn
        Me.DataColumn36 = New System.Data.DataColumn
        Me.DataColumn37 = New System.Data.DataColumn
        Me.DataColumn38 = New System.Data.DataColumn
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.ContextMenu = Me.ContextMenu1
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colnMusteriID, Me.colsMagaza, Me.collKodu, Me.colsAdi, Me.colsSoyadi, Me.colMusteri, Me.colnCinsiyet, Me.collAylikGelir, Me.coldteKartAcilisTarihi, Me.colnIskontoPesin, Me.colnIskontoKredili, Me.colsUnvan})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.colnMusteriID.Caption = "Müşteri No"
        Me.colnMusteriID.FieldName = "nMusteriID"
        Me.colnMusteriID.Name = "colnMusteriID"
        Me.colsMagaza.Caption = "Mağaza"
        Me.colsMagaza.FieldName = "sMagaza"
        Me.colsMagaza.Name = "colsMagaza"
        Me.colsMagaza.Visible = True
        Me.colsMagaza.VisibleIndex = 0
        Me.collKodu.Caption = "Müşteri Kodu"
        Me.collKodu.FieldName = "lKodu"
        Me.collKodu.Name = "collKodu"
        Me.collKodu.Visible = True
        Me.collKodu.VisibleIndex = 1
        Me.colsAdi.Caption = "Adı"
        Me.colsAdi.FieldName = "sAdi"
        Me.colsAdi.Name = "colsAdi"
        Me.colsAdi.Visible = True
        Me.colsAdi.VisibleIndex = 2
        Me.colsSoyadi.Caption = "Soyadı"
        Me.colsSoyadi.FieldName = "sSoyadi"
        Me.colsSoyadi.Name = "colsSoyadi"
        Me.colsSoyadi.Visible = True
        Me.colsSoyadi.VisibleIndex = 3
        Me.colMusteri.Caption = "Müşteri"
        Me.colMusteri.FieldName = "Musteri"
        Me.colMusteri.Name = "colMusteri"
        Me.colnCinsiyet.Caption = "Cinsiyet"
        Me.colnCinsiyet.FieldName = "nCinsiyet"
        Me.colnCinsiyet.Name = "colnCinsiyet"
        Me.collAylikGelir.Caption = "Aylık Gelir"
        Me.collAylikGelir.FieldName = "lAylikGelir"
        Me.collAylikGelir.Name = "collAylikGelir"
        Me.coldteKartAcilisTarihi.Caption = "Kart Açılış Tarihi"
        Me.coldteKartAcilisTarihi.FieldName = "dteKartAcilisTarihi"
        Me.coldteKartAcilisTarihi.Name = "coldteKartAcilisTarihi"
        Me.coldteKartAcilisTarihi.Visible = True
        Me.coldteKartAcilisTarihi.VisibleIndex = 4
        Me.colnIskontoPesin.Caption = "Peşin İskonto"
        Me.colnIskontoPesin.FieldName = "nIskontoPesin"
        Me.colnIskontoPesin.Name = "colnIskontoPesin"
        Me.colnIskontoPesin.Visible = True
        Me.colnIskontoPesin.VisibleIndex = 5
        Me.colnIskontoKredili.Caption = "Kredili İskonto"
        Me.colnIskontoKredili.FieldName = "nIskontoKredili"
        Me.colnIskontoKredili.Name = "colnIskontoKredili"
        Me.colnIskontoKredili.Visible = True
        Me.colnIskontoKredili.VisibleIndex = 6
        Me.colsUnvan.Caption = "Ünvan"
        Me.colsUnvan.FieldName = "sUnvan"
        Me.colsUnvan.Name = "colsUnvan"
        Me.colsUnvan.Visible = True
        Me.colsUnvan.VisibleIndex = 7
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem3, Me.MenuItem10, Me.MenuItem1, Me.MenuItem5, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8, Me.MenuItem11, Me.MenuItem14, Me.MenuItem9, Me.MenuItem12, Me.MenuItem4, Me.MenuItem29, Me.MenuItem30, Me.MenuItem31, Me.MenuItem15, Me.MenuItem13})
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Müşteri Kartı"
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Shortcut = System.Windows.Forms.Shortcut.Ins
        Me.MenuItem3.Text = "Yeni Müşteri"
        Me.MenuItem10.Index = 2
        Me.MenuItem10.Text = "-"
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "Sütun Seçici"
        Me.MenuItem5.Index = 4
        Me.MenuItem5.Text = "Filtre Paneli"
        Me.MenuItem6.Index = 5
        Me.MenuItem6.Text = "Gruplama Paneli"
        Me.MenuItem7.Index = 6
        Me.MenuItem7.Text = "Grupları Aç"
        Me.MenuItem8.Index = 7
        Me.MenuItem8.Text = "Grupları Kapat"
        Me.MenuItem11.Index = 8
        Me.MenuItem11.Text = "-"
        Me.MenuItem14.Index = 9
        Me.MenuItem14.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.MenuItem14.Text = "Yenile"
        Me.MenuItem9.Index = 10
        Me.MenuItem9.Text = "Ekranı Büyüt/Küçült"
        Me.MenuItem12.Index = 11
        Me.MenuItem12.Text = "-"
        Me.MenuItem4.Index = 12
        Me.MenuItem4.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.MenuItem4.Text = "Yazdır"
        Me.MenuItem29.Index = 13
        Me.MenuItem29.Text = "Excel'e Aktar"
        Me.MenuItem30.Index = 14
        Me.MenuItem30.Text = "Text'e Aktar"
        Me.MenuItem31.Index = 15
        Me.MenuItem31.Text = "Pdf'e Aktar"
        Me.MenuItem15.Index = 16
        Me.MenuItem15.Text = "-"
        Me.MenuItem13.Index = 17
        Me.MenuItem13.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.MenuItem13.Text = "Kapat"
        '
        'BarManager1
        '
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem8, Me.BarButtonItem9, Me.BarButtonItem10})
        Me.BarButtonItem8.Caption = "Yazdır"
        Me.BarButtonItem8.Name = "BarButtonItem8"
        Me.BarButtonItem9.Caption = "Excel"
        Me.BarButtonItem9.Name = "BarButtonItem9"
        Me.BarButtonItem10.Caption = "Text"
        Me.BarButtonItem10.Name = "BarButtonItem10"
        '
        'SimpleButton4
        '
        Me.SimpleButton4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.Text = "&Kapat"
        '
        'printlink1
        '
        Me.printlink1.Component = Me.GridControl1
        Me.printlink1.PrintingSystem = Me.ps
        '
        'DataSet1
        '
        Me.DataSet1.DataSetName = "NewDataSet"
        Me.DataSet1.Tables.AddRange(New System.Data.DataTable() {Me.DataTable1})
        Me.DataTable1.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5, Me.DataColumn6, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9, Me.DataColumn10, Me.DataColumn11, Me.DataColumn12, Me.DataColumn13, Me.DataColumn14, Me.DataColumn15, Me.DataColumn16, Me.DataColumn17, Me.DataColumn18, Me.DataColumn19, Me.DataColumn20, Me.DataColumn21, Me.DataColumn22, Me.DataColumn23, Me.DataColumn24, Me.DataColumn25, Me.DataColumn26, Me.DataColumn27, Me.DataColumn28, Me.DataColumn29, Me.DataColumn30, Me.DataColumn31, Me.DataColumn32, Me.DataColumn33, Me.DataColumn34, Me.DataColumn35, Me.DataColumn36, Me.DataColumn37, Me.DataColumn38})
        Me.DataTable1.TableName = "Table1"
        Me.DataColumn1.ColumnName = "nMusteriID"
        Me.DataColumn1.DataType = GetType(System.Int32)
        Me.DataColumn2.ColumnName = "sMagaza"
        Me.DataColumn3.ColumnName = "lKodu"
        Me.DataColumn4.ColumnName = "sAdi"
        Me.DataColumn5.ColumnName = "sSoyadi"
        Me.DataColumn6.ColumnName = "nCinsiyet"
        Me.DataColumn6.DataType = GetType(System.Int32)
        Me.DataColumn7.ColumnName = "lAylikGelir"
        Me.DataColumn7.DataType = GetType(System.Decimal)
        Me.DataColumn8.ColumnName = "dteKartAcilisTarihi"
        Me.DataColumn8.DataType = GetType(System.DateTime)
        Me.DataColumn9.ColumnName = "nIskontoPesin"
        Me.DataColumn9.DataType = GetType(System.Decimal)
        Me.DataColumn10.ColumnName = "nIskontoKredili"
        Me.DataColumn10.DataType = GetType(System.Decimal)
        Me.DataColumn11.ColumnName = "sUnvan"
        Me.DataColumn12.ColumnName = "sVergiDairesi"
        Me.DataColumn13.ColumnName = "sVergiNo"
        Me.DataColumn14.ColumnName = "bYazismaEvAdresinemi"
        Me.DataColumn14.DataType = GetType(System.Boolean)
        Me.DataColumn15.ColumnName = "sEmail"
        Me.DataColumn16.ColumnName = "sIsYeriAdi"
        Me.DataColumn17.ColumnName = "sIsAdresi1"
        Me.DataColumn18.ColumnName = "sIsAdresi2"
        Me.DataColumn19.ColumnName = "sIsSemt"
        Me.DataColumn20.ColumnName = "sIsIl"
        Me.DataColumn21.ColumnName = "sIsPostaKodu"
        Me.DataColumn22.ColumnName = "sIsTelefonu"
        Me.DataColumn23.ColumnName = "sEvAdresi1"
        Me.DataColumn24.ColumnName = "sEvAdresi2"
        Me.DataColumn25.ColumnName = "sEvSemt"
        Me.DataColumn26.ColumnName = "sEvPostaKodu"
        Me.DataColumn27.ColumnName = "sEvIl"
        Me.DataColumn28.ColumnName = "sEvTelefonu"
        Me.DataColumn29.ColumnName = "sSigortaNo"
        Me.DataColumn30.ColumnName = "bEvlimi"
        Me.DataColumn30.DataType = GetType(System.Boolean)
        Me.DataColumn31.ColumnName = "dteEvlilikTarihi"
        Me.DataColumn31.DataType = GetType(System.DateTime)
        Me.DataColumn32.ColumnName = "dteDogumTarihi"
        Me.DataColumn32.DataType = GetType(System.DateTime)
        Me.DataColumn33.ColumnName = "sDogumYeri"
        Me.DataColumn34.ColumnName = "sEhliyetNo"
        Me.DataColumn35.ColumnName = "sKanGrubu"
        Me.DataColumn36.ColumnName = "sHitap"
        Me.DataColumn37.ColumnName = "sKullaniciAdi"
        Me.DataColumn38.ColumnName = "dteKayitTarihi"
        Me.DataColumn38.DataType = GetType(System.DateTime)
        '
        'frm_musteri_liste
        '
        Me.ClientSize = New System.Drawing.Size(784, 462)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SimpleButton4)
        Me.BarManager1.Form = Me
        Me.Name = "frm_musteri_liste"
        Me.Text = "Müşteri Listesi"
        Me.ResumeLayout(False)
    End Sub

End Class
