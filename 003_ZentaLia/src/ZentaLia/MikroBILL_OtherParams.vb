' A settings dialog that loads four checkbox options from MyParams when shown and writes them back
' only when Button1 is pressed, while Button2 closes without saving. It also opens the log file in
' Notepad, opens the restore and auto-backup dialogs modally, and starts an update check on a
' background STA thread. A 10 ms timer watches the global Ctrl and Enter flags so that Ctrl+Enter
' acts as Button1 while this form is in the foreground.
Imports System.Threading
Namespace ZentaLia
Class MikroBILL_OtherParams
#Region " INITIALIZE "

    ''' <summary>
    ''' Also reached from Timer1_Tick on Ctrl+Enter, with a Nothing event argument.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        MyParams.WriteLogs = WriteLogs.Checked
        MyParams.CheckUpdates = CheckUpdates.Checked
        MyParams.BetaUpdate = BetaUpdate.Checked
        MyParams.AnonymStat = AnonymStat.Checked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Discards checkbox edits, except BetaUpdate, which BetaUpdate_Click and CheckUPD_Click have
    ''' already written to MyParams.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub WriteLogs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WriteLogs.CheckedChanged
        LogsShow.Enabled = WriteLogs.Checked
    End Sub

    Private Sub LogsShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogsShow.Click
        Try
            ' A missing log shows message 570 instead of starting Notepad on a nonexistent file.
            If System.IO.File.Exists(ConfPath & "\Log.txt") Then
                Process.Start(New ProcessStartInfo("notepad", ConfPath & "\Log.txt"))
            Else
                MsgBox(Strings.Item(570), MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim CreateBackupForm As New RestoreForm
        CreateBackupForm.ShowDialog()
        ' ShowDialog does not dispose the form on close, so it is released here.
        CreateBackupForm.Dispose()
        CreateBackupForm = Nothing
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Dim frmA As New AutoBackup
        frmA.ShowDialog(Me)
        frmA.Dispose()
        frmA = Nothing
    End Sub

    Private Sub CheckUPD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckUPD.Click
        On Error Resume Next  ' обработка ошибок
        Dim UPD1 As New UPD
        UPD1.ShowUpdateStatus = True
        ' Stores the beta choice at once, without waiting for OK.
        MyParams.BetaUpdate = BetaUpdate.Checked
        Dim tUPD As New Thread(AddressOf UPD1.Go)
        ' The apartment state must be set before Start, or the call throws.
        tUPD.SetApartmentState(ApartmentState.STA)
        tUPD.Start()
        ' Records when the check was started, not when it finished.
        LastCheckUpade = Now
    End Sub

#End Region
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub MikroBILL_OtherParams_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form is disabled while Locked is set, and this is checked again on each activation.
        Me.Enabled = Not Locked
    End Sub

    Private Sub MikroBILL_OtherParams_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears any earlier Enter state so that opening the form does not trigger a save.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub MikroBILL_OtherParams_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Setting WriteLogs raises CheckedChanged, which enables or disables LogsShow to match.
        WriteLogs.Checked = MyParams.WriteLogs
        CheckUpdates.Checked = MyParams.CheckUpdates
        BetaUpdate.Checked = MyParams.BetaUpdate
        AnonymStat.Checked = MyParams.AnonymStat
    End Sub

    Private Sub BetaUpdate_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles BetaUpdate.CheckedChanged

    End Sub

    Private Sub BetaUpdate_Click(sender As System.Object, e As System.EventArgs) Handles BetaUpdate.Click
        MyParams.BetaUpdate = BetaUpdate.Checked
    End Sub

    Private Sub CurrencyName_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)

    End Sub


    Private Sub BlockMoneySize_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyInt(sender, e)
    End Sub

    Private Sub BlockMoneySize_TextChanged(sender As Object, e As System.EventArgs)
        ' Accepts only integers from 0 to 32000.
        CheckInt(sender, False, 0, 32000)
    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub FeeTime_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyDate(sender, e)
    End Sub

    Private Sub FeeTime_TextChanged(sender As Object, e As System.EventArgs)
        CheckDate(sender)
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' A queued tick can still arrive after disposal, so it exits here.
        If IsDisposed Then Exit Sub
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is reset first, so one key press saves once rather than on every 10 ms
                ' tick.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
