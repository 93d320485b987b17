' Handles three service commands from connected terminals: editing one time-billing interval of a
' client, removing a cashier, and adding or replacing a cashier. Each handler first needs a
' non-empty MyCommand and a caller CashierInfo with the right permission. It then branches on
' whether the terminal is an API_Engine connection, which sets the argument layout of MyCommand
' and decides whether a WAITER or WAITER_BAD reply is sent. Changes go to shared state such as
' MyParams.CashiersList, a user's TimeBillingData array and the NeedToResend_* flags, and SQL text
' is handed to AddToSQLStack. Exceptions are passed to ErrorToLog, and API callers also get the
' message and stack trace back, keyed by MyCommand(1).
Imports System.Net.Sockets
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Inserts or edits one time-billing interval of the client whose short GUID is MyCommand(2).
    ''' Only API_Engine terminals with EditClient permission get past the checks; other callers get
    ''' no reply. Each TimeBillingData entry is a '||'-separated string: time text 'HH:00  --
    ''' HH:00', two long values, speed, comment, unique id, enabled flag and priority. MyCommand(4)
    ''' = 6 inserts a new interval; any other value changes one field of the entry whose id is
    ''' MyCommand(3). Both paths rebuild the 7x24 per-hour tables through TimeBill.
    ''' </summary>
    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim UserGUID As Long = CLng(MyCommand(2))
                            Dim X As Integer = 0
                            Dim USR As User = FindUSRindexFromShortGUID(UserGUID, X, Nothing, -1)
                            If Not IsNothing(USR) Then
                                ' The edit is logged as soon as the client is found, before any
                                ' argument is parsed, so a command that later fails on a bad value
                                ' or an unknown parameter still leaves a ClientEdited entry.
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client, "", "")
                                ' Selector 6 means insert: MyCommand(5) and MyCommand(6) are whole
                                ' start and end hours, and MyCommand(7) to MyCommand(12) fill the
                                ' remaining fields.
                                If Int(MyCommand(4)) = 6 Then
                                    Dim FoundedStartTime As Integer = CInt(MyCommand(5))
                                    Dim FoundedEndTime As Integer = CInt(MyCommand(6))
                                    ' Only reversed bounds are refused; an interval with equal
                                    ' start and end, such as 9 to 9, passes.
                                    If FoundedStartTime > FoundedEndTime Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Invalid time interval!"}) : Exit Sub
                                    Dim IX As Integer = USR.Billing.TimeBilling.TimeBillingData.Length - 1
                                    ' Walks backwards, so removing entry n only shifts entries
                                    ' that were already visited.
                                    For n = IX To 0 Step -1
                                        Dim T() As String = Split(USR.Billing.TimeBilling.TimeBillingData(n), "||")
                                        ' Entries lacking '||' or the '  --  ' separator are left
                                        ' as they are.
                                        If T.Length > 1 Then
                                            T = Split(T(0), "  --  ")
                                            If T.Length > 1 Then
                                                ' Only the part before ':' is read, so stored
                                                ' minutes are ignored.
                                                Dim TimeStart As Integer = CInt(Split(T(0), ":")(0))
                                                Dim TimeDone As Integer = CInt(Split(T(1), ":")(0))
                                                Dim ChangedTime As Boolean = False
                                                Dim NewStart As Integer = TimeStart
                                                Dim NewDone As Integer = TimeDone
                                                ' Comparisons are strict, so a start equal to either
                                                ' new bound is not moved. Example: new 10–18,
                                                ' existing 15–22: 15 lies inside, start becomes 19,
                                                ' and the entry is kept as 19–22.
                                                If TimeStart > FoundedStartTime And TimeStart < FoundedEndTime Then
                                                    NewStart = FoundedEndTime + 1
                                                    ChangedTime = True
                                                End If
                                                ' Example: new 10–18, existing 08–12: 12 lies
                                                ' inside, so the end becomes 9 and the entry is kept
                                                ' as 08–09.
                                                If TimeDone > FoundedStartTime And TimeDone < FoundedEndTime Then
                                                    NewDone = FoundedStartTime - 1
                                                    ChangedTime = True
                                                End If
                                                ' Deletes the entry when trimming leaves it out of
                                                ' 0..23 or with start after end, or when the new
                                                ' interval fully covers it. Example: new
                                                ' 08–20, existing 10–12: start becomes 21, end
                                                ' becomes 7, start > end, so it is removed.
                                                If NewDone < 0 Or NewDone > 23 Or NewStart > 23 Or NewStart < 0 Or (FoundedStartTime < NewStart And FoundedEndTime > NewDone) Or NewStart > NewDone Then 'надо удалить
                                                    ' Keeps a reference to the old array, shrinks the
                                                    ' field by one slot, then copies every element
                                                    ' except index n back in order. A single-entry array
                                                    ' ends up with length zero.
                                                    Dim tp() As String = USR.Billing.TimeBilling.TimeBillingData
                                                    ReDim Preserve USR.Billing.TimeBilling.TimeBillingData(USR.Billing.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim f As Integer = 0
                                                    For m = 0 To tp.Length - 1
                                                        If Not n = m Then
                                                            USR.Billing.TimeBilling.TimeBillingData(f) = tp(m)
                                                            f += 1
                                                        End If
                                                    Next
                                                Else
                                                    ' An entry that lies wholly outside the new
                                                    ' interval, or wholly contains it (for example 06–22
                                                    ' against 10–18), keeps its text unchanged.
                                                    If ChangedTime = True Then
                                                        ' Hours are zero-padded to two digits and given
                                                        ' ':00' to match the stored format, e.g. 9 becomes
                                                        ' '09:00'.
                                                        Dim s As String = CStr(NewStart)
                                                        Dim d As String = CStr(NewDone)
                                                        If s.Length = 1 Then
                                                            s = "0" & s & ":00"
                                                        Else
                                                            s = s & ":00"
                                                        End If
                                                        If d.Length = 1 Then
                                                            d = "0" & d & ":00"
                                                        Else
                                                            d = d & ":00"
                                                        End If
                                                        ' Only the time text inside the entry is replaced;
                                                        ' the other fields, including the unique id, stay as
                                                        ' they were.
                                                        USR.Billing.TimeBilling.TimeBillingData(n) = USR.Billing.TimeBilling.TimeBillingData(n).Replace(T(0) & "  --  " & T(1), s & "  --  " & d)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' Grows the array by one slot; the new interval always goes
                                    ' last.
                                    ReDim Preserve USR.Billing.TimeBilling.TimeBillingData(USR.Billing.TimeBilling.TimeBillingData.Length)
                                    ' The raw argument text is padded, not its parsed value: '7'
                                    ' becomes '07:00' and '17' becomes '17:00'.
                                    If MyCommand(5).Length = 1 Then
                                        MyCommand(5) = "0" & MyCommand(5) & ":00"
                                    Else
                                        MyCommand(5) = MyCommand(5) & ":00"
                                    End If
                                    If MyCommand(6).Length = 1 Then
                                        MyCommand(6) = "0" & MyCommand(6) & ":00"
                                    Else
                                        MyCommand(6) = MyCommand(6) & ":00"
                                    End If
                                    ' Builds the entry in stored field order. '||' inside the
                                    ' comment becomes 'll' so it cannot create extra fields.
                                    ' GetRandomString supplies a 15-character digit string as
                                    ' field 5, the id that the edit path later matches against
                                    ' MyCommand(3).
                                    USR.Billing.TimeBilling.TimeBillingData(USR.Billing.TimeBilling.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & CStr(CLng(MyCommand(7))) & "||" & CStr(CLng(MyCommand(8))) & "||" & CStr(CInt(MyCommand(9))) & "||" & MyCommand(10).Replace("||", "ll") & "||" & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}) & "||" & CStr(CBool(MyCommand(11))) & "||" & CStr(CInt(MyCommand(12)))
                                    ' Puts new empty 7x24 tables (indices 0–6 by 0–23) in place
                                    ' before TimeBill refills them from the whole entry list.
                                    ' Unlike the edit path, Access is passed without being
                                    ' reallocated.
                                    USR.Billing.TimeBilling.TopRx24h = New Single(6, 23) {}
                                    USR.Billing.TimeBilling.TopTx24h = New Single(6, 23) {}
                                    USR.Billing.TimeBilling.Priority24h = New Single(6, 23) {}
                                    USR.Billing.TimeBilling.Comment24h = New String(6, 23) {}
                                    USR.Billing.TimeBilling.Useds = New Boolean(6, 23) {}
                                    TimeBill(USR.Billing.TimeBilling.TimeBillingData, USR.Billing.TimeBilling.TopRx24h, USR.Billing.TimeBilling.TopTx24h, USR.Billing.TimeBilling.Priority24h, USR.Billing.TimeBilling.Comment24h, USR.Billing.TimeBilling.Useds, USR.Billing.TimeBilling.Access, False, False, False)
                                    ' Empties MikroExport after the rebuild, as the edit path also
                                    ' does.
                                    USR.ActiveState.MikroExport = ""
                                Else
                                    ' Edit path: MyCommand(3) must equal the numeric id in field 5
                                    ' of an entry, MyCommand(4) picks the field to change and
                                    ' MyCommand(5) holds the new value.
                                    Dim CommentUniqueToChange As Long = CLng(MyCommand(3))
                                    ' Scans from the end and leaves at the first match, so if two
                                    ' entries share an id, only the later one changes.
                                    For n = USR.Billing.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        Dim TimeBillAr() As String = Split(USR.Billing.TimeBilling.TimeBillingData(n), "||")
                                        ' Entries with fewer than six fields have no id and are
                                        ' skipped.
                                        If TimeBillAr.Length > 5 Then
                                            If CLng(TimeBillAr(5)) = CommentUniqueToChange Then
                                                Dim TimeSplt() As String = Split(TimeBillAr(0), "  --  ")
                                                Dim TimeStart As Long = CLng(TimeBillAr(1))
                                                Dim TimeEnd As Long = CLng(TimeBillAr(2))
                                                Dim Speed As Integer = CInt(TimeBillAr(3))
                                                Dim Comment As String = TimeBillAr(4)
                                                ' An entry with exactly six fields has no field 6,
                                                ' so Enabled is read from field 5 instead.
                                                Dim Enabled As Boolean = CBool(If(TimeBillAr.Length > 6, TimeBillAr(6), TimeBillAr(5)))
                                                ' Priority starts at 0 and is not read from field 7,
                                                ' so the rewritten entry carries 0 unless this
                                                ' command is case 9.
                                                Dim Priority As Integer = 0
                                                Select Case Int(MyCommand(4))
                                                    Case 0
                                                        TimeStart = CLng(MyCommand(5))
                                                    Case 1
                                                        TimeEnd = CLng(MyCommand(5))
                                                    Case 2
                                                        Speed = CInt(MyCommand(5))
                                                    Case 3
                                                        Comment = MyCommand(5).Replace("||", "ll")
                                                    Case 4
                                                        ' Sets the start hour of the time text as two-digit
                                                        ' 'HH:00', e.g. 5 becomes '05:00'; case 5 does the
                                                        ' same for the end hour.
                                                        TimeSplt(0) = CStr(CInt(MyCommand(5)))
                                                        If TimeSplt(0).Length = 1 Then
                                                            TimeSplt(0) = "0" & TimeSplt(0)
                                                        End If
                                                        TimeSplt(0) &= ":00"
                                                    Case 5
                                                        TimeSplt(1) = CStr(CInt(MyCommand(5)))
                                                        If TimeSplt(1).Length = 1 Then
                                                            TimeSplt(1) = "0" & TimeSplt(1)
                                                        End If
                                                        TimeSplt(1) &= ":00"
                                                    Case 7
                                                        ' Removes the matched entry with the same
                                                        ' shrink-and-copy as the insert path. It then jumps
                                                        ' past the rewrite, because index n now holds
                                                        ' another entry or lies past the end.
                                                        Dim tp() As String = USR.Billing.TimeBilling.TimeBillingData
                                                        ReDim Preserve USR.Billing.TimeBilling.TimeBillingData(USR.Billing.TimeBilling.TimeBillingData.Length - 2)
                                                        Dim f As Integer = 0
                                                        For m = 0 To tp.Length - 1
                                                            If Not n = m Then
                                                                USR.Billing.TimeBilling.TimeBillingData(f) = tp(m)
                                                                f += 1
                                                            End If
                                                        Next
                                                        GoTo GO_REBUILD
                                                    Case 8
                                                        Enabled = CBool(MyCommand(5))
                                                    Case 9
                                                        Priority = CInt(MyCommand(5))
                                                    Case Else
                                                        ' Any selector not listed gets WAITER_BAD and skips
                                                        ' both the rebuild and the success reply; 6 never
                                                        ' arrives here because the insert path takes it.
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                                                        GoTo GO_SKIP123
                                                End Select
                                                ' Rewrites the whole entry in the full eight-field
                                                ' layout, so a six- or seven-field entry is widened
                                                ' by any successful edit.
                                                USR.Billing.TimeBilling.TimeBillingData(n) = TimeSplt(0) & "  --  " & TimeSplt(1) & "||" & TimeStart &
                                                        "||" & TimeEnd & "||" & Speed & "||" & Comment & "||" & CommentUniqueToChange & "||" & CStr(Enabled) & "||" & CStr(Priority)
GO_REBUILD:
                                                ' Both the changed and the deleted case reallocate
                                                ' every per-hour table, Access included, before
                                                ' TimeBill refills them.
                                                USR.Billing.TimeBilling.TopRx24h = New Single(6, 23) {}
                                                USR.Billing.TimeBilling.TopTx24h = New Single(6, 23) {}
                                                USR.Billing.TimeBilling.Priority24h = New Single(6, 23) {}
                                                USR.Billing.TimeBilling.Comment24h = New String(6, 23) {}
                                                USR.Billing.TimeBilling.Useds = New Boolean(6, 23) {}
                                                USR.Billing.TimeBilling.Access = New Boolean(6, 23) {}
                                                TimeBill(USR.Billing.TimeBilling.TimeBillingData, USR.Billing.TimeBilling.TopRx24h, USR.Billing.TimeBilling.TopTx24h, USR.Billing.TimeBilling.Priority24h, USR.Billing.TimeBilling.Comment24h, USR.Billing.TimeBilling.Useds, USR.Billing.TimeBilling.Access, False, False, False)
                                                USR.ActiveState.MikroExport = ""
                                                ' Leaves the loop and goes to the success reply.
                                                GoTo GO_SKIP
                                            End If
                                        End If
                                    Next
                                    ' Reached only when no entry carries the requested id.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Time interval not found!"})
                                    GoTo GO_SKIP123
                                End If
GO_SKIP:
                                ' Success reply, reached by falling through after an insert or by
                                ' a jump after an edit.
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
' Error paths jump here so that the success reply is not sent.
GO_SKIP123:
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            ' Refusal text comes from Strings(1125) formatted with the caller's
                            ' login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failed CLng, CInt or CBool conversions and missing argument positions end here.
            ' Changes made to the entry list before the failure are not undone.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes a cashier. On non-API terminals the GUID is MyCommand(1) and no reply is sent. On
    ''' API_Engine terminals the GUID is MyCommand(2), MyCommand(1) is echoed, and WAITER True is
    ''' sent even when no cashier matches. Only the non-API path records a DeletedMasterInfo, sets
    ''' NeedToUpdate_Params and NeedToResend_Masters, and removes a linked network-activity master.
    ''' </summary>
    Friend Sub Service_REMOVE_CASHIER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim SCINFO As CashierInfo = FindCashierIndexFromGUID(CLng(MyCommand(1)))
                            If Not IsNothing(SCINFO) Then
                                ' The log name falls back to the login when CashierFIO has three
                                ' characters or fewer.
                                WriteActionLog(InitiatorAction.CashierRemove, InitiatorType.Cashier, CIND.GUID, SCINFO.GUID, 0, If(SCINFO.CashierFIO.Length > 3, SCINFO.CashierFIO, SCINFO.CashierLogin), "", "")
                                ' GUID and PublicName are taken before the cashier leaves the
                                ' list.
                                MyParams.DeletedMasters.Add(New DeletedMasterInfo(SCINFO.GUID, SCINFO.PublicName))
                                NeedToUpdate_Params = True
                                MyParams.CashiersList.Remove(SCINFO)
                                NeedToResend_Cashiers = True
                                Try
                                    ' Closes the stream and then the socket of every terminal
                                    ' whose ParentCashierGUID is this cashier. A failure stops the
                                    ' remaining closes and is only logged; the removal itself
                                    ' carries on.
                                    For i = ConnectedTerminals.Count - 1 To 0 Step -1
                                        If ConnectedTerminals(i).ParentCashierGUID = SCINFO.GUID Then
                                            ConnectedTerminals(i).Tclient.GetStream.Close()
                                            ConnectedTerminals(i).Tclient.Close()
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                CheckAdminCashiers()
                                ' The GUID is passed through CLng, so only its numeric form is
                                ' placed in the SQL text.
                                AddToSQLStack("DELETE FROM `cashiers` WHERE `guid` = '" & CLng(MyCommand(1)) & "';", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                ' A linked master is kept but has CreateLinkedCashier cleared.
                                If SCINFO.MasterGUID > 0 Then
                                    Dim ML As MasterInfo = FindMasterFromGUID(SCINFO.MasterGUID)
                                    If Not IsNothing(ML) Then
                                        ML.CreateLinkedCashier = False
                                        NeedToResend_Masters = True
                                    End If
                                End If
                                ' Unlike the master, a linked network-activity master is removed
                                ' from MyParams.NetActivityMasters entirely.
                                If SCINFO.NetMasterGUID > 0 Then
                                    Dim NML As NetActivityMasterInfo = FindNetworkActivityMasterFromGUID(SCINFO.NetMasterGUID)
                                    If Not IsNothing(NML) Then
                                        MyParams.NetActivityMasters.Remove(NML)
                                        NeedToResend_NetActivityMasters = True
                                    End If
                                End If
                            End If
                        Else
                            ' The API path queues the SQL delete before logging and removal, and
                            ' it leaves masters in place apart from clearing CreateLinkedCashier.
                            Dim SCINFO As CashierInfo = FindCashierIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(SCINFO) Then
                                AddToSQLStack("DELETE FROM `cashiers` WHERE `guid` = '" & CLng(MyCommand(2)) & "';", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                WriteActionLog(InitiatorAction.CashierRemove, InitiatorType.CashierAPI, CIND.GUID, SCINFO.GUID, 0, If(SCINFO.CashierFIO.Length > 3, SCINFO.CashierFIO, SCINFO.CashierLogin), "", "")
                                MyParams.CashiersList.Remove(SCINFO)
                                NeedToResend_Cashiers = True
                                Try
                                    For i = ConnectedTerminals.Count - 1 To 0 Step -1
                                        If ConnectedTerminals(i).ParentCashierGUID = SCINFO.GUID Then
                                            ConnectedTerminals(i).Tclient.GetStream.Close()
                                            ConnectedTerminals(i).Tclient.Close()
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                CheckAdminCashiers()
                                If SCINFO.MasterGUID > 0 Then
                                    Dim ML As MasterInfo = FindMasterFromGUID(SCINFO.MasterGUID)
                                    If Not IsNothing(ML) Then
                                        ML.CreateLinkedCashier = False
                                    End If
                                End If
                            End If
                            ' Sent whether or not a cashier was found.
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                        End If
                    ElseIf ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' Non-API callers without permission get no reply at all.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                    ' Runs for every caller with a CashierInfo, including those refused by the
                    ' permission check, so the web config and the tariff and group updates are
                    ' redone even when nothing changed.
                    NeedToResend_Cashiers = True
                    WriteWEBConfig(True)
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Adds a cashier or, for non-API terminals, replaces one. Non-API: MyCommand(1) is cashier
    ''' XML; a GUID already in CashiersList replaces that cashier at the same index, any other GUID
    ''' is appended, and no reply is sent. API_Engine: MyCommand(2) is the login, MyCommand(3) goes
    ''' to the constructor and also to Comment, and MyCommand(4) is the enabled flag.
    ''' </summary>
    Friend Sub Service_ADD_CASHIER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim SXML As New Xml.XmlDocument
                            SXML.LoadXml(MyCommand(1))
                            ' When this yields Nothing, the command ends with no change and no
                            ' reply.
                            Dim NCLSS As CashierInfo = SLC2.GetCashierFromXML(SXML.FirstChild, False, 999)
                            If Not IsNothing(NCLSS) Then
                                Dim s1 As CashierInfo = FindCashierIndexFromGUID(NCLSS.GUID)
                                If IsNothing(s1) Then
                                    ' A loopback MySQL host, compared without case, is swapped for
                                    ' WEB_CapIP when that value is longer than five characters;
                                    ' otherwise the configured host is kept. The next line applies
                                    ' the same rule to the NetFlow host.
                                    Dim MySQLSrv As String = If((MyParams.MySQLSrv.ToLower = "localhost" Or MyParams.MySQLSrv.ToLower = "127.0.0.1") And MyParams.WEB_CapIP.Length > 5, MyParams.WEB_CapIP, MyParams.MySQLSrv)
                                    Dim MySQLSrv_NetFlow As String = If((MyParams.MySQLSrv_NetFlow.ToLower = "localhost" Or MyParams.MySQLSrv_NetFlow.ToLower = "127.0.0.1") And MyParams.WEB_CapIP.Length > 5, MyParams.WEB_CapIP, MyParams.MySQLSrv_NetFlow)
                                    ' PersonalParams layout is host||port||NetFlow host||NetFlow
                                    ' port; only newly added cashiers get it, not replaced ones.
                                    NCLSS.PersonalParams = MySQLSrv & "||" & CStr(MyParams.MySQL_Port) & "||" & MySQLSrv_NetFlow & "||" & CStr(MyParams.MySQL_Port_NetFlow)

                                    AddStandartTools(NCLSS)
                                    MyParams.CashiersList.Add(NCLSS)
                                    NCLSS.ProcessCashierGroups()
                                    WriteActionLog(InitiatorAction.CashierAdd, InitiatorType.Cashier, CIND.GUID, NCLSS.GUID, 0, If(NCLSS.CashierFIO.Length > 3, NCLSS.CashierFIO, NCLSS.CashierLogin), "", "")
                                    CheckAdminCashiers()
                                    UpdateCashierInWEB(NCLSS)
                                Else
                                    ' InitialColumnsParams are carried over from the replaced
                                    ' object; all other values come from the XML.
                                    NCLSS.InitialColumnsParams = s1.InitialColumnsParams
                                    Dim I As Integer = MyParams.CashiersList.IndexOf(s1)
                                    ' The log uses the old cashier's name, so a rename records the
                                    ' previous name.
                                    WriteActionLog(InitiatorAction.CashierEdit, InitiatorType.Cashier, CIND.GUID, NCLSS.GUID, 0, If(s1.CashierFIO.Length > 3, s1.CashierFIO, s1.CashierLogin), "", "")
                                    MyParams.CashiersList(I) = NCLSS
                                    CheckAdminCashiers()
                                    UpdateCashierInWEB(NCLSS)
                                    NCLSS.ProcessCashierGroups()
                                    ' NeedToResend_Permissions is set to the edited cashier's
                                    ' GUID.
                                    NeedToResend_Permissions = NCLSS.GUID
                                End If
                                NeedToResend_Cashiers = True
                                WriteWEBConfig(True)
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                        Else
                            ' Login uniqueness is checked with = against every cashier before
                            ' anything is built. A match gets WAITER_BAD, and the jump skips the
                            ' success reply.
                            For n = MyParams.CashiersList.Count - 1 To 0 Step -1
                                If MyParams.CashiersList(n).CashierLogin = MyCommand(2) Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Cashier with login '{0}' already exist!", MyCommand(2))})
                                    GoTo GO_SKIP
                                End If
                            Next
                            Dim DeletedMastersInfo As New List(Of String)
                            ' The third argument is a '||'-separated run of False values, and the
                            ' other arguments are empty, zero or new lists.
                            Dim N1 As New CashierInfo(MyCommand(2), MyCommand(3), "False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||", DeletedMastersInfo, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
                            If Not IsNothing(N1) Then
                                N1.Comment = MyCommand(3)
                                ' A MyCommand(4) that is not a Boolean throws here, before the
                                ' cashier joins the list.
                                N1.Enabled = CBool(MyCommand(4))
                                AddStandartTools(N1)
                                N1.ProcessCashierGroups()
                                MyParams.CashiersList.Add(N1)
                                WriteActionLog(InitiatorAction.CashierAdd, InitiatorType.CashierAPI, CIND.GUID, N1.GUID, 0, If(N1.CashierFIO.Length > 3, N1.CashierFIO, N1.CashierLogin), "", "")
                                Dim CQ As New List(Of String)
                                Dim CList As New List(Of Object)
                                Dim LInt As New List(Of Integer)
                                ' Count - 1 is the index of the cashier just appended, so the SQL
                                ' built is for N1; only the first statement in CQ is queued.
                                NW.MakeCashierString(MyParams.CashiersList.Count - 1, CList, LInt, CQ, True)
                                If CQ.Count > 0 Then
                                    AddToSQLStack(CQ.Item(0), False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                End If
                                NeedToResend_Cashiers = True
                                WriteWEBConfig(True)
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), CStr(True)})
                        End If
                    ElseIf ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
' Target of the duplicate-login jump; it sits inside the Try, so the method just ends.
GO_SKIP:
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

End Module
End Namespace
