' Menu handlers on the main form that act on the clients selected in UsersList. Most of them take
' a snapshot of the selected row indices and map each row's Tag to an index into UsersArray,
' skipping rows whose Tag is negative. The handler then opens a dialog or log window for those
' users, or builds a command from a keyword and ChrW(1)-separated arguments and adds it to
' SVC_Connector.CMD_Stack. Where a dialog edits a setting, the local User objects are updated in
' the same pass that builds the command. Handlers that need rights check them through
' CheckPermission before reading the selection, and exceptions are passed to ErrorToLog instead of
' leaving the click handler.
Imports System.Text
Imports System.Threading

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets a payment day of month for the selected clients. The dialog is seeded from the first
    ''' resolved client only, but the chosen value is written to every resolved client in the
    ''' selection.
    ''' </summary>
    Private Sub ПерсональныйДеньОплатыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПерсональныйДеньОплатыToolStripMenuItem.Click
        Try
            If Not CheckPermission(CashierPermission.PersonalPayments) Then Return

            If UsersList.SelectedIndices.Count > 0 Then
                Dim SelectedIndices() As Integer
                ' The selected indices are copied into an array under a lock on the collection, so
                ' the loops below work from a fixed snapshot instead of the live selection.
                SyncLock UsersList.SelectedIndices
                    ReDim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1)
                    UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
                End SyncLock
                Dim LVI As ListViewItem = UsersList.Items(SelectedIndices(0))
                Dim USRS As New List(Of User)
                For cntr As Integer = 0 To SelectedIndices.Length - 1
                    LVI = UsersList.Items(SelectedIndices(cntr))
                    ' Rows whose Tag is -1 carry no client and are left out. If none remain, the
                    ' handler returns before any dialog opens.
                    If LVI.Tag > -1 Then USRS.Add(UsersArray(LVI.Tag))
                Next
                If USRS.Count = 0 Then Return
                Dim USR As User = USRS(0)
                Dim PersonalFeeDayOfMonthF As New PersonalFeeDayOfMonthForm
                PersonalFeeDayOfMonthF.Text &= " - " & USR.Autorize.Client
                ' A stored day of zero or below means the tariff's day applies. Such a value, or
                ' one above 31, is shown as 1, and AsInTariff is ticked only for values of zero or
                ' below. Example: a stored -1 shows day 1 with AsInTariff ticked, while 40 shows 1
                ' with the box clear.
                PersonalFeeDayOfMonthF.PersonalFeeDayOfMonth.Text = If(USR.Billing.PersonalFeeDayOfMonth <= 0 Or USR.Billing.PersonalFeeDayOfMonth > 31, 1, USR.Billing.PersonalFeeDayOfMonth)
                PersonalFeeDayOfMonthF.AsInTariff.Checked = USR.Billing.PersonalFeeDayOfMonth <= 0

                If PersonalFeeDayOfMonthF.ShowDialog = DialogResult.OK Then

                    ' Non-numeric text or a day outside 1..31 drops the change without a message.
                    ' The range check runs before AsInTariff replaces the day with -1, so even a
                    ' tariff choice needs a valid number in the box.
                    If IsNumeric(PersonalFeeDayOfMonthF.PersonalFeeDayOfMonth.Text) Then
                        Dim PersonalFeeDayOfMonth As Integer = CInt(PersonalFeeDayOfMonthF.PersonalFeeDayOfMonth.Text)
                        If PersonalFeeDayOfMonth >= 1 And PersonalFeeDayOfMonth <= 31 Then
                            If PersonalFeeDayOfMonthF.AsInTariff.Checked Then PersonalFeeDayOfMonth = -1

                            Dim CMD As New StringBuilder
                            ' The command holds the keyword, the day (or -1), then one ShortGUID
                            ' per client, all split by ChrW(1). Example: day 5 for two clients
                            ' gives the keyword, 5, guidA, guidB.
                            CMD.Append("SET_PERSONAL_FEE_DAY" & ChrW(1) & PersonalFeeDayOfMonth)
                            For Each USR2 In USRS
                                CMD.Append(ChrW(1) & USR2.Autorize.ShortGUID)
                                USR2.Billing.PersonalFeeDayOfMonth = PersonalFeeDayOfMonth
                            Next
                            SVC_Connector.CMD_Stack.Add(CMD.ToString)
                        End If
                    End If
                End If
                ' A form opened with ShowDialog is not disposed when it closes, so it is released
                ' here after both the OK and the cancel path.
                PersonalFeeDayOfMonthF.Dispose()
                PersonalFeeDayOfMonthF = Nothing


            End If


        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the speed measurement log, bound to the selected clients or, with nothing selected, to
    ''' all clients. Any one of the three view or edit permissions is enough.
    ''' </summary>
    Private Sub ЛогоЗамеровСкоростиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЛогоЗамеровСкоростиToolStripMenuItem.Click
        Try
            If Not CheckPermission(CashierPermission.EditClient) And Not CheckPermission(CashierPermission.ShowPersonalInfo) And Not CheckPermission(CashierPermission.ViewClientInfo) Then Return
            Dim SpeedMeasuresF As New SpeedLog
            SpeedMeasuresF.AllClients.Checked = UsersList.SelectedIndices.Count = 0

            ' With no selection this array is empty (bounds 0 To -1), so the loop below adds
            ' nothing and AllClients stays ticked.
            Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            SyncLock UsersList
                Dim LVI As ListViewItem
                For Each index As Integer In SelectedIndices
                    Dim ID As Integer = -1
                    LVI = UsersList.Items(index)
                    ID = LVI.Tag
                    If ID > -1 Then SpeedMeasuresF.LinkedUsers.Add(UsersArray(ID))
                Next
            End SyncLock
            ' The log is shown modelessly, so it stays open while work continues on the main form.
            SpeedMeasuresF.Show()

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles denial of web access for the selected clients. This handler needs both
    ''' Administration and EditClient, not just one of them.
    ''' </summary>
    Private Sub ToolStripMenuItem63_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem63.Click
        Try
            If Not CheckPermission(CashierPermission.Administration) Or Not CheckPermission(CashierPermission.EditClient) Then Return

            If UsersList.SelectedIndices.Count = 0 Then Return

            If GetYesOrNo(Strings(1153), "", MsgBoxStyle.OkCancel) Then

                Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
                UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
                Dim USRS As New List(Of User)
                For cntr As Integer = 0 To SelectedIndices.Length - 1
                    Dim LVI As ListViewItem = UsersList.Items(SelectedIndices(cntr))
                    ' Tag is checked against both ends of UsersArray, so a stale row cannot index
                    ' past the array.
                    If LVI.Tag > -1 And LVI.Tag < UsersArray.Count Then
                        USRS.Add(UsersArray(LVI.Tag))
                    End If
                Next

                ' The menu item's check mark decides the new state, not each client's own flag.
                ' The mark is flipped and the result is applied to all selected clients. Example:
                ' with the mark clear and two clients selected, one already denied, both end up
                ' denied and the mark becomes set.
                ToolStripMenuItem63.Checked = Not ToolStripMenuItem63.Checked

                Dim CMD As New StringBuilder

                For Each USR In USRS
                    AddArgsToString(CMD, USR.Autorize.ShortGUID)
                    USR.Billing.DenyWEBaccess = ToolStripMenuItem63.Checked
                Next
                ' The new checked state is sent as a number, followed by the ShortGUIDs. TrimEnd
                ' drops any ChrW(1) left at the end of the collected list.
                SVC_Connector.CMD_Stack.Add("SET_USER_BLOCK_WEB" & ChrW(1) & Int(ToolStripMenuItem63.Checked) & ChrW(1) & CMD.ToString.TrimEnd(ChrW(1)))
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItem64_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the action hub at the mouse pointer and pulls it back inside the primary screen's
    ''' working area when it would run past the right or bottom edge. Example: working area height
    ''' 1040, form height 300 and pointer at y 900 give Top 740.
    ''' </summary>
    Private Sub ActionHUB_Click(sender As Object, e As EventArgs) Handles ActionHUB.Click
        Try
            Dim ActionHubF As New ActionHubForm
            ActionHubF.Location = Windows.Forms.Cursor.Position
            If ActionHubF.Top + ActionHubF.Height > Screen.PrimaryScreen.WorkingArea.Height Then ActionHubF.Top = Screen.PrimaryScreen.WorkingArea.Height - ActionHubF.Height
            If ActionHubF.Left + ActionHubF.Width > Screen.PrimaryScreen.WorkingArea.Width Then ActionHubF.Left = Screen.PrimaryScreen.WorkingArea.Width - ActionHubF.Width

            ActionHubF.Show()


        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    Private Sub ToolStripMenuItem65_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem65.Click
        Try

            If Not CheckPermission(CashierPermission.PromisePayment) Then Return
            ' Nothing is queued unless the confirmation is accepted.
            If Not GetYesOrNo(Strings(1645), "", MsgBoxStyle.OkCancel) Then Return

            Dim SelectedIndices() As Integer
            SyncLock UsersList.SelectedIndices
                ReDim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1)
                UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            End SyncLock

            ' Tags are collected first. Negatives are then removed walking backward, so RemoveAt
            ' does not shift entries still to be checked.
            Dim QueueTo_FA As New List(Of Integer)

            For indx As Integer = 0 To SelectedIndices.Length - 1
                Dim listId = SelectedIndices(indx)
                Dim LVI As ListViewItem = UsersList.Items(listId)
                QueueTo_FA.Add(LVI.Tag)
            Next

            For indx As Integer = QueueTo_FA.Count - 1 To 0 Step -1
                If QueueTo_FA(indx) < 0 Then QueueTo_FA.RemoveAt(indx)
            Next

            ' When exactly one row is selected and it carries no client, the loop walks upward to
            ' the nearest row above that has one. Example: row 5 has Tag -1 and row 4 has Tag 7.
            ' The first pass reloads row 5 and sets index to 4; the second loads row 4 and stops,
            ' so client 7 is used. Reaching row 0 ends the walk.
            If SelectedIndices.Length = 1 And QueueTo_FA.Count = 0 Then
                Dim index As Integer = UsersList.SelectedIndices.Item(0)
                Dim LVI As ListViewItem = UsersList.Items(index)
                While LVI.Tag = -1 And index > -1
                    LVI = UsersList.Items(index)
                    index -= 1
                End While

                If LVI.Tag > -1 Then QueueTo_FA.Add(LVI.Tag)
            End If


            ' ShortGUIDs are joined with "|" inside a single ChrW(1) argument. If no client
            ' resolves, the command is still queued with an empty list.
            Dim uids As New StringBuilder
            For indx As Integer = 0 To QueueTo_FA.Count - 1

                uids.Append(UsersArray(QueueTo_FA(indx)).Autorize.ShortGUID & "|")

            Next
            SVC_Connector.CMD_Stack.Add("START_FRIENDLY_ACCESS" & ChrW(1) & uids.ToString.TrimEnd("|"c))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops friendly access. There is no upward walk for a client-less row, and only clients whose
    ''' IsFriendlyAccess flag is set go into the list.
    ''' </summary>
    Private Sub ToolStripMenuItem66_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem66.Click
        Try

            If Not CheckPermission(CashierPermission.PromisePayment) Then Return
            If Not GetYesOrNo(Strings(1646), "", MsgBoxStyle.OkCancel) Then Return

            Dim SelectedIndices() As Integer
            SyncLock UsersList.SelectedIndices
                ReDim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1)
                UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            End SyncLock

            Dim QueueTo_FA As New List(Of Integer)

            For indx As Integer = 0 To SelectedIndices.Length - 1
                Dim listId = SelectedIndices(indx)
                Dim LVI As ListViewItem = UsersList.Items(listId)
                QueueTo_FA.Add(LVI.Tag)
            Next

            For indx As Integer = QueueTo_FA.Count - 1 To 0 Step -1
                If QueueTo_FA(indx) < 0 Then QueueTo_FA.RemoveAt(indx)
            Next

            Dim uids As New StringBuilder
            For indx As Integer = 0 To QueueTo_FA.Count - 1
                Dim usr_ind As Integer = QueueTo_FA(indx)
                If usr_ind >= 0 Then
                    Dim USR As User = UsersArray(usr_ind)

                    If USR.Billing.IsFriendlyAccess Then
                        uids.Append(UsersArray(QueueTo_FA(indx)).Autorize.ShortGUID & "|")
                    End If
                End If

            Next

            ' As with the start command, an empty list still queues the command.
            SVC_Connector.CMD_Stack.Add("STOP_FRIENDLY_ACCESS" & ChrW(1) & uids.ToString.TrimEnd("|"c))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Requests MAC renewal for the selected clients. It uses the same Tag filtering and single-row
    ''' upward walk as the friendly access start.
    ''' </summary>
    Private Sub ToolStripMenuItem67_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem67.Click
        Try
            If Not CheckPermission(CashierPermission.EditClient) Then Return
            If UsersList.SelectedIndices.Count = 0 Then Return
            If Not GetYesOrNo(Strings(1762), "", MsgBoxStyle.OkCancel) Then Return

            Dim SelectedIndices() As Integer
            ReDim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1)
            UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            Dim QueueToRenew As New List(Of Integer)
            For indx As Integer = 0 To SelectedIndices.Length - 1
                Dim listId = SelectedIndices(indx)
                Dim LVI As ListViewItem = UsersList.Items(listId)
                QueueToRenew.Add(LVI.Tag)
            Next
            For indx As Integer = QueueToRenew.Count - 1 To 0 Step -1
                If QueueToRenew(indx) < 0 Then QueueToRenew.RemoveAt(indx)
            Next
            If SelectedIndices.Length = 1 And QueueToRenew.Count = 0 Then
                Dim index As Integer = UsersList.SelectedIndices.Item(0)
                Dim LVI As ListViewItem = UsersList.Items(index)
                While LVI.Tag = -1 And index > -1
                    LVI = UsersList.Items(index)
                    index -= 1
                End While
                If LVI.Tag > -1 Then QueueToRenew.Add(LVI.Tag)
            End If
            Dim idInBase = New StringBuilder()
            For Each id In QueueToRenew
                AddArgsToString(idInBase, UsersArray(id).Autorize.ShortGUID)
            Next
            ' The command is queued only when at least one ShortGUID was collected, so a selection
            ' without clients sends nothing.
            If idInBase.Length > 0 Then SVC_Connector.CMD_Stack.Add("RENEW_MAC" & ChrW(1) & idInBase.ToString().TrimEnd(ChrW(1)))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    Private Sub DoubleMikroTikAlert_Click(sender As Object, e As EventArgs) Handles DoubleMikroTikAlert.Click
        Try
            ' The tooltip text is read before MyParams.DoubledMikroTiks is reset to {-1, -1}, and
            ' that saved text is what the message box shows.
            Dim msg = DoubleMikroTikAlert.ToolTipText
            MyParams.DoubledMikroTiks = New Long() {-1, -1}
            GetYesOrNo(msg, "", MsgBoxStyle.Exclamation)
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Edits the SweetTV user ID of the first selected client only. Either EditClient or
    ''' Administration allows it.
    ''' </summary>
    Private Sub ToolStripMenuItem68_Click(sender As Object, e As EventArgs) Handles SetSweetID.Click
        Try
            If Not CheckPermission(CashierPermission.EditClient) And Not CheckPermission(CashierPermission.Administration) Then Return
            If UsersList.SelectedIndices.Count > 0 Then
                Dim index As Integer = UsersList.SelectedIndices.Item(0)
                Dim LVI As ListViewItem = UsersList.Items(index)
                If LVI.Tag > -1 And LVI.Tag < UsersArray.Count Then
                    Dim USR As User = UsersArray(LVI.Tag)

                    Dim AddTrinityUser As New AddTrinityUser
                    AddTrinityUser.TV_Type = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
                    ' An ID of -1 means none is stored and shows as an empty box. Tag keeps the
                    ' starting value next to the editable Text.
                    AddTrinityUser.TV_User_ID.Tag = If(USR.Billing.Sweet_UserID <> -1, USR.Billing.Sweet_UserID, "")
                    AddTrinityUser.TV_User_ID.Text = If(USR.Billing.Sweet_UserID <> -1, USR.Billing.Sweet_UserID, "")

                    AddTrinityUser.DstUsr = USR
                    If AddTrinityUser.ShowDialog = DialogResult.OK Then
                        ' The text is converted implicitly into Sweet_UserID before the command
                        ' reads it back, so the queued value is the one now stored on the client.
                        USR.Billing.Sweet_UserID = AddTrinityUser.TV_User_ID.Text
                        Dim CMD As New StringBuilder

                        AddArgsToString(CMD, USR.Autorize.ShortGUID, USR.Billing.Sweet_UserID)

                        SVC_Connector.CMD_Stack.Add("SET_SWEET_TV_USER_PARAMS" & ChrW(1) & CMD.ToString.TrimEnd(ChrW(1)))
                    End If
                End If

            End If

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the SweetTV handler, but for the IPTVPORTAL ID, login and password. All three
    ''' are seeded from, and written back to, the first selected client.
    ''' </summary>
    Private Sub ToolStripMenuItem68_Click_1(sender As Object, e As EventArgs) Handles ToolStripMenuItem68.Click
        Try
            If Not CheckPermission(CashierPermission.EditClient) And Not CheckPermission(CashierPermission.Administration) Then Return
            If UsersList.SelectedIndices.Count > 0 Then
                Dim index As Integer = UsersList.SelectedIndices.Item(0)
                Dim LVI As ListViewItem = UsersList.Items(index)
                If LVI.Tag > -1 And LVI.Tag < UsersArray.Count Then
                    Dim USR As User = UsersArray(LVI.Tag)

                    Dim AddTrinityUser As New Add_IPTVPORTAL_User
                    AddTrinityUser.TV_User_ID.Tag = If(USR.Billing.IPTVPORTAL_UserID <> -1, USR.Billing.IPTVPORTAL_UserID, "")
                    AddTrinityUser.TV_User_ID.Text = If(USR.Billing.IPTVPORTAL_UserID <> -1, USR.Billing.IPTVPORTAL_UserID, "")
                    AddTrinityUser.TV_User_Login.Text = USR.Billing.IPTVPORTAL_UserLogin
                    AddTrinityUser.TV_User_Pass.Text = USR.Billing.IPTVPORTAL_UserPassword
                    AddTrinityUser.DstUsr = USR
                    If AddTrinityUser.ShowDialog = DialogResult.OK Then
                        USR.Billing.IPTVPORTAL_UserID = AddTrinityUser.TV_User_ID.Text
                        USR.Billing.IPTVPORTAL_UserLogin = AddTrinityUser.TV_User_Login.Text
                        USR.Billing.IPTVPORTAL_UserPassword = AddTrinityUser.TV_User_Pass.Text
                        Dim CMD As New StringBuilder

                        ' Arguments go in the order ShortGUID, ID, login, password. This string is
                        ' appended without trimming its end.
                        AddArgsToString(CMD, USR.Autorize.ShortGUID, USR.Billing.IPTVPORTAL_UserID, USR.Billing.IPTVPORTAL_UserLogin, USR.Billing.IPTVPORTAL_UserPassword)

                        SVC_Connector.CMD_Stack.Add("SET_IPTVPORTAL_TV_USER_PARAMS" & ChrW(1) & CMD.ToString)
                    End If
                End If

            End If

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try


    End Sub

    Private Sub ToolStripMenuItem69_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem69.Click
        Try
            ' Opens the caller ID log for the selected clients or, with none selected, for all
            ' clients. It uses the same permission rule and row filtering as the speed log.
            If Not CheckPermission(CashierPermission.EditClient) And Not CheckPermission(CashierPermission.ShowPersonalInfo) And Not CheckPermission(CashierPermission.ViewClientInfo) Then Return
            Dim CallerIDlog As New CallerIDlog
            CallerIDlog.AllClients.Checked = UsersList.SelectedIndices.Count = 0
            Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            SyncLock UsersList
                Dim LVI As ListViewItem
                For Each index As Integer In SelectedIndices
                    Dim ID As Integer = -1
                    LVI = UsersList.Items(index)
                    ID = LVI.Tag
                    If ID > -1 Then CallerIDlog.LinkedUsers.Add(UsersArray(ID))
                Next
            End SyncLock
            CallerIDlog.Show()

        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the offer acceptance state for the selected clients. It uses the same Tag filtering and
    ''' single-row upward walk as the friendly access start.
    ''' </summary>
    Private Sub ОфертаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОфертаToolStripMenuItem.Click
        Try
            If Not CheckPermission(CashierPermission.EnableDisableClient) Then Return
            If UsersList.SelectedIndices.Count = 0 Then Return

            Dim OfertaUsrF As New OfertaUsr

            Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)

            Dim QueueTo_FA As New List(Of Integer)
            For indx As Integer = 0 To SelectedIndices.Length - 1
                Dim listId = SelectedIndices(indx)
                Dim LVI As ListViewItem = UsersList.Items(listId)
                QueueTo_FA.Add(LVI.Tag)
            Next
            For indx As Integer = QueueTo_FA.Count - 1 To 0 Step -1
                If QueueTo_FA(indx) < 0 Then QueueTo_FA.RemoveAt(indx)
            Next
            If SelectedIndices.Length = 1 And QueueTo_FA.Count = 0 Then
                Dim index As Integer = UsersList.SelectedIndices.Item(0)
                Dim LVI As ListViewItem = UsersList.Items(index)
                While LVI.Tag = -1 And index > -1
                    LVI = UsersList.Items(index)
                    index -= 1
                End While
                If LVI.Tag > -1 Then QueueTo_FA.Add(LVI.Tag)
            End If

            Dim TitleSB As New StringBuilder
            For indx As Integer = 0 To QueueTo_FA.Count - 1
                ' The window title lists the names of all resolved clients, separated by commas.
                TitleSB.Append(UsersArray(QueueTo_FA(indx)).Autorize.Client & ",")
            Next
            OfertaUsrF.Text &= " - " & TitleSB.ToString.TrimEnd(","c)
            ' With one client, the Selector is made visible and centred under the button for the
            ' current state: Button1 if the offer is accepted, Button2 if not. Example: Button1 at
            ' Left 10, Width 100 and a Selector 20 wide give 10 + (100 - 20) \ 2 = 50. With
            ' several clients, the Selector is not made visible here and both buttons sit at 21.
            If QueueTo_FA.Count = 1 Then
                OfertaUsrF.Selector.Visible = True
                OfertaUsrF.Button1.Top = 25
                OfertaUsrF.Button2.Top = 25
                OfertaUsrF.Selector.Left = If(UsersArray(QueueTo_FA(0)).Billing.OfertaAccepted, OfertaUsrF.Button1.Left + (OfertaUsrF.Button1.Width - OfertaUsrF.Selector.Width) \ 2, OfertaUsrF.Button2.Left + (OfertaUsrF.Button2.Width - OfertaUsrF.Selector.Width) \ 2)
            Else
                OfertaUsrF.Button1.Top = 21
                OfertaUsrF.Button2.Top = 21
            End If

            Dim CMD As New StringBuilder
            If OfertaUsrF.ShowDialog = DialogResult.OK Then
                ' The dialog's result comes first as a number, then one ShortGUID per client. Each
                ' client's OfertaAccepted is set to that same result.
                AddArgsToString(CMD, Int(OfertaUsrF.Result))

                For Each id In QueueTo_FA
                    AddArgsToString(CMD, UsersArray(id).Autorize.ShortGUID)
                    UsersArray(id).Billing.OfertaAccepted = OfertaUsrF.Result
                Next

                SVC_Connector.CMD_Stack.Add("SET_OFERTA_STATE" & ChrW(1) & CMD.ToString.TrimEnd(ChrW(1)))

            End If

            OfertaUsrF.Dispose()
            OfertaUsrF = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the money accounts window modelessly. No permission check or selection is involved.
    ''' </summary>
    Private Sub GroupsCashAcc_Click(sender As Object, e As EventArgs) Handles GroupsCashAcc.Click
        Try
            Dim GroupsForm As New MoneyAccountsFRM
            GroupsForm.Show()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both monthly report items. It gathers the selected clients into SMR.Usr
    ''' and runs ShowMoneyReport on its own thread.
    ''' </summary>
    Private Sub ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.Click, ПомесячныйОтчётОбАктивностиToolStripMenuItem.Click
        Try

            Dim SMR As New StartBG8
            SMR.FiltersSQL = ""
            ' AllClients is False and FiltersSQL is empty, so the report depends on the users
            ' added to Usr below. Rows with a negative Tag are skipped.
            SMR.AllClients = False
            Dim SelectedIndices(0 To UsersList.SelectedIndices.Count - 1) As Integer
            UsersList.SelectedIndices.CopyTo(SelectedIndices, 0)
            Dim NumsArr As New List(Of Integer)
            NumsArr.AddRange(SelectedIndices)
            For cntr As Integer = 0 To SelectedIndices.Length - 1
                If UsersList.Items(SelectedIndices(cntr)).Tag > -1 Then SMR.Usr.Add(UsersArray(UsersList.Items(SelectedIndices(cntr)).Tag))
            Next
            Dim Thr As New Thread(AddressOf SMR.ShowMoneyReport)
            ' The apartment state can only be set before Start. STA is the model that Windows
            ' Forms UI code expects on its thread.
            Thr.SetApartmentState(ApartmentState.STA)
            Thr.Start()
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

End Class
