' A confirm-or-cancel dialog that, if UseThisCommnt is checked, stores the typed text as
' Core.MyParams.DefComment when OK is chosen. A 10 ms timer, started on load, lets Ctrl+Enter act
' as OK while the dialog is the foreground window. The timer is stopped when the form closes and
' disposed along with it.
Namespace ZentaLia
Public Class ChangeComment

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Single and double quotes both become "*", so it's "x" is stored as it*s *x*; when the
        ' box is unchecked the existing default is left as it was.
        If UseThisCommnt.Checked Then Core.MyParams.DefComment = CommentText.Text.Replace("'", "*").Replace("""", "*")
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Sub New()
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub ChangeComment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears any Enter press recorded before the dialog opened, so a stale flag cannot trigger
        ' OK on the first tick.
        Core.GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If Core.GetForegroundWindow() = Me.Handle Then
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                ' The flag is cleared before OK runs, so one key press closes the dialog only
                ' once.
                Core.GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub ChangeComment_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub ChangeComment_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub
End Class
End Namespace
