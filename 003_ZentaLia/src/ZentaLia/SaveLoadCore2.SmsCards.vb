' Rebuilds script, deny-rule, SMS card and queued-SMS objects from XML nodes, with one function
' for each kind. Each function reads optional attributes into locals that start with defaults, and
' applies conversions that depend on Ver. It then asks a GUID lookup for an existing object. If
' the lookup returns Nothing, a new object is constructed; otherwise the found instance is
' overwritten in place. Three of the four functions finish by calling RefDBoj. Any exception
' escaping a body goes to ErrorToLog and the function returns Nothing, so callers must check the
' result for Nothing.
Imports System.Xml
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Friend Class SaveLoadCore2

    ''' <summary>
    ''' Attribute values are converted implicitly, so a value such as "abc" for RunsCount throws and
    ''' the call returns Nothing. When an existing ScriptInfo was found, the fields assigned before
    ''' that point stay overwritten. Without a GUID attribute the lookup runs with 0.
    ''' </summary>
    Public Function GetScriptFromXML(ScriptObj As XmlNode, Optional IsImport As Boolean = False) As ScriptInfo
        Try
            Dim si_GUID As Long = 0

            ' CType rejects a non-numeric GUID, which ends the call through the Catch.
            If Not IsNothing(ScriptObj.Attributes("GUID")) Then si_GUID = CType(ScriptObj.Attributes("GUID").Value, Long)

            Dim si As ScriptInfo = FindScriptFromGUID2(si_GUID)

            If IsNothing(si) Then si = New ScriptInfo(si_GUID)

            If Not IsNothing(ScriptObj.Attributes("Name")) Then si.Name = ScriptObj.Attributes("Name").Value
            If Not IsNothing(ScriptObj.Attributes("Enabled")) Then si.Sheduler.Enabled = ScriptObj.Attributes("Enabled").Value
            If Not IsNothing(ScriptObj.Attributes("Text")) Then si.Text = ScriptObj.Attributes("Text").Value
            ' Below Ver 90 the raw attribute text goes straight to Date.FromBinary. From 90 on it
            ' is first converted to Long and then passed to DateFromBinary, so the two stored
            ' encodings are read by different routines.
            If Not IsNothing(ScriptObj.Attributes("LastRun")) Then si.LastRun = If(Ver < 90, Date.FromBinary(ScriptObj.Attributes("LastRun").Value), DateFromBinary(CLng(ScriptObj.Attributes("LastRun").Value)))
            If Not IsNothing(ScriptObj.Attributes("Period")) Then si.Sheduler.Period = ScriptObj.Attributes("Period").Value
            If Not IsNothing(ScriptObj.Attributes("RunsCount")) Then si.RunsCount = ScriptObj.Attributes("RunsCount").Value
            If Not IsNothing(ScriptObj.Attributes("IgnoreErrors")) Then si.IgnoreErrors = ScriptObj.Attributes("IgnoreErrors").Value

            ' Days is stored as booleans joined by "||". For example, "True||False||True" sets
            ' Days(0)=True, Days(1)=False and Days(2)=True. Entries beyond the number of pieces
            ' keep their previous values, and each piece must be text that CBool accepts.
            If Not IsNothing(ScriptObj.Attributes("Days")) Then
                Dim DaArr() As String = Split(ScriptObj.Attributes("Days").Value, "||")
                If Not IsNothing(DaArr) Then
                    Dim dl As Integer = DaArr.Length - 1
                    For i As Integer = 0 To dl
                        si.Sheduler.Days(i) = CBool(DaArr(i))
                    Next
                End If
            End If

            ' Hours uses the same "||" layout as Days, indexed from 0 into Sheduler.Hours.
            If Not IsNothing(ScriptObj.Attributes("Hours")) Then
                Dim HrsArr() As String = Split(ScriptObj.Attributes("Hours").Value, "||")
                If Not IsNothing(HrsArr) Then
                    Dim dl As Integer = HrsArr.Length - 1
                    For i As Integer = 0 To dl
                        si.Sheduler.Hours(i) = CBool(HrsArr(i))
                    Next
                End If
            End If

            ' RefDBoj runs only once every attribute has been applied; when parsing throws, the
            ' Catch returns before reaching it.
            RefDBoj()

            Return si
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Locals start with defaults: both target types AdrList, Enabled True, protocol and action 0,
    ''' and a GUID candidate taken from GetRandomString. The candidate survives only when the node
    ''' has no numeric GUID attribute.
    ''' </summary>
    Public Function GetDenyFromXML(LANs_Deny As XmlNode, Optional IsImport As Boolean = False, Optional CFG_VER As Integer = 999) As Settings.DenyListInfo
        Try

            Dim D_AtAddr As String = ""
            Dim D_ToAddr As String = ""

            Dim AtType As Settings.DenyListInfo.TargetType = Settings.DenyListInfo.TargetType.AdrList
            Dim ToType As Settings.DenyListInfo.TargetType = Settings.DenyListInfo.TargetType.AdrList
            Dim _Allow As String = ""
            Dim D_AtPorts As String = ""
            Dim D_ToPorts As String = ""
            Dim D_Name As String = ""
            ' The GetRandomString result is converted to Long on assignment.
            Dim D_GUID As Long = GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            Dim LinkedToTikA As New List(Of Long)
            Dim D_Enabled As Boolean = True
            Dim D_ProtoType As Integer = 0
            Dim D_Action As Integer = 0

            If Not IsNothing(LANs_Deny.Attributes("Name")) Then D_Name = LANs_Deny.Attributes("Name").Value
            If Not IsNothing(LANs_Deny.Attributes("AtAddr")) Then D_AtAddr = LANs_Deny.Attributes("AtAddr").Value
            If Not IsNothing(LANs_Deny.Attributes("ToAddr")) Then D_ToAddr = LANs_Deny.Attributes("ToAddr").Value
            ' AtType and ToType are read as the enum's numeric value; text that does not convert
            ' to a number throws and the call returns Nothing.
            If Not IsNothing(LANs_Deny.Attributes("AtType")) Then AtType = CType(LANs_Deny.Attributes("AtType").Value, Settings.DenyListInfo.TargetType)
            If Not IsNothing(LANs_Deny.Attributes("ToType")) Then ToType = CType(LANs_Deny.Attributes("ToType").Value, Settings.DenyListInfo.TargetType)
            If Not IsNothing(LANs_Deny.Attributes("Allow")) Then _Allow = LANs_Deny.Attributes("Allow").Value
            ' A GUID attribute that IsNumeric rejects is ignored silently, so the random candidate
            ' is kept.
            If Not IsNothing(LANs_Deny.Attributes("GUID")) Then If IsNumeric(LANs_Deny.Attributes("GUID").Value) Then D_GUID = CLng(LANs_Deny.Attributes("GUID").Value)
            If Not IsNothing(LANs_Deny.Attributes("Enabled")) Then D_Enabled = CBool(LANs_Deny.Attributes("Enabled").Value)
            If Not IsNothing(LANs_Deny.Attributes("AtPorts")) Then D_AtPorts = LANs_Deny.Attributes("AtPorts").Value
            If Not IsNothing(LANs_Deny.Attributes("ToPorts")) Then D_ToPorts = LANs_Deny.Attributes("ToPorts").Value
            If Not IsNothing(LANs_Deny.Attributes("Action")) Then D_Action = LANs_Deny.Attributes("Action").Value
            If Not IsNothing(LANs_Deny.Attributes("Protocol")) Then D_ProtoType = LANs_Deny.Attributes("Protocol").Value

            ' LinkedToTik holds "||"-joined entries, and pieces of two characters or fewer are
            ' skipped. Below Ver 104 the raw piece text is added to SLC.OldDenyToTiks. From 104
            ' on, only numeric pieces become Long IDs in LinkedToTikA. A failure on one piece is
            ' swallowed, so the remaining pieces are still read.
            If Not IsNothing(LANs_Deny.Attributes("LinkedToTik")) Then
                For Each LTT As String In Split(LANs_Deny.Attributes("LinkedToTik").Value, "||")
                    If LTT.Length > 2 Then
                        Try
                            If Ver < 104 Then
                                SLC.OldDenyToTiks.Add(LTT)
                            Else
                                If IsNumeric(LTT) Then LinkedToTikA.Add(CLng(LTT))
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If

            Try
                ' Below Ver 104 the stored AtType/ToType are overridden and inferred from the
                ' address text. A value equal to Strings(591) gives AllAdr, text wrapped in [ ]
                ' gives Tarif, text wrapped in { } gives Group, and anything else gives AdrList.
                ' For example, "[Basic]" becomes Tarif.
                If Ver < 104 Then
                    If D_AtAddr = Strings(591) Then
                        AtType = Settings.DenyListInfo.TargetType.AllAdr
                    ElseIf D_AtAddr.StartsWith("[") And D_AtAddr.EndsWith("]") Then
                        AtType = Settings.DenyListInfo.TargetType.Tarif
                    ElseIf D_AtAddr.StartsWith("{") And D_AtAddr.EndsWith("}") Then
                        AtType = Settings.DenyListInfo.TargetType.Group
                    Else
                        AtType = Settings.DenyListInfo.TargetType.AdrList
                    End If


                    If D_ToAddr = Strings(591) Then
                        ToType = Settings.DenyListInfo.TargetType.AllAdr
                    ElseIf D_ToAddr.StartsWith("[") And D_ToAddr.EndsWith("]") Then
                        ToType = Settings.DenyListInfo.TargetType.Tarif
                    ElseIf D_ToAddr.StartsWith("{") And D_ToAddr.EndsWith("}") Then
                        ToType = Settings.DenyListInfo.TargetType.Group
                    Else
                        ToType = Settings.DenyListInfo.TargetType.AdrList
                    End If

                    ' Each Trim strips its character from both ends, so "[Basic]" becomes "Basic"
                    ' and "{Team}" becomes "Team"; a bracket inside the text is kept.
                    D_AtAddr = D_AtAddr.Trim("["c).Trim("{"c).Trim("]"c).Trim("}"c)
                    D_ToAddr = D_ToAddr.Trim("["c).Trim("{"c).Trim("]"c).Trim("}"c)

                End If
            Catch ex As Exception

            End Try

            ' Allow must be present with text CBool accepts; the empty default makes CBool throw
            ' in either branch, and the call then returns Nothing.
            Dim Rule As Settings.DenyListInfo = FindDenyIndex2(D_GUID)

            If IsNothing(Rule) Then
                Rule = New Settings.DenyListInfo(D_AtAddr, AtType, D_ToAddr, ToType, CBool(_Allow), D_Enabled, D_AtPorts, D_ToPorts, D_GUID, D_ProtoType, LinkedToTikA, D_Name, 0, False) With {
                    .OtherAction = D_Action
                }
            Else
                ' The existing rule is locked while all its fields are replaced, so other code
                ' locking the same object sees either the old values or the new ones.
                SyncLock Rule
                    With Rule
                        .AtAddr = D_AtAddr
                        .AtType = AtType
                        .ToAddr = D_ToAddr
                        .ToType = ToType
                        .AllowAction = CBool(_Allow)
                        .Enabled = D_Enabled
                        .AtPorts = D_AtPorts
                        .ToPorts = D_ToPorts
                        .Proto = D_ProtoType
                        ' The old list is emptied before the reference is swapped, so anything
                        ' still holding the old list sees it empty rather than stale.
                        .LinkedToTik.Clear()
                        .LinkedToTik = LinkedToTikA
                        .Name = D_Name
                        .OtherAction = D_Action
                    End With
                End SyncLock
            End If

            RefDBoj()

            Return Rule
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Password, Password2 and PinCode are passed through Crp.Decrypt, while HTTP_Basic_Password is
    ''' read exactly as stored. After the attributes are read, CardType and TikID are normalised
    ''' according to Ver before the GUID lookup. Active has no explicit default and stays False when
    ''' its attribute is missing.
    ''' </summary>
    Public Function GetSMScardFromXML(CARDs_Node As XmlNode, Optional IsImport As Boolean = False) As SMSCardsInfo
        Try

            Dim CardName As String = ""
            Dim ballance As Long = 0
            Dim _GUID As Long = 0
            Dim ID As String = ""
            Dim I_CardType As String = ""
            Dim Password As String = ""
            Dim TikID As String = ""
            Dim USB_PORT As String = ""
            Dim P2 As String = ""
            Dim LastCheckAlive As Date = Nothing
            Dim IsDefault As Boolean = False
            Dim Channel As Integer = -1
            Dim PinCode As String = ""
            Dim Active As Boolean
            Dim SenderName As String = ""
            Dim PostQuery As String = ""
            Dim PaySize As Single = 0
            Dim USE_HTTP_BASIC_AUTH As Boolean = False
            Dim HTTP_Headers As New List(Of SMSCardsInfo.HTTP_Header_Info)
            Dim HTTP_Basic_Login As String = ""
            Dim HTTP_Basic_Password As String = ""
            ' This user agent is used only when the node has no HTTP_UserAgent attribute.
            Dim HTTP_UserAgent As String = "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36"

            Dim _ContentType As WEB_CONTENT_TYPE = WEB_CONTENT_TYPE.URLENCODE

            If Not IsNothing(CARDs_Node.Attributes("CardName")) Then CardName = CARDs_Node.Attributes("CardName").Value
            If Not IsNothing(CARDs_Node.Attributes("GUID")) Then _GUID = CARDs_Node.Attributes("GUID").Value
            If Not IsNothing(CARDs_Node.Attributes("SenderName")) Then SenderName = CARDs_Node.Attributes("SenderName").Value
            If Not IsNothing(CARDs_Node.Attributes("Ballance")) Then ballance = CARDs_Node.Attributes("Ballance").Value
            If Not IsNothing(CARDs_Node.Attributes("ID")) Then ID = CARDs_Node.Attributes("ID").Value
            If Not IsNothing(CARDs_Node.Attributes("CardType")) Then I_CardType = CARDs_Node.Attributes("CardType").Value
            If Not IsNothing(CARDs_Node.Attributes("Password")) Then Password = Crp.Decrypt(CARDs_Node.Attributes("Password").Value, False)
            If Not IsNothing(CARDs_Node.Attributes("Password2")) Then P2 = Crp.Decrypt(CARDs_Node.Attributes("Password2").Value, False)
            If Not IsNothing(CARDs_Node.Attributes("TikID")) Then TikID = CARDs_Node.Attributes("TikID").Value
            If Not IsNothing(CARDs_Node.Attributes("USB_PORT")) Then USB_PORT = CARDs_Node.Attributes("USB_PORT").Value
            If Not IsNothing(CARDs_Node.Attributes("PinCode")) Then PinCode = Crp.Decrypt(CARDs_Node.Attributes("PinCode").Value, False)
            If Not IsNothing(CARDs_Node.Attributes("Active")) Then Active = CARDs_Node.Attributes("Active").Value
            If Not IsNothing(CARDs_Node.Attributes("IsDefault")) Then IsDefault = CARDs_Node.Attributes("IsDefault").Value
            If Not IsNothing(CARDs_Node.Attributes("LastCheckAlive")) Then LastCheckAlive = DateFromBinary(CARDs_Node.Attributes("LastCheckAlive").Value)
            If Not IsNothing(CARDs_Node.Attributes("Channel")) Then Channel = CARDs_Node.Attributes("Channel").Value
            If Not IsNothing(CARDs_Node.Attributes("POST_Query")) Then PostQuery = CARDs_Node.Attributes("POST_Query").Value
            If Not IsNothing(CARDs_Node.Attributes("UseBasicAuth")) Then USE_HTTP_BASIC_AUTH = CARDs_Node.Attributes("UseBasicAuth").Value
            If Not IsNothing(CARDs_Node.Attributes("HTTP_Basic_Login")) Then HTTP_Basic_Login = CARDs_Node.Attributes("HTTP_Basic_Login").Value
            If Not IsNothing(CARDs_Node.Attributes("HTTP_Basic_Password")) Then HTTP_Basic_Password = CARDs_Node.Attributes("HTTP_Basic_Password").Value
            If Not IsNothing(CARDs_Node.Attributes("HTTP_UserAgent")) Then HTTP_UserAgent = CARDs_Node.Attributes("HTTP_UserAgent").Value
            If Not IsNothing(CARDs_Node.Attributes("HTTP_Content")) Then _ContentType = CARDs_Node.Attributes("HTTP_Content").Value
            ' BadDecimalSeparator is replaced with GoodDecimalSeparator before the implicit
            ' conversion to Single, so a value written with the other decimal separator still
            ' parses.
            If Not IsNothing(CARDs_Node.Attributes("PaySize")) Then PaySize = CARDs_Node.Attributes("PaySize").Value.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)

            ' Headers are stored as pairs separated by "/\", each pair written as "name||value".
            ' For example, "A||1/\B||2" yields two headers. A piece that does not split into
            ' exactly two parts, such as "C" or "a||b||c", is dropped.
            If Not IsNothing(CARDs_Node.Attributes("HTTP_Headers")) Then
                For Each HTTP_H As String In Split(CARDs_Node.Attributes("HTTP_Headers").Value, "/\")
                    Dim hhSPL() As String = Split(HTTP_H, "||")
                    If hhSPL.Length = 2 Then
                        Dim H_I As New SMSCardsInfo.HTTP_Header_Info(hhSPL(0), hhSPL(1))
                        If Not IsNothing(H_I) Then HTTP_Headers.Add(H_I)
                    End If
                Next
            End If

            ' A blank or whitespace-only sender falls back to MyParams.SMSInformer.SMSSenderName.
            If SenderName.Trim.Length = 0 Then SenderName = MyParams.SMSInformer.SMSSenderName

            Try
                ' Below Ver 131 CardType holds a name, which GetSMSCardEnumFromName maps to the
                ' enum's number as text. If the mapping throws, the original text is kept.
                If Ver < 131 Then
                    I_CardType = CType(GetSMSCardEnumFromName(I_CardType), Integer).ToString
                End If
            Catch ex As Exception
            End Try


            ' Type "99" is resolved from the card name. Names starting with "COM" become 3 when
            ' TikID is longer than four characters, and 4 otherwise; all other names become 0. For
            ' example, CardName "COM5" with TikID "12345" gives 3.
            If I_CardType = "99" Then
                If CardName.StartsWith("COM") Then
                    If TikID.Length > 4 Then I_CardType = CStr(3) Else I_CardType = CStr(4)
                Else
                    I_CardType = CStr(0)
                End If

            End If

            Try
                ' Below Ver 140 TikID is passed to FindTikIndex to get an index, and the GUID of
                ' that ConnectParams entry replaces it. The result is 0 when the index is -1 or
                ' past the end of the list. The Long is stored back into the String TikID, and
                ' CLng converts it again when the card is filled.
                If Ver < 140 Then
                    Dim NewTikID As Long = 0
                    Dim tkID As Integer = FindTikIndex(TikID, -1, True)
                    If tkID > -1 And tkID < MyParams.ConnectParams.Count Then NewTikID = MyParams.ConnectParams(tkID).GUID
                    TikID = NewTikID
                End If
            Catch ex As Exception
            End Try

            ' Once MyParams is initialized, type 11 cards get an empty Password2. CDbl throws on a
            ' non-numeric CardType, which ends the call through the Catch.
            If MyParams.Initialized AndAlso CDbl(I_CardType) = 11 Then P2 = ""

            Dim crd As SMSCardsInfo = FindSMSCardIndex2(_GUID)

            If IsNothing(crd) Then
                ' CType converts the numeric CardType text to Core_Base.SMScard, and CLng converts
                ' TikID; both throw on text that is not numeric.
                crd = New SMSCardsInfo(CardName, ID, ballance, CType(I_CardType, Core_Base.SMScard), Password, CLng(TikID), USB_PORT, P2, _GUID, IsDefault, Channel, USE_HTTP_BASIC_AUTH, HTTP_Headers, HTTP_Basic_Login, HTTP_Basic_Password)
            Else
                With crd
                    .Name = CardName
                    .ID = ID
                    .Ballance = ballance
                    .CardType = CType(I_CardType, Core_Base.SMScard)
                    .Password = Password
                    .TikID = CLng(TikID)
                    .USB_PORT = USB_PORT
                    .Password2 = P2
                    .IsDefault = IsDefault
                    .Channel = Channel
                    .UseBasicAuth = USE_HTTP_BASIC_AUTH
                    .HTTP_Headers = HTTP_Headers
                    .HTTP_Basic_Login = HTTP_Basic_Login
                    .HTTP_Basic_Password = HTTP_Basic_Password
                End With
            End If
            ' These fields are not among the constructor arguments, so both branches rely on these
            ' assignments.
            crd.Active = Active
            crd.LastCheckAlive = LastCheckAlive
            crd.PinCode = PinCode
            crd.POST_Query = PostQuery
            crd.SenderName = SenderName
            crd.Content = _ContentType
            crd.UserAgent = HTTP_UserAgent
            crd.PaySize = PaySize

            RefDBoj()

            Return crd
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other three readers, this one does not call RefDBoj. The stored ClientGUID is
    ''' resolved through FindUSRindexFromShortGUID, and that result is what the object keeps as Usr.
    ''' </summary>
    Public Function Get_SMS_STACK_FromXML(SMS_STACK_Node As XmlNode, Optional IsImport As Boolean = False) As Settings.SMS_SEND_INFO
        Try
            Dim ClientGUID As Long = 0
            Dim Text As String = ""
            Dim Tel As String = ""
            Dim FreeSMS As Boolean = False
            Dim dt As Date = Nothing
            Dim Forced As Boolean
            Dim IsError As Boolean
            Dim ErCount As Integer = 0
            Dim SendWithCard As Integer = -1
            Dim _GUID As Long = 0
            Dim OnlyToMessangers As Boolean = False
            Dim ReplyToEmail As Boolean = False
            Dim ReplyToAgent As Boolean = False

            If Not IsNothing(SMS_STACK_Node.Attributes("GUID")) Then _GUID = SMS_STACK_Node.Attributes("GUID").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ClientGUID")) Then ClientGUID = SMS_STACK_Node.Attributes("ClientGUID").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("Text")) Then Text = SMS_STACK_Node.Attributes("Text").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("Tel")) Then Tel = SMS_STACK_Node.Attributes("Tel").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("FreeSMS")) Then FreeSMS = SMS_STACK_Node.Attributes("FreeSMS").Value
            ' SendTime uses the same Ver 90 split as LastRun in GetScriptFromXML: the raw text
            ' goes to Date.FromBinary below 90, and is converted to Long for DateFromBinary from
            ' 90 on.
            If Not IsNothing(SMS_STACK_Node.Attributes("SendTime")) Then dt = If(Ver < 90, Date.FromBinary(SMS_STACK_Node.Attributes("SendTime").Value), DateFromBinary(CLng(SMS_STACK_Node.Attributes("SendTime").Value)))
            If Not IsNothing(SMS_STACK_Node.Attributes("Forced")) Then Forced = SMS_STACK_Node.Attributes("Forced").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("IsError")) Then IsError = SMS_STACK_Node.Attributes("IsError").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ErrorCount")) Then ErCount = SMS_STACK_Node.Attributes("ErrorCount").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("SendWithCard")) Then SendWithCard = SMS_STACK_Node.Attributes("SendWithCard").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("OnlyToMessangers")) Then OnlyToMessangers = SMS_STACK_Node.Attributes("OnlyToMessangers").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ReplyToEmail")) Then ReplyToEmail = SMS_STACK_Node.Attributes("ReplyToEmail").Value
            If Not IsNothing(SMS_STACK_Node.Attributes("ReplyToAgent")) Then ReplyToAgent = SMS_STACK_Node.Attributes("ReplyToAgent").Value

            Dim sm As Settings.SMS_SEND_INFO = FindSMSinStackFromGUID2(_GUID)

            If IsNothing(sm) Then
                ' SMSNumber starts at 0 here and is reset to 0 in the update branch, so a reloaded
                ' entry never keeps an earlier number.
                sm = New Settings.SMS_SEND_INFO(_GUID, Text, FindUSRindexFromShortGUID(ClientGUID, 0, Nothing, -1), 0, Tel, FreeSMS, dt, Forced, SendWithCard, OnlyToMessangers, False, False)
            Else
                sm.Text = Text
                sm.Usr = FindUSRindexFromShortGUID(ClientGUID, 0, Nothing, -1)
                sm.SMSNumber = 0
                sm.Tel = Tel
                sm.FreeSMS = FreeSMS
                sm.SendTime = dt
                sm.Forced = Forced
                sm.SendWithCard = SendWithCard
                sm.OnlyToMessangers = OnlyToMessangers
            End If

            ' ErrorCount, IsError and the reply flags are set after both branches because the
            ' constructor call does not take them; this way a found entry and a new one end up
            ' with the same values.
            sm.ErrorCount = ErCount
            sm.IsError = IsError
            sm.ReplyToEmail = ReplyToEmail
            sm.ReplyToAgent = ReplyToAgent

            Return sm
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            Return Nothing
        End Try
    End Function
End Class
End Namespace
