' A confirmation dialog that sets DialogResult to OK or Cancel and closes, with OK also reachable
' through a Ctrl+Enter chord. A 10 ms timer started on load and on each activation polls key flags
' kept outside this class, and acts only while this form's handle is the foreground window. The
' timer is stopped when the form closes and disposed with it. Links clicked in the rich text box
' are launched as processes.
Namespace ZentaLia
Public Class MsgConfirm

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Friend WithEvents Timer1 As New Timer()

    ''' <summary>
    ''' Errors here are ignored, and a disposed form does nothing; the Enter flag is cleared before
    ''' confirming so the same press is not handled again on a later tick.
    ''' </summary>
    Private Sub Timer1_Tick_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then
            Exit Sub
        End If
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub MsgConfirm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Timer1.Start()
        ' Each activation restarts polling and enables or disables the whole form from the Locked
        ' flag.
        If Locked Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub

    Private Sub MsgConfirm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Timer1.Interval = 10
        Timer1.Enabled = True
    End Sub

    Private Sub MsgConfirm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub MsgConfirm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub MsgConfirm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        RichTextBox1.Focus()
    End Sub

    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Try
            Dim myTargetProcess As New Process
            ' The link text is used directly as the file name to start, and any failure to start
            ' is swallowed.
            myTargetProcess.StartInfo.FileName = e.LinkText
            myTargetProcess.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged

    End Sub
End Class
End Namespace
