''' <summary>
''' Shows the operating system, runtime, machine name, user name and database server in TextBox1,
''' which Button3 copies to the clipboard, while Button1 and Button2 both close the form. The server
''' comes from sBaglanti, so the opener must set it before the form loads.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' The connection string the program is set to; the opener sets it and its server is shown.
    ''' </summary>
    Public sBaglanti As String

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oBaglanti As New System.Data.Common.DbConnectionStringBuilder()
        Dim oSunucu As Object = Nothing
        oBaglanti.ConnectionString = sBaglanti
        ' If the connection string has no "Data Source" key, oSunucu stays Nothing, and the & join
        ' turns it into an empty string, so the server line shows only its label.
        oBaglanti.TryGetValue("Data Source", oSunucu)
        TextBox1.Text = "İşletim Sistemi: " & Environment.OSVersion.ToString() & vbCrLf & _
            "Çalışma Ortamı: " & System.Runtime.InteropServices.RuntimeInformation.FrameworkDescription & vbCrLf & _
            "Bilgisayar Adı: " & Environment.MachineName & vbCrLf & _
            "Kullanıcı Adı: " & Environment.UserName & vbCrLf & _
            "Veritabanı Sunucusu: " & oSunucu
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Clipboard.SetText(TextBox1.Text)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
