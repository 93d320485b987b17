' Serializes one tariff's settings into a single delimited text record and wraps it as an XML
' attribute. GetTarifString2 appends scalar fields in a fixed order, each followed by DvD, and
' flattens nested collections with their own inner separators. It also splices in group data
' (general settings, traffic limits, time billing, linked LAN lists) returned by
' Core_Base.SLC.GetTarifString. No field carries a name, so a value is identified only by its
' position. The record is written as the "Tarif" attribute of a TarifItem element through an
' XmlTextWriter into a memory stream, which is then read back as text in Core_Base.Enc.
Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' Returns the XML fragment text. If any step throws, the exception is logged and an empty
    ''' string is returned instead.
    ''' </summary>
    Friend Function GetTarifString2(Tarif As Settings.TarifInfo) As String
        Try
            Dim x As New Text.StringBuilder

            ' The group data is fetched first because its parts are inserted in the middle of the
            ' record, between the service GUID lists and GroupOnBallance, and its linked LAN lists
            ' are added near the end.
            Dim GR As Core_Base.GroupReturnInfo = Core_Base.SLC.GetTarifString(Tarif)

            Dim TimeBilling As String = ""


            ' TimeBillingData entries are joined with "/\" and the final separator is then cut
            ' off. If the collection is Nothing, TimeBilling stays an empty string.
            If Not IsNothing(Tarif.TimeBilling2.TimeBillingData) Then

                For Each s As String In Tarif.TimeBilling2.TimeBillingData
                    TimeBilling = TimeBilling & s & "/\"
                Next

                ' The guard keeps the Mid length argument from going negative. With no entries the
                ' text is padded to "  ", and Mid with length 0 then gives "". With entries "a"
                ' and "b", "a/\b/\" (length 6) becomes "a/\b".
                If TimeBilling.Length < 3 Then
                    TimeBilling = "  "
                End If

                TimeBilling = Mid(TimeBilling, 1, TimeBilling.Length - 2)

            End If

            ' From here on, every value is followed by DvD. Int and CInt write flags and option
            ' values as numbers rather than names.
            x.Append(Tarif.Name)
            x.Append(DvD)
            x.Append(Tarif.Note)
            x.Append(DvD)
            x.Append(Tarif.SKAT_DPI_Name)
            x.Append(DvD)
            x.Append(Tarif.UserSideTariffID)
            x.Append(DvD)
            x.Append(Tarif.GUID)
            x.Append(DvD)
            x.Append(Tarif.TrafficCost)
            x.Append(DvD)
            x.Append(Tarif.TrafficCostOut)
            x.Append(DvD)
            x.Append(TimeBilling)
            x.Append(DvD)
            x.Append(Int(Tarif.UseTimePay))
            x.Append(DvD)
            ' Money amounts are rounded to two places, with halves rounded away from zero (2.125
            ' becomes 2.13). Append then formats them using the current culture's decimal
            ' separator.
            x.Append(Math.Round(Tarif.DayCost, 2, MidpointRounding.AwayFromZero))
            x.Append(DvD)
            x.Append(CInt(Tarif.DayOrMonthCost))
            x.Append(DvD)
            x.Append(CInt(Tarif.DayOrMonth2))
            x.Append(DvD)
            x.Append(Tarif.PeriodLen)
            x.Append(DvD)
            x.Append(Int(Tarif.AfterBlockMonthPaymentNeeded))
            x.Append(DvD)
            x.Append(Math.Round(Tarif.Credit, 2, MidpointRounding.AwayFromZero))
            x.Append(DvD)
            x.Append(Tarif.CreditSpeedProz)
            x.Append(DvD)
            x.Append(Tarif.CreditSpeedType)
            x.Append(DvD)
            x.Append(Int(Tarif.PayIfActive))
            x.Append(DvD)
            x.Append(Math.Round(Tarif.DefaultBallance, 2, MidpointRounding.AwayFromZero))
            x.Append(DvD)
            x.Append(Int(Tarif.PayIfStoped))
            x.Append(DvD)
            x.Append(Int(Tarif.NoPayOnLowerTariff))
            x.Append(DvD)
            x.Append(Tarif.PayIfstopedDays)
            x.Append(DvD)
            x.Append(CInt(Tarif.PayIfStopedType))
            x.Append(DvD)
            x.Append(Int(Tarif.AlwaysFullPay))
            x.Append(DvD)
            x.Append(Tarif.FeeAfterNpays)
            x.Append(DvD)
            x.Append(Tarif.OutInterface2)
            x.Append(DvD)
            x.Append(Int(Tarif.AutoAddClients))
            x.Append(DvD)
            x.Append(Int(Tarif.UseCallerID))
            x.Append(DvD)
            x.Append(Tarif.CallerIDMode)
            x.Append(DvD)
            x.Append(CInt(Tarif.PayTime))
            x.Append(DvD)
            x.Append(Int(Tarif.CorrectBallanceOnPrePayment))
            x.Append(DvD)
            x.Append(Int(Tarif.MakeStaticMACOnly))
            x.Append(DvD)
            x.Append(Tarif.ContractPreffix)
            x.Append(DvD)
            x.Append(Tarif.DefInterface)
            x.Append(DvD)

            ' Each range is written as "start||stop||guid**", and the trailing asterisks are
            ' trimmed afterwards. Two ranges give "s1||e1||g1**s2||e2||g2". A Nothing collection
            ' makes For Each throw, which sends control to the Catch block.
            Dim AutoAddRanges As New Text.StringBuilder

            For Each ar As IPRange In Tarif.AutoAddRanges
                AutoAddRanges.Append(ar.StartIP & "||" & ar.StopIP & "||" & ar.GUID & "**")
            Next

            x.Append(AutoAddRanges.ToString.TrimEnd("*"c))


            x.Append(DvD)
            x.Append(Int(Tarif.RefreshIP))
            x.Append(DvD)
            x.Append(Int(Tarif.TurboEnabled))
            x.Append(DvD)
            x.Append(Tarif.LinkedTurbo)
            x.Append(DvD)
            x.Append(Int(Tarif.DelayedFeeEnabled))
            x.Append(DvD)
            x.Append(Tarif.LinkedDelayedPay)
            x.Append(DvD)


            x.Append(Int(Tarif.UseFriendlyAccess))
            x.Append(DvD)

            ' These two literal zeros fill fixed slots, so that every field after them keeps its
            ' position.
            x.Append(0)
            x.Append(DvD)

            x.Append(0)
            x.Append(DvD)

            x.Append(Int(Tarif.ReservingEnabled))
            x.Append(DvD)
            x.Append(Tarif.LinkedReservation)
            x.Append(DvD)
            x.Append(CInt(Tarif.TarifFeeTime))
            x.Append(DvD)
            x.Append(Tarif.FeeTime)
            x.Append(DvD)
            x.Append(Tarif.MinTrafficSize)
            x.Append(DvD)
            x.Append(Tarif.Information)
            x.Append(DvD)
            x.Append(Tarif.UserManagerProfile)
            x.Append(DvD)
            x.Append(Int(Tarif.PlanedStartAtFirst))
            x.Append(DvD)
            x.Append(Tarif.PlanedStartAtFirstSize)
            x.Append(DvD)

            ' All eight service GUID lists are built here, each value followed by "|". Only the
            ' first four are written at this point; the ClientStart and ClientStop lists go after
            ' LinkedFriendlyAccess near the end. GUIDs 5 and 7 are written as "5|7" once the
            ' trailing "|" is trimmed.
            Dim EnterTariffServicesListGUIDs As New Text.StringBuilder

            For Each g As Long In Tarif.EnterTariffServicesListGUIDs
                EnterTariffServicesListGUIDs.Append(g & "|")
            Next
            Dim EnterTariffServicesListGUIDs2 As New Text.StringBuilder

            For Each g As Long In Tarif.EnterTariffServicesListGUIDs2
                EnterTariffServicesListGUIDs2.Append(g & "|")
            Next
            Dim LeaveTariffServicesListGUIDs As New Text.StringBuilder

            For Each g As Long In Tarif.LeaveTariffServicesListGUIDs
                LeaveTariffServicesListGUIDs.Append(g & "|")
            Next
            Dim LeaveTariffServicesListGUIDs2 As New Text.StringBuilder

            For Each g As Long In Tarif.LeaveTariffServicesListGUIDs2
                LeaveTariffServicesListGUIDs2.Append(g & "|")
            Next
            Dim ClientStartServicesListGUIDs As New Text.StringBuilder

            For Each g As Long In Tarif.ClientStartServicesListGUIDs
                ClientStartServicesListGUIDs.Append(g & "|")
            Next
            Dim ClientStartServicesListGUIDs2 As New Text.StringBuilder

            For Each g As Long In Tarif.ClientStartServicesListGUIDs2
                ClientStartServicesListGUIDs2.Append(g & "|")
            Next
            Dim ClientStopServicesListGUIDs As New Text.StringBuilder

            For Each g As Long In Tarif.ClientStopServicesListGUIDs
                ClientStopServicesListGUIDs.Append(g & "|")
            Next
            Dim ClientStopServicesListGUIDs2 As New Text.StringBuilder

            For Each g As Long In Tarif.ClientStopServicesListGUIDs2
                ClientStopServicesListGUIDs2.Append(g & "|")
            Next

            x.Append(EnterTariffServicesListGUIDs.ToString.TrimEnd("|"c))

            x.Append(DvD)
            x.Append(EnterTariffServicesListGUIDs2.ToString.TrimEnd("|"c))

            x.Append(DvD)
            x.Append(LeaveTariffServicesListGUIDs.ToString.TrimEnd("|"c))

            x.Append(DvD)
            x.Append(LeaveTariffServicesListGUIDs2.ToString.TrimEnd("|"c))

            x.Append(DvD)

            ' A missing group time-billing value is written as two spaces rather than nothing.
            ' This value is separate from the TimeBilling string built from the tariff itself.
            If IsNothing(GR.TimeBillingData) Then
                GR.TimeBillingData = "  "
            End If


            x.Append(GR.General)

            x.Append(DvD)
            x.Append(GR.MonthTrafLimits)

            x.Append(DvD)
            x.Append(GR.DayTrafLimits)

            x.Append(DvD)

            'определенв отдельно выше!
            x.Append(GR.TimeBillingData)

            x.Append(DvD)
            x.Append(Int(Tarif.GroupOnBallance))

            x.Append(DvD)
            x.Append(Int(Tarif.UseBlockTariff))

            x.Append(DvD)
            x.Append(Int(Tarif.DefaultBallanceOption))

            x.Append(DvD)
            x.Append(Tarif.ChangeTarifCost)

            x.Append(DvD)
            x.Append(Tarif.ChangeTarifTerms2)

            x.Append(DvD)
            x.Append(Int(Tarif.AfterChangeTarifUseRecalculate))

            x.Append(DvD)

            ' The AutoAddRanges builder is reused as scratch space. Unlike the GUID lists, the
            ' trailing "/|\" separator is kept here, so tariffs 3 and 4 are written as "3/|\4/|\".
            AutoAddRanges.Clear()
            For Each g As Long In Tarif.TarifsToChange
                AutoAddRanges.Append(g & "/|\")
            Next

            x.Append(AutoAddRanges)


            x.Append(DvD)
            x.Append(Tarif.TarifDescr)

            x.Append(DvD)
            x.Append(Tarif.LinkedPoolGUID)

            x.Append(DvD)
            x.Append(Tarif.LinkedPoolGUID2)

            x.Append(DvD)
            x.Append(Math.Round(Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
            x.Append(DvD)
            x.Append(Tarif.PortFeeMaxDays)
            x.Append(DvD)
            x.Append(Int(Tarif.PartPay))
            x.Append(DvD)
            x.Append(CInt(Tarif.PartPayType))
            x.Append(DvD)
            x.Append(Int(Tarif.PartPayAfterBlock))
            x.Append(DvD)
            x.Append(Tarif.PartPayAfterDays)
            x.Append(DvD)
            x.Append(Int(Tarif.ResetTrafficAfterSetTarif))
            x.Append(DvD)
            x.Append(Int(Tarif.GetoutAfterPeriod))
            x.Append(DvD)
            x.Append(Tarif.FreeTraffic)
            x.Append(DvD)
            x.Append(Tarif.FreeTime)
            x.Append(DvD)
            x.Append(Tarif.AccessWhenBlockedSpeedPercent)
            x.Append(DvD)
            x.Append(Tarif.AccessWhenBlockedType)
            x.Append(DvD)
            x.Append(Int(Tarif.BlockWithoutAgent))
            x.Append(DvD)
            x.Append(Tarif.PPPprofile)
            x.Append(DvD)
            x.Append(Tarif.PPPprofile2)
            x.Append(DvD)
            x.Append(Int(Tarif.NoWriteGetway))
            x.Append(DvD)
            x.Append(Int(Tarif.InputTrafWithOutput))
            x.Append(DvD)
            x.Append(Tarif.TarifFeeDate)
            x.Append(DvD)
            x.Append(Int(Tarif.BlockIfNoMoneyToPay))
            x.Append(DvD)
            x.Append(Tarif.SimpleQueueParent)
            x.Append(DvD)
            x.Append(Int(Tarif.UseTelnet))
            x.Append(DvD)
            x.Append(Tarif.TelnetConnection)
            x.Append(DvD)
            x.Append(Tarif.TelnetOnCommands)
            x.Append(DvD)
            x.Append(Tarif.TelnetOffCommands)
            x.Append(DvD)
            x.Append(Int(Tarif.UseScript))
            x.Append(DvD)
            x.Append(Tarif.LinkedOnScriptGUID)
            x.Append(DvD)
            x.Append(Tarif.LinkedOffScriptGUID)
            x.Append(DvD)
            ' RADIUS attributes are written as "guid||name||value**", and the final "**" is kept.
            AutoAddRanges.Clear()
            For Each a As Settings.RADIUS_Attribute_Info In Tarif.RADIUS_Attributes
                AutoAddRanges.Append(a.GUID & "||" & a.Name & "||" & a.Value & "**")
            Next
            x.Append(AutoAddRanges)
            x.Append(DvD)
            AutoAddRanges.Clear()
            ' Each linked LAN list contributes its four parts joined by "||" and ends with "**".
            ' When GR.LinkedLanLists is Nothing this field stays empty, but its DvD separator is
            ' still written.
            If Not IsNothing(GR.LinkedLanLists) Then

                For Each lll As Core_Base.LinkedListInfo In GR.LinkedLanLists
                    ' A missing TimeBillingData on a linked list is set to two spaces, matching
                    ' the handling of the group-level value above.
                    If IsNothing(lll.TimeBillingData) Then
                        lll.TimeBillingData = "  "
                    End If

                    AutoAddRanges.Append(lll.General & "||" & lll.MonthTrafLimits & "||" & lll.DayTrafLimits & "||" & lll.TimeBillingData & "**")
                Next

            End If
            x.Append(AutoAddRanges)

            x.Append(DvD)
            x.Append(Tarif.LinkedFriendlyAccess)
            x.Append(DvD)
            x.Append(ClientStartServicesListGUIDs.ToString.TrimEnd("|"c))
            x.Append(DvD)
            x.Append(ClientStartServicesListGUIDs2.ToString.TrimEnd("|"c))
            x.Append(DvD)
            x.Append(ClientStopServicesListGUIDs.ToString.TrimEnd("|"c))
            x.Append(DvD)
            x.Append(ClientStopServicesListGUIDs2.ToString.TrimEnd("|"c))
            x.Append(DvD)
            x.Append(Int(Tarif.AfterEndTarifUseRecalculate))
            x.Append(DvD)
            ' NoPayAtTheEnd is the last field and has no trailing DvD.
            x.Append(Tarif.NoPayAtTheEnd)

            ' The XML writer escapes the record when it becomes an attribute value, so characters
            ' such as quotes, ampersands or angle brackets in names or notes cannot break the
            ' element. No XML declaration is written, because WriteStartDocument is never called.
            Dim ms As New IO.MemoryStream

            Dim xwr As New Xml.XmlTextWriter(ms, Core_Base.Enc)


            xwr.Formatting = Xml.Formatting.None
            xwr.Indentation = 0

            xwr.WriteStartElement("TarifItem")

            xwr.WriteAttributeString("Tarif", x.ToString)

            xwr.WriteEndElement()
            ' Flush pushes the buffered output into the memory stream. Without it, the reader
            ' below could see an incomplete element.
            xwr.Flush()

            Dim sr As New IO.StreamReader(ms, Core_Base.Enc)
            ' Writing leaves the stream position at the end. The position must be reset before
            ' ReadToEnd, or the reader would return an empty string. The reader has not read
            ' anything yet, so resetting after creating it is still in time.
            ms.Position = 0

            Dim ts As String = sr.ReadToEnd

            sr.Close()

            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return ts

        Catch ex As Exception
            ' Once the error is logged, execution falls through to the empty-string return below.
            Core_Base.ErrorToLog(ex)
        End Try

        Return ""

    End Function



End Class
End Namespace
