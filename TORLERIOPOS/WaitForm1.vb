''' <summary>
''' The wait window the exports show through SplashScreenManager.ShowForm(GetType(WaitForm1), ...).
''' </summary>
Public Class WaitForm1
    Inherits Form

    Public Sub New()
        Me.Text = "Lütfen Bekleyiniz..."
        Me.Width = 300
        Me.Height = 80
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ControlBox = False
    End Sub
End Class
