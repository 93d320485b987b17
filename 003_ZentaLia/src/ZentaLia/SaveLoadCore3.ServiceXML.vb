' Turns one service, deny-list entry, SMS card or plugin object into a single indented XML element
' string, one function per kind. Each function writes the object's fields as attributes of one
' element through an XmlTextWriter over a MemoryStream in the class's enc encoding, then rewinds
' the stream and reads the text back. List fields are flattened into delimited strings inside
' single attributes. Every function catches its own exceptions, passes them to ErrorToLog and
' returns an empty string instead of partial XML.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace ZentaLia
    Partial Friend Class SaveLoadCore3

        ''' <summary>
        ''' Builds a ServiceItem element from a CustomServiceInfo. Flags are passed through Int to
        ''' store them as numbers. The list fields RootService2, LinkedGUIDs, LinkedToTiks and
        ''' ServicesToDisable are packed into delimited strings, and the Friendly* values are folded
        ''' into a single OtherData attribute.
        ''' </summary>
        Friend Function GetServiceXMLstring(ByVal cSVC As Settings.CustomServiceInfo) As String
            Try
                Dim ms As New MemoryStream
                Dim wx As New XmlTextWriter(ms, enc)
                wx.WriteStartElement("ServiceItem")
                wx.WriteAttributeString("ServiceName", cSVC.Name)
                wx.WriteAttributeString("Comment", cSVC.Comment)
                wx.WriteAttributeString("ServiceGUID", cSVC.GUID)
                wx.WriteAttributeString("ServiceType", Int(cSVC.ServiceType))
                wx.WriteAttributeString("StartCost", cSVC.StartCost)
                wx.WriteAttributeString("StopCost", cSVC.StopCost)
                ' PaySize is rounded to two decimals with halves going away from zero, so 3.125 is
                ' written as 3.13 rather than 3.12.
                wx.WriteAttributeString("PaySize", Math.Round(cSVC.PaySize, 2, MidpointRounding.AwayFromZero))
                ' PaySize2 is written only for SMS services, so elements for other service types
                ' have no PaySize2 attribute at all.
                If cSVC.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SMSservice Then wx.WriteAttributeString("PaySize2", Math.Round(cSVC.PaySize2, 2, MidpointRounding.AwayFromZero))
                wx.WriteAttributeString("OnetimePaymentType", cSVC.OnetimePaymentType)
                wx.WriteAttributeString("PayAfterDay2", cSVC.PayAfterDay2)
                wx.WriteAttributeString("DayOrMonth2", cSVC.DayOrMonth2)
                wx.WriteAttributeString("PeriodLen", cSVC.PeriodLen)
                wx.WriteAttributeString("ServiceFeeDate", cSVC.ServiceFeeDate)
                wx.WriteAttributeString("ShutdownTime", DateToBinary(cSVC.ShutdownTime))
                wx.WriteAttributeString("GetoutAfterPeriod", cSVC.GetoutAfterPeriod)
                wx.WriteAttributeString("DisableIfNoMoney", Int(cSVC.DisableIfNoMoney))
                wx.WriteAttributeString("DisableAfterPeriod", Int(cSVC.DisableAfterPeriod))
                wx.WriteAttributeString("PaysLimit", cSVC.PaysLimit)
                wx.WriteAttributeString("DisableOnStopClient", Int(cSVC.DisableOnStopClient))
                wx.WriteAttributeString("BlockWithClient", Int(cSVC.BlockWithClient))
                wx.WriteAttributeString("IsVisible", Int(cSVC.IsVisible))
                wx.WriteAttributeString("CanOnlyDisable", Int(cSVC.CanOnlyDisable))
                wx.WriteAttributeString("PayTime", cSVC.PayTime)
                wx.WriteAttributeString("PartFee", Int(cSVC.PartFee))
                wx.WriteAttributeString("FeeAfterNpays", cSVC.FeeAfterNpays)
                wx.WriteAttributeString("AutoRecalculate", Int(cSVC.AutoRecalculate))
                wx.WriteAttributeString("AfterDisablePrintToLog", Int(cSVC.AfterDisablePrintToLog))
                wx.WriteAttributeString("OneStartPerClinet", Int(cSVC.OneStartPerClinet))
                wx.WriteAttributeString("AddressList", Int(cSVC.AddressList))

                ' One StringBuilder is reused for every packed list below, so it is cleared after
                ' each attribute is written.
                Dim sb As New StringBuilder
                ' The loop runs from the last index down to the first, so the items are stored in
                ' reverse order: a list of a, b, c becomes "c,b,a". The trailing comma is removed
                ' with TrimEnd.
                For i = cSVC.RootService2.Count - 1 To 0 Step -1
                    sb.Append(cSVC.RootService2(i) & ",")
                Next
                wx.WriteAttributeString("RootService", cSVC.RootService)
                wx.WriteAttributeString("RootService2", sb.ToString.TrimEnd(New Char() {","c}))
                sb.Length = 0

                wx.WriteAttributeString("Tag", GenerateBASE64(cSVC.Tag))
                wx.WriteAttributeString("PayIfClientStoped", Int(cSVC.PayIfClientStoped))
                wx.WriteAttributeString("UseTelnet", Int(cSVC.UseTelnet))
                wx.WriteAttributeString("TelnetConnection", cSVC.TelnetConnection)
                wx.WriteAttributeString("OnCommands", cSVC.OnCommands)
                wx.WriteAttributeString("OffCommands", cSVC.OffCommands)
                wx.WriteAttributeString("UseScript", Int(cSVC.UseScript))
                wx.WriteAttributeString("LinkedOnScriptGUID", CStr(cSVC.LinkedOnScriptGUID))
                wx.WriteAttributeString("LinkedOffScriptGUID", CStr(cSVC.LinkedOffScriptGUID))
                wx.WriteAttributeString("UsePools", Int(cSVC.UsePools))
                wx.WriteAttributeString("LinkedPoolGUID", cSVC.LinkedPoolGUID)
                wx.WriteAttributeString("LinkedPoolGUID2", cSVC.LinkedPoolGUID2)
                ' Only ids above 9999 are kept. Each kept id is followed by "||", and TrimEnd
                ' drops the final pipes, so 5, 12345, 67890 is written as "12345||67890". An empty
                ' list, or one with only small values, gives an empty attribute.
                For Each l As Long In cSVC.LinkedGUIDs
                    If l > 9999 Then sb.Append(CStr(l) & "||")
                Next
                wx.WriteAttributeString("LinkedGUIDs", sb.ToString.TrimEnd(New Char() {"|"c}))
                sb.Length = 0

                For Each l As Long In cSVC.LinkedToTiks
                    If l > 9999 Then sb.Append(CStr(l) & "||")
                Next
                wx.WriteAttributeString("LinkedToTiks", sb.ToString.TrimEnd(New Char() {"|"c}))
                sb.Length = 0

                For Each l As Long In cSVC.ServicesToDisable
                    If l > 9999 Then sb.Append(CStr(l) & "||")
                Next
                wx.WriteAttributeString("ServicesToDisable", sb.ToString.TrimEnd(New Char() {"|"c}))
                sb.Length = 0
                ' The builder is dropped after the last packed list. OtherData below is joined
                ' directly with "||" and so does not need it.
                sb = Nothing

                ' OtherData holds six values in a fixed order: speed, speed type, list, informer
                ' flag, period and max start count. Anything that parses this attribute depends on
                ' that order.
                wx.WriteAttributeString("OtherData", CStr(cSVC.FriendlySpeed) & "||" & CStr(cSVC.FriendlySpeedType) & "||" & CStr(cSVC.FriendlyList) & "||" & Int(cSVC.FriendlyInformer) & "||" & cSVC.FriendlyPeriod & "||" & cSVC.FriendlyMaxStartCount)

                wx.WriteEndElement()
                ' Flush pushes the writer's buffered output into the MemoryStream. Without it the
                ' stream could still be missing the end of the element when it is read back.
                wx.Flush()
                Dim sr As New StreamReader(ms, enc)
                Dim ss As String = ""
                ' The stream has to be rewound before reading, because after writing the position
                ' sits at the end and ReadToEnd would return nothing.
                ms.Position = 0
                ' The four leading spaces indent the element to sit inside a parent element.
                ss = "    " & sr.ReadToEnd
                sr.Close()
                ms.Close()
                ms.Dispose()
                ms = Nothing
                Return ss
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Builds a DenyItem element. The LinkedToTik ids are packed before the element is started,
        ''' and unlike the service lists they are not filtered by size.
        ''' </summary>
        Friend Function GetDenyXMLstring(ByVal dl As Settings.DenyListInfo) As String
            Try
                Dim ms As New MemoryStream
                Dim wx As New XmlTextWriter(ms, enc)
                Dim sb As New StringBuilder
                ' Every id gets "||" appended, and TrimEnd later strips the trailing pipes, so 7
                ' and 8 become "7||8".
                For Each l As Long In dl.LinkedToTik
                    sb.Append(CStr(l) & "||")
                Next
                wx.WriteStartElement("DenyItem")
                wx.WriteAttributeString("Name", dl.Name)
                wx.WriteAttributeString("Enabled", Int(dl.Enabled))
                wx.WriteAttributeString("AtAddr", dl.AtAddr)
                wx.WriteAttributeString("AtType", dl.AtType)
                wx.WriteAttributeString("ToAddr", dl.ToAddr)
                wx.WriteAttributeString("ToType", dl.ToType)
                wx.WriteAttributeString("AtPorts", dl.AtPorts)
                wx.WriteAttributeString("ToPorts", dl.ToPorts)
                ' The AllowAction flag is written under the attribute name Allow, and OtherAction
                ' under Action. The attribute names here do not match the property names.
                wx.WriteAttributeString("Allow", Int(dl.AllowAction))
                wx.WriteAttributeString("GUID", dl.GUID)
                wx.WriteAttributeString("Protocol", dl.Proto)
                wx.WriteAttributeString("Action", dl.OtherAction)
                wx.WriteAttributeString("LinkedToTik", sb.ToString.TrimEnd(New Char() {"|"c}))
                wx.WriteEndElement()
                wx.Flush()
                Dim sr As New StreamReader(ms, enc)
                Dim ss As String = ""
                ms.Position = 0
                ss = "    " & sr.ReadToEnd
                sr.Close()
                ms.Close()
                ms.Dispose()
                ms = Nothing
                Return ss
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Builds an SMSCardItem element from an SMSCardsInfo. CardType and Content are written
        ''' through CInt as whole numbers.
        ''' </summary>
        Friend Function GetSMScardXMLstring(ByVal CARD As SMSCardsInfo) As String
            Try
                Dim ms As New MemoryStream
                Dim wx As New XmlTextWriter(ms, enc)
                wx.WriteStartElement("SMSCardItem")
                wx.WriteAttributeString("CardName", CARD.Name)
                wx.WriteAttributeString("GUID", CARD.GUID)
                wx.WriteAttributeString("SenderName", CARD.SenderName)
                wx.WriteAttributeString("Ballance", CARD.Ballance)
                wx.WriteAttributeString("PaySize", CARD.PaySize)
                wx.WriteAttributeString("ID", CARD.ID)
                wx.WriteAttributeString("CardType", CInt(CARD.CardType))
                ' Password, PinCode and Password2 are passed through Crp.Encrypt with False before
                ' being stored. The HTTP basic-auth password further down is written as it stands.
                wx.WriteAttributeString("Password", Crp.Encrypt(CARD.Password, False))
                wx.WriteAttributeString("TikID", CARD.TikID)
                wx.WriteAttributeString("USB_PORT", CARD.USB_PORT)
                wx.WriteAttributeString("PinCode", Crp.Encrypt(CARD.PinCode, False))
                wx.WriteAttributeString("Password2", Crp.Encrypt(CARD.Password2, False))
                wx.WriteAttributeString("Active", Int(CARD.Active))
                wx.WriteAttributeString("IsDefault", Int(CARD.IsDefault))
                wx.WriteAttributeString("LastCheckAlive", DateToBinary(CARD.LastCheckAlive))
                wx.WriteAttributeString("Channel", CARD.Channel)
                wx.WriteAttributeString("POST_Query", CARD.POST_Query)
                wx.WriteAttributeString("UseBasicAuth", Int(CARD.UseBasicAuth))
                wx.WriteAttributeString("HTTP_Basic_Login", CARD.HTTP_Basic_Login)
                wx.WriteAttributeString("HTTP_Basic_Password", CARD.HTTP_Basic_Password)
                wx.WriteAttributeString("HTTP_UserAgent", CARD.UserAgent)
                wx.WriteAttributeString("HTTP_Content", CInt(CARD.Content))
                ' Headers are stored as name "||" value, with each pair followed by "/\". Here
                ' there is no TrimEnd, so two headers give "A||1/\B||2/\" including the last
                ' separator.
                Dim sb As New StringBuilder
                For Each h As SMSCardsInfo.HTTP_Header_Info In CARD.HTTP_Headers
                    sb.Append(h.Name & "||" & h.Value & "/\")
                Next
                ' With no headers, the attribute is still written, as an empty string.
                wx.WriteAttributeString("HTTP_Headers", sb.ToString)
                wx.WriteEndElement()
                wx.Flush()
                Dim sr As New StreamReader(ms, enc)
                Dim ss As String = ""
                ms.Position = 0
                ss = "    " & sr.ReadToEnd
                sr.Close()
                ms.Close()
                ms.Dispose()
                ms = Nothing
                Return ss
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Builds a PluginItem element with the plugin's name, id, type, enabled state, icon,
        ''' comment and PHP command.
        ''' </summary>
        Friend Function GetPluginXMLstring(ByVal Plg As Core_Base.Plugin) As String
            Try
                Dim ms As New MemoryStream
                Dim wx As New XmlTextWriter(ms, enc)
                wx.WriteStartElement("PluginItem")
                wx.WriteAttributeString("Name", Plg.Name)
                wx.WriteAttributeString("ID", Plg.ID)
                wx.WriteAttributeString("PluginType", CInt(Plg.PluginType))
                wx.WriteAttributeString("Enabled", Plg.Enabled)
                ' The icon has its own Try. If converting the image to bytes fails, the error is
                ' logged and the element is still produced, just without an Icon attribute.
                Try
                    ' ImageConverter turns PluginIcon into a byte array, and GenerateBASE64_2byte
                    ' makes that array text for the attribute.
                    wx.WriteAttributeString("Icon", GenerateBASE64_2byte(CType(New ImageConverter().ConvertTo(Plg.PluginIcon, GetType(Byte())), Byte())))
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                wx.WriteAttributeString("Comment", Plg.Comment)
                wx.WriteAttributeString("PHP_Command", Plg.PHP_Command)
                wx.WriteEndElement()
                wx.Flush()
                Dim sr As New StreamReader(ms, enc)
                Dim ss As String = ""
                ms.Position = 0
                ss = "    " & sr.ReadToEnd
                sr.Close()
                ms.Close()
                ms.Dispose()
                ms = Nothing
                Return ss
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Return ""
        End Function

    End Class
End Namespace
