' A dialog that gathers several whole-number settings in text boxes plus two priority lists, and
' returns OK or Cancel through its two buttons. Key presses in the text boxes go through
' CheckMyInt, and text changes go through CheckInt. The code then treats a box whose ForeColor
' equals Bad_Data_Color as holding a rejected entry. When the form closes, any box still in that
' color is reset to a fixed default. A 10 ms timer runs only while the form is visible, and lets a
' Ctrl+Enter flagged in shared globals act as the OK button.
Namespace ZentaLia
Friend Class DayPrior
    Inherits System.Windows.Forms.Form

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Setting DialogResult before Close lets a ShowDialog caller read OK. Timer1_Tick also
        ' reuses this handler for Ctrl+Enter.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.components_ = Me.components
        SLC.ReadTranslation(Me)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub MinTx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinTx.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub MinTx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinTx.TextChanged
        ' All boxes pass the same arguments to CheckInt except PriorityText, which passes -32000
        ' and 32000, and DayLimText, which passes False, -32000 and 0.
        CheckInt(sender, True, -32000, 1)
    End Sub

    Private Sub MinRx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinRx.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub MinRx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinRx.TextChanged
        CheckInt(sender, True, -32000, 1)
    End Sub

    Private Sub RxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub RxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RxText.TextChanged
        CheckInt(sender, True, -32000, 1)
    End Sub

    Private Sub TxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxText.TextChanged
        CheckInt(sender, True, -32000, 1)
    End Sub
    Private Sub PriorityText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PriorityText.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub DayLimText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DayLimText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DayLimText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DayLimText.TextChanged
        CheckInt(sender, False, -32000, 0)

        ' Panel1 is disabled both when the entry is flagged bad and when it is exactly "0". For
        ' example, "0" disables the panel, and an unflagged "5" enables it.
        If CType(sender.forecolor, Color) = Bad_Data_Color Or sender.text = "0" Then
            'Disable these options
            Panel1.Enabled = False
        Else
            Panel1.Enabled = True
        End If
    End Sub

    Private Sub DayPrior_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' This runs on every activation, so the form's input follows the current value of Locked.
        Me.Enabled = Not Locked
    End Sub

    Private Sub DayPrior_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' With Resume Next, a failure on one reset does not skip the others or block the close.
        On Error Resume Next

        ' ToArgb is compared because Color equality also compares names, and a named color would
        ' not equal the same ARGB value built another way. DayLimText falls back to "0" and the
        ' other boxes fall back to "1". PriorityText is never reset.
        If DayLimText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then DayLimText.Text = "0"
        If RxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then RxText.Text = "1"
        If MinRx.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then MinRx.Text = "1"
        If TxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then TxText.Text = "1"
        If MinTx.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then MinTx.Text = "1"

    End Sub

    Private Sub DayPrior_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Shown runs after Load, so each list ends up with a selection before the user acts.
        If MinPriority.SelectedIndex = -1 Then MinPriority.SelectedIndex = 0
        If PriorityText.SelectedIndex = -1 Then PriorityText.SelectedIndex = 0

    End Sub

    Private Sub DayPrior_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next

        Timer1.Interval = 10
        ' The stale Enter flag is cleared before the timer starts, so an earlier keypress cannot
        ' confirm the dialog at once.
        GlobalEnterDown = False
        Timer1.Enabled = True

    End Sub
    ''' <summary>
    ''' This timer is created outside the designer container, which is why the Disposed handler
    ''' disposes it explicitly.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub DayPrior_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Timer1.Enabled = Me.Visible
    End Sub

    Private Sub DayPrior_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next

        ' Timer1 is not in the components container, so guard against a tick arriving after the
        ' form is disposed. Reading Handle then would fail.
        If Me.IsDisposed Then Exit Sub

        ' Only the form in the foreground consumes the shared key flags.
        If GetForegroundWindow() <> Me.Handle Then Exit Sub

        If GlobalCtrlDown And GlobalEnterDown Then
            ' The flag is cleared first so the next tick, 10 ms later, cannot fire OK a second
            ' time.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
