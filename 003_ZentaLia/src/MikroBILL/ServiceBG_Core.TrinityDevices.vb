' Handles terminal commands that add, remove or test devices on two partner TV services, and that
' add or edit terminals on a JSON-RPC portal, then answers the terminal through Waiter_BG.Send.
' Each handler reads positional fields from MyCommand and checks the connected cashier's
' permission. Where a subscriber is needed, it resolves that subscriber from the short GUID in
' MyCommand(2), then makes one web request. Replies are Chr(1)-separated strings that start with
' WAITER on success or WAITER_BAD on failure and echo MyCommand(1), so the terminal can match each
' answer to its request. Rejected or unexpected remote answers are also forwarded to
' SendToActionHub, and exceptions are logged with ErrorToLog.
Imports MySql.Data.MySqlClient
Imports System.Net
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Expects MyCommand as 0 command name, 1 id echoed back, 2 subscriber short GUID, 3 device
    ''' uuid, 4 device mac. The command name chooses which partner id and salt sign the request, and
    ''' both variants call the deletedevice path.
    ''' </summary>
    Friend Sub Waiter_REMOVE_TRINITY_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Dim Res As String = ""
        Dim Res2 As String = ""
        Dim Usr As String = ""
        ' Starts at -1 so that a command name matching neither branch selects no service type.
        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "REMOVE_TRINITY_DEVICES" Then
            ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "REMOVE_SWEET_DEVICES" Then
            ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
        End If
        Dim SActName = If(ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, "trinity", "Sweet")
        Try
            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            ' When there is no cashier, or the cashier lacks EditClient, the method returns
            ' without sending any reply to the terminal.
            If Not IsNothing(C) Then
                If C.CheckPermission(CashierPermission.EditClient) Then
                    ' A Nothing result here is answered further down with WAITER_BAD and False,
                    ' and no web request is made.
                    Dim U = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)  'USERS(UI)
                    If Not IsNothing(U) Then
                        Usr = U.Autorize.Login
                        Dim WC As New MyWebClient
                        Try
                            ' Sets TLS 1.0 through 1.2 on ServicePointManager, which affects the
                            ' whole process, before the request. Any failure while setting it is
                            ' swallowed, so the call still proceeds.
                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                        Catch ex As Exception
                        End Try

                        ' Whatever GetRandomString returns is coerced to Long. The same Long goes
                        ' into both the hash and the requestid parameter, so the signature always
                        ' matches the value that is sent, even if the conversion drops leading
                        ' zeros.
                        Dim RequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Dim UID = U.Autorize.ShortGUID2
                        Dim Hash = ""
                        If ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                            ' The signature is the lowercase MD5 of requestid, partner id, local
                            ' id, raw mac and salt, joined with no separators; the uuid is not
                            ' part of it. For example, requestid 1234567, partner P, local id L
                            ' and mac M hash the text 1234567PLM followed by the salt.
                            Hash = GenerateMD5_UTF8(RequestID & MyParams.TrinitY_PartnerID & UID & MyCommand(4) & MyParams.TrinitY_Salt).ToLower
                            ' Only mac and uuid are URL-escaped. The mac is hashed unescaped but
                            ' sent escaped, and the other values go into the query as they are.
                            Res = "http://partners.trinity-tv.net/partners/user/deletedevice?requestid=" & RequestID & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & UID & "&mac=" & Uri.EscapeDataString(MyCommand(4)) & "&uuid=" & Uri.EscapeDataString(MyCommand(3)) & "&hash=" & Hash
                        ElseIf ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                            Hash = GenerateMD5_UTF8(RequestID & MyParams.Sweet_PartnerID & UID & MyCommand(4) & MyParams.Sweet_Salt).ToLower
                            Res = "http://partners.trinity-tv.net/partners/user/deletedevice?requestid=" & RequestID & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & UID & "&mac=" & Uri.EscapeDataString(MyCommand(4)) & "&uuid=" & Uri.EscapeDataString(MyCommand(3)) & "&hash=" & Hash
                        End If

                        Dim JSR As Dictionary(Of Object, Object)
                        Try
                            Res2 = WC.DownloadMyString(Res, 10000)
                            ' Trim, TrimStart and TrimEnd remove surrounding whitespace plus every
                            ' leading [ and trailing ]. That way a one-element array such as
                            ' [{"result":"success"}] deserialises as the single object
                            ' {"result":"success"}.
                            JSR = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res2.Trim().TrimStart("["c).TrimEnd("]"c))
                        Finally
                            WC.Dispose()
                            WC = Nothing
                        End Try

                        ' An answer without a result key sends Unknown error! to the terminal and
                        ' reports the URL, the raw answer and the login to the hub.
                        If JSR.ContainsKey("result") Then
                            If JSR("result") = "success" Then
                                ' The success reply is WAITER, Chr(1), the echoed id, Chr(1), then
                                ' True converted to text.
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True, True, Nothing, Nothing)
                            Else
                                ' Any other result value is passed to the terminal verbatim, and
                                ' the full URL, raw answer and login are reported to the action
                                ' hub under the service name chosen above.
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & JSR("result"), True, Nothing, Nothing)
                                SendToActionHub(SActName,
                                                MyCommand(0),
                                                "URL: " & Res & NewLineConst &
                                                "Ret: " & Res2 & NewLineConst &
                                                "Usr: " & Usr)
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True, Nothing, Nothing)
                            SendToActionHub(SActName,
                                                MyCommand(0),
                                                "URL: " & Res & NewLineConst &
                                                "Ret: " & Res2 & NewLineConst &
                                                "Usr: " & Usr)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a failed download or an answer that cannot be parsed as a
            ' dictionary, replies WAITER_BAD with False and is logged.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the removal handler field for field, using ADD_ command names and the autorizedevice
    ''' path; the signing, bracket stripping and reply format are the same.
    ''' </summary>
    Friend Sub Waiter_ADD_TRINITY_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Dim Res As String = ""
        Dim Res2 As String = ""
        Dim Usr As String = ""
        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "ADD_TRINITY_DEVICES" Then
            ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "ADD_SWEET_DEVICES" Then
            ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
        End If
        Dim SActName = If(ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, "trinity", "Sweet")
        Try
            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(C) Then
                If C.CheckPermission(CashierPermission.EditClient) Then
                    Dim U = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1) 'USERS(UI)
                    If Not IsNothing(U) Then
                        Usr = U.Autorize.Login
                        Dim WC As New MyWebClient
                        Try
                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                        Catch ex As Exception
                        End Try

                        ' As in removal, this Long is shared by the hash and the query string so
                        ' both carry identical digits.
                        Dim RequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                        Dim UID = U.Autorize.ShortGUID2
                        Dim Hash = ""
                        If ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                            ' Signed from requestid, partner id, local id and raw mac followed by
                            ' the salt, with the MD5 text lowercased; the uuid in MyCommand(3)
                            ' travels in the query only.
                            Hash = GenerateMD5_UTF8(RequestID & MyParams.TrinitY_PartnerID & UID & MyCommand(4) & MyParams.TrinitY_Salt).ToLower
                            Res = "http://partners.trinity-tv.net/partners/user/autorizedevice?requestid=" & RequestID & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & UID & "&mac=" & Uri.EscapeDataString(MyCommand(4)) & "&uuid=" & Uri.EscapeDataString(MyCommand(3)) & "&hash=" & Hash
                        ElseIf ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                            Hash = GenerateMD5_UTF8(RequestID & MyParams.Sweet_PartnerID & UID & MyCommand(4) & MyParams.Sweet_Salt).ToLower
                            Res = "http://partners.trinity-tv.net/partners/user/autorizedevice?requestid=" & RequestID & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & UID & "&mac=" & Uri.EscapeDataString(MyCommand(4)) & "&uuid=" & Uri.EscapeDataString(MyCommand(3)) & "&hash=" & Hash
                        End If

                        Dim JSR As Dictionary(Of Object, Object)
                        Try
                            Res2 = WC.DownloadMyString(Res, 10000)
                            ' Bracket stripping lets an array-wrapped single object parse as a
                            ' dictionary.
                            JSR = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res2.Trim().TrimStart("["c).TrimEnd("]"c))
                        Finally
                            WC.Dispose()
                            WC = Nothing
                        End Try

                        If JSR.ContainsKey("result") Then
                            If JSR("result") = "success" Then
                                ' CStr(True) yields the same wire text, True, that the removal
                                ' handler sends.
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & CStr(True), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & JSR("result"), True, Nothing, Nothing)
                                SendToActionHub(SActName,
                                                MyCommand(0),
                                                "URL: " & Res & NewLineConst &
                                                "Ret: " & Res2 & NewLineConst &
                                                "Usr: " & Usr)
                            End If
                        Else
                            ' The hub report carries the exact URL and raw answer, so the signed
                            ' request can be compared with what the service returned.
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True, Nothing, Nothing)
                            SendToActionHub(SActName,
                                                MyCommand(0),
                                                "URL: " & Res & NewLineConst &
                                                "Ret: " & Res2 & NewLineConst &
                                                "Usr: " & Usr)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Connectivity check that requires Administration rather than EditClient. It requests the
    ''' subscriber list, signed only with requestid, partner id and salt, and reports whether the
    ''' result is success; MyCommand needs only the command name and the echoed id.
    ''' </summary>
    Friend Sub Waiter_TEST_TRINITY(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(C) Then
                If C.CheckPermission(CashierPermission.Administration) Then
                    Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
                    If MyCommand(0) = "TEST_TRINITY" Then
                        ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY
                    ElseIf MyCommand(0) = "TEST_SWEET" Then
                        ServiceType = MikroBILL.Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV
                    End If
                    Dim SActName = If(ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, "trinity", "Sweet")
                    ' The client is created before the TLS setting and the URL, and is disposed in
                    ' the Finally of the later Try.
                    Dim WC As New MyWebClient
                    Try
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                    Catch ex As Exception
                    End Try

                    Dim RequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                    Dim Hash = ""
                    Dim Answer = ""
                    If ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                        ' Example: requestid 7654321 and partner P hash 7654321P followed by the
                        ' salt, lowercased, with no user-specific part.
                        Hash = GenerateMD5_UTF8(RequestID & MyParams.TrinitY_PartnerID & MyParams.TrinitY_Salt).ToLower
                        Answer = "http://partners.trinity-tv.net/partners/user/subscriberlist?requestid=" & RequestID & "&partnerid=" & MyParams.TrinitY_PartnerID & "&hash=" & Hash
                    ElseIf ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                        Hash = GenerateMD5_UTF8(RequestID & MyParams.Sweet_PartnerID & MyParams.Sweet_Salt).ToLower
                        Answer = "http://partners.trinity-tv.net/partners/user/subscriberlist?requestid=" & RequestID & "&partnerid=" & MyParams.Sweet_PartnerID & "&hash=" & Hash
                    End If

                    Try
                    ' Download and parse sit inside the Try so that the client is disposed in
                    ' Finally even when either one throws.
                    Dim Ret As String = WC.DownloadMyString(Answer, 10000)
                    Dim JSR = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret.Trim().TrimStart("["c).TrimEnd("]"c))
                    If JSR.ContainsKey("result") Then
                        If JSR("result") = "success" Then
                            WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & CStr(True), True, Nothing, Nothing)
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & JSR("result"), True, Nothing, Nothing)
                            ' The hub is notified only when the lowercased raw answer nowhere
                            ' contains "success" in quotes, so a non-success result whose body
                            ' still has that quoted word elsewhere is not reported.
                            If Not Ret.ToLower().Contains("""success""") Then
                                SendToActionHub(SActName,
                                    MyCommand(0),
                                    "URL: " & Answer & NewLineConst &
                                    "Ret: " & Ret & NewLineConst)
                            End If
                        End If
                    Else
                        ' A missing result key is answered with Unknown error! and, unlike in the
                        ' device handlers, is not reported to the hub.
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True, Nothing, Nothing)
                    End If

                    Finally
                    WC.Dispose()
                    WC = Nothing
                    End Try
                End If
            End If
        Catch ex As Exception
            ' Here the exception message itself goes to the terminal instead of False.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the address and mac of an existing portal terminal, selected by its id, through a
    ''' JSON-RPC update on the terminal table.
    ''' </summary>
    Friend Sub Waiter_EDIT_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        ' 0 - Command
        ' 1 - MDID
        ' 2 - UID
        ' 3 - Subscriber_ID
        ' 4 - Terminal ID
        ' 5 - inet_addr
        ' 6 - mac_addr
        Dim URL = ""
        Dim Arg = ""
        Dim Token = ""
        Dim Res = ""
        Dim Usr = ""
        Try
            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(C) Then
                If C.CheckPermission(CashierPermission.EditClient) Then
                    Dim U = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)  'USERS(UI)
                    If Not IsNothing(U) Then
                        Usr = U.Autorize.Login
                        ' A non-numeric subscriber id ends the method without any reply.
                        If IsNumeric(MyCommand(3)) Then
                            URL = MyParams.IPTVPORTAL_Host.Trim().TrimEnd("/"c) & "/api/jsonsql/"
                            If Not URL.ToLower.StartsWith("http") Then URL = "http://" & URL
                            ' On a false return the terminal gets False, and the contents of Token
                            ' together with the login are reported to the hub.
                            If GetIPTVPORTALtoken({MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) Then
                                ' The subscriber id is stored on the user's billing record before
                                ' the request is sent, whatever the outcome of that request.
                                U.Billing.IPTVPORTAL_UserID = MyCommand(3)
                                Dim PW As String() = {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                                ' For an id of zero or less no request is sent, yet the success
                                ' reply below still goes out.
                                If U.Billing.IPTVPORTAL_UserID > 0 Then
                                    ' The terminal id passes through Val and then CLng, so 12abc
                                    ' becomes 12, and text with no leading digits becomes 0.
                                    ' Address and mac go through EscapeString before being placed
                                    ' inside JSON string quotes.
                                    Arg = "{""jsonrpc"":""2.0"",""id"":3,""method"":""update"",""params"":{""table"":""terminal"",""set"":{""inet_addr"":""" & EscapeString(MyCommand(5)) & """,""mac_addr"":""" & EscapeString(MyCommand(6)) & """},""where"": {""eq"": [""id""," & CLng(Val(MyCommand(4))) & "]}}}"
                                    If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Out: " & Arg, False)
                                    ' Posts the JSON body with the header name and value pair held
                                    ' in PW.
                                    Res = POSTWebRequest(URL, Arg, PW, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                    If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Ret: " & Res, False)
                                    ' The answer counts as failed only when it has an error key.
                                    ' Its message field is both reported to the hub and sent to
                                    ' the terminal, and the method exits before the success reply.
                                    Dim JSR = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res)
                                    If JSR.ContainsKey("error") Then
                                        SendToActionHub("IPTVPORTAL3",
                                        MyCommand(0),
                                        "URL: " & URL & NewLineConst &
                                        "Arg: " & Arg & NewLineConst &
                                        "Ret: " & JSR("error")("message") & NewLineConst &
                                        "Usr: " & U.Autorize.Login)
                                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & JSR("error")("message"), False, Nothing, Nothing)
                                        Exit Sub
                                    End If
                                End If
                                ' The success reply carries only WAITER and the echoed id, with no
                                ' third field.
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
                                SendToActionHub("IPTVPORTAL3",
                                        MyCommand(0),
                                        Token & NewLineConst &
                                        "Usr: " & Usr)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions reply with False; unlike most success replies, this one is sent with the
            ' Send flag set to False.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), False, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new terminal for the subscriber with a JSON-RPC insert into the terminal table.
    ''' Field 4 is the address and field 5 the mac, and there is no terminal id field.
    ''' </summary>
    Friend Sub Waiter_ADD_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        ' 0 - IPTVPORTAL_ADD_DEVICE
        ' 1 - MDID
        ' 2 - UID
        ' 3 - Subscriber_ID
        ' 4 - inet_addr
        ' 5 - mac_addr
        Dim URL = ""
        Dim Arg = ""
        Dim Token = ""
        Dim Res = ""
        Dim Usr = ""
        Try
            Dim C As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(C) Then
                If C.CheckPermission(CashierPermission.EditClient) Then
                    Dim U = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)  'USERS(UI)
                    If Not IsNothing(U) Then
                        Usr = U.Autorize.Login
                        If IsNumeric(MyCommand(3)) Then
                            URL = MyParams.IPTVPORTAL_Host.Trim().TrimEnd("/"c) & "/api/jsonsql/"
                            If Not URL.ToLower.StartsWith("http") Then URL = "http://" & URL
                            If GetIPTVPORTALtoken({MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) Then
                                ' As in the edit handler, the id is stored on the billing record
                                ' first and then drives both the zero check and the inserted
                                ' subscriber_id.
                                U.Billing.IPTVPORTAL_UserID = MyCommand(3)
                                Dim PW As String() = {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                                If U.Billing.IPTVPORTAL_UserID > 0 Then
                                    ' The subscriber id is written unquoted as a number, while
                                    ' address and mac are escaped strings. With subscriber 42, the
                                    ' values array becomes 42 followed by the two quoted texts.
                                    Arg = "{""jsonrpc"":""2.0"",""id"":3,""method"":""insert"",""params"":{""into"":""terminal"",""columns"":[""subscriber_id"",""inet_addr"",""mac_addr""],""values"":[" & U.Billing.IPTVPORTAL_UserID & ",""" & EscapeString(MyCommand(4)) & """,""" & EscapeString(MyCommand(5)) & """]}}"
                                    If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Out: " & Arg, False)
                                    Res = POSTWebRequest(URL, Arg, PW, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                    If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Ret: " & Res, False)
                                    ' The answer must deserialise as a JSON object, otherwise the
                                    ' exception path replies False; an error key routes to the hub
                                    ' report and an early exit.
                                    Dim JSR = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res)
                                    If JSR.ContainsKey("error") Then
                                        SendToActionHub("IPTVPORTAL3",
                                        MyCommand(0),
                                        "URL: " & URL & NewLineConst &
                                        "Arg: " & Arg & NewLineConst &
                                        "Ret: " & JSR("error")("message") & NewLineConst &
                                        "Usr: " & U.Autorize.Login)
                                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & JSR("error")("message"), False, Nothing, Nothing)
                                        Exit Sub
                                    End If
                                End If
                                ' Reached both after an answer without an error key and when the
                                ' stored subscriber id is not positive.
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), True, Nothing, Nothing)
                                SendToActionHub("IPTVPORTAL3",
                                        MyCommand(0),
                                        Token & NewLineConst &
                                        "Usr: " & Usr)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & CStr(False), False, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Module
End Namespace
