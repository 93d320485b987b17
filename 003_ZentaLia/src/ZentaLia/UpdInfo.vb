' Shows update text in a dialog whose two buttons close it with OK or Cancel. A 10 ms timer,
' enabled on load and on show, polls the shared GlobalCtrlDown and GlobalEnterDown flags while
' this window has the foreground and treats Ctrl+Enter as OK. Closing clears the shared UpdShown
' flag and stops the timer.
Imports System.Threading
Namespace ZentaLia
Class UpdInfo

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub UpdInfo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stopping the timer here keeps the Ctrl+Enter poll from acting on a form that is already
        ' closing.
        UpdShown = False
        Timer1.Enabled = False
    End Sub

    Private Sub UpdInfo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Clears any selection so the text does not appear highlighted when shown.
        UpdText.SelectionLength = 0
        Timer1.Enabled = True

    End Sub

    Private Sub UpdInfo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub
    Private Sub UpdInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears an Enter press recorded before this dialog existed, so it cannot confirm the
        ' dialog on the first tick.
        GlobalEnterDown = False

        Timer1.Enabled = True

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next

        If IsDisposed Then Exit Sub
        ' Key flags are acted on only while this dialog is the foreground window, so presses in
        ' other windows are ignored.
        If GetForegroundWindow() = Handle Then
            If GlobalCtrlDown = True And GlobalEnterDown = True Then
                ' The press is consumed before confirming, so one Ctrl+Enter confirms once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub UpdText_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles UpdText.LinkClicked
        Try
            Dim si As New System.Diagnostics.Process()
            ' The clicked link text is started as a process, and any failure is swallowed by the
            ' empty Catch.
            si.StartInfo.FileName = e.LinkText
            si.Start()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UpdText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdText.TextChanged

    End Sub
End Class
End Namespace
