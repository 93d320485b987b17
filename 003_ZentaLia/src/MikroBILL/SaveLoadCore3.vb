' Turns settings objects into XML text, one element per call, and round-trips a single text value
' through an XML namespace. Each builder writes into a MemoryStream through an XmlTextWriter using
' Enc, flushes, rewinds, reads the bytes back as a string with the same encoding, and returns it.
' Any exception is passed to ErrorToLog and the caller gets an empty string.
' GetVariableDataXMLstring and ReadVariableXML are a pair: the first stores the text and the
' second recovers it. Crp is the one encryptor shared by every cashier record.
Namespace ZentaLia
Friend Partial Class SaveLoadCore3

    ''' <summary>
    ''' Shared by GetCashierXMLstring to encrypt the password, name, phone and email attributes
    ''' before they are written.
    ''' </summary>
    Friend Crp As New Crypto
    Private DvD As String = ChrW(3)
    Friend DvD2 As String = ChrW(4)

    ''' <summary>
    ''' Emits a full document with a declaration but an empty root element. VarData is passed as the
    ''' namespace URI of VariableData rather than as content, so the text comes back through
    ''' NamespaceURI in ReadVariableXML.
    ''' </summary>
    Friend Function GetVariableDataXMLstring(VarData As String) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)
            xmlOut.WriteStartDocument()
            ' Output goes on one line with no indentation, so the returned string carries no added
            ' whitespace.
            xmlOut.Formatting = Xml.Formatting.None
            xmlOut.Indentation = 0
            xmlOut.WriteStartElement("VariableData", VarData)
            xmlOut.WriteEndElement()
            xmlOut.WriteEndDocument()
            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ' The writer left the position at the end of the stream. Rewinding is needed before
            ' ReadToEnd, or it would read nothing.
            ms.Position = 0
            Dim Res As String = ""
            Res = sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Reads the format from the first characters. Text starting with "&lt;?xml" is parsed as a
    ''' document made by GetVariableDataXMLstring. Anything else is taken as Base64 bytes in code
    ''' page 1251. A Nothing input, malformed XML or invalid Base64 throws, is logged, and yields
    ''' "".
    ''' </summary>
    Friend Function ReadVariableXML(VariableData As String) As String
        Try
            ' The declaration written by WriteStartDocument in GetVariableDataXMLstring is what
            ' this prefix test detects.
            If VariableData.StartsWith("<?xml") Then
                Dim Document As New System.Xml.XmlDocument
                Document.LoadXml(VariableData)

                ' The stored value sits in the root's namespace URI, not in its text or
                ' attributes.
                Dim Res As String = Document.DocumentElement.NamespaceURI
                Document = Nothing
                Return Res
            Else
                Dim ms As New IO.MemoryStream(Convert.FromBase64String(VariableData))
                ms.Position = 0
                ' The decoded bytes are read as code page 1251, not as Enc, so this branch expects
                ' data encoded that way.
                Dim sr As New IO.StreamReader(ms, System.Text.Encoding.GetEncoding(1251))
                Return sr.ReadToEnd
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Builds one SMS_STACK_Item element. Unlike GetVariableDataXMLstring, no declaration is
    ''' written, and the result is prefixed with four spaces. The same shape is used by every
    ''' builder below.
    ''' </summary>
    Friend Function Get_SMS_STACK_XMLstring(SMS_STACK_ITEM As Settings.SMS_SEND_INFO) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)

            xmlOut.WriteStartElement("SMS_STACK_Item")
            xmlOut.WriteAttributeString("GUID", SMS_STACK_ITEM.GUID)
            ' With no Usr attached, ClientGUID is written as 0 and ClientLogin as empty, so an
            ' item without a client still serializes.
            xmlOut.WriteAttributeString("ClientGUID", If(IsNothing(SMS_STACK_ITEM.Usr) = False, SMS_STACK_ITEM.Usr.Autorize.ShortGUID, 0))
            xmlOut.WriteAttributeString("ClientLogin", If(IsNothing(SMS_STACK_ITEM.Usr) = False, SMS_STACK_ITEM.Usr.Autorize.Login, ""))
            xmlOut.WriteAttributeString("Text", SMS_STACK_ITEM.Text)
            xmlOut.WriteAttributeString("Tel", SMS_STACK_ITEM.Tel)
            xmlOut.WriteAttributeString("FreeSMS", SMS_STACK_ITEM.FreeSMS)
            xmlOut.WriteAttributeString("SendTime", DateToBinary(SMS_STACK_ITEM.SendTime))
            xmlOut.WriteAttributeString("Forced", SMS_STACK_ITEM.Forced)
            xmlOut.WriteAttributeString("IsError", SMS_STACK_ITEM.IsError)
            xmlOut.WriteAttributeString("ErrorCount", SMS_STACK_ITEM.ErrorCount)
            xmlOut.WriteAttributeString("SendWithCard", SMS_STACK_ITEM.SendWithCard)
            ' Int gives the numeric form for these flags, e.g. True becomes -1 and False becomes
            ' 0. Fields written without Int go through VB's default string conversion instead.
            xmlOut.WriteAttributeString("OnlyToMessangers", Int(SMS_STACK_ITEM.OnlyToMessangers))
            xmlOut.WriteAttributeString("ReplyToEmail", Int(SMS_STACK_ITEM.ReplyToEmail))
            xmlOut.WriteAttributeString("ReplyToAgent", Int(SMS_STACK_ITEM.ReplyToAgent))
            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            ' Four leading spaces come before the element text in the returned string.
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes a pool as three parallel semicolon lists: start addresses, stop addresses and range
    ''' GUIDs. Position n in each list belongs to the same range.
    ''' </summary>
    Friend Function GetDHCPpoolXMLstring(d As DHCPpool) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)

            xmlOut.WriteStartElement("DHCPpoolItem")
            xmlOut.WriteAttributeString("GUID", d.GUID)
            xmlOut.WriteAttributeString("PoolName", d.Name)
            xmlOut.WriteAttributeString("IsWhitePool", Int(d.IsWhitePool))

            Dim SB1 As New Text.StringBuilder
            Dim SB2 As New Text.StringBuilder
            Dim SB3 As New Text.StringBuilder
            For ir As Integer = 0 To d.Ranges.Count - 1
                If d.Ranges(ir).StartIP.Length > 6 And d.Ranges(ir).StopIP.Length > 6 Then
                    SB1.Append(d.Ranges(ir).StartIP + ";")
                    SB2.Append(d.Ranges(ir).StopIP + ";")
                    SB3.Append(d.Ranges(ir).GUID & ";")
                End If
            Next
            ' TrimEnd removes the separator after the last entry. With no qualifying ranges, all
            ' three attributes are empty.
            xmlOut.WriteAttributeString("IP1", SB1.ToString.TrimEnd(";"))
            xmlOut.WriteAttributeString("IP2", SB2.ToString.TrimEnd(";"))
            xmlOut.WriteAttributeString("GUID2", SB3.ToString.TrimEnd(";"))

            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes only the four descriptive fields of a selling point.
    ''' </summary>
    Friend Function GetSellingPointXMLstring(SellingPoint As Settings.SellingPointInfo) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)

            xmlOut.WriteStartElement("SellingPoint")
            xmlOut.WriteAttributeString("GUID", SellingPoint.GUID)
            xmlOut.WriteAttributeString("Name", SellingPoint.Name)
            xmlOut.WriteAttributeString("Address", SellingPoint.Address)
            xmlOut.WriteAttributeString("Contacts", SellingPoint.Contacts)
            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes trigger settings as flat attributes, plus the linked object ids joined by "|".
    ''' </summary>
    Friend Function GetTriggerXMLstring(Trigger As Settings.TriggerInfo) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)


            xmlOut.WriteStartElement("TriggerItem")
            xmlOut.WriteAttributeString("GUID", Trigger.GUID)
            xmlOut.WriteAttributeString("Name", Trigger.Name)
            xmlOut.WriteAttributeString("Enabled", Int(Trigger.Enabled))
            xmlOut.WriteAttributeString("TrafLimit", Trigger.TrafLimit)
            xmlOut.WriteAttributeString("TrafType", Trigger.TrafType)
            xmlOut.WriteAttributeString("TrafCalculationType", Trigger.TrafCalculationType)
            xmlOut.WriteAttributeString("ScriptGUID", Trigger.ScriptGUID)
            xmlOut.WriteAttributeString("TelnetGUID", Trigger.TelnetGUID)
            xmlOut.WriteAttributeString("TelnetCommands", Trigger.TelnetCommands)
            xmlOut.WriteAttributeString("TriggerType", Trigger.TriggerType)
            xmlOut.WriteAttributeString("UseScript", Int(Trigger.UseScript))
            xmlOut.WriteAttributeString("TicksWithoutPing", Trigger.TicksWithoutPing)
            xmlOut.WriteAttributeString("RunsCount", Trigger.RunsCount)

            Dim sb As New Text.StringBuilder
            ' Each id is followed by "|", and the trailing one is trimmed below. For example, {5,
            ' 12} gives "5|12", and an empty list gives "".
            For Each ix As Long In Trigger.LinkedObjects
                sb.Append(ix & "|")
            Next
            xmlOut.WriteAttributeString("LinkedObjects", sb.ToString.TrimEnd("|"))

            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Flattens a cashier into one element. Lists are joined by "|", the access matrix by ",", and
    ''' groups by "||". Four personal fields pass through Crp.Encrypt.
    ''' </summary>
    Friend Function GetCashierXMLstring(CashierInfoITM As Settings.CashierInfo) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)

            Dim sb As New Text.StringBuilder

            ' HideObjects and ToolPanel are collected as ULong values joined by "|", with the
            ' trailing separator trimmed when written.
            For Each ix As ULong In CashierInfoITM.HideObjects
                sb.Append(ix & "|")
            Next
            Dim sbTool As New Text.StringBuilder

            For Each ix As ULong In CashierInfoITM.ToolPanel
                sbTool.Append(ix & "|")
            Next

            Dim sbParse As New Text.StringBuilder
            Try
                ' The two-dimensional Access array is flattened row by row, and the dimensions
                ' themselves are not written. A 2×2 array {True, False; False, True} gives
                ' "-1,0,0,-1,". Note the trailing comma, which is not trimmed.
                For ix As Integer = 0 To CashierInfoITM.Access.GetLength(0) - 1
                    For i2 As Integer = 0 To CashierInfoITM.Access.GetLength(1) - 1
                        sbParse.Append(Int(CashierInfoITM.Access(ix, i2)) & ",")
                    Next
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try


            xmlOut.WriteStartElement("CashierItem")
            xmlOut.WriteAttributeString("GUID", CashierInfoITM.GUID)
            xmlOut.WriteAttributeString("MasterGUID", CashierInfoITM.MasterGUID)
            xmlOut.WriteAttributeString("NetMasterGUID", CashierInfoITM.NetMasterGUID)
            xmlOut.WriteAttributeString("Created", DateToBinary(CashierInfoITM.Created))
            xmlOut.WriteAttributeString("Enabled", Int(CashierInfoITM.Enabled))
            xmlOut.WriteAttributeString("CashierLogin", CashierInfoITM.CashierLogin)
            ' Password, name, phone and email go through Crp.Encrypt with the same False argument.
            ' All other attributes are written as plain values.
            xmlOut.WriteAttributeString("CashierPass", Crp.Encrypt(CashierInfoITM.CashierPassword, False))
            xmlOut.WriteAttributeString("Access", sbParse.ToString)
            xmlOut.WriteAttributeString("Comment", CashierInfoITM.Comment)
            xmlOut.WriteAttributeString("HideObjects", sb.ToString.TrimEnd("|"))
            xmlOut.WriteAttributeString("ToolPanel", sbTool.ToString.TrimEnd("|"))
            xmlOut.WriteAttributeString("AvailableFrom", CashierInfoITM.AvailableFrom)
            xmlOut.WriteAttributeString("CashierFIO", Crp.Encrypt(CashierInfoITM.CashierFIO, False))
            xmlOut.WriteAttributeString("CashierTel", Crp.Encrypt(CashierInfoITM.CashierTel, False))
            xmlOut.WriteAttributeString("CashierEmail", Crp.Encrypt(CashierInfoITM.CashierEmail, False))
            ' The attribute name is spelled CashierPrevilegies, while its value comes from
            ' CashierPermissions.
            xmlOut.WriteAttributeString("CashierPrevilegies", CashierInfoITM.CashierPermissions)
            ' Groups are joined with a double bar, "||", unlike the single "|" used for the other
            ' lists in this element.
            xmlOut.WriteAttributeString("CashierGroups", CashierInfoITM.CashierGroups.ToArray.MyJoin("||")) ' список групп
            xmlOut.WriteAttributeString("UseMikroREMOTE", Int(CashierInfoITM.UseMikroREMOTE))
            xmlOut.WriteAttributeString("UseAPI_Engine", Int(CashierInfoITM.UseAPI_Engine))
            xmlOut.WriteAttributeString("UsePHP_API", Int(CashierInfoITM.UsePHP_API))
            xmlOut.WriteAttributeString("InitialColumnsParams", CashierInfoITM.InitialColumnsParams)
            xmlOut.WriteAttributeString("PersonalParams", CashierInfoITM.PersonalParams)
            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes a turbo option as flat attributes. The object's Name is stored under TurboName, and
    ''' the on and off actions are kept as separate command and script GUID fields.
    ''' </summary>
    Friend Function GetTurboXMLstring(Turbo As Settings.TurboInfo) As String
        Try
            Dim ms As New System.IO.MemoryStream
            Dim xmlOut As New Xml.XmlTextWriter(ms, Enc)


            xmlOut.WriteStartElement("TurboItem")
            xmlOut.WriteAttributeString("GUID", Turbo.GUID)
            xmlOut.WriteAttributeString("Enabled", Int(Turbo.Enabled))
            xmlOut.WriteAttributeString("PayTime", Turbo.PayTime)
            xmlOut.WriteAttributeString("TurboName", Turbo.Name)
            xmlOut.WriteAttributeString("TurboCost", Turbo.TurboCost)
            xmlOut.WriteAttributeString("TurboType", Turbo.TurboType)
            xmlOut.WriteAttributeString("TurboLen", Turbo.TurboLen)
            xmlOut.WriteAttributeString("TurboPause", Turbo.TurboPause)
            xmlOut.WriteAttributeString("TurboProzRx", Turbo.TurboProzRx)
            xmlOut.WriteAttributeString("TurboProzTx", Turbo.TurboProzTx)
            ' UseTelnet and UseScript are written through Int, so each becomes -1 or 0 when it is
            ' a Boolean.
            xmlOut.WriteAttributeString("UseTelnet", Int(Turbo.UseTelnet))
            xmlOut.WriteAttributeString("TelnetConnection", Turbo.TelnetConnection)
            xmlOut.WriteAttributeString("OnCommands", Turbo.OnCommands)
            xmlOut.WriteAttributeString("OffCommands", Turbo.OffCommands)
            xmlOut.WriteAttributeString("UseScript", Int(Turbo.UseScript))
            xmlOut.WriteAttributeString("LinkedOnScriptGUID", Turbo.LinkedOnScriptGUID)
            xmlOut.WriteAttributeString("LinkedOffScriptGUID", Turbo.LinkedOffScriptGUID)
            xmlOut.WriteEndElement()

            xmlOut.Flush()

            Dim sr As New System.IO.StreamReader(ms, Enc)
            ms.Position = 0
            Dim Res As String = ""
            Res = "    " & sr.ReadToEnd()
            sr.Close()
            ms.Close()
            ms.Dispose()
            ms = Nothing

            Return Res
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return ""
    End Function
End Class
End Namespace
