' Turns settings records (SMS queue items, DHCP pools, selling points, triggers, cashiers, turbo
' and delayed-fee options, traffic inspection groups) into single-element XML text, and wraps a
' variable value in a small XML document and reads it back. Every serializer follows the same
' path: an XmlTextWriter over a MemoryStream using the shared Enc encoding writes one element with
' attributes, the writer is flushed, the stream is rewound and its bytes are read back as a
' string. ReadVariableXML reverses GetVariableDataXMLstring by taking the root element's namespace
' URI. Each method catches any exception, hands it to ErrorToLog and returns an empty string, so
' callers receive "" both on failure and when there is nothing to write.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace ZentaLia
Partial Class SaveLoadCore3
    ''' <summary>
    ''' Shared encryptor; in this file it is used only by GetCashierXMLstring, which runs the
    ''' cashier password and personal contact fields through it.
    ''' </summary>
    Friend Crp As New Crypto

    Friend DvD2 As String = Chr(4) 'Символ-разделитель 2
    ''' <summary>
    ''' Declared with Dim, so it is private to the class, whereas DvD2 is Friend and reachable from
    ''' the rest of the assembly.
    ''' </summary>
    Dim DvD As String = Chr(3) 'Символ-разделитель 1
    ''' <summary>
    ''' Stores VarData as the namespace URI of an empty VariableData root element, not as element
    ''' text or an attribute. The declaration from WriteStartDocument makes the result begin with
    ''' "&lt;?xml", which is the test ReadVariableXML uses to choose its XML branch.
    ''' </summary>
    Friend Function GetVariableDataXMLstring(VarData As String) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartDocument()
            xmlW.Formatting = Formatting.None
            xmlW.Indentation = 0
            xmlW.WriteStartElement("VariableData", VarData)
            xmlW.WriteEndElement()
            xmlW.WriteEndDocument()
            ' The writer buffers its output, so without this flush the stream could still be empty
            ' when it is read below.
            xmlW.Flush()
            ' The reader is built before the rewind, but it has not read anything yet, so it still
            ' starts reading from position 0. A byte order mark written by Enc is consumed by the
            ' reader rather than returned as text.
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Accepts two stored formats. XML text is parsed and the root's namespace URI is returned. Any
    ''' other input is treated as Base64 of text in code page 1251. Invalid Base64 or malformed XML
    ''' throws, is logged, and yields "".
    ''' </summary>
    Friend Function ReadVariableXML(VariableData As String) As String
        Try
            ' The test is case-sensitive and allows no leading whitespace, so XML preceded by
            ' spaces falls through to the Base64 branch and fails there.
            If VariableData.StartsWith("<?xml") Then
                Dim xml As New XmlDocument()
                xml.LoadXml(VariableData)
                ' The value was stored by GetVariableDataXMLstring as the root's namespace, so the
                ' namespace URI is exactly the original string, with XML escaping already undone
                ' by the parser.
                Dim Zar As String = xml.DocumentElement.NamespaceURI
                xml = Nothing
                Return Zar
            Else
                Dim MS1 As New MemoryStream(Convert.FromBase64String(VariableData))
                MS1.Position = 0
                Dim SR As New StreamReader(MS1, System.Text.Encoding.GetEncoding(1251))
                Return SR.ReadToEnd()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes one SMS queue entry as a bare element, with no XML declaration, preceded by four
    ''' spaces. Non-string fields are converted to text implicitly when passed to
    ''' WriteAttributeString.
    ''' </summary>
    Friend Function Get_SMS_STACK_XMLstring(SMS_STACK_ITEM As Settings.SMS_SEND_INFO) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("SMS_STACK_Item")
            xmlW.WriteAttributeString("GUID", SMS_STACK_ITEM.GUID)
            ' When the message has no attached user, the client GUID is written as 0 and the login
            ' below as an empty string, so the entry still serializes.
            xmlW.WriteAttributeString("ClientGUID", If(Not IsNothing(SMS_STACK_ITEM.Usr), SMS_STACK_ITEM.Usr.Autorize.ShortGUID, 0L))
            xmlW.WriteAttributeString("ClientLogin", If(Not IsNothing(SMS_STACK_ITEM.Usr), SMS_STACK_ITEM.Usr.Autorize.Login, ""))
            xmlW.WriteAttributeString("Text", SMS_STACK_ITEM.Text)
            xmlW.WriteAttributeString("Tel", SMS_STACK_ITEM.Tel)
            xmlW.WriteAttributeString("FreeSMS", SMS_STACK_ITEM.FreeSMS)
            ' The send time goes through DateToBinary rather than a formatted date, so a reader
            ' must convert it back with the matching routine.
            xmlW.WriteAttributeString("SendTime", DateToBinary(SMS_STACK_ITEM.SendTime))
            xmlW.WriteAttributeString("Forced", SMS_STACK_ITEM.Forced)
            xmlW.WriteAttributeString("IsError", SMS_STACK_ITEM.IsError)
            xmlW.WriteAttributeString("ErrorCount", SMS_STACK_ITEM.ErrorCount)
            xmlW.WriteAttributeString("SendWithCard", SMS_STACK_ITEM.SendWithCard)
            xmlW.WriteAttributeString("OnlyToMessangers", Int(SMS_STACK_ITEM.OnlyToMessangers))
            xmlW.WriteAttributeString("ReplyToEmail", Int(SMS_STACK_ITEM.ReplyToEmail))
            xmlW.WriteAttributeString("ReplyToAgent", Int(SMS_STACK_ITEM.ReplyToAgent))
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Packs all ranges of a pool into three parallel lists, IP1, IP2 and GUID2. The n-th item of
    ''' each list belongs to the same range.
    ''' </summary>
    Friend Function GetDHCPpoolXMLstring(d As DHCPpool) As String
        Try
            Dim MS As New IO.MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("DHCPpoolItem")
            xmlW.WriteAttributeString("GUID", d.GUID)
            xmlW.WriteAttributeString("PoolName", d.Name)
            xmlW.WriteAttributeString("IsWhitePool", Int(d.IsWhitePool))
            Dim IP1 As New StringBuilder
            Dim IP2 As New StringBuilder
            Dim GUIDsTMP As New StringBuilder
            For i = 0 To d.Ranges.Count - 1
                ' And evaluates both sides, so a Nothing address in either field throws here, and
                ' the whole pool is logged and returned as "".
                If d.Ranges(i).StartIP.Length > 6 And d.Ranges(i).StopIP.Length > 6 Then
                    IP1.Append(d.Ranges(i).StartIP + ";")
                    IP2.Append(d.Ranges(i).StopIP + ";")
                    GUIDsTMP.Append(d.Ranges(i).GUID & ";")
                End If
            Next
            ' Every item is appended with a trailing ";", and the final one is trimmed off here. A
            ' pool with no valid ranges writes empty attributes.
            xmlW.WriteAttributeString("IP1", IP1.ToString.TrimEnd(";"c))
            xmlW.WriteAttributeString("IP2", IP2.ToString.TrimEnd(";"c))
            xmlW.WriteAttributeString("GUID2", GUIDsTMP.ToString.TrimEnd(";"c))
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The selling point fields are written as given, with no encryption or escaping beyond what
    ''' the XML writer applies to attribute values.
    ''' </summary>
    Friend Function GetSellingPointXMLstring(SellingPoint As Settings.SellingPointInfo) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("SellingPoint")
            xmlW.WriteAttributeString("GUID", SellingPoint.GUID)
            xmlW.WriteAttributeString("Name", SellingPoint.Name)
            xmlW.WriteAttributeString("Address", SellingPoint.Address)
            xmlW.WriteAttributeString("Contacts", SellingPoint.Contacts)
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Serializes a trigger. Its linked objects are flattened into one attribute joined by "|".
    ''' </summary>
    Friend Function GetTriggerXMLstring(Trigger As Settings.TriggerInfo) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("TriggerItem")
            xmlW.WriteAttributeString("GUID", Trigger.GUID)
            xmlW.WriteAttributeString("Name", Trigger.Name)
            xmlW.WriteAttributeString("Enabled", Int(Trigger.Enabled))
            xmlW.WriteAttributeString("TrafLimit", Trigger.TrafLimit)
            xmlW.WriteAttributeString("TrafType", Trigger.TrafType)
            xmlW.WriteAttributeString("TrafCalculationType", Trigger.TrafCalculationType)
            xmlW.WriteAttributeString("ScriptGUID", Trigger.ScriptGUID)
            xmlW.WriteAttributeString("TelnetGUID", Trigger.TelnetGUID)
            xmlW.WriteAttributeString("TelnetCommands", Trigger.TelnetCommands)
            xmlW.WriteAttributeString("TriggerType", Trigger.TriggerType)
            xmlW.WriteAttributeString("UseScript", Int(Trigger.UseScript))
            xmlW.WriteAttributeString("TicksWithoutPing", Trigger.TicksWithoutPing)
            xmlW.WriteAttributeString("RunsCount", Trigger.RunsCount)
            Dim ObjsTMP = New StringBuilder
            ' Each object is followed by "|" and the trailing separators are trimmed below.
            ' TrimEnd removes all trailing bars, so an empty last item (for example "a" and ""
            ' giving "a||") disappears on save.
            For Each TMPL In Trigger.LinkedObjects
                ObjsTMP.Append(TMPL & "|")
            Next
            xmlW.WriteAttributeString("LinkedObjects", ObjsTMP.ToString.TrimEnd("|"c))
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Serializes a cashier account. The password, full name, phone and e-mail pass through
    ''' Crp.Encrypt before being written, while the login, permissions and other settings stay in
    ''' plain text.
    ''' </summary>
    Friend Function GetCashierXMLstring(CashierInfoITM As Settings.CashierInfo) As String
        Try


            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            ' Both lists are built before the element is started; the order has no effect on the
            ' output, because the writer only sees the final joined strings.
            Dim HideObjsTMP = New StringBuilder
            For Each TMPL In CashierInfoITM.HideObjects
                HideObjsTMP.Append(TMPL & "|")
            Next

            Dim ToolPanelsTMP = New StringBuilder
            For Each TMPL In CashierInfoITM.ToolPanel
                ToolPanelsTMP.Append(TMPL & "|")
            Next

            xmlW.WriteStartElement("CashierItem")
            xmlW.WriteAttributeString("GUID", CashierInfoITM.GUID)
            xmlW.WriteAttributeString("MasterGUID", CashierInfoITM.MasterGUID)
            xmlW.WriteAttributeString("NetMasterGUID", CashierInfoITM.NetMasterGUID)
            xmlW.WriteAttributeString("Created", DateToBinary(CashierInfoITM.Created))
            xmlW.WriteAttributeString("Enabled", Int(CashierInfoITM.Enabled))
            xmlW.WriteAttributeString("CashierLogin", CashierInfoITM.CashierLogin)
            xmlW.WriteAttributeString("CashierPass", Crp.Encrypt(CashierInfoITM.CashierPassword, False))
            xmlW.WriteAttributeString("Comment", CashierInfoITM.Comment)

            xmlW.WriteAttributeString("HideObjects", HideObjsTMP.ToString.TrimEnd("|"c))
            xmlW.WriteAttributeString("ToolPanel", ToolPanelsTMP.ToString.TrimEnd("|"c))
            xmlW.WriteAttributeString("AvailableFrom", CashierInfoITM.AvailableFrom)
            xmlW.WriteAttributeString("CashierFIO", Crp.Encrypt(CashierInfoITM.CashierFIO, False))
            xmlW.WriteAttributeString("CashierTel", Crp.Encrypt(CashierInfoITM.CashierTel, False))
            xmlW.WriteAttributeString("CashierEmail", Crp.Encrypt(CashierInfoITM.CashierEmail, False))
            ' The attribute name differs from the property name. Readers must look for this
            ' spelling to recover CashierPermissions.
            xmlW.WriteAttributeString("CashierPrevilegies", CashierInfoITM.CashierPermissions)
            ' Groups use the two-character separator "||" with no trimming, unlike HideObjects and
            ' ToolPanel, which use a single "|". An empty group list writes "".
            xmlW.WriteAttributeString("CashierGroups", Join(CashierInfoITM.CashierGroups.ToArray, "||"))
            xmlW.WriteAttributeString("UseMikroREMOTE", Int(CashierInfoITM.UseMikroREMOTE))
            xmlW.WriteAttributeString("UseAPI_Engine", Int(CashierInfoITM.UseAPI_Engine))
            xmlW.WriteAttributeString("UsePHP_API", Int(CashierInfoITM.UsePHP_API))
            xmlW.WriteAttributeString("InitialColumnsParams", CashierInfoITM.InitialColumnsParams)
            xmlW.WriteAttributeString("PersonalParams", CashierInfoITM.PersonalParams)
            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Serializes a turbo option. The Name property is stored under the attribute TurboName, and
    ''' boolean flags go through Int while the remaining values are written as they are.
    ''' </summary>
    Friend Function GetTurboXMLstring(Turbo As Settings.TurboInfo) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("TurboItem")
            xmlW.WriteAttributeString("GUID", Turbo.GUID)
            xmlW.WriteAttributeString("Enabled", Int(Turbo.Enabled))
            xmlW.WriteAttributeString("PayTime", Turbo.PayTime)
            xmlW.WriteAttributeString("TurboName", Turbo.Name)
            xmlW.WriteAttributeString("TurboCost", Turbo.TurboCost)
            xmlW.WriteAttributeString("TurboType", Turbo.TurboType)
            xmlW.WriteAttributeString("TurboLen", Turbo.TurboLen)
            xmlW.WriteAttributeString("TurboPause", Turbo.TurboPause)
            xmlW.WriteAttributeString("TurboProzRx", Turbo.TurboProzRx)
            xmlW.WriteAttributeString("TurboProzTx", Turbo.TurboProzTx)

            ' Telnet and script settings are both written whatever the UseTelnet and UseScript
            ' flags say, so a disabled mode still keeps its connection, commands and script GUIDs.
            xmlW.WriteAttributeString("UseTelnet", Int(Turbo.UseTelnet))
            xmlW.WriteAttributeString("TelnetConnection", Turbo.TelnetConnection)
            xmlW.WriteAttributeString("OnCommands", Turbo.OnCommands)
            xmlW.WriteAttributeString("OffCommands", Turbo.OffCommands)

            xmlW.WriteAttributeString("UseScript", Int(Turbo.UseScript))
            xmlW.WriteAttributeString("LinkedOnScriptGUID", Turbo.LinkedOnScriptGUID)
            xmlW.WriteAttributeString("LinkedOffScriptGUID", Turbo.LinkedOffScriptGUID)

            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Serializes a delayed-fee option. The Name property is stored as DelayedFeeName, and flags
    ''' such as CashFromDays and AutoFinish are passed through Int before writing.
    ''' </summary>
    Friend Function GetDelayedPayXMLstring(DelayedPay As Settings.DelayedFeeInfo) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)
            xmlW.WriteStartElement("DelayedPayItem")

            xmlW.WriteAttributeString("GUID", DelayedPay.GUID)
            xmlW.WriteAttributeString("Enabled", Int(DelayedPay.Enabled))

            xmlW.WriteAttributeString("DelayedFeeName", DelayedPay.Name)
            xmlW.WriteAttributeString("DelayedFeeAddDays", DelayedPay.DelayedFeeAddDays)
            xmlW.WriteAttributeString("DelayedFeeAddMoney", DelayedPay.DelayedFeeAddMoney)
            xmlW.WriteAttributeString("DelayedFeeCost", DelayedPay.DelayedFeeCost)
            xmlW.WriteAttributeString("DelayedFeeLen", DelayedPay.DelayedFeeLen)
            xmlW.WriteAttributeString("IfPayLarger", Int(DelayedPay.IfPayLarger))
            ' This value is written without Int, unlike the neighbouring flags, so its text is
            ' whatever implicit string conversion produces for its type.
            xmlW.WriteAttributeString("DelayedFeeOnlyOneInMonth", DelayedPay.DelayedFeeOnlyOneInMonth)

            xmlW.WriteAttributeString("CashFromDays", Int(DelayedPay.CashFromDays))
            xmlW.WriteAttributeString("CashFromDaysMin", DelayedPay.CashFromDaysMin)
            xmlW.WriteAttributeString("AsTarifCost", Int(DelayedPay.AsTarifCost))
            xmlW.WriteAttributeString("MaxAutoSumm", DelayedPay.MaxAutoSumm)
            xmlW.WriteAttributeString("AutoFinish", Int(DelayedPay.AutoFinish))

            xmlW.WriteAttributeString("FastReturn_NoFee", Int(DelayedPay.FastReturn_NoFee))
            xmlW.WriteAttributeString("FastReturn_NoFee_Size", DelayedPay.FastReturn_NoFee_Size)

            xmlW.WriteAttributeString("AutoEndIfClientStoped", Int(DelayedPay.AutoEndIfClientStoped))
            xmlW.WriteAttributeString("UseCreditLimit", Int(DelayedPay.UseCreditLimit))

            xmlW.WriteAttributeString("UseTelnet", Int(DelayedPay.UseTelnet))
            xmlW.WriteAttributeString("TelnetConnection", DelayedPay.TelnetConnection)
            xmlW.WriteAttributeString("OnCommands", DelayedPay.OnCommands)
            xmlW.WriteAttributeString("OffCommands", DelayedPay.OffCommands)

            xmlW.WriteAttributeString("UseScript", Int(DelayedPay.UseScript))
            xmlW.WriteAttributeString("LinkedOnScriptGUID", DelayedPay.LinkedOnScriptGUID)
            xmlW.WriteAttributeString("LinkedOffScriptGUID", DelayedPay.LinkedOffScriptGUID)

            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function


    ''' <summary>
    ''' Writes a traffic inspection group, which is only a name, as a one-attribute element. It uses
    ''' the same four-space prefix and the same empty-string-on-error behaviour as the other
    ''' serializers.
    ''' </summary>
    Friend Function GetTrafInspGroupXMLstring(TIG As String) As String
        Try
            Dim MS As MemoryStream = New MemoryStream
            Dim xmlW As XmlTextWriter = New XmlTextWriter(MS, Enc)


            xmlW.WriteStartElement("TIGroupItem")
            xmlW.WriteAttributeString("GroupName", TIG)

            xmlW.WriteEndElement()
            xmlW.Flush()
            Dim SR As StreamReader = New StreamReader(MS, Enc)
            MS.Position = 0
            Dim RST As String = ""
            RST = "    " + SR.ReadToEnd
            SR.Close()
            MS.Close()
            MS.Dispose()
            MS = Nothing
            Return RST
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

End Class
End Namespace
