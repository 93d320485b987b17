' A ticket editing dialog that saves on its own button and hands closing to a CloseTicket dialog.
' When the master changes, it can send that master an SMS. The client combo box is refilled from
' Core only after typing pauses, driven by DropTimer, and DropTimer2 and the dropdown handlers put
' the typed text back after the list closes. Ctrl+Enter saves and Ctrl+Shift+Enter opens the close
' dialog, from the text boxes or through the Timer1 poll of Core's global key flags. Callers must
' set BackLink, MeStatus and NewUsr before showing the form, and Tag must hold the ticket id used
' by the files update.
Imports MT_Classes
Imports MT_Classes.ComplexWork
Namespace ZentaLia
Class TicketEdit
    Friend Property BackLink As System.Windows.Forms.ListView
    ''' <summary>
    ''' Passed to the CloseTicket checkbox; when False, that checkbox is disabled and the close
    ''' dialog gets the title from string 1106.
    ''' </summary>
    Friend MeStatus As Boolean = False
    Friend ChangedComment As Boolean
    Friend ChangedComment2 As Boolean
    ''' <summary>
    ''' Shared by the TicketText and Comment key handlers, so holding Ctrl in one box and pressing
    ''' Enter in the other still counts as Ctrl+Enter.
    ''' </summary>
    Friend CtrlDown As Boolean
    Friend ShiftDown As Boolean
    ''' <summary>
    ''' Date.MaxValue means no dropdown is pending: Now minus MaxValue is negative, so the 111 ms
    ''' test in DropTimer2_Tick stays false until ClientsBOX_DropDown stamps Now.
    ''' </summary>
    Friend LastKeyDownTime2 As Date = Date.MaxValue
    ''' <summary>
    ''' Last ClientsBOX key release that changed the text. MaxValue stops DropTimer_Tick from
    ''' refilling until a new key release stamps it.
    ''' </summary>
    Private LastKeyDownTime As Date = Date.MaxValue
    ''' <summary>
    ''' Snapshot of the client text taken once in TicketEdit_Shown; a key release starts the refill
    ''' timer only when the current text differs from this value.
    ''' </summary>
    Private PrevText As String = ""

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        ' With On Error Resume Next, a failing statement is skipped and the rest of the handler
        ' still runs, including the Dispose at the end.
        On Error Resume Next
        Dim Form = New CloseTicket
        Form.BackLink = Me.BackLink
        Form.CheckBox1.Checked = MeStatus
        Form.Label1.Text = TicketText.Text
        ' With more than one row selected in BackLink, the multi-user panels are shown, the phone
        ' panel is hidden and this form's comments are not copied across.
        If Me.BackLink.SelectedIndices.Count > 1 Then
            Form.ManyUsersPanel.Visible = True
            Form.ManyUsersPanel2.Visible = True
            Form.TelPanel.Visible = False
        Else
            Form.Comment.Text = Me.Comment.Text
            Form.Comment2.Text = Me.Comment2.Text
            Form.Comment.Select()
        End If
        If Me.MeStatus = False Then
            Form.CheckBox1.Enabled = False
            Form.Text = Core.Strings(1106)
        End If
        Form.NewUsr = NewUsr
        ' Setting DialogResult on a modal form closes it, so confirming the close dialog also
        ' closes this editor with OK.
        If Form.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        Form.Dispose()
        Form = Nothing
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        ' An SMS is considered only when the master text differs from the value stored in its Tag,
        ' i.e. the master was changed in this session.
        If Me.Master.Text <> Me.Master.Tag Then
            Dim Index As Integer = FindIndexCore.FindMasterIndex(Me.Master.Text)
            If Index > -1 And Core.MyParams.AutoSMSToMaster Then
                ' A phone of four characters or fewer is treated as missing, and nothing is sent.
                If Core.MyParams.TicketsMasters(Index).Tel.Length > 4 Then
                    Dim ti As New SMS
                    ti.SenderName = Core.MyParams.SMSInformer.SMSSenderName
                    Dim AliveCard As Integer = FindIndexCore.GetFirstAliveCard(True)
                    ' If GetFirstAliveCard returns -1, APIKey is left unset and the send is still
                    ' started.
                    If AliveCard > -1 Then ti.APIKey = Core.MyParams.SMSCards(AliveCard)
                    Dim AddInfo = ""
                    Dim TmpUser As User = Nothing
                    TmpUser = FindIndexCore.FindUSRindex(Me.ClientsBOX.Text, False, -1, False)
                    If Not IsNothing(TmpUser) Then
                        ' The message starts with the client line. Example: client "c", theme "T",
                        ' text "X", with no extra fields enabled, gives "c", "T", "X", each
                        ' followed by a newline.
                        ti.SMSText = TmpUser.Autorize.Client & vbNewLine
                        If Core.MyParams.SMS_To_Master_FIO And TmpUser.PersonalInfo.FIO2.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.FIO2 & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_Contract And TmpUser.PersonalInfo.Contract.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.Contract & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_Address And TmpUser.PersonalInfo.Address.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.Address & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_Address2 And TmpUser.PersonalInfo.Address2.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.Address2 & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_MobTel And TmpUser.PersonalInfo.MobileTel.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.MobileTel & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_HomeTel And TmpUser.PersonalInfo.HomeTel.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.HomeTel & vbNewLine
                        End If
                        If Core.MyParams.SMS_To_Master_Email And TmpUser.PersonalInfo.Mail.Length > 0 Then
                            AddInfo &= TmpUser.PersonalInfo.Mail & vbNewLine
                        End If
                    End If
                    If Me.Theme.Text.Length > 0 Then
                        ti.SMSText &= Me.Theme.Text & vbNewLine
                    End If
                    If Me.TicketText.Text.Length > 0 Then
                        ti.SMSText &= Me.TicketText.Text & vbNewLine
                    End If
                    ' The optional personal fields go at the end, after theme and ticket text,
                    ' followed by one extra newline.
                    If AddInfo.Length > 0 Then
                        ti.SMSText &= AddInfo & vbNewLine
                    End If
                    If Core.MyParams.MastersSMStranslit Then ti.SMSText = Core.Translit(ti.SMSText)
                    ti.NoShowWindow = True
                    ti.ToAbonent = Core.MyParams.TicketsMasters(Index).Tel
                    ti.NoShowWindow = True
                    ' SendSMS runs on a separate thread, so the dialog closes without waiting for
                    ' the send to finish.
                    Dim t As New System.Threading.Thread(AddressOf ti.SendSMS)
                    t.Start()
                End If
            End If
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Me.ChangedComment = True
        Me.ManyUsersPanel.Visible = False
    End Sub

    Private Sub AddMaster_Click(sender As Object, e As EventArgs) Handles AddMaster.Click
        On Error Resume Next
        ' After the Masters dialog closes, the list is rebuilt from Core.MyParams.TicketsMasters,
        ' with a blank first item so that no master can be chosen.
        Masters.ShowDialog()
        Dim VBV = Master.Text
        Master.Items.Clear()
        Master.Items.Add("")
        For i = 0 To Core.MyParams.TicketsMasters.Count - 1
            Master.Items.Add(Core.MyParams.TicketsMasters(i).FIO)
        Next
        ' If no master was chosen, the last entry is selected. With three masters the items are
        ' "", m0, m1, m2, so m2 is chosen; with none, only "" remains.
        If VBV.Length = 0 Then
            Me.Master.Text = Me.Master.Items(Me.Master.Items.Count - 1)
        Else
            Me.Master.Text = VBV
        End If
    End Sub

    Private Sub TicketEdit_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The form is disabled while Core.Locked is set, and this is checked again each time the
        ' form is activated.
        Me.Enabled = Not Core.Locked
        If Not Timer1.Enabled Then
            ' GlobalEnterDown is cleared before Timer1 starts, so an Enter press left over from
            ' elsewhere does not trigger a save in Timer1_Tick.
            Core.GlobalEnterDown = False
            Timer1.Enabled = True
        End If
        ' The files button shows the attachment count and the Info colour only when NewUsr has
        ' files; otherwise it shows the plain caption.
        If NewUsr.PersonalInfo.UserFiles.Count > 0 Then
            Me.FilesAndObjects.Text = "   " & Core.Strings(1237) & " (" & NewUsr.PersonalInfo.UserFiles.Count & ")"
            Me.FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Info)
        Else
            Me.FilesAndObjects.Text = "   " & Core.Strings(1237)
            Me.FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Control)
        End If
    End Sub

    Private Sub TicketEdit_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next
        ' A 10 ms poll lets Timer1_Tick respond almost at once to the global Ctrl+Enter flags.
        Timer1.Interval = 10
        Core.GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub TicketEdit_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub TicketEdit_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Comment.Focus()
        PrevText = ClientsBOX.Text
        Me.FilesAndObjects.Visible = Core.UNLOCK_V180
    End Sub

#Region "Multiline TextBoxes"
    Private Sub TicketText_KeyDown(sender As Object, e As KeyEventArgs) Handles TicketText.KeyDown
        If e.KeyCode = Keys.ControlKey Then Me.CtrlDown = True
        If e.KeyCode = Keys.ShiftKey Then Me.ShiftDown = True
        ' Ctrl+Enter saves through Button1_Click; adding Shift opens the close dialog instead.
        ' Both calls pass Nothing as the event arguments.
        If e.KeyCode = Keys.Enter And Me.CtrlDown And Not Me.ShiftDown Then Me.Button1_Click(Me, Nothing)
        If e.KeyCode = Keys.Enter And Me.CtrlDown And Me.ShiftDown Then Me.OKButton_Click(Me, Nothing)
    End Sub

    Private Sub TicketText_KeyUp(sender As Object, e As KeyEventArgs) Handles TicketText.KeyUp
        If e.KeyCode = Keys.ControlKey Then Me.CtrlDown = False
        If e.KeyCode = Keys.ShiftKey Then Me.ShiftDown = False
    End Sub
    Private Sub TicketText_TextChanged(sender As Object, e As EventArgs) Handles TicketText.TextChanged

    End Sub


    Private Sub Comment_KeyDown(sender As Object, e As KeyEventArgs) Handles Comment.KeyDown
        If e.KeyCode = Keys.ControlKey Then Me.CtrlDown = True
        If e.KeyCode = Keys.ShiftKey Then Me.ShiftDown = True
        If e.KeyCode = Keys.Enter And Me.CtrlDown And Not Me.ShiftDown Then Me.Button1_Click(Me, Nothing)
        If e.KeyCode = Keys.Enter And Me.CtrlDown And Me.ShiftDown Then Me.OKButton_Click(Me, Nothing)
    End Sub

    Private Sub Comment_KeyUp(sender As Object, e As KeyEventArgs) Handles Comment.KeyUp
        If e.KeyCode = Keys.ControlKey Then Me.CtrlDown = False
        If e.KeyCode = Keys.ShiftKey Then Me.ShiftDown = False
    End Sub

    Private Sub Comment_TextChanged(sender As Object, e As EventArgs) Handles Comment.TextChanged
    End Sub
#End Region

#Region "MyCliernt"
    Private Sub ClientsBOX_DragDrop(sender As Object, e As DragEventArgs) Handles ClientsBOX.DragDrop
    End Sub

    Private Sub ClientsBOX_DropDown(sender As Object, e As EventArgs) Handles ClientsBOX.DropDown
        LastKeyDownTime2 = Now
        ' Window redraw is frozen while the list opens; DropTimer2_Tick releases it with
        ' LockWindowUpdate(0).
        Core.LockWindowUpdate(Me.ClientsBOX.Handle.ToInt32)
        Me.ClientsBOX.DropDownHeight = 300
    End Sub

    Private Sub ClientsBOX_DropDownClosed(sender As Object, e As EventArgs) Handles ClientsBOX.DropDownClosed
        Dim Rect As New Rectangle
        Core.GetWindowRect(Me.ClientsBOX.Handle, Rect)
        ' Cursor offset from the combo box origin. Example: width 200, height 21, DropDownHeight
        ' 300. dx=50, dy=100 lies inside the list area, so the choice is kept; dy=10 is over the
        ' box, so the text is restored.
        Dim dx As Single = Windows.Forms.Cursor.Position.X - Rect.X
        Dim dy As Single = Windows.Forms.Cursor.Position.Y - Rect.Y
        If Core.NowMB1Presssed_Long AndAlso dx < Me.ClientsBOX.Width And dx > 0 AndAlso dy < Me.ClientsBOX.Height + Me.ClientsBOX.DropDownHeight And dy > Me.ClientsBOX.Height Then
        Else
            ' Writes back the last text recorded by ClientsBOX_TextChanged.
            Me.ClientsBOX.Text = PrevMyText
        End If
    End Sub
    Private Sub ClientsBOX_GotFocus(sender As Object, e As EventArgs) Handles ClientsBOX.GotFocus
        Me.ClientsBOX.SelectionLength = 0
    End Sub
    Private Sub ClientsBOX_KeyUp(sender As Object, e As KeyEventArgs) Handles ClientsBOX.KeyUp
        ' Navigation, modifier, Enter and Escape keys are ignored, so only editing keys can start
        ' a refill.
        If e.KeyCode <> Keys.Down And e.KeyCode <> Keys.Up And e.KeyCode <> Keys.ShiftKey And e.KeyCode <> Keys.ControlKey _
        And e.KeyCode <> Keys.Enter And e.KeyCode <> Keys.Escape And e.KeyCode <> Keys.Home And e.KeyCode <> Keys.End _
        And e.KeyCode <> Keys.Left And e.KeyCode <> Keys.Right Then
            If PrevText <> ClientsBOX.Text Then
                ' Each qualifying key release restarts the 800 ms wait by stamping LastKeyDownTime
                ' again.
                Core.TimerToDropDown = DropTimer
                LastKeyDownTime = Now
                DropTimer.Enabled = True
            End If
        End If
    End Sub
    Private Sub ClientsBOX_MouseDown(sender As Object, e As MouseEventArgs) Handles ClientsBOX.MouseDown
        Me.ClientsBOX.ForeColor = Color.Black
    End Sub

    Private Sub ClientsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ClientsBOX.SelectedIndexChanged
        Try
            If Me.ClientsBOX.Text.Length > 0 Then
                Dim ChangedIndex As User = FindIndexCore.FindUSRindex(Me.ClientsBOX.Text, False, -1, False)
                If Not IsNothing(ChangedIndex) Then
                    Me.Address.Text = ChangedIndex.PersonalInfo.Address
                    ' The SMS button is only ever enabled here, for a mobile number longer than
                    ' three characters; it is never disabled again in this form.
                    If ChangedIndex.PersonalInfo.MobileTel.Length > 3 Then Me.SMS_BTN.Enabled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Master"
    Private Sub Master_KeyDown(sender As Object, e As KeyEventArgs) Handles Master.KeyDown
        Me.Master.ForeColor = Color.Black
    End Sub

    Private Sub Master_MouseDown(sender As Object, e As MouseEventArgs) Handles Master.MouseDown
        Me.Master.ForeColor = Color.Black
    End Sub

    Private Sub Master_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Master.SelectedIndexChanged

    End Sub
#End Region

    Private Sub Theme_KeyDown(sender As Object, e As KeyEventArgs) Handles Theme.KeyDown
        Me.Theme.ForeColor = Color.Black
    End Sub

    Private Sub Theme_MouseDown(sender As Object, e As MouseEventArgs) Handles Theme.MouseDown
        Me.Theme.ForeColor = Color.Black
    End Sub

    Private Sub Theme_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Theme.SelectedIndexChanged

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.ChangedComment2 = True
        Me.ManyUsersPanel2.Visible = False
    End Sub

    Public Sub New()
        Core.SLC.ReadTranslation(Me)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub

    Private Sub ClientsBOX_KeyDown(sender As Object, e As KeyEventArgs) Handles ClientsBOX.KeyDown
        ' Raises Core's break flag on every key press; DropTimer_Tick clears it just before
        ' calling FillClientsBox.
        Core.BreakFillClinetsList = True
    End Sub
    Private Sub DropTimer_Tick(sender As Object, e As EventArgs) Handles DropTimer.Tick
        ' Debounce: the list is refilled only after 800 ms with no qualifying key release.
        ' Resetting LastKeyDownTime to MaxValue makes each pause cause one refill.
        If (Now - LastKeyDownTime).TotalMilliseconds > 800 Then
            LastKeyDownTime = Date.MaxValue
            DropTimer.Enabled = False
            Core.BreakFillClinetsList = False
            Core.FillClientsBox(ClientsBOX, False, False, False)
        End If
    End Sub

    Friend WithEvents Timer1 As New Timer
    Private PrevMyText As String = ""
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Acts only while this window is in the foreground, so a global Ctrl+Enter meant for
        ' another window does not save this ticket.
        If Core.GetForegroundWindow = Me.Handle Then
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                ' The flag is cleared before saving so that one key press produces one save, not
                ' one on every 10 ms tick.
                Core.GlobalEnterDown = False
                Me.Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
    Friend NewUsr As User
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        On Error Resume Next
        Dim CntrctUSR As User = Nothing
        If ClientsBOX.Text.Length > 0 Then CntrctUSR = FindIndexCore.FindUSRindex(Me.ClientsBOX.Text, False, -1, False)
        ' Asks for confirmation before replacing an address that is not empty, and only when the
        ' client was found.
        If Me.Address.Text.Length > 0 And Not IsNothing(CntrctUSR) Then
            If MsgBox(Core.Strings(1008), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
        End If
        If Not IsNothing(CntrctUSR) Then
            Me.Address.Text = CntrctUSR.PersonalInfo.Address
        End If
    End Sub

#Region "Пищим при подборе клиента"
    Private Sub ClientsBOX_TextChanged(sender As Object, e As EventArgs) Handles ClientsBOX.TextChanged
        PrevMyText = ClientsBOX.Text
    End Sub

    Private Sub DropTimer2_Tick(sender As Object, e As EventArgs) Handles DropTimer2.Tick
        ' 111 ms after the dropdown opened, the recorded text is put back and window redraw is
        ' released.
        If (Now - LastKeyDownTime2).TotalMilliseconds > 111 Then
            Me.ClientsBOX.Text = PrevMyText
            LastKeyDownTime2 = Date.MaxValue
            Core.LockWindowUpdate(0)
        End If
    End Sub
    Private Sub SMS_BTN_Click(sender As Object, e As EventArgs) Handles SMS_BTN.Click
        Dim TmpFrm As New AddSMS
        TmpFrm.IWillSend = True
        TmpFrm.UserName = Me.ClientsBOX.Text
        TmpFrm.Text &= " - " & TmpFrm.UserName
        TmpFrm.ShowDialog()
        TmpFrm.Dispose()
    End Sub

#End Region

    Private Sub FilesAndObjects_Click(sender As Object, e As EventArgs) Handles FilesAndObjects.Click
        Try
            Dim TmpFrm As New UserFilesForm
            TmpFrm.Usr = Me.NewUsr
            TmpFrm.ShowDialog()
            ' Queues an update of the ticket row whose id is this form's Tag, storing the file
            ' list as a Base64 string. Any exception is logged instead of raised.
            Core.AddToSQLStack("UPDATE tickets SET filename = '" & Core.GenerateBASE64_2(Core.GetFilesStr(Me.NewUsr.PersonalInfo.UserFiles)) & "' WHERE id = " & Me.Tag & ";", False)
            TmpFrm.Dispose()
            TmpFrm = Nothing
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
