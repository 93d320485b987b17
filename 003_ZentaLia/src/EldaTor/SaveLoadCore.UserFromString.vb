' Rebuilds one User from its saved text form. The authorization, billing, monthly-limit,
' daily-limit and personal-info strings are each split on "||" and padded to a fixed slot count,
' and the time-billing string is split on "/\". Values are then read by position into the User's
' Autorize, Billing, MonthTrafLimits, DayTrafLimits, PersonalInfo and ActiveState parts. Autorize,
' with its IP_MAC binding list, is built first because later billing and limit slots write
' per-binding traffic into that list. The shared values Ver and CFG_VER2 choose between older and
' newer encodings, such as text dates versus binary dates. Most fields are read inside Try blocks,
' so a bad value is logged and skipped instead of dropping the whole user.
Namespace ZentaLia
    Partial Class SaveLoadCore

        ''' <summary>
        ''' Autorize, Billing and PersonalInfo are required. MonthTrafLimits, DayTrafLimits and
        ''' TimeBillingData may be short or empty, because missing limit objects get default
        ''' instances. CFG_Ver is read as a number only when parsing the old per-connection traffic
        ''' in billing slot 55, while CFG_VER2 gates many format choices throughout.
        ''' NoAddUsrToTarifArray is copied onto Billing while loading and reset to False near the
        ''' end. The result is the finished User, or Nothing for too-short input, a failed
        ''' AutorizeSettings build or any exception that reaches the outer handler.
        ''' </summary>
        Public Function CreateUserFromString(Autorize As String, Billing As String, MonthTrafLimits As String, DayTrafLimits As String, PersonalInfo As String, TimeBillingData As String, CFG_Ver As String,
                                              Optional NoAddUsrToTarifArray As Boolean = False, Optional CFG_VER2 As Integer = 101) As User
            ' The outer Try catches whatever the inner per-field handlers do not. It logs the
            ' exception and falls through to the final Return Nothing, so a caller gets either a
            ' complete User or Nothing, never an exception.
            Try
                ' If any required string is under 10 characters, the record is rejected before any
                ' shared flag is changed. Or evaluates every operand, so a Nothing argument throws
                ' on .Length here. That exception lands in the outer Catch, which also ends with
                ' Nothing.
                If Autorize.Length < 10 Or Billing.Length < 10 Or PersonalInfo.Length < 10 Then Return Nothing
                ' NoGenNewGUIDs is raised only around the User(True) constructor call and lowered
                ' right after, so it affects that construction alone. NoEvents, set in the same
                ' statement, stays True until almost the end of loading.
                NoGenNewGUIDs = True
                Dim U As User = New User(True) With {.NoEvents = True}
                NoGenNewGUIDs = False
                Dim ConvertedFromOldConfig As Boolean = True
                ' ActiveState is created when the constructor left it empty, because the
                ' authorization slots below write HostName, WebAutorized, pending messages and
                ' other values straight into it.
                If IsNothing(U.ActiveState) Then U.ActiveState = New User.UserActiveStatus(0, 0, U)
                Dim AutorizeSpl() As String
                ' Authorization fields are separated by "||". After ReDim Preserve to 51 slots
                ' (indices 0 to 50), every slot past the parsed count is filled with "". This
                ' keeps reads of slots 0 to 40 in range, and absent fields read as empty text.
                ' Example: a string with 10 fields keeps slots 0 to 9 and gets "" in 10 to 50.
                ' Fields past index 50 are dropped by the ReDim.
                AutorizeSpl = Split(Autorize, "||")
                Dim lSAc = AutorizeSpl.Length
                ReDim Preserve AutorizeSpl(50)
                For sI = lSAc To 50
                    AutorizeSpl(sI) = ""
                Next
                ' Each slot read below holds a ';'-separated list with one entry per address
                ' binding, and entry i of every list describes the same IP_MAC_Info. The gateway
                ' list GW_ar from slot 4 is the reference length that the other lists are padded
                ' against.
                Dim IP_MAC_ As New List(Of Settings.IP_MAC_Info)
                Dim IP_ar() As String = AutorizeSpl(6).Split(";")
                Dim GW_ar() As String = AutorizeSpl(4).Split(";")
                Dim Mac_ar() As String = AutorizeSpl(23).Split(";")
                Dim IP_Creation_ar() As String = AutorizeSpl(29).Split(";")
                Dim Acc_indx_ar() As String = AutorizeSpl(27).Split(";")
                Dim ar_ar() As String = AutorizeSpl(30).Split(";")
                Dim Acc_ar() As String = AutorizeSpl(38).Split(";")
                Dim ar_WhiteIP() As String = AutorizeSpl(39).Split(";")
                Dim CID_ar() As String = AutorizeSpl(40).Split(";")

                ' When there are more IP entries than gateway entries, the gateway list is grown
                ' to the IP count. The added gateway slots are Nothing, so in the loop below such
                ' an entry raises on GW_ar(io).Length and is logged and skipped by that entry's
                ' own Try.
                If IP_ar.Length > GW_ar.Length Then Array.Resize(Of String)(GW_ar, IP_ar.Length - 1 + 1)
                If IP_ar.Length > GW_ar.Length Then Array.Resize(Of String)(IP_ar, GW_ar.Length - 1 + 1)

                ' The MAC list is forced to exactly the gateway count: longer lists are cut and
                ' shorter ones grown. The backward loop fills the new trailing Nothing slots with
                ' "" and stops at the first slot that already holds a value, so only the padding
                ' is touched. Example: 3 gateways and 1 MAC give {mac0, "", ""}.
                If Mac_ar.Length <> GW_ar.Length Then
                    Array.Resize(Of String)(Mac_ar, GW_ar.Length - 1 + 1)
                    For sI = GW_ar.Length - 1 To 0 Step -1
                        If IsNothing(Mac_ar(sI)) Then
                            Mac_ar(sI) = ""
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' IP entries missing for extra gateways are padded with "" by the same backward
                ' fill. Every binding built below then has an IP string, possibly empty, instead
                ' of Nothing.
                If IP_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(IP_ar, GW_ar.Length - 1 + 1)
                    For sI = GW_ar.Length - 1 To 0 Step -1
                        If IsNothing(IP_ar(sI)) Then
                            IP_ar(sI) = ""
                        Else
                            Exit For
                        End If
                    Next
                End If

                ' Missing creation times are padded with "0". That text is numeric, so the loop
                ' below still passes it through the date conversion instead of leaving
                ' CreationDate untouched.
                If IP_Creation_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(IP_Creation_ar, GW_ar.Length - 1 + 1)
                    For sI = GW_ar.Length - 1 To 0 Step -1
                        If IsNothing(IP_Creation_ar(sI)) Then
                            IP_Creation_ar(sI) = "0"
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' Missing account indexes default to their 1-based position. With 3 gateways and
                ' one stored index the list becomes {stored, "2", "3"}. Duplicate indexes that
                ' this produces are resolved by the pairwise pass after Autorize is built.
                If Acc_indx_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(Acc_indx_ar, GW_ar.Length - 1 + 1)
                    For sI = Acc_indx_ar.Length - 1 To 0 Step -1
                        If IsNothing(Acc_indx_ar(sI)) Then
                            Acc_indx_ar(sI) = CStr(sI + 1)
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' Missing last-active times are padded with "0", like creation times, so they also
                ' pass the IsNumeric check in the loop.
                If ar_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(ar_ar, GW_ar.Length - 1 + 1)
                    For sI = ar_ar.Length - 1 To 0 Step -1
                        If IsNothing(ar_ar(sI)) Then
                            ar_ar(sI) = "0"
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' Missing account values are padded with "0". The loop below also replaces any
                ' non-numeric entry with 0 before the CLng in the IP_MAC_Info constructor call.
                If Acc_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(Acc_ar, GW_ar.Length - 1 + 1)
                    For sI = Acc_ar.Length - 1 To 0 Step -1
                        If IsNothing(Acc_ar(sI)) Then
                            Acc_ar(sI) = "0"
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' Missing white-IP flags are padded with "0", which CBool in the loop turns into
                ' False.
                If ar_WhiteIP.Length < GW_ar.Length Then
                    Array.Resize(Of String)(ar_WhiteIP, GW_ar.Length - 1 + 1)
                    For sI = ar_WhiteIP.Length - 1 To 0 Step -1
                        If IsNothing(ar_WhiteIP(sI)) Then
                            ar_WhiteIP(sI) = "0"
                        Else
                            Exit For
                        End If
                    Next
                End If
                ' Missing caller IDs are padded with "", so each binding gets an empty caller ID
                ' rather than Nothing.
                If CID_ar.Length < GW_ar.Length Then
                    Array.Resize(Of String)(CID_ar, GW_ar.Length - 1 + 1)
                    For sI = CID_ar.Length - 1 To 0 Step -1
                        If IsNothing(CID_ar(sI)) Then
                            CID_ar(sI) = ""
                        Else
                            Exit For
                        End If
                    Next
                End If

                ' One IP_MAC_Info is built for each gateway entry, and entries in the other lists
                ' beyond the gateway count are ignored. Each entry has its own Try, so a malformed
                ' entry is logged and dropped while the rest still load. IP_MAC_ can therefore end
                ' up shorter than GW_ar, and later per-binding indexing uses the resulting list,
                ' not GW_ar.
                For io = 0 To GW_ar.Length - 1
                    Try
                        If GW_ar(io).Length > 0 Then
                            Dim cidr_val = ""
                            ' cidr_val is read back after GetIpList. When it is non-empty and
                            ' addresses came back, the gateway is rewritten as the last returned
                            ' address, then "/", then that value. Without it, the gateway text is
                            ' kept as stored.
                            Dim GW_ar2 = GetIpList(GW_ar(io), cidr_val, True)
                            If cidr_val.Length > 0 Then
                                If GW_ar2.Count > 0 Then
                                    GW_ar(io) = GW_ar2(GW_ar2.Count - 1) & "/" & cidr_val
                                End If
                            End If
                        End If


                        ' A non-numeric account value becomes 0 here, so the CLng in the
                        ' constructor call does not throw and drop the whole binding.
                        If Not IsNumeric(Acc_ar(io)) Then Acc_ar(io) = 0
                        ' Carriage returns and line feeds are trimmed from both ends before
                        ' ConvertIPtoINT sees the gateway. Line-break characters left in the
                        ' stored text therefore do not reach the numeric address or the stored
                        ' gateway string.
                        GW_ar(io) = GW_ar(io).Trim(vbCr).Trim(vbLf).Trim(vbCr)
                        ' The binding gets the gateway, its IP, the numeric gateway, the MAC, the
                        ' account value and the owning User. The optional values that follow are
                        ' applied only when present, so absent ones keep what the constructor set.
                        Dim IP_MAC_ADD As Settings.IP_MAC_Info = New Settings.IP_MAC_Info(GW_ar(io), IP_ar(io), ConvertIPtoINT(GW_ar(io)), Mac_ar(io), CLng(Acc_ar(io)), U)
                        If Acc_indx_ar(io).Length > 0 Then IP_MAC_ADD.Acc_index = CInt(Acc_indx_ar(io))
                        ' Below Ver 90 these times use the Date.ToBinary form and are read with
                        ' Date.FromBinary; from 90 the program's own DateFromBinary reads them. A
                        ' non-numeric entry leaves CreationDate, or LastActiveTime on the next
                        ' line, as the constructor set it.
                        If IsNumeric(IP_Creation_ar(io)) Then IP_MAC_ADD.CreationDate = If(Ver < 90, Date.FromBinary(IP_Creation_ar(io)), DateFromBinary(IP_Creation_ar(io)))
                        If IsNumeric(ar_ar(io)) Then IP_MAC_ADD.LastActiveTime = If(Ver < 90, Date.FromBinary(ar_ar(io)), DateFromBinary(ar_ar(io)))
                        ' CBool on numeric text gives False for "0" and True for any other number,
                        ' so the "0" padding means not white.
                        If IsNumeric(ar_WhiteIP(io)) Then IP_MAC_ADD.IsWhiteIP = CBool(ar_WhiteIP(io))
                        IP_MAC_ADD._CallerID = CID_ar(io)
                        IP_MAC_.Add(IP_MAC_ADD)

                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
                ' From Ver 68, slots 1 and 2 hold binary dates. Values longer than 7 characters
                ' are converted and written back into the same string slot, so AutorizeSettings
                ' receives them in the slot it reads for older versions. Shorter values pass
                ' through unchanged.
                Try
                    If Ver >= 68 Then
                        If AutorizeSpl(1).Length > 7 Then AutorizeSpl(1) = If(Ver < 90, Date.FromBinary(AutorizeSpl(1)), DateFromBinary(AutorizeSpl(1)))
                        If AutorizeSpl(2).Length > 7 Then AutorizeSpl(2) = If(Ver < 90, Date.FromBinary(AutorizeSpl(2)), DateFromBinary(AutorizeSpl(2)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Building AutorizeSettings is the one step whose failure aborts the load at
                    ' once with Nothing. CBool on slot 3 and CLng on slot 19 throw on empty or
                    ' invalid text, so such a record is rejected here. The first IP is passed
                    ' separately as IP_ar(0).
                    U.Autorize = New User.AutorizeSettings(AutorizeSpl(0), AutorizeSpl(5), "",
                                                       IP_MAC_, IP_ar(0), AutorizeSpl(1), AutorizeSpl(2), CBool(AutorizeSpl(3)), AutorizeSpl(8), CLng(AutorizeSpl(19)), U)
                Catch ex As Exception
                    ErrorToLog(ex)
                    Return Nothing
                End Try
                Try
                    For I As Integer = 0 To U.Autorize.IP_MAC.Count - 1
                        For I2 As Integer = 0 To U.Autorize.IP_MAC.Count - 1
                            If I <> I2 Then
                                If U.Autorize.IP_MAC(I).Acc_index = U.Autorize.IP_MAC(I2).Acc_index Then U.Autorize.IP_MAC(I2).Acc_index = U.Autorize.AccsMAX
                            End If
                        Next
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' These optional authorization slots share one Try and run in order, so the first
                ' failing conversion skips every assignment after it in this group. The values
                ' already assigned stay in place.
                Try
                    U.Autorize.PrevIP = AutorizeSpl(9)

                    U.Autorize.InterfaseName = AutorizeSpl(13)
                    ' Stored decimals may use either separator. BadDecimalSeparator is replaced
                    ' with GoodDecimalSeparator before CDec so the text converts. The same
                    ' normalization is applied before every decimal conversion in this method.
                    U.ActiveState.LastActiveTraffic = CDec(AutorizeSpl(14).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Autorize.Accs = CInt(AutorizeSpl(28))
                    U.Autorize.IgnoreARP_IP = CBool(AutorizeSpl(17))
                    ' With CFG_VER2 below 37, one caller ID was kept in slot 18 and goes to the
                    ' first binding. Newer records carry per-binding caller IDs in slot 40, read
                    ' in the binding loop above.
                    If CFG_VER2 < 37 Then U.Autorize.IP_MAC(0).CallerID = AutorizeSpl(18)
                    U.ActiveState.WebAutorized = AutorizeSpl(20)
                    ' Pending messages are joined with "/\". A slot of 2 characters or fewer
                    ' counts as no messages, and the rest are appended to whatever MSGtoSend
                    ' already holds.
                    If AutorizeSpl(21).Length > 2 Then U.ActiveState.MSGtoSend.AddRange(Split(AutorizeSpl(21), "/\"))
                    U.ActiveState.TIClientGUID = AutorizeSpl(22)
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try

                ' genIndx pairs each "/|\"-separated credential entry with a binding. Entry 0 goes
                ' to binding 1, entry 1 to binding 2, and so on: the counter starts at 1 and
                ' advances for every entry, including skipped ones. Binding 0 never receives
                ' additional credentials from this slot.
                Dim genIndx As Integer
                genIndx = 1
                Try
                    Dim addCredArr = Split(AutorizeSpl(24), "/|\")
                    For Each addCred In addCredArr
                        ' Entries of 5 characters or fewer are skipped but still use up a binding
                        ' position. Credentials are applied only when the slot has more than one
                        ' entry and the login is longer than 2 characters. NoAction is raised
                        ' while Login and Pass are set and lowered afterwards. An entry beyond the
                        ' binding count throws, ending this loop through the Catch.
                        If addCred.Length > 5 Then
                            Dim addCredSpl = Split(addCred, "**")
                            If addCredArr.Length > 1 Then
                                If addCredSpl(0).Length > 2 Then
                                    U.Autorize.IP_MAC(genIndx).AdditionalCrendential.NoAction = True
                                    U.Autorize.IP_MAC(genIndx).AdditionalCrendential.Login = addCredSpl(0)
                                    ' Stored passwords have "#VP#" in place of "|", which is
                                    ' restored before Crp.Decrypt. The "|" character also forms
                                    ' the "||" field separator of the record.
                                    U.Autorize.IP_MAC(genIndx).AdditionalCrendential.Pass = Crp.Decrypt(addCredSpl(1).Replace("#VP#", "|"), False)
                                    U.Autorize.IP_MAC(genIndx).AdditionalCrendential.NoAction = False
                                End If
                            End If
                        End If
                        genIndx += 1
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                genIndx = 0


                Dim Prev_LastActiveTime As Date

                ' Prev_LastActiveTime defaults to Now and is read only while MyParams.Initialized
                ' is False. Below Ver 61 it is taken from ActiveState, from 61 to 67 slot 26 is
                ' text for CDate, and from 68 slot 26 is a binary date. The value ends up in
                ' Billing.LastActiveTime2.
                Prev_LastActiveTime = Now
                If Not MyParams.Initialized Then
                    Try
                        If Ver > 60 Then
                            If Ver < 68 Then
                                Prev_LastActiveTime = CDate(AutorizeSpl(26))
                            Else
                                Prev_LastActiveTime = If(Ver < 90, Date.FromBinary(AutorizeSpl(26)), DateFromBinary(AutorizeSpl(26)))
                            End If
                        Else
                            Prev_LastActiveTime = U.ActiveState.LastActiveTime
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                End If
                ' InitConnectState, from slot 35, and connectedAfterStart are set only while
                ' MyParams.Initialized is False. They feed Billing.Connected_ and
                ' ConnectedAfterStart. InitConnectState also decides whether the activity entries
                ' in billing slot 139 are restored.
                Dim InitConnectState = False
                Dim connectedAfterStart As Boolean = False


                Try
                    U.ActiveState.HostName = AutorizeSpl(31)
                    U.ActiveState.DetailViewEnabled = AutorizeSpl(32)
                    ' A non-numeric slot 33 gives a ShortGUID2 of 0.
                    U.Autorize.ShortGUID2 = If(IsNumeric(AutorizeSpl(33)), AutorizeSpl(33), 0)
                    U.Autorize.HotSpot = CBool(AutorizeSpl(34))
                    If Not MyParams.Initialized Then
                        InitConnectState = CBool(AutorizeSpl(35))
                        If InitConnectState Then
                            ' connectedAfterStart is set only when three things hold: the user was
                            ' stored as connected, Autorize.DialIn is off and
                            ' MyParams.GlobalUseLanBalance is on.
                            If Not U.Autorize.DialIn And MyParams.GlobalUseLanBalance Then connectedAfterStart = True
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    ' Slot 37 is applied only when it is non-empty, so older records keep
                    ' ActiveState's existing SingleMACimport value.
                    If AutorizeSpl(37).Length > 0 Then U.ActiveState.SingleMACimport = CBool(AutorizeSpl(37))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Dim BillingSpl() As String
                ' Billing fields are "||"-separated and padded to 251 slots, indices 0 to 250,
                ' with "". Every positional read below stays in range, and fields added in newer
                ' formats read as empty. Many reads below therefore guard with IsNumeric or a
                ' Length check.
                BillingSpl = Split(Billing, "||")
                Dim lSA = BillingSpl.Length
                ReDim Preserve BillingSpl(250)
                For sI = lSA To 250
                    BillingSpl(sI) = ""
                Next
                Dim curTarifInfo As Settings.TarifInfo = Nothing

                ' Each of these dates starts at Date.Now, so a missing or unreadable slot leaves
                ' the current time. Below Ver 68 the slot is text, applied only when IsDate
                ' accepts it. From 68 it is binary, and a failed conversion is logged while the
                ' default stays.
                Dim prevfeedatecost As Date = Date.Now
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(15)) Then prevfeedatecost = CDate(BillingSpl(15))
                    Else
                        prevfeedatecost = If(Ver < 90, Date.FromBinary(BillingSpl(15)), DateFromBinary(BillingSpl(15)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Dim StartDate As Date = Date.Now
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(12)) Then StartDate = CDate(BillingSpl(12))
                    Else
                        StartDate = If(Ver < 90, Date.FromBinary(BillingSpl(12)), DateFromBinary(BillingSpl(12)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' ConnectDate comes from slot 13 by the same text or binary rule and is the third
                ' argument to the BillingInfo constructor.
                Dim ConnectDate As Date = Date.Now
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(13)) Then ConnectDate = CDate(BillingSpl(13))
                    Else
                        ConnectDate = If(Ver < 90, Date.FromBinary(BillingSpl(13)), DateFromBinary(BillingSpl(13)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(13)) Then ConnectDate = CDate(BillingSpl(13))
                    Else
                        ConnectDate = If(Ver < 90, Date.FromBinary(BillingSpl(13)), DateFromBinary(BillingSpl(13)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' LastCheckDate comes from slot 42 and StartedDate from slot 46, both by the same
                ' rule. Both are passed into the BillingInfo constructor below.
                Dim LastCheckDate As Date = Date.Now
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(42)) Then LastCheckDate = CDate(BillingSpl(42))
                    Else
                        LastCheckDate = If(Ver < 90, Date.FromBinary(BillingSpl(42)), DateFromBinary(BillingSpl(42)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Dim StartedDate As Date = Date.Now
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(46)) Then StartedDate = CDate(BillingSpl(46))
                    Else
                        StartedDate = If(Ver < 90, Date.FromBinary(BillingSpl(46)), DateFromBinary(BillingSpl(46)))
                    End If
                    ' Below CFG_VER2 44, every binding's CreationDate is set to StartedDate. This
                    ' replaces whatever the per-binding slot 29 or its "0" padding supplied.
                    If CFG_VER2 < 44 Then
                        For I = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            U.Autorize.IP_MAC(I).CreationDate = StartedDate
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' BillingInfo is built outside any inner Try. An invalid value in slot 1, 2, 3, 4,
                ' 5, 7, 8 or 9 therefore reaches the outer Catch, and the whole user comes back as
                ' Nothing. The fourth argument is fixed at 0, and slot 1 has its separator
                ' normalized before CSng.
                U.Billing = New User.BillingInfo(prevfeedatecost, StartDate, ConnectDate, 0, CSng(BillingSpl(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(BillingSpl(3)), CLng(BillingSpl(4)), CLng(BillingSpl(5)),
                                                 CInt(BillingSpl(2)), CBool(BillingSpl(7)), CInt(BillingSpl(8)), CInt(BillingSpl(9)), LastCheckDate, StartedDate, U)
                ' NoAddUsrToTarifArray is held on Billing only while loading. It is set back to
                ' False near the end, together with NoEvents.
                U.Billing.NoAddUsrToTarifArray = NoAddUsrToTarifArray
                Try
                    ' RemovedDate, slot 94, is read as binary with no version check. The
                    ' connection flags and last-active time come from the Initialized-gated values
                    ' computed earlier.
                    U.Billing.RemovedDate = DateFromBinary(BillingSpl(94))
                    U.Billing.Connected_ = InitConnectState
                    U.Billing.ConnectedAfterStart = connectedAfterStart
                    U.Billing.LastActiveTime2 = Prev_LastActiveTime
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try


                ' The tariff lookup depends on Ver. Below 80, slot 0 holds a key for
                ' FindTarifIndex; if nothing matches and the key equals Strings(170), the tariff
                ' from FindArchiveIndex is used. From 80, slot 78 holds a GUID for
                ' FindTarifIndexFromGUID. When no tariff is found, Billing.Tarif stays as the
                ' constructor left it.
                Dim findResTarif As Settings.TarifInfo = Nothing

                Try
                    If Ver < 80 Then
                        findResTarif = FindTarifIndex(BillingSpl(0), False)
                        If Not IsNothing(findResTarif) Then
                            U.Billing.Tarif = findResTarif
                        Else
                            If BillingSpl(0) = Strings(170) Then
                                Dim arTarif = FindArchiveIndex()
                                If Not IsNothing(arTarif) Then U.Billing.Tarif = arTarif
                            End If
                        End If
                    Else
                        Dim findTar = FindTarifIndexFromGUID(BillingSpl(78))
                        If Not IsNothing(findTar) Then U.Billing.Tarif = findTar
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Below Ver 82, a tariff whose PayTime is 0 pushes FeeDate two days later, and
                    ' any other tariff keeps FeeDate unchanged.
                    If Ver < 82 Then U.Billing.FeeDate = If(U.Billing.Tarif.PayTime = 0, U.Billing.FeeDate.AddDays(2), U.Billing.FeeDate)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' Slots 10 and 11 are converted with no guard. An invalid value here reaches the
                ' outer Catch, and the user is not returned.
                U.Billing.SMSFirstSend_ByDays = CBool(BillingSpl(10))
                U.Billing.SMSSecondSend_ByDays = CBool(BillingSpl(11))

                ' The date slots from here on share one pattern: below Ver 68 the slot is text for
                ' CDate, below 90 it goes through Date.FromBinary, and otherwise through
                ' DateFromBinary. Each sits in its own Try, so a bad date is logged and the
                ' property keeps its earlier value.
                Try
                    If Ver < 68 Then
                        U.Billing.LastSMSWillBeSended = CDate(BillingSpl(16))
                    Else
                        U.Billing.LastSMSWillBeSended = If(Ver < 90, Date.FromBinary(BillingSpl(16)), DateFromBinary(BillingSpl(16)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' _SetRx and _SetTx take the values that TopRx and TopTx hold at this point. This
                ' group's Catch is empty, so a bad SpentMoney in slot 21 is ignored without a log
                ' entry.
                Try
                    U.Billing.NoSendSMMore = CBool(BillingSpl(17))
                    U.Billing.MTstatusON = CInt(BillingSpl(19))
                    U.Billing._SetRx = U.Billing.TopRx
                    U.Billing._SetTx = U.Billing.TopTx
                    U.Billing.SpentMoney = CDec(BillingSpl(21).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                Catch
                End Try
                Try
                    If Ver < 68 Then
                        U.Billing.TurboStartIn = CDate(BillingSpl(23))
                    Else
                        U.Billing.TurboStartIn = If(Ver < 90, Date.FromBinary(BillingSpl(23)), DateFromBinary(BillingSpl(23)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.SpentMoneyByTrafficAtDay = CDec(BillingSpl(24).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    If Ver < 68 Then
                        U.Billing.DelayedPayStartIn = CDate(BillingSpl(25))
                    Else
                        U.Billing.DelayedPayStartIn = If(Ver < 90, Date.FromBinary(BillingSpl(25)), DateFromBinary(BillingSpl(25)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Slot 28 is a "/\"-separated list of number*text pairs. _LanFromBallance is
                    ' cleared first, so the slot replaces any earlier content. Only pairs with a
                    ' numeric first part and a non-empty second part reach AddLanFromBallance.
                    U.Billing.DelayedPayPrevSize = CSng(BillingSpl(26).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.DelayedPayPrevSizeDays = CInt(BillingSpl(27))
                    U.Billing._LanFromBallance.Clear()
                    Dim Lan = Split(BillingSpl(28), "/\")
                    For Each lanitm In Lan
                        Dim lan2 = lanitm.Split("*")
                        If lan2.Length > 1 Then
                            If IsNumeric(lan2(0)) And lan2(1).Length > 0 Then
                                U.Billing.AddLanFromBallance(lan2(0), lan2(1))
                            End If
                        End If

                    Next
                    U.Billing.PayMoneysAfterDelayedFee = CDec(BillingSpl(29).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.PayDaysAfterDelayedFee = CSng(BillingSpl(30).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    BillingSpl(31) = BillingSpl(31).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    ' Slot 31 is normalized in place and used when numeric; otherwise PrevMoney
                    ' falls back to the current Money. Failures anywhere in this group are
                    ' swallowed without logging.
                    If IsNumeric(BillingSpl(31)) Then U.Billing.PrevMoney = CSng(BillingSpl(31)) Else U.Billing.PrevMoney = U.Billing.Money
                Catch ex As Exception
                End Try

                Try
                    If Ver < 68 Then
                        U.Billing.CurrTarifActivated = CDate(BillingSpl(34))
                    Else
                        U.Billing.CurrTarifActivated = If(Ver < 90, Date.FromBinary(BillingSpl(34)), DateFromBinary(BillingSpl(34)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.NextTarif = CLng(BillingSpl(35))
                    If Ver < 68 Then
                        U.Billing.NextTarifChangeDate = CDate(BillingSpl(36))
                    Else
                        U.Billing.NextTarifChangeDate = If(Ver < 90, Date.FromBinary(BillingSpl(36)), DateFromBinary(BillingSpl(36)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.AdminsTarifChanged = CBool(BillingSpl(37))
                    U.Billing.PayWithAdminsChangeTarif = CBool(BillingSpl(38))
                    U.Billing.AutoPromisePay = CBool(BillingSpl(39))
                    ' PrevTraffic2 and PrevTrafficOut2 are seeded from the current totals, so the
                    ' previous and current values start equal after a load. This group's Catch is
                    ' empty as well.
                    U.Billing.PrevTraffic2 = U.Billing.Traffic
                    U.Billing.PrevTrafficOut2 = U.Billing.TrafficOut
                Catch ex As Exception
                End Try
                Try
                    If Ver < 68 Then
                        U.Billing.DelayedPayPrevStart = CDate(BillingSpl(41))
                    Else
                        U.Billing.DelayedPayPrevStart = If(Ver < 90, Date.FromBinary(BillingSpl(41)), DateFromBinary(BillingSpl(41)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If Ver < 68 Then
                        U.Billing.LastPayInCurMonth = CDate(BillingSpl(43))
                    Else
                        U.Billing.LastPayInCurMonth = If(Ver < 90, Date.FromBinary(BillingSpl(43)), DateFromBinary(BillingSpl(43)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' The IsNumeric guard lets an empty slot 44 keep the constructor value instead of
                ' throwing.
                If IsNumeric(BillingSpl(44)) Then U.Billing.DaysInLastMonthWithNegativeBallance = CInt(BillingSpl(44))
                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(45)) Then U.Billing.CurrMonthOnNegativeBallance = CDate(BillingSpl(45))
                    Else
                        U.Billing.CurrMonthOnNegativeBallance = If(Ver < 90, Date.FromBinary(BillingSpl(45)), DateFromBinary(BillingSpl(45)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Slots 47 and 48 are normalized in place. A non-numeric 47 makes
                    ' MoneyPrevSMSsend fall back to Money, while a non-numeric 48 leaves
                    ' PaysInCurMonth as it was. The three MAC flags after them need valid Boolean
                    ' text, or the rest of the group is skipped.
                    BillingSpl(47) = BillingSpl(47).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    BillingSpl(48) = BillingSpl(48).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    If IsNumeric(BillingSpl(47)) Then U.Billing.MoneyPrevSMSsend = CDec(BillingSpl(47)) Else U.Billing.MoneyPrevSMSsend = U.Billing.Money
                    If IsNumeric(BillingSpl(48)) Then U.Billing.PaysInCurMonth = CDec(BillingSpl(48))
                    U.Billing.FixedMAC = CBool(BillingSpl(49))
                    U.Billing.DropStaticMAC = CBool(BillingSpl(50))
                    U.Billing.DropDynamicMAC = CBool(BillingSpl(51))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' _PrevTarifGUID receives the slot text only when it is numeric.
                If IsNumeric(BillingSpl(52)) Then U.Billing._PrevTarifGUID = BillingSpl(52)
                Try
                    If Ver < 68 Then
                        U.Billing.ArchivedDate = CDate(BillingSpl(53))
                    Else
                        U.Billing.ArchivedDate = If(Ver < 90, Date.FromBinary(BillingSpl(53)), DateFromBinary(BillingSpl(53)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' Per-connection traffic in slot 55 has three encodings. Below CFG_VER2 36,
                ' entries are "/|\"-separated with "**" inside. If CFG_Ver is under 115, the first
                ' part is an IP:Port matched against MyParams.ConnectParams to find its GUID;
                ' otherwise the first part is the GUID itself. From CFG_VER2 48 the slot is a flat
                ' "~" list read as triples. Values from 36 to 47 load nothing here.
                If CFG_VER2 < 36 Then
                    Dim CustomServ = Split(BillingSpl(55), "/|\")
                    Try
                        For Each CST In CustomServ
                            Dim CST_spl() As String
                            If CFG_VER2 < 36 Then
                                CST_spl = Split(CST, "**")
                            Else
                                CST_spl = CST.Split("~")
                            End If
                            If CST_spl.Length > 2 Then
                                If CDbl(CFG_Ver) < 115 Then
                                    For I = 0 To MyParams.ConnectParams.Count - 1
                                        ' Only the first connection whose IP:Port text equals the
                                        ' entry receives the traffic. Entries that match no
                                        ' connection are dropped.
                                        If CStr(MyParams.ConnectParams(I).IP & ":" & MyParams.ConnectParams(I).Port) = CST_spl(0) Then
                                            U.Billing.SetUserMikrotikTraffic(CDec(CST_spl(1)), CDec(CST_spl(2)), MyParams.ConnectParams(I).GUID)
                                            Exit For
                                        End If
                                    Next
                                Else
                                    U.Billing.SetUserMikrotikTraffic(CDec(CST_spl(1)), CDec(CST_spl(2)), CLng(CST_spl(0)))
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Else
                    If CFG_VER2 >= 48 Then
                        Dim CustomServ = BillingSpl(55).Split("~")
                        Try
                            If CustomServ.Length > 2 Then
                                ' The loop steps by 3 over GUID~in~out triples. Example:
                                ' "5~10~20~6~1~2" gives (5, 10, 20) and (6, 1, 2). A triple with
                                ' any non-numeric part is skipped, and a trailing incomplete
                                ' triple is excluded by the I + 2 bound check.
                                For I As Integer = 0 To CustomServ.Length - 2 Step 3
                                    If CustomServ.Length > I + 2 Then
                                        If IsNumeric(CustomServ(I + 2)) And IsNumeric(CustomServ(I + 1)) And IsNumeric(CustomServ(I)) Then
                                            U.Billing.SetUserMikrotikTraffic(CDec(CustomServ(I + 1)), CDec(CustomServ(I + 2)), CLng(CustomServ(I)))
                                        End If
                                    End If

                                Next
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If


                End If
                Try
                    ' An unknown or empty group GUID in slot 56 assigns NullGroup, so
                    ' Billing.Group is set in either case.
                    Dim FndGr = FindGroupIndexFromGUID(BillingSpl(56))
                    If Not IsNothing(FndGr) Then
                        U.Billing.Group = FndGr
                    Else
                        U.Billing.Group = NullGroup
                    End If
                    ' Slot 57 changed meaning at Ver 67. Newer records store the credit amount.
                    ' Older ones only mark a positive value by switching PersonalCreditAlgoritm to
                    ' Absolute, without copying the amount.
                    If IsNumeric(BillingSpl(57)) Then
                        If Ver >= 67 Then
                            U.Billing.PersonalCredit = CDec(BillingSpl(57))
                        Else
                            If CSng(BillingSpl(57)) > 0 Then U.Billing.PersonalCreditAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


                Try
                    If Ver < 68 Then
                        If IsDate(BillingSpl(58)) Then U.Billing.FeeTime = CDate(BillingSpl(58))
                    Else
                        U.Billing.FeeTime = If(Ver < 90, Date.FromBinary(BillingSpl(58)), DateFromBinary(BillingSpl(58)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                ' Slot 59 mirrors slot 57. From Ver 67 it is the personal fee itself. Before that,
                ' a negative value zeroes PersonalFee, and any other value only selects the
                ' Absolute fee algorithm.
                BillingSpl(59) = BillingSpl(59).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                Try
                    If Ver >= 67 Then
                        U.Billing.PersonalFee = CSng(BillingSpl(59))
                    Else
                        If CSng(BillingSpl(59)) < 0 Then
                            U.Billing.PersonalFee = 0
                        Else
                            U.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    ' Below Ver 113, the master reference in slot 60 is appended to the shared
                    ' OldUsersMaster list instead of being set on this user. From 113 it is stored
                    ' directly as Billing.MasterGUID.
                    If Ver < 113 Then
                        OldUsersMaster.Add(BillingSpl(60))
                    Else
                        U.Billing.MasterGUID = BillingSpl(60)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    U.Billing.BlockedAfterPay = BillingSpl(61)
                    If Ver < 68 Then
                        U.Billing.ReservationStart = CDate(BillingSpl(64))
                    Else
                        U.Billing.ReservationStart = If(Ver < 90, Date.FromBinary(BillingSpl(64)), DateFromBinary(BillingSpl(64)))
                    End If
                    U.Billing.ReservationNextState = CInt(BillingSpl(65))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If Ver < 68 Then
                        U.Billing.ReservationChangeTime = CDate(BillingSpl(66))
                    Else
                        U.Billing.ReservationChangeTime = If(Ver < 90, Date.FromBinary(BillingSpl(66)), DateFromBinary(BillingSpl(66)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Slots 67 and 68 are read after the Ver-dependent handling of slots 57 and 59
                    ' and overwrite the algorithms chosen there. For an older record with an empty
                    ' slot 67, CInt throws, so the algorithm set above survives but the rest of
                    ' this group is skipped.
                    U.Billing.PersonalFeeAlgoritm = CInt(BillingSpl(67))
                    U.Billing.PersonalCreditAlgoritm = CInt(BillingSpl(68))
                    U.Billing.LastSMSSendAction = If(Ver < 90, Date.FromBinary(BillingSpl(69)), DateFromBinary(BillingSpl(69)))
                    ' From Ver 69 the delayed-fee and turbo lengths are stored in slots 71 and 72.
                    ' Older records derive them from the tariff: DelayedFeeLen2 is divided by
                    ' 1440, so 2880 becomes 2, and TurboLen is copied from the tariff's Turbo.
                    If Ver >= 69 Then
                        U.Billing.DelayedFeeLen = CSng(BillingSpl(71).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        U.Billing.TurboLen = CInt(BillingSpl(72).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Else
                        U.Billing.DelayedFeeLen = U.Billing.Tarif.DelayedFee.DelayedFeeLen2(U, False) / 1440
                        U.Billing.TurboLen = U.Billing.Tarif.Turbo.TurboLen
                    End If

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


                Try
                    ' Slot 73 is read only from CFG_VER2 18; older configurations force
                    ' MinusOnPrevPay to False.
                    If CFG_VER2 > 17 Then U.Billing.MinusOnPrevPay = CBool(BillingSpl(73)) Else U.Billing.MinusOnPrevPay = False
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


                Try

                    ' These slots run in order inside one Try, so a failed conversion among slots
                    ' 74 to 80 also skips the reservation handling at the end of this block.
                    U.Billing.StopedDate = If(Ver < 90, Date.FromBinary(BillingSpl(74)), DateFromBinary(BillingSpl(74)))
                    U.Billing.UsePersonalGuarantieedSpeed = BillingSpl(75)
                    U.Billing.PersonalGuarantieedSpeed = BillingSpl(76)
                    U.Billing.PersonalGuarantieedType = BillingSpl(77)
                    U.Billing.TurboGUID = BillingSpl(79)
                    U.Billing.DelayedFeeGUID = BillingSpl(80)
                    ' Below Ver 83, slot 63 was a Boolean flag, and when it is True the user is
                    ' attached to the last entry of MyParams.Reservings. From 83, slot 81 holds
                    ' the parent GUID directly. Boolean.TryParse leaves False for unparsable text,
                    ' so the lookup is skipped.
                    If Ver < 83 Then
                        Dim R_IsReservedVal = False
                        Boolean.TryParse(BillingSpl(63), R_IsReservedVal)
                        If R_IsReservedVal Then U.Billing.ReservingParentGUID = MyParams.Reservings(MyParams.Reservings.Count - 1).GUID
                    Else
                        U.Billing.ReservingParentGUID = BillingSpl(81)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.NextReservationGUID = BillingSpl(82)
                    U.Billing.DelayedTurboPay = CSng(BillingSpl(83).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    ' Below Ver 76, account indexes are renumbered by position, binding io getting
                    ' io. This overrides both the slot 27 values and the duplicate pass above,
                    ' while binding 0 keeps its value.
                    If Ver < 76 Then
                        For io = 1 To U.Autorize.IP_MAC.Count - 1
                            U.Autorize.IP_MAC(io).Acc_index = io
                        Next
                    End If

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Below Ver 87, only totals for the first binding were stored, in slots 6 and
                    ' 20. From 87, slots 6, 20 and 84 to 87 each hold one value per binding,
                    ' joined by "/\" below CFG_VER2 36 and by "~" after. For older records the
                    ' first binding's day and month figures are filled later from the limit
                    ' strings.
                    If Ver < 87 Then
                        U.Autorize.IP_MAC(0).Traffic = CDbl(BillingSpl(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        U.Autorize.IP_MAC(0).TrafficOut = CDbl(BillingSpl(20).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    Else
                        Dim TrafficSpl() As String
                        Dim TrafficOutSpl() As String
                        Dim CurDayTrafficSpl() As String
                        Dim CurDayTrafficOutSpl() As String
                        Dim CurMonthTrafficSpl() As String
                        Dim CurMonthTrafficOutSpl() As String

                        If CFG_VER2 < 36 Then
                            TrafficSpl = Split(BillingSpl(6).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                            TrafficOutSpl = Split(BillingSpl(20).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                            CurDayTrafficSpl = Split(BillingSpl(84).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                            CurDayTrafficOutSpl = Split(BillingSpl(85).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                            CurMonthTrafficSpl = Split(BillingSpl(86).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                            CurMonthTrafficOutSpl = Split(BillingSpl(87).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        Else
                            TrafficSpl = BillingSpl(6).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                            TrafficOutSpl = BillingSpl(20).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                            CurDayTrafficSpl = BillingSpl(84).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                            CurDayTrafficOutSpl = BillingSpl(85).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                            CurMonthTrafficSpl = BillingSpl(86).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                            CurMonthTrafficOutSpl = BillingSpl(87).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        End If

                        ' Each list shorter than the binding count is grown to Count + 1 slots.
                        ' The new slots are Nothing, which fails IsNumeric and yields 0. Example:
                        ' 3 bindings and "5~7" give traffic values 5, 7 and 0.
                        If TrafficSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve TrafficSpl(U.Autorize.IP_MAC.Count)
                        If TrafficOutSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve TrafficOutSpl(U.Autorize.IP_MAC.Count)
                        If CurDayTrafficSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve CurDayTrafficSpl(U.Autorize.IP_MAC.Count)
                        If CurDayTrafficOutSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve CurDayTrafficOutSpl(U.Autorize.IP_MAC.Count)
                        If CurMonthTrafficSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve CurMonthTrafficSpl(U.Autorize.IP_MAC.Count)
                        If CurMonthTrafficOutSpl.Length < U.Autorize.IP_MAC.Count Then ReDim Preserve CurMonthTrafficOutSpl(U.Autorize.IP_MAC.Count)

                        For I As Integer = 0 To U.Autorize.IP_MAC.Count - 1
                            U.Autorize.IP_MAC(I).Traffic = If(IsNumeric(TrafficSpl(I)), CDec(TrafficSpl(I)), 0)
                            U.Autorize.IP_MAC(I).TrafficOut = If(IsNumeric(TrafficOutSpl(I)), CDec(TrafficOutSpl(I)), 0)
                            U.Autorize.IP_MAC(I).CurDayTraffic = If(IsNumeric(CurDayTrafficSpl(I)), CDec(CurDayTrafficSpl(I)), 0)
                            U.Autorize.IP_MAC(I).CurDayTrafficOut = If(IsNumeric(CurDayTrafficOutSpl(I)), CDec(CurDayTrafficOutSpl(I)), 0)
                            U.Autorize.IP_MAC(I).CurMonthTraffic = If(IsNumeric(CurMonthTrafficSpl(I)), CDec(CurMonthTrafficSpl(I)), 0)
                            U.Autorize.IP_MAC(I).CurMonthTrafficOut = If(IsNumeric(CurMonthTrafficOutSpl(I)), CDec(CurMonthTrafficOutSpl(I)), 0)
                        Next
                    End If

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try

                    ' These billing slots share one Try, so the first invalid value skips every
                    ' assignment after it. For example, a bad slot 88 leaves all of slots 89 to
                    ' 103 unread.
                    U.Billing.DaysInLastMonthWithReservation = CInt(BillingSpl(88))
                    U.Billing.CurrMonthOnReservation = DateFromBinary(BillingSpl(89))
                    U.Billing.LastFeeProcessed = DateFromBinary(BillingSpl(90))
                    U.Billing.FirstSMSConnect = CBool(BillingSpl(91))
                    U.Billing.UsePersonalSpeed = CBool(BillingSpl(92))
                    U.Billing.PrevDelayedFeeCost = CSng(BillingSpl(95))
                    U.Billing.PayedAfterDelayedFee = CSng(BillingSpl(96).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.MovedOnBlockTarif = CBool(BillingSpl(97))
                    U.Billing.NeedToPayAndNoMoney = CBool(BillingSpl(98))
                    U.Billing.PayAfterPromisedPayment = CSng(BillingSpl(99).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.DelayedPayPrevSize2 = CSng(Math.Round(CLng(BillingSpl(100).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero))
                    If BillingSpl(101).Length > 0 Then U.Billing.DelayedFeeClosedAt = CSng(BillingSpl(101).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.LastDelayedFeeTime = DateFromBinary(BillingSpl(103))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    Dim schedullPays = Split(BillingSpl(104), "/*\")
                    For Each schedPay In schedullPays
                        Try
                            Dim schedPaySpl = Split(schedPay, "**")
                            ' Below CFG_VER2 21, an entry needs more than 4 fields and is always a
                            ' plain scheduled payment. From 21 it needs more than 12 fields, and
                            ' field 5 marks a service-driven entry. Field 13, when present and
                            ' numeric, sets removeOnMoneyEnds; otherwise that value stays False.
                            If CFG_VER2 < 21 Then
                                If schedPaySpl.Length > 4 Then
                                    Dim schPayInfo As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(schedPaySpl(0)), CSng(schedPaySpl(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), schedPaySpl(2), U, CInt(schedPaySpl(3)), schedPaySpl(4))
                                    If Not IsNothing(schPayInfo) Then U.Billing.ScheduledPaying.Add(schPayInfo)
                                End If
                            Else
                                If schedPaySpl.Length > 12 Then
                                    Dim isServ = CBool(schedPaySpl(5))
                                    If isServ Then
                                        Dim removeOnMoneyEnds = False
                                        If schedPaySpl.Length > 13 Then
                                            If IsNumeric(schedPaySpl(13)) Then removeOnMoneyEnds = CBool(schedPaySpl(13))
                                        End If


                                        Dim serviceInfo As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(schedPaySpl(0)), CSng(schedPaySpl(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), U, CInt(schedPaySpl(3)) _
                                                                                                    , CType(schedPaySpl(8), User.BillingInfo.ScheduledPayingServiceInitializer), CLng(schedPaySpl(6)), CLng(schedPaySpl(7)), CType(schedPaySpl(9), User.BillingInfo.ScheduledPayingServiceAction), CBool(schedPaySpl(10)), CBool(schedPaySpl(11)), CBool(schedPaySpl(12)), removeOnMoneyEnds,
                                                                                                False)
                                        ' A service-driven entry is kept only when its target
                                        ' still exists. DstGUID is looked up as a tariff, service,
                                        ' turbo or delayed-pay item according to
                                        ' SystemPayInitializer. Entries with any other
                                        ' initializer, or whose target is gone, are discarded.
                                        If Not IsNothing(serviceInfo) Then
                                            Select Case serviceInfo.SystemPayInitializer
                                                Case User.BillingInfo.ScheduledPayingServiceInitializer.Tariff
                                                    Dim FndTar = FindTarifIndexFromGUID(serviceInfo.DstGUID)
                                                    If Not IsNothing(FndTar) Then U.Billing.ScheduledPaying.Add(serviceInfo)
                                                Case User.BillingInfo.ScheduledPayingServiceInitializer.Service
                                                    Dim FndServ = FindServiceIndexFromGUID(serviceInfo.DstGUID)
                                                    If Not IsNothing(FndServ) Then U.Billing.ScheduledPaying.Add(serviceInfo)
                                                Case User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee
                                                    Dim FndTurbo = FindTurboFromGUID(serviceInfo.DstGUID)
                                                    If Not IsNothing(FndTurbo) Then U.Billing.ScheduledPaying.Add(serviceInfo)
                                                Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment,
                                                         User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee
                                                    Dim FndDP = FindDelayedPayFromGUID(serviceInfo.DstGUID)
                                                    If Not IsNothing(FndDP) Then U.Billing.ScheduledPaying.Add(serviceInfo)
                                            End Select
                                        End If
                                    Else
                                        Dim scheduled As New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(schedPaySpl(0)), CSng(schedPaySpl(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), schedPaySpl(2), U, CInt(schedPaySpl(3)), schedPaySpl(4))
                                        If Not IsNothing(scheduled) Then U.Billing.ScheduledPaying.Add(scheduled)
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Next
                    ' These fields run after the scheduled-payment loop, so a malformed schedule
                    ' does not stop them. A failure among slots 105 to 122, however, skips the
                    ' later ones, including the password in slot 115.
                    U.Billing.DelayedFeeAlreadyPayed = CBool(BillingSpl(105))
                    U.ActiveState.StatusGUID = CLng(BillingSpl(106))
                    U.Billing._PrevGroupGUID = CLng(BillingSpl(107))
                    ' The account password uses the same "#VP#" escaping and Crp.Decrypt call as
                    ' the additional credentials in authorization slot 24.
                    U.Autorize.Pass = Crp.Decrypt(BillingSpl(115).Replace("#VP#", "|"), False)
                    U.Billing.BlockedAfterPay2 = CBool(BillingSpl(116))
                    U.Billing.StartDate = DateFromBinary(BillingSpl(117))
                    U.Billing.MinusOnTarifGUID = CLng(BillingSpl(118))
                    U.Billing.PrevMyCredit = CSng(BillingSpl(119).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    U.Billing.LastFeeWriteOff = DateFromBinary(BillingSpl(120))
                    U.Billing.LastFeeWriteOff2 = DateFromBinary(BillingSpl(121))
                    U.Billing.ChangeTariffInitiator = CLng(BillingSpl(122))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' From slot 123 on, most fields are applied only when non-empty or numeric.
                    ' Records written before these fields existed therefore keep the defaults
                    ' instead of throwing.
                    If BillingSpl(123).Length > 0 Then U.Billing.StartMeAt1St = CBool(BillingSpl(123))
                    If BillingSpl(124).Length > 0 Then U.Billing.StartMeAt1StDate = DateFromBinary(BillingSpl(124))
                    U.Billing.SmotreshkaUserID = BillingSpl(125)
                    U.Billing.SmotreshkaLogin = BillingSpl(126)
                    If BillingSpl(127).Length > 0 Then U.Billing.PayDateChangedAfterMinus = CBool(BillingSpl(127))
                    If BillingSpl(128).Length > 0 Then U.Billing.PersonalFeePlaneDisable = CBool(BillingSpl(128))
                    If BillingSpl(129) <> "0" And BillingSpl(129).Length > 0 Then U.Billing.PersonalFeeDisableTime = DateFromBinary(BillingSpl(129))
                    If BillingSpl(130).Length > 0 Then U.Billing.PersonalCreditPlaneDisable = CBool(BillingSpl(130))
                    If BillingSpl(131) <> "0" Then U.Billing.PersonalCreditDisableTime = DateFromBinary(BillingSpl(131))
                    ' Below CFG_VER2 13, PaysInPrevMonth is set to 9999999999 instead of being
                    ' read from slot 132.
                    If CFG_VER2 < 13 Then
                        U.Billing.PaysInPrevMonth = 9999999999D
                    Else
                        If BillingSpl(132).Length > 0 Then U.Billing.PaysInPrevMonth = CDec(BillingSpl(132).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    End If

                    If BillingSpl(133).Length > 0 Then U.Billing.LastPromisePayEnded = DateFromBinary(BillingSpl(133))
                    U.Billing._PrevLanFromBallance.Clear()
                    Dim Lan = Split(BillingSpl(134), "/\")
                    For Each lanitm In Lan
                        Dim lan2 = lanitm.Split("*")
                        If lan2.Length > 1 Then
                            If IsNumeric(lan2(0)) And lan2(1).Length > 0 Then
                                U.Billing.AddPrevLanFromBallance(lan2(0), lan2(1))
                            End If
                        End If

                    Next
                    ' When the stored agent connection time is more than 60 days before Now, the
                    ' pending messages restored from authorization slot 21 are discarded.
                    If IsNumeric(BillingSpl(135)) Then
                        U.Billing.AgentLastConnectionTime = DateFromBinary(BillingSpl(135))
                        If (Now - U.Billing.AgentLastConnectionTime).TotalDays > 60 Then
                            U.ActiveState.MSGtoSend.Clear()
                        End If
                    End If
                    If IsNumeric(BillingSpl(136)) Then
                        Try
                            U.Billing.WebAuthStarted = DateFromBinary(BillingSpl(136))
                        Catch ex As Exception
                            ErrorToLog(ex, , False)
                        End Try
                    End If
                    Try
                        If IsNumeric(BillingSpl(137)) Then U.Billing.SyncMacAndIP = BillingSpl(137)
                        If IsNumeric(BillingSpl(138)) Then U.Billing.SyncMacAndIP_Adr = BillingSpl(138)
                        ' Activity entries in slot 139 are restored only when the user was stored
                        ' as connected. The list is cleared first, and non-numeric parts are
                        ' skipped.
                        If InitConnectState Then
                            U.ActiveState._LastActivityTiksGUID.Clear()
                            Dim LastActivitySpl = BillingSpl(139).Split("*")
                            For Each lastActStr In LastActivitySpl
                                If IsNumeric(lastActStr) Then
                                    U.ActiveState._LastActivityTiksGUID.Add(CLng(lastActStr))
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Try
                        If IsNumeric(BillingSpl(140)) Then U.Billing.ChangeTarifDate = DateFromBinary(BillingSpl(140))
                        If IsNumeric(BillingSpl(141)) Then U.Billing._BlockedWithNoMoney = BillingSpl(141)
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try

                    ' Slots 142 to 144 are comma-separated day lists. Below CFG_VER2 25, entries
                    ' go through DateFromUNIXtime; from 25 they go through DaysFromUNIXtime2018.
                    ' Only the old positive-balance path skips duplicates, using IndexOf.
                    Try
                        If CFG_VER2 < 25 Then
                            Dim strSpl = BillingSpl(142).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then U.Billing.DaysInLastMonthWithNegativeBallance2.Add(DateFromUNIXtime(subStr))
                            Next
                        Else
                            Dim strSpl = BillingSpl(142).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then U.Billing.DaysInLastMonthWithNegativeBallance2.Add(DaysFromUNIXtime2018(subStr))
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    Try
                        If CFG_VER2 < 25 Then
                            Dim strSpl = BillingSpl(143).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then U.Billing.DaysInLastMonthWithCurTariff.Add(DateFromUNIXtime(subStr))
                            Next
                        Else
                            Dim strSpl = BillingSpl(143).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then U.Billing.DaysInLastMonthWithCurTariff.Add(DaysFromUNIXtime2018(subStr))
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    Try
                        If CFG_VER2 < 25 Then
                            Dim strSpl = BillingSpl(144).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then
                                    Dim subDate = DateFromUNIXtime(subStr)
                                    If U.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(subDate) < 0 Then U.Billing.DaysInLastMonthWithPositiveBallance2.Add(subDate)
                                End If
                            Next
                        Else
                            Dim strSpl = BillingSpl(144).Split(",")
                            For Each subStr In strSpl
                                If subStr.Length > 0 Then U.Billing.DaysInLastMonthWithPositiveBallance2.Add(DaysFromUNIXtime2018(subStr))
                            Next
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    If BillingSpl(145).Length > 0 Then
                        If IsNumeric(BillingSpl(145)) Then U.Billing.PersonalFeeWithServices = CBool(BillingSpl(145))
                    End If
                    If BillingSpl(146).Length > 0 Then
                        If IsNumeric(BillingSpl(146)) Then U.Billing.RealDelayedPayPrevStart = DateFromBinary(BillingSpl(146))
                    End If
                    ' RealDelayedPayPrevStart never stays earlier than DelayedPayPrevStart. If
                    ' slot 146 is missing or holds an older time, it is raised to
                    ' DelayedPayPrevStart.
                    If (U.Billing.DelayedPayPrevStart - U.Billing.RealDelayedPayPrevStart).TotalSeconds > 0 Then U.Billing.RealDelayedPayPrevStart = U.Billing.DelayedPayPrevStart

                    If IsNumeric(BillingSpl(147)) Then U.Billing.PaymentMinutes = CInt(BillingSpl(147))
                    If IsNumeric(BillingSpl(148)) Then U.Billing.PrevChangeTarifDate = DateFromBinary(BillingSpl(148))

                    U.Billing.SmotreshkaPass = BillingSpl(149)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.AdrCoords = BillingSpl(150)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' When the external-service password read from slot 149 is empty, it falls
                    ' back to the account password decrypted from slot 115. The guarded Try also
                    ' covers the case where that property is Nothing.
                    If U.Billing.SmotreshkaPass.Length = 0 Then U.Billing.SmotreshkaPass = U.Autorize.Pass
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' External-service identifiers and flags in slots 151 to 157 are applied only when
                ' numeric, while the text values in 153 and 157 are copied as stored.
                Try
                    If IsNumeric(BillingSpl(151)) Then U.Billing.OmegaTVUserID = CInt(BillingSpl(151))
                    If IsNumeric(BillingSpl(151)) Then U.Billing.OmegaTVStatusON = CBool(BillingSpl(152))
                    U.Billing.OmegaTVactivationCode = BillingSpl(153)
                    If IsNumeric(BillingSpl(154)) Then U.Billing.OmegaTVlastRetrActivationCode = DateFromBinary(BillingSpl(154))
                    If IsNumeric(BillingSpl(155)) Then U.Billing.TV24hUserID = CInt(BillingSpl(155))
                    If IsNumeric(BillingSpl(156)) Then U.Billing.TV24hStatusON = CBool(BillingSpl(156))
                    U.Billing.TV24hLogin = BillingSpl(157)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    If BillingSpl(158).Length > 0 Then U.Billing.UserWithoutDelayedFee = CBool(BillingSpl(158))
                    If BillingSpl(159).Length > 0 Then U.Billing.TrinitY_UserID = CInt(BillingSpl(159))
                    If BillingSpl(161).Length > 0 Then U.Billing.SetCreditCashierGUID = CLng(BillingSpl(161))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Try
                    ' Early-activated services are a "|"-separated list of numeric IDs. The list
                    ' is cleared first and empty parts are skipped, but a non-numeric part throws
                    ' and stops the rest of the list.
                    U.Billing.EarlyActivatedServices.Clear()
                    Dim EA_ServicesSPL = BillingSpl(162).Split("|")
                    For Each str In EA_ServicesSPL
                        If Not String.IsNullOrEmpty(str) Then U.Billing.EarlyActivatedServices.Add(CLng(str))
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try


                Try
                    If Not String.IsNullOrEmpty(BillingSpl(163)) Then U.Billing.SMSFirstSend_ByMoney = CBool(BillingSpl(163))
                    If Not String.IsNullOrEmpty(BillingSpl(164)) Then U.Billing.SMSSecondSend_ByMoney = BillingSpl(164)

                    ' Per-service personal fees in slot 166 are "*"-separated entries with five
                    ' "~" parts: service GUID, fee, algorithm, disable flag and binary disable
                    ' time. Shorter entries are skipped, and each entry has its own Try.
                    Dim servWpersonalFeeSpl = BillingSpl(166).Split("*")
                    For Each servWpersonalFee In servWpersonalFeeSpl
                        Try
                            Dim servWpersonalFeeSpl_2 = servWpersonalFee.Split("~")
                            If servWpersonalFeeSpl_2.Length >= 5 Then
                                Dim servWPersonalFeeInfo As New User.BillingInfo.ServicesPersonalFee(CLng(servWpersonalFeeSpl_2(0)), CSng(servWpersonalFeeSpl_2(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CType(servWpersonalFeeSpl_2(2), CurServiceInfo.PersonalFeeAlgoritmType), CBool(servWpersonalFeeSpl_2(3)), DateFromBinary(servWpersonalFeeSpl_2(4)))
                                If Not IsNothing(servWPersonalFeeInfo) Then
                                    U.Billing.ServicesWithPersonalFee.Add(servWPersonalFeeInfo)
                                End If
                            End If
                        Catch uexv As Exception
                            ErrorToLog(uexv)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    U.Billing.HotSpotIP = BillingSpl(167)
                    U.Billing.WAN_Interface = BillingSpl(168)

                    If IsNumeric(BillingSpl(169)) Then U.Billing.NoReadDBmoneyOnStartup = CBool(BillingSpl(169))
                    U.Billing.OmegaTVplaylistURL = BillingSpl(170)
                    If IsNumeric(BillingSpl(171)) Then U.Billing.UserSideID = CLng(BillingSpl(171))
                    If IsNumeric(BillingSpl(172)) Then U.Billing.LastPortPayDate = DateFromBinary(BillingSpl(172))

                    U.Billing.ReservStartsPerYear.Clear()
                    Dim ReservesSpl = BillingSpl(173).Split(",")
                    For Each Reserv In ReservesSpl
                        If Reserv.Length > 0 Then U.Billing.ReservStartsPerYear.Add(DaysFromUNIXtime2018(Reserv))
                    Next

                    If IsNumeric(BillingSpl(174).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then U.Billing.prevPersonalFee = CSng(BillingSpl(174).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    If IsNumeric(BillingSpl(175)) Then U.Billing.prevPersonalFeeAlgoritm = CInt(BillingSpl(175))
                    If IsNumeric(BillingSpl(176)) Then U.Billing.prevPersonalFeePlaneDisable = CBool(BillingSpl(176))
                    If IsNumeric(BillingSpl(177)) Then U.Billing.PersonalFeeAutomaticChanged = CBool(BillingSpl(177))

                    If IsNumeric(BillingSpl(178)) Then U.Billing.ProstoTV_UserID = CInt(BillingSpl(178))
                    If IsNumeric(BillingSpl(179)) Then U.Billing.MegogoTV_UserID = CInt(BillingSpl(179))
                    U.Billing.ProstoTV_UserPassword = BillingSpl(180)
                    U.Billing.MegogoLogin = BillingSpl(181)
                    U.Billing.MegogoPassword = BillingSpl(182)
                    Try
                        ' The user list in slot 183 is reconciled in place. Entries with at least
                        ' 3 "*" parts update the existing item at the same position, or are
                        ' appended once the list runs out. Items beyond the last parsed entry are
                        ' then removed, so the list ends with exactly the parsed count.
                        Dim pUIndx = 0
                        Dim Prostousrs = Split(BillingSpl(183), "/\")
                        For Each prostousr_str In Prostousrs
                            Dim prostousr = prostousr_str.Split("*")
                            If prostousr.Length > 2 Then
                                If pUIndx >= U.Billing.ProstoUsers.Count Then
                                    U.Billing.ProstoUsers.Add(New User.BillingInfo.ProstoUserInfo(prostousr(0), prostousr(1), prostousr(1)))
                                Else
                                    U.Billing.ProstoUsers(pUIndx).ID = prostousr(0)
                                    U.Billing.ProstoUsers(pUIndx).Login = prostousr(1)
                                    U.Billing.ProstoUsers(pUIndx).Password = prostousr(2)
                                End If
                                pUIndx += 1
                            End If

                        Next
                        If pUIndx < U.Billing.ProstoUsers.Count Then U.Billing.ProstoUsers.RemoveRange(pUIndx, U.Billing.ProstoUsers.Count - pUIndx)

                        U.Billing.ProstoPlaylist.Clear()
                        ' Playlist entries are "~~"-separated pairs joined by "**". The list is
                        ' cleared first, and pairs whose second part has 3 or fewer characters are
                        ' dropped.
                        Dim prostopl_strings = Split(BillingSpl(184), "~~")
                        For Each prostoPl_str In prostopl_strings
                            Dim prostoPl = Split(prostoPl_str, "**")
                            If prostoPl.Length > 1 Then
                                If prostoPl(1).Length > 3 Then U.Billing.ProstoPlaylist.Add(New User.BillingInfo.ProstoPlaylistInfo(prostoPl(0), prostoPl(1)))
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try


                    If IsNumeric(BillingSpl(185)) Then U.Billing.TelegramUserID = BillingSpl(185)
                    If IsNumeric(BillingSpl(186)) Then U.Billing.TelegramGoodUser = BillingSpl(186)
                    If IsNumeric(BillingSpl(187)) Then U.Billing.PersonalFeeDayOfMonth = CInt(BillingSpl(187))
                    ' From CFG_VER2 69, the second start and stop dates are stored in slots 188
                    ' and 189. Older records copy StartDate and StopedDate instead.
                    If CFG_VER2 >= 69 Then
                        If IsNumeric(BillingSpl(188)) Then U.Billing.StartedDate2 = DateFromBinary(BillingSpl(188))
                        If IsNumeric(BillingSpl(189)) Then U.Billing.StopedDate2 = DateFromBinary(BillingSpl(189))
                    Else
                        U.Billing.StartedDate2 = U.Billing.StartDate
                        U.Billing.StopedDate2 = U.Billing.StopedDate
                    End If
                    If IsNumeric(BillingSpl(190)) Then U.Billing.DenyWEBaccess = BillingSpl(190)
                    If IsNumeric(BillingSpl(191)) Then U.Billing.PersonalFeeDayOfMonthChangeDate = DateFromBinary(BillingSpl(191))
                    If IsNumeric(BillingSpl(192)) Then U.Billing.StopedByDates = BillingSpl(192)
                    If IsNumeric(BillingSpl(193)) Then U.Billing.FriendlyAccessLastStarted = DateFromBinary(BillingSpl(193))
                    ' The friendly-access log is rebuilt from the ';'-separated slot 194 unless
                    ' Ver is 999, and non-numeric parts are skipped.
                    If Ver <> 999 Then
                        U.Billing.FriendlyAccessStartLog.Clear()
                        Dim FriendlyStartSpl = BillingSpl(194).Split(";")
                        For Each friendStr In FriendlyStartSpl
                            If IsNumeric(friendStr) Then U.Billing.FriendlyAccessStartLog.Add(DateFromBinary(friendStr))
                        Next

                    End If

                    If IsNumeric(BillingSpl(196)) Then U.Billing.LastConnected = DateFromUNIXtime(BillingSpl(196))
                    If IsNumeric(BillingSpl(197)) Then U.Billing.LastDisconnected = DateFromUNIXtime(BillingSpl(197))
                    If IsNumeric(BillingSpl(198)) Then U.Billing.ReLoginPAPhotspot = BillingSpl(198)

                    ' Slot 199 holds "^"-separated IP and pool entries. An entry with two "~"
                    ' parts uses the first binding's GUID as its owner, while three parts carry
                    ' their own owner GUID as the third value. Other shapes and conversion
                    ' failures are skipped without logging.
                    Dim IPandPools = BillingSpl(199).Split("^")
                    For Each ipandpool In IPandPools
                        Try
                            Dim IpPoolSpl = ipandpool.Split("~")
                            If IpPoolSpl.Length = 2 Then
                                If IsNumeric(IpPoolSpl(0)) And IsNumeric(IpPoolSpl(1)) Then
                                    Dim IpPoolInsert As New User.BillingInfo.IPandPoolInfo(CInt(IpPoolSpl(0)), CLng(IpPoolSpl(1)), U.Autorize.IP_MAC(0).GUID)
                                    If Not IsNothing(IpPoolInsert) Then U.Billing.IPandPool.Add(IpPoolInsert)
                                End If

                            ElseIf IpPoolSpl.Length = 3 Then
                                If IsNumeric(IpPoolSpl(0)) And IsNumeric(IpPoolSpl(1)) And IsNumeric(IpPoolSpl(2)) Then
                                    Dim IpPoolInsert As New User.BillingInfo.IPandPoolInfo(CInt(IpPoolSpl(0)), CLng(IpPoolSpl(1)), CLng(IpPoolSpl(2)))
                                    If Not IsNothing(IpPoolInsert) Then U.Billing.IPandPool.Add(IpPoolInsert)
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                    If IsNumeric(BillingSpl(200)) Then U.Billing.IPTVPORTAL_UserID = CInt(BillingSpl(200))
                    If IsNumeric(BillingSpl(201)) Then U.Billing.Sweet_UserID = CInt(BillingSpl(201))
                    U.Billing.IPTVPORTAL_UserLogin = BillingSpl(202)
                    U.Billing.IPTVPORTAL_UserPassword = BillingSpl(203)

                    BillingSpl(204) = BillingSpl(204).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    If IsNumeric(BillingSpl(204)) Then U.Billing.RecomendedPay = CSng(BillingSpl(204))
                    If IsNumeric(BillingSpl(205)) Then U.Billing.PersonalFeeDisableAtTariffChanged = CBool(BillingSpl(205))

                    If IsNumeric(BillingSpl(206)) Then U.Billing.PersonalCreditDisableAtTariffChanged = CBool(BillingSpl(206))
                    If IsNumeric(BillingSpl(207)) Then U.Billing.PaysCountInCurTariff = BillingSpl(207)
                    If IsNumeric(BillingSpl(208)) Then U.Billing.OfertaAccepted = BillingSpl(208)
                    If IsNumeric(BillingSpl(209)) Then U.Billing.DelayedFeeBlockReason = CType(BillingSpl(209), Core_Base.DelayedFeeBlockReasonInfo)
                    ' The money account GUID is always stored when numeric, but the account object
                    ' is looked up only for negative values.
                    If IsNumeric(BillingSpl(210)) Then
                        U.Billing._MoneyAccount = CLng(BillingSpl(210))
                        If U.Billing._MoneyAccount < 0 Then
                            U.Billing.MoneyAccountObj = FindMoneyAccountFromGUID(U.Billing._MoneyAccount)

                        End If
                    End If
                    If IsNumeric(BillingSpl(211)) Then U.Ind = CInt(BillingSpl(211))
                    BillingSpl(212) = BillingSpl(212).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    If IsNumeric(BillingSpl(212)) Then U.Billing.MoneyBeforeSetAccount = CSng(BillingSpl(212))
                    Dim DaysWithNE = BillingSpl(213).Split(",")
                    For Each ndays In DaysWithNE
                        If ndays.Length > 0 Then
                            U.Billing.DaysInLastMonthWithNetActivity.Add(DaysFromUNIXtime2018(ndays))
                        End If
                    Next
                    If IsNumeric(BillingSpl(214)) Then U.Billing.SendToTelegram = CBool(BillingSpl(214))
                    If IsNumeric(BillingSpl(215)) Then U.Billing.ZajzevUploaded = CBool(BillingSpl(215))

                    U.Billing.Wink_UserName = BillingSpl(216)
                    U.Billing.Wink_OTTcode = BillingSpl(217)
                    ' Below CFG_VER2 92, the second pays counter copies PaysCountInCurTariff from
                    ' slot 207 instead of reading slot 218.
                    If CFG_VER2 >= 92 Then
                        If IsNumeric(BillingSpl(218)) Then U.Billing.PaysCountInCurTariff2 = BillingSpl(218)
                    Else
                        U.Billing.PaysCountInCurTariff2 = U.Billing.PaysCountInCurTariff
                    End If
                    If IsNumeric(BillingSpl(219)) Then U.Billing.NoBalanceThisUser = CBool(BillingSpl(219))
                    If IsNumeric(BillingSpl(220)) Then U.Billing.PayWithAdminsChangeTarif2 = CBool(BillingSpl(220))
                    If IsNumeric(BillingSpl(221)) Then U.Billing.NeedToUpdateRecomendations = CBool(BillingSpl(221))
                    If IsNumeric(BillingSpl(222)) Then U.Billing.PrevProcessedDate = DateFromBinary(BillingSpl(222))
                    BillingSpl(223) = BillingSpl(223).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    If IsNumeric(BillingSpl(223)) Then U.Billing.LastFeeSize = CSng(BillingSpl(223))
                    BillingSpl(224) = BillingSpl(224).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    If IsNumeric(BillingSpl(224)) Then U.Billing.LastFeeSize2 = CSng(BillingSpl(224))
                    If IsNumeric(BillingSpl(225)) Then U.Billing.UserWithoutAutoWebEnter = CBool(BillingSpl(225))
                    If IsNumeric(BillingSpl(226)) Then U.Billing.OnlySMS = CBool(BillingSpl(226))
                    If IsNumeric(BillingSpl(227)) Then U.Billing.NextTariffAtPayTime = CBool(BillingSpl(227))
                    If IsNumeric(BillingSpl(228)) Then U.Billing.AfterBlockMonthPaymentNeeded = CBool(BillingSpl(228))
                    If IsNumeric(BillingSpl(229)) Then U.Billing.LastCheckReturnFromBlockTariff = DateFromBinary(BillingSpl(229))
                    If IsNumeric(BillingSpl(230)) Then U.Billing.LastPersonalFeeChanged = DateFromBinary(BillingSpl(230))
                    If IsNumeric(BillingSpl(231)) Then U.Billing.PersonalCreditChangedDate = DateFromBinary(BillingSpl(231))

                    If IsNumeric(BillingSpl(232)) Then U.Billing.FriendlyAccessPrevPeriod = BillingSpl(232)
                    If IsNumeric(BillingSpl(233)) Then U.Billing.LastFriendlyAccess = BillingSpl(233)
                    If IsNumeric(BillingSpl(234)) Then U.Billing.PrevDalayedFeeOnBlockedState = BillingSpl(234)
                    If IsNumeric(BillingSpl(235)) Then U.Billing.Locked = BillingSpl(235)
                    If IsNumeric(BillingSpl(236)) Then U.Billing.NoTickets = BillingSpl(236)
                    If IsNumeric(BillingSpl(237)) Then U.Billing.UserWEBlanguage = BillingSpl(237)
                    ' Below CFG_VER2 98, the previous friendly-access period and GUID come from
                    ' the current tariff's FriendlyAccess, overriding slots 232 and 233.
                    If CFG_VER2 < 98 Then
                        If Not IsNothing(U.Billing.Tarif.FriendlyAccess) Then
                            U.Billing.FriendlyAccessPrevPeriod = U.Billing.Tarif.FriendlyAccess.FriendlyPeriod
                            U.Billing.LastFriendlyAccess = U.Billing.Tarif.FriendlyAccess.GUID
                        End If
                    End If
                    ' Below CFG_VER2 95, AfterBlockMonthPaymentNeeded is derived for a tariff that
                    ' needs it when StatusON is False. The day cost from GetDayCost is negated
                    ' and, for Everyday or DevideByDaysAtMonth tariffs, multiplied by the days in
                    ' the current month. If Money plus MyCredit plus that cost, rounded to 2
                    ' places, is 0 or below, the flag is set. Example: cost 10 in a 30-day month
                    ' with Money 200 gives -100, so the flag is set.
                    If CFG_VER2 < 95 Then
                        If U.Billing.Tarif.AfterBlockMonthPaymentNeeded Then
                            If Not U.Billing.StatusON Then
                                Dim addCost = -GetDayCost(U, False)
                                If U.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or U.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                    addCost *= Date.DaysInMonth(Now.Year, Now.Month)
                                End If
                                Dim NeedPayAdd = Math.Round(CDec(U.Billing.Money) + CDec(U.Billing.MyCredit) + CDec(addCost), 2, MidpointRounding.AwayFromZero)
                                If NeedPayAdd <= 0 Then U.Billing.AfterBlockMonthPaymentNeeded = True
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    Dim Services = Split(BillingSpl(40), "/\")
                    For Each CurServ In Services
                        If CurServ.Length > 1 Then
                            Dim CurServSpl = Split(CurServ, "/*")
                            If CurServSpl.Length < 6 Then
                                ReDim Preserve CurServSpl(5)
                                CurServSpl(5) = DateToBinary(Now)
                            End If
                            Dim servGUID = CLng(CurServSpl(0))
                            ' A service whose GUID is already in CurServices jumps to ProcessNext,
                            ' so a duplicate record loads only once.
                            For Each activatedServ In U.Billing.CurServices
                                If activatedServ.DstGUID = servGUID Then GoTo ProcessNext
                            Next
                            Try
                                ' Below Ver 144, the activation date is text; from 144 it is
                                ' binary.
                                Dim ActivatedDate = If(Ver < 144, CDate(CurServSpl(1)), DateFromBinary(CurServSpl(1)))
                                Dim EstimatedRemoveDate = Date.MaxValue
                                ' When field 2 equals False.ToString, the next fee date from
                                ' BG_Fee.GetNextServiceFeeDateFromDate becomes
                                ' EstimatedRemoveDate. Otherwise, or if the service no longer
                                ' exists, it stays Date.MaxValue.
                                If CurServSpl(2) = False.ToString Then
                                    Dim dstServ = FindServiceIndexFromGUID(CLng(CurServSpl(0)))
                                    If Not IsNothing(dstServ) Then EstimatedRemoveDate = BG_Fee.GetNextServiceFeeDateFromDate(U, dstServ, ActivatedDate, U.Billing.DaysInLastMonthWithNegativeBallance2, U.Billing.DaysInLastMonthWithPositiveBallance2, False)
                                End If
                                Dim NewServInfo As CurServiceInfo = New CurServiceInfo(U, CLng(CurServSpl(0)), ActivatedDate, CurServSpl(2), CLng(CurServSpl(3)), DateFromBinary(CurServSpl(5)), "", EstimatedRemoveDate)
                                ' Personal-fee fields 6 to 10 are read only when the record has
                                ' more than 10 fields, and fields 11 to 14 are each optional on
                                ' top of that. The fee is rounded to 2 places away from zero.
                                If CurServSpl.Length > 10 Then
                                    NewServInfo.PersonalFee = Math.Round(CSng(CurServSpl(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                                    NewServInfo.PersonalFeeAlgoritm = CType(CInt(CurServSpl(7)), CurServiceInfo.PersonalFeeAlgoritmType)
                                    NewServInfo.PersonalFeePlaneDisable = CBool(CurServSpl(8))
                                    NewServInfo.PersonalFeeDisableTime = DateFromBinary(CLng(CurServSpl(9)))
                                    NewServInfo._BlockedWithNoMoney = CBool(CurServSpl(10))
                                    If CurServSpl.Length > 11 Then
                                        If IsNumeric(CurServSpl(11)) Then NewServInfo.MinusOnPrevPay = CBool(CurServSpl(11))
                                    End If
                                    If CurServSpl.Length > 12 Then NewServInfo.Tag = CurServSpl(12)
                                    If CurServSpl.Length > 13 Then
                                        If IsNumeric(CurServSpl(13)) Then NewServInfo.PersonalFeeDisableAtTariffChanged = CBool(CurServSpl(13))
                                    End If
                                    If CurServSpl.Length > 14 Then
                                        CurServSpl(14) = CurServSpl(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                        If IsNumeric(CurServSpl(14)) Then NewServInfo.StockMultiplier = CSng(CurServSpl(14))
                                    End If
                                End If
                                ' Below CFG_VER2 35, a service with a non-zero personal-fee
                                ' algorithm also gets an entry in ServicesWithPersonalFee, built
                                ' from the values just parsed.
                                If CFG_VER2 < 35 Then
                                    If CInt(NewServInfo.PersonalFeeAlgoritm) <> 0 Then
                                        Dim PersonalFeeService = New User.BillingInfo.ServicesPersonalFee(NewServInfo.DstGUID, NewServInfo.PersonalFee, NewServInfo.PersonalFeeAlgoritm, NewServInfo.PersonalFeePlaneDisable, NewServInfo.PersonalFeeDisableTime)
                                        If Not IsNothing(PersonalFeeService) Then U.Billing.ServicesWithPersonalFee.Add(PersonalFeeService)
                                    End If
                                End If
                                U.Billing.CurServices.Add(NewServInfo)
                                ' Before MyParams.Initialized is set, each loaded service whose
                                ' DstService resolves is passed to BG_Fee.CheckServiceFeeExist.
                                ' Below CFG_VER2 23, its LastFeeDate is first set to the previous
                                ' fee date before Now.
                                If Not MyParams.Initialized Then
                                    Dim findR = NewServInfo.DstService
                                    If Not IsNothing(findR) Then
                                        If CFG_VER2 < 23 Then NewServInfo.LastFeeDate = BG_Fee.GetPrevServiceFeeDateFromDate(U, findR, Now, False)
                                        BG_Fee.CheckServiceFeeExist(U, findR, U.Billing.DaysInLastMonthWithNegativeBallance2, U.Billing.DaysInLastMonthWithPositiveBallance2, False, False)
                                    End If
                                End If
                            Catch exx As Exception
                                ErrorToLog(exx)
                            End Try
ProcessNext:

                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                Dim MonthTrafLimitsSPL() As String
                ' Monthly limits are "||"-separated and padded to 34 slots. Slots 10, 11, 13 and
                ' 14 become "0" when non-numeric, so the CBool and CLng conversions on them below
                ' do not throw on missing values.
                MonthTrafLimitsSPL = Split(MonthTrafLimits, "||")
                Dim lST = MonthTrafLimitsSPL.Length
                ReDim Preserve MonthTrafLimitsSPL(33)
                For sI = lST To 33
                    MonthTrafLimitsSPL(sI) = ""
                Next
                If Not IsNumeric(MonthTrafLimitsSPL(10)) Then MonthTrafLimitsSPL(10) = 0
                If Not IsNumeric(MonthTrafLimitsSPL(11)) Then MonthTrafLimitsSPL(11) = 0
                If Not IsNumeric(MonthTrafLimitsSPL(13)) Then MonthTrafLimitsSPL(13) = 0
                If Not IsNumeric(MonthTrafLimitsSPL(14)) Then MonthTrafLimitsSPL(14) = 0
                Try
                    ' MonthLimits takes slot 0 first and the owner second, then slots 5, 6, 4, 2,
                    ' 3, 1, 11, 13 and 14. Slots 0, 4 and 1 are decimal text normalized before
                    ' conversion. A failure is logged, and a default object replaces it next.
                    U.MonthTrafLimits = New User.MonthLimits(CDec(MonthTrafLimitsSPL(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)), U, CLng(MonthTrafLimitsSPL(5)), CLng(MonthTrafLimitsSPL(6)), CSng(MonthTrafLimitsSPL(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(MonthTrafLimitsSPL(2)), CLng(MonthTrafLimitsSPL(3)), CSng(MonthTrafLimitsSPL(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MonthTrafLimitsSPL(11)), CLng(MonthTrafLimitsSPL(13)), CLng(MonthTrafLimitsSPL(14)))
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try
                ' If construction failed, a default MonthLimits is created, so CurMonthStart and
                ' ResetTrafficOn1stDayInMonth below always have an object to write to.
                If IsNothing(U.MonthTrafLimits) Then U.MonthTrafLimits = New User.MonthLimits(0, U, 0, 0, 0, 0, 0, 60 / 7.5, False, 0, 0)

                Try
                    If Ver < 68 Then
                        U.MonthTrafLimits.CurMonthStart = CDate(MonthTrafLimitsSPL(8))
                    Else
                        U.MonthTrafLimits.CurMonthStart = If(Ver < 90, Date.FromBinary(MonthTrafLimitsSPL(8)), DateFromBinary(MonthTrafLimitsSPL(8)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Below Ver 87, the first binding's monthly totals come from slots 7 and 9
                    ' here, since billing slots 86 and 87 were not used then.
                    If Ver < 87 Then
                        U.Autorize.IP_MAC(0).CurMonthTraffic = CDbl(MonthTrafLimitsSPL(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        U.Autorize.IP_MAC(0).CurMonthTrafficOut = CDbl(MonthTrafLimitsSPL(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                ' Slot 10 was forced numeric above, so CBool gives False for 0 and True for any
                ' other number.
                U.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(MonthTrafLimitsSPL(10))

                Dim DayTrafLimitsSPL() As String
                ' Daily limits use the same 34-slot layout. Slots 12 to 15 are forced to "0" when
                ' non-numeric.
                DayTrafLimitsSPL = Split(DayTrafLimits, "||")
                lST = DayTrafLimitsSPL.Length
                ReDim Preserve DayTrafLimitsSPL(33)
                For sI = lST To 33
                    DayTrafLimitsSPL(sI) = ""
                Next
                If Not IsNumeric(DayTrafLimitsSPL(12)) Then DayTrafLimitsSPL(12) = 0
                If Not IsNumeric(DayTrafLimitsSPL(13)) Then DayTrafLimitsSPL(13) = 0
                If Not IsNumeric(DayTrafLimitsSPL(14)) Then DayTrafLimitsSPL(14) = 0
                If Not IsNumeric(DayTrafLimitsSPL(15)) Then DayTrafLimitsSPL(15) = 0
                Try
                    ' DayLimits takes the same argument positions as MonthLimits, except that its
                    ' Boolean comes from slot 12 instead of slot 11. A default object replaces it
                    ' on failure.
                    U.DayTrafLimits = New User.DayLimits(CDec(DayTrafLimitsSPL(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)), U, CLng(DayTrafLimitsSPL(5)), CLng(DayTrafLimitsSPL(6)), CSng(DayTrafLimitsSPL(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(DayTrafLimitsSPL(2)), CLng(DayTrafLimitsSPL(3)), CSng(DayTrafLimitsSPL(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(DayTrafLimitsSPL(12)), CLng(DayTrafLimitsSPL(13)), CLng(DayTrafLimitsSPL(14)))
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try
                If IsNothing(U.DayTrafLimits) Then U.DayTrafLimits = New User.DayLimits(0, U, 0, 0, 0, 0, 0, 60 / 7.5, False, 0, 0)
                Try
                    If Ver < 68 Then
                        U.DayTrafLimits.CurDayStart = CDate(DayTrafLimitsSPL(8))
                    Else
                        U.DayTrafLimits.CurDayStart = If(Ver < 90, Date.FromBinary(DayTrafLimitsSPL(8)), DateFromBinary(DayTrafLimitsSPL(8)))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If Ver < 87 Then
                        U.Autorize.IP_MAC(0).CurDayTraffic = CDbl(DayTrafLimitsSPL(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        U.Autorize.IP_MAC(0).CurDayTrafficOut = CDbl(DayTrafLimitsSPL(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Current day money and fee money are optional and applied only when numeric.
                    ' The IsNumeric check runs on the raw text, before the separator is
                    ' normalized.
                    If IsNumeric(DayTrafLimitsSPL(10)) Then U.DayTrafLimits.CurDayMoney = CDec(DayTrafLimitsSPL(10).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    If IsNumeric(DayTrafLimitsSPL(11)) Then U.DayTrafLimits.CurDayFeeMoney = CDec(DayTrafLimitsSPL(11).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Dim PersonalInfoSPL() As String
                ' Personal info is padded to 78 slots. Most values pass through Crp.Decrypt, while
                ' slots 1 and 5 and the trailing numeric slots are used as stored.
                PersonalInfoSPL = Split(PersonalInfo, "||")
                lST = PersonalInfoSPL.Length
                ReDim Preserve PersonalInfoSPL(77)
                For sI = lST To 77
                    PersonalInfoSPL(sI) = ""
                Next

                ' The birth date defaults to 1 January 1900. Below CFG_VER2 8 the decrypted value
                ' is text accepted through IsDate. Later it is binary, and a failed conversion is
                ' ignored silently, keeping the default.
                Dim BirthDate As Date = New Date(1900, 1, 1)
                Dim r_BirthDate As String = Crp.Decrypt(PersonalInfoSPL(10), False)
                If CFG_VER2 < 8 Then
                    If IsDate(r_BirthDate) Then BirthDate = r_BirthDate
                Else
                    Try
                        If r_BirthDate.Length > 0 Then BirthDate = DateFromBinary(r_BirthDate)
                    Catch
                    End Try
                End If

                Dim L_Family As String = ""
                Dim L_Name As String = ""
                Dim L_OtchestvoName As String = ""
                ' Below CFG_VER2 10, the full name was one value in slot 2, split by ParseFIO; its
                ' result is read as index 1 for the family name, 0 for the name and 2 for the
                ' third part. Later records keep the three parts in slots 29 to 31.
                If CFG_VER2 < 10 Then
                    Dim FioArr() As String = ParseFIO(Crp.Decrypt(PersonalInfoSPL(2), False))
                    L_Family = FioArr(1)
                    L_Name = FioArr(0)
                    L_OtchestvoName = FioArr(2)
                Else
                    L_Family = Crp.Decrypt(PersonalInfoSPL(29), False)
                    L_Name = Crp.Decrypt(PersonalInfoSPL(30), False)
                    L_OtchestvoName = Crp.Decrypt(PersonalInfoSPL(31), False)
                End If

                Dim L_Info2Company As String = ""
                Dim L_Info2DocInfo As Date = New Date(1900, 1, 1)
                Dim L_Info2PreferCallTime As String = ""
                Dim L_Info2NickName As String = ""
                Dim L_Info2Auth As String = ""


                ' Below CFG_VER2 11, only the company came from slot 6. From 11, the company and
                ' four further values are in slots 33 to 37, and the document date is applied only
                ' when its decrypted value is numeric.
                If CFG_VER2 < 11 Then
                    L_Info2Company = Crp.Decrypt(PersonalInfoSPL(6), False)
                Else
                    L_Info2Company = Crp.Decrypt(PersonalInfoSPL(33), False)
                    Dim r_L_Info2DocInfo As String = Crp.Decrypt(PersonalInfoSPL(34), False)
                    If IsNumeric(r_L_Info2DocInfo) Then L_Info2DocInfo = DateFromBinary(r_L_Info2DocInfo)

                    L_Info2PreferCallTime = Crp.Decrypt(PersonalInfoSPL(35), False)
                    L_Info2NickName = Crp.Decrypt(PersonalInfoSPL(36), False)
                    L_Info2Auth = Crp.Decrypt(PersonalInfoSPL(37), False)
                End If


                ' Slot 59 is normalized and defaults to 20 when non-numeric, and slot 60 defaults
                ' to 1. Both are passed on as text.
                PersonalInfoSPL(59) = PersonalInfoSPL(59).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If Not IsNumeric(PersonalInfoSPL(59)) Then PersonalInfoSPL(59) = 20
                If Not IsNumeric(PersonalInfoSPL(60)) Then PersonalInfoSPL(60) = 1
                ' PersonalInfo2 is built outside any inner Try, so a failure here reaches the
                ' outer Catch and the user is returned as Nothing. Its final argument is True only
                ' while MyParams.Initialized is False.
                U.PersonalInfo = New User.PersonalInfo2("",
                                                       Crp.Decrypt(PersonalInfoSPL(0), False),
                                                       Crp.Decrypt(PersonalInfoSPL(9), False),
                                                       PersonalInfoSPL(1),
                                                       Crp.Decrypt(PersonalInfoSPL(3), False),
                                                       Crp.Decrypt(PersonalInfoSPL(4), False),
                                                       PersonalInfoSPL(5),
                                                       "",
                                                       Crp.Decrypt(PersonalInfoSPL(8), False),
                                                       Crp.Decrypt(PersonalInfoSPL(7), False),
                                                       BirthDate,
                                                       Crp.Decrypt(PersonalInfoSPL(11), False),
                                                       Crp.Decrypt(PersonalInfoSPL(12), False),
                                                       Crp.Decrypt(PersonalInfoSPL(13), False),
                                                       Crp.Decrypt(PersonalInfoSPL(14), False),
                                                       Crp.Decrypt(PersonalInfoSPL(15), False),
                                                       Crp.Decrypt(PersonalInfoSPL(16), False),
                                                       Crp.Decrypt(PersonalInfoSPL(17), False),
                                                       Crp.Decrypt(PersonalInfoSPL(18), False),
                                                       Crp.Decrypt(PersonalInfoSPL(19), False),
                                                       Crp.Decrypt(PersonalInfoSPL(20), False),
                                                        U, 'Объект
                                                       Crp.Decrypt(PersonalInfoSPL(21), False),
                                                       Crp.Decrypt(PersonalInfoSPL(22), False),
                                                       Crp.Decrypt(PersonalInfoSPL(23), False),
                                                       Crp.Decrypt(PersonalInfoSPL(24), False),
                                                       Crp.Decrypt(PersonalInfoSPL(25), False),
                                                       Crp.Decrypt(PersonalInfoSPL(26), False),
                                                       L_Family, 'Фамилия
                                                       L_Name, 'Имя
                                                       L_OtchestvoName, 'Отчество
                                                       L_Info2Company,
                                                       L_Info2DocInfo,
                                                       L_Info2PreferCallTime,
                                                       L_Info2NickName,
                                                       L_Info2Auth,
                                                       Crp.Decrypt(PersonalInfoSPL(38), False),
                                                       Crp.Decrypt(PersonalInfoSPL(39), False),
                                                       Crp.Decrypt(PersonalInfoSPL(40), False),
                                                       Crp.Decrypt(PersonalInfoSPL(41), False),
                                                       Crp.Decrypt(PersonalInfoSPL(51), False),
                                                       PersonalInfoSPL(59),
                                                       PersonalInfoSPL(60),
                                                       Not MyParams.Initialized)
                Try
                    If IsNumeric(PersonalInfoSPL(27)) Then U.PersonalInfo.PassportScanID = CInt(PersonalInfoSPL(27))
                    If IsNumeric(PersonalInfoSPL(27)) Then U.PersonalInfo.Address2ScanID = CInt(PersonalInfoSPL(28))
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try

                ' FIO_UP holds an upper-case copy of FIO2, set after construction.
                U.PersonalInfo.FIO_UP = U.PersonalInfo.FIO2.ToUpper

                ' Address components 0 to 6 come from slots 42 to 48, and ZIP_CODE comes from slot
                ' 61, each only when numeric.
                If IsNumeric(PersonalInfoSPL(42)) Then U.PersonalInfo.AddressComponents(0) = CLng(PersonalInfoSPL(42))
                If IsNumeric(PersonalInfoSPL(43)) Then U.PersonalInfo.AddressComponents(1) = CLng(PersonalInfoSPL(43))
                If IsNumeric(PersonalInfoSPL(44)) Then U.PersonalInfo.AddressComponents(2) = CLng(PersonalInfoSPL(44))
                If IsNumeric(PersonalInfoSPL(45)) Then U.PersonalInfo.AddressComponents(3) = CLng(PersonalInfoSPL(45))
                If IsNumeric(PersonalInfoSPL(46)) Then U.PersonalInfo.AddressComponents(4) = CLng(PersonalInfoSPL(46))
                If IsNumeric(PersonalInfoSPL(47)) Then U.PersonalInfo.AddressComponents(5) = CLng(PersonalInfoSPL(47))
                If IsNumeric(PersonalInfoSPL(48)) Then U.PersonalInfo.AddressComponents(6) = CLng(PersonalInfoSPL(48))
                If IsNumeric(PersonalInfoSPL(61)) Then U.PersonalInfo.ZIP_CODE = CLng(PersonalInfoSPL(61))
                ' Additional fields in slot 49 are "/\"-separated. Inside each entry, "#SPR#"
                ' stands for a literal "/\" and is restored after the outer split. "~~" then
                ' separates the field key from its encrypted value, and entries without both parts
                ' are skipped.
                U.PersonalInfo.Fields.Clear()
                Dim AddFieldsCheckDupl = New List(Of Long)
                For Each AFie_str In Split(PersonalInfoSPL(49), "/\")
                    Try
                        Dim AFie_val = Split(AFie_str.Replace("#SPR#", "/\"), "~~")
                        If AFie_val.Length > 1 Then

                            Try
                                ' The field type comes from FindFieldTypeFromXML. When that gives
                                ' Unknown, FindFields is tried, and a match is also added to the
                                ' shared MyParams.FieldsAndTypes list. Fields whose type stays
                                ' Unknown are dropped.
                                Dim rtype = FindFieldTypeFromXML(AFie_val(0))
                                If rtype = Core_Base.FieldTypeInfo.Unknown Then
                                    Dim rf = FindFields(AFie_val(0))
                                    If Not IsNothing(rf) Then
                                        rtype = rf.FieldType
                                        Dim ins = New Settings.FieldsAndTypesInfo(rtype, rf.GUID)
                                        If Not IsNothing(ins) Then MyParams.FieldsAndTypes.Add(ins)
                                    End If
                                End If
                                If rtype <> Core_Base.FieldTypeInfo.Unknown Then
                                    ' Below CFG_VER2 86, numeric keys are de-duplicated. A key
                                    ' already seen jumps to ProcessNextAField, so only the first
                                    ' value for each key is kept.
                                    If CFG_VER2 < 86 Then
                                        If IsNumeric(AFie_val(0)) Then
                                            If AddFieldsCheckDupl.IndexOf(CLng(AFie_val(0))) > -1 Then
                                                GoTo ProcessNextAField
                                            Else
                                                AddFieldsCheckDupl.Add(CLng(AFie_val(0)))
                                            End If
                                        End If
                                    End If

                                    Dim addObjVal As Object = ""
                                    Dim AddSpeedField As Settings.SpeedFieldInfo = Nothing
                                    Dim AddTrafField As Settings.TrafficFieldInfo = Nothing
                                    ' The decrypted value is converted by type. Text-like types
                                    ' stay strings, numbers become Decimal after separator
                                    ' normalization, dates are binary and flags become Integer.
                                    ' Master becomes a {Long, String} pair split on "||". File,
                                    ' Stock, Traffic and Speed are split on "||" into typed
                                    ' arrays.
                                    Select Case rtype
                                        Case Core_Base.FieldTypeInfo.TextValue, Core_Base.FieldTypeInfo.ListValue, Core_Base.FieldTypeInfo.GPS_Coords, Core_Base.FieldTypeInfo.IP_Address, Core_Base.FieldTypeInfo.MAC_Address
                                            addObjVal = Crp.Decrypt(AFie_val(1), False)
                                        Case Core_Base.FieldTypeInfo.NumValue
                                            addObjVal = CDec(Crp.Decrypt(AFie_val(1), False).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                        Case Core_Base.FieldTypeInfo.DateValue
                                            addObjVal = DateFromBinary(Crp.Decrypt(AFie_val(1), False))
                                        Case Core_Base.FieldTypeInfo.FlagValue
                                            addObjVal = CInt(Crp.Decrypt(AFie_val(1), False))
                                        Case Core_Base.FieldTypeInfo.Master
                                            addObjVal = Crp.Decrypt(AFie_val(1), False)
                                            Dim addObjValSPL() As String = Split(CStr(addObjVal), "||")
                                            addObjVal = {CLng(addObjValSPL(0)), addObjValSPL(1)}
                                        Case Core_Base.FieldTypeInfo.File, Core_Base.FieldTypeInfo.Stock, Core_Base.FieldTypeInfo.Traffic, Core_Base.FieldTypeInfo.Speed
                                            Dim objspl = Split(Crp.Decrypt(AFie_val(1), False), "||")
                                            Select Case rtype
                                                ' A Stock value has three parts (name, number,
                                                ' multiplier) or two, in which case the multiplier
                                                ' is 1. Example: "a||5" gives {"a", 5, 1}.
                                                Case Core_Base.FieldTypeInfo.Stock
                                                    If objspl.Length = 3 Then
                                                        objspl(2) = objspl(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                        If IsNumeric(objspl(1)) And IsNumeric(objspl(2)) Then
                                                            addObjVal = {objspl(0), CLng(objspl(1)), CDec(objspl(2))}
                                                        End If
                                                    ElseIf objspl.Length = 2 Then
                                                        If IsNumeric(objspl(1)) Then
                                                            addObjVal = {objspl(0), CLng(objspl(1)), CDec(1)}
                                                        End If
                                                    End If
                                                Case Core_Base.FieldTypeInfo.File
                                                    If objspl.Length = 2 Then
                                                        If IsNumeric(objspl(1)) Then
                                                            addObjVal = {objspl(0), CLng(objspl(1))}
                                                        End If
                                                    End If
                                                ' Traffic and Speed keep a one-element {""} array as
                                                ' the field value. Their data is carried in the
                                                ' separate AddTrafField or AddSpeedField object
                                                ' attached to the field.
                                                Case Core_Base.FieldTypeInfo.Traffic
                                                    If objspl.Length = 6 Then
                                                        If IsNumeric(objspl(1)) Then
                                                            addObjVal = {""}
                                                            AddTrafField = New Settings.TrafficFieldInfo(objspl(0), objspl(1), objspl(2), objspl(3), objspl(4), objspl(5))
                                                        End If
                                                    End If
                                                Case Core_Base.FieldTypeInfo.Speed
                                                    If objspl.Length = 5 Then
                                                        If IsNumeric(objspl(1)) Then
                                                            addObjVal = {""}
                                                            AddSpeedField = New Settings.SpeedFieldInfo(DateFromBinary(objspl(0)), DateFromBinary(objspl(1)), objspl(2), objspl(3), objspl(4), objspl(5))
                                                        End If
                                                    End If
                                            End Select
                                    End Select
                                    ' When a Stock, File, Traffic or Speed value does not have its
                                    ' expected shape, addObjVal stays "", and the field is still
                                    ' added with that empty value.
                                    Dim newfield As New User.PersonalInfo2.FieldsAndValues(AFie_val(0), addObjVal, rtype)
                                    newfield.SpeedField = AddSpeedField
                                    newfield.TrafField = AddTrafField
                                    U.PersonalInfo.Fields.Add(newfield)
                                End If
ProcessNextAField:
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try
                Next


                ' The short address and AddressComponentsStr 0 to 6 are decrypted from slots 50
                ' and 52 to 58.
                U.PersonalInfo.ShortAddress = Crp.Decrypt(PersonalInfoSPL(50), False)
                For II As Integer = 52 To 58
                    U.PersonalInfo.AddressComponentsStr(II - 52) = Crp.Decrypt((PersonalInfoSPL(II)), False)
                Next
                If PersonalInfoSPL.Length > 32 Then AddFilesToObj(U.PersonalInfo.UserFiles, PersonalInfoSPL(32))

                Try
                    ' The time-billing string is split on "/\". TimeBill then receives that data
                    ' together with TimeBilling's 24-hour Rx, Tx, priority, comment, usage and
                    ' access members. A failure is logged without affecting the rest of the user.
                    U.Billing.TimeBilling.TimeBillingData = Split(TimeBillingData, "/\")
                    TimeBill(U.Billing.TimeBilling.TimeBillingData, U.Billing.TimeBilling.TopRx24h, U.Billing.TimeBilling.TopTx24h,
                             U.Billing.TimeBilling.Priority24h, U.Billing.TimeBilling.Comment24h, U.Billing.TimeBilling.Useds, U.Billing.TimeBilling.Access, False)
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try
                ' NoEvents and NoAddUsrToTarifArray are lowered only after every part has been
                ' filled in, so the startup fee handling below runs with both cleared.
                U.NoEvents = False
                U.Billing.NoAddUsrToTarifArray = False

                ' Startup-only corrections run while MyParams.Initialized is False. A FeeDate more
                ' than one day ahead is pulled back to Today, old configurations rebuild FeeTime
                ' or the no-money block, and InitFee runs for users that are not removed.
                If Not MyParams.Initialized Then
                    If (U.Billing.FeeDate - Now).TotalDays > 1 Then
                        U.Billing.FeeDate = Today
                        U.Billing.FeeTime = Today
                    End If
                    ' Below CFG_VER2 23, FeeTime becomes midnight of FeeDate plus FeeDivSecs
                    ' seconds. With FeeDivSecs at 3600, that is 01:00 on FeeDate.
                    If CFG_VER2 < 23 Then U.Billing.FeeTime = U.Billing.FeeDate.Date.AddSeconds(U.Billing.FeeDivSecs)

                    If CFG_VER2 < 22 Then
                        ' Below CFG_VER2 22, a user whose tariff blocks on missing money and whose
                        ' Money is below the tariff's DayCost is marked BlockedWithNoMoney.
                        If U.Billing.Tarif.BlockIfNoMoneyToPay And U.Billing.Money < U.Billing.Tarif.DayCost Then U.Billing.BlockedWithNoMoney = True
                    End If

                    If Not U.Billing.IsRemoved Then

                        InitFee(U, CFG_VER2)

                    End If
                End If
                ' Below CFG_VER2 31, entries equal to FeeDate are removed from both day lists. The
                ' loops run backwards so the indexes stay valid while items are removed.
                If CFG_VER2 < 31 Then
                    For io As Integer = U.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                        If U.Billing.DaysInLastMonthWithNegativeBallance2(io) = U.Billing.FeeDate Then U.Billing.DaysInLastMonthWithNegativeBallance2.RemoveAt(io)
                    Next
                    For io As Integer = U.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                        If U.Billing.DaysInLastMonthWithPositiveBallance2(io) = U.Billing.FeeDate Then U.Billing.DaysInLastMonthWithPositiveBallance2.RemoveAt(io)
                    Next
                End If
                ' Below CFG_VER2 45, a user whose Money is at or below minus MyCredit loses
                ' FeeDate from the positive-balance list, but only when the following day is not
                ' also listed. List.Remove drops just the first occurrence.
                If CFG_VER2 < 45 Then
                    If U.Billing.Money <= -U.Billing.MyCredit Then
                        If U.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(U.Billing.FeeDate) > -1 And U.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(U.Billing.FeeDate.AddDays(1)) < 0 Then
                            U.Billing.DaysInLastMonthWithPositiveBallance2.Remove(U.Billing.FeeDate)
                        End If
                    End If
                End If
                ' Below CFG_VER2 55, LastPortPayDate starts at FeeDate.
                If CFG_VER2 < 55 Then U.Billing.LastPortPayDate = U.Billing.FeeDate
                ' Any part still Nothing gets a default object, so the six-part check below can
                ' pass.
                If IsNothing(U.Autorize) Then
                    Dim EmptyIPList = New List(Of Settings.IP_MAC_Info)
                    U.Autorize = New User.AutorizeSettings("", "", "", EmptyIPList, "", "", "", False, "any", -1, U)
                End If
                If IsNothing(U.Billing) Then U.Billing = New User.BillingInfo(Nothing, Nothing, Nothing, 0, 0, False, 0, 0, 8, False, 0, 0, Nothing, Nothing, U)
                If IsNothing(U.MonthTrafLimits) Then U.MonthTrafLimits = New User.MonthLimits(0, U, 0, 0, 0, 0, 0, 60 / 7.5, False, 0, 0)
                If IsNothing(U.DayTrafLimits) Then U.DayTrafLimits = New User.DayLimits(0, U, 0, 0, 0, 0, 0, 60 / 7.5, False, 0, 0)
                If IsNothing(U.PersonalInfo) Then U.PersonalInfo = New User.PersonalInfo2("", "", "", "", "", "", "", "", "", "7", New Date(1900, 1, 1), "", "", "", "", "", "", "", "", "", "", U, "", "", "", "", "", "", "", "", "", "", #1/1/1900#, "", "", "", "", "", "", "", "", 20, True, True)
                ' An empty MyGUID is replaced with a new random GUID string, so every returned
                ' User has a non-empty MyGUID.
                If U.ActiveState.MyGUID.Length = 0 Then U.ActiveState.MyGUID = System.Guid.NewGuid.ToString
                U.FullCreated = True
                ' The User is returned only when all six parts are set. Otherwise execution falls
                ' through to the final Return Nothing.
                If Not IsNothing(U.ActiveState) And Not IsNothing(U.Autorize) And Not IsNothing(U.Billing) And Not IsNothing(U.DayTrafLimits) And Not IsNothing(U.MonthTrafLimits) And Not IsNothing(U.PersonalInfo) Then
                    Return U
                End If

            Catch ex As Exception
                ' Failures that no inner handler catches end here, for example an invalid required
                ' billing slot or a PersonalInfo2 construction error. They are logged, and the
                ' method returns Nothing.
                ErrorToLog(ex)
            End Try

            Return Nothing
        End Function


    End Class
End Namespace
