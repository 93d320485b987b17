' A settings dialog that edits the shared server address, login, password, tray and topmost flags,
' plus a start-with-Windows entry. At first layout it copies those shared values into its
' controls, and only an OK close copies them back. The find button runs a UDP receiver on a worker
' thread and polls until the thread ends or time runs out. It then takes ReadedIP, or falls back
' to GlobalGoodIP. The start-with-Windows box writes or removes its Run value at once, whatever
' button later closes the dialog.
Imports DotRas
Imports Microsoft.Win32

Public Class MikroConfigForm
    ''' <summary>
    ''' Owner used by Load to place the dialog; if it is unset, the error is swallowed and the
    ''' default location stays.
    ''' </summary>
    Public ParentFRM As Form
    Private Sub ConfigForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Asks only on an OK close with a changed address and a recommended address over 6
        ' characters; any answer but Yes cancels the close and drops the OK, so the settings are
        ' taken only when an OK close goes through.
        If SrvIP <> SrvText.Text.Trim And Me.DialogResult = Windows.Forms.DialogResult.OK _
        AndAlso GlobalGoodIP.Length > 6 Then
            If MsgBox("Выбранный вами адрес " & SrvText.Text & " отличается от рекомедуемого " & GlobalGoodIP & _
                      "." & ControlChars.CrLf & "Сохранить изменения?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                e.Cancel = True
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        End If
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            SrvIP = SrvText.Text
            SrvLogin = Login.Text
            SrvPass = PassText.Text
            OnTray = OnTrayCheck.Checked
            FRMsTopMost = OnTopCheck.Checked
        End If
    End Sub

    Private SettingsShown As Boolean = False
    Private Sub ConfigForm_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        On Error Resume Next
        ' Fills the fields at the first layout only; a later one keeps what was typed or found.
        If SettingsShown Then Exit Sub
        SettingsShown = True
        ' GetValue returns Nothing when the value is absent, so the box shows whether the entry
        ' exists, not what path it holds.
        Dim INQ As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", "MikroAgent", Nothing)
        If IsNothing(INQ) Then
            StartWithWindows.Checked = False
        Else
            StartWithWindows.Checked = True
        End If
        SrvText.Text = SrvIP
        Login.Text = SrvLogin
        PassText.Text = SrvPass
        OnTopCheck.Checked = FRMsTopMost
        Me.TopMost = FRMsTopMost
        OnTrayCheck.Checked = OnTray
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub ConfigForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' Puts the dialog at the parent's bottom-right with a 10-pixel margin, e.g. parent Left
        ' 100, Width 800, dialog Width 300 gives Left 590; Shown later calls CenterMe.
        Me.Location = New Point(ParentFRM.Left + ParentFRM.Width - Me.Width - 10, ParentFRM.Top + ParentFRM.Height - Me.Height - 10)
    End Sub

    Private Sub ConfigForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        CenterMe(Me)
        SrvText.Focus()
        ' With DisableChangeIP set, the address and search are locked and focus goes on to Login.
        If DisableChangeIP Then
            SrvText.Enabled = False
            FindServer.Enabled = False
            Login.Focus()
        End If
    End Sub

    Private Sub OnTopCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnTopCheck.CheckedChanged
    End Sub

    Private ReadIPiteration As Integer = 0
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindServer.Click
        ' Cleared first so a result from an earlier search is not taken as a new one.
        ReadedIP = ""
        Me.Cursor = Cursors.WaitCursor
        Dim Reader As New MikroUDP_Receiver()
        Dim ts As New Threading.ThreadStart(AddressOf Reader.Go)
        Dim th As New System.Threading.Thread(ts)
        th.Start()
        FindServer.Enabled = False
        Try
            ReadIPiteration = 0
            ' Stops when the thread leaves its running or waiting states, or after 444 passes of a
            ' 9 ms sleep (about 4 s); DoEvents keeps the dialog repainting meanwhile.
            While ReadIPiteration < 444 And (th.ThreadState = Threading.ThreadState.Running Or th.ThreadState = Threading.ThreadState.WaitSleepJoin)
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(9)
                ReadIPiteration += 1
            End While

            ' Closing the socket and aborting stop a receiver still waiting; any exception here is
            ' ignored.
            Reader.UDP_Reader.Close()
            th.Interrupt()
            th.Abort()
        Catch ex As Exception
        End Try
        If ReadedIP.Length = 0 Then
            ReadIPiteration = 1
            Dim DefIp As String = ""
            ' The fallback is used only when the recommended address is longer than 6 characters;
            ' otherwise the field keeps its text.
            If ReadedIP.Length = 0 And GlobalGoodIP.Length > 6 Then
                SrvText.Text = GlobalGoodIP
                DefIp = ControlChars.CrLf & "Установлен IP по умолчанию."
            End If
            MsgBox("Не удалось определить IP сервера!" & DefIp, MsgBoxStyle.Exclamation)
        Else
            ReadIPiteration = 1
            SrvText.Text = ReadedIP
        End If
        Me.Cursor = Cursors.Default
        FindServer.Enabled = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ' DialogResult is set before Close so FormClosing runs its check and saves the fields.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub StartWithWindows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartWithWindows.CheckedChanged
    End Sub
    ''' <summary>
    ''' Handled on Click rather than CheckedChanged, so setting Checked in Layout does not touch the
    ''' registry.
    ''' </summary>
    Private Sub StartWithWindows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartWithWindows.Click
        Try
            If StartWithWindows.Checked = True Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", "MikroAgent", Application.ExecutablePath)
            Else
                Dim Keys As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                ' The value is deleted only when present; a missing Run key or a registry error
                ' ends in the message box.
                If Not (IsNothing(Keys.GetValue("MikroAgent"))) Then
                    Keys.DeleteValue("MikroAgent")
                End If
                Keys.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
