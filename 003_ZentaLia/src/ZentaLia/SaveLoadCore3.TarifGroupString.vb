' Turns a tariff or a group from the settings into one text record. Every setting is appended in a
' fixed order with DvD between fields, and list-valued settings are packed into a single field
' with their own inner separators such as "||", "**", "|", "/\" and "/|\". Both functions also
' take prepared parts (traffic limits, time billing and, for tariffs, the general part and linked
' LAN lists) from a GroupReturnInfo returned by SLC and splice them into the sequence. The
' finished string is written as the only attribute of a one-element XML fragment in a memory
' stream and read back with the Enc encoding. Fields are identified only by position, so the order
' of Append calls is the format; any exception is logged through ErrorToLog and an empty string is
' returned instead.
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' Returns a single empty TarifItem element whose Tarif attribute holds all tariff fields in
    ''' positional order, or "" on failure. Tarif must not be Nothing, and neither may any
    ''' collection it enumerates without a check (AutoAddRanges, the eight service-GUID lists,
    ''' TarifsToChange, RADIUS_Attributes): For Each over Nothing throws, and the whole call then
    ''' falls into the catch.
    ''' </summary>
    Friend Function GetTarifString2(Tarif As Settings.TarifInfo) As String
        Try
            Dim res As New Text.StringBuilder
            ' The group-level parts come from this call and are inserted later, after the first
            ' four service-GUID lists, rather than at the start of the record.
            Dim grp As GroupReturnInfo = SLC.GetTarifString(Tarif)
            Dim timebill As String = ""
            ' When TimeBillingData is Nothing, timebill stays "" and the time-billing field is
            ' written empty.
            If (Information.IsNothing(Tarif.TimeBilling2.TimeBillingData) = False) Then
                For Each s In Tarif.TimeBilling2.TimeBillingData
                    timebill += s & "/\"
                Next
                ' The loop leaves a trailing "/\" that Mid strips. Any result shorter than 3
                ' characters (no entries, or one empty entry giving just "/\") is first set to two
                ' spaces, so Mid gets length 0 instead of a negative length, which would throw.
                ' Example: entries "A","B" give "A/\B/\" (6 chars), and Mid(...,1,4) yields
                ' "A/\B"; no entries end as "".
                If timebill.Length < 3 Then
                    timebill = "  "
                End If
                timebill = Mid(timebill, 1, timebill.Length - 2)
            End If

            ' Fields carry no names, so position is their only identity: inserting, removing or
            ' reordering an Append shifts every later field by one slot.
            res.Append(Tarif.Name)
            res.Append(DvD)
            res.Append(Tarif.Note)
            res.Append(DvD)
            res.Append(Tarif.SKAT_DPI_Name)
            res.Append(DvD)
            res.Append(Tarif.UserSideTariffID)
            res.Append(DvD)
            res.Append(Tarif.GUID)
            res.Append(DvD)
            ' Non-integer numbers appended here and below are formatted through ToString with the
            ' current thread culture, so the decimal separator depends on that culture.
            res.Append(Tarif.TrafficCost)
            res.Append(DvD)
            res.Append(Tarif.TrafficCostOut)
            res.Append(DvD)
            res.Append(timebill)
            res.Append(DvD)
            res.Append(Int(Tarif.UseTimePay))
            res.Append(DvD)
            ' Money amounts are cut to two decimals with midpoints rounded away from zero, so
            ' 0.125 is written as 0.13 rather than the banker's-rounding result 0.12.
            res.Append(Math.Round(Tarif.DayCost, 2, MidpointRounding.AwayFromZero))
            res.Append(DvD)
            res.Append(CType(Tarif.DayOrMonthCost, Integer))
            res.Append(DvD)
            res.Append(CType(Tarif.DayOrMonth2, Integer))
            res.Append(DvD)
            res.Append(Tarif.PeriodLen)
            res.Append(DvD)
            res.Append(Int(Tarif.AfterBlockMonthPaymentNeeded))
            res.Append(DvD)
            res.Append(Math.Round(Tarif.Credit, 2, MidpointRounding.AwayFromZero))
            res.Append(DvD)
            res.Append(Tarif.CreditSpeedProz)
            res.Append(DvD)
            res.Append(Tarif.CreditSpeedType)
            res.Append(DvD)
            res.Append(Int(Tarif.PayIfActive))
            res.Append(DvD)
            res.Append(Math.Round(Tarif.DefaultBallance, 2, MidpointRounding.AwayFromZero))
            res.Append(DvD)
            res.Append(Int(Tarif.PayIfStoped))
            res.Append(DvD)
            res.Append(Int(Tarif.NoPayOnLowerTariff))
            res.Append(DvD)
            res.Append(Tarif.PayIfstopedDays)
            res.Append(DvD)
            res.Append(CType(Tarif.PayIfStopedType, Integer))
            res.Append(DvD)
            res.Append(Int(Tarif.AlwaysFullPay))
            res.Append(DvD)
            res.Append(Tarif.FeeAfterNpays)
            res.Append(DvD)
            res.Append(Tarif.OutInterface2)
            res.Append(DvD)
            res.Append(Int(Tarif.AutoAddClients))
            res.Append(DvD)
            res.Append(Int(Tarif.UseCallerID))
            res.Append(DvD)
            res.Append(Tarif.CallerIDMode)
            res.Append(DvD)
            res.Append(CType(Tarif.PayTime, Integer))
            res.Append(DvD)
            res.Append(Int(Tarif.CorrectBallanceOnPrePayment))
            res.Append(DvD)
            res.Append(Int(Tarif.MakeStaticMACOnly))
            res.Append(DvD)
            res.Append(Tarif.ContractPreffix)
            res.Append(DvD)
            res.Append(Tarif.DefInterface) 'Server сторона тарифа
            res.Append(DvD)
            Dim tmpStr As New Text.StringBuilder
            ' Each auto-add range becomes StartIP||StopIP||GUID followed by "**". The TrimEnd
            ' below removes all trailing asterisks, so two ranges give "A||B||G1**C||D||G2" and an
            ' empty collection gives an empty field.
            For Each ipText As IPRange In Tarif.AutoAddRanges
                tmpStr.Append(ipText.StartIP & "||" & ipText.StopIP & "||" & CStr(ipText.GUID) & "**")
            Next
            res.Append(tmpStr.ToString.TrimEnd(CType("*", Char)))
            res.Append(DvD)
            res.Append(Int(Tarif.RefreshIP))
            res.Append(DvD)
            res.Append(Int(Tarif.TurboEnabled))
            res.Append(DvD)
            res.Append(Tarif.LinkedTurbo)
            res.Append(DvD)
            res.Append(Int(Tarif.DelayedFeeEnabled))
            res.Append(DvD)
            res.Append(Tarif.LinkedDelayedPay)
            res.Append(DvD)
            res.Append(Int(Tarif.UseFriendlyAccess))
            res.Append(DvD)
            ' Two constant zeros occupy fixed slots, so the fields after them keep their
            ' positions.
            res.Append(0)
            res.Append(DvD)
            res.Append(0)
            res.Append(DvD)
            res.Append(Int(Tarif.ReservingEnabled))
            res.Append(DvD)
            res.Append(Tarif.LinkedReservation)
            res.Append(DvD)
            res.Append(CType(Tarif.TarifFeeTime, Integer))
            res.Append(DvD)
            res.Append(Tarif.FeeTime)
            res.Append(DvD)
            res.Append(Tarif.MinTrafficSize)
            res.Append(DvD)
            res.Append(Tarif.Information)
            res.Append(DvD)
            res.Append(Tarif.UserManagerProfile)
            res.Append(DvD)
            res.Append(Int(Tarif.PlanedStartAtFirst))
            res.Append(DvD)
            res.Append(Tarif.PlanedStartAtFirstSize)
            res.Append(DvD)
            Dim tmpStr2 As New Text.StringBuilder
            ' Each of the eight service-GUID lists is joined with "|", and the trailing pipe is
            ' trimmed when written. Only the first four are written next; the client start and
            ' stop lists go near the end, after LinkedFriendlyAccess.
            For Each s2 In Tarif.EnterTariffServicesListGUIDs
                tmpStr2.Append(CStr(s2) & "|")
            Next
            Dim tmpStr3 As New Text.StringBuilder
            For Each s2 In Tarif.EnterTariffServicesListGUIDs2
                tmpStr3.Append(CStr(s2) & "|")
            Next
            Dim tmpStr4 As New Text.StringBuilder
            For Each s2 In Tarif.LeaveTariffServicesListGUIDs
                tmpStr4.Append(CStr(s2) & "|")
            Next
            Dim tmpStr5 As New Text.StringBuilder
            For Each s2 In Tarif.LeaveTariffServicesListGUIDs2
                tmpStr5.Append(CStr(s2) & "|")
            Next
            Dim tmpStr6 As New Text.StringBuilder
            For Each s2 In Tarif.ClientStartServicesListGUIDs
                tmpStr6.Append(CStr(s2) & "|")
            Next
            Dim tmpStr7 As New Text.StringBuilder
            For Each s2 In Tarif.ClientStartServicesListGUIDs2
                tmpStr7.Append(CStr(s2) & "|")
            Next
            Dim tmpStr8 As New Text.StringBuilder
            For Each s2 In Tarif.ClientStopServicesListGUIDs
                tmpStr8.Append(CStr(s2) & "|")
            Next
            Dim tmpStr9 As New Text.StringBuilder
            For Each s2 In Tarif.ClientStopServicesListGUIDs2
                tmpStr9.Append(CStr(s2) & "|")
            Next
            res.Append(tmpStr2.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr3.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr4.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr5.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            ' A missing time-billing part is written as two spaces instead of an empty field.
            If Information.IsNothing(grp.TimeBillingData) Then
                grp.TimeBillingData = "  "
            End If
            res.Append(grp.General)
            res.Append(DvD)
            res.Append(grp.MonthTrafLimits)
            res.Append(DvD)
            res.Append(grp.DayTrafLimits)
            res.Append(DvD)
            res.Append(grp.TimeBillingData)
            res.Append(DvD)
            res.Append(Int(Tarif.GroupOnBallance))
            res.Append(DvD)
            res.Append(Int(Tarif.UseBlockTariff))
            res.Append(DvD)
            res.Append(Int(Tarif.DefaultBallanceOption))
            res.Append(DvD)
            res.Append(Tarif.ChangeTarifCost)
            res.Append(DvD)
            res.Append(Tarif.ChangeTarifTerms2)
            res.Append(DvD)
            res.Append(Int(Tarif.AfterChangeTarifUseRecalculate))
            res.Append(DvD)
            ' tmpStr is reused, and Clear keeps the auto-add ranges written earlier from appearing
            ' again. This buffer is not trimmed, so every tariff to change, including the last, is
            ' followed by "/|\".
            tmpStr.Clear()
            For Each tar In Tarif.TarifsToChange
                tmpStr.Append(CStr(tar) & "/|\")
            Next
            res.Append(tmpStr)
            res.Append(DvD)
            res.Append(Tarif.TarifDescr)
            res.Append(DvD)
            res.Append(Tarif.LinkedPoolGUID)
            res.Append(DvD)
            res.Append(Tarif.LinkedPoolGUID2)
            res.Append(DvD)
            res.Append(Math.Round(Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
            res.Append(DvD)
            res.Append(Tarif.PortFeeMaxDays)
            res.Append(DvD)
            res.Append(Int(Tarif.PartPay))
            res.Append(DvD)
            res.Append(CType(Tarif.PartPayType, Integer))
            res.Append(DvD)
            res.Append(Int(Tarif.PartPayAfterBlock))
            res.Append(DvD)
            res.Append(Tarif.PartPayAfterDays)
            res.Append(DvD)
            res.Append(Int(Tarif.ResetTrafficAfterSetTarif))
            res.Append(DvD)
            res.Append(Int(Tarif.GetoutAfterPeriod))
            res.Append(DvD)
            res.Append(Tarif.FreeTraffic)
            res.Append(DvD)
            res.Append(Tarif.FreeTime)
            res.Append(DvD)
            res.Append(Tarif.AccessWhenBlockedSpeedPercent)
            res.Append(DvD)
            res.Append(Tarif.AccessWhenBlockedType)
            res.Append(DvD)
            res.Append(Int(Tarif.BlockWithoutAgent))
            res.Append(DvD)
            res.Append(Tarif.PPPprofile)
            res.Append(DvD)
            res.Append(Tarif.PPPprofile2)
            res.Append(DvD)
            res.Append(Int(Tarif.NoWriteGetway))
            res.Append(DvD)
            res.Append(Int(Tarif.InputTrafWithOutput))
            res.Append(DvD)
            res.Append(Tarif.TarifFeeDate)
            res.Append(DvD)
            res.Append(Int(Tarif.BlockIfNoMoneyToPay))
            res.Append(DvD)
            res.Append(Tarif.SimpleQueueParent)
            res.Append(DvD)
            res.Append(Int(Tarif.UseTelnet))
            res.Append(DvD)
            res.Append(Tarif.TelnetConnection)
            res.Append(DvD)
            res.Append(Tarif.TelnetOnCommands)
            res.Append(DvD)
            res.Append(Tarif.TelnetOffCommands)
            res.Append(DvD)
            res.Append(Int(Tarif.UseScript))
            res.Append(DvD)
            res.Append(Tarif.LinkedOnScriptGUID)
            res.Append(DvD)
            res.Append(Tarif.LinkedOffScriptGUID)
            res.Append(DvD)
            tmpStr.Clear()
            ' Each RADIUS attribute becomes GUID||Name||Value followed by "**", and the trailing
            ' "**" after the last one is kept.
            For Each RADIUS_Att In Tarif.RADIUS_Attributes
                tmpStr.Append(CStr(RADIUS_Att.GUID) & "||" & RADIUS_Att.Name & "||" & RADIUS_Att.Value & "**")
            Next
            res.Append(tmpStr)
            res.Append(DvD)
            tmpStr.Clear()
            ' When LinkedLanLists is Nothing, the field is written empty. Otherwise each linked
            ' list contributes its four parts joined by "||" and ending in "**", with a missing
            ' time-billing part replaced by two spaces as for the main part.
            If (Not Information.IsNothing(grp.LinkedLanLists)) Then
                For Each Linked In grp.LinkedLanLists
                    If Information.IsNothing(Linked.TimeBillingData) Then
                        Linked.TimeBillingData = "  "
                    End If
                    tmpStr.Append(Linked.General & "||" & Linked.MonthTrafLimits & "||" & Linked.DayTrafLimits & "||" & Linked.TimeBillingData & "**")
                Next
            End If
            res.Append(tmpStr)
            res.Append(DvD)
            res.Append(Tarif.LinkedFriendlyAccess)
            res.Append(DvD)
            ' The client start and stop service lists built earlier are written here, four fields
            ' after the group's linked LAN lists.
            res.Append(tmpStr6.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr7.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr8.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            res.Append(tmpStr9.ToString.TrimEnd(CType("|", Char)))
            res.Append(DvD)
            ' The last field has no DvD after it, so a record of n fields contains n-1 separators.
            res.Append(Int(Tarif.AfterEndTarifUseRecalculate))


            ' Writing the flat string as an attribute makes XmlTextWriter escape characters such
            ' as &, < and quotes that can appear in names, notes, descriptions or Telnet commands.
            Dim ms As New IO.MemoryStream
            ' No WriteStartDocument call is made, so no XML declaration is emitted, and
            ' Formatting.None keeps the fragment on one line.
            Dim XmlText As New Xml.XmlTextWriter(ms, Enc)
            XmlText.Formatting = Xml.Formatting.None
            XmlText.Indentation = 0
            XmlText.WriteStartElement("TarifItem")
            XmlText.WriteAttributeString("Tarif", res.ToString)
            XmlText.WriteEndElement()
            ' Flush moves the writer's buffered output into ms before it is read. The writer is
            ' never closed, because closing an XmlTextWriter also closes its underlying stream.
            XmlText.Flush()
            Dim sr As New IO.StreamReader(ms, Enc)
            ' After writing, the position sits at the end of the stream and must be rewound, or
            ' ReadToEnd returns an empty string.
            ms.Position = 0
            Dim out As String = sr.ReadToEnd
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return out
        Catch ex As Exception
            ' A failure yields "" rather than a partial record, so callers must treat an empty
            ' result as an error.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Builds the group record the same way: fixed-order DvD-separated fields wrapped as the Group
    ''' attribute of a single GroupItem element, or "" after logging if anything throws. LinkedTiks,
    ''' AutoAddRanges and RADIUS_Attributes must not be Nothing, for the same reason as in
    ''' GetTarifString2.
    ''' </summary>
    Friend Function GetGroupString2(Grp As Settings.GroupInfo) As String
        Try
            Dim res As New Text.StringBuilder
            res.Append(Grp.Name)
            res.Append(DvD)
            res.Append(Grp.GUID)
            res.Append(DvD)
            res.Append(Int(Grp.UseGroupAccount))
            res.Append(DvD)
            res.Append(Grp.Balance)
            res.Append(DvD)
            res.Append(Grp.ParentSMSCard)
            res.Append(DvD)
            res.Append(Grp.ParentTelegramCard)
            res.Append(DvD)
            res.Append(Int(Grp.NoDHCPandARPForPPP))
            res.Append(DvD)
            res.Append(Grp.ContractPreffix)
            res.Append(DvD)
            res.Append(Grp.DHCP_Server)
            res.Append(DvD)
            res.Append(Grp.DefInterface)
            res.Append(DvD)
            res.Append(Grp.LinkedPoolGUID)
            res.Append(DvD)
            res.Append(Grp.LinkedPoolGUID2)
            res.Append(DvD)
            res.Append(Int(Grp.AutoAdd))
            res.Append(DvD)
            res.Append(Int(Grp.AddOnlyOnCreate))
            res.Append(DvD)
            res.Append(Int(Grp.SyncToUserManager))
            res.Append(DvD)
            res.Append(Grp.UserManagerCustomer)
            res.Append(DvD)
            res.Append(Grp.UserManagerProfile)
            res.Append(DvD)
            res.Append(Grp.UserManagerChangeUserState)
            res.Append(DvD)
            ' The linked payment settings fill consecutive slots from LinkedLiqpay to
            ' LinkedPayHUB, but LinkedModulbank sits near the end, so its position differs from
            ' the others.
            res.Append(Grp.LinkedLiqpay)
            res.Append(DvD)
            res.Append(Grp.LinkedYandex)
            res.Append(DvD) 'Оплаты новые
            res.Append(Grp.LinkedPayeer)
            res.Append(DvD)
            res.Append(Grp.LinkedOnpay)
            res.Append(DvD)
            res.Append(Grp.LinkedVivaWallet)
            res.Append(DvD)
            res.Append(Grp.LinkedYaKassa)
            res.Append(DvD)
            res.Append(Grp.LinkedSberbank)
            res.Append(DvD)
            res.Append(Grp.LinkedClickUZ)
            res.Append(DvD)
            res.Append(Grp.LinkediPayUA)
            res.Append(DvD)
            res.Append(Grp.LinkedTinkoff)
            res.Append(DvD)
            res.Append(Grp.LinkedQiwiBOX)
            res.Append(DvD)
            res.Append(Grp.LinkedPayPlug)
            res.Append(DvD)
            res.Append(Grp.LinkedROBOKASSA)
            res.Append(DvD)
            res.Append(Grp.LinkedProdamus)
            res.Append(DvD)
            res.Append(Grp.LinkedBusinessRU)
            res.Append(DvD)
            res.Append(Grp.LinkedInitPRO)
            res.Append(DvD)
            res.Append(Grp.LinkedPayMe)
            res.Append(DvD)
            res.Append(Grp.LinkedPayHUB)
            res.Append(DvD)
            res.Append(Int(Grp.UseInterfaceSpeedLimit))
            res.Append(DvD)
            Dim tmpStr As New Text.StringBuilder
            ' Each LinkedTiks entry is followed by "||" and the last separator is not trimmed, so
            ' two entries give "x||y||".
            For Each i In Grp.LinkedTiks
                tmpStr.Append(CStr(i) & "||")
            Next
            res.Append(tmpStr)
            res.Append(DvD)
            res.Append(Int(Grp.NoWriteGetway))
            res.Append(DvD)
            res.Append(Int(Grp.ChangePortStatus))
            res.Append(DvD)
            ' Clear is needed before reuse, or the LinkedTiks text would be repeated. Ranges use
            ' the same StartIP||StopIP||GUID** form as tariffs, with the trailing asterisks
            ' trimmed.
            tmpStr.Clear()
            For Each ipText As IPRange In Grp.AutoAddRanges
                tmpStr.Append(ipText.StartIP & "||" & ipText.StopIP & "||" & CStr(ipText.GUID) & "**")
            Next
            res.Append(tmpStr.ToString.TrimEnd(CType("*", Char)))
            res.Append(DvD)
            res.Append(Grp.OutInterface2)
            res.Append(DvD)
            res.Append(Int(Grp.BlockWithoutAgent))
            res.Append(DvD)
            res.Append(Grp.PPPprofile)
            res.Append(DvD)
            res.Append(Grp.PPPprofile2)
            res.Append(DvD)
            res.Append(Int(Grp.InputTrafWithOutput))
            res.Append(DvD)
            res.Append(Int(Grp.GetUsersFirstMAC))
            res.Append(DvD)
            res.Append(Int(Grp.PersonalWebAuth))
            res.Append(DvD)
            res.Append(Grp.SQkind)
            res.Append(DvD)
            res.Append(Int(Grp.WriteToACL))
            res.Append(DvD)
            res.Append(Int(Grp.InfineteAdrList))
            res.Append(DvD)
            res.Append(Grp.Information)
            res.Append(DvD)
            res.Append(Int(Grp.UseClientID))
            res.Append(DvD)
            res.Append(Int(Grp.UseTelnet))
            res.Append(DvD)
            res.Append(Grp.TelnetConnection)
            res.Append(DvD)
            res.Append(Grp.TelnetOnCommands)
            res.Append(DvD)
            res.Append(Grp.TelnetOffCommands)
            res.Append(DvD)
            res.Append(Int(Grp.UseScript))
            res.Append(DvD)
            res.Append(Grp.LinkedOnScriptGUID)
            res.Append(DvD)
            res.Append(Grp.LinkedOffScriptGUID)
            res.Append(DvD)
            res.Append(Grp.AbsoluteSpeed)
            res.Append(DvD)
            res.Append(Grp.AbsoluteSpeedProz)
            res.Append(DvD)
            res.Append(Grp.AbsoluteSpeedType)
            res.Append(DvD)
            res.Append(Int(Grp.TotalSpeed))
            res.Append(DvD)
            res.Append(Grp.TotalSpeedProz)
            res.Append(DvD)
            res.Append(Grp.TotalQueueType)
            res.Append(DvD)
            res.Append(Int(Grp.LimitsOnOFF))
            res.Append(DvD)
            res.Append(Grp.TopRx)
            res.Append(DvD)
            res.Append(Grp.TopTx)
            res.Append(DvD)
            res.Append(Int(Grp.UseTimeBilling))
            res.Append(DvD)
            tmpStr.Clear()
            ' RADIUS attributes are encoded exactly as in the tariff record, including the
            ' trailing "**".
            For Each RADIUS_Att In Grp.RADIUS_Attributes
                tmpStr.Append(CStr(RADIUS_Att.GUID) & "||" & RADIUS_Att.Name & "||" & RADIUS_Att.Value & "**")
            Next
            res.Append(tmpStr)
            res.Append(DvD)
            Dim gr As GroupReturnInfo
            ' Only the traffic-limit and time-billing parts of the returned info are written for a
            ' group; General and LinkedLanLists are not used here.
            gr = SLC.GetGroupString(Grp)

            ' For a group, a missing time-billing part becomes an empty string, while the tariff
            ' record uses two spaces in the same case.
            If Information.IsNothing(gr.TimeBillingData) Then
                gr.TimeBillingData = ""
            End If
            res.Append(gr.MonthTrafLimits)
            res.Append(DvD)
            res.Append(gr.DayTrafLimits)
            res.Append(DvD)
            res.Append(gr.TimeBillingData)
            res.Append(DvD)
            res.Append(Int(Grp.OnlySMS))
            res.Append(DvD)
            res.Append(Grp.LinkedModulbank)
            res.Append(DvD)
            ' DefaultMaster is the last field and has no DvD after it.
            res.Append(Grp.DefaultMaster)

            ' Uses the same wrap, flush and rewind sequence as GetTarifString2, with the element
            ' GroupItem and the attribute Group.
            Dim ms As New IO.MemoryStream
            Dim XmlText As New Xml.XmlTextWriter(ms, Enc)
            XmlText.Formatting = Xml.Formatting.None
            XmlText.Indentation = 0
            XmlText.WriteStartElement("GroupItem")
            XmlText.WriteAttributeString("Group", res.ToString)
            XmlText.WriteEndElement()
            XmlText.Flush()
            Dim sr As New IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim out As String = sr.ReadToEnd
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return out
        Catch ex As Exception
            ' As for tariffs, a failure is logged and the caller receives "" instead of a partial
            ' record.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
End Class
End Namespace
