Namespace ZentaLia
''' <summary>
''' Always-on-top confirm dialog. Button1 returns OK and Button2 returns Cancel to the ShowDialog
''' caller.
''' </summary>
Friend Class DateAlarm
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Me.DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DateAlarm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Checked on every activation, so the whole dialog stays disabled while Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub DateAlarm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub DateAlarm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next

        Me.TopMost = True
        Me.ShowInTaskbar = True
        Me.Visible = True
        ' Brings the dialog to the foreground by its caption. Any failure is ignored.
        AppActivate(Me.Text)
    End Sub

    Public Sub New()
        ' Runs before InitializeComponent, so no controls exist yet at this point.
        SLC.ReadTranslation(Me)

        ' Этот вызов является обязательным для конструктора форм Windows.
        Me.InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова метода InitializeComponent().
    End Sub


End Class
End Namespace
