Imports System.IO

Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Folder that stands for the drives and the remote-desktop shares the user types when the
    ''' program does not run on Windows. Empty means the TORLERIO folder in the user's home.
    ''' </summary>
    Public Shared sSurucu As String = Environment.GetEnvironmentVariable("TORLERIO_SURUCU")

    ''' <summary>
    ''' Program that starts a .bat file when the program does not run on Windows (stubs/cmd/cmd).
    ''' Empty means the batch file is only written.
    ''' </summary>
    Public Shared sKomut As String = Environment.GetEnvironmentVariable("TORLERIO_KOMUT")

    ''' <summary>
    ''' On Windows the path is used as typed. Elsewhere "C:\KASA\posgenel\URUN.DAT" becomes
    ''' sSurucu/C/KASA/posgenel/URUN.DAT and "\\tsclient\D\KASA\..." becomes
    ''' sSurucu/tsclient/D/KASA/..., and the folder of the file is created when it is missing.
    ''' </summary>
    Public Shared Function yol(ByVal sYol As String) As String
        If Path.DirectorySeparatorChar = "\"c Then Return sYol
        Dim s As String = sYol.Replace("\", "/")
        If s.StartsWith("//") Then
            s = s.Substring(2)
        ElseIf s.Length > 1 AndAlso s(1) = ":"c Then
            s = UCase(s.Substring(0, 1)) & "/" & s.Substring(2).TrimStart("/"c)
        Else
            Return sYol
        End If
        Dim sKok As String = sSurucu
        If sKok = "" Then sKok = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "TORLERIO")
        s = Path.Combine(sKok, s)
        Directory.CreateDirectory(Path.GetDirectoryName(s))
        Return s
    End Function

    ''' <summary>
    ''' Starts a batch file: on Windows itself, elsewhere through sKomut with the file as argument.
    ''' </summary>
    Public Shared Function baslat(ByVal sBat As String) As Process
        Dim p As New Process
        p.StartInfo.FileName = sBat
        If baslat(p) Then Return p
        Return Nothing
    End Function

    Public Shared Function baslat(ByVal p As Process) As Boolean
        If Path.DirectorySeparatorChar <> "\"c Then
            If sKomut = "" Then Return False
            p.StartInfo.Arguments = """" & p.StartInfo.FileName & """"
            p.StartInfo.FileName = sKomut
            p.StartInfo.UseShellExecute = False
            If sSurucu <> "" Then p.StartInfo.EnvironmentVariables("TORLERIO_SURUCU") = sSurucu
        End If
        Return p.Start()
    End Function

    Private Function sorgu_ds(ByVal sql As String, ByVal ParamArray degerler() As Object) As DataSet
        Dim baglanti As New OleDb.OleDbConnection
        baglanti.ConnectionString = connection
        Dim komut As New OleDb.OleDbCommand
        komut.Connection = baglanti
        komut.CommandTimeout = 0
        komut.CommandText = sql
        For i As Integer = 0 To degerler.Length - 1
            komut.Parameters.AddWithValue("@p" & i, degerler(i))
        Next
        Dim adapter As New OleDb.OleDbDataAdapter
        adapter.SelectCommand = komut
        Dim ds As New DataSet
        baglanti.Open()
        adapter.Fill(ds, "Table1")
        baglanti.Close()
        Return ds
    End Function

    Private Sub sorgu_calistir(ByVal sql As String, ByVal ParamArray degerler() As Object)
        Dim baglanti As New OleDb.OleDbConnection
        baglanti.ConnectionString = connection
        Dim komut As New OleDb.OleDbCommand
        komut.Connection = baglanti
        komut.CommandTimeout = 0
        komut.CommandText = sql
        For i As Integer = 0 To degerler.Length - 1
            komut.Parameters.AddWithValue("@p" & i, degerler(i))
        Next
        baglanti.Open()
        komut.ExecuteNonQuery()
        baglanti.Close()
    End Sub

    ' The customer accounts (cari) the register files are built from, one row per account.
    Private Const sCariSorgu As String = "SELECT nFirmaID, ISNULL(sKodu, '') AS sKodu, ISNULL(sAciklama, '') AS sAciklama, " & _
        "ISNULL(sAdres1, '') AS sAdres1, ISNULL(sVergiDairesi, '') AS sVergiDairesi, ISNULL(sVergiNo, '') AS sVergiNo, " & _
        "ISNULL(nOzelIskontosu, 0) AS nOzelIskontosu, ISNULL(CAST(nVadeGun AS VARCHAR(10)), '') AS sEhliyetNo, " & _
        "ISNULL(lKrediLimiti, 0) AS lKrediLimiti, " & _
        "ISNULL((SELECT SUM(lBorcTutar - lAlacakTutar) FROM tbFirmaHareketi WHERE tbFirmaHareketi.nFirmaID = tbFirma.nFirmaID), 0) AS lBakiye, " & _
        "ISNULL((SELECT MIN(sIletisimAdresi) FROM tbFirmaIletisimi WHERE tbFirmaIletisimi.nFirmaID = tbFirma.nFirmaID AND sIletisimAraci LIKE ?), '') AS sEvTelefonu, " & _
        "ISNULL(sOzelNot, '') AS sAciklama1, dteKayitTarihi FROM tbFirma ORDER BY sKodu"

    Function intercariler() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    Function intercariler2() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    Function ds_BusinessMobile_cariler() As DataSet
        Return sorgu_ds(sCariSorgu, "%Tel%")
    End Function

    Function interbarkodidx() As DataSet
        Return sorgu_ds("SELECT BARKOD, SATIR FROM BTBLINTERPOSIDX ORDER BY BARKOD")
    End Function

    Function interpluidx() As DataSet
        Return sorgu_ds("SELECT PLU, SATIR FROM BTBLINTERPOSIDX ORDER BY CAST(PLU AS INT)")
    End Function

End Class
