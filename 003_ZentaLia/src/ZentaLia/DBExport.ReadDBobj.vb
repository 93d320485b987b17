' Applies one stored configuration object to the running settings. ReadDBobj reads the
' system_objects row with the given ID, parses the JSON in its fourth column, and copies the
' values onto a tariff, a group or a MikroTik connection chosen by the code in the third column.
' An object not yet in memory is created and registered, and an existing one is edited in place.
' The initiator must be a cashier holding the matching permission. After the fields are set, the
' code makes names distinct, logs the action, raises resend flags, queues an SQL string from
' NewWeb, refreshes RADIUS users and ends with RefDBoj.
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Text
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Class DBExport

    ''' <summary>
    ''' GUID is both the system_objects row ID and the ID of the in-memory object to update. It is
    ''' passed by value, so replacing it further down for a new object does not reach the caller.
    ''' Initiator is looked up as a cashier GUID, and SQLobj runs the row query.
    ''' </summary>
    Public Sub ReadDBobj(GUID As Long, Initiator As Long, SQLobj As SQL)

        ' Everything sits inside one outer Try. A failure no inner block catches, such as a
        ' payload that does not parse or a top-level key read outside the section blocks, is
        ' logged at the end, and RefDBoj is then skipped.
        Try
            ' An unknown initiator returns at once, before the row is read, so no object changes
            ' and RefDBoj is not called.
            Dim curCashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(Initiator)
            If IsNothing(curCashier) Then Return
            ' GUID is a Long, so the concatenated condition is a number, e.g. 42 gives WHERE
            ' `id`=42. Each returned row is an object array; column 2 is read as the type code and
            ' column 3 as the JSON text.
            Dim objects As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM `system_objects` WHERE `id`=" & GUID & ";", False)

            ' An ID with no row does nothing at all, not even RefDBoj. When several rows come
            ' back, only the first is used.
            If objects.Count <= 0 Then
            Else
                ' Code 0 is handled as a tariff, 1 as a group and 2 as a MikroTik connection. Code
                ' 4, and any value not listed, applies nothing but still falls through to RefDBoj.
                Select Case objects(0)(2)
                    Case 0
                        ' Tariffs need ProcessTarifs. Without it the method returns before
                        ' parsing, so no tariff, link or cashier list is touched.
                        If Not curCashier.CheckPermission(Core_Base.CashierPermission.ProcessTarifs) Then Return

                        ' In VB the literal "\n" is the two characters backslash and n, not a line
                        ' break. This rewrites each JSON escape \n in the stored text into \r\n,
                        ' so after parsing, multi-line strings such as notes hold CR LF pairs
                        ' instead of a bare LF.
                        Dim json As String = objects(0)(3).ToString.Replace("\n", "\r\n")
                        ' The payload becomes a dictionary of Object values, and nested parts are
                        ' read late-bound by key or index, e.g. obj("TrafCostOBJ")("Schedule")(i).
                        ' Reading a top-level key that obj does not contain throws
                        ' KeyNotFoundException, which the section Try blocks below contain.
                        Dim obj As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(json)

                        ' This read sits outside the section Try blocks. A tariff payload without
                        ' an Information key therefore ends the whole call here, before any field
                        ' is applied. The same value is assigned to the tariff later, together
                        ' with the other text fields.
                        Dim Information As String = obj("Information")

                        ' The GUID lookup decides between edit and create. IsNeedToAdd carries
                        ' that choice to the registration step after the field copy, so a new
                        ' tariff is filled completely before it joins MyParams.Tarifs.
                        Dim curObj As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(GUID)
                        Dim IsNeedToAdd As Boolean = False
                        If IsNothing(curObj) Then
                            curObj = New Settings.TarifInfo
                            IsNeedToAdd = True
                        End If

                        ' Each group of fields below has its own Try, so a missing or malformed
                        ' key stops only the rest of that group. Fields already assigned keep
                        ' their new values, and the remaining ones keep what the tariff had
                        ' before, or its defaults when new. Later groups still run.
                        Try
                            With curObj
                                ' Name and Note sit outside the inner Try blocks. If either key is
                                ' missing, the whole field copy is skipped, yet registration,
                                ' logging and the RADIUS refresh below still run.
                                .Name = obj("NameText")
                                .Note = obj("Note")

                                Try
                                    ' MikrotikOBJ.control is a list of entries whose id values are
                                    ' connection GUIDs that this tariff should be linked to. An
                                    ' entry without an id is logged and skipped, and the others
                                    ' still count.
                                    Dim MikrotikOBJ = obj("MikrotikOBJ")
                                    MikrotikOBJ = MikrotikOBJ("control")

                                    Dim newLinkedMT As New List(Of Long)
                                    For Each ot In MikrotikOBJ
                                        Try
                                            Dim o2t = ot("id")
                                            newLinkedMT.Add(o2t)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next

                                    ' The links are kept on the connections, not on the tariff.
                                    ' The GUID is first removed from each connection's
                                    ' LinkedTarifs and then added back only where that
                                    ' connection's GUID is in the list. Example: control ids [5,7]
                                    ' with connections 5, 6 and 7 leave the tariff linked to 5 and
                                    ' 7 and unlinked from 6.
                                    For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim mt As Settings.Connection = MyParams.ConnectParams(i)
                                        mt.LinkedTarifs.Remove(GUID)
                                        If newLinkedMT.IndexOf(mt.GUID) > -1 Then mt.LinkedTarifs.Add(GUID)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' Cashier access is rebuilt the same way. Every cashier's
                                    ' CashierGroups loses this GUID and regains it only when that
                                    ' cashier's GUID appears in CashierOBJ.control.
                                    Dim CashierOBJ = obj("CashierOBJ")
                                    CashierOBJ = CashierOBJ("control")
                                    Dim newCash As New List(Of Long)
                                    For Each ot In CashierOBJ
                                        Try
                                            Dim o2t = ot("id")
                                            newCash.Add(o2t)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next

                                    For i As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                                        Dim c As Settings.CashierInfo = MyParams.CashiersList(i)
                                        c.CashierGroups.Remove(GUID)
                                        If newCash.IndexOf(c.GUID) > -1 Then c.CashierGroups.Add(GUID)
                                        ' ProcessCashierGroups runs for each cashier, changed or
                                        ' not, once that cashier's list is final for this object.
                                        c.ProcessCashierGroups()
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' Text amounts have BadDecimalSeparator replaced by
                                    ' GoodDecimalSeparator before CheckNumber, so a value written
                                    ' with the other separator arrives in the form this code
                                    ' expects. Plain counts and selections elsewhere go to
                                    ' CheckNumber without the swap.
                                    .TrafficCost = CheckNumber(obj("TrafCost").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .TrafficCostOut = CheckNumber(obj("TrafCostOut").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' UseTimePay switches on the hourly traffic-cost schedule kept
                                    ' in TimeBilling2, which is rebuilt from TrafCostOBJ.Schedule
                                    ' below.
                                    .UseTimePay = obj("TrafCostSchedule")
                                    Dim TrafCostOBJ As New List(Of Object)
                                    ' The schedule entries are copied into a plain list first, so
                                    ' the count is known before the string array is sized.
                                    For i As Integer = 0 To UBound(obj("TrafCostOBJ")("Schedule"))
                                        TrafCostOBJ.Add(obj("TrafCostOBJ")("Schedule")(i))
                                    Next
                                    Dim st0 As New StringBuilder
                                    ' Resizing, filling and the TimeBill call all happen inside
                                    ' one lock on TimeBillingData, so TimeBill works on the lines
                                    ' exactly as this loop wrote them.
                                    SyncLock .TimeBilling2.TimeBillingData
                                        ' ReDim to Count - 1 gives one slot per schedule entry,
                                        ' and an empty schedule gives a zero-length array.
                                        ReDim .TimeBilling2.TimeBillingData(TrafCostOBJ.Count - 1)
                                        For i As Integer = 0 To TrafCostOBJ.Count - 1
                                            Try
                                                ' The slot is blanked before the entry is read. An
                                                ' entry that throws therefore leaves an empty string
                                                ' rather than an older line, is logged without a
                                                ' message, and the loop moves on.
                                                .TimeBilling2.TimeBillingData(i) = ""
                                                Dim V = TrafCostOBJ(i)
                                                ' time is a list of hours, and only its first and
                                                ' last elements are used. In, Out and correction are
                                                ' also lists, and only their first element is taken.
                                                Dim tI As String = V("time")(0)
                                                Dim tinI As String = V("In")(0)
                                                Dim toutI As String = V("Out")(0)
                                                Dim correct = V("correction")(0).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                Dim noteI As String = V("note")
                                                ' The end hour is the last listed hour plus one, so
                                                ' the range excludes its end. For example, time
                                                ' [8,9,10] gives tI = 8 and tuI = 11, which is 8:00
                                                ' to 11:00, and [23] gives 23:00 to 24:00. A
                                                ' non-integer last hour throws in CInt and blanks
                                                ' the line.
                                                Dim tuI As String = CStr(CInt(V("time")(UBound(V("time")))) + 1)
                                                Dim id As Long
                                                ' An entry without an id gets a GetRandomString
                                                ' result built from the digits 0 to 9, converted to
                                                ' Long. An entry that already has one keeps it, so
                                                ' saving the same schedule again does not change its
                                                ' entry IDs.
                                                If CBool(V.ContainsKey("id")) Then id = V("id") Else id = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)

                                                ' A correction, In or Out value that is not numeric
                                                ' becomes 0 instead of failing, so an empty In value
                                                ' is stored as 0.
                                                If Not IsNumeric(correct) Then correct = 0
                                                If Not IsNumeric(tinI) Then tinI = 0
                                                If Not IsNumeric(toutI) Then toutI = 0

                                                ' Each stored line has six fields separated by ||:
                                                ' hour range, In, Out, correction, note and id.
                                                ' Example: time [8,9,10], In 5, Out 3, correction 2,
                                                ' note peak and id 42 give "8:00  --
                                                ' 11:00||5||3||2||peak||42", with two spaces on each
                                                ' side of the dashes.
                                                Dim s1 As String = tI & ":00  --  " & tuI & ":00" & "||" & tinI & "||" & toutI & "||" & correct & "||" & noteI & "||" & CStr(id)
                                                .TimeBilling2.TimeBillingData(i) = s1
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False)
                                            End Try
                                        Next
                                        ' TimeBill receives the finished lines together with
                                        ' TimeBilling2's per-hour Rx, Tx, priority and comment
                                        ' arrays and its Useds value. Every schedule in this
                                        ' method ends with the same call pattern on its own
                                        ' TimeBilling object.
                                        TimeBill(.TimeBilling2.TimeBillingData, .TimeBilling2.TopRx24h, .TimeBilling2.TopTx24h, .TimeBilling2.Priority24h, .TimeBilling2.Comment24h, .TimeBilling2.Useds)
                                    End SyncLock

                                    ' For both the daily and the monthly limits, the maximum
                                    ' traffic and the two priority values go through the separator
                                    ' swap. The Rx/Tx minimums and steps go to CheckNumber as they
                                    ' are.
                                    .DayTrafLimits.MaxDayTraffic = CheckNumber(obj("DialyLimit").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .DayTrafLimits.MinStepedRx = CheckNumber(obj("DialyLimitRx"))
                                    .DayTrafLimits.MinStepedTx = CheckNumber(obj("DialyLimitTx"))
                                    .DayTrafLimits.StepRx = CheckNumber(obj("DialyStepLimitRx"))
                                    .DayTrafLimits.StepTx = CheckNumber(obj("DialyStepLimitTx"))
                                    ' DialyPriorityBOXRx is stored as StepPriority and
                                    ' DialyPriorityBOXTx as MinStepedPriority. The monthly pair
                                    ' below uses the same mapping.
                                    .DayTrafLimits.StepPriority = CheckNumber(obj("DialyPriorityBOXRx").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .DayTrafLimits.MinStepedPriority = CheckNumber(obj("DialyPriorityBOXTx").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    ' A negative minimum priority is replaced by 1, so -3 becomes
                                    ' 1, while 0 and positive values stay. The monthly value gets
                                    ' the same rule, applied after its BlockOnZero is read.
                                    If .DayTrafLimits.MinStepedPriority < 0 Then .DayTrafLimits.MinStepedPriority = 1
                                    .DayTrafLimits.BlockOnZero = obj("DialyStepLimitBlocking")

                                    .MonthTrafLimits.MaxMonthTraffic = CheckNumber(obj("MonthLimit").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .MonthTrafLimits.MinStepedRx = CheckNumber(obj("MonthLimitRx"))
                                    .MonthTrafLimits.MinStepedTx = CheckNumber(obj("MonthLimitTx"))
                                    .MonthTrafLimits.StepRx = CheckNumber(obj("MonthStepLimitRx"))
                                    .MonthTrafLimits.StepTx = CheckNumber(obj("MonthStepLimitTx"))
                                    .MonthTrafLimits.StepPriority = CheckNumber(obj("MonthPriorityBOXRx").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .MonthTrafLimits.MinStepedPriority = CheckNumber(obj("MonthPriorityBOXTx").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .MonthTrafLimits.BlockOnZero = obj("MonthStepLimitBlocking")
                                    If .MonthTrafLimits.MinStepedPriority < 0 Then .MonthTrafLimits.MinStepedPriority = 1

                                    ' The fake limits and HideTrafficLimits close this section.
                                    ' HideTrafficLimits arrives as a number, and any non-zero
                                    ' value becomes True.
                                    .UseFakeLimits = obj("FakeLimit")
                                    .FakeTopRx = CheckNumber(obj("FakeLimitRx"))
                                    .FakeTopTx = CheckNumber(obj("FakeLimitTx"))
                                    .HideTrafficLimits = CBool(CheckNumber(obj("HideTrafficLimits")))

                                Catch ex As Exception
                                    ErrorToLog(ex, "", False)
                                End Try
                                Try
                                    ' Credit, the blocked-access speed percentage, the starting
                                    ' balance and the free traffic and time amounts all take the
                                    ' separator swap. The two type fields are plain numbers.
                                    .Credit = CheckNumber(obj("CreditText").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .CreditSpeedProz = CheckNumber(obj("CreditProz").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .CreditSpeedType = CheckNumber(obj("CreditSpeedType"))

                                    .AccessWhenBlockedSpeedPercent = CheckNumber(obj("BlockedSpeed").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .AccessWhenBlockedType = CheckNumber(obj("AccessWhenBlockedType"))

                                    .DefaultBallance = CheckNumber(obj("StartBal").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))

                                    .FreeTraffic = CheckNumber(obj("FreeTraf").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .FreeTime = CheckNumber(obj("FreeTime").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .InputTrafWithOutput = obj("InputTrafWithOutput")

                                    .Information = obj("Information")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' The speed section sets LimitsOnOFF, priority, burst and the
                                    ' flat top speeds first, because the flat speeds seed every
                                    ' hour of the 24-hour arrays before the schedule lines are
                                    ' applied.
                                    .LimitsOnOFF = obj("SpeedLimit")

                                    .Priority = CheckNumber(obj("PriorityBOX"))

                                    .BurstProz = CheckNumber(obj("BurstProz"))
                                    .BurstTime = CheckNumber(obj("BurstTime"))

                                    ' The RxText value is stored as TopTx and TxText as TopRx. The
                                    ' group branch uses the same crossing.
                                    .TopTx = CheckNumber(obj("RxText"))
                                    .TopRx = CheckNumber(obj("TxText"))
                                    ' ReDim Preserve keeps existing values while making sure there
                                    ' are 24 slots, indices 0 to 23, one per hour. The loop then
                                    ' writes the flat speeds into every hour, so each hour starts
                                    ' from them before TimeBill runs.
                                    ReDim Preserve .TimeBilling.TopRx24h(23)
                                    ReDim Preserve .TimeBilling.TopTx24h(23)
                                    For i As Integer = 0 To 23
                                        .TimeBilling.TopTx24h(i) = .TopTx
                                        .TimeBilling.TopRx24h(i) = .TopRx
                                    Next

                                    ' UseTimeBilling toggles the speed schedule read from
                                    ' SpeedLimitOBJ.Schedule. Its lines use the same six-field
                                    ' layout as the cost schedule, with priority in place of
                                    ' correction.
                                    .UseTimeBilling = obj("TimeCheck")

                                    Dim TimeBilling As New List(Of Object)
                                    For i As Integer = 0 To UBound(obj("SpeedLimitOBJ")("Schedule"))
                                        TimeBilling.Add(obj("SpeedLimitOBJ")("Schedule")(i))
                                    Next

                                    Dim st As New StringBuilder
                                    SyncLock .TimeBilling.TimeBillingData
                                        ReDim .TimeBilling.TimeBillingData(TimeBilling.Count - 1)
                                        For I As Integer = 0 To TimeBilling.Count - 1
                                            ' The slot is blanked before the Try here too, so a
                                            ' bad entry leaves an empty line at its own index.
                                            .TimeBilling.TimeBillingData(I) = ""
                                            Try
                                                Dim V = TimeBilling(I)
                                                Dim tI As String = V("time")(0)
                                                Dim tinI As String = V("In")(0)
                                                Dim toutI As String = V("Out")(0)
                                                ' Priority is decimal text with the separator
                                                ' swapped, and a value that is not numeric becomes 0
                                                ' below.
                                                Dim priority = V("priority")(0).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                Dim noteI As String = V("note")
                                                Dim tuI As String = CStr(CInt(V("time")(UBound(V("time")))) + 1)
                                                Dim id As Long
                                                If CBool(V.ContainsKey("id")) Then id = V("id") Else id = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)

                                                If Not IsNumeric(priority) Then priority = 0
                                                If Not IsNumeric(tinI) Then tinI = 0
                                                If Not IsNumeric(toutI) Then toutI = 0

                                                Dim s1 As String = tI & ":00  --  " & tuI & ":00" & "||" & tinI & "||" & toutI & "||" & priority & "||" & noteI & "||" & CStr(id)
                                                .TimeBilling.TimeBillingData(I) = s1
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False)
                                            End Try
                                        Next
                                        ' TimeBill gets the speed lines with the 24-hour arrays
                                        ' that were just seeded with TopRx and TopTx.
                                        TimeBill(.TimeBilling.TimeBillingData, .TimeBilling.TopRx24h, .TimeBilling.TopTx24h, .TimeBilling.Priority24h, .TimeBilling.Comment24h, .TimeBilling.Useds)
                                    End SyncLock
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try


                                Try
                                    ' In the fee section, amounts take the separator swap and the
                                    ' period and option fields are plain numbers. AlwaysFullPay
                                    ' and the PartPay fields go through Int, which drops the
                                    ' fraction toward negative infinity: 2.7 gives 2 and -2.3
                                    ' gives -3.
                                    .DayCost = CheckNumber(obj("DayCost").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))

                                    .PortPay = CheckNumber(obj("PortPay").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))

                                    .PortFeeMaxDays = CheckNumber(obj("PortFeeMaxDays"))
                                    .DayOrMonthCost = CheckNumber(obj("DayOrMonth"))
                                    .DayOrMonth2 = CheckNumber(obj("DayOrMonth2"))
                                    .TarifFeeDate = CheckNumber(obj("DayPay"))
                                    .PayIfActive = CheckNumber(obj("PayOptions"))
                                    .PayTime = CheckNumber(obj("PayTime"))
                                    .FeeAfterNpays = CheckNumber(obj("FeeAfterNpays"))

                                    .MinTrafficSize = CheckNumber(obj("MinTrafficSize").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .PayIfStoped = obj("PayIfStoped")
                                    .PayIfstopedDays = obj("PayIfstopedDays")
                                    .PayIfStopedType = obj("PayIfStopedType")
                                    .AlwaysFullPay = Int(obj("AlwaysFullPay"))
                                    .PartPay = Int(obj("PartPay"))
                                    .PartPayType = Int(obj("PartPayType"))
                                    .PartPayAfterDays = Int(obj("PartPayAfterDays"))
                                    .NoPayOnLowerTariff = obj("NoPayOnLowerTariff")

                                    .DefaultBallanceOption = obj("PartPay")
                                    .PartPayAfterBlock = obj("PartPayAfterBlock")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' This value has its own Try, so a payload without
                                    ' AfterBlockMonthPaymentNeeded leaves the fee fields above
                                    ' applied and the sections below still run.
                                    .AfterBlockMonthPaymentNeeded = Int(obj("AfterBlockMonthPaymentNeeded"))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' The three flags switch turbo, delayed fee and reservation on
                                    ' or off. The three box selections are stored as the Linked
                                    ' numbers for those features.
                                    .TurboEnabled = obj("TurboEnabled")
                                    .DelayedFeeEnabled = obj("DelayedFeeEnable")
                                    .ReservingEnabled = obj("ReservingEnabled")
                                    .LinkedDelayedPay = CheckNumber(obj("CreditsBOX"))
                                    .LinkedTurbo = CheckNumber(obj("TurbosBOX"))
                                    .LinkedReservation = CheckNumber(obj("ReservingBOX"))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try


                                Try
                                    ' The tariff-change cost takes the separator swap, and the
                                    ' change terms are a plain number.
                                    .ChangeTarifCost = CheckNumber(obj("ChangeTarifCost").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .ChangeTarifTerms2 = CheckNumber(obj("ChangeTarifTerms2"))
                                    .ResetTrafficAfterSetTarif = obj("ResetTrafficAfterSetTarif")
                                    .GetoutAfterPeriod = obj("GetoutAfterPeriod")
                                    .AfterChangeTarifUseRecalculate = obj("AfterChangeTarifUseRecalculate")
                                    .TarifDescr = obj("TarifDescr")

                                    ' TarifsToChange is cleared and then refilled from the ids in
                                    ' GroupsList.go. If reading fails part-way, the ids added
                                    ' before the failure remain and the rest are missing.
                                    .TarifsToChange.Clear()
                                    For i As Integer = 0 To UBound(obj("GroupsList")("go"))
                                        .TarifsToChange.Add(obj("GroupsList")("go")(i)("id"))
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    .AutoAddClients = obj("AutoAddClients")

                                    ' AutoAddRanges is rebuilt from AutoAddClientsOBJ.pool. Each
                                    ' range takes its In and Out values and an id, keeping a
                                    ' stored id or generating one, so repeated saves keep the
                                    ' range IDs.
                                    .AutoAddRanges.Clear()
                                    For i As Integer = 0 To UBound(obj("AutoAddClientsOBJ")("pool"))
                                        Dim V = obj("AutoAddClientsOBJ")("pool")(i)
                                        Dim guI As Long
                                        If CBool(V.ContainsKey("id")) Then guI = V("id") Else guI = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        Dim key As New IPRange(V("In"), V("Out"), guI)
                                        If Not IsNothing(key) Then .AutoAddRanges.Add(key)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' RADIUS attributes are rebuilt from the RADattr entries. A
                                    ' missing id gets a GetRandomString value called with 6
                                    ' instead of 15, and every id goes through CInt. A stored id
                                    ' beyond the Integer range therefore throws and ends the
                                    ' rebuild, leaving only the attributes added before it.
                                    .RADIUS_Attributes.Clear()
                                    For i As Integer = 0 To UBound(obj("RADIUS_AttributesOBJ")("RADattr"))
                                        Dim V = obj("RADIUS_AttributesOBJ")("RADattr")(i)
                                        Dim RadAttributeID As Long
                                        If CBool(V.ContainsKey("id")) Then RadAttributeID = V("id") Else RadAttributeID = GetRandomString(6, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        Dim RadAttributeBuffer As New Settings.RADIUS_Attribute_Info(CInt(RadAttributeID), V("Name"), V("Value"))
                                        If Not IsNothing(RadAttributeBuffer) Then .RADIUS_Attributes.Add(RadAttributeBuffer)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' For the telnet and script hooks, the on/off command texts
                                    ' are stored as given and the connection and script selections
                                    ' as numbers.
                                    .UseTelnet = obj("UseTelnet")
                                    .TelnetConnection = CheckNumber(obj("TelnetConnectionsList"))
                                    .TelnetOnCommands = obj("OnCommands")
                                    .TelnetOffCommands = obj("OffCommands")

                                    .UseScript = obj("UseScript")
                                    .LinkedOnScriptGUID = CheckNumber(obj("ScriptsList1"))
                                    .LinkedOffScriptGUID = CheckNumber(obj("ScriptsList2"))

                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                ' The enter lists are cleared and refilled before the leave lists
                                ' are cleared. A failure while reading activate therefore leaves
                                ' both leave lists as they were.
                                Try
                                    ' In the activate entries, connect True goes to
                                    ' EnterTariffServicesListGUIDs and False to
                                    ' EnterTariffServicesListGUIDs2.
                                    .EnterTariffServicesListGUIDs.Clear()
                                    .EnterTariffServicesListGUIDs2.Clear()
                                    For i As Integer = 0 To UBound(obj("ServicesList")("activate"))
                                        Dim V = obj("ServicesList")("activate")(i)
                                        If V("connect") Then
                                            .EnterTariffServicesListGUIDs.Add(V("id"))
                                        Else
                                            .EnterTariffServicesListGUIDs2.Add(V("id"))
                                        End If
                                    Next
                                    ' In the deactivate entries, connect True goes to
                                    ' LeaveTariffServicesListGUIDs2 and False to
                                    ' LeaveTariffServicesListGUIDs, the reverse of the pairing
                                    ' used for activate.
                                    .LeaveTariffServicesListGUIDs.Clear()
                                    .LeaveTariffServicesListGUIDs2.Clear()
                                    For i As Integer = 0 To UBound(obj("ServicesList")("deactivate"))
                                        Dim V = obj("ServicesList")("deactivate")(i)
                                        If V("connect") Then
                                            .LeaveTariffServicesListGUIDs2.Add(V("id"))
                                        Else
                                            .LeaveTariffServicesListGUIDs.Add(V("id"))
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' For the client start and stop lists, from activate2 and
                                    ' deactivate2, connect True goes to the list without the 2
                                    ' suffix in both loops. As above, the stop lists are only
                                    ' cleared once the start lists are done.
                                    .ClientStartServicesListGUIDs.Clear()
                                    .ClientStartServicesListGUIDs2.Clear()
                                    For i As Integer = 0 To UBound(obj("ServicesList")("activate2"))
                                        Dim V = obj("ServicesList")("activate2")(i)
                                        If V("connect") Then
                                            .ClientStartServicesListGUIDs.Add(V("id"))
                                        Else
                                            .ClientStartServicesListGUIDs2.Add(V("id"))
                                        End If
                                    Next
                                    .ClientStopServicesListGUIDs.Clear()
                                    .ClientStopServicesListGUIDs2.Clear()
                                    For i As Integer = 0 To UBound(obj("ServicesList")("deactivate2"))
                                        Dim V = obj("ServicesList")("deactivate2")(i)
                                        If V("connect") Then
                                            .ClientStopServicesListGUIDs.Add(V("id"))
                                        Else
                                            .ClientStopServicesListGUIDs2.Add(V("id"))
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' This section holds CallerID, interfaces, pools, PPP
                                    ' profiles, queue kind and fee-time options. Any key missing
                                    ' here leaves it and every later field in the section
                                    ' unchanged.
                                    .UseCallerID = obj("CallerID")
                                    .CallerIDMode = CheckNumber(obj("CallerIDMode"))
                                    .DefInterface = obj("DefInterface")
                                    .OutInterface2 = obj("OutInterface2")
                                    .LinkedPoolGUID = CheckNumber(obj("PoolCombo"))
                                    .LinkedPoolGUID2 = CheckNumber(obj("PoolCombo2"))
                                    .PPPprofile = obj("PPPprofile")
                                    .PPPprofile2 = obj("PPPprofile2")
                                    .SQkind = obj("SQkind")
                                    ' An empty SQkind becomes sfq. A value not found in
                                    ' MyParams.GoodQueueTypes then becomes that list's first
                                    ' entry, so even sfq is replaced if the list does not contain
                                    ' it.
                                    If .SQkind.Length = 0 Then .SQkind = "sfq"
                                    ' GoodQueueTypes must hold at least one entry. Otherwise the
                                    ' index throws, and ContractPreffix and the fields after it in
                                    ' this section are not set.
                                    If MyParams.GoodQueueTypes.IndexOf(.SQkind) < 0 Then .SQkind = MyParams.GoodQueueTypes(0)
                                    .ContractPreffix = obj("ContractPreffix")
                                    .TarifFeeTime = CheckNumber(obj("UseTarifFeeTime"))
                                    .FeeTime = obj("FeeTime")
                                    .BlockWithoutAgent = obj("BlockWithoutAgent")
                                    .NoWriteGetway = obj("NoWriteGetwayCheck")

                                    .RefreshIP = obj("RefreshIP")

                                    .CorrectBallanceOnPrePayment = obj("CorrectBallanceOnPrePayment")
                                    .PlanedStartAtFirst = obj("PlanedStartAtFirst")
                                    .PlanedStartAtFirstSize = CheckNumber(obj("PlanedStartAtFirstSize"))

                                    .SimpleQueueParent = obj("SimpleQueueParent")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' Friendly access and the UserManager profile are in a last
                                    ' small Try, so failures in earlier sections do not stop them.
                                    .UseFriendlyAccess = obj("UseFriendlyAccess")
                                    .LinkedFriendlyAccess = CheckNumber(obj("LinkedFriendlyAccess"))
                                    .UserManagerProfile = obj("UserManagerProfile")
                                    .AfterEndTarifUseRecalculate = obj("AfterEndTarifUseRecalculate")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                            End With

                            Dim NewCode As String = ""
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        ' A new tariff is registered only after all of its fields are set.
                        If IsNeedToAdd Then
                            ' The GUID is checked again before it is assigned. If a tariff with it
                            ' now exists, a GetRandomString value becomes the new ID.
                            If Not IsNothing(FindIndexCore.FindTarifIndexFromGUID(GUID)) Then GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                            curObj.GUID = GUID

                            ' A name already used by another tariff gets "_" and a GetRandomString
                            ' value appended, so Basic becomes Basic_ followed by the generated
                            ' digits.
                            If Not IsNothing(FindIndexCore.FindTarifIndex(curObj.Name)) Then
                                With curObj
                                    .Name = .Name & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                End With
                            End If
                            ' Only now does the tariff join MyParams.Tarifs. The initiating
                            ' cashier's CashierGroups receives its GUID in addition to any
                            ' CashierOBJ links, and the cashier's groups are processed again.
                            MyParams.Tarifs.Add(curObj)
                            curCashier.CashierGroups.Add(curObj.GUID)
                            curCashier.ProcessCashierGroups()

                            ' A non-Nothing SVCc is what enables the resend flags. The cashier
                            ' list is flagged here because the creator's groups changed.
                            If Not IsNothing(SVCc) Then NeedToResend_Cashiers = True

                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.Name)
                        Else

                            ' On an edit, every other tariff is compared by NameUP. Each match
                            ' appends "_" and a GetRandomString value to this tariff's Name, and
                            ' the remaining comparisons use the lengthened name.
                            For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                Dim g = MyParams.Tarifs(i)
                                If Not g.GUID = GUID Then
                                    If g.NameUP = curObj.NameUP Then
                                        With curObj
                                            .Name = .Name & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        End With
                                    End If
                                End If
                            Next

                            ' Users whose tariff GUID matches are flagged so that their speed
                            ' limits are recalculated. Trigger_TariffEdited then gets the updated
                            ' tariff, and the edit is logged with the final name.
                            For I As Integer = UsersArray.Count - 1 To 0 Step -1
                                With UsersArray(I)
                                    If .Billing.Tarif.GUID = curObj.GUID Then
                                        .Billing.NeedToUpdateSpeedLimits = True
                                    End If
                                End With
                            Next

                            Trigger_TariffEdited(curObj)

                            WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.Name)
                        End If

                        ' The tariff resend flag is raised for new and edited tariffs alike, again
                        ' only when SVCc is set.
                        If Not IsNothing(SVCc) Then
                            NeedToResend_Tarifs = True
                        End If

                        Dim NW As New NewWeb
                        Dim ss As New List(Of String)
                        Dim alldirections As New List(Of Object)
                        Dim alldirID As New List(Of Integer)
                        ' The cached _CurFrienlyAccess, _Reserving, _Turbo and _DelayedFee
                        ' references are cleared, and NeedToUpdateSpeedLimits is set, before the
                        ' tariff string is built from the updated Linked values.
                        curObj._CurFrienlyAccess = Nothing
                        curObj._Reserving = Nothing
                        curObj._Turbo = Nothing
                        curObj._DelayedFee = Nothing
                        curObj.NeedToUpdateSpeedLimits = True
                        ' MakeTarifString receives this tariff's position in MyParams.Tarifs,
                        ' found by reference. Only the first string it puts into ss is queued to
                        ' the SQL stack, and nothing is queued when it adds none.
                        NW.MakeTarifString(MyParams.Tarifs.IndexOf(curObj), alldirections, alldirID, ss, True)
                        If ss.Count > 0 Then
                            AddToSQLStack(ss.Item(0), False, "-1", Settings.PaymentTypeID.BusinessRU)
                        End If

                        ' Every user on this tariff is removed from RADIUS and inserted again, so
                        ' that RADIUS holds entries built from the new settings. The loop walks
                        ' UsersArray from the end by index.
                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                            With UsersArray(i)
                                If .Billing.Tarif.GUID = curObj.GUID Then
                                    ClearUserInRADIUS(UsersArray(i))
                                    InsertUserToRADIUS(UsersArray(i))
                                End If
                            End With
                        Next

                    Case 1
                        ' Groups need ProcessGroups. Without it the method returns before parsing
                        ' and skips RefDBoj.
                        If Not curCashier.CheckPermission(Core_Base.CashierPermission.ProcessGroups) Then Return

                        ' These flags record whether the payload needs per-user MikroTik work
                        ' after an edit. They start False, and only the options section below can
                        ' change them.
                        Dim WriteMikrotikACLlistIfNeed As Boolean = False
                        Dim NeedFlushIPs As Boolean = False
                        Dim NeedFlushDHCPData As Boolean = False

                        Dim json As String = objects(0)(3).ToString.Replace("\n", "\r\n")
                        Dim obj As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(json)

                        ' As for tariffs, the GUID lookup picks edit or create, and a new group is
                        ' only registered after its fields are filled.
                        Dim curObj As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(GUID)
                        Dim IsNeedToAdd As Boolean = False
                        If IsNothing(curObj) Then
                            curObj = New Settings.GroupInfo
                            IsNeedToAdd = True
                        End If
                        Try
                            With curObj
                                ' Name is outside the inner Try blocks. A payload without NameText
                                ' skips the whole field copy, but registration and the refresh
                                ' still run.
                                .Name = obj("NameText")
                                Try
                                    Dim MikrotikOBJ = obj("MikrotikOBJ")
                                    MikrotikOBJ = MikrotikOBJ("control")
                                    Dim newLinkedMT As New List(Of Long)
                                    For Each ot In MikrotikOBJ
                                        Try
                                            Dim o2t = ot("id")
                                            newLinkedMT.Add(o2t)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next

                                    ' Group links to connections use the same LinkedTarifs list on
                                    ' each connection, keyed by the group's GUID. The list is
                                    ' rebuilt the same way as for tariffs: removed everywhere,
                                    ' then added back where the connection's GUID is listed.
                                    For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim mt As Settings.Connection = MyParams.ConnectParams(i)
                                        mt.LinkedTarifs.Remove(GUID)
                                        If newLinkedMT.IndexOf(mt.GUID) > -1 Then mt.LinkedTarifs.Add(GUID)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    Dim CashierOBJ = obj("CashierOBJ")
                                    CashierOBJ = CashierOBJ("control")
                                    Dim newCash As New List(Of Long)
                                    For Each ot In CashierOBJ
                                        Try
                                            Dim o2t = ot("id")
                                            newCash.Add(o2t)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next

                                    ' Cashier access is rebuilt as for tariffs, and
                                    ' ProcessCashierGroups runs for every cashier.
                                    For i As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                                        Dim c As Settings.CashierInfo = MyParams.CashiersList(i)
                                        c.CashierGroups.Remove(GUID)
                                        If newCash.IndexOf(c.GUID) > -1 Then c.CashierGroups.Add(GUID)
                                        c.ProcessCashierGroups()
                                    Next

                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' Pools are numeric selections. The PPP profiles, contract
                                    ' prefix and interfaces are stored as given, and
                                    ' InfineteAdrList closes the section.
                                    .LinkedPoolGUID = CheckNumber(obj("PoolCombo"))
                                    .LinkedPoolGUID2 = CheckNumber(obj("PoolCombo2"))
                                    .PPPprofile = obj("PPPprofile")
                                    .PPPprofile2 = obj("PPPprofile2")
                                    .ContractPreffix = obj("ContractPreffix")
                                    .DefInterface = obj("DefInterface")
                                    .OutInterface2 = obj("OutInterface2")

                                    .InfineteAdrList = obj("InfineteAdrList")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' The absolute and total speed switches are stored as given,
                                    ' with their percentages and type as numbers.
                                    .AbsoluteSpeed = obj("AbsoluteSpeed")
                                    .AbsoluteSpeedProz = CheckNumber(obj("AbsoluteSpeedProz"))
                                    .AbsoluteSpeedType = CheckNumber(obj("AbsoluteSpeedType"))
                                    .TotalSpeed = obj("TotalSpeed")
                                    .TotalSpeedProz = CheckNumber(obj("TotalSpeedProz"))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    ' The group speed section mirrors the tariff one. The flat
                                    ' speeds seed all 24 hours, then the schedule lines are
                                    ' rebuilt and passed to TimeBill. Groups have no priority
                                    ' boxes here and no negative-priority rule.
                                    .LimitsOnOFF = obj("LimitsOnOFF")

                                    .TopTx = CheckNumber(obj("RxText"))
                                    .TopRx = CheckNumber(obj("TxText"))
                                    ReDim Preserve .TimeBilling.TopRx24h(23)
                                    ReDim Preserve .TimeBilling.TopTx24h(23)
                                    For i As Integer = 0 To 23
                                        .TimeBilling.TopTx24h(i) = .TopTx
                                        .TimeBilling.TopRx24h(i) = .TopRx
                                    Next

                                    .UseTimeBilling = obj("TimeCheck")

                                    Dim TimeBilling As New List(Of Object)
                                    For i As Integer = 0 To UBound(obj("SpeedLimitOBJ")("Schedule"))
                                        TimeBilling.Add(obj("SpeedLimitOBJ")("Schedule")(i))
                                    Next

                                    SyncLock .TimeBilling.TimeBillingData
                                        ReDim .TimeBilling.TimeBillingData(TimeBilling.Count - 1)
                                        For i As Integer = 0 To TimeBilling.Count - 1
                                            .TimeBilling.TimeBillingData(i) = ""
                                            Try
                                                Dim V = TimeBilling(i)
                                                Dim tI As String = V("time")(0)
                                                Dim tinI As String = V("In")(0)
                                                Dim toutI As String = V("Out")(0)
                                                Dim priority = V("priority")(0).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                Dim noteI As String = V("note")
                                                ' The end hour is again the last listed hour plus
                                                ' one, so time [0] gives 0:00 to 1:00 and [18,19]
                                                ' gives 18:00 to 20:00.
                                                Dim tuI As String = CStr(CInt(V("time")(UBound(V("time")))) + 1)
                                                Dim id As Long
                                                If CBool(V.ContainsKey("id")) Then id = V("id") Else id = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)

                                                If Not IsNumeric(priority) Then priority = 0
                                                If Not IsNumeric(tinI) Then tinI = 0
                                                If Not IsNumeric(toutI) Then toutI = 0

                                                Dim s1 As String = tI & ":00  --  " & tuI & ":00" & "||" & tinI & "||" & toutI & "||" & priority & "||" & noteI & "||" & CStr(id)
                                                .TimeBilling.TimeBillingData(i) = s1
                                            Catch ex As Exception
                                                ErrorToLog(ex, "", False)
                                            End Try
                                        Next
                                        TimeBill(.TimeBilling.TimeBillingData, .TimeBilling.TopRx24h, .TimeBilling.TopTx24h, .TimeBilling.Priority24h, .TimeBilling.Comment24h, .TimeBilling.Useds)
                                    End SyncLock

                                    ' The daily and monthly maximums take the separator swap, and
                                    ' the Rx/Tx minimums and steps are plain numbers.
                                    .DayTrafLimits.MaxDayTraffic = CheckNumber(obj("DialyLimit").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .DayTrafLimits.MinStepedRx = CheckNumber(obj("DialyLimitRx"))
                                    .DayTrafLimits.MinStepedTx = CheckNumber(obj("DialyLimitTx"))
                                    .DayTrafLimits.StepRx = CheckNumber(obj("DialyStepLimitRx"))
                                    .DayTrafLimits.StepTx = CheckNumber(obj("DialyStepLimitTx"))
                                    .DayTrafLimits.BlockOnZero = obj("DialyStepLimitBlocking")

                                    .MonthTrafLimits.MaxMonthTraffic = CheckNumber(obj("MonthLimit").ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    .MonthTrafLimits.MinStepedRx = CheckNumber(obj("MonthLimitRx"))
                                    .MonthTrafLimits.MinStepedTx = CheckNumber(obj("MonthLimitTx"))
                                    .MonthTrafLimits.StepRx = CheckNumber(obj("MonthStepLimitRx"))
                                    .MonthTrafLimits.StepTx = CheckNumber(obj("MonthStepLimitTx"))
                                    .MonthTrafLimits.BlockOnZero = obj("MonthStepLimitBlocking")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' The RADIUS attribute rebuild is the same as for tariffs,
                                    ' including the 6-digit generated id and the CInt range limit.
                                    .RADIUS_Attributes.Clear()
                                    For i As Integer = 0 To UBound(obj("RADIUS_AttributesOBJ")("RADattr"))
                                        Dim V = obj("RADIUS_AttributesOBJ")("RADattr")(i)
                                        Dim RadAttributeID As Long
                                        If CBool(V.ContainsKey("id")) Then RadAttributeID = V("id") Else RadAttributeID = GetRandomString(6, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        Dim RadAttributeBuffer As New Settings.RADIUS_Attribute_Info(CInt(RadAttributeID), V("Name"), V("Value"))
                                        If Not IsNothing(RadAttributeBuffer) Then .RADIUS_Attributes.Add(RadAttributeBuffer)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' AutoAdd and AddOnlyOnCreate are numbers. The ranges come
                                    ' from AutoAddOBJ.pool, whereas tariffs read
                                    ' AutoAddClientsOBJ.pool, and each range keeps or generates
                                    ' its id as before.
                                    .AutoAdd = CheckNumber(obj("AutoAdd"))
                                    .AddOnlyOnCreate = CheckNumber(obj("AddOnlyOnCreate"))

                                    .AutoAddRanges.Clear()
                                    For i As Integer = 0 To UBound(obj("AutoAddOBJ")("pool"))
                                        Dim V = obj("AutoAddOBJ")("pool")(i)
                                        Dim guI As Long
                                        If CBool(V.ContainsKey("id")) Then guI = V("id") Else guI = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        Dim key As New IPRange(V("In"), V("Out"), guI)
                                        If Not IsNothing(key) Then .AutoAddRanges.Add(key)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    .UseTelnet = obj("UseTelnet")
                                    .TelnetConnection = CheckNumber(obj("TelnetConnectionsList"))
                                    .TelnetOnCommands = obj("OnCommands")
                                    .TelnetOffCommands = obj("OffCommands")

                                    .UseScript = obj("UseScript")
                                    .LinkedOnScriptGUID = CheckNumber(obj("ScriptsList1"))
                                    .LinkedOffScriptGUID = CheckNumber(obj("ScriptsList2"))
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' In the largest group section, one missing key stops
                                    ' everything after it, including the queue checks, the payment
                                    ' links and Information.
                                    .BlockWithoutAgent = obj("BlockWithoutAgent")
                                    .NoWriteGetway = obj("NoWriteGetwayCheck")

                                    .UseInterfaceSpeedLimit = obj("UseInterfaceSpeedLimit")

                                    .InputTrafWithOutput = obj("InputTrafWithOutput")

                                    .ChangePortStatus = obj("ChangePortStatus")

                                    .PersonalWebAuth = obj("PersonalWebAuth")

                                    .SyncToUserManager = obj("SyncToUserManager")
                                    .UserManagerChangeUserState = obj("UserManagerChangeUserState")
                                    .UserManagerCustomer = obj("UserManagerCustomer")
                                    ' The old UserManagerProfile is compared before the next line
                                    ' overwrites it. Swapping the two lines would make the flag
                                    ' False every time. A True value later queues UserManager
                                    ' changes for the group's users.
                                    WriteMikrotikACLlistIfNeed = (curObj.UserManagerProfile <> obj("UserManagerProfile"))
                                    .UserManagerProfile = obj("UserManagerProfile")

                                    .WriteToACL = obj("WriteToACL")
                                    ' Same pattern: NeedFlushIPs is True only when UseClientID
                                    ' changes, so it has to be computed before the assignment.
                                    NeedFlushIPs = (.UseClientID <> obj("UseClientID"))
                                    .UseClientID = obj("UseClientID")
                                    .GetUsersFirstMAC = obj("GetUsersFirstMAC")
                                    .DHCP_Server = obj("DHCP_Servers")
                                    .SQkind = obj("SQkind")
                                    If .SQkind.Length = 0 Then .SQkind = "sfq"
                                    ' TotalQueueType is optional. A missing key is ignored and the
                                    ' previous value stays until the allowed-list check.
                                    Try
                                        .TotalQueueType = obj("TotalQueueType")
                                    Catch : End Try

                                    ' Unknown values fall back: SQkind to the first GoodQueueTypes
                                    ' entry and TotalQueueType to the second GoodTotalQueueTypes
                                    ' entry, at index 1, so that list needs at least two entries.
                                    ' If either index throws, the payment links and Information
                                    ' below are not read.
                                    If MyParams.GoodQueueTypes.IndexOf(.SQkind) < 0 Then .SQkind = MyParams.GoodQueueTypes(0)
                                    If MyParams.GoodTotalQueueTypes.IndexOf(.TotalQueueType) < 0 Then .TotalQueueType = MyParams.GoodTotalQueueTypes(1)

                                    ' The notification cards and payment links are stored as
                                    ' numbers, except LinkedQiwiBOX, which is stored as given.
                                    .ParentSMSCard = CheckNumber(obj("ParentSMSCard"))
                                    .ParentTelegramCard = CheckNumber(obj("ParentTelegramCard"))
                                    .LinkedQiwiBOX = obj("LinkedQiwiBOX")
                                    .LinkedLiqpay = CheckNumber(obj("LinkedLiqpay"))
                                    .LinkedYandex = CheckNumber(obj("LinkedYandex"))
                                    .LinkedPayeer = CheckNumber(obj("LinkedPayeer"))
                                    .LinkedOnpay = CheckNumber(obj("LinkedOnpay"))
                                    .LinkedVivaWallet = CheckNumber(obj("LinkedVivaWallet"))
                                    .LinkedYaKassa = CheckNumber(obj("LinkedYaKassa"))
                                    .LinkedSberbank = CheckNumber(obj("LinkedSberbank"))
                                    .LinkedClickUZ = CheckNumber(obj("LinkedClickUZ"))
                                    .LinkediPayUA = CheckNumber(obj("LinkediPayUA"))
                                    .LinkedTinkoff = CheckNumber(obj("LinkedTinkoff"))
                                    .LinkedPayPlug = CheckNumber(obj("LinkedPayPlug"))
                                    .LinkedROBOKASSA = CheckNumber(obj("LinkedROBOKASSA"))
                                    .LinkedProdamus = CheckNumber(obj("LinkedProdamus"))
                                    .LinkedBusinessRU = CheckNumber(obj("LinkedBusinessRU"))
                                    .LinkedInitPRO = CheckNumber(obj("LinkedInitPRO"))
                                    .LinkedPayMe = CheckNumber(obj("LinkedPayMe"))
                                    .LinkedPayHUB = CheckNumber(obj("LinkedPayHUB"))

                                    .OnlySMS = CheckNumber(obj("OnlySMS"))

                                    .Information = obj("Information")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            End With
                            Dim NewCode As String = ""
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        If IsNeedToAdd Then
                            ' If a group with this GUID now exists, a GetRandomString value
                            ' replaces the ID.
                            If Not IsNothing(FindIndexCore.FindGroupIndexFromGUID(GUID)) Then GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                            curObj.GUID = GUID

                            If Not IsNothing(FindIndexCore.FindTarifIndex(curObj.Name)) Then
                                With curObj
                                    .Name = .Name & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                End With
                            End If
                            ' The creator's CashierGroups receives the new group, and the cashier
                            ' list is flagged for resend, before the group is appended to
                            ' MyParams.Groups.
                            curCashier.CashierGroups.Add(curObj.GUID)
                            curCashier.ProcessCashierGroups()
                            If Not IsNothing(SVCc) Then NeedToResend_Cashiers = True
                            MyParams.Groups.Add(curObj)
                            WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.Name)
                        Else

                            ' On an edit, every other group with the same NameUP makes this
                            ' group's Name get "_" and a GetRandomString value appended.
                            For i As Integer = MyParams.Groups.Count - 1 To 0 Step -1
                                Dim g = MyParams.Groups(i)
                                If Not g.GUID = GUID Then
                                    If g.NameUP = curObj.NameUP Then
                                        With curObj
                                            .Name = .Name & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        End With
                                    End If
                                End If
                            Next

                            ' Per-user MikroTik work runs only for an edit where one of the three
                            ' flags is True. A copy of UsersArray is iterated, so the loop works
                            ' on the users present when it starts.
                            If WriteMikrotikACLlistIfNeed Or NeedFlushIPs Or NeedFlushDHCPData Then
                                Dim UsersList As New List(Of User)
                                UsersList.AddRange(UsersArray)
                                Dim u As User
                                For I As Integer = 0 To UsersList.Count - 1
                                    u = UsersList(I)
                                    ' For each user of this group, the code removes the user from
                                    ' RADIUS, queues the needed actions for every MikroTik object
                                    ' and every IP/MAC entry, and finally inserts the user into
                                    ' RADIUS again.
                                    If u.Billing.Group.GUID = curObj.GUID Then
                                        ClearUserInRADIUS(u)
                                        For j As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                            Try
                                                Dim MT As MikroTikObjects = MyParams.MTikObjects(j)
                                                For k As Integer = u.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                    Dim ip As Settings.IP_MAC_Info = u.Autorize.IP_MAC(k)
                                                    ' When NeedFlushDHCPData is set, the ARP and DHCP
                                                    ' record IDs of each IP entry are checked against
                                                    ' this MikroTik object, with False as the second
                                                    ' argument.
                                                    If NeedFlushDHCPData Then
                                                        ip.CheckARPrecordID(MT, False)
                                                        ip.CheckDHCPrecordID(MT, False)
                                                    End If
                                                    If WriteMikrotikACLlistIfNeed Then
                                                        ' The UserManager change is queued once per user and
                                                        ' MikroTik object, for the first IP entry only,
                                                        ' hence IP_MAC(0). It is queued only when the group
                                                        ' syncs to UserManager and that entry already has a
                                                        ' UserManager ID on this connection.
                                                        If k = 0 Then
                                                            If curObj.SyncToUserManager Then
                                                                Dim r As String = ip.GetUserManagerID(MT.MyConnection.GUID)
                                                                If r.Length > 0 Then
                                                                    Dim da As New DelayedAction2(Nothing, u.Autorize.IP_MAC(0), Core_Base.DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Change, False)
                                                                    AddToActionStack(da, MT)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ' With a changed UseClientID, every IP entry that
                                                    ' has a DHCP record ID on this connection gets a
                                                    ' DHCPrecordID change action queued for that
                                                    ' MikroTik object.
                                                    If NeedFlushIPs Then
                                                        Dim r As String = ip.GetDHCPrecordID(MT.MyConnection.GUID)
                                                        If r.Length > 0 Then
                                                            Dim dact As New DelayedAction2(Nothing, u.Autorize.IP_MAC(k), Core_Base.DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Change, False)
                                                            AddToActionStack(dact, MT)
                                                        End If
                                                    End If
                                                Next
                                            Catch ex As Exception
                                                ErrorToLog(ex)
                                            End Try
                                        Next
                                        InsertUserToRADIUS(u)
                                    End If
                                Next
                                UsersList.Clear()
                                UsersList = Nothing
                            End If

                            WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.Name)
                        End If
                        ' The groups resend flag is raised for both new and edited groups when
                        ' SVCc is set.
                        If Not IsNothing(SVCc) Then NeedToResend_Groups = True

                        Dim NW As New NewWeb
                        Dim ss As New List(Of String)
                        Dim alldirections As New List(Of Object)
                        Dim alldirID As New List(Of Integer)
                        curObj.NeedToUpdateSpeedLimits = True
                        ' MakeGroupString receives the group's position in MyParams.Groups, and
                        ' only its first string, if there is one, is queued.
                        NW.MakeGroupString(MyParams.Groups.IndexOf(curObj), alldirections, alldirID, ss, True)
                        If ss.Count > 0 Then
                            AddToSQLStack(ss(0), False, "-1", Settings.PaymentTypeID.BusinessRU)
                        End If

                        ' Every user of the group is removed from RADIUS, inserted again and
                        ' flagged to recalculate recommendations, whether the group is new or
                        ' edited.
                        For i As Integer = UsersArray.Count - 1 To 0 Step -1
                            With UsersArray(i)
                                If .Billing.Group.GUID = curObj.GUID Then
                                    ClearUserInRADIUS(UsersArray(i))
                                    InsertUserToRADIUS(UsersArray(i))
                                    .Billing.NeedToUpdateRecomendations = True
                                End If
                            End With
                        Next

                    Case 2
                        ' Connections need ProcessMikroTik. Without it nothing is parsed and
                        ' RefDBoj is skipped.
                        If Not curCashier.CheckPermission(Core_Base.CashierPermission.ProcessMikroTik) Then Return

                        Dim json As String = objects(0)(3).ToString.Replace("\n", "\r\n")
                        Dim obj As Dictionary(Of Object, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(json)

                        ' Connections are looked up with FindTikIndexFromGUID2, and a missing one
                        ' is constructed with the GUID passed to the call.
                        Dim curObj As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(GUID)
                        Dim IsNeedToAdd As Boolean = False
                        If IsNothing(curObj) Then
                            curObj = New Settings.Connection(GUID)
                            IsNeedToAdd = True
                        End If
                        Try
                            With curObj
                                ' The connection name, address, port, login, password and comment
                                ' are copied, and only the port goes through CheckNumber.
                                .ConnectionName = obj("NameText")
                                .IP = obj("MTSrvText")
                                .Port = CheckNumber(obj("MTSrvPort"))
                                .Login = obj("MTSrvLogin")
                                .Pass = obj("MTSrvPass")
                                .Comment = obj("CommentText")

                                ' A SpeedFrom value that is not numeric is first written back into
                                ' obj as 0. The stored option is the value plus one, so 0 becomes
                                ' 1 and 2 becomes 3.
                                If Not IsNumeric(obj("SpeedFrom")) Then obj("SpeedFrom") = 0
                                .GetTrafficAndSpeedFrom = CheckNumber(obj("SpeedFrom") + 1)
                                ' The payload's CreateNetFlowTarget flag is stored negated.
                                .NoCreateNetFlowTarget = Not obj("CreateNetFlowTarget")

                                .UseNetFlow = obj("UseNetFlow")
                                .OnlyStaticPortNetFlow = obj("OnlyStaticPortNetFlow")

                                ' UseQueue 0 means simple queues, 1 means simple queues with PCQ
                                ' and 2 means a queue tree. Any other number, or a value that is
                                ' not numeric, leaves all three flags as they were.
                                ' UseSimpleQueues is assigned again from ObjectsManaged further
                                ' down, and that later value wins.
                                If IsNumeric(obj("UseQueue")) Then
                                    Select Case obj("UseQueue")
                                        Case 0
                                            .UseSimpleQueues = True
                                            .UsePCQforSimpleQueues = False
                                            .UseQueueTree = False
                                        Case 1
                                            .UseSimpleQueues = True
                                            .UsePCQforSimpleQueues = True
                                            .UseQueueTree = False
                                        Case 2
                                            .UseSimpleQueues = False
                                            .UsePCQforSimpleQueues = False
                                            .UseQueueTree = True
                                    End Select
                                End If

                                Try
                                    ' The connection's LinkedTarifs is replaced outright by the
                                    ' ids in TarifsListOBJ.Select. The list is cleared only after
                                    ' all entries were read, so a failure reading the Select key
                                    ' keeps the old list.
                                    Dim TarifsListOBJ = obj("TarifsListOBJ")
                                    TarifsListOBJ = TarifsListOBJ("Select")

                                    Dim newtarifs As New List(Of Long)
                                    For Each d In TarifsListOBJ
                                        Try
                                            Dim od = d("id")
                                            newtarifs.Add(od)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next
                                    .LinkedTarifs.Clear()
                                    .LinkedTarifs.AddRange(newtarifs)
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' The block tariff and AfterPayGetOutFromBlockTariff come
                                    ' first in this Try, so they are kept even when the balancing
                                    ' catalog below fails.
                                    .BlockTarifGUID = CheckNumber(obj("TarifsBOX"))
                                    .AfterPayGetOutFromBlockTariff = obj("AfterPayGetOutFromBlockTariff")

                                    Dim BallanceListOBJ = obj("BallanceListOBJ")
                                    ' BallanceListOBJ.Catalog is walked as key/value pairs. Each
                                    ' value describes one interface with its name, speeds, gateway
                                    ' and its own schedule, and a failing entry is logged without
                                    ' stopping the next one.
                                    BallanceListOBJ = BallanceListOBJ("Catalog")

                                    For Each entry In BallanceListOBJ
                                        Try
                                            Dim key = entry.key
                                            Dim cc As InterfaceBallanceInfo = FindIndexCore.FindInterfaceFromGUID(curObj, key)
                                            cc = New InterfaceBallanceInfo("", 0, 0, 0, False, True, New User.TimeBillingInfo({}, {}, {}, {}, {}, {}), False, 0, "", 0, curObj)

                                            If Not IsNothing(cc) Then
                                                ' Each interface gets its name, top speeds and
                                                ' gateway settings, then a schedule built like the
                                                ' speed schedules: six fields per line separated by
                                                ' ||, with the end hour one past the last listed
                                                ' hour.
                                                cc.InterfaceName = entry.value("InterfaceName")
                                                cc.TopRx = CheckNumber(entry.value("InterfaceTopRx"))
                                                cc.TopTx = CheckNumber(entry.value("InterfaceTopTx"))

                                                cc.GatewayOption = CheckNumber(entry.value("GatewayOption"))
                                                cc.GatewayIP = entry.value("GatewayIP")

                                                cc.UseTimeBilling = entry.value("TimeCheck")

                                                Dim TimeBilling As New List(Of Object)
                                                For i As Integer = 0 To UBound(entry.value("Schedule"))
                                                    TimeBilling.Add(entry.value("Schedule")(i))
                                                Next

                                                SyncLock cc.TimeBilling.TimeBillingData
                                                    ReDim cc.TimeBilling.TimeBillingData(TimeBilling.Count - 1)
                                                    For i As Integer = 0 To TimeBilling.Count - 1
                                                        cc.TimeBilling.TimeBillingData(i) = ""

                                                        Try
                                                            Dim V = TimeBilling(i)
                                                            Dim tI As String = V("time")(0)
                                                            Dim tinI As String = V("In")(0)
                                                            Dim toutI As String = V("Out")(0)
                                                            Dim priority = V("priority")(0).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                                            Dim noteI As String = V("note")
                                                            Dim tuI As String = CStr(CInt(V("time")(UBound(V("time")))) + 1)
                                                            Dim id As Long
                                                            If CBool(V.ContainsKey("id")) Then id = V("id") Else id = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)

                                                            If Not IsNumeric(priority) Then priority = 0
                                                            If Not IsNumeric(tinI) Then tinI = 0
                                                            If Not IsNumeric(toutI) Then toutI = 0

                                                            Dim s1 As String = tI & ":00  --  " & tuI & ":00" & "||" & tinI & "||" & toutI & "||" & priority & "||" & noteI & "||" & CStr(id)
                                                            cc.TimeBilling.TimeBillingData(i) = s1
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, "", False)
                                                        End Try
                                                    Next
                                                    ' TimeBill gets the interface's lines and its own
                                                    ' per-hour arrays, so each interface schedule is
                                                    ' separate from the connection and from the others.
                                                    TimeBill(cc.TimeBilling.TimeBillingData, cc.TimeBilling.TopRx24h, cc.TimeBilling.TopTx24h, cc.TimeBilling.Priority24h, cc.TimeBilling.Comment24h, cc.TimeBilling.Useds)
                                                End SyncLock
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' The balancing and health-check options are read here, and
                                    ' the MastersList selection is stored as NotificationToMaster.
                                    .UseOutBalance = obj("UseOutBalance")
                                    .CheckAliveOnBallance = obj("CheckAliveOnBallance")
                                    .PingHosts = obj("PingHosts")
                                    .CheckInterval = CheckNumber(obj("CheckInterval"))
                                    .PingPacketSize = CheckNumber(obj("PingPacketSize"))
                                    .MaxPing = CheckNumber(obj("MaxPing"))
                                    .AlertWhenWANdown = obj("AlertWhenWANdown")
                                    .NotificationToMaster = CheckNumber(obj("MastersList"))

                                    ' ObjectsForBallancing is replaced by the ids in its Select
                                    ' list and cleared only after all entries were read.
                                    ' LocationInfo is in the same Try, so it is skipped when the
                                    ' Select list cannot be read.
                                    Dim ObjectsForBallancing = obj("ObjectsForBallancing")
                                    ObjectsForBallancing = ObjectsForBallancing("Select")

                                    Dim cl As New List(Of Long)
                                    For Each ur In ObjectsForBallancing
                                        Try
                                            Dim ii = ur("id")
                                            cl.Add(ii)
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                    Next

                                    .ObjectsForBallancing.Clear()
                                    .ObjectsForBallancing.AddRange(cl)
                                    .LocationInfo = obj("LocationInfo")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                Try
                                    ' ObjectsManaged holds the switches for what the program
                                    ' manages on the router. They are assigned in order, so a
                                    ' missing key leaves that switch and every one after it
                                    ' unchanged.
                                    Dim ObjectsManaged = obj("ObjectsManaged")
                                    .OtherFirewall = ObjectsManaged("UseOtherFirewall")
                                    .CreateNATrules = ObjectsManaged("UseNAT")
                                    .OtherNAT = ObjectsManaged("UseOthreNAT")
                                    .ProcessMangle = ObjectsManaged("UseMangle")
                                    .OtherMangle = ObjectsManaged("UseOtherMangle")
                                    .CreatePPPserv = ObjectsManaged("CreatePPPserv")
                                    .ProcessPPP2 = ObjectsManaged("ProcessPPP2")
                                    .ProcessPPP = ObjectsManaged("ProcessPPP")
                                    .RemoveArchivePPP = ObjectsManaged("RemoveArchivePPP")
                                    .NoWriteGetway = ObjectsManaged("NoWriteGetwayPPP")
                                    .UseSimpleQueues = ObjectsManaged("UseSimpleQueues")
                                    .SimpleQueuesWithOnlyConnectedUsers = ObjectsManaged("SimpleQueueOnline")
                                    .NoSendOthersLimitsDown = ObjectsManaged("UseOtherQueues")
                                    .Address_Lists_CreateFor_Tarifs = ObjectsManaged("Address_Lists_CreateFor_Tarifs")
                                    .Address_Lists_CreateFor_Tarifs_OFF = ObjectsManaged("Address_Lists_CreateFor_Tarifs_OFF")
                                    .Address_Lists_CreateFor_Tarifs_Credit = ObjectsManaged("Address_Lists_CreateFor_Tarifs_Credit")
                                    .Address_Lists_CreateFor_Groups = ObjectsManaged("Address_Lists_CreateFor_Groups")
                                    .Address_Lists_CreateFor_Services = ObjectsManaged("Address_Lists_CreateFor_Services")
                                    .Address_Lists_CreateFor_Turbo = ObjectsManaged("Address_Lists_CreateFor_Turbo")
                                    .Address_Lists_CreateFor_DelayedFee = ObjectsManaged("Address_Lists_CreateFor_DelayedFee")
                                    .Address_Lists_CreateFor_OFFClients = ObjectsManaged("Address_Lists_CreateFor_OFFClients")
                                    .ReadIPFromDHCP = ObjectsManaged("ReadDHCP")
                                    .ReadARPFromList = ObjectsManaged("ReadARPLiIst")
                                    .PoolsInMikroTik = ObjectsManaged("PoolsInMikroTik")
                                    .ReadHotspot = ObjectsManaged("ReadHotspot")
                                    .WriteMACtoHotSpot = ObjectsManaged("WriteMACtoHotSpot")
                                    .ProcessUserManager = ObjectsManaged("ProcessUserManager")
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                            End With
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                        ' A new connection joins MyParams.ConnectParams only after all of its
                        ' fields are set.
                        If IsNeedToAdd Then
                            If Not IsNothing(FindIndexCore.FindGroupIndexFromGUID(GUID)) Then GUID = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                            curObj.GUID = GUID
                            If Not IsNothing(FindIndexCore.FindTarifIndex(curObj.ConnectionName)) Then
                                With curObj
                                    ' A name already in use gets "_" and a GetRandomString value
                                    ' appended.
                                    .ConnectionName = .ConnectionName & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                End With
                            End If
                            MyParams.ConnectParams.Add(curObj)

                            WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.ConnectionName)
                        Else
                            ' On an edit, each other connection is compared on ConnectionName
                            ' directly, not on an upper-case copy, and every match appends a
                            ' suffix to this connection's name.
                            For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                Dim g = MyParams.ConnectParams(i)
                                If Not g.GUID = GUID Then
                                    If g.ConnectionName = curObj.ConnectionName Then
                                        With curObj
                                            .ConnectionName = .ConnectionName & "_" & GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                                        End With
                                    End If
                                End If
                            Next

                            WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.Cashier, curCashier.GUID, curObj.GUID, 0, curObj.ConnectionName)
                        End If

                        ' The MikroTik resend flag is raised for new and edited connections when
                        ' SVCc is set.
                        If Not IsNothing(SVCc) Then NeedToResend_MikroTiks = True

                        Dim ss As New List(Of String)
                        Dim alldirections As New List(Of Object)
                        Dim alldirID As New List(Of Integer)
                        Dim NW As New NewWeb
                        ' MakeConnectionString2 takes the connection object itself rather than an
                        ' index. The first string it yields is queued, and a failure while queuing
                        ' is logged without stopping the router refresh.
                        NW.MakeConnectionString2(curObj, ss)
                        Try
                            If ss.Count > 0 Then
                                AddToSQLStack(ss(0), False, "-1", Settings.PaymentTypeID.BusinessRU)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False)
                        End Try

                        ' ReFillMikroTiks is called with TikActionInfo.Edit for new and edited
                        ' connections alike, and then EnableTrafficFlow runs.
                        ReFillMikroTiks(curObj.GUID, TikActionInfo.Edit)
                        EnableTrafficFlow()

                    ' Type code 4 has no handling and reaches RefDBoj like any code that matches
                    ' no case.
                    Case 4
                End Select
                ' RefDBoj runs after every branch that completes, whatever the type code. The
                ' early permission Returns and any exception caught by the outer handler skip it.
                RefDBoj()
            End If
        Catch ex As Exception
            ' The outer handler logs with three extra False arguments and rethrows nothing, so the
            ' caller cannot tell a failed apply from a successful one.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


End Class
End Namespace
