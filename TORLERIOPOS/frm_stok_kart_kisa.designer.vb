Partial Class frm_stok_kart_kisa
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_stok_kart_kisa))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ToolTipSeparatorItem2 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ToolTipSeparatorItem3 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem10 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem14 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem11 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip12 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem15 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem12 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ToolTipSeparatorItem4 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem
        Dim ToolTipTitleItem16 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim SuperToolTip13 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem17 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem13 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ToolTipSeparatorItem5 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem
        Dim ToolTipTitleItem18 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim EaN13Generator1 As DevExpress.XtraPrinting.BarCode.EAN13Generator = New DevExpress.XtraPrinting.BarCode.EAN13Generator
        Dim SuperToolTip14 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem19 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem14 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip15 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem20 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem15 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl
        Me.Label1 = New DevExpress.XtraEditors.LabelControl
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl
        Me.SimpleButton12 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton
        Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl
        Me.txt_lAzamiMiktar = New DevExpress.XtraEditors.SpinEdit
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl
        Me.txt_dteEgitimTarihi = New DevExpress.XtraEditors.DateEdit
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl
        Me.txt_nSayi = New DevExpress.XtraEditors.SpinEdit
        Me.txt_sPzr_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sPzr_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCts_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCts_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCum_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCum_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sPer_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sPer_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCar_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sCar_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sSal_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sSal_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sPzt_EgitimSaati2 = New DevExpress.XtraEditors.TimeEdit
        Me.txt_sPzt_EgitimSaati1 = New DevExpress.XtraEditors.TimeEdit
        Me.Sec_bPzr = New DevExpress.XtraEditors.CheckEdit
        Me.Sec_bCts = New DevExpress.XtraEditors.CheckEdit
        Me.Sec_bCum = New DevExpress.XtraEditors.CheckEdit
        Me.Sec_bPer = New DevExpress.XtraEditors.CheckEdit
        Me.Sec_bCar = New DevExpress.XtraEditors.CheckEdit
        Me.sec_bSal = New DevExpress.XtraEditors.CheckEdit
        Me.sec_bPzt = New DevExpress.XtraEditors.CheckEdit
        Me.SimpleButton10 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton11 = New DevExpress.XtraEditors.SimpleButton
        Me.sec_sDepartmanKodu = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl
        Me.sec_sDepo = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl
        Me.sec_nPersonelID = New DevExpress.XtraEditors.LookUpEdit
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.SimpleButton9 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton8 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton7 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton6 = New DevExpress.XtraEditors.SimpleButton
        Me.sec_sKodlamaTipi = New DevExpress.XtraEditors.RadioGroup
        Me.sec_sSinifKodu4 = New DevExpress.XtraEditors.GridLookUpEdit
        Me.GridView11 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.sec_sSinifKodu3 = New DevExpress.XtraEditors.GridLookUpEdit
        Me.GridView10 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.sec_sSinifKodu2 = New DevExpress.XtraEditors.GridLookUpEdit
        Me.GridView9 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.sec_sSinifKodu1 = New DevExpress.XtraEditors.GridLookUpEdit
        Me.GridLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.txt_sAyrac = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl
        Me.lbl_sKod = New DevExpress.XtraEditors.LabelControl
        Me.lbl_Sinif_4 = New DevExpress.XtraEditors.LabelControl
        Me.lbl_Sinif_3 = New DevExpress.XtraEditors.LabelControl
        Me.lbl_Sinif_2 = New DevExpress.XtraEditors.LabelControl
        Me.lbl_Sinif_1 = New DevExpress.XtraEditors.LabelControl
        Me.btn_Vazgec = New DevExpress.XtraEditors.SimpleButton
        Me.btn_Kaydet = New DevExpress.XtraEditors.SimpleButton
        Me.txt_sKavala = New DevExpress.XtraEditors.LookUpEdit
        Me.txt_sBeden = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.CheckButton4 = New DevExpress.XtraEditors.CheckButton
        Me.sec_bYazdir = New DevExpress.XtraEditors.CheckEdit
        Me.CheckButton3 = New DevExpress.XtraEditors.CheckButton
        Me.CheckButton2 = New DevExpress.XtraEditors.CheckButton
        Me.CheckButton1 = New DevExpress.XtraEditors.CheckButton
        Me.sec_sSinifKodu = New DevExpress.XtraEditors.GridLookUpEdit
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.SimpleButton5 = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton
        Me.lbl_barcodestd = New DevExpress.XtraEditors.LabelControl
        Me.lbl_checkdigit = New DevExpress.XtraEditors.LabelControl
        Me.txt_sRenk = New DevExpress.XtraEditors.LookUpEdit
        Me.ds_tbStok = New System.Data.DataSet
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
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.lbl_sKisaAdi = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.txt_lFiyatM = New DevExpress.XtraEditors.CalcEdit
        Me.txt_lFiyatA = New DevExpress.XtraEditors.CalcEdit
        Me.txt_lFiyat3 = New DevExpress.XtraEditors.CalcEdit
        Me.txt_lFiyat2 = New DevExpress.XtraEditors.CalcEdit
        Me.txt_lFiyat1 = New DevExpress.XtraEditors.CalcEdit
        Me.lbl_sBarkod = New DevExpress.XtraEditors.LabelControl
        Me.lbl_sKodu = New DevExpress.XtraEditors.LabelControl
        Me.lbl_Sinif1 = New DevExpress.XtraEditors.LabelControl
        Me.sec_sFiyatTipiM = New DevExpress.XtraEditors.LookUpEdit
        Me.sec_sFiyatTipiA = New DevExpress.XtraEditors.LookUpEdit
        Me.sec_sFiyatTipi3 = New DevExpress.XtraEditors.LookUpEdit
        Me.sec_sFiyatTipi2 = New DevExpress.XtraEditors.LookUpEdit
        Me.sec_sFiyatTipi1 = New DevExpress.XtraEditors.LookUpEdit
        Me.txt_sOTVtipi = New DevExpress.XtraEditors.LookUpEdit
        Me.txt_OTVvar = New DevExpress.XtraEditors.CheckEdit
        Me.txt_sKdvTipi = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.txt_sBarkod = New DevExpress.XtraEditors.ButtonEdit
        Me.txt_sBirimCinsi1 = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.txt_sKisaAdi = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.txt_sAdi = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl
        Me.txt_sKodu = New DevExpress.XtraEditors.ButtonEdit
        Me.BarCodeControl1 = New DevExpress.XtraEditors.BarCodeControl
        Me.txt_lFiyat4 = New DevExpress.XtraEditors.CalcEdit
        Me.sec_sFiyatTipi4 = New DevExpress.XtraEditors.LookUpEdit
        Me.txt_nOran4 = New DevExpress.XtraEditors.SpinEdit
        Me.txt_nOran3 = New DevExpress.XtraEditors.SpinEdit
        Me.txt_nOran2 = New DevExpress.XtraEditors.SpinEdit
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl20 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl
        Me.txt_nMevcut = New DevExpress.XtraEditors.SpinEdit
        Me.txt_nAgirlik = New DevExpress.XtraEditors.SpinEdit
        Me.txt_nOran1 = New DevExpress.XtraEditors.SpinEdit
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl3.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.txt_lAzamiMiktar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_dteEgitimTarihi.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_dteEgitimTarihi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nSayi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPzr_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPzr_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCts_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCts_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCum_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCum_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPer_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPer_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCar_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sCar_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sSal_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sSal_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPzt_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sPzt_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sec_bPzr.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sec_bCts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sec_bCum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sec_bPer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Sec_bCar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_bSal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_bPzt.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sDepartmanKodu.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sDepo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_nPersonelID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.sec_sKodlamaTipi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sSinifKodu4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sSinifKodu3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sSinifKodu2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sSinifKodu1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sAyrac.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sKavala.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sBeden.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_bYazdir.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sSinifKodu.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sRenk.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ds_tbStok, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyatM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyatA.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyat3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyat2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyat1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipiM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipiA.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipi3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipi2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipi1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sOTVtipi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_OTVvar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sKdvTipi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sBarkod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sBirimCinsi1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sKisaAdi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sAdi.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_sKodu.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_lFiyat4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sec_sFiyatTipi4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nOran4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nOran3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nOran2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nMevcut.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nAgirlik.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_nOran1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.Label1)
        Me.PanelControl1.Controls.Add(Me.PictureBox1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(375, 56)
        Me.PanelControl1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(96, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Stok Kartı Tanımları Aşağıdadır..."
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(2, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(94, 52)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'PanelControl2
        '
        Me.PanelControl2.Controls.Add(Me.SimpleButton12)
        Me.PanelControl2.Controls.Add(Me.SimpleButton3)
        Me.PanelControl2.Controls.Add(Me.SimpleButton2)
        Me.PanelControl2.Controls.Add(Me.SimpleButton1)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl2.Location = New System.Drawing.Point(0, 413)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(375, 48)
        Me.PanelControl2.TabIndex = 1
        '
        'SimpleButton12
        '
        Me.SimpleButton12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton12.Location = New System.Drawing.Point(123, 12)
        Me.SimpleButton12.Name = "SimpleButton12"
        Me.SimpleButton12.Size = New System.Drawing.Size(64, 24)
        ToolTipTitleItem1.Text = "Diğer Bilgiler"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = resources.GetString("ToolTipItem1.Text")
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "Detaylı Stok Tanımlama"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.SimpleButton12.SuperTip = SuperToolTip1
        Me.SimpleButton12.TabIndex = 19
        Me.SimpleButton12.Text = "&Takvim"
        Me.SimpleButton12.Visible = False
        '
        'SimpleButton3
        '
        Me.SimpleButton3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton3.Location = New System.Drawing.Point(6, 12)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(111, 24)
        ToolTipTitleItem3.Text = "Diğer Bilgiler"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = resources.GetString("ToolTipItem2.Text")
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "Detaylı Stok Tanımlama"
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipSeparatorItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.SimpleButton3.SuperTip = SuperToolTip2
        Me.SimpleButton3.Enabled = False
        Me.SimpleButton3.TabIndex = 18
        Me.SimpleButton3.Text = "&Diğer Bilgileri Gir"
        '
        'SimpleButton2
        '
        Me.SimpleButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton2.Location = New System.Drawing.Point(283, 12)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(75, 24)
        Me.SimpleButton2.TabIndex = 17
        Me.SimpleButton2.Text = "&Vazgeç"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.Enabled = False
        Me.SimpleButton1.Location = New System.Drawing.Point(208, 12)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 24)
        Me.SimpleButton1.TabIndex = 16
        Me.SimpleButton1.Text = "&Kaydet"
        '
        'PanelControl3
        '
        Me.PanelControl3.Controls.Add(Me.GroupControl2)
        Me.PanelControl3.Controls.Add(Me.GroupControl1)
        Me.PanelControl3.Controls.Add(Me.txt_sKavala)
        Me.PanelControl3.Controls.Add(Me.txt_sBeden)
        Me.PanelControl3.Controls.Add(Me.LabelControl5)
        Me.PanelControl3.Controls.Add(Me.CheckButton4)
        Me.PanelControl3.Controls.Add(Me.sec_bYazdir)
        Me.PanelControl3.Controls.Add(Me.CheckButton3)
        Me.PanelControl3.Controls.Add(Me.CheckButton2)
        Me.PanelControl3.Controls.Add(Me.CheckButton1)
        Me.PanelControl3.Controls.Add(Me.sec_sSinifKodu)
        Me.PanelControl3.Controls.Add(Me.SimpleButton5)
        Me.PanelControl3.Controls.Add(Me.SimpleButton4)
        Me.PanelControl3.Controls.Add(Me.lbl_barcodestd)
        Me.PanelControl3.Controls.Add(Me.lbl_checkdigit)
        Me.PanelControl3.Controls.Add(Me.txt_sRenk)
        Me.PanelControl3.Controls.Add(Me.LabelControl9)
        Me.PanelControl3.Controls.Add(Me.LabelControl8)
        Me.PanelControl3.Controls.Add(Me.lbl_sKisaAdi)
        Me.PanelControl3.Controls.Add(Me.LabelControl16)
        Me.PanelControl3.Controls.Add(Me.LabelControl6)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyatM)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyatA)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyat3)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyat2)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyat1)
        Me.PanelControl3.Controls.Add(Me.lbl_sBarkod)
        Me.PanelControl3.Controls.Add(Me.lbl_sKodu)
        Me.PanelControl3.Controls.Add(Me.lbl_Sinif1)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipiM)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipiA)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipi3)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipi2)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipi1)
        Me.PanelControl3.Controls.Add(Me.txt_sOTVtipi)
        Me.PanelControl3.Controls.Add(Me.txt_OTVvar)
        Me.PanelControl3.Controls.Add(Me.txt_sKdvTipi)
        Me.PanelControl3.Controls.Add(Me.LabelControl7)
        Me.PanelControl3.Controls.Add(Me.LabelControl1)
        Me.PanelControl3.Controls.Add(Me.txt_sBarkod)
        Me.PanelControl3.Controls.Add(Me.txt_sBirimCinsi1)
        Me.PanelControl3.Controls.Add(Me.LabelControl4)
        Me.PanelControl3.Controls.Add(Me.txt_sKisaAdi)
        Me.PanelControl3.Controls.Add(Me.LabelControl2)
        Me.PanelControl3.Controls.Add(Me.txt_sAdi)
        Me.PanelControl3.Controls.Add(Me.LabelControl3)
        Me.PanelControl3.Controls.Add(Me.LabelControl10)
        Me.PanelControl3.Controls.Add(Me.txt_sKodu)
        Me.PanelControl3.Controls.Add(Me.BarCodeControl1)
        Me.PanelControl3.Controls.Add(Me.txt_lFiyat4)
        Me.PanelControl3.Controls.Add(Me.sec_sFiyatTipi4)
        Me.PanelControl3.Controls.Add(Me.txt_nOran4)
        Me.PanelControl3.Controls.Add(Me.txt_nOran3)
        Me.PanelControl3.Controls.Add(Me.txt_nOran2)
        Me.PanelControl3.Controls.Add(Me.LabelControl19)
        Me.PanelControl3.Controls.Add(Me.LabelControl20)
        Me.PanelControl3.Controls.Add(Me.LabelControl21)
        Me.PanelControl3.Controls.Add(Me.LabelControl22)
        Me.PanelControl3.Controls.Add(Me.LabelControl23)
        Me.PanelControl3.Controls.Add(Me.txt_nMevcut)
        Me.PanelControl3.Controls.Add(Me.txt_nAgirlik)
        Me.PanelControl3.Controls.Add(Me.txt_nOran1)
        Me.PanelControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl3.Location = New System.Drawing.Point(0, 56)
        Me.PanelControl3.Name = "PanelControl3"
        Me.PanelControl3.Size = New System.Drawing.Size(375, 357)
        Me.PanelControl3.TabIndex = 0
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.LabelControl18)
        Me.GroupControl2.Controls.Add(Me.txt_lAzamiMiktar)
        Me.GroupControl2.Controls.Add(Me.LabelControl11)
        Me.GroupControl2.Controls.Add(Me.txt_dteEgitimTarihi)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        Me.GroupControl2.Controls.Add(Me.txt_nSayi)
        Me.GroupControl2.Controls.Add(Me.txt_sPzr_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sPzr_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sCts_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sCts_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sCum_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sCum_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sPer_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sPer_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sCar_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sCar_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sSal_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sSal_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.txt_sPzt_EgitimSaati2)
        Me.GroupControl2.Controls.Add(Me.txt_sPzt_EgitimSaati1)
        Me.GroupControl2.Controls.Add(Me.Sec_bPzr)
        Me.GroupControl2.Controls.Add(Me.Sec_bCts)
        Me.GroupControl2.Controls.Add(Me.Sec_bCum)
        Me.GroupControl2.Controls.Add(Me.Sec_bPer)
        Me.GroupControl2.Controls.Add(Me.Sec_bCar)
        Me.GroupControl2.Controls.Add(Me.sec_bSal)
        Me.GroupControl2.Controls.Add(Me.sec_bPzt)
        Me.GroupControl2.Controls.Add(Me.SimpleButton10)
        Me.GroupControl2.Controls.Add(Me.SimpleButton11)
        Me.GroupControl2.Controls.Add(Me.sec_sDepartmanKodu)
        Me.GroupControl2.Controls.Add(Me.LabelControl13)
        Me.GroupControl2.Controls.Add(Me.sec_sDepo)
        Me.GroupControl2.Controls.Add(Me.LabelControl14)
        Me.GroupControl2.Controls.Add(Me.LabelControl17)
        Me.GroupControl2.Controls.Add(Me.sec_nPersonelID)
        Me.GroupControl2.Location = New System.Drawing.Point(43, 57)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(334, 299)
        Me.GroupControl2.TabIndex = 118
        Me.GroupControl2.Text = "Toplu Ekle"
        Me.GroupControl2.Visible = False
        '
        'LabelControl18
        '
        Me.LabelControl18.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl18.Location = New System.Drawing.Point(154, 255)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl18.TabIndex = 112
        Me.LabelControl18.Text = "Kontenjan:"
        '
        'txt_lAzamiMiktar
        '
        Me.txt_lAzamiMiktar.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_lAzamiMiktar.Location = New System.Drawing.Point(234, 249)
        Me.txt_lAzamiMiktar.Name = "txt_lAzamiMiktar"
        Me.txt_lAzamiMiktar.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_lAzamiMiktar.Size = New System.Drawing.Size(80, 20)
        Me.txt_lAzamiMiktar.TabIndex = 111
        '
        'LabelControl11
        '
        Me.LabelControl11.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl11.Location = New System.Drawing.Point(14, 95)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(43, 13)
        Me.LabelControl11.TabIndex = 110
        Me.LabelControl11.Text = "Başlama:"
        '
        'txt_dteEgitimTarihi
        '
        Me.txt_dteEgitimTarihi.EditValue = Nothing
        Me.txt_dteEgitimTarihi.Location = New System.Drawing.Point(70, 89)
        Me.txt_dteEgitimTarihi.Name = "txt_dteEgitimTarihi"
        Me.txt_dteEgitimTarihi.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_dteEgitimTarihi.Properties.VistaTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_dteEgitimTarihi.Size = New System.Drawing.Size(244, 20)
        Me.txt_dteEgitimTarihi.TabIndex = 109
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl12.Location = New System.Drawing.Point(14, 249)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl12.TabIndex = 107
        Me.LabelControl12.Text = "Sayı:"
        '
        'txt_nSayi
        '
        Me.txt_nSayi.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txt_nSayi.Location = New System.Drawing.Point(70, 249)
        Me.txt_nSayi.Name = "txt_nSayi"
        Me.txt_nSayi.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nSayi.Size = New System.Drawing.Size(78, 20)
        Me.txt_nSayi.TabIndex = 106
        '
        'txt_sPzr_EgitimSaati2
        '
        Me.txt_sPzr_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPzr_EgitimSaati2.Location = New System.Drawing.Point(234, 229)
        Me.txt_sPzr_EgitimSaati2.Name = "txt_sPzr_EgitimSaati2"
        Me.txt_sPzr_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPzr_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPzr_EgitimSaati2.TabIndex = 105
        '
        'txt_sPzr_EgitimSaati1
        '
        Me.txt_sPzr_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPzr_EgitimSaati1.Location = New System.Drawing.Point(154, 229)
        Me.txt_sPzr_EgitimSaati1.Name = "txt_sPzr_EgitimSaati1"
        Me.txt_sPzr_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPzr_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPzr_EgitimSaati1.TabIndex = 104
        '
        'txt_sCts_EgitimSaati2
        '
        Me.txt_sCts_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCts_EgitimSaati2.Location = New System.Drawing.Point(234, 209)
        Me.txt_sCts_EgitimSaati2.Name = "txt_sCts_EgitimSaati2"
        Me.txt_sCts_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCts_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCts_EgitimSaati2.TabIndex = 103
        '
        'txt_sCts_EgitimSaati1
        '
        Me.txt_sCts_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCts_EgitimSaati1.Location = New System.Drawing.Point(154, 209)
        Me.txt_sCts_EgitimSaati1.Name = "txt_sCts_EgitimSaati1"
        Me.txt_sCts_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCts_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCts_EgitimSaati1.TabIndex = 102
        '
        'txt_sCum_EgitimSaati2
        '
        Me.txt_sCum_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCum_EgitimSaati2.Location = New System.Drawing.Point(234, 189)
        Me.txt_sCum_EgitimSaati2.Name = "txt_sCum_EgitimSaati2"
        Me.txt_sCum_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCum_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCum_EgitimSaati2.TabIndex = 101
        '
        'txt_sCum_EgitimSaati1
        '
        Me.txt_sCum_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCum_EgitimSaati1.Location = New System.Drawing.Point(154, 189)
        Me.txt_sCum_EgitimSaati1.Name = "txt_sCum_EgitimSaati1"
        Me.txt_sCum_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCum_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCum_EgitimSaati1.TabIndex = 100
        '
        'txt_sPer_EgitimSaati2
        '
        Me.txt_sPer_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPer_EgitimSaati2.Location = New System.Drawing.Point(234, 169)
        Me.txt_sPer_EgitimSaati2.Name = "txt_sPer_EgitimSaati2"
        Me.txt_sPer_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPer_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPer_EgitimSaati2.TabIndex = 99
        '
        'txt_sPer_EgitimSaati1
        '
        Me.txt_sPer_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPer_EgitimSaati1.Location = New System.Drawing.Point(154, 169)
        Me.txt_sPer_EgitimSaati1.Name = "txt_sPer_EgitimSaati1"
        Me.txt_sPer_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPer_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPer_EgitimSaati1.TabIndex = 98
        '
        'txt_sCar_EgitimSaati2
        '
        Me.txt_sCar_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCar_EgitimSaati2.Location = New System.Drawing.Point(234, 149)
        Me.txt_sCar_EgitimSaati2.Name = "txt_sCar_EgitimSaati2"
        Me.txt_sCar_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCar_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCar_EgitimSaati2.TabIndex = 97
        '
        'txt_sCar_EgitimSaati1
        '
        Me.txt_sCar_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sCar_EgitimSaati1.Location = New System.Drawing.Point(154, 149)
        Me.txt_sCar_EgitimSaati1.Name = "txt_sCar_EgitimSaati1"
        Me.txt_sCar_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sCar_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sCar_EgitimSaati1.TabIndex = 96
        '
        'txt_sSal_EgitimSaati2
        '
        Me.txt_sSal_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sSal_EgitimSaati2.Location = New System.Drawing.Point(234, 129)
        Me.txt_sSal_EgitimSaati2.Name = "txt_sSal_EgitimSaati2"
        Me.txt_sSal_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sSal_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sSal_EgitimSaati2.TabIndex = 95
        '
        'txt_sSal_EgitimSaati1
        '
        Me.txt_sSal_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sSal_EgitimSaati1.Location = New System.Drawing.Point(154, 129)
        Me.txt_sSal_EgitimSaati1.Name = "txt_sSal_EgitimSaati1"
        Me.txt_sSal_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sSal_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sSal_EgitimSaati1.TabIndex = 94
        '
        'txt_sPzt_EgitimSaati2
        '
        Me.txt_sPzt_EgitimSaati2.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPzt_EgitimSaati2.Location = New System.Drawing.Point(234, 109)
        Me.txt_sPzt_EgitimSaati2.Name = "txt_sPzt_EgitimSaati2"
        Me.txt_sPzt_EgitimSaati2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPzt_EgitimSaati2.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPzt_EgitimSaati2.TabIndex = 93
        '
        'txt_sPzt_EgitimSaati1
        '
        Me.txt_sPzt_EgitimSaati1.EditValue = New Date(2012, 12, 5, 0, 0, 0, 0)
        Me.txt_sPzt_EgitimSaati1.Location = New System.Drawing.Point(154, 109)
        Me.txt_sPzt_EgitimSaati1.Name = "txt_sPzt_EgitimSaati1"
        Me.txt_sPzt_EgitimSaati1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sPzt_EgitimSaati1.Size = New System.Drawing.Size(80, 20)
        Me.txt_sPzt_EgitimSaati1.TabIndex = 92
        '
        'Sec_bPzr
        '
        Me.Sec_bPzr.AutoSizeInLayoutControl = True
        Me.Sec_bPzr.EditValue = True
        Me.Sec_bPzr.Location = New System.Drawing.Point(68, 229)
        Me.Sec_bPzr.Name = "Sec_bPzr"
        Me.Sec_bPzr.Properties.Caption = "Pzr"
        Me.Sec_bPzr.Size = New System.Drawing.Size(45, 19)
        Me.Sec_bPzr.TabIndex = 91
        '
        'Sec_bCts
        '
        Me.Sec_bCts.AutoSizeInLayoutControl = True
        Me.Sec_bCts.EditValue = True
        Me.Sec_bCts.Location = New System.Drawing.Point(68, 209)
        Me.Sec_bCts.Name = "Sec_bCts"
        Me.Sec_bCts.Properties.Caption = "Cts"
        Me.Sec_bCts.Size = New System.Drawing.Size(45, 19)
        Me.Sec_bCts.TabIndex = 90
        '
        'Sec_bCum
        '
        Me.Sec_bCum.AutoSizeInLayoutControl = True
        Me.Sec_bCum.EditValue = True
        Me.Sec_bCum.Location = New System.Drawing.Point(68, 189)
        Me.Sec_bCum.Name = "Sec_bCum"
        Me.Sec_bCum.Properties.Caption = "Cum"
        Me.Sec_bCum.Size = New System.Drawing.Size(45, 19)
        Me.Sec_bCum.TabIndex = 89
        '
        'Sec_bPer
        '
        Me.Sec_bPer.AutoSizeInLayoutControl = True
        Me.Sec_bPer.EditValue = True
        Me.Sec_bPer.Location = New System.Drawing.Point(68, 169)
        Me.Sec_bPer.Name = "Sec_bPer"
        Me.Sec_bPer.Properties.Caption = "Per"
        Me.Sec_bPer.Size = New System.Drawing.Size(45, 19)
        Me.Sec_bPer.TabIndex = 88
        '
        'Sec_bCar
        '
        Me.Sec_bCar.AutoSizeInLayoutControl = True
        Me.Sec_bCar.EditValue = True
        Me.Sec_bCar.Location = New System.Drawing.Point(68, 149)
        Me.Sec_bCar.Name = "Sec_bCar"
        Me.Sec_bCar.Properties.Caption = "Çar"
        Me.Sec_bCar.Size = New System.Drawing.Size(45, 19)
        Me.Sec_bCar.TabIndex = 87
        '
        'sec_bSal
        '
        Me.sec_bSal.AutoSizeInLayoutControl = True
        Me.sec_bSal.EditValue = True
        Me.sec_bSal.Location = New System.Drawing.Point(68, 129)
        Me.sec_bSal.Name = "sec_bSal"
        Me.sec_bSal.Properties.Caption = "Sal"
        Me.sec_bSal.Size = New System.Drawing.Size(45, 19)
        Me.sec_bSal.TabIndex = 86
        '
        'sec_bPzt
        '
        Me.sec_bPzt.AutoSizeInLayoutControl = True
        Me.sec_bPzt.EditValue = True
        Me.sec_bPzt.Location = New System.Drawing.Point(68, 109)
        Me.sec_bPzt.Name = "sec_bPzt"
        Me.sec_bPzt.Properties.Caption = "Pzt"
        Me.sec_bPzt.Size = New System.Drawing.Size(45, 19)
        Me.sec_bPzt.TabIndex = 85
        '
        'SimpleButton10
        '
        Me.SimpleButton10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton10.Location = New System.Drawing.Point(239, 273)
        Me.SimpleButton10.Name = "SimpleButton10"
        Me.SimpleButton10.Size = New System.Drawing.Size(75, 24)
        Me.SimpleButton10.TabIndex = 108
        Me.SimpleButton10.Text = "&Vazgeç"
        '
        'SimpleButton11
        '
        Me.SimpleButton11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton11.Location = New System.Drawing.Point(70, 273)
        Me.SimpleButton11.Name = "SimpleButton11"
        Me.SimpleButton11.Size = New System.Drawing.Size(169, 24)
        Me.SimpleButton11.TabIndex = 107
        Me.SimpleButton11.Text = "&Tamam"
        '
        'sec_sDepartmanKodu
        '
        Me.sec_sDepartmanKodu.Location = New System.Drawing.Point(70, 69)
        Me.sec_sDepartmanKodu.Name = "sec_sDepartmanKodu"
        Me.sec_sDepartmanKodu.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sDepartmanKodu.Properties.DisplayMember = "sDepartmanKodu"
        Me.sec_sDepartmanKodu.Properties.NullText = "[Departman]"
        Me.sec_sDepartmanKodu.Properties.ValueMember = "sDepartmanKodu"
        Me.sec_sDepartmanKodu.Size = New System.Drawing.Size(244, 20)
        Me.sec_sDepartmanKodu.TabIndex = 73
        '
        'LabelControl13
        '
        Me.LabelControl13.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl13.Location = New System.Drawing.Point(14, 71)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(35, 13)
        Me.LabelControl13.TabIndex = 72
        Me.LabelControl13.Text = "Derslik:"
        '
        'sec_sDepo
        '
        Me.sec_sDepo.Location = New System.Drawing.Point(70, 49)
        Me.sec_sDepo.Name = "sec_sDepo"
        Me.sec_sDepo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sDepo.Properties.DisplayMember = "sAciklama"
        Me.sec_sDepo.Properties.NullText = "[Depo]"
        Me.sec_sDepo.Properties.ValueMember = "sDepo"
        Me.sec_sDepo.Size = New System.Drawing.Size(244, 20)
        Me.sec_sDepo.TabIndex = 71
        '
        'LabelControl14
        '
        Me.LabelControl14.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl14.Location = New System.Drawing.Point(14, 52)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl14.TabIndex = 70
        Me.LabelControl14.Text = "Şube:"
        '
        'LabelControl17
        '
        Me.LabelControl17.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl17.Location = New System.Drawing.Point(14, 33)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl17.TabIndex = 69
        Me.LabelControl17.Text = "Eğitmen:"
        '
        'sec_nPersonelID
        '
        Me.sec_nPersonelID.Location = New System.Drawing.Point(70, 29)
        Me.sec_nPersonelID.Name = "sec_nPersonelID"
        Me.sec_nPersonelID.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_nPersonelID.Properties.DisplayMember = "sAdiSoyadi"
        Me.sec_nPersonelID.Properties.NullText = "[Egitmen]"
        Me.sec_nPersonelID.Properties.ValueMember = "nPersonelID"
        Me.sec_nPersonelID.Size = New System.Drawing.Size(244, 20)
        Me.sec_nPersonelID.TabIndex = 68
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.SimpleButton9)
        Me.GroupControl1.Controls.Add(Me.SimpleButton8)
        Me.GroupControl1.Controls.Add(Me.SimpleButton7)
        Me.GroupControl1.Controls.Add(Me.SimpleButton6)
        Me.GroupControl1.Controls.Add(Me.sec_sKodlamaTipi)
        Me.GroupControl1.Controls.Add(Me.sec_sSinifKodu4)
        Me.GroupControl1.Controls.Add(Me.sec_sSinifKodu3)
        Me.GroupControl1.Controls.Add(Me.sec_sSinifKodu2)
        Me.GroupControl1.Controls.Add(Me.sec_sSinifKodu1)
        Me.GroupControl1.Controls.Add(Me.txt_sAyrac)
        Me.GroupControl1.Controls.Add(Me.LabelControl15)
        Me.GroupControl1.Controls.Add(Me.lbl_sKod)
        Me.GroupControl1.Controls.Add(Me.lbl_Sinif_4)
        Me.GroupControl1.Controls.Add(Me.lbl_Sinif_3)
        Me.GroupControl1.Controls.Add(Me.lbl_Sinif_2)
        Me.GroupControl1.Controls.Add(Me.lbl_Sinif_1)
        Me.GroupControl1.Controls.Add(Me.btn_Vazgec)
        Me.GroupControl1.Controls.Add(Me.btn_Kaydet)
        Me.GroupControl1.Location = New System.Drawing.Point(62, 59)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(303, 206)
        Me.GroupControl1.TabIndex = 106
        Me.GroupControl1.Text = "Sınıflandırma Parametreleri"
        Me.GroupControl1.Visible = False
        '
        'SimpleButton9
        '
        Me.SimpleButton9.Image = CType(resources.GetObject("SimpleButton9.Image"), System.Drawing.Image)
        Me.SimpleButton9.Location = New System.Drawing.Point(244, 82)
        Me.SimpleButton9.Name = "SimpleButton9"
        Me.SimpleButton9.Size = New System.Drawing.Size(25, 22)
        Me.SimpleButton9.TabIndex = 112
        Me.SimpleButton9.Text = "&Ekle"
        '
        'SimpleButton8
        '
        Me.SimpleButton8.Image = CType(resources.GetObject("SimpleButton8.Image"), System.Drawing.Image)
        Me.SimpleButton8.Location = New System.Drawing.Point(244, 62)
        Me.SimpleButton8.Name = "SimpleButton8"
        Me.SimpleButton8.Size = New System.Drawing.Size(25, 22)
        Me.SimpleButton8.TabIndex = 111
        Me.SimpleButton8.Text = "&Ekle"
        '
        'SimpleButton7
        '
        Me.SimpleButton7.Image = CType(resources.GetObject("SimpleButton7.Image"), System.Drawing.Image)
        Me.SimpleButton7.Location = New System.Drawing.Point(244, 42)
        Me.SimpleButton7.Name = "SimpleButton7"
        Me.SimpleButton7.Size = New System.Drawing.Size(25, 22)
        Me.SimpleButton7.TabIndex = 110
        Me.SimpleButton7.Text = "&Ekle"
        '
        'SimpleButton6
        '
        Me.SimpleButton6.Image = CType(resources.GetObject("SimpleButton6.Image"), System.Drawing.Image)
        Me.SimpleButton6.Location = New System.Drawing.Point(244, 22)
        Me.SimpleButton6.Name = "SimpleButton6"
        Me.SimpleButton6.Size = New System.Drawing.Size(25, 22)
        Me.SimpleButton6.TabIndex = 109
        Me.SimpleButton6.Text = "&Ekle"
        '
        'sec_sKodlamaTipi
        '
        Me.sec_sKodlamaTipi.Location = New System.Drawing.Point(6, 127)
        Me.sec_sKodlamaTipi.Name = "sec_sKodlamaTipi"
        Me.sec_sKodlamaTipi.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.sec_sKodlamaTipi.Properties.Appearance.Options.UseBackColor = True
        Me.sec_sKodlamaTipi.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Normal"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Tartılı"), New DevExpress.XtraEditors.Controls.RadioGroupItem(Nothing, "Plu")})
        Me.sec_sKodlamaTipi.Size = New System.Drawing.Size(60, 64)
        Me.sec_sKodlamaTipi.TabIndex = 108
        '
        'sec_sSinifKodu4
        '
        Me.sec_sSinifKodu4.Location = New System.Drawing.Point(78, 81)
        Me.sec_sSinifKodu4.Name = "sec_sSinifKodu4"
        Me.sec_sSinifKodu4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sSinifKodu4.Properties.DisplayMember = "sAciklama"
        Me.sec_sSinifKodu4.Properties.NullText = "[Sınıf]"
        Me.sec_sSinifKodu4.Properties.ValueMember = "sSinifKodu"
        Me.sec_sSinifKodu4.Properties.View = Me.GridView11
        Me.sec_sSinifKodu4.Size = New System.Drawing.Size(160, 20)
        Me.sec_sSinifKodu4.TabIndex = 98
        '
        'GridView11
        '
        Me.GridView11.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView11.Name = "GridView11"
        Me.GridView11.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridView11.OptionsBehavior.Editable = False
        Me.GridView11.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView11.OptionsView.ShowAutoFilterRow = True
        Me.GridView11.OptionsView.ShowGroupPanel = False
        '
        'sec_sSinifKodu3
        '
        Me.sec_sSinifKodu3.Location = New System.Drawing.Point(78, 61)
        Me.sec_sSinifKodu3.Name = "sec_sSinifKodu3"
        Me.sec_sSinifKodu3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sSinifKodu3.Properties.DisplayMember = "sAciklama"
        Me.sec_sSinifKodu3.Properties.NullText = "[Sınıf]"
        Me.sec_sSinifKodu3.Properties.ValueMember = "sSinifKodu"
        Me.sec_sSinifKodu3.Properties.View = Me.GridView10
        Me.sec_sSinifKodu3.Size = New System.Drawing.Size(160, 20)
        Me.sec_sSinifKodu3.TabIndex = 97
        '
        'GridView10
        '
        Me.GridView10.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView10.Name = "GridView10"
        Me.GridView10.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridView10.OptionsBehavior.Editable = False
        Me.GridView10.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView10.OptionsView.ShowAutoFilterRow = True
        Me.GridView10.OptionsView.ShowGroupPanel = False
        '
        'sec_sSinifKodu2
        '
        Me.sec_sSinifKodu2.Location = New System.Drawing.Point(78, 41)
        Me.sec_sSinifKodu2.Name = "sec_sSinifKodu2"
        Me.sec_sSinifKodu2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sSinifKodu2.Properties.DisplayMember = "sAciklama"
        Me.sec_sSinifKodu2.Properties.NullText = "[Sınıf]"
        Me.sec_sSinifKodu2.Properties.ValueMember = "sSinifKodu"
        Me.sec_sSinifKodu2.Properties.View = Me.GridView9
        Me.sec_sSinifKodu2.Size = New System.Drawing.Size(160, 20)
        Me.sec_sSinifKodu2.TabIndex = 96
        '
        'GridView9
        '
        Me.GridView9.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView9.Name = "GridView9"
        Me.GridView9.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridView9.OptionsBehavior.Editable = False
        Me.GridView9.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView9.OptionsView.ShowAutoFilterRow = True
        Me.GridView9.OptionsView.ShowGroupPanel = False
        '
        'sec_sSinifKodu1
        '
        Me.sec_sSinifKodu1.Location = New System.Drawing.Point(78, 21)
        Me.sec_sSinifKodu1.Name = "sec_sSinifKodu1"
        Me.sec_sSinifKodu1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sSinifKodu1.Properties.DisplayMember = "sAciklama"
        Me.sec_sSinifKodu1.Properties.NullText = "[Sınıf]"
        Me.sec_sSinifKodu1.Properties.ValueMember = "sSinifKodu"
        Me.sec_sSinifKodu1.Properties.View = Me.GridLookUpEdit1View
        Me.sec_sSinifKodu1.Size = New System.Drawing.Size(160, 20)
        Me.sec_sSinifKodu1.TabIndex = 95
        '
        'GridLookUpEdit1View
        '
        Me.GridLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridLookUpEdit1View.Name = "GridLookUpEdit1View"
        Me.GridLookUpEdit1View.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridLookUpEdit1View.OptionsBehavior.Editable = False
        Me.GridLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridLookUpEdit1View.OptionsView.ShowAutoFilterRow = True
        Me.GridLookUpEdit1View.OptionsView.ShowGroupPanel = False
        '
        'txt_sAyrac
        '
        Me.txt_sAyrac.Location = New System.Drawing.Point(78, 101)
        Me.txt_sAyrac.Name = "txt_sAyrac"
        Me.txt_sAyrac.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txt_sAyrac.Properties.Appearance.Options.UseFont = True
        Me.txt_sAyrac.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sAyrac.Properties.Items.AddRange(New Object() {"", "-"})
        Me.txt_sAyrac.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.txt_sAyrac.Size = New System.Drawing.Size(160, 20)
        Me.txt_sAyrac.TabIndex = 102
        '
        'LabelControl15
        '
        Me.LabelControl15.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl15.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl15.Location = New System.Drawing.Point(6, 113)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(32, 13)
        Me.LabelControl15.TabIndex = 107
        Me.LabelControl15.Text = "Ayraç:"
        '
        'lbl_sKod
        '
        Me.lbl_sKod.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lbl_sKod.Location = New System.Drawing.Point(78, 121)
        Me.lbl_sKod.Name = "lbl_sKod"
        Me.lbl_sKod.Size = New System.Drawing.Size(160, 13)
        Me.lbl_sKod.TabIndex = 103
        Me.lbl_sKod.Text = "*"
        '
        'lbl_Sinif_4
        '
        Me.lbl_Sinif_4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_Sinif_4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_Sinif_4.Location = New System.Drawing.Point(8, 81)
        Me.lbl_Sinif_4.Name = "lbl_Sinif_4"
        Me.lbl_Sinif_4.Size = New System.Drawing.Size(60, 13)
        Me.lbl_Sinif_4.TabIndex = 102
        Me.lbl_Sinif_4.Text = "Sınıf Kodu 4:"
        '
        'lbl_Sinif_3
        '
        Me.lbl_Sinif_3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_Sinif_3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_Sinif_3.Location = New System.Drawing.Point(8, 61)
        Me.lbl_Sinif_3.Name = "lbl_Sinif_3"
        Me.lbl_Sinif_3.Size = New System.Drawing.Size(60, 13)
        Me.lbl_Sinif_3.TabIndex = 100
        Me.lbl_Sinif_3.Text = "Sınıf Kodu 3:"
        '
        'lbl_Sinif_2
        '
        Me.lbl_Sinif_2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_Sinif_2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_Sinif_2.Location = New System.Drawing.Point(8, 41)
        Me.lbl_Sinif_2.Name = "lbl_Sinif_2"
        Me.lbl_Sinif_2.Size = New System.Drawing.Size(60, 13)
        Me.lbl_Sinif_2.TabIndex = 98
        Me.lbl_Sinif_2.Text = "Sınıf Kodu 2:"
        '
        'lbl_Sinif_1
        '
        Me.lbl_Sinif_1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_Sinif_1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_Sinif_1.Location = New System.Drawing.Point(8, 21)
        Me.lbl_Sinif_1.Name = "lbl_Sinif_1"
        Me.lbl_Sinif_1.Size = New System.Drawing.Size(60, 13)
        Me.lbl_Sinif_1.TabIndex = 96
        Me.lbl_Sinif_1.Text = "Sınıf Kodu 1:"
        '
        'btn_Vazgec
        '
        Me.btn_Vazgec.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Vazgec.Image = CType(resources.GetObject("btn_Vazgec.Image"), System.Drawing.Image)
        Me.btn_Vazgec.Location = New System.Drawing.Point(220, 172)
        Me.btn_Vazgec.Name = "btn_Vazgec"
        Me.btn_Vazgec.Size = New System.Drawing.Size(75, 24)
        Me.btn_Vazgec.TabIndex = 105
        Me.btn_Vazgec.Text = "&Vazgeç"
        '
        'btn_Kaydet
        '
        Me.btn_Kaydet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Kaydet.Image = CType(resources.GetObject("btn_Kaydet.Image"), System.Drawing.Image)
        Me.btn_Kaydet.Location = New System.Drawing.Point(145, 172)
        Me.btn_Kaydet.Name = "btn_Kaydet"
        Me.btn_Kaydet.Size = New System.Drawing.Size(75, 24)
        Me.btn_Kaydet.TabIndex = 103
        Me.btn_Kaydet.Text = "&Onayla"
        '
        'txt_sKavala
        '
        Me.txt_sKavala.Location = New System.Drawing.Point(246, 156)
        Me.txt_sKavala.Name = "txt_sKavala"
        Me.txt_sKavala.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sKavala.Properties.DisplayMember = "sKavala"
        Me.txt_sKavala.Properties.NullText = "[Kavala]"
        Me.txt_sKavala.Properties.ValueMember = "sKavala"
        Me.txt_sKavala.Size = New System.Drawing.Size(90, 20)
        Me.txt_sKavala.TabIndex = 117
        '
        'txt_sBeden
        '
        Me.txt_sBeden.Location = New System.Drawing.Point(246, 136)
        Me.txt_sBeden.Name = "txt_sBeden"
        Me.txt_sBeden.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sBeden.Properties.DisplayMember = "sBeden"
        Me.txt_sBeden.Properties.NullText = "[Beden]"
        Me.txt_sBeden.Properties.ValueMember = "sBeden"
        Me.txt_sBeden.Size = New System.Drawing.Size(90, 20)
        Me.txt_sBeden.TabIndex = 116
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl5.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl5.Location = New System.Drawing.Point(203, 156)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl5.TabIndex = 115
        Me.LabelControl5.Text = "Kavala:"
        '
        'CheckButton4
        '
        Me.CheckButton4.Location = New System.Drawing.Point(357, 36)
        Me.CheckButton4.Name = "CheckButton4"
        Me.CheckButton4.Size = New System.Drawing.Size(20, 20)
        Me.CheckButton4.TabIndex = 114
        Me.CheckButton4.Text = "T"
        '
        'sec_bYazdir
        '
        Me.sec_bYazdir.EditValue = True
        Me.sec_bYazdir.Location = New System.Drawing.Point(249, 316)
        Me.sec_bYazdir.Name = "sec_bYazdir"
        Me.sec_bYazdir.Properties.Caption = "Etiket Yazdır"
        Me.sec_bYazdir.Size = New System.Drawing.Size(161, 19)
        Me.sec_bYazdir.TabIndex = 113
        '
        'CheckButton3
        '
        Me.CheckButton3.Location = New System.Drawing.Point(337, 36)
        Me.CheckButton3.Name = "CheckButton3"
        Me.CheckButton3.Size = New System.Drawing.Size(20, 20)
        Me.CheckButton3.TabIndex = 112
        Me.CheckButton3.Text = "P"
        '
        'CheckButton2
        '
        Me.CheckButton2.Location = New System.Drawing.Point(317, 36)
        Me.CheckButton2.Name = "CheckButton2"
        Me.CheckButton2.Size = New System.Drawing.Size(20, 20)
        Me.CheckButton2.TabIndex = 111
        Me.CheckButton2.Text = "8"
        '
        'CheckButton1
        '
        Me.CheckButton1.Location = New System.Drawing.Point(297, 36)
        Me.CheckButton1.Name = "CheckButton1"
        Me.CheckButton1.Size = New System.Drawing.Size(20, 20)
        Me.CheckButton1.TabIndex = 110
        Me.CheckButton1.Text = "13"
        '
        'sec_sSinifKodu
        '
        Me.sec_sSinifKodu.Location = New System.Drawing.Point(87, 316)
        Me.sec_sSinifKodu.Name = "sec_sSinifKodu"
        Me.sec_sSinifKodu.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.sec_sSinifKodu.Properties.DisplayMember = "sAciklama"
        Me.sec_sSinifKodu.Properties.NullText = "[Sınıf]"
        Me.sec_sSinifKodu.Properties.ValueMember = "sSinifKodu"
        Me.sec_sSinifKodu.Properties.View = Me.GridView1
        Me.sec_sSinifKodu.Size = New System.Drawing.Size(160, 20)
        Me.sec_sSinifKodu.TabIndex = 14
        '
        'GridView1
        '
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'SimpleButton5
        '
        Me.SimpleButton5.Location = New System.Drawing.Point(272, 36)
        Me.SimpleButton5.Name = "SimpleButton5"
        Me.SimpleButton5.Size = New System.Drawing.Size(25, 20)
        Me.SimpleButton5.TabIndex = 107
        Me.SimpleButton5.Text = "&Son"
        '
        'SimpleButton4
        '
        Me.SimpleButton4.Location = New System.Drawing.Point(247, 36)
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.Size = New System.Drawing.Size(25, 20)
        Me.SimpleButton4.TabIndex = 105
        Me.SimpleButton4.Text = "Kod"
        '
        'lbl_barcodestd
        '
        Me.lbl_barcodestd.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.lbl_barcodestd.Appearance.ForeColor = System.Drawing.Color.Red
        Me.lbl_barcodestd.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_barcodestd.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_barcodestd.Location = New System.Drawing.Point(277, 96)
        Me.lbl_barcodestd.Name = "lbl_barcodestd"
        Me.lbl_barcodestd.Size = New System.Drawing.Size(7, 13)
        Me.lbl_barcodestd.TabIndex = 104
        Me.lbl_barcodestd.Text = "*"
        '
        'lbl_checkdigit
        '
        Me.lbl_checkdigit.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.lbl_checkdigit.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl_checkdigit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_checkdigit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_checkdigit.Location = New System.Drawing.Point(251, 96)
        Me.lbl_checkdigit.Name = "lbl_checkdigit"
        Me.lbl_checkdigit.Size = New System.Drawing.Size(7, 13)
        Me.lbl_checkdigit.TabIndex = 103
        Me.lbl_checkdigit.Text = "*"
        '
        'txt_sRenk
        '
        Me.txt_sRenk.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sRenk", True))
        Me.txt_sRenk.EnterMoveNextControl = True
        Me.txt_sRenk.Location = New System.Drawing.Point(246, 116)
        Me.txt_sRenk.Name = "txt_sRenk"
        Me.txt_sRenk.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sRenk.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sRenk.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sRenk.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sRenk.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sRenk.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sRenk.Properties.DisplayMember = "sRenkAdi"
        Me.txt_sRenk.Properties.NullText = "[Renk]"
        Me.txt_sRenk.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.txt_sRenk.Properties.ValueMember = "sRenk"
        Me.txt_sRenk.Size = New System.Drawing.Size(90, 20)
        Me.txt_sRenk.TabIndex = 102
        '
        'ds_tbStok
        '
        Me.ds_tbStok.DataSetName = "NewDataSet"
        Me.ds_tbStok.Locale = New System.Globalization.CultureInfo("tr-TR")
        Me.ds_tbStok.Tables.AddRange(New System.Data.DataTable() {Me.DataTable1})
        '
        'DataTable1
        '
        Me.DataTable1.Columns.AddRange(New System.Data.DataColumn() {Me.DataColumn1, Me.DataColumn2, Me.DataColumn3, Me.DataColumn4, Me.DataColumn5, Me.DataColumn6, Me.DataColumn7, Me.DataColumn8, Me.DataColumn9, Me.DataColumn10, Me.DataColumn11, Me.DataColumn12, Me.DataColumn13, Me.DataColumn14, Me.DataColumn15, Me.DataColumn16, Me.DataColumn17, Me.DataColumn18, Me.DataColumn19, Me.DataColumn20, Me.DataColumn21, Me.DataColumn22, Me.DataColumn23, Me.DataColumn24, Me.DataColumn25, Me.DataColumn26, Me.DataColumn27, Me.DataColumn28, Me.DataColumn29, Me.DataColumn30})
        Me.DataTable1.TableName = "Table1"
        '
        'DataColumn1
        '
        Me.DataColumn1.ColumnName = "nStokID"
        '
        'DataColumn2
        '
        Me.DataColumn2.ColumnName = "sKodu"
        '
        'DataColumn3
        '
        Me.DataColumn3.ColumnName = "sAciklama"
        '
        'DataColumn4
        '
        Me.DataColumn4.ColumnName = "sKisaAdi"
        '
        'DataColumn5
        '
        Me.DataColumn5.ColumnName = "nStokTipi"
        '
        'DataColumn6
        '
        Me.DataColumn6.ColumnName = "sBedenTipi"
        '
        'DataColumn7
        '
        Me.DataColumn7.ColumnName = "sKavalaTipi"
        '
        'DataColumn8
        '
        Me.DataColumn8.ColumnName = "sRenk"
        '
        'DataColumn9
        '
        Me.DataColumn9.ColumnName = "sBeden"
        '
        'DataColumn10
        '
        Me.DataColumn10.ColumnName = "sKavala"
        '
        'DataColumn11
        '
        Me.DataColumn11.ColumnName = "sBirimCinsi1"
        '
        'DataColumn12
        '
        Me.DataColumn12.ColumnName = "sBirimCinsi2"
        '
        'DataColumn13
        '
        Me.DataColumn13.ColumnName = "nIskontoYuzdesi"
        Me.DataColumn13.DataType = GetType(Decimal)
        '
        'DataColumn14
        '
        Me.DataColumn14.ColumnName = "sKdvTipi"
        '
        'DataColumn15
        '
        Me.DataColumn15.ColumnName = "nTeminSuresi"
        Me.DataColumn15.DataType = GetType(Long)
        '
        'DataColumn16
        '
        Me.DataColumn16.ColumnName = "lAsgariMiktar"
        Me.DataColumn16.DataType = GetType(Decimal)
        '
        'DataColumn17
        '
        Me.DataColumn17.ColumnName = "lAzamiMiktar"
        Me.DataColumn17.DataType = GetType(Decimal)
        '
        'DataColumn18
        '
        Me.DataColumn18.ColumnName = "sOzelNot"
        '
        'DataColumn19
        '
        Me.DataColumn19.ColumnName = "nFiyatlandirma"
        Me.DataColumn19.DataType = GetType(Long)
        '
        'DataColumn20
        '
        Me.DataColumn20.ColumnName = "sModel"
        '
        'DataColumn21
        '
        Me.DataColumn21.ColumnName = "sKullaniciAdi"
        '
        'DataColumn22
        '
        Me.DataColumn22.ColumnName = "dteKayitTarihi"
        Me.DataColumn22.DataType = GetType(Date)
        '
        'DataColumn23
        '
        Me.DataColumn23.ColumnName = "bEksiyeDusulebilirmi"
        Me.DataColumn23.DataType = GetType(Boolean)
        '
        'DataColumn24
        '
        Me.DataColumn24.ColumnName = "sDefaultAsortiTipi"
        '
        'DataColumn25
        '
        Me.DataColumn25.ColumnName = "bEksideUyarsinmi"
        Me.DataColumn25.DataType = GetType(Boolean)
        '
        'DataColumn26
        '
        Me.DataColumn26.ColumnName = "bOTVVar"
        Me.DataColumn26.DataType = GetType(Boolean)
        '
        'DataColumn27
        '
        Me.DataColumn27.ColumnName = "sOTVTipi"
        '
        'DataColumn28
        '
        Me.DataColumn28.ColumnName = "nIskontoYuzdesiAV"
        Me.DataColumn28.DataType = GetType(Long)
        '
        'DataColumn29
        '
        Me.DataColumn29.ColumnName = "bEk1"
        Me.DataColumn29.DataType = GetType(Boolean)
        '
        'DataColumn30
        '
        Me.DataColumn30.ColumnName = "nEk2"
        Me.DataColumn30.DataType = GetType(Long)
        '
        'LabelControl9
        '
        Me.LabelControl9.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl9.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl9.Location = New System.Drawing.Point(211, 116)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl9.TabIndex = 101
        Me.LabelControl9.Text = "Renk:"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl8.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl8.Location = New System.Drawing.Point(205, 136)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl8.TabIndex = 99
        Me.LabelControl8.Text = "Beden:"
        '
        'lbl_sKisaAdi
        '
        Me.lbl_sKisaAdi.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_sKisaAdi.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_sKisaAdi.Location = New System.Drawing.Point(88, 19)
        Me.lbl_sKisaAdi.Name = "lbl_sKisaAdi"
        Me.lbl_sKisaAdi.Size = New System.Drawing.Size(6, 13)
        ToolTipTitleItem5.Text = "KısaNo"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = resources.GetString("ToolTipItem3.Text")
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "Kısa Kodlar"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipSeparatorItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.lbl_sKisaAdi.SuperTip = SuperToolTip3
        Me.lbl_sKisaAdi.TabIndex = 98
        Me.lbl_sKisaAdi.Text = "*"
        '
        'LabelControl16
        '
        Me.LabelControl16.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl16.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl16.Location = New System.Drawing.Point(206, 176)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(32, 13)
        Me.LabelControl16.TabIndex = 108
        Me.LabelControl16.Text = "Ağırlık:"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl6.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl6.Location = New System.Drawing.Point(9, 18)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl6.TabIndex = 97
        Me.LabelControl6.Text = "Son Kısa Kod:"
        '
        'txt_lFiyatM
        '
        Me.txt_lFiyatM.EnterMoveNextControl = True
        Me.txt_lFiyatM.Location = New System.Drawing.Point(87, 296)
        Me.txt_lFiyatM.Name = "txt_lFiyatM"
        Me.txt_lFiyatM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyatM.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem7.Text = "Maliyet Fiyatı"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Stoğun Kdv Dahil ,Iskontolar Düşülmüş , Ek Masrafları Eklenmiş Net Maliyet Rakamı" & _
            " Buraya Girilir."
        SuperToolTip4.Items.Add(ToolTipTitleItem7)
        SuperToolTip4.Items.Add(ToolTipItem4)
        Me.txt_lFiyatM.SuperTip = SuperToolTip4
        Me.txt_lFiyatM.TabIndex = 13
        '
        'txt_lFiyatA
        '
        Me.txt_lFiyatA.EnterMoveNextControl = True
        Me.txt_lFiyatA.Location = New System.Drawing.Point(87, 276)
        Me.txt_lFiyatA.Name = "txt_lFiyatA"
        Me.txt_lFiyatA.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyatA.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem8.Text = "Alış Fiyatı"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Stoğun Kdv Hariç Alış Fiyatı Buraya Girilir"
        SuperToolTip5.Items.Add(ToolTipTitleItem8)
        SuperToolTip5.Items.Add(ToolTipItem5)
        Me.txt_lFiyatA.SuperTip = SuperToolTip5
        Me.txt_lFiyatA.TabIndex = 12
        '
        'txt_lFiyat3
        '
        Me.txt_lFiyat3.EnterMoveNextControl = True
        Me.txt_lFiyat3.Location = New System.Drawing.Point(87, 236)
        Me.txt_lFiyat3.Name = "txt_lFiyat3"
        Me.txt_lFiyat3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyat3.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem9.Text = "Fiyatlandırma"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "3. Satış Fiyatı Buraya Girilir" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        SuperToolTip6.Items.Add(ToolTipTitleItem9)
        SuperToolTip6.Items.Add(ToolTipItem6)
        Me.txt_lFiyat3.SuperTip = SuperToolTip6
        Me.txt_lFiyat3.TabIndex = 10
        '
        'txt_lFiyat2
        '
        Me.txt_lFiyat2.EnterMoveNextControl = True
        Me.txt_lFiyat2.Location = New System.Drawing.Point(87, 216)
        Me.txt_lFiyat2.Name = "txt_lFiyat2"
        Me.txt_lFiyat2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyat2.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem10.Text = "Fiyatlandırma"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "2. Satış Fiyatı Buraya Girilir" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        SuperToolTip7.Items.Add(ToolTipTitleItem10)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.txt_lFiyat2.SuperTip = SuperToolTip7
        Me.txt_lFiyat2.TabIndex = 9
        '
        'txt_lFiyat1
        '
        Me.txt_lFiyat1.EnterMoveNextControl = True
        Me.txt_lFiyat1.Location = New System.Drawing.Point(87, 196)
        Me.txt_lFiyat1.Name = "txt_lFiyat1"
        Me.txt_lFiyat1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyat1.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem11.Text = "1. Satış Fiyat"
        ToolTipItem8.LeftIndent = 6
        ToolTipItem8.Text = "1. Satış Fiyatı Buraya Girilir"
        SuperToolTip8.Items.Add(ToolTipTitleItem11)
        SuperToolTip8.Items.Add(ToolTipItem8)
        Me.txt_lFiyat1.SuperTip = SuperToolTip8
        Me.txt_lFiyat1.TabIndex = 8
        '
        'lbl_sBarkod
        '
        Me.lbl_sBarkod.Appearance.ForeColor = System.Drawing.Color.Red
        Me.lbl_sBarkod.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_sBarkod.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_sBarkod.Location = New System.Drawing.Point(73, 96)
        Me.lbl_sBarkod.Name = "lbl_sBarkod"
        Me.lbl_sBarkod.Size = New System.Drawing.Size(6, 13)
        Me.lbl_sBarkod.TabIndex = 96
        Me.lbl_sBarkod.Text = "*"
        '
        'lbl_sKodu
        '
        Me.lbl_sKodu.Appearance.ForeColor = System.Drawing.Color.Red
        Me.lbl_sKodu.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_sKodu.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_sKodu.Location = New System.Drawing.Point(74, 36)
        Me.lbl_sKodu.Name = "lbl_sKodu"
        Me.lbl_sKodu.Size = New System.Drawing.Size(6, 13)
        Me.lbl_sKodu.TabIndex = 95
        Me.lbl_sKodu.Text = "*"
        '
        'lbl_Sinif1
        '
        Me.lbl_Sinif1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lbl_Sinif1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lbl_Sinif1.Location = New System.Drawing.Point(17, 316)
        Me.lbl_Sinif1.Name = "lbl_Sinif1"
        Me.lbl_Sinif1.Size = New System.Drawing.Size(60, 13)
        Me.lbl_Sinif1.TabIndex = 94
        Me.lbl_Sinif1.Text = "Sınıf Kodu 1:"
        '
        'sec_sFiyatTipiM
        '
        Me.sec_sFiyatTipiM.Enabled = False
        Me.sec_sFiyatTipiM.EnterMoveNextControl = True
        Me.sec_sFiyatTipiM.Location = New System.Drawing.Point(8, 296)
        Me.sec_sFiyatTipiM.Name = "sec_sFiyatTipiM"
        Me.sec_sFiyatTipiM.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipiM.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipiM.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipiM.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipiM.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipiM.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipiM.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipiM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipiM.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipiM.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipiM.Properties.ReadOnly = True
        Me.sec_sFiyatTipiM.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipiM.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipiM.Size = New System.Drawing.Size(73, 20)
        Me.sec_sFiyatTipiM.TabIndex = 24
        '
        'sec_sFiyatTipiA
        '
        Me.sec_sFiyatTipiA.Enabled = False
        Me.sec_sFiyatTipiA.EnterMoveNextControl = True
        Me.sec_sFiyatTipiA.Location = New System.Drawing.Point(8, 276)
        Me.sec_sFiyatTipiA.Name = "sec_sFiyatTipiA"
        Me.sec_sFiyatTipiA.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipiA.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipiA.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipiA.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipiA.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipiA.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipiA.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipiA.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipiA.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipiA.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipiA.Properties.ReadOnly = True
        Me.sec_sFiyatTipiA.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipiA.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipiA.Size = New System.Drawing.Size(73, 20)
        Me.sec_sFiyatTipiA.TabIndex = 23
        '
        'sec_sFiyatTipi3
        '
        Me.sec_sFiyatTipi3.Enabled = False
        Me.sec_sFiyatTipi3.EnterMoveNextControl = True
        Me.sec_sFiyatTipi3.Location = New System.Drawing.Point(8, 236)
        Me.sec_sFiyatTipi3.Name = "sec_sFiyatTipi3"
        Me.sec_sFiyatTipi3.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipi3.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipi3.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi3.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi3.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipi3.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipi3.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipi3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipi3.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipi3.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipi3.Properties.ReadOnly = True
        Me.sec_sFiyatTipi3.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipi3.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipi3.Size = New System.Drawing.Size(73, 20)
        ToolTipTitleItem12.Text = "Fiyat Tipleri"
        ToolTipItem9.LeftIndent = 6
        ToolTipItem9.Text = resources.GetString("ToolTipItem9.Text")
        SuperToolTip9.Items.Add(ToolTipTitleItem12)
        SuperToolTip9.Items.Add(ToolTipItem9)
        Me.sec_sFiyatTipi3.SuperTip = SuperToolTip9
        Me.sec_sFiyatTipi3.TabIndex = 22
        '
        'sec_sFiyatTipi2
        '
        Me.sec_sFiyatTipi2.Enabled = False
        Me.sec_sFiyatTipi2.EnterMoveNextControl = True
        Me.sec_sFiyatTipi2.Location = New System.Drawing.Point(8, 216)
        Me.sec_sFiyatTipi2.Name = "sec_sFiyatTipi2"
        Me.sec_sFiyatTipi2.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipi2.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipi2.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi2.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi2.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipi2.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipi2.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipi2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipi2.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipi2.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipi2.Properties.ReadOnly = True
        Me.sec_sFiyatTipi2.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipi2.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipi2.Size = New System.Drawing.Size(73, 20)
        ToolTipTitleItem13.Text = "Fiyat Tipleri"
        ToolTipItem10.LeftIndent = 6
        ToolTipItem10.Text = resources.GetString("ToolTipItem10.Text")
        SuperToolTip10.Items.Add(ToolTipTitleItem13)
        SuperToolTip10.Items.Add(ToolTipItem10)
        Me.sec_sFiyatTipi2.SuperTip = SuperToolTip10
        Me.sec_sFiyatTipi2.TabIndex = 21
        '
        'sec_sFiyatTipi1
        '
        Me.sec_sFiyatTipi1.Enabled = False
        Me.sec_sFiyatTipi1.EnterMoveNextControl = True
        Me.sec_sFiyatTipi1.Location = New System.Drawing.Point(8, 196)
        Me.sec_sFiyatTipi1.Name = "sec_sFiyatTipi1"
        Me.sec_sFiyatTipi1.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipi1.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipi1.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi1.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi1.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipi1.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipi1.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipi1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipi1.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipi1.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipi1.Properties.ReadOnly = True
        Me.sec_sFiyatTipi1.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipi1.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipi1.Size = New System.Drawing.Size(73, 20)
        ToolTipTitleItem14.Text = "Fiyat Tipleri"
        ToolTipItem11.LeftIndent = 6
        ToolTipItem11.Text = resources.GetString("ToolTipItem11.Text")
        SuperToolTip11.Items.Add(ToolTipTitleItem14)
        SuperToolTip11.Items.Add(ToolTipItem11)
        Me.sec_sFiyatTipi1.SuperTip = SuperToolTip11
        Me.sec_sFiyatTipi1.TabIndex = 20
        '
        'txt_sOTVtipi
        '
        Me.txt_sOTVtipi.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sOTVTipi", True))
        Me.txt_sOTVtipi.Location = New System.Drawing.Point(87, 156)
        Me.txt_sOTVtipi.Name = "txt_sOTVtipi"
        Me.txt_sOTVtipi.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sOTVtipi.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sOTVtipi.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sOTVtipi.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sOTVtipi.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sOTVtipi.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sOTVtipi.Properties.DisplayMember = "sOTVTipi"
        Me.txt_sOTVtipi.Properties.NullText = "[OTV]"
        Me.txt_sOTVtipi.Properties.ReadOnly = True
        Me.txt_sOTVtipi.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.txt_sOTVtipi.Properties.ValueMember = "sOTVTipi"
        Me.txt_sOTVtipi.Size = New System.Drawing.Size(100, 20)
        Me.txt_sOTVtipi.TabIndex = 7
        '
        'txt_OTVvar
        '
        Me.txt_OTVvar.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.bOTVVar", True))
        Me.txt_OTVvar.Location = New System.Drawing.Point(13, 156)
        Me.txt_OTVvar.Name = "txt_OTVvar"
        Me.txt_OTVvar.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_OTVvar.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_OTVvar.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_OTVvar.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_OTVvar.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_OTVvar.Properties.Caption = "Ötv Var:"
        Me.txt_OTVvar.Size = New System.Drawing.Size(61, 19)
        Me.txt_OTVvar.TabIndex = 6
        '
        'txt_sKdvTipi
        '
        Me.txt_sKdvTipi.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sKdvTipi", True))
        Me.txt_sKdvTipi.Location = New System.Drawing.Point(87, 136)
        Me.txt_sKdvTipi.Name = "txt_sKdvTipi"
        Me.txt_sKdvTipi.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sKdvTipi.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sKdvTipi.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sKdvTipi.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sKdvTipi.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sKdvTipi.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sKdvTipi.Properties.DisplayMember = "nKdvOrani"
        Me.txt_sKdvTipi.Properties.NullText = "[Kdv]"
        Me.txt_sKdvTipi.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.txt_sKdvTipi.Properties.ValueMember = "sKdvTipi"
        Me.txt_sKdvTipi.Size = New System.Drawing.Size(100, 20)
        ToolTipTitleItem15.Text = "KdvTipi"
        ToolTipItem12.LeftIndent = 6
        ToolTipItem12.Text = resources.GetString("ToolTipItem12.Text")
        ToolTipTitleItem16.LeftIndent = 6
        ToolTipTitleItem16.Text = "Kdv Departmanları"
        SuperToolTip12.Items.Add(ToolTipTitleItem15)
        SuperToolTip12.Items.Add(ToolTipItem12)
        SuperToolTip12.Items.Add(ToolTipSeparatorItem4)
        SuperToolTip12.Items.Add(ToolTipTitleItem16)
        Me.txt_sKdvTipi.SuperTip = SuperToolTip12
        Me.txt_sKdvTipi.TabIndex = 5
        '
        'LabelControl7
        '
        Me.LabelControl7.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl7.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl7.Location = New System.Drawing.Point(33, 136)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl7.TabIndex = 80
        Me.LabelControl7.Text = "Kdv Tipi:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl1.Location = New System.Drawing.Point(37, 96)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl1.TabIndex = 76
        Me.LabelControl1.Text = "Barkod:"
        '
        'txt_sBarkod
        '
        Me.txt_sBarkod.EnterMoveNextControl = True
        Me.txt_sBarkod.Location = New System.Drawing.Point(87, 96)
        Me.txt_sBarkod.Name = "txt_sBarkod"
        Me.txt_sBarkod.Properties.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sBarkod.Properties.Appearance.Options.UseForeColor = True
        Me.txt_sBarkod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sBarkod.Properties.MaxLength = 20
        Me.txt_sBarkod.Size = New System.Drawing.Size(160, 20)
        Me.txt_sBarkod.TabIndex = 3
        '
        'txt_sBirimCinsi1
        '
        Me.txt_sBirimCinsi1.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sBirimCinsi1", True))
        Me.txt_sBirimCinsi1.EnterMoveNextControl = True
        Me.txt_sBirimCinsi1.Location = New System.Drawing.Point(87, 116)
        Me.txt_sBirimCinsi1.Name = "txt_sBirimCinsi1"
        Me.txt_sBirimCinsi1.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sBirimCinsi1.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sBirimCinsi1.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sBirimCinsi1.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sBirimCinsi1.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sBirimCinsi1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_sBirimCinsi1.Properties.DisplayMember = "sBirimCinsi"
        Me.txt_sBirimCinsi1.Properties.NullText = "[Birim]"
        Me.txt_sBirimCinsi1.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.txt_sBirimCinsi1.Properties.ValueMember = "sBirimCinsi"
        Me.txt_sBirimCinsi1.Size = New System.Drawing.Size(100, 20)
        Me.txt_sBirimCinsi1.TabIndex = 4
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl4.Location = New System.Drawing.Point(23, 116)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(51, 13)
        Me.LabelControl4.TabIndex = 74
        Me.LabelControl4.Text = "Birim Cinsi:"
        '
        'txt_sKisaAdi
        '
        Me.txt_sKisaAdi.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sKisaAdi", True))
        Me.txt_sKisaAdi.EnterMoveNextControl = True
        Me.txt_sKisaAdi.Location = New System.Drawing.Point(87, 76)
        Me.txt_sKisaAdi.Name = "txt_sKisaAdi"
        Me.txt_sKisaAdi.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sKisaAdi.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sKisaAdi.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sKisaAdi.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sKisaAdi.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sKisaAdi.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_sKisaAdi.Properties.MaxLength = 20
        Me.txt_sKisaAdi.Size = New System.Drawing.Size(248, 20)
        Me.txt_sKisaAdi.TabIndex = 2
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl2.Location = New System.Drawing.Point(33, 76)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl2.TabIndex = 73
        Me.LabelControl2.Text = "Kısa Adı:"
        '
        'txt_sAdi
        '
        Me.txt_sAdi.DataBindings.Add(New System.Windows.Forms.Binding("EditValue", Me.ds_tbStok, "Table1.sAciklama", True))
        Me.txt_sAdi.EnterMoveNextControl = True
        Me.txt_sAdi.Location = New System.Drawing.Point(87, 56)
        Me.txt_sAdi.Name = "txt_sAdi"
        Me.txt_sAdi.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sAdi.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txt_sAdi.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.txt_sAdi.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.txt_sAdi.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.txt_sAdi.Properties.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_sAdi.Properties.MaxLength = 60
        Me.txt_sAdi.Size = New System.Drawing.Size(248, 20)
        Me.txt_sAdi.TabIndex = 1
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl3.Location = New System.Drawing.Point(55, 56)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(19, 13)
        Me.LabelControl3.TabIndex = 72
        Me.LabelControl3.Text = "Adı:"
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl10.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl10.Location = New System.Drawing.Point(22, 36)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl10.TabIndex = 68
        Me.LabelControl10.Text = "Stok Kodu:"
        '
        'txt_sKodu
        '
        Me.txt_sKodu.EnterMoveNextControl = True
        Me.txt_sKodu.Location = New System.Drawing.Point(87, 36)
        Me.txt_sKodu.Name = "txt_sKodu"
        Me.txt_sKodu.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_sKodu.Properties.MaxLength = 20
        Me.txt_sKodu.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem17.Text = "Stok Kodu"
        ToolTipItem13.LeftIndent = 6
        ToolTipItem13.Text = resources.GetString("ToolTipItem13.Text")
        ToolTipTitleItem18.LeftIndent = 6
        ToolTipTitleItem18.Text = "Kodlama"
        SuperToolTip13.Items.Add(ToolTipTitleItem17)
        SuperToolTip13.Items.Add(ToolTipItem13)
        SuperToolTip13.Items.Add(ToolTipSeparatorItem5)
        SuperToolTip13.Items.Add(ToolTipTitleItem18)
        Me.txt_sKodu.SuperTip = SuperToolTip13
        Me.txt_sKodu.TabIndex = 0
        '
        'BarCodeControl1
        '
        Me.BarCodeControl1.AutoModule = True
        Me.BarCodeControl1.Location = New System.Drawing.Point(251, 279)
        Me.BarCodeControl1.Name = "BarCodeControl1"
        Me.BarCodeControl1.Padding = New System.Windows.Forms.Padding(10, 2, 10, 0)
        Me.BarCodeControl1.Size = New System.Drawing.Size(121, 37)
        Me.BarCodeControl1.Symbology = EaN13Generator1
        Me.BarCodeControl1.TabIndex = 109
        Me.BarCodeControl1.Text = "123456789123"
        '
        'txt_lFiyat4
        '
        Me.txt_lFiyat4.EnterMoveNextControl = True
        Me.txt_lFiyat4.Location = New System.Drawing.Point(87, 256)
        Me.txt_lFiyat4.Name = "txt_lFiyat4"
        Me.txt_lFiyat4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.txt_lFiyat4.Size = New System.Drawing.Size(160, 20)
        ToolTipTitleItem19.Text = "Fiyatlandırma"
        ToolTipItem14.LeftIndent = 6
        ToolTipItem14.Text = "4. Satış Fiyatı Buraya Girilir" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        SuperToolTip14.Items.Add(ToolTipTitleItem19)
        SuperToolTip14.Items.Add(ToolTipItem14)
        Me.txt_lFiyat4.SuperTip = SuperToolTip14
        Me.txt_lFiyat4.TabIndex = 11
        '
        'sec_sFiyatTipi4
        '
        Me.sec_sFiyatTipi4.Enabled = False
        Me.sec_sFiyatTipi4.EnterMoveNextControl = True
        Me.sec_sFiyatTipi4.Location = New System.Drawing.Point(8, 256)
        Me.sec_sFiyatTipi4.Name = "sec_sFiyatTipi4"
        Me.sec_sFiyatTipi4.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.sec_sFiyatTipi4.Properties.Appearance.Options.UseFont = True
        Me.sec_sFiyatTipi4.Properties.AppearanceFocused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi4.Properties.AppearanceFocused.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.sec_sFiyatTipi4.Properties.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.sec_sFiyatTipi4.Properties.AppearanceFocused.Options.UseBackColor = True
        Me.sec_sFiyatTipi4.Properties.AppearanceFocused.Options.UseForeColor = True
        Me.sec_sFiyatTipi4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.sec_sFiyatTipi4.Properties.DisplayMember = "sAciklama"
        Me.sec_sFiyatTipi4.Properties.NullText = "[FiyatTipi]"
        Me.sec_sFiyatTipi4.Properties.ReadOnly = True
        Me.sec_sFiyatTipi4.Properties.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.DoubleClick
        Me.sec_sFiyatTipi4.Properties.ValueMember = "sFiyatTipi"
        Me.sec_sFiyatTipi4.Size = New System.Drawing.Size(73, 20)
        ToolTipTitleItem20.Text = "Fiyat Tipleri"
        ToolTipItem15.LeftIndent = 6
        ToolTipItem15.Text = resources.GetString("ToolTipItem15.Text")
        SuperToolTip15.Items.Add(ToolTipTitleItem20)
        SuperToolTip15.Items.Add(ToolTipItem15)
        Me.sec_sFiyatTipi4.SuperTip = SuperToolTip15
        Me.sec_sFiyatTipi4.TabIndex = 119
        '
        'txt_nOran4
        '
        Me.txt_nOran4.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nOran4.Location = New System.Drawing.Point(283, 256)
        Me.txt_nOran4.Name = "txt_nOran4"
        Me.txt_nOran4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nOran4.Properties.DisplayFormat.FormatString = "0,0.##"
        Me.txt_nOran4.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran4.Properties.EditFormat.FormatString = "#,0.##"
        Me.txt_nOran4.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran4.Size = New System.Drawing.Size(53, 20)
        Me.txt_nOran4.TabIndex = 127
        '
        'txt_nOran3
        '
        Me.txt_nOran3.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nOran3.Location = New System.Drawing.Point(283, 236)
        Me.txt_nOran3.Name = "txt_nOran3"
        Me.txt_nOran3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nOran3.Properties.DisplayFormat.FormatString = "0,0.##"
        Me.txt_nOran3.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran3.Properties.EditFormat.FormatString = "#,0.##"
        Me.txt_nOran3.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran3.Size = New System.Drawing.Size(53, 20)
        Me.txt_nOran3.TabIndex = 125
        '
        'txt_nOran2
        '
        Me.txt_nOran2.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nOran2.Location = New System.Drawing.Point(283, 216)
        Me.txt_nOran2.Name = "txt_nOran2"
        Me.txt_nOran2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nOran2.Properties.DisplayFormat.FormatString = "0,0.##"
        Me.txt_nOran2.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran2.Properties.EditFormat.FormatString = "#,0.##"
        Me.txt_nOran2.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran2.Size = New System.Drawing.Size(53, 20)
        Me.txt_nOran2.TabIndex = 123
        '
        'LabelControl19
        '
        Me.LabelControl19.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl19.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl19.Location = New System.Drawing.Point(251, 199)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl19.TabIndex = 120
        Me.LabelControl19.Text = "Oran:"
        '
        'LabelControl20
        '
        Me.LabelControl20.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl20.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl20.Location = New System.Drawing.Point(251, 219)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl20.TabIndex = 122
        Me.LabelControl20.Text = "Oran:"
        '
        'LabelControl21
        '
        Me.LabelControl21.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl21.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl21.Location = New System.Drawing.Point(251, 239)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl21.TabIndex = 124
        Me.LabelControl21.Text = "Oran:"
        '
        'LabelControl22
        '
        Me.LabelControl22.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl22.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl22.Location = New System.Drawing.Point(251, 259)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl22.TabIndex = 126
        Me.LabelControl22.Text = "Oran:"
        '
        'LabelControl23
        '
        Me.LabelControl23.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LabelControl23.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl23.Location = New System.Drawing.Point(38, 338)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl23.TabIndex = 128
        Me.LabelControl23.Text = "Mevcut:"
        '
        'txt_nMevcut
        '
        Me.txt_nMevcut.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nMevcut.Location = New System.Drawing.Point(87, 336)
        Me.txt_nMevcut.Name = "txt_nMevcut"
        Me.txt_nMevcut.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nMevcut.Size = New System.Drawing.Size(53, 20)
        Me.txt_nMevcut.TabIndex = 129
        '
        'txt_nAgirlik
        '
        Me.txt_nAgirlik.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nAgirlik.Location = New System.Drawing.Point(246, 176)
        Me.txt_nAgirlik.Name = "txt_nAgirlik"
        Me.txt_nAgirlik.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nAgirlik.Size = New System.Drawing.Size(90, 20)
        Me.txt_nAgirlik.TabIndex = 101
        '
        'txt_nOran1
        '
        Me.txt_nOran1.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txt_nOran1.Location = New System.Drawing.Point(283, 196)
        Me.txt_nOran1.Name = "txt_nOran1"
        Me.txt_nOran1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txt_nOran1.Properties.DisplayFormat.FormatString = "0,0.##"
        Me.txt_nOran1.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran1.Properties.EditFormat.FormatString = "#,0.##"
        Me.txt_nOran1.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.txt_nOran1.Size = New System.Drawing.Size(53, 20)
        Me.txt_nOran1.TabIndex = 121
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem13, Me.MenuItem14, Me.MenuItem2, Me.MenuItem1, Me.MenuItem3, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6})
        '
        'MenuItem13
        '
        Me.MenuItem13.DefaultItem = True
        Me.MenuItem13.Index = 0
        Me.MenuItem13.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.MenuItem13.Text = "Tamam"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 1
        Me.MenuItem14.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.MenuItem14.Text = "Vazgeç"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.MenuItem1.Text = "Ders"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 4
        Me.MenuItem3.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.MenuItem3.Text = "Ean13"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.MenuItem4.Text = "Ean8"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 6
        Me.MenuItem5.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.MenuItem5.Text = "Plu"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 7
        Me.MenuItem6.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.MenuItem6.Text = "Tartılı"
        '
        'frm_stok_kart_kisa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(375, 461)
        Me.ContextMenu = Me.ContextMenu1
        Me.Controls.Add(Me.PanelControl3)
        Me.Controls.Add(Me.PanelControl2)
        Me.Controls.Add(Me.PanelControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_stok_kart_kisa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stok Kayıt..."
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl3.ResumeLayout(False)
        Me.PanelControl3.PerformLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.txt_lAzamiMiktar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_dteEgitimTarihi.Properties.VistaTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_dteEgitimTarihi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nSayi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPzr_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPzr_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCts_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCts_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCum_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCum_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPer_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPer_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCar_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sCar_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sSal_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sSal_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPzt_EgitimSaati2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sPzt_EgitimSaati1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sec_bPzr.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sec_bCts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sec_bCum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sec_bPer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sec_bCar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_bSal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_bPzt.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sDepartmanKodu.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sDepo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_nPersonelID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.sec_sKodlamaTipi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sSinifKodu4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sSinifKodu3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sSinifKodu2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sSinifKodu1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sAyrac.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sKavala.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sBeden.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_bYazdir.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sSinifKodu.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sRenk.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ds_tbStok, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyatM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyatA.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyat3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyat2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyat1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipiM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipiA.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipi3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipi2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipi1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sOTVtipi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_OTVvar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sKdvTipi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sBarkod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sBirimCinsi1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sKisaAdi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sAdi.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_sKodu.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_lFiyat4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sec_sFiyatTipi4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nOran4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nOran3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nOran2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nMevcut.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nAgirlik.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_nOran1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
