' Handles terminal commands that add or remove a subscriber's devices on a partner TV service,
' check the partner credentials, and create or update terminals on an IPTVPORTAL host through
' JSON-RPC. Every handler reads its arguments from the MyCommand array, first checks the calling
' cashier's permission, then builds a request, parses the JSON reply and answers the terminal
' through WBG.Send. Each reply echoes MyCommand(1) so the terminal can match it to its request.
' Success is sent as "WAITER" and failure as "WAITER_BAD" with Chr(1) separators. Partner
' rejections and unreadable replies are also sent to SendToActionHub with the URL and raw reply
' for follow-up.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports ZentaLia.Settings.CustomServiceInfo

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Expects MyCommand to hold the command name at 0, the reply tag at 1, the user's short GUID
    ''' at 2, the device uuid at 3 and the device MAC at 4.
    ''' </summary>
    Friend Sub Waiter_REMOVE_TRINITY_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MyURL As String = "", MyRET As String = "", MyUSR As String = ""

        ' The command name picks the partner; an unrecognised name leaves the -1 placeholder, and
        ' ActionHub then falls into the "Sweet" branch because only TrinitY maps to "trinity".
        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "REMOVE_TRINITY_DEVICES" Then
            ServiceType = ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "REMOVE_SWEET_DEVICES" Then
            ServiceType = ServiceTypeInfo.SweetTV
        End If
        Dim ActionHub As String = If(ServiceType = ServiceTypeInfo.TrinitY, "trinity", "Sweet")

        Try
            Dim CurrentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            ' With no cashier or no EditClient permission, the handler returns without sending any
            ' reply to the terminal.
            If IsNothing(CurrentCashier) Then Return
            If CurrentCashier.CheckPermission(CashierPermission.EditClient) = False Then Return

            ' Implicit String to Long conversion; a non-numeric value throws here and is answered
            ' by the outer Catch with "WAITER_BAD".
            Dim UserSHGUID As Long = MyCommand(2)
            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(UserSHGUID, 0, Nothing, -1)

            ' An unknown user is answered with "False" as the error text. The login is kept only
            ' so later action-hub reports can name the user.
            If IsNothing(MyUser) Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                Return
            Else
                MyUSR = MyUser.Autorize.Login
            End If

            Dim WC As Core_Base.MyWebClient = New MyWebClient()

            ' The protocol flags are combined with Or so TLS 1.2, 1.1 and 1.0 are all allowed; a
            ' runtime that rejects the setting throws, and the empty Catch ignores that so the
            ' request still goes ahead.
            Try : Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls : Catch ex As Exception : End Try

            ' The random digit string is converted to Long, so a leading zero would be lost (for
            ' example "0123456" becomes 123456); the hash and the URL both use this converted
            ' value, so they still agree.
            Dim RandomRequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim PartnerID As Integer = MyUser.Autorize.ShortGUID2
            Dim MyHash As String = ""

            If ServiceType = ServiceTypeInfo.TrinitY Then
                ' The signature is the lower-case MD5 of request id, partner id, local user id,
                ' MAC and salt joined without separators, for example "1234567" & "55" & "900" &
                ' "AA:BB" & salt. The same order must be used on both sides, so changing it breaks
                ' the hash check.
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.TrinitY_PartnerID & PartnerID & MyCommand(4) & MyParams.TrinitY_Salt).ToLower()
                ' MAC and uuid are URL-escaped, and a Nothing value becomes an empty parameter.
                ' The hash itself is built from the raw, unescaped MAC.
                MyURL = "http://partners.trinity-tv.net/partners/user/deletedevice?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & PartnerID & "&mac=" & Uri.EscapeDataString(If(MyCommand(4), "")) & "&uuid=" & Uri.EscapeDataString(If(MyCommand(3), "")) & "&hash=" & MyHash
            ElseIf ServiceType = ServiceTypeInfo.SweetTV Then
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.Sweet_PartnerID & PartnerID & MyCommand(4) & MyParams.Sweet_Salt).ToLower()
                MyURL = "http://partners.trinity-tv.net/partners/user/deletedevice?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & PartnerID & "&mac=" & Uri.EscapeDataString(If(MyCommand(4), "")) & "&uuid=" & Uri.EscapeDataString(If(MyCommand(3), "")) & "&hash=" & MyHash
            End If

            Dim myJson As Dictionary(Of Object, Object)
            Try
                ' The second argument is a 10000 timeout passed to DownloadMyString. A failed
                ' download throws, but the Finally still disposes the client before the outer
                ' Catch replies.
                MyRET = WC.DownloadMyString(MyURL, 10000)

                ' Whitespace and a surrounding [ ] are stripped so a reply wrapped in a
                ' one-element array, such as [{"result":"success"}], parses as a single object.
                myJson = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MyRET.Trim().TrimStart("[").TrimEnd("]"))
            Finally
                WC.Dispose()
                WC = Nothing
            End Try

            ' Only the exact value "success" counts as success. Any other result value is passed
            ' on to the terminal as the error text, while a reply with no "result" key is answered
            ' with "Unknown error!".
            If myJson.ContainsKey("result") = True Then
                If myJson("result") = "success" Then
                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True, True)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & myJson("result"), True)
                    SendToActionHub(ActionHub, MyCommand(0), "URL: " & MyURL & NewLineConst & "Ret: " & MyRET & NewLineConst & "Usr: " & MyUSR)
                End If
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True)
                SendToActionHub(ActionHub, MyCommand(0), "URL: " & MyURL & NewLineConst & "Ret: " & MyRET & NewLineConst & "Usr: " & MyUSR)
            End If

        Catch ex As Exception
            ' Any exception, including a failed parse or conversion, is answered with "False" and
            ' written to the error log.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the removal handler, with the same MyCommand layout and signature, but calls the
    ''' autorizedevice endpoint to register the device instead of deleting it.
    ''' </summary>
    Friend Sub Waiter_ADD_TRINITY_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MyURL As String = "", MyRET As String = "", MyUSR As String = ""

        Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "ADD_TRINITY_DEVICES" Then
            ServiceType = ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "ADD_SWEET_DEVICES" Then
            ServiceType = ServiceTypeInfo.SweetTV
        End If
        Dim ActionHub As String = If(ServiceType = ServiceTypeInfo.TrinitY, "trinity", "Sweet")

        Try
            Dim CurrentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CurrentCashier) Then Return
            If CurrentCashier.CheckPermission(CashierPermission.EditClient) = False Then Return

            Dim UserSHGUID As Long = MyCommand(2)
            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(UserSHGUID, 0, Nothing, -1)

            If IsNothing(MyUser) Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                Return
            Else
                MyUSR = MyUser.Autorize.Login
            End If

            Dim WC As Core_Base.MyWebClient = New MyWebClient()

            Try : Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls : Catch ex As Exception : End Try

            Dim RandomRequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim PartnerID As Integer = MyUser.Autorize.ShortGUID2
            Dim MyHash As String = ""

            If ServiceType = ServiceTypeInfo.TrinitY Then
                ' The hash uses the same field order as the removal request: request id, partner
                ' id, local id, MAC, then salt.
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.TrinitY_PartnerID & PartnerID & MyCommand(4) & MyParams.TrinitY_Salt).ToLower()
                MyURL = "http://partners.trinity-tv.net/partners/user/autorizedevice?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & PartnerID & "&mac=" & Uri.EscapeDataString(If(MyCommand(4), "")) & "&uuid=" & Uri.EscapeDataString(If(MyCommand(3), "")) & "&hash=" & MyHash
            ElseIf ServiceType = ServiceTypeInfo.SweetTV Then
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.Sweet_PartnerID & PartnerID & MyCommand(4) & MyParams.Sweet_Salt).ToLower()
                MyURL = "http://partners.trinity-tv.net/partners/user/autorizedevice?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & PartnerID & "&mac=" & Uri.EscapeDataString(If(MyCommand(4), "")) & "&uuid=" & Uri.EscapeDataString(If(MyCommand(3), "")) & "&hash=" & MyHash
            End If

            Dim myJson As Dictionary(Of Object, Object)
            Try
                ' The download timeout and the cleanup in Finally work the same way as in the
                ' removal handler.
                MyRET = WC.DownloadMyString(MyURL, 10000)

                ' Any surrounding array brackets are removed before parsing, the same as in the
                ' removal handler.
                myJson = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MyRET.Trim().TrimStart("[").TrimEnd("]"))
            Finally
                WC.Dispose()
                WC = Nothing
            End Try

            ' A success or failure reply and an action-hub report are produced just as in the
            ' removal handler.
            If myJson.ContainsKey("result") = True Then
                If myJson("result") = "success" Then
                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True, True)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & myJson("result"), True)
                    SendToActionHub(ActionHub, MyCommand(0), "URL: " & MyURL & NewLineConst & "Ret: " & MyRET & NewLineConst & "Usr: " & MyUSR)
                End If
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True)
                SendToActionHub(ActionHub, MyCommand(0), "URL: " & MyURL & NewLineConst & "Ret: " & MyRET & NewLineConst & "Usr: " & MyUSR)
            End If

        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
            ' Differs from the other handlers only in passing False as the second flag to
            ' ErrorToLog.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the partner credentials by requesting the subscriber list. Only MyCommand(0) and
    ''' MyCommand(1) are used, and the check needs Administration permission rather than EditClient.
    ''' </summary>
    Friend Sub Waiter_TEST_TRINITY(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim CurrentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CurrentCashier) Then Return
            If CurrentCashier.CheckPermission(CashierPermission.Administration) = False Then Return

            Dim ServiceType As Settings.CustomServiceInfo.ServiceTypeInfo = -1
            If MyCommand(0) = "TEST_TRINITY" Then
                ServiceType = ServiceTypeInfo.TrinitY
            ElseIf MyCommand(0) = "TEST_SWEET" Then
                ServiceType = ServiceTypeInfo.SweetTV
            End If
            Dim ActionHub As String = If(ServiceType = ServiceTypeInfo.TrinitY, "trinity", "Sweet")

            Dim WC As Core_Base.MyWebClient = New MyWebClient()

            Try : Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls : Catch ex As Exception : End Try

            Dim RandomRequestID As Long = GetRandomString(7, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

            Dim MyHash As String = ""
            Dim MyURL As String = ""

            If ServiceType = ServiceTypeInfo.TrinitY Then
                ' No user or device is involved, so the signature covers only request id, partner
                ' id and salt.
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.TrinitY_PartnerID & MyParams.TrinitY_Salt).ToLower()
                MyURL = "http://partners.trinity-tv.net/partners/user/subscriberlist?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.TrinitY_PartnerID & "&hash=" & MyHash
            ElseIf ServiceType = ServiceTypeInfo.SweetTV Then
                MyHash = GenerateMD5_UTF8(RandomRequestID.ToString() & MyParams.Sweet_PartnerID & MyParams.Sweet_Salt).ToLower()
                MyURL = "http://partners.trinity-tv.net/partners/user/subscriberlist?requestid=" & RandomRequestID.ToString() & "&partnerid=" & MyParams.Sweet_PartnerID & "&hash=" & MyHash
            End If

            Dim MyRET As String
            Dim myJson As Dictionary(Of Object, Object)
            Try
                MyRET = WC.DownloadMyString(MyURL, 10000)
                ' The downloaded list itself is ignored; only the "result" field of the parsed
                ' object decides the reply.
                myJson = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MyRET.Trim().TrimStart("[").TrimEnd("]"))
            Finally
                WC.Dispose()
                WC = Nothing
            End Try

            If myJson.ContainsKey("result") = True Then
                If myJson("result") = "success" Then
                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & True, True)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & myJson("result"), True)
                    ' A failed result is reported to the action hub only when the raw reply,
                    ' ignoring case, nowhere contains the quoted word "success".
                    If MyRET.ToLower().Contains("""success""") = False Then
                        SendToActionHub(ActionHub, MyCommand(0), "URL: " & MyURL & NewLineConst & "Ret: " & MyRET & NewLineConst)
                    End If
                End If
            Else
                ' A reply with no "result" key is answered with "Unknown error!" and, unlike the
                ' device handlers, is not reported to the action hub.
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown error!", True)
            End If

        Catch ex As Exception
            ' Here the exception message itself is sent back as the error text rather than
            ' "False".
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message, True)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing portal terminal. MyCommand holds the portal user id at 3, the terminal
    ''' id at 4, the IP address at 5 and the MAC at 6.
    ''' </summary>
    Friend Sub Waiter_EDIT_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MyURL As String = "", MyARG As String = "", MyRES As String = "", MyUSR As String = "", MyRET As String = ""

        Try
            Dim CurrentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CurrentCashier) Then Return
            If CurrentCashier.CheckPermission(CashierPermission.EditClient) = False Then Return

            Dim UserSHGUID As Long = MyCommand(2)
            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(UserSHGUID, 0, Nothing, -1)

            ' An unknown user ends the handler with no reply to the terminal.
            If IsNothing(MyUser) Then
                Return
            Else
                MyUSR = MyUser.Autorize.Login
            End If

            ' A non-numeric portal user id also ends the handler silently, with no reply and no
            ' action-hub report.
            If IsNumeric(MyCommand(3)) = True Then
                MyURL = MyParams.IPTVPORTAL_Host.Trim().TrimEnd("/") & "/api/jsonsql/"

                If MyURL.ToLower().StartsWith("http") = False Then MyURL = "http://" & MyURL

                If GetIPTVPORTALtoken({MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, MyRES) = True Then
                    ' The portal user id is stored on the user's billing record before the update
                    ' is sent, so it stays set even if the portal then returns an error.
                    MyUser.Billing.IPTVPORTAL_UserID = MyCommand(3)

                    ' The session id is read after the token call, so the header carries whatever
                    ' value MyParams holds at that point.
                    Dim postHeaders As String() = {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}

                    ' When the stored id is zero or negative, no request is sent and the terminal
                    ' still receives a plain "WAITER" reply.
                    If MyUser.Billing.IPTVPORTAL_UserID > 0 Then
                        ' Only an optionally signed integer is used as the terminal id; anything
                        ' else becomes the JSON literal null, for example "42" gives ["id",42] and
                        ' "x7" gives ["id",null].
                        Dim TerminalID As String = If(MyCommand(4) IsNot Nothing AndAlso Regex.IsMatch(MyCommand(4), "^-?[0-9]+$"), MyCommand(4), "null")

                        ' Builds a JSON-RPC update that sets the IP address and MAC on the
                        ' terminal row whose id matches. Both values pass through EscapeString
                        ' before being placed inside the JSON strings.
                        MyARG = "{""jsonrpc"":""2.0"",""id"":3,""method"":""update""," & _
                                     """params"":{""table"":""terminal"",""set"":" & _
                                     "{""inet_addr"":""" & EscapeString(MyCommand(5)) & """," & _
                                     """mac_addr"":""" & EscapeString(MyCommand(6)) & """}," & _
                                     """where"": {""eq"": [""id""," & TerminalID & "]}}}"

                        ' Debug logging of the outgoing request and of the reply happens only when
                        ' IPTVPORTAL_Logs is enabled.
                        If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Out: " & MyARG, False)

                        MyRET = POSTWebRequest(MyURL, MyARG, postHeaders, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Ret: " & MyRET, False)

                        ' The reply is parsed without stripping brackets, so it is expected to be
                        ' a single JSON object.
                        Dim rpcRES As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MyRET)

                        ' A JSON-RPC error object carries its text under "message"; that text goes
                        ' both to the action hub and back to the terminal. A reply without "error"
                        ' counts as success.
                        If rpcRES.ContainsKey("error") = True Then
                            SendToActionHub("IPTVPORTAL3", MyCommand(0), "URL: " & MyURL & NewLineConst & "Arg: " & MyARG & NewLineConst & "Ret: " & rpcRES("error")("message") & NewLineConst & "Usr: " & MyUser.Autorize.Login)
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & rpcRES("error")("message"), False)
                            Return
                        End If
                    End If

                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True)
                Else
                    ' When no token is obtained, the terminal receives "False" while the action
                    ' hub receives the token error text together with the login.
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                    ' A token failure is reported with the token error text left in MyRES.
                    SendToActionHub("IPTVPORTAL3", MyCommand(0), MyRES & NewLineConst & "Usr: " & MyUSR)
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed parse or conversion, is answered with "False" and
            ' logged.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new portal terminal for the subscriber. MyCommand holds the portal user id at 3,
    ''' the IP address at 4 and the MAC at 5.
    ''' </summary>
    Friend Sub Waiter_ADD_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MyURL As String = "", MyARG As String = "", MyRES As String = "", MyUSR As String = "", MyRET As String = ""

        Try
            Dim CurrentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(CurrentCashier) Then Return
            If CurrentCashier.CheckPermission(CashierPermission.EditClient) = False Then Return

            Dim UserSHGUID As Long = MyCommand(2)
            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(UserSHGUID, 0, Nothing, -1)

            If IsNothing(MyUser) Then
                Return
            Else
                MyUSR = MyUser.Autorize.Login
            End If

            ' As in the edit handler, a non-numeric portal user id ends the call with no reply.
            If IsNumeric(MyCommand(3)) = True Then
                MyURL = MyParams.IPTVPORTAL_Host.Trim().TrimEnd("/") & "/api/jsonsql/"

                If MyURL.ToLower().StartsWith("http") = False Then MyURL = "http://" & MyURL

                If GetIPTVPORTALtoken({MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, MyRES) = True Then
                    ' The id is stored on the user's billing record before the insert, so it stays
                    ' set even if the insert fails.
                    MyUser.Billing.IPTVPORTAL_UserID = MyCommand(3)

                    Dim postHeaders As String() = {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}

                    If MyUser.Billing.IPTVPORTAL_UserID > 0 Then
                        ' Builds a JSON-RPC insert into the terminal table with subscriber_id,
                        ' inet_addr and mac_addr. The numeric user id is written unquoted, while
                        ' both addresses are escaped and quoted.
                        MyARG = "{""jsonrpc"":""2.0"",""id"":3,""method"":""insert""," & _
                                ("""params"":{""into"":""terminal"",""columns"":[""subscriber_id"",""inet_addr"",""mac_addr""]," & _
                                """values"":[" & MyUser.Billing.IPTVPORTAL_UserID & ",""" & EscapeString(MyCommand(4)) & """,""" & EscapeString(MyCommand(5)) & """]}}")

                        If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Out: " & MyARG, False)

                        MyRET = POSTWebRequest(MyURL, MyARG, postHeaders, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Ret: " & MyRET, False)

                        Dim rpcRES As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(MyRET)

                        ' The portal's error message is sent to the terminal and reported with the
                        ' request body; without an "error" key the insert counts as successful.
                        If rpcRES.ContainsKey("error") = True Then
                            SendToActionHub("IPTVPORTAL3", MyCommand(0), "URL: " & MyURL & NewLineConst & "Arg: " & MyARG & NewLineConst & "Ret: " & rpcRES("error")("message") & NewLineConst & "Usr: " & MyUser.Autorize.Login)
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & rpcRES("error")("message"), False)
                            Return
                        End If
                    End If

                    ' This success reply is also reached when the stored user id is not positive
                    ' and nothing was inserted.
                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                    ' On a token failure the action hub receives the token error text left in
                    ' MyRES together with the user's login.
                    SendToActionHub("IPTVPORTAL3", MyCommand(0), MyRES & NewLineConst & "Usr: " & MyUSR)
                End If
            End If

        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, False)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Module
End Namespace
