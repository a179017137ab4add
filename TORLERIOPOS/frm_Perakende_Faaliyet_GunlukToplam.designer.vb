Partial Class frm_Perakende_Faaliyet_GunlukToplam
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents collToplamMiktar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collToplamIskonto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collNetTutar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collTahsilat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collVisa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collDiger As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collToplamTahsilat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colnSatisKayit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents collHavale As DevExpress.XtraGrid.Columns.GridColumn
End Class
