''' <summary>
''' Fills combo boxes with money accounts, tariffs and groups from MyParams, and keeps a ListView of
''' hourly time spans entered through the TimeAndSpeed dialog. The dialog holds a 2×24 Boolean
''' TimeArray: row 0 holds the hours the user picked, and row 1 holds hours already used by other
''' items, which CheckUsedTime rebuilds from the list item texts. After the dialog closes with OK,
''' AddTimeSpan and EditTimeSpan turn each run of consecutive picked hours into one "HH:00  --
''' HH:00" item. If no run is found, they reopen the same dialog. Exceptions are passed to
''' ErrorToLog instead of propagating.
''' </summary>
Module FillSaveCore

    ''' <summary>
    ''' Lists account names in alphabetical order after a leading blank entry. It sets the box text
    ''' to the name of the account whose GUID equals MoneyAccountGUID, or to an empty string when
    ''' none match.
    ''' </summary>
    Friend Sub FillMoneyAccoonts(MoneyAccountsBOX As ComboBox, MoneyAccountGUID As Long)

        Try
            MoneyAccountsBOX.BeginUpdate()
            MoneyAccountsBOX.Items.Clear()
            MoneyAccountsBOX.Items.Add("")

            ' SortedArray_1 will map each sorted position to an index in MyParams.MoneyAccounts.
            ' With zero accounts both arrays are empty and only the blank entry is added.
            Dim SortedArray_1(MyParams.MoneyAccounts.Count - 1) As Integer
            Dim SortedArray(SortedArray_1.Length - 1) As SortArr

            Dim ST As String = ""
            Dim SN As String

            Dim i As Integer

            For i = 0 To SortedArray.Length - 1
                SortedArray(i) = New SortArr
                SortedArray(i).id = i
                SortedArray(i).val_str = Core.MyParams.MoneyAccounts.Item(i).Name
                ST = "STR"
            Next

            ' Example: names Cash, Bank and Card with ids 0, 1 and 2 sort to Bank, Card, Cash, so
            ' SortedArray_1 becomes {1, 2, 0}.
            Array.Sort(SortedArray, Function(a, b) String.Compare(a.val_str, b.val_str))

            For i = 0 To SortedArray_1.Length - 1
                SortedArray_1(i) = SortedArray(i).id
            Next

            SN = ""

            Dim MoneyAccount As Settings.MoneyAccountInfo

            ' Accounts are visited in sorted order. If two accounts share the GUID, the one later
            ' in that order sets SN.
            For i = 0 To MyParams.MoneyAccounts.Count - 1

                MoneyAccount = MyParams.MoneyAccounts.Item(SortedArray_1(i))

                If MoneyAccount.GUID = MoneyAccountGUID Then
                    SN = MoneyAccount.Name
                End If

                MoneyAccountsBOX.Items.Add(MoneyAccount.Name)

            Next

            MoneyAccountsBOX.Text = SN
            SetDropDownWidth(MoneyAccountsBOX)
            MoneyAccountsBOX.EndUpdate()

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the box with a blank entry plus the tariffs the cashier found by MyGUID may use. If
    ''' no cashier is found, only the blank entry remains.
    ''' </summary>
    Friend Sub FillTarifs(GroupsBOX As ComboBox, UsrTariffGUID As Long)

        Try
            GroupsBOX.Items.Clear()
            GroupsBOX.Items.Add("")

            Dim curCashier As Settings.CashierInfo = FindCashierIndexFromGUID(MyGUID)

            If Not IsNothing(curCashier) Then
                If Not IsNothing(MyParams.Tarifs) Then
                    For Each group As Settings.TarifInfo In MyParams.Tarifs
                        ' A tariff is listed if its GUID is linked to the cashier directly or
                        ' through groups, or if it is the user's current tariff, so an existing
                        ' assignment stays visible. The check for 12211221122112 does not depend
                        ' on the tariff, so when that value is present in LinkedTarifsFromGroups
                        ' every tariff is listed.
                        If curCashier.LinkedObjects.IndexOf(group.GUID) > -1 Or curCashier.LinkedTarifsFromGroups.IndexOf(group.GUID) > -1 Or curCashier.LinkedTarifsFromGroups.IndexOf(12211221122112) > -1 Or UsrTariffGUID = group.GUID Then
                            GroupsBOX.Items.Add(group.Name)
                        End If
                    Next
                End If
            End If

            SetDropDownWidth(GroupsBOX)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same listing rule as FillTarifs, but to MyParams.Groups with the user's current
    ''' group.
    ''' </summary>
    Friend Sub FillGroups(GroupsBOX As ComboBox, UsrGroupGUID As Long)

        Try

            GroupsBOX.Items.Clear()
            GroupsBOX.Items.Add("")

            Dim curCashier As Settings.CashierInfo = FindCashierIndexFromGUID(MyGUID)

            If Not IsNothing(curCashier) Then

                For Each group As Settings.GroupInfo In MyParams.Groups
                    If curCashier.LinkedObjects.IndexOf(group.GUID) > -1 Or curCashier.LinkedTarifsFromGroups.IndexOf(group.GUID) > -1 Or curCashier.LinkedTarifsFromGroups.IndexOf(12211221122112) > -1 Or UsrGroupGUID = group.GUID Then
                        GroupsBOX.Items.Add(group.Name)
                    End If
                Next
            End If

            SetDropDownWidth(GroupsBOX)

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Scans row 0 of TimeArray and adds one ListView item per run of picked hours to the day group
    ''' chosen in ComboBox1. Returns True if at least one item was added. Example: hours 8 to 11
    ''' picked gives "08:00  --  12:00", because the end is the first hour not picked.
    ''' </summary>
    Friend Function AddTimeSpanITM(TAS As TimeAndSpeed, TimeList As ListView, HideAccess As Boolean, HidePriority As Boolean, A As Boolean) As Boolean

        Try

            Dim TimeToStart As Integer = -1
            Dim SHours As String = ""
            Dim FHours As String = ""
            Dim RETURNED As Boolean = False
            Dim CorrectTime As Boolean = False

            ' TimeToStart is -1 outside a run and 0 inside one. SHours is fixed at the run's first
            ' hour and zero-padded to two digits, which CheckUsedTime's fixed-position parsing
            ' relies on.
            For y As Integer = 0 To 23
                If TimeToStart = -1 And TAS.TimeArray(0, y) = True Then
                    TimeToStart = 0
                    SHours = y
                    If y < 10 Then
                        SHours = "0" & SHours
                    End If
                End If

                If TimeToStart = 0 And TAS.TimeArray(0, y) = False Then
                    TimeToStart = -1
                    FHours = y
                    If y < 10 Then
                        FHours = "0" & FHours
                    End If

M0:
                    Dim li0 As New ListViewItem(SHours & ":00  --  " & FHours & ":00")
                    If TAS.ComboBox1.SelectedIndex = -1 Then
                        TAS.ComboBox1.SelectedIndex = 0
                    End If
                    ' The group index equals the ComboBox1 index, so TimeList.Groups must be in
                    ' the same order as the ComboBox1 day entries. When nothing is selected, index
                    ' 0 is forced.
                    li0.Group = TimeList.Groups(TAS.ComboBox1.SelectedIndex)
                    If HideAccess = False Then
                        ' The colour encodes access: light green means allowed and light red means
                        ' denied. EditTimeSpan reads the value back by comparing with the exact
                        ' green, so the two colours must stay in step.
                        If TAS.AccessYes.Checked = True Then
                            li0.BackColor = Color.FromArgb(192, 255, 192)
                        Else
                            li0.BackColor = Color.FromArgb(255, 192, 192)
                        End If
                    End If
                    ' Subitems are Rx, Tx, then the K value or priority only when priority is
                    ' shown, then the note. EditTimeSpan reads them back by these positions.
                    Dim li0s1 As New ListViewItem.ListViewSubItem(li0, TAS.RxText.Text)
                    li0.SubItems.Add(li0s1)
                    li0s1 = New ListViewItem.ListViewSubItem(li0, TAS.TxText.Text)
                    li0.SubItems.Add(li0s1)
                    If HidePriority = False Then
                        li0s1 = New ListViewItem.ListViewSubItem(li0, If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text))
                        li0.SubItems.Add(li0s1)
                    End If
                    li0s1 = New ListViewItem.ListViewSubItem(li0, TAS.PrimText.Text)
                    li0.SubItems.Add(li0s1)
                    TimeList.Items.Add(li0)
                    CorrectTime = True

                ElseIf y = 23 And TimeToStart = 0 And TAS.TimeArray(0, y) = True Then
                    FHours = 24
                    GoTo M0
                End If
            Next

            RETURNED = CorrectTime

            Return RETURNED

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        ' This line is reached only after an exception has been logged.
        Return False

    End Function

    ''' <summary>
    ''' Opens a new TimeAndSpeed dialog in cost mode when A is True, or in speed mode otherwise,
    ''' with the priority and access parts hidden as requested. OK adds items, Cancel leaves the
    ''' list untouched, and the dialog is disposed in every case.
    ''' </summary>
    Friend Sub AddTimeSpan(TimeList As ListView, Optional A As Boolean = False, Optional HidePriority As Boolean = False, Optional HideAccess As Boolean = False)

        Dim TAS As New TimeAndSpeed
        ' Row 0 receives the hours the user picks and row 1 the hours already occupied. Every cell
        ' starts as False.
        TAS.TimeArray = New Boolean(1, 23) {}
        TAS.TimeList = TimeList
        Try
            TAS.PriorityBOX.SelectedIndex = 0

            If A = True Then
                TAS.Label10.Text = Strings(221)

                TAS.Label8.Text = Strings(1019)
                TAS.Label7.Text = Strings(1020)

                TAS.Kbox.Visible = True
                TAS.PrimText.TabStop = False
                ' Putting Kbox just before PrimText in the tab order lets the cost field be
                ' reached with Tab, while PrimText is skipped.
                TAS.Kbox.TabIndex = TAS.PrimText.TabIndex - 1

                TAS.CurrencuLBL1.Text = MyParams.CurrencyName
                TAS.CurrencuLBL2.Text = MyParams.CurrencyName

                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True

            Else
                TAS.CurrencuLBL1.Text = Strings(541)
                TAS.CurrencuLBL2.Text = Strings(541)

                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True

            End If

            If HidePriority = True Then
                TAS.Label10.Visible = False
                TAS.Kbox.Visible = False
                TAS.Ktext.Visible = False
                TAS.PriorityBOX.Visible = False

            End If

            If HideAccess = True Then
                TAS.AccessPanel.Visible = False
            End If

LBL_TAS:

            If TAS.ShowDialog() = DialogResult.OK Then

                TimeList.BeginUpdate()

                Dim RETURNED As Boolean = False

                If TAS.ComboBox1.SelectedIndex = 7 Then 'ЕЖЕДНЕВНО
                    ' For the every-day entry, the same hours are added to each of the seven day
                    ' groups 0 to 6 by switching SelectedIndex before each call.
                    For g As Integer = 0 To 6
                        TAS.ComboBox1.SelectedIndex = g
                        ' Or, not OrElse, is used so AddTimeSpanITM runs for every day even after
                        ' one succeeds. A single success is enough to skip the warning.
                        RETURNED = RETURNED Or AddTimeSpanITM(TAS, TimeList, HideAccess, HidePriority, A)
                    Next
                Else
                    RETURNED = AddTimeSpanITM(TAS, TimeList, HideAccess, HidePriority, A)
                End If

                TimeList.EndUpdate()

                If RETURNED = False Then
                    GetYesOrNo(Strings(1193), "", MsgBoxStyle.Exclamation, 3)
                    ' Reshowing the same form keeps the user's input. The loop ends only on a
                    ' valid range or on Cancel.
                    GoTo LBL_TAS
                End If

            End If

            EnableDoubleBuffer(TimeList)

        Catch ex As Exception
            ErrorToLog(ex, , , True)
        Finally
            TAS.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Edits the first selected item. The last ComboBox1 entry is removed so an existing item can
    ''' be moved only to a single day. The first run of picked hours overwrites the selected item,
    ''' and each further run becomes a new item.
    ''' </summary>
    Friend Sub EditTimeSpan(TimeList As ListView, Optional A As Boolean = False, Optional HidePriority As Boolean = False, Optional HideAccess As Boolean = False)

        If TimeList.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim TAS As New TimeAndSpeed
        TAS.ComboBox1.Items.RemoveAt(TAS.ComboBox1.Items.Count - 1)
        TAS.TimeList = TimeList
        ' ExcludeInd marks the edited item, so its own hours are not counted as occupied.
        TAS.ExcludeInd = TimeList.SelectedIndices(0)
        Try
            TAS.RxText.Text = TimeList.SelectedItems(0).SubItems.Item(1).Text
            TAS.TxText.Text = TimeList.SelectedItems(0).SubItems.Item(2).Text
            ' The subitem positions match the layout AddTimeSpanITM writes. With priority shown,
            ' index 3 is the priority or K value and index 4 is the note. With priority hidden,
            ' index 3 is the note.
            If HidePriority = False Then
                TAS.PriorityBOX.Text = TimeList.SelectedItems(0).SubItems.Item(3).Text
                TAS.PrimText.Text = TimeList.SelectedItems(0).SubItems.Item(4).Text
            Else
                TAS.PrimText.Text = TimeList.SelectedItems(0).SubItems.Item(3).Text
            End If

            ' Any colour other than the exact green counts as denied, including a default
            ' background.
            TAS.AccessNo.Checked = TimeList.SelectedItems(0).BackColor <> Color.FromArgb(192, 255, 192)
            If HideAccess = True Then
                TAS.AccessPanel.Visible = False
            End If
            TAS.ComboBox1.SelectedIndex = TimeList.Groups.IndexOf(TimeList.SelectedItems(0).Group)
            If A = True Then
                TAS.Label10.Text = Strings(221)

                TAS.Label8.Text = Strings(1019)
                TAS.Label7.Text = Strings(1020)

                TAS.Ktext.Text = TimeList.SelectedItems(0).SubItems.Item(3).Text

                TAS.Kbox.Visible = True
                TAS.PrimText.TabStop = False
                TAS.Kbox.TabIndex = TAS.PrimText.TabIndex - 1

                TAS.CurrencuLBL1.Visible = True
                TAS.CurrencuLBL2.Visible = True

                TAS.CurrencuLBL1.Text = MyParams.CurrencyName
                TAS.CurrencuLBL2.Text = MyParams.CurrencyName

                TAS.Text = Strings(1021)

            End If
            If HidePriority = True Then
                TAS.Label10.Visible = False
                TAS.Kbox.Visible = False
                TAS.Ktext.Visible = False
                TAS.PriorityBOX.Visible = False
            End If

LBL_TAS:
            If TAS.ShowDialog() = DialogResult.OK Then
                Dim TimeToStart As Integer = -1
                Dim SHours As String = ""
                Dim FHours As String = ""
                ' CH stays 0 until the selected item has been rewritten, so only the first run
                ' updates it in place.
                Dim CH As Integer = 0
                Dim RETURNED As Boolean = False
                Dim CorrectTime As Boolean = False

                For y As Integer = 0 To 23
                    If TimeToStart = -1 And TAS.TimeArray(0, y) = True Then
                        TimeToStart = 0
                        SHours = y
                        If y < 10 Then
                            SHours = "0" & SHours
                        End If
                    End If

                    If TimeToStart = 0 And TAS.TimeArray(0, y) = False Then
                        TimeToStart = -1
                        FHours = y
                        If y < 10 Then
                            FHours = "0" & FHours
                        End If

M0:
                        ' Example: an item of 08-10 re-edited to hours 8-9 and 14-15 becomes
                        ' "08:00  --  10:00", and a new item "14:00  --  16:00" is added.
                        If CH = 0 Then
                            CH = CH + 1
                            If HideAccess = False Then
                                TimeList.SelectedItems.Item(0).BackColor = If(TAS.AccessYes.Checked, Color.FromArgb(192, 255, 192), Color.FromArgb(255, 192, 192))
                            End If
                            TimeList.SelectedItems.Item(0).SubItems.Item(0).Text = SHours & ":00  --  " & FHours & ":00"
                            TimeList.SelectedItems.Item(0).SubItems.Item(1).Text = TAS.RxText.Text
                            TimeList.SelectedItems.Item(0).SubItems.Item(2).Text = TAS.TxText.Text
                            If HidePriority = False Then
                                TimeList.SelectedItems.Item(0).SubItems.Item(3).Text = If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text)
                                TimeList.SelectedItems.Item(0).SubItems.Item(4).Text = TAS.PrimText.Text
                            Else
                                TimeList.SelectedItems.Item(0).SubItems.Item(3).Text = TAS.PrimText.Text
                            End If
                            If TAS.ComboBox1.SelectedIndex = -1 Then
                                TAS.ComboBox1.SelectedIndex = 0
                            End If
                            TimeList.SelectedItems.Item(0).Group = TimeList.Groups(TAS.ComboBox1.SelectedIndex)
                            CorrectTime = True
                        Else
                            Dim li0 As New ListViewItem(SHours & ":00  --  " & FHours & ":00")
                            li0.BackColor = If(TAS.AccessYes.Checked, Color.FromArgb(192, 255, 192), Color.FromArgb(255, 192, 192))
                            Dim li0s1 As New ListViewItem.ListViewSubItem(li0, TAS.RxText.Text)
                            li0.SubItems.Add(li0s1)
                            li0s1 = New ListViewItem.ListViewSubItem(li0, TAS.TxText.Text)
                            li0.SubItems.Add(li0s1)
                            If HidePriority = False Then
                                li0s1 = New ListViewItem.ListViewSubItem(li0, If(A, TAS.Ktext.Text, TAS.PriorityBOX.Text))
                                li0.SubItems.Add(li0s1)
                            End If
                            If TAS.ComboBox1.SelectedIndex = -1 Then
                                TAS.ComboBox1.SelectedIndex = 0
                            End If
                            li0.Group = TimeList.Groups(TAS.ComboBox1.SelectedIndex)
                            li0s1 = New ListViewItem.ListViewSubItem(li0, TAS.PrimText.Text)
                            li0.SubItems.Add(li0s1)
                            TimeList.Items.Add(li0)
                            CorrectTime = True
                        End If
                    ElseIf y = 23 And TimeToStart = 0 And TAS.TimeArray(0, y) = True Then
                        FHours = 24
                        GoTo M0
                    End If
                Next

                RETURNED = CorrectTime

                ' When no run was picked, the selected item is left unchanged and the dialog
                ' reopens with the user's input kept.
                If RETURNED = False Then
                    GetYesOrNo(Strings(1193), "", MsgBoxStyle.Exclamation, 3)
                    GoTo LBL_TAS
                End If
            End If
            EnableDoubleBuffer(TimeList)
        Catch ex As Exception
            ErrorToLog(ex, , , True)
        Finally
            TAS.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Clears row 1, then marks every hour covered by list items of the given day. The item at
    ''' ExcludeInd marks row 0 instead, which loads its hours as the current selection. Day -1
    ''' counts items of every group.
    ''' </summary>
    Friend Sub CheckUsedTime(TAS As TimeAndSpeed, TimeList As ListView, Day As Integer, Optional ExcludeInd As Integer = -1)

        Try

            If IsNothing(TAS.TimeArray) Then
                ' When the array already exists, only row 1 is cleared, so hours already picked in
                ' row 0 survive a recheck.
                TAS.TimeArray = New Boolean(1, 23) {}
            Else
                For y0 As Integer = 0 To 23
                    TAS.TimeArray(1, y0) = False
                Next
            End If

            For y As Integer = 0 To 23
                For i As Integer = 0 To TimeList.Items.Count - 1
                    If Day <> -1 Then
                        ' Items with no group or no group Tag count for every day. Otherwise the
                        ' Tag is compared with Day, so each group's Tag must hold its day number.
                        If Not IsNothing(TimeList.Items.Item(i).Group) Then
                            If Not IsNothing(TimeList.Items.Item(i).Group.Tag) Then
                                If TimeList.Items.Item(i).Group.Tag <> Day Then
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    If ExcludeInd = -1 Then
                        ' Start and end hours are read from fixed text positions 1-2 and 12-13 of
                        ' "HH:00  --  HH:00", and the end is exclusive. Example: "08:00  --
                        ' 12:00" marks hours 8 to 11, and an end of 24 covers hour 23. Text in any
                        ' other form makes CDbl throw, which leaves the array partly filled and
                        ' logs the error.
                        If y >= CDbl(Mid(TimeList.Items.Item(i).Text, 1, 2)) And y < CDbl(Mid(TimeList.Items.Item(i).Text, 12, 2)) Then
                            TAS.TimeArray(1, y) = True
                        End If
                    Else
                        If ExcludeInd = i Then
                            If y >= CDbl(Mid(TimeList.Items.Item(i).Text, 1, 2)) And y < CDbl(Mid(TimeList.Items.Item(i).Text, 12, 2)) Then
                                TAS.TimeArray(0, y) = True
                            End If
                        Else
                            If y >= CDbl(Mid(TimeList.Items.Item(i).Text, 1, 2)) And y < CDbl(Mid(TimeList.Items.Item(i).Text, 12, 2)) Then
                                TAS.TimeArray(1, y) = True
                            End If
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try

    End Sub

End Module
