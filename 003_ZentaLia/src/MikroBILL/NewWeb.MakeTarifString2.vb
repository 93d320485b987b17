' Serializes one tariff into a JSON settings document with MyJSONwriter and queues an SQL upsert
' that stores the document in the system_objects table. One pass over the connection parameters
' collects the IDs of connections linked to the tariff. The same pass builds deduplicated PPP
' profile, interface and WAN interface names that later fill the dropdown fields. The tariff's
' values are then written field by field, and its two time schedules are parsed from packed
' strings into hour arrays. When isTemplate is true, most reference fields are written as
' dropdowns or name lists that carry their choices; otherwise only the stored value is written.
' The SQL statement is appended to SQL_A rather than run, and any exception is logged instead of
' thrown.
Imports MikroBILL.Settings
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Class NewWeb

    ''' <summary>
    ''' Nothing is written to the database here; the statement is only appended to SQL_A, so the
    ''' caller decides when and in which batch it runs. isTemplate switches between a payload that
    ''' carries option lists and a compact one that holds just the tariff's stored values.
    ''' </summary>
    Sub MakeTarifString2(ByVal MyTariff As Settings.TarifInfo, ByRef SQL_A As List(Of String), Optional isTemplate As Boolean = False)
        Try

            ' One writer builds the whole document, so each StartObject or StartArray below must
            ' be closed in matching order, or the text read at the end will not be well-formed
            ' JSON.
            Dim ww As New MyJSONwriter

            With MyTariff

                ww.AddParam("NameText", .Name, True)
                ww.AddParam("Note", .Note, True)

                ' MikrotikOBJ holds the linked connections; the option lists declared next are
                ' filled in the same loop but are only used after this object is closed.
                ww.StartObject("MikrotikOBJ")
                ' Each option list keeps first-seen order and holds no duplicates, because every
                ' Add is guarded by an IndexOf check.
                Dim PPPprofilesList As New List(Of String)
                Dim InterfacesList As New List(Of String)
                Dim OutInterface2List As New List(Of String)
                Dim SimpleQueueList As New List(Of String)
                ' GUIDs of connections whose LinkedTarifs contain this tariff; they become the
                ' MikrotikOBJ control entries.
                Dim ConnectionsID As New List(Of Int64)

                For li As Integer = 0 To MyParams.ConnectParams.Count - 1
                    With MyParams.ConnectParams(li)


                        ' Queue names are taken from every connection, linked or not, but only in
                        ' template mode; they become the SimpleQueueParent choices further down.
                        If isTemplate Then
                            For Each ch As String In .NoBillSimpleQueue
                                If SimpleQueueList.IndexOf(ch) < 0 Then SimpleQueueList.Add(ch)
                            Next
                        End If

                        ' A linked connection contributes both its ID and its names to the option
                        ' lists.
                        If .LinkedTarifs.IndexOf(MyTariff.GUID) >= 0 Then
                            ConnectionsID.Add(.GUID)
                            ' List.IndexOf compares strings ordinally, so profile names that
                            ' differ only in letter case are kept as separate entries. Empty names
                            ' are skipped.
                            For Each pp In MyParams.ConnectParams(li).PPPprofiles.ToArray
                                If pp.Length > 0 Then
                                    If PPPprofilesList.IndexOf(pp) < 0 Then PPPprofilesList.Add(pp)
                                End If
                            Next
                            For Each Inter In .InterfacesList
                                If Inter.Length > 0 Then
                                    If InterfacesList.IndexOf(Inter) < 0 Then InterfacesList.Add(Inter)
                                End If
                            Next
                            ' Only interfaces flagged both WAN and visible become OutInterface2
                            ' choices; unlike the two loops above, this one does not filter out
                            ' blank names.
                            For Each io In .InterfaceBallance
                                If io.IsWAN And io.IsVisible Then
                                    If OutInterface2List.IndexOf(io.InterfaceName) < 0 Then OutInterface2List.Add(io.InterfaceName)
                                End If
                            Next
                        Else
                            ' In template mode, unlinked connections still supply profile and
                            ' interface choices, but their IDs are not added to ConnectionsID.
                            ' Outside template mode, unlinked connections are ignored entirely.
                            If isTemplate Then
                                For Each pp In MyParams.ConnectParams(li).PPPprofiles.ToArray
                                    If pp.Length > 0 Then
                                        If PPPprofilesList.IndexOf(pp) < 0 Then PPPprofilesList.Add(pp)
                                    End If
                                Next
                                For Each Inter In .InterfacesList
                                    If Inter.Length > 0 Then
                                        If InterfacesList.IndexOf(Inter) < 0 Then InterfacesList.Add(Inter)
                                    End If
                                Next
                                For Each io In .InterfaceBallance
                                    If io.IsWAN And io.IsVisible Then
                                        If OutInterface2List.IndexOf(io.InterfaceName) < 0 Then OutInterface2List.Add(io.InterfaceName)
                                    End If
                                Next
                            End If
                        End If

                    End With
                Next

                ' Writes one id element per linked connection, in ConnectParams order.
                ww.StartArray("control")

                For hh As Integer = 0 To ConnectionsID.Count - 1
                    ww.WriteShortObject("id", ConnectionsID(hh).ToString)
                Next

                ww.EndArray()

                ' Template mode adds a List object here with no entries written into it.
                If isTemplate Then
                    ww.StartObject("List")
                    ww.EndObject(1)
                End If


                ww.EndObject(1)


                ' Cashiers are matched the other way round: each cashier's LinkedObjects is
                ' searched for this tariff's GUID.
                ww.StartObject("CashierOBJ")

                ww.StartArray("control")
                For hh As Integer = 0 To MyParams.CashiersList.Count - 1
                    With MyParams.CashiersList(hh)
                        If .LinkedObjects.IndexOf(MyTariff.GUID) >= 0 Then
                            ww.WriteShortObject("id", .GUID.ToString)
                        End If

                    End With
                Next

                ww.EndArray()

                ' The template List holds every cashier, linked or not, keyed by GUID with its
                ' PublicName, so the control ids can be matched to names.
                If isTemplate Then

                    ww.StartObject("List")

                    For hh As Integer = 0 To MyParams.CashiersList.Count - 1
                        With MyParams.CashiersList(hh)
                            ww.WriteShortObject(.GUID.ToString, "name", .PublicName)
                        End With
                    Next

                    ww.EndObject(1)
                End If



                ww.EndObject(1)

                ' Pool, script, Telnet, queue kind, user manager profile, turbo, delayed fee,
                ' reserving, queue parent and friendly-access fields all follow this pattern: a
                ' dropdown with its choices in template mode, the bare stored value otherwise.
                If isTemplate Then
                    ww.WriteDropdownObject("PoolCombo", .LinkedPoolGUID, MyParams.DHCPPools)
                    ww.WriteDropdownObject("PoolCombo2", .LinkedPoolGUID2, MyParams.DHCPPools)
                Else
                    ww.AddParam("PoolCombo", .LinkedPoolGUID)
                    ww.AddParam("PoolCombo2", .LinkedPoolGUID2)
                End If


                ' These PPP profile and interface dropdowns are written in both modes; outside
                ' template mode their choices come only from linked connections.
                ww.WriteDropdownObject("PPPprofile", .PPPprofile, PPPprofilesList)
                ww.WriteDropdownObject("PPPprofile2", .PPPprofile2, PPPprofilesList)
                ww.AddParam("ContractPreffix", .ContractPreffix, True)
                ww.WriteDropdownObject("DefInterface", .DefInterface, InterfacesList)
                ww.WriteDropdownObject("OutInterface2", .OutInterface2, OutInterface2List)


                ww.StartObject("RADIUS_AttributesOBJ")
                ww.StartArray("RADattr")
                ' Each RADIUS attribute becomes an object with Name, Value and id, in stored
                ' order.
                For Each reee As RADIUS_Attribute_Info In .RADIUS_Attributes
                    ww.StartObject()
                    ww.AddParam("Name", reee.Name, True)
                    ww.AddParam("Value", reee.Value, True)
                    ww.AddParam("id", reee.GUID.ToString, True)
                    ww.EndObject(1)
                Next
                ww.EndArray()
                ww.EndObject(1)



                ' Timebill
                ww.StartObject("SpeedLimitOBJ")
                ww.StartArray("Schedule")
                ' Each TimeBillingData entry packs one schedule row as fields separated by "||";
                ' the first field is a time range whose two ends are separated by "  --  ".
                ' Entries of five characters or fewer are skipped.
                For xf As Integer = 0 To .TimeBilling.TimeBillingData.Length - 1
                    Dim xx As String = .TimeBilling.TimeBillingData(xf)
                    If xx.Length > 5 Then
                        ww.StartObject()
                        ' Appending eight pipe characters adds four empty trailing fields, so a
                        ' row that stores only its first four fields still yields empty strings
                        ' for mf(4) to mf(7).
                        Dim mf() As String = Split(xx & "||||||||", "||")
                        Dim tpt() As String = Split(mf(0), "  --  ")
                        ww.StartArray("time")
                        If tpt.Length > 1 Then
                            ' Only the hour before the first colon of each end is used; anything
                            ' after the colon is dropped.
                            Dim t1 As String = tpt(0).Split(":")(0)
                            Dim t2 As String = tpt(1).Split(":")(0)
                            ' If either hour is not numeric, the time array stays empty, but the
                            ' rest of the row is still written.
                            If IsNumeric(t1) And IsNumeric(t2) Then
                                Dim tt1 As Integer = CInt(t1)
                                ' The end hour is exclusive: "08:00  --  12:00" gives tt1 = 8 and
                                ' tt2 = 11, so the array receives "08", "09", "10", "11". An end
                                ' hour not above the start, such as "22:00  --  02:00", writes no
                                ' hours. Here t2 is a String and goes through Visual Basic's
                                ' implicit numeric conversion.
                                Dim tt2 As Integer = t2 - 1
                                For mn As Integer = tt1 To tt2
                                    Dim yuyu As String = mn
                                    ' Single-digit hours are zero-padded to two characters, so 7
                                    ' is written as "07".
                                    If yuyu.Length = 1 Then
                                        yuyu = "0" & yuyu
                                    End If
                                    ww.writer.WriteValue(yuyu)

                                Next

                            End If
                        End If
                        ' Closes the time array through the underlying writer; this runs whether
                        ' or not any hour was written, so a malformed range still produces an
                        ' empty array.
                        ww.writer.WriteEndArray()
                        ' Fields 1 to 7 of the packed row map, in order, to In, Out, priority,
                        ' note, id, access and day.
                        ww.AddParam("In", mf(1), True)
                        ww.AddParam("Out", mf(2), True)
                        ww.AddParam("priority", mf(3), True)
                        ww.AddParam("note", mf(4), True)
                        ww.AddParam("id", mf(5), True)
                        ww.AddParam("access", mf(6), True)
                        ww.AddParam("day", mf(7), True)

                        ww.EndObject(1)
                    End If

                Next
                ww.EndArray()

                ww.EndObject(1)
                ww.AddParam("UseScript", .UseScript)

                If isTemplate Then
                    ww.WriteDropdownObject("ScriptsList1", .LinkedOnScriptGUID, MyParams.ScriptsList)
                    ww.WriteDropdownObject("ScriptsList2", .LinkedOffScriptGUID, MyParams.ScriptsList)

                Else
                    ww.AddParam("ScriptsList1", .LinkedOnScriptGUID)
                    ww.AddParam("ScriptsList2", .LinkedOffScriptGUID)
                End If

                ww.AddParam("TimeCheck", .UseTimeBilling)
                ww.AddParam("DialyLimit", .DayTrafLimits.MaxDayTraffic)
                ww.AddParam("DialyLimitRx", .DayTrafLimits.MinStepedRx)
                ww.AddParam("DialyLimitTx", .DayTrafLimits.MinStepedTx)
                ww.AddParam("DialyStepLimitRx", .DayTrafLimits.StepRx)
                ww.AddParam("DialyStepLimitTx", .DayTrafLimits.StepTx)
                ' The daily Tx priority is converted with CInt before writing, while the monthly
                ' priorities below are passed unconverted.
                ww.AddParam("DialyPriorityBOXTx", CInt(.DayTrafLimits.MinStepedPriority))

                ' In template mode a fixed choice list from 1 to 8 is written under "priority"
                ' with 1 preselected; no tariff value is read for it.
                If isTemplate Then
                    ww.WriteDropdownObject("priority", 1, {"1", "2", "3", "4", "5", "6", "7", "8"})
                End If
                ww.AddParam("DialyStepLimitBlocking", .DayTrafLimits.BlockOnZero)
                ww.AddParam("MonthLimit", .MonthTrafLimits.MaxMonthTraffic)
                ww.AddParam("MonthLimitRx", .MonthTrafLimits.MinStepedRx)
                ww.AddParam("MonthLimitTx", .MonthTrafLimits.MinStepedTx)
                ww.AddParam("MonthStepLimitRx", .MonthTrafLimits.StepRx)
                ww.AddParam("MonthStepLimitTx", .MonthTrafLimits.StepTx)
                ww.AddParam("MonthPriorityBOXRx", .MonthTrafLimits.StepPriority)
                ww.AddParam("MonthPriorityBOXTx", .MonthTrafLimits.MinStepedPriority)
                ww.AddParam("MonthStepLimitBlocking", .MonthTrafLimits.BlockOnZero)

                ' DialyPriorityBOXRx is written once in each mode: in template mode as a 0 to 8
                ' dropdown with 0 preselected, otherwise as the integer of the tariff's daily
                ' StepPriority.
                If isTemplate Then
                    ww.WriteDropdownObject("DialyPriorityBOXRx", 0, {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
                Else
                    ww.AddParam("DialyPriorityBOXRx", CInt(.DayTrafLimits.StepPriority))
                End If
                ww.AddParam("UseTelnet", .UseTelnet)


                If isTemplate Then
                    Dim TelnetConnectionsList As New List(Of Settings.TelnetConnectionInfo)
                    ' A synthetic entry labelled "[All Telnet connections]" is added first, so it
                    ' heads the dropdown ahead of the configured connections.
                    Dim ALLtels As New Settings.TelnetConnectionInfo("", 0, "", "", 77777777777, "", True, "[All Telnet connections]", False, False, 10)
                    TelnetConnectionsList.Add(ALLtels)
                    TelnetConnectionsList.AddRange(MyParams.MyTelnetConnections)
                    ww.WriteDropdownObject("TelnetConnectionsList", .TelnetConnection, TelnetConnectionsList)

                Else
                    ww.AddParam("TelnetConnectionsList", .TelnetConnection)
                End If


                ww.AddParam("OnCommands", .TelnetOnCommands, True)
                ww.AddParam("OffCommands", .TelnetOffCommands, True)
                ww.AddParam("BlockWithoutAgent", .BlockWithoutAgent)
                ww.AddParam("NoWriteGetwayCheck", .NoWriteGetway)
                ww.AddParam("InputTrafWithOutput", .InputTrafWithOutput)

                If isTemplate Then
                    ' Queue kind choices are a fixed list of five names, not read from settings.
                    ww.WriteDropdownObject("SQkind", .SQkind, {"sfq", "pfifo", "pcq", "cake", "codel"})
                Else
                    ww.AddParam("SQkind", .SQkind, True)
                End If

                If isTemplate Then
                    ww.WriteDropdownObject("UserManagerProfile", .UserManagerProfile, MyParams.UserManagerProfiles)
                Else
                    ww.AddParam("UserManagerProfile", .UserManagerProfile, True)
                End If


                ww.AddParam("Information", .Information, True)

                ' Цена трафика
                ww.AddParam("TrafCost", .TrafficCost)
                ww.AddParam("TrafCostOut", .TrafficCostOut)
                ww.AddParam("TrafCostSchedule", .UseTimePay)

                ' Second schedule, parsed exactly like the SpeedLimitOBJ one above but from
                ' TimeBilling2; here field 3 is written as "correction" instead of "priority".
                ww.StartObject("TrafCostOBJ")
                ww.StartArray("Schedule")
                For xf As Integer = 0 To .TimeBilling2.TimeBillingData.Length - 1
                    Dim xx As String = .TimeBilling2.TimeBillingData(xf)
                    If xx.Length > 5 Then
                        ww.StartObject()
                        Dim mf() As String = Split(xx & "||||||||", "||")
                        Dim tpt() As String = Split(mf(0), "  --  ")
                        ww.StartArray("time")
                        If tpt.Length > 1 Then
                            Dim t1 As String = tpt(0).Split(":")(0)
                            Dim t2 As String = tpt(1).Split(":")(0)
                            If IsNumeric(t1) And IsNumeric(t2) Then
                                Dim tt1 As Integer = CInt(t1)
                                ' Same exclusive end hour as above, for example "00:00  --  06:00"
                                ' yields "00" through "05".
                                Dim tt2 As Integer = t2 - 1
                                For mn As Integer = tt1 To tt2
                                    Dim yuyu As String = mn
                                    If yuyu.Length = 1 Then
                                        yuyu = "0" & yuyu
                                    End If

                                    ww.writer.WriteValue(yuyu)

                                Next

                            End If
                        End If
                        ' Written through the underlying writer even when no hours were added, so
                        ' every kept row carries a time array.
                        ww.writer.WriteEndArray()

                        ww.AddParam("In", mf(1), True)
                        ww.AddParam("Out", mf(2), True)
                        ww.AddParam("correction", mf(3), True)
                        ww.AddParam("note", mf(4), True)
                        ww.AddParam("id", mf(5), True)
                        ww.AddParam("access", mf(6), True)
                        ww.AddParam("day", mf(7), True)
                        ww.EndObject(1)
                    End If

                Next
                ww.EndArray()
                ww.EndObject(1)

                ww.AddParam("CreditText", .Credit)
                ww.AddParam("CreditProz", .CreditSpeedProz)
                ww.AddParam("CreditSpeedType", .CreditSpeedType)
                ww.AddParam("BlockedSpeed", .AccessWhenBlockedSpeedPercent)
                ww.AddParam("AccessWhenBlockedType", .AccessWhenBlockedType)
                ww.AddParam("StartBal", .DefaultBallance)
                ww.AddParam("FreeTraf", .FreeTraffic)
                ww.AddParam("FreeTime", .FreeTime)
                ww.AddParam("SpeedLimit", .LimitsOnOFF)
                ww.AddParam("RxText", .TopRx)
                ww.AddParam("TxText", .TopTx)
                ww.AddParam("PriorityBOX", .Priority)


                ww.AddParam("BurstProz", .BurstProz)
                ww.AddParam("BurstTime", .BurstTime)


                ww.AddParam("FakeLimit", .UseFakeLimits)
                ww.AddParam("FakeLimitRx", .FakeTopRx)
                ww.AddParam("FakeLimitTx", .FakeTopTx)
                ww.AddParam("HideTrafficLimits", .HideTrafficLimits)
                ww.AddParam("DayCost", .DayCost)
                ww.AddParam("PortPay", .PortPay)
                ww.AddParam("PortFeeMaxDays", .PortFeeMaxDays)
                ' Enumerated settings such as DayOrMonth and PayTime are written as their integer
                ' values through CInt.
                ww.AddParam("DayOrMonth", CInt(.DayOrMonthCost))
                ww.AddParam("DayPay", .TarifFeeDate)
                ww.AddParam("DayOrMonth2", CInt(.DayOrMonth2))
                ww.AddParam("PeriodLength", .PeriodLen)
                ww.AddParam("PayTime", CInt(.PayTime))
                ww.AddParam("PayOptions", CInt(Int(.PayIfActive)))
                ww.AddParam("MinTrafficSize", .MinTrafficSize)
                ww.AddParam("PayIfStoped", .PayIfStoped)


                ww.AddParam("PayIfstopedDays", .PayIfstopedDays)
                ww.AddParam("PayIfStopedType", CInt(.PayIfStopedType))

                ww.AddParam("AlwaysFullPay", .AlwaysFullPay)

                ww.AddParam("PartPay", .PartPay)
                ww.AddParam("PartPayType", CInt(.PartPayType))
                ww.AddParam("PartPayAfterDays", .PartPayAfterDays)
                ww.AddParam("PartPayAfterBlock", .PartPayAfterBlock)

                ww.AddParam("AfterBlockMonthPaymentNeeded", .AfterBlockMonthPaymentNeeded)
                ww.AddParam("NoPayOnLowerTariff", .NoPayOnLowerTariff)

                ww.AddParam("DefaultBallance", CInt(Int(.DefaultBallanceOption)))
                ww.AddParam("AfterEndTarifUseRecalculate", .AfterEndTarifUseRecalculate)
                ww.AddParam("NoPayAtTheEnd", .NoPayAtTheEnd)

                ww.AddParam("TurboEnabled", .TurboEnabled)
                ' Turbo, delayed fee and reserving each pair an enable flag with the GUID of the
                ' selected item; in template mode that GUID preselects a dropdown built from the
                ' matching MyParams list.
                If isTemplate Then
                    ww.WriteDropdownObject("TurbosBOX", .Turbo.GUID, MyParams.Turbos)
                Else
                    ww.AddParam("TurbosBOX", .Turbo.GUID)
                End If

                ww.AddParam("DelayedFeeEnable", .DelayedFeeEnabled)
                If isTemplate Then
                    ww.WriteDropdownObject("CreditsBOX", .DelayedFee.GUID, MyParams.DelayedPays)
                Else
                    ww.AddParam("CreditsBOX", .DelayedFee.GUID)
                End If

                ww.AddParam("ReservingEnabled", .ReservingEnabled)
                If isTemplate Then
                    ww.WriteDropdownObject("ReservingBOX", .Reserving.GUID, MyParams.Reservings)
                Else
                    ww.AddParam("ReservingBOX", .Reserving.GUID)
                End If

                ww.AddParam("ChangeTarifCost", .ChangeTarifCost)
                ww.AddParam("ChangeTarifTerms2", .ChangeTarifTerms2)
                ww.AddParam("ResetTrafficAfterSetTarif", .ResetTrafficAfterSetTarif)
                ww.AddParam("GetoutAfterPeriod", .GetoutAfterPeriod)
                ww.AddParam("AfterChangeTarifUseRecalculate", .AfterChangeTarifUseRecalculate)

                ww.AddParam("TarifDescr", .TarifDescr, True)
                ' SimpleQueueParent choices exist only in template mode, where SimpleQueueList was
                ' filled from every connection's NoBillSimpleQueue.
                If isTemplate Then
                    ww.WriteDropdownObject("SimpleQueueParent", .SimpleQueueParent, SimpleQueueList)
                Else
                    ww.AddParam("SimpleQueueParent", .SimpleQueueParent, True)
                End If

                ' GroupsList.go lists the other tariffs this one may be changed to: a tariff is
                ' included when its GUID is in TarifsToChange, and the tariff itself is skipped
                ' even if listed there.
                ww.StartObject("GroupsList")
                ww.StartArray("go")
                For fg As Integer = 0 To MyParams.Tarifs.Count - 1
                    With MyParams.Tarifs(fg)
                        If .GUID <> MyTariff.GUID Then
                            If MyTariff.TarifsToChange.IndexOf(.GUID) >= 0 Then
                                ww.WriteShortObject("id", .GUID.ToString)
                            End If
                        End If
                    End With
                Next
                ww.EndArray()

                ' The template List names every tariff keyed by GUID, this one included, even
                ' though go never contains it.
                If isTemplate Then

                    ww.StartObject("List")

                    For frrf As Integer = 0 To MyParams.Tarifs.Count - 1
                        With MyParams.Tarifs(frrf)
                            ww.WriteShortObject(.GUID.ToString, "name", .Name)
                        End With
                    Next

                    ww.EndObject(1)
                End If


                ww.EndObject(1)

                ww.AddParam("AutoAddClients", .AutoAddClients)
                ww.StartObject("AutoAddClientsOBJ")
                ww.StartArray("pool")
                ' Each auto-add range becomes an object with In for the start IP, Out for the stop
                ' IP, and its id.
                For Each AAC As IPRange In .AutoAddRanges
                    ww.StartObject()
                    ww.AddParam("In", AAC.StartIP, True)
                    ww.AddParam("Out", AAC.StopIP, True)
                    ww.AddParam("id", AAC.GUID)
                    ww.EndObject(1)
                Next

                ww.EndArray()
                ww.EndObject(1)

                ' Each service array combines two GUID lists, told apart only by the connect flag.
                ' activate takes the Enter lists (true, then false), and deactivate takes the
                ' Leave lists with the flags reversed (false, then true). activate2 and
                ' deactivate2 take the ClientStart and ClientStop lists (true, then false).
                ww.StartObject("ServicesList")
                ww.StartArray("activate")

                For Each SR In MyTariff.EnterTariffServicesListGUIDs
                    ww.WriteShortObject("connect", "true", "id", SR)
                Next
                For Each SR In MyTariff.EnterTariffServicesListGUIDs2
                    ww.WriteShortObject("connect", "false", "id", SR)
                Next
                ww.EndArray()

                ww.StartArray("deactivate")
                For Each SR In MyTariff.LeaveTariffServicesListGUIDs
                    ww.WriteShortObject("connect", "false", "id", SR)
                Next
                For Each SR In MyTariff.LeaveTariffServicesListGUIDs2
                    ww.WriteShortObject("connect", "true", "id", SR)
                Next
                ww.EndArray()

                ww.StartArray("activate2")
                For Each SR In MyTariff.ClientStartServicesListGUIDs
                    ww.WriteShortObject("connect", "true", "id", SR)
                Next
                For Each SR In MyTariff.ClientStartServicesListGUIDs2
                    ww.WriteShortObject("connect", "false", "id", SR)
                Next
                ww.EndArray()

                ww.StartArray("deactivate2")

                For Each SR In MyTariff.ClientStopServicesListGUIDs
                    ww.WriteShortObject("connect", "true", "id", SR)
                Next
                For Each SR In MyTariff.ClientStopServicesListGUIDs2
                    ww.WriteShortObject("connect", "false", "id", SR)
                Next
                ww.EndArray()



                ' This list is filled only in template mode, inside the loop that writes List, and
                ' only with FriendlyAccess services. Outside template mode it stays empty and is
                ' not used.
                Dim MyServiceList As New List(Of Settings.CustomServiceInfo)

                If isTemplate Then
                    ww.StartObject("List")

                    For ser As Integer = 0 To MyParams.ClientServices.Count - 1
                        ' Every service goes into List, but only FriendlyAccess services become
                        ' LinkedFriendlyAccess choices.
                        If MyParams.ClientServices(ser).ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then MyServiceList.Add(MyParams.ClientServices(ser))
                        With MyParams.ClientServices(ser)
                            ww.WriteShortObject(.GUID.ToString, "name", .Name)
                        End With
                    Next

                    ww.EndObject(1)
                End If
                ww.EndObject(1)

                ww.AddParam("CallerID", .UseCallerID)
                ww.AddParam("CallerIDMode", .CallerIDMode)
                ww.AddParam("UseTarifFeeTime", CInt(.TarifFeeTime))
                ww.AddParam("FeeTime", .FeeTime, True)
                ww.AddParam("FeeAfterNpays", .FeeAfterNpays)

                ww.AddParam("UseFriendlyAccess", .UseFriendlyAccess)

                ' The friendly-access dropdown offers only the FriendlyAccess services collected
                ' into MyServiceList above.
                If isTemplate Then
                    ww.WriteDropdownObject("LinkedFriendlyAccess", .LinkedFriendlyAccess, MyServiceList)
                Else
                    ww.AddParam("LinkedFriendlyAccess", .LinkedFriendlyAccess)
                End If


                ww.AddParam("RefreshIP", .RefreshIP)

                ww.AddParam("CorrectBallanceOnPrePayment", .CorrectBallanceOnPrePayment)
                ww.AddParam("PlanedStartAtFirst", .PlanedStartAtFirst)
                ww.AddParam("PlanedStartAtFirstSize", .PlanedStartAtFirstSize)

                ' Closes the outermost level of the document; this must come after every nested
                ' level above is closed and before the text is read out.
                ww.EndObject(1)
            End With


            Dim MessageText As String = ww.RedadToEnd
            ' Builds a MySQL upsert keyed on the tariff GUID, which is concatenated unquoted.
            ' Backslashes are doubled before quotes are escaped; reversing that order would double
            ' the backslashes that quote escaping adds. The name escapes double quotes and
            ' apostrophes, while the JSON escapes only apostrophes. On a duplicate id, the name
            ' and data are replaced, quick_info is reset to empty, and object_type is left
            ' unchanged.
            SQL_A.Add("INSERT INTO `system_objects` (`id`, `object_name`, `object_type`, `object_data`, `quick_info`) VALUES (" & MyTariff.GUID & ", '" & MyTariff.Name.Replace("\", "\\").Replace(ControlChars.Quote, "\" & ControlChars.Quote).Replace("'", "\'") & "',0,'" & MessageText.Replace("\", "\\").Replace("'", "\'") & "', '') ON DUPLICATE KEY UPDATE  `object_name` = VALUES(`object_name`), `object_data` = VALUES(`object_data`), `quick_info` = '';")
        Catch ex As Exception
            ' Any failure is logged and swallowed. Because the Add is the last step, a failure
            ' leaves SQL_A without a statement for this tariff.
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


End Class
End Namespace
