''' <summary>
''' Son kodlar: açanın tablosunda (islem) en son verilen kodlar; seçilen kod lbl_Kod'da, Tamam ile döner.
''' </summary>
Public Class frm_tbSonKod
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The opener sets these before Show. connection is passed to frm_stok_envanter.tablo in Load.
    ''' </summary>
    Public firmano, donemno, connection, kullanici As Object
    ''' <summary>
    ''' This is the table that Load reads. It is joined into the SQL text, so it must name a table
    ''' with sKodu and sAciklama columns.
    ''' </summary>
    Public islem As String
    Friend WithEvents GridControl1 As New DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As New DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents lbl_Kod As New DevExpress.XtraEditors.LabelControl
    Friend WithEvents SimpleButton1 As New DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As New DevExpress.XtraEditors.SimpleButton

    Public Sub New()
        GridControl1.MainView = GridView1
        GridView1.GridControl = GridControl1
        ' The list is read-only; a row is only picked, and its code is shown in lbl_Kod.
        GridView1.OptionsBehavior.Editable = False
        GridControl1.Dock = DockStyle.Fill
        Dim alt As New DevExpress.XtraEditors.PanelControl
        alt.Dock = DockStyle.Bottom
        alt.Height = 36
        lbl_Kod.Location = New Point(8, 10)
        ' A button's DialogResult closes a form shown with ShowDialog and returns that result, so
        ' Tamam and Vazgeç need no click handlers.
        SimpleButton1.Text = "&Tamam" : SimpleButton1.DialogResult = DialogResult.OK
        SimpleButton1.Location = New Point(220, 6) : SimpleButton1.Size = New Size(75, 24)
        SimpleButton2.Text = "&Vazgeç" : SimpleButton2.DialogResult = DialogResult.Cancel
        SimpleButton2.Location = New Point(300, 6) : SimpleButton2.Size = New Size(75, 24)
        alt.Controls.AddRange(New Control() {lbl_Kod, SimpleButton1, SimpleButton2})
        Controls.Add(GridControl1)
        ' alt is added after the grid, so it is docked first. The Fill grid then takes only the
        ' space above the 36-pixel panel.
        Controls.Add(alt)
        ' Enter works as Tamam and Esc as Vazgeç.
        AcceptButton = SimpleButton1
        CancelButton = SimpleButton2
        ClientSize = New Size(384, 300)
        Name = "frm_tbSonKod"
        Text = "Son Kodlar"
    End Sub

    Private Sub frm_tbSonKod_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Gives the 20 highest codes, highest first.
        GridControl1.DataSource = frm_stok_envanter.tablo(connection, "SELECT TOP 20 sKodu, sAciklama FROM " & islem & " ORDER BY sKodu DESC")
        ' The handler reads neither argument, so calling it with Nothing shows the focused row's
        ' code as soon as the list is loaded.
        GridView1_FocusedRowChanged(Nothing, Nothing)
    End Sub

    Private Sub GridView1_FocusedRowChanged(ByVal sender As Object, ByVal e As EventArgs) Handles GridView1.FocusedRowChanged
        ' With no rows the label keeps its previous text. A DBNull code becomes an empty string
        ' through ToString.
        If GridView1.RowCount > 0 Then lbl_Kod.Text = GridView1.GetDataRow(GridView1.FocusedRowHandle)("sKodu").ToString
    End Sub
End Class
