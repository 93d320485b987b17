' Turns one group's settings into a single XML element string, for saving. Every setting becomes
' an attribute of one "GroupItem" element, written to an in-memory stream with the shared encoding
' and then read back as text. Lists are packed into delimited strings. Traffic and time-billing
' data come from Core_Base.SLC.GetGroupString and are added only when present. Any failure is
' logged and an empty string is returned.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' Builds the text in three steps: write the attributes, flush and rewind the stream, then read
    ''' it back with four leading spaces. The attribute names are the keys a reader of this output
    ''' must match, and several of them differ from the property they come from.
    ''' </summary>
    Friend Function GetGroupXMLstring(ByVal Grp As Settings.GroupInfo) As String
        Try
            Dim _MemStream As New MemoryStream()
            ' Core_Base.Enc is used both here and by the reader below. Both must use the same
            ' encoding, or the text read back will not match the bytes written.
            Dim _WriteXML As New XmlTextWriter(_MemStream, Core_Base.Enc)
            ' No WriteStartDocument call is made, so the output has no XML declaration. It is a
            ' bare element with attributes only and no child nodes.
            _WriteXML.WriteStartElement("GroupItem")

            _WriteXML.WriteAttributeString("GroupName", Grp.Name)
            _WriteXML.WriteAttributeString("GroupGUID", Grp.GUID)
            ' Values such as this one pass through Int before writing, so they are stored as
            ' whole-number text rather than as the property's own string form.
            _WriteXML.WriteAttributeString("UseGroupAccount", Int(Grp.UseGroupAccount))
            _WriteXML.WriteAttributeString("Balance", Grp.Balance)
            _WriteXML.WriteAttributeString("ParentSMSCard", Grp.ParentSMSCard)
            _WriteXML.WriteAttributeString("ParentTelegramCard", Grp.ParentTelegramCard)
            _WriteXML.WriteAttributeString("NoDHCPandARPForPPP", Int(Grp.NoDHCPandARPForPPP))
            _WriteXML.WriteAttributeString("ContractPreffix", Grp.ContractPreffix)
            _WriteXML.WriteAttributeString("DHCP_Server", Grp.DHCP_Server)
            _WriteXML.WriteAttributeString("DefInterface", Grp.DefInterface)
            _WriteXML.WriteAttributeString("LinkedPoolGUID", Grp.LinkedPoolGUID)
            _WriteXML.WriteAttributeString("LinkedPoolGUID2", Grp.LinkedPoolGUID2)
            _WriteXML.WriteAttributeString("AutoAdd", Int(Grp.AutoAdd))
            _WriteXML.WriteAttributeString("AddOnlyOnCreate", Int(Grp.AddOnlyOnCreate))
            _WriteXML.WriteAttributeString("SyncToUserManager", Int(Grp.SyncToUserManager))
            _WriteXML.WriteAttributeString("UserManagerCustomer", Grp.UserManagerCustomer)
            _WriteXML.WriteAttributeString("UserManagerProfile", Grp.UserManagerProfile)
            _WriteXML.WriteAttributeString("UserManagerChangeUserState", Grp.UserManagerChangeUserState)

            'Payments
            _WriteXML.WriteAttributeString("LinkedLiqpay", Grp.LinkedLiqpay)
            _WriteXML.WriteAttributeString("LinkedYandex", Grp.LinkedYandex)
            _WriteXML.WriteAttributeString("LinkedPayeer", Grp.LinkedPayeer)
            _WriteXML.WriteAttributeString("LinkedOnpay", Grp.LinkedOnpay)
            _WriteXML.WriteAttributeString("LinkedVivaWallet", Grp.LinkedVivaWallet)
            _WriteXML.WriteAttributeString("LinkedYaKassa", Grp.LinkedYaKassa)
            _WriteXML.WriteAttributeString("LinkedSberbank", Grp.LinkedSberbank)
            _WriteXML.WriteAttributeString("LinkedClickUZ", Grp.LinkedClickUZ)
            _WriteXML.WriteAttributeString("LinkediPayUA", Grp.LinkediPayUA)
            _WriteXML.WriteAttributeString("LinkedTinkoff", Grp.LinkedTinkoff)
            _WriteXML.WriteAttributeString("LinkedQiwiBOX", Grp.LinkedQiwiBOX)
            _WriteXML.WriteAttributeString("LinkedPayPlug", Grp.LinkedPayPlug)
            _WriteXML.WriteAttributeString("LinkedROBOKASSA", Grp.LinkedROBOKASSA)
            _WriteXML.WriteAttributeString("LinkedProdamus", Grp.LinkedProdamus)
            _WriteXML.WriteAttributeString("LinkedBusinessRU", Grp.LinkedBusinessRU)
            _WriteXML.WriteAttributeString("LinkedInitPRO", Grp.LinkedInitPRO)
            _WriteXML.WriteAttributeString("LinkedPayMe", Grp.LinkedPayMe)
            _WriteXML.WriteAttributeString("LinkedPayHUB", Grp.LinkedPayHUB)
            _WriteXML.WriteAttributeString("LinkedModulbank", Grp.LinkedModulbank)

            _WriteXML.WriteAttributeString("OnlySMS", Int(Grp.OnlySMS))
            _WriteXML.WriteAttributeString("UseInterfaceSpeedLimit", Int(Grp.UseInterfaceSpeedLimit))

            Dim _tempSB As New StringBuilder
            ' Each id is followed by "||", including the last one. For example, ids 5 and 7 give
            ' "5||7||".
            For Each f As Long In Grp.LinkedTiks
                _tempSB.Append(f & "||")
            Next
            _WriteXML.WriteAttributeString("LinkedTiks", _tempSB.ToString)

            _WriteXML.WriteAttributeString("NoWriteGetway", Int(Grp.NoWriteGetway))

            _WriteXML.WriteAttributeString("ChangePortStatus", Int(Grp.ChangePortStatus))

            Dim _AutoAddRangesSB As New StringBuilder
            For Each f As IPRange In Grp.AutoAddRanges
                _AutoAddRangesSB.Append(f.StartIP & "||" & f.StopIP & "||" & f.GUID & "**")
            Next
            _WriteXML.WriteAttributeString("AutoAddRanges", _AutoAddRangesSB.ToString.TrimEnd("*"c))
            ' The attribute is named OutInterface, but its value comes from the OutInterface2
            ' property.
            _WriteXML.WriteAttributeString("OutInterface", Grp.OutInterface2)

            _WriteXML.WriteAttributeString("BlockWithoutAgent", Int(Grp.BlockWithoutAgent))
            _WriteXML.WriteAttributeString("PPPprofile", Grp.PPPprofile)
            _WriteXML.WriteAttributeString("PPPprofile2", Grp.PPPprofile2)
            _WriteXML.WriteAttributeString("InputTrafWithOutput", Int(Grp.InputTrafWithOutput))
            _WriteXML.WriteAttributeString("GetUsersFirstMAC", Int(Grp.GetUsersFirstMAC))
            _WriteXML.WriteAttributeString("PersonalWebAuth", Int(Grp.PersonalWebAuth))

            _WriteXML.WriteAttributeString("SQkind", Grp.SQkind)

            _WriteXML.WriteAttributeString("WriteToACL", Int(Grp.WriteToACL))

            _WriteXML.WriteAttributeString("InfineteAdrList", Int(Grp.InfineteAdrList))
            _WriteXML.WriteAttributeString("Information", Grp.Information)

            _WriteXML.WriteAttributeString("UseClientID", Int(Grp.UseClientID))
            _WriteXML.WriteAttributeString("DefaultMaster", Grp.DefaultMaster)

            _WriteXML.WriteAttributeString("UseTelnet", Int(Grp.UseTelnet))
            _WriteXML.WriteAttributeString("TelnetConnection", Grp.TelnetConnection)
            _WriteXML.WriteAttributeString("TelnetOnCommands", Grp.TelnetOnCommands)
            _WriteXML.WriteAttributeString("TelnetOffCommands", Grp.TelnetOffCommands)

            _WriteXML.WriteAttributeString("UseScript", Int(Grp.UseScript))
            _WriteXML.WriteAttributeString("LinkedOnScriptGUID", Grp.LinkedOnScriptGUID)
            _WriteXML.WriteAttributeString("LinkedOffScriptGUID", Grp.LinkedOffScriptGUID)

            _WriteXML.WriteAttributeString("AbsoluteSpeed", Grp.AbsoluteSpeed)
            _WriteXML.WriteAttributeString("AbsoluteSpeedProz", Grp.AbsoluteSpeedProz)
            _WriteXML.WriteAttributeString("AbsoluteSpeedType", Grp.AbsoluteSpeedType)
            _WriteXML.WriteAttributeString("TotalSpeed", Int(Grp.TotalSpeed))
            _WriteXML.WriteAttributeString("TotalSpeedProz", Grp.TotalSpeedProz)
            _WriteXML.WriteAttributeString("TotalQueueType", Grp.TotalQueueType)
            _WriteXML.WriteAttributeString("UseLimits", Int(Grp.LimitsOnOFF))
            _WriteXML.WriteAttributeString("TopRx", Grp.TopRx)
            _WriteXML.WriteAttributeString("TopTx", Grp.TopTx)

            _WriteXML.WriteAttributeString("UseTimeLimits", Int(Grp.UseTimeBilling))

            ' The range builder is cleared and reused for RADIUS attributes. Each entry is
            ' GUID||Name||Value followed by "**". Unlike AutoAddRanges, the trailing "**" is not
            ' trimmed here.
            _AutoAddRangesSB.Clear()
            For Each _attr As Settings.RADIUS_Attribute_Info In Grp.RADIUS_Attributes
                _AutoAddRangesSB.Append(_attr.GUID & "||" & _attr.Name & "||" & _attr.Value & "**")
            Next
            _WriteXML.WriteAttributeString("RADIUS_Attributes", _AutoAddRangesSB.ToString)

            ' Per-group limit and billing strings come from this call. If it returns Nothing,
            ' MonthTrafLimits, DayTrafLimits and TimeBillingData are all left out of the element.
            Dim _SLGStr As Core_Base.GroupReturnInfo = Core_Base.SLC.GetGroupString(Grp)

            If Not IsNothing(_SLGStr) Then
                _WriteXML.WriteAttributeString("MonthTrafLimits", _SLGStr.MonthTrafLimits)
                _WriteXML.WriteAttributeString("DayTrafLimits", _SLGStr.DayTrafLimits)
                If Not IsNothing(_SLGStr.TimeBillingData) Then
                    ' TimeBillingData is written only when it is longer than three characters. A
                    ' value of "abc" is skipped, while "abcd" is written.
                    If _SLGStr.TimeBillingData.Length > 3 Then
                        _WriteXML.WriteAttributeString("TimeBillingData", _SLGStr.TimeBillingData)
                    End If
                End If
            End If

            _WriteXML.WriteEndElement()
            ' Flushing pushes the writer's buffered output into the memory stream. Without it, the
            ' stream could hold only part of the element, or none of it.
            _WriteXML.Flush()
            Dim _MemStreamReader As New StreamReader(_MemStream, Core_Base.Enc)
            ' Writing leaves the stream position at the end. Resetting it to 0 lets ReadToEnd
            ' return the whole element instead of an empty string.
            _MemStream.Position = 0
            Dim Result As String = ""
            ' The returned text begins with four spaces of indentation, followed by the element
            ' exactly as written.
            Result = "    " & _MemStreamReader.ReadToEnd
            _MemStreamReader.Close()
            _MemStream.Close()
            _MemStream.Dispose()
            _MemStream = Nothing
            Return Result
        Catch ex As Exception
            ' Exceptions are logged without being rethrown, so execution falls through to the
            ' empty return below.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
        ' Reached only after an exception, so callers receive "" whenever serialization fails.
        Return ""
    End Function

End Class
End Namespace
