Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Shows a turnover report: table POS of DataSet1 unless the caller bound the grid itself.
''' </summary>
Public Class frmrptpos
    Inherits Form

    Public DataSet1 As DataSet
    Friend GridControl1 As New GridControl
    Friend GridView1 As GridView

    Public Sub New()
        GridView1 = New GridView
        GridControl1.MainView = GridView1
        GridControl1.Dock = DockStyle.Fill
        Me.Controls.Add(GridControl1)
        Me.Text = "Kasa Ciro Raporu"
        Me.Width = 500
        Me.Height = 400
    End Sub

    Private Sub frmrptpos_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If GridControl1.DataSource Is Nothing Then GridControl1.DataSource = DataSet1.Tables("POS")
    End Sub
End Class
