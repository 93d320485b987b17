Imports MikroBILL.Core_Base
Imports MySqlConnector
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports System.Text
Imports System.Security.Cryptography
Imports Renci.SshNet
Imports OpenPop.Mime
Imports System.Net
Imports System.Net.Mail

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Waiter_REMOVE_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim ret As String = ""
        Dim MyHost As String = ""
        Dim MyQuery As String = ""
        Dim UsrLogin As String = ""
        Dim Token As String = ""
        Try
            Dim Parent As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Parent) = False Then
                If Parent.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                    If IsNothing(usr) = False Then
                        UsrLogin = usr.Autorize.Login
                        If IsNumeric(MyCommand(3)) And IsNumeric(MyCommand(4)) Then
                            MyHost = MyParams.IPTVPORTAL_Host.Trim.TrimEnd("/"c) & "/api/jsonsql/"
                            If MyHost.ToLower.StartsWith("http") = False Then MyHost = "http://" & MyHost
                            If GetIPTVPORTALtoken(New String() {MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) = True Then
                                usr.Billing.IPTVPORTAL_UserID = CInt(MyCommand(3))
                                Dim Headers() As String = New String() {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                                If usr.Billing.IPTVPORTAL_UserID > 0 Then
                                    MyQuery = "{""jsonrpc"":""2.0"",""id"":2,""method"":""delete"",""params"":{" &
                                    """from"":""terminal""," &
                                    """where"":{" &
                                    """eq"":[""id""," & MyCommand(4) & "]" &
                                    "}}}"
                                    If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Out: " & MyQuery, False)
                                    ret = POSTWebRequest(MyHost, MyQuery, Headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                    If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Ret: " & ret, False)
                                    Dim retJobj As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
                                    If retJobj.ContainsKey("error") Then
                                        SendToActionHub("IPTVPORTAL3", MyCommand(0), "URL: " & MyHost & NewLineConst &
                                                        "Arg: " & MyQuery & NewLineConst &
                                                        "Ret: " & retJobj("error")("message") & NewLineConst &
                                                        "Usr: " & usr.Autorize.Login)
                                    End If
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                                SendToActionHub("IPTVPORTAL3", "REMOVE_IPTVPORTAL_DEVICES", Token & NewLineConst & "Usr: " & UsrLogin)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", "REMOVE_IPTVPORTAL_DEVICES", "URL: " & MyHost & NewLineConst &
                            "Ret: " & ex.Message & NewLineConst &
                            "Usr: " & UsrLogin)
        End Try
    End Sub
    Friend Sub Waiter_GET_IPTVPORTAL_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim MyHost As String = ""
        Dim ret As String = ""
        Dim MyQuery As String = ""
        Dim UsrLogin As String = ""
        Dim Token As String = ""
        Try
            Dim Parent As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Parent) = False Then
                If Parent.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                    If IsNothing(usr) = False Then
                        UsrLogin = usr.Autorize.Login
                        If IsNumeric(MyCommand(3)) Then
                            MyHost = MyParams.IPTVPORTAL_Host.Trim.TrimEnd("/"c) & "/api/jsonsql/"
                            If MyHost.ToLower.StartsWith("http") = False Then MyHost = "http://" & MyHost
                            If GetIPTVPORTALtoken(New String() {MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) = True Then
                                Dim Headers() As String = New String() {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                                usr.Billing.IPTVPORTAL_UserID = MyCommand(3)
                                MyQuery = "{""jsonrpc"":""2.0"",""id"":2,""method"":""select""," &
                """params"":{" &
                """data"":[""id"",""inet_addr"",""mac_addr""]," &
                """from"":""terminal""," &
                """where"":{" &
                """eq"":[""subscriber_id"",""" & usr.Billing.IPTVPORTAL_UserID & """]" &
                "}}}"
                                If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Out: " & MyQuery, False)
                                ret = POSTWebRequest(MyHost, MyQuery, Headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Ret: " & ret, False)
                                Dim retJobj As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
                                Dim SB As New StringBuilder
                                If retJobj.ContainsKey("result") Then
                                    Dim i As Integer = 0
                                    For Each z In retJobj("result")
                                        AddArgsToString(SB, z(0), z(1), z(2))
                                        i += 1
                                    Next
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & SB.ToString, True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & Token, True, Nothing, Nothing)
                                SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_DEVICES", Token & NewLineConst & "Usr: " & UsrLogin)
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                            SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_DEVICES", "URL: " & MyHost & NewLineConst &
                                            "Ret: " & ret & NewLineConst &
                                            "Usr: " & UsrLogin)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                        SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_DEVICES", "URL: " & MyHost & NewLineConst &
                                        "Ret: " & ret & NewLineConst &
                                        "Usr: " & UsrLogin)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_DEVICES", "URL: " & MyHost & NewLineConst &
                            "Ret: " & ex.Message & NewLineConst &
                            "Usr: " & UsrLogin)
        End Try
    End Sub
    Friend Sub Waiter_SET_IPTVPORTAL_TV_USER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Parent As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(Parent) = False Then
                If Parent.CheckPermission(CashierPermission.Administration) Or Parent.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim usr As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, -1)
                    If IsNothing(usr) = False Then
                        If IsNumeric(MyCommand(2)) Then
                            Dim iptv_user_id As Integer = MyCommand(2)
                            If iptv_user_id < 0 Then iptv_user_id = -1
                            If IsNothing(FindIndexCore.FindUsrIndexFrom_IPTVPORTAL_ID(CInt(MyCommand(2)))) Then
                                usr.Billing.IPTVPORTAL_UserID = MyCommand(2)
                            End If
                            usr.Billing.IPTVPORTAL_UserLogin = MyCommand(3)
                            usr.Billing.IPTVPORTAL_UserPassword = MyCommand(4)
                            UpdateUserInWEB(usr)
                            Dim retstr As String = ""
                            Dim MyHost As String = ""
                            Dim MyQuery As String = ""
                            Dim Token As String = ""
                            Try
                                MyHost = MyParams.IPTVPORTAL_Host.Trim.TrimEnd("/"c) & "/api/jsonsql/"
                                If MyHost.ToLower.StartsWith("http") = False Then MyHost = "http://" & MyHost
                                If GetIPTVPORTALtoken(New String() {MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) = True Then
                                    Dim Headers() As String = New String() {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                                    MyQuery = "{""jsonrpc"":""2.0"",""id"":3," &
                                    """method"":""update""," &
                                    """params"":{" &
                                        """table"":""subscriber""," &
                                        """set"":{" &
                                            """username"":""" & EscapeString(usr.Billing.IPTVPORTAL_UserLogin) & """," &
                                            """password"":""" & EscapeString(usr.Billing.IPTVPORTAL_UserPassword) & """}," &
                                    """where"":{" &
                                    """eq"":[""id"",""" & usr.Billing.IPTVPORTAL_UserID & """]" &
                                    "}}}"
                                    If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Out: " & MyQuery, False)
                                    retstr = POSTWebRequest(MyHost, MyQuery, Headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                    If MyParams.IPTVPORTAL_Logs = True Then WriteToLog("[dbg] IPTVPORTAL Ret: " & retstr, False)
                                    Dim retJobj As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(retstr)
                                    If retJobj.ContainsKey("error") Then
                                        SendToActionHub("IPTVPORTAL3", "SET_IPTVPORTAL_TV_USER_PARAMS", "URL: " & MyHost & NewLineConst &
                                                        "JSON: " & MyQuery & NewLineConst &
                                                        "Ret: " & retstr)
                                    End If
                                Else
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & Token, False, Nothing, Nothing)
                                    SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_TOKEN", Token)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                                SendToActionHub("IPTVPORTAL3", "SET_IPTVPORTAL_TV_USER_PARAMS", "URL: " & MyHost & NewLineConst &
                                                "JSON: " & MyQuery & NewLineConst &
                                                "Ret: " & ex.Message)
                            End Try
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    Friend Sub Waiter_GET_IPTVPORTAL_BUNDLES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim ret As String = ""
        Dim MyHost As String = ""
        Dim MyQuery As String = ""
        Try
            MyHost = MyCommand(2)
            Dim Login As String = MyCommand(3)
            Dim Password As String = MyCommand(4)
            Dim Token As String = ""

            If GetIPTVPORTALtoken(New String() {MyHost, Login, Password}, True, Token) = True Then
                MyHost = MyCommand(2).Trim.TrimEnd("/"c) & "/api/jsonsql/"
                If MyHost.ToLower.StartsWith("http") = False Then MyHost = "http://" & MyHost
                Dim Headers() As String = New String() {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                MyQuery = "{""jsonrpc"":""2.0"",""id"":3,""method"":""select"",""params"":{""data"":[""id"",""name""],""from"":""package""}}"
                ret = POSTWebRequest(MyHost, MyQuery, Headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                Dim retJobj As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
                If retJobj.ContainsKey("result") Then
                    Dim SB As New StringBuilder
                    For Each z In retJobj("result")
                        SB.Append(z(0) & "||" & z(1) & "/\")
                    Next
                    WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & SB.ToString, True, Nothing, Nothing)
                    SB.Clear() : SB = Nothing
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown response: " & ret, True, Nothing, Nothing)
                End If
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & Token, True, Nothing, Nothing)
                SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_TOKEN", Token)
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", "GET_IPTVPORTAL_PACKAGES", "URL: " & MyHost & NewLineConst &
                            "JSON: " & MyQuery & NewLineConst &
                            "Ret: " & ex.Message)
        End Try
    End Sub
    Friend Sub Waiter_TEST_IPTVPORTAL(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim ret As String = ""
        Dim MyHost As String = ""
        Dim MyQuery As String = ""
        Dim UsrLogin As String = ""
        Try
            MyParams.IPTVPORTAL_SessionID = ""
            MyHost = MyCommand(2).Trim.TrimEnd("/"c) & "/api/jsonrpc/"
            If MyHost.ToLower.StartsWith("http") = False Then MyHost = "http://" & MyHost
            Dim Login As String = MyCommand(3)
            Dim Password As String = MyCommand(4)
            MyQuery = "{""jsonrpc"":""2.0"",""id"":1,""method"":""authorize_user"",""params"":{""username"":""" & Login & """,""password"":""" & Password & """}}"
            ret = POSTWebRequest(MyHost, MyQuery, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
            Dim retJobj As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
            If retJobj.ContainsKey("result") Then
                If retJobj("result").ContainsKey("session_id") Then
                    MyParams.IPTVPORTAL_SessionID = retJobj("result")("session_id")
                    WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True, True, Nothing, Nothing)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown response: " & ret, True, Nothing, Nothing)
                End If
            ElseIf retJobj.ContainsKey("error") Then
                If retJobj("error").ContainsKey("message") Then
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & retJobj("error")("message"), True, Nothing, Nothing)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown response: " & ret, True, Nothing, Nothing)
                End If
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown response: " & ret, True, Nothing, Nothing)
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", MyCommand(0), "URL: " & MyHost & NewLineConst &
                            "Ret: " & ret & NewLineConst &
                            "Usr: " & UsrLogin)
        End Try
    End Sub
End Module
End Namespace
