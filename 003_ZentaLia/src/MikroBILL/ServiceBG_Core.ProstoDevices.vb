' Links a billing user to external TV services and fetches that service's devices, playlists or
' activation code for a cashier terminal. Each handler takes the cashier bound to the connected
' terminal, requires the EditClient permission, resolves the user from the short GUID in
' MyCommand(2), stores the external ID from MyCommand(3) on the user's Billing record, calls the
' service and answers through WBG.Send. MyCommand(1) is echoed in every reply so the terminal can
' match it; success replies start with WAITER and failures with WAITER_BAD, fields split by
' ChrW(1). If the terminal has no cashier or the permission is missing, no reply is sent at all.
Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Serves both GET_TRINITY_DEVICES and GET_SWEET_DEVICES: MyCommand(0) picks the service, and
    ''' the reply payload lists each device's mac and uuid pair.
    ''' </summary>
    Friend Sub Waiter_GET_TRINITY_DEVICES(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim URL As String = ""
        Dim resp As String = ""
        Dim MyCashierLogin As String = ""

        ' Starts at -1 so that a command name matching neither branch leaves no service chosen and
        ' URL stays empty.
        Dim MyService As CustomServiceInfo.ServiceTypeInfo = -1
        If MyCommand(0) = "GET_TRINITY_DEVICES" Then
            MyService = CustomServiceInfo.ServiceTypeInfo.TrinitY
        ElseIf MyCommand(0) = "GET_SWEET_DEVICES" Then
            MyService = CustomServiceInfo.ServiceTypeInfo.SweetTV
        End If

        ' Any value other than TrinitY, including the -1 start value, yields "Sweet"; the word
        ' only labels hub reports.
        Dim ServiceWord As String = If(MyService = CustomServiceInfo.ServiceTypeInfo.TrinitY, "trinity", "Sweet")

        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim MyUserIndex As Integer = -1
                    ' CLng throws on a non-numeric short GUID, and the outer catch then answers
                    ' WAITER_BAD. If no user matches, no reply is sent.
                    Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                    If Not IsNothing(MyUser) Then
                        ' Captured before any call that can fail, so that every later hub report
                        ' can name the user.
                        MyCashierLogin = MyUser.Autorize.Login

                        ' A non-numeric external ID skips the request and is reported to the
                        ' terminal and the action hub instead.
                        If IsNumeric(MyCommand(3)) Then
                            ' CLng throws if the random string cannot be read as a number, and the
                            ' outer catch then answers WAITER_BAD.
                            Dim requestid As Long = CLng(GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                            Dim UserID As Integer = MyUser.Autorize.ShortGUID2
                            Dim hash As String = ""
                            ' The external ID is stored on the user before the request is sent, so
                            ' it is kept even if the request later fails.
                            If MyService = CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                                MyUser.Billing.TrinitY_UserID = MyCommand(3)
                                ' The hash is the lowercase MD5 of request ID, partner ID, local
                                ' user ID and salt joined with no separators; for example request
                                ' 1234567, partner 55 and user 900 hash the string "123456755900"
                                ' followed by the salt.
                                hash = GenerateMD5_UTF8(requestid.ToString & MyParams.TrinitY_PartnerID & UserID & MyParams.TrinitY_Salt).ToLower
                                URL = "http://partners.trinity-tv.net/partners/user/devicelist?requestid=" & requestid.ToString & "&partnerid=" & MyParams.TrinitY_PartnerID & "&localid=" & UserID & "&hash=" & hash
                            ElseIf MyService = CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                                MyUser.Billing.Sweet_UserID = MyCommand(3)
                                ' Same scheme as the TrinitY branch, but with the Sweet partner ID
                                ' and salt.
                                hash = GenerateMD5_UTF8(requestid.ToString & MyParams.Sweet_PartnerID & UserID & MyParams.Sweet_Salt).ToLower
                                URL = "http://partners.trinity-tv.net/partners/user/devicelist?requestid=" & requestid.ToString & "&partnerid=" & MyParams.Sweet_PartnerID & "&localid=" & UserID & "&hash=" & hash
                            End If

                            Dim MyWebClient As New MyWebClient()
                            Try
                                ' Sets a process-wide default, so it also applies to every later
                                ' outgoing connection in the process; the empty catch lets the
                                ' request go ahead where the setting is rejected.
                                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls
                            Catch ex As Exception
                            End Try
                            ' Finally disposes the client whether the download returns or throws.
                            Try
                                resp = MyWebClient.DownloadMyString(URL, 10000)
                            Finally
                                MyWebClient.Dispose()
                                MyWebClient = Nothing
                            End Try

                            ' If the body is empty or not a JSON object, deserialization yields
                            ' Nothing or throws, and either way the catch answers WAITER_BAD and
                            ' reports the URL and response.
                            Dim json = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(resp)
                            Dim strDEVLIST As New Text.StringBuilder
                            If json.ContainsKey("devices") Then
                                ' Entries are read late-bound, so an entry missing "mac" or "uuid"
                                ' raises an exception handled by the outer catch.
                                For Each devd In json("devices")
                                    AddArgsToString(strDEVLIST, devd("mac"), devd("uuid"))
                                Next
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & strDEVLIST.ToString, True, Nothing, Nothing)
                            Else
                                ' With no "devices" key the terminal still gets a WAITER reply,
                                ' with an empty list as payload.
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & strDEVLIST.ToString, True, Nothing, Nothing)
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                            SendToActionHub(ServiceWord, MyCommand(0), "Bad " & ServiceWord & " ID" & NewLineConst &
                                        "Usr: " & MyCashierLogin)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' The catch also logs the URL and raw response to the hub; both stay empty when the
            ' failure happens before the request.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub(ServiceWord, MyCommand(0), "URL: " & URL & NewLineConst &
                                                   "Ret: " & resp & NewLineConst &
                                                   "Usr: " & MyCashierLogin)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the user's ProstoTV ID and starts AddProstoPlaylistBG for that user, after first
    ''' confirming that a ProstoTV token can be obtained with the configured login and password.
    ''' </summary>
    Friend Sub Waiter_ADD_PROSTO_PLAYLIST(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim MyUserIndex As Integer = -1
                    Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                    If Not IsNothing(MyUser) Then
                        ' A non-numeric ID ends the handler without any reply to the terminal.
                        If IsNumeric(MyCommand(3)) Then
                            Dim loginpass() As String = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
                            Dim resp As String = ""
                            ' The ID is stored only after the token call succeeds; on failure the
                            ' user record stays unchanged and the terminal gets WAITER_BAD.
                            If GetProstoTVtoken(loginpass, True, resp) Then
                                MyUser.Billing.ProstoTV_UserID = CInt(MyCommand(3))
                                Dim RequestCnt As New AddProstoPlaylistBG(MyUser)
                                RequestCnt.Go()
                                ' The success reply carries only the echoed tag, with no payload,
                                ' and is sent after Go returns.
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' This catch passes False as the third argument, where the other reply paths pass
            ' True.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False, Nothing, Nothing)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as Waiter_ADD_PROSTO_PLAYLIST, but runs AddProstoCredentialsBG for the user.
    ''' </summary>
    Friend Sub Waiter_ADD_PROSTO_DEVICES(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim MyUserIndex As Integer = -1
                    Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                    If Not IsNothing(MyUser) Then
                        If IsNumeric(MyCommand(3)) Then
                            Dim loginpass() As String = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
                            Dim resp As String = ""
                            If GetProstoTVtoken(loginpass, True, resp) Then
                                MyUser.Billing.ProstoTV_UserID = CInt(MyCommand(3))
                                ' Built from the user object after ProstoTV_UserID has been set,
                                ' so it sees the new ID.
                                Dim RequestCnt As New AddProstoCredentialsBG(MyUser)
                                RequestCnt.Go()
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1), True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the user's ProstoTV playlists, returns id and url pairs to the terminal and mirrors
    ''' the list into MyUser.Billing.ProstoPlaylist.
    ''' </summary>
    Friend Sub Waiter_GET_PROSTO_PLAYLISTS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim URL As String = ""
        Dim resp As String = ""
        Dim MyCashierLogin As String = ""
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim MyUserIndex As Integer = -1
                    Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                    If Not IsNothing(MyUser) Then
                        MyCashierLogin = MyUser.Autorize.Login

                        If IsNumeric(MyCommand(3)) Then
                            Dim loginpass() As String = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
                            Dim restkn As String = ""
                            If GetProstoTVtoken(loginpass, True, restkn) Then
                                ' Reads MyParams.ProstoTV_Token only after GetProstoTVtoken
                                ' reports success, so the bearer header uses the token current at
                                ' that point.
                                Dim headers() As String = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}
                                MyUser.Billing.ProstoTV_UserID = CInt(MyCommand(3))
                                URL = "https://api.prosto.tv/v1/objects/" & MyUser.Billing.ProstoTV_UserID & "/playlists"
                                resp = POSTWebRequest(URL, "", headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                                ' A body that does not deserialize to an object leads to the
                                ' catch, which reports ex.Message rather than the response.
                                Dim json = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(resp)
                                Dim strDEVLIST As New Text.StringBuilder
                                If json.ContainsKey("playlists") Then
                                    ' Syncs the stored list in place by position: existing entries
                                    ' are overwritten, extra API entries are appended and surplus
                                    ' stored entries are cut off. With 5 stored and 3 returned,
                                    ' entries 0 to 2 are overwritten and RemoveRange(3, 2) drops
                                    ' the last two; with 5 stored and 7 returned, all 5 are
                                    ' overwritten and 2 are added.
                                    Dim i As Integer = 0
                                    For Each devd In json("playlists")
                                        AddArgsToString(strDEVLIST, devd("id"), devd("url"))
                                        If i >= MyUser.Billing.ProstoPlaylist.Count Then
                                            MyUser.Billing.ProstoPlaylist.Add(New User.BillingInfo.ProstoPlaylistInfo(devd("id"), devd("url")))
                                        Else
                                            MyUser.Billing.ProstoPlaylist(i).ID = devd("id")
                                            MyUser.Billing.ProstoPlaylist(i).URL = devd("url")
                                        End If
                                        i += 1
                                    Next
                                    If i < MyUser.Billing.ProstoPlaylist.Count Then
                                        MyUser.Billing.ProstoPlaylist.RemoveRange(i, MyUser.Billing.ProstoPlaylist.Count - i)
                                    End If
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & strDEVLIST.ToString, True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                                ' URL and resp are still empty here, because the token step failed
                                ' before either was set.
                                SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst &
                                        "Ret: " & resp & NewLineConst &
                                        "Usr: " & MyCashierLogin)
                            End If
                        Else
                            ' A non-numeric ID is answered with WAITER_BAD but, unlike in the
                            ' devices handler, is not reported to the hub.
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                        End If
                    Else
                        ' Reached when no user matches the short GUID; MyCashierLogin is still
                        ' empty in this report.
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                        SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst &
                                        "Ret: " & resp & NewLineConst &
                                        "Usr: " & MyCashierLogin)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, False, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("prosto_tv", "GET_PROSTO_PLAYLISTS", "URL: " & URL & NewLineConst &
                                        "Ret: " & ex.Message & NewLineConst &
                                        "Usr: " & MyCashierLogin)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the user's ProstoTV devices, returns login and password pairs to the terminal and
    ''' mirrors id, login and password into MyUser.Billing.ProstoUsers.
    ''' </summary>
    Friend Sub Waiter_GET_PROSTO_DEVICES(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim URL As String = ""
        Dim resp As String = ""
        Dim MyCashierLogin As String = ""
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    Dim MyUserIndex As Integer = -1
                    Dim MyUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                    If Not IsNothing(MyUser) Then
                        MyCashierLogin = MyUser.Autorize.Login

                        If IsNumeric(MyCommand(3)) Then
                            Dim loginpass() As String = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
                            Dim restkn As String = ""
                            If GetProstoTVtoken(loginpass, True, restkn) Then
                                Dim headers() As String = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}
                                MyUser.Billing.ProstoTV_UserID = CInt(MyCommand(3))
                                URL = "https://api.prosto.tv/v1/objects/" & MyUser.Billing.ProstoTV_UserID & "/devices"
                                resp = POSTWebRequest(URL, "", headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                                Dim json = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(resp)
                                Dim strDEVLIST As New Text.StringBuilder
                                If json.ContainsKey("devices") Then
                                    ' Uses the same positional sync as the playlists handler:
                                    ' overwrite by index, append extras, then trim the stored tail
                                    ' down to the API count.
                                    Dim i As Integer = 0
                                    For Each devd In json("devices")
                                        ' The reply payload omits the device id, but the id is
                                        ' still stored on the user's entry.
                                        AddArgsToString(strDEVLIST, devd("login"), devd("password"))
                                        If i >= MyUser.Billing.ProstoUsers.Count Then
                                            MyUser.Billing.ProstoUsers.Add(New User.BillingInfo.ProstoUserInfo(devd("id"), devd("login"), devd("password")))
                                        Else
                                            MyUser.Billing.ProstoUsers(i).ID = devd("id")
                                            MyUser.Billing.ProstoUsers(i).Login = devd("login")
                                            MyUser.Billing.ProstoUsers(i).Password = devd("password")
                                        End If
                                        i += 1
                                    Next
                                    If i < MyUser.Billing.ProstoUsers.Count Then
                                        MyUser.Billing.ProstoUsers.RemoveRange(i, MyUser.Billing.ProstoUsers.Count - i)
                                    End If
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & strDEVLIST.ToString, True, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                                SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst &
                                            "Ret: " & resp & NewLineConst &
                                            "Usr: " & MyCashierLogin)
                            End If
                        Else
                            ' Unlike the playlists handler, a non-numeric ID is also reported to
                            ' the hub here.
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                            SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst &
                                        "Ret: " & resp & NewLineConst &
                                        "Usr: " & MyCashierLogin)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                        SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst &
                                        "Ret: " & resp & NewLineConst &
                                        "Usr: " & MyCashierLogin)
                    End If
                End If
            End If
        Catch ex As Exception
            ' The catch reports ex.Message in the Ret field, so the raw response is not in this
            ' report.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("prosto_tv", "GET_PROSTO_DEVICES", "URL: " & URL & NewLineConst &
                                        "Ret: " & ex.Message & NewLineConst &
                                        "Usr: " & MyCashierLogin)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the OmegaTV user ID from MyCommand(3), refreshes the user's activation code with
    ''' GetOmegaTVcode and returns the code to the terminal.
    ''' </summary>
    Friend Sub Waiter_REFRESH_OMEGA_TV_CODE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If Not IsNothing(MyCashier) Then
                If MyCashier.CheckPermission(CashierPermission.EditClient) = True Then
                    ' Both fields are checked before CLng runs, so a bad short GUID or ID gets
                    ' WAITER_BAD here rather than through an exception.
                    If IsNumeric(MyCommand(2)) And IsNumeric(MyCommand(3)) Then
                        Dim MyUserIndex As Integer = -1
                        Dim curUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, MyUserIndex)
                        If Not IsNothing(curUSR) Then
                            curUSR.Billing.OmegaTVUserID = MyCommand(3)
                            GetOmegaTVcode(curUSR, True, False)
                            ' The reply carries whatever OmegaTVactivationCode holds once
                            ' GetOmegaTVcode returns.
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & curUSR.Billing.OmegaTVactivationCode, True, Nothing, Nothing)
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                        End If
                    Else
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & False, True, Nothing, Nothing)
            ' Unlike most other catches in this module, the second ErrorToLog argument here is
            ' False.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


End Module
End Namespace
