' A dialog that takes an IP range as a start and an end address. Keystrokes in both boxes go
' through Core.CheckMyIP, and each text change goes through CheckIP. Text pasted as "start - end"
' is split across the two boxes. On an OK close, the inputs are checked, an empty end is filled
' in, and a wide span needs the user's confirmation. While the dialog is in front, a timer polls
' for Ctrl+Enter and treats it as OK.
Namespace ZentaLia
Public Class IP3

    Private Sub IpText_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText.KeyPress
        Core.CheckMyIP(sender, e)
    End Sub

    Private Sub IpText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IpText.TextChanged
        CheckIP(sender, True, -1, -1, False, -1)
        If IpText.Text.Length > 6 Then
            If IpText.Text.Contains("-") Then
                Dim ips() As String = Split(IpText.Text, "-")
                IpText.Text = ips(0).Trim
                IpText2.Text = ips(1).Trim
                IpText2.Focus()
            End If
        End If
    End Sub

    Private Sub IpText2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText2.KeyPress
        Core.CheckMyIP(sender, e)
    End Sub

    Private Sub IpText2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IpText2.TextChanged
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Friend Property NoFillIPRange As Boolean = False

    ''' <summary>
    ''' Each time CausesValidation changes, Enabled is reset to the opposite of Locked.
    ''' </summary>
    Private Sub IP3_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CausesValidationChanged
        Me.Enabled = Not Locked
    End Sub

    Private Sub IP3_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            ' A box whose text colour matches Bad_Data_Color blocks the close.
            If IpText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
                MsgBox(Strings(312), MsgBoxStyle.Exclamation)
                IpText.SelectAll()
                IpText.Focus()
                e.Cancel = True
            End If
            If IpText2.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
                MsgBox(Strings(312), MsgBoxStyle.Exclamation)
                IpText2.SelectAll()
                IpText2.Focus()
                ' An empty end is filled in below.
                If IpText2.Text.Length > 0 Then e.Cancel = True
            End If
            Dim ip1 As Long = ConvertIPtoINT2(IpText.Text)
            Dim ip2 As Long
            Dim ip() As String
            If NoFillIPRange = False Then
                If IpText2.Text.Length = 0 Then
                    Try
                        ip = Split(IpText.Text, ".")
                        IpText2.Text = ip(0) & "." & ip(1) & "." & ip(2) & ".255"
                    Catch ex As Exception

                    End Try
                End If
                ip2 = ConvertIPtoINT2(IpText2.Text)
                ' A span wider than 65536 addresses closes only if the user answers Yes.
                If Math.Abs(ip1 - ip2) > 65536 Then
                    If MsgBox(Strings(963), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then e.Cancel = True
                End If
            Else
                ' With filling off, an empty end copies the start, which makes a one-address
                ' range.
                If IpText2.Text.Length = 0 Then IpText2.Text = IpText.Text
            End If
        End If
    End Sub


    Sub New()
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub IP3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' The flag is cleared before polling starts, so an earlier Enter does not confirm the
        ' dialog at once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub IP3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Timer1.Enabled = Me.Visible
    End Sub

    Private Sub IP3_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Stop()
        Timer1.Dispose()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' The flag is cleared before the click, so one Ctrl+Enter fires once. The click closes the
        ' form, which runs the FormClosing checks.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

End Class
End Namespace
