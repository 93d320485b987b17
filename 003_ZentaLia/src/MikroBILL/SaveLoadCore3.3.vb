Imports System.Data.Common
Imports System.Text
Imports System.Threading
Imports System.Runtime
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Class SaveLoadCore3

    ''' <summary>
    ''' Writes one empty MasterItem element as a fragment with no XML declaration. Name, login,
    ''' password, phone and e-mail go through Crp, but GUID, Comment and the two CreateLinked flags
    ''' are stored as plain text, so a reader must decrypt exactly the same set.
    ''' </summary>
    Friend Function GetTicketMasterXMLstring(TicketMaster As Settings.MasterInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("MasterItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", TicketMaster.GUID)
            MyXmlTextWriter.WriteAttributeString("Name", Crp.Encrypt(TicketMaster.Name, False))
            MyXmlTextWriter.WriteAttributeString("SecondName", Crp.Encrypt(TicketMaster.SecondName, False))
            MyXmlTextWriter.WriteAttributeString("ThirdName", Crp.Encrypt(TicketMaster.ThirdName, False))
            MyXmlTextWriter.WriteAttributeString("Login", Crp.Encrypt(TicketMaster.Login, False))
            MyXmlTextWriter.WriteAttributeString("Password", Crp.Encrypt(TicketMaster.Password, False))
            ' Int on a Boolean gives -1 for True and 0 for False, so readers of this attribute
            ' must accept "-1" as true.
            MyXmlTextWriter.WriteAttributeString("Enabled", Int(TicketMaster.Enabled))
            MyXmlTextWriter.WriteAttributeString("Tel", Crp.Encrypt(TicketMaster.Tel, False))
            MyXmlTextWriter.WriteAttributeString("Comment", TicketMaster.Comment)
            MyXmlTextWriter.WriteAttributeString("Email", Crp.Encrypt(TicketMaster.Email, False))
            MyXmlTextWriter.WriteAttributeString("CreateLinkedUser", TicketMaster.CreateLinkedUser)
            MyXmlTextWriter.WriteAttributeString("CreateLinkedCashier", TicketMaster.CreateLinkedCashier)


            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            ' The writer buffers its output; without Flush the stream can be empty or cut short
            ' when read back.
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            ' The writer leaves the position at the end of the stream, so without this rewind
            ' ReadToEnd returns an empty string.
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            ' The four leading spaces are part of the result. GetFileXMLstring is the only method
            ' here that returns its element without them.
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Master, shortcut and field builders return Nothing on failure, and the rest return
            ' "", so callers have to handle both.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the shortcut's enums and flags are converted; the HTTP login and password are written
    ''' as plain attributes.
    ''' </summary>
    Friend Function GetShortcutXMLstring(Shortcut As Settings.ShortcutInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("ShortcutItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", Shortcut.GUID)
            MyXmlTextWriter.WriteAttributeString("Name", Shortcut.Name)
            ' CInt stores the enum's numeric value, so renumbering the enum changes how saved
            ' shortcuts read back.
            MyXmlTextWriter.WriteAttributeString("ShortcutType", CInt(Shortcut.ShortcutType))
            MyXmlTextWriter.WriteAttributeString("Command", Shortcut.Command)
            MyXmlTextWriter.WriteAttributeString("LinkedObject", Shortcut.LinkedObject)
            MyXmlTextWriter.WriteAttributeString("FileName", Shortcut.FileName)
            MyXmlTextWriter.WriteAttributeString("CRC", Shortcut.CRC)
            MyXmlTextWriter.WriteAttributeString("ShortcutKeys", Shortcut.ShortcutKeys)
            MyXmlTextWriter.WriteAttributeString("IconID", Shortcut.IconID)
            MyXmlTextWriter.WriteAttributeString("POST_Query", Shortcut.POST_Query)
            MyXmlTextWriter.WriteAttributeString("UseBasicAuth", Int(Shortcut.UseBasicAuth))
            MyXmlTextWriter.WriteAttributeString("HTTP_Basic_Login", Shortcut.HTTP_Basic_Login)
            MyXmlTextWriter.WriteAttributeString("HTTP_Basic_Password", Shortcut.HTTP_Basic_Password)
            MyXmlTextWriter.WriteAttributeString("HTTP_UserAgent", Shortcut.UserAgent)
            MyXmlTextWriter.WriteAttributeString("HTTP_Content", CInt(Shortcut.Content))
            ' Each header becomes Name||Value/\ and the trailing /\ is kept, e.g. two headers give
            ' "A||1/\B||2/\". A name or value containing either separator will not split back the
            ' same way.
            Dim HTTP_Headers As New StringBuilder
            For Each hr In Shortcut.HTTP_Headers
                HTTP_Headers.Append(hr.Name & "||" & hr.Value & "/\")
            Next
            MyXmlTextWriter.WriteAttributeString("HTTP_Headers", HTTP_Headers.ToString)

            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    Friend Function GetFieldXMLstring(Field As Settings.Fields) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("FieldItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", Field.GUID)
            MyXmlTextWriter.WriteAttributeString("FieldName", Field.FieldName)
            MyXmlTextWriter.WriteAttributeString("FieldType", CInt(Field.FieldType))
            ' The ParentArray attribute is left out entirely when the array is Nothing or empty,
            ' so a reader must treat a missing attribute as no parents.
            If Not IsNothing(Field.ParentArray) Then
                If Field.ParentArray.Length > 0 Then
                    ' TrimEnd also drops trailing empty entries, e.g. {"a","b",""} joins to
                    ' "a||b||" and is saved as "a||b".
                    MyXmlTextWriter.WriteAttributeString("ParentArray", String.Join("||", Field.ParentArray).TrimEnd("|"c))
                End If
            End If
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function

    Friend Function GetStatusXMLstring(Status As Settings.UsersStatusesInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("StatusItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", Status.GUID)
            MyXmlTextWriter.WriteAttributeString("StatusName", Status.StatusName)
            MyXmlTextWriter.WriteAttributeString("StatusColor", Status.StatusColor)
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Only Pass is encrypted; IP, port, login and comment are stored as given.
    ''' </summary>
    Friend Function GetTelnetConnectionXMLstring(MyTelnetConnections As Settings.TelnetConnectionInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("TelnetItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", MyTelnetConnections.GUID)
            MyXmlTextWriter.WriteAttributeString("Name", MyTelnetConnections.Name)
            MyXmlTextWriter.WriteAttributeString("IP", MyTelnetConnections.IP)
            MyXmlTextWriter.WriteAttributeString("Port", MyTelnetConnections.Port)
            MyXmlTextWriter.WriteAttributeString("Login", MyTelnetConnections.Login)
            MyXmlTextWriter.WriteAttributeString("Pass", Crp.Encrypt(MyTelnetConnections.Pass, False))
            MyXmlTextWriter.WriteAttributeString("Timeout", MyTelnetConnections.Timeout)
            MyXmlTextWriter.WriteAttributeString("Comment", MyTelnetConnections.Comment)
            MyXmlTextWriter.WriteAttributeString("Enabled", Int(MyTelnetConnections.Enabled))
            MyXmlTextWriter.WriteAttributeString("Connected", Int(MyTelnetConnections.Connected))
            MyXmlTextWriter.WriteAttributeString("IsSSH", Int(MyTelnetConnections.IsSSH))
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' With OnlyListName the IPs attribute is still written but empty, while traffic counters and
    ''' corrections are always included.
    ''' </summary>
    Friend Function GetLanListXMLstring(LanList As Settings.LanListInfo, Optional OnlyListName As Boolean = False) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            Dim LinkedToTik As New Text.StringBuilder
            ' Each link gets a trailing "||" that is trimmed below, e.g. {3,7} gives "3||7||" and
            ' is saved as "3||7". An empty list gives an empty attribute.
            For Each LnkT In LanList.LinkedToTik
                LinkedToTik.Append(CStr(LnkT) & "||")
            Next

            MyXmlTextWriter.WriteStartElement("LanItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("LanName", LanList.Name)
            MyXmlTextWriter.WriteAttributeString("GUID", LanList.GUID)
            MyXmlTextWriter.WriteAttributeString("IPs", If(OnlyListName, "", LanList.LanText))
            MyXmlTextWriter.WriteAttributeString("NoWriteFlow", Int(LanList.NoWriteFlow))
            MyXmlTextWriter.WriteAttributeString("Depth", LanList.Depth)
            MyXmlTextWriter.WriteAttributeString("UseTrafCost", Int(LanList.UseTrafCost))
            MyXmlTextWriter.WriteAttributeString("TrafCostCorrectionRx", LanList.TrafCostCorrectionRx)
            MyXmlTextWriter.WriteAttributeString("TrafCostCorrectionTx", LanList.TrafCostCorrectionTx)

            MyXmlTextWriter.WriteAttributeString("RxTrafCorrection", LanList.RxTrafCorrection)
            MyXmlTextWriter.WriteAttributeString("TxTrafCorrection", LanList.TxTrafCorrection)

            MyXmlTextWriter.WriteAttributeString("CurDayTraffic", LanList.CurDayTraffic) 'Traffic download logging
            MyXmlTextWriter.WriteAttributeString("CurMonthTraffic", LanList.CurMonthTraffic)
            MyXmlTextWriter.WriteAttributeString("Traffic", LanList.Traffic)

            MyXmlTextWriter.WriteAttributeString("CurDayTrafficOut", LanList.CurDayTrafficOut) 'Traffic upload logging
            MyXmlTextWriter.WriteAttributeString("CurMonthTrafficOut", LanList.CurMonthTrafficOut)
            MyXmlTextWriter.WriteAttributeString("TrafficOut", LanList.TrafficOut)

            MyXmlTextWriter.WriteAttributeString("LinkedToTik", LinkedToTik.ToString.TrimEnd("|"c))
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' FileData is written as one attribute with no indentation, unlike every other fragment here.
    ''' </summary>
    Friend Function GetFileXMLstring(FileData As String) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)
            MyXmlTextWriter.WriteStartElement("FileItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("FileData", FileData)
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    Friend Function GetSpeedTestXMLstring(SpeedTest As Settings.SpeedTestInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("SpeedTestItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("Name", SpeedTest.Name)
            MyXmlTextWriter.WriteAttributeString("GUID", SpeedTest.GUID)
            MyXmlTextWriter.WriteAttributeString("SpeedTestSize", CInt(SpeedTest.SpeedTestSize))
            MyXmlTextWriter.WriteAttributeString("URL", SpeedTest.URL)

            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    Friend Function GetPaymentXMLstring(Payment As Settings.PaymentInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("PaymentItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", Payment.GUID)
            MyXmlTextWriter.WriteAttributeString("Usr", Payment.Usr)
            ' The time goes through DateToBinary rather than as date text, so the reader must use
            ' the matching conversion.
            MyXmlTextWriter.WriteAttributeString("Time", DateToBinary(Payment.Time))
            MyXmlTextWriter.WriteAttributeString("PaySize", Payment.PaySize)
            MyXmlTextWriter.WriteAttributeString("From", CInt(Payment.From))
            MyXmlTextWriter.WriteAttributeString("Comment", Payment.Comment)


            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    Friend Function GetBinaryDataXMLstring(BinaryData As Settings.BinaryDataInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("BinaryDataItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("Name", BinaryData.Name)
            MyXmlTextWriter.WriteAttributeString("CashierGUID", BinaryData.CashierGUID)
            ' The bytes are turned into Base64 text through GenerateBASE64_2 so they can sit
            ' inside an attribute value.
            MyXmlTextWriter.WriteAttributeString("Data", GenerateBASE64_2(BinaryData.Data))
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult1 As String = ""
            strResult1 = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult1
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Without ConnectedTerminal the fragment is built as for local saving, and personal info is
    ''' always included.
    ''' </summary>
    Friend Function GetUserXMLstring(Usr As User, Optional ConnectedTerminal As Settings.ConnectedTerminalInfo = Nothing) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("UserItem")  ' <Empty>

            Dim MyUserReturnInfo As UsersReturnInfo

            Dim IsTikEngine As Boolean = False

            If Not IsNothing(ConnectedTerminal) Then
                ' True only when a terminal is given and it uses the API engine connection type.
                IsTikEngine = (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine)
            End If

            MyUserReturnInfo = SLC.GetUSRString(Usr, IsTikEngine, False)
            MyXmlTextWriter.WriteAttributeString("Autorize", MyUserReturnInfo.Autorize)
            ' The password is encrypted here on its own, separately from the Autorize string
            ' returned by GetUSRString.
            MyXmlTextWriter.WriteAttributeString("CryptoPass", Crp.Encrypt(Usr.Autorize.Pass, False))
            MyXmlTextWriter.WriteAttributeString("Billing", MyUserReturnInfo.Billing)
            MyXmlTextWriter.WriteAttributeString("MonthTrafLimits", MyUserReturnInfo.MonthTrafLimits)
            MyXmlTextWriter.WriteAttributeString("DayTrafLimits", MyUserReturnInfo.DayTrafLimits)
            Dim Kk As String = ""
            Dim InfoAdded As Boolean = False
            ' For a terminal that is not the API engine, personal info is included whatever the
            ' cashier's permissions are. For an API engine terminal it is included only when the
            ' parent cashier has ShowPersonalInfo.
            If Not IsNothing(ConnectedTerminal) Then
                If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    Kk = MyUserReturnInfo.PersonalInfo
                    InfoAdded = True
                End If
                Dim Cshr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(Cshr) Then
                    If Cshr.CheckPermission(CashierPermission.ShowPersonalInfo) Then
                        Kk = MyUserReturnInfo.PersonalInfo
                        InfoAdded = True
                    End If
                End If
            Else
                Kk = MyUserReturnInfo.PersonalInfo
                InfoAdded = True
            End If
            ' The attribute is always written, and it is empty when personal info was withheld.
            MyXmlTextWriter.WriteAttributeString("PersonalInfo", Kk)
            If Not IsNothing(MyUserReturnInfo.TimeBillingData) Then
                ' The TimeBillingData attribute is left out when the value is Nothing or has three
                ' characters or fewer, so a reader must allow it to be missing.
                If MyUserReturnInfo.TimeBillingData.Length > 3 Then
                    MyXmlTextWriter.WriteAttributeString("TimeBillingData", MyUserReturnInfo.TimeBillingData)
                End If
            End If
            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult As String = ""
            strResult = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    Friend Function GetScriptXMLstring(ScriptInfo As ScriptInfo) As String
        Try

            Dim MyMemoryStream As New IO.MemoryStream
            Dim MyXmlTextWriter As New Xml.XmlTextWriter(MyMemoryStream, Enc)

            MyXmlTextWriter.WriteStartElement("ScriptItem")  ' <Empty>
            MyXmlTextWriter.WriteAttributeString("GUID", ScriptInfo.GUID)
            MyXmlTextWriter.WriteAttributeString("Name", ScriptInfo.Name)
            ' Enabled and Period are taken from the Sheduler object rather than from ScriptInfo
            ' itself.
            MyXmlTextWriter.WriteAttributeString("Enabled", Int(ScriptInfo.Sheduler.Enabled))
            MyXmlTextWriter.WriteAttributeString("Text", ScriptInfo.Text)
            MyXmlTextWriter.WriteAttributeString("Period", ScriptInfo.Sheduler.Period)
            MyXmlTextWriter.WriteAttributeString("LastRun", DateToBinary(ScriptInfo.LastRun))
            MyXmlTextWriter.WriteAttributeString("RunsCount", ScriptInfo.RunsCount)
            MyXmlTextWriter.WriteAttributeString("IgnoreErrors", Int(ScriptInfo.IgnoreErrors))


            Dim DayList As New Text.StringBuilder
            ' This writes exactly 31 day slots, indexes 0 to 30. Days must hold at least that many
            ' entries, or the index error is logged and "" is returned.
            For iDay = 0 To 30
                DayList.Append(CStr(ScriptInfo.Sheduler.Days(iDay)) & "||")
            Next

            Dim HourList As New Text.StringBuilder
            ' This writes exactly 24 hour slots, indexes 0 to 23, with the same length requirement
            ' on Hours.
            For iHour = 0 To 23
                HourList.Append(CStr(ScriptInfo.Sheduler.Hours(iHour)) & "||")
            Next

            ' The trailing "||" is trimmed, e.g. "1||0||1||" is saved as "1||0||1". The reader
            ' splits on "||" and gets 31 values for Days and 24 for Hours.
            MyXmlTextWriter.WriteAttributeString("Days", DayList.ToString.TrimEnd("|"c))
            MyXmlTextWriter.WriteAttributeString("Hours", HourList.ToString.TrimEnd("|"c))


            MyXmlTextWriter.WriteEndElement() '</EMPTY>
            MyXmlTextWriter.Flush()
            Dim MyStreamReader As New IO.StreamReader(MyMemoryStream, Enc)
            MyMemoryStream.Position = 0
            Dim strResult As String = ""
            strResult = "    " & MyStreamReader.ReadToEnd()
            MyStreamReader.Close()
            MyMemoryStream.Close()
            MyMemoryStream.Dispose()
            MyMemoryStream = Nothing
            Return strResult
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


End Class
End Namespace
