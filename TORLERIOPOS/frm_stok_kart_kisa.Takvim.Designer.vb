Partial Class frm_stok_kart_kisa
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CheckButton4 As DevExpress.XtraEditors.CheckButton
    Friend WithEvents SimpleButton10 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton11 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton12 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl20 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents sec_bPzt As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents sec_bSal As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Sec_bCar As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Sec_bPer As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Sec_bCum As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Sec_bCts As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Sec_bPzr As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents sec_nPersonelID As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents sec_sDepartmanKodu As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents sec_sDepo As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents sec_sFiyatTipi4 As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txt_sBeden As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txt_sKavala As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txt_dteEgitimTarihi As DevExpress.XtraEditors.DateEdit
    Friend WithEvents txt_lAzamiMiktar As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nMevcut As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nOran1 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nOran2 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nOran3 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nOran4 As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_nSayi As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txt_lFiyat4 As DevExpress.XtraEditors.CalcEdit
    Friend WithEvents txt_sPzt_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sPzt_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sSal_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sSal_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCar_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCar_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sPer_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sPer_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCum_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCum_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCts_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sCts_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sPzr_EgitimSaati1 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents txt_sPzr_EgitimSaati2 As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
