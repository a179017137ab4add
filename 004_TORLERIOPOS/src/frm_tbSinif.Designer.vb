Partial Public Class frm_tbSinif
    Inherits DevExpress.XtraEditors.XtraForm

    Public firmano, donemno, connection, kullanici As Object
    Public Table As String

    Private components As System.ComponentModel.IContainer
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents BarButtonItem9 As DevExpress.XtraBars.BarButtonItem

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarButtonItem9 = New DevExpress.XtraBars.BarButtonItem
        Me.SuspendLayout()
        '
        'BarManager1
        '
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarButtonItem9})
        '
        'BarButtonItem9
        '
        Me.BarButtonItem9.Caption = "Ürün Ağacını Oluştur"
        Me.BarButtonItem9.Name = "BarButtonItem9"
        '
        'frm_tbSinif
        '
        Me.ClientSize = New System.Drawing.Size(400, 120)
        Me.BarManager1.Form = Me
        Me.Name = "frm_tbSinif"
        Me.Text = "Sınıf Tanımları"
        Me.ResumeLayout(False)
    End Sub

End Class
