' Rebuilds in-memory objects from XML configuration nodes: scheduled scripts, deny/allow rules,
' SMS sending cards and queued SMS messages. Each reader starts from default values and copies in
' only the attributes that are present, relying on Visual Basic's implicit conversion from
' attribute strings. It then looks up an existing object by GUID through a matching Find…2 helper
' and either updates that object in place or builds a new one. Conversion failures are caught,
' passed to ErrorToLog and turn into a Nothing result. Where the stored layout changed over time,
' a branch on Ver converts the older form to the current one.
Imports System.Text.RegularExpressions
Imports System.Xml
Namespace ZentaLia
Partial Class SaveLoadCore2
#Region "CFG_SAVE"

    ''' <summary>
    ''' Returns the script with the node's GUID, reusing the existing instance when
    ''' FindScriptFromGUID2 finds one. A missing GUID attribute leaves the key at 0, so such nodes
    ''' all resolve to the same GUID-0 script. A value that will not convert (for example a
    ''' non-numeric GUID or a non-Boolean Enabled) jumps to the Catch, which logs it and returns
    ''' Nothing.
    ''' </summary>
    Public Function GetScriptFromXML(ScriptObj As XmlNode, Optional IsImport As Boolean = False) As ScriptInfo
        Try
            Dim NewGUID As Long = 0
            If IsNothing(ScriptObj.Attributes("GUID")) = False Then
                NewGUID = ScriptObj.Attributes("GUID").Value
            End If

            ' Updating in place keeps every existing reference to the script valid; only the
            ' attributes present in the node are overwritten, and the other properties keep their
            ' current values.
            Dim ScptNew As ScriptInfo = FindScriptFromGUID2(NewGUID)
            If IsNothing(ScptNew) Then
                ScptNew = New ScriptInfo(NewGUID)
            End If
            If IsNothing(ScriptObj.Attributes("Name")) = False Then
                ScptNew.Name = ScriptObj.Attributes("Name").Value
            End If
            If IsNothing(ScriptObj.Attributes("Enabled")) = False Then
                ScptNew.Sheduler.Enabled = ScriptObj.Attributes("Enabled").Value
            End If
            If IsNothing(ScriptObj.Attributes("Text")) = False Then
                ScptNew.Text = ScriptObj.Attributes("Text").Value
            End If
            If IsNothing(ScriptObj.Attributes("LastRun")) = False Then
                ' When Ver is below 90, LastRun is decoded with the framework's Date.FromBinary;
                ' otherwise the project's DateFromBinary helper is used. The two encodings are
                ' chosen only by Ver.
                ScptNew.LastRun = If(Ver < 90, Date.FromBinary(ScriptObj.Attributes("LastRun").Value), DateFromBinary(ScriptObj.Attributes("LastRun").Value))

            End If
            If IsNothing(ScriptObj.Attributes("Period")) = False Then
                ScptNew.Sheduler.Period = ScriptObj.Attributes("Period").Value
            End If
            If IsNothing(ScriptObj.Attributes("RunsCount")) = False Then
                ScptNew.RunsCount = ScriptObj.Attributes("RunsCount").Value
            End If
            If IsNothing(ScriptObj.Attributes("IgnoreErrors")) = False Then
                ScptNew.IgnoreErrors = ScriptObj.Attributes("IgnoreErrors").Value
            End If
            If IsNothing(ScriptObj.Attributes("Days")) = False Then
                ' Days and Hours are stored as values joined by "||". For example
                ' "True||False||True" splits into three strings, which are written to Days(0),
                ' Days(1) and Days(2), and each string is converted to the element type. Positions
                ' past the split count keep their previous values.
                Dim tRowDays() As String = Split(ScriptObj.Attributes("Days").Value, "||")
                If IsNothing(tRowDays) = False Then
                    For j As Integer = 0 To tRowDays.Length - 1
                        ScptNew.Sheduler.Days(j) = tRowDays(j)
                    Next
                End If
            End If
            If IsNothing(ScriptObj.Attributes("Hours")) = False Then
                Dim tRowHours() As String = Split(ScriptObj.Attributes("Hours").Value, "||")
                If IsNothing(tRowHours) = False Then
                    For j As Integer = 0 To tRowHours.Length - 1
                        ScptNew.Sheduler.Hours(j) = tRowHours(j)
                    Next
                End If
            End If
            ' RefDBoj runs after the object is fully populated, so it sees the final state of the
            ' script.
            RefDBoj()
            Return ScptNew
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one deny/allow rule. Defaults are set first: an AdrList type for both sides, empty
    ''' addresses and ports, rule enabled, and a random 15-digit GUID. The random GUID is kept only
    ''' when the node has no numeric GUID, so such a node always yields a new rule rather than
    ''' updating an existing one.
    ''' </summary>
    Public Function GetDenyFromXML(LANs_Deny As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.DenyListInfo
        Try
            Dim AT_Adr As String = ""
            Dim TO_Adr As String = ""
            Dim AT_Type As Settings.DenyListInfo.TargetType = Settings.DenyListInfo.TargetType.AdrList
            Dim TO_Type As Settings.DenyListInfo.TargetType = Settings.DenyListInfo.TargetType.AdrList
            Dim AT_Ports As String = ""
            Dim TO_Ports As String = ""
            Dim __Allow As String = ""
            ' GetRandomString draws 15 characters from the digits 0–9, and the result is converted
            ' to Long to serve as a fallback key.
            Dim NewGUID As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim linked As New List(Of Long)
            Dim AllowStatus = True
            Dim Proto As Integer = 0
            Dim Action As Integer = 0
            Dim DenyName = ""
            If IsNothing(LANs_Deny.Attributes("Name")) = False Then
                DenyName = LANs_Deny.Attributes("Name").Value
            End If
            If IsNothing(LANs_Deny.Attributes("AtAddr")) = False Then
                AT_Adr = LANs_Deny.Attributes("AtAddr").Value
            End If
            If IsNothing(LANs_Deny.Attributes("ToAddr")) = False Then
                TO_Adr = LANs_Deny.Attributes("ToAddr").Value
            End If
            If IsNothing(LANs_Deny.Attributes("AtType")) = False Then
                ' AtType and ToType are converted from their stored form to the TargetType enum by
                ' implicit conversion. The Ver below 104 block further down may override them.
                AT_Type = LANs_Deny.Attributes("AtType").Value
            End If
            If IsNothing(LANs_Deny.Attributes("ToType")) = False Then
                TO_Type = LANs_Deny.Attributes("ToType").Value
            End If
            If IsNothing(LANs_Deny.Attributes("Allow")) = False Then
                __Allow = LANs_Deny.Attributes("Allow").Value
            End If
            If IsNothing(LANs_Deny.Attributes("GUID")) = False Then
                ' A non-numeric GUID is ignored rather than raising an error, so the random
                ' fallback key stays in place.
                If IsNumeric(LANs_Deny.Attributes("GUID").Value) Then NewGUID = LANs_Deny.Attributes("GUID").Value
            End If
            If IsNothing(LANs_Deny.Attributes("Enabled")) = False Then
                AllowStatus = LANs_Deny.Attributes("Enabled").Value
            End If
            If IsNothing(LANs_Deny.Attributes("AtPorts")) = False Then
                AT_Ports = LANs_Deny.Attributes("AtPorts").Value
            End If
            If IsNothing(LANs_Deny.Attributes("ToPorts")) = False Then
                TO_Ports = LANs_Deny.Attributes("ToPorts").Value
            End If
            If IsNothing(LANs_Deny.Attributes("Action")) = False Then
                Action = LANs_Deny.Attributes("Action").Value
            End If
            If IsNothing(LANs_Deny.Attributes("Protocol")) = False Then
                Proto = LANs_Deny.Attributes("Protocol").Value
            End If
            If IsNothing(LANs_Deny.Attributes("LinkedToTik")) = False Then
                ' LinkedToTik holds "||"-separated entries. Entries of two characters or fewer are
                ' skipped. When Ver is below 104, each remaining entry is queued raw in
                ' SLC.OldDenyToTiks for later handling; otherwise only numeric entries are kept,
                ' as Long values. The inner Try limits a bad entry to that single entry and does
                ' not abort the rule.
                Dim T_Linked() As String = Split(LANs_Deny.Attributes("LinkedToTik").Value, "||")
                For Each s In T_Linked
                    If s.Length > 2 Then
                        Try
                            If Ver < 104 Then
                                SLC.OldDenyToTiks.Add(s)
                            Else
                                If IsNumeric(s) Then
                                    linked.Add(s)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            Try
                ' For Ver below 104, the target type was not stored and is inferred from the
                ' address text. A value equal to Strings(591) means all addresses, "[name]" means
                ' a tariff, "{name}" means a group, and anything else is an address list. For
                ' example, "[Gold]" gives Tarif and "{Staff}" gives Group.
                If Ver < 104 Then
                    If AT_Adr = Strings(591) Then
                        AT_Type = Settings.DenyListInfo.TargetType.AllAdr
                    ElseIf AT_Adr.StartsWith("[") And AT_Adr.EndsWith("]") Then
                        AT_Type = Settings.DenyListInfo.TargetType.Tarif
                    ElseIf AT_Adr.StartsWith("{") And AT_Adr.EndsWith("}") Then
                        AT_Type = Settings.DenyListInfo.TargetType.Group
                    Else
                        AT_Type = Settings.DenyListInfo.TargetType.AdrList
                    End If
                    If TO_Adr = Strings(591) Then
                        TO_Type = Settings.DenyListInfo.TargetType.AllAdr
                    ElseIf TO_Adr.StartsWith("[") And TO_Adr.EndsWith("]") Then
                        TO_Type = Settings.DenyListInfo.TargetType.Tarif
                    ElseIf TO_Adr.StartsWith("{") And TO_Adr.EndsWith("}") Then
                        TO_Type = Settings.DenyListInfo.TargetType.Group
                    Else
                        TO_Type = Settings.DenyListInfo.TargetType.AdrList
                    End If
                    ' The bracket characters are then stripped from both ends. For example,
                    ' "[Gold]" becomes "Gold]" after Trim("["c), is unchanged by Trim("{"c), and
                    ' becomes "Gold" after Trim("]"c). Any exception in this block is swallowed,
                    ' so the values read directly from the node are used instead.
                    AT_Adr = AT_Adr.Trim("["c).Trim("{"c).Trim("]"c).Trim("}"c)
                    TO_Adr = TO_Adr.Trim("["c).Trim("{"c).Trim("]"c).Trim("}"c)
                End If
            Catch ex As Exception
            End Try
            Dim DG = FindDenyIndex2(NewGUID)
            If IsNothing(DG) Then
                ' CBool(__Allow) needs an Allow attribute that converts to Boolean. If Allow is
                ' absent, the empty string makes CBool throw, and the whole rule load returns
                ' Nothing through the outer Catch.
                DG = New Settings.DenyListInfo(AT_Adr, AT_Type, TO_Adr, TO_Type, CBool(__Allow), AllowStatus, AT_Ports, TO_Ports, NewGUID, Proto, linked, DenyName)
                DG.OtherAction = Action
            Else
                ' The in-place update holds a lock on the rule object, so code that also locks the
                ' rule never sees a half-updated mix of old and new fields.
                SyncLock DG
                    DG.AtAddr = AT_Adr
                    DG.AtType = AT_Type
                    DG.ToAddr = TO_Adr
                    DG.ToType = TO_Type
                    DG.AllowAction = CBool(__Allow)
                    DG.Enabled = AllowStatus
                    DG.AtPorts = AT_Ports
                    DG.ToPorts = TO_Ports
                    DG.Proto = Proto
                    ' Clear empties the old list object before it is replaced, so any other holder
                    ' of that old list reference will also see it empty.
                    DG.LinkedToTik.Clear()
                    DG.LinkedToTik = linked
                    DG.Name = DenyName
                    DG.OtherAction = Action
                End SyncLock
            End If


            RefDBoj()
            Return DG
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one SMS card definition. All values are collected into locals first; old encodings are
    ''' normalised according to Ver; then the card found by GUID is updated, or a new card is
    ''' constructed. Fields the constructor does not take are applied afterwards on both paths.
    ''' </summary>
    Public Function GetSMScardFromXML(CARDs_Node As XmlNode, Optional IsImport As Boolean = False) As SMSCardsInfo
        Try
            Dim Name = ""
            Dim Ballance As Long = 0
            Dim GUID As Long = 0
            Dim SMSID As String = ""
            Dim TYPE As String = ""
            Dim PASS As String = ""
            Dim TIKID As String = ""
            Dim USBPORT As String = ""
            Dim Pass2 As String = ""
            Dim Active As Boolean
            Dim ISDEF As Boolean = False
            Dim LastCheckAlive As DateTime = Nothing
            Dim Channel As Integer = -1
            Dim PinCode As String = ""
            Dim SenderName As String = ""
            Dim PaySize As Single = 0
            Dim POST_Q As String = ""
            Dim UseBasicAuth As Boolean = False
            Dim HTTP_Headers As New List(Of SMSCardsInfo.HTTP_Header_Info)
            Dim HTTP_Basic_Login As String = ""
            Dim HTTP_Basic_Password As String = ""
            ' These defaults apply only when the node lacks the matching attribute.
            Dim HTTP_UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"
            Dim HTTP_Content As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE
            Dim SUCCСON As String = ""

            If IsNothing(CARDs_Node.Attributes("CardName")) = False Then
                Name = CARDs_Node.Attributes("CardName").Value
            End If

            If IsNothing(CARDs_Node.Attributes("GUID")) = False Then
                GUID = CARDs_Node.Attributes("GUID").Value
            End If
            If IsNothing(CARDs_Node.Attributes("SenderName")) = False Then
                SenderName = CARDs_Node.Attributes("SenderName").Value
            End If
            If IsNothing(CARDs_Node.Attributes("Ballance")) = False Then
                Ballance = CARDs_Node.Attributes("Ballance").Value
            End If
            If IsNothing(CARDs_Node.Attributes("ID")) = False Then
                SMSID = CARDs_Node.Attributes("ID").Value
            End If
            If IsNothing(CARDs_Node.Attributes("CardType")) = False Then
                TYPE = CARDs_Node.Attributes("CardType").Value
            End If
            If IsNothing(CARDs_Node.Attributes("Password")) = False Then
                ' Password, Password2 and PinCode are stored encrypted and pass through
                ' Crp.Decrypt. HTTP_Basic_Password is read as plain text.
                PASS = Crp.Decrypt(CARDs_Node.Attributes("Password").Value, False)
            End If
            If IsNothing(CARDs_Node.Attributes("Password2")) = False Then
                Pass2 = Crp.Decrypt(CARDs_Node.Attributes("Password2").Value, False)
            End If
            If IsNothing(CARDs_Node.Attributes("TikID")) = False Then
                TIKID = CARDs_Node.Attributes("TikID").Value
            End If
            If IsNothing(CARDs_Node.Attributes("USB_PORT")) = False Then
                USBPORT = CARDs_Node.Attributes("USB_PORT").Value
            End If
            If IsNothing(CARDs_Node.Attributes("PinCode")) = False Then
                PinCode = Crp.Decrypt(CARDs_Node.Attributes("PinCode").Value, False)
            End If
            If IsNothing(CARDs_Node.Attributes("Active")) = False Then
                Active = CARDs_Node.Attributes("Active").Value
            End If
            If IsNothing(CARDs_Node.Attributes("IsDefault")) = False Then
                ISDEF = CARDs_Node.Attributes("IsDefault").Value
            End If
            If IsNothing(CARDs_Node.Attributes("LastCheckAlive")) = False Then
                LastCheckAlive = DateFromBinary(CARDs_Node.Attributes("LastCheckAlive").Value)
            End If
            If IsNothing(CARDs_Node.Attributes("Channel")) = False Then
                Channel = CARDs_Node.Attributes("Channel").Value
            End If
            If IsNothing(CARDs_Node.Attributes("POST_Query")) = False Then
                POST_Q = CARDs_Node.Attributes("POST_Query").Value
            End If
            If IsNothing(CARDs_Node.Attributes("UseBasicAuth")) = False Then
                UseBasicAuth = CARDs_Node.Attributes("UseBasicAuth").Value
            End If
            If IsNothing(CARDs_Node.Attributes("HTTP_Basic_Login")) = False Then
                HTTP_Basic_Login = CARDs_Node.Attributes("HTTP_Basic_Login").Value
            End If
            If IsNothing(CARDs_Node.Attributes("HTTP_Basic_Password")) = False Then
                HTTP_Basic_Password = CARDs_Node.Attributes("HTTP_Basic_Password").Value
            End If
            If IsNothing(CARDs_Node.Attributes("HTTP_UserAgent")) = False Then
                HTTP_UserAgent = CARDs_Node.Attributes("HTTP_UserAgent").Value
            End If
            If IsNothing(CARDs_Node.Attributes("HTTP_Content")) = False Then
                HTTP_Content = CARDs_Node.Attributes("HTTP_Content").Value
            End If
            If IsNothing(CARDs_Node.Attributes("SuccessСondition")) = False Then
                SUCCСON = CARDs_Node.Attributes("SuccessСondition").Value
            End If
            If IsNothing(CARDs_Node.Attributes("PaySize")) = False Then
                ' The PaySize text has BadDecimalSeparator replaced by GoodDecimalSeparator before
                ' the implicit conversion to Single. This lets a value saved with the other
                ' separator still parse.
                PaySize = CARDs_Node.Attributes("PaySize").Value.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            End If
            If IsNothing(CARDs_Node.Attributes("HTTP_Headers")) = False Then
                ' Headers are separated by "/\" and each name and value is separated by "||". For
                ' example, "Accept||text/plain/\X-Key||abc" yields two headers. An entry with no
                ' "||", or with more than one, is skipped.
                Dim tlines() As String = Split(CARDs_Node.Attributes("HTTP_Headers").Value, "/\")
                For Each s In tlines
                    Dim tint() As String = Split(s, "||")
                    If tint.Length = 2 Then
                        Dim tLine As New SMSCardsInfo.HTTP_Header_Info(tint(0), tint(1))
                        If IsNothing(tLine) = False Then HTTP_Headers.Add(tLine)
                    End If
                Next
            End If
            ' A blank or whitespace-only sender name falls back to the global
            ' MyParams.SMSInformer.SMSSenderName.
            If SenderName.Trim.Length = 0 Then SenderName = MyParams.SMSInformer.SMSSenderName
            Try
                If Ver < 131 Then
                    ' For Ver below 131, CardType was stored as a name and is mapped to its enum
                    ' value here. A failed mapping is swallowed and leaves TYPE unchanged.
                    TYPE = GetSMSCardEnumFromName(TYPE)
                End If
            Catch
            End Try
            ' Type "99" is resolved from other fields. If the name starts with "COM", a TikID
            ' longer than 4 characters gives Vipnet_COM and a shorter one gives Beeline_COM; any
            ' other name gives Vipnet_RU_Premium. Because TYPE is a String, the assigned enum is
            ' stored as its numeric text.
            If TYPE = "99" Then
                If Name.StartsWith("COM") Then
                    If TIKID.Length > 4 Then
                        TYPE = SMScard.Vipnet_COM
                    Else
                        TYPE = SMScard.Beeline_COM
                    End If
                Else
                    TYPE = SMScard.Vipnet_RU_Premium
                End If
            End If
            Try
                ' For Ver below 140, TikID held whatever FindTikIndex resolves to an index into
                ' MyParams.ConnectParams. It is replaced by the GUID of that connection, or by 0
                ' when the lookup falls outside the list.
                If Ver < 140 Then
                    Dim __tik As Long = 0
                    Dim IND1 = FindTikIndex(TIKID)
                    If IND1 > -1 And IND1 < MyParams.ConnectParams.Count Then
                        __tik = MyParams.ConnectParams(IND1).GUID
                    End If
                    TIKID = __tik
                End If
            Catch
            End Try
            If (MyParams.Initialized) Then
                ' Once MyParams is initialised, Password2 is cleared for card type 11.
                If TYPE = 11 Then
                    Pass2 = ""
                End If
            End If
            Dim TSMScard = FindSMSCardIndex2(GUID)
            If IsNothing(TSMScard) Then
                ' A new card receives the core fields through its constructor. The Else branch
                ' overwrites the same fields on an existing card, so both paths end with the same
                ' values.
                TSMScard = New SMSCardsInfo(Name, SMSID, Ballance, CType(TYPE, SMScard), PASS, TIKID, USBPORT, Pass2, GUID, ISDEF, Channel, UseBasicAuth, HTTP_Headers, HTTP_Basic_Login, HTTP_Basic_Password)
            Else
                TSMScard.Name = Name
                TSMScard.ID = SMSID
                TSMScard.Ballance = Ballance
                TSMScard.CardType = CType(TYPE, SMScard)
                TSMScard.Password = PASS
                TSMScard.TikID = TIKID
                TSMScard.USB_PORT = USBPORT
                TSMScard.Password2 = Pass2
                TSMScard.IsDefault = ISDEF
                TSMScard.Channel = Channel
                TSMScard.UseBasicAuth = UseBasicAuth
                TSMScard.HTTP_Headers = HTTP_Headers
                TSMScard.HTTP_Basic_Login = HTTP_Basic_Login
                TSMScard.HTTP_Basic_Password = HTTP_Basic_Password
            End If
            ' These fields are set after the branch because the constructor has no parameters for
            ' them, so they must be applied to new and existing cards alike.
            TSMScard.Active = Active
            TSMScard.LastCheckAlive = LastCheckAlive
            TSMScard.PinCode = PinCode
            TSMScard.POST_Query = POST_Q
            TSMScard.SenderName = SenderName
            TSMScard.Content = HTTP_Content
            TSMScard.UserAgent = HTTP_UserAgent
            TSMScard.PaySize = PaySize
            TSMScard.SuccessСondition = SUCCСON
            RefDBoj()
            Return TSMScard
        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one queued outgoing SMS and resolves its client GUID to a user index with
    ''' FindUSRindexFromShortGUID. Unlike the other readers, this one returns without calling
    ''' RefDBoj.
    ''' </summary>
    Public Function Get_SMS_STACK_FromXML(SMS_STACK_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.SMS_SEND_INFO
        Try
            Dim USR_GUID As Long = 0
            Dim SMSText As String = ""
            Dim FreeSMS As Boolean = False
            Dim SendTime As DateTime = Nothing
            Dim ErrorCount As Integer = 0
            Dim SendWithCard As Integer = -1
            Dim GUID As Long = 0
            Dim Tel As String = ""
            Dim Forced As Boolean, ISERR As Boolean
            Dim OnlyToMessangers As Boolean = False
            Dim ReplyToEmail As Boolean = False
            Dim ReplyToAgent As Boolean = False
            If IsNothing(SMS_STACK_Node.Attributes("GUID")) = False Then
                GUID = SMS_STACK_Node.Attributes("GUID").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("ClientGUID")) = False Then
                USR_GUID = SMS_STACK_Node.Attributes("ClientGUID").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("Text")) = False Then
                SMSText = SMS_STACK_Node.Attributes("Text").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("Tel")) = False Then
                Tel = SMS_STACK_Node.Attributes("Tel").Value

            End If
            If IsNothing(SMS_STACK_Node.Attributes("FreeSMS")) = False Then
                FreeSMS = SMS_STACK_Node.Attributes("FreeSMS").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("SendTime")) = False Then
                ' SendTime uses the same decoding choice based on Ver as the script LastRun value.
                SendTime = If(Ver < 90, Date.FromBinary(SMS_STACK_Node.Attributes("SendTime").Value), DateFromBinary(SMS_STACK_Node.Attributes("SendTime").Value))
            End If
            If IsNothing(SMS_STACK_Node.Attributes("Forced")) = False Then
                Forced = SMS_STACK_Node.Attributes("Forced").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("IsError")) = False Then
                ISERR = SMS_STACK_Node.Attributes("IsError").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("ErrorCount")) = False Then
                ErrorCount = SMS_STACK_Node.Attributes("ErrorCount").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("SendWithCard")) = False Then
                ' SendWithCard defaults to -1 when the attribute is missing.
                SendWithCard = SMS_STACK_Node.Attributes("SendWithCard").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("OnlyToMessangers")) = False Then
                OnlyToMessangers = SMS_STACK_Node.Attributes("OnlyToMessangers").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("ReplyToEmail")) = False Then
                ReplyToEmail = SMS_STACK_Node.Attributes("ReplyToEmail").Value
            End If
            If IsNothing(SMS_STACK_Node.Attributes("ReplyToAgent")) = False Then
                ReplyToAgent = SMS_STACK_Node.Attributes("ReplyToAgent").Value
            End If

            ' An existing queued message with this GUID is updated rather than duplicated.
            ' SMSNumber is reset to 0 on both paths.
            Dim SMINF = FindSMSinStackFromGUID2(GUID)
            If IsNothing(SMINF) Then
                SMINF = New Settings.SMS_SEND_INFO(GUID, SMSText, FindUSRindexFromShortGUID(USR_GUID), 0, Tel, FreeSMS, SendTime, Forced, SendWithCard, OnlyToMessangers)
            Else
                SMINF.Text = SMSText
                SMINF.Usr = FindUSRindexFromShortGUID(USR_GUID)
                SMINF.SMSNumber = 0
                SMINF.Tel = Tel
                SMINF.FreeSMS = FreeSMS
                SMINF.SendTime = SendTime
                SMINF.Forced = Forced
                SMINF.SendWithCard = SendWithCard
                SMINF.OnlyToMessangers = OnlyToMessangers
            End If
            ' ErrorCount, IsError and the reply flags are not constructor parameters, so they are
            ' applied after the branch to new and existing messages alike.
            SMINF.ErrorCount = ErrorCount
            SMINF.IsError = ISERR
            SMINF.ReplyToEmail = ReplyToEmail
            SMINF.ReplyToAgent = ReplyToAgent
            Return SMINF

        Catch ex As Exception
            ErrorToLog(ex)
            Return Nothing
        End Try
    End Function
#End Region
End Class
End Namespace
