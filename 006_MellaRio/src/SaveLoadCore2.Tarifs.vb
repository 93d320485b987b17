' Turns one tariff record, a string of fields separated by Chr(3), into a Settings.TarifInfo.
' GetTarifFromString2 reads each field by fixed position into locals seeded with defaults, gets
' the tariff object for the record's GUID or constructs one, then copies the locals onto it.
' Nested fields are split again on their own separators ("|", "||", "**", "/\", "/|\"). Three
' shared helpers parse the month limits, the day limits and the RADIUS attributes, and none of
' them catches errors, so a bad value anywhere ends in the method's single Catch, which logs it
' and returns Nothing.
Imports MellaRio.User

Namespace ZentaLia
Partial Class SaveLoadCore2

    ''' <summary>
    ''' Returns the tariff described by TarifString, or Nothing after logging when any field is
    ''' missing or fails to convert. If FindTarifIndexFromGUID yields a tariff for the record's
    ''' GUID, that object gets the new values instead of a fresh one being built.
    ''' </summary>
    Friend Function GetTarifFromString2(TarifString As String) As Settings.TarifInfo
        Try
            ' Each local holds the value used when the record does not supply it; the ones the
            ' record never fills reach the tariff with exactly these defaults.
            Dim BasicString As String = ""
            Dim Note As String = ""
            Dim MultiLinguale As Boolean = True
            Dim GUID As Long = 0
            Dim TrafficCost As String = ""
            Dim TrafficCostOut As String = ""
            Dim RefreshIP As Boolean = False
            Dim DayCost As Single = 0
            Dim DayOrMonthCostValue As Integer = 0
            Dim DayOrMonthCostValue2 As Integer = 0
            Dim DayOrMonthCost As Boolean = False
            Dim Credit As Double = 0
            Dim CreditSpeedProz As Single = 0
            Dim CreditSpeedtype As Integer = 0
            Dim MinTrafficSize As Single = 10
            Dim PayIfActive As Boolean = False
            Dim DefaultBallance As Decimal = 0
            Dim PayIfStoped As Boolean = False
            Dim PayIfStopedType As Settings.TarifInfo.DaysToFullPayType = Settings.TarifInfo.DaysToFullPayType.ByOrder
            Dim ReservingEnabled As Boolean = False
            Dim DefInterface2 As String = ""
            Dim BlockIfNoMoneyToPay As Boolean = False
            Dim PeriodLen As Single = 30
            Dim NameLatin As String = ""
            Dim AfterBlockMonthPaymentNeeded As Boolean = False
            Dim UserManagerProfile As String = ""
            Dim useBlockTariff As Boolean = True
            Dim FeeAfterNpays As Integer = 0
            Dim PartPayAfterBlock As Boolean = False
            Dim UseFriendlyAccess As Boolean = False
            Dim LinkedTurbo As Long = 0
            Dim LinkedDelayedPay As Long = 0
            Dim LinkedAdrList As String = ""
            Dim Autoadd As Boolean = False
            Dim UseCallerID As Boolean
            Dim CallerIDMode As Integer = 0
            Dim GroupOnBallans As Boolean
            Dim useTimePay As Boolean = False
            Dim TurboEnabled As Boolean
            Dim DelayedFeeEnabled As Boolean
            Dim TimeInfoNew As String = ""
            Dim useTimePayOld As Boolean
            Dim CorrectBallanceOnPrepayment As Boolean = False
            Dim NoPayForLowerTariff As Boolean = False
            Dim ChangeTarifCost As Single = 0
            Dim ChangeTarifTerms2 As Integer = 0
            Dim ChangePacketTarifsListString As String = ""
            Dim TarifDescr As String = ""
            Dim TarifFeeTime As Integer = 0
            Dim AfterChangeTarifUseRecalculate As Boolean = False
            Dim AfterEndTarifUseRecalculate As Boolean = False
            Dim LinkedTimePool As Long = 0
            Dim LinkedTimePool2 As Long = 0
            Dim PayTime As Integer = 1
            Dim PortPay As Single = 0
            Dim FeeTimeMaxDay As Integer = 999
            Dim NoPayAtTheEnd As Single = 0
            Dim PayIfStopedDays As Integer = 0
            Dim PartPay As Boolean = True
            Dim PartPayType As Settings.TarifInfo.PartPayTypeInfo = Settings.TarifInfo.PartPayTypeInfo.Always
            Dim PartPayAfterDays As Integer = 15
            Dim AlwaysFullPay As Boolean = False
            Dim ResetTrafficAfterSetTarif As Boolean = False
            Dim MakeStaticMACOnly As Boolean = False
            Dim ContractPreffix As String = ""
            Dim GetoutAfterPeriod As Boolean = True
            Dim DefInterface As String = ""
            Dim FreeTraffic As Single = 0
            Dim FreeTime As Long = 0
            Dim AccessWhenBlockedSpeedPercent As Single = 0
            Dim AccessWhenBlockedType As Integer = 0
            Dim BlockWithoutAgent As Boolean = False
            Dim IPsString As String = ""
            Dim PPPprofile As String = ""
            Dim PPPprofile2 As String = ""
            Dim NoWriteGetway As Boolean = False
            Dim InputTrafWithOutput As Boolean = False
            Dim TarifFeeDate As Integer = 1
            Dim UseTelnet As Boolean = False
            Dim TelnetConnection As Long = 0
            Dim TelnetOnCommands As String = ""
            Dim TelnetOffCommands As String = ""
            Dim DefaultBallanceOption As Boolean = False
            Dim LinkedReservation As Long = 0
            Dim FeeTime As String = "00:00"
            Dim UseScript As Boolean = False
            Dim LinkedOnScriptGUID As Long = 0
            Dim LinkedOffScriptGUID As Long = 0
            Dim Information As String = ""
            Dim PlanedStartAtFirst As Boolean = False
            Dim PlanedStartAtFirstSize As Integer = 3
            Dim EnterTariffServicesList As New List(Of Long)
            Dim EnterTariffServicesList2 As New List(Of Long)
            Dim LeaveTariffServicesList As New List(Of Long)
            Dim LeaveTariffServicesList2 As New List(Of Long)
            Dim ClientStartServicesListGUIDs As New List(Of Long)
            Dim ClientStartServicesListGUIDs2 As New List(Of Long)
            Dim ClientStopServicesListGUIDs As New List(Of Long)
            Dim ClientStopServicesListGUIDs2 As New List(Of Long)
            Dim UseBlockDelay As Boolean = False
            Dim BlockDelaySize As Single = 15
            Dim UserSideTariffID As Long = -1
            Dim simpleQueueParrent As String = ""
            Dim RADIUS_Attributes As New List(Of Settings.RADIUS_Attribute_Info)
            Dim LinkedFriendlyAccess As Long = -1
            Dim NameLNG As New Dictionary(Of String, String)
            Dim NameOutLNG As New Dictionary(Of String, String)
            ' Positions 0 to 104 are read, so a record with fewer fields fails as a whole.
            Dim LNGNames As String() = TarifString.Split(Chr(3))
            BasicString = LNGNames(0)
            Note = LNGNames(1)
            NameLatin = LNGNames(2)
            UserSideTariffID = CLng(LNGNames(3))
            GUID = CLng(LNGNames(4))
            ' Both traffic costs stay text here and are converted later with CDec, after the
            ' separator swap, because the constructor takes the cost as a string.
            TrafficCost = LNGNames(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            TrafficCostOut = LNGNames(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            TimeInfoNew = LNGNames(7)
            useTimePayOld = CBool(LNGNames(8))
            ' Every fractional field has BadDecimalSeparator replaced by GoodDecimalSeparator
            ' before CSng, CDbl or CDec, which parse according to the current culture.
            DayCost = CSng(LNGNames(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            DayOrMonthCostValue = CInt(LNGNames(10))
            DayOrMonthCostValue2 = CInt(LNGNames(11))
            PeriodLen = CSng(LNGNames(12).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            AfterBlockMonthPaymentNeeded = CBool(LNGNames(13))
            Credit = CDbl(LNGNames(14).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            CreditSpeedProz = CSng(LNGNames(15).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            CreditSpeedtype = CInt(LNGNames(16))
            PayIfActive = CBool(LNGNames(17))
            DefaultBallance = CDec(LNGNames(18).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            PayIfStoped = CBool(LNGNames(19))
            NoPayForLowerTariff = CBool(LNGNames(20))
            PayIfStopedDays = CInt(LNGNames(21))
            ' The integer is stored as the enum's value with no range check, so any number in the
            ' field is accepted; PartPayType below is read the same way.
            PayIfStopedType = CInt(LNGNames(22))
            AlwaysFullPay = CBool(LNGNames(23))
            FeeAfterNpays = CInt(LNGNames(24))
            DefInterface2 = LNGNames(25)
            Autoadd = CBool(LNGNames(26))
            UseCallerID = CBool(LNGNames(27))
            CallerIDMode = CInt(LNGNames(28))
            PayTime = CInt(LNGNames(29))
            CorrectBallanceOnPrepayment = CBool(LNGNames(30))
            MakeStaticMACOnly = CBool(LNGNames(31))
            ContractPreffix = LNGNames(32)
            DefInterface = LNGNames(33)
            IPsString = LNGNames(34)
            RefreshIP = CBool(LNGNames(35))
            TurboEnabled = CBool(LNGNames(36))
            LinkedTurbo = CLng(LNGNames(37))
            DelayedFeeEnabled = CBool(LNGNames(38))
            LinkedDelayedPay = CLng(LNGNames(39))
            UseFriendlyAccess = CBool(LNGNames(40))
            ' Reading jumps from position 40 to 43, so positions 41 and 42 still have to be
            ' present for the later indexes to line up, but their content is ignored.
            ReservingEnabled = CBool(LNGNames(43))
            LinkedReservation = CLng(LNGNames(44))
            TarifFeeTime = CInt(LNGNames(45))
            FeeTime = LNGNames(46)
            MinTrafficSize = CSng(LNGNames(47).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Information = LNGNames(48)
            UserManagerProfile = LNGNames(49)
            PlanedStartAtFirst = CBool(LNGNames(50))
            PlanedStartAtFirstSize = CInt(LNGNames(51))

            Dim newTrf As Settings.TarifInfo
            Dim dpi As String()
            Dim ss As String()
            Dim UseCustomGateway As Boolean
            Dim CustomGateway As String = ""
            Dim useAutoGoToNextTariff As Boolean
            Dim AutoGoToNextTariffDaysAfter As Integer
            Dim AutoGoToNextTariffGuid As Long
            Dim OnlyFullPayments As Boolean
            Dim NewTimeInfo As User.TimeBillingInfo

            ' Each service list is "|" separated, and entries that are not numeric are dropped, so
            ' an empty field gives an empty list and "12|x|7" gives 12 and 7.
            For Each srv In LNGNames(52).Split("|"c)
                If IsNumeric(srv) Then EnterTariffServicesList.Add(CLng(srv))
            Next
            For Each srv In LNGNames(53).Split("|"c)
                If IsNumeric(srv) Then EnterTariffServicesList2.Add(CLng(srv))
            Next
            For Each srv In LNGNames(54).Split("|"c)
                If IsNumeric(srv) Then LeaveTariffServicesList.Add(CLng(srv))
            Next
            For Each srv In LNGNames(55).Split("|"c)
                If IsNumeric(srv) Then LeaveTariffServicesList2.Add(CLng(srv))
            Next

            ' The second argument is passed as 0; whatever this lookup returns decides between the
            ' constructor path and the update path below.
            newTrf = FindTarifIndexFromGUID(GUID, 0)
            If IsNothing(newTrf) Then
                ' The constructor receives the traffic cost string and the day cost turned back
                ' into text; DayOrMonthCost is passed as its default because the record has no
                ' field for it.
                newTrf = New Settings.TarifInfo(BasicString, TrafficCost, CStr(DayCost), DayOrMonthCostValue, DayOrMonthCost, Credit, PayIfActive, DefaultBallance)
            Else
                ' On the update path only these seven values are set here; everything else is set
                ' after this branch, so both paths end with the same fields written.
                newTrf.Name = BasicString
                newTrf.TrafficCost = CDec(TrafficCost)
                newTrf.DayCost = CDec(DayCost)
                newTrf.DayOrMonthCost = DayOrMonthCostValue
                newTrf.Credit = Credit
                newTrf.PayIfActive = PayIfActive
                newTrf.DefaultBallance = DefaultBallance
            End If

            ' Field 56 holds thirteen "||" parts read by position, for example part 0 as TopRx and
            ' part 1 as TopTx; fewer parts raise an index error and the whole record is rejected.
            dpi = Split(LNGNames(56), "||")
            If Not IsNothing(dpi) Then
                newTrf.TopRx = CLng(dpi(0))
                newTrf.TopTx = CLng(dpi(1))
                newTrf.UseTimeBilling = CBool(dpi(2))
                newTrf.BurstProz = CInt(dpi(3))
                newTrf.BurstTime = CInt(dpi(4))
                newTrf.LimitsOnOFF = CBool(dpi(5))
                newTrf.Priority = CInt(dpi(6))
                newTrf.OutInterface = dpi(7)
                newTrf.SQkind = dpi(8)
                newTrf.UseFakeLimits = CBool(dpi(9))
                newTrf.FakeTopRx = CLng(dpi(10))
                newTrf.FakeTopTx = CLng(dpi(11))
                newTrf.HideTrafficLimits = CBool(dpi(12))
            End If

            dpi = Nothing

            ' When the month part is too short the helper returns Nothing and the tariff keeps the
            ' MonthTrafLimits it already had.
            Dim ML As MonthLimits = MonthLimitsFromString(LNGNames(57))
            If Not IsNothing(ML) Then newTrf.MonthTrafLimits = ML

            dpi = Nothing

            ' Same rule for the day limits: a short part leaves DayTrafLimits unchanged.
            Dim DL As DayLimits = DayLimitsFromString(LNGNames(58))
            If Not IsNothing(DL) Then newTrf.DayTrafLimits = DL

            dpi = Nothing
            ' Field 59 is split on "/\" into the raw time-billing entries that TimeBill reads
            ' below.
            dpi = Split(LNGNames(59), "/\")
            newTrf.TimeBilling.TimeBillingData = dpi

            ' The two grids are recreated at 7 by 24 and every cell is filled with the flat TopTx
            ' and TopRx from field 56. Because of that, field 56 must be parsed before this step,
            ' and TimeBill is handed grids that already hold the base limits.
            ReDim newTrf.TimeBilling.TopTx24h(6, 23)
            ReDim newTrf.TimeBilling.TopRx24h(6, 23)

            For y = 0 To 23
                For x = 0 To 6
                    newTrf.TimeBilling.TopTx24h(x, y) = newTrf.TopTx
                    newTrf.TimeBilling.TopRx24h(x, y) = newTrf.TopRx
                Next
            Next
            ' TimeBill gets the raw entries and the grids of the first time-billing set, with
            ' False as the third flag; the second set further down passes True.
            TimeBill(newTrf.TimeBilling.TimeBillingData, newTrf.TimeBilling.TopRx24h, newTrf.TimeBilling.TopTx24h, newTrf.TimeBilling.Priority24h, newTrf.TimeBilling.Comment24h, newTrf.TimeBilling.Useds, newTrf.TimeBilling.Access, False, False)
            GroupOnBallans = CBool(LNGNames(60))
            useBlockTariff = CBool(LNGNames(61))
            DefaultBallanceOption = CBool(LNGNames(62))
            ChangeTarifCost = CSng(LNGNames(63).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            ChangeTarifTerms2 = CInt(LNGNames(64))
            AfterChangeTarifUseRecalculate = CBool(LNGNames(65))
            ChangePacketTarifsListString = LNGNames(66)
            ' TarifsToChange is cleared first so that loading a record onto an existing tariff
            ' does not append to the old list.
            newTrf.TarifsToChange.Clear()
            ' Field 66 is split on "/|\" and only numeric entries longer than five characters are
            ' kept: "123456" is added, "1234" and "" are skipped.
            ss = Split(ChangePacketTarifsListString, "/|\")
            For Each t In ss
                If t.Length > 5 Then If IsNumeric(t) Then newTrf.TarifsToChange.Add(CLng(t))
            Next
            TarifDescr = LNGNames(67)
            LinkedTimePool = CLng(LNGNames(68))
            LinkedTimePool2 = CLng(LNGNames(69))
            PortPay = CSng(LNGNames(70).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            FeeTimeMaxDay = CInt(LNGNames(71))
            PartPay = CBool(LNGNames(72))
            PartPayType = CInt(LNGNames(73))
            PartPayAfterBlock = CBool(LNGNames(74))
            PartPayAfterDays = CInt(LNGNames(75))
            ResetTrafficAfterSetTarif = CBool(LNGNames(76))
            GetoutAfterPeriod = CBool(LNGNames(77))
            FreeTraffic = CSng(LNGNames(78).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            FreeTime = CLng(LNGNames(79))
            AccessWhenBlockedSpeedPercent = CSng(LNGNames(80).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            AccessWhenBlockedType = CInt(LNGNames(81))
            BlockWithoutAgent = CBool(LNGNames(82))
            PPPprofile = LNGNames(83)
            PPPprofile2 = LNGNames(84)
            NoWriteGetway = CBool(LNGNames(85))
            InputTrafWithOutput = CBool(LNGNames(86))
            TarifFeeDate = CInt(LNGNames(87))
            BlockIfNoMoneyToPay = CBool(LNGNames(88))
            simpleQueueParrent = LNGNames(89)
            UseTelnet = CBool(LNGNames(90))
            TelnetConnection = CLng(LNGNames(91))
            TelnetOnCommands = LNGNames(92)
            TelnetOffCommands = LNGNames(93)
            UseScript = CBool(LNGNames(94))
            LinkedOnScriptGUID = CLng(LNGNames(95))
            LinkedOffScriptGUID = CLng(LNGNames(96))
            ' The attributes go into the fresh local list, so the tariff ends up holding only the
            ' attributes of this record.
            AddRADIUSAttributes(LNGNames(97), RADIUS_Attributes)
            ' Position 98 is skipped the same way as 41 and 42.
            LinkedFriendlyAccess = CLng(LNGNames(99))
            For Each srv In LNGNames(100).Split("|"c)
                If IsNumeric(srv) Then ClientStartServicesListGUIDs.Add(CLng(srv))
            Next
            For Each srv In LNGNames(101).Split("|"c)
                If IsNumeric(srv) Then ClientStartServicesListGUIDs2.Add(CLng(srv))
            Next
            For Each srv In LNGNames(102).Split("|"c)
                If IsNumeric(srv) Then ClientStopServicesListGUIDs.Add(CLng(srv))
            Next
            For Each srv In LNGNames(103).Split("|"c)
                If IsNumeric(srv) Then ClientStopServicesListGUIDs2.Add(CLng(srv))
            Next
            AfterEndTarifUseRecalculate = CBool(LNGNames(104))
            ' The record ends here (the server's GetTarifString2): the fields it does not carry,
            ' the names per language among them, keep their defaults above.

            LinkedAdrList = "MikroBILL_Tarif_" & BasicString
            ' The linked address list name is a fixed prefix plus the tariff name, so renaming a
            ' tariff also changes this name.
            newTrf.LinkedAdrList = LinkedAdrList
            newTrf.ContractPreffix = ContractPreffix
            newTrf.RefreshIP = RefreshIP
            newTrf.NoPayAtTheEnd = NoPayAtTheEnd
            newTrf.RADIUS_Attributes = RADIUS_Attributes
            newTrf.FeeTime = FeeTime
            newTrf.DayOrMonth2 = DayOrMonthCostValue2
            newTrf.TurboEnabled = TurboEnabled
            newTrf.DelayedFeeEnabled = DelayedFeeEnabled
            newTrf.UserManagerProfile = UserManagerProfile
            newTrf.UseFriendlyAccess = UseFriendlyAccess
            newTrf.LinkedFriendlyAccess = LinkedFriendlyAccess
            newTrf.PortFeeMaxDays = FeeTimeMaxDay
            newTrf.FeeAfterNpays = FeeAfterNpays
            newTrf.Note = Note
            newTrf.OutInterface2 = DefInterface2
            newTrf.LinkedTurbo = LinkedTurbo
            newTrf.LinkedDelayedPay = LinkedDelayedPay
            ' UseTimePay is written again near the end from field 8, and that later value is the
            ' one kept.
            newTrf.UseTimePay = useTimePay
            newTrf.CreditSpeedProz = CreditSpeedProz
            newTrf.CreditSpeedType = CreditSpeedtype
            newTrf.PayIfStoped = PayIfStoped
            newTrf.PayIfstopedDays = PayIfStopedDays
            newTrf.PayIfStopedType = PayIfStopedType
            newTrf.AfterChangeTarifUseRecalculate = AfterChangeTarifUseRecalculate
            newTrf.AfterEndTarifUseRecalculate = AfterEndTarifUseRecalculate
            newTrf.TarifFeeDate = TarifFeeDate
            newTrf.UseTelnet = UseTelnet
            newTrf.TelnetConnection = TelnetConnection
            newTrf.TelnetOnCommands = TelnetOnCommands
            newTrf.TelnetOffCommands = TelnetOffCommands
            newTrf.UseScript = UseScript
            newTrf.LinkedOnScriptGUID = LinkedOnScriptGUID
            newTrf.LinkedOffScriptGUID = LinkedOffScriptGUID
            newTrf.ReservingEnabled = ReservingEnabled
            newTrf.LinkedReservation = LinkedReservation
            newTrf.MinTrafficSize = MinTrafficSize
            newTrf.UseBlockDelay = UseBlockDelay
            newTrf.BlockDelaySize = BlockDelaySize
            newTrf.BlockIfNoMoneyToPay = BlockIfNoMoneyToPay
            newTrf.PeriodLen = PeriodLen
            newTrf.CorrectBallanceOnPrePayment = CorrectBallanceOnPrepayment
            newTrf.PlanedStartAtFirst = PlanedStartAtFirst
            newTrf.PlanedStartAtFirstSize = PlanedStartAtFirstSize
            newTrf.AfterBlockMonthPaymentNeeded = AfterBlockMonthPaymentNeeded
            newTrf.UseBlockTariff = useBlockTariff
            ' MultiLinguale keeps its default True because no field sets it.
            newTrf.AllLanguagesOneText = MultiLinguale
            newTrf.TarifFeeTime = TarifFeeTime
            newTrf.NoPayOnLowerTariff = NoPayForLowerTariff
            newTrf.AutoAddClients = Autoadd
            ' AutoAddRanges is rebuilt from field 34: entries are split on "**", any entry of ten
            ' characters or fewer is dropped, and a kept entry is split on "||" into two range
            ' ends and an optional numeric id. For example "A...||B...||5" gives id 5, and an
            ' entry with only two parts, or a third part that is not numeric, gives id 0.
            newTrf.AutoAddRanges.Clear()
            If IPsString.Length > 0 Then
                Dim ipsList = Split(IPsString, "**")
                For Each ipls In ipsList
                    If ipls.Length > 10 Then
                        Dim idsa = Split(ipls, "||")
                        Dim rangeID As Long = 0

                        If idsa.Length > 2 Then
                            If IsNumeric(idsa(2)) Then rangeID = CLng(idsa(2))
                        End If

                        newTrf.AutoAddRanges.Add(New IPRange(idsa(0), idsa(1), rangeID))
                    End If
                Next
            End If
            newTrf.UseCallerID = UseCallerID
            newTrf.CallerIDMode = CallerIDMode
            newTrf.GroupOnBallance = GroupOnBallans
            ' The outgoing traffic cost is converted only here, so a bad value in field 6 fails
            ' the record at this point, after most fields are already set.
            newTrf.TrafficCostOut = CDec(TrafficCostOut)
            newTrf.MakeStaticMACOnly = MakeStaticMACOnly
            newTrf.ChangeTarifCost = ChangeTarifCost
            newTrf.ChangeTarifTerms2 = ChangeTarifTerms2
            newTrf.TarifDescr = TarifDescr
            newTrf.PayTime = PayTime
            newTrf.AlwaysFullPay = AlwaysFullPay
            newTrf.LinkedPoolGUID = LinkedTimePool
            newTrf.LinkedPoolGUID2 = LinkedTimePool2
            newTrf.PortPay = CDec(PortPay)
            newTrf.PartPay = PartPay
            newTrf.PartPayAfterBlock = PartPayAfterBlock
            newTrf.PartPayType = PartPayType
            newTrf.PartPayAfterDays = PartPayAfterDays
            newTrf.ResetTrafficAfterSetTarif = ResetTrafficAfterSetTarif
            newTrf.GetoutAfterPeriod = GetoutAfterPeriod
            newTrf.DefInterface = DefInterface
            newTrf.FreeTraffic = FreeTraffic
            newTrf.FreeTime = FreeTime
            newTrf.AccessWhenBlockedType = AccessWhenBlockedType
            newTrf.AccessWhenBlockedSpeedPercent = AccessWhenBlockedSpeedPercent
            newTrf.DefaultBallanceOption = DefaultBallanceOption
            newTrf.Information = Information
            newTrf.BlockWithoutAgent = BlockWithoutAgent
            newTrf.SimpleQueueParent = simpleQueueParrent
            ' These four locals are never read from the record, so the tariff receives False and
            ' zeros for them.
            newTrf.UseAutoNextTariff = useAutoGoToNextTariff
            newTrf.NextTariffAfter = AutoGoToNextTariffDaysAfter
            newTrf.NextTariff = AutoGoToNextTariffGuid
            newTrf.OnlyFullPayments = OnlyFullPayments
            newTrf.UseTimePay = useTimePayOld

            ' The second time-billing set starts from zero-length arrays with no base fill, unlike
            ' the first one; its raw entries come from field 7, split on "/\", and TimeBill gets
            ' True as its third flag.
            NewTimeInfo = New User.TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, New String(-1) {}, New Boolean(-1, -1) {})
            NewTimeInfo.TimeBillingData = Split(TimeInfoNew, "/\")
            TimeBill(NewTimeInfo.TimeBillingData, NewTimeInfo.TopRx24h, NewTimeInfo.TopTx24h, NewTimeInfo.Priority24h, NewTimeInfo.Comment24h, NewTimeInfo.Useds, NewTimeInfo.Access, True, False)
            newTrf.TimeBilling2 = NewTimeInfo

            ' The GUID is set after all other fields; on the update path it is the same value the
            ' lookup used.
            newTrf.GUID = GUID

            newTrf.PPPprofile = PPPprofile
            newTrf.PPPprofile2 = PPPprofile2
            newTrf.NoWriteGetway = NoWriteGetway
            newTrf.InputTrafWithOutput = InputTrafWithOutput

            newTrf.EnterTariffServicesListGUIDs = EnterTariffServicesList
            newTrf.EnterTariffServicesListGUIDs2 = EnterTariffServicesList2
            newTrf.LeaveTariffServicesListGUIDs = LeaveTariffServicesList
            newTrf.LeaveTariffServicesListGUIDs2 = LeaveTariffServicesList2

            newTrf.ClientStartServicesListGUIDs = ClientStartServicesListGUIDs
            newTrf.ClientStartServicesListGUIDs2 = ClientStartServicesListGUIDs2
            newTrf.ClientStopServicesListGUIDs = ClientStopServicesListGUIDs
            newTrf.ClientStopServicesListGUIDs2 = ClientStopServicesListGUIDs2

            ' An empty Latin name falls back to Translit applied to the tariff name, so
            ' SKAT_DPI_Name is always set from one source or the other.
            If NameLatin.Length = 0 Then NameLatin = Translit(BasicString)
            newTrf.SKAT_DPI_Name = NameLatin

            newTrf.UserSideTariffID = UserSideTariffID
            ' Both language dictionaries replace the tariff's current ones with the empty
            ' dictionaries created above, because the record carries no names per language.
            newTrf.NameLNG = NameLNG
            newTrf.TarifDescrLNG = NameOutLNG

            ' Neither gateway local is filled from the record, so the custom gateway is turned off
            ' and its address set to an empty string.
            newTrf.UseCustomGateway = UseCustomGateway
            newTrf.CustomGateway = CustomGateway
            GetTarifFromString2 = newTrf
        Catch ex As Exception
            ' Every failure lands here: a missing position, CLng or CInt on non-numeric text,
            ' CBool on text it cannot read, or a bad date in the month limits. Callers must check
            ' for Nothing.
            ErrorToLog(ex, "", False, False)
            GetTarifFromString2 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The month traffic limits of a tariff or group record part; Nothing when the part is short.
    ''' </summary>
    Private Shared Function MonthLimitsFromString(Text As String) As MonthLimits
        ' The parts are not passed in order: the constructor gets parts 0, 5, 6, 4, 2, 3, 1 and 10
        ' in that sequence, part 8 becomes the month start and part 9 the reset flag, and part 7
        ' is not read.
        Dim dpi As String() = Split(Text, "||")
        ' Nine parts or fewer returns Nothing so that the caller keeps its existing limits;
        ' conversion errors are not caught here and reach the caller's Catch.
        If dpi.Length <= 9 Then Return Nothing
        Dim Limits As New MonthLimits(CDec(dpi(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 Nothing,
                                                 CLng(dpi(5)),
                                                 CLng(dpi(6)),
                                                 CSng(dpi(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 CLng(dpi(2)),
                                                 CLng(dpi(3)),
                                                 CSng(dpi(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 CBool(dpi(10)),
                                                 0, 0)
        ' CDate parses the part with the current culture, so the stored date text must match it.
        Limits.CurMonthStart = CDate(dpi(8))
        Limits.ResetTrafficOn1stDayInMonth = CBool(dpi(9))
        Return Limits
    End Function

    ''' <summary>
    ''' The day traffic limits of a tariff or group record part; Nothing when the part is short.
    ''' </summary>
    Private Shared Function DayLimitsFromString(Text As String) As DayLimits
        ' Uses the same part order as the month limits, but the flag comes from part 9, and parts
        ' 7 and 8 are not read.
        Dim dpi As String() = Split(Text, "||")
        ' Five parts or fewer returns Nothing; as with the month limits, conversion errors go to
        ' the caller.
        If dpi.Length <= 5 Then Return Nothing
        Return New DayLimits(CDec(dpi(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 Nothing,
                                                 CLng(dpi(5)),
                                                 CLng(dpi(6)),
                                                 CSng(dpi(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 CLng(dpi(2)),
                                                 CLng(dpi(3)),
                                                 CSng(dpi(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)),
                                                 CBool(dpi(9)),
                                                 0, 0)
    End Function

    ''' <summary>
    ''' Adds the RADIUS attributes of a record part: each a "**" entry of exactly three "||" parts
    ''' (GUID, name, value) with a numeric first part; other entries are skipped.
    ''' </summary>
    Private Shared Sub AddRADIUSAttributes(Text As String, Attributes As List(Of Settings.RADIUS_Attribute_Info))
        ' Entries are only appended and the list is never cleared. For example, "5||N||V**bad"
        ' adds one attribute with id 5, and "bad" is skipped because it splits into one part.
        For Each spt In Split(Text, "**")
            Dim tempSrr = Split(spt, "||")
            If tempSrr.Length = 3 Then
                If IsNumeric(tempSrr(0)) Then
                    ' The numeric first part goes through CInt, so it must fit an Integer or the
                    ' whole record fails in the caller.
                    Dim add As New Settings.RADIUS_Attribute_Info(CInt(tempSrr(0)),
                        tempSrr(1),
                        tempSrr(2))
                    If Not IsNothing(add) Then
                        Attributes.Add(add)
                    End If
                End If
            End If
        Next
    End Sub

End Class
End Namespace
