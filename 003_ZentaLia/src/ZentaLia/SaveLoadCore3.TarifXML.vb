' Turns one tariff settings object into an XML fragment string: a single TarifItem element whose
' attributes hold the tariff's values, several lists joined with delimiters, and group data
' fetched from Core_Base.SLC.GetTarifString, followed by one LinkedListItem child for each linked
' LAN list whose first General field is not empty. The XML is written into a memory stream with
' the encoding Core_Base.Enc and then read back as text with that same encoding. Any exception is
' logged and turns the result into an empty string.
Imports System.Xml, System.Text, System.Net.Mail
Imports MySql.Data.MySqlClient, System.IO

Namespace ZentaLia
Partial Class SaveLoadCore3
    ''' <summary>
    ''' Returns the TarifItem fragment prefixed with four spaces. No XML declaration is written,
    ''' because WriteStartDocument is never called, so the result can be embedded in a larger
    ''' document.
    ''' </summary>
    Friend Function GetTarifXMLstring(ByVal Tarif As Settings.TarifInfo) As String
        Try
            Dim writebuff As New MemoryStream
            Dim xmlT As New XmlTextWriter(writebuff, Core_Base.Enc)

            xmlT.WriteStartElement("TarifItem")
            ' The group data is fetched once, before any attributes are written, and is used
            ' twice: at the group attributes and at the linked-list children. It may be Nothing,
            ' and both uses check for that.
            Dim RetInfo As Core_Base.GroupReturnInfo = Core_Base.SLC.GetTarifString(Tarif)

            xmlT.WriteAttributeString("TarifName", Tarif.Name)
            xmlT.WriteAttributeString("Note", Tarif.Note)
            xmlT.WriteAttributeString("SKAT_DPI_Name", Tarif.SKAT_DPI_Name)

            ' WriteAttributeString takes strings, so non-string properties here and below are
            ' converted to String implicitly.
            xmlT.WriteAttributeString("UserSideTariffID", Tarif.UserSideTariffID)
            xmlT.WriteAttributeString("GUID", Tarif.GUID)
            xmlT.WriteAttributeString("TrafficCost", Tarif.TrafficCost)
            xmlT.WriteAttributeString("TrafficCostOut", Tarif.TrafficCostOut)

            Dim VariableTrafficCost_str As String = ""
            ' When TimeBillingData is Nothing, no VariableTrafficCost_ attribute is written at
            ' all, which is different from writing an empty one.
            If Not IsNothing(Tarif.TimeBilling2.TimeBillingData) Then
                VariableTrafficCost_str = ""
                ' Each entry is followed by the separator "/\", and the final separator is cut off
                ' by the Mid call below. For example, {"a","b"} builds "a/\b/\" (6 chars), and
                ' Mid(…, 1, 4) gives "a/\b".
                For Each st As String In Tarif.TimeBilling2.TimeBillingData
                    VariableTrafficCost_str += st + "/\"
                Next
                ' An empty list (or a single empty entry) leaves fewer than 3 characters.
                ' Replacing it with two spaces makes the Mid length 0, so the attribute is written
                ' as "" instead of Mid receiving a negative length, which throws.
                If VariableTrafficCost_str.Length < 3 Then VariableTrafficCost_str = "  "

                xmlT.WriteAttributeString("VariableTrafficCost_", Mid(VariableTrafficCost_str, 1, VariableTrafficCost_str.Length - 2))
            End If

            ' Flag properties are passed through Int throughout, so they are written as whole
            ' numbers rather than as Boolean text.
            xmlT.WriteAttributeString("UseTimePay", Int(Tarif.UseTimePay))
            ' Money values are rounded to 2 decimals with midpoints going away from zero. For
            ' example, 0.125 is written as 0.13, where the default banker's rounding would give
            ' 0.12.
            xmlT.WriteAttributeString("DayCost", Math.Round(Tarif.DayCost, 2, MidpointRounding.AwayFromZero))
            xmlT.WriteAttributeString("DayOrMonthCost", Tarif.DayOrMonthCost)
            xmlT.WriteAttributeString("DayOrMonth2", Tarif.DayOrMonth2)
            xmlT.WriteAttributeString("PeriodLen", Tarif.PeriodLen)
            xmlT.WriteAttributeString("AfterBlockMonthPaymentNeeded", Int(Tarif.AfterBlockMonthPaymentNeeded))
            xmlT.WriteAttributeString("Credit", Math.Round(Tarif.Credit, 2, MidpointRounding.AwayFromZero))
            xmlT.WriteAttributeString("CreditSpeedProz", Tarif.CreditSpeedProz)
            xmlT.WriteAttributeString("CreditSpeedType", Tarif.CreditSpeedType)
            xmlT.WriteAttributeString("PayIfActive", Int(Tarif.PayIfActive))
            xmlT.WriteAttributeString("DefaultBallance", Math.Round(Tarif.DefaultBallance, 2, MidpointRounding.AwayFromZero))
            xmlT.WriteAttributeString("PayIfStoped", Int(Tarif.PayIfStoped))
            xmlT.WriteAttributeString("NoPayOnLowerTariff", Int(Tarif.NoPayOnLowerTariff))
            xmlT.WriteAttributeString("PayIfstopedDays", Tarif.PayIfstopedDays)
            xmlT.WriteAttributeString("PayIfStopedType", Tarif.PayIfStopedType)
            xmlT.WriteAttributeString("AlwaysFullPay", Int(Tarif.AlwaysFullPay))
            xmlT.WriteAttributeString("FeeAfterNpays", Tarif.FeeAfterNpays)
            xmlT.WriteAttributeString("OutInterface", Tarif.OutInterface2)
            xmlT.WriteAttributeString("AutoAddClients", Int(Tarif.AutoAddClients))
            xmlT.WriteAttributeString("UseCallerID", Int(Tarif.UseCallerID))
            xmlT.WriteAttributeString("CallerIDMode", Tarif.CallerIDMode)
            xmlT.WriteAttributeString("PayTime", Tarif.PayTime)
            xmlT.WriteAttributeString("CorrectBallanceOnPrePayment", Int(Tarif.CorrectBallanceOnPrePayment))
            xmlT.WriteAttributeString("MakeStaticMACOnly", Int(Tarif.MakeStaticMACOnly))
            xmlT.WriteAttributeString("ContractPreffix", Tarif.ContractPreffix)
            xmlT.WriteAttributeString("DefInterface", Tarif.DefInterface)

            ' Each range is written as "start||stop||guid", and ranges are separated by "**". The
            ' trailing asterisks are trimmed, so two ranges give "s1||e1||g1**s2||e2||g2", and an
            ' empty list gives "".
            Dim bld As New StringBuilder
            For Each r As IPRange In Tarif.AutoAddRanges
                bld.Append(r.StartIP & "||" & r.StopIP & "||" & r.GUID & "**")
            Next
            xmlT.WriteAttributeString("AutoAddRanges", bld.ToString.TrimEnd("*"))


            xmlT.WriteAttributeString("RefreshIP", Int(Tarif.RefreshIP))
            xmlT.WriteAttributeString("TurboEnabled", Int(Tarif.TurboEnabled))
            xmlT.WriteAttributeString("LinkedTurbo", Tarif.LinkedTurbo)
            xmlT.WriteAttributeString("DelayedFeeEnabled", Int(Tarif.DelayedFeeEnabled))
            xmlT.WriteAttributeString("LinkedDelayedPay", Tarif.LinkedDelayedPay)
            xmlT.WriteAttributeString("UseFriendlyAccess", Int(Tarif.UseFriendlyAccess))
            xmlT.WriteAttributeString("LinkedFriendlyAccess", Tarif.LinkedFriendlyAccess)
            xmlT.WriteAttributeString("ReservingEnabled", Int(Tarif.ReservingEnabled))
            xmlT.WriteAttributeString("LinkedReservation", Tarif.LinkedReservation)
            xmlT.WriteAttributeString("TarifFeeTime", Tarif.TarifFeeTime)
            xmlT.WriteAttributeString("FeeTime", Tarif.FeeTime)
            xmlT.WriteAttributeString("MinTrafficSize", Tarif.MinTrafficSize)
            xmlT.WriteAttributeString("Information", Tarif.Information)
            xmlT.WriteAttributeString("UserManagerProfile", Tarif.UserManagerProfile)
            xmlT.WriteAttributeString("PlanedStartAtFirst", Int(Tarif.PlanedStartAtFirst))
            xmlT.WriteAttributeString("PlanedStartAtFirstSize", Tarif.PlanedStartAtFirstSize)

            ' The eight service ID lists are each joined with "|" and written at the end of the
            ' section with their trailing pipes trimmed. For example, {5,7} becomes "5|7", and an
            ' empty list becomes an empty attribute.
            Dim bld2 As New StringBuilder
            For Each r As Long In Tarif.EnterTariffServicesListGUIDs
                bld2.Append(r & "|")
            Next

            Dim bld3 As New StringBuilder
            For Each r As Long In Tarif.EnterTariffServicesListGUIDs2
                bld3.Append(r & "|")
            Next

            Dim bld4 As New StringBuilder
            For Each r As Long In Tarif.LeaveTariffServicesListGUIDs
                bld4.Append(r & "|")
            Next

            Dim bld5 As New StringBuilder
            For Each r As Long In Tarif.LeaveTariffServicesListGUIDs2
                bld5.Append(r & "|")
            Next

            Dim bld6 As New StringBuilder
            For Each r As Long In Tarif.ClientStartServicesListGUIDs
                bld6.Append(r & "|")
            Next

            Dim bld7 As New StringBuilder
            For Each r As Long In Tarif.ClientStartServicesListGUIDs2
                bld7.Append(r & "|")
            Next

            Dim bld8 As New StringBuilder
            For Each r As Long In Tarif.ClientStopServicesListGUIDs
                bld8.Append(r & "|")
            Next

            Dim bld9 As New StringBuilder
            For Each r As Long In Tarif.ClientStopServicesListGUIDs2
                bld9.Append(r & "|")
            Next

            xmlT.WriteAttributeString("EnterTariffServicesListGUIDs", bld2.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("EnterTariffServicesListGUIDs2", bld3.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("LeaveTariffServicesListGUIDs", bld4.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("LeaveTariffServicesListGUIDs2", bld5.ToString.TrimEnd("|"))

            xmlT.WriteAttributeString("ClientStartServicesListGUIDs", bld6.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("ClientStartServicesListGUIDs2", bld7.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("ClientStopServicesListGUIDs", bld8.ToString.TrimEnd("|"))
            xmlT.WriteAttributeString("ClientStopServicesListGUIDs2", bld9.ToString.TrimEnd("|"))

            ' The group strings come from GetTarifString, not from the tariff object.
            ' TimeBillingData is written only when it is longer than 3 characters. The If is
            ' nested because VB's And does not short-circuit, and Length would then be read on
            ' Nothing.
            If Not IsNothing(RetInfo) Then
                xmlT.WriteAttributeString("General", RetInfo.General)
                xmlT.WriteAttributeString("MonthTrafLimits", RetInfo.MonthTrafLimits)
                xmlT.WriteAttributeString("DayTrafLimits", RetInfo.DayTrafLimits)
                If Not IsNothing(RetInfo.TimeBillingData) Then If RetInfo.TimeBillingData.Length > 3 Then xmlT.WriteAttributeString("TimeBillingData", RetInfo.TimeBillingData)
            End If

            xmlT.WriteAttributeString("GroupOnBallance", Int(Tarif.GroupOnBallance))
            xmlT.WriteAttributeString("UseBlockTariff", Int(Tarif.UseBlockTariff))
            xmlT.WriteAttributeString("DefaultBallanceOption", Int(Tarif.DefaultBallanceOption))
            xmlT.WriteAttributeString("ChangeTarifCost", Tarif.ChangeTarifCost)
            xmlT.WriteAttributeString("ChangeTarifTerms2", Tarif.ChangeTarifTerms2)
            xmlT.WriteAttributeString("AfterChangeTarifUseRecalculate", Int(Tarif.AfterChangeTarifUseRecalculate))
            xmlT.WriteAttributeString("AfterEndTarifUseRecalculate", Int(Tarif.AfterEndTarifUseRecalculate))

            ' Unlike the other lists, these IDs keep their trailing "/|\" separator. For example,
            ' {3,8} becomes "3/|\8/|\". Any reader has to ignore the empty last piece.
            Dim bld10 As New StringBuilder
            For Each r As Long In Tarif.TarifsToChange
                bld10.Append(r & "/|\")
            Next
            xmlT.WriteAttributeString("TarifsToChange", bld10.ToString)
            xmlT.WriteAttributeString("TarifDescr", Tarif.TarifDescr)
            xmlT.WriteAttributeString("LinkedPoolGUID", Tarif.LinkedPoolGUID)
            xmlT.WriteAttributeString("LinkedPoolGUID2", Tarif.LinkedPoolGUID2)

            xmlT.WriteAttributeString("PortPay", Math.Round(Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
            xmlT.WriteAttributeString("PortFeeMaxDays", Tarif.PortFeeMaxDays)

            xmlT.WriteAttributeString("PartPay", Int(Tarif.PartPay))
            xmlT.WriteAttributeString("PartPayType", Tarif.PartPayType)
            xmlT.WriteAttributeString("PartPayAfterBlock", Int(Tarif.PartPayAfterBlock))
            xmlT.WriteAttributeString("PartPayAfterDays", Tarif.PartPayAfterDays)
            xmlT.WriteAttributeString("ResetTrafficAfterSetTarif", Int(Tarif.ResetTrafficAfterSetTarif))
            xmlT.WriteAttributeString("GetoutAfterPeriod", Int(Tarif.GetoutAfterPeriod))
            xmlT.WriteAttributeString("FreeTraffic", Tarif.FreeTraffic)
            xmlT.WriteAttributeString("FreeTime", Tarif.FreeTime)
            xmlT.WriteAttributeString("AccessWhenBlockedSpeedPercent", Tarif.AccessWhenBlockedSpeedPercent)
            xmlT.WriteAttributeString("AccessWhenBlockedType", Tarif.AccessWhenBlockedType)
            xmlT.WriteAttributeString("BlockWithoutAgent", Int(Tarif.BlockWithoutAgent))

            xmlT.WriteAttributeString("PPPprofile", Tarif.PPPprofile)
            xmlT.WriteAttributeString("PPPprofile2", Tarif.PPPprofile2)
            xmlT.WriteAttributeString("NoWriteGetway", Int(Tarif.NoWriteGetway))
            xmlT.WriteAttributeString("InputTrafWithOutput", Int(Tarif.InputTrafWithOutput))
            xmlT.WriteAttributeString("TarifFeeDate", Tarif.TarifFeeDate)
            xmlT.WriteAttributeString("BlockIfNoMoneyToPay", Int(Tarif.BlockIfNoMoneyToPay))
            xmlT.WriteAttributeString("SimpleQueueParent", Tarif.SimpleQueueParent)

            xmlT.WriteAttributeString("UseTelnet", Int(Tarif.UseTelnet))
            xmlT.WriteAttributeString("TelnetConnection", Tarif.TelnetConnection)
            xmlT.WriteAttributeString("TelnetOnCommands", Tarif.TelnetOnCommands)
            xmlT.WriteAttributeString("TelnetOffCommands", Tarif.TelnetOffCommands)

            xmlT.WriteAttributeString("UseScript", Int(Tarif.UseScript))
            xmlT.WriteAttributeString("LinkedOnScriptGUID", Tarif.LinkedOnScriptGUID)
            xmlT.WriteAttributeString("LinkedOffScriptGUID", Tarif.LinkedOffScriptGUID)

            ' The builder from AutoAddRanges is reused after Clear. Each attribute is written as
            ' "guid||name||value**", and here the trailing "**" is kept rather than trimmed.
            bld.Clear()
            For Each r As Settings.RADIUS_Attribute_Info In Tarif.RADIUS_Attributes
                bld.Append(r.GUID & "||" & r.Name & "||" & r.Value & "**")
            Next
            xmlT.WriteAttributeString("RADIUS_Attributes", bld.ToString())

            ' The child elements have to come after every TarifItem attribute, because an
            ' XmlWriter cannot add attributes to an element once its content has started. That is
            ' why this loop runs last.
            If Not IsNothing(RetInfo) Then
                If Not IsNothing(RetInfo.LinkedLanLists) Then
                    For Each lanl As Core_Base.LinkedListInfo In RetInfo.LinkedLanLists
                        ' Only the first "||" field of General decides whether a list is emitted.
                        ' A list whose General is empty, or starts with "||", is skipped entirely.
                        Dim strarr() As String = Split(lanl.General, "||")
                        If strarr(0).Length > 0 Then
                            xmlT.WriteStartElement("LinkedListItem")
                            xmlT.WriteAttributeString("General", lanl.General)
                            xmlT.WriteAttributeString("MonthTrafLimits", lanl.MonthTrafLimits)
                            xmlT.WriteAttributeString("DayTrafLimits", lanl.DayTrafLimits)
                            ' This uses the same more-than-3-characters rule and nested check as
                            ' the tariff-level TimeBillingData above.
                            If Not IsNothing(lanl.TimeBillingData) Then If lanl.TimeBillingData.Length > 3 Then xmlT.WriteAttributeString("TimeBillingData", lanl.TimeBillingData)
                            xmlT.WriteEndElement()
                        End If
                    Next
                End If
            End If

            ' This closes TarifItem. Flush then pushes the writer's buffered output into
            ' writebuff, and without it the read-back below could see incomplete XML.
            xmlT.WriteEndElement()
            xmlT.Flush()

            Dim MRS As New StreamReader(writebuff, Core_Base.Enc)
            ' Writing left the stream positioned at its end. Rewinding to 0 before the first read
            ' makes ReadToEnd return the whole fragment.
            writebuff.Position = 0

            Dim xmls_temp As String = ""
            ' The four leading spaces indent the fragment within whatever text the caller
            ' assembles.
            xmls_temp = "    " + MRS.ReadToEnd
            MRS.Close()

            writebuff.Close()
            writebuff.Dispose()
            writebuff = Nothing

            Return xmls_temp
        Catch ex As Exception
            ' Errors are only logged, and execution falls through to the final Return, so callers
            ' receive "" on any failure.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

        Return ""
    End Function
End Class
End Namespace
