' Turns one group's settings into a single indented XML element string with no XML declaration.
' Scalar settings are written as attributes of a "GroupItem" element. List settings are packed
' into delimited strings inside single attributes. Traffic and time-billing data come from
' SLC.GetGroupString and are appended only when it returns a result. The element is buffered in a
' memory stream, read back as text and returned; any exception is logged and yields an empty
' string.
Option Strict Off
Option Explicit On
Imports Renci.SshNet
Imports MikroBILL.Core_Base
Imports System.Text
Imports System.Xml
Imports System.IO
Namespace ZentaLia
Partial Class SaveLoadCore3




    ''' <summary>
    ''' Returns the element text prefixed with four spaces, or "" if any step throws. The writer
    ''' escapes special characters in attribute values, so free text such as Information is stored
    ''' as valid XML.
    ''' </summary>
    Friend Function GetGroupXMLstring(ByVal Grp As Settings.GroupInfo) As String
        Try
            Dim ms As New MemoryStream
            ' Reading the stream back later uses the same Enc, so the bytes decode the way they
            ' were written.
            Dim sw As New XmlTextWriter(ms, Enc)

            sw.WriteStartElement("GroupItem")

            sw.WriteAttributeString("GroupName", Grp.Name)
            sw.WriteAttributeString("GroupGUID", CStr(Grp.GUID))
            ' Wrapping a flag in Int makes the attribute hold a number instead of the words True
            ' or False. The same pattern is used for every other Boolean-like setting below.
            sw.WriteAttributeString("UseGroupAccount", CStr(Int(Grp.UseGroupAccount)))
            sw.WriteAttributeString("Balance", CStr(Grp.Balance))

            sw.WriteAttributeString("ParentSMSCard", CStr(Grp.ParentSMSCard))
            sw.WriteAttributeString("ParentTelegramCard", CStr(Grp.ParentTelegramCard))

            sw.WriteAttributeString("NoDHCPandARPForPPP", CStr(Int(Grp.NoDHCPandARPForPPP)))

            sw.WriteAttributeString("ContractPreffix", Grp.ContractPreffix)

            sw.WriteAttributeString("DHCP_Server", Grp.DHCP_Server)
            sw.WriteAttributeString("DefInterface", Grp.DefInterface)
            sw.WriteAttributeString("LinkedPoolGUID", CStr(Grp.LinkedPoolGUID))
            sw.WriteAttributeString("LinkedPoolGUID2", CStr(Grp.LinkedPoolGUID2))
            sw.WriteAttributeString("AutoAdd", CStr(Int(Grp.AutoAdd)))
            sw.WriteAttributeString("AddOnlyOnCreate", CStr(Int(Grp.AddOnlyOnCreate)))
            sw.WriteAttributeString("SyncToUserManager", CStr(Int(Grp.SyncToUserManager)))
            sw.WriteAttributeString("UserManagerCustomer", Grp.UserManagerCustomer)
            sw.WriteAttributeString("UserManagerProfile", Grp.UserManagerProfile)
            sw.WriteAttributeString("UserManagerChangeUserState", CStr(Grp.UserManagerChangeUserState))

            sw.WriteAttributeString("LinkedLiqpay", CStr(Grp.LinkedLiqpay))
            sw.WriteAttributeString("LinkedYandex", CStr(Grp.LinkedYandex))
            sw.WriteAttributeString("LinkedPayeer", CStr(Grp.LinkedPayeer))
            sw.WriteAttributeString("LinkedOnpay", CStr(Grp.LinkedOnpay))
            sw.WriteAttributeString("LinkedVivaWallet", CStr(Grp.LinkedVivaWallet))

            sw.WriteAttributeString("LinkedYaKassa", CStr(Grp.LinkedYaKassa))
            sw.WriteAttributeString("LinkedSberbank", CStr(Grp.LinkedSberbank))
            sw.WriteAttributeString("LinkedClickUZ", CStr(Grp.LinkedClickUZ))
            sw.WriteAttributeString("LinkediPayUA", CStr(Grp.LinkediPayUA))
            sw.WriteAttributeString("LinkedTinkoff", CStr(Grp.LinkedTinkoff))
            sw.WriteAttributeString("LinkedQiwiBOX", Grp.LinkedQiwiBOX)
            sw.WriteAttributeString("LinkedPayPlug", CStr(Grp.LinkedPayPlug))
            sw.WriteAttributeString("LinkedROBOKASSA", CStr(Grp.LinkedROBOKASSA))
            sw.WriteAttributeString("LinkedProdamus", CStr(Grp.LinkedProdamus))
            sw.WriteAttributeString("LinkedBusinessRU", CStr(Grp.LinkedBusinessRU))
            sw.WriteAttributeString("LinkedInitPRO", CStr(Grp.LinkedInitPRO))
            sw.WriteAttributeString("LinkedKITonline", CStr(Grp.LinkedKITonline))
            sw.WriteAttributeString("LinkedPayMe", CStr(Grp.LinkedPayMe))
            sw.WriteAttributeString("LinkedPayHUB", CStr(Grp.LinkedPayHUB))
            sw.WriteAttributeString("LinkedModulbank", CStr(Grp.LinkedModulbank))
            sw.WriteAttributeString("LinkedRNKB", CStr(Grp.LinkedRNKB))
            sw.WriteAttributeString("LinkedPSB", CStr(Grp.LinkedPSB))
            sw.WriteAttributeString("LinkedAlphabank", CStr(Grp.LinkedAlphabank))
            sw.WriteAttributeString("LinkedPayAnyWay", CStr(Grp.LinkedPayAnyWay))
            sw.WriteAttributeString("LinkedPayKeeper", CStr(Grp.LinkedPayKeeper))
            sw.WriteAttributeString("OnlySMS", CStr(Int(Grp.OnlySMS)))
            sw.WriteAttributeString("UseInterfaceSpeedLimit", CStr(Int(Grp.UseInterfaceSpeedLimit)))

            Dim sb As New System.Text.StringBuilder
            ' Each tik id is followed by "||", including the last one. For example, ids 5 and 7
            ' give "5||7||", and an empty list gives an empty attribute.
            For Each tmp As Long In Grp.LinkedTiks
                sb.Append(CStr(tmp) & "||")
            Next

            sw.WriteAttributeString("LinkedTiks", sb.ToString)
            sw.WriteAttributeString("NoWriteGetway", CStr(Int(Grp.NoWriteGetway)))
            sw.WriteAttributeString("ChangePortStatus", CStr(Int(Grp.ChangePortStatus)))
            Dim sar As New System.Text.StringBuilder
            ' Each range becomes "start||stop||guid" followed by "**". The trailing asterisks are
            ' trimmed afterwards, so two ranges give "a||b||g1**c||d||g2".
            For Each ar As IPRange In Grp.AutoAddRanges
                sar.Append(ar.StartIP & "||" & ar.StopIP & "||" & CStr(ar.GUID) & "**")
            Next
            sw.WriteAttributeString("AutoAddRanges", sar.ToString.TrimEnd("*"c))
            ' The attribute name OutInterface differs from the property OutInterface2. Whatever
            ' parses this string must look up the attribute name, not the property name.
            sw.WriteAttributeString("OutInterface", Grp.OutInterface2)
            sw.WriteAttributeString("BlockWithoutAgent", CStr(Int(Grp.BlockWithoutAgent)))
            sw.WriteAttributeString("PPPprofile", Grp.PPPprofile)
            sw.WriteAttributeString("PPPprofile2", Grp.PPPprofile2)
            sw.WriteAttributeString("InputTrafWithOutput", CStr(Int(Grp.InputTrafWithOutput)))
            sw.WriteAttributeString("GetUsersFirstMAC", CStr(Int(Grp.GetUsersFirstMAC)))
            sw.WriteAttributeString("PersonalWebAuth", CStr(Int(Grp.PersonalWebAuth)))
            sw.WriteAttributeString("SQkind", Grp.SQkind)
            sw.WriteAttributeString("WriteToACL", CStr(Int(Grp.WriteToACL)))
            sw.WriteAttributeString("InfineteAdrList", CStr(Int(Grp.InfineteAdrList)))
            sw.WriteAttributeString("Information", Grp.Information)
            sw.WriteAttributeString("UseClientID", CStr(Int(Grp.UseClientID)))
            sw.WriteAttributeString("DefaultMaster", CStr(Grp.DefaultMaster))
            sw.WriteAttributeString("SetInterfaceIP", CStr(Int(Grp.SetInterfaceIP)))
            sw.WriteAttributeString("UseTelnet", CStr(Int(Grp.UseTelnet)))
            sw.WriteAttributeString("TelnetConnection", CStr(Grp.TelnetConnection))
            sw.WriteAttributeString("TelnetOnCommands", Grp.TelnetOnCommands)
            sw.WriteAttributeString("TelnetOffCommands", Grp.TelnetOffCommands)
            sw.WriteAttributeString("UseScript", CStr(Int(Grp.UseScript)))
            sw.WriteAttributeString("LinkedOnScriptGUID", CStr(Grp.LinkedOnScriptGUID))
            sw.WriteAttributeString("LinkedOffScriptGUID", CStr(Grp.LinkedOffScriptGUID))
            sw.WriteAttributeString("AbsoluteSpeed", CStr(Grp.AbsoluteSpeed))
            sw.WriteAttributeString("AbsoluteSpeedProz", CStr(Grp.AbsoluteSpeedProz))
            sw.WriteAttributeString("AbsoluteSpeedType", CStr(Grp.AbsoluteSpeedType))
            sw.WriteAttributeString("TotalSpeed", CStr(Int(Grp.TotalSpeed)))
            sw.WriteAttributeString("TotalSpeedProz", CStr(Grp.TotalSpeedProz))
            sw.WriteAttributeString("TotalQueueType", Grp.TotalQueueType)
            ' Attribute names here also differ from their properties: UseLimits holds LimitsOnOFF,
            ' and UseTimeLimits below holds UseTimeBilling.
            sw.WriteAttributeString("UseLimits", CStr(Int(Grp.LimitsOnOFF)))
            sw.WriteAttributeString("TopRx", CStr(Grp.TopRx))
            sw.WriteAttributeString("TopTx", CStr(Grp.TopTx))
            sw.WriteAttributeString("UseTimeLimits", CStr(Int(Grp.UseTimeBilling)))
            ' The builder still holds the range text, so it must be cleared before reuse. Without
            ' this, the ranges would be prepended to the RADIUS string.
            sar.Clear()
            ' Each attribute becomes "guid||name||value**". Unlike AutoAddRanges, the trailing
            ' "**" is kept, so one attribute gives "g||n||v**".
            For Each at As Settings.RADIUS_Attribute_Info In Grp.RADIUS_Attributes
                sar.Append(CStr(at.GUID) & "||" & at.Name & "||" & at.Value & "**")
            Next
            sw.WriteAttributeString("RADIUS_Attributes", sar.ToString)

            ' When this returns Nothing, the element has no MonthTrafLimits, DayTrafLimits or
            ' TimeBillingData attributes at all.
            Dim ret_ As GroupReturnInfo = SLC.GetGroupString(Grp)
            If Not IsNothing(ret_) Then
                sw.WriteAttributeString("MonthTrafLimits", ret_.MonthTrafLimits)
                sw.WriteAttributeString("DayTrafLimits", ret_.DayTrafLimits)
                If Not IsNothing(ret_.TimeBillingData) Then
                    ' Time-billing data is written only when it is longer than three characters. A
                    ' value of exactly "abc" is dropped, and a missing attribute is then the only
                    ' sign of it.
                    If (ret_.TimeBillingData.Length > 3) Then
                        sw.WriteAttributeString("TimeBillingData", ret_.TimeBillingData)
                    End If
                End If


            End If

            sw.WriteEndElement()

            ' Flushing pushes the writer's buffered output into the memory stream. Without it, the
            ' reader could see partial or no content.
            sw.Flush()
            Dim sr As New StreamReader(ms, Enc)
            ' Writing leaves the stream position at the end. It must be rewound to the start, or
            ' ReadToEnd would return an empty string.
            ms.Position = 0
            Dim ret As String = ""
            ' The four leading spaces indent the element so the returned line can sit inside a
            ' larger XML document.
            ret = "    " & sr.ReadToEnd
            ' Closing the StreamReader also closes the memory stream beneath it. The following
            ' Close and Dispose calls on ms therefore act on an already closed stream.
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing
            Return ret
        Catch ex As Exception
            ' After logging, control falls through to the final Return. A failed serialization
            ' therefore reaches the caller as an empty string, never as an exception.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


End Class
End Namespace
