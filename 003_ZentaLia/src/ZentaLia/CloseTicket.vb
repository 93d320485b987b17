' Closes every ticket selected in a caller-supplied ListView and can notify each ticket's user by
' SMS, e-mail or an agent message. The caller sets BackLink and NewUsr before showing the form.
' Shown prefills the phone box from the first selected row. OKButton_Click writes comment, status
' and close time for each row, queues the notifications, then closes with OK, or with Abort if any
' update failed. Ctrl+Enter submits through key handlers on the two text boxes, or through a 10 ms
' timer that polls global key flags while this form is in the foreground.
Imports System.ComponentModel
Imports System.Threading.Thread


Namespace ZentaLia
Friend Class CloseTicket
    ''' <summary>
    ''' List whose selected items get closed: each item's Tag is the ticket id used in the UPDATE,
    ''' and SubItems(1).Tag is a numeric short GUID used to look up the ticket's user.
    ''' </summary>
    Public Property BackLink As ListView
    ''' <summary>
    ''' Set while Ctrl is held inside Comment or SMStext, so that Enter in those boxes submits the
    ''' dialog.
    ''' </summary>
    Private CtrlDown As Boolean
    Private ShiftDown As Boolean
    Dim SQLobj As SQL
    ''' <summary>
    ''' Polls the global Ctrl/Enter flags; it is stopped when the form closes and disposed with it.
    ''' </summary>
    Friend WithEvents Timer1 As New Timer
    ''' <summary>
    ''' User whose file count is shown on FilesAndObjects and who is passed to UserFilesForm; it
    ''' must be assigned before the form is first activated.
    ''' </summary>
    Friend NewUsr As User

    Private Sub CloseTicket_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Stop()
    End Sub

    Private Sub CloseTicket_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub CloseTicket_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
        If NewUsr.PersonalInfo.UserFiles.Count > 0 Then
            ' With 3 files, for example, the button reads the caption followed by " (3)" on the
            ' Info background; with none, it shows the plain caption on the Control colour.
            FilesAndObjects.Text = "   " & Core.Strings(1237) & " (" & NewUsr.PersonalInfo.UserFiles.Count & ")"
            FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Info)
        Else
            FilesAndObjects.Text = "   " & Core.Strings(1237)
            FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Control)
        End If
    End Sub

    Private Sub CloseTicket_AutoSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AutoSizeChanged
        Me.Enabled = Not Locked
    End Sub

    Private Sub CloseTicket_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clears an Enter press left over from before the dialog opened, so the timer does not
        ' submit at once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        SMSgroup.Enabled = CheckBox2.Checked
        GroupBox2.Enabled = CheckBox2.Checked
        If CheckBox2.Checked Then
            SMStext.Select()
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        On Error Resume Next
        ' While notifications are switched on (GroupBox2 enabled), at least one channel must be
        ' ticked.
        If (Not SMS_Trigger.Checked) And (Not Mail_Trigger.Checked) And (Not Agent_Trigger.Checked) And GroupBox2.Enabled Then
            MsgBox(Core.Strings(404), MsgBoxStyle.Exclamation) : Exit Sub
        End If
        SQLobj = GetNewSQLConnection(False, Nothing)
        If Not SQLobj.isConnected Then MsgBox(Core.Strings(770), MsgBoxStyle.Exclamation) : Exit Sub
        ' The selection is copied into an array first, and the loop then walks it from last to
        ' first.
        Dim SelectedItems(BackLink.SelectedIndices.Count - 1) As Integer
        BackLink.SelectedIndices.CopyTo(SelectedItems, 0)

        Dim lvi As ListViewItem
        Dim i As Integer
        Dim FailText As String = ""
        Dim NotClosed As Boolean = False
        For i = SelectedItems.Length - 1 To 0 Step -1
            ' Under On Error Resume Next, the error from the previous row is cleared so it cannot
            ' skip this row's update.
            Err.Clear()
            lvi = BackLink.Items(SelectedItems(i))
            ' A non-numeric Tag is passed as -1 to the lookup.
            Dim USR As User = FindUSRindexFromShortGUID(CLng(If(IsNumeric(lvi.SubItems(1).Tag), lvi.SubItems(1).Tag, -1)), 0, Nothing)
            If Err.Description.Length = 0 Then
                ' When ManyUsersPanel is visible, the column is left out and each ticket keeps its
                ' own comment; backslashes are doubled before quotes are escaped, so O'Neil
                ' becomes O\'Neil and the added backslash is not doubled again.
                Dim TComm As String = If(ManyUsersPanel.Visible, "", " ticketcomment = '" & Comment.Text.Replace("\", "\\").Replace("'", "\'") & "', ")
                Dim TComm2 As String = If(ManyUsersPanel2.Visible, "", " ticketcomment2 = '" & Comment2.Text.Replace("\", "\\").Replace("'", "\'") & "', ")
                ' ticketstatus becomes 1 when CheckBox1 is checked, else 0; closedate is the local
                ' time in yyyy-MM-dd HH:mm:ss form.
                SQLobj.ExecuteSQL("UPDATE tickets SET " & TComm & TComm2 & " ticketstatus = " & If(CheckBox1.Checked, 1, 0) & ", closedate = '" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "' WHERE id = " & lvi.Tag & ";", False)
                ' Any other status marks the run as failed; FailText keeps only the most recent
                ' failure.
                If SQLobj.SQL_Status <> "ОК" Then NotClosed = True : FailText = SQLobj.SQL_Status
            End If
            If Err.Number <> 0 Then NotClosed = True : FailText = Err.Description : Err.Clear()
            If CheckBox2.Checked Then
                If SMS_Trigger.Checked And SMStext.Text.Trim.Length > 0 Then
                    ' With TelPanel hidden and a known user, the user's own mobile is used if it
                    ' is longer than 5 characters, and MobTel is skipped even when that number is
                    ' too short; a visible TelPanel or an unknown user falls through to the typed
                    ' MobTel number.
                    If TelPanel.Visible = False Then
                        If IsNothing(USR) Then GoTo nonum
                        If USR.PersonalInfo.MobileTel.Length > 5 Then
                            MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext.Text, USR, 0, USR.PersonalInfo.MobileTel, True, Now, True, -1, False))
                        End If
                        GoTo numdone
                    End If
nonum:
                    If MobTel.Text.Length > 5 Then
                        MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, SMStext.Text, Nothing, 0, MobTel.Text, True, Now, True, -1, False))
                    End If
numdone:
                    ' Runs for both number paths, including when USR is Nothing.
                    If IsInEmailService(USR) Then
                        SendEmail(USR, SMStext.Text)
                    End If
                End If
                If Mail_Trigger.Checked Then
                    If Not IsNothing(USR) AndAlso USR.PersonalInfo.Mail.Length > 0 Then
                        Dim TMM As New Mail(USR.PersonalInfo.Mail, SMStext.Text, USR)
                        TMM.Subject = MyParams.SMSInformer.SMSSenderName
                        TMM.Yell = False
                        ' Sending runs on its own thread, so the loop does not wait for the mail
                        ' server.
                        Dim th As New System.Threading.Thread(AddressOf TMM.SendMail)
                        th.Start()
                    End If
                End If
                If Agent_Trigger.Checked AndAlso Not IsNothing(USR) Then
                    Dim NewMSGID As Long
                    ' A temporary RichTextBox turns the plain SMS text into RTF for the queued
                    ' message.
                    Dim RTB As New RichTextBox
                    RTB.Text = SMStext.Text
                    NewMSGID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                    USR.ActiveState.MSGtoSend.Add(NewMSGID & "/*\" & RTB.Rtf)
                    RTB.Dispose()
                    RTB = Nothing
                End If
            End If
            ' Errors raised while notifying update the message but not NotClosed, so the dialog
            ' can still return OK.
            If Err.Number <> 0 Then FailText = Err.Description
        Next

        ' The connection is closed once after all rows, and at most one message box is shown.
        SQLobj.ConnectionClose()
        If FailText.Length > 0 Then MsgBox(FailText, MsgBoxStyle.Exclamation)
        Me.DialogResult = If(NotClosed, DialogResult.Abort, DialogResult.OK)
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

    End Sub

    Private Sub Comment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Comment.KeyDown
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True

    End Sub

    Private Sub Comment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Comment.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
        If e.KeyCode = Keys.Enter And CtrlDown Then
            ' In Comment the submit fires when Enter is released; in SMStext it fires on KeyDown.
            OKButton_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Comment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Comment.TextChanged
    End Sub

    Private Sub SMStext_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SMStext.KeyDown
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.Enter And CtrlDown Then
            OKButton_Click(Me, Nothing)
        End If
    End Sub

    Private Sub SMStext_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SMStext.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub SMStext_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SMStext.TextChanged
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        ManyUsersPanel.Visible = False
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ManyUsersPanel2.Visible = False
    End Sub

    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.Click
        ' Turning notifications on copies the ticket comment into an empty SMS text.
        If sender.checked Then
            If SMStext.Text.Length = 0 Then
                SMStext.Text = Comment.Text
            End If
        End If
    End Sub

    Public Sub New()
        ' Добавляет вызов Me.InitializeComponent().
        SLC.ReadTranslation(Me)
        InitializeComponent()
        ' Обработайте все действия после вызова метода InitializeComponent().
    End Sub

    Private Sub MobTel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MobTel.KeyPress
        ' CheckMyTel vets each keystroke typed into the phone box.
        CheckMyTel(sender, e)
    End Sub

    Private Sub MobTel_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MobTel.TextChanged
    End Sub

    Private Sub SMS_Trigger_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SMS_Trigger.CheckedChanged
        TelPanel.Enabled = SMS_Trigger.Checked
    End Sub

    Private Sub CloseTicket_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Only the first selected row is used to prefill the phone; with no selection nothing is
        ' filled.
        If BackLink.SelectedIndices.Count = 0 Then Exit Sub

        Dim lvi As ListViewItem = BackLink.Items(BackLink.SelectedIndices(0))
        Dim USR As User = FindUSRindexFromShortGUID(CLng(If(IsNumeric(lvi.SubItems(1).Tag), lvi.SubItems(1).Tag, -1)), 0, Nothing)
        If Not IsNothing(USR) Then MobTel.Text = USR.PersonalInfo.MobileTel
        ' The files button is shown only when UNLOCK_V180 is set.
        FilesAndObjects.Visible = UNLOCK_V180
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Only the foreground dialog reacts, so another open window's Ctrl+Enter does not submit
        ' this one.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before submitting, so one Enter press triggers one submit
                ' rather than one per tick.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub FilesAndObjects_Click(sender As Object, e As EventArgs) Handles FilesAndObjects.Click
        Try

            ' The files form is modal and is disposed after it closes; any exception is only
            ' logged.
            Dim ufrm As New UserFilesForm
            ufrm.Usr = NewUsr
            ufrm.ShowDialog()
            ufrm.Dispose()
            ufrm = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
