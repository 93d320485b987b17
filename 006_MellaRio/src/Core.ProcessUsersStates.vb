' Merges a batch of delimited client-state records into the shared client list UsersArray. Each
' record is split by DVD and matched to a User by its short GUID. If no User matches, one is
' created, subject to a de-duplication window during the initial load and a ten-minute
' recently-deleted list after it. The record is then copied field by field onto that User under a
' lock on it. Records with fewer than 30 fields update only IP_MAC entries, uptimes, custom fields
' and friendly-access time. Longer records also rewrite billing, personal data, services, payments
' and plans. FirstUserState, UsrsGUID, PrevListRef and MainFRM.ForceRefillList carry state across
' batches and drive throttled list refills.
Partial Module Core
    Partial Class UsrParamsParse
        ''' <summary>
        ''' Processes EndPos records. Each record is read from the UserStateItem attribute of
        ''' USR_States_Node_Ext(i), or, when ForceAddString is given, that same string is used on
        ''' every one of the EndPos passes. Each outer iteration handles one record on its own, and
        ''' a failure inside a record is logged before the loop moves on. Nothing is returned: all
        ''' results land in UsersArray, in the matched User objects and in the shared flags.
        ''' </summary>
        Friend Sub ProcessUsersStates(ByVal EndPos As Integer, Optional ByVal ForceAddString As String = Nothing)
            Dim NewUpdCode As String
            Try
                ' When NoUpdateUsers is set, the whole batch is dropped before any shared state is
                ' touched, including ClientsReadEnded and the ping time below.
                If NoUpdateUsers Then Exit Sub
                ' These two writes happen before the loop, so they hold for every batch that
                ' passes the NoUpdateUsers check, even one with EndPos of zero or one whose
                ' records all fail.
                ClientsReadEnded = True
                SVC_Connector.LastPingTimeExt = Now
                ' The initial-load phase ends once UsersArray holds at least USERS_TOTAL clients
                ' and USERS_TOTAL is positive. Example: USERS_TOTAL = 800 with 800 loaded clears
                ' FirstUserState. With USERS_TOTAL = 0 this check never clears it, and only the
                ' count test after a new client is added can do so.
                If UsersArray.Count >= USERS_TOTAL And USERS_TOTAL > 0 Then
                    FirstUserState = False

                    ' RefreshedListAfterLoad limits the full list refill requested here to one
                    ' time, on the first batch after the load completes; later batches skip it.
                    If Not RefreshedListAfterLoad Then
                        RefreshedListAfterLoad = True
                        If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                    End If

                End If
                ' EndPos is an exclusive bound: records 0 to EndPos - 1 are processed, and zero or
                ' a negative value processes none.
                For i As Integer = 0 To EndPos - 1
                    Dim userparam = ""
                    ' A node that is Nothing, or a node without the UserStateItem attribute,
                    ' leaves userparam empty. The length check below then skips the record without
                    ' error.
                    If IsNothing(ForceAddString) Then
                        Dim par = USR_States_Node_Ext(i)
                        If Not IsNothing(par) Then
                            If Not IsNothing(par.Attributes("UserStateItem")) Then
                                userparam = par.Attributes("UserStateItem").Value
                            End If
                        End If
                    Else
                        ' With ForceAddString the node list is not consulted at all, so the same
                        ' text is applied once per pass.
                        userparam = ForceAddString
                    End If

                    Try
                        ' Length is used as a Boolean: any non-zero length counts as True, so only
                        ' an empty record is skipped.
                        If userparam.Length Then
                            Dim Add As Boolean = False
                            ' Fields are positional after splitting on DVD. data(0) is the short
                            ' GUID in both layouts. The number passed to the lookup comes from
                            ' data(6) in a short record (fewer than 30 fields) and from data(123)
                            ' in a full one. A non-numeric data(0) throws during the implicit
                            ' conversion, and the whole record is logged and skipped by the
                            ' per-record handler.
                            Dim data() As String = userparam.Split(DVD)
                            Dim ShortGUID As Long = data(0)
                            Dim Num As Integer = If(data.Length < 30, data(6), data(123))
                            Dim User As User = Nothing
                            ' CheckRecentlyUser decides per GUID whether the record is ignored;
                            ' Continue For moves straight to the next record.
                            If CheckRecentlyUser(ShortGUID) Then Continue For
                            ' After the initial load, or when UsersArray is within 16 of
                            ' USERS_TOTAL, every record is looked up. During the load the lookup
                            ' runs only while fewer than 512 clients are held. Past that point a
                            ' record is treated as new without searching, and duplicates are
                            ' caught only by the UsrsGUID window below. Example: USERS_TOTAL =
                            ' 10000 with 3000 loaded skips the lookup; 9990 loaded exceeds 9984
                            ' and looks up again.
                            If Not FirstUserState Or (USERS_TOTAL > 0 And UsersArray.Count > USERS_TOTAL - 16) Then
                                User = FindIndexCore.FindUSRindexFromShortGUID(ShortGUID, Num, False, False)
                            Else
                                ' During the load, when USERS_TOTAL is zero or the array is still
                                ' far from full, only the first 512 clients are checked against
                                ' existing entries.
                                If UsersArray.Count < 512 Then
                                    User = FindIndexCore.FindUSRindexFromShortGUID(ShortGUID, Num, False, False)
                                End If
                            End If
                            ' When no User was found, what happens depends on the phase. During
                            ' the initial load the GUID passes through a de-duplication window
                            ' before a new client is created. After the load, a second lookup with
                            ' -1 in place of Num is tried first.
                            If IsNothing(User) Then
                                Try
                                    If FirstUserState Then
                                        ' UsrsGUID holds GUIDs recently created during the load.
                                        ' Once it passes 100 entries the oldest 16 are dropped
                                        ' (101 becomes 85 before the add), so duplicates are
                                        ' recognised only within that sliding window. A GUID
                                        ' already present skips the record. Continue For leaves
                                        ' the SyncLock, which releases the lock.
                                        SyncLock UsrsGUID
                                            If UsrsGUID.Count > 100 Then UsrsGUID.RemoveRange(0, 16)
                                            If UsrsGUID.IndexOf(ShortGUID) >= 0 Then Continue For
                                            UsrsGUID.Add(ShortGUID)
                                        End SyncLock
                                        ' Throttles list refills while clients stream in: 500 ms
                                        ' by default, 1000 ms above 5000 clients and 2000 ms above
                                        ' 15000. A count of exactly 5000 or 15000 matches neither
                                        ' branch and keeps 500 ms. With 12000 clients, a refill is
                                        ' requested at most once per second, however many records
                                        ' arrive.
                                        Dim NewListTime As Integer = 500
                                        If UsersArray.Count > 5000 And UsersArray.Count < 15000 Then
                                            NewListTime = 1000
                                        ElseIf UsersArray.Count > 15000 Then
                                            NewListTime = 2000
                                        End If
                                        ' PrevListRef is shared across calls, so the throttle
                                        ' spans batches. For example, a new client arriving 300 ms
                                        ' after the last request does not trigger another one at
                                        ' the default interval.
                                        If (Now - PrevListRef).TotalMilliseconds > NewListTime Then
                                            If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                                            PrevListRef = Now
                                        End If
                                    Else
                                        ' A match here jumps past creation straight to the field
                                        ' copy, so an existing client is updated instead of being
                                        ' duplicated.
                                        User = FindIndexCore.FindUSRindexFromShortGUID(ShortGUID, -1, False, False)
                                        If Not IsNothing(User) Then GoTo UserFound
                                    End If

                                    ' The new User receives only its short GUID before the
                                    ' deletion check. If that check skips the record, this object
                                    ' is dropped without ever entering UsersArray.
                                    User = New User
                                    User.Autorize.ShortGUID = ShortGUID
                                    ' After the load, a GUID deleted within the last 10 minutes is
                                    ' not recreated from an incoming record. The list is scanned
                                    ' from the end so that RemoveAt on an expired entry never
                                    ' shifts an entry still to be visited. Expired entries are
                                    ' pruned even when nothing matches. An exception in this scan
                                    ' is swallowed, and creation proceeds.
                                    If Not FirstUserState Then

                                        Try
                                            SyncLock RecentlyDeletedList
                                                For i2 As Integer = RecentlyDeletedList.Count - 1 To 0 Step -1
                                                    Dim item = RecentlyDeletedList(i2)
                                                    If (Now - item.ActionDate).TotalMinutes > 10 Then
                                                        RecentlyDeletedList.RemoveAt(i2)
                                                    Else
                                                        ' GoTo Skip leaves the SyncLock and the enclosing
                                                        ' Try blocks and lands just before Next, so nothing
                                                        ' from this record is stored.
                                                        If item.GUID = User.Autorize.ShortGUID Then GoTo Skip
                                                    End If
                                                Next
                                            End SyncLock
                                        Catch ex As Exception

                                        End Try
                                    End If
                                    ' Add marks that this pass created the client, for the refill
                                    ' request at the end of the record. InitNewSearchUser runs
                                    ' before UsersArray.Add, so the User enters the array already
                                    ' initialised.
                                    Add = True
                                    InitNewSearchUser(User)
                                    UsersArray.Add(User)
                                    ' Reaching USERS_TOTAL through additions ends the initial-load
                                    ' phase mid-batch. The remaining records in the same batch
                                    ' then follow the after-load lookup and deletion rules.
                                    If UsersArray.Count >= USERS_TOTAL Then FirstUserState = False
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)
                                End Try
                            End If
UserFound:
                            ' Everything below writes the matched or new User under a lock on that
                            ' object, so other code locking the same User sees the record either
                            ' before or after it is applied. User is still Nothing here when
                            ' creation threw, and then the record changes nothing.
                            If Not IsNothing(User) Then
                                SyncLock User
                                    With User
                                        ' Short layout (fewer than 30 fields). data(1) holds
                                        ' IP_MAC entries, data(2) the last-active time, data(3)
                                        ' uptimes, data(4) custom fields and data(5)
                                        ' friendly-access seconds. Billing and personal data keep
                                        ' their previous values.
                                        If data.Length < 30 Then
                                            Try

                                                Dim L As Integer = 0
                                                ' An empty data(1) leaves the IP_MAC list exactly as
                                                ' it was, neither resized nor rewritten.
                                                If data(1).Length > 0 Then

                                                    ' data(1) is split on /|\ and the last piece is
                                                    ' taken as an empty tail, so L = Length - 2 is the
                                                    ' highest index to fill. The two loops resize IP_MAC
                                                    ' to exactly L + 1 entries, appending placeholders
                                                    ' or removing surplus entries from the end. Example:
                                                    ' three entry strings plus the tail give 4 pieces,
                                                    ' so L = 2, and a list of 1 grows to 3.
                                                    Dim ips() As String = Split(data(1), "/|\")
                                                    L = ips.Length - 2
                                                    ' Both loops do nothing when the list already has L
                                                    ' + 1 entries. New placeholders receive this User as
                                                    ' their last constructor argument.
                                                    For ip = .Autorize.IP_MAC.Count - 1 To L - 1
                                                        .Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, User))
                                                    Next
                                                    For ip As Integer = .Autorize.IP_MAC.Count - 1 To L + 1 Step -1
                                                        .Autorize.IP_MAC.RemoveAt(ip)
                                                    Next

                                                    ' Entries are written from the highest index down:
                                                    ' the first piece lands in IP_MAC(L) and the last
                                                    ' non-empty one in IP_MAC(0). Pieces with 8 or fewer
                                                    ' parts, such as the empty tail, are skipped but
                                                    ' still decrement L, which keeps later pieces
                                                    ' aligned with their indexes.
                                                    For Each ipstring In ips
                                                        Dim e = Split(ipstring, "/\")
                                                        If e.Length > 8 Then
                                                            Try
                                                                ' Each piece is split on /\ into a fixed order of
                                                                ' parts: two current values, six traffic counters,
                                                                ' the PPP address, login and password, then address,
                                                                ' MAC, comment, flag, GUID, caller ID, two dates and
                                                                ' Acc_index. The traffic counters go through the
                                                                ' decimal-separator swap before assignment.
                                                                With .Autorize.IP_MAC(L)
                                                                    .CurRx = e(0)
                                                                    .CurTx = e(1)
                                                                    .CurDayTraffic = e(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurDayTrafficOut = e(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurMonthTraffic = e(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurMonthTrafficOut = e(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .Traffic = e(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .TrafficOut = e(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .PPP_IP = e(8)
                                                                    ' Index 0 carries the client's main credentials,
                                                                    ' which are written to User.Autorize. Every other
                                                                    ' entry keeps its login and password in its own
                                                                    ' AdditionalCrendential.
                                                                    If L = 0 Then
                                                                        User.Autorize.Login = e(9)
                                                                        User.Autorize.Pass = e(10)
                                                                    Else
                                                                        .AdditionalCrendential.Login = e(9)
                                                                        .AdditionalCrendential.Pass = e(10)
                                                                    End If
                                                                    .IP = e(11)
                                                                    .MAC = e(12)
                                                                    .Comment = e(13)
                                                                    .IsWhiteIP = e(14)
                                                                    ._GUID = e(15)
                                                                    .CallerID = e(16)
                                                                    .CreationDate = DateFromBinary(e(17))
                                                                    .LastActiveTime = DateFromBinary(e(18))
                                                                    .Acc_index = e(19)
                                                                End With
                                                            Catch ex As Exception
                                                                ErrorToLog(ex, "", False, False)
                                                            End Try
                                                        End If
                                                        L -= 1
                                                    Next
                                                End If

                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)

                                            End Try
                                            ' In the short layout the last-active time is taken
                                            ' from data(2). The full layout reads it from data(5),
                                            ' and only when that field is non-empty.
                                            .ActiveState.LastActiveTime = DateFromBinary(data(2))
                                            ' data(3) holds PPP uptimes separated by *, matched in
                                            ' reverse: piece i2 goes to IP_MAC(Count - 1 - i2).
                                            ' With two entries, piece 0 sets IP_MAC(1) and piece 1
                                            ' sets IP_MAC(0). Pieces that are absent or
                                            ' non-numeric leave that entry's uptime unchanged.
                                            If data(3).Length Then
                                                Dim L() As String = data(3).Split("*")
                                                For i2 As Integer = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    If L.Length > i2 AndAlso IsNumeric(L(i2)) Then
                                                        Dim delta = (DateFromBinary(L(i2)) - .Autorize.IP_MAC(.Autorize.IP_MAC.Count - 1 - i2).PPP_Uptime).Ticks
                                                        .Autorize.IP_MAC(.Autorize.IP_MAC.Count - 1 - i2).PPP_Uptime = DateFromBinary(L(i2))
                                                    End If
                                                Next
                                            End If
                                            Try
                                                Dim CurPayments As New List(Of Long)
                                                ' data(4) lists custom fields as GUID*value pairs
                                                ' separated by /\. Pieces without * are ignored. A
                                                ' failure in one pair is logged, and the next pair
                                                ' is still read.
                                                Dim items() As String = Split(data(4), "/\")
                                                For Each items2 In items
                                                    Dim F() As String = items2.Split("*")
                                                    If F.Length > 1 Then
                                                        Try
                                                            Dim FldGUID As Long = F(0)
                                                            CurPayments.Add(FldGUID)
                                                            Dim FieldVal As Object = ""
                                                            Dim firstSpeedTraffic As Settings.SpeedFieldInfo = Nothing
                                                            Dim firstTrafficTraffic As Settings.TrafficFieldInfo = Nothing
                                                            ' A field the client already has is updated in place
                                                            ' according to its type; the value text may itself
                                                            ' be split on ||. GoTo Skip3 then bypasses the
                                                            ' new-field code.
                                                            For i3 As Integer = 0 To .PersonalInfo.Fields.Count - 1
                                                                If .PersonalInfo.Fields(i3).FieldGUID = FldGUID Then
                                                                    Dim FieldType = .PersonalInfo.Fields(i3).FieldType
                                                                    ' Speed values carry six ||-separated parts: two
                                                                    ' dates followed by four values. An existing
                                                                    ' SpeedField object is updated in place, so other
                                                                    ' references to it see the new data. Otherwise a new
                                                                    ' object is built.
                                                                    If FieldType = FieldTypeInfo.Speed Then
                                                                        Dim Dat() As String = Split(F(1), "||")
                                                                        FieldVal = New String() {""}
                                                                        If IsNothing(.PersonalInfo.Fields(i3).SpeedField) Then
                                                                            firstSpeedTraffic = New Settings.SpeedFieldInfo(DateFromBinary(Dat(0)), DateFromBinary(Dat(1)), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                        Else
                                                                            firstSpeedTraffic = .PersonalInfo.Fields(i3).SpeedField
                                                                            .PersonalInfo.Fields(i3).SpeedField.RxDate = DateFromBinary(Dat(0))
                                                                            .PersonalInfo.Fields(i3).SpeedField.TxDate = DateFromBinary(Dat(1))
                                                                            .PersonalInfo.Fields(i3).SpeedField.RxTraf = Dat(2)
                                                                            .PersonalInfo.Fields(i3).SpeedField.TxTraf = Dat(3)
                                                                            .PersonalInfo.Fields(i3).SpeedField.CurRx = Dat(4)
                                                                            .PersonalInfo.Fields(i3).SpeedField.CurTx = Dat(5)
                                                                        End If
                                                                    ElseIf FieldType = FieldTypeInfo.Traffic Then
                                                                        Dim Dat() As String = Split(F(1), "||")
                                                                        FieldVal = New String() {""}
                                                                        If IsNothing(.PersonalInfo.Fields(i3).SpeedField) Then
                                                                            firstTrafficTraffic = New Settings.TrafficFieldInfo(Dat(0), Dat(1), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                        Else
                                                                            .PersonalInfo.Fields(i3).TrafField.CurDayTraffic = Dat(0)
                                                                            .PersonalInfo.Fields(i3).TrafField.CurDayTrafficOut = Dat(1)
                                                                            .PersonalInfo.Fields(i3).TrafField.CurMonthTraffic = Dat(2)
                                                                            .PersonalInfo.Fields(i3).TrafField.CurMonthTrafficOut = Dat(3)
                                                                            .PersonalInfo.Fields(i3).TrafField.Traffic = Dat(4)
                                                                            .PersonalInfo.Fields(i3).TrafField.TrafficOut = Dat(5)
                                                                        End If
                                                                    ElseIf FieldType = FieldTypeInfo.DateValue Then
                                                                        ' A DateValue that is not numeric leaves FieldVal as
                                                                        ' an empty string. A NumValue is tested only after
                                                                        ' the separator swap, and a non-numeric one becomes
                                                                        ' 0.
                                                                        If IsNumeric(F(1)) Then FieldVal = DateFromBinary(F(1))
                                                                    ElseIf FieldType = FieldTypeInfo.NumValue Then
                                                                        F(1) = F(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                        If IsNumeric(F(1)) Then FieldVal = CDec(F(1)) Else FieldVal = 0
                                                                    ElseIf FieldType = FieldTypeInfo.Master Then
                                                                        ' Master values need exactly two ||-separated parts
                                                                        ' with a numeric first part, giving {Long, text}.
                                                                        ' Any other shape leaves FieldVal as an empty
                                                                        ' string.
                                                                        Dim Dat() As String = Split(F(1), "||")
                                                                        If Dat.Length = 2 Then
                                                                            If IsNumeric(Dat(0)) Then
                                                                                FieldVal = New System.Object() {CLng(Dat(0)), Dat(1)}
                                                                            End If
                                                                        End If
                                                                    ElseIf FieldType = FieldTypeInfo.File Or FieldType = FieldTypeInfo.Stock Then
                                                                        ' File and Stock values become {text, Long} with two
                                                                        ' parts, or {text, Long, Decimal} with three; the
                                                                        ' third part goes through the decimal swap first.
                                                                        ' Any other shape, or a non-numeric number part,
                                                                        ' stores an empty string.
                                                                        Dim Dat() As String = Split(F(1), "||")
                                                                        If Dat.Length = 2 Then
                                                                            If IsNumeric(Dat(1)) Then
                                                                                FieldVal = New System.Object() {Dat(0), CLng(Dat(1))}
                                                                            End If
                                                                        ElseIf Dat.Length = 3 Then
                                                                            Dat(2) = Dat(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                            If IsNumeric(Dat(1)) And IsNumeric(Dat(2)) Then
                                                                                FieldVal = New System.Object() {Dat(0), CLng(Dat(1)), CDec(Dat(2))}
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' Every other field type stores the raw text
                                                                        ' unchanged.
                                                                        FieldVal = F(1)
                                                                    End If
                                                                    ' SpeedField and TrafField are overwritten with
                                                                    ' whatever the chosen branch built. For the
                                                                    ' DateValue, NumValue, Master, File, Stock and
                                                                    ' plain-text branches, both therefore end as
                                                                    ' Nothing.
                                                                    .PersonalInfo.Fields(i3).FieldValue = FieldVal
                                                                    .PersonalInfo.Fields(i3).SpeedField = firstSpeedTraffic
                                                                    .PersonalInfo.Fields(i3).TrafField = firstTrafficTraffic
                                                                    GoTo Skip3
                                                                End If
                                                            Next

                                                            ' For a GUID the client lacks, the type is resolved
                                                            ' first by FindFieldTypeFromXML. If that gives
                                                            ' Unknown, the type is taken from the field
                                                            ' definition returned by FindFields. A type that is
                                                            ' still Unknown adds nothing.
                                                            Dim FieldTp As FieldTypeInfo = FindIndexCore.FindFieldTypeFromXML(F(0))

                                                            If FieldTp = FieldTypeInfo.Unknown Then
                                                                Dim FoundField As Settings.Fields = FindIndexCore.FindFields(F(0), -1)
                                                                If Not IsNothing(FoundField) Then FieldTp = FoundField.FieldType
                                                            End If
                                                            If Not FieldTp = FieldTypeInfo.Unknown Then
                                                                Dim NewField As User.PersonalInfo2.FieldsAndValues
                                                                ' Only Speed and Traffic fields are created from a
                                                                ' short record. Any other type reaches Continue For,
                                                                ' which moves on to the next GUID*value pair, not to
                                                                ' the next record. With fewer than six ||-parts the
                                                                ' field is still added, but without its helper
                                                                ' object.
                                                                If FieldTp = FieldTypeInfo.Speed Then
                                                                    Dim Dat() As String = Split(F(1), "||")
                                                                    FieldVal = New String() {""}
                                                                    If Not Dat.Length < 6 Then
                                                                        firstSpeedTraffic = (New Settings.SpeedFieldInfo(DateFromBinary(Dat(0)), DateFromBinary(Dat(1)), Dat(2), Dat(3), Dat(4), Dat(5)))
                                                                    End If
                                                                ElseIf FieldTp = FieldTypeInfo.Traffic Then
                                                                    Dim Dat() As String = Split(F(1), "||")
                                                                    FieldVal = New String() {""}
                                                                    If Not Dat.Length < 6 Then
                                                                        firstTrafficTraffic = (New Settings.TrafficFieldInfo(Dat(0), Dat(1), Dat(2), Dat(3), Dat(4), Dat(5)))
                                                                    End If
                                                                Else
                                                                    Continue For
                                                                End If

                                                                ' The new field holds an empty-string array as its
                                                                ' value; the measured data lives in the attached
                                                                ' SpeedField or TrafField.
                                                                NewField = New User.PersonalInfo2.FieldsAndValues(FldGUID, FieldVal, FieldTp)
                                                                NewField.SpeedField = firstSpeedTraffic
                                                                NewField.TrafField = firstTrafficTraffic
                                                                .PersonalInfo.Fields.Add(NewField)
                                                            End If
Skip3:
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", True, False)
                                                        End Try
                                                    End If
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)
                                            End Try
                                            ' data(5) is a count of remaining seconds, turned into
                                            ' a local end time at the moment of processing: "3600"
                                            ' gives one hour after this line runs. A non-numeric
                                            ' value throws here, outside any inner Try. The record
                                            ' is then logged by the per-record handler, and fields
                                            ' already written keep their new values.
                                            .Billing.FriendlyAccessEndTime = Now.AddSeconds(data(5))

                                            ' Continue For ends this record here; the full-format
                                            ' part below is not run for a short-format record.
                                            Continue For
                                        End If

                                        ' Full layout. Each group of fields sits in its own Try,
                                        ' so a bad field ends only its group: fields already
                                        ' assigned in that group stay, and later groups still run.
                                        ' An index past the end of data throws
                                        ' IndexOutOfRangeException and is logged the same way.
                                        Try

                                            ' Money is parsed with CSng after the separator swap.
                                            ' Its value is copied into MoneyAccountObj near the
                                            ' end of the record.
                                            .Billing.Money = CSng(data(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            .ActiveState.Connected = data(3)
                                            ' The activity list is cleared and rebuilt from
                                            ' *-separated pieces. Non-numeric pieces, including
                                            ' the single empty piece from an empty data(4), are
                                            ' dropped.
                                            .ActiveState.LastActivityTiksGUID.Clear()
                                            For Each t In data(4).Split("*")
                                                If IsNumeric(t) Then .ActiveState.LastActivityTiksGUID.Add(t)
                                            Next
                                            ' A remote console's record leaves the time empty: the
                                            ' previous time stays.
                                            If data(5).Length > 0 Then .ActiveState.LastActiveTime = DateFromBinary(data(5))

                                            .ActiveState.HostName = data(6)
                                            .ActiveState.ConnectedAgent = data(7)
                                            .ActiveState.DaysToStop3 = data(8)
                                            .Billing.AutoPromisePay = data(9)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try

                                            ' data(13) is written to CreationDate here and again
                                            ' from data(135) further down, so the later field wins
                                            ' when both groups succeed.
                                            .Billing.BurstProz = data(11)
                                            .Billing.BurstTime = data(12)
                                            .Billing.CreationDate = DateFromBinary(data(13))
                                            .Billing.DelayedPayStartIn = DateFromBinary(data(14))
                                            .Billing.FeeDate = DateFromBinary(data(15))
                                            .Billing.FeeTime = DateFromBinary(data(16))
                                            ' A group GUID equal to NullGroup.GUID selects
                                            ' NullGroup directly. Any other GUID is looked up with
                                            ' data(124) as the second argument, and when nothing
                                            ' is found the current group is kept.
                                            If CLng(data(17)) <> NullGroup.GUID Then
                                                Dim Gr = FindIndexCore.FindGroupIndexFromGUID(CLng(data(17)), data(124), Nothing)
                                                If Not IsNothing(Gr) Then .Billing.Group = Gr
                                            Else
                                                .Billing.Group = NullGroup
                                            End If
                                        Catch ex As Exception

                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try

                                            ' LanFromBallance is rebuilt from /\-separated
                                            ' number*text pairs. A pair is kept only when its
                                            ' first part is numeric and its second part is
                                            ' non-empty.
                                            .Billing.LanFromBallance.Clear()
                                            Dim L() As String = Split(data(18), "/\")
                                            For Each item In L
                                                Dim l2() As String = item.Split("*")
                                                If l2.Length > 1 Then
                                                    If IsNumeric(l2(0)) And l2(1).Length > 0 Then
                                                        .Billing.LanFromBallance.Add(New User.BillingInfo.LansAndTiks(l2(0), l2(1)))
                                                    End If
                                                End If
                                            Next

                                            .Billing.MasterGUID = data(19)
                                            .Billing.NextTarif = data(20)
                                            .Billing.NextTarifChangeDate = DateFromBinary(data(21))
                                            .Billing.PersonalCredit = data(22).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.PersonalCreditAlgoritm = data(23)
                                            .Billing.PersonalFee = data(24).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.PersonalFeeAlgoritm = data(25)
                                            .Billing.PersonalGuarantieedSpeed = data(26).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.PersonalGuarantieedType = data(27)

                                        Catch ex As Exception

                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            ' The NullTarif GUID maps to NullTarif without a
                                            ' lookup and leaves _PrevTarifGUID untouched. Any
                                            ' other GUID is looked up with data(126). That GUID is
                                            ' stored in _PrevTarifGUID even when the lookup finds
                                            ' nothing, while PrevTarif then keeps its old value.
                                            Dim TarifGUID As Long = data(28)
                                            If TarifGUID = NullTarif.GUID Then
                                                .Billing.PrevTarif = NullTarif
                                            Else
                                                Dim tr = FindIndexCore.FindTarifIndexFromGUID(data(28), data(126))
                                                If Not IsNothing(tr) Then
                                                    .Billing.PrevTarif = tr
                                                End If
                                                .Billing._PrevTarifGUID = data(28)
                                            End If
                                            ' These two fields follow the previous-tariff code in
                                            ' the same Try, so an exception there leaves them
                                            ' unchanged.
                                            .Billing.ReservationStart = DateFromBinary(data(29))
                                            .Billing.ReservingParentGUID = data(30)

                                        Catch ex As Exception

                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            ' The current tariff is looked up first, with
                                            ' data(125). Only when that finds nothing is the GUID
                                            ' compared with NullTarif.GUID. An unknown GUID other
                                            ' than that one leaves Tarif unchanged.
                                            Dim tr2 = FindIndexCore.FindTarifIndexFromGUID(data(31), data(125))
                                            If Not IsNothing(tr2) Then
                                                .Billing.Tarif = tr2
                                            Else
                                                If CLng(data(31)) = NullTarif.GUID Then
                                                    .Billing.Tarif = NullTarif
                                                End If
                                            End If
                                            .Billing.TopRx = data(32)
                                            .Billing.TopTx = data(33)
                                            .Billing.TurboGUID = data(34)
                                            .Billing.TurboLen = data(35)
                                            .Billing.TurboStartIn = DateFromBinary(data(36))
                                            .Billing.UsePersonalGuarantieedSpeed = data(37)
                                            .Billing.UsePersonalSpeed = data(38)

                                        Catch ex As Exception

                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            .PersonalInfo.Address = data(39)
                                            .PersonalInfo.Address2 = data(40)
                                            .PersonalInfo.Bank = data(41)
                                            .PersonalInfo.BIK = data(42)
                                            .PersonalInfo.BornDate = DateFromBinary(data(43))
                                            .PersonalInfo.BornIn = data(44)
                                            .PersonalInfo.Comments = data(45)
                                            .PersonalInfo.Comments2 = data(46)
                                            .PersonalInfo.Comments3 = data(47)
                                            .PersonalInfo.Comments4 = data(48)
                                            .PersonalInfo._Contract = data(49)

                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)

                                        End Try
                                        Try

                                            .PersonalInfo.HomeTel = data(51)
                                            .PersonalInfo.Telegram = data(52)
                                            .PersonalInfo.INN = data(53)
                                            .PersonalInfo.KPP = data(54)
                                            .PersonalInfo.KS = data(55)
                                            .PersonalInfo.Mail = data(56)
                                            .PersonalInfo.MobileTel = data(57)
                                            .PersonalInfo.OGRN = data(58)
                                            .PersonalInfo.Principal = data(60)

                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)

                                        End Try
                                        Try
                                            Try

                                                .PersonalInfo.RS = data(61)
                                                .PersonalInfo.WhatsApp = data(62)
                                                .Autorize.Client = data(63)
                                                .Billing.DelayedFeeLen = data(64)
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)

                                            End Try

                                            ' data(65) lists current services as /\-separated
                                            ' pieces with the same empty-tail convention as
                                            ' IP_MAC: Max = Length - 2 is the highest index.
                                            ' CurServices is resized to Max + 1 by appending
                                            ' placeholders or removing entries from the end. An
                                            ' empty data(65) gives a single piece, so Max = -1 and
                                            ' the list is cleared.
                                            Dim d07() As String = Split(data(65), "/\")
                                            Dim Max As Integer = d07.Length - 2

                                            For N = .Billing.CurServices.Count - 1 To Max - 1
                                                Dim S As New CurServiceInfo(0, Nothing, "", 0, Now, "")
                                                If Not IsNothing(S) Then .Billing.CurServices.Add(S)
                                            Next
                                            For N = .Billing.CurServices.Count - 1 To Max + 1 Step -1
                                                Dim ServInfo As CurServiceInfo = .Billing.CurServices(N)
                                                .Billing.CurServices.Remove(ServInfo)
                                            Next
                                            Try

                                                ' Pieces are written from the highest index down, so
                                                ' the first piece fills CurServices(Max) and the
                                                ' last non-empty one fills CurServices(0). Example:
                                                ' "a/\b/\" gives Max = 1, so a fills index 1 and b
                                                ' fills index 0. Each piece splits on * into fifteen
                                                ' positional values. Empty pieces are skipped but
                                                ' still decrement Max, and Max >= 0 keeps the index
                                                ' in range.
                                                For Each ist In d07
                                                    If Max >= 0 And ist.Length > 0 Then

                                                        Dim bz() As String = ist.Split("*")

                                                        Dim CurServing As CurServiceInfo = .Billing.CurServices(Max)
                                                        If Not IsNothing(CurServing) Then
                                                            With CurServing

                                                                .DstGUID = bz(0)
                                                                .LastFeeDate = DateFromBinary(bz(1))
                                                                .CurPays = bz(2)
                                                                .PersonalFeeAlgoritm = bz(3)
                                                                .PersonalFee = bz(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                .PersonalFeePlaneDisable = bz(5)
                                                                .PersonalFeeDisableTime = DateFromBinary(bz(6))
                                                                .BlockedWithNoMoney = bz(7)
                                                                .Tag = bz(8)
                                                                .StartDate = DateFromBinary(bz(9))
                                                                .PlanedState = bz(10)
                                                                .PlanedDisableDate = DateFromBinary(bz(11))
                                                                .StockMultiplier = bz(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                .PersonalFeeDisableAtTariffChanged = bz(13)
                                                                .PayMultiplier = bz(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            End With
                                                        End If
                                                    End If
                                                    Max -= 1
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", True, False)
                                            End Try
                                            Try

                                                ' IP_MAC entries are rewritten only when data(1) is
                                                ' longer than 10 characters; a shorter value leaves
                                                ' the list as it was. Sizing, reverse filling and
                                                ' the main-credential rule follow the short layout,
                                                ' with Max reused as the index.
                                                If data(1).Length > 10 Then
                                                    Dim ips() As String = Split(data(1), "/|\")
                                                    Max = ips.Length - 2

                                                    For ip = .Autorize.IP_MAC.Count - 1 To Max - 1
                                                        .Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, User))
                                                    Next
                                                    For ip As Integer = .Autorize.IP_MAC.Count - 1 To Max + 1 Step -1
                                                        .Autorize.IP_MAC.RemoveAt(ip)
                                                    Next

                                                    For Each ipstring In ips
                                                        Dim e = Split(ipstring, "/\")
                                                        If e.Length > 8 Then
                                                            Try
                                                                With .Autorize.IP_MAC(Max)

                                                                    .CurRx = e(0)
                                                                    .CurTx = e(1)
                                                                    .CurDayTraffic = e(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurDayTrafficOut = e(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurMonthTraffic = e(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .CurMonthTrafficOut = e(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .Traffic = e(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .TrafficOut = e(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    .PPP_IP = e(8)
                                                                    If Max = 0 Then
                                                                        User.Autorize.Login = e(9)
                                                                        User.Autorize.Pass = e(10)
                                                                    Else
                                                                        .AdditionalCrendential.Login = e(9)
                                                                        .AdditionalCrendential.Pass = e(10)
                                                                    End If
                                                                    .IP = e(11)
                                                                    .MAC = e(12)
                                                                    .Comment = e(13)
                                                                    .IsWhiteIP = e(14)
                                                                    ._GUID = e(15)
                                                                    .CallerID = e(16)
                                                                    .CreationDate = DateFromBinary(e(17))
                                                                    .LastActiveTime = DateFromBinary(e(18))

                                                                    .Acc_index = e(19)
                                                                End With

                                                            Catch ex As Exception
                                                                ErrorToLog(ex, "", False, False)
                                                            End Try
                                                        End If
                                                        Max -= 1
                                                    Next
                                                End If

                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)
                                            End Try
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try
                                            ' When nothing was received and no entry existed, an
                                            ' empty placeholder is added, so a full record never
                                            ' leaves IP_MAC empty.
                                            If .Autorize.IP_MAC.Count = 0 Then
                                                .Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, User))
                                            End If
                                            ' The status flags and set values from data(66) to
                                            ' data(69) share a Try with the period dates. A bad
                                            ' value here therefore also skips the period update.
                                            .Billing.StatusON = data(66)
                                            .Billing.StatusON2 = data(67)
                                            .Billing.SetRx = data(68)
                                            .Billing.SetTx = data(69)
                                            .ActiveState.DaysToStop2 = DateFromBinary(data(70))
                                            ' A period begin more than 33333 days before now is
                                            ' treated as unset and stored as an empty Date1.
                                            ' Otherwise the same value goes into _Date1,
                                            ' _StartDate and Date1. A period end of Date.MaxValue
                                            ' likewise means unset and gives an empty Date2.
                                            Dim PeriodBegin As Date = DateFromBinary(data(72))
                                            Dim PeriodEnd As Date = DateFromBinary(data(73))
                                            If (Now - PeriodBegin).TotalDays < 33333 Then
                                                .Autorize._Date1 = PeriodBegin
                                                .Autorize._StartDate = PeriodBegin
                                                .Autorize.Date1 = PeriodBegin
                                            Else
                                                .Autorize.Date1 = ""
                                            End If
                                            If PeriodEnd <> Date.MaxValue Then
                                                .Autorize._Date2 = PeriodEnd
                                                .Autorize._StopDate = PeriodEnd
                                                .Autorize.Date2 = PeriodEnd
                                            Else
                                                .Autorize.Date2 = ""
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            ' data(74) carries the PPP uptimes with the same
                                            ' reversed mapping as the short layout: piece i2
                                            ' updates IP_MAC(Count - 1 - i2). This runs after the
                                            ' IP_MAC resize, so the mapping uses the new entry
                                            ' count.
                                            Dim u1() As String = data(74).Split("*")

                                            For i2 As Integer = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                If u1.Length > i2 Then
                                                    If IsNumeric(u1(i2)) Then
                                                        Dim delta = (DateFromBinary(u1(i2)) - .Autorize.IP_MAC(.Autorize.IP_MAC.Count - 1 - i2).PPP_Uptime).Ticks
                                                        .Autorize.IP_MAC(.Autorize.IP_MAC.Count - 1 - i2).PPP_Uptime = DateFromBinary(u1(i2))
                                                    End If
                                                End If
                                            Next

                                            .Billing.PaysInCurMonth = data(75).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            ' OldList holds one False flag per scheduled payment
                                            ' that existed before this record. An incoming payment
                                            ' that matches an existing one by GUID sets that flag.
                                            ' Afterwards every unflagged old entry is removed,
                                            ' while entries appended during the loop lie beyond
                                            ' OldList and stay. Example: three old entries,
                                            ' incoming matches for 0 and 2, plus one new entry.
                                            ' The list grows to four, then index 1 is removed,
                                            ' leaving three.
                                            Dim OldList(.Billing.ScheduledPaying.Count - 1) As Boolean
                                            ' Scheduled payments are separated by ^ and their
                                            ' parts by *. A payment needs at least five parts;
                                            ' part 3 is the GUID used for matching, and part 5,
                                            ' when present, is read as the system-payment flag.
                                            Dim ArraysData() As String = data(76).Split("^")
                                            If Not IsNothing(ArraysData) Then
                                                For Each item In ArraysData
                                                    Dim item2() As String = item.Split("*")
                                                    If item2.Length > 4 Then
                                                        Dim GUID As Integer = item2(3)
                                                        Dim ComparePlsVal As Boolean = If(item2.Length > 5, CBool(item2(5)), False)
                                                        ' Matching scans from the end. An exception while
                                                        ' handling one candidate is swallowed, and the scan
                                                        ' continues with the next index. A match copies the
                                                        ' parts onto the existing object and jumps to Skip2,
                                                        ' past the code that adds a new payment.
                                                        For i2 As Integer = .Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                            Try
                                                                Dim Schpaying = .Billing.ScheduledPaying(i2)
                                                                If Not IsNothing(Schpaying) Then
                                                                    If Schpaying.GUID = GUID Then
                                                                        ' Every part is converted into locals before any
                                                                        ' property is written, so a conversion failure
                                                                        ' throws before the matched payment is modified.
                                                                        Dim newdate As Date = DateFromBinary(item2(0))
                                                                        Dim newpaysize As Decimal = item2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                        Dim newcomment As String = item2(2)
                                                                        Dim newGUID As Integer = item2(3)
                                                                        Dim newperiod As Integer = item2(4)
                                                                        Dim NewServiceInitializer As User.BillingInfo.ScheduledPayingServiceInitializer = item2(7)
                                                                        Dim NewDstGUID As Long = item2(6)
                                                                        Dim NewServiceAct As User.BillingInfo.ScheduledPayingServiceAction = item2(8)
                                                                        Dim NewPart As Boolean = item2(9)
                                                                        Dim NewChanged As Boolean = item2(10)
                                                                        Dim NewPersonalFee As Boolean = item2(11)
                                                                        Dim PlanedPay As Decimal = item2(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                        Dim ScheduledPayingLocked As Boolean = item2(13)
                                                                        Schpaying.PayDate = DateFromBinary(item2(0))
                                                                        Schpaying.Comment = item2(2)
                                                                        Schpaying.PaySize = newpaysize
                                                                        Schpaying.PeriodType = newperiod
                                                                        Schpaying.IsSystemPayment = ComparePlsVal
                                                                        Schpaying.DstGUID = NewDstGUID
                                                                        Schpaying.SystemPayInitializer = NewServiceInitializer
                                                                        Schpaying.SystemPayAction = NewServiceAct
                                                                        Schpaying.Part = NewPart
                                                                        Schpaying.Changed = NewChanged
                                                                        Schpaying.ThisIsPersonalFee = NewPersonalFee
                                                                        Schpaying.PlannedPaySize = PlanedPay
                                                                        Schpaying.Locked = ScheduledPayingLocked
                                                                        OldList(i2) = True

                                                                        GoTo Skip2
                                                                    End If
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                        Next
                                                        ' Unmatched payments are appended. A system payment
                                                        ' uses the full constructor with parts 0 to 13, and
                                                        ' its comment and planned size are set afterwards.
                                                        ' Any other payment uses the short constructor with
                                                        ' parts 0 to 4 only.
                                                        If ComparePlsVal Then
                                                            Dim newdate As Date = DateFromBinary(item2(0))
                                                            Dim newpaysize As Decimal = item2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            Dim newcomment As String = item2(2)
                                                            Dim newGUID As Integer = item2(3)
                                                            Dim newperiod As Integer = item2(4)
                                                            Dim NewServiceInitializer As User.BillingInfo.ScheduledPayingServiceInitializer = item2(7)
                                                            Dim NewDstGUID As Long = item2(6)
                                                            Dim NewServiceAct As User.BillingInfo.ScheduledPayingServiceAction = item2(8)
                                                            Dim NewPart As Boolean = item2(9)
                                                            Dim NewChanged As Boolean = item2(10)
                                                            Dim NewPersonalFee As Boolean = item2(11)
                                                            Dim PlanedPay As Decimal = item2(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            Dim ScheduledPayingLocked As Boolean = item2(13)
                                                            Dim sch As User.BillingInfo.ScheduledPayingInfo = New User.BillingInfo.ScheduledPayingInfo(newdate, newpaysize, User,
                                                                                                                                                   newGUID, newperiod, NewServiceInitializer,
                                                                                                                                                     NewDstGUID, NewServiceAct, NewPart, NewChanged, NewPersonalFee, ScheduledPayingLocked)
                                                            If Not IsNothing(sch) Then
                                                                sch.Comment = newcomment
                                                                sch.PlannedPaySize = PlanedPay
                                                                User.Billing.ScheduledPaying.Add(sch)
                                                            End If
                                                        Else
                                                            User.Billing.ScheduledPaying.Add(New User.BillingInfo.ScheduledPayingInfo(DateFromBinary(item2(0)), CDec(item2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), item2(2),
                                                                                                                                                   User, CInt(item2(3)), CInt(item2(4))))
                                                        End If
Skip2:
                                                    End If
                                                Next
                                            End If
                                            ' Removal runs backwards over OldList, so each
                                            ' RemoveAt leaves the lower indexes still to be
                                            ' checked in place. A failure here is swallowed.
                                            Try
                                                If Not IsNothing(OldList) Then
                                                    For i2 As Integer = OldList.Length - 1 To 0 Step -1
                                                        If Not OldList(i2) Then .Billing.ScheduledPaying.RemoveAt(i2)
                                                    Next
                                                End If
                                            Catch ex As Exception
                                            End Try
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try

                                            .Billing.DelayedFeeAlreadyPayed = data(77)
                                            ' data(78) is Base64 text; once decoded by
                                            ' BASE64ToString, it is split on /\ into the
                                            ' time-billing entries. TimeBillingData must be
                                            ' assigned before BillingCore.TimeBill is called with
                                            ' it and the other TimeBilling members.
                                            .Billing.TimeBilling.TimeBillingData = Split(BASE64ToString(data(78)), "/\")
                                            BillingCore.TimeBill(.Billing.TimeBilling.TimeBillingData, .Billing.TimeBilling.TopRx24h, .Billing.TimeBilling.TopTx24h, .Billing.TimeBilling.Priority24h, .Billing.TimeBilling.Comment24h, .Billing.TimeBilling.Useds, .Billing.TimeBilling.Access, False, False)
                                            .Billing.LastFeeWriteOff = DateFromBinary(data(79))
                                            .PersonalInfo.PassportScanID = data(80)
                                            .PersonalInfo.Address2ScanID = data(81)
                                            .PersonalInfo.Name = data(82)
                                            .PersonalInfo.Surname = data(83)
                                            .PersonalInfo.MiddleName = data(84)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)

                                        End Try
                                        Try


                                            ' Files are parsed into a separate list first and only
                                            ' then swapped in under a lock on UserFiles. Code
                                            ' locking that list therefore never sees it
                                            ' half-filled, and a parsing failure leaves the old
                                            ' list untouched.
                                            Dim F As New List(Of User.PersonalInfo2.UserFilesInfo)
                                            AddFilesToObj(F, data(85), False)
                                            SyncLock .PersonalInfo.UserFiles
                                                .PersonalInfo.UserFiles.Clear()
                                                .PersonalInfo.UserFiles.AddRange(F)
                                            End SyncLock
                                            ' The passport details follow the file swap in the
                                            ' same Try, so a failure in AddFilesToObj also leaves
                                            ' them unchanged.
                                            .PersonalInfo.PassportVidan = data(86)
                                            .PersonalInfo.PassportDate = DateFromBinary(data(87))
                                            .PersonalInfo.PassportCode = data(88)
                                            .PersonalInfo.PassportSeria = data(89)
                                            .PersonalInfo.PassportNumber = data(90)
                                            .Billing.PersonalFeePlaneDisable = data(91)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            .Billing.PersonalFeeDisableTime = DateFromBinary(data(92))
                                            .Billing.PersonalCreditPlaneDisable = data(93)
                                            .Billing.PersonalCreditDisableTime = DateFromBinary(data(94))
                                            .Billing.LastCashAdd = DateFromBinary(data(95))
                                            ' TurboAndPromisePay is replaced only when data(96) is
                                            ' non-empty and splits into more than 10 *-separated
                                            ' parts; otherwise the previous array stays. Part 14
                                            ' goes through the decimal swap before the array is
                                            ' stored.
                                            If data(96).Length > 0 Then
                                                Dim tara() As String = data(96).Split("*")
                                                If Not IsNothing(tara) Then
                                                    If tara.Length > 10 Then
                                                        tara(14) = tara(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        SyncLock .ActiveState.TurboAndPromisePay
                                                            .ActiveState.TurboAndPromisePay = Nothing
                                                            .ActiveState.TurboAndPromisePay = tara
                                                        End SyncLock
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try

                                            ' The bonus traffic values are stored on DayTrafLimits
                                            ' and MonthTrafLimits, apart from the limit settings
                                            ' read from data(202) onward.
                                            .Billing.WebAuthStarted = DateFromBinary(data(97))
                                            .ActiveState.WebAutorized = data(98)
                                            .ActiveState.StatusGUID = data(99)
                                            .Autorize.DialIn = data(100)
                                            .Autorize.DialInName = data(101)
                                            .DayTrafLimits.BonusDayTrafRx = data(102)
                                            .DayTrafLimits.BonusDayTrafTx = data(103)
                                            .MonthTrafLimits.BonusMonthTrafRx = data(104)
                                            .MonthTrafLimits.BonusMonthTrafTx = data(105)
                                            .Billing.StopedDate = DateFromBinary(data(106))
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            .Autorize.Enabled = data(107)
                                            .Billing.ChangeTarifDate = DateFromBinary(data(108))
                                            .Billing.BlockedWithNoMoney = data(109)
                                            .Billing.PersonalFeeWithServices = data(110)
                                            .Billing.BlockReason = data(111)
                                            .Billing.RecomendedPay = data(112).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.SmotreshkaUserID = data(113)
                                            .Billing.SmotreshkaLogin = data(114)
                                            .Billing.SmotreshkaPass = data(115)
                                            .Billing.OmegaTVUserID = data(116)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)

                                        End Try
                                        Try
                                            .Billing.OmegaTVactivationCode = data(117)
                                            .PersonalInfo.LS = data(118)
                                            .Billing.TV24hUserID = data(119)
                                            .Billing.TV24hLogin = data(120)
                                            .Billing.UserWithoutDelayedFee = data(121)
                                            .Billing.TrinitY_UserID = data(122)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)

                                        End Try
                                        Try

                                            ' A second short GUID from data(127) is stored, but
                                            ' matching in this method relies on data(0) alone.
                                            .Autorize.ShortGUID2 = data(127)
                                            .PersonalInfo.LegalAddress = data(128)
                                            .PersonalInfo.MailingAddress = data(129)
                                            .PersonalInfo.BillingAddress = data(130)
                                            .Autorize.InterfaseName = data(131)
                                            .Billing.DelayedFeeGUID = data(132)
                                            .Billing.PaymentMinutes = data(133)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            .Autorize.HotSpot = data(134)
                                            ' CreationDate is written a second time here from
                                            ' data(135), replacing the value from data(13)
                                            ' whenever this group succeeds.
                                            .Billing.CreationDate = DateFromBinary(data(135))
                                            .PersonalInfo.Inform = data(136)
                                            .PersonalInfo.Inform2 = data(137)
                                            .Billing.ReservationChangeTime = DateFromBinary(data(138))
                                            .Billing.WAN_Interface = data(139)
                                            .PersonalInfo.Company = data(140)
                                            .Billing.ArchivedDate = DateFromBinary(data(141))
                                            .Billing.PayWithAdminsChangeTarif = data(142)
                                            .Billing.SpentMoney = data(143).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            ' The first seven address components come from
                                            ' data(144) to data(150). Components from index 7 on
                                            ' come later from data(258).
                                            .PersonalInfo.AddressComponents(0) = data(144)
                                            .PersonalInfo.AddressComponents(1) = data(145)
                                            .PersonalInfo.AddressComponents(2) = data(146)
                                            .PersonalInfo.AddressComponents(3) = data(147)
                                            .PersonalInfo.AddressComponents(4) = data(148)
                                            .PersonalInfo.AddressComponents(5) = data(149)
                                            .PersonalInfo.AddressComponents(6) = data(150)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try


                                            ' The full custom-field list comes from data(151) as
                                            ' GUID*value pairs separated by /\. OldList gathers
                                            ' every GUID seen, and after the loop any field whose
                                            ' GUID was not received is removed, so the received
                                            ' list decides which fields remain. An empty data(151)
                                            ' gives no pairs and therefore removes all custom
                                            ' fields.
                                            Dim OldList As New List(Of Long)
                                            Dim ArraysData() As String = Split(data(151), "/\")

                                            For Each item In ArraysData
                                                Dim item2() As String = item.Split("*")
                                                If item2.Length > 1 Then
                                                    Try


                                                        Dim GUID As Long = item2(0)
                                                        ' The GUID is recorded before its value is parsed. A
                                                        ' pair whose value fails to parse therefore keeps
                                                        ' the existing field instead of causing its removal.
                                                        OldList.Add(GUID)
                                                        Dim FieldVal As Object = ""
                                                        Dim firstSpeedTraffic As Settings.SpeedFieldInfo = Nothing
                                                        Dim firstTrafficTraffic As Settings.TrafficFieldInfo = Nothing
                                                        ' Existing fields are updated in place, scanning
                                                        ' from the end, with the same per-type parsing as
                                                        ' the short layout; GoTo Skip4 then skips field
                                                        ' creation.
                                                        For i2 As Integer = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                            If .PersonalInfo.Fields(i2).FieldGUID = GUID Then
                                                                Dim FieldType = .PersonalInfo.Fields(i2).FieldType
                                                                If FieldType = FieldTypeInfo.Speed Then
                                                                    Dim Dat() As String = Split(item2(1), "||")
                                                                    FieldVal = New String() {""}
                                                                    If IsNothing(.PersonalInfo.Fields(i2).SpeedField) Then
                                                                        firstSpeedTraffic = New Settings.SpeedFieldInfo(DateFromBinary(Dat(0)), DateFromBinary(Dat(1)), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                    Else
                                                                        firstSpeedTraffic = .PersonalInfo.Fields(i2).SpeedField
                                                                        .PersonalInfo.Fields(i2).SpeedField.RxDate = DateFromBinary(Dat(0))
                                                                        .PersonalInfo.Fields(i2).SpeedField.TxDate = DateFromBinary(Dat(1))
                                                                        .PersonalInfo.Fields(i2).SpeedField.RxTraf = Dat(2)
                                                                        .PersonalInfo.Fields(i2).SpeedField.TxTraf = Dat(3)
                                                                        .PersonalInfo.Fields(i2).SpeedField.CurRx = Dat(4)
                                                                        .PersonalInfo.Fields(i2).SpeedField.CurTx = Dat(5)
                                                                    End If

                                                                ElseIf FieldType = FieldTypeInfo.Traffic Then
                                                                    Dim Dat() As String = Split(item2(1), "||")
                                                                    FieldVal = New String() {""}
                                                                    If IsNothing(.PersonalInfo.Fields(i2).SpeedField) Then
                                                                        firstTrafficTraffic = New Settings.TrafficFieldInfo(Dat(0), Dat(1), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                    Else
                                                                        .PersonalInfo.Fields(i2).TrafField.CurDayTraffic = Dat(0)
                                                                        .PersonalInfo.Fields(i2).TrafField.CurDayTrafficOut = Dat(1)
                                                                        .PersonalInfo.Fields(i2).TrafField.CurMonthTraffic = Dat(2)
                                                                        .PersonalInfo.Fields(i2).TrafField.CurMonthTrafficOut = Dat(3)
                                                                        .PersonalInfo.Fields(i2).TrafField.Traffic = Dat(4)
                                                                        .PersonalInfo.Fields(i2).TrafField.TrafficOut = Dat(5)
                                                                    End If

                                                                ElseIf FieldType = FieldTypeInfo.DateValue Then
                                                                    If IsNumeric(item2(1)) Then FieldVal = DateFromBinary(item2(1))
                                                                ElseIf FieldType = FieldTypeInfo.NumValue Then
                                                                    item2(1) = item2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    If IsNumeric(item2(1)) Then FieldVal = CDec(item2(1)) Else FieldVal = 0
                                                                ElseIf FieldType = FieldTypeInfo.Master Then
                                                                    Dim Dat() As String = Split(item2(1), "||")
                                                                    If Dat.Length = 2 Then
                                                                        If IsNumeric(Dat(0)) Then
                                                                            FieldVal = New System.Object() {CLng(Dat(0)), Dat(1)}
                                                                        End If
                                                                    End If
                                                                ElseIf FieldType = FieldTypeInfo.File Or FieldType = FieldTypeInfo.Stock Then
                                                                    Dim Dat() As String = Split(item2(1), "||")
                                                                    If Dat.Length = 2 Then
                                                                        If IsNumeric(Dat(1)) Then
                                                                            FieldVal = New System.Object() {Dat(0), CLng(Dat(1))}
                                                                        End If
                                                                    ElseIf Dat.Length = 3 Then
                                                                        Dat(2) = Dat(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                        If IsNumeric(Dat(1)) And IsNumeric(Dat(2)) Then
                                                                            FieldVal = New System.Object() {Dat(0), CLng(Dat(1)), CDec(Dat(2))}
                                                                        End If
                                                                    End If
                                                                Else
                                                                    FieldVal = item2(1)
                                                                End If

                                                                .PersonalInfo.Fields(i2).FieldValue = FieldVal
                                                                .PersonalInfo.Fields(i2).SpeedField = firstSpeedTraffic
                                                                .PersonalInfo.Fields(i2).TrafField = firstTrafficTraffic
                                                                GoTo Skip4
                                                            End If
                                                        Next

                                                        ' Unlike the short layout, every resolved type other
                                                        ' than Unknown creates a field here. DateValue,
                                                        ' Master, NumValue and plain text get a value, while
                                                        ' Speed and Traffic get helper objects.
                                                        Dim FieldTp As FieldTypeInfo = FindIndexCore.FindFieldTypeFromXML(item2(0))


                                                        If FieldTp = FieldTypeInfo.Unknown Then
                                                            Dim FoundField As Settings.Fields = FindIndexCore.FindFields(item2(0), -1)
                                                            If Not IsNothing(FoundField) Then FieldTp = FoundField.FieldType
                                                        End If
                                                        If Not FieldTp = FieldTypeInfo.Unknown Then
                                                            If FieldTp = FieldTypeInfo.Speed Then
                                                                Dim Dat() As String = Split(item2(1), "||")
                                                                FieldVal = New String() {""}
                                                                If Not Dat.Length < 6 Then
                                                                    firstSpeedTraffic = New Settings.SpeedFieldInfo(DateFromBinary(Dat(0)), DateFromBinary(Dat(1)), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                End If
                                                            ElseIf FieldTp = FieldTypeInfo.DateValue Then
                                                                ' A new DateValue is converted without an IsNumeric
                                                                ' test. If the conversion throws, the pair is
                                                                ' logged, and its GUID, already in OldList, is not
                                                                ' removed.
                                                                FieldVal = DateFromBinary(item2(1))
                                                            ElseIf FieldTp = FieldTypeInfo.Traffic Then
                                                                Dim Dat() As String = Split(item2(1), "||")
                                                                FieldVal = New String() {""}
                                                                If Not Dat.Length < 6 Then
                                                                    firstTrafficTraffic = New Settings.TrafficFieldInfo(Dat(0), Dat(1), Dat(2), Dat(3), Dat(4), Dat(5))
                                                                End If
                                                            ElseIf FieldTp = FieldTypeInfo.Master Then
                                                                Dim Dat() As String = Split(item2(1), "||")
                                                                If Dat.Length = 2 Then
                                                                    If IsNumeric(Dat(0)) Then
                                                                        FieldVal = New System.Object() {CLng(Dat(0)), Dat(1)}
                                                                    End If
                                                                End If
                                                            ElseIf FieldTp = FieldTypeInfo.NumValue Then
                                                                item2(1) = item2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                If IsNumeric(item2(1)) Then FieldVal = CDec(item2(1)) Else FieldVal = 0
                                                            ElseIf Not FieldTp = FieldTypeInfo.File And Not FieldTp = FieldTypeInfo.Stock And Not FieldTp = FieldTypeInfo.Traffic Then
                                                                FieldVal = item2(1)
                                                            Else
                                                                ' Two- and three-part values take the same shapes as
                                                                ' for existing fields. Six or more parts become an
                                                                ' object array of two dates and four unsigned 64-bit
                                                                ' numbers. Four or five parts leave FieldVal as an
                                                                ' empty string.
                                                                Dim Dat() As String = Split(item2(1), "||")
                                                                If Dat.Length = 2 Then
                                                                    If IsNumeric(Dat(1)) Then
                                                                        FieldVal = New System.Object() {Dat(0), CLng(Dat(1))}
                                                                    End If
                                                                ElseIf Dat.Length = 3 Then
                                                                    Dat(2) = Dat(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                    If IsNumeric(Dat(1)) And IsNumeric(Dat(2)) Then
                                                                        FieldVal = New System.Object() {Dat(0), CLng(Dat(1)), CDec(Dat(2))}
                                                                    End If
                                                                ElseIf Not Dat.Length < 6 Then
                                                                    FieldVal = New System.Object() {DateFromBinary(Dat(0)), DateFromBinary(Dat(1)), CULng(Dat(2)), CULng(Dat(3)), CULng(Dat(4)), CULng(Dat(5))}
                                                                End If
                                                            End If

                                                            Dim NewField As New User.PersonalInfo2.FieldsAndValues(GUID, FieldVal, FieldTp)
                                                            NewField.SpeedField = firstSpeedTraffic
                                                            NewField.TrafField = firstTrafficTraffic
                                                            .PersonalInfo.Fields.Add(NewField)
                                                        End If
Skip4:
                                                    Catch ex As Exception
                                                        ErrorToLog(ex, "", True, False)
                                                    End Try
                                                End If
                                            Next
                                            ' This backward pass lets Remove proceed without
                                            ' disturbing the indexes still to be visited; any
                                            ' field whose GUID is not in OldList is dropped.
                                            For i2 As Integer = .PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                Dim item = .PersonalInfo.Fields(i2)
                                                If OldList.IndexOf(item.FieldGUID) < 0 Then .PersonalInfo.Fields.Remove(item)
                                            Next
                                        Catch ex As Exception

                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try

                                            .PersonalInfo.ShortAddress = data(152)
                                            .Billing.UserSideID = data(153)
                                            .Billing.prevPersonalFee = data(154)
                                            .Billing.prevPersonalFeeAlgoritm = data(155)
                                            .Billing.prevPersonalFeePlaneDisable = data(156)
                                            .Billing.PersonalFeeAutomaticChanged = data(157)
                                            .Billing.ProstoTV_UserID = data(158)
                                            .Billing.MegogoTV_UserID = data(159)
                                            .Billing.ProstoTV_Password = data(160)
                                            .Billing.MegogoLogin = data(161)
                                            .Billing.MegogoPassword = data(162)
                                            .Billing.PersonalFeeDayOfMonth = data(163)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try
                                        Try

                                            .PersonalInfo.ContactPerson = data(164)
                                            .Billing.ReservationNextState = data(165)
                                            ' ReservationChangeTime is written again here from
                                            ' data(166), after the value from data(138), so this
                                            ' later field decides.
                                            .Billing.ReservationChangeTime = DateFromBinary(data(166))
                                            .Billing.DelayedFeeBlockReason = data(167)
                                            .Billing.DenyWEBaccess = data(168)
                                            ' FriendlyAccessLastStarted changes only for a numeric
                                            ' value. The start log is cleared and rebuilt from
                                            ' ;-separated pieces with non-numeric ones dropped, so
                                            ' an empty data(170) leaves the log empty.
                                            If IsNumeric(data(169)) Then .Billing.FriendlyAccessLastStarted = DateFromBinary(data(169))
                                            .Billing.FriendlyAccessStartLog.Clear()
                                            For Each item In data(170).Split(";")
                                                If IsNumeric(item) Then .Billing.FriendlyAccessStartLog.Add(DateFromBinary(item))
                                            Next
                                            .Billing.IsFriendlyAccess = data(171)
                                            .Billing.IsTurbo = data(172)
                                            .Billing.IsReserving = data(173)
                                            .Billing.IsPromisedPay = data(174)
                                            ' Same conversion as in the short format: the
                                            ' remaining seconds become a local time at processing.
                                            ' A remote console's record leaves them empty: the
                                            ' previous end time stays.
                                            If data(175).Length > 0 Then .Billing.FriendlyAccessEndTime = Now.AddSeconds(data(175))
                                            .Billing.IPTVPORTAL_UserID = data(176)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try
                                        Try

                                            .Billing.Sweet_UserID = data(177)
                                            .Billing.IPTVPORTAL_UserLogin = data(178)
                                            .Billing.IPTVPORTAL_UserPassword = data(179)
                                            ' These two login and password properties were already
                                            ' set from data(161) and data(162); the values at
                                            ' data(180) and data(181) replace them.
                                            .Billing.MegogoLogin = data(180)
                                            .Billing.MegogoPassword = data(181)
                                            .MonthTrafLimits.CurMonthStart = DateFromBinary(data(183))
                                            .DayTrafLimits.CurDayStart = DateFromBinary(data(184))
                                            .Billing.PersonalFeeDisableAtTariffChanged = data(185)
                                            .Billing.PersonalCreditDisableAtTariffChanged = data(186)
                                            .Billing.OfertaAccepted = data(187)

                                            .Billing.MoneyAccount = data(188)
                                            ' MoneyAccountObj receives the balance parsed from
                                            ' data(2) at the start of the full layout. If that
                                            ' parse failed, Money still holds its earlier value,
                                            ' and that value is what gets copied.
                                            If Not IsNothing(.Billing.MoneyAccountObj) Then .Billing.MoneyAccountObj.Money = .Billing.Money
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try
                                        Try

                                            .Billing.Wink_UserName = data(189)
                                            .Billing.Wink_OTTcode = data(190)
                                            .PersonalInfo.VAT = data(191).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .PersonalInfo.UseBaseVAT = data(192)
                                            .PersonalInfo.ZIP_CODE = data(193)
                                            .Billing.NoBalanceThisUser = data(194)
                                            .Billing.PayWithAdminsChangeTarif2 = data(195)
                                            .Billing.SendToTelegram = data(196)
                                            .Billing.RemovedDate = DateFromBinary(data(197))
                                            .Billing.DelayedPayPrevSize = data(198).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.UseTimeBilling = data(199)
                                            .Billing.Priority = data(200)
                                            .Billing.StartedDate = DateFromBinary(data(201))
                                            ' Month and day limits share one layout: maximum, step
                                            ' values, step priority, minimum stepped values, block
                                            ' flag and active flag. The maximum and the priority
                                            ' values go through the decimal swap.
                                            .MonthTrafLimits.MaxMonthTraffic = data(202).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .MonthTrafLimits.StepRx = data(203)
                                            .MonthTrafLimits.StepTx = data(204)
                                            .MonthTrafLimits.StepPriority = data(205).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .MonthTrafLimits.MinStepedRx = data(206)
                                            .MonthTrafLimits.MinStepedTx = data(207)
                                            .MonthTrafLimits.MinStepedPriority = data(208).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .MonthTrafLimits.BlockOnZero = data(209)
                                            .MonthTrafLimits.TrafLimActive = data(210)
                                            .MonthTrafLimits.ResetTrafficOn1stDayInMonth = data(211)
                                            .DayTrafLimits.MaxDayTraffic = data(212).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .DayTrafLimits.StepRx = data(213)
                                            .DayTrafLimits.StepTx = data(214)
                                            .DayTrafLimits.StepPriority = data(215).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .DayTrafLimits.MinStepedRx = data(216)
                                            .DayTrafLimits.MinStepedTx = data(217)
                                            .DayTrafLimits.MinStepedPriority = data(218).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .DayTrafLimits.BlockOnZero = data(219)
                                            .DayTrafLimits.TrafLimActive = data(220)
                                            .Billing.RealDelayedPayPrevStart = DateFromBinary(data(221))
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try
                                        Try
                                            .Billing.UserWithoutAutoWebEnter = data(222)
                                            .Billing.OnlySMS = data(223)
                                            ' The texts for the first seven address components
                                            ' come from data(224) to data(230). Extra texts from
                                            ' index 7 on come later from data(259).
                                            .PersonalInfo.AddressComponentsStr(0) = data(224)
                                            .PersonalInfo.AddressComponentsStr(1) = data(225)
                                            .PersonalInfo.AddressComponentsStr(2) = data(226)
                                            .PersonalInfo.AddressComponentsStr(3) = data(227)
                                            .PersonalInfo.AddressComponentsStr(4) = data(228)
                                            .PersonalInfo.AddressComponentsStr(5) = data(229)
                                            .PersonalInfo.AddressComponentsStr(6) = data(230)
                                            .Billing.NextTariffAtPayTime = data(231)
                                            ' This is the one value in the record read with
                                            ' DateFromUNIXtime instead of DateFromBinary.
                                            .Billing.LastConnected = DateFromUNIXtime(data(232))
                                            .Billing.Locked = data(233)
                                            .Billing.NoTickets = data(234)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try
                                        Try
                                            ' DelayedPayStartIn is set again from data(235),
                                            ' replacing the value read from data(14).
                                            .Billing.DelayedPayStartIn = DateFromBinary(data(235))
                                            .Billing.PrevDelayedFeeCost = data(236).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            .Billing.CanStopReservingAt = DateFromBinary(data(237))
                                            .Billing.LastFeeWriteOff2 = DateFromBinary(data(238))
                                            .Billing.IPTVmedia_UserID = data(239)
                                            .Billing.IPTVmedia_UserLogin = data(240)
                                            .Billing.IPTVmedia_UserPassword = data(241)
                                            .Billing.UserWEBlanguage = data(242)
                                            .Billing.EditedTime = DateFromBinary(data(243))
                                            .Billing.MegaFonLock = data(244)
                                            .Billing.IsAccident = data(245)
                                            ' Service start plans arrive as |-separated pieces of
                                            ' ;-separated parts. As with scheduled payments,
                                            ' matched old entries are flagged and updated,
                                            ' unflagged old entries are removed afterwards, and
                                            ' newly appended ones stay.
                                            Dim servStartPlanners() As String = data(246).Split("|")
                                            Dim OldListServPlan(.Billing.ServiceStartPlanner.Count - 1) As Boolean
                                            ' Plans are read only when the split gives more than
                                            ' one piece. A value without any | (including an empty
                                            ' one) flags nothing, and the removal pass below then
                                            ' clears every existing plan.
                                            If servStartPlanners.Length > 1 Then
                                                For i2 As Integer = 0 To servStartPlanners.Length - 1
                                                    Dim servStartPlanner = servStartPlanners(i2)
                                                    Dim servStartPlanner2() As String = servStartPlanner.Split(";")
                                                    ' A piece needs at least five parts: target GUID,
                                                    ' start time, initiator GUID, quantity and state.
                                                    If servStartPlanner2.Length > 4 Then
                                                        ' A match requires both the target GUID and the
                                                        ' StartService state, so the same target with a
                                                        ' different state counts as a separate plan. Every
                                                        ' matching entry is updated, not only the first.
                                                        Dim ID = CLng(servStartPlanner2(0))
                                                        Dim Find As Boolean = False
                                                        Dim State As Boolean = servStartPlanner2(4)
                                                        For i3 As Integer = .Billing.ServiceStartPlanner.Count - 1 To 0 Step -1
                                                            If .Billing.ServiceStartPlanner(i3).DstGUID = ID And .Billing.ServiceStartPlanner(i3).StartService = State Then
                                                                .Billing.ServiceStartPlanner(i3).DstGUID = servStartPlanner2(0)
                                                                .Billing.ServiceStartPlanner(i3).InitTime = DateFromBinary(servStartPlanner2(1))
                                                                .Billing.ServiceStartPlanner(i3).InitiatorGUID = servStartPlanner2(2)
                                                                .Billing.ServiceStartPlanner(i3).Quantity = servStartPlanner2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                .Billing.ServiceStartPlanner(i3).StartService = servStartPlanner2(4)
                                                                OldListServPlan(i3) = True
                                                                Find = True
                                                            End If
                                                        Next
                                                        ' New plans are appended after OldListServPlan was
                                                        ' sized, so the removal pass never reaches them.
                                                        If Not Find Then
                                                            Dim NewServ As User.BillingInfo.ServiceStartPlannerInfo = New User.BillingInfo.ServiceStartPlannerInfo(CLng(servStartPlanner2(0)), DateFromBinary(servStartPlanner2(1)),
CLng(servStartPlanner2(2)),
servStartPlanner2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), servStartPlanner2(4))

                                                            If Not IsNothing(NewServ) Then
                                                                .Billing.ServiceStartPlanner.Add(NewServ)
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                            Try
                                                ' Backward removal keeps the lower indexes valid.
                                                ' Failures here are swallowed.
                                                For j = OldListServPlan.Length - 1 To 0 Step -1
                                                    If Not OldListServPlan(j) Then .Billing.ServiceStartPlanner.RemoveAt(j)
                                                Next
                                            Catch ex As Exception
                                            End Try
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try

                                        Try
                                            .Billing.Tvime_UserLogin = data(247)
                                            .Billing.TIUser = data(248)
                                            .Billing.TIStatusON = data(249)
                                            .Billing.Moovi_UserID = data(250)
                                            .Billing.Moovi_UserLogin = data(251)
                                            .Billing.Moovi_UserPassword = data(252)
                                            .Billing.IPTVmedia_DevsPerAcc = data(253)
                                            .Billing.LastPromisePayEnded = DateFromBinary(data(254))
                                            .Billing.PWA_User = data(255)
                                            .Billing.UserWithoutAIchat = data(256)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False)
                                        End Try

                                        Try


                                            ' data(258) continues AddressComponents from index 7,
                                            ' with pieces separated by **. PkgCnt advances for
                                            ' every piece, so a non-numeric piece leaves its slot
                                            ' unchanged instead of shifting later pieces down.
                                            Dim PkgCnt As Integer = 7
                                            For Each item In Split(data(258), "**")
                                                If IsNumeric(item) Then
                                                    ' Grows the array up to this position. The array never
                                                    ' shrinks, so components beyond the received count
                                                    ' keep their old values.
                                                    If Not .PersonalInfo.AddressComponents.Length > PkgCnt Then
                                                        ReDim Preserve .PersonalInfo.AddressComponents(PkgCnt)
                                                    End If
                                                    .PersonalInfo.AddressComponents(PkgCnt) = item
                                                End If
                                                PkgCnt += 1
                                            Next

                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                        Try


                                            ' Texts from data(259) also start at index 7 but stop
                                            ' at the first index that AddressComponents lacks. A
                                            ' text array that is too short grows to
                                            ' AddressComponents.Length + 1 slots, because ReDim
                                            ' takes an upper bound: with nine components it grows
                                            ' to ten.
                                            Dim PkgCnt As Integer = 7
                                            For Each item In Split(data(259), "**")

                                                If .PersonalInfo.AddressComponents.Length > PkgCnt Then
                                                    If Not .PersonalInfo.AddressComponentsStr.Length > PkgCnt Then
                                                        ReDim Preserve .PersonalInfo.AddressComponentsStr(.PersonalInfo.AddressComponents.Length)
                                                    End If
                                                    .PersonalInfo.AddressComponentsStr(PkgCnt) = item
                                                Else
                                                    Exit For
                                                End If
                                                PkgCnt += 1
                                            Next
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try
                                        Try
                                            .Billing.LastFeeProcessed = DateFromBinary(data(260))
                                            .Billing.SendToMax = data(261)
                                            .PersonalInfo.MAX = data(262)

                                            .Billing.OfertaAcceptedDate = DateFromBinary(data(264))
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False)
                                        End Try

                                    End With

                                End SyncLock
                            End If
                            ' A client new to the console after the load (made in the other console or through
                            ' the API) shows in the list at once.
                            If Add And Not FirstUserState And Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                        End If
                    Catch ex As Exception
                        ' Any failure not caught by an inner block, such as a non-numeric short
                        ' GUID, ends only this record; the loop carries on with the next one.
                        ErrorToLog(ex, "", False, False)
                    End Try
Skip:
                Next
                ' Reached when the loop completes.
                LastCreatedUserTime = Now
                NewUpdCode = ""

            Catch ex As Exception
                ' An exception outside the per-record handler, for example from the flag updates
                ' before the loop, abandons the rest of the batch and leaves LastCreatedUserTime
                ' unchanged.
                ErrorToLog(ex, "", False, False)
            End Try

        End Sub
    End Class
End Module
