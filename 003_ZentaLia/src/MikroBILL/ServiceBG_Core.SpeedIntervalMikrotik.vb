' Handles three service commands that arrive from connected terminals as string arrays, where
' MyCommand(1) is either echoed back as a request id or read as a version number. The
' time-interval handler edits a queue's TimeBillingData list of "||"-separated interval entries.
' It then rebuilds the per-day, per-hour tables through TimeBill, answers with WAITER or
' WAITER_BAD through SBG.Send and refreshes the MikroTik list. The rename handler replaces the
' whole set of renamed strings in MyParams and queues the matching SQL. The version handler
' compares the client version with the expected one and answers with a download link or an alert,
' and each handler catches and logs its own exceptions through ErrorToLog.
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports MikroBILL.Settings
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Applies one edit from an API_Engine cashier with Administration permission to the
    ''' time-billing table of one queue on one MikroTik. MyCommand(2) and (3) pick the router and
    ''' interface by GUID, (4) names an existing interval, (5) selects the action and (6) onward
    ''' carry its values. Code 6 inserts a new interval, 7 deletes one, and other codes change a
    ''' single field of one entry.
    ''' </summary>
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    ' Requests from any other connection type are dropped with no reply.
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.Administration) Then
                            Dim MyMik As Connection = FindTikIndexFromGUID2(MyCommand(2))
                            If Not IsNothing(MyMik) Then
                                Dim MyQueue As InterfaceBallanceInfo = FindInterfaceFromGUID(MyMik, MyCommand(3))
                                If Not IsNothing(MyQueue) Then
                                    ' The implicit conversion runs even for code 6, where MyGUID
                                    ' is unused, so a non-numeric MyCommand(4) still ends in the
                                    ' Catch block.
                                    Dim MyGUID As Long = MyCommand(4)
                                    ' The log entry is written before the action is validated, so
                                    ' refused requests (bad interval, unknown code, missing entry)
                                    ' are logged too.
                                    WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.CashierAPI, CIND.GUID, MyMik.GUID, 0, MyMik.IP & ":" & MyMik.Port)
                                    If Int(MyCommand(5)) = 6 Then
                                        Dim StartHour As Integer = MyCommand(6)
                                        Dim EndHour As Integer = MyCommand(7)
                                        ' Equal hours pass and only a start after the end is
                                        ' refused, so a new interval cannot wrap past midnight.
                                        If StartHour > EndHour Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Invalid time interval!") : Exit Sub
                                        ' Walks backwards so that removing entry mj shifts only
                                        ' entries already visited and none is skipped.
                                        For mj = MyQueue.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                            ' Each entry reads "HH:00  --
                                            ' HH:00||up||down||priority||comment||id||enabled||workday",
                                            ' matching the layout rebuilt further down; field 0
                                            ' holds the hour range.
                                            Dim SBN() As String = Split(MyQueue.TimeBilling.TimeBillingData(mj), "||")
                                            SBN = Split(SBN(0), "  --  ")
                                            ' Entries whose first field lacks the "  --  "
                                            ' separator are left untouched.
                                            If SBN.Length > 1 Then
                                                Dim FirstHour As Integer = Split(SBN(0), ":")(0)
                                                Dim LastHour As Integer = Split(SBN(1), ":")(0)
                                                Dim IsChanged As Boolean = False
                                                Dim NewFirstHour As Integer = FirstHour
                                                Dim NewLastHour As Integer = LastHour
                                                ' Only hours strictly inside the new range move, so
                                                ' an edge equal to StartHour or EndHour stays.
                                                ' Example: existing 10–15 with new 08–12 moves the
                                                ' start to 13, and since 13 is not past 15 and 12 is
                                                ' not above 15 the entry becomes 13:00 – 15:00.
                                                If FirstHour > StartHour And FirstHour < EndHour Then
                                                    NewFirstHour = EndHour + 1
                                                    IsChanged = True
                                                End If
                                                If LastHour > StartHour And LastHour < EndHour Then
                                                    ' Example: existing 05–10 with new 08–12 pulls the
                                                    ' end back to 7, and the entry survives as 05:00 –
                                                    ' 07:00.
                                                    NewLastHour = StartHour - 1
                                                    IsChanged = True
                                                End If
                                                ' Removes the entry if trimming pushed an hour
                                                ' outside 0..23, the new range still covers the
                                                ' trimmed entry, or the trimmed start passes its
                                                ' end. And binds tighter than Or, so the middle
                                                ' pair is one test. Example:
                                                ' existing 09–11 with new 08–12 gives 13 and 7, so
                                                ' it is removed.
                                                If NewLastHour < 0 Or NewLastHour > 23 Or NewFirstHour > 23 Or NewFirstHour < 0 Or StartHour < NewFirstHour And EndHour > NewLastHour Or NewFirstHour > NewLastHour Then
                                                    ' ReDim Preserve allocates a new, shorter array and
                                                    ' copies into it, so SWszB keeps the full old array
                                                    ' to copy from while slot mj is skipped.
                                                    Dim SWszB() As String
                                                    SWszB = MyQueue.TimeBilling.TimeBillingData
                                                    ' The new upper bound is the old length minus two,
                                                    ' one slot fewer; with a single entry this leaves an
                                                    ' empty array.
                                                    ReDim Preserve MyQueue.TimeBilling.TimeBillingData(MyQueue.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim NewLine As Integer = 0
                                                    For nmu = 0 To SWszB.Length - 1
                                                        If mj = nmu Then Continue For
                                                        MyQueue.TimeBilling.TimeBillingData(NewLine) = SWszB(nmu)
                                                        NewLine += 1
                                                    Next
                                                Else
                                                    If IsChanged = True Then
                                                        ' Single-digit hours are padded so the entry keeps
                                                        ' the "HH:00" form, e.g. 7 becomes "07:00".
                                                        Dim FHS As String = NewFirstHour
                                                        Dim LHS As String = NewLastHour
                                                        If FHS.Length = 1 Then
                                                            FHS = "0" & FHS & ":00"
                                                        Else
                                                            FHS &= ":00"
                                                        End If
                                                        If LHS.Length = 1 Then
                                                            LHS = "0" & LHS & ":00"
                                                        Else
                                                            LHS &= ":00"
                                                        End If
                                                        ' Only the hour-pair text is replaced; speeds,
                                                        ' priority and the other fields after "||" keep
                                                        ' their values.
                                                        MyQueue.TimeBilling.TimeBillingData(mj) = MyQueue.TimeBilling.TimeBillingData(mj).Replace(SBN(0) & "  --  " & SBN(1), FHS & "  --  " & LHS)
                                                    End If
                                                End If
                                            End If
                                        Next
                                        ' An upper bound equal to the old length adds exactly one
                                        ' empty slot at the end for the new interval.
                                        ReDim Preserve MyQueue.TimeBilling.TimeBillingData(MyQueue.TimeBilling.TimeBillingData.Length)
                                        ' The raw hour text is padded the same way as the trimmed
                                        ' entries, e.g. "8" becomes "08:00".
                                        If MyCommand(6).Length = 1 Then
                                            MyCommand(6) = "0" & MyCommand(6) & ":00"
                                        Else
                                            MyCommand(6) &= ":00"
                                        End If
                                        If MyCommand(7).Length = 1 Then
                                            MyCommand(7) = "0" & MyCommand(7) & ":00"
                                        Else
                                            MyCommand(7) &= ":00"
                                        End If
                                        ' The new entry takes its remaining fields from
                                        ' MyCommand(8) through MyCommand(12) and gets a fresh
                                        ' 15-character value from GetRandomString in the id slot
                                        ' that field edits later match with CLng.
                                        MyQueue.TimeBilling.TimeBillingData(MyQueue.TimeBilling.TimeBillingData.Length - 1) = MyCommand(6) & "  --  " & MyCommand(7) & "||" & MyCommand(8) & "||" & MyCommand(9) & "||" & MyCommand(10) & "||" & MyCommand(11) & "||" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & "||" & MyCommand(11) & "||" & MyCommand(12)
                                    Else
                                        ' Field edits locate the entry by comparing field 5 of
                                        ' each entry, as a Long, with MyGUID; the first match
                                        ' counted from the end is used.
                                        For mj = MyQueue.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                            Dim SBN() As String = Split(MyQueue.TimeBilling.TimeBillingData(mj), "||")
                                            If CLng(SBN(5)) = MyGUID Then
                                                Dim SquenceTime() As String = Split(SBN(0), "  --  ")
                                                Dim SpeedUp As Long = SBN(1)
                                                Dim SpeedDown As Long = SBN(2)
                                                Dim Priority As Integer = SBN(3)
                                                Dim Comment As String = SBN(4)
                                                Dim Enabled As Boolean = SBN(5)
                                                ' _WorkDay starts at 0 and only code 9 sets it, so
                                                ' every other field edit writes 0 into the last
                                                ' field of the rebuilt entry.
                                                Dim _WorkDay As Integer = 0
                                                Select Case Int(MyCommand(5))
                                                    Case 0
                                                        SpeedUp = CLng(MyCommand(6))
                                                    Case 1
                                                        SpeedDown = CLng(MyCommand(6))
                                                    Case 2
                                                        Priority = CInt(MyCommand(6))
                                                    Case 3
                                                        ' "||" inside a comment becomes "ll" so the text
                                                        ' cannot add fields to the entry.
                                                        Comment = MyCommand(6).Replace("||", "ll")
                                                    Case 4
                                                        ' Codes 4 and 5 set one end of the range without
                                                        ' checking it against the other end or against
                                                        ' neighbouring intervals.
                                                        SquenceTime(0) = MyCommand(6)
                                                        If SquenceTime(0).Length = 1 Then SquenceTime(0) = "0" & SquenceTime(0)
                                                        SquenceTime(0) &= ":00"
                                                    Case 5
                                                        SquenceTime(1) = MyCommand(6)
                                                        If SquenceTime(1).Length = 1 Then SquenceTime(1) = "0" & SquenceTime(1)
                                                        SquenceTime(1) &= ":00"
                                                    Case 7
                                                        Dim SWszB() As String
                                                        SWszB = MyQueue.TimeBilling.TimeBillingData
                                                        ' Same removal as in the trimming loop; the jump to
                                                        ' RecalcTimeBill skips the rewrite below, since the
                                                        ' entry no longer exists.
                                                        ReDim Preserve MyQueue.TimeBilling.TimeBillingData(MyQueue.TimeBilling.TimeBillingData.Length - 2)
                                                        Dim NewLine As Integer = 0
                                                        For nmu = 0 To SWszB.Length - 1
                                                            If mj = nmu Then Continue For
                                                            MyQueue.TimeBilling.TimeBillingData(NewLine) = SWszB(nmu)
                                                            NewLine += 1
                                                        Next
                                                        GoTo RecalcTimeBill
                                                    Case 8
                                                        Enabled = CBool(MyCommand(6))
                                                    Case 9
                                                        _WorkDay = CInt(MyCommand(6))
                                                    Case Else
                                                        ' Any code other than 0–5 and 7–9 ends the call here
                                                        ' with no change and no table rebuild; code 6 never
                                                        ' reaches this Select.
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown parameter!")
                                                        Exit Sub
                                                End Select
                                                ' Rewrites the whole entry in the fixed field order
                                                ' from the parsed, possibly updated values.
                                                MyQueue.TimeBilling.TimeBillingData(mj) = SquenceTime(0) & "  --  " & SquenceTime(1) & "||" & SpeedUp & "||" & SpeedDown & "||" & Priority & "||" & Comment & "||" & MyGUID & "||" & Enabled & "||" & _WorkDay
                                                ' Fresh arrays with bounds 6 and 23 give 7 days by
                                                ' 24 hours, discarding the old values before
                                                ' TimeBill fills them again from TimeBillingData.
                                                ReDim MyQueue.TimeBilling.TopRx24h(6, 23)
                                                ReDim MyQueue.TimeBilling.TopTx24h(6, 23)
                                                ReDim MyQueue.TimeBilling.Priority24h(6, 23)
                                                ReDim MyQueue.TimeBilling.Comment24h(6, 23)
                                                ReDim MyQueue.TimeBilling.Useds(6, 23)
                                                ReDim MyQueue.TimeBilling.Access(6, 23)
                                                TimeBill(MyQueue.TimeBilling.TimeBillingData, MyQueue.TimeBilling.TopRx24h, MyQueue.TimeBilling.TopTx24h,
                                                         MyQueue.TimeBilling.Priority24h, MyQueue.TimeBilling.Comment24h, MyQueue.TimeBilling.Useds,
                                                         MyQueue.TimeBilling.Access)
                                                ' Skips RecalcTimeBill because the tables were just
                                                ' rebuilt.
                                                GoTo SendResult
                                            End If
                                        Next
                                        ' Reached only when no entry's id matched MyGUID; control
                                        ' then jumps past the rebuild since nothing changed.
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Time interval not found!")
                                        GoTo SendResult
                                    End If
' Reached by code 6 falling out of the If and by code 7 through GoTo, both of which change the
' number of entries.
RecalcTimeBill:
                                    ReDim MyQueue.TimeBilling.TopRx24h(6, 23)
                                    ReDim MyQueue.TimeBilling.TopTx24h(6, 23)
                                    ReDim MyQueue.TimeBilling.Priority24h(6, 23)
                                    ReDim MyQueue.TimeBilling.Comment24h(6, 23)
                                    ReDim MyQueue.TimeBilling.Useds(6, 23)
                                    ReDim MyQueue.TimeBilling.Access(6, 23)
                                    TimeBill(MyQueue.TimeBilling.TimeBillingData, MyQueue.TimeBilling.TopRx24h, MyQueue.TimeBilling.TopTx24h,
                                             MyQueue.TimeBilling.Priority24h, MyQueue.TimeBilling.Comment24h, MyQueue.TimeBilling.Useds,
                                             MyQueue.TimeBilling.Access)
SendResult:
                                    ' Confirms success with the request id, sends the current
                                    ' MikroTik list back to this terminal and sets
                                    ' NeedToResend_MikroTiks.
                                    SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                                    SBG.GetMikrotiks(ConnectedTerminal, MyCommand, "")
                                    NeedToResend_MikroTiks = True
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Interface not found!")
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "MikroTik not found!")
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Any failure, such as a short MyCommand or a non-numeric field, is logged, and
            ' API_Engine clients also get the message with its stack trace.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces every renamed string: MyCommand(1) holds pairs "key||text||key||text…", stored both
    ''' in MyParams.RenameData and, through the SQL stack, in the renamed_strings table. No reply is
    ''' sent either way.
    ''' </summary>
    Friend Sub Service_SET_RENAME_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String)
        Try
            Dim CIND As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    ' The DELETE is queued before the inserts, so in queue order the table is
                    ' emptied before it is refilled.
                    AddToSQLStack("DELETE FROM `renamed_strings`;", False)
                    MyParams.RenameData.Clear()
                    Dim SQLBuilder8 As New System.Text.StringBuilder
                    Dim MySplitConst() As String = Split(MyCommand(1), "||")
                    ' Steps by two, and the length check skips a trailing key without text; for
                    ' example "a||x||b" adds only a with text x.
                    For nmi = 0 To MySplitConst.Length - 1 Step 2
                        If MySplitConst.Length > nmi + 1 Then
                            MyParams.RenameData.Add(New RenameInfo(MySplitConst(nmi), "", MySplitConst(nmi + 1)))
                            ' The row id comes from GetWebKassaStringID of the key, the text
                            ' passes through EscapeString, and the third column is always 1.
                            SQLBuilder8.Append("INSERT INTO `renamed_strings` VALUES(" & GetWebKassaStringID(MySplitConst(nmi)) & ",'" & EscapeString(MySplitConst(nmi + 1)) & "',1);")
                        End If
                    Next
                    ' All inserts are queued together as one batch.
                    AddToSQLStack(SQLBuilder8.ToString, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Compares the client's version in MyCommand(1) with 12 for API_Engine and 2162 for other
    ''' terminals, and does nothing on a match. On a mismatch, other terminals get WAIT_CORE_FILE
    ''' with a download link and API_Engine gets an alert.
    ''' </summary>
    Friend Sub Service_MY_VER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                ' The link starts as the global HTTP_Back, and a per-cashier link is used only
                ' when that is empty.
                Dim HTTP_Link As String = MyParams.HTTP_Back
                If MyCommand(1) <> If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 12, 2162.ToString) Then
                    If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If MyCommand.Length >= 3 Then
                            Dim MyCIND As CashierInfo = FindCashierIndexFromLogin(MyCommand(2))
                            If Not IsNothing(MyCIND) Then
                                Try
                                    If HTTP_Link.Length = 0 Then
                                        ' PersonalParams is a "||" list whose field 37 holds the
                                        ' link; errors such as a shorter list are swallowed,
                                        ' leaving the link empty.
                                        Dim PP() As String = Split(MyCIND.PersonalParams, "||")
                                        HTTP_Link = PP(37)
                                    End If
                                Catch
                                End Try
                            Else
                                ' An unknown login gets BAD_LOGIN joined to code 1 by ChrW(1), and
                                ' the call ends.
                                SBG.Send(ConnectedTerminal, "BAD_LOGIN" & ChrW(1) & 1, Nothing)
                                Exit Sub
                            End If
                        End If
                        ' A link shorter than 3 characters, including an empty one, falls back to
                        ' localhost.
                        If HTTP_Link.Length < 3 Then HTTP_Link = "http://localhost/"
                        SBG.Send(ConnectedTerminal, "WAIT_CORE_FILE", CInt(2162), HTTP_Link)
                        ' Versions below 2 end here, and for other versions nothing follows
                        ' either.
                        If Int(MyCommand(1)) < 2 Then Exit Sub
                    Else
                        ' A client version above 12 means the server side is older, otherwise the
                        ' API_Engine client is older.
                        If MyCommand(1) > 12 Then
                            SBG.Send(ConnectedTerminal, "ALERT_BAD", "Version mismatch! Please update MikroBILL.")
                        Else
                            SBG.Send(ConnectedTerminal, "ALERT_BAD", "Version mismatch! Please update API_Engine.")
                        End If
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
