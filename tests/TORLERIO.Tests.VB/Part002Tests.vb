Imports System.Windows.Forms
Imports BARKOD_INSTALL

' 002 Form2, the system information dialog (needs an X display: xvfb-run -a).
Public Class Part002Tests

    ''' <summary>
    ''' Runs once per button, so each of the two buttons must close the dialog.
    ''' </summary>
    <Theory>
    <InlineData("Button1")>
    <InlineData("Button2")>
    Public Sub Form2_ShowsTheSystemInformationAndCloses(ByVal sDugme As String)
        Using f As New Form2()
            ' Set before Show so the dialog reads it as it opens. The text is expected to show
            ' this Data Source as the database server.
            f.sBaglanti = "Provider=SQLOLEDB.1;Integrated Security=SSPI;Data Source=localhost;Initial Catalog=SambaData2"
            f.Show()
            Dim sMetin = f.Controls("TextBox1").Text
            Assert.Contains(Environment.MachineName, sMetin)
            Assert.Contains(Environment.UserName, sMetin)
            Assert.Contains("Veritabanı Sunucusu: localhost", sMetin)
            CType(f.Controls(sDugme), Button).PerformClick()
            ' A form shown with Show is disposed when it closes, so IsDisposed shows the click
            ' closed it.
            Assert.True(f.IsDisposed)
        End Using
    End Sub

End Class
