Imports DevExpress.XtraGrid

''' <summary>
''' Chooses the days of a register turnover report. "Ara" lists the sales saved for those days in
''' DataSet1 table POS; "Tamam" keeps the days in dteIlk/dteSon for the report queries.
''' </summary>
Public Class frmkasaara
    Inherits Form

    ''' <summary>
    ''' These fields are Shared, so the chosen days outlive the form. The next instance starts its
    ''' pickers at the last days confirmed, and both start at Today.
    ''' </summary>
    Public Shared dteIlk As Date = Today, dteSon As Date = Today
    Public kasa As String, islem As Integer
    ''' <summary>
    ''' The POS table is created in the constructor and filled by Ara.
    ''' </summary>
    Public DataSet1 As New DataSet
    Friend lblpos As New Label
    Friend WithEvents dte_ilk, dte_son As DateTimePicker
    Friend WithEvents btn_ara, btn_tamam As Button
    Friend GridControl1 As New GridControl

    Public Sub New()
        dte_ilk = New DateTimePicker : dte_ilk.Value = dteIlk
        dte_son = New DateTimePicker : dte_son.Value = dteSon
        btn_ara = New Button : btn_ara.Text = "Ara"
        btn_tamam = New Button : btn_tamam.Text = "Tamam"
        lblpos.SetBounds(10, 10, 300, 20)
        dte_ilk.SetBounds(10, 35, 150, 22)
        dte_son.SetBounds(170, 35, 150, 22)
        btn_ara.SetBounds(330, 35, 80, 24)
        btn_tamam.SetBounds(420, 35, 80, 24)
        GridControl1.SetBounds(10, 65, 490, 280)
        Me.Controls.AddRange(New Control() {lblpos, dte_ilk, dte_son, btn_ara, btn_tamam, GridControl1})
        Me.Text = "Kasa Ara"
        Me.Width = 530
        Me.Height = 390
        ' Enter confirms the days as Tamam does.
        Me.AcceptButton = btn_tamam
        ' The table exists before the first search, so Clear in btn_ara always finds it. Fill adds
        ' its columns on the first search.
        DataSet1.Tables.Add("POS")
    End Sub

    Private Sub btn_ara_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_ara.Click
        Dim baglanti As New OleDb.OleDbConnection
        baglanti.ConnectionString = AppYazarKasa.connection
        Dim komut As New OleDb.OleDbCommand
        komut.Connection = baglanti
        ' OleDb binds ? markers by position, not by name. ILK must therefore be added before SON.
        komut.CommandText = "SELECT * FROM BTBLINTERPOSSATIS WHERE TARIH >= ? AND TARIH <= ? ORDER BY TARIHSAAT, FISKODU"
        ' .Date drops the time part, so a pick of 10:30 is passed as that day at 00:00.
        komut.Parameters.AddWithValue("@ILK", dte_ilk.Value.Date)
        komut.Parameters.AddWithValue("@SON", dte_son.Value.Date)
        Dim adapter As New OleDb.OleDbDataAdapter
        adapter.SelectCommand = komut
        ' Fill appends to existing rows, so clearing first makes each search replace the list
        ' instead of adding to it.
        DataSet1.Tables("POS").Clear()
        baglanti.Open()
        adapter.Fill(DataSet1, "POS")
        baglanti.Close()
        GridControl1.DataSource = DataSet1.Tables("POS")
    End Sub

    Private Sub btn_tamam_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_tamam.Click
        ' Only the dates are kept. Tamam does not need a search to have been run.
        dteIlk = dte_ilk.Value.Date
        dteSon = dte_son.Value.Date
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
