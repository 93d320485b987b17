' Rebuilds one User object from the six delimited text sections a save holds for it:
' authorization, billing, monthly limits, daily limits, personal info and time-billing data. Each
' section is split on "||" into positional fields and padded with empty strings to a fixed size,
' so a section with fewer fields reads blanks instead of failing on an index. Most fields are
' parsed in their own Try block, so a malformed value is logged through ErrorToLog and left at its
' default while loading goes on. Thresholds on the shared Ver value and on the CFG_VER2 argument
' decide which fields exist and how dates are decoded, and lookups by GUID tie the user to
' tariffs, groups, services and reservations that must already be loaded. While
' MyParams.Initialized is False the method also restores connection state and runs fee
' initialisation, and it returns Nothing when the authorization block, an unguarded conversion or
' the final completeness check fails.
Namespace ZentaLia
Partial Friend Class SaveLoadCore

    ''' <summary>
    ''' Takes the six text sections of one saved user plus version markers and returns the rebuilt
    ''' User, or Nothing on failure. CFG_Ver is read as a number only when old per-connection
    ''' traffic is matched. CFG_VER2 selects among the many per-field format variants below and
    ''' defaults to 98. NoAddUsrToTarifArray is copied onto the billing block for the duration of
    ''' loading and cleared again before the fee steps at the end.
    ''' </summary>
    Public Function CreateUserFromString(ByVal Autorize As String, ByVal Billing As String,
                                         ByVal MonthTrafLimits As String,
                                         ByVal DayTrafLimits As String, ByVal PersonalInfo As String, ByVal TimeBillingData As String,
                                         ByVal CFG_Ver As String, Optional ByVal NoAddUsrToTarifArray As Boolean = False, Optional ByVal CFG_VER2 As Integer = 98) As User
        Try
            ' The shared NoGenNewGUIDs flag is raised only around the User constructor and lowered
            ' on the next line, so the constructor runs with it set while every object built
            ' afterwards in this method, including addresses and services, is created with it
            ' cleared.
            NoGenNewGUIDs = True
            ' NoEvents is held True for every assignment below and is set back to False only near
            ' the end, after all sections have been filled in.
            Dim NewUsr As New User(True) With {.NoEvents = True}
            NoGenNewGUIDs = False
            Dim DelayIni As Boolean = True

            ' Later code writes into ActiveState without checking it first, so an object is
            ' created here whenever the constructor left it empty.
            If IsNothing(NewUsr.ActiveState) Then NewUsr.ActiveState = New User.UserActiveStatus(0, 0, NewUsr)

            ' Authorization fields are positional and separated by "||". The array is resized to
            ' exactly 51 slots, 0 to 50, and every slot past the parsed count is filled with "".
            ' For example 40 parsed fields leave slots 40 to 50 empty, while a section with more
            ' than 51 fields has the surplus dropped by the resize.
            Dim Param_Autorize() As String = Split(Autorize, "||")
            Dim Param_Autorize_Count As Integer = Param_Autorize.Length
            ReDim Preserve Param_Autorize(50)
            For i2 As Integer = Param_Autorize_Count To 50
                Param_Autorize(i2) = ""
            Next
            Dim IP_MAC_List As New List(Of Settings.IP_MAC_Info)
            ' Per-address data is kept as parallel semicolon lists in separate authorization
            ' fields: MAC in 6, IP in 4, CID in 23, creation date in 29, access index in 27, last
            ' activity in 30, group in 38, priority in 39 and caller ID in 40. Position k in each
            ' list describes the same address, and the length of the IP list decides how many
            ' addresses the loop below visits.
            Dim MAC As String() = Param_Autorize(6).Split(";")
            Dim IP As String() = Param_Autorize(4).Split(";")
            Dim CID As String() = Param_Autorize(23).Split(";")
            Dim MACCreationDate As String() = Param_Autorize(29).Split(";")
            Dim Acs() As String = Param_Autorize(27).Split(";")
            Dim MACLastActiveTime As String() = Param_Autorize(30).Split(";")
            Dim GroupsStr() As String = Param_Autorize(38).Split(";")
            Dim PriorityStr() As String = Param_Autorize(39).Split(";")
            Dim CallerIDstr() As String = Param_Autorize(40).Split(";")
            If MAC.Length > IP.Length Then
                ReDim Preserve IP(MAC.Length - 1)
            End If
            If MAC.Length > IP.Length Then
                ReDim Preserve MAC(IP.Length - 1)
            End If
            ' The CID list is forced to the IP count: surplus entries are cut off and missing ones
            ' appear as Nothing at the end. The reverse loop turns those trailing Nothing slots
            ' into "" and stops at the first real value, so only the padding is touched; for
            ' example two CIDs against four IPs end as c0, c1, "", "".
            If CID.Length <> IP.Length Then
                ReDim Preserve CID(IP.Length - 1)
                For i As Integer = CID.Length - 1 To 0 Step -1
                    If IsNothing(CID(i)) Then
                        CID(i) = ""
                    Else
                        Exit For
                    End If
                Next
            End If
            ' A shorter MAC list is padded to the IP count with "" in the same trailing-only way;
            ' its loop starts from the IP length, which equals the new MAC length after the
            ' resize.
            If MAC.Length < IP.Length Then
                ReDim Preserve MAC(IP.Length - 1)
                For i As Integer = IP.Length - 1 To 0 Step -1
                    If IsNothing(MAC(i)) Then
                        MAC(i) = ""
                    Else
                        Exit For
                    End If
                Next
            End If
            ' Missing creation dates become "0", which still passes the IsNumeric test in the
            ' address loop and so goes through the same binary date conversion as a stored value.
            If MACCreationDate.Length < IP.Length Then
                ReDim Preserve MACCreationDate(IP.Length - 1)
                For i As Integer = MACCreationDate.Length - 1 To 0 Step -1
                    If IsNothing(MACCreationDate(i)) Then
                        MACCreationDate(i) = "0"
                    Else
                        Exit For
                    End If
                Next
            End If
            ' A missing access index for slot i is filled with i + 1, so each padded address gets
            ' its one-based position; for example Acs "1" with three IPs becomes "1", "2", "3".
            ' Any duplicates this produces are handled after the authorization block is built.
            If Acs.Length < IP.Length Then
                ReDim Preserve Acs(IP.Length - 1)
                For i As Integer = Acs.Length - 1 To 0 Step -1
                    If IsNothing(Acs(i)) Then
                        Acs(i) = i + 1
                    Else
                        Exit For
                    End If
                Next
            End If
            ' Missing last-activity values, groups and priorities are padded with "0", and missing
            ' caller IDs with "", using the same trailing-only pass as the lists above.
            If MACLastActiveTime.Length < IP.Length Then
                ReDim Preserve MACLastActiveTime(IP.Length - 1)
                For i As Integer = MACLastActiveTime.Length - 1 To 0 Step -1
                    If IsNothing(MACLastActiveTime(i)) Then
                        MACLastActiveTime(i) = "0"
                    Else
                        Exit For
                    End If
                Next
            End If
            If GroupsStr.Length < IP.Length Then
                ReDim Preserve GroupsStr(IP.Length - 1)
                For i As Integer = GroupsStr.Length - 1 To 0 Step -1
                    If IsNothing(GroupsStr(i)) Then
                        GroupsStr(i) = "0"
                    Else
                        Exit For
                    End If
                Next
            End If
            If PriorityStr.Length < IP.Length Then
                ReDim Preserve PriorityStr(IP.Length - 1)
                For i As Integer = PriorityStr.Length - 1 To 0 Step -1
                    If IsNothing(PriorityStr(i)) Then
                        PriorityStr(i) = "0"
                    Else
                        Exit For
                    End If
                Next
            End If
            If CallerIDstr.Length < IP.Length Then
                ReDim Preserve CallerIDstr(IP.Length - 1)
                For i As Integer = CallerIDstr.Length - 1 To 0 Step -1
                    If IsNothing(CallerIDstr(i)) Then
                        CallerIDstr(i) = ""
                    Else
                        Exit For
                    End If
                Next
            End If

            ' Each address is converted in its own Try, so a malformed entry is logged and left
            ' out of IP_MAC_List while the other addresses still load; IP_MAC_List can therefore
            ' end up shorter than the parsed lists.
            For i As Integer = 0 To IP.Length - 1
                Try
                    If IP(i).Length > 0 Then
                        Dim Tmp As String = ""
                        ' GetIpList parses the stored address and hands back extra text through
                        ' Tmp. When both that text and the returned list are non-empty, the entry
                        ' is rewritten as the last address in the list, then "/", then Tmp, and
                        ' this rewritten form is what ConvertIPtoINT and the address object
                        ' receive.
                        Dim IpsLoc As List(Of String) = GetIpList(IP(i), Tmp, True)
                        If Tmp.Length > 0 Then
                            If IpsLoc.Count > 0 Then
                                IP(i) = IpsLoc(IpsLoc.Count - 1) & "/" & Tmp
                            End If
                        End If
                    End If
                    ' GroupsStr feeds the address constructor directly, so any group value that is
                    ' still non-numeric is replaced by 0 before use.
                    If IsNumeric(GroupsStr(i)) = False Then
                        GroupsStr(i) = 0
                    End If


                    ' Carriage returns and line feeds are stripped from both ends in three passes
                    ' because Trim only removes characters at the very edge: an address ending in
                    ' CR LF keeps its CR after the CR pass, loses the LF in the LF pass, and loses
                    ' the CR in the final pass.
                    IP(i) = IP(i).Trim(New Char() {vbCr}).Trim(New Char() {vbLf}).Trim(New Char() {vbCr})
                    ' The address object gets the cleaned address, its MAC, the numeric form from
                    ' ConvertIPtoINT, the CID, the group and the owning user, all taken from slot
                    ' i of the aligned lists.
                    Dim adrEl As New Settings.IP_MAC_Info(IP(i), MAC(i), ConvertIPtoINT(IP(i)), CID(i), GroupsStr(i), NewUsr)
                    ' An empty access index keeps whatever the constructor assigned; any other
                    ' value is stored as read.
                    If Acs(i).Length > 0 Then adrEl.Acc_index = Acs(i)
                    If IsNumeric(MACCreationDate(i)) Then
                        ' Dates are stored as binary numbers whose decoding depends on Ver: below
                        ' 90 they go through Date.FromBinary, from 90 on through the
                        ' DateFromBinary helper. The same choice repeats for nearly every stored
                        ' date in this method.
                        adrEl.CreationDate = If(Ver < 90, Date.FromBinary(MACCreationDate(i)), DateFromBinary(MACCreationDate(i)))
                    End If
                    If IsNumeric(MACLastActiveTime(i)) Then
                        adrEl.LastActiveTime = If(Ver < 90, Date.FromBinary(MACLastActiveTime(i)), DateFromBinary(MACLastActiveTime(i)))
                    End If


                    ' The priority list feeds IsWhiteIP only when numeric. The caller ID is
                    ' written straight to the _CallerID field, while saves below CFG_VER2 37 set
                    ' the first address through the CallerID property further down.
                    If IsNumeric(PriorityStr(i)) Then
                        adrEl.IsWhiteIP = PriorityStr(i)
                    End If
                    adrEl._CallerID = CallerIDstr(i)

                    IP_MAC_List.Add(adrEl)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
            Try

                ' From Ver 68 authorization fields 1 and 2 hold binary dates. Values longer than
                ' seven characters are decoded and written back into the string array as date
                ' text, which the AutorizeSettings constructor then receives; shorter values pass
                ' on unchanged.
                If Ver >= 68 Then
                    If Param_Autorize(1).Length > 7 Then Param_Autorize(1) = If(Ver < 90, Date.FromBinary(Param_Autorize(1)), DateFromBinary(Param_Autorize(1)))
                    If Param_Autorize(2).Length > 7 Then Param_Autorize(2) = If(Ver < 90, Date.FromBinary(Param_Autorize(2)), DateFromBinary(Param_Autorize(2)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                ' This is the one inner Try that returns Nothing instead of logging and
                ' continuing, since almost every later step reads NewUsr.Autorize or its IP_MAC
                ' list. Fields 0, 5 and 8 go in as text, field 3 must convert to Boolean and field
                ' 19 to Long; MAC(0) exists because Split returns at least one element.
                NewUsr.Autorize = New User.AutorizeSettings(Param_Autorize(0), Param_Autorize(5), "", IP_MAC_List, MAC(0),
                                                            Param_Autorize(1).ToString, Param_Autorize(2).ToString,
                                                            CBool(Param_Autorize(3)), Param_Autorize(8), CLng(Param_Autorize(19)), NewUsr)
            Catch ex As Exception
                ErrorToLog(ex)
                Return Nothing
            End Try
            Try

                ' Access indexes are kept distinct across a user's addresses. Every ordered pair
                ' is compared, and when two match, the address at the inner position i2 is given
                ' AccsMAX. For example indexes 1, 1, 2 compare address 0 with address 1, find them
                ' equal and move address 1 to AccsMAX, while address 0 keeps 1.
                For i As Integer = 0 To NewUsr.Autorize.IP_MAC.Count - 1
                    For i2 As Integer = 0 To NewUsr.Autorize.IP_MAC.Count - 1
                        If Not i = i2 Then
                            If NewUsr.Autorize.IP_MAC(i).Acc_index = NewUsr.Autorize.IP_MAC(i2).Acc_index Then
                                NewUsr.Autorize.IP_MAC(i2).Acc_index = NewUsr.Autorize.AccsMAX
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' The remaining authorization and activity fields share one Try, so a failed
                ' conversion stops the rest of this group and is logged with the third ErrorToLog
                ' argument set to False. Field 14 has BadDecimalSeparator swapped for
                ' GoodDecimalSeparator before CDec, the pattern used for every decimal value in
                ' this method so text saved with the other separator still parses.
                NewUsr.Autorize.PrevIP = Param_Autorize(9)
                NewUsr.Autorize.InterfaseName = Param_Autorize(13)
                NewUsr.ActiveState.LastActiveTraffic = CDec(Param_Autorize(14).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                NewUsr.Autorize.Accs = CInt(Param_Autorize(28))
                NewUsr.Autorize.IgnoreARP_IP = CBool(Param_Autorize(17))
                ' Saves with CFG_VER2 below 37 hold one caller ID for the whole user in field 18,
                ' and it is put on the first address; newer saves have already given each address
                ' its own caller ID from field 40.
                If CFG_VER2 < 37 Then
                    NewUsr.Autorize.IP_MAC(0).CallerID = Param_Autorize(18)
                End If
                NewUsr.ActiveState.WebAutorized = CBool(Param_Autorize(20))
                ' Pending messages are stored in field 21 separated by "/\"; a field of two
                ' characters or fewer is treated as holding none.
                If Param_Autorize(21).Length > 2 Then
                    NewUsr.ActiveState.MSGtoSend.AddRange(Split(Param_Autorize(21), "/\"))
                End If
                NewUsr.ActiveState.TIClientGUID = Param_Autorize(22)
            Catch ex As Exception
                ErrorToLog(ex, , False)
            End Try

            Dim AcsIndex As Integer = 1
            Try
                ' Additional credentials in field 24 are separated by "/|\", and each entry is
                ' login**password. AcsIndex starts at 1 and advances for every entry, short or
                ' not, so the first entry belongs to IP_MAC(1), the second to IP_MAC(2), and the
                ' first address never receives one.
                For Each ACSdat As String In Split(Param_Autorize(24), "/|\")
                    If ACSdat.Length > 5 Then
                        Dim AddCreadential() As String = Split(ACSdat, "**")

                        ' Credentials are applied only when the field splits into more than one
                        ' entry, so a lone entry is ignored. For example "a/|\bob**enc" skips "a"
                        ' as shorter than six characters and gives login "bob" to IP_MAC(2). An
                        ' index past the address list throws and ends the whole loop through the
                        ' outer Catch.
                        If Split(Param_Autorize(24), "/|\").Length > 1 Then

                            If AddCreadential(0).Length > 2 Then
                                ' NoAction is raised before the login and password are set and
                                ' lowered after them, bracketing the two assignments. The stored
                                ' password carries every "|" as "#VP#", and these are restored
                                ' before Crp.Decrypt.
                                NewUsr.Autorize.IP_MAC(AcsIndex).AdditionalCrendential.NoAction = True
                                NewUsr.Autorize.IP_MAC(AcsIndex).AdditionalCrendential.Login = AddCreadential(0)
                                NewUsr.Autorize.IP_MAC(AcsIndex).AdditionalCrendential.Pass = Crp.Decrypt(AddCreadential(1).Replace("#VP#", "|"), False)
                                NewUsr.Autorize.IP_MAC(AcsIndex).AdditionalCrendential.NoAction = False
                            End If
                        End If
                    End If
                    AcsIndex += 1
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            AcsIndex = 0
            ' Connected_Date becomes the billing block's LastActiveTime2 and defaults to the
            ' current time. It is read from the save only while MyParams.Initialized is False:
            ' field 26 as text for Ver 61 to 67, as a binary date from Ver 68, and for Ver 60 or
            ' lower it is copied from ActiveState.LastActiveTime.
            Dim Connected_Date As Date = Now
            If Not MyParams.Initialized Then
                Try


                    If Ver > 60 Then ' datalastOnLine
                        If Ver < 68 Then
                            Connected_Date = CDate(Param_Autorize(26))
                        Else
                            Connected_Date = If(Ver < 90, Date.FromBinary(Param_Autorize(26)), DateFromBinary(Param_Autorize(26)))

                        End If
                    Else
                        Connected_Date = NewUsr.ActiveState.LastActiveTime
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If

            ' ConnectedByDef comes from field 35 and is read only while MyParams.Initialized is
            ' False; it later becomes Billing.Connected_ and gates the reading of field 139.
            ' ConnectedAfterStart is set only for a connected user that is not DialIn while
            ' MyParams.GlobalUseLanBalance is on.
            Dim ConnectedByDef As Boolean = False
            Dim ConnectedAfterStart As Boolean = False ' якщо користувач підключиться останнім, буде відображатись в підключених
            Try
                NewUsr.ActiveState.HostName = Param_Autorize(31)
                NewUsr.ActiveState.DetailViewEnabled = CBool(Param_Autorize(32))
                ' A non-numeric field 33 gives ShortGUID2 the value 0 instead of throwing and
                ' skipping the rest of this group.
                NewUsr.Autorize.ShortGUID2 = If(IsNumeric(Param_Autorize(33)), CInt(Param_Autorize(33)), 0)
                NewUsr.Autorize.HotSpot = CBool(Param_Autorize(34))
                If Not MyParams.Initialized Then
                    ConnectedByDef = CBool(Param_Autorize(35))
                    If ConnectedByDef Then
                        If Not NewUsr.Autorize.DialIn And MyParams.GlobalUseLanBalance Then
                            ConnectedAfterStart = True
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' An empty field 37 leaves SingleMACimport at its default.
                If Param_Autorize(37).Length > 0 Then NewUsr.ActiveState.SingleMACimport = CBool(Param_Autorize(37))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Billing fields are split and padded the same way as authorization, to 251 slots, 0
            ' to 250, so every billing index read below exists even when the stored section has
            ' fewer fields.
            Dim Param_Billing() As String = Split(Billing, "||")
            Dim Param_Billing_Count As Integer = Param_Billing.Length
            ReDim Preserve Param_Billing(250)
            For i2 As Integer = Param_Billing_Count To 250
                Param_Billing(i2) = ""
            Next
            Dim CurTarif As Settings.TarifInfo = Nothing

            'TARIF

            Dim StartDateConverted As Date = Date.Now
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(15)) Then StartDateConverted = CDate(Param_Billing(15))
                Else
                    StartDateConverted = If(Ver < 90, Date.FromBinary(Param_Billing(15)), DateFromBinary(Param_Billing(15)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Dim LastCheckStatusON As Date = Date.Now
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(12)) Then LastCheckStatusON = CDate(Param_Billing(12))
                Else
                    LastCheckStatusON = If(Ver < 90, Date.FromBinary(Param_Billing(12)), DateFromBinary(Param_Billing(12)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Dim TarifActivateTime As Date = Date.Now
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(13)) Then TarifActivateTime = CDate(Param_Billing(13))
                Else
                    TarifActivateTime = If(Ver < 90, Date.FromBinary(Param_Billing(13)), DateFromBinary(Param_Billing(13)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(13)) Then TarifActivateTime = CDate(Param_Billing(13))
                Else
                    TarifActivateTime = If(Ver < 90, Date.FromBinary(Param_Billing(13)), DateFromBinary(Param_Billing(13)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Dim FeeDate_ As Date = Date.Now
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(42)) Then FeeDate_ = CDate(Param_Billing(42))
                Else
                    FeeDate_ = If(Ver < 90, Date.FromBinary(Param_Billing(42)), DateFromBinary(Param_Billing(42)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try


            Dim MaxZeroActiveIP_Date As Date = Date.Now
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(46)) Then MaxZeroActiveIP_Date = CDate(Param_Billing(46))
                Else
                    MaxZeroActiveIP_Date = If(Ver < 90, Date.FromBinary(Param_Billing(46)), DateFromBinary(Param_Billing(46)))
                End If

                ' For saves with CFG_VER2 below 44, every address takes the date from field 46 as
                ' its CreationDate, replacing what the per-address creation list gave it.
                If CFG_VER2 < 44 Then
                    For i As Integer = NewUsr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        NewUsr.Autorize.IP_MAC(i).CreationDate = MaxZeroActiveIP_Date
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' The billing block is built outside any inner Try, so a non-numeric field 1, 2, 4, 5,
            ' 8 or 9 or a non-Boolean field 3 or 7 ends the whole load through the outer Catch and
            ' the method returns Nothing. Field 1 has its decimal separator normalised before
            ' CSng, and the 0 argument is a constant rather than a stored value.
            NewUsr.Billing = New User.BillingInfo(StartDateConverted, LastCheckStatusON, TarifActivateTime, 0, CSng(Param_Billing(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(Param_Billing(3)), CLng(Param_Billing(4)), CLng(Param_Billing(5)), CInt(Param_Billing(2)), CBool(Param_Billing(7)), CInt(Param_Billing(8)), CInt(Param_Billing(9)), FeeDate_, MaxZeroActiveIP_Date, NewUsr)

            ' NoAddUsrToTarifArray is in force while Tarif is assigned below and is reset to False
            ' just before the fee steps at the end. RemovedDate is decoded with DateFromBinary
            ' whatever Ver is.
            NewUsr.Billing.NoAddUsrToTarifArray = NoAddUsrToTarifArray
            NewUsr.Billing.RemovedDate = DateFromBinary(Param_Billing(94))
            NewUsr.Billing.Connected_ = ConnectedByDef
            NewUsr.Billing.ConnectedAfterStart = ConnectedAfterStart
            NewUsr.Billing.LastActiveTime2 = Connected_Date
            Dim FindTarifStrIntoNewUser As Settings.TarifInfo = Nothing
            Try
                ' Saves before Ver 80 name the tariff in field 0 and resolve it with
                ' FindTarifIndex; when no tariff matches and the name equals Strings(170),
                ' FindArchiveIndex supplies it. From Ver 80 the tariff GUID in field 78 is looked
                ' up instead. If nothing matches, Tarif stays as the BillingInfo constructor left
                ' it.
                If Ver < 80 Then
                    FindTarifStrIntoNewUser = FindTarifIndex(Param_Billing(0), False, Nothing)
                    If Not IsNothing(FindTarifStrIntoNewUser) Then
                        NewUsr.Billing.Tarif = FindTarifStrIntoNewUser
                    Else
                        If Param_Billing(0) = Strings(170) Then ' archive tariff
                            Dim ChecTarifObj As Settings.TarifInfo = FindArchiveIndex()
                            If Not IsNothing(ChecTarifObj) Then
                                NewUsr.Billing.Tarif = ChecTarifObj
                            End If
                        End If
                    End If
                Else
                    Dim ChecTarifObj As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(Param_Billing(78)))
                    If Not IsNothing(ChecTarifObj) Then
                        NewUsr.Billing.Tarif = ChecTarifObj
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' For Ver below 82, a monthly tariff moves FeeDate two days later, for example a
                ' fee date on the 10th becomes the 12th; other payment types keep FeeDate as
                ' loaded.
                If Ver < 82 Then
                    NewUsr.Billing.FeeDate = If(NewUsr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth, NewUsr.Billing.FeeDate.AddDays(2), NewUsr.Billing.FeeDate)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' These two flags are converted outside a Try, so a non-Boolean field 10 or 11 ends
            ' the load with Nothing.
            NewUsr.Billing.SMSFirstSend_ByDays = CBool(Param_Billing(10))
            NewUsr.Billing.SMSSecondSend_ByDays = CBool(Param_Billing(11))
            Try
                If Ver < 68 Then
                    NewUsr.Billing.LastSMSWillBeSended = CDate(Param_Billing(16))
                Else
                    NewUsr.Billing.LastSMSWillBeSended = If(Ver < 90, Date.FromBinary(Param_Billing(16)), DateFromBinary(Param_Billing(16)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.NoSendSMMore = CBool(Param_Billing(17))
                NewUsr.Billing.MTstatusON = CInt(Param_Billing(19))
                ' The working _SetRx and _SetTx values are copied from TopRx and TopTx after the
                ' tariff assignment above. This group has an empty Catch, so a failure here,
                ' including in SpentMoney, is not logged.
                NewUsr.Billing._SetRx = NewUsr.Billing.TopRx
                NewUsr.Billing._SetTx = NewUsr.Billing.TopTx
                NewUsr.Billing.SpentMoney = CDec(Param_Billing(21).Replace(BadDecimalSeparator, GoodDecimalSeparator))


            Catch ex As Exception
            End Try
            Try
                If Ver < 68 Then
                    NewUsr.Billing.TurboStartIn = CDate(Param_Billing(23))
                Else
                    NewUsr.Billing.TurboStartIn = If(Ver < 90, Date.FromBinary(Param_Billing(23)), DateFromBinary(Param_Billing(23)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.SpentMoneyByTrafficAtDay = CDec(Param_Billing(24).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                If Ver < 68 Then
                    NewUsr.Billing.DelayedPayStartIn = CDate(Param_Billing(25))
                Else
                    NewUsr.Billing.DelayedPayStartIn = If(Ver < 90, Date.FromBinary(Param_Billing(25)), DateFromBinary(Param_Billing(25)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.DelayedPayPrevSize = CSng(Param_Billing(26).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                NewUsr.Billing.DelayedPayPrevSizeDays = CInt(Param_Billing(27))
                NewUsr.Billing.LanFromBallance = Param_Billing(28)
                NewUsr.Billing.PayMoneysAfterDelayedFee = CDec(Param_Billing(29).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                NewUsr.Billing.PayDaysAfterDelayedFee = CSng(Param_Billing(30).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' PrevMoney takes field 31 when it is numeric after separator normalisation;
                ' otherwise it copies the current Money, so the two start equal.
                Param_Billing(31) = Param_Billing(31).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(31)) Then
                    NewUsr.Billing.PrevMoney = CSng(Param_Billing(31))
                Else
                    NewUsr.Billing.PrevMoney = NewUsr.Billing.Money
                End If
            Catch ex As Exception
            End Try
            Try
                If Ver < 68 Then
                    NewUsr.Billing.CurrTarifActivated = CDate(Param_Billing(34))
                Else
                    NewUsr.Billing.CurrTarifActivated = If(Ver < 90, Date.FromBinary(Param_Billing(34)), DateFromBinary(Param_Billing(34)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.NextTarif = CLng(Param_Billing(35))
                If Ver < 68 Then
                    NewUsr.Billing.NextTarifChangeDate = CDate(Param_Billing(36))
                Else
                    NewUsr.Billing.NextTarifChangeDate = If(Ver < 90, Date.FromBinary(Param_Billing(36)), DateFromBinary(Param_Billing(36)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.AdminsTarifChanged = CBool(Param_Billing(37))
                NewUsr.Billing.PayWithAdminsChangeTarif = CBool(Param_Billing(38))
                NewUsr.Billing.AutoPromisePay = CBool(Param_Billing(39))

                ' PrevTraffic2 and PrevTrafficOut2 snapshot the current Traffic and TrafficOut at
                ' load time. As with the SpentMoney group, this Catch is empty and logs nothing.
                NewUsr.Billing.PrevTraffic2 = NewUsr.Billing.Traffic
                NewUsr.Billing.PrevTrafficOut2 = NewUsr.Billing.TrafficOut

            Catch ex As Exception
            End Try
            Try
                If Ver < 68 Then
                    NewUsr.Billing.DelayedPayPrevStart = CDate(Param_Billing(41))
                Else
                    NewUsr.Billing.DelayedPayPrevStart = If(Ver < 90, Date.FromBinary(Param_Billing(41)), DateFromBinary(Param_Billing(41)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If Ver < 68 Then
                    NewUsr.Billing.LastPayInCurMonth = CDate(Param_Billing(43))
                Else
                    NewUsr.Billing.LastPayInCurMonth = If(Ver < 90, Date.FromBinary(Param_Billing(43)), DateFromBinary(Param_Billing(43)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Field 44 is taken only when numeric, which is why this line needs no Try.
            If IsNumeric(Param_Billing(44)) Then NewUsr.Billing.DaysInLastMonthWithNegativeBallance = CInt(Param_Billing(44))
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(45)) Then NewUsr.Billing.CurrMonthOnNegativeBallance = CDate(Param_Billing(45))
                Else
                    NewUsr.Billing.CurrMonthOnNegativeBallance = If(Ver < 90, Date.FromBinary(Param_Billing(45)), DateFromBinary(Param_Billing(45)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' MoneyPrevSMSsend falls back to the current Money when field 47 is not numeric,
                ' while PaysInCurMonth keeps its default in that case. The three MAC flags in
                ' fields 49 to 51 must be valid Booleans or the rest of this group is skipped.
                Param_Billing(47) = Param_Billing(47).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                Param_Billing(48) = Param_Billing(48).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(47)) Then
                    NewUsr.Billing.MoneyPrevSMSsend = CDec(Param_Billing(47))
                Else
                    NewUsr.Billing.MoneyPrevSMSsend = NewUsr.Billing.Money
                End If
                If IsNumeric(Param_Billing(48)) Then NewUsr.Billing.PaysInCurMonth = CDec(Param_Billing(48))
                NewUsr.Billing.FixedMAC = CBool(Param_Billing(49))
                NewUsr.Billing.DropStaticMAC = CBool(Param_Billing(50))
                NewUsr.Billing.DropDynamicMAC = CBool(Param_Billing(51))

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            If IsNumeric(Param_Billing(52)) Then NewUsr.Billing._PrevTarifGUID = CLng(Param_Billing(52))
            Try
                If Ver < 68 Then
                    NewUsr.Billing.ArchivedDate = CDate(Param_Billing(53))
                Else
                    NewUsr.Billing.ArchivedDate = If(Ver < 90, Date.FromBinary(Param_Billing(53)), DateFromBinary(Param_Billing(53)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' Per-connection traffic is read in the old form only when CFG_VER2 is below 36: field
            ' 55 holds entries separated by "/|\", each address**first**second. When CFG_Ver as a
            ' number is below 115 the address is matched against "IP:Port" of each
            ' MyParams.ConnectParams entry and that connection's GUID is used; otherwise the first
            ' part already is the GUID. Entries with fewer than three parts are skipped.
            If CFG_VER2 < 36 Then
                Dim TrafficData As String() = Split(Param_Billing(55), "/|\")
                Try
                    For Each Addr As String In TrafficData
                        Dim AddrSplited As String()
                        If CFG_VER2 < 36 Then
                            AddrSplited = Split(Addr, "**")
                        Else
                            AddrSplited = Addr.Split("~")
                        End If
                        If AddrSplited.Length > 2 Then
                            If CDbl(CFG_Ver) < 115 Then
                                For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                                    If MyParams.ConnectParams(i).IP & ":" & MyParams.ConnectParams(i).Port = AddrSplited(0) Then
                                        NewUsr.Billing.SetUserMikrotikTraffic(AddrSplited(1), AddrSplited(2), MyParams.ConnectParams(i).GUID)
                                        Exit For
                                    End If
                                Next
                            Else
                                NewUsr.Billing.SetUserMikrotikTraffic(AddrSplited(1), AddrSplited(2), CLng(AddrSplited(0)))
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Else
                ' From CFG_VER2 48 the same field is one flat "~" list read in triples of GUID,
                ' first value, second value; saves from 36 to 47 load no per-connection traffic
                ' here. The check on i + 2 drops an incomplete tail: six items give triples at 0
                ' and 3, while five items give only the triple at 0.
                If CFG_VER2 >= 48 Then
                    Dim TrafficData As String() = Param_Billing(55).Split("~")
                    Try
                        If TrafficData.Length > 2 Then
                            For i As Integer = 0 To TrafficData.Length - 2 Step 3
                                If TrafficData.Length > i + 2 Then
                                    ' A triple is used only when all three parts are numeric, so
                                    ' one bad value skips that connection without stopping the
                                    ' others.
                                    If IsNumeric(TrafficData(i + 2)) And IsNumeric(TrafficData(i + 1)) And IsNumeric(TrafficData(i)) Then
                                        NewUsr.Billing.SetUserMikrotikTraffic(TrafficData(i + 1), TrafficData(i + 2), CLng(TrafficData(i)))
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
                ' The group is looked up by the GUID in field 56 and falls back to NullGroup, so a
                ' user whose group no longer exists still gets a group object.
                Dim GroupObj As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(Param_Billing(56)))
                If Not IsNothing(GroupObj) Then
                    NewUsr.Billing.Group = GroupObj
                Else
                    NewUsr.Billing.Group = NullGroup
                End If
                ' From Ver 67 field 57 is the personal credit amount. Older saves only record
                ' whether it was positive, which switches PersonalCreditAlgoritm to Absolute
                ' without copying any amount.
                If IsNumeric(Param_Billing(57)) Then
                    If Ver >= 67 Then
                        NewUsr.Billing.PersonalCredit = CSng(Param_Billing(57))
                    Else
                        If CSng(Param_Billing(57)) > 0 Then NewUsr.Billing.PersonalCreditAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If Ver < 68 Then
                    If IsDate(Param_Billing(58)) Then NewUsr.Billing.FeeTime = CDate(Param_Billing(58))
                Else
                    NewUsr.Billing.FeeTime = If(Ver < 90, Date.FromBinary(Param_Billing(58)), DateFromBinary(Param_Billing(58)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' Personal fee follows the same split: from Ver 67 field 59 is stored directly, while
            ' an older negative value sets PersonalFee to 0 and any other value only switches
            ' PersonalFeeAlgoritm to Absolute.
            Param_Billing(59) = Param_Billing(59).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            Try
                If Ver >= 67 Then
                    NewUsr.Billing.PersonalFee = CSng(Param_Billing(59))
                Else
                    If CSng(Param_Billing(59)) < 0 Then
                        NewUsr.Billing.PersonalFee = 0
                    Else
                        NewUsr.Billing.PersonalFeeAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' Before Ver 113 field 60 is appended to the shared OldUsersMaster list instead of
                ' being set on this user; from 113 it is stored as the numeric MasterGUID.
                If Ver < 113 Then
                    OldUsersMaster.Add(Param_Billing(60))
                Else
                    NewUsr.Billing.MasterGUID = CLng(Param_Billing(60))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.BlockedAfterPay = CBool(Param_Billing(61))
                If Ver < 68 Then
                    NewUsr.Billing.ReservationStart = CDate(Param_Billing(64))
                Else
                    NewUsr.Billing.ReservationStart = If(Ver < 90, Date.FromBinary(Param_Billing(64)), DateFromBinary(Param_Billing(64)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' ReservationNextState is converted outside a Try, so a non-integer field 65 ends the
            ' load with Nothing.
            NewUsr.Billing.ReservationNextState = CInt(Param_Billing(65))
            Try
                If Ver < 68 Then
                    NewUsr.Billing.ReservationChangeTime = CDate(Param_Billing(66))
                Else
                    NewUsr.Billing.ReservationChangeTime = If(Ver < 90, Date.FromBinary(Param_Billing(66)), DateFromBinary(Param_Billing(66)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' Fields 67 and 68 hold the integer values of PersonalFeeOrCreditAlgoritmType.
                ' Saves before Ver 69 carry no per-user delayed-fee and turbo lengths, so they are
                ' copied from the tariff's DelayedFee and Turbo settings.
                NewUsr.Billing.PersonalFeeAlgoritm = CType(CInt(Param_Billing(67)), User.BillingInfo.PersonalFeeOrCreditAlgoritmType)
                NewUsr.Billing.PersonalCreditAlgoritm = CType(CInt(Param_Billing(68)), User.BillingInfo.PersonalFeeOrCreditAlgoritmType)
                NewUsr.Billing.LastSMSSendAction = If(Ver < 90, Date.FromBinary(Param_Billing(69)), DateFromBinary(Param_Billing(69)))
                If Ver >= 69 Then
                    NewUsr.Billing.DelayedFeeLen = CInt(Param_Billing(71))
                    NewUsr.Billing.TurboLen = CInt(Param_Billing(72))
                Else
                    NewUsr.Billing.DelayedFeeLen = NewUsr.Billing.Tarif.DelayedFee.DelayedFeeLen
                    NewUsr.Billing.TurboLen = NewUsr.Billing.Tarif.Turbo.TurboLen
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' MinusOnPrevPay is read from CFG_VER2 18 on; earlier saves get False.
                If CFG_VER2 > 17 Then
                    NewUsr.Billing.MinusOnPrevPay = CType(Param_Billing(73), Boolean)
                Else
                    NewUsr.Billing.MinusOnPrevPay = False
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.StopedDate = If(Ver < 90, Date.FromBinary(Param_Billing(74)), DateFromBinary(Param_Billing(74)))
                NewUsr.Billing.UsePersonalGuarantieedSpeed = CBool(Param_Billing(75))
                NewUsr.Billing.PersonalGuarantieedSpeed = CSng(Param_Billing(76))
                NewUsr.Billing.PersonalGuarantieedType = CInt(Param_Billing(77))
                NewUsr.Billing.TurboGUID = CLng(Param_Billing(79))
                NewUsr.Billing.DelayedFeeGUID = CLng(Param_Billing(80))

                ' Before Ver 83 field 63 only says whether the user had a reservation parent, and
                ' True links it to the GUID of the last entry in MyParams.Reservings; an empty
                ' list throws and is logged. From Ver 83 field 81 holds the parent GUID itself.
                If Ver < 83 Then
                    Dim ReservParent As Boolean = False
                    Boolean.TryParse(Param_Billing(63), ReservParent)
                    If ReservParent Then
                        NewUsr.Billing.ReservingParentGUID = MyParams.Reservings(MyParams.Reservings.Count - 1).GUID
                    End If
                Else
                    NewUsr.Billing.ReservingParentGUID = CLng(Param_Billing(81))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.NextReservationGUID = CLng(Param_Billing(82))
                NewUsr.Billing.DelayedTurboPay = CSng(Param_Billing(83).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' Saves before Ver 76 get access indexes equal to their list positions for every
                ' address after the first; for example three addresses keep the first index and
                ' get 1 and 2. This runs after the duplicate pass above and overrides its results.
                If Ver < 76 Then
                    For i As Integer = 1 To NewUsr.Autorize.IP_MAC.Count - 1
                        NewUsr.Autorize.IP_MAC(i).Acc_index = i
                    Next
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                ' Before Ver 87 traffic totals belong to the user as a whole and go onto the first
                ' address only. From Ver 87 fields 6, 20 and 84 to 87 hold one value per address,
                ' separated by "/\" when CFG_VER2 is below 36 and by "~" otherwise.
                If Ver < 87 Then
                    NewUsr.Autorize.IP_MAC(0).Traffic = Param_Billing(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    NewUsr.Autorize.IP_MAC(0).TrafficOut = Param_Billing(20).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                Else


                    Dim TrafPerIP() As String
                    Dim TrafOutPerIP() As String
                    Dim CurDayTraf() As String
                    Dim CurDayTrafOut() As String
                    Dim CurMonthTraf() As String
                    Dim CurMonthTrafOut() As String
                    If CFG_VER2 < 36 Then
                        TrafPerIP = Split(Param_Billing(6).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        TrafOutPerIP = Split(Param_Billing(20).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        CurDayTraf = Split(Param_Billing(84).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        CurDayTrafOut = Split(Param_Billing(85).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        CurMonthTraf = Split(Param_Billing(86).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                        CurMonthTrafOut = Split(Param_Billing(87).Replace(BadDecimalSeparator, GoodDecimalSeparator), "/\")
                    Else
                        TrafPerIP = Param_Billing(6).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        TrafOutPerIP = Param_Billing(20).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        CurDayTraf = Param_Billing(84).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        CurDayTrafOut = Param_Billing(85).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        CurMonthTraf = Param_Billing(86).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                        CurMonthTrafOut = Param_Billing(87).Replace(BadDecimalSeparator, GoodDecimalSeparator).Split("~")
                    End If
                    ' Each list shorter than the address count is stretched to one slot more than
                    ' that count; the new slots hold Nothing, which fails IsNumeric and loads as
                    ' 0. For example three addresses with field 6 "100~200" get traffic 100, 200
                    ' and 0.
                    If TrafPerIP.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve TrafPerIP(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    If TrafOutPerIP.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve TrafOutPerIP(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    If CurDayTraf.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve CurDayTraf(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    If CurDayTrafOut.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve CurDayTrafOut(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    If CurMonthTraf.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve CurMonthTraf(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    If CurMonthTrafOut.Length < NewUsr.Autorize.IP_MAC.Count Then
                        ReDim Preserve CurMonthTrafOut(NewUsr.Autorize.IP_MAC.Count)
                    End If
                    For i As Integer = 0 To NewUsr.Autorize.IP_MAC.Count - 1
                        ' Each value is parsed as Decimal after separator normalisation and
                        ' converted to Double for storage on the address.
                        NewUsr.Autorize.IP_MAC(i).Traffic = Convert.ToDouble(If(IsNumeric(TrafPerIP(i)), CDec(TrafPerIP(i)), 0))
                        NewUsr.Autorize.IP_MAC(i).TrafficOut = Convert.ToDouble(If(IsNumeric(TrafOutPerIP(i)), CDec(TrafOutPerIP(i)), 0))
                        NewUsr.Autorize.IP_MAC(i).CurDayTraffic = Convert.ToDouble(If(IsNumeric(CurDayTraf(i)), CDec(CurDayTraf(i)), 0))
                        NewUsr.Autorize.IP_MAC(i).CurDayTrafficOut = Convert.ToDouble(If(IsNumeric(CurDayTrafOut(i)), CDec(CurDayTrafOut(i)), 0))
                        NewUsr.Autorize.IP_MAC(i).CurMonthTraffic = Convert.ToDouble(If(IsNumeric(CurMonthTraf(i)), CDec(CurMonthTraf(i)), 0))
                        NewUsr.Autorize.IP_MAC(i).CurMonthTrafficOut = Convert.ToDouble(If(IsNumeric(CurMonthTrafOut(i)), CDec(CurMonthTrafOut(i)), 0))
                    Next

                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' These later billing fields share one Try and, apart from field 101, are read
            ' unconditionally, so the first failed conversion leaves every following field in this
            ' group at its default and logs the error.
            Try
                NewUsr.Billing.DaysInLastMonthWithReservation = CInt(Param_Billing(88))
                NewUsr.Billing.CurrMonthOnReservation = DateFromBinary(Param_Billing(89))
                NewUsr.Billing.LastFeeProcessed = DateFromBinary(Param_Billing(90))
                NewUsr.Billing.FirstSMSConnect = CBool(Param_Billing(91))
                NewUsr.Billing.UsePersonalSpeed = CBool(Param_Billing(92))
                NewUsr.Billing.PrevDelayedFeeCost = CType(Param_Billing(95), Single)
                NewUsr.Billing.PayedAfterDelayedFee = CType(Param_Billing(96).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single)
                NewUsr.Billing.MovedOnBlockTarif = CBool(Param_Billing(97))
                NewUsr.Billing.NeedToPayAndNoMoney = CBool(Param_Billing(98))
                NewUsr.Billing.PayAfterPromisedPayment = CType(Param_Billing(99).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single)
                NewUsr.Billing.DelayedPayPrevSize2 = Math.Round(CLng(Param_Billing(100).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                If Param_Billing(101).Length > 0 Then
                    NewUsr.Billing.DelayedFeeClosedAt = CType(Param_Billing(101).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single)
                End If
                NewUsr.Billing.LastDelayedFeeTime = DateFromBinary(Param_Billing(103))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                For Each SchedulePayed As String In Split(Param_Billing(104), "/*\")
                    Try
                        Dim Params As String() = Split(SchedulePayed, "**")
                        If CFG_VER2 < 21 Then
                            If Params.Length > 4 Then
                                Dim NewScPA As User.BillingInfo.ScheduledPayingInfo = _
                                New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(Params(0))), _
                                                                         CType(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single), _
                                                                         Params(2), NewUsr, _
                                                                         CInt(Params(3)), CType(CInt(Params(4)), User.BillingInfo.ScheduledPayingPeriod))
                                If Not IsNothing(NewScPA) Then
                                    NewUsr.Billing.ScheduledPaying.Add(NewScPA)

                                End If
                            End If
                        Else
                            ' Newer entries need at least 13 parts. Part 5 chooses the form: True
                            ' builds a service-driven payment from parts 6 to 12 plus an optional
                            ' part 13, while False builds the same period form as the old format
                            ' from parts 0 to 4.
                            If Params.Length > 12 Then
                                Dim DeleteInPeriodEnd As Boolean = CBool(Params(5))
                                If DeleteInPeriodEnd Then
                                    Dim NoRestoreFeesOnScheduledPayForFee As Boolean = False
                                    ' Part 13 is optional and used only when numeric; otherwise
                                    ' NoRestoreFeesOnScheduledPayForFee stays False.
                                    If Params.Length > 13 Then
                                        If IsNumeric(Params(13)) Then
                                            NoRestoreFeesOnScheduledPayForFee = CBool(Params(13))
                                        End If
                                    End If
                                    Dim NewScPA As User.BillingInfo.ScheduledPayingInfo = _
                                    New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(Params(0))),
                                                                             CType(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single),
                                                                             NewUsr,
                                                                             CInt(Params(3)),
                                                                             CType(CInt(Params(8)), User.BillingInfo.ScheduledPayingServiceInitializer), CLng(Params(6)),
                                                                             CLng(Params(7)), CType(CInt(Params(9)), User.BillingInfo.ScheduledPayingServiceAction),
                                                                             CBool(Params(10)), CBool(Params(11)), CBool(Params(12)), NoRestoreFeesOnScheduledPayForFee, False)
                                    If Not IsNothing(NewScPA) Then
                                        ' A service-driven payment is kept only when the object
                                        ' its DstGUID names still exists: a tariff, a service, a
                                        ' turbo, or a delayed fee for both promised-payment kinds.
                                        ' Any other initializer value, or a missing target, drops
                                        ' the entry without logging.
                                        Select Case NewScPA.SystemPayInitializer
                                            Case User.BillingInfo.ScheduledPayingServiceInitializer.Tariff
                                                Dim SrcTariff As Settings.TarifInfo = FindTarifIndexFromGUID(NewScPA.DstGUID)
                                                If Not IsNothing(SrcTariff) Then
                                                    NewUsr.Billing.ScheduledPaying.Add(NewScPA)

                                                End If
                                            Case User.BillingInfo.ScheduledPayingServiceInitializer.Service
                                                Dim SrcService As Settings.CustomServiceInfo = FindServiceIndexFromGUID(NewScPA.DstGUID)
                                                If Not IsNothing(SrcService) Then
                                                    NewUsr.Billing.ScheduledPaying.Add(NewScPA)
                                                End If
                                            Case User.BillingInfo.ScheduledPayingServiceInitializer.TurboFee
                                                Dim SrcTurbo As Settings.TurboInfo = FindTurboFromGUID(NewScPA.DstGUID)
                                                If Not IsNothing(SrcTurbo) Then
                                                    NewUsr.Billing.ScheduledPaying.Add(NewScPA)

                                                End If
                                            Case User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPayment,
                                                User.BillingInfo.ScheduledPayingServiceInitializer.PromisedPaymentFee
                                                Dim SrcPromisedFee As Settings.DelayedFeeInfo = FindDelayedPayFromGUID(NewScPA.DstGUID)
                                                If Not IsNothing(SrcPromisedFee) Then
                                                    NewUsr.Billing.ScheduledPaying.Add(NewScPA)
                                                End If
                                        End Select
                                    End If
                                Else

                                    Dim NewScPA As User.BillingInfo.ScheduledPayingInfo =
                                    New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(Params(0))),
                                                                             CType(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator), Single),
                                                                             Params(2), NewUsr,
                                                                             CInt(Params(3)),
                                                                             CType(CInt(Params(4)), User.BillingInfo.ScheduledPayingPeriod))
                                    If Not IsNothing(NewScPA) Then
                                        NewUsr.Billing.ScheduledPaying.Add(NewScPA)
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
                ' The account password in field 115 gets the same "#VP#" restoration before
                ' decryption as the additional credentials. These fields are read unconditionally
                ' in the same Try as the scheduled-payment loop, so they are skipped if that
                ' loop's outer part throws.
                NewUsr.Billing.DelayedFeeAlreadyPayed = CBool(Param_Billing(105))
                NewUsr.ActiveState.StatusGUID = CLng(Param_Billing(106))
                NewUsr.Billing._PrevGroupGUID = CLng(Param_Billing(107))
                NewUsr.Autorize.Pass = Crp.Decrypt(Param_Billing(115).Replace("#VP#", "|"), False)
                NewUsr.Billing.BlockedAfterPay2 = CBool(Param_Billing(116))
                NewUsr.Billing.StartDate = DateFromBinary(Param_Billing(117))
                NewUsr.Billing.MinusOnTarifGUID = CLng(Param_Billing(118))
                NewUsr.Billing.PrevMyCredit = CSng(Param_Billing(119).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                NewUsr.Billing.LastFeeWriteOff = DateFromBinary(Param_Billing(120))
                NewUsr.Billing.LastFeeWriteOff2 = DateFromBinary(Param_Billing(121))
                NewUsr.Billing.ChangeTariffInitiator = CLng(Param_Billing(122))

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' From field 123 on, most values are read only when present or numeric, so fields
                ' absent from shorter sections keep their defaults instead of aborting the group.
                If Param_Billing(123).Length > 0 Then NewUsr.Billing.StartMeAt1St = CBool(Param_Billing(123))
                If Param_Billing(124).Length > 0 Then NewUsr.Billing.StartMeAt1StDate = DateFromBinary(CLng(Param_Billing(124)))
                NewUsr.Billing.SmotreshkaUserID = Param_Billing(125)
                NewUsr.Billing.SmotreshkaLogin = Param_Billing(126)
                If Param_Billing(127).Length > 0 Then NewUsr.Billing.PayDateChangedAfterMinus = CBool(Param_Billing(127))
                If Param_Billing(128).Length > 0 Then NewUsr.Billing.PersonalFeePlaneDisable = CBool(Param_Billing(128))
                If Not Param_Billing(129) = "0" And Param_Billing(129).Length > 0 Then NewUsr.Billing.PersonalFeeDisableTime = DateFromBinary(CLng(Param_Billing(129)))
                If Param_Billing(130).Length > 0 Then NewUsr.Billing.PersonalCreditPlaneDisable = CBool(Param_Billing(130))
                If Not Param_Billing(131) = "0" Then NewUsr.Billing.PersonalCreditDisableTime = DateFromBinary(CLng(Param_Billing(131)))
                ' Saves with CFG_VER2 below 13 give PaysInPrevMonth the fixed constant; newer
                ' saves read field 132 when it is not empty.
                If CFG_VER2 < 13 Then
                    NewUsr.Billing.PaysInPrevMonth = 9999999999D
                Else
                    If Param_Billing(132).Length > 0 Then NewUsr.Billing.PaysInPrevMonth = CDec(Param_Billing(132).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                End If
                If Param_Billing(133).Length > 0 Then NewUsr.Billing.LastPromisePayEnded = DateFromBinary(CLng(Param_Billing(133)))
                NewUsr.Billing.PrevLanFromBallance = Param_Billing(134)
                ' When the agent's last connection in field 135 is more than 60 days old, the
                ' pending messages restored from field 21 are discarded; a connection 61 days ago
                ' clears them while one 59 days ago keeps them.
                If IsNumeric(Param_Billing(135)) Then
                    NewUsr.Billing.AgentLastConnectionTime = DateFromBinary(CLng(Param_Billing(135)))
                    If (Now - NewUsr.Billing.AgentLastConnectionTime).TotalDays > 60 Then
                        NewUsr.ActiveState.MSGtoSend.Clear()
                    End If
                End If

                If IsNumeric(Param_Billing(136)) Then
                    Try
                        NewUsr.Billing.WebAuthStarted = DateFromBinary(CLng(Param_Billing(136)))
                    Catch ex As Exception
                        ErrorToLog(ex, , False)
                    End Try
                End If
                Try
                    If IsNumeric(Param_Billing(137)) Then NewUsr.Billing.SyncMacAndIP = CBool(Param_Billing(137))
                    If IsNumeric(Param_Billing(138)) Then NewUsr.Billing.SyncMacAndIP_Adr = CInt(Param_Billing(138))
                    ' _LastActivityFromTikGUID is restored only for a user that field 35 marked as
                    ' connected during initial load.
                    If ConnectedByDef Then
                        If IsNumeric(Param_Billing(139)) Then NewUsr.ActiveState._LastActivityFromTikGUID = CLng(Param_Billing(139))
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If IsNumeric(Param_Billing(140)) Then NewUsr.Billing.ChangeTarifDate = DateFromBinary(CLng(Param_Billing(140)))
                    If IsNumeric(Param_Billing(141)) Then NewUsr.Billing._BlockedWithNoMoney = CBool(Param_Billing(141))
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try
                Try
                    ' Below CFG_VER2 25 the comma-separated day lists hold UNIX times converted
                    ' with DateFromUNIXtime; from 25 they hold day numbers converted with
                    ' DaysFromUNIXtime2018. Empty items from leading, trailing or doubled commas
                    ' are skipped.
                    If CFG_VER2 < 25 Then
                        For Each TDA As String In Param_Billing(142).Split(",")
                            If TDA.Length > 0 Then _
                                NewUsr.Billing.DaysInLastMonthWithNegativeBallance2.Add(DateFromUNIXtime(CLng(TDA)))
                        Next
                    Else
                        For Each TDA As String In Param_Billing(142).Split(",")
                            If TDA.Length > 0 Then _
                                NewUsr.Billing.DaysInLastMonthWithNegativeBallance2.Add(DaysFromUNIXtime2018(CInt(TDA)))
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    If CFG_VER2 < 25 Then
                        For Each TDA As String In Param_Billing(143).Split(",")
                            If TDA.Length > 0 Then NewUsr.Billing.DaysInLastMonthWithCurTariff.Add(DateFromUNIXtime(CLng(TDA)))
                        Next
                    Else
                        For Each TDA As String In Param_Billing(143).Split(",")
                            If TDA.Length > 0 Then NewUsr.Billing.DaysInLastMonthWithCurTariff.Add(DaysFromUNIXtime2018(CInt(TDA)))
                        Next

                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                Try
                    ' Only the old-format positive-balance list is deduplicated as it loads; the
                    ' newer format adds every item as read.
                    If CFG_VER2 < 25 Then
                        For Each TDA As String In Param_Billing(144).Split(",")
                            If TDA.Length > 0 Then
                                Dim DateID As Date = DateFromUNIXtime(CLng(TDA))
                                If NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(DateID) < 0 Then
                                    NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.Add(DateID)
                                End If

                            End If
                        Next
                    Else
                        For Each TDA As String In Param_Billing(144).Split(",")
                            If TDA.Length > 0 Then
                                NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.Add(DaysFromUNIXtime2018(CInt(TDA)))
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                If Param_Billing(145).Length > 0 Then
                    If IsNumeric(Param_Billing(145)) Then NewUsr.Billing.PersonalFeeWithServices = CBool(Param_Billing(145))
                End If

                If Param_Billing(146).Length > 0 Then
                    If IsNumeric(Param_Billing(146)) Then NewUsr.Billing.RealDelayedPayPrevStart = DateFromBinary(CLng(Param_Billing(146)))
                End If
                ' RealDelayedPayPrevStart is not left earlier than DelayedPayPrevStart: if field
                ' 146 gives an earlier date, or none, it is raised. For example a stored real
                ' start on the 3rd with a delayed-pay start on the 5th becomes the 5th.
                If (NewUsr.Billing.DelayedPayPrevStart - NewUsr.Billing.RealDelayedPayPrevStart).TotalSeconds > 0 Then
                    NewUsr.Billing.RealDelayedPayPrevStart = NewUsr.Billing.DelayedPayPrevStart
                End If


                If IsNumeric(Param_Billing(147)) Then NewUsr.Billing.PaymentMinutes = CInt(Param_Billing(147))

                If IsNumeric(Param_Billing(148)) Then NewUsr.Billing.PrevChangeTarifDate = DateFromBinary(CLng(Param_Billing(148)))
                NewUsr.Billing.SmotreshkaPass = Param_Billing(149)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                ' Field 150 is copied as text with no parsing, in its own Try.
                NewUsr.Billing.AdrCoords = Param_Billing(150)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' When the password read from field 149 is empty it falls back to the decrypted
                ' account password from field 115, which is why this step comes after both are
                ' loaded.
                If NewUsr.Billing.SmotreshkaPass.Length = 0 Then
                    NewUsr.Billing.SmotreshkaPass = NewUsr.Autorize.Pass
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try

                ' External account identifiers follow in fields 151 to 157; numeric ones are
                ' converted only after an IsNumeric check and the rest are copied as text, all in
                ' one Try.
                If IsNumeric(Param_Billing(151)) Then NewUsr.Billing.OmegaTVUserID = CInt(Param_Billing(151))
                If IsNumeric(Param_Billing(151)) Then NewUsr.Billing.OmegaTVStatusON = CBool(Param_Billing(152))
                NewUsr.Billing.OmegaTVactivationCode = Param_Billing(153)
                If IsNumeric(Param_Billing(154)) Then NewUsr.Billing.OmegaTVlastRetrActivationCode = DateFromBinary(CLng(Param_Billing(154)))
                If IsNumeric(Param_Billing(155)) Then NewUsr.Billing.TV24hUserID = CInt(Param_Billing(155))
                If IsNumeric(Param_Billing(156)) Then NewUsr.Billing.TV24hStatusON = CBool(Param_Billing(156))
                NewUsr.Billing.TV24hLogin = Param_Billing(157)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' Fields 158, 159 and 161 are converted only when non-empty; field 160 is not read
                ' here.
                If Param_Billing(158).Length > 0 Then NewUsr.Billing.UserWithoutDelayedFee = CBool(Param_Billing(158))
                If Param_Billing(159).Length > 0 Then NewUsr.Billing.TrinitY_UserID = CInt(Param_Billing(159))
                If Param_Billing(161).Length > 0 Then NewUsr.Billing.SetCreditCashierGUID = CLng(Param_Billing(161))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' EarlyActivatedServices is cleared first so it holds exactly the GUIDs in field
                ' 162, which are separated by a single "|" with empty items skipped.
                NewUsr.Billing.EarlyActivatedServices.Clear()
                For Each EVGUID As String In Param_Billing(162).Split("|")
                    If Not String.IsNullOrEmpty(EVGUID) Then
                        NewUsr.Billing.EarlyActivatedServices.Add(CLng(EVGUID))
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                If Not String.IsNullOrEmpty(Param_Billing(163)) Then NewUsr.Billing.SMSFirstSend_ByMoney = CBool(Param_Billing(163))
                If Not String.IsNullOrEmpty(Param_Billing(164)) Then NewUsr.Billing.SMSSecondSend_ByMoney = CBool(Param_Billing(164))
                ' Per-service personal fee overrides in field 166 are separated by "*", with "~"
                ' between service GUID, amount, algorithm, plane-disable flag and binary disable
                ' time. An entry with fewer than five parts is skipped and a malformed one is
                ' logged without affecting the rest.
                For Each SerLimit As String In Param_Billing(166).Split("*")
                    Try
                        Dim SRV() As String = SerLimit.Split("~")
                        If SRV.Length >= 5 Then
                            Dim NewServicePFLimits As User.BillingInfo.ServicesPersonalFee =
                                New User.BillingInfo.ServicesPersonalFee(CLng(SRV(0)), CSng(SRV(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                                         CType(CInt(SRV(2)), CurServiceInfo.PersonalFeeAlgoritmType),
                                                                         CBool(SRV(3)), DateFromBinary(CLng(SRV(4))))
                            If Not IsNothing(NewServicePFLimits) Then NewUsr.Billing.ServicesWithPersonalFee.Add(NewServicePFLimits)
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                NewUsr.Billing.HotSpotIP = Param_Billing(167)
                NewUsr.Billing.WAN_Interface = Param_Billing(168)
                If IsNumeric(Param_Billing(169)) Then NewUsr.Billing.NoReadDBmoneyOnStartup = CBool(Param_Billing(169))
                NewUsr.Billing.OmegaTVplaylistURL = Param_Billing(170)

                If IsNumeric(Param_Billing(171)) Then NewUsr.Billing.UserSideID = CLng(Param_Billing(171))
                If IsNumeric(Param_Billing(172)) Then NewUsr.Billing.LastPortPayDate = DateFromBinary(CLng(Param_Billing(172)))

                ' ReservStartsPerYear is cleared and reloaded from the comma-separated day numbers
                ' in field 173.
                NewUsr.Billing.ReservStartsPerYear.Clear()
                For Each RS As String In Param_Billing(173).Split(",")
                    If RS.Length > 0 Then
                        NewUsr.Billing.ReservStartsPerYear.Add(DaysFromUNIXtime2018(CInt(RS)))
                    End If
                Next

                If IsNumeric(Param_Billing(174).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then NewUsr.Billing.prevPersonalFee = CSng(Param_Billing(174).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                If IsNumeric(Param_Billing(175)) Then NewUsr.Billing.prevPersonalFeeAlgoritm = CType(CInt(Param_Billing(175)), User.BillingInfo.PersonalFeeOrCreditAlgoritmType)
                If IsNumeric(Param_Billing(176)) Then NewUsr.Billing.prevPersonalFeePlaneDisable = CBool(Param_Billing(176))
                If IsNumeric(Param_Billing(177)) Then NewUsr.Billing.PersonalFeeAutomaticChanged = CBool(Param_Billing(177))
                If IsNumeric(Param_Billing(178)) Then NewUsr.Billing.ProstoTV_UserID = CInt(Param_Billing(178))
                If IsNumeric(Param_Billing(179)) Then NewUsr.Billing.MegogoTV_UserID = CInt(Param_Billing(179))
                NewUsr.Billing.ProstoTV_UserPassword = Param_Billing(180)
                NewUsr.Billing.MegogoLogin = Param_Billing(181)
                NewUsr.Billing.MegogoPassword = Param_Billing(182)
                Try
                    Dim ProUic As Integer = 0
                    ' The account list in field 183 is synchronised in place: entries separated by
                    ' "/\" with parts separated by "*" overwrite existing items by position, add
                    ' new items when the list is shorter, and surplus items are removed
                    ' afterwards. For example an existing list of three and two valid entries
                    ' overwrites the first two and removes the third. An entry with fewer than
                    ' three parts does not advance ProUic.
                    For Each ProUsr As String In Split(Param_Billing(183), "/\")
                        Dim SRV() As String = ProUsr.Split("*")
                        If SRV.Length > 2 Then
                            If ProUic >= NewUsr.Billing.ProstoUsers.Count Then
                                NewUsr.Billing.ProstoUsers.Add(New User.BillingInfo.ProstoUserInfo(SRV(0), SRV(1), SRV(1)))
                            Else
                                NewUsr.Billing.ProstoUsers(ProUic).ID = SRV(0)
                                NewUsr.Billing.ProstoUsers(ProUic).Login = SRV(1)
                                NewUsr.Billing.ProstoUsers(ProUic).Password = SRV(2)
                            End If
                            ProUic += 1
                        End If
                    Next

                    If ProUic < NewUsr.Billing.ProstoUsers.Count Then
                        NewUsr.Billing.ProstoUsers.RemoveRange(ProUic, NewUsr.Billing.ProstoUsers.Count - ProUic)
                    End If

                    NewUsr.Billing.ProstoPlaylist.Clear()
                    ' The playlist is cleared and rebuilt from field 184, entries separated by
                    ' "~~" and parts by "**"; an entry whose second part is three characters or
                    ' shorter is skipped.
                    For Each ProLst As String In Split(Param_Billing(184), "~~")
                        Dim SRV() As String = Split(ProLst, "**")
                        If SRV.Length > 1 Then
                            If SRV(1).Length > 3 Then
                                NewUsr.Billing.ProstoPlaylist.Add(New User.BillingInfo.ProstoPlaylistInfo(SRV(0), SRV(1)))
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

                If IsNumeric(Param_Billing(185)) Then NewUsr.Billing.TelegramUserID = CLng(Param_Billing(185))
                If IsNumeric(Param_Billing(186)) Then NewUsr.Billing.TelegramGoodUser = CBool(Param_Billing(186))
                If IsNumeric(Param_Billing(187)) Then NewUsr.Billing.PersonalFeeDayOfMonth = CInt(Param_Billing(187))
                ' StartedDate2 and StopedDate2 are read from CFG_VER2 69 on; older saves copy the
                ' StartDate and StopedDate already loaded.
                If CFG_VER2 >= 69 Then
                    If IsNumeric(Param_Billing(188)) Then NewUsr.Billing.StartedDate2 = DateFromBinary(CLng(Param_Billing(188)))
                    If IsNumeric(Param_Billing(189)) Then NewUsr.Billing.StopedDate2 = DateFromBinary(CLng(Param_Billing(189)))
                Else
                    NewUsr.Billing.StartedDate2 = NewUsr.Billing.StartDate
                    NewUsr.Billing.StopedDate2 = NewUsr.Billing.StopedDate
                End If

                If IsNumeric(Param_Billing(190)) Then NewUsr.Billing.DenyWEBaccess = CBool(Param_Billing(190))

                If IsNumeric(Param_Billing(191)) Then NewUsr.Billing.PersonalFeeDayOfMonthChangeDate = DateFromBinary(CLng(Param_Billing(191)))
                If IsNumeric(Param_Billing(192)) Then NewUsr.Billing.StopedByDates = CBool(Param_Billing(192))
                If IsNumeric(Param_Billing(193)) Then NewUsr.Billing.FriendlyAccessLastStarted = DateFromBinary(CLng(Param_Billing(193)))

                ' FriendlyAccessStartLog is cleared and rebuilt from the semicolon-separated
                ' binary dates in field 194, skipping non-numeric items.
                NewUsr.Billing.FriendlyAccessStartLog.Clear()
                For Each FriendlyPeriod As String In Param_Billing(194).Split(";")
                    If IsNumeric(FriendlyPeriod) Then
                        NewUsr.Billing.FriendlyAccessStartLog.Add(DateFromBinary(CLng(FriendlyPeriod)))
                    End If
                Next

                If IsNumeric(Param_Billing(196)) Then NewUsr.Billing.LastConnected = DateFromUNIXtime(CLng(Param_Billing(196)))
                If IsNumeric(Param_Billing(197)) Then NewUsr.Billing.LastDisconnected = DateFromUNIXtime(CLng(Param_Billing(197)))
                If IsNumeric(Param_Billing(198)) Then NewUsr.Billing.ReLoginPAPhotspot = CBool(Param_Billing(198))
                ' IP-and-pool entries in field 199 are separated by "^". Two "~" parts bind the
                ' entry to the first address's GUID, while three parts carry the address GUID as
                ' the third part. Any other shape is ignored, and exceptions here are swallowed
                ' without logging.
                For Each IpAndPool As String In Param_Billing(199).Split("^")
                    Try
                        Dim ipandpP As String() = IpAndPool.Split("~")
                        If ipandpP.Length = 2 Then
                            If IsNumeric(ipandpP(0)) And IsNumeric(ipandpP(1)) Then
                                Dim IPandPObj As User.BillingInfo.IPandPoolInfo = New User.BillingInfo.IPandPoolInfo(CInt(ipandpP(0)), CLng(ipandpP(1)), NewUsr.Autorize.IP_MAC(0).GUID)
                                If Not IsNothing(IPandPObj) Then
                                    NewUsr.Billing.IPandPool.Add(IPandPObj)
                                End If
                            End If
                        ElseIf ipandpP.Length = 3 Then
                            If IsNumeric(ipandpP(0)) And IsNumeric(ipandpP(1)) And IsNumeric(ipandpP(2)) Then
                                Dim IPandPObj As User.BillingInfo.IPandPoolInfo = New User.BillingInfo.IPandPoolInfo(CInt(ipandpP(0)), CLng(ipandpP(1)), CLng(ipandpP(2)))
                                If Not IsNothing(IPandPObj) Then
                                    NewUsr.Billing.IPandPool.Add(IPandPObj)
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
                If IsNumeric(Param_Billing(200)) Then NewUsr.Billing.IPTVPORTAL_UserID = CInt(Param_Billing(200))
                If IsNumeric(Param_Billing(201)) Then NewUsr.Billing.Sweet_UserID = CInt(Param_Billing(201))
                NewUsr.Billing.IPTVPORTAL_UserLogin = Param_Billing(202)
                NewUsr.Billing.IPTVPORTAL_UserPassword = Param_Billing(203)
                Param_Billing(204) = Param_Billing(204).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(204)) Then NewUsr.Billing.RecomendedPay = CSng(Param_Billing(204))
                If IsNumeric(Param_Billing(205)) Then NewUsr.Billing.PersonalFeeDisableAtTariffChanged = CBool(Param_Billing(205))
                If IsNumeric(Param_Billing(206)) Then NewUsr.Billing.PersonalCreditDisableAtTariffChanged = CBool(Param_Billing(206))
                If IsNumeric(Param_Billing(207)) Then NewUsr.Billing.PaysCountInCurTariff = CInt(Param_Billing(207))
                If IsNumeric(Param_Billing(208)) Then NewUsr.Billing.OfertaAccepted = CBool(Param_Billing(208))
                If IsNumeric(Param_Billing(209)) Then NewUsr.Billing.DelayedFeeBlockReason = CType(CInt(Param_Billing(209)), DelayedFeeBlockReasonInfo)
                ' A numeric field 210 is stored as _MoneyAccount, and the account object is looked
                ' up through FindMoneyAccountFromGUID only when that value is negative.
                If IsNumeric(Param_Billing(210)) Then
                    NewUsr.Billing._MoneyAccount = CLng(Param_Billing(210))
                    If NewUsr.Billing._MoneyAccount < 0 Then
                        NewUsr.Billing.MoneyAccountObj = FindMoneyAccountFromGUID(NewUsr.Billing._MoneyAccount)
                    End If
                End If
                If IsNumeric(Param_Billing(211)) Then NewUsr.Ind = CInt(Param_Billing(211))

                Param_Billing(212) = Param_Billing(212).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(212)) Then NewUsr.Billing.MoneyBeforeSetAccount = CSng(Param_Billing(212))

                For Each TDA As String In Param_Billing(213).Split(",")
                    If TDA.Length > 0 Then _
                        NewUsr.Billing.DaysInLastMonthWithNetActivity.Add(DaysFromUNIXtime2018(CInt(TDA)))
                Next
                If IsNumeric(Param_Billing(214)) Then NewUsr.Billing.SendToTelegram = CBool(Param_Billing(214))
                If IsNumeric(Param_Billing(215)) Then NewUsr.Billing.DalnevelUploaded = CBool(Param_Billing(215))
                NewUsr.Billing.Wink_UserName = Param_Billing(216)
                NewUsr.Billing.Wink_OTTcode = Param_Billing(217)
                ' PaysCountInCurTariff2 is read from CFG_VER2 92 on; older saves copy
                ' PaysCountInCurTariff.
                If CFG_VER2 >= 92 Then
                    If IsNumeric(Param_Billing(218)) Then NewUsr.Billing.PaysCountInCurTariff2 = CInt(Param_Billing(218))
                Else
                    NewUsr.Billing.PaysCountInCurTariff2 = NewUsr.Billing.PaysCountInCurTariff
                End If
                If IsNumeric(Param_Billing(219)) Then NewUsr.Billing.NoBalanceThisUser = CBool(Param_Billing(219))
                If IsNumeric(Param_Billing(220)) Then NewUsr.Billing.PayWithAdminsChangeTarif2 = CBool(Param_Billing(220))
                If IsNumeric(Param_Billing(221)) Then NewUsr.Billing.NeedToUpdateRecomendations = CBool(Param_Billing(221))
                If IsNumeric(Param_Billing(222)) Then NewUsr.Billing.PrevProcessedDate = DateFromBinary(CLng(Param_Billing(222)))
                Param_Billing(223) = Param_Billing(223).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(223)) Then NewUsr.Billing.LastFeeSize = CSng(Param_Billing(223))
                Param_Billing(224) = Param_Billing(224).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                If IsNumeric(Param_Billing(224)) Then NewUsr.Billing.LastFeeSize2 = CSng(Param_Billing(224))
                If IsNumeric(Param_Billing(225)) Then NewUsr.Billing.UserWithoutAutoWebEnter = CBool(Param_Billing(225))
                If IsNumeric(Param_Billing(226)) Then NewUsr.Billing.OnlySMS = CBool(Param_Billing(226))
                If IsNumeric(Param_Billing(227)) Then NewUsr.Billing.NextTariffAtPayTime = CBool(Param_Billing(227))
                If IsNumeric(Param_Billing(228)) Then NewUsr.Billing.AfterBlockMonthPaymentNeeded = CBool(Param_Billing(228))
                If IsNumeric(Param_Billing(229)) Then NewUsr.Billing.LastCheckReturnFromBlockTariff = DateFromBinary(CLng(Param_Billing(229)))
                If IsNumeric(Param_Billing(230)) Then NewUsr.Billing.LastPersonalFeeChanged = DateFromBinary(CLng(Param_Billing(230)))
                If IsNumeric(Param_Billing(231)) Then NewUsr.Billing.PersonalCreditChangedDate = DateFromBinary(CLng(Param_Billing(231)))
                If IsNumeric(Param_Billing(232)) Then NewUsr.Billing.FriendlyAccessPrevPeriod = CInt(Param_Billing(232))
                If IsNumeric(Param_Billing(233)) Then NewUsr.Billing.LastFriendlyAccess = Param_Billing(233)
                ' For saves below CFG_VER2 98 the friendly-access period and GUID come from the
                ' tariff's FriendlyAccess settings, replacing fields 232 and 233. Because CFG_VER2
                ' defaults to 98, a caller that omits it skips this step.
                If CFG_VER2 < 98 Then
                    If Not IsNothing(NewUsr.Billing.Tarif.FriendlyAccess) Then
                        NewUsr.Billing.FriendlyAccessPrevPeriod = NewUsr.Billing.Tarif.FriendlyAccess.FriendlyPeriod
                        NewUsr.Billing.LastFriendlyAccess = NewUsr.Billing.Tarif.FriendlyAccess.GUID
                    End If
                End If
                ' For saves below CFG_VER2 95, AfterBlockMonthPaymentNeeded is worked out rather
                ' than only read: for a tariff that needs it and a user whose StatusON is False,
                ' one day's cost is negated, scaled to the current month for daily or divided
                ' tariffs, and added to Money and MyCredit. For example a day cost of 2 in a
                ' 30-day month gives -60; with Money 40 and MyCredit 10 the sum is -10, at most 0,
                ' so the flag is set.
                If CFG_VER2 < 95 Then
                    If NewUsr.Billing.Tarif.AfterBlockMonthPaymentNeeded Then
                        If Not NewUsr.Billing.StatusON Then
                            Dim DayCost As Single = -GetDayCost(NewUsr, False, False, False)
                            If NewUsr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or NewUsr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                                DayCost *= Date.DaysInMonth(Now.Year, Now.Month)
                            End If
                            ' The sum is rounded to two places with AwayFromZero in Decimal, so a
                            ' leftover such as 0.004 rounds to 0 and counts as no money.
                            Dim CurMoneyDecimal As Decimal = Math.Round(CDec(NewUsr.Billing.Money) + CDec(NewUsr.Billing.MyCredit) + CDec(DayCost), 2, MidpointRounding.AwayFromZero)
                            If CurMoneyDecimal <= CDec(0) Then
                                NewUsr.Billing.AfterBlockMonthPaymentNeeded = True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try

                For Each ServUsr As String In Split(Param_Billing(40), "/\")
                    If ServUsr.Length > 1 Then
                        Dim SerParams() As String = Split(ServUsr, "/*")
                        If SerParams.Length < 6 Then
                            ReDim Preserve SerParams(5)
                            SerParams(5) = DateToBinary(Date.Now)
                        End If
                        Dim SerGUID As Long = CLng(SerParams(0))
                        ' A service whose GUID is already in CurServices is skipped by jumping to
                        ' NexServs, so a GUID repeated in the field is loaded once.
                        For Each CurSer As CurServiceInfo In NewUsr.Billing.CurServices
                            If CurSer.DstGUID = SerGUID Then
                                GoTo NexServs
                            End If
                        Next
                        Try
                            ' Below Ver 144 the start date is text; from 144 it is a binary date.
                            Dim StartDate_ As Date = CDate(If(Ver < 144, SerParams(1), DateFromBinary(CLng(SerParams(1)))))
                            Dim EndDate_ As Date = Date.MaxValue
                            ' The end date stays Date.MaxValue unless part 2 is the text "False"
                            ' and the service still exists; then it is the next fee date BG_Fee
                            ' computes from the start date and the user's negative and positive
                            ' balance day lists, which is why those lists are loaded before this
                            ' loop.
                            If SerParams(2) = "False" Then
                                Dim Serv As Settings.CustomServiceInfo = FindServiceIndexFromGUID(SerParams(0))
                                If Not IsNothing(Serv) Then
                                    EndDate_ = BG_Fee.GetNextServiceFeeDateFromDate(NewUsr, Serv, StartDate_, NewUsr.Billing.DaysInLastMonthWithNegativeBallance2, NewUsr.Billing.DaysInLastMonthWithPositiveBallance2, False, Nothing)
                                End If
                            End If
                            Dim NewServ As CurServiceInfo = New CurServiceInfo(NewUsr, CLng(SerParams(0)), StartDate_, SerParams(2), CLng(SerParams(3)), DateFromBinary(CLng(SerParams(5))), "", EndDate_)

                            ' Parts 6 to 10 are read only from entries with more than ten parts,
                            ' and parts 11 to 14 are each checked separately, so shorter entries
                            ' keep the defaults of CurServiceInfo.
                            If SerParams.Length > 10 Then

                                NewServ.PersonalFee = Math.Round(CSng(SerParams(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero)
                                NewServ.PersonalFeeAlgoritm = CType(CInt(SerParams(7)), CurServiceInfo.PersonalFeeAlgoritmType)
                                NewServ.PersonalFeePlaneDisable = CBool(SerParams(8))
                                NewServ.PersonalFeeDisableTime = DateFromBinary(SerParams(9))
                                NewServ._BlockedWithNoMoney = CBool(SerParams(10))

                                If SerParams.Length > 11 Then
                                    If IsNumeric(SerParams(11)) Then NewServ.MinusOnPrevPay = CBool(SerParams(11))
                                End If
                                If SerParams.Length > 12 Then NewServ.Tag = SerParams(12)
                                If SerParams.Length > 13 AndAlso IsNumeric(SerParams(13)) Then
                                    NewServ.PersonalFeeDisableAtTariffChanged = CBool(SerParams(13))
                                End If
                                If SerParams.Length > 14 Then
                                    SerParams(14) = SerParams(14).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                    If IsNumeric(SerParams(14)) Then NewServ.StockMultiplier = CSng(SerParams(14))
                                End If
                            End If
                            ' In saves below CFG_VER2 35 personal service fees live only on the
                            ' service entry; each entry whose algorithm is not AsInService is
                            ' copied into ServicesWithPersonalFee to match the layout read from
                            ' field 166.
                            If CFG_VER2 < 35 Then
                                If NewServ.PersonalFeeAlgoritm <> CurServiceInfo.PersonalFeeAlgoritmType.AsInService Then
                                    Dim NewServicePF As User.BillingInfo.ServicesPersonalFee = New User.BillingInfo.ServicesPersonalFee(NewServ.DstGUID, NewServ.PersonalFee, NewServ.PersonalFeeAlgoritm, NewServ.PersonalFeePlaneDisable, NewServ.PersonalFeeDisableTime)
                                    If Not IsNothing(NewServicePF) Then NewUsr.Billing.ServicesWithPersonalFee.Add(NewServicePF)
                                End If
                            End If
                            NewUsr.Billing.CurServices.Add(NewServ)

                            ' During initial load each service's fee state is checked through
                            ' BG_Fee.CheckServiceFeeExist, and saves below CFG_VER2 23 first get
                            ' LastFeeDate set to the previous fee date before now. A service whose
                            ' DstService is missing skips both.
                            If Not MyParams.Initialized Then
                                Dim OrgSer As Settings.CustomServiceInfo = NewServ.DstService
                                If Not IsNothing(OrgSer) Then
                                    If CFG_VER2 < 23 Then
                                        NewServ.LastFeeDate = BG_Fee.GetPrevServiceFeeDateFromDate(NewUsr, OrgSer, Date.Now, False)
                                    End If
                                    BG_Fee.CheckServiceFeeExist(NewUsr, OrgSer, NewUsr.Billing.DaysInLastMonthWithNegativeBallance2, NewUsr.Billing.DaysInLastMonthWithPositiveBallance2, False, False, Date.MinValue, Nothing)
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
NexServs:
                    End If

                Next

            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Monthly limit fields are split on "||" and padded to 34 slots; fields 13 and 14
            ' default to 0 when not numeric because the constructor converts them with CLng. The
            ' constructor itself is outside a Try, so any other malformed numeric field ends the
            ' load with Nothing.
            Dim Param_MonthTrafLimits() As String = Split(MonthTrafLimits, "||")
            Dim Param_MonthTrafLimits_Count As Integer = Param_MonthTrafLimits.Length
            ReDim Preserve Param_MonthTrafLimits(33)
            For i2 As Integer = Param_MonthTrafLimits_Count To 33
                Param_MonthTrafLimits(i2) = ""
            Next
            If Not IsNumeric(Param_MonthTrafLimits(13)) Then
                Param_MonthTrafLimits(13) = 0
            End If
            If Not IsNumeric(Param_MonthTrafLimits(14)) Then
                Param_MonthTrafLimits(14) = 0
            End If
            NewUsr.MonthTrafLimits = New User.MonthLimits(Param_MonthTrafLimits(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), NewUsr, CLng(Param_MonthTrafLimits(5)), CLng(Param_MonthTrafLimits(6)), CSng(Param_MonthTrafLimits(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(Param_MonthTrafLimits(2)), CLng(Param_MonthTrafLimits(3)), CSng(Param_MonthTrafLimits(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(Param_MonthTrafLimits(11)), CLng(Param_MonthTrafLimits(13)), CLng(Param_MonthTrafLimits(14)))
            Try
                ' The current month start follows the usual date rule: text before Ver 68, binary
                ' from 68, with the decoder chosen at Ver 90.
                If Ver < 68 Then
                    NewUsr.MonthTrafLimits.CurMonthStart = CDate(Param_MonthTrafLimits(8))
                Else
                    NewUsr.MonthTrafLimits.CurMonthStart = If(Ver < 90, Date.FromBinary(Param_MonthTrafLimits(8)), DateFromBinary(Param_MonthTrafLimits(8)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' In saves before Ver 87 fields 7 and 9 hold month traffic and are moved onto the
                ' first address; later saves already loaded it per address from the billing
                ' section.
                If Ver < 87 Then
                    NewUsr.Autorize.IP_MAC(0).CurMonthTraffic = Param_MonthTrafLimits(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    NewUsr.Autorize.IP_MAC(0).CurMonthTrafficOut = Param_MonthTrafLimits(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Field 10 is converted outside a Try, so a non-Boolean value ends the load with
            ' Nothing.
            NewUsr.MonthTrafLimits.ResetTrafficOn1stDayInMonth = CBool(Param_MonthTrafLimits(10))
            ' Daily limits use the same layout as monthly limits with their own indexes: 34 padded
            ' slots, fields 14 and 15 defaulted to 0, and an unguarded constructor whose Boolean
            ' comes from field 12.
            Dim Param_DayTrafLimits() As String = Split(DayTrafLimits, "||")
            Dim Param_DayTrafLimits_Count As Integer = Param_DayTrafLimits.Length
            ReDim Preserve Param_DayTrafLimits(33)
            For i2 As Integer = Param_DayTrafLimits_Count To 33
                Param_DayTrafLimits(i2) = ""
            Next

            If Not IsNumeric(Param_DayTrafLimits(14)) Then
                Param_DayTrafLimits(14) = 0
            End If
            If Not IsNumeric(Param_DayTrafLimits(15)) Then
                Param_DayTrafLimits(15) = 0
            End If
            NewUsr.DayTrafLimits = New User.DayLimits(Param_DayTrafLimits(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), NewUsr, CLng(Param_DayTrafLimits(5)), CLng(Param_DayTrafLimits(6)), CSng(Param_DayTrafLimits(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CLng(Param_DayTrafLimits(2)), CLng(Param_DayTrafLimits(3)), CSng(Param_DayTrafLimits(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(Param_DayTrafLimits(12)), CLng(Param_DayTrafLimits(14)), CLng(Param_DayTrafLimits(14)))
            Try
                If Ver < 68 Then
                    NewUsr.DayTrafLimits.CurDayStart = CDate(Param_DayTrafLimits(8))
                Else
                    NewUsr.DayTrafLimits.CurDayStart = If(Ver < 90, Date.FromBinary(Param_DayTrafLimits(8)), DateFromBinary(Param_DayTrafLimits(8)))
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' As with month traffic, day traffic in fields 7 and 9 moves onto the first
                ' address only for saves before Ver 87.
                If Ver < 87 Then
                    NewUsr.Autorize.IP_MAC(0).CurDayTraffic = Param_DayTrafLimits(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    NewUsr.Autorize.IP_MAC(0).CurDayTrafficOut = Param_DayTrafLimits(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' The current day's money counters in fields 10 and 11 are taken only when
                ' numeric.
                If IsNumeric(Param_DayTrafLimits(10)) Then NewUsr.DayTrafLimits.CurDayMoney = CDec(Param_DayTrafLimits(10).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                If IsNumeric(Param_DayTrafLimits(11)) Then NewUsr.DayTrafLimits.CurDayFeeMoney = CDec(Param_DayTrafLimits(11).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' Personal info is split and padded to 78 slots, 0 to 77. Most of its values are
            ' stored encrypted and go through Crp.Decrypt as they are read.
            Dim Param_PersonalInfo() As String = Split(PersonalInfo, "||")
            Dim Param_PersonalInfo_Count As Integer = Param_PersonalInfo.Length
            ReDim Preserve Param_PersonalInfo(77)
            For i2 As Integer = Param_PersonalInfo_Count To 77
                Param_PersonalInfo(i2) = ""
            Next
            ' BirthDay defaults to 1 January 1900. Before CFG_VER2 8 the decrypted field 10 is a
            ' date string; from 8 it is a binary date, and a parse failure is swallowed so the
            ' default stays.
            Dim BirthDay As Date = #01/01/1900#
            Dim IfoDateDecrypt As String = Crp.Decrypt(Param_PersonalInfo(10), False)
            If CFG_VER2 < 8 Then
                If IsDate(IfoDateDecrypt) Then
                    BirthDay = CDate(IfoDateDecrypt)
                End If
            Else
                Try
                    If IfoDateDecrypt.Length > 0 Then BirthDay = DateFromBinary(CLng(IfoDateDecrypt))
                Catch ex As Exception

                End Try

            End If

            Dim FirstName As String = ""
            Dim LastName As String = ""
            Dim Otchestvo As String = ""

            ' Before CFG_VER2 10 the full name is one encrypted string in field 2, and ParseFIO
            ' splits it with element 0 as LastName, 1 as FirstName and 2 as Otchestvo; newer saves
            ' store the three parts separately in fields 29 to 31.
            If CFG_VER2 < 10 Then
                Dim FIO_fromOLD As String() = ParseFIO(Crp.Decrypt(Param_PersonalInfo(2), False))
                FirstName = FIO_fromOLD(1)
                LastName = FIO_fromOLD(0)
                Otchestvo = FIO_fromOLD(2)
            Else
                FirstName = Crp.Decrypt(Param_PersonalInfo(29), False)
                LastName = Crp.Decrypt(Param_PersonalInfo(30), False)
                Otchestvo = Crp.Decrypt(Param_PersonalInfo(31), False)
            End If

            Dim PasportN As String = ""
            Dim PasportData As Date = #01/01/1900#
            Dim PasportVid As String = ""
            Dim work As String = ""
            Dim homet As String = ""
            ' Before CFG_VER2 11 only the passport number exists, in field 6; newer saves carry
            ' number, binary date, issuer and two further encrypted values in fields 33 to 37, and
            ' the date stays 1 January 1900 when not numeric.
            If CFG_VER2 < 11 Then
                PasportN = Crp.Decrypt(Param_PersonalInfo(6), False)
            Else
                PasportN = Crp.Decrypt(Param_PersonalInfo(33), False)
                Dim PasportDStr As String = Crp.Decrypt(Param_PersonalInfo(34), False)
                If IsNumeric(PasportDStr) Then
                    PasportData = DateFromBinary(CLng(PasportDStr))
                End If
                PasportVid = Crp.Decrypt(Param_PersonalInfo(35), False)
                work = Crp.Decrypt(Param_PersonalInfo(36), False)
                homet = Crp.Decrypt(Param_PersonalInfo(37), False)
            End If


            ' Fields 59 and 60 go straight into CSng and CBool in the constructor below, so
            ' non-numeric values are replaced with 20 and 1 beforehand.
            Param_PersonalInfo(59) = Param_PersonalInfo(59).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If Not IsNumeric(Param_PersonalInfo(59)) Then
                Param_PersonalInfo(59) = 20
            End If
            If Not IsNumeric(Param_PersonalInfo(60)) Then
                Param_PersonalInfo(60) = 1
            End If
            ' The personal info constructor is not in a Try, so a failure here ends the load with
            ' Nothing; its last argument is True only while MyParams.Initialized is False.
            NewUsr.PersonalInfo = New User.PersonalInfo2("", Crp.Decrypt(Param_PersonalInfo(0), False), Crp.Decrypt(Param_PersonalInfo(9), False), Param_PersonalInfo(1), Crp.Decrypt(Param_PersonalInfo(3), False), Crp.Decrypt(Param_PersonalInfo(4), False), Param_PersonalInfo(5), "", Crp.Decrypt(Param_PersonalInfo(8), False), Crp.Decrypt(Param_PersonalInfo(7), False), BirthDay, Crp.Decrypt(Param_PersonalInfo(11), False), Crp.Decrypt(Param_PersonalInfo(12), False), Crp.Decrypt(Param_PersonalInfo(13), False), Crp.Decrypt(Param_PersonalInfo(14), False), Crp.Decrypt(Param_PersonalInfo(15), False), Crp.Decrypt(Param_PersonalInfo(16), False), Crp.Decrypt(Param_PersonalInfo(17), False), Crp.Decrypt(Param_PersonalInfo(18), False), Crp.Decrypt(Param_PersonalInfo(19), False), Crp.Decrypt(Param_PersonalInfo(20), False), NewUsr, Crp.Decrypt(Param_PersonalInfo(21), False), Crp.Decrypt(Param_PersonalInfo(22), False), Crp.Decrypt(Param_PersonalInfo(23), False), Crp.Decrypt(Param_PersonalInfo(24), False), Crp.Decrypt(Param_PersonalInfo(25), False), Crp.Decrypt(Param_PersonalInfo(26), False), FirstName, LastName, Otchestvo, PasportN, PasportData, PasportVid, work, homet, Crp.Decrypt(Param_PersonalInfo(38), False), Crp.Decrypt(Param_PersonalInfo(39), False), Crp.Decrypt(Param_PersonalInfo(40), False), Crp.Decrypt(Param_PersonalInfo(41), False), Crp.Decrypt(Param_PersonalInfo(51), False), CSng(Param_PersonalInfo(59)), CBool(Param_PersonalInfo(60)), Not MyParams.Initialized)
            Try
                If IsNumeric(Param_PersonalInfo(27)) Then NewUsr.PersonalInfo.PassportScanID = CInt(Param_PersonalInfo(27))
                If IsNumeric(Param_PersonalInfo(27)) Then NewUsr.PersonalInfo.Address2ScanID = CInt(Param_PersonalInfo(28))
            Catch ex As Exception
                ErrorToLog(ex, , False)
            End Try
            ' FIO_UP keeps an upper-case copy of FIO2 as the constructor produced it.
            NewUsr.PersonalInfo.FIO_UP = NewUsr.PersonalInfo.FIO2.ToUpper

            ' Numeric address component IDs in fields 42 to 48 fill AddressComponents slots 0 to
            ' 6; a non-numeric field leaves its slot unchanged.
            If IsNumeric(Param_PersonalInfo(42)) Then NewUsr.PersonalInfo.AddressComponents(0) = CLng(Param_PersonalInfo(42))
            If IsNumeric(Param_PersonalInfo(43)) Then NewUsr.PersonalInfo.AddressComponents(1) = CLng(Param_PersonalInfo(43))
            If IsNumeric(Param_PersonalInfo(44)) Then NewUsr.PersonalInfo.AddressComponents(2) = CLng(Param_PersonalInfo(44))
            If IsNumeric(Param_PersonalInfo(45)) Then NewUsr.PersonalInfo.AddressComponents(3) = CLng(Param_PersonalInfo(45))
            If IsNumeric(Param_PersonalInfo(46)) Then NewUsr.PersonalInfo.AddressComponents(4) = CLng(Param_PersonalInfo(46))
            If IsNumeric(Param_PersonalInfo(47)) Then NewUsr.PersonalInfo.AddressComponents(5) = CLng(Param_PersonalInfo(47))
            If IsNumeric(Param_PersonalInfo(48)) Then NewUsr.PersonalInfo.AddressComponents(6) = CLng(Param_PersonalInfo(48))
            If IsNumeric(Param_PersonalInfo(61)) Then NewUsr.PersonalInfo.ZIP_CODE = CLng(Param_PersonalInfo(61))


            ' Custom fields in field 49 are separated by "/\"; inside an entry "#SPR#" stands for
            ' "/\" and is restored after the outer split, then "~~" separates the field ID from
            ' its encrypted value. Fields is cleared first, and each entry has its own Try so a
            ' bad one is logged and skipped.
            NewUsr.PersonalInfo.Fields.Clear()
            Dim FieldsIDglobalUser As New List(Of Long)
            For Each Fields As String In Split(Param_PersonalInfo(49), "/\")
                Try
                    Dim SingleProperty() As String = Split(Fields.Replace("#SPR#", "/\"), "~~")
                    If SingleProperty.Length > 1 Then
                        Try
                            ' The field type comes from FindFieldTypeFromXML; when that gives
                            ' Unknown, the definition is looked up with FindFields and, if found,
                            ' its type is used and a new FieldsAndTypesInfo pairing is added to
                            ' MyParams.FieldsAndTypes. A field whose type stays Unknown is not
                            ' loaded.
                            Dim FileType As FieldTypeInfo = FindFieldTypeFromXML(CLng(SingleProperty(0)))
                            If FileType = FieldTypeInfo.Unknown Then
                                Dim FoundFlagType As Settings.Fields = FindFields(CLng(SingleProperty(0)))
                                If Not IsNothing(FoundFlagType) Then
                                    FileType = FoundFlagType.FieldType
                                    Dim NewFieldOrType As New Settings.FieldsAndTypesInfo(FileType, FoundFlagType.GUID)
                                    If Not IsNothing(NewFieldOrType) Then
                                        MyParams.FieldsAndTypes.Add(NewFieldOrType)
                                    End If
                                End If
                            End If
                            If FileType <> FieldTypeInfo.Unknown Then
                                ' Saves below CFG_VER2 86 can repeat a field ID;
                                ' FieldsIDglobalUser records the IDs seen so far and a repeat
                                ' jumps to nextf, so only the first occurrence is kept.
                                If CFG_VER2 < 86 Then
                                    If IsNumeric(SingleProperty(0)) Then
                                        If FieldsIDglobalUser.IndexOf(CLng(SingleProperty(0))) > -1 Then
                                            GoTo nextf
                                        Else
                                            FieldsIDglobalUser.Add(CLng(SingleProperty(0)))
                                        End If
                                    End If
                                End If
                                Dim FieldSingleValue As Object = ""
                                Dim FieldSingleSpeed As Settings.SpeedFieldInfo = Nothing
                                Dim FieldSingleTraf As Settings.TrafficFieldInfo = Nothing
                                ' The decrypted value is converted by type: text-like types stay
                                ' strings, numbers become Decimal after separator normalisation,
                                ' dates are binary, flags are Integer, and Master values are "||"
                                ' pairs turned into a GUID and a text.
                                Select Case FileType
                                    Case FieldTypeInfo.TextValue, FieldTypeInfo.ListValue,
                            FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                                        FieldSingleValue = Crp.Decrypt(SingleProperty(1), False)
                                    Case FieldTypeInfo.NumValue
                                        FieldSingleValue = CDec(Crp.Decrypt(SingleProperty(1), False).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    Case FieldTypeInfo.DateValue
                                        FieldSingleValue = DateFromBinary(CLng(Crp.Decrypt(SingleProperty(1), False)))
                                    Case FieldTypeInfo.FlagValue
                                        FieldSingleValue = CInt(Crp.Decrypt(SingleProperty(1), False))
                                    Case FieldTypeInfo.Master
                                        FieldSingleValue = Crp.Decrypt(SingleProperty(1), False)
                                        Dim fsA() As String = Split(FieldSingleValue, "||")
                                        FieldSingleValue = New Object() {CLng(fsA(0)), fsA(1)}
                                    ' File, Stock, Traffic and Speed values are "||" lists whose
                                    ' length is checked before use, and a list of the wrong length
                                    ' leaves FieldSingleValue as "". A two-part Stock value gets a
                                    ' multiplier of 1, for example "name||42" becomes name, 42, 1.
                                    Case FieldTypeInfo.File, FieldTypeInfo.Stock,
                                        FieldTypeInfo.Traffic, FieldTypeInfo.Speed
                                        Dim FileStr() As String = Split(Crp.Decrypt(SingleProperty(1), False), "||")

                                        Select Case FileType
                                            Case FieldTypeInfo.Stock
                                                If FileStr.Length = 3 Then
                                                    FileStr(2) = FileStr(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                    If IsNumeric(FileStr(1)) And IsNumeric(FileStr(2)) Then
                                                        FieldSingleValue = New Object() {FileStr(0), CLng(FileStr(1)), CDec(FileStr(2))}
                                                    End If
                                                ElseIf FileStr.Length = 2 Then
                                                    If IsNumeric(FileStr(1)) Then
                                                        FieldSingleValue = New Object() {FileStr(0), CLng(FileStr(1)), CDec(1)}
                                                    End If
                                                End If
                                            Case FieldTypeInfo.File
                                                If FileStr.Length = 2 Then
                                                    If IsNumeric(FileStr(1)) Then
                                                        FieldSingleValue = New Object() {FileStr(0), CLng(FileStr(1))}
                                                    End If
                                                End If
                                            Case FieldTypeInfo.Traffic
                                                ' Traffic and Speed keep a one-element string array
                                                ' as their plain value and put their numbers into
                                                ' TrafField or SpeedField, which are attached to the
                                                ' field right after it is constructed.
                                                If FileStr.Length = 6 Then
                                                    If IsNumeric(FileStr(1)) Then
                                                        FieldSingleValue = New String() {""}
                                                        FieldSingleTraf = New Settings.TrafficFieldInfo(CULng(FileStr(0)), CULng(FileStr(1)), CULng(FileStr(2)), CULng(FileStr(3)), CULng(FileStr(4)), CULng(FileStr(5)))
                                                    End If
                                                End If
                                            Case FieldTypeInfo.Speed
                                                If FileStr.Length = 5 Then
                                                    If IsNumeric(FileStr(1)) Then
                                                        FieldSingleValue = New String() {""}
                                                        FieldSingleSpeed = New Settings.SpeedFieldInfo(DateFromBinary(CLng(FileStr(0))), DateFromBinary(CLng(FileStr(1))), CULng(FileStr(2)), CULng(FileStr(3)), CULng(FileStr(4)), CULng(FileStr(5)))
                                                    End If
                                                End If

                                        End Select
                                End Select
                                Dim NewField As New User.PersonalInfo2.FieldsAndValues(CLng(SingleProperty(0)), FieldSingleValue, FileType)
                                NewField.SpeedField = FieldSingleSpeed
                                NewField.TrafField = FieldSingleTraf
                                NewUsr.PersonalInfo.Fields.Add(NewField)
                            End If
nextf:
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , False)
                End Try
            Next
            NewUsr.PersonalInfo.ShortAddress = Crp.Decrypt(Param_PersonalInfo(50), False)
            ' Encrypted address component texts in fields 52 to 58 fill AddressComponentsStr slots
            ' 0 to 6.
            For i As Integer = 52 To 58
                NewUsr.PersonalInfo.AddressComponentsStr(i - 52) = Crp.Decrypt(Param_PersonalInfo(i), False)
            Next
            If Param_PersonalInfo.Length > 32 Then
                ' Field 32 holds the user's file list, which AddFilesToObj adds to UserFiles.
                AddFilesToObj(NewUsr.PersonalInfo.UserFiles, Param_PersonalInfo(32))
            End If
            Try
                ' Time-billing data is split on "/\" and stored, then TimeBill is called with that
                ' data together with the 24-hour speed, priority, comment and usage members of
                ' TimeBilling.
                NewUsr.Billing.TimeBilling.TimeBillingData = Split(TimeBillingData, "/\")
                TimeBill(NewUsr.Billing.TimeBilling.TimeBillingData, NewUsr.Billing.TimeBilling.TopRx24h, NewUsr.Billing.TimeBilling.TopTx24h, NewUsr.Billing.TimeBilling.Priority24h, NewUsr.Billing.TimeBilling.Comment24h, NewUsr.Billing.TimeBilling.Useds, False, False)

            Catch ex As Exception
                ErrorToLog(ex, , False)
            End Try
            ' Events are enabled again and NoAddUsrToTarifArray is cleared now that all sections
            ' exist, before the fee steps below run.
            NewUsr.NoEvents = False
            NewUsr.Billing.NoAddUsrToTarifArray = False
            ' During initial load a fee date more than one day ahead of now is pulled back to
            ' today, for example a FeeDate three days out becomes today and FeeTime becomes today
            ' as well.
            If Not MyParams.Initialized Then
                If (NewUsr.Billing.FeeDate - Now).TotalDays > 1 Then
                    NewUsr.Billing.FeeDate = Date.Today
                    NewUsr.Billing.FeeTime = Date.Today
                End If

                ' Saves below CFG_VER2 23 rebuild FeeTime as midnight of the fee date plus
                ' FeeDivSecs seconds; for example FeeDivSecs 3600 gives 01:00 on the fee day.
                If CFG_VER2 < 23 Then
                    NewUsr.Billing.FeeTime = CDate(NewUsr.Billing.FeeDate.Date.AddSeconds(NewUsr.Billing.FeeDivSecs))
                End If

                ' Saves below CFG_VER2 22 mark the user BlockedWithNoMoney when the tariff blocks
                ' without funds and Money is below the tariff's DayCost.
                If CFG_VER2 < 22 Then
                    If NewUsr.Billing.Tarif.BlockIfNoMoneyToPay And NewUsr.Billing.Money < NewUsr.Billing.Tarif.DayCost Then
                        NewUsr.Billing.BlockedWithNoMoney = True
                    End If
                End If

                ' InitFee runs only during initial load and only for users that are not removed,
                ' after every date and list above is in place.
                If Not NewUsr.Billing.IsRemoved Then InitFee(NewUsr, CFG_VER2)
            End If

            ' Saves below CFG_VER2 31 drop the fee date itself from both balance day lists,
            ' scanning backwards so RemoveAt does not shift items still to be visited.
            If CFG_VER2 < 31 Then
                For TDAi As Integer = NewUsr.Billing.DaysInLastMonthWithNegativeBallance2.Count - 1 To 0 Step -1
                    If NewUsr.Billing.DaysInLastMonthWithNegativeBallance2(TDAi) = NewUsr.Billing.FeeDate Then
                        NewUsr.Billing.DaysInLastMonthWithNegativeBallance2.RemoveAt(TDAi)
                    End If
                Next
                For TDAi As Integer = NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.Count - 1 To 0 Step -1
                    If NewUsr.Billing.DaysInLastMonthWithPositiveBallance2(TDAi) = NewUsr.Billing.FeeDate Then
                        NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.RemoveAt(TDAi)
                    End If
                Next
            End If
            ' For saves below CFG_VER2 45, a user whose Money is at or below minus MyCredit loses
            ' the fee date from the positive-balance list unless the following day is also listed.
            ' For example Money -10 with MyCredit 10 qualifies, since -10 is not above -10.
            If CFG_VER2 < 45 Then
                If NewUsr.Billing.Money <= -NewUsr.Billing.MyCredit Then
                    If NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(NewUsr.Billing.FeeDate) > -1 And _
                        NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.IndexOf(NewUsr.Billing.FeeDate.AddDays(1)) < 0 Then
                        NewUsr.Billing.DaysInLastMonthWithPositiveBallance2.Remove(NewUsr.Billing.FeeDate)
                    End If
                End If
            End If
            ' Saves below CFG_VER2 55 start LastPortPayDate at the fee date.
            If CFG_VER2 < 55 Then NewUsr.Billing.LastPortPayDate = NewUsr.Billing.FeeDate
            ' Each section still missing gets an empty default so the final check can pass: an
            ' authorization block with no addresses, zeroed billing and limits, and blank personal
            ' info.
            If IsNothing(NewUsr.Autorize) Then
                Dim EmptyIP_MAC_List As New List(Of Settings.IP_MAC_Info)
                NewUsr.Autorize = New User.AutorizeSettings("", "", "", EmptyIP_MAC_List, "", "", "", False, "any", -1, NewUsr)
            End If
            If IsNothing(NewUsr.Billing) Then
                NewUsr.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0, 0, False, 0, 0, 8, False, 0, 0, Date.MinValue, Date.MinValue, NewUsr)
            End If
            If IsNothing(NewUsr.MonthTrafLimits) Then
                NewUsr.MonthTrafLimits = New User.MonthLimits(0, NewUsr, 0, 0, 0, 0, 0, 8, False, 0, 0)
            End If
            If IsNothing(NewUsr.DayTrafLimits) Then
                NewUsr.DayTrafLimits = New User.DayLimits(0, NewUsr, 0, 0, 0, 0, 0, 8, False, 0, 0)
            End If
            If IsNothing(NewUsr.PersonalInfo) Then
                NewUsr.PersonalInfo = New User.PersonalInfo2("", "", "", "", "", "", "", "", "", "7", #01/01/1900#, "",
                                                             "", "", "", "", "", "", "", "", "", NewUsr, "",
                         "", "", "", "", "", "", "", "", "", #01/01/1900#, "", "", "", "", "", "", "", "", 20, True, True)
            End If
            ' ActiveState.MyGUID is generated with a new Guid only when the loaded user has none.
            If NewUsr.ActiveState.MyGUID.Length = 0 Then NewUsr.ActiveState.MyGUID = System.Guid.NewGuid.ToString

            NewUsr.FullCreated = True
            ' The user is returned only when all six sections exist; otherwise, or after any
            ' exception that reaches the outer Catch, control falls through to return Nothing.
            If Not IsNothing(NewUsr.ActiveState) And Not IsNothing(NewUsr.Autorize) And Not IsNothing(NewUsr.Billing) And Not IsNothing(NewUsr.DayTrafLimits) And Not IsNothing(NewUsr.MonthTrafLimits) And Not IsNothing(NewUsr.PersonalInfo) Then
                Return NewUsr
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
