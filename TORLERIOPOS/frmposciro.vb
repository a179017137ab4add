Imports DevExpress.XtraGrid

''' <summary>
''' Register turnover of the days tarih..tarih2: receipts and turnover of the sales saved from the
''' registers nIlkKasa..nSonKasa (all registers when nSonKasa is 0).
''' </summary>
Public Class frmposciro
    Inherits Form

    ''' <summary>
    ''' Registers nIlkKasa to nSonKasa are kept. When nSonKasa is 0, no register is filtered out.
    ''' </summary>
    Public kasa As String, islem As Integer, nIlkKasa As Integer, nSonKasa As Integer
    ''' <summary>
    ''' tarih and tarih2 are parsed with CDate, so they must be dates readable in the current
    ''' culture.
    ''' </summary>
    Public sPath As String, sFile As String, dteIslemTarihi As DateTime, tarih As String, tarih2 As String
    Public DataSet1 As New DataSet
    Friend lblpos As New Label
    Friend GridControl1 As New GridControl

    Public Sub New()
        lblpos.Dock = DockStyle.Top
        GridControl1.Dock = DockStyle.Fill
        Me.Controls.Add(GridControl1)
        ' lblpos is added last, so it docks first at the top and the grid fills the area below it.
        Me.Controls.Add(lblpos)
        Me.Text = "Kasa Ciro"
        Me.Width = 500
        Me.Height = 400
    End Sub

    Private Sub frmposciro_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim baglanti As New OleDb.OleDbConnection
        baglanti.ConnectionString = AppYazarKasa.connection
        Dim komut As New OleDb.OleDbCommand
        komut.Connection = baglanti
        ' Gives one row per ZKNO, shown as KASA. Each row has its distinct FISKODU count and its
        ' TUTAR sum, taken only from rows whose TUR is 3 or 4.
        komut.CommandText = "SELECT ZKNO AS KASA, COUNT(DISTINCT FISKODU) AS FISADEDI, SUM(TUTAR) AS CIRO FROM BTBLINTERPOSSATIS " & _
            "WHERE TUR IN (3, 4) AND TARIH >= ? AND TARIH <= ? GROUP BY ZKNO ORDER BY ZKNO"
        ' The ? markers bind by position, so the first day's parameter must come first.
        komut.Parameters.AddWithValue("@ILK", CDate(tarih))
        komut.Parameters.AddWithValue("@SON", CDate(tarih2))
        Dim adapter As New OleDb.OleDbDataAdapter
        adapter.SelectCommand = komut
        baglanti.Open()
        adapter.Fill(DataSet1, "POS")
        baglanti.Close()
        ' Registers are filtered in memory after the query. For example, with nIlkKasa 2 and
        ' nSonKasa 3, the rows for KASA 1 and 4 are deleted and 2 and 3 stay.
        If nSonKasa > 0 Then
            ' Select() returns an array of rows, so deleting during the loop does not change what
            ' is being enumerated.
            For Each drow As DataRow In DataSet1.Tables("POS").Select()
                ' Val gives 0 for text that does not start with a number, so such a KASA falls
                ' below any nIlkKasa above 0.
                If Val(drow("KASA")) < nIlkKasa Or Val(drow("KASA")) > nSonKasa Then drow.Delete()
            Next
            ' The rows marked Deleted are removed here, so the grid shows only the kept registers.
            DataSet1.Tables("POS").AcceptChanges()
        End If
        GridControl1.DataSource = DataSet1.Tables("POS")
    End Sub
End Class
