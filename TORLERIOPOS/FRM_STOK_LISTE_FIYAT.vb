' Shows a searchable stock price list in a DevExpress grid. On load it sets the price and class
' column captions from shared settings and translates every caption. It restores the grid layout,
' the last search position and the last criterion, then loads the colour lookup and runs the
' search at once if the search box already holds text. Searches go through dataload, which binds
' the first table returned by stok, while lookups go through sorgu using the public connection
' string. Search position and criterion are written back to the registry on closing, and the grid
' layout when the save menu item is used.
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.Repository

Imports DevExpress.XtraEditors.Controls
Imports System.Resources
Imports Microsoft.Win32
Partial Public Class frm_stok_liste_fiyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Connection string that sorgu copies into each new OleDbConnection; it must be set before the
    ''' form loads, because Load calls dataload_renk, which opens it.
    ''' </summary>
    Public connection
    ''' <summary>
    ''' Read once in Load to decide whether MenuItem23 is visible, so a caller must set it before
    ''' the form is shown for it to take effect.
    ''' </summary>
    Public sil As Boolean
    Public islemstatus, market As Boolean
    Private count As Object
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents Label2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colSinif1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSinif10 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents sec_renk As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents colFIYAT1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFIYAT2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFIYAT3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents colFIYAT5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFIYAT6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFIYAT4 As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Persists the search position and criterion under a subkey named after the form, which Load
    ''' reads back on the next opening.
    ''' </summary>
    Private Sub frm_stok_liste_fiyat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' CreateSubKey opens each level or creates it when absent, so the first save also works;
        ' the Using block disposes all four keys.
        Using software As RegistryKey = Registry.CurrentUser.CreateSubKey("Software"), fennovel As RegistryKey = software.CreateSubKey("FENNOVEL"), ara As RegistryKey = fennovel.CreateSubKey("Ara"), setting As RegistryKey = ara.CreateSubKey(Me.Name.ToString)
            setting.SetValue("Konum", sec_konum.Text)
            setting.SetValue("Kriter", sec_kriter.Text)
        End Using
    End Sub
    ''' <summary>
    ''' Handles the form's own Load event, whatever the method name says; the order of steps below
    ''' matters for captions and for the first search.
    ''' </summary>
    Private Sub frm_cari_faturalar_acik_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' These captions are set before gorunum_yukle runs, so they also pass through its
        ' translation loop over the grid columns.
        colFIYAT1.Caption = sFiyat1Aciklama
        colFIYAT2.Caption = sFiyat2Aciklama
        colFIYAT3.Caption = sFiyat3Aciklama
        colFIYAT4.Caption = sFiyat4Aciklama
        colFIYAT5.Caption = sFiyat5Aciklama
        colFIYAT6.Caption = sFiyat6Aciklama
        colSinif1.Caption = sStokSinifTipi1
        colSinif2.Caption = sStokSinifTipi2
        colSinif3.Caption = sStokSinifTipi3
        colSinif4.Caption = sStokSinifTipi4
        colSinif5.Caption = sStokSinifTipi5
        colSinif6.Caption = sStokSinifTipi6
        colSinif7.Caption = sStokSinifTipi7
        colSinif8.Caption = sStokSinifTipi8
        colSinif9.Caption = sStokSinifTipi9
        colSinif10.Caption = sStokSinifTipi10
        ' A failure in fonts, translation or layout restore is swallowed so the form still opens
        ' with designer settings.
        Try
            gorunum_yukle()
        Catch ex As Exception
        End Try
        ' A form whose title is 'Stok Gör...' keeps whatever criteria the caller set and ignores
        ' the saved ones.
        If Me.Text = "Stok Gör..." Then
        Else
            ' Saved criteria are restored only when no search text was passed in before loading.
            If txt_ara.Text.ToString = "" Then
                Try
                    ' OpenSubKey returns Nothing for a missing key, so on a first run this chain
                    ' throws and the Catch supplies the default 'Başlar'; the same holds for 'Ad'
                    ' below.
                    sec_kriter.Text = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("FENNOVEL").OpenSubKey("Ara").OpenSubKey(Me.Name.ToString).GetValue("Kriter").ToString
                Catch ex As Exception
                    sec_kriter.Text = "Başlar"
                End Try
                Try
                    sec_konum.Text = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("FENNOVEL").OpenSubKey("Ara").OpenSubKey(Me.Name.ToString).GetValue("Konum").ToString
                Catch ex As Exception
                    sec_konum.Text = "Ad"
                End Try

            End If
        End If


        PanelControl1.Focus()
        GroupControl1.Focus()
        GroupControl1.Select()
        dataload_renk()
        ' A caller that fills txt_ara before showing the form gets the search run immediately;
        ' otherwise the box is cleared and given focus for typing.
        If txt_ara.EditValue <> "" Then

            Label2.Text = Sorgu_sDil("Lütfen Bekleyiniz...", sDil)
            Label2.Refresh()
            Cursor.Current = Cursors.WaitCursor
            Cursor.Show()

            dataload(txt_ara.EditValue, sec_konum.Text, sec_kriter.Text)


            Label2.Text = Sorgu_sDil("Tamamlandı...", sDil)
            Cursor.Current = Cursors.Default
            Cursor.Hide()
        Else
            txt_ara.EditValue = ""
            txt_ara.Focus()
            txt_ara.Select()
        End If
        ' Only an explicit True or False changes MenuItem23; the designer's visibility is
        ' otherwise kept.
        If sil = True Then
            MenuItem23.Visible = True
        ElseIf sil = False Then
            MenuItem23.Visible = False
        End If
    End Sub
    Private Sub SimpleButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton2.Click
        Me.Close()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        GridView1.ColumnsCustomization()
    End Sub
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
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
        ' Toggles between normal and maximized; a minimized window matches neither branch and is
        ' left as is.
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
        txt_ara.Focus()
        txt_ara.SelectAll()
    End Sub
    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        SimpleButton3.PerformClick()
    End Sub
    ''' <summary>
    ''' Runs a search with the current text, position and criterion, showing translated progress
    ''' text in Label2 around the call.
    ''' </summary>
    Private Sub SimpleButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton3.Click
        Label2.Text = Sorgu_sDil("Lütfen Bekleyiniz...", sDil)
        Label2.Refresh()
        dataload(txt_ara.EditValue, sec_konum.Text, sec_kriter.Text)
        Label2.Text = Sorgu_sDil("Tamamlandı...", sDil)
    End Sub
    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click
        ' The menu item's checked state is flipped first and then copied, so the auto filter row
        ' always follows the check mark.
        MenuItem19.Checked = Not MenuItem19.Checked
        GridView1.OptionsView.ShowAutoFilterRow = MenuItem19.Checked
    End Sub
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        gorunum_kaydet()
    End Sub
    Private Sub SimpleButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        gorunum_yazdir()
    End Sub
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        gorunum_yazdir()
    End Sub
    ''' <summary>
    ''' Builds the print document from printlink1 into ps and opens it in the ribbon preview window.
    ''' </summary>
    Private Sub gorunum_yazdir()
        printlink1.CreateDocument(ps)
        ps.PreviewRibbonFormEx.Show()
    End Sub

    Private Sub gorunum_kaydet()
        ' Uses the same registry path that gorunum_yukle restores from, so a saved layout comes
        ' back the next time this form loads.
        GridView1.SaveLayoutToRegistry("SOFTWARE\FENNOVEL\VIEW\MAGAZA\" + Me.Name.ToString + "")
        XtraMessageBox.Show(Sorgu_sDil("Görünüm Kaydedildi", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    Private Sub gorunum_yukle()
        Dim renk_skin As Single
        Try
            ' A zero or negative size keeps the designer fonts; otherwise rows, footer and headers
            ' all get the same Tahoma size.
            If nFontSize > 0 Then
                renk_skin = Convert.ToSingle(nFontSize)
                GridView1.Appearance.Row.Font = New System.Drawing.Font("Tahoma", renk_skin, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
                GridView1.Appearance.FooterPanel.Font = New System.Drawing.Font("Tahoma", renk_skin, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
                GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Tahoma", renk_skin, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
                renk_skin = 0
            End If

        Catch ex As Exception

        End Try
        'ceviri
        For Each Item As DevExpress.XtraBars.BarItem In BarManager1.Items
            ' Each caption is handed to Sorgu_sDil with the language in sDil and replaced by
            ' whatever it returns.
            Item.Caption = Sorgu_sDil(Item.Caption, sDil)
        Next
        For Each item As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            item.Caption = Sorgu_sDil(item.Caption, sDil)
        Next
        For Each item In ContextMenu1.MenuItems
            item.text = Sorgu_sDil(item.text, sDil)
        Next
        SimpleButton1.Text = Sorgu_sDil(SimpleButton1.Text, sDil)
        SimpleButton2.Text = Sorgu_sDil(SimpleButton2.Text, sDil)
        SimpleButton3.Text = Sorgu_sDil(SimpleButton3.Text, sDil)
        ' Restored last, after fonts and captions are applied, from the key written by
        ' gorunum_kaydet.
        GridView1.RestoreLayoutFromRegistry("SOFTWARE\FENNOVEL\VIEW\MAGAZA\" + Me.Name.ToString + "")
    End Sub
    Private Sub dataload_renk()
        ' Binds every row of tbRenk, fetched through sorgu_query and sorgu, as the data source of
        ' the colour lookup editor.
        sec_renk.DataSource = sorgu(sorgu_query("SELECT * FROM tbRenk")).Tables(0)
    End Sub

    ''' <summary>
    ''' Replaces DataSet1 with the result of stok for the given text, position and criterion, and
    ''' binds its first table to the grid.
    ''' </summary>
    Private Sub dataload(ByVal ara As String, ByVal konum As String, ByVal kriter As String)
        DataSet1 = stok(ara, konum, kriter)
        GridControl1.DataSource = DataSet1.Tables(0)
        ' DataMember is cleared because the data source is already the table itself, not the
        ' DataSet.
        GridControl1.DataMember = Nothing
        GridControl1.Focus()
    End Sub

    ''' <summary>
    ''' Runs a query on a new connection built from the connection field and returns the filled
    ''' DataSet, with the result table named TABLE1.
    ''' </summary>
    Private Function sorgu(ByVal query As String) As DataSet
        Dim connStr As New OleDbConnection()
        Dim da As New OleDbDataAdapter()
        Dim cmd As New OleDbCommand()
        connStr.ConnectionString = connection
        da.SelectCommand = cmd
        cmd.CommandText = query
        cmd.Connection = connStr
        ' Open sits before the Try, so a failed Open throws without reaching Finally; once opened,
        ' the connection is closed even if Fill throws.
        connStr.Open()
        Dim ds As New DataSet()
        Try
            Dim count As Integer = da.Fill(ds, "TABLE1")
        Finally
            connStr.Close()
        End Try
        Return ds

    End Function

    ''' <summary>
    ''' Builds the comparison part of a WHERE clause from a value and a Turkish criterion word, for
    ''' example deger "ab" with "Başlar" gives " LIKE 'ab%' " and with "İçerir" gives " LIKE '%ab%'
    ''' ".
    ''' </summary>
    Friend Shared Function sorgu_kriter_string(ByVal deger As String, ByVal kriter As String) As String
        Dim select_kriter As String = ""
        ' Doubling single quotes keeps a value such as O'Neil inside the literal: "İçerir" then
        ' yields " LIKE '%O''Neil%' ".
        deger = Replace(deger, "'", "''")
        If kriter = "Başlar" Then
            select_kriter = " LIKE '" + deger + "%' "
        ElseIf kriter = "Biter" Then
            select_kriter = " LIKE '%" + deger + "' "
        ElseIf kriter = "İçerir" Then
            select_kriter = " LIKE '%" + deger + "%' "
        ElseIf kriter = "Boş" Then
            ' "Boş" and "Dolu" ignore deger entirely and test only for NULL or a non-empty value.
            select_kriter = " IS NULL "
        ElseIf kriter = "Dolu" Then
            select_kriter = " <> '' "
        ElseIf kriter = "Farklı" Then
            select_kriter = " <> '" + deger + "' "
        ElseIf kriter = "Büyük" Then
            select_kriter = " >  '" + deger + "' "
        ElseIf kriter = "Küçük" Then
            select_kriter = " < '" + deger + "' "
        ElseIf kriter = "Eşittir" Then
            select_kriter = " = '" + deger + "' "
        End If
        ' An unrecognised criterion, including an empty one, returns an empty string, so the
        ' caller gets no comparison text.
        Return (select_kriter)
    End Function
End Class
