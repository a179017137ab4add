Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient

Partial Public Class frm_tbSinif
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BarButtonItem9_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem9.ItemClick
        ' Nothing is rebuilt unless the user answers Yes.
        If DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ürün Ağacını Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil),
                                                      KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            ' The wait form appears with no fade-in and fades out, and stays up while the tree is
            ' built on this thread.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
            tbSinifAgaciOlustur()
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
        End If
    End Sub

End Class
