' Dialog for editing a monthly limit and the related receive, send and minimum values. Each text
' box filters keys through CheckMyInt and re-validates its text through InputCore.CheckInt with
' its own numeric arguments. A fore color equal to Bad_Data_Color marks invalid input. Panel1
' follows the monthly-limit box, and closing resets any invalid box to a default. While the form
' is in the foreground, a 10 ms timer treats Ctrl+Enter as pressing OK.
Imports System.Windows.Forms
Namespace ZentaLia
Friend Class MonthLims
#Region ""
    ''' <summary>
    ''' Holds the designer's container after construction so code outside this form can reach it.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer

    Private Sub MonthLimText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthLimText.KeyPress

        Call CheckMyInt(sender, e)
    End Sub

    Private Sub MonthLimText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthLimText.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 0)
        ' A bad fore color or the text "0" disables Panel1. For example, typing "0" leaves Panel1
        ' disabled even if the value passes validation. Or evaluates both sides, and sender is
        ' used late-bound.
        If CType(sender.forecolor, System.Drawing.Color) = Bad_Data_Color Or sender.text = "0" Then
            Me.Panel1.Enabled = False
        Else
            Me.Panel1.Enabled = True
        End If
    End Sub

    Private Sub RxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxText.KeyPress

        Call CheckMyInt(sender, e)
    End Sub

    Private Sub RxText2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RxText.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 1)
    End Sub

    Private Sub TxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxText.KeyPress

        Call CheckMyInt(sender, e)
    End Sub

    Private Sub TxText2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxText.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 1)
    End Sub

    Private Sub PriorityText2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Call InputCore.CheckInt(sender, False, -32000, 32000)

    End Sub

    Private Sub MinRx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinRx.KeyPress

        Call CheckMyInt(sender, e)
    End Sub

    Private Sub MinRx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinRx.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 1)
    End Sub

    Private Sub MinTx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinTx.KeyPress

        Call CheckMyInt(sender, e)
    End Sub

    Private Sub MinTx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinTx.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 1)
    End Sub

    ''' <summary>
    ''' MinPriority also has a SelectedIndex, so its typed text is validated here, separately from
    ''' the selection.
    ''' </summary>
    Private Sub MinPriority_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinPriority.TextChanged

        Call InputCore.CheckInt(sender, False, -32000, 32000)

    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Setting DialogResult before Close lets the caller read OK after ShowDialog returns.
        ' FormClosing still runs afterwards.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Friend Sub New()

        InitializeComponent()
        ' Copied after InitializeComponent, because components is only created there.
        components_ = components
        SLC.ReadTranslation(Me)

    End Sub

    Private Sub MonthLims_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled whenever the shared Locked flag is set. The timer restarts on every
        ' activation because FormClosed is the only place that stops it.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub MonthLims_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub MonthLims_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub MonthLims_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Any error here moves on to the next reset, so closing is never blocked.
        On Error Resume Next

        ' ToArgb compares only the color values. Color equality would also compare names, so a
        ' named color could fail to match a color built from ARGB values. Invalid boxes fall back
        ' to "0" for the monthly limit and "1" for the others.
        If Me.MonthLimText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Me.MonthLimText.Text = "0"
        If Me.RxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Me.RxText.Text = "1"
        If Me.MinRx.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Me.MinRx.Text = "1"
        If Me.TxText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Me.TxText.Text = "1"
        If Me.MinTx.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then Me.MinTx.Text = "1"

    End Sub

    Private Sub MonthLims_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Ensures both lists have a selection once the form is visible, so a caller reading them
        ' after the dialog closes never gets index -1.
        If Me.MinPriority.SelectedIndex = -1 Then Me.MinPriority.SelectedIndex = 0
        If Me.PriorityText.SelectedIndex = -1 Then Me.PriorityText.SelectedIndex = 0
    End Sub

    Private Sub MinPriority_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinPriority.SelectedIndexChanged
    End Sub

    Private Sub MonthLims_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the shared Enter flag stops an Enter press made before this form opened from
        ' immediately confirming it.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        On Error Resume Next

        ' Timer1 is not in components, so it is disposed separately when the form is disposed.
        If Me.IsDisposed Then Exit Sub

        ' Only the foreground window reacts, so Ctrl+Enter meant for another window is ignored.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before the click, so one Enter press confirms only once even
                ' though the timer keeps ticking.
                GlobalEnterDown = False
                Call Button1_Click(Me, Nothing)
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
