' Rebuilds a Tariff from one delimited string, and looks up a client's personal-data field by the
' GUID of its parent field. GetTarifFromString2 splits the string on ChrW(3) into fields read by
' fixed position. Several of those fields are split again on "||", "**" or "/|\" into sub-records.
' It creates the Tariff first so that each settings object it builds can be given a reference to
' it, then attaches those objects to it at the end. Both methods catch every exception, pass it to
' ErrorToLog and return Nothing, so callers must test the result for Nothing.
Imports System.Runtime.ConstrainedExecution
Imports System.Runtime.InteropServices
Imports Ionic.Zip

Partial Public Class API

    ''' <summary>
    ''' Scans Fields from the last index down to 0 and returns the first field whose
    ''' _ParentField.GUID equals GUID, so among duplicates the highest-indexed one wins. Returns
    ''' Nothing when nothing matches. Any exception, for example PersonalData being Nothing or a
    ''' field with no _ParentField, also returns Nothing and ends the whole search.
    ''' </summary>
    Public Function FindFieldInUser(PersonalData As Client.PersonalDataInfo, GUID As Int64) As Client.PersonalDataInfo.FieldInfo
        Try
            For n = PersonalData.Fields.Count - 1 To 0 Step -1
                Dim Field = PersonalData.Fields.Item(n)
                If Field._ParentField.GUID = GUID Then
                    Return Field
                End If
            Next
            Return Nothing

        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses the tariff string by position. Indices up to 99 are read without a length check, so a
    ''' string with fewer than 100 fields throws and the method returns Nothing. Indices 104 and 105
    ''' are optional. Any CBool, CInt, CLng, CSng or CDec conversion that fails on its field also
    ''' aborts the whole parse.
    ''' </summary>
    Friend Function GetTarifFromString2(ByVal TarifString As String) As Tariff

        Try
            Dim Name, Note, Serialized As String
            Name = ""
            Note = ""
            Serialized = ""
            Dim UpLoadSpeedMax, DownLoadSpeedMax As Single
            UpLoadSpeedMax = 0
            DownLoadSpeedMax = 0
            ' These defaults only survive for values that are never read from the string or are
            ' read conditionally below; every other local is overwritten by a positional field.
            Dim Days As Integer = 999
            Dim PayIfstopedDays As Integer = 0
            Dim UpLoadSpeedBlock, DownloadSpeedBlock As String
            UpLoadSpeedBlock = ""
            DownloadSpeedBlock = ""
            Dim TPreFixIn As Single = 0
            Dim DefaultType As Integer = 0
            Dim TPreFixOut As Single = 0
            Dim TarifficationType As Integer = 1
            Dim TarifficationPeriod As Integer = 0
            Dim TarifficationMonthPeriod As Integer = 0
            Dim CreditBlock As Boolean = False
            Dim CollectorSpeed As Single = 10
            Dim AutoBlockDeny As Boolean = True
            Dim PortFeeType As PartialFeeTypeInfo = PartialFeeTypeInfo.Always
            Dim PortFeeMaxDays As Integer = 15
            Dim VoucherCode As Boolean = False
            Dim PayIfStopedType As Integer = 0
            Dim AccountReminder As Integer = 1
            Dim FirstLimit As Boolean = False
            Dim SecondLimit As Boolean = False
            Dim FirstLimitSt As Boolean = False
            Dim SecondLimitSt As Boolean = False
            Dim FirstLowSpeed As Boolean = False
            Dim CheckFirstLimitTime As String = "00:00"
            Dim SpeedBlocked As Single = 0
            Dim SpeedBlockedType As Integer = 0
            Dim FreeMbytes As Single = 0
            Dim FreeTime As Long = 0
            Dim TurboLimit As Single = 30
            Dim EndTarifRecalculation As Boolean = False
            Dim UseBlockTariff As Boolean = True
            Dim SimpleQueueParent As String = ""
            Dim GracePeriod As Integer = 0
            Dim NoPayAtLastDays As Single = 0
            Dim PPPcallerID As Boolean
            Dim PPPcallerIDTypeValue As Integer = 0
            Dim UseCountSessionLimit As Boolean = False
            Dim SessionCountMonthLimit As Long = 0
            Dim SessionsCount As Long = 0
            Dim CopySubToZeroSessions As Boolean = False
            Dim SessionsCountDay As Long = 0
            Dim SessionsCountDate As String = ""
            Dim SessionsCountTime As String = ""
            Dim SelectDayType As Boolean = False
            Dim Notes As String = ""
            Dim RADIUSAttributes As New List(Of RADIUS_Attribute_Info)
            Dim ChangeTurboLimit As Single = 0
            Dim ChangeCheckTime As Integer = 0
            Dim ChangeOnLowSpeed As Boolean = True
            Dim ChangeOnFirstLimit As Boolean = False
            Dim ChangeOnSecondLimit As Boolean = False
            Dim NextTarifString As String = ""
            Dim TariffPrice As Decimal
            Dim UseReloadBalanceToClient As Boolean = False
            Dim EnableBalanceLoginLimit As Boolean = False
            Dim UseBalanceLoginLimit As Boolean = False
            Dim CheckBalanceLoginLimitStr As String = ""
            Dim BalanceLoginCreditBlock As Boolean
            Dim UseDailyServiceObject As Boolean = False
            Dim LinkedServicePreferedPortLimit As Long = 0
            Dim UseMonthlyServiceObject As Boolean
            Dim LinkedServicePreferedQuota As Long = 0
            Dim UsePeriodicServiceObject As Boolean
            Dim LinkedServicePreferedTime As Long = 0
            ' UseInvoiceAdminDay1 and UseInvoiceAdminDay2 are never set from the string, so True
            ' always reaches LinkedServicesInfo.
            Dim UseInvoiceAdminDay1 As Boolean = True
            Dim UseInvoiceAdminDay2 As Boolean = True
            Dim UseTariffPeriodicLimit As Boolean
            Dim UseOnlyInterfaceGuaranteedImplementation As Boolean = False
            Dim LinkedServicePreferedTariffOnAutoEnable As Long = -1
            Dim MacChecked As String = ""
            Dim UseCallerIDMACLimit As Boolean = False
            Dim NoAutoDetection As Boolean = False
            Dim DHCPPoolUpGUID As Long = 0
            Dim DHCPPoolDownGUID As Long = 0
            Dim InterfaceToFromHotspot As String = ""
            Dim InterfaceToClient As String = ""
            Dim HotSpotLoginScript As String = ""
            Dim HotSpotLogoutScript As String = ""
            Dim OptionsNote As String = ""
            Dim PCQModeType As String = ""

            Dim ParamLogin As String()
            ' String.Split keeps empty entries, so every field keeps its position even when its
            ' value is blank.
            ParamLogin = TarifString.Split(New Char() {ChrW(3)})

            Name = ParamLogin(0)
            Note = ParamLogin(1)
            Serialized = ParamLogin(4)

            ' The speed-block values stay strings until the TarifficationInfo call. The separator
            ' swap lets CSng parse them under the current culture. For example, if
            ' BadDecimalSeparator is "," and GoodDecimalSeparator is ".", then "2,5" becomes
            ' "2.5".
            UpLoadSpeedBlock = ParamLogin(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            DownloadSpeedBlock = ParamLogin(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)

            CheckBalanceLoginLimitStr = ParamLogin(7)
            ' CBool on a string accepts "True"/"False" in any case, or a numeric string where 0
            ' means False. Any other text throws and aborts the parse.
            BalanceLoginCreditBlock = CBool(ParamLogin(8))
            UpLoadSpeedMax = CSng(ParamLogin(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            TarifficationPeriod = CInt(ParamLogin(10))
            TarifficationMonthPeriod = CInt(ParamLogin(11))
            TurboLimit = CSng(ParamLogin(12).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            EndTarifRecalculation = CBool(ParamLogin(13))
            TPreFixIn = CSng(ParamLogin(14).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            TPreFixOut = CSng(ParamLogin(15).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            DefaultType = CInt(ParamLogin(16))
            CreditBlock = CBool(ParamLogin(17))
            TariffPrice = CDec(ParamLogin(18).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            VoucherCode = CBool(ParamLogin(19))
            PayIfstopedDays = CInt(ParamLogin(21))
            PayIfStopedType = CInt(ParamLogin(22))
            SecondLimitSt = CBool(ParamLogin(23))
            GracePeriod = CInt(ParamLogin(24))
            InterfaceToClient = ParamLogin(25)
            SelectDayType = CBool(ParamLogin(26))
            PPPcallerID = CBool(ParamLogin(27))
            PPPcallerIDTypeValue = CInt(ParamLogin(28))
            TarifficationType = CInt(ParamLogin(29))
            UseCallerIDMACLimit = CBool(ParamLogin(31))
            MacChecked = ParamLogin(32)
            InterfaceToFromHotspot = ParamLogin(33)
            Notes = ParamLogin(34)
            ChangeOnSecondLimit = CBool(ParamLogin(35))
            UseMonthlyServiceObject = CBool(ParamLogin(36))
            LinkedServicePreferedQuota = CLng(ParamLogin(37))
            UsePeriodicServiceObject = CBool(ParamLogin(38))
            LinkedServicePreferedTime = CLng(ParamLogin(39))
            UseOnlyInterfaceGuaranteedImplementation = CBool(ParamLogin(40))
            UseDailyServiceObject = CBool(ParamLogin(43))
            LinkedServicePreferedPortLimit = CLng(ParamLogin(44))
            FirstLowSpeed = CBool(ParamLogin(45))
            CheckFirstLimitTime = ParamLogin(46)
            CollectorSpeed = CSng(ParamLogin(47).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            PCQModeType = ParamLogin(48)
            UseTariffPeriodicLimit = CBool(ParamLogin(60))
            UseBlockTariff = CBool(ParamLogin(61))
            UseReloadBalanceToClient = CBool(ParamLogin(62))
            ChangeTurboLimit = CSng(ParamLogin(63).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            ChangeCheckTime = CInt(ParamLogin(64))
            SecondLimit = CBool(ParamLogin(65))
            NextTarifString = ParamLogin(66)
            OptionsNote = ParamLogin(67)
            DHCPPoolUpGUID = CLng(ParamLogin(68))
            DHCPPoolDownGUID = CLng(ParamLogin(69))
            DownLoadSpeedMax = CSng(ParamLogin(70).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Days = CInt(ParamLogin(71))
            AutoBlockDeny = CBool(ParamLogin(72))
            ' CType to an enum does no range check, so any integer in field 73 is accepted as a
            ' PartialFeeTypeInfo.
            PortFeeType = CType(CInt(ParamLogin(73)), PartialFeeTypeInfo)
            PortFeeMaxDays = CInt(ParamLogin(75))
            ChangeOnFirstLimit = CBool(ParamLogin(76))
            ChangeOnLowSpeed = CBool(ParamLogin(77))
            FreeMbytes = CSng(ParamLogin(78).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            FreeTime = CLng(ParamLogin(79))
            SpeedBlocked = CSng(ParamLogin(80).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            SpeedBlockedType = CInt(ParamLogin(81))
            EnableBalanceLoginLimit = CBool(ParamLogin(82))
            HotSpotLoginScript = ParamLogin(83)
            HotSpotLogoutScript = ParamLogin(84)
            NoAutoDetection = CBool(ParamLogin(85))
            UseBalanceLoginLimit = CBool(ParamLogin(86))
            AccountReminder = CInt(ParamLogin(87))
            FirstLimit = CBool(ParamLogin(88))
            SimpleQueueParent = ParamLogin(89)
            CopySubToZeroSessions = CBool(ParamLogin(90))
            SessionsCountDay = CLng(ParamLogin(91))
            SessionsCountDate = ParamLogin(92)
            SessionsCountTime = ParamLogin(93)
            UseCountSessionLimit = CBool(ParamLogin(94))
            SessionCountMonthLimit = CLng(ParamLogin(95))
            SessionsCount = CLng(ParamLogin(96))
            LinkedServicePreferedTariffOnAutoEnable = CLng(ParamLogin(99))

            ' These trailing fields are optional. Shorter strings leave FirstLimitSt False and
            ' NoPayAtLastDays 0.
            If ParamLogin.Length > 104 Then
                FirstLimitSt = CBool(ParamLogin(104))
            End If

            If ParamLogin.Length > 105 Then
                NoPayAtLastDays = CSng(ParamLogin(105).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End If

            ' Field 4 holds the numeric identifier passed to the Tariff constructor. The Tariff is
            ' created before the settings objects because each of them takes NewTarif as its
            ' owner.
            Dim NewTarif As New Tariff(CLng(Serialized), Name, Me.API_BG)
            NewTarif.LastRefresh = Now
            ' CInt(SpeedBlocked) rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
            Dim Tarifficat As New Tariff.TarifficationInfo(UpLoadSpeedMax, DownLoadSpeedMax, CSng(UpLoadSpeedBlock), CSng(DownloadSpeedBlock), TPreFixIn, TPreFixOut, DefaultType, TarifficationType, TarifficationPeriod, TarifficationMonthPeriod, AccountReminder, CreditBlock, CollectorSpeed, AutoBlockDeny, VoucherCode, FirstLimit, SecondLimit, SecondLimitSt, FirstLowSpeed, CheckFirstLimitTime, SpeedBlockedType, CInt(SpeedBlocked), FreeMbytes, TurboLimit, NewTarif, EndTarifRecalculation, PortFeeType, PortFeeMaxDays)
            Tarifficat._UseBlockTariff = UseBlockTariff
            Tarifficat._SimpleQueueParent = SimpleQueueParent
            ' Replaces the PortFeeMaxDays value (field 75) given to the constructor with Days from
            ' field 71, so field 71 decides the final value.
            Tarifficat._PortFeeMaxDays = Days
            Tarifficat._PayIfstopedDays = PayIfstopedDays
            Tarifficat._PayIfStopedType = PayIfStopedType
            Tarifficat._FreeTime = FreeTime
            Tarifficat._GracePeriod = GracePeriod
            ' The optional field 104 ends up in _AfterEndTarifUseRecalculate.
            Tarifficat._AfterEndTarifUseRecalculate = FirstLimitSt
            Tarifficat._NoPayAtLastDays = NoPayAtLastDays

            ' The caller-ID mode from field 28 only applies when field 27 is true. Otherwise the
            ' behaviour stays NotUsed whatever field 28 holds.
            Dim PPPCallerIDBehaviour As PPPcallerIDType = PPPcallerIDType.NotUsed
            If PPPcallerID = True Then
                PPPCallerIDBehaviour = CType(PPPcallerIDTypeValue, PPPcallerIDType)
            End If


            ' Field 34 holds IP ranges as "**"-separated entries, each "start||end||number".
            ' Entries of 10 characters or fewer are skipped. An entry is added only when both
            ' endpoints pass CheckIP. "And" evaluates both CheckIP calls. A longer entry with
            ' fewer than three "||" parts throws and aborts the whole parse.
            Dim _ListOIPs As New List(Of IPRange)
            If Notes.Length > 0 Then
                Dim NoteIPs() As String = Split(Notes, "**")
                For Each NoteIP As String In NoteIPs
                    If NoteIP.Length > 10 Then
                        Dim NoteIPParams() As String = Split(NoteIP, "||")
                        If CheckIP(NoteIPParams(0), False) And CheckIP(NoteIPParams(1), False) Then
                            _ListOIPs.Add(New IPRange(NoteIPParams(0), NoteIPParams(1), CLng(NoteIPParams(2)), NewTarif, Me.API_BG))
                        End If
                    End If
                Next
            End If


            Dim StartSessionAllowDate As Long = 0
            Dim StartSessionAllowTime As Long = 0
            Dim StartSessionAllowSTOtherDay As Boolean = False
            Dim StartSessionAllowMinutesBefore As Integer = 0
            Dim StartSessionAllowMinutesAfter As Integer = 0
            Dim StartSessionAllowAlsoBefore As Boolean = False
            Dim StartSessionAllowMode As Integer = 8
            Dim FileFolderTypeStr As String = ""
            Dim StartSessionDenySTOtherDay As Boolean = False
            Dim StartSessionDenySTOtherDayEndTime As Long = 0
            Dim StartSessionDenySTOtherDayStartTime As Long = 0
            Dim StartSessionDenySTUseBounds As Boolean = False
            ' Field 59 is handed to GetTimeBill4 when the speed limits are built below.
            Dim CheckDayTarifStr As String = ParamLogin(59)

            ' Split always returns an array when given a string, so the IsNothing test passes
            ' every time and does not check the length. Field 56 must have at least 13 "||" parts,
            ' or the indexing throws. Part 7 overwrites the InterfaceToClient read from field 25,
            ' so field 25 never reaches OptionsInfo.
            Dim SessionAllowStr() As String = Split(ParamLogin(56), "||")
            If Not IsNothing(SessionAllowStr) Then
                StartSessionAllowDate = CLng(SessionAllowStr(0))
                StartSessionAllowTime = CLng(SessionAllowStr(1))
                StartSessionAllowSTOtherDay = CBool(SessionAllowStr(2))
                StartSessionAllowMinutesBefore = CInt(SessionAllowStr(3))
                StartSessionAllowMinutesAfter = CInt(SessionAllowStr(4))
                StartSessionAllowAlsoBefore = CBool(SessionAllowStr(5))
                StartSessionAllowMode = CInt(SessionAllowStr(6))
                InterfaceToClient = SessionAllowStr(7)
                FileFolderTypeStr = SessionAllowStr(8)

                StartSessionDenySTOtherDay = CBool(SessionAllowStr(9))
                StartSessionDenySTOtherDayEndTime = CLng(SessionAllowStr(10))
                StartSessionDenySTOtherDayStartTime = CLng(SessionAllowStr(11))
                StartSessionDenySTUseBounds = CBool(SessionAllowStr(12))

            End If

            ' Month limits from field 57 need at least 11 "||" parts. Otherwise the all-zero
            ' MonthLimitsInfo built here is kept. The parts go to the constructor in the order 0,
            ' 5, 6, 4, 2, 3, 1, 10, 9, not in string order. Only parts 0 and 4 get the separator
            ' swap.
            Dim SessionlimitsStr() As String = Split(ParamLogin(57), "||")
            Dim MonthTraf As Tariff.BillingInfo.MonthLimitsInfo = New Tariff.BillingInfo.MonthLimitsInfo(Nothing, NewTarif, 0, 0, 0, 0, 0, 0, False, False)
            If Not IsNothing(SessionlimitsStr) Then
                If SessionlimitsStr.Length > 10 Then
                    MonthTraf = New Tariff.BillingInfo.MonthLimitsInfo(SessionlimitsStr(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), NewTarif, SessionlimitsStr(5), SessionlimitsStr(6), SessionlimitsStr(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), SessionlimitsStr(2), SessionlimitsStr(3), SessionlimitsStr(1), SessionlimitsStr(10), SessionlimitsStr(9))
                End If
            End If
            SessionlimitsStr = Nothing
            SessionlimitsStr = Split(ParamLogin(58), "||")
            ' Day limits from field 58 follow the same rules but need at least 10 parts. They use
            ' part order 0, 5, 6, 4, 2, 3, 1, 9.
            Dim DayTraf As Tariff.BillingInfo.DayLimitsInfo = New Tariff.BillingInfo.DayLimitsInfo(Nothing, NewTarif, 0, 0, 0, 0, 0, 0, False)
            If Not IsNothing(SessionlimitsStr) Then
                If SessionlimitsStr.Length > 9 Then
                    DayTraf = New Tariff.BillingInfo.DayLimitsInfo(SessionlimitsStr(0).Replace(BadDecimalSeparator, GoodDecimalSeparator), NewTarif, SessionlimitsStr(5), SessionlimitsStr(6), SessionlimitsStr(4).Replace(BadDecimalSeparator, GoodDecimalSeparator), SessionlimitsStr(2), SessionlimitsStr(3), SessionlimitsStr(1), SessionlimitsStr(9))
                End If
            End If
            SessionlimitsStr = Nothing

            ' The queue kind comes from part 8 of field 56. The match is case-sensitive, so "SFQ",
            ' an empty string or any unknown text all leave the default SFQ.
            Dim FFType As API.SimpleQueueKindType = SimpleQueueKindType.SFQ
            Select Case FileFolderTypeStr
                Case "sfq"
                    FFType = API.SimpleQueueKindType.SFQ
                Case "pfifo"
                    FFType = API.SimpleQueueKindType.PFIFO
                Case "pcq"
                    FFType = API.SimpleQueueKindType.PCQ
                Case "cake"
                    FFType = API.SimpleQueueKindType.CAKE
                Case "codel"
                    FFType = API.SimpleQueueKindType.CODEL
            End Select

            ' The caller-ID behaviour, session-count settings and parsed IP ranges are gathered
            ' into the automation settings owned by NewTarif.
            Dim Automatizat As New Tariff.AutomatizationInfo(PPPCallerIDBehaviour, UseCountSessionLimit, SessionCountMonthLimit, SessionsCount, CopySubToZeroSessions, SessionsCountDay, SessionsCountDate, SessionsCountTime, SelectDayType, _ListOIPs, NewTarif)

            ' Field 62 picks which balance rule applies. True selects BalanceOfNewClient;
            ' otherwise the balance after the subscription fee is charged is used.
            Dim DefaultBalance As TariffDefaultBalanceType = TariffDefaultBalanceType.BalanceAfterDebitingSubscriptionFee
            If UseReloadBalanceToClient = True Then
                DefaultBalance = TariffDefaultBalanceType.BalanceOfNewClient
            End If

            ' Combines the session-start window parsed from field 56, the day schedule from
            ' GetTimeBill4 on field 59, and the chosen queue kind.
            Dim SpeedsInfo As New Tariff.BillingInfo.SpeedLimitsInfo(NewTarif, StartSessionAllowDate, StartSessionAllowTime, StartSessionAllowMinutesBefore, StartSessionAllowMinutesAfter, GetTimeBill4(NewTarif, CheckDayTarifStr), StartSessionAllowSTOtherDay, StartSessionAllowMode, StartSessionAllowAlsoBefore, StartSessionDenySTOtherDay, StartSessionDenySTOtherDayEndTime, StartSessionDenySTOtherDayStartTime, FFType)
            ' The last part of field 56 is stored as _HideTrafficLimits.
            SpeedsInfo._HideTrafficLimits = StartSessionDenySTUseBounds

            ' TariffPrice is parsed as Decimal but narrowed to Single here, which keeps about
            ' seven significant digits. For example, 12345.678 becomes about 12345.68. The
            ' balance-login limit schedule comes from GetTimeBill2 on field 7.
            Dim Billing As New Tariff.BillingInfo(CSng(TariffPrice), DefaultBalance, EnableBalanceLoginLimit, UseBalanceLoginLimit, BalanceLoginCreditBlock, GetTimeBill2(NewTarif, CheckBalanceLoginLimitStr), NewTarif, SpeedsInfo)
            ' The day and month limits are set after construction, so the defaults above apply
            ' when their fields were too short.
            Billing.DayTrafLimits = DayTraf
            Billing.MonthTrafLimits = MonthTraf

            Dim TarifChange As New Tariff.ChangeTariffConditionsInfo(ChangeTurboLimit, ChangeCheckTime, ChangeOnLowSpeed, ChangeOnFirstLimit, ChangeOnSecondLimit, NewTarif)
            Dim TariffChangeArr As New List(Of Long)
            ' Field 66 lists follow-up tariff identifiers separated by "/|\". Pieces that are not
            ' numeric, including empty ones, are skipped, so an empty field gives an empty list.
            For Each TariffID As String In Split(NextTarifString, "/|\")
                If IsNumeric(TariffID) Then
                    TariffChangeArr.Add(CLng(TariffID))
                End If
            Next
            TarifChange._TariffsToChangeArr = TariffChangeArr

            Dim PoolUpId, PoolDownId As IPPool
            ' Looks up the up and down pool objects from the GUIDs in fields 68 and 69.
            PoolUpId = FindDHCPPoolIndexFromGUID(DHCPPoolUpGUID)
            PoolDownId = FindDHCPPoolIndexFromGUID(DHCPPoolDownGUID)

            ' NoAutoDetection (field 85) is inverted before it is passed in. The hotspot and
            ' client interfaces are looked up by name.
            Dim Opt As New Tariff.OptionsInfo(OptionsNote, MacChecked, UseCallerIDMACLimit, Not NoAutoDetection, PoolUpId, PoolDownId, HotSpotLoginScript, HotSpotLogoutScript, FindInterfaceIndexFromName(InterfaceToFromHotspot), FindInterfaceIndexFromName(InterfaceToClient), NewTarif, PCQModeType)
            ' Each preferred service GUID is looked up through FindServiceIndexFromGUID. The
            ' auto-enable one defaults to -1 but is always overwritten from field 99.
            Dim LinkedServices As New Tariff.LinkedServicesInfo(UseDailyServiceObject, UseMonthlyServiceObject, UsePeriodicServiceObject, UseInvoiceAdminDay1, UseInvoiceAdminDay2, UseTariffPeriodicLimit, FindServiceIndexFromGUID(LinkedServicePreferedPortLimit), FindServiceIndexFromGUID(LinkedServicePreferedQuota), FindServiceIndexFromGUID(LinkedServicePreferedTime), NewTarif, UseOnlyInterfaceGuaranteedImplementation, FindServiceIndexFromGUID(LinkedServicePreferedTariffOnAutoEnable))

            ' Field 97 holds RADIUS attributes as "**"-separated records, each
            ' "number||value||value". Records without exactly three parts, or with a non-numeric
            ' first part, are skipped without error, so an empty field adds nothing.
            For Each RadiusAttributeStr As String In Split(ParamLogin(97), "**")
                Dim Attrs() As String = Split(RadiusAttributeStr, "||")
                If Attrs.Length = 3 Then
                    If IsNumeric(Attrs(0)) Then
                        Dim Att As New RADIUS_Attribute_Info(CInt(Attrs(0)), Attrs(1), Attrs(2), Me.API_BG, NewTarif)
                        If Not IsNothing(Att) Then
                            RADIUSAttributes.Add(Att)

                        End If
                    End If
                End If
            Next

            ' The parsed RADIUS attributes are stored on the options object, not directly on the
            ' tariff.
            Opt._RADIUS_Attributes = RADIUSAttributes

            ' All settings objects are attached only once every part has parsed. Any earlier
            ' failure returns Nothing, never a half-filled tariff.
            NewTarif.Tariffication = Tarifficat
            NewTarif.Automatization = Automatizat
            NewTarif.Billing = Billing
            NewTarif.ChangeTariffConditions = TarifChange
            NewTarif.Options = Opt
            NewTarif.LinkedServices = LinkedServices
            NewTarif._Note = Note

            Return NewTarif

        Catch ex As Exception
            ' Every parse or lookup failure above ends here. The exception is logged, and callers
            ' receive Nothing instead of an exception.
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

End Class
