' Edits one or more tickets selected on the user form and then notifies people about the change.
' The handler first makes sure sender.SQLobj is connected and marks every selected ticket as read.
' It then fills a TicketEdit dialog from the first selected item's Tag array and the configured
' masters and ticket types. When the dialog returns OK, it writes one UPDATE per ticket and may
' start background threads that send notification mail. The remaining helpers show an info
' message, refill a template combo, normalise path separators, hash text with SHA-1, join tariff
' or group names for a list of GUIDs, and extract a native Win32 error code.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports MySqlConnector

Partial Module Core

    ''' <summary>
    ''' Every editable field is taken from the first selected item. With several tickets selected,
    ''' the comment fields are saved only if the dialog flags them as changed. Type, master and
    ''' address are saved only if their foreground is black when the dialog closes. History and
    ''' files are saved only if those controls stay enabled.
    ''' </summary>
    Friend Sub Addusr_ToolStripButton36_Click(sender As AddUsr)
        ' With no selection or without the ProcessTickets permission, the method returns before
        ' any connection or database work.
        If sender.TicketsList.SelectedIndices.Count = 0 Then Exit Sub
        If Not CheckPermission(CashierPermission.ProcessTickets) Then Exit Sub
        Dim NeedFormClosing = False
        Try
            ' A connection is created only when there is no connection object or it is
            ' disconnected. If the new object exists but is still not connected, a warning is
            ' shown and the method returns.
            If IsNothing(sender.SQLobj) OrElse Not sender.SQLobj.isConnected Then
                sender.SQLobj = GetNewSQLConnection(False, Nothing, sender.NowClosing, True, False)
                If Not IsNothing(sender.SQLobj) AndAlso Not sender.SQLobj.isConnected Then
                    GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                    Exit Sub
                End If
            End If
            Dim NewTicketEditor = New TicketEdit
            NewTicketEditor.LastUsrTel = sender.MobTel.Text
            NewTicketEditor.SQLobj = sender.SQLobj
            NewTicketEditor.BackLink = sender.TicketsList
            Core.BreakFillClinetsList = False
            FillClientsBox(NewTicketEditor.ClientsBOX, True, False, False)
            ' The ticket's owner is looked up by the short GUID stored at position 13 of the first
            ' selected row in sender.Tickets. When the owner is found, the client and contract
            ' boxes are prefilled.
            Dim curuser = FindUSRindexFromShortGUID(sender.Tickets(sender.TicketsList.SelectedIndices(0))(13), -1, False, False)
            If Not IsNothing(curuser) Then
                NewTicketEditor.ClientsBOX.Text = curuser.Autorize.Client
                NewTicketEditor.Contract.Text = curuser.PersonalInfo.Contract
            End If
            ' Position 7 of the row picks the OK button's caption, image and MeStatus. A value of
            ' 0 gives Strings(510) with True, and any other value gives Strings(511) with False.
            If sender.Tickets(sender.TicketsList.SelectedIndices(0))(7) = 0 Then
                NewTicketEditor.OKButton.Text = "  " & Strings(510)
                NewTicketEditor.OKButton.Image = My.Resources.good_mark_3198
                NewTicketEditor.MeStatus = True
            Else
                NewTicketEditor.OKButton.Text = "      " & Strings(511)
                NewTicketEditor.OKButton.Image = My.Resources.badmark
                NewTicketEditor.MeStatus = False
            End If
            Dim CurrentLastStatys = -1
            Dim wherestr = New System.Text.StringBuilder
            Dim cfg = False
            Dim ListOfTickets = New List(Of ListViewItem)
            ' Builds one OR chain over each item's Tag(11) id, so ids 5 and 9 give "(`id`=5) or
            ' (`id`=9)". All selected tickets are flagged ticketreaded = 1 before the dialog
            ' opens, so they stay read even if the dialog is cancelled.
            For ir = 0 To sender.TicketsList.SelectedIndices.Count - 1
                Dim it = sender.TicketsList.Items(sender.TicketsList.SelectedIndices(ir))
                wherestr.Append((If(cfg, " or ", "") & "(`id`=") & it.Tag(11) & ")")
                cfg = True
                ListOfTickets.Add(it)
            Next
            sender.SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketreaded` = 1 WHERE " & wherestr.ToString & ";", False)
            wherestr.Clear()
            wherestr = Nothing
            ' Despite its name, TicketID holds the first selected ListViewItem, and its Tag array
            ' supplies the dialog's initial values.
            Dim TicketID = ListOfTickets(0)
            If ListOfTickets.Count = 1 Then
                ' CR characters are removed and each LF becomes CRLF, so "a" CR LF "b" and "a" LF
                ' "b" both show as two lines. For several tickets, history and files are disabled,
                ' and that disabled state later stops both from being written.
                NewTicketEditor.TicketHistory.Text = TicketID.Tag(3).Replace(vbCr, "").Replace(vbLf, vbCrLf)
                NewTicketEditor.TicketHistory.Enabled = True
                NewTicketEditor.FilesAndObjects.Enabled = True
            Else
                NewTicketEditor.TicketHistory.Text = "..."
                NewTicketEditor.TicketHistory.Enabled = False
                NewTicketEditor.FilesAndObjects.Enabled = False
            End If
            Dim TicketTag = TicketID.Tag
            NewTicketEditor.Comment.Text = TicketTag(9)
            NewTicketEditor.Comment2.Text = TicketTag(4)
            NewTicketEditor.Address.Text = TicketTag(10)
            ' An empty entry comes first, so combo index k > 0 maps to MyParams.TicketsMasters(k -
            ' 1). The save loop and the master mail depend on this offset. Each master is shown by
            ' FIO2, or by Login when FIO2 is blank.
            NewTicketEditor.Master.Items.Clear()
            NewTicketEditor.Master.Items.Add("")
            For Each it In MyParams.TicketsMasters
                Dim FIO4 = If(it.FIO2.Trim.Length = 0, it.Login, it.FIO2)
                NewTicketEditor.Master.Items.Add(FIO4)
            Next
            ' The first three theme items (indices 0 to 2) are kept, and everything after them is
            ' replaced by the non-blank names of the configured ticket types. Removing from the
            ' end keeps the remaining indices valid during the loop.
            For i = NewTicketEditor.Theme.Items.Count - 1 To 3 Step -1
                NewTicketEditor.Theme.Items.RemoveAt(i)
            Next
            For Each it In MyParams.TicketsTypes
                If it.Name.Trim.Length > 0 Then NewTicketEditor.Theme.Items.Add(it.Name)
            Next
            ' The theme is prefilled only for a single ticket. Master.Tag keeps the original
            ' master text so that a change of master can be detected after the dialog closes.
            If ListOfTickets.Count = 1 Then NewTicketEditor.Theme.Text = TicketID.SubItems(2).Text
            NewTicketEditor.Master.Text = TicketID.SubItems(1).Text
            NewTicketEditor.Master.Tag = TicketID.SubItems(1).Text
            NewTicketEditor.ManyUsersPanel.Visible = ListOfTickets.Count > 1
            NewTicketEditor.ManyUsersPanel2.Visible = ListOfTickets.Count > 1
            NewTicketEditor.ChangedComment = False
            Dim selusr As User = Nothing
            ' When sender.Tag is 1, the first selected user supplies the details used in the mail
            ' bodies. Otherwise selusr stays Nothing, and the ShortGUID built from the form is
            ' kept in GUIDforNewUser for the save loop.
            If sender.Tag = 1 Then
                selusr = sender.SelectedUsers(0)
            Else
                Dim userInfo = New User
                userInfo = sender.GetUserInfo(userInfo, -1)
                sender.GUIDforNewUser = userInfo.Autorize.ShortGUID
            End If
            ' With several tickets these four fields are greyed out. The save loop compares
            ' ForeColor with Color.Black to decide whether tickettype, ticketmaster and
            ' working_address go into the UPDATE.
            NewTicketEditor.ClientsBOX.ForeColor = If(ListOfTickets.Count = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            NewTicketEditor.Master.ForeColor = If(ListOfTickets.Count = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            NewTicketEditor.Theme.ForeColor = If(ListOfTickets.Count = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            NewTicketEditor.Address.ForeColor = If(ListOfTickets.Count = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            ' The base64 file list from the first ticket is decoded into a fresh User and handed
            ' to the dialog as NewUsr. The same FilesUser list is serialised back into `filename`
            ' on save.
            Dim FilesUser = New User
            AddFilesToObj(FilesUser.PersonalInfo.UserFiles, BASE64ToString(TicketTag(ClientDate_2)), False)
            NewTicketEditor.NewUsr = FilesUser
            NewTicketEditor.Tag = TicketID.Tag
            NewTicketEditor.SetTime(TicketTag(5))
            NewTicketEditor.AlertTime.Checked = TicketTag(6)
            NewTicketEditor.TicketID = TicketTag(11)
            ' On OK the form is closed at the end, and the tickets are then saved from last to
            ' first.
            If NewTicketEditor.ShowDialog = Windows.Forms.DialogResult.OK Then
                NeedFormClosing = True
                For n = ListOfTickets.Count - 1 To 0 Step -1
                    TicketID = ListOfTickets(n)
                    ' A comment column is written when its changed flag is set or when only one
                    ' ticket is edited. Otherwise the column is left out of the SET clause, so
                    ' each ticket keeps its own text.
                    Dim ChangedtxtComment = If(NewTicketEditor.ChangedComment Or (ListOfTickets.Count < 2), " `ticketcomment` = '" & EscapeString(NewTicketEditor.Comment.Text) & "', ", "")
                    Dim ChangedtxtComment2 = If(NewTicketEditor.ChangedComment2 Or (ListOfTickets.Count < 2), " `ticketcomment2` = '" & EscapeString(NewTicketEditor.Comment2.Text) & "', ", "")
                    Dim ClientGUID As Long = 0
                    Dim CashUsr As User = Nothing
                    ' The owner GUID is rebuilt on each iteration, either from the selected user
                    ' or from the form data with the stored GUIDforNewUser. It is 0 when no user
                    ' is available and is written into user_name as text.
                    If sender.Tag = 1 Then
                        CashUsr = sender.SelectedUsers(0)
                    Else
                        Dim userInfo = New User
                        userInfo = sender.GetUserInfo(userInfo, -1)
                        userInfo.Autorize.ShortGUID = sender.GUIDforNewUser
                        CashUsr = userInfo
                    End If
                    ClientGUID = If(Not IsNothing(CashUsr), CashUsr.Autorize.ShortGUID, 0)
                    Dim Theme = ""
                    Dim NewAppendText = ""
                    ' The base text is the edited history only for administrators while the
                    ' history box is enabled, which means a single ticket. Otherwise it is the
                    ' ticket's existing text from sub-item 3.
                    If CheckPermission(CashierPermission.Administration) Then
                        NewAppendText = If(NewTicketEditor.TicketHistory.Enabled, NewTicketEditor.TicketHistory.Text, TicketID.SubItems(3).Text)
                    Else
                        NewAppendText = TicketID.SubItems(3).Text
                    End If
                    ' Non-blank new text is stacked on top of the old text. A header line
                    ' "[current time] name" is written first, using the cashier FIO if it is
                    ' longer than 3 characters and the login otherwise. The new text, an empty
                    ' line and the base text follow. Blank new text stores the base text
                    ' unchanged.
                    If NewTicketEditor.TicketText.Text.Trim.Length > 0 Then
                        Theme = "[" & Now & "] " & If(MyCashier.CashierFIO.Length > 3, MyCashier.CashierFIO, MyCashier.CashierLogin) & vbNewLine & If(NewTicketEditor.TicketText.Enabled, NewTicketEditor.TicketText.Text & vbNewLine & vbNewLine & NewAppendText, TicketID.SubItems(3).Text)
                    Else
                        Theme = NewAppendText
                    End If
                    Dim etxtUsed = ""
                    Dim etxtMaster = ""
                    Dim etxtAddress = ""
                    Dim LocalFiles = ""
                    ' The type code is worked out as follows. The three fixed captions map to 0, 1
                    ' and 2, and a configured type found by name maps to its ID + 2, so ID 1 gives
                    ' 3. An unknown name stays -1. It is written only when an item is selected and
                    ' the field is black.
                    Dim tttPos = New List(Of String)
                    tttPos.AddRange({Strings(812), Strings(1057), Strings(1058)})
                    Dim curticktype = -1
                    Dim tttPosCurr = tttPos.IndexOf(NewTicketEditor.Theme.Text)
                    If tttPosCurr > -1 Then
                        curticktype = tttPosCurr
                    Else
                        Dim fnd = FindTicketTypeByName(NewTicketEditor.Theme.Text, False, False)
                        If Not IsNothing(fnd) Then
                            curticktype = fnd.ID + 2
                        End If
                    End If
                    If NewTicketEditor.Theme.SelectedIndex > -1 Then
                        If NewTicketEditor.Theme.ForeColor = Color.Black Then
                            etxtUsed = ", `tickettype` = " & curticktype
                        End If
                    End If
                    ' The empty entry at index 0 stores 0. Index k stores the GUID of
                    ' TicketsMasters(k - 1).
                    If NewTicketEditor.Master.ForeColor = Color.Black Then
                        If NewTicketEditor.Master.SelectedIndex > 0 Then
                            etxtMaster = ", `ticketmaster` = " & CStr(MyParams.TicketsMasters(NewTicketEditor.Master.SelectedIndex - 1).GUID)
                        Else
                            etxtMaster = ", `ticketmaster` = 0"
                        End If
                    End If
                    If NewTicketEditor.Address.ForeColor = Color.Black Then
                        etxtAddress = ", `working_address` = '" & EscapeString(NewTicketEditor.Address.Text) & "'"
                    End If
                    ' The file list is rewritten only while the files panel is enabled, that is,
                    ' for a single ticket.
                    If NewTicketEditor.FilesAndObjects.Enabled Then
                        LocalFiles = ", `filename` = '" & GenerateBASE64_2(GetFilesStr(FilesUser.PersonalInfo.UserFiles)) & "'"
                    End If
                    Dim tic_date = New DateTime(2000, 1, 1)
                    ' The alert time is the selected calendar day plus HH hours and MM minutes, so
                    ' "14" and "30" give that day at 14:30:00. Non-numeric text makes CDbl throw,
                    ' which is caught below and stops the remaining tickets.
                    tic_date = NewTicketEditor.MonthCalendar1.SelectionRange.Start.AddHours(CDbl(NewTicketEditor.HH.Text)).AddMinutes(CDbl(NewTicketEditor.MM.Text))
                    ' Int of the checkbox state is -1 when checked and 0 when unchecked. Each
                    ' UPDATE targets a single ticket through its Tag(11) id.
                    Dim sql_q = "UPDATE `tickets` SET " & ChangedtxtComment & ChangedtxtComment2 & " `tickettext` = '" & EscapeString(Theme) & "' " & etxtUsed & etxtMaster & etxtAddress & ", `user_name` = '" & CStr(ClientGUID) & "', " & "`alerttime` = '" & tic_date.ToString("yyyy-MM-dd HH:mm:ss") & "', `use_alert_time` = " & Int(NewTicketEditor.AlertTime.Checked) & LocalFiles & " WHERE `id` = " & TicketID.Tag(11) & ";"
                    sender.SQLobj.ExecuteSQL(sql_q, False)
                    ' If the connection is gone after executing, the same statement is passed to
                    ' AddToSQLStack.
                    If Not sender.SQLobj.isConnected Then AddToSQLStack(sql_q, True)
                    ' Mail is sent only when ticket mailing is on and the mail account name is
                    ' longer than 3 characters. Each non-empty comma-separated entry containing
                    ' "@" gets its own mail. Each mail is sent on a new thread that is started and
                    ' not awaited.
                    If MyParams.TicketsToEmail Then
                        If MyParams.MailInfo.SrvAcc.Length > 3 Then
                            Dim emz = Split(MyParams.EmailsToTickets, ",")
                            For Each curem In emz
                                If curem.Length > 0 Then
                                    If curem.Contains("@") Then
                                        If Not IsNothing(selusr) Then
                                            ' When the address field is blank, the selected user's
                                            ' stored address is used instead.
                                            Dim addr1 = If(NewTicketEditor.Address.Text.Trim.Length > 0, NewTicketEditor.Address.Text, selusr.PersonalInfo.Address)
                                            Dim bodytxt As String = ""
                                            If NewTicketEditor.Theme.Text.Length > 0 Then bodytxt &= Strings(856) & " " & NewTicketEditor.Theme.Text & vbNewLine
                                            If NewTicketEditor.Master.Text.Length > 0 Then bodytxt &= Strings(857) & " " & NewTicketEditor.Master.Text & vbNewLine
                                            If selusr.PersonalInfo.FIO2.Length > 0 Then bodytxt &= Strings(709) & ": " & selusr.PersonalInfo.FIO2 & vbNewLine
                                            If selusr.PersonalInfo.MobileTel.Length > 0 Then bodytxt &= Strings(270) & " " & selusr.PersonalInfo.MobileTel & vbNewLine
                                            If selusr.PersonalInfo.Mail.Length > 0 Then bodytxt &= Strings(813) & " " & selusr.PersonalInfo.Mail & vbNewLine
                                            If selusr.PersonalInfo.Telegram.Length > 0 Then bodytxt &= Strings(814) & " " & selusr.PersonalInfo.Telegram & vbNewLine
                                            If addr1.Length > 0 Then bodytxt &= Strings(815) & " " & addr1 & vbNewLine
                                            If NewTicketEditor.TicketText.Text.Length > 0 Then bodytxt &= Strings(1105) & " " & NewTicketEditor.TicketText.Text
                                            If NewTicketEditor.Comment2.Text.Length > 0 Then bodytxt &= Strings(522) & ": " & NewTicketEditor.Comment2.Text
                                            If NewTicketEditor.Comment.Text.Length > 0 Then bodytxt &= Strings(1104) & ": " & NewTicketEditor.Comment.Text
                                            Dim newMail = New Mail(curem, Strings(855) & " " & selusr.Autorize.Client & vbNewLine & bodytxt, selusr)
                                            ' The subject is a fixed prefix, Strings(1090) and the
                                            ' ticket's first sub-item text.
                                            newMail.Subject = "MikroBILL. " & Strings(1090) & " " & TicketID.SubItems(0).Text
                                            Dim thr As New Threading.Thread(AddressOf newMail.SendMail)
                                            thr.Start()
                                        Else
                                            Dim bodytxt As String = ""
                                            If NewTicketEditor.Theme.Text.Length > 0 Then bodytxt &= Strings(856) & " " & NewTicketEditor.Theme.Text & vbNewLine
                                            If NewTicketEditor.Master.Text.Length > 0 Then bodytxt &= Strings(857) & " " & NewTicketEditor.Master.Text & vbNewLine
                                            If NewTicketEditor.TicketText.Text.Length > 0 Then bodytxt &= Strings(1105) & " " & NewTicketEditor.TicketText.Text
                                            If NewTicketEditor.Comment2.Text.Length > 0 Then bodytxt &= Strings(522) & ": " & NewTicketEditor.Comment2.Text
                                            If NewTicketEditor.Comment.Text.Length > 0 Then bodytxt &= Strings(1104) & ": " & NewTicketEditor.Comment.Text
                                            Dim newMail = New Mail(curem, bodytxt, Nothing)
                                            newMail.Subject = "MikroBILL. " & Strings(1090) & " " & TicketID.SubItems(0).Text
                                            Dim thr As New Threading.Thread(AddressOf newMail.SendMail)
                                            thr.Start()
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' The master is mailed only when the master text differs from the value saved
                    ' in Master.Tag and automatic master mail is enabled. Choosing the empty entry
                    ' sends nothing. Because the condition uses And, both operands are evaluated.
                    If NewTicketEditor.Master.Text <> CStr(NewTicketEditor.Master.Tag) And MyParams.AutoEmailToMaster Then
                        If NewTicketEditor.Master.SelectedIndex > 0 Then
                            Dim factMaster = MyParams.TicketsMasters(NewTicketEditor.Master.SelectedIndex - 1)
                            If Not IsNothing(selusr) Then
                                Dim addr1 = If(NewTicketEditor.Address.Text.Trim.Length > 0, NewTicketEditor.Address.Text, selusr.PersonalInfo.Address)
                                Dim bodytxt As String = ""
                                If NewTicketEditor.Theme.Text.Length > 0 Then bodytxt &= Strings(856) & " " & NewTicketEditor.Theme.Text & vbNewLine
                                If selusr.PersonalInfo.FIO2.Length > 0 Then bodytxt &= Strings(709) & ": " & selusr.PersonalInfo.FIO2 & vbNewLine
                                If selusr.PersonalInfo.MobileTel.Length > 0 Then bodytxt &= Strings(270) & " " & selusr.PersonalInfo.MobileTel & vbNewLine
                                If selusr.PersonalInfo.Mail.Length > 0 Then bodytxt &= Strings(813) & " " & selusr.PersonalInfo.Mail & vbNewLine
                                If selusr.PersonalInfo.Telegram.Length > 0 Then bodytxt &= Strings(814) & " " & selusr.PersonalInfo.Telegram & vbNewLine
                                If addr1.Length > 0 Then bodytxt &= Strings(815) & " " & addr1 & vbNewLine
                                If NewTicketEditor.Comment2.Text.Length > 0 Then bodytxt &= Strings(522) & ": " & NewTicketEditor.Comment2.Text
                                Dim newMail = New Mail(factMaster.Email, Strings(855) & " " & selusr.Autorize.Client & vbNewLine & bodytxt, selusr)
                                newMail.Subject = "MikroBILL. " & Strings(816) & " " & TicketID.SubItems(0).Text
                                Dim thr As New Threading.Thread(AddressOf newMail.SendMail)
                                thr.Start()

                            Else
                                Dim bodytxt As String = ""
                                If NewTicketEditor.Theme.Text.Length > 0 Then bodytxt &= Strings(856) & " " & NewTicketEditor.Theme.Text & vbNewLine
                                If NewTicketEditor.Address.Text.Length > 0 Then bodytxt &= Strings(815) & " " & NewTicketEditor.Address.Text & vbNewLine
                                If NewTicketEditor.Comment2.Text.Length > 0 Then bodytxt &= Strings(522) & ": " & NewTicketEditor.Comment2.Text
                                Dim newMail = New Mail(factMaster.Email, bodytxt, Nothing)
                                newMail.Subject = "MikroBILL. " & Strings(816) & " " & TicketID.SubItems(0).Text
                                Dim thr As New Threading.Thread(AddressOf newMail.SendMail)
                                thr.Start()
                            End If
                        End If
                    End If
                Next
            End If
            ' Only a confirmed dialog closes the user form, through sender.ToolStripButton6_Click.
            ' Cancelling leaves the form open.
            If NeedFormClosing Then sender.ToolStripButton6_Click(Nothing, Nothing)
        Catch ex As Exception
            ' Any error is logged and shown. Tickets updated before the failure stay updated.
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub



    ''' <summary>
    ''' Shows the Strings(1741) information box, and logs any error from it.
    ''' </summary>
    Public Sub MenuColumnClickInfo(sender As Object, e As EventArgs)
        Try
            GetYesOrNo(Strings(1741), "", MsgBoxStyle.Information, -1, False, DialogResult.OK)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The combo is rebuilt with an empty first entry, followed by the file name of each web
    ''' template whose DB_ID resolves through FindTemplateByID. Templates that do not resolve are
    ''' skipped.
    ''' </summary>
    Public Sub FillWEBTemplates(TemplateCombo As ComboBox)
        Try
            Dim selt = TemplateCombo.Text
            TemplateCombo.Items.Clear()
            TemplateCombo.Items.Add("")
            For i = 0 To MyParams.WEB_Templates.Count - 1
                Dim it = MyParams.WEB_Templates(i)
                Dim finfo = FindTemplateByID(it.DB_ID)
                If Not IsNothing(finfo) Then
                    TemplateCombo.Items.Add(finfo.FileName)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Turns every separator into the platform's own. On Windows "a/b\c" becomes "a\b\c", and
    ''' elsewhere it becomes "a/b/c". If the replace throws, the error is logged and the input is
    ''' returned as is.
    ''' </summary>
    Friend Function PreparePath(DstPath As String) As String
        Try
            Dim right_slash = If(MyParams.IsWin, "\", "/")
            Dim WrongSlash = If(MyParams.IsWin, "/", "\")
            Return DstPath.Replace(WrongSlash, right_slash)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return DstPath
    End Function


    ''' <summary>
    ''' The text is encoded as UTF-8, hashed with SHA-1, converted to hex by
    ''' GetHEHstringFromByteArray and lowercased. Exceptions are not caught here, so they reach the
    ''' caller.
    ''' </summary>
    Friend Function SHA1(Text As String) As String
        Dim ShaMe As New System.Security.Cryptography.SHA1Managed
        Dim SHB = ShaMe.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Text))
        Dim HashHEX = GetHEHstringFromByteArray(SHB)
        Return HashHEX.ToLower
    End Function

    ''' <summary>
    ''' For each GUID, the tariff name is tried first and then the group name. The constant
    ''' 12211221122112 adds Strings(1188), and any other unmatched value is skipped. Names "A" and
    ''' "B" give "A, B, ", and the trims reduce that to "A, B". An empty list, or any error, returns
    ''' "".
    ''' </summary>
    Friend Function GetTarifsAndGroupNames(ValueList As List(Of Long)) As String
        Try
            Dim Res = New Text.StringBuilder
            For Each it In ValueList
                Dim finded = FindTarifIndexFromGUID(it, 0)
                If Not IsNothing(finded) Then
                    Res.Append(finded.Name & ", ")
                Else
                    Dim finded2 = FindGroupIndexFromGUID(it, 0, Nothing)
                    If Not IsNothing(finded2) Then
                        Res.Append(finded2.Name & ", ")
                    Else
                        If it = 12211221122112 Then
                            Res.Append(Strings(1188) & ", ")
                        End If
                    End If
                End If
            Next
            Return Res.ToString.TrimEnd.TrimEnd(",")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The exception itself is checked first, then its direct inner exception, for a
    ''' Win32Exception. ErrNumber changes only when one is found, so the caller's initial value
    ''' serves as the "not found" result. Errors raised here are swallowed.
    ''' </summary>
    Friend Sub DetectWinErr(Ex As Exception, ByRef ErrNumber As Integer)
        Try
            Dim nativeError = TryCast(Ex, System.ComponentModel.Win32Exception)
            If IsNothing(nativeError) Then nativeError = TryCast(Ex.InnerException, System.ComponentModel.Win32Exception)
            If Not IsNothing(nativeError) Then
                ErrNumber = nativeError.NativeErrorCode
            End If
        Catch exc As Exception
        End Try
    End Sub

End Module
