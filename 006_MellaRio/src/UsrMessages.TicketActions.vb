' Event handlers for a form that lists tickets in MsgsList. They cover filtering, searching,
' dates, and actions on the selected rows: commenting, SMS, e-mail, agent messages, creating and
' deleting tickets. Most actions finish by calling ToolStripButton1_Click to reload the list.
' Search typing is debounced through FilterTime, which FilterTimer checks every 100 ms, with
' DateTime.MaxValue meaning "nothing pending". Database actions share SQLobj2 and reconnect it on
' demand before use.
Imports System.Text

#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form

    Private Sub ВсеКартыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВсеКартыToolStripMenuItem.Click
        ' Each of the three filter menu items stores its own FilterState value (0, 1 or 2), then
        ' reloads the list at once so the new filter takes effect.
        FilterState = 0
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub НеиспользованныеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НеиспользованныеToolStripMenuItem.Click
        FilterState = 1
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ИспользованныеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИспользованныеToolStripMenuItem.Click
        FilterState = 2
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripSplitButton1_ButtonClick(sender As Object, e As EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ' Clicking the main face of the split button opens the same drop-down as its arrow.
        ToolStripSplitButton1.ShowDropDown()
    End Sub

    Private Sub SearchBox_Click(sender As Object, e As EventArgs) Handles SearchBox.Click
    End Sub

    Private Sub SearchBox_GotFocus(sender As Object, e As EventArgs) Handles SearchBox.GotFocus
        On Error Resume Next
        ' Selecting all text is left to the next FilterTimer tick, so it runs after focus handling
        ' has finished rather than inside this event.
        NeedSelectFilter = True
        ' Strings(127) is the greyed placeholder that SearchBox_LostFocus puts in an empty box; it
        ' is cleared here so typing starts from empty text.
        If sender.text = Strings(127) Then
            sender.text = ""
            sender.forecolor = Color.Black
        End If
    End Sub


    Private Sub SearchBox_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchBox.KeyDown
        On Error Resume Next
        ' Down and Enter apply the filter at once and set FilterTime to MaxValue, cancelling the
        ' pending timed apply. Down also moves focus into the list. Any other key restarts the
        ' one-second wait.
        If e.KeyCode = Keys.Down Then
            FilterTime = DateTime.MaxValue
            AcceptFilter()
            MsgsList.Focus()
        ElseIf e.KeyCode = Keys.Enter Then
            FilterTime = DateTime.MaxValue
            AcceptFilter()
        Else
            FilterTime = Now()
        End If
    End Sub

    Private Sub FilterTimer_Tick(sender As Object, e As EventArgs) Handles FilterTimer.Tick
        On Error Resume Next
        ' With FilterTime at MaxValue the difference is negative, so nothing fires. After a key at
        ' time T, ticks every 100 ms apply the filter on the first tick past T+1000 ms, about 1.1
        ' s later.
        Dim q = Now() - FilterTime
        If q.TotalMilliseconds > 1000 Then
            FilterTime = DateTime.MaxValue
            AcceptFilter()
            SearchBox.Focus()
        End If
        If NeedSelectFilter Then
            NeedSelectFilter = False
            SearchBox.SelectAll()
        End If
    End Sub

    Private Sub КоментарийToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КоментарийToolStripMenuItem.Click
        ' Only the first selected row is edited; with no selection nothing happens.
        If MsgsList.SelectedIndices.Count = 0 Then Return
        Try
            Dim li As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(0))
            ' The shared connection is opened lazily; if reconnecting fails the user is warned and
            ' the action stops.
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    MsgBox(Core.Strings(770), vbExclamation + vbOKOnly)
                    Return
                End If
            End If

            ' The previous comment, kept in the Tag of column 7, is the default answer. An empty
            ' result, including Cancel, leaves the database unchanged.
            Dim cmnt As String = InputBox(Core.Strings(524), , li.SubItems(7).Tag)
            If cmnt.Length > 0 Then
                ' Backslashes are escaped before quotes, otherwise the backslash added in front of
                ' each quote would be doubled again. For example a'b\ becomes a\'b\\.
                SQLobj2.ExecuteSQL("UPDATE tickets SET ticketcomment = '" & cmnt.Replace("\", "\\").Replace("'", "\'") & "' WHERE id = " & li.Tag & ";")

                ' E-mail goes out only when ticket mailing is enabled and a sender account longer
                ' than three characters is set.
                If MyParams.TicketsToEmail AndAlso MyParams.MailInfo.SrvAcc.Length > 3 Then
                    Dim foundedUsr = FindUSRindexFromShortGUID(li.SubItems(2).Tag, 0, Nothing)
                    Dim FioMaster As String = ""
                    Dim MasterIndex As Integer = -1
                    MasterIndex = FindMasterIndex(li.SubItems(5).Text)
                    ' If the master named in column 5 is not found, FioMaster stays empty and the
                    ' mail shows a blank master.
                    If MasterIndex > -1 Then FioMaster = MyParams.TicketsMasters(MasterIndex).FIO

                    ' When the ticket's user is found by the short GUID in column 2's Tag, the
                    ' body starts with that user's contact details and the user is passed to Mail.
                    ' Otherwise only the ticket fields and comment are sent.
                    If Not IsNothing(foundedUsr) Then
                        Dim eml As Mail = New Mail(MyParams.MailInfo.SrvAcc, Strings(855) & " " & foundedUsr.Autorize.Client & vbCrLf &
                                             Strings(270) & " " & foundedUsr.PersonalInfo.MobileTel & vbCrLf &
                                             Strings(813) & " " & foundedUsr.PersonalInfo.Mail & vbCrLf &
                                             Strings(814) & " " & foundedUsr.PersonalInfo.ICQ & vbCrLf &
                                             Strings(815) & " " & foundedUsr.PersonalInfo.Address & vbCrLf & vbCrLf &
                                             Strings(856) & " " & li.SubItems(6).Text & vbCrLf &
                                             li.SubItems(7).Text & vbCrLf &
                                             Strings(857) & " " & FioMaster & vbCrLf &
                                             Strings(522) & ": " & li.SubItems(8).Text & vbCrLf &
                                             Strings(1104) & ": " & cmnt, foundedUsr)
                        eml.Subject = "MikroBILL. " & Strings(1090) & " " & li.SubItems(0).Text
                        eml.SendMail()
                    Else
                        Dim eml As Mail = New Mail(MyParams.MailInfo.SrvAcc, Strings(856) & " " & li.SubItems(6).Text & vbCrLf &
                                             Strings(857) & " " & FioMaster & vbCrLf & vbCrLf &
                                             li.SubItems(7).Text & vbCrLf & vbCrLf &
                                             Strings(522) & ": " & li.SubItems(8).Text & vbCrLf &
                                             Strings(1104) & ": " & cmnt, Nothing)
                        eml.Subject = "MikroBILL. " & Strings(1090) & " " & li.SubItems(0).Text
                        eml.SendMail()
                    End If
                End If

                ToolStripButton1_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ' Any failure in lookup, update or mailing is logged and shown, and the list is not
            ' reloaded.
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Friend Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        On Error Resume Next
        Dim newcardForm As New AddTicketFRM

        newcardForm.ClientsBOX.SelectedIndex = 0
        newcardForm.prichina.Text = ""
        Dim si As Integer
        Dim li As ListViewItem
        If MsgsList.SelectedIndices.Count > 0 Then
            si = MsgsList.SelectedIndices(0)
            li = MsgsList.Items(si)
            If Not IsNothing(li) Then
                While li.Tag = "-1"
                    li = MsgsList.Items(si)
                    If IsNothing(li) Or si < 0 Then Exit While
                    si = si - 1
                End While
            End If
        End If
        ' Runs the dialog's client-change handler directly, so fields that depend on the client
        ' are filled for the preselected first entry.
        newcardForm.ClientsBOX_SelectedIndexChanged(Me, Nothing)
        newcardForm.Theme.SelectedIndex = 0

        newcardForm.Master.Items.Clear()
        ' The leading empty entry lets the ticket be created without a master.
        newcardForm.Master.Items.Add("")
        For Each m In MyParams.TicketsMasters
            newcardForm.Master.Items.Add(m.FIO)
        Next

        ' With exactly one user in the filter, that user's client name is preselected.
        If UsersFilter.Count = 1 Then newcardForm.ClientsBOX.Text = FindUSRindexFromShortGUID(UsersFilter(0), 0, Nothing).Autorize.Client

        If newcardForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Double quotes are removed from the reason text, and the ticket is recorded with
            ' "Admin" as its creator.
            Dim ret As String = CreateTicket(newcardForm.ClientsBOX.Text, newcardForm.prichina.Text.Replace("""", ""), newcardForm.Theme.Text,
                          newcardForm.Master.Text, "Admin", newcardForm.Address.Text, False, 0, newcardForm.NewUsr, False)

            ToolStripButton1_Click(Me, Nothing)
        End If

        ' The dialog is disposed whether it was accepted or cancelled.
        newcardForm.Dispose()
        newcardForm = Nothing
    End Sub

    Private Sub НоваяКарточкаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НоваяКарточкаToolStripMenuItem.Click
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub ОтправитьSMSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОтправитьSMSToolStripMenuItem.Click
        Try
            Dim smsForm = New AddSMS
            smsForm.IWillSend = True
            smsForm.Text = Strings(979)

            ' Starting from now, this steps hour by hour, up to 24 times, until IsSMStime accepts
            ' the time. If no hour is accepted, dt ends 24 hours ahead.
            Dim dt As DateTime = Now()
            For si = 0 To 23
                If IsSMStime(dt) Then Exit For
                dt = dt.AddHours(1)
            Next

            ' When sending is not allowed right now, the found time is rounded down to the start
            ' of its hour. For example, 22:35 becoming 09:35 ends as 09:00. When it is allowed, dt
            ' stays at the current moment.
            If Not IsSMStime(Now) Then dt = dt.AddMinutes(-dt.Minute)

            smsForm.SetTime(dt)

            ' With nothing selected, the SMS form opens empty and centered so a client can be
            ' picked by hand.
            If MsgsList.SelectedIndices.Count = 0 Then
                smsForm.StartPosition = FormStartPosition.CenterScreen
                smsForm.ClientsBOX.Focus()
                smsForm.Show()
                Return
            End If

            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    MsgBox(Core.Strings(770), vbExclamation + vbOKOnly)
                    Return
                End If
            End If

            smsForm.Text &= "  - "

            Dim sl(MsgsList.SelectedIndices.Count - 1) As Integer
            MsgsList.SelectedIndices.CopyTo(sl, 0)
            Dim users As New StringBuilder

            For cc As Integer = 0 To sl.Length - 1
                Dim li As ListViewItem = MsgsList.Items(sl(cc))
                ' Rows highlighted in LightYellow are marked read in the database while they are
                ' processed.
                If li.BackColor = Color.LightYellow Then
                    SQLobj2.ExecuteSQL("UPDATE tickets SET ticketreaded = 1 WHERE id = " & li.Tag & ";")
                End If

                Dim usrfound As User = FindUSRindex(li.SubItems(2).Text, False, -1, False)
                ' Each user is added once, by short GUID, even if several selected tickets belong
                ' to them. Rows whose user cannot be found are skipped.
                If Not IsNothing(usrfound) AndAlso smsForm.UsersGuids.IndexOf(usrfound.Autorize.ShortGUID) < 0 Then
                    smsForm.UsersGuids.Add(usrfound.Autorize.ShortGUID)
                    users.Append(li.SubItems(2).Text & ", ")
                End If
            Next

            ' Several recipients switch the form to its multi-user panel. Otherwise the single
            ' name comes from the first selected row.
            If smsForm.UsersGuids.Count > 1 Then
                smsForm.ManyUsersPanel.Visible = True
                smsForm.ClientsBOX.Visible = False
            Else
                smsForm.UserName = MsgsList.Items(sl(0)).SubItems(2).Text
            End If

            ' Trimming the space and then the comma removes the trailing ", " left by the loop.
            smsForm.Text &= users.ToString.TrimEnd(" ").TrimEnd(",")
            smsForm.Show()
            smsForm.MessageTextBox.Focus()

        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Private Sub ОтправитьПисьмоToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОтправитьПисьмоToolStripMenuItem.Click
        Try
            If MsgsList.SelectedIndices.Count = 0 Then Return
            Dim Mails = ""

            Dim strUsers As String = ""
            ' Each selected row is marked read if highlighted. Its user's address is collected
            ' when longer than five characters, and its name is always added to the title.
            For cc As Integer = 0 To (MsgsList.SelectedIndices.Count - 1)
                Dim usrfound As User = FindUSRindex(MsgsList.Items(MsgsList.SelectedIndices(cc)).SubItems(2).Text, False, -1, False)
                Dim li As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(cc))
                If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                    SQLobj2 = GetNewSQLConnection(False, MyProgress)
                    If Not SQLobj2.isConnected Then
                        MsgBox(Core.Strings(770), vbExclamation + vbOKOnly)
                        Return
                    End If
                End If

                If li.BackColor = Color.LightYellow Then SQLobj2.ExecuteSQL("UPDATE tickets SET ticketreaded = 1 WHERE id = " & li.Tag & ";")

                If Not IsNothing(usrfound) AndAlso usrfound.PersonalInfo.Mail.Length > 5 Then
                    ' Addresses are joined with ";" and the trailing separator is kept.
                    Mails &= usrfound.PersonalInfo.Mail & ";"
                End If
                strUsers &= li.SubItems(2).Text & ", "
            Next
            strUsers = strUsers.TrimEnd(",", " ")

            Dim SendMailForm As New SendMail

            SendMailForm.Mails = Mails
            SendMailForm.Text = Strings(525) & " - " & strUsers
            SendMailForm.Show()


        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub UsrMessages_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' A pending refresh request is handled once, the next time the form is activated.
        If NeedToInformAboutTickets Then
            NeedToInformAboutTickets = False
            ToolStripButton1_Click(Me, Nothing)
        End If
        ' The whole form is disabled while Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub UsrMessages_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        On Error Resume Next
        MsgsList.Refresh()

    End Sub

    Private Sub UsrMessages_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next

        If MyParams.TicketSizeH > 10 And MyParams.TicketSizeW > 10 Then
            ' A saved size within 50 px of the working area in both directions is treated as
            ' maximized. For example, 1900x1030 on a 1920x1040 area maximizes the form; smaller
            ' sizes are restored exactly.
            If (Math.Abs(Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - MyParams.TicketSizeW) < 50) And (Math.Abs(Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - MyParams.TicketSizeH) < 50) Then
                Me.WindowState = FormWindowState.Maximized
            Else
                Me.Size = New Size(MyParams.TicketSizeW, MyParams.TicketSizeH)
            End If
        End If

        ' The 100 ms interval sets how finely FilterTimer_Tick measures the one-second search
        ' delay.
        FilterTimer.Interval = 100
        FilterTimer.Enabled = True

        ProcessColumns()

        InitializeColumns()

    End Sub

    Private Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click
        ВExcelToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub СообщениеВАгентToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СообщениеВАгентToolStripMenuItem.Click
        On Error Resume Next
        Dim msgForm As New MsgToAgent

        If MsgsList.SelectedIndices.Count > 0 Then
            ' UsersList and UsersList2 are filled in step, so the same index gives a user's client
            ' name and short GUID.
            For cc As Integer = 0 To (MsgsList.SelectedIndices.Count - 1)
                Dim usrfound As User = FindUSRindex(MsgsList.Items(MsgsList.SelectedIndices(cc)).SubItems(2).Text, False, -1, False)
                If Not IsNothing(usrfound) Then
                    msgForm.UsersList.Add(usrfound.Autorize.Client)
                    msgForm.UsersList2.Add(usrfound.Autorize.ShortGUID)
                End If
            Next
        End If

        msgForm.Text = Strings(526) & " - " & Join(msgForm.UsersList.ToArray, ",").TrimEnd(",")
        msgForm.Show()

    End Sub

    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem.Click
        MsgsList_DoubleClick(Me, Nothing)
    End Sub

    Private Sub ToolStripButton10_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click
        ' The calendar starts at the current Date1, or today if Date1 is not a date. The list is
        ' reloaded even when the dialog is cancelled.
        If IsDate(Date1.Text) Then Core.CelendarForm.MonthCalendar1.SetDate(CDate(Date1.Text)) Else Core.CelendarForm.MonthCalendar1.SetDate(Today)
        If Core.CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Date1.Text = Core.CelendarForm.MonthCalendar1.SelectionRange.Start

            If Date1.Text.Length = 0 Then Date1.Text = Core.CelendarForm.MonthCalendar1.SelectionRange.Start.AddMonths(1)

        End If
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton11_Click(sender As Object, e As EventArgs) Handles ToolStripButton11.Click
        ' Same pattern for the end date. The list reloads whether or not a date was chosen.
        If IsDate(Date2.Text) Then
            Core.CelendarForm.MonthCalendar1.SetDate(CDate(Date2.Text))
        Else
            Core.CelendarForm.MonthCalendar1.SetDate(Today)
        End If

        If Core.CelendarForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Date2.Text = Core.CelendarForm.MonthCalendar1.SelectionRange.Start
        End If

        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub UsrMessages_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next
        ' Default start is day one of the previous month. On day 15 it subtracts 14 days to reach
        ' day 1, then goes one month back.
        Date1.Text = Today.AddDays(-Today.Day + 1).AddMonths(-1)
        EnableDoubleBuffer(MsgsList)

        If ShowAllTickets Then
            ' Date1 becomes the first day of the fixed base year in the expression. Date2 first
            ' moves to day one of next month, then forward by 12 minus the current month, then one
            ' more year: day one of January, two years after the current year.
            Date1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1).AddYears(-(Today.Year - 2010))
            Date2.Text = Today.AddDays(-Today.Day + Date.DaysInMonth(Today.Year, Today.Month) + 1).AddMonths(-Today.Month + 12).AddYears(1)
        Else
            ' A saved default start date is used unless its year is 1970, which marks it as unset.
            ' Setting 2 applies to all clients or several users, setting 1 to a single user.
            If AllClients Or Usr.Count > 1 Then
                Date1.Text = If(MyParams.TicketsStatDefDataRange2_1.Year <> 1970, MyParams.TicketsStatDefDataRange2_1, Today.AddDays(-Today.Day + 1).AddMonths(-1))
            Else
                Date1.Text = If(MyParams.TicketsStatDefDataRange1_1.Year <> 1970, MyParams.TicketsStatDefDataRange1_1, Today.AddDays(-Today.Day + 1).AddMonths(-1))
            End If
        End If

        ToolStripButton1_Click(Me, Nothing)
        MsgsList.Focus()
        ' The user-filter button is highlighted only while a filter on specific users is active.
        ToolStripButton7.BackColor = If(UsersFilter.Count = 0 Or AllClients, Color.FromKnownColor(System.Drawing.KnownColor.Control), Color.LightYellow)
        UsrMessages_Resize(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs)
        РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub Masters_Click(sender As Object, e As EventArgs) Handles MastersBTN.Click
        ShowMasters()
    End Sub

    Private Sub SearchBox_LostFocus(sender As Object, e As EventArgs) Handles SearchBox.LostFocus
        On Error Resume Next
        ' Restores the greyed placeholder when the box is left empty, pairing with
        ' SearchBox_GotFocus.
        If sender.text = "" Then
            sender.text = Strings(127)
            sender.forecolor = Color.FromKnownColor(System.Drawing.KnownColor.ControlDarkDark)
        End If
    End Sub

    Private Sub УдалитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УдалитьToolStripMenuItem.Click
        Dim delForm As ProgressForm = Nothing
        Try
            If MsgBox(Strings(193), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                    SQLobj2 = GetNewSQLConnection(False, MyProgress)
                    If Not SQLobj2.isConnected Then
                        MsgBox(Core.Strings(770), vbExclamation + vbOKOnly)
                        Return
                    End If
                End If

                Dim sl(MsgsList.SelectedIndices.Count - 1) As Integer
                MsgsList.SelectedIndices.CopyTo(sl, 0)

                Dim sqllist As List(Of String) = New List(Of String)

                delForm = New ProgressForm
                ' NowClosing is reset here because the batch loop below stops as soon as it
                ' becomes True.
                NowClosing = False
                delForm.ShowMe(Strings(455), Me)
                delForm.ProgressBar1.Maximum = sl.Length - 1

                Cursor = Cursors.WaitCursor
                Application.DoEvents()

                For i = sl.Length - 1 To 0 Step -1
                    ' Row positions are mapped through TicketsLayoutList to entries of
                    ' TicketsList, whose element 0 is the ticket id. Statements are built in
                    ' reverse row order.
                    Dim Yarlik = TicketsList.Item(TicketsLayoutList(sl(i)))
                    sqllist.Add("DELETE FROM tickets WHERE id = " & Yarlik(0) & ";")
                Next

                If sqllist.Count > 0 Then
                    delForm.ProgressBar1.Maximum = sqllist.Count
                    Dim delquery = New StringBuilder
                    ' Each batch holds maxcount + 1 statements. For example, MAX_QUERY_SIZE 30
                    ' gives maxcount 10, so 25 deletes run as 11, 11 and 3.
                    Dim maxcount = MyParams.MAX_QUERY_SIZE \ 3
                    For c As Integer = 0 To sqllist.Count - 1
                        Dim ind As Long = 0
                        For cc As Integer = 0 To maxcount
                            ind = c + cc
                            If ind >= sqllist.Count Then
                                c = ind
                                Exit For
                            End If
                            delquery.Append(sqllist.Item(ind) & vbCrLf)
                        Next
                        SQLobj2.ExecuteSQL(delquery.ToString, True)
                        ' A status text longer than five characters stops further batches. The
                        ' text is then shown to the user after the loop.
                        If SQLobj2.SQL_Status.Length > 5 Then Exit For
                        delquery.Length = 0
                        c = ind
                        delForm.ProgressBar1.Value = c : Application.DoEvents()
                        If NowClosing Then Exit For
                    Next
                End If

                If SQLobj2.SQL_Status.Length > 5 Then MsgBox(SQLobj2.SQL_Status, vbExclamation + vbOKOnly)

                ToolStripButton1_Click(Me, Nothing)

                delForm.Close()
                delForm.Dispose()
                delForm = Nothing

                Cursor = Cursors.Default
            End If
        Catch ex As Exception
            ' On failure the progress window is closed and the cursor restored before logging.
            If Not IsNothing(delForm) Then delForm.Close() : delForm.Dispose()
            Cursor = Cursors.Default
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Private Sub SelectTimeInterval_ButtonClick(sender As Object, e As EventArgs) Handles SelectTimeInterval.ButtonClick
        ' Like the other split button, clicking its face opens the time-interval drop-down.
        SelectTimeInterval.ShowDropDown()
    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
