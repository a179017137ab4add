''' <summary>
''' Progress window of the device exports: ShowProgress(max, caption), Progress(i, text), HideProgress().
''' </summary>
Public Class frmProgress
    Inherits Form

    Private lbl_baslik As New Label
    Private lbl_metin As New Label
    Private bar As New ProgressBar

    Public Sub New()
        Me.Text = ""
        Me.Width = 420
        Me.Height = 130
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        lbl_baslik.SetBounds(10, 8, 390, 20)
        bar.SetBounds(10, 32, 390, 22)
        lbl_metin.SetBounds(10, 60, 390, 20)
        Me.Controls.AddRange(New Control() {lbl_baslik, bar, lbl_metin})
    End Sub

    Public Sub ShowProgress(ByVal max As Integer, ByVal baslik As String)
        lbl_baslik.Text = baslik
        lbl_metin.Text = ""
        bar.Minimum = 0
        ' Maximum is kept at 1 or more, so a count of 0 still builds a valid bar: ShowProgress(0,
        ' ...) sets Maximum to 1.
        bar.Maximum = Math.Max(max, 1)
        bar.Value = 0
        Me.Show()
        Me.Refresh()
    End Sub

    Public Sub Progress(ByVal i As Integer, ByVal metin As String)
        ' ProgressBar.Value throws outside Minimum..Maximum, so i is clamped first: with Maximum
        ' 10, Progress(12, ...) shows 10 and Progress(-1, ...) shows 0.
        bar.Value = Math.Min(Math.Max(i, 0), bar.Maximum)
        lbl_metin.Text = metin
        ' Refresh repaints label and bar at once, without waiting for the message loop.
        lbl_metin.Refresh()
        bar.Refresh()
    End Sub

    Public Sub HideProgress()
        Me.Hide()
    End Sub
End Class
