Namespace brkdutil
    ''' <summary>
    ''' A wait window that shows its caption as soon as it is created and goes with Close().
    ''' </summary>
    Public Class WaitDlgFrm
        Inherits Form

        Public Sub New(ByVal sBaslik As String)
            Dim lbl As New Label
            lbl.Text = sBaslik
            lbl.Dock = DockStyle.Fill
            lbl.TextAlign = ContentAlignment.MiddleCenter
            Me.Controls.Add(lbl)
            Me.Text = "Lütfen Bekleyiniz..."
            Me.Width = 300
            Me.Height = 90
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.ControlBox = False
            Me.Show()
            Me.Refresh()
        End Sub
    End Class
End Namespace
