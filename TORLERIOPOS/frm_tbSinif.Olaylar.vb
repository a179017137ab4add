Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports System.Data.SqlClient

Partial Public Class frm_tbSinif
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Lists the classes of Table (code and description); rows added, changed or deleted in the
    ''' grid are written by Kaydet.
    ''' </summary>
    Private Sub frm_tbSinif_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs only once, when the form is first shown, so Table must be set before Show. The
        ' table name goes into the caption and into the SQL text.
        Text = Text & " - " & Table
        ' Column order matters here. Rows.Add in BarButtonItem1 fills sSinifKodu and then
        ' sAciklama by position, and Kaydet reads the row states of this same DataTable.
        GridControl1.DataSource = frm_stok_envanter.tablo(connection, "SELECT sSinifKodu, sAciklama FROM " & Table & " ORDER BY sSinifKodu")
    End Sub

    Private Sub BarButtonItem1_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        CType(GridControl1.DataSource, DataTable).Rows.Add("", "")
        ' Focusing RowCount - 1 puts the user on the new row, which is expected to be the last
        ' one. Kaydet later inserts it because its state is Added.
        GridView1.FocusedRowHandle = GridView1.RowCount - 1
    End Sub

    Private Sub BarButtonItem2_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        ' Delete only marks a row loaded from the table as Deleted, and Kaydet removes it from the
        ' database. A row added since the last save is dropped at once and never reaches the
        ' database. The count guard avoids calling GetFocusedDataRow on an empty grid.
        If GridView1.RowCount > 0 Then GridView1.GetFocusedDataRow.Delete()
    End Sub

    Private Sub BarButtonItem3_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        ' Commits the value still in the open cell editor, so text being typed is counted in the
        ' row states below.
        GridView1.PostEditor()
        Dim dt As DataTable = GridControl1.DataSource
        ' Deleted rows stay in Rows until AcceptChanges, so this loop still sees them.
        For Each dr As DataRow In dt.Rows
            If dr.RowState = DataRowState.Deleted Then
                ' A deleted row can be read only through its Original version. That version is the
                ' code the row was loaded with.
                frm_stok_envanter.calistir(connection, "DELETE FROM " & Table & " WHERE sSinifKodu = ?", dr("sSinifKodu", DataRowVersion.Original))
            ElseIf dr.RowState = DataRowState.Modified Then
                ' The WHERE uses the Original code, so a changed code updates the same record. For
                ' example, T004M1 renamed to T004M9 sends SET sSinifKodu = 'T004M9' … WHERE
                ' sSinifKodu = 'T004M1'.
                frm_stok_envanter.calistir(connection, "UPDATE " & Table & " SET sSinifKodu = ?, sAciklama = ? WHERE sSinifKodu = ?", dr("sSinifKodu"), dr("sAciklama"), dr("sSinifKodu", DataRowVersion.Original))
            ElseIf dr.RowState = DataRowState.Added Then
                frm_stok_envanter.calistir(connection, "INSERT INTO " & Table & " (sSinifKodu, sAciklama) VALUES (?, ?)", dr("sSinifKodu"), dr("sAciklama"))
            End If
        Next
        ' Deleted rows are removed and the rest become Unchanged, so a second Kaydet sends
        ' nothing. If any statement throws, the loop ends before this line and every row keeps its
        ' state.
        dt.AcceptChanges()
    End Sub

    Private Sub BarButtonItem9_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem9.ItemClick
        ' Nothing is rebuilt unless the user answers Yes.
        If DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Ürün Ağacını Oluşturmak İstediğinize Emin misiniz...?", KeyCode.sDil),
                                                      KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
            ' The wait form appears with no fade-in and fades out, and stays up while the tree is
            ' built on this thread.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
            tbSinifAgaciOlustur()
            ' This line is reached only when tbSinifAgaciOlustur returns without throwing.
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
        End If
    End Sub

End Class
