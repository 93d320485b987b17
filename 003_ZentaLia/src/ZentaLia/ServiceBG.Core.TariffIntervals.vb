' Handles cashier API commands that add, edit or remove hourly speed intervals of a tariff,
' replying WAITER on success or WAITER_BAD with a reason. The two handlers share one command
' layout and flow; the first works on TimeBilling2 and the second on TimeBilling. Each interval is
' a text entry "HH:00  --  HH:00||download||upload||priority||comment||id". Adding trims or drops
' existing entries whose bounds fall in the new hour range, then appends the new entry. Editing
' finds one entry by its id and rewrites one field or removes it; after any change the 24-slot
' per-hour arrays are replaced and passed to TimeBill with the entry list.
Namespace ZentaLia
Partial Module ServiceBG_Core

    '///////////////////////////////////////////////////////
    '////////Tariffs
    '///////////////////////////////////////////////////////
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        '0-command, 1-id ,2-guid,3-time interval guid, 4-parameter, 5-value,...
        Try
            ' The length check only guarantees the reply id at index 1; the later indexes are read
            ' without a check, so a short command throws and the Catch answers with the exception
            ' message.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    ' Only API engine connections are served; for any other type, and also when no
                    ' cashier is given, the method returns without sending anything.
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' Tariff edits need the EditClient permission; a refusal is answered with
                        ' the text from Strings(1125) formatted with the cashier login.
                        If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                            ' Index 2 holds the tariff GUID; when no tariff matches, the Else near
                            ' the end replies "Client not found!".
                            Dim TrfInfo As Settings.TarifInfo = FindTarifIndexFromGUID(MyCommand(2))
                            If Not IsNothing(TrfInfo) Then
                                ' Implicit conversion to Long runs for every parameter code,
                                ' including the add code 6, so a non-numeric value at index 3
                                ' always ends in the Catch.
                                Dim TimeIntervalGUID As Long = MyCommand(3)
                                ' The log entry is written before the parameter code is examined,
                                ' so requests rejected later (bad hours, unknown code, id not
                                ' found) are logged too.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, TrfInfo.GUID, 0, TrfInfo.Name, "", "")
                                '--------------
                                If Int(MyCommand(4)) = 6 Then
                                    'new parameter
                                    Dim SrartHour As Integer = ParseIntervalHour(MyCommand(5))
                                    ' Both hours pass through ParseIntervalHour, so a value
                                    ' outside 0..23 or text such as "12:00" throws and nothing has
                                    ' been changed yet.
                                    Dim EndHour As Integer = ParseIntervalHour(MyCommand(6))
                                    ' Equal hours are accepted, e.g. 10..10 covers a single hour;
                                    ' only a start after the end is refused, before any entry is
                                    ' touched.
                                    If SrartHour > EndHour Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"}) : Exit Sub
                                    Dim NewDownload As Long = MyCommand(7)
                                    Dim NewUpload As Long = MyCommand(8)
                                    Dim NewPriority As Integer = MyCommand(9)
                                    ' "||" separates the fields of an entry, so it is replaced in
                                    ' the comment to keep the entry splitting into the same six
                                    ' fields.
                                    Dim NewComment As String = MyCommand(10).Replace("||", "ll")

                                    ' Walking from the last index down lets the entry at k be
                                    ' removed without shifting the entries still to be visited,
                                    ' which all sit below k.
                                    For k As Integer = TrfInfo.TimeBilling2.TimeBillingData.Length - 1 To 0 Step -1
                                        ' Entries that contain no "||" yield a single field and
                                        ' are left as they are.
                                        Dim TimeBillingData() As String = Split(TrfInfo.TimeBilling2.TimeBillingData(k), "||")
                                        If TimeBillingData.Length > 1 Then
                                            ' Field 0 holds the hour range; it is split on the
                                            ' space-padded "  --  " into start and end texts.
                                            TimeBillingData = Split(TimeBillingData(0), "  --  ")
                                            If TimeBillingData.Length > 1 Then
                                                ' Only the part before the colon is used, so "08:00"
                                                ' gives 8.
                                                Dim TimeBillingStart As Integer = Split(TimeBillingData(0), ":")(0)
                                                Dim TimeBillingEnd As Integer = Split(TimeBillingData(1), ":")(0)
                                                ' ChangedValue keeps untouched entries from being
                                                ' rewritten in the Else branch below.
                                                Dim ChangedValue As Boolean = False
                                                Dim NewStartHour As Integer = TimeBillingStart
                                                Dim NewEndHour As Integer = TimeBillingEnd

                                                ' An existing bound equal to the new start or end
                                                ' counts as inside and is moved too. Example:
                                                ' existing 08:00 -- 18:00 with new 10..20 has its
                                                ' end moved to 09:00 and is kept.
                                                If TimeBillingStart >= SrartHour And TimeBillingStart <= EndHour Then
                                                    ' Start pushed past the new end. Example: existing
                                                    ' 15:00 -- 22:00 with new 10..20 becomes 21:00 --
                                                    ' 22:00.
                                                    NewStartHour = EndHour + 1
                                                    ChangedValue = True
                                                End If
                                                If TimeBillingEnd >= SrartHour And TimeBillingEnd <= EndHour Then
                                                    ' End pulled before the new start; with a new start
                                                    ' of 0 this gives -1, which the next test treats as
                                                    ' a drop.
                                                    NewEndHour = SrartHour - 1
                                                    ChangedValue = True
                                                End If
                                                ' The entry is dropped when trimming pushed an hour
                                                ' outside 0..23, when it now ends before it starts,
                                                ' or when it lies wholly inside the new interval.
                                                ' Example: existing 12:00 -- 14:00 with new
                                                ' 10..20 gives start 21 and end 9, so it is removed.
                                                If NewEndHour < 0 Or NewEndHour > 23 Or NewStartHour > 23 Or NewStartHour < 0 Or (SrartHour < NewStartHour And EndHour > NewEndHour) Or NewStartHour > NewEndHour Then
                                                    ' ar keeps the old array while ReDim Preserve
                                                    ' allocates one slot fewer, and the copy skips index
                                                    ' k. Example: entries A, B, C with k = 1 leave A, C.
                                                    ' A single entry gives upper bound -1, an empty
                                                    ' array.
                                                    Dim ar() As String = TrfInfo.TimeBilling2.TimeBillingData
                                                    ReDim Preserve TrfInfo.TimeBilling2.TimeBillingData(TrfInfo.TimeBilling2.TimeBillingData.Length - 2)
                                                    Dim j As Integer = 0
                                                    For kt As Integer = 0 To ar.Length - 1
                                                        If Not k = kt Then
                                                            TrfInfo.TimeBilling2.TimeBillingData(j) = ar(kt)
                                                            j = j + 1
                                                        End If
                                                    Next
                                                Else
                                                    If ChangedValue = True Then
                                                        Dim startHourStr As String = NewStartHour
                                                        Dim endHourStr As String = NewEndHour
                                                        ' Hours are padded to two digits to match stored
                                                        ' entries: 9 becomes "09:00", 21 stays "21:00".
                                                        If startHourStr.Length = 1 Then startHourStr = "0" & startHourStr & ":00" Else startHourStr = startHourStr & ":00"
                                                        If endHourStr.Length = 1 Then endHourStr = "0" & endHourStr & ":00" Else endHourStr = endHourStr & ":00"
                                                        ' Replace targets the exact original start and end
                                                        ' texts joined by "  --  ", so only the hour range
                                                        ' changes while speeds, priority, comment and id
                                                        ' stay as stored.
                                                        TrfInfo.TimeBilling2.TimeBillingData(k) = TrfInfo.TimeBilling2.TimeBillingData(k).Replace(TimeBillingData(0) & "  --  " & TimeBillingData(1), startHourStr & "  --  " & endHourStr)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next


                                    ' An upper bound equal to the current Length grows the array
                                    ' by one; the new last slot is filled on the next lines.
                                    ReDim Preserve TrfInfo.TimeBilling2.TimeBillingData(TrfInfo.TimeBilling2.TimeBillingData.Length)
                                    ' Command slots 5 and 6 are overwritten with the formatted
                                    ' hours, e.g. 7 becomes "07:00", and then reused to build the
                                    ' entry text.
                                    MyCommand(5) = SrartHour.ToString("00") & ":00"
                                    MyCommand(6) = EndHour.ToString("00") & ":00"
                                    ' The trailing field is the interval id; the edit branch reads
                                    ' it back with CLng, so it has to parse as a number, and the
                                    ' random string is built from the digit values 0 to 9.
                                    TrfInfo.TimeBilling2.TimeBillingData(TrfInfo.TimeBilling2.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & NewDownload & "||" & NewUpload & "||" & NewPriority & "||" & NewComment & "||" & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                    ' New Single(23) has upper bound 23, one slot per hour 0..23;
                                    ' all five per-hour arrays are replaced before TimeBill gets
                                    ' them with the updated entry list, so TimeBill never receives
                                    ' the previous arrays.
                                    TrfInfo.TimeBilling2.TopRx24h = New Single(23) {}
                                    TrfInfo.TimeBilling2.TopTx24h = New Single(23) {}
                                    TrfInfo.TimeBilling2.Priority24h = New Single(23) {}
                                    TrfInfo.TimeBilling2.Comment24h = New String(23) {}
                                    TrfInfo.TimeBilling2.Useds = New Boolean(23) {}
                                    TimeBill(TrfInfo.TimeBilling2.TimeBillingData, TrfInfo.TimeBilling2.TopRx24h, TrfInfo.TimeBilling2.TopTx24h, TrfInfo.TimeBilling2.Priority24h, TrfInfo.TimeBilling2.Comment24h, TrfInfo.TimeBilling2.Useds)
                                Else
                                    'old parameter
                                    For i As Integer = TrfInfo.TimeBilling2.TimeBillingData.Length - 1 To 0 Step -1
                                        ' Edit branch: searches the entries from the end for the
                                        ' one whose sixth field equals the requested id; entries
                                        ' with five or fewer fields are passed over.
                                        Dim TimeBillingData() As String = Split(TrfInfo.TimeBilling2.TimeBillingData(i), "||")
                                        If TimeBillingData.Length > 5 Then
                                            ' The stored id is compared as a number, so a stored
                                            ' "000123" matches a requested 123.
                                            If CLng(TimeBillingData(5)) = TimeIntervalGUID Then
                                                Dim TimeData() As String = Split(TimeBillingData(0), "  --  ")
                                                ' The stored speeds and priority are converted back
                                                ' to numbers here, so a stored value that is not
                                                ' numeric throws even when another field is being
                                                ' edited.
                                                Dim download As Long = TimeBillingData(1)
                                                Dim upload As Long = TimeBillingData(2)
                                                Dim Priority As Integer = TimeBillingData(3)
                                                Dim Comment As String = TimeBillingData(4)

                                                ' Codes: 0 download, 1 upload, 2 priority, 3
                                                ' comment, 4 start hour, 5 end hour, 7 remove; 6 was
                                                ' taken above as an add, and any other code is
                                                ' refused.
                                                Select Case Int(MyCommand(4))
                                                    Case 0
                                                        download = MyCommand(5)
                                                    Case 1
                                                        upload = MyCommand(5)
                                                    Case 2
                                                        Priority = MyCommand(5)
                                                    Case 3
                                                        Comment = MyCommand(5).Replace("||", "ll")
                                                    Case 4
                                                        ' Codes 4 and 5 reformat one bound through
                                                        ' ParseIntervalHour, e.g. "7" becomes "07:00",
                                                        ' leaving the other bound and the other entries as
                                                        ' they are.
                                                        TimeData(0) = ParseIntervalHour(MyCommand(5)).ToString("00") & ":00"
                                                    Case 5
                                                        TimeData(1) = ParseIntervalHour(MyCommand(5)).ToString("00") & ":00"
                                                    Case 7
                                                        ' Same remove-by-copy as in the add path, skipping
                                                        ' index i.
                                                        Dim ar() As String = TrfInfo.TimeBilling2.TimeBillingData
                                                        ReDim Preserve TrfInfo.TimeBilling2.TimeBillingData(TrfInfo.TimeBilling2.TimeBillingData.Length - 2)
                                                        Dim j As Integer = 0
                                                        For k As Integer = 0 To ar.Length - 1
                                                            If Not i = k Then
                                                                TrfInfo.TimeBilling2.TimeBillingData(j) = ar(k)
                                                                j = j + 1
                                                            End If
                                                        Next
                                                        ' Jumping to EndEdit skips the rewrite below, which
                                                        ' would otherwise write the edited entry into index
                                                        ' i of the already shortened array.
                                                        GoTo EndEdit
                                                    Case Else
                                                        ' GoTo CanselEdit leaves with neither a rebuild of
                                                        ' the per-hour arrays nor a WAITER reply, so this
                                                        ' WAITER_BAD is the only answer.
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                        GoTo CanselEdit
                                                End Select

                                                ' The entry is rebuilt field by field with the id
                                                ' written from the parsed Long, so a stored "000123"
                                                ' is written back as "123".
                                                TrfInfo.TimeBilling2.TimeBillingData(i) = TimeData(0) & "  --  " & TimeData(1) & "||" & download & "||" & upload & "||" & Priority & "||" & Comment & "||" & TimeIntervalGUID
EndEdit:
                                                ' Edits and removals both land here; the per-hour
                                                ' arrays are replaced and passed to TimeBill, as in
                                                ' the add path.
                                                TrfInfo.TimeBilling2.TopRx24h = New Single(23) {}
                                                TrfInfo.TimeBilling2.TopTx24h = New Single(23) {}
                                                TrfInfo.TimeBilling2.Priority24h = New Single(23) {}
                                                TrfInfo.TimeBilling2.Comment24h = New String(23) {}
                                                TrfInfo.TimeBilling2.Useds = New Boolean(23) {}
                                                TimeBill(TrfInfo.TimeBilling2.TimeBillingData, TrfInfo.TimeBilling2.TopRx24h, TrfInfo.TimeBilling2.TopTx24h, TrfInfo.TimeBilling2.Priority24h, TrfInfo.TimeBilling2.Comment24h, TrfInfo.TimeBilling2.Useds)
                                                ' The jump passes over the "not found" reply below
                                                ' and continues to the success reply.
                                                GoTo TimeIntervalsFinded
                                            End If
                                        End If
                                    Next
                                    ' Reached only when the loop finds no match, which includes a
                                    ' tariff with no entries.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Time interval not found!"})
                                    Exit Sub
TimeIntervalsFinded:
                                End If

                                '--------------

                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
' Target for unknown codes; it sits after the success reply so that reply is skipped.
CanselEdit:
                            Else
                                ' Sent when FindTarifIndexFromGUID returned Nothing for index 2.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every exception is logged; the reply carries its message, e.g. from a failed number
            ' conversion or from ParseIntervalHour.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same command layout, replies and flow as the handler above, applied to TimeBilling instead
    ''' of TimeBilling2 and with fewer checks on the shape of stored entries.
    ''' </summary>
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        '0-command, 1-id ,2-guid,3-time interval guid, 4-parameter, 5-value,...
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                            Dim TrfInfo As Settings.TarifInfo = FindTarifIndexFromGUID(MyCommand(2))
                            If Not IsNothing(TrfInfo) Then
                                Dim TimeIntervalGUID As Long = MyCommand(3)
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, TrfInfo.GUID, 0, TrfInfo.Name, "", "")
                                '--------------
                                If Int(MyCommand(4)) = 6 Then
                                    'new parameter
                                    Dim SrartHour As Integer = ParseIntervalHour(MyCommand(5))
                                    Dim EndHour As Integer = ParseIntervalHour(MyCommand(6))
                                    ' As above, only a start after the end is refused, and no
                                    ' entry has been changed when this reply is sent.
                                    If SrartHour > EndHour Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"}) : Exit Sub
                                    Dim NewDownload As Long = MyCommand(7)
                                    Dim NewUpload As Long = MyCommand(8)
                                    Dim NewPriority As Integer = MyCommand(9)
                                    Dim NewComment As String = MyCommand(10).Replace("||", "ll")

                                    ' Iterates backward so that an entry removed at k leaves the
                                    ' lower, still unvisited indexes in place.
                                    For k As Integer = TrfInfo.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        Dim TimeBillingData() As String = Split(TrfInfo.TimeBilling.TimeBillingData(k), "||")
                                        ' No field count is checked before this split, so the
                                        ' whole text of an entry without "||" is still split on "
                                        ' --  ".
                                        TimeBillingData = Split(TimeBillingData(0), "  --  ")
                                        If TimeBillingData.Length > 1 Then
                                            ' Only the hour before the colon counts: "18:00" gives
                                            ' 18.
                                            Dim TimeBillingStart As Integer = Split(TimeBillingData(0), ":")(0)
                                            Dim TimeBillingEnd As Integer = Split(TimeBillingData(1), ":")(0)
                                            Dim ChangedValue As Boolean = False
                                            Dim NewStartHour As Integer = TimeBillingStart
                                            Dim NewEndHour As Integer = TimeBillingEnd

                                            If TimeBillingStart >= SrartHour And TimeBillingStart <= EndHour Then
                                                ' Example: existing 15:00 -- 22:00 with new 10..20
                                                ' gets start 21 and, if kept, becomes 21:00 --
                                                ' 22:00.
                                                NewStartHour = EndHour + 1
                                                ChangedValue = True
                                            End If
                                            If TimeBillingEnd >= SrartHour And TimeBillingEnd <= EndHour Then
                                                ' Example: existing 08:00 -- 18:00 with new 10..20
                                                ' gets end 9 and becomes 08:00 -- 09:00.
                                                NewEndHour = SrartHour - 1
                                                ChangedValue = True
                                            End If
                                            ' Drops entries pushed outside 0..23, inverted ones
                                            ' and ones lying wholly inside the new range; e.g.
                                            ' existing 12:00 -- 14:00 with new 10..20 gives start
                                            ' 21 and end 9 and is removed.
                                            If NewEndHour < 0 Or NewEndHour > 23 Or NewStartHour > 23 Or NewStartHour < 0 Or (SrartHour < NewStartHour And EndHour > NewEndHour) Or NewStartHour > NewEndHour Then
                                                ' ar keeps the old array; ReDim Preserve makes a new
                                                ' one with one slot fewer, and the copy skips index
                                                ' k.
                                                Dim ar() As String = TrfInfo.TimeBilling.TimeBillingData
                                                ReDim Preserve TrfInfo.TimeBilling.TimeBillingData(TrfInfo.TimeBilling.TimeBillingData.Length - 2)
                                                Dim j As Integer = 0
                                                For kt As Integer = 0 To ar.Length - 1
                                                    If Not k = kt Then
                                                        TrfInfo.TimeBilling.TimeBillingData(j) = ar(kt)
                                                        j = j + 1
                                                    End If
                                                Next
                                            Else
                                                If ChangedValue = True Then
                                                    Dim startHourStr As String = NewStartHour
                                                    Dim endHourStr As String = NewEndHour
                                                    If startHourStr.Length = 1 Then startHourStr = "0" & startHourStr & ":00" Else startHourStr = startHourStr & ":00"
                                                    If endHourStr.Length = 1 Then endHourStr = "0" & endHourStr & ":00" Else endHourStr = endHourStr & ":00"
                                                    ' Only the hour range text is swapped; speeds,
                                                    ' priority, comment and id remain as stored.
                                                    TrfInfo.TimeBilling.TimeBillingData(k) = TrfInfo.TimeBilling.TimeBillingData(k).Replace(TimeBillingData(0) & "  --  " & TimeBillingData(1), startHourStr & "  --  " & endHourStr)
                                                End If
                                            End If
                                        End If
                                    Next


                                    ' Grows the array by one slot for the new entry.
                                    ReDim Preserve TrfInfo.TimeBilling.TimeBillingData(TrfInfo.TimeBilling.TimeBillingData.Length)
                                    MyCommand(5) = SrartHour.ToString("00") & ":00"
                                    MyCommand(6) = EndHour.ToString("00") & ":00"
                                    ' The new entry gets a random id that the edit branch later
                                    ' reads back with CLng.
                                    TrfInfo.TimeBilling.TimeBillingData(TrfInfo.TimeBilling.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & NewDownload & "||" & NewUpload & "||" & NewPriority & "||" & NewComment & "||" & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                    ' The per-hour arrays are replaced with fresh 24-slot ones
                                    ' before TimeBill is called with the updated entries.
                                    TrfInfo.TimeBilling.TopRx24h = New Single(23) {}
                                    TrfInfo.TimeBilling.TopTx24h = New Single(23) {}
                                    TrfInfo.TimeBilling.Priority24h = New Single(23) {}
                                    TrfInfo.TimeBilling.Comment24h = New String(23) {}
                                    TrfInfo.TimeBilling.Useds = New Boolean(23) {}
                                    TimeBill(TrfInfo.TimeBilling.TimeBillingData, TrfInfo.TimeBilling.TopRx24h, TrfInfo.TimeBilling.TopTx24h, TrfInfo.TimeBilling.Priority24h, TrfInfo.TimeBilling.Comment24h, TrfInfo.TimeBilling.Useds)
                                Else
                                    'old parameter
                                    For i As Integer = TrfInfo.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        Dim TimeBillingData() As String = Split(TrfInfo.TimeBilling.TimeBillingData(i), "||")
                                        ' Field 5 is read without a length check; an entry with
                                        ' fewer than six fields throws here, the search stops and
                                        ' the Catch replies with the message.
                                        If CLng(TimeBillingData(5)) = TimeIntervalGUID Then
                                            Dim TimeData() As String = Split(TimeBillingData(0), "  --  ")
                                            Dim download As Long = TimeBillingData(1)
                                            Dim upload As Long = TimeBillingData(2)
                                            Dim Priority As Integer = TimeBillingData(3)
                                            Dim Comment As String = TimeBillingData(4)

                                            ' Same codes as in the first handler: 0 to 5 edit one
                                            ' field, 7 removes, and others are refused.
                                            Select Case Int(MyCommand(4))
                                                Case 0
                                                    download = MyCommand(5)
                                                Case 1
                                                    upload = MyCommand(5)
                                                Case 2
                                                    Priority = MyCommand(5)
                                                Case 3
                                                    Comment = MyCommand(5).Replace("||", "ll")
                                                Case 4
                                                    TimeData(0) = ParseIntervalHour(MyCommand(5)).ToString("00") & ":00"
                                                Case 5
                                                    TimeData(1) = ParseIntervalHour(MyCommand(5)).ToString("00") & ":00"
                                                Case 7
                                                    Dim ar() As String = TrfInfo.TimeBilling.TimeBillingData
                                                    ReDim Preserve TrfInfo.TimeBilling.TimeBillingData(TrfInfo.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim j As Integer = 0
                                                    For k As Integer = 0 To ar.Length - 1
                                                        If Not i = k Then
                                                            TrfInfo.TimeBilling.TimeBillingData(j) = ar(k)
                                                            j = j + 1
                                                        End If
                                                    Next
                                                    ' Skips the rewrite, which would otherwise target
                                                    ' index i of the shortened array.
                                                    GoTo EndEdit
                                                Case Else
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                    ' Ends without a rebuild of the per-hour arrays and
                                                    ' without the WAITER reply.
                                                    GoTo CanselEdit
                                            End Select

                                            ' The id is written from the parsed Long, so leading
                                            ' zeros of the stored id are not kept.
                                            TrfInfo.TimeBilling.TimeBillingData(i) = TimeData(0) & "  --  " & TimeData(1) & "||" & download & "||" & upload & "||" & Priority & "||" & Comment & "||" & TimeIntervalGUID
EndEdit:
                                            TrfInfo.TimeBilling.TopRx24h = New Single(23) {}
                                            TrfInfo.TimeBilling.TopTx24h = New Single(23) {}
                                            TrfInfo.TimeBilling.Priority24h = New Single(23) {}
                                            TrfInfo.TimeBilling.Comment24h = New String(23) {}
                                            TrfInfo.TimeBilling.Useds = New Boolean(23) {}
                                            TimeBill(TrfInfo.TimeBilling.TimeBillingData, TrfInfo.TimeBilling.TopRx24h, TrfInfo.TimeBilling.TopTx24h, TrfInfo.TimeBilling.Priority24h, TrfInfo.TimeBilling.Comment24h, TrfInfo.TimeBilling.Useds)
                                            ' Passes over the "not found" reply to the success
                                            ' reply.
                                            GoTo TimeIntervalsFinded
                                        End If
                                    Next
                                    ' Reached only when no entry carries the requested id.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Time interval not found!"})
                                    Exit Sub
TimeIntervalsFinded:
                                End If

                                '--------------

                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
' Target for unknown codes, placed after the success reply so that reply is skipped.
CanselEdit:
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged, and API engine terminals also receive the message as a
            ' WAITER_BAD reply.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uses VB implicit conversion: "7" and "07" give 7, text such as "12:00" throws
    ''' InvalidCastException, and results outside 0..23 throw ArgumentOutOfRangeException naming
    ''' Value; both handlers rely on these exceptions reaching their Catch to abort the request.
    ''' </summary>
    Private Function ParseIntervalHour(ByVal Value As String) As Integer
        Dim HourValue As Integer = Value
        If HourValue < 0 Or HourValue > 23 Then Throw New ArgumentOutOfRangeException(NameOf(Value))
        Return HourValue
    End Function

End Module
End Namespace
