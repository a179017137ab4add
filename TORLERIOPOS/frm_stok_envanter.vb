Imports System.Data.OleDb
''' <summary>
''' Stok envanteri: açanın verdiği stoğun depo depo giriş, çıkış ve mevcut miktarı.
''' </summary>
Public Class frm_stok_envanter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Filled by the opener before Show. connection and stokno feed the query on load, and stokkodu
    ''' only names the window.
    ''' </summary>
    Public firmano, donemno, connection, stokno, stokkodu, kullanici As Object
    Friend WithEvents GridControl1 As New DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As New DevExpress.XtraGrid.Views.Grid.GridView

    Public Sub New()
        GridControl1.MainView = GridView1
        GridView1.GridControl = GridControl1
        GridView1.OptionsBehavior.Editable = False
        GridControl1.Dock = DockStyle.Fill
        Controls.Add(GridControl1)
        ClientSize = New Size(480, 300)
        Name = "frm_stok_envanter"
        Text = "Stok Envanteri"
    End Sub

    Private Sub frm_stok_envanter_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = Text & " - " & stokkodu
        ' Each row sums all detail lines of this stock in one warehouse. Mevcut is in minus out,
        ' so a warehouse with 10 in and 4 out shows 6.
        GridControl1.DataSource = tablo(connection, "SELECT sDepo, SUM(lGirisMiktar1) AS lGirisMiktar1, SUM(lCikisMiktar1) AS lCikisMiktar1, SUM(lGirisMiktar1 - lCikisMiktar1) AS Mevcut FROM tbStokFisiDetayi WHERE nStokID = ? GROUP BY sDepo ORDER BY sDepo", stokno)
    End Sub

    ''' <summary>
    ''' Runs a SELECT whose "?" marks take the given values in order and returns its rows.
    ''' </summary>
    Friend Shared Function tablo(ByVal connection As Object, ByVal query As String, ByVal ParamArray degerler() As Object) As DataTable
        Dim con As New OleDbConnection
        Dim cmd As New OleDbCommand
        Dim da As New OleDbDataAdapter
        Dim ds As New DataSet
        con.ConnectionString = connection
        cmd.Connection = con
        ' A timeout of 0 lets the command wait without limit.
        cmd.CommandTimeout = 0
        cmd.CommandText = query
        For Each deger As Object In degerler
            ' OLE DB ignores the "?" names and binds by position, so values must come in the order
            ' their marks appear in the query.
            cmd.Parameters.AddWithValue("?", deger)
        Next
        da.SelectCommand = cmd
        con.Open()
        da.Fill(ds, "Table1")
        con.Close()
        ' ds starts empty, so its first table is the Table1 just filled.
        Return ds.Tables(0)
    End Function

    ''' <summary>
    ''' Runs a statement whose "?" marks take the given values in order.
    ''' </summary>
    Friend Shared Sub calistir(ByVal connection As Object, ByVal query As String, ByVal ParamArray degerler() As Object)
        Dim con As New OleDbConnection
        Dim cmd As New OleDbCommand
        con.ConnectionString = connection
        cmd.Connection = con
        cmd.CommandTimeout = 0
        cmd.CommandText = query
        ' calistir binds values the same way as tablo, by position.
        For Each deger As Object In degerler
            cmd.Parameters.AddWithValue("?", deger)
        Next
        con.Open()
        ' The count of affected rows is not returned, so a DELETE that matches nothing passes
        ' without notice.
        cmd.ExecuteNonQuery()
        con.Close()
    End Sub
End Class
