' Event handlers for the AddUsr form. They move the caret between input fields with the arrow
' keys, check IP, MAC, date and speed text as it is typed, and open dialogs for dates, month and
' day limits, groups and time intervals. The IP, MAC and MAC-reading handlers take the current
' TarifsBOX and GroupsBOX text and the first entry of SelectedUsers to pick which
' MyParams.ConnectParams entry a value is checked against. The limit handlers keep their state in
' the Tag of ML, DL and their fields between openings. ChangedSpeed, ManualIPChanged and
' MakeFixedMac are only set in this file, and CreatingMany turns off the name and IP checks.
Namespace ZentaLia
Partial Friend Class AddUsr
    Inherits Form

    ' Кнопка отмена
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' DialogResult is set before Close so that the caller of ShowDialog receives Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ' Диалог начала сесси
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The same CelendarForm serves both the start and end date buttons, so its title is set
        ' again each time before it is shown.
        CelendarForm.Text = Strings(83)

        ' The calendar starts on the typed date when the text parses as a date, and on today
        ' otherwise. The text is converted to a Date implicitly by SetDate.
        If IsDate(DataText1.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText1.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If

        If CelendarForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DataText1.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
            ' The end date becomes the start plus one calendar month, and AddMonths clamps the
            ' day: a start of 31 January gives 28 February, or 29 February in a leap year.
            DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start.AddMonths(1)
            ' Selecting all before focusing lets the user overwrite the computed end date at once.
            DataText2.SelectAll()
            DataText2.Select()
        End If

    End Sub

    ''' <summary>
    ''' Picks the end date only. Unlike the start button, it leaves the start date unchanged.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        CelendarForm.Text = Strings(84)

        If IsDate(DataText2.Text) Then
            CelendarForm.MonthCalendar1.SetDate(DataText2.Text)
        Else
            CelendarForm.MonthCalendar1.SetDate(Today)
        End If

        If CelendarForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DataText2.Text = CelendarForm.MonthCalendar1.SelectionRange.Start
        End If

    End Sub

    ' Скорость Исходящяя
    Private Sub RxText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RxText.KeyDown
        ' Every key except Enter and Escape marks the speed as changed, arrow keys included, so
        ' moving through the field also sets ChangedSpeed.
        If e.KeyCode <> Keys.Enter And e.KeyCode <> Keys.Escape Then ChangedSpeed = True
        ' Down and Up follow the chain DataText2, RxText, TxText, BurstProz, and the caret goes to
        ' the end of the target text.
        If e.KeyCode = Keys.Down Then
            TxText.Focus()
            TxText.SelectionStart = TxText.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            DataText2.Focus()
            DataText2.SelectionStart = DataText2.Text.Length
        End If
    End Sub

    Private Sub RxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RxText.KeyPress
        ' KeyPress filters single characters, while the TextChanged handler below checks the whole
        ' value, which also covers pasted text.
        CheckMyInt(sender, e)
    End Sub

    Private Sub RxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RxText.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    ' Скорость входящяя
    Private Sub TxText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxText.KeyDown
        If e.KeyCode <> Keys.Enter And e.KeyCode <> Keys.Escape Then ChangedSpeed = True
        If e.KeyCode = Keys.Down Then
            BurstProz.Focus()
            BurstProz.SelectionStart = BurstProz.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            RxText.Focus()
            RxText.SelectionStart = RxText.Text.Length
        End If
    End Sub

    Private Sub TxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxText.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    ' Имя
    Private Sub NameText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NameText.KeyDown
        If e.KeyCode = Keys.Down Then
            LoginText.Focus()
            LoginText.SelectionStart = LoginText.Text.Length
        End If
    End Sub

    Private Sub NameText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        ' The client name check is skipped while CreatingMany is set.
        If Not (Me.CreatingMany) Then CheckClient(sender, -1)
    End Sub

    ' Изменение лимитов. Диалог лимитов
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            ' ML.Tag holds the dialog state: 0 or Nothing means the last opening was cancelled or
            ' never confirmed, and 1 means it was confirmed with OK. A Tag of 1 skips all
            ' reloading, so the dialog reopens with the confirmed values.
            If IsNothing(ML.Tag) Then ML.Tag = 0
            If ML.Tag = 0 Then
                ' An empty MonthLimText means the fields were never filled, so they are loaded
                ' from stored data.
                If ML.MonthLimText.Text = "" Then
                    ' The user is looked up by the name typed in NameText, not by the selected
                    ' user.
                    Dim FindedUsr = FindIndexCore.FindUSRindex(NameText.Text, False, -1, False)

                    Dim Strs As String() = New String(6) {}
                    If IsNothing(FindedUsr) Then
                        ' With no matching user, the fields get fixed default values, with
                        ' ResetTrafficoOn1st and BlockOnZero unchecked.
                        Strs = {"0", "0", "0", "0", "0", "0", "1", "False", False}
                    Else
                        ' When MyParams.LimitsByGroup is on and FindUSRIndexFromTarif finds an
                        ' entry for the tariff in TarifsBOX, that entry's limits are used.
                        ' Otherwise the user's own MonthTrafLimits are used.
                        If MyParams.LimitsByGroup Then
                            Dim FindedUsr_Tariff = FindIndexCore.FindUSRIndexFromTarif(TarifsBOX.Text)
                            If Not (IsNothing(FindedUsr_Tariff)) Then
                                Strs = {FindedUsr_Tariff.MonthTrafLimits.MaxMonthTraffic, FindedUsr_Tariff.MonthTrafLimits.StepRx, FindedUsr_Tariff.MonthTrafLimits.StepTx, FindedUsr_Tariff.MonthTrafLimits.StepPriority, FindedUsr_Tariff.MonthTrafLimits.MinStepedRx, FindedUsr_Tariff.MonthTrafLimits.MinStepedTx, FindedUsr_Tariff.MonthTrafLimits.MinStepedPriority, FindedUsr_Tariff.MonthTrafLimits.ResetTrafficOn1stDayInMonth, FindedUsr_Tariff.MonthTrafLimits.BlockOnZero}
                                ' The jump skips the line that would overwrite the tariff values
                                ' with the user's own values.
                                GoTo SHOW
                            End If
                        End If
                        Strs = {FindedUsr.MonthTrafLimits.MaxMonthTraffic, FindedUsr.MonthTrafLimits.StepRx, FindedUsr.MonthTrafLimits.StepTx, FindedUsr.MonthTrafLimits.StepPriority, FindedUsr.MonthTrafLimits.MinStepedRx, FindedUsr.MonthTrafLimits.MinStepedTx, FindedUsr.MonthTrafLimits.MinStepedPriority, FindedUsr.MonthTrafLimits.ResetTrafficOn1stDayInMonth, FindedUsr.MonthTrafLimits.BlockOnZero}
                    End If
SHOW:
                    ' Each value is written to both Text and Tag, and the Tag copy is the baseline
                    ' restored after a later Cancel.
                    ML.MonthLimText.Text = Strs(0)
                    ML.MonthLimText.Tag = Strs(0)

                    ML.RxText.Text = Strs(1)
                    ML.RxText.Tag = Strs(1)

                    ML.TxText.Text = Strs(2)
                    ML.TxText.Tag = Strs(2)

                    ML.PriorityText.Text = Strs(3)
                    ML.PriorityText.Tag = Strs(3)

                    ML.MinRx.Text = Strs(4)
                    ML.MinRx.Tag = Strs(4)

                    ML.MinTx.Text = Strs(5)
                    ML.MinTx.Tag = Strs(5)

                    ML.MinPriority.Text = Strs(6)
                    ML.MinPriority.Tag = Strs(6)

                    ML.ResetTrafficoOn1st.Checked = Strs(7)
                    ML.ResetTrafficoOn1st.Tag = Strs(7)

                    ML.BlockOnZero.Checked = Strs(8)
                    ML.BlockOnZero.Tag = Strs(8)

                Else
                    ' This branch runs when the last opening was cancelled. Edits made during the
                    ' cancelled opening are thrown away by copying the Tags back, and those Tags
                    ' hold the last loaded or confirmed values.
                    ML.MonthLimText.Text = ML.MonthLimText.Tag
                    ML.RxText.Text = ML.RxText.Tag
                    ML.TxText.Text = ML.TxText.Tag
                    ML.PriorityText.Text = ML.PriorityText.Tag
                    ML.MinRx.Text = ML.MinRx.Tag
                    ML.MinTx.Text = ML.MinTx.Tag
                    ML.MinPriority.Text = ML.MinPriority.Tag
                    ML.ResetTrafficoOn1st.Checked = ML.ResetTrafficoOn1st.Tag
                    ML.BlockOnZero.Checked = ML.BlockOnZero.Tag
                End If
            End If
            ' MonthLimText gets the focus so that it is the active field when the dialog opens.
            ML.MonthLimText.Select()
            ' On OK the Text values become the new Tag baseline and ML.Tag is set to 1. On any
            ' other result ML.Tag is set to 0, so the next opening restores the baseline.
            If ML.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ML.MonthLimText.Tag = ML.MonthLimText.Text
                ML.RxText.Tag = ML.RxText.Text
                ML.TxText.Tag = ML.TxText.Text
                ML.PriorityText.Tag = ML.PriorityText.Text
                ML.MinRx.Tag = ML.MinRx.Text
                ML.MinTx.Tag = ML.MinTx.Text
                ML.MinPriority.Tag = ML.MinPriority.Text
                ML.ResetTrafficoOn1st.Tag = ML.ResetTrafficoOn1st.Checked
                ML.BlockOnZero.Tag = ML.BlockOnZero.Checked
                ML.Tag = 1
            Else
                ML.Tag = 0
            End If
        Catch ex As Exception
            ' Any exception while loading or showing the limits is passed to ErrorToLog and is not
            ' rethrown.
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ' Сброс временных данных
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer switches itself off first, so UsrLbl is hidden once per start of the timer.
        Timer1.Enabled = False
        UsrLbl.Visible = False
    End Sub

    ' Генерация Мак
    Private Sub ref_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadMac.Click
        ' With Resume Next, a failing GetMac leaves NewMac empty, which leads to the warning below
        ' instead of an exception.
        On Error Resume Next
        Dim NewMac = ""
        If IpText.ForeColor = Good_Data_Color And IpText.Text.Length > 6 Then
            ' The wait cursor and DoEvents let the form repaint before the possibly slow GetMac
            ' call.
            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            Dim FindedIndex As Integer = -1
            ' When users are selected, the object passed to GetMac starts from Clone of the first
            ' one. Otherwise it starts from a new User.
            If (Me.SelectedUsers.Count > 0) Then
                FindedIndex = UsersArray.IndexOf(SelectedUsers(0))
            End If

            Dim MyNewUsr As User
            If FindedIndex > -1 Then
                MyNewUsr = UsersArray.Item(FindedIndex).Clone
            Else
                MyNewUsr = New User
            End If

            With MyNewUsr.Autorize
                ' The object gets a fresh 12-character ShortGUID from GetRandomString.
                .ShortGUID = GetRandomString(12, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            End With

            ' The tariff and group from the combo boxes are applied only when they are found, so
            ' an unknown name keeps the value already in the object.
            Dim NewTarif = FindIndexCore.FindTarifIndex(TarifsBOX.Text, False, Nothing)
            If Not (IsNothing(NewTarif)) Then
                MyNewUsr.Billing.Tarif = NewTarif
            End If

            Dim NewGroup = FindIndexCore.FindGroupIndex(GroupsBOX.Text)
            If Not (IsNothing(NewGroup)) Then
                MyNewUsr.Billing.Group = NewGroup
            End If

            NewMac = GetMac(IpText.Text, MyNewUsr, True, Nothing)

            Me.Cursor = Cursors.Default
            Application.DoEvents()

            ' Any result of 6 characters or fewer counts as a failure: the MAC field is cleared
            ' and a warning is shown.
            If NewMac.Length > 6 Then
                MacText.Text = NewMac
            Else
                MacText.Text = ""
                MsgBox(Strings(14), MsgBoxStyle.Exclamation)
            End If
        Else
            ' When the IP is not yet valid, no lookup is done, and the focus returns to the IP
            ' field.
            MsgBox(Strings(10), MsgBoxStyle.Exclamation)
            IpText.Select()
        End If
    End Sub

    Private Sub PriorText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckInt(sender, False, -32000, 32000)
    End Sub

    Private Sub GroupsManagerStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsManagerStart.Click
        On Error Resume Next
        ' The tariff text and the tariff count are saved because FillTarifs rebuilds TarifsBOX
        ' after the group dialog closes.
        Dim BeferTarif = TarifsBOX.Text
        Dim LastCount = MyParams.Tarifs.Count

        MyGroupForm.UsrsList.Clear()
        ' A user is passed to the group form only when exactly one is selected. With several
        ' selected, the list stays empty.
        If Me.SelectedUsers.Count = 1 Then MyGroupForm.UsrsList.Add(Me.SelectedUsers.Item(0))

        MyGroupForm.TabControl1.SelectTab(1)
        MyGroupForm.SelectAfeterShow = TarifsBOX.Text
        ' The handler is called directly because SelectTab raises no SelectedIndexChanged when tab
        ' 1 is already the current tab.
        MyGroupForm.TabControl1_SelectedIndexChanged(Me, Nothing)

        MyGroupForm.ShowDialog()

        FillTarifs(TarifsBOX)
        ' The previous tariff text is put back after the refill.
        TarifsBOX.Text = BeferTarif

        ' When there were no tariffs and none was chosen, but the group dialog created some, the
        ' first new tariff is chosen.
        If LastCount = 0 And BeferTarif.Length = 0 And MyParams.Tarifs.Count > 0 Then
            TarifsBOX.Text = MyParams.Tarifs(0).Name
        End If

    End Sub

    ' IP
    Private Sub IpText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IpText.KeyDown
        ' ManualIPChanged is set for every key. MakeFixedMac is set only for keys other than Down
        ' and Up.
        ManualIPChanged = True
        If e.KeyCode = Keys.Down Then
            MacText.Focus()
            MacText.SelectionStart = MacText.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            PassText.Focus()
            PassText.SelectionStart = PassText.Text.Length
        Else
            MakeFixedMac = True
        End If
    End Sub

    Private Sub IpText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IpText.KeyPress
        CheckMyIP(sender, e)
    End Sub

    Private Sub IpText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IpText.TextChanged
        ' Bulk creation and calls whose sender is not a TextBox skip the check entirely.
        If Me.CreatingMany Then Exit Sub
        If Not (TypeOf sender Is TextBox) Then Exit Sub
        ' The colour is reset to good first, so an empty field always ends up good.
        IpText.ForeColor = Good_Data_Color
        If IpText.Text.Length = 0 Then Exit Sub
        If Not (IpText.Text.Length <= 5 OrElse AddintionalIP.IndexOf(IpText.Text.Trim) = -1) Then
            IpText.ForeColor = Bad_Data_Color
            Exit Sub
        End If

        Dim FindedTarif = FindIndexCore.FindTarifIndex(TarifsBOX.Text, True, Nothing)
        ' An archived tariff turns off further IP checking.
        If Not (IsNothing(FindedTarif)) AndAlso FindedTarif.Archive Then
            IpText.ForeColor = Good_Data_Color
            Exit Sub
        End If

        Dim FindedGroup = FindIndexCore.FindGroupIndex(GroupsBOX.Text)

        Dim FindedIndex As Integer = -1
        ' FindedIndex is the position of the first selected user in UsersArray, or -1. It is
        ' passed to CheckIP together with the connection index.
        If (Me.SelectedUsers.Count > 0) Then
            FindedIndex = UsersArray.IndexOf(SelectedUsers(0))
        End If

        If Not (IsNothing(FindedTarif)) Or Not (IsNothing(FindedGroup)) Then
            Dim FindedTikIndex = -1
            If Not (IsNothing(FindedGroup)) Then
                Dim Checked As Integer = 0
                ' Each GUID in the group's LinkedTiks that resolves to a connection index is
                ' checked in turn, and the first result coloured bad ends the handler.
                For Each LinkedTik In FindedGroup.LinkedTiks
                    FindedTikIndex = FindIndexCore.FindTikIndexFromGUID(LinkedTik)
                    If FindedTikIndex > -1 Then
                        Checked += 1
                        ' The fifth argument is True when DialIn_ has index 0 selected or nothing
                        ' selected (-1).
                        CheckIP(sender, False, FindedTikIndex, FindedIndex, (DialIn_.SelectedIndex < 1), -1)
                        If IpText.ForeColor.ToArgb = Core.Bad_Data_Color.ToArgb Then
                            Exit Sub
                        End If

                    End If
                Next
                ' When at least one group link resolved, the group checks are final and the tariff
                ' links are not checked.
                If Checked <> 0 Then
                    Exit Sub
                End If
            End If

            If Not (IsNothing(FindedTarif)) AndAlso Not (IpText.Text.Length = 0) Then
                ' Otherwise every ConnectParams entry whose LinkedTarifs contains the tariff GUID
                ' is checked, again stopping at the first bad result.
                For i = 0 To MyParams.ConnectParams.Count - 1
                    If MyParams.ConnectParams.Item(i).LinkedTarifs.IndexOf(FindedTarif.GUID) > -1 Then
                        FindedTikIndex = i
                        CheckIP(sender, False, FindedTikIndex, FindedIndex, (DialIn_.SelectedIndex < 1), -1)
                        If IpText.ForeColor.ToArgb = Core.Bad_Data_Color.ToArgb Then
                            Exit Sub
                        End If
                    End If
                Next
            End If
        Else
            ' With neither a tariff nor a group, CheckIP runs once with -1 as the connection
            ' index.
            If IpText.Text.Length > 0 Then CheckIP(sender, False, -1, FindedIndex, (DialIn_.SelectedIndex < 1), -1)
            Exit Sub
        End If

    End Sub

    ' MAC адрес
    ' Включение и выключение кноки обновления ИП \ ТЕХ
    Private Sub MacText_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MacText.EnabledChanged
        ' The MAC reading button is enabled or disabled together with the MAC field.
        ReadMac.Enabled = MacText.Enabled
    End Sub

    Private Sub MacText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MacText.KeyDown
        If e.KeyCode = Keys.Down Then
            DataText1.Focus()
            DataText1.SelectionStart = DataText1.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            IpText.Focus()
            IpText.SelectionStart = IpText.Text.Length
        End If
    End Sub

    Private Sub MacText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MacText.KeyPress
        CheckMyMAC(sender, e)
    End Sub

    Private Sub MacText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MacText.TextChanged
        ' The connection index first comes from the tariff's LinkedToTik.
        Dim FindedTarif = FindIndexCore.FindTarifIndex(TarifsBOX.Text, False, Nothing)
        Dim FindedTikIndex = -1
        If Not (IsNothing(FindedTarif)) Then
            FindedTikIndex = FindIndexCore.FindTikIndex(FindedTarif.LinkedToTik, 0, True)
        End If

        Dim FindedGroup = FindIndexCore.FindGroupIndex(GroupsBOX.Text)
        If Not (IsNothing(FindedGroup)) Then
            Dim TRR As Integer = -1
            ' A found group overrides the tariff link. The scan runs from the end, so the highest
            ' linked index wins: if the group links entries 1 and 3, index 3 is used.
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                TRR = FindedGroup.LinkedTiks.IndexOf(MyParams.ConnectParams.Item(i).GUID)
                If TRR > -1 Then
                    FindedTikIndex = i
                    Exit For
                End If
            Next
        End If

        Dim FindedIndex As Integer = -1
        If (Me.SelectedUsers.Count > 0) Then
            FindedIndex = UsersArray.IndexOf(SelectedUsers(0))
        End If

        ' With no tariff or group match, -1 is passed as the connection index.
        CheckMAC(sender, FindedIndex, FindedTikIndex, False)
    End Sub

    ' Даты
    ' Дата начала сессии
    Private Sub DataText1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataText1.KeyDown
        ' Down moves to DataText2, and Up does nothing in the first field of the date pair.
        If e.KeyCode = Keys.Down Then
            DataText2.Focus()
            DataText2.SelectionStart = DataText2.Text.Length
        End If
    End Sub

    Private Sub DataText1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataText1.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub DataText1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataText1.MouseDown
    End Sub

    Private Sub DataText1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataText1.TextChanged
        CheckDate(sender)
    End Sub
    ' Дата конца сессии
    Private Sub DataText2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataText2.KeyDown
        ' Down leads to the speed fields and Up goes back to the start date.
        If e.KeyCode = Keys.Down Then
            RxText.Focus()
            RxText.SelectionStart = RxText.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            DataText1.Focus()
            DataText1.SelectionStart = DataText1.Text.Length
        End If
    End Sub

    Private Sub DataText2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataText2.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub DataText2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataText2.TextChanged
        CheckDate(sender)
    End Sub

    Friend Sub PersButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersButton.Click

    End Sub

    ''' <summary>
    ''' Works like the month limits handler but uses DL and DayTrafLimits, with eight values and no
    ''' monthly reset flag. DL.Tag has the same meaning: 0 means not confirmed and 1 means
    ''' confirmed.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Try
            If IsNothing(DL.Tag) Then DL.Tag = 0
            If DL.Tag = 0 Then
                If DL.DayLimText.Text = "" Then
                    Dim FindedUsr = FindIndexCore.FindUSRindex(NameText.Text, False, -1, False)

                    Dim Strs As String() = New String(6) {}
                    If IsNothing(FindedUsr) Then
                        ' Defaults used when no user matches NameText. Index 7 turns BlockOnZero
                        ' off.
                        Strs = {"0", "0", "0", "0", "0", "0", "1", False}
                    Else
                        If MyParams.LimitsByGroup Then
                            Dim FindedUsr_Tariff = FindIndexCore.FindUSRIndexFromTarif(TarifsBOX.Text)
                            If Not (IsNothing(FindedUsr_Tariff)) Then
                                Strs = {FindedUsr_Tariff.DayTrafLimits.MaxDayTraffic, FindedUsr_Tariff.DayTrafLimits.StepRx, FindedUsr_Tariff.DayTrafLimits.StepTx, FindedUsr_Tariff.DayTrafLimits.StepPriority, FindedUsr_Tariff.DayTrafLimits.MinStepedRx, FindedUsr_Tariff.DayTrafLimits.MinStepedTx, FindedUsr_Tariff.DayTrafLimits.MinStepedPriority, FindedUsr_Tariff.DayTrafLimits.BlockOnZero}
                                ' Skips the user's own day limits when an entry was found for the
                                ' tariff.
                                GoTo SHOW
                            End If
                        End If
                        Strs = {FindedUsr.DayTrafLimits.MaxDayTraffic, FindedUsr.DayTrafLimits.StepRx, FindedUsr.DayTrafLimits.StepTx, FindedUsr.DayTrafLimits.StepPriority, FindedUsr.DayTrafLimits.MinStepedRx, FindedUsr.DayTrafLimits.MinStepedTx, FindedUsr.DayTrafLimits.MinStepedPriority, FindedUsr.DayTrafLimits.BlockOnZero}

                    End If
SHOW:

                    DL.DayLimText.Text = Strs(0)
                    DL.DayLimText.Tag = Strs(0)

                    DL.RxText.Text = Strs(1)
                    DL.RxText.Tag = Strs(1)

                    DL.TxText.Text = Strs(2)
                    DL.TxText.Tag = Strs(2)

                    DL.PriorityText.Text = Strs(3)
                    DL.PriorityText.Tag = Strs(3)

                    DL.MinRx.Text = Strs(4)
                    DL.MinRx.Tag = Strs(4)

                    DL.MinTx.Text = Strs(5)
                    DL.MinTx.Tag = Strs(5)

                    DL.MinPriority.Text = Strs(6)
                    DL.MinPriority.Tag = Strs(6)

                    ' The Boolean value is converted when it is put into the String array, and
                    ' converted back when it is assigned to Checked.
                    DL.BlockOnZero.Checked = Strs(7)
                    DL.BlockOnZero.Tag = Strs(7)
                Else
                    ' Restores the last loaded or confirmed baseline, discarding the edits from
                    ' the cancelled opening.
                    DL.DayLimText.Text = DL.DayLimText.Tag
                    DL.RxText.Text = DL.RxText.Tag
                    DL.TxText.Text = DL.TxText.Tag
                    DL.PriorityText.Text = DL.PriorityText.Tag
                    DL.MinRx.Text = DL.MinRx.Tag
                    DL.MinTx.Text = DL.MinTx.Tag
                    DL.MinPriority.Text = DL.MinPriority.Tag
                    DL.BlockOnZero.Checked = DL.BlockOnZero.Tag
                End If
            End If

            DL.DayLimText.Select()
            ' OK makes the current values the baseline and sets DL.Tag to 1. Cancel sets DL.Tag to
            ' 0.
            If DL.ShowDialog() = Windows.Forms.DialogResult.OK Then
                DL.DayLimText.Tag = DL.DayLimText.Text
                DL.RxText.Tag = DL.RxText.Text
                DL.TxText.Tag = DL.TxText.Text
                DL.PriorityText.Tag = DL.PriorityText.Text
                DL.MinRx.Tag = DL.MinRx.Text
                DL.MinTx.Tag = DL.MinTx.Text
                DL.MinPriority.Tag = DL.MinPriority.Text
                DL.BlockOnZero.Tag = DL.BlockOnZero.Checked
                DL.Tag = 1
            Else
                DL.Tag = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        ' Adding and editing intervals is done by FillSaveCore on TimeList. The False argument is
        ' the same in both calls.
        FillSaveCore.AddTimeSpan(TimeList, False)
    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        FillSaveCore.EditTimeSpan(TimeList, False)
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.CheckedChanged
        ' The layout is updated first. The single RxText and TxText values are then disabled while
        ' TimeCheck is checked.
        ProcessButtons()
        RxText.Enabled = Not TimeCheck.Checked
        TxText.Enabled = Not TimeCheck.Checked
    End Sub

    ''' <summary>
    ''' Shows or hides TimeGroup and PersonalGroup to match their check boxes, moves TimeCheck and
    ''' TimeGroup, and sets the form height.
    ''' </summary>
    Public Sub ProcessButtons()
        On Error Resume Next
        TimeGroup.Visible = TimeCheck.Checked
        PersonalGroup.Visible = PersonalCheck.Checked
        ' Worked heights: 384 with neither box checked, 496 with only TimeCheck, 719 with only
        ' PersonalCheck, and 831 with both.
        Dim SetHeight = 384
        If TimeCheck.Checked Then SetHeight += 112

        If PersonalCheck.Checked Then
            SetHeight += 335
            ' With PersonalGroup shown, the time controls go to fixed positions. Otherwise they
            ' sit 40 pixels below the personal controls.
            TimeCheck.Top = 623
            TimeGroup.Top = 624
        Else
            TimeCheck.Top = PersonalCheck.Top + 40
            TimeGroup.Top = PersonalGroup.Top + 40
        End If
        Me.Height = SetHeight

    End Sub

    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        ' Items are removed from the last to the first so that removing one does not shift the
        ' indexes of the selected items still to be removed.
        For i = TimeList.SelectedItems.Count - 1 To 0 Step -1
            TimeList.SelectedItems(i).Remove()
        Next
    End Sub

End Class
End Namespace
