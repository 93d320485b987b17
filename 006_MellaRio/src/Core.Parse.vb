' Decodes a batch of delimited subscriber state strings and applies each one to a shared User
' object in UsersArray, creating and appending a User when no match is found for a full-layout
' record. Each record is split on DVD and read in one of two layouts chosen by its length: a short
' one that refreshes accesses, uptimes, custom fields, balance and activity, and a full one that
' rewrites billing, personal data, services, payments, planners and limits by fixed positions.
' Shared flags such as FirstUserState, RefreshedListAfterLoad and PrevListRef steer lookups and
' list refills during the initial load. Each record is applied under its User's lock, one field
' group at a time.
Imports MellaRio.Settings
Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Data.Odbc
Imports System.IO
Imports System.Text.RegularExpressions

Partial Module Core
    Partial Class UsrParamsParse

        ''' <summary>
        ''' Parses subscriber state records and applies them to UsersArray. EndPos is the number of
        ''' entries read from USR_States_Str_Ext, from 0 to EndPos-1, and an EndPos of 0 processes
        ''' nothing. When ForceAddString is given, every one of the EndPos iterations parses that
        ''' same string instead of a buffer entry.
        ''' </summary>
        Friend Sub ProcessUsersStates2(EndPos As Integer, Optional ByVal ForceAddString As String = Nothing)
            Try
                ' Exit Try leaves the method at once: no record is read, and LastCreatedUserTime
                ' after the loop also keeps its previous value.
                If NoUpdateUsers Then Exit Try
                ' Set before any record is parsed, so it is true even when every record fails.
                ' NoUpdateUsers skips this flag and the ping time as well.
                ClientsReadEnded = True

                ' The ping time is refreshed on every batch, even one with no usable records.
                SVC_Connector.LastPingTimeExt = Now
                ' This check runs once per batch, before any record is read, and uses the count
                ' left by earlier batches. Example: with USERS_TOTAL 1200 and 1200 users already
                ' loaded, the load ends here even if this batch creates nobody. The operator is
                ' And, not AndAlso, so both comparisons are always evaluated. With USERS_TOTAL at
                ' 0 the block is skipped, and within this method the load then ends only at the
                ' append check further down.
                If UsersArray.Count >= USERS_TOTAL And USERS_TOTAL > 0 Then
                    ' Clearing FirstUserState switches every later record, in this batch and in
                    ' later ones, to a lookup by GUID, and it turns on the recently-deleted check
                    ' for GUIDs that are not found.
                    FirstUserState = False
                    ' The full refill after the load is requested only once. If MainFRM is Nothing
                    ' at that moment the request is lost, because RefreshedListAfterLoad is
                    ' already set.
                    If Not RefreshedListAfterLoad Then
                        RefreshedListAfterLoad = True
                        If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                    End If
                End If
                Dim RealServerIP As String
                ' With an EndPos of 0 or below, the range is empty and control goes straight to
                ' the LastCreatedUserTime stamp after the loop. SS is declared inside the loop, so
                ' a record never sees the text of the one before it.
                For CC = 0 To EndPos - 1
                    Dim SS As String = ""
                    If IsNothing(ForceAddString) Then
                        ' Entry CC is read outside the per-record Try. If this read throws, the
                        ' outer catch at the end logs it, the remaining entries of the batch are
                        ' not applied and LastCreatedUserTime is not stamped, so EndPos must stay
                        ' within the bounds of the buffer.
                        SS = USR_States_Str_Ext(CC)
                    Else
                        SS = ForceAddString
                    End If


                    Try
                        ' Nothing or empty entries are skipped without logging.
                        If IsNothing(SS) OrElse SS.Length = 0 Then
                            Exit Try
                        End If

                        Dim AppendUser As Boolean = False

                        ' Every later step indexes Vals by a fixed position, so a field that is
                        ' missing shows up as an out-of-range exception in whichever group reads
                        ' it. Example: in a record of 200 fields, a read of Vals(200) or higher
                        ' throws, and only the Try around that read sees the exception.
                        Dim Vals() As String = SS.Split(DVD)
                        ' The GUID is converted implicitly. A non-numeric value throws, and the
                        ' catch at the end of the record logs it and skips the record.
                        Dim Usr_GUID As Long = Vals(0)
                        ' The bandwidth hint for the lookup sits at index 6 in the short layout
                        ' and at index 123 in the full layout. The record length compared with
                        ' User_BandwidthDef decides which layout applies.
                        Dim User_BandwidthL As Integer = If(Vals.Length < User_BandwidthDef, Vals(6), Vals(123))
                        ' RU0 ends up holding either the user found by GUID or a new User built
                        ' below. If it is still Nothing at the check after the lookup, the record
                        ' goes on to create one.
                        Dim RU0 As User = Nothing
                        ' RugL2 starts False and nothing in this method sets it, so the
                        ' custom-field removal sweep near the end runs for every full-layout
                        ' record that reaches it.
                        Dim RugL2 As Boolean = False

                        ' A GUID for which CheckRecentlyUser returns True is dropped before any
                        ' lookup, lock or field write, and Continue For moves on to the next
                        ' buffer entry.
                        If CheckRecentlyUser(Usr_GUID) Then Continue For
                        ' After the initial load, every record is looked up by GUID. During the
                        ' load, the lookup runs only within 16 records of USERS_TOTAL or while
                        ' fewer than 512 users exist. Otherwise the record is treated as new and
                        ' UsrsGUID below is the only guard against duplicates.
                        If Not FirstUserState Or (USERS_TOTAL > 0 And UsersArray.Count > USERS_TOTAL - 16) Then
                            ' FindUSRindexFromShortGUID receives the GUID, the bandwidth hint and
                            ' two False flags, and returns the matching User or Nothing. A user
                            ' that is found skips the whole creation block and goes straight to
                            ' field parsing.
                            RU0 = FindIndexCore.FindUSRindexFromShortGUID(Usr_GUID, User_BandwidthL, False, False)
                        Else
                            ' While fewer than 512 users exist, every record is looked up even
                            ' during the load, so a duplicate GUID in a small list is caught by
                            ' the lookup rather than only by the UsrsGUID window.
                            If UsersArray.Count < 512 Then
                                'Для ускорения обновления по минуте М16
                                RU0 = FindIndexCore.FindUSRindexFromShortGUID(Usr_GUID, User_BandwidthL, False, False)
                            End If

                        End If

                        If IsNothing(RU0) Then
                            Try
                                ' Both branches end at the same creation step below. The load
                                ' branch only adds the duplicate window and the refill throttle
                                ' before it.
                                If FirstUserState Then
                                    ' During the initial load, UsrsGUID is a short window of
                                    ' recently added GUIDs. Above 100 entries the oldest 16 are
                                    ' dropped, so it holds roughly 85 to 101 GUIDs. A GUID already
                                    ' in the window skips the record. Continue For leaves the
                                    ' SyncLock and releases it.
                                    SyncLock UsrsGUID
                                        If UsrsGUID.Count > 100 Then UsrsGUID.RemoveRange(0, 16)
                                        If Not UsrsGUID.IndexOf(Usr_GUID) < 0 Then Continue For
                                        UsrsGUID.Add(Usr_GUID)
                                    End SyncLock
                                    ' Throttle for full list refills during the load: 500 ms up to
                                    ' 5000 users, 1000 ms between 5001 and 14999, 2000 ms above
                                    ' 15000. Counts of exactly 5000 and exactly 15000 keep 500 ms.
                                    ' Example: with 8000 users a refill is requested at most once
                                    ' a second.
                                    Dim ReRefTime As Integer = 500
                                    If UsersArray.Count > 5000 And UsersArray.Count < 15000 Then
                                        ReRefTime = 1000
                                    ElseIf UsersArray.Count > 15000 Then
                                        ReRefTime = 2000
                                    End If

                                    ' PrevListRef is shared across batches, so the throttle spans
                                    ' calls. Example: with 3000 users and PrevListRef 700 ms in
                                    ' the past, 700 > 500 requests a refill and restarts the
                                    ' interval, and a second new user 100 ms later requests
                                    ' nothing. PrevListRef moves forward whenever this test
                                    ' passes, even when MainFRM is Nothing and no refill is
                                    ' requested.
                                    If (Now - PrevListRef).TotalMilliseconds > ReRefTime Then
                                        If Not IsNothing(MainFRM) Then MainFRM.ForceRefillList = True
                                        PrevListRef = Now
                                    End If
                                Else
                                    RU0 = FindIndexCore.FindUSRindexFromShortGUID(Usr_GUID, -1, False, False)
                                End If
                                ' A fresh User is built for every unmatched record, whichever
                                ' branch ran above. It carries only the short GUID until the field
                                ' parsing below fills it in.
                                RU0 = New User
                                RU0.Autorize.ShortGUID = Usr_GUID
                                ' UsersArray stays locked across the deleted-user check, the
                                ' append and CalcUsersInGroupsAndTarifs. RecentlyDeletedList is taken while
                                ' UsersArray is held, so any other code taking both locks must
                                ' take them in the same order.
                                SyncLock UsersArray
                                    If Not FirstUserState Then
                                        ' The Catch of this Try is empty. If the scan of
                                        ' RecentlyDeletedList throws, the error is dropped and the
                                        ' record goes on to be created as though its GUID had not
                                        ' been deleted.
                                        Try
                                            ' After the initial load, a GUID deleted within the
                                            ' last 10 minutes is not re-created: GoTo NextUser
                                            ' drops the record and releases both locks. Older
                                            ' entries are pruned here, but only when an unknown
                                            ' GUID arrives. The loop walks backward so RemoveAt
                                            ' does not shift entries not yet visited.
                                            SyncLock RecentlyDeletedList
                                                For ADL = RecentlyDeletedList.Count - 1 To 0 Step -1
                                                    Dim DUser2 As RecentlyDeleted = RecentlyDeletedList(ADL)
                                                    If (Now - DUser2.ActionDate).TotalMinutes > 10 Then
                                                        RecentlyDeletedList.RemoveAt(ADL)
                                                    Else
                                                        If DUser2.GUID = RU0.Autorize.ShortGUID Then
                                                            GoTo NextUser
                                                        End If
                                                    End If
                                                Next
                                            End SyncLock

                                        Catch ex As Exception

                                        End Try
                                    End If

                                    AppendUser = True
                                    ' Only a full-layout record with a non-empty Vals(1) adds a
                                    ' user to the list. A short-layout record for an unknown GUID
                                    ' fills RU0 below, but RU0 is never stored.
                                    If Not Vals.Length < User_BandwidthDef Then
                                        If Vals(1).Length > 0 Then
                                            ' InitNewSearchUser runs on RU0 while UsersArray is
                                            ' still locked and before the Add, so the user is
                                            ' prepared before any other holder of the UsersArray
                                            ' lock can reach it through the list.
                                            InitNewSearchUser(RU0)
                                            UsersArray.Add(RU0)
                                        End If
                                    End If

                                    ' Reaching USERS_TOTAL ends the initial load. With USERS_TOTAL
                                    ' at 0 this is true after the first append. CalcUsersInGroupsAndTarifs
                                    ' runs here only while the list has at most 10000 users.
                                    If UsersArray.Count >= USERS_TOTAL Then
                                        FirstUserState = False
                                        ' The count is taken after the Add above, so it includes
                                        ' the user just appended. Above 10000 users,
                                        ' CalcUsersInGroupsAndTarifs is not called at the moment
                                        ' the load ends.
                                        If UsersArray.Count <= 10000 Then
                                            CalcUsersInGroupsAndTarifs()
                                        End If
                                    End If
                                End SyncLock
                            Catch ex As Exception
                                ' If the exception came after RU0 was given the new User, RU0 is
                                ' still set, and the record is parsed below into an object that is
                                ' not in UsersArray. If it came earlier, RU0 is still Nothing and
                                ' the record is skipped.
                                ErrorToLog(ex, "", False, False)
                            End Try
                        End If

                        If Not IsNothing(RU0) Then
                            ' Every field write below happens under the user object's lock.
                            ' UserFiles and TurboAndPromisePay are locked inside it.
                            SyncLock RU0
                                ' ADUser is only a local alias of RU0, and both name the same
                                ' object for the rest of the record. UsersArray's lock was already
                                ' released before the lock on this object was taken.
                                Dim ADUser As User = RU0
                                Dim NoAddInfo As Boolean = False
                                ' The Do runs its body once. The short branch ends with Continue
                                ' For and the full branch with Exit Do. An exception also exits,
                                ' so for a full record the blocks after the loop are still read.
                                Do
                                    ' A failure in either branch that no inner Try catches stops
                                    ' that branch where it happens, so later steps of the same
                                    ' branch are not attempted for this record.
                                    Try
                                        ' Short layout: 1 accesses, 2 last active time, 3 uptimes,
                                        ' 4 custom fields, 5 friendly-access seconds, 6 bandwidth,
                                        ' 7 balance, 8 activity GUIDs. The full layout uses
                                        ' different meanings for the same low indices.
                                        If Vals.Length < User_BandwidthDef Then

                                            ' This inner Try confines access-list failures, so the
                                            ' last active time, uptimes and later short fields are
                                            ' still read after an error in the access list.
                                            Try
                                                Dim AccessCount As Integer = 0
                                                ' An empty Vals(1) leaves IP_MAC as it was, neither
                                                ' resized nor cleared.
                                                If Vals(1).Length > 0 Then
                                                    ' Accesses are separated by "/|\" and are filled in
                                                    ' reverse order. With n accesses and a trailing
                                                    ' separator the split yields n+1 parts, so
                                                    ' AccessCount = n-1 is the highest list index.
                                                    ' Example: "a/|\b/|\c/|\" gives 4 parts and
                                                    ' AccessCount 2. The list is sized to 3, a goes to
                                                    ' IP_MAC(2), b to IP_MAC(1), c to IP_MAC(0), and the
                                                    ' empty fourth part is skipped.
                                                    Dim SubVals() = Split(Vals(1), "/|\")
                                                    AccessCount = SubVals.Length - 2
                                                    ' Adds entries until the last index equals
                                                    ' AccessCount; the loop runs AccessCount-Count+1
                                                    ' times. Example: Count 1 and AccessCount 2 add two
                                                    ' entries, giving Count 3. When the list is already
                                                    ' long enough, the range is empty and nothing is
                                                    ' added.
                                                    For FNC = ADUser.Autorize.IP_MAC.Count - 1 To AccessCount - 1
                                                        ' New slots are built with empty values and RU0, and
                                                        ' the field assignments below fill them in.
                                                        ADUser.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, RU0))
                                                    Next
                                                    ' Trims entries above AccessCount from the end, so
                                                    ' after both loops Count = AccessCount+1. The
                                                    ' IP_MAC_Info objects at lower indices are reused
                                                    ' and updated in place, not recreated.
                                                    For FNC = ADUser.Autorize.IP_MAC.Count - 1 To AccessCount + 1 Step -1
                                                        ' Removal starts at the end, so the objects at lower
                                                        ' indices are kept. Example: Count 5 and AccessCount
                                                        ' 2 remove indices 4 and 3, leaving 3 entries.
                                                        ADUser.Autorize.IP_MAC.RemoveAt(FNC)
                                                    Next

                                                    ' The parts are visited in string order while
                                                    ' AccessCount counts down, which gives the reverse
                                                    ' mapping. The access string must end with the
                                                    ' separator: without it, the last part has no slot
                                                    ' left, IP_MAC(-1) throws in the Try below, and that
                                                    ' access is logged and dropped.
                                                    For Each Str0 As String In SubVals
                                                        Dim Vals2() = Split(Str0, "/\")
                                                        ' The check asks for more than 8 parts, but fields
                                                        ' up to index 19 are read. An entry with 9 to 19
                                                        ' parts throws part way: fields assigned before the
                                                        ' throw keep their new values and the rest keep
                                                        ' their old ones.
                                                        If Vals2.Length > 8 Then
                                                            Try
                                                                ' The slot is fetched once and its properties are
                                                                ' set in place, so any other reference to this
                                                                ' IP_MAC_Info sees the new values without a new
                                                                ' object being swapped in.
                                                                Dim FVal As IP_MAC_Info = ADUser.Autorize.IP_MAC(AccessCount)
                                                                ' CurRx and CurTx are assigned as received, without
                                                                ' the separator replacement that is applied to the
                                                                ' traffic totals that follow.
                                                                FVal.CurRx = Vals2(0)
                                                                FVal.CurTx = Vals2(1)
                                                                ' Decimal values arrive with BadDecimalSeparator.
                                                                ' Replacing it with GoodDecimalSeparator lets the
                                                                ' implicit conversion, which uses the current
                                                                ' culture, parse them. The same replacement precedes
                                                                ' every decimal field below.
                                                                FVal.CurDayTraffic = Vals2(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.CurDayTrafficOut = Vals2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.CurMonthTraffic = Vals2(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.CurMonthTrafficOut = Vals2(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.Traffic = Vals2(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.TrafficOut = Vals2(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                FVal.PPP_IP = Vals2(8)

                                                                ' Slot 0 carries the subscriber's main login and
                                                                ' password on Autorize. Every other slot stores its
                                                                ' credentials on its own AdditionalCrendential.
                                                                If AccessCount = 0 Then
                                                                    ADUser.Autorize.Login = Vals2(9)
                                                                    ADUser.Autorize.Pass = Vals2(10)
                                                                Else
                                                                    FVal.AdditionalCrendential.Login = Vals2(9)
                                                                    FVal.AdditionalCrendential.Pass = Vals2(10)
                                                                End If

                                                                FVal.IP = Vals2(11)
                                                                ' MAC is read at the position named by ClientDate_2.
                                                                ' The same constant places BurstTime,
                                                                ' StockMultiplier and PlannedPaySize elsewhere in
                                                                ' this method, so changing it moves all four reads.
                                                                FVal.MAC = Vals2(ClientDate_2)
                                                                FVal.Comment = Vals2(13)
                                                                ' CBool accepts Boolean words and numeric text.
                                                                ' Anything else throws and stops this access's
                                                                ' remaining fields, _GUID through Acc_index.
                                                                FVal.IsWhiteIP = CBool(Vals2(14))
                                                                FVal._GUID = Vals2(15)
                                                                FVal.CallerID = Vals2(16)
                                                                ' Both times go through DateFromBinary. A value it
                                                                ' cannot decode throws and leaves the later fields
                                                                ' of this slot, including Acc_index, with their
                                                                ' previous values.
                                                                FVal.CreationDate = DateFromBinary(Vals2(17))
                                                                FVal.LastActiveTime = DateFromBinary(Vals2(18))
                                                                FVal.Acc_index = Vals2(19)
                                                            Catch ex As Exception
                                                                ErrorToLog(ex, "", False, False)
                                                            End Try
                                                        End If

                                                        ' Decremented for every part, including parts with
                                                        ' too few fields, so each later part still lands in
                                                        ' its own slot.
                                                        AccessCount -= 1
                                                    Next
                                                End If

                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)
                                            End Try

                                            ' The full layout keeps the old value when its field
                                            ' is empty, but this assignment always runs. If
                                            ' DateFromBinary throws here, the catch at the end of
                                            ' the Do skips the rest of the short-layout fields.
                                            ADUser.ActiveState.LastActiveTime = DateFromBinary(Vals(2))

                                            If Vals(3).Length > 0 Then
                                                ' Uptimes are "*"-separated and run opposite to the
                                                ' list: SubVals2(FNC) goes to IP_MAC(Count-1-FNC).
                                                ' With 3 accesses, value 0 lands on IP_MAC(2) and
                                                ' value 2 on IP_MAC(0). Fewer values than accesses
                                                ' throws, and the catch at the end of the Do skips
                                                ' the remaining short-layout fields.
                                                Dim SubVals2() = Vals(3).Split("*"c)

                                                For FNC = ADUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    ' Values beyond the access count are never read. A
                                                    ' non-numeric value leaves that slot's PPP_Uptime
                                                    ' unchanged.
                                                    If IsNumeric(SubVals2(FNC)) Then
                                                        Dim UDIF As Long = (DateFromBinary(SubVals2(FNC)) - ADUser.Autorize.IP_MAC(ADUser.Autorize.IP_MAC.Count - 1 - FNC).PPP_Uptime).Ticks
                                                        ADUser.Autorize.IP_MAC(ADUser.Autorize.IP_MAC.Count - 1 - FNC).PPP_Uptime = DateFromBinary(SubVals2(FNC))
                                                    End If

                                                Next
                                            End If

                                            Try
                                                ' Short records never remove custom fields. Removing
                                                ' the fields that a record no longer lists happens
                                                ' only in the full-layout block further down.
                                                Dim getSomeVals2 As New List(Of Long)

                                                ' In the short layout the GUID and value are split
                                                ' on "*", so a value containing "*" is cut at its
                                                ' first "*". Entries with no "*" are skipped.
                                                For Each Str2 As String In Split(Vals(4), "/\")
                                                    Dim SubVals3() = Str2.Split("*"c)
                                                    If SubVals3.Length > 1 Then
                                                        Try
                                                            ' A non-numeric GUID throws here before it is
                                                            ' recorded, and the catch below logs the entry and
                                                            ' moves on to the next one.
                                                            Dim vGUID = CLng(SubVals3(0))
                                                            getSomeVals2.Add(vGUID)
                                                            Dim oVal As Object = ""
                                                            Dim SpeedI As SpeedFieldInfo = Nothing
                                                            Dim TrafI As TrafficFieldInfo = Nothing
                                                            ' An existing field with this GUID is updated in
                                                            ' place, and GoTo Ex0 skips the creation of a new
                                                            ' field.
                                                            For FF = 0 To ADUser.PersonalInfo.Fields.Count - 1
                                                                If ADUser.PersonalInfo.Fields(FF).FieldGUID = vGUID Then
                                                                    If ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Speed Then
                                                                        ' A Speed value has six "||"-separated parts: two
                                                                        ' dates decoded with DateFromBinary followed by four
                                                                        ' more values, in the order of the SpeedFieldInfo
                                                                        ' constructor arguments. Fewer than six parts
                                                                        ' throws, and the error is logged for this entry.
                                                                        Dim sVals() = Split(SubVals3(1), "||")
                                                                        oVal = {""}
                                                                        If IsNothing(ADUser.PersonalInfo.Fields(FF).SpeedField) Then
                                                                            SpeedI = New SpeedFieldInfo(DateFromBinary(sVals(0)), DateFromBinary(sVals(1)), sVals(2), sVals(3), sVals(4), sVals(5))
                                                                        Else
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.RxDate = DateFromBinary(sVals(0))
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.TxDate = DateFromBinary(sVals(1))
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.RxTraf = sVals(2)
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.TxTraf = sVals(3)
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.CurRx = sVals(4)
                                                                            ADUser.PersonalInfo.Fields(FF).SpeedField.CurTx = sVals(5)
                                                                        End If

                                                                    ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Traffic Then
                                                                        ' A Traffic value is likewise six "||"-separated
                                                                        ' parts. Fewer than six throws, and the error is
                                                                        ' logged for this entry.
                                                                        Dim sVals() = Split(SubVals3(1), "||")
                                                                        oVal = {""}
                                                                        If IsNothing(ADUser.PersonalInfo.Fields(FF).SpeedField) Then
                                                                            TrafI = New TrafficFieldInfo(sVals(0), sVals(1), sVals(2), sVals(3), sVals(4), sVals(5))
                                                                        Else
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.CurDayTraffic = sVals(0)
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.CurDayTrafficOut = sVals(1)
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.CurMonthTraffic = sVals(2)
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.CurMonthTrafficOut = sVals(3)
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.Traffic = sVals(4)
                                                                            ADUser.PersonalInfo.Fields(FF).TrafField.TrafficOut = sVals(5)
                                                                        End If

                                                                    ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.DateValue Then
                                                                        ' A DateValue field with a non-numeric raw value is
                                                                        ' left as an empty string.
                                                                        If IsNumeric(SubVals3(1)) Then
                                                                            ' The raw text is converted with CLng before
                                                                            ' DateFromBinary, so a numeric value outside the
                                                                            ' Long range throws here and is logged.
                                                                            oVal = DateFromBinary(CLng(SubVals3(1)))
                                                                        End If
                                                                    ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.NumValue Then
                                                                        ' A NumValue field with non-numeric text becomes 0
                                                                        ' after separator normalisation.
                                                                        SubVals3(1) = SubVals3(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                        If IsNumeric(SubVals3(1)) Then
                                                                            ' IsNumeric and CDec both parse with the current
                                                                            ' culture, so the replacement above must produce
                                                                            ' that culture's separator for the value to pass.
                                                                            oVal = CDec(SubVals3(1))
                                                                        Else
                                                                            oVal = 0
                                                                        End If
                                                                    ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Master Then
                                                                        ' A Master value must be exactly "id||text" with a
                                                                        ' numeric id, giving {Long, String}. Anything else
                                                                        ' leaves an empty string.
                                                                        Dim FLDvals = Split(SubVals3(1), "||")
                                                                        If FLDvals.Length = 2 Then
                                                                            ' Example: "42||Main" gives {42, "Main"}, while
                                                                            ' "x||Main" and "42||Main||y" both leave FieldValue
                                                                            ' as the empty string.
                                                                            If IsNumeric(FLDvals(0)) Then oVal = {CLng(FLDvals(0)), FLDvals(1)}
                                                                        End If
                                                                    ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.File Or ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Stock Then
                                                                        ' File and Stock values are "name||id", giving
                                                                        ' {String, Long}, or "name||id||amount", giving
                                                                        ' {String, Long, Decimal}. Other shapes leave an
                                                                        ' empty string.
                                                                        Dim FLDvals = Split(SubVals3(1), "||")
                                                                        If FLDvals.Length = 2 Then
                                                                            ' Example: "scan.pdf||17" gives {"scan.pdf", 17}.
                                                                            ' Three parts give a three-element array with the
                                                                            ' third part converted by CDec, and "scan.pdf" on
                                                                            ' its own leaves the empty string.
                                                                            If IsNumeric(FLDvals(1)) Then oVal = {FLDvals(0), CLng(FLDvals(1))}
                                                                        ElseIf FLDvals.Length = 3 Then
                                                                            FLDvals(2) = FLDvals(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                            If IsNumeric(FLDvals(1)) And IsNumeric(FLDvals(2)) Then oVal = {FLDvals(0), CLng(FLDvals(1)), CDec(FLDvals(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))}
                                                                        End If
                                                                    Else
                                                                        ' Every other field type keeps the raw text.
                                                                        oVal = SubVals3(1)
                                                                    End If
                                                                    ' Speed and Traffic fields store {""} as FieldValue;
                                                                    ' their data lives in SpeedField and TrafField.
                                                                    ADUser.PersonalInfo.Fields(FF).FieldValue = oVal
                                                                    ADUser.PersonalInfo.Fields(FF).SpeedField = SpeedI
                                                                    ADUser.PersonalInfo.Fields(FF).TrafField = TrafI
                                                                    GoTo Ex0
                                                                End If
                                                            Next
                                                            ' In the short layout, an unknown GUID creates a
                                                            ' field only for the Speed and Traffic types; every
                                                            ' other type jumps to Ex0 and is skipped. With fewer
                                                            ' than 6 "||" parts the field is still added, but
                                                            ' without a SpeedField or TrafField.
                                                            Dim FT As FieldTypeInfo = FindIndexCore.FindFieldTypeFromXML(SubVals3(0))
                                                            If FT = FieldTypeInfo.Unknown Then
                                                                Dim FLD0 As Settings.Fields = FindIndexCore.FindFields(SubVals3(0), -1)
                                                                If Not IsNothing(FLD0) Then FT = FLD0.FieldType
                                                            End If
                                                            If Not FT = FieldTypeInfo.Unknown Then

                                                                If FT = FieldTypeInfo.Speed Then
                                                                    Dim sVals() = Split(SubVals3(1), "||")
                                                                    oVal = {""}
                                                                    If Not sVals.Length < 6 Then
                                                                        SpeedI = New SpeedFieldInfo(DateFromBinary(sVals(0)), DateFromBinary(sVals(1)), sVals(2), sVals(3), sVals(4), sVals(5))
                                                                    End If
                                                                ElseIf FT = FieldTypeInfo.Traffic Then
                                                                    Dim sVals() = Split(SubVals3(1), "||")
                                                                    oVal = {""}
                                                                    If Not sVals.Length < 6 Then
                                                                        TrafI = New TrafficFieldInfo(sVals(0), sVals(1), sVals(2), sVals(3), sVals(4), sVals(5))
                                                                    End If
                                                                Else
                                                                    GoTo Ex0
                                                                End If
                                                                ' Only Speed and Traffic reach this constructor, so
                                                                ' a field created from a short record always starts
                                                                ' with {""} as its value.
                                                                Dim FNewU As New User.PersonalInfo2.FieldsAndValues(vGUID, oVal, FT)
                                                                FNewU.SpeedField = SpeedI
                                                                FNewU.TrafField = TrafI
                                                                ADUser.PersonalInfo.Fields.Add(FNewU)
                                                            End If
' Ex0 lies inside the per-entry Try, so both the in-place update and the skipped types jump here
' without leaving the exception handling for this entry.
Ex0:
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", True, False)
                                                        End Try
                                                    End If
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False, False)
                                            End Try

                                            ' The friendly-access end is the parse time plus
                                            ' Vals(5) seconds, so a value of 3600 means one hour
                                            ' after this line runs. A non-numeric value throws and
                                            ' skips the rest of the short-layout fields.
                                            ADUser.Billing.FriendlyAccessEndTime = Now.AddSeconds(Vals(5))
                                            ' Money is assigned from the normalised text by
                                            ' implicit conversion, while the full layout converts
                                            ' its balance with CSng first. A non-numeric value
                                            ' throws and skips the activity list below.
                                            ADUser.Billing.Money = Vals(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                            ' The activity GUID list is rebuilt from scratch.
                                            ' Non-numeric parts, including an empty trailing one,
                                            ' are skipped.
                                            ADUser.ActiveState.LastActivityTiksGUID.Clear()
                                            ' Example: "11*x*13*" keeps 11 and 13.
                                            For Each Str2 As String In Vals(8).Split("*"c)
                                                If IsNumeric(Str2) Then
                                                    ADUser.ActiveState.LastActivityTiksGUID.Add(Str2)
                                                End If
                                            Next
                                            ' Short-layout records stop here. Continue For
                                            ' releases the RU0 lock, and none of the full-layout
                                            ' blocks below apply to them.
                                            Continue For
                                        Else
                                            If Vals.Length < User_BandwidthDef Then
                                                If Not NoAddInfo Then
                                                    NoAddInfo = True
                                                    Continue Do
                                                End If
                                            End If
                                            ' CSng keeps about seven significant digits, so a
                                            ' balance of 12345678.91 is stored as 12345679. A
                                            ' non-numeric value throws and, through the catch of
                                            ' the Do, skips the rest of this branch, Connected
                                            ' through AutoPromisePay.
                                            ADUser.Billing.Money = CSng(Vals(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                            ' Full layout: 2 balance, 3 connected state, 4
                                            ' activity GUIDs, 5 last active time, 6 host name, 7
                                            ' agent, 8 days to stop, 9 auto promised pay.
                                            ADUser.ActiveState.Connected = Vals(3)
                                            ' The activity list is cleared and refilled as in the
                                            ' short layout, but from Vals(4) instead of Vals(8).
                                            ADUser.ActiveState.LastActivityTiksGUID.Clear()
                                            For Each Str2 As String In Vals(4).Split("*"c)
                                                If IsNumeric(Str2) Then
                                                    ADUser.ActiveState.LastActivityTiksGUID.Add(Str2)
                                                End If
                                            Next
                                            ' An empty Vals(5) keeps the previous LastActiveTime.
                                            If Vals(5).Length > 0 Then
                                                ADUser.ActiveState.LastActiveTime = DateFromBinary(Vals(5))
                                            Else
                                            End If
                                            ADUser.ActiveState.HostName = Vals(6)
                                            ADUser.ActiveState.ConnectedAgent = Vals(7)
                                            ADUser.ActiveState.DaysToStop3 = Vals(8)
                                            ' CBool is the last step of this branch. If it throws,
                                            ' the earlier fields of the branch keep their new
                                            ' values and control still reaches the groups below.
                                            ADUser.Billing.AutoPromisePay = CBool(Vals(9))
                                        End If
                                        ' Only full-layout records reach this Exit Do, because the
                                        ' short branch leaves through Continue For when it
                                        ' finishes. Control then goes on to the groups after the
                                        ' loop.
                                        Exit Do
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False)
                                        ' For a short-layout record that throws, this Exit Do also
                                        ' leads into the groups below. They then read the same
                                        ' Vals by full-layout positions, and each group that fails
                                        ' is logged on its own.
                                        Exit Do
                                    End Try
                                Loop
                                ' From here each group of fields has its own Try. A bad value
                                ' aborts only the rest of its group; earlier groups keep their
                                ' assignments and later groups still run.
                                Try
                                    ' BurstProz and BurstTime are assigned by implicit conversion.
                                    ' The first value that cannot be converted ends this group,
                                    ' and the group lookup below is then skipped for this record.
                                    ADUser.Billing.BurstProz = Vals(11)
                                    ADUser.Billing.BurstTime = Vals(ClientDate_2)
                                    ADUser.Billing.CreationDate = DateFromBinary(Vals(13))
                                    ADUser.Billing.DelayedPayStartIn = DateFromBinary(Vals(14))
                                    ADUser.Billing.FeeDate = DateFromBinary(Vals(15))
                                    ADUser.Billing.FeeTime = DateFromBinary(Vals(16))
                                    ' The null group GUID maps to the shared NullGroup. Any other
                                    ' GUID is looked up with Vals(124), and an unknown group
                                    ' leaves the current one unchanged.
                                    If Not (CLng(Vals(17)) = NullGroup.GUID) Then
                                        Dim GL0 As GroupInfo = FindIndexCore.FindGroupIndexFromGUID(Vals(17), Vals(124), Nothing)
                                        If Not IsNothing(GL0) Then ADUser.Billing.Group = GL0
                                    Else
                                        ADUser.Billing.Group = NullGroup
                                    End If

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try

                                Try
                                    ' Rebuilt from "/\" entries of "id*text". Only entries with a
                                    ' numeric id and non-empty text are kept.
                                    ADUser.Billing.LanFromBallance.Clear()
                                    For Each Str2 As String In Split(Vals(18), "/\")
                                        Dim values() As String = Str2.Split("*"c)
                                        If values.Length > 1 Then
                                            If IsNumeric(values(0)) And values(1).Length > 0 Then
                                                ADUser.Billing.LanFromBallance.Add(New User.BillingInfo.LansAndTiks(CLng(values(0)), values(1)))
                                            End If
                                        End If
                                    Next
                                    ' NextTarif takes the raw text here and is not looked up
                                    ' against the tariff list.
                                    ADUser.Billing.MasterGUID = Vals(19)
                                    ADUser.Billing.NextTarif = Vals(20)
                                    ADUser.Billing.NextTarifChangeDate = DateFromBinary(Vals(21))
                                    ' Several positions are given by shared named constants
                                    ' instead of literals. They must keep matching the field order
                                    ' of the record.
                                    ADUser.Billing.PersonalCredit = Vals(User_Cash0).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ADUser.Billing.PersonalCreditAlgoritm = Vals(User_Cash)
                                    ADUser.Billing.PersonalFee = Vals(24).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ADUser.Billing.PersonalFeeAlgoritm = Vals(User_BillState)
                                    ADUser.Billing.PersonalGuarantieedSpeed = Vals(26).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ADUser.Billing.PersonalGuarantieedType = Vals(27)

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try

                                Try
                                    ' The null tariff GUID maps to NullTarif. Otherwise
                                    ' _PrevTarifGUID is stored even when the tariff is not found
                                    ' locally, so the GUID is kept while PrevTarif stays
                                    ' unchanged.
                                    Dim PrevTarifGUID As Long = Vals(28)
                                    If PrevTarifGUID = NullTarif.GUID Then
                                        ADUser.Billing.PrevTarif = NullTarif
                                    Else
                                        ' Vals(126) is passed along with the GUID, so a previous
                                        ' tariff other than the null one needs a record of at
                                        ' least 127 fields. If that read throws, _PrevTarifGUID is
                                        ' not stored either.
                                        Dim TR0 As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(Vals(28), Vals(126))
                                        If Not IsNothing(TR0) Then ADUser.Billing.PrevTarif = TR0
                                        ADUser.Billing._PrevTarifGUID = Vals(28)
                                    End If
                                    ADUser.Billing.ReservationStart = DateFromBinary(Vals(29))
                                    ' User_BandwidthDef, the layout threshold, is reused here as a
                                    ' field index.
                                    ADUser.Billing.ReservingParentGUID = Vals(User_BandwidthDef)

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' A found tariff wins. An unfound GUID equal to NullTarif's
                                    ' sets NullTarif, and any other unfound GUID leaves the
                                    ' current tariff as it is.
                                    Dim TR2 As TarifInfo = FindIndexCore.FindTarifIndexFromGUID(Vals(User_InBandwidth), Vals(125))
                                    If Not IsNothing(TR2) Then
                                        ADUser.Billing.Tarif = TR2
                                    ElseIf CLng(Vals(User_InBandwidth)) = NullTarif.GUID Then
                                        ADUser.Billing.Tarif = NullTarif
                                    End If
                                    ADUser.Billing.TopRx = Vals(32)
                                    ADUser.Billing.TopTx = Vals(33)
                                    ADUser.Billing.TurboGUID = Vals(34)
                                    ADUser.Billing.TurboLen = Vals(35)
                                    ADUser.Billing.TurboStartIn = DateFromBinary(Vals(36))
                                    ADUser.Billing.UsePersonalGuarantieedSpeed = Vals(37)
                                    ADUser.Billing.UsePersonalSpeed = Vals(38)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try

                                Try
                                    ' Address and bank fields are copied as text. BornDate is the
                                    ' only decoded value in this group, so a bad date stops the
                                    ' group before BornIn, the comment fields and _Contract.
                                    ADUser.PersonalInfo.Address = Vals(39)
                                    ADUser.PersonalInfo.Address2 = Vals(40)
                                    ADUser.PersonalInfo.Bank = Vals(41)
                                    ADUser.PersonalInfo.BIK = Vals(42)
                                    ADUser.PersonalInfo.BornDate = DateFromBinary(Vals(User_Blocked))
                                    ADUser.PersonalInfo.BornIn = Vals(User_Active)
                                    ADUser.PersonalInfo.Comments = Vals(User_BillTraffic)
                                    ADUser.PersonalInfo.Comments2 = Vals(46)
                                    ADUser.PersonalInfo.Comments3 = Vals(47)
                                    ADUser.PersonalInfo.Comments4 = Vals(User_BillBall)
                                    ADUser.PersonalInfo._Contract = Vals(49)

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ADUser.PersonalInfo.HomeTel = Vals(ClientTx)
                                    ADUser.PersonalInfo.Telegram = Vals(52)
                                    ADUser.PersonalInfo.INN = Vals(53)
                                    ADUser.PersonalInfo.KPP = Vals(54)
                                    ADUser.PersonalInfo.KS = Vals(55)
                                    ADUser.PersonalInfo.Mail = Vals(56)
                                    ADUser.PersonalInfo.MobileTel = Vals(57)
                                    ADUser.PersonalInfo.OGRN = Vals(User_RxCurrSpeed)
                                    ADUser.PersonalInfo.Principal = Vals(60)

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' The nested Try keeps a failure among these four fields from
                                    ' stopping the current-services and access parsing that follow
                                    ' in the same outer Try.
                                    Try
                                        ADUser.PersonalInfo.RS = Vals(User_ClientIP)
                                        ADUser.PersonalInfo.WhatsApp = Vals(62)
                                        ADUser.Autorize.Client = Vals(User_Currency)
                                        ADUser.Billing.DelayedFeeLen = Vals(64)
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False)

                                    End Try

                                    ' Current services follow the same resize-and-reverse scheme
                                    ' as accesses. UP2 starts at the part count minus 2 and is
                                    ' decremented for every part, and each entry has 15
                                    ' "*"-separated values.
                                    Dim Vals2() = Split(Vals(User_Credit), "/\")
                                    Dim UP2 As Integer = Vals2.Length - 2
                                    ' Example: with one stored service and three listed in the
                                    ' record, UP2 is 2, so FNC runs from 0 to 1 and adds two
                                    ' placeholders, giving 3.
                                    For FNC = ADUser.Billing.CurServices.Count - 1 To UP2 - 1
                                        ' Placeholders are built with zero values, Date.MinValue,
                                        ' empty text and Now, and the parse loop below overwrites
                                        ' each placeholder whose entry parses.
                                        Dim FD As New CurServiceInfo(0, Date.MinValue, "", 0, Now, "")
                                        If Not IsNothing(FD) Then
                                            ADUser.Billing.CurServices.Add(FD)
                                        End If
                                    Next
                                    ' Example: with four stored services and UP2 at 1, indices 3
                                    ' and 2 are removed, leaving two.
                                    For FNC = ADUser.Billing.CurServices.Count - 1 To UP2 + 1 Step -1
                                        Dim RemCurS As CurServiceInfo = ADUser.Billing.CurServices(FNC)
                                        ADUser.Billing.CurServices.Remove(RemCurS)
                                    Next
                                    Try
                                        ' Example: "s1/\s2/\" splits into three parts with UP2 at
                                        ' 1. s1 fills CurServices(1), s2 fills CurServices(0), and
                                        ' the empty third part arrives with UP2 at -1 and is
                                        ' skipped.
                                        For Each Str0 In Vals2
                                            ' The UP2 >= 0 guard skips the trailing part left
                                            ' after the last separator.
                                            If UP2 >= 0 And Str0.Length > 0 Then
                                                ' An entry with fewer than 15 parts throws at its
                                                ' first missing index. The catch sits outside the
                                                ' For Each, so the services after it are not parsed
                                                ' at all.
                                                Dim SubVals5() = Split(Str0, "*")
                                                ' Indexing CurServices(UP2) and writing in place
                                                ' keeps the CurServiceInfo objects that existed
                                                ' before, so they are updated rather than replaced.
                                                Dim FV As CurServiceInfo = ADUser.Billing.CurServices(UP2)
                                                If Not IsNothing(FV) Then
                                                    FV.DstGUID = SubVals5(0)
                                                    FV.LastFeeDate = DateFromBinary(SubVals5(1))
                                                    FV.CurPays = SubVals5(2)
                                                    FV.PersonalFeeAlgoritm = SubVals5(3)
                                                    FV.PersonalFee = SubVals5(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                    FV.PersonalFeePlaneDisable = SubVals5(5)
                                                    FV.PersonalFeeDisableTime = DateFromBinary(SubVals5(6))
                                                    FV.BlockedWithNoMoney = SubVals5(7)
                                                    FV.Tag = SubVals5(8)
                                                    FV.StartDate = DateFromBinary(SubVals5(9))
                                                    FV.PlanedState = SubVals5(10)
                                                    FV.PlanedDisableDate = DateFromBinary(SubVals5(11))
                                                    FV.StockMultiplier = SubVals5(ClientDate_2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                    FV.PersonalFeeDisableAtTariffChanged = SubVals5(13)
                                                    FV.PayMultiplier = SubVals5(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                End If
                                            End If
                                            UP2 -= 1
                                        Next
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True, False)
                                    End Try
                                    Try
                                        ' An access string of 10 characters or fewer leaves the
                                        ' existing access list untouched. Otherwise it is parsed
                                        ' exactly as in the short layout.
                                        If Vals(1).Length > 10 Then
                                            Dim Vals3() = Split(Vals(1), "/|\")
                                            ' UP2 is reused from the services loop and reset here
                                            ' to the highest slot index, under the same
                                            ' trailing-separator rule as the short layout.
                                            UP2 = Vals3.Length - 2
                                            For FNC = ADUser.Autorize.IP_MAC.Count - 1 To UP2 - 1
                                                ADUser.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, RU0))
                                            Next
                                            For FNC = ADUser.Autorize.IP_MAC.Count - 1 To UP2 + 1 Step -1
                                                ADUser.Autorize.IP_MAC.RemoveAt(FNC)
                                            Next

                                            For Each Str As String In Vals3
                                                Dim Vals4() = Split(Str, "/\")
                                                ' The partial-assignment rule of the short layout
                                                ' applies here too: an entry with 9 to 19 parts
                                                ' keeps the values assigned before it throws.
                                                If Vals4.Length > 8 Then
                                                    Try
                                                        Dim FV As IP_MAC_Info = ADUser.Autorize.IP_MAC(UP2)
                                                        FV.CurRx = Vals4(0)
                                                        FV.CurTx = Vals4(1)
                                                        FV.CurDayTraffic = Vals4(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.CurDayTrafficOut = Vals4(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.CurMonthTraffic = Vals4(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.CurMonthTrafficOut = Vals4(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.Traffic = Vals4(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.TrafficOut = Vals4(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        FV.PPP_IP = Vals4(8)

                                                        ' As in the short layout, slot 0 carries the main
                                                        ' credentials and the other slots carry their own.
                                                        If UP2 = 0 Then
                                                            ADUser.Autorize.Login = Vals4(9)
                                                            ADUser.Autorize.Pass = Vals4(10)
                                                        Else
                                                            FV.AdditionalCrendential.Login = Vals4(9)
                                                            FV.AdditionalCrendential.Pass = Vals4(10)
                                                        End If

                                                        FV.IP = Vals4(11)
                                                        FV.MAC = Vals4(ClientDate_2)
                                                        FV.Comment = Vals4(13)
                                                        FV.IsWhiteIP = CBool(Vals4(14))
                                                        FV._GUID = Vals4(15)
                                                        FV.CallerID = Vals4(16)
                                                        FV.CreationDate = DateFromBinary(Vals4(17))
                                                        FV.LastActiveTime = DateFromBinary(Vals4(18))
                                                        FV.Acc_index = Vals4(19)
                                                    Catch ex As Exception
                                                        ErrorToLog(ex, "", False, False)
                                                    End Try

                                                End If
                                                ' UP2 drops for every part, parsed or not, so later
                                                ' parts stay aligned with their slots. The trailing
                                                ' empty part arrives at -1 and fails the length
                                                ' check.
                                                UP2 -= 1
                                            Next
                                        End If


                                    Catch ex As Exception
                                        ' A failure while splitting or resizing is logged here,
                                        ' and IP_MAC is left as far as the resize got. The slot-0
                                        ' guarantee below still runs, because it sits in a
                                        ' separate Try.
                                        ErrorToLog(ex, "", False, False)
                                    End Try

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)
                                End Try

                                Try
                                    ' Ensures IP_MAC(0) exists even when the record carried no
                                    ' accesses, since the main credentials and the uptime mapping
                                    ' use that slot.
                                    If ADUser.Autorize.IP_MAC.Count = 0 Then ADUser.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, RU0))


                                    ' A failure among these four assignments leaves DaysToStop2
                                    ' and both date pairs unassigned for this record.
                                    ADUser.Billing.StatusON = Vals(66)
                                    ADUser.Billing.StatusON2 = Vals(67)
                                    ADUser.Billing.SetRx = Vals(User_LastTraffActive)
                                    ADUser.Billing.SetTx = Vals(69)
                                    ADUser.ActiveState.DaysToStop2 = DateFromBinary(Vals(70))

                                    ' Both dates are decoded before either one is tested, so a
                                    ' failure decoding Vals(73) also leaves the start date
                                    ' untouched.
                                    Dim _D1 As Date = DateFromBinary(Vals(72))
                                    Dim _D2 As Date = DateFromBinary(Vals(73))

                                    ' A start date is accepted only if it lies less than 33333
                                    ' days (about 91 years) before now, and future dates always
                                    ' pass. Date.MinValue is far outside this range and is
                                    ' rejected. In that case Date1 becomes an empty string, while
                                    ' _Date1 and _StartDate keep their previous values.
                                    If (Now - _D1).TotalDays < 33333 Then
                                        ' Example: a start date 400 days in the past gives 400,
                                        ' which is under 33333, so _Date1, _StartDate and Date1
                                        ' all take it. A date 200 years back fails the test, and
                                        ' only Date1 is blanked.
                                        ADUser.Autorize._Date1 = _D1
                                        ADUser.Autorize._StartDate = _D1
                                        ADUser.Autorize.Date1 = _D1
                                    Else
                                        ADUser.Autorize.Date1 = ""
                                    End If

                                    ' Date.MaxValue marks "no stop date". It sets Date2 to an
                                    ' empty string and leaves _Date2 and _StopDate unchanged.
                                    If Not _D2 = Date.MaxValue Then
                                        ADUser.Autorize._Date2 = _D2
                                        ADUser.Autorize._StopDate = _D2
                                        ADUser.Autorize.Date2 = _D2
                                    Else
                                        ADUser.Autorize.Date2 = ""
                                    End If

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' Uptimes are mapped in reverse order, as for the short
                                    ' layout: Vals2(FNC) goes to IP_MAC(Count-1-FNC).
                                    If Vals(74).Length > 0 Then
                                        ' Fewer "*" values than accesses throws at the first
                                        ' missing index, before any uptime is written. The catch
                                        ' of this group then skips PaysInCurMonth and every
                                        ' scheduled-payment change for this record.
                                        Dim Vals2() = Vals(74).Split("*"c)
                                        For FNC = ADUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            If IsNumeric(Vals2(FNC)) Then
                                                Dim uDIF As Long = (DateFromBinary(Vals2(FNC)) - ADUser.Autorize.IP_MAC(ADUser.Autorize.IP_MAC.Count - 1 - FNC).PPP_Uptime).Ticks
                                                ADUser.Autorize.IP_MAC(ADUser.Autorize.IP_MAC.Count - 1 - FNC).PPP_Uptime = DateFromBinary(Vals2(FNC))
                                            End If
                                        Next
                                    End If
                                    ADUser.Billing.PaysInCurMonth = Vals(User_IsDialIn).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                                    ' ExecFlag is sized to the scheduled payments that exist
                                    ' before parsing. Matched entries are flagged, and unflagged
                                    ' ones are removed at the end. Entries appended during parsing
                                    ' lie beyond ExecFlag and are never removed.
                                    Dim ExecFlag(ADUser.Billing.ScheduledPaying.Count - 1) As Boolean
                                    ' Scheduled payments are "^"-separated, and each has
                                    ' "*"-separated parts. Index 3 is the GUID used for matching,
                                    ' 5 the system flag, and 6 to 13 the extra fields of system
                                    ' payments.
                                    Dim Vals3() = Vals(76).Split("^"c)
                                    If Not IsNothing(Vals3) Then
                                        For Each Str As String In Vals3
                                            Dim Vals2() = Str.Split("*"c)
                                            ' An entry with exactly five parts passes this check
                                            ' but throws when Vals2(5) is read. That read is
                                            ' outside the inner Try, so the catch of the group
                                            ' skips the remaining entries and the removal sweep.
                                            If Vals2.Length > 4 Then
                                                ' Matching walks backward and the first hit wins via
                                                ' GoTo Ex1. If two existing entries share a GUID,
                                                ' only one is flagged and the sweep removes the
                                                ' other.
                                                Dim SPGUID As Integer = Vals2(3)
                                                Dim SPSys As Boolean = Vals2(5)
                                                ' Count is read each time this loop starts, so the
                                                ' search also covers entries appended for earlier
                                                ' parts of the same field.
                                                For FF = ADUser.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                                    ' The empty Catch makes a failing candidate count as
                                                    ' a non-match: the search goes on to lower indices,
                                                    ' and that existing entry stays unflagged.
                                                    Try
                                                        Dim SP2 As User.BillingInfo.ScheduledPayingInfo = ADUser.Billing.ScheduledPaying(FF)
                                                        If Not IsNothing(SP2) Then
                                                            If SP2.GUID = SPGUID Then
                                                                ' All parts are converted into locals before SP2 is
                                                                ' touched, so a conversion failure leaves the
                                                                ' matched entry completely unchanged instead of half
                                                                ' updated.
                                                                Dim _PayDate As Date = DateFromBinary(Vals2(0))
                                                                Dim _PaySize As Decimal = Vals2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                Dim _Comment As String = Vals2(2)
                                                                Dim _GUID As Integer = Vals2(3)
                                                                Dim _PeriodType As Integer = Vals2(4)
                                                                Dim _SystemPayInitializer As User.BillingInfo.ScheduledPayingServiceInitializer = Vals2(7)
                                                                Dim _DstGUID As Long = Vals2(6)
                                                                Dim _SystemPayAction As User.BillingInfo.ScheduledPayingServiceAction = Vals2(8)
                                                                Dim _Part As Boolean = Vals2(9)
                                                                Dim _Changed As Boolean = Vals2(10)
                                                                Dim _IsPersonalFee As Boolean = Vals2(11)
                                                                Dim _PlannedPaySize As Decimal = Vals2(ClientDate_2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                Dim _Locked As Boolean = Vals2(13)

                                                                SP2.PayDate = DateFromBinary(Vals2(0))
                                                                SP2.Comment = Vals2(2)
                                                                SP2.PaySize = _PaySize
                                                                SP2.PeriodType = _PeriodType
                                                                SP2.IsSystemPayment = SPSys
                                                                SP2.DstGUID = _DstGUID
                                                                SP2.SystemPayInitializer = _SystemPayInitializer
                                                                SP2.SystemPayAction = _SystemPayAction
                                                                SP2.Part = _Part
                                                                SP2.Changed = _Changed
                                                                SP2.ThisIsPersonalFee = _IsPersonalFee
                                                                SP2.PlannedPaySize = _PlannedPaySize
                                                                SP2.Locked = _Locked
                                                                ExecFlag(FF) = True
                                                                GoTo Ex1
                                                            End If
                                                        End If
                                                    Catch ex As Exception

                                                    End Try
                                                Next
                                                ' An unmatched system payment is built with every
                                                ' parameter. Any other unmatched payment uses the
                                                ' short constructor (date, size, comment, GUID,
                                                ' period), and its parts after index 5 are ignored.
                                                If SPSys Then

                                                    Dim _PayDate As Date = DateFromBinary(Vals2(0))
                                                    Dim _PaySize As Decimal = Vals2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                    Dim _Comment As String = Vals2(2)
                                                    Dim _GUID As Integer = Vals2(3)
                                                    Dim _PeriodType As Integer = Vals2(4)
                                                    Dim _SystemPayInitializer As User.BillingInfo.ScheduledPayingServiceInitializer = Vals2(7)
                                                    Dim _DstGUID As Long = Vals2(6)
                                                    Dim _SystemPayAction As User.BillingInfo.ScheduledPayingServiceAction = Vals2(8)
                                                    Dim _Part As Boolean = Vals2(9)
                                                    Dim _Changed As Boolean = Vals2(10)
                                                    Dim _IsPersonalFee As Boolean = Vals2(11)
                                                    Dim _PlannedPaySize As Decimal = Vals2(ClientDate_2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                    Dim _Locked As Boolean = Vals2(13)
                                                    ' ADUser is passed to the constructor. Comment and
                                                    ' PlannedPaySize are set on the new entry after
                                                    ' construction, not through the constructor.
                                                    Dim SP As New User.BillingInfo.ScheduledPayingInfo(_PayDate, _PaySize, ADUser, _GUID, _PeriodType, _SystemPayInitializer, _DstGUID, _SystemPayAction, _Part, _Changed, _IsPersonalFee, _Locked)
                                                    If Not IsNothing(SP) Then
                                                        SP.Comment = _Comment
                                                        SP.PlannedPaySize = _PlannedPaySize
                                                        ADUser.Billing.ScheduledPaying.Add(SP)
                                                    End If
                                                Else
                                                    ' The short constructor receives the raw text of the
                                                    ' size, GUID and period parts along with ADUser. A
                                                    ' failure here is outside any inner Try and ends the
                                                    ' group before the sweep.
                                                    ADUser.Billing.ScheduledPaying.Add(New User.BillingInfo.ScheduledPayingInfo(DateFromBinary(Vals2(0)), Vals2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Vals2(2), ADUser, Vals2(3), Vals2(4)))
                                                End If
' A matched entry jumps here, past both creation branches, and the loop moves on to the next "^"
' part.
Ex1:
                                            End If
                                        Next
                                    End If
                                    Try
                                        ' Removes from the highest index down so that each
                                        ' RemoveAt leaves lower indices valid. An exception is
                                        ' swallowed, leaving the remaining unflagged entries in
                                        ' place.
                                        For FNC = ExecFlag.Length - 1 To 0 Step -1
                                            If Not ExecFlag(FNC) Then
                                                ADUser.Billing.ScheduledPaying.RemoveAt(FNC)
                                            End If
                                        Next
                                    Catch exx As Exception

                                    End Try

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' DelayedFeeAlreadyPayed is converted first. If it throws, the
                                    ' time-billing table, LastFeeWriteOff and the name fields are
                                    ' all skipped for this record.
                                    ADUser.Billing.DelayedFeeAlreadyPayed = CBool(Vals(User_AttrPart)) 'DelayedFeeAlreadyPayed
                                    ' The time-billing table arrives Base64-encoded and
                                    ' "/\"-separated. The decoded parts are passed to
                                    ' BillingCore.TimeBill together with the 24-hour fields.
                                    ADUser.Billing.TimeBilling.TimeBillingData = Split(BASE64ToString(Vals(User_LastAnyTraffActive)), "/\")
                                    ' TimeBill is called right after TimeBillingData is replaced,
                                    ' so it works on the table taken from this record, together
                                    ' with the 24-hour members, Useds, Access and two False flags.
                                    BillingCore.TimeBill(ADUser.Billing.TimeBilling.TimeBillingData,
                                                                                ADUser.Billing.TimeBilling.TopRx24h,
                                                                                ADUser.Billing.TimeBilling.TopTx24h,
                                                                                ADUser.Billing.TimeBilling.Priority24h,
                                                                                ADUser.Billing.TimeBilling.Comment24h,
                                                                                ADUser.Billing.TimeBilling.Useds,
                                                                                ADUser.Billing.TimeBilling.Access,
                                                                                False,
                                                                                False)
                                    ADUser.Billing.LastFeeWriteOff = DateFromBinary(Vals(79)) 'LastFeeWriteOff

                                    ADUser.PersonalInfo.PassportScanID = Vals(80)
                                    ADUser.PersonalInfo.Address2ScanID = Vals(81)
                                    ADUser.PersonalInfo.Name = Vals(82)
                                    ADUser.PersonalInfo.Surname = Vals(83)
                                    ADUser.PersonalInfo.MiddleName = Vals(84)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' TmpFiL is a new list for each record, so the file set always
                                    ' comes from this record alone.
                                    Dim TmpFiL As New List(Of User.PersonalInfo2.UserFilesInfo)
                                    ' Files are parsed into a temporary list first. UserFiles is
                                    ' only cleared and refilled under its lock, so code that locks
                                    ' UserFiles never sees a half-built list.
                                    AddFilesToObj(TmpFiL, Vals(85), False)
                                    SyncLock ADUser.PersonalInfo.UserFiles
                                        ADUser.PersonalInfo.UserFiles.Clear()
                                        ADUser.PersonalInfo.UserFiles.AddRange(TmpFiL)
                                    End SyncLock

                                    ADUser.PersonalInfo.PassportVidan = Vals(86)
                                    ADUser.PersonalInfo.PassportDate = DateFromBinary(Vals(87))
                                    ADUser.PersonalInfo.PassportCode = Vals(88)
                                    ADUser.PersonalInfo.PassportSeria = Vals(89)
                                    ADUser.PersonalInfo.PassportNumber = Vals(90)

                                    ' If AddFilesToObj or any passport field fails, the rest of
                                    ' the group, including this flag, is skipped.
                                    ADUser.Billing.PersonalFeePlaneDisable = CBool(Vals(91))

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' PersonalFeeDisableTime, the credit flag and its time, and
                                    ' LastCashAdd come before the turbo array. A failure among
                                    ' them skips the array update for this record.
                                    ADUser.Billing.PersonalFeeDisableTime = DateFromBinary(Vals(92))
                                    ADUser.Billing.PersonalCreditPlaneDisable = CBool(Vals(93))
                                    ADUser.Billing.PersonalCreditDisableTime = DateFromBinary(Vals(94))
                                    ADUser.Billing.LastCashAdd = DateFromBinary(Vals(95))
                                    If Vals(96).Length > 0 Then
                                        Dim Vals3() = Vals(96).Split("*"c)
                                        If Not IsNothing(Vals3) Then
                                            ' An array of 11 to 14 parts passes this check but has
                                            ' no index 14. That throw is logged, and the previous
                                            ' TurboAndPromisePay stays in place.
                                            If Vals3.Length > 10 Then
                                                ' Index 14 is a decimal and has its separator
                                                ' normalised before the whole array replaces the
                                                ' previous one.
                                                Vals3(14) = Vals3(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                ' The lock is taken on the array that is stored now,
                                                ' and the field is then pointed at Vals3, so later
                                                ' SyncLock blocks on TurboAndPromisePay lock the new
                                                ' array. When the field is Nothing, SyncLock throws
                                                ' and the catch below logs it.
                                                SyncLock ADUser.ActiveState.TurboAndPromisePay
                                                    ADUser.ActiveState.TurboAndPromisePay = Nothing
                                                    ADUser.ActiveState.TurboAndPromisePay = Vals3
                                                End SyncLock
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' The ten fields in this group are converted in order. The
                                    ' first failure ends the group, so the bonus traffic values
                                    ' and StopedDate depend on the dates and flags before them
                                    ' succeeding.
                                    ADUser.Billing.WebAuthStarted = DateFromBinary(Vals(97))
                                    ADUser.ActiveState.WebAutorized = CBool(Vals(98))
                                    ADUser.ActiveState.StatusGUID = Vals(99)
                                    ADUser.Autorize.DialIn = CBool(Vals(100))
                                    ADUser.Autorize.DialInName = Vals(101)
                                    ADUser.DayTrafLimits.BonusDayTrafRx = Vals(102)
                                    ADUser.DayTrafLimits.BonusDayTrafTx = Vals(103)
                                    ADUser.MonthTrafLimits.BonusMonthTrafRx = Vals(104)
                                    ADUser.MonthTrafLimits.BonusMonthTrafTx = Vals(105)
                                    ADUser.Billing.StopedDate = DateFromBinary(Vals(106))
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' Enabled is the first conversion here, so a value CBool
                                    ' rejects leaves every later field of the group, including the
                                    ' account identifiers, unchanged.
                                    ADUser.Autorize.Enabled = CBool(Vals(107))
                                    ADUser.Billing.ChangeTarifDate = DateFromBinary(Vals(108))
                                    ADUser.Billing.BlockedWithNoMoney = CBool(Vals(109))
                                    ADUser.Billing.PersonalFeeWithServices = CBool(Vals(110))
                                    ADUser.Billing.BlockReason = Vals(111)
                                    ADUser.Billing.RecomendedPay = Vals(112).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ADUser.Billing.SmotreshkaUserID = Vals(113)
                                    ADUser.Billing.SmotreshkaLogin = Vals(114)
                                    ADUser.Billing.SmotreshkaPass = Vals(115)
                                    ADUser.Billing.OmegaTVUserID = Vals(116)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ADUser.Billing.OmegaTVactivationCode = Vals(117)
                                    ADUser.PersonalInfo.LS = Vals(118)
                                    ADUser.Billing.TV24hUserID = Vals(119)
                                    ADUser.Billing.TV24hLogin = Vals(120)
                                    ADUser.Billing.UserWithoutDelayedFee = Vals(121)
                                    ADUser.Billing.TrinitY_UserID = Vals(122)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' ShortGUID2 is read at index 127, so a record shorter than
                                    ' 128 fields leaves this whole group unchanged.
                                    ADUser.Autorize.ShortGUID2 = Vals(127)
                                    ADUser.PersonalInfo.LegalAddress = Vals(128)
                                    ADUser.PersonalInfo.MailingAddress = Vals(129)
                                    ADUser.PersonalInfo.BillingAddress = Vals(130)
                                    ADUser.Autorize.InterfaseName = Vals(131)
                                    ADUser.Billing.DelayedFeeGUID = Vals(132)
                                    ADUser.Billing.PaymentMinutes = Vals(133)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ADUser.Autorize.HotSpot = Vals(134)
                                    ' Overwrites the CreationDate set from Vals(13). When both
                                    ' parse, Vals(135) wins.
                                    ADUser.Billing.CreationDate = DateFromBinary(Vals(135))
                                    ADUser.PersonalInfo.Inform = Vals(136)
                                    ADUser.PersonalInfo.Inform2 = Vals(137)
                                    ADUser.Billing.ReservationChangeTime = DateFromBinary(Vals(138))
                                    ADUser.Billing.WAN_Interface = Vals(139)
                                    ADUser.PersonalInfo.Company = Vals(140)
                                    ADUser.Billing.ArchivedDate = DateFromBinary(Vals(141))
                                    ADUser.Billing.PayWithAdminsChangeTarif = Vals(142)
                                    ADUser.Billing.SpentMoney = Vals(143).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    ' AddressComponents must already hold at least seven slots.
                                    ' Otherwise the first index past its end throws and the
                                    ' remaining components are skipped. Slots from 7 onward are
                                    ' filled later from Vals(258).
                                    ADUser.PersonalInfo.AddressComponents(0) = Vals(144)
                                    ADUser.PersonalInfo.AddressComponents(1) = Vals(145)
                                    ADUser.PersonalInfo.AddressComponents(2) = Vals(146)
                                    ADUser.PersonalInfo.AddressComponents(3) = Vals(147)
                                    ADUser.PersonalInfo.AddressComponents(4) = Vals(148)
                                    ADUser.PersonalInfo.AddressComponents(5) = Vals(149)
                                    ADUser.PersonalInfo.AddressComponents(6) = Vals(150)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' Full-layout custom fields: entries are separated by "/\",
                                    ' and the GUID is separated from the value by "*`|". Every
                                    ' existing field whose GUID is absent from this record is
                                    ' removed afterwards, so an empty Vals(151) clears all custom
                                    ' fields.
                                    Dim getSomeVals2 As New List(Of Long)

                                    ' Example: "101*`|abc/\102*`|5" yields entries for GUIDs 101
                                    ' and 102 with the values "abc" and "5". An entry without
                                    ' "*`|" has a single part and is ignored, so its GUID is not
                                    ' recorded and the sweep removes that field.
                                    For Each Str2 As String In Split(Vals(151), "/\")
                                        Dim SubVals3() = Split(Str2, "*`|")
                                        If SubVals3.Length > 1 Then
                                            Try
                                                Dim vGUID = CLng(SubVals3(0))
                                                ' The GUID is recorded before its value is parsed. A
                                                ' field whose value fails to parse is therefore kept
                                                ' with its old value rather than removed by the
                                                ' sweep. A GUID that fails CLng is never recorded,
                                                ' and its field is removed.
                                                getSomeVals2.Add(vGUID)
                                                Dim oVal As Object = ""
                                                Dim SpeedI As SpeedFieldInfo = Nothing
                                                Dim TrafI As TrafficFieldInfo = Nothing
                                                ' This scan runs backward, unlike the short layout.
                                                ' When two fields share a GUID, the one at the
                                                ' higher index is updated, and both survive the
                                                ' sweep because their GUID is recorded.
                                                For FF = ADUser.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                                    If ADUser.PersonalInfo.Fields(FF).FieldGUID = vGUID Then
                                                        If ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Speed Then
                                                            Dim sVals() = Split(SubVals3(1), "||")
                                                            oVal = {""}
                                                            If IsNothing(ADUser.PersonalInfo.Fields(FF).SpeedField) Then
                                                                SpeedI = New SpeedFieldInfo(DateFromBinary(sVals(0)), DateFromBinary(sVals(1)), sVals(2), sVals(3), sVals(4), sVals(5))
                                                            Else
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.RxDate = DateFromBinary(sVals(0))
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.TxDate = DateFromBinary(sVals(1))
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.RxTraf = sVals(2)
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.TxTraf = sVals(3)
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.CurRx = sVals(4)
                                                                ADUser.PersonalInfo.Fields(FF).SpeedField.CurTx = sVals(5)
                                                            End If

                                                        ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Traffic Then
                                                            Dim sVals() = Split(SubVals3(1), "||")
                                                            oVal = {""}
                                                            If IsNothing(ADUser.PersonalInfo.Fields(FF).SpeedField) Then
                                                                TrafI = New TrafficFieldInfo(sVals(0), sVals(1), sVals(2), sVals(3), sVals(4), sVals(5))
                                                            Else
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.CurDayTraffic = sVals(0)
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.CurDayTrafficOut = sVals(1)
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.CurMonthTraffic = sVals(2)
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.CurMonthTrafficOut = sVals(3)
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.Traffic = sVals(4)
                                                                ADUser.PersonalInfo.Fields(FF).TrafField.TrafficOut = sVals(5)
                                                            End If

                                                        ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.DateValue Then
                                                            If IsNumeric(SubVals3(1)) Then
                                                                ' The text goes to DateFromBinary without the CLng
                                                                ' step used in the short layout.
                                                                oVal = DateFromBinary(SubVals3(1))
                                                            End If
                                                        ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.NumValue Then
                                                            SubVals3(1) = SubVals3(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            If IsNumeric(SubVals3(1)) Then
                                                                oVal = CDec(SubVals3(1))
                                                            Else
                                                                oVal = 0
                                                            End If
                                                        ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Master Then
                                                            Dim FLDvals = Split(SubVals3(1), "||")
                                                            If FLDvals.Length = 2 Then
                                                                If IsNumeric(FLDvals(0)) Then oVal = {CLng(FLDvals(0)), FLDvals(1)}
                                                            End If
                                                        ElseIf ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.File Or ADUser.PersonalInfo.Fields(FF).FieldType = FieldTypeInfo.Stock Then
                                                            Dim FLDvals = Split(SubVals3(1), "||")
                                                            If FLDvals.Length = 2 Then
                                                                If IsNumeric(FLDvals(1)) Then oVal = {FLDvals(0), CLng(FLDvals(1))}
                                                            ElseIf FLDvals.Length = 3 Then
                                                                FLDvals(2) = FLDvals(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                                If IsNumeric(FLDvals(1)) And IsNumeric(FLDvals(2)) Then oVal = {FLDvals(0), CLng(FLDvals(1)), CDec(FLDvals(2))}
                                                            End If
                                                        Else
                                                            oVal = SubVals3(1)
                                                        End If
                                                        ' The chosen value replaces FieldValue whatever its
                                                        ' previous type, so a DateValue field with
                                                        ' non-numeric text is reset to the empty string.
                                                        ADUser.PersonalInfo.Fields(FF).FieldValue = oVal
                                                        ADUser.PersonalInfo.Fields(FF).SpeedField = SpeedI
                                                        ADUser.PersonalInfo.Fields(FF).TrafField = TrafI
                                                        ' GoTo Ex2 ends the scan at the first match from the
                                                        ' end and skips field creation.
                                                        GoTo Ex2
                                                    End If
                                                Next
                                                ' For a field not yet on the user, the type comes
                                                ' from FindFieldTypeFromXML, then from FindFields.
                                                ' Unlike the short layout, this path creates fields
                                                ' of every known type; an Unknown type adds nothing.
                                                Dim FT As FieldTypeInfo = FindIndexCore.FindFieldTypeFromXML(SubVals3(0))
                                                If FT = FieldTypeInfo.Unknown Then
                                                    Dim FLD0 As Settings.Fields = FindIndexCore.FindFields(SubVals3(0), -1)
                                                    If Not IsNothing(FLD0) Then FT = FLD0.FieldType
                                                End If
                                                If Not FT = FieldTypeInfo.Unknown Then
                                                    If FT = FieldTypeInfo.Speed Then
                                                        Dim sVals() = Split(SubVals3(1), "||")
                                                        oVal = {""}
                                                        If Not sVals.Length < 6 Then
                                                            SpeedI = New SpeedFieldInfo(DateFromBinary(sVals(0)), DateFromBinary(sVals(1)), sVals(2), sVals(3), sVals(4), sVals(5))
                                                        End If
                                                    ElseIf FT = FieldTypeInfo.DateValue Then
                                                        ' A new DateValue field decodes its text without an
                                                        ' IsNumeric check. A value DateFromBinary cannot
                                                        ' decode throws, the field is not created, and its
                                                        ' GUID stays recorded.
                                                        oVal = DateFromBinary(SubVals3(1))
                                                    ElseIf FT = FieldTypeInfo.Traffic Then
                                                        Dim sVals() = Split(SubVals3(1), "||")
                                                        oVal = {""}
                                                        If Not sVals.Length < 6 Then
                                                            TrafI = New TrafficFieldInfo(sVals(0), sVals(1), sVals(2), sVals(3), sVals(4), sVals(5))
                                                        End If

                                                    ElseIf FT = FieldTypeInfo.Master Then
                                                        Dim FLDvals = Split(SubVals3(1), "||")
                                                        If FLDvals.Length = 2 Then
                                                            If IsNumeric(FLDvals(0)) Then oVal = {CLng(FLDvals(0)), FLDvals(1)}
                                                        End If
                                                    ElseIf FT = FieldTypeInfo.NumValue Then
                                                        SubVals3(1) = SubVals3(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        If IsNumeric(SubVals3(1)) Then
                                                            oVal = CDec(SubVals3(1))
                                                        Else
                                                            oVal = 0
                                                        End If
                                                    ElseIf FT = FieldTypeInfo.File Or FT = FieldTypeInfo.Stock Or FT = FieldTypeInfo.Traffic Then
                                                        Dim FLDvals = Split(SubVals3(1), "||")
                                                        If FLDvals.Length = 2 Then
                                                            If IsNumeric(FLDvals(0)) Then oVal = {CLng(FLDvals(0)), FLDvals(1)}
                                                        ElseIf FLDvals.Length = 3 Then
                                                            FLDvals(2) = FLDvals(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            If IsNumeric(FLDvals(1)) And IsNumeric(FLDvals(2)) Then oVal = {FLDvals(0), CLng(FLDvals(1)), CDec(FLDvals(2))}
                                                        ElseIf Not FLDvals.Length < 6 Then
                                                            oVal = {DateFromBinary(FLDvals(0)), DateFromBinary(FLDvals(1)), CULng(FLDvals(2)), CULng(FLDvals(3)), CULng(FLDvals(4)), CULng(FLDvals(5))}
                                                        End If
                                                    Else
                                                        oVal = SubVals3(1)
                                                    End If
                                                    ' The new field takes the value built above together
                                                    ' with any SpeedField or TrafField. A Speed or
                                                    ' Traffic value with fewer than six parts creates
                                                    ' the field with {""} and no detail object.
                                                    Dim FNewU As New User.PersonalInfo2.FieldsAndValues(vGUID, oVal, FT)
                                                    FNewU.SpeedField = SpeedI
                                                    FNewU.TrafField = TrafI
                                                    ADUser.PersonalInfo.Fields.Add(FNewU)
                                                End If
' Ex2 lies inside the per-entry Try, so both the update jump and the normal path arrive here
' before the next entry.
Ex2:

                                            Catch ex As Exception
                                                ErrorToLog(ex, "", True, False)
                                            End Try
                                        End If
                                    Next
                                    ' Walks backward so that Remove does not skip the entry that
                                    ' follows a removed one.
                                    If RugL2 = False Then
                                        ' Example: a user with fields 101, 102 and 103 and a
                                        ' record that lists 101 and 103 loses field 102. Each
                                        ' removal passes the object read at rFF to Remove.
                                        For rFF As Integer = ADUser.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                            Dim RFvals As User.PersonalInfo2.FieldsAndValues = ADUser.PersonalInfo.Fields(rFF)
                                            If getSomeVals2.IndexOf(RFvals.FieldGUID) < 0 Then ADUser.PersonalInfo.Fields.Remove(RFvals)
                                        Next
                                    End If


                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)
                                End Try
                                Try
                                    ' The first failing read stops the rest of this group, so a
                                    ' record that ends before index 163 keeps the older values of
                                    ' the later fields here.
                                    ADUser.PersonalInfo.ShortAddress = Vals(152)
                                    ADUser.Billing.UserSideID = Vals(153)
                                    ADUser.Billing.prevPersonalFee = Vals(154)
                                    ADUser.Billing.prevPersonalFeeAlgoritm = Vals(155)
                                    ADUser.Billing.prevPersonalFeePlaneDisable = Vals(156)
                                    ADUser.Billing.PersonalFeeAutomaticChanged = Vals(157)
                                    ADUser.Billing.ProstoTV_UserID = Vals(158)
                                    ADUser.Billing.MegogoTV_UserID = Vals(159)
                                    ADUser.Billing.ProstoTV_Password = Vals(160)
                                    ADUser.Billing.MegogoLogin = Vals(161)
                                    ADUser.Billing.MegogoPassword = Vals(162)
                                    ADUser.Billing.PersonalFeeDayOfMonth = Vals(163)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try

                                Try
                                    ADUser.PersonalInfo.ContactPerson = Vals(164)
                                    ADUser.Billing.ReservationNextState = Vals(165)
                                    ' Overwrites the ReservationChangeTime set from Vals(138), so
                                    ' Vals(166) wins.
                                    ADUser.Billing.ReservationChangeTime = DateFromBinary(Vals(166))
                                    ' DelayedFeeBlockReason and DenyWEBaccess use explicit CInt
                                    ' and CBool. A value either one rejects ends the group before
                                    ' the friendly-access fields.
                                    ADUser.Billing.DelayedFeeBlockReason = CInt(Vals(167))
                                    ADUser.Billing.DenyWEBaccess = CBool(Vals(168))
                                    ' A non-numeric value keeps the previous start time.
                                    If IsNumeric(Vals(169)) Then ADUser.Billing.FriendlyAccessLastStarted = DateFromBinary(Vals(169))
                                    ' Clearing first means an empty Vals(170) leaves the log
                                    ' empty. Example: "100;abc;200" adds two dates, decoded from
                                    ' 100 and 200 by DateFromBinary.
                                    ADUser.Billing.FriendlyAccessStartLog.Clear()
                                    ' The start log is rebuilt from ";"-separated values, and
                                    ' non-numeric parts are skipped.
                                    For Each Str2 As String In Vals(170).Split(";"c)
                                        If IsNumeric(Str2) Then
                                            ADUser.Billing.FriendlyAccessStartLog.Add(DateFromBinary(CLng(Str2)))
                                        End If
                                    Next
                                    ' The four state flags are converted in turn. A failure stops
                                    ' the group before FriendlyAccessEndTime and the last user ID.
                                    ADUser.Billing.IsFriendlyAccess = CBool(Vals(171))
                                    ADUser.Billing.IsTurbo = CBool(Vals(172))
                                    ADUser.Billing.IsReserving = CBool(Vals(173))
                                    ADUser.Billing.IsPromisedPay = CBool(Vals(174))
                                    ' In the full layout, an empty Vals(175) keeps the previous
                                    ' end time. Otherwise the end time is set to now plus the
                                    ' given seconds, as in the short layout.
                                    If Vals(175).Length > 0 Then ADUser.Billing.FriendlyAccessEndTime = Now.AddSeconds(Vals(175))
                                    ADUser.Billing.IPTVPORTAL_UserID = Vals(176)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try

                                Try
                                    ' The CInt at the start of this group means a non-numeric
                                    ' value at index 177 skips every later field here, including
                                    ' MoneyAccount and the balance copy.
                                    ADUser.Billing.Sweet_UserID = CInt(Vals(177))
                                    ADUser.Billing.IPTVPORTAL_UserLogin = Vals(178)
                                    ADUser.Billing.IPTVPORTAL_UserPassword = Vals(179)
                                    ' Overwrites the login and password set from Vals(161) and
                                    ' Vals(162).
                                    ADUser.Billing.MegogoLogin = Vals(180)
                                    ADUser.Billing.MegogoPassword = Vals(181)
                                    ADUser.MonthTrafLimits.CurMonthStart = DateFromBinary(Vals(183))
                                    ADUser.DayTrafLimits.CurDayStart = DateFromBinary(Vals(184))
                                    ADUser.Billing.PersonalFeeDisableAtTariffChanged = CBool(Vals(185))
                                    ADUser.Billing.PersonalCreditDisableAtTariffChanged = CBool(Vals(186))
                                    ADUser.Billing.OfertaAccepted = CBool(Vals(187))
                                    ' CLng rejects non-numeric text and values beyond the Long
                                    ' range. In either case the balance copy below does not run,
                                    ' and the account object's Money stays as it was.
                                    ADUser.Billing.MoneyAccount = CLng(Vals(188))
                                    ' Runs after MoneyAccount is assigned, so the balance is
                                    ' copied to whatever MoneyAccountObj returns at that point.
                                    If Not IsNothing(ADUser.Billing.MoneyAccountObj) Then
                                        ADUser.Billing.MoneyAccountObj.Money = ADUser.Billing.Money
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                                Try
                                    ADUser.Billing.Wink_UserName = Vals(189)
                                    ADUser.Billing.Wink_OTTcode = Vals(190)
                                    ' VAT goes through CSng after separator normalisation, so it
                                    ' has the same seven-digit precision limit as the full-layout
                                    ' balance.
                                    ADUser.PersonalInfo.VAT = CSng(Vals(191).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.PersonalInfo.UseBaseVAT = CBool(Vals(192))
                                    ' CLng drops leading zeros, so a ZIP code of "01234" is stored
                                    ' as 1234. Text with letters throws and ends the group.
                                    ADUser.PersonalInfo.ZIP_CODE = CLng(Vals(193))
                                    ADUser.Billing.NoBalanceThisUser = CBool(Vals(194))
                                    ADUser.Billing.PayWithAdminsChangeTarif2 = CBool(Vals(195))
                                    ADUser.Billing.SendToTelegram = CBool(Vals(196))
                                    ADUser.Billing.RemovedDate = DateFromBinary(Vals(197))
                                    ADUser.Billing.DelayedPayPrevSize = CDec(Vals(198).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.Billing.UseTimeBilling = CBool(Vals(199))
                                    ADUser.Billing.Priority = CInt(Vals(200))
                                    ADUser.Billing.StartedDate = DateFromBinary(Vals(201))
                                    ' The limit fields alternate between CDec, CLng and CSng. Each
                                    ' CDec and CSng value is normalised first, while the CLng
                                    ' values are converted without normalisation.
                                    ADUser.MonthTrafLimits.MaxMonthTraffic = CDec(Vals(202).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.MonthTrafLimits.StepRx = CLng(Vals(203))
                                    ADUser.MonthTrafLimits.StepTx = CLng(Vals(204))
                                    ADUser.MonthTrafLimits.StepPriority = CSng(Vals(205).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.MonthTrafLimits.MinStepedRx = CLng(Vals(206))
                                    ADUser.MonthTrafLimits.MinStepedTx = CLng(Vals(207))
                                    ADUser.MonthTrafLimits.MinStepedPriority = CSng(Vals(208).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.MonthTrafLimits.BlockOnZero = CBool(Vals(209))
                                    ADUser.MonthTrafLimits.TrafLimActive = CBool(Vals(210))
                                    ADUser.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(Vals(211))
                                    ADUser.DayTrafLimits.MaxDayTraffic = CDec(Vals(212).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.DayTrafLimits.StepRx = CLng(Vals(213))
                                    ADUser.DayTrafLimits.StepTx = CLng(Vals(214))
                                    ADUser.DayTrafLimits.StepPriority = CSng(Vals(215).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.DayTrafLimits.MinStepedRx = CLng(Vals(216))
                                    ADUser.DayTrafLimits.MinStepedTx = CLng(Vals(217))
                                    ADUser.DayTrafLimits.MinStepedPriority = CSng(Vals(218).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.DayTrafLimits.BlockOnZero = CBool(Vals(219))
                                    ADUser.DayTrafLimits.TrafLimActive = CBool(Vals(220))
                                    ADUser.Billing.RealDelayedPayPrevStart = DateFromBinary(Vals(221))
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                                Try
                                    ' Component names for slots 0 to 6 are written here. The name
                                    ' array must already hold seven slots, which the growth step
                                    ' further down relies on.
                                    ADUser.Billing.UserWithoutAutoWebEnter = CBool(Vals(222))
                                    ADUser.Billing.OnlySMS = CBool(Vals(223))
                                    ADUser.PersonalInfo.AddressComponentsStr(0) = Vals(224)
                                    ADUser.PersonalInfo.AddressComponentsStr(1) = Vals(225)
                                    ADUser.PersonalInfo.AddressComponentsStr(2) = Vals(226)
                                    ADUser.PersonalInfo.AddressComponentsStr(3) = Vals(227)
                                    ADUser.PersonalInfo.AddressComponentsStr(4) = Vals(228)
                                    ADUser.PersonalInfo.AddressComponentsStr(5) = Vals(229)
                                    ADUser.PersonalInfo.AddressComponentsStr(6) = Vals(230)
                                    ADUser.Billing.NextTariffAtPayTime = CBool(Vals(231))
                                    ' LastConnected is decoded from UNIX time; every other date in
                                    ' the record goes through DateFromBinary.
                                    ADUser.Billing.LastConnected = DateFromUNIXtime(Vals(232))
                                    ADUser.Billing.Locked = CBool(Vals(233))

                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                                Try
                                    ' This group mixes dates with CSng, CInt and CBool
                                    ' conversions, and the planner merge lives in the same Try.
                                    ' The first failure therefore leaves both the later fields and
                                    ' the whole planner merge unparsed.
                                    ADUser.Billing.NoTickets = Vals(234)
                                    ' Overwrites the DelayedPayStartIn set from Vals(14).
                                    ADUser.Billing.DelayedPayStartIn = DateFromBinary(Vals(235))
                                    ADUser.Billing.PrevDelayedFeeCost = CSng(Vals(236).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ADUser.Billing.CanStopReservingAt = DateFromBinary(Vals(237))
                                    ADUser.Billing.LastFeeWriteOff2 = DateFromBinary(Vals(238))
                                    ADUser.Billing.IPTVmedia_UserID = CInt(Vals(239))
                                    ADUser.Billing.IPTVmedia_UserLogin = Vals(240)
                                    ADUser.Billing.IPTVmedia_UserPassword = Vals(241)
                                    ADUser.Billing.UserWEBlanguage = CInt(Vals(242))
                                    ADUser.Billing.EditedTime = DateFromBinary(Vals(243))
                                    ADUser.Billing.MegaFonLock = CInt(Vals(244))
                                    ADUser.Billing.IsAccident = CBool(Vals(245))

                                    Dim Vals3() = Vals(246).Split("|"c)
                                    ' ServiceStartPlanner uses the same flag-and-sweep scheme.
                                    ' Entries are "|"-separated with ";"-separated parts, and they
                                    ' are matched on the DstGUID and StartService pair. With fewer
                                    ' than two "|" parts nothing is parsed, and the sweep removes
                                    ' every existing planner entry.
                                    Dim ExecFlag(ADUser.Billing.ServiceStartPlanner.Count - 1) As Boolean
                                    If Vals3.Length > 1 Then
                                        ' Example: "5;100;9;1;True|" splits on "|" into one entry
                                        ' and an empty part. The entry has five ";" parts and is
                                        ' matched on DstGUID 5 with StartService True, and the
                                        ' empty part is ignored.
                                        For FNC = 0 To Vals3.Length - 1
                                            Dim Vals2() = Vals3(FNC).Split(";"c)
                                            If Vals2.Length > 4 Then
                                                ' DstGUID and the start flag are converted once for
                                                ' matching. A failure here is outside any inner Try
                                                ' and ends the group before the sweep.
                                                Dim SSSGUID As Long = Vals2(0)
                                                Dim SSSISSTART As Boolean = Vals2(4)
                                                Dim SSSFound As Boolean = False
                                                For FF2 = ADUser.Billing.ServiceStartPlanner.Count - 1 To 0 Step -1
                                                    ' The loop does not stop at the first match. Every
                                                    ' entry with the same DstGUID and StartService is
                                                    ' updated and flagged, so duplicates all survive.
                                                    If ADUser.Billing.ServiceStartPlanner(FF2).DstGUID = SSSGUID And ADUser.Billing.ServiceStartPlanner(FF2).StartService = SSSISSTART Then
                                                        ' The matched entry is rewritten from all five
                                                        ' parts, including DstGUID and StartService, which
                                                        ' end up with the same values they were matched on.
                                                        ADUser.Billing.ServiceStartPlanner(FF2).DstGUID = Vals2(0)
                                                        ADUser.Billing.ServiceStartPlanner(FF2).InitTime = DateFromBinary(Vals2(1))
                                                        ADUser.Billing.ServiceStartPlanner(FF2).InitiatorGUID = Vals2(2)
                                                        ADUser.Billing.ServiceStartPlanner(FF2).Quantity = Vals2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        ADUser.Billing.ServiceStartPlanner(FF2).StartService = Vals2(4)

                                                        ExecFlag(FF2) = True
                                                        SSSFound = True
                                                    End If
                                                Next
                                                ' Only an entry with no match at all creates a new
                                                ' planner item. ExecFlag was sized before parsing,
                                                ' so the new item lies past its end and the sweep
                                                ' leaves it in place.
                                                If Not SSSFound Then
                                                    Dim SL0 As New User.BillingInfo.ServiceStartPlannerInfo(Vals2(0), DateFromBinary(Vals2(1)), Vals2(2), Vals2(3).Replace(BadDecimalSeparator, GoodDecimalSeparator), Vals2(4))
                                                    If Not IsNothing(SL0) Then ADUser.Billing.ServiceStartPlanner.Add(SL0)
                                                End If
                                            End If
                                        Next
                                    End If
                                    Try
                                        For FNC = ExecFlag.Length - 1 To 0 Step -1
                                            If Not ExecFlag(FNC) Then
                                                ADUser.Billing.ServiceStartPlanner.RemoveAt(FNC)
                                            End If
                                        Next
                                    Catch exx As Exception

                                    End Try
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                                Try
                                    ' LastPromisePayEnded is the only date in this group. A value
                                    ' DateFromBinary rejects leaves PWA_User and UserWithoutAIchat
                                    ' unassigned.
                                    ADUser.Billing.Tvime_UserLogin = Vals(247)
                                    ADUser.Billing.TIUser = Vals(248)
                                    ADUser.Billing.TIStatusON = Vals(249)
                                    ADUser.Billing.Moovi_UserID = Vals(250)
                                    ADUser.Billing.Moovi_UserLogin = Vals(251)
                                    ADUser.Billing.Moovi_UserPassword = Vals(252)
                                    ADUser.Billing.IPTVmedia_DevsPerAcc = Vals(253)
                                    ADUser.Billing.LastPromisePayEnded = DateFromBinary(Vals(254))
                                    ADUser.Billing.PWA_User = Vals(255)
                                    ADUser.Billing.UserWithoutAIchat = Vals(256)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", True, False)
                                End Try
                                Try
                                    ' Address components from index 7 onward come from Vals(258),
                                    ' split on "**". The slot advances for every part, numeric or
                                    ' not, so a non-numeric part leaves its slot unchanged. The
                                    ' array only ever grows, so slots beyond this record's count
                                    ' keep values from earlier records.
                                    Dim FESZ As Integer = 7
                                    ' Example: with seven slots and Vals(258) "10**x**30", slot 7
                                    ' becomes 10 after the array grows to eight slots. Slot 8 is
                                    ' skipped, and slot 9 becomes 30 after the array grows to ten,
                                    ' so slot 8 holds the default value of the element type.
                                    For Each Str0 In Split(Vals(258), "**")
                                        If IsNumeric(Str0) Then
                                            If Not ADUser.PersonalInfo.AddressComponents.Length > FESZ Then
                                                ' ReDim Preserve grows the array up to this slot.
                                                ReDim Preserve ADUser.PersonalInfo.AddressComponents(FESZ)
                                            End If
                                            ADUser.PersonalInfo.AddressComponents(FESZ) = Str0
                                        End If
                                        FESZ += 1
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' Component names are stored only where a component slot
                                    ' exists. The loop stops at the first position beyond
                                    ' AddressComponents, so names never outnumber components.
                                    Dim FESZ As Integer = 7
                                    For Each Str0 In Split(Vals(259), "**")
                                        If ADUser.PersonalInfo.AddressComponents.Length > FESZ Then
                                            If Not ADUser.PersonalInfo.AddressComponentsStr.Length > FESZ Then
                                                ' ReDim Preserve to the current Length adds exactly
                                                ' one slot, which keeps pace with FESZ. This works
                                                ' because the array already holds slots 0 to 6, as
                                                ' the assignments to AddressComponentsStr earlier
                                                ' require.
                                                ReDim Preserve ADUser.PersonalInfo.AddressComponentsStr(ADUser.PersonalInfo.AddressComponentsStr.Length)
                                            End If
                                            ADUser.PersonalInfo.AddressComponentsStr(FESZ) = Str0
                                        Else
                                            Exit For
                                        End If
                                        FESZ += 1
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try
                                Try
                                    ' The last group reads up to index 266. A record that ends
                                    ' earlier keeps the previous values of every field in this
                                    ' group from the first missing index on.
                                    ADUser.Billing.LastFeeProcessed = DateFromBinary(Vals(260))
                                    ADUser.Billing.SendToMax = Vals(261)
                                    ADUser.PersonalInfo.MAX = Vals(262)
                                    ADUser.Billing.OfertaAcceptedDate = DateFromBinary(Vals(264))
                                    ADUser.ActiveState.DaysToStop00 = DateFromBinary(Vals(265))
                                    ADUser.ActiveState.DaysToStop0 = Vals(266)
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False)

                                End Try


                                ' Only the local alias is cleared. RU0, and UsersArray for a
                                ' stored user, still reference the object, and the lock on RU0 is
                                ' released at End SyncLock.
                                ADUser = Nothing
                            End SyncLock
                        End If
                    Catch ex As Exception
                        ' A record that fails outside the inner Try blocks is logged, and the loop
                        ' moves on to the next record.
                        ErrorToLog(ex, "", False, False)
                    End Try
' GoTo NextUser from the recently-deleted check lands here, just before Next, so the loop
' continues with the next record after both locks have been released.
NextUser:
                Next

                ' Set after every batch, whether or not a user was created.
                LastCreatedUserTime = Now

                RealServerIP = ""
            Catch ex As Exception
                ' Reaching this catch means the loop itself stopped, for example while reading the
                ' buffer. LastCreatedUserTime above is skipped, and the remaining entries of this
                ' batch are not applied.
                ErrorToLog(ex, "", False, False)
            End Try
        End Sub

    End Class

End Module
