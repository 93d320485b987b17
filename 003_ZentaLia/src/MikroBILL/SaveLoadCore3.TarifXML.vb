' Turns one tariff's settings into a standalone XML fragment: a single TarifItem element whose
' attributes carry every tariff field, followed by LinkedListItem child elements.
' GetTarifXMLstring writes into an in-memory stream through an XmlTextWriter using the class's Enc
' encoding, then rewinds the stream and reads the text back with the same encoding. Group and
' linked-list data comes from SLC.GetTarifString, called once and used in two places. List-valued
' fields are flattened into delimited strings, and the separators differ per field. Any exception
' is logged and turns the result into an empty string.
Namespace ZentaLia
''' <summary>
''' Базовые функции сохранения и загрузки конфигурации.
''' </summary>
Partial Friend Class SaveLoadCore3
    Inherits Core

    ''' <summary>
    ''' Функция возвращает строку тарифа для внешних коллекторов данных. В том числе 1С
    ''' </summary>
    Friend Function GetTarifXMLstring(Tarif As Settings.TarifInfo) As String
        ' Every failure lands in the Catch below, so callers only ever see a finished fragment or
        ' an empty string. This includes a Nothing member such as TimeBilling2 or a failing
        ' GetTarifString.
        Try
            Dim str As New IO.MemoryStream
            Dim xmlWriter As New Xml.XmlTextWriter(str, Enc)

            ' WriteStartDocument is never called, so no XML declaration is emitted. The fragment
            ' can therefore be spliced into a larger document.
            xmlWriter.WriteStartElement("TarifItem")
            ' The result is reused twice: for the group attributes after the GUID lists, and for
            ' the child elements at the end.
            Dim ListInfo As GroupReturnInfo = SLC.GetTarifString(Tarif)

            ' The writer escapes quotes, ampersands and angle brackets in attribute values, so
            ' free-text fields like Note need no manual escaping.
            xmlWriter.WriteAttributeString("TarifName", Tarif.Name)
            xmlWriter.WriteAttributeString("Note", Tarif.Note)
            xmlWriter.WriteAttributeString("SKAT_DPI_Name", Tarif.SKAT_DPI_Name)
            xmlWriter.WriteAttributeString("UserSideTariffID", CStr(Tarif.UserSideTariffID))
            xmlWriter.WriteAttributeString("GUID", CStr(Tarif.GUID))
            xmlWriter.WriteAttributeString("TrafficCost", CStr(Tarif.TrafficCost))
            xmlWriter.WriteAttributeString("TrafficCostOut", CStr(Tarif.TrafficCostOut))

            ' Each time-billing entry is joined with a "/\" separator, and the trailing separator
            ' is then cut off. For example, entries "a" and "b" build "a/\b/\" (6 chars), and Mid
            ' keeps the first 4, giving "a/\b".
            Dim ListVarTraff As String = ""
            If Not IsNothing(Tarif.TimeBilling2.TimeBillingData) Then
                ListVarTraff = ""
                For Each TimeItem As String In Tarif.TimeBilling2.TimeBillingData
                    ListVarTraff &= TimeItem & "/\"
                Next
                ' An empty collection leaves "", whose length minus 2 would be negative. It is
                ' padded to two spaces so Mid(s, 1, 0) safely yields "". A single empty entry
                ' ("/\") takes the same path.
                If ListVarTraff.Length < 3 Then ListVarTraff = "  "
                ' This attribute is written only when TimeBillingData exists. Readers must treat
                ' its absence as "no variable traffic cost".
                xmlWriter.WriteAttributeString("VariableTrafficCost_", Mid(ListVarTraff, 1, ListVarTraff.Length - 2))

            End If
            ' Flag fields go through Int so the attribute holds a numeric string rather than the
            ' value's own text form. The same pattern repeats for every flag below.
            xmlWriter.WriteAttributeString("UseTimePay", CStr(Int(Tarif.UseTimePay)))
            ' Money values are rounded to two decimals with midpoints away from zero, so 2.125 is
            ' written as 2.13. CStr formats with the current culture, so the decimal separator
            ' follows the machine's settings.
            xmlWriter.WriteAttributeString("DayCost", CStr(Math.Round(Tarif.DayCost, 2, MidpointRounding.AwayFromZero)))
            xmlWriter.WriteAttributeString("DayOrMonthCost", CStr(Tarif.DayOrMonthCost))
            xmlWriter.WriteAttributeString("DayOrMonth2", CStr(Tarif.DayOrMonth2))
            xmlWriter.WriteAttributeString("PeriodLen", CStr(Tarif.PeriodLen))

            xmlWriter.WriteAttributeString("AfterBlockMonthPaymentNeeded", CStr(Int(Tarif.AfterBlockMonthPaymentNeeded)))
            xmlWriter.WriteAttributeString("NoPayAtTheEnd", CStr(Tarif.NoPayAtTheEnd))
            xmlWriter.WriteAttributeString("Credit", CStr(Math.Round(Tarif.Credit, 2, MidpointRounding.AwayFromZero)))
            xmlWriter.WriteAttributeString("CreditSpeedProz", CStr(Tarif.CreditSpeedProz))
            xmlWriter.WriteAttributeString("CreditSpeedType", CStr(Tarif.CreditSpeedType))
            xmlWriter.WriteAttributeString("PayIfActive", CStr(Int(Tarif.PayIfActive)))
            xmlWriter.WriteAttributeString("DefaultBallance", CStr(Math.Round(Tarif.DefaultBallance, 2, MidpointRounding.AwayFromZero)))
            xmlWriter.WriteAttributeString("PayIfStoped", CStr(Int(Tarif.PayIfStoped)))
            xmlWriter.WriteAttributeString("NoPayOnLowerTariff", CStr(Int(Tarif.NoPayOnLowerTariff)))
            xmlWriter.WriteAttributeString("PayIfstopedDays", CStr(Tarif.PayIfstopedDays))
            xmlWriter.WriteAttributeString("PayIfStopedType", CStr(Tarif.PayIfStopedType))
            xmlWriter.WriteAttributeString("AlwaysFullPay", CStr(Int(Tarif.AlwaysFullPay)))
            xmlWriter.WriteAttributeString("FeeAfterNpays", CStr(Tarif.FeeAfterNpays))

            xmlWriter.WriteAttributeString("OutInterface", Tarif.OutInterface2)

            xmlWriter.WriteAttributeString("AutoAddClients", CStr(Int(Tarif.AutoAddClients)))
            xmlWriter.WriteAttributeString("UseCallerID", CStr(Int(Tarif.UseCallerID)))
            xmlWriter.WriteAttributeString("CallerIDMode", CStr(Tarif.CallerIDMode))

            xmlWriter.WriteAttributeString("PayTime", CStr(Tarif.PayTime))
            xmlWriter.WriteAttributeString("CorrectBallanceOnPrePayment", CStr(Int(Tarif.CorrectBallanceOnPrePayment)))
            xmlWriter.WriteAttributeString("MakeStaticMACOnly", CStr(Int(Tarif.MakeStaticMACOnly)))
            xmlWriter.WriteAttributeString("ContractPreffix", CStr(Tarif.ContractPreffix))

            xmlWriter.WriteAttributeString("DefInterface", CStr(Tarif.DefInterface))
            ' str1 is reused later for the RADIUS attributes after a Clear. It holds nothing
            ' between those two uses.
            Dim str1 As New Text.StringBuilder
            ' Each range becomes "start||stop||guid", and ranges are joined by "**". TrimEnd then
            ' drops the final "**". Two ranges give "s1||e1||g1**s2||e2||g2", and no ranges give
            ' "".
            For Each Rng As IPRange In Tarif.AutoAddRanges
                str1.Append(CStr(Rng.StartIP) & "||" & CStr(Rng.StopIP) & "||" & CStr(Rng.GUID) & "**")
            Next
            xmlWriter.WriteAttributeString("AutoAddRanges", str1.ToString.TrimEnd("*"c))

            xmlWriter.WriteAttributeString("RefreshIP", CStr(Int(Tarif.RefreshIP)))
            xmlWriter.WriteAttributeString("TurboEnabled", CStr(Int(Tarif.TurboEnabled)))

            xmlWriter.WriteAttributeString("LinkedTurbo", CStr(Tarif.LinkedTurbo))

            xmlWriter.WriteAttributeString("DelayedFeeEnabled", CStr(Int(Tarif.DelayedFeeEnabled)))
            xmlWriter.WriteAttributeString("LinkedDelayedPay", CStr(Tarif.LinkedDelayedPay))

            xmlWriter.WriteAttributeString("UseFriendlyAccess", CStr(Int(Tarif.UseFriendlyAccess)))
            xmlWriter.WriteAttributeString("LinkedFriendlyAccess", CStr(Tarif.LinkedFriendlyAccess))

            xmlWriter.WriteAttributeString("ReservingEnabled", CStr(Int(Tarif.ReservingEnabled)))
            xmlWriter.WriteAttributeString("LinkedReservation", CStr(Tarif.LinkedReservation))

            xmlWriter.WriteAttributeString("TarifFeeTime", CStr(Tarif.TarifFeeTime))
            xmlWriter.WriteAttributeString("FeeTime", CStr(Tarif.FeeTime))
            xmlWriter.WriteAttributeString("MinTrafficSize", CStr(Tarif.MinTrafficSize))
            xmlWriter.WriteAttributeString("Information", CStr(Tarif.Information))
            xmlWriter.WriteAttributeString("UserManagerProfile", CStr(Tarif.UserManagerProfile))
            xmlWriter.WriteAttributeString("PlanedStartAtFirst", CStr(Int(Tarif.PlanedStartAtFirst)))
            xmlWriter.WriteAttributeString("PlanedStartAtFirstSize", CStr(Tarif.PlanedStartAtFirstSize))

            ' Each of the eight service GUID lists is built as "value|" per entry. The trailing
            ' pipe is removed when written, so entries 5 and 7 become "5|7" and an empty list
            ' becomes "".
            Dim TarifFirstGoGUIDs As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.EnterTariffServicesListGUIDs
                TarifFirstGoGUIDs.Append(CStr(GUIDValue) & "|")
            Next
            Dim TarifFirstGoGUIDs2 As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.EnterTariffServicesListGUIDs2
                TarifFirstGoGUIDs2.Append(CStr(GUIDValue) & "|")
            Next

            Dim TarifLastGoGUIDs As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.LeaveTariffServicesListGUIDs
                TarifLastGoGUIDs.Append(CStr(GUIDValue) & "|")
            Next
            Dim TarifLastGoGUIDs2 As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.LeaveTariffServicesListGUIDs2
                TarifLastGoGUIDs2.Append(CStr(GUIDValue) & "|")
            Next

            Dim TarifStartConnectGUIDs As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.ClientStartServicesListGUIDs
                TarifStartConnectGUIDs.Append(CStr(GUIDValue) & "|")
            Next
            Dim TarifStartConnectGUIDs2 As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.ClientStartServicesListGUIDs2
                TarifStartConnectGUIDs2.Append(CStr(GUIDValue) & "|")
            Next

            Dim TarifEndConnectGUIDs As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.ClientStopServicesListGUIDs
                TarifEndConnectGUIDs.Append(CStr(GUIDValue) & "|")
            Next
            Dim TarifEndConnectGUIDs2 As New Text.StringBuilder
            For Each GUIDValue As Long In Tarif.ClientStopServicesListGUIDs2
                TarifEndConnectGUIDs2.Append(CStr(GUIDValue) & "|")
            Next
            ' Each builder is paired with the attribute of the matching name. Swapping a pair
            ' would silently move services between the enter, leave, start and stop events.
            xmlWriter.WriteAttributeString("EnterTariffServicesListGUIDs", TarifFirstGoGUIDs.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("EnterTariffServicesListGUIDs2", TarifFirstGoGUIDs2.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("LeaveTariffServicesListGUIDs", TarifLastGoGUIDs.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("LeaveTariffServicesListGUIDs2", TarifLastGoGUIDs2.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("ClientStartServicesListGUIDs", TarifStartConnectGUIDs.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("ClientStartServicesListGUIDs2", TarifStartConnectGUIDs2.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("ClientStopServicesListGUIDs", TarifEndConnectGUIDs.ToString.TrimEnd("|"c))
            xmlWriter.WriteAttributeString("ClientStopServicesListGUIDs2", TarifEndConnectGUIDs2.ToString.TrimEnd("|"c))

            ' If GetTarifString returned Nothing, the General and both limit attributes are
            ' omitted entirely rather than written empty.
            If Not IsNothing(ListInfo) Then
                xmlWriter.WriteAttributeString("General", ListInfo.General)
                xmlWriter.WriteAttributeString("MonthTrafLimits", ListInfo.MonthTrafLimits)
                xmlWriter.WriteAttributeString("DayTrafLimits", ListInfo.DayTrafLimits)
                If Not IsNothing(ListInfo.TimeBillingData) Then
                    ' TimeBillingData of three characters or fewer is treated as empty and not
                    ' written. A value like "abcd" is written; "abc" is skipped.
                    If ListInfo.TimeBillingData.Length > 3 Then
                        xmlWriter.WriteAttributeString("TimeBillingData", ListInfo.TimeBillingData)
                    End If
                End If
            End If
            xmlWriter.WriteAttributeString("GroupOnBallance", CStr(Int(Tarif.GroupOnBallance)))
            xmlWriter.WriteAttributeString("UseBlockTariff", CStr(Int(Tarif.UseBlockTariff)))
            xmlWriter.WriteAttributeString("DefaultBallanceOption", CStr(Int(Tarif.DefaultBallanceOption)))
            xmlWriter.WriteAttributeString("ChangeTarifCost", CStr(Tarif.ChangeTarifCost))
            xmlWriter.WriteAttributeString("ChangeTarifTerms2", CStr(Tarif.ChangeTarifTerms2))
            xmlWriter.WriteAttributeString("AfterChangeTarifUseRecalculate", CStr(Int(Tarif.AfterChangeTarifUseRecalculate)))
            xmlWriter.WriteAttributeString("AfterEndTarifUseRecalculate", CStr(Int(Tarif.AfterEndTarifUseRecalculate)))

            ' Unlike the lists above, this one keeps its trailing separator. Tariffs 3 and 9 give
            ' "3/|\9/|\", so a reader splitting on "/|\" gets an empty last piece.
            Dim TarifsToChangeS As New Text.StringBuilder
            For Each TarifGUID As Long In Tarif.TarifsToChange
                TarifsToChangeS.Append(CStr(TarifGUID) & "/|\")
            Next
            xmlWriter.WriteAttributeString("TarifsToChange", CStr(TarifsToChangeS.ToString))
            xmlWriter.WriteAttributeString("TarifDescr", CStr(Tarif.TarifDescr))
            xmlWriter.WriteAttributeString("LinkedPoolGUID", CStr(Tarif.LinkedPoolGUID))
            xmlWriter.WriteAttributeString("LinkedPoolGUID2", CStr(Tarif.LinkedPoolGUID2))
            xmlWriter.WriteAttributeString("PortPay", CStr(Math.Round(Tarif.PortPay, 2, MidpointRounding.AwayFromZero)))
            xmlWriter.WriteAttributeString("PortFeeMaxDays", CStr(Tarif.PortFeeMaxDays))
            xmlWriter.WriteAttributeString("PartPay", CStr(Int(Tarif.PartPay)))
            xmlWriter.WriteAttributeString("PartPayType", CStr(Tarif.PartPayType))
            xmlWriter.WriteAttributeString("PartPayAfterBlock", CStr(Int(Tarif.PartPayAfterBlock)))
            xmlWriter.WriteAttributeString("PartPayAfterDays", CStr(Tarif.PartPayAfterDays))
            xmlWriter.WriteAttributeString("ResetTrafficAfterSetTarif", CStr(Int(Tarif.ResetTrafficAfterSetTarif)))
            xmlWriter.WriteAttributeString("GetoutAfterPeriod", CStr(Int(Tarif.GetoutAfterPeriod)))
            xmlWriter.WriteAttributeString("FreeTraffic", CStr(Tarif.FreeTraffic))
            xmlWriter.WriteAttributeString("FreeTime", CStr(Tarif.FreeTime))
            xmlWriter.WriteAttributeString("AccessWhenBlockedSpeedPercent", CStr(Tarif.AccessWhenBlockedSpeedPercent))
            xmlWriter.WriteAttributeString("AccessWhenBlockedType", CStr(Tarif.AccessWhenBlockedType))
            xmlWriter.WriteAttributeString("BlockWithoutAgent", CStr(Int(Tarif.BlockWithoutAgent)))
            xmlWriter.WriteAttributeString("PPPprofile", CStr(Tarif.PPPprofile))
            xmlWriter.WriteAttributeString("PPPprofile2", CStr(Tarif.PPPprofile2))
            xmlWriter.WriteAttributeString("NoWriteGetway", CStr(Int(Tarif.NoWriteGetway)))
            xmlWriter.WriteAttributeString("InputTrafWithOutput", CStr(Int(Tarif.InputTrafWithOutput)))

            xmlWriter.WriteAttributeString("TarifFeeDate", CStr(Tarif.TarifFeeDate))
            xmlWriter.WriteAttributeString("BlockIfNoMoneyToPay", CStr(Int(Tarif.BlockIfNoMoneyToPay)))
            xmlWriter.WriteAttributeString("SimpleQueueParent", CStr(Tarif.SimpleQueueParent))
            xmlWriter.WriteAttributeString("UseTelnet", CStr(Int(Tarif.UseTelnet)))
            xmlWriter.WriteAttributeString("TelnetConnection", CStr(Tarif.TelnetConnection))
            xmlWriter.WriteAttributeString("TelnetOnCommands", CStr(Tarif.TelnetOnCommands))
            xmlWriter.WriteAttributeString("TelnetOffCommands", CStr(Tarif.TelnetOffCommands))

            xmlWriter.WriteAttributeString("UseScript", CStr(Int(Tarif.UseScript)))
            xmlWriter.WriteAttributeString("LinkedOnScriptGUID", CStr(Tarif.LinkedOnScriptGUID))
            xmlWriter.WriteAttributeString("LinkedOffScriptGUID", CStr(Tarif.LinkedOffScriptGUID))

            ' Clearing reuses the builder from the IP ranges. Without it, the range text would
            ' prefix the RADIUS list.
            str1.Clear()
            ' Each attribute becomes "guid||name||value**". The trailing "**" is not trimmed here,
            ' unlike AutoAddRanges.
            For Each Rds As Settings.RADIUS_Attribute_Info In Tarif.RADIUS_Attributes
                str1.Append(CStr(Rds.GUID & "||" & Rds.Name & "||" & Rds.Value & "**"))
            Next
            xmlWriter.WriteAttributeString("RADIUS_Attributes", str1.ToString)
            ' Child elements must come after every TarifItem attribute, because an XmlWriter
            ' cannot add attributes to an element once child content has started. Any new
            ' attribute has to be written above this block.
            If Not IsNothing(ListInfo) Then
                If Not IsNothing(ListInfo.LinkedLanLists) Then
                    For Each Itm As LinkedListInfo In ListInfo.LinkedLanLists
                        ' Only the first "||"-separated field of General is inspected. A linked
                        ' list whose first field is empty produces no child element at all.
                        Dim STRGEn As String() = Split(Itm.General, "||")
                        If STRGEn(0).Length > 0 Then
                            xmlWriter.WriteStartElement("LinkedListItem")
                            xmlWriter.WriteAttributeString("General", Itm.General)
                            xmlWriter.WriteAttributeString("MonthTrafLimits", Itm.MonthTrafLimits)
                            xmlWriter.WriteAttributeString("DayTrafLimits", Itm.DayTrafLimits)
                            ' The same rule applies as for the tariff itself: time-billing text
                            ' longer than three characters is written, and shorter text is left
                            ' out.
                            If Not IsNothing(Itm.TimeBillingData) Then
                                If Itm.TimeBillingData.Length > 3 Then
                                    xmlWriter.WriteAttributeString("TimeBillingData", Itm.TimeBillingData)
                                End If
                            End If
                            xmlWriter.WriteEndElement()
                        End If
                    Next
                End If
            End If

            ' This closes TarifItem, the only open element. The LinkedListItem elements were each
            ' closed inside the loop.
            xmlWriter.WriteEndElement()
            ' Flush pushes the writer's buffered output into the memory stream. Without it, the
            ' read below could return a truncated or empty fragment.
            xmlWriter.Flush()
            Dim sr2 As New IO.StreamReader(str, Enc)
            ' The stream position is at the end after writing, so it must be rewound to zero
            ' before ReadToEnd or nothing is read.
            str.Position = 0
            Dim StrToRet As String = ""
            ' The four leading spaces indent the fragment for embedding inside a larger document;
            ' the XML itself carries no indentation.
            StrToRet = "    " & sr2.ReadToEnd()
            sr2.Close()
            str.Close()
            str.Dispose()
            str = Nothing
            Return StrToRet

        Catch ex As Exception
            ' The error is logged through ErrorToLog with all three flags false. Execution then
            ' falls through to the empty-string return.
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached only after an exception, since the success path returns inside the Try. Callers
        ' should treat "" as "tariff could not be serialized".
        Return ""
    End Function
End Class
End Namespace
