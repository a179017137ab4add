Partial Public Class frm_musteri_kart
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem3 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem12 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage5 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage6 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage7 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage8 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage9 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage10 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage11 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl7 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView7 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl8 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView8 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl9 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView9 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl10 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView10 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl11 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView11 As DevExpress.XtraGrid.Views.Grid.GridView

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem
        Me.BarButtonItem12 = New DevExpress.XtraBars.BarButtonItem
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.btn_ReferansSec = New DevExpress.XtraEditors.ButtonEdit
        Me.lbl_Referans = New DevExpress.XtraEditors.LabelControl
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage6 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage7 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage8 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage9 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage10 = New DevExpress.XtraTab.XtraTabPage
        Me.XtraTabPage11 = New DevExpress.XtraTab.XtraTabPage
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl7 = New DevExpress.XtraGrid.GridControl
        Me.GridView7 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl8 = New DevExpress.XtraGrid.GridControl
        Me.GridView8 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl9 = New DevExpress.XtraGrid.GridControl
        Me.GridView9 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl10 = New DevExpress.XtraGrid.GridControl
        Me.GridView10 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl11 = New DevExpress.XtraGrid.GridControl
        Me.GridView11 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl4 = New DevExpress.XtraGrid.GridControl
        Me.GridView5 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl3 = New DevExpress.XtraGrid.GridControl
        Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl5 = New DevExpress.XtraGrid.GridControl
        Me.GridView4 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.GridControl6 = New DevExpress.XtraGrid.GridControl
        Me.GridView6 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ds_tbMusteri = New System.Data.DataSet
        Me.ds_tbMusteriKredisi = New System.Data.DataSet
        Me.ds_tbMusteriNufusu = New System.Data.DataSet
        Me.ds_tbMusteriKefil1 = New System.Data.DataSet
        Me.ds_tbMusteriKefil2 = New System.Data.DataSet
        Me.ds_tbMusteriSinifi = New System.Data.DataSet
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem1, Me.BarButtonItem3, Me.BarButtonItem2, Me.BarButtonItem12})
        Me.BarButtonItem1.Caption = "Kaydet"
        Me.BarButtonItem1.Name = "BarButtonItem1"
        Me.BarButtonItem3.Caption = "Satır Ekle"
        Me.BarButtonItem3.Name = "BarButtonItem3"
        Me.BarButtonItem2.Caption = "Satırı Sil"
        Me.BarButtonItem2.Name = "BarButtonItem2"
        Me.BarButtonItem12.Caption = "Sınıf Tanımları"
        Me.BarButtonItem12.Name = "BarButtonItem12"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.LabelControl1)
        Me.PanelControl1.Controls.Add(Me.btn_ReferansSec)
        Me.PanelControl1.Controls.Add(Me.lbl_Referans)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(784, 32)
        Me.LabelControl1.Location = New System.Drawing.Point(8, 9)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Text = "Referans"
        Me.btn_ReferansSec.Location = New System.Drawing.Point(72, 6)
        Me.btn_ReferansSec.Name = "btn_ReferansSec"
        Me.btn_ReferansSec.Size = New System.Drawing.Size(100, 20)
        Me.lbl_Referans.Location = New System.Drawing.Point(180, 9)
        Me.lbl_Referans.Name = "lbl_Referans"
        Me.lbl_Referans.Text = ""
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.XtraTabPage3, Me.XtraTabPage4, Me.XtraTabPage5, Me.XtraTabPage6, Me.XtraTabPage7, Me.XtraTabPage8, Me.XtraTabPage9, Me.XtraTabPage10, Me.XtraTabPage11})
        Me.XtraTabPage1.Controls.Add(Me.GridControl2)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Text = "Müşteri"
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage2.Controls.Add(Me.GridControl7)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Text = "Kredi"
        Me.GridControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl7.MainView = Me.GridView7
        Me.GridControl7.Name = "GridControl7"
        Me.GridView7.GridControl = Me.GridControl7
        Me.GridView7.Name = "GridView7"
        Me.GridView7.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage3.Controls.Add(Me.GridControl8)
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Text = "Kefil 1"
        Me.GridControl8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl8.MainView = Me.GridView8
        Me.GridControl8.Name = "GridControl8"
        Me.GridView8.GridControl = Me.GridControl8
        Me.GridView8.Name = "GridView8"
        Me.GridView8.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage4.Controls.Add(Me.GridControl9)
        Me.XtraTabPage4.Name = "XtraTabPage4"
        Me.XtraTabPage4.Text = "Kefil 2"
        Me.GridControl9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl9.MainView = Me.GridView9
        Me.GridControl9.Name = "GridControl9"
        Me.GridView9.GridControl = Me.GridControl9
        Me.GridView9.Name = "GridView9"
        Me.GridView9.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage5.Controls.Add(Me.GridControl10)
        Me.XtraTabPage5.Name = "XtraTabPage5"
        Me.XtraTabPage5.Text = "Nüfus"
        Me.GridControl10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl10.MainView = Me.GridView10
        Me.GridControl10.Name = "GridControl10"
        Me.GridView10.GridControl = Me.GridControl10
        Me.GridView10.Name = "GridView10"
        Me.GridView10.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage6.Controls.Add(Me.GridControl11)
        Me.XtraTabPage6.Name = "XtraTabPage6"
        Me.XtraTabPage6.Text = "Sınıflar"
        Me.GridControl11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl11.MainView = Me.GridView11
        Me.GridControl11.Name = "GridControl11"
        Me.GridView11.GridControl = Me.GridControl11
        Me.GridView11.Name = "GridView11"
        Me.GridView11.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage7.Controls.Add(Me.GridControl1)
        Me.XtraTabPage7.Name = "XtraTabPage7"
        Me.XtraTabPage7.Text = "Kartlar"
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage8.Controls.Add(Me.GridControl4)
        Me.XtraTabPage8.Name = "XtraTabPage8"
        Me.XtraTabPage8.Text = "Ek Kartlar"
        Me.GridControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl4.MainView = Me.GridView5
        Me.GridControl4.Name = "GridControl4"
        Me.GridView5.GridControl = Me.GridControl4
        Me.GridView5.Name = "GridView5"
        Me.GridView5.OptionsBehavior.Editable = False
        Me.GridView5.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage9.Controls.Add(Me.GridControl3)
        Me.XtraTabPage9.Name = "XtraTabPage9"
        Me.XtraTabPage9.Text = "Çocuklar"
        Me.GridControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl3.MainView = Me.GridView3
        Me.GridControl3.Name = "GridControl3"
        Me.GridView3.GridControl = Me.GridControl3
        Me.GridView3.Name = "GridView3"
        Me.GridView3.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage10.Controls.Add(Me.GridControl5)
        Me.XtraTabPage10.Name = "XtraTabPage10"
        Me.XtraTabPage10.Text = "Notlar"
        Me.GridControl5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl5.MainView = Me.GridView4
        Me.GridControl5.Name = "GridControl5"
        Me.GridView4.GridControl = Me.GridControl5
        Me.GridView4.Name = "GridView4"
        Me.GridView4.OptionsBehavior.Editable = False
        Me.GridView4.OptionsView.ShowGroupPanel = False
        Me.XtraTabPage11.Controls.Add(Me.GridControl6)
        Me.XtraTabPage11.Name = "XtraTabPage11"
        Me.XtraTabPage11.Text = "Resimler"
        Me.GridControl6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl6.MainView = Me.GridView6
        Me.GridControl6.Name = "GridControl6"
        Me.GridView6.GridControl = Me.GridControl6
        Me.GridView6.Name = "GridView6"
        Me.GridView6.OptionsView.ShowGroupPanel = False
        '
        'frm_musteri_kart
        '
        Me.ClientSize = New System.Drawing.Size(784, 462)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.BarManager1.Form = Me
        Me.Name = "frm_musteri_kart"
        Me.Text = "Müşteri Kartı"
        Me.ResumeLayout(False)
    End Sub

End Class
