Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Class frm_musteri_liste
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set by the opener before the form is shown. When Load runs dataload, connection is used as
    ''' the connection string. kullanici also goes to the permission check, and all four values are
    ''' copied to every customer card opened from this list.
    ''' </summary>
    Public connection, firmano, donemno, kullanici As Object

    Private Sub frm_musteri_liste_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dataload()
    End Sub

    ''' <summary>
    ''' Lists every customer of tbMusteri into DataSet1 (the grid's source), ordered by code.
    ''' </summary>
    Private Sub dataload()
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        ' Fill adds rows to a table that already exists instead of replacing them. This clear
        ' keeps a refresh through MenuItem14 from listing each customer twice.
        DataSet1.Tables(0).Clear()
        Baglanti_.ConnectionString = connection
        da_.SelectCommand = cmd_
        ' READ UNCOMMITTED lets the list read without waiting on other sessions' locks, so it may
        ' show rows that are not yet committed. Musteri joins first and last name with one space.
        ' Under SQL Server's default null handling, a NULL in either part makes the whole name
        ' NULL.
        cmd_.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT *, sAdi + ' ' + sSoyadi AS Musteri FROM tbMusteri ORDER BY lKodu")
        cmd_.Connection = Baglanti_
        Baglanti_.Open()
        da_.Fill(DataSet1, "Table1")
        Baglanti_.Close()
        ' The grid is bound to the table itself, so DataMember is cleared. Later fills of the same
        ' table show up in the grid.
        GridControl1.DataSource = DataSet1.Tables(0)
        GridControl1.DataMember = Nothing
    End Sub

    ''' <summary>
    ''' Opens the customer card the way the main menu does; nMusteriID 0 opens a new customer.
    ''' </summary>
    Private Sub musteri_kart(ByVal nMusteriID As Object, ByVal lKodu As Object)
        Dim frm As New frm_musteri_kart
        ' The card gets the same session values as this list, so it works on the same connection
        ' and user.
        frm.firmano = firmano : frm.donemno = donemno : frm.connection = connection
        frm.kullanici = kullanici
        frm.nMusteriID = nMusteriID : frm.lKodu = lKodu
        ' Giving the card this list's MDI parent opens it as another child window of the same main
        ' window.
        frm.MdiParent = Me.MdiParent
        ' The card is built before the check, but it is shown only when yetki_kontrol returns True
        ' for this user and the card's form name.
        If yetki_kontrol(kullanici, frm.Name, True, 0) Then frm.Show()
    End Sub

    Private Sub analiz_musteri_karti()
        ' With no visible rows, the focused handle names no data row and GetDataRow would return
        ' Nothing, so the guard avoids reading columns from it. Double-click and MenuItem2 both
        ' reach the card through here.
        If GridView1.RowCount > 0 Then
            Dim dr As DataRow = GridView1.GetDataRow(GridView1.FocusedRowHandle)
            musteri_kart(dr("nMusteriID"), dr("lKodu"))
        End If
    End Sub

    Private Sub gorunum_yazdir()
        ' The document is generated into the printing system ps first. The ribbon preview then
        ' shows what was generated.
        printlink1.CreateDocument(ps)
        ps.PreviewRibbonFormEx.Show()
    End Sub

    Private Sub raporla(ByVal sTur As String, ByVal sFiltre As String, ByVal sDosya As String)
        ' The prompt and title pass through Sorgu_sDil with sDil before display. The same sTur
        ' also picks the export below, so callers must pass exactly Excel, Text or Pdf. With any
        ' other value the dialog runs and nothing is written.
        If XtraMessageBox.Show(Sorgu_sDil("Sonuçları " & sTur & " Dosyası Oluşturmak İstediğinize Emin misiniz...?", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            SaveFileDialog1.Filter = sFiltre
            SaveFileDialog1.InitialDirectory = "c:\"
            ' The name is only a suggestion; the export uses whatever path the dialog returns.
            SaveFileDialog1.FileName = sDosya
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                ' Exports are taken from the view rather than the bound table, so the file follows
                ' the grid's current filter, grouping and columns.
                Select Case sTur
                    Case "Excel" : GridView1.ExportToXls(SaveFileDialog1.FileName.ToString)
                    Case "Text" : GridView1.ExportToText(SaveFileDialog1.FileName.ToString)
                    Case "Pdf" : GridView1.ExportToPdf(SaveFileDialog1.FileName.ToString)
                End Select
            End If
        End If
    End Sub

    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        analiz_musteri_karti()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        GridView1.ColumnsCustomization()
    End Sub
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        analiz_musteri_karti()
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        musteri_kart(0, "")
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        gorunum_yazdir()
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        ' Filtering and grouping are only switched on; none of the handlers here turns them off
        ' again.
        GridView1.OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Default
        GridView1.OptionsCustomization.AllowFilter = True
    End Sub
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        GridView1.OptionsView.ShowGroupPanel = True
        GridView1.OptionsCustomization.AllowGroup = True
    End Sub
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        GridView1.ExpandAllGroups()
    End Sub
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        GridView1.CollapseAllGroups()
    End Sub
    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        ' A minimized window matches neither branch and keeps its state.
        If Me.WindowState = FormWindowState.Normal Then
            Me.WindowState = FormWindowState.Maximized
        ElseIf Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub
    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click
        Me.Close()
    End Sub
    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        dataload()
    End Sub
    Private Sub MenuItem29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem29.Click
        raporla("Excel", "Excel Dosyaları(*.xls) |*.xls", "Rapor.xls")
    End Sub
    Private Sub MenuItem30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem30.Click
        raporla("Text", "Text Dosyaları(*.txt) |*.txt", "Rapor.txt")
    End Sub
    Private Sub MenuItem31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem31.Click
        raporla("Pdf", "Pdf Dosyaları(*.pdf) |*.pdf", "Rapor.pdf")
    End Sub
    Private Sub BarButtonItem8_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem8.ItemClick
        gorunum_yazdir()
    End Sub
    Private Sub BarButtonItem9_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem9.ItemClick
        raporla("Excel", "Excel Dosyaları(*.xls) |*.xls", "Rapor.xls")
    End Sub
    Private Sub BarButtonItem10_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem10.ItemClick
        raporla("Text", "Text Dosyaları(*.txt) |*.txt", "Rapor.txt")
    End Sub
    Private Sub SimpleButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton4.Click
        Me.Close()
    End Sub

End Class
