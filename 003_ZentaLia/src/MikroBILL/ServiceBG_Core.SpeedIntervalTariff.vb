' Handles a cashier API command that edits the hourly intervals in a tariff's time-billing table,
' in two near-identical variants: the first works on A.TimeBilling2 and the second on
' A.TimeBilling. Each table is a string array whose entries look like "HH:00  --
' HH:00||f1||f2||f3||f4||id||flag||f7", taken apart by splitting on "||" and then on the
' double-spaced dash. A request finds the tariff by the GUID in MyCommand(2) and logs the edit. Op
' code 6 then inserts a new interval, trimming or dropping overlapping ones; any other code finds
' one entry by the id in MyCommand(3) and changes one field or deletes the entry. After a change,
' TimeBill rebuilds six 7-by-24 lookup arrays from the strings, and the caller gets a WAITER or
' WAITER_BAD reply tagged with MyCommand(1).
Imports MikroBILL.Core_Base
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' MyCommand(1) is a request tag echoed in every reply, (2) the tariff GUID, (3) a numeric
    ''' interval id, (4) the op code and (5) onward its values; op 6 reads up to index 12. Only
    ''' API_Engine terminals with a non-null cashier get any reply; other callers are silently
    ''' ignored.
    ''' </summary>
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            ' Only index 1 is guaranteed here; when a command is too short for a later index, the
            ' read throws and the Catch at the end sends the error reply.
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' EditClient is the permission that gates every tariff-interval change
                        ' here; without it the reply is the Strings(1125) message formatted with
                        ' the cashier's login.
                        If CIND.CheckPermission(CashierPermission.EditClient) = True Then

                            ' A Nothing result means no tariff has that GUID and leads to the
                            ' "Client not found!" reply further down.
                            Dim A As TarifInfo = FindTarifIndexFromGUID(MyCommand(2))
                            If IsNothing(A) = False Then

                                ' Parsed for every op code, including 6 where it is not used, so
                                ' MyCommand(3) must convert to Long even when adding an interval.
                                Dim TimeID As Long = CLng(MyCommand(3))
                                ' The log entry is written before the op code or its values are
                                ' checked, so requests rejected below are logged as edits too.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, A.GUID, 0, A.Name, "", "")

                                ' Op 6 is handled entirely inside this Select and always ends in
                                ' an Exit Sub or a jump to SendResult; every other code falls
                                ' through to the lookup loop below.
                                Select Case Int(MyCommand(4))

                                    Case 6

                                        Dim FromInt As Integer = CInt(MyCommand(5))
                                        Dim ToInt As Integer = CInt(MyCommand(6))
                                        ' Both hours must lie in 0..23 and the start may not come
                                        ' after the end.
                                        If FromInt < 0 Or FromInt > 23 Or ToInt < 0 Or ToInt > 23 Or FromInt > ToInt Or MyCommand.Length < 13 Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                            Exit Sub
                                        End If

                                        ' The loop runs backwards because removing entry i moves
                                        ' only the entries after it, and the loop has already
                                        ' visited those.
                                        For i = A.TimeBilling2.TimeBillingData.Length - 1 To 0 Step -1

                                            ' Entries without a "||" field or without the dash
                                            ' separator are skipped and left unchanged.
                                            Dim Kav() As String = Split(A.TimeBilling2.TimeBillingData(i), "||")
                                            If Kav.Length > 1 Then
                                                Dim KavL() As String = Split(Kav(0), "  --  ")
                                                If KavL.Length > 1 Then

                                                    ' The hour is the text before the first colon, so
                                                    ' "08:00" gives 8; the minutes are ignored.
                                                    Dim TimeStart As Integer = CInt(Split((KavL(0)), ":")(0))
                                                    Dim TimeEnd As Integer = CInt(Split((KavL(1)), ":")(0))

                                                    Dim NeedChange As Boolean = False

                                                    Dim NewTimeStart As Integer = TimeStart
                                                    Dim NewTimeEnd As Integer = TimeEnd

                                                    ' A start lying strictly inside (FromInt, ToInt)
                                                    ' moves to just after the new range. With the new
                                                    ' range 10..20, an entry 12..15 gets start 21.
                                                    If TimeStart > FromInt And TimeStart < ToInt Then
                                                        NewTimeStart = ToInt + 1
                                                        NeedChange = True
                                                    End If
                                                    ' An end lying strictly inside the new range moves
                                                    ' to just before it. With the new range 10..20, an
                                                    ' entry 08..12 gets end 9; 8 <= 9 and no bound
                                                    ' leaves 0..23, so it is kept and rewritten as
                                                    ' "08:00  --  09:00".
                                                    If TimeEnd > FromInt And TimeEnd < ToInt Then
                                                        NewTimeEnd = FromInt - 1
                                                        NeedChange = True
                                                    End If

                                                    ' VB's And binds tighter than Or, so the middle test
                                                    ' reads (FromInt < NewTimeStart And ToInt >
                                                    ' NewTimeEnd) and drops an entry lying strictly
                                                    ' inside the new range. The other tests drop entries
                                                    ' trimmed past hour 0 or 23 and entries left with start
                                                    ' after end (FromInt > ToInt is refused above).
                                                    If NewTimeEnd < 0 Or NewTimeEnd > 23 Or NewTimeStart > 23 Or NewTimeStart < 0 Or FromInt > ToInt Or FromInt < NewTimeStart And ToInt > NewTimeEnd Or NewTimeStart > NewTimeEnd Then

                                                        ' Reached, for example, for an entry 12..15 against
                                                        ' the new range 10..20: it becomes 21..9 and is
                                                        ' dropped. ReDim Preserve allocates a new, shorter
                                                        ' array and keeps its leading elements, while
                                                        ' OldDataTimeBilling still refers to the full old
                                                        ' array, so the loop below copies every entry except
                                                        ' index i, in order.
                                                        Dim OldDataTimeBilling() As String = A.TimeBilling2.TimeBillingData
                                                        ' An upper bound of Length - 2 leaves one element
                                                        ' fewer; with three entries and i = 1, the result
                                                        ' holds old entries 0 and 2.
                                                        ReDim Preserve A.TimeBilling2.TimeBillingData(A.TimeBilling2.TimeBillingData.Length - 2)
                                                        Dim NewCount1 As Integer = 0
                                                        For z = 0 To OldDataTimeBilling.Length - 1
                                                            If i <> z Then
                                                                A.TimeBilling2.TimeBillingData(NewCount1) = OldDataTimeBilling(z)
                                                                NewCount1 += 1
                                                            End If
                                                        Next

                                                    Else
                                                        ' Entries that no bound change touched keep their
                                                        ' text exactly as stored.
                                                        If NeedChange = True Then

                                                            Dim TimeStartStr As String = CStr(NewTimeStart)
                                                            Dim TimeEndStr As String = CStr(NewTimeEnd)

                                                            ' Hours are zero-padded to two digits: 7 becomes
                                                            ' "07:00" and 14 becomes "14:00".
                                                            If TimeStartStr.Length = 1 Then
                                                                TimeStartStr = "0" & TimeStartStr & ":00"
                                                            Else
                                                                TimeStartStr &= ":00"
                                                            End If
                                                            If TimeEndStr.Length = 1 Then
                                                                TimeEndStr = "0" & TimeEndStr & ":00"
                                                            Else
                                                                TimeEndStr &= ":00"
                                                            End If

                                                            ' Only the interval text is swapped, so the entry's
                                                            ' other fields stay as they were. The search string
                                                            ' is built from the stored pieces, so it matches
                                                            ' even when a stored hour was written without
                                                            ' padding.
                                                            A.TimeBilling2.TimeBillingData(i) = A.TimeBilling2.TimeBillingData(i).Replace(KavL(0) & "  --  " & KavL(1), TimeStartStr & "  --  " & TimeEndStr)

                                                        End If
                                                    End If

                                                End If
                                            End If
                                        Next

                                        ' Grows the table by one element, also when it was empty;
                                        ' the new last slot is filled a few lines below.
                                        ReDim Preserve A.TimeBilling2.TimeBillingData(A.TimeBilling2.TimeBillingData.Length)
                                        MyCommand(5) = CStr(FromInt)
                                        MyCommand(6) = CStr(ToInt)
                                        ' Replacing "||" in the supplied values keeps them from
                                        ' adding separators that would shift field positions on
                                        ' later splits.
                                        For f = 7 To 12
                                            MyCommand(f) = MyCommand(f).Replace("||", "ll")
                                        Next
                                        If MyCommand(5).Length = 1 Then MyCommand(5) = "0" & MyCommand(5) & ":00" Else MyCommand(5) &= ":00"
                                        If MyCommand(6).Length = 1 Then MyCommand(6) = "0" & MyCommand(6) & ":00" Else MyCommand(6) &= ":00"
                                        ' Command values 7 to 10 become fields 1 to 4, the
                                        ' GetRandomString result becomes field 5, and values 11
                                        ' and 12 become fields 6 and 7. The other op codes locate
                                        ' an entry by reading field 5 with CLng, so that value has
                                        ' to parse as a Long.
                                        A.TimeBilling2.TimeBillingData(A.TimeBilling2.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & MyCommand(7) & "||" & MyCommand(8) & "||" & MyCommand(9) & "||" & MyCommand(10) & "||" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & "||" & MyCommand(11) & "||" & MyCommand(12)

' Shared by the insert path above and by op 7's deletion below, which jumps here to rebuild the
' arrays and report success.
NextStep:

                                        ' Fresh arrays, seven rows by 24 columns, so TimeBill
                                        ' starts from zero, False and Nothing values; the columns
                                        ' line up with the 0..23 hour range checked above.
                                        A.TimeBilling2.TopRx24h = New Single(6, 23) {}
                                        A.TimeBilling2.TopTx24h = New Single(6, 23) {}
                                        A.TimeBilling2.Priority24h = New Single(6, 23) {}
                                        A.TimeBilling2.Comment24h = New String(6, 23) {}
                                        A.TimeBilling2.Useds = New Boolean(6, 23) {}
                                        A.TimeBilling2.Access = New Boolean(6, 23) {}

                                        ' Fills the arrays from the current strings; without this
                                        ' call the new arrays would stay at their default values
                                        ' after every edit.
                                        TimeBill(A.TimeBilling2.TimeBillingData, A.TimeBilling2.TopRx24h, A.TimeBilling2.TopTx24h, A.TimeBilling2.Priority24h, A.TimeBilling2.Comment24h, A.TimeBilling2.Useds, A.TimeBilling2.Access)

                                        GoTo SendResult

                                End Select

                                ' Searches from the end for the entry whose field 5 equals TimeID;
                                ' entries with fewer than six fields are skipped.
                                For i = A.TimeBilling2.TimeBillingData.Length - 1 To 0 Step -1

                                    Dim ALX() As String = Split(A.TimeBilling2.TimeBillingData(i), "||")
                                    If ALX.Length > 5 Then

                                        ' A field 5 that is not numeric makes CLng throw, which
                                        ' ends the command through the Catch.
                                        If CLng(ALX(5)) = TimeID Then

                                            Dim ALXX() As String = Split(ALX(0), "  --  ")
                                            Dim VPX1 As Long = CLng(ALX(1))
                                            Dim VPX2 As Long = CLng(ALX(2))
                                            Dim VPX3 As Integer = CInt(ALX(3))
                                            Dim VPX4 As String = CStr(ALX(4))
                                            ' OrElse reads field 6 only when it exists, so an
                                            ' entry without a field 6, or with an empty one,
                                            ' counts as True.
                                            Dim VPX5 As Boolean = ALX.Length < 7 OrElse ALX(6).Length = 0 OrElse CBool(ALX(6))
                                            ' A missing field 7 becomes an empty string, and the
                                            ' rewrite below then stores it as an empty field.
                                            Dim VPX6 As String = If(ALX.Length > 7, ALX(7), "")

                                            ' Codes 0 to 3 replace fields 1 to 4, 4 and 5 replace
                                            ' the start or end hour, 7 deletes the entry, and 8
                                            ' and 9 replace fields 6 and 7.
                                            Select Case Int(MyCommand(4))

                                                Case 0

                                                    VPX1 = CLng(MyCommand(5))

                                                Case 1

                                                    VPX2 = CLng(MyCommand(5))

                                                Case 2

                                                    VPX3 = CInt(MyCommand(5))

                                                Case 3

                                                    ' The same "||" to "ll" substitution as on insert
                                                    ' keeps the field count stable.
                                                    VPX4 = MyCommand(5).Replace("||", "ll")

                                                Case 4

                                                    ' Only the hour is taken from the request; it must
                                                    ' lie in 0..23 and is stored zero-padded with ":00".
                                                    Dim HourStart As Integer = CInt(MyCommand(5))
                                                    If HourStart < 0 Or HourStart > 23 Then
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                                        Exit Sub
                                                    End If
                                                    ' Only the start text changes; the stored end is
                                                    ' kept exactly as it was.
                                                    ALXX(0) = CStr(HourStart)
                                                    If ALXX(0).Length = 1 Then ALXX(0) = "0" & ALXX(0)
                                                    ALXX(0) &= ":00"

                                                Case 5

                                                    Dim HourEnd As Integer = CInt(MyCommand(5))
                                                    If HourEnd < 0 Or HourEnd > 23 Then
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                                        Exit Sub
                                                    End If
                                                    ' Only the end text changes; the stored start is
                                                    ' kept exactly as it was.
                                                    ALXX(1) = CStr(HourEnd)
                                                    If ALXX(1).Length = 1 Then ALXX(1) = "0" & ALXX(1)
                                                    ALXX(1) &= ":00"

                                                Case 7

                                                    ' Deletion uses the same copy-all-but-i step as the
                                                    ' overlap removal, then jumps to NextStep, so the
                                                    ' rewrite below is skipped for this code.
                                                    Dim OldDataTimeBilling() As String = A.TimeBilling2.TimeBillingData
                                                    ReDim Preserve A.TimeBilling2.TimeBillingData(A.TimeBilling2.TimeBillingData.Length - 2)
                                                    Dim NewCount1 As Integer = 0
                                                    For n = 0 To OldDataTimeBilling.Length - 1
                                                        If i <> n Then
                                                            A.TimeBilling2.TimeBillingData(NewCount1) = OldDataTimeBilling(n)
                                                            NewCount1 += 1
                                                        End If
                                                    Next

                                                    GoTo NextStep

                                                Case 8

                                                    ' Text that CBool cannot convert throws and ends up
                                                    ' in the Catch reply.
                                                    VPX5 = CBool(MyCommand(5))

                                                Case 9

                                                    ' The value goes through CInt before it is stored as
                                                    ' text, so field 7 must convert to an Integer.
                                                    VPX6 = CInt(MyCommand(5))

                                                Case Else

                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                    Exit Sub

                                            End Select

                                            ' The entry is always rewritten with all eight fields,
                                            ' TimeID back in field 5, and the Boolean written as
                                            ' "True" or "False"; an entry stored with only six or
                                            ' seven fields gains the defaults from above.
                                            A.TimeBilling2.TimeBillingData(i) = ALXX(0) & "  --  " & ALXX(1) & "||" & VPX1 & "||" & VPX2 & "||" & VPX3 & "||" & VPX4 & "||" & TimeID & "||" & VPX5 & "||" & VPX6

                                            ' The same rebuild as at NextStep, so the arrays match
                                            ' the edited entry.
                                            A.TimeBilling2.TopRx24h = New Single(6, 23) {}
                                            A.TimeBilling2.TopTx24h = New Single(6, 23) {}
                                            A.TimeBilling2.Priority24h = New Single(6, 23) {}
                                            A.TimeBilling2.Comment24h = New String(6, 23) {}
                                            A.TimeBilling2.Useds = New Boolean(6, 23) {}
                                            A.TimeBilling2.Access = New Boolean(6, 23) {}

                                            TimeBill(A.TimeBilling2.TimeBillingData, A.TimeBilling2.TopRx24h, A.TimeBilling2.TopTx24h, A.TimeBilling2.Priority24h, A.TimeBilling2.Comment24h, A.TimeBilling2.Useds, A.TimeBilling2.Access)

                                            GoTo SendResult

                                        End If
                                    End If
                                Next
                                ' Reached only when no entry has the requested id. The tariff's
                                ' NeedToSync flag is set on this path before returning.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Time interval not found!"})
                                A.NeedToSync = True
                                Exit Sub

' Reached by a jump from the insert path and from a successful field update.
SendResult:

                                ' A positive reply carries the request tag and True.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            ' The refusal text comes from entry 1125 of the Strings table, filled
                            ' in with the cashier's login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a short command or a failed conversion, is logged here.
            ErrorToLog(ex)
            ' The exception message and stack trace are sent back only to API_Engine terminals.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same command layout, validation and replies as the method above but edits
    ''' A.TimeBilling instead of A.TimeBilling2; a change made to one method normally needs the same
    ''' change in the other.
    ''' </summary>
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL_FOR_TARIFF2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try

            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) = True Then

                            ' Looks up the tariff exactly as above, and a Nothing result leads to
                            ' the "Client not found!" reply.
                            Dim A As TarifInfo = FindTarifIndexFromGUID(MyCommand(2))
                            If IsNothing(A) = False Then

                                ' Must be numeric for every op code, op 6 included.
                                Dim TimeID As Long = CLng(MyCommand(3))
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, A.GUID, 0, A.Name, "", "")

                                ' As above, op 6 ends inside this Select, and other codes go on to
                                ' the lookup loop.
                                Select Case Int(MyCommand(4))

                                    Case 6

                                        Dim FromInt As Integer = CInt(MyCommand(5))
                                        Dim ToInt As Integer = CInt(MyCommand(6))
                                        ' Requires both hours in 0..23, start not after end, and
                                        ' at least 13 command elements before anything is changed.
                                        If FromInt < 0 Or FromInt > 23 Or ToInt < 0 Or ToInt > 23 Or FromInt > ToInt Or MyCommand.Length < 13 Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                            Exit Sub
                                        End If

                                        ' Runs backwards so that removing entry i leaves the
                                        ' indices still to be visited unchanged.
                                        For i = A.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1

                                            Dim Kav() As String = Split(A.TimeBilling.TimeBillingData(i), "||")
                                            ' The interval field is split directly without first
                                            ' checking for a "||" field; an entry without "||"
                                            ' still yields its whole text as field 0.
                                            Kav = Split(Kav(0), "  --  ")
                                            If Kav.Length > 1 Then

                                                Dim TimeStart As Integer = CInt(Split((Kav(0)), ":")(0))
                                                Dim TimeEnd As Integer = CInt(Split((Kav(1)), ":")(0))

                                                Dim NeedChange As Boolean = False

                                                Dim NewTimeStart As Integer = TimeStart
                                                Dim NewTimeEnd As Integer = TimeEnd

                                                ' Same trimming as above: a start strictly inside
                                                ' the new range moves to ToInt + 1.
                                                If TimeStart > FromInt And TimeStart < ToInt Then
                                                    NewTimeStart = ToInt + 1
                                                    NeedChange = True
                                                End If
                                                ' An end strictly inside the new range moves to
                                                ' FromInt - 1.
                                                If TimeEnd > FromInt And TimeEnd < ToInt Then
                                                    NewTimeEnd = FromInt - 1
                                                    NeedChange = True
                                                End If

                                                ' The same drop test as in the first method, with
                                                ' the operator precedence described there.
                                                If NewTimeEnd < 0 Or NewTimeEnd > 23 Or NewTimeStart > 23 Or NewTimeStart < 0 Or FromInt > ToInt Or FromInt < NewTimeStart And ToInt > NewTimeEnd Or NewTimeStart > NewTimeEnd Then

                                                    ' The same copy-all-but-i step as above;
                                                    ' OldDataTimeBilling keeps the old array alive while
                                                    ' the shorter one is filled.
                                                    Dim OldDataTimeBilling() As String = A.TimeBilling.TimeBillingData
                                                    ReDim Preserve A.TimeBilling.TimeBillingData(A.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim NewCount1 As Integer = 0
                                                    For z = 0 To OldDataTimeBilling.Length - 1
                                                        If i <> z Then
                                                            A.TimeBilling.TimeBillingData(NewCount1) = OldDataTimeBilling(z)
                                                            NewCount1 += 1
                                                        End If
                                                    Next

                                                Else
                                                    ' Untouched entries keep their stored text.
                                                    If NeedChange = True Then

                                                        Dim TimeStartStr As String = CStr(NewTimeStart)
                                                        Dim TimeEndStr As String = CStr(NewTimeEnd)

                                                        If TimeStartStr.Length = 1 Then
                                                            TimeStartStr = "0" & TimeStartStr & ":00"
                                                        Else
                                                            TimeStartStr &= ":00"
                                                        End If
                                                        If TimeEndStr.Length = 1 Then
                                                            TimeEndStr = "0" & TimeEndStr & ":00"
                                                        Else
                                                            TimeEndStr &= ":00"
                                                        End If

                                                        ' Swaps only the interval part of the entry text and
                                                        ' keeps the other fields.
                                                        A.TimeBilling.TimeBillingData(i) = A.TimeBilling.TimeBillingData(i).Replace(Kav(0) & "  --  " & Kav(1), TimeStartStr & "  --  " & TimeEndStr)

                                                    End If
                                                End If

                                            End If

                                        Next

                                        ' Adds one slot at the end for the new interval.
                                        ReDim Preserve A.TimeBilling.TimeBillingData(A.TimeBilling.TimeBillingData.Length)
                                        MyCommand(5) = CStr(FromInt)
                                        MyCommand(6) = CStr(ToInt)
                                        ' Removes "||" from values 7 to 12 so they cannot add
                                        ' fields.
                                        For f = 7 To 12
                                            MyCommand(f) = MyCommand(f).Replace("||", "ll")
                                        Next
                                        If MyCommand(5).Length = 1 Then MyCommand(5) = "0" & MyCommand(5) & ":00" Else MyCommand(5) &= ":00"
                                        If MyCommand(6).Length = 1 Then MyCommand(6) = "0" & MyCommand(6) & ":00" Else MyCommand(6) &= ":00"
                                        ' Same field layout as in the first method, with the
                                        ' GetRandomString value as field 5.
                                        A.TimeBilling.TimeBillingData(A.TimeBilling.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & MyCommand(7) & "||" & MyCommand(8) & "||" & MyCommand(9) & "||" & MyCommand(10) & "||" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9) & "||" & MyCommand(11) & "||" & MyCommand(12)

' Also the target of op 7's jump below.
NextStep:

                                        ' The arrays are reallocated at 7 by 24 before TimeBill
                                        ' refills them.
                                        A.TimeBilling.TopRx24h = New Single(6, 23) {}
                                        A.TimeBilling.TopTx24h = New Single(6, 23) {}
                                        A.TimeBilling.Priority24h = New Single(6, 23) {}
                                        A.TimeBilling.Comment24h = New String(6, 23) {}
                                        A.TimeBilling.Useds = New Boolean(6, 23) {}
                                        A.TimeBilling.Access = New Boolean(6, 23) {}

                                        ' Recomputes the lookup arrays from the edited string
                                        ' table.
                                        TimeBill(A.TimeBilling.TimeBillingData, A.TimeBilling.TopRx24h, A.TimeBilling.TopTx24h, A.TimeBilling.Priority24h, A.TimeBilling.Comment24h, A.TimeBilling.Useds, A.TimeBilling.Access)

                                        GoTo SendResult

                                End Select

                                ' This loop has no field-count guard, so an entry with fewer than
                                ' six fields makes ALX(5) throw and ends in the Catch reply.
                                For i = A.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1

                                    Dim ALX() As String = Split(A.TimeBilling.TimeBillingData(i), "||")


                                    ' The entry is found by comparing field 5, read as a Long,
                                    ' with the requested id.
                                    If CLng(ALX(5)) = TimeID Then

                                        Dim ALXX() As String = Split(ALX(0), "  --  ")
                                        Dim VPX1 As Long = CLng(ALX(1))
                                        Dim VPX2 As Long = CLng(ALX(2))
                                        Dim VPX3 As Integer = CInt(ALX(3))
                                        Dim VPX4 As String = CStr(ALX(4))
                                        ' Field 6 defaults to True when it is absent or empty;
                                        ' OrElse keeps ALX(6) from being read when absent.
                                        Dim VPX5 As Boolean = ALX.Length < 7 OrElse ALX(6).Length = 0 OrElse CBool(ALX(6))
                                        ' Field 7 defaults to an empty string when absent.
                                        Dim VPX6 As String = If(ALX.Length > 7, ALX(7), "")

                                        ' Same op-code table as in the first method.
                                        Select Case Int(MyCommand(4))

                                            Case 0

                                                VPX1 = CLng(MyCommand(5))

                                            Case 1

                                                VPX2 = CLng(MyCommand(5))

                                            Case 2

                                                VPX3 = CInt(MyCommand(5))

                                            Case 3

                                                VPX4 = MyCommand(5).Replace("||", "ll")

                                            Case 4

                                                Dim HourStart As Integer = CInt(MyCommand(5))
                                                If HourStart < 0 Or HourStart > 23 Then
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                                    Exit Sub
                                                End If
                                                ' Writes the new start hour zero-padded, for example
                                                ' 5 becomes "05:00".
                                                ALXX(0) = CStr(HourStart)
                                                If ALXX(0).Length = 1 Then ALXX(0) = "0" & ALXX(0)
                                                ALXX(0) &= ":00"

                                            Case 5

                                                Dim HourEnd As Integer = CInt(MyCommand(5))
                                                If HourEnd < 0 Or HourEnd > 23 Then
                                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"})
                                                    Exit Sub
                                                End If
                                                ' Writes the new end hour zero-padded, for example
                                                ' 23 stays "23:00".
                                                ALXX(1) = CStr(HourEnd)
                                                If ALXX(1).Length = 1 Then ALXX(1) = "0" & ALXX(1)
                                                ALXX(1) &= ":00"

                                            Case 7

                                                ' Deletes entry i by copying every other entry into
                                                ' a new array one element shorter.
                                                Dim OldDataTimeBilling() As String = A.TimeBilling.TimeBillingData
                                                ReDim Preserve A.TimeBilling.TimeBillingData(A.TimeBilling.TimeBillingData.Length - 2)
                                                Dim NewCount1 As Integer = 0
                                                For n = 0 To OldDataTimeBilling.Length - 1
                                                    If i <> n Then
                                                        A.TimeBilling.TimeBillingData(NewCount1) = OldDataTimeBilling(n)
                                                        NewCount1 += 1
                                                    End If
                                                Next

                                                ' Jumps to the rebuild at NextStep and then to the
                                                ' success reply.
                                                GoTo NextStep

                                            Case 8

                                                ' Sets field 6 from the request; conversion failures
                                                ' are answered by the Catch.
                                                VPX5 = CBool(MyCommand(5))

                                            Case 9

                                                ' Field 7 must convert to an Integer and is stored
                                                ' as its text.
                                                VPX6 = CInt(MyCommand(5))

                                            Case Else

                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                                                Exit Sub

                                        End Select

                                        ' Rebuilds the full eight-field entry from the parsed and
                                        ' updated values.
                                        A.TimeBilling.TimeBillingData(i) = ALXX(0) & "  --  " & ALXX(1) & "||" & VPX1 & "||" & VPX2 & "||" & VPX3 & "||" & VPX4 & "||" & TimeID & "||" & VPX5 & "||" & VPX6

                                        A.TimeBilling.TopRx24h = New Single(6, 23) {}
                                        A.TimeBilling.TopTx24h = New Single(6, 23) {}
                                        A.TimeBilling.Priority24h = New Single(6, 23) {}
                                        A.TimeBilling.Comment24h = New String(6, 23) {}
                                        A.TimeBilling.Useds = New Boolean(6, 23) {}
                                        A.TimeBilling.Access = New Boolean(6, 23) {}

                                        ' Refreshes the lookup arrays so they match the rewritten
                                        ' entry.
                                        TimeBill(A.TimeBilling.TimeBillingData, A.TimeBilling.TopRx24h, A.TimeBilling.TopTx24h, A.TimeBilling.Priority24h, A.TimeBilling.Comment24h, A.TimeBilling.Useds, A.TimeBilling.Access)

                                        GoTo SendResult

                                    End If
                                Next
                                ' Reached only when no entry matched the id, and NeedToSync is set
                                ' before returning.
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Time interval not found!"})
                                A.NeedToSync = True
                                Exit Sub

SendResult:

                                ' Success reply with the request tag.
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            ' Permission refusal, formatted with the cashier's login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' Error details go back only to API_Engine terminals, after being logged.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
