' Handles terminal commands that manage a client's devices and playlists on two external TV
' services. Each handler takes the cashier from the connected terminal, requires the EditClient
' permission and finds the client by the short GUID in MyCommand(2); without a cashier or that
' permission it returns without sending any reply. Omega handlers sign a URL-encoded body with
' GenerateSHA256String over BuildOmegaTVMessage and the private key, then POST it with API_ID,
' API_TIME and API_HASH headers, while Prosto handlers first call GetProstoTVtoken and send a
' bearer header. Answers go back through WBG.Send as "WAITER" or "WAITER_BAD", Chr(1), the request
' tag from MyCommand(1) and a payload, and failures are also reported to SendToActionHub.
Imports System.Text
Imports Newtonsoft.Json
Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Removes one device from the client's Omega account: MyCommand(3) is the device uniq. The
    ''' terminal gets "WAITER" with the service status only when that status is "ok" and no error
    ''' message came back.
    ''' </summary>
    Friend Sub Waiter_REMOVE_OMEGA_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        ' These are declared outside the Try so the Catch report can show whatever URL, body,
        ' reply and login were reached before the exception.
        Dim s As String = ""
        Dim url As String = ""
        Dim c1 As String = ""
        Dim UserLogin As String = ""
        Try
            Dim MyCashIr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashIr) = False Then
                If MyCashIr.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                    Dim ClientIndex As Integer = -1
                    Dim CliUSR As User = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, ClientIndex)
                    If IsNothing(CliUSR) = False Then
                        Dim res As String = ""
                        Dim errorstr As String = ""
                        UserLogin = CliUSR.Autorize.Login
                        Dim TimeNow As DateTime = Now()
                        ' The same time string feeds both the signed message and the API_TIME
                        ' header, so it is computed once and reused for both.
                        Dim TimeUNIXnow As String = DateToUNIXtime(TimeNow)
                        ' Only the uniq is escaped; for uniq "AB 12" and customer 15 the body is
                        ' "customer_id=15&uniq=AB%2012". This exact string is both hashed and
                        ' sent, so any change to it must happen before the hash is built.
                        c1 = "customer_id=" & CliUSR.Billing.OmegaTVUserID & "&uniq=" & Uri.EscapeDataString(MyCommand(3))
                        Dim prms As String = BuildOmegaTVMessage(TimeUNIXnow, c1)
                        Dim OmegaTV_API_HASH As String = GenerateSHA256String(prms, MyParams.OmegaTV_PrivateKey)
                        url = MyParams.OmegaTV_API_URL & "/customer/device/remove"
                        s = POSTWebRequest(url,
                                           c1,
                                           {"API_ID", MyParams.OmegaTV_PublicKey,
                               "API_TIME", TimeUNIXnow,
                               "API_HASH", OmegaTV_API_HASH},
                                           Core_Base.WEB_Request_Action.rPOST, Core_Base.WEB_CONTENT_TYPE.URLENCODE, False, Nothing,
                                           "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        ' An empty or non-JSON reply makes this or the next lines throw, which
                        ' lands in the Catch branch and sends "WAITER_BAD".
                        Dim result As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(s)
                        ' The error message is read only when there is no "status" key; a reply
                        ' with both keys keeps just the status.
                        If result.ContainsKey("status") = True Then
                            res = result.Item("status")
                        ElseIf result.ContainsKey("error") = True Then
                            errorstr = result.Item("error")("msg")
                        End If
                        ' Example: {"status":"ok"} sends "WAITER" with "ok";
                        ' {"error":{"msg":"denied"}} leaves res empty and sends "WAITER_BAD" with
                        ' "denied".
                        If res <> "ok" Or errorstr.Length > 0 Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & errorstr, True)
                            SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                                   "Ret: " & s & Core_Base.NewLineConst &
                                   "Usr: " & UserLogin)
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & res, True)
                        End If
                    Else
                        ' Client not found: the payload False is concatenated as the text "False",
                        ' and url, c1, s and UserLogin are still empty, so the report carries only
                        ' its labels.
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                        SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                           "Ret: " & s & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)

                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure above ends here; the report puts ex.Message where the service reply
            ' would go.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
            Core_Base.ErrorToLog(ex, "", True, False, False)
            SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                           "Ret: " & ex.Message & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)

        End Try
    End Sub

    ''' <summary>
    ''' Adds a device with uniq MyCommand(3) to the client's Omega account, then confirms it by
    ''' listing devices and looking for that customer and uniq. The add call's status reaches the
    ''' terminal only if the pair is found in the list; otherwise the answer is forced to "Bad UNIQ
    ''' type!".
    ''' </summary>
    Friend Sub Waiter_ADD_OMEGA_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim s As String = ""
        Dim url As String = ""
        Dim c1 As String = ""
        Dim UserLogin As String = ""
        Try
            Dim MyCashIr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashIr) = False Then
                If MyCashIr.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                    Dim ClientIndex As Integer = -1
                    Dim CliUSR As User = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, ClientIndex)
                    If IsNothing(CliUSR) = False Then
                        UserLogin = CliUSR.Autorize.Login
                        Dim TimeNow As DateTime = Now()
                        Dim TimeUNIXnow As String = DateToUNIXtime(TimeNow)
                        c1 = "customer_id=" & CliUSR.Billing.OmegaTVUserID & "&uniq=" & Uri.EscapeDataString(MyCommand(3))
                        Dim prms As String = BuildOmegaTVMessage(TimeUNIXnow, c1)
                        Dim OmegaTV_API_HASH As String = GenerateSHA256String(prms, MyParams.OmegaTV_PrivateKey)
                        'customer/device/add
                        url = MyParams.OmegaTV_API_URL & "/customer/device/add"
                        s = POSTWebRequest(url,
                                           c1,
                                           {"API_ID", MyParams.OmegaTV_PublicKey,
                               "API_TIME", TimeUNIXnow,
                               "API_HASH", OmegaTV_API_HASH},
                                           Core_Base.WEB_Request_Action.rPOST, Core_Base.WEB_CONTENT_TYPE.URLENCODE, False, Nothing,
                                           "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        ' retrn_str and errorstr keep the add call's result across the second
                        ' request until label 2 decides the answer.
                        Dim result As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(s)
                        Dim retrn_str As String = ""
                        Dim errorstr As String = ""
                        If result.ContainsKey("status") = True Then
                            retrn_str = result.Item("status")
                        ElseIf result.ContainsKey("error") = True Then
                            errorstr = result.Item("error")("msg")
                        End If
                        ' The list call needs its own time and hash because its body differs; c1
                        ' is cleared so an empty body is both signed and sent.
                        TimeNow = Now()
                        TimeUNIXnow = DateToUNIXtime(TimeNow)
                        c1 = ""
                        prms = BuildOmegaTVMessage(TimeUNIXnow, c1)
                        OmegaTV_API_HASH = GenerateSHA256String(prms, MyParams.OmegaTV_PrivateKey)
                        url = MyParams.OmegaTV_API_URL & "/device/list"
                        s = POSTWebRequest(url,
                                           c1,
                                           {"API_ID", MyParams.OmegaTV_PublicKey,
                               "API_TIME", TimeUNIXnow,
                               "API_HASH", OmegaTV_API_HASH},
                                           Core_Base.WEB_Request_Action.rPOST, Core_Base.WEB_CONTENT_TYPE.URLENCODE, False, Nothing,
                                           "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        ' The add call's parsed reply is overwritten here, which is why its status
                        ' was copied into retrn_str first.
                        result = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(s)
                        Dim status As String = ""
                        Dim ErrorMSG As String = ""
                        If result.ContainsKey("status") = True Then
                            status = result.Item("status")
                        ElseIf result.ContainsKey("error") = True Then
                            ErrorMSG = result.Item("error")("msg")
                        End If
                        ' A failed list is logged and reported, then falls through to the lines
                        ' after the loop, so the terminal gets "WAITER_BAD" even when the add
                        ' itself returned "ok".
                        If status <> "ok" Then
                            WriteToLog("Read OmegaTV devices error: " & ErrorMSG, False)
                            SendToActionHub("omegatv", "ADD_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                                   "Ret: " & s & Core_Base.NewLineConst &
                                   "Usr: " & UserLogin)
                        Else
                            ' Each item under result.items is matched on customer_id compared as
                            ' text and on the unescaped uniq from MyCommand(3); a match jumps to
                            ' label 2 and keeps the add call's status.
                            For Each item In result("result")("items")
                                ' Example: OmegaTVUserID 15 and MyCommand(3) "ABC" match an item
                                ' {"customer_id":"15","uniq":"ABC"}, so an add status of "ok" is
                                ' sent as "WAITER" with "ok".
                                If (CliUSR.Billing.OmegaTVUserID).ToString = item("customer_id") And MyCommand(3) = item("uniq") Then
                                    GoTo 2
                                End If
                            Next
                        End If
                        ' Reached only when the list failed or no item matched; clearing retrn_str
                        ' guarantees the failure branch below.
                        errorstr = "Bad UNIQ type!"
                        retrn_str = ""
2:
                        ' On failure the report shows the list request's URL, its empty body and
                        ' its reply, not the add call's, since url, c1 and s were reused.
                        If retrn_str <> "ok" Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & errorstr, True)
                            SendToActionHub("omegatv", "ADD_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                                   "Ret: " & s & Core_Base.NewLineConst &
                                   "Usr: " & UserLogin)
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & retrn_str, True)
                        End If

                    Else
                        ' Client not found: nothing was requested yet, so the report fields are
                        ' empty apart from their labels.
                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                        SendToActionHub("omegatv", "ADD_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                           "Ret: " & s & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)

                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
            Core_Base.ErrorToLog(ex, "", True, False, False)
            SendToActionHub("omegatv", "ADD_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                            "Arg: " & c1 & Core_Base.NewLineConst &
                           "Ret: " & ex.Message & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)

        End Try
    End Sub

    ''' <summary>
    ''' Sets the client's Omega customer id from MyCommand(3), fetches that customer and answers
    ''' with its devices. Each device contributes its uniq, model and activation_data through
    ''' AddArgsToString.
    ''' </summary>
    Friend Sub Waiter_GET_OMEGA_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim url As String = ""
        Dim OutputStr As String = ""
        Dim UserLogin As String = ""
        Try
            Dim MyCashIr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashIr) = False Then
                If MyCashIr.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                    Dim ClientIndex As Integer = -1
                    Dim CliUSR As User = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, ClientIndex)
                    ' The client must exist and MyCommand(3) must be numeric; otherwise control
                    ' goes to label 1 and the terminal gets "WAITER_BAD" with "False".
                    If IsNothing(CliUSR) = False And IsNumeric(MyCommand(3)) = True Then
                        UserLogin = CliUSR.Autorize.Login
                        ' The id is stored on the client before the request, so it stays set even
                        ' when the service call fails or throws.
                        CliUSR.Billing.OmegaTVUserID = MyCommand(3)

                        Dim TimeNow As DateTime = Now()
                        Dim TimeUNIXnow As String = DateToUNIXtime(TimeNow)
                        Dim c1 As String = "customer_id=" & CliUSR.Billing.OmegaTVUserID
                        Dim prms As String = BuildOmegaTVMessage(TimeUNIXnow, c1)
                        Dim OmegaTV_API_HASH As String = GenerateSHA256String(prms, MyParams.OmegaTV_PrivateKey)
                        url = MyParams.OmegaTV_API_URL & "/customer/get"
                        OutputStr = POSTWebRequest(url,
                                           c1,
                                           {"API_ID", MyParams.OmegaTV_PublicKey,
                               "API_TIME", TimeUNIXnow,
                               "API_HASH", OmegaTV_API_HASH},
                                           Core_Base.WEB_Request_Action.rPOST, Core_Base.WEB_CONTENT_TYPE.URLENCODE, False, Nothing,
                                           "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        Dim result As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(OutputStr)
                        Dim status As String = ""
                        Dim errorstr As String = ""
                        If result.ContainsKey("status") = True Then
                            status = result.Item("status")
                        ElseIf result.ContainsKey("error") = True Then
                            errorstr = result.Item("error")("msg")
                        End If

                        ' A non-ok status is logged and reported with the error message, then the
                        ' jump to label 1 sends "WAITER_BAD".
                        If status <> "ok" Then
                            WriteToLog("Read OmegaTV devices error: " & errorstr, False)
                            SendToActionHub("omegatv", "GET_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                                   "Ret: " & errorstr & Core_Base.NewLineConst &
                                   "Usr: " & UserLogin)
                            GoTo 1
                        End If
                        Dim devlist As New StringBuilder
                        ' Devices are read from result.devices; a missing key throws and is
                        ' handled by the Catch branch.
                        For Each item In result("result")("devices")
                            AddArgsToString(devlist, {item("uniq"), item("model"), item("activation_data")})
                        Next
                        WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & devlist.ToString, True)
                        devlist.Clear()
                        devlist = Nothing
                        ' Skips the failure send at label 1 after a successful answer.
                        GoTo 2
                    End If
1:
                    ' Reached only when the client was missing, the id was non-numeric or the
                    ' status was not "ok".
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
2:
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
            Core_Base.ErrorToLog(ex, "", True, False, False)
            SendToActionHub("omegatv", "GET_OMEGA_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                           "Ret: " & ex.Message & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the playlist whose ID equals MyCommand(4) from the client's local list and sends a
    ''' DELETE for it to the Prosto service. The "WAITER" reply carries no result from that request;
    ''' without a token no reply is sent.
    ''' </summary>
    Friend Sub Waiter_REMOVE_PROSTO_PLAYLIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim MyCashIr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashIr) = False Then
                If MyCashIr.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                    Dim ClientIndex As Integer = -1
                    Dim CliUSR As User = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, ClientIndex)
                    If IsNothing(CliUSR) = False Then
                        If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then
                            Dim Headers As String() = New String() {}
                            Dim SResult As String = ""
                            ' The bearer header is built from MyParams.ProstoTV_Token only after
                            ' GetProstoTVtoken has returned True.
                            Headers = New String() {"Authorization", "Bearer " & MyParams.ProstoTV_Token}

                            ' A client without a positive Prosto user id gets "WAITER_BAD" and
                            ' nothing is removed locally or remotely.
                            If CliUSR.Billing.ProstoTV_UserID > 0 Then
                                ' The list is scanned from the end and the loop exits on the first
                                ' hit, so only one entry with that ID is removed, even when
                                ' several share it. The DELETE below is sent whether or not a
                                ' local entry was found.
                                For i = CliUSR.Billing.ProstoPlaylist.Count - 1 To 0 Step -1
                                    Dim it As User.BillingInfo.ProstoPlaylistInfo = CliUSR.Billing.ProstoPlaylist(i)
                                    If it.ID = MyCommand(4) Then
                                        CliUSR.Billing.ProstoPlaylist.Remove(it)
                                        Exit For
                                    End If
                                Next
                                ' The playlist id is escaped because it goes into the URL path;
                                ' the numeric user id needs no escaping.
                                Dim em As New BG_WEB_Reques("https://api.prosto.tv/v1/objects/" & CliUSR.Billing.ProstoTV_UserID & "/playlists/" & Uri.EscapeDataString(MyCommand(4)),
                                                            "",
                                                            Headers, Core_Base.WEB_Request_Action.rDELETE,
                                                            Core_Base.WEB_CONTENT_TYPE.JSON, False)
                                em.WithUpdateUser = True
                                em.Usr = CliUSR
                                em.Go()

                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores MyCommand(3) as the client's Prosto user id and deletes the device MyCommand(4) from
    ''' that account, then calls UpdateUserInWEB for the client. The reply to the terminal does not
    ''' depend on the delete's response.
    ''' </summary>
    Friend Sub Waiter_REMOVE_PROSTO_DEVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Dim s As String = ""
        Dim url As String = ""
        Dim UserLogin As String = ""
        Try
            Dim MyCashIr As Settings.CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashIr) = False Then
                If MyCashIr.CheckPermission(Core_Base.CashierPermission.EditClient) = True Then
                    Dim ClientIndex As Integer = -1
                    Dim CliUSR As User = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, ClientIndex)
                    If IsNothing(CliUSR) = False Then
                        UserLogin = CliUSR.Autorize.Login

                        ' A non-numeric MyCommand(3) ends the handler without any reply to the
                        ' terminal.
                        If IsNumeric(MyCommand(3)) Then
                            If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "") = True Then
                                ' The id is assigned only after the token succeeds; for
                                ' MyCommand(3) "0" it becomes 0, no delete is sent, yet the
                                ' terminal still gets "WAITER".
                                CliUSR.Billing.ProstoTV_UserID = MyCommand(3)
                                Dim Headers As String() = New String() {}
                                Headers = New String() {"Authorization", "Bearer " & MyParams.ProstoTV_Token}

                                If CliUSR.Billing.ProstoTV_UserID > 0 Then
                                    url = "https://api.prosto.tv/v1/objects/" & CliUSR.Billing.ProstoTV_UserID & "/devices/" & Uri.EscapeDataString(MyCommand(4))
                                    ' The response in s is not inspected; it is kept only for the
                                    ' failure and Catch reports.
                                    s = POSTWebRequest(url, "", Headers, Core_Base.WEB_Request_Action.rDELETE, Core_Base.WEB_CONTENT_TYPE.JSON, False, Nothing,
                                                       "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                    Core_Base.UpdateUserInWEB(CliUSR)
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True)
                            Else
                                ' Token failure: url and s have not been set yet, so the report
                                ' shows only the user login.
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, True)
                                SendToActionHub("prosto_tv", "REMOVE_PROSTO_DEVICES",
                                                "URL: " & url & Core_Base.NewLineConst &
                                                "Ret: " & s & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception message replaces the reply in the report, and url holds the delete
            ' address if the failure happened during or after the request.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & False, False)
            Core_Base.ErrorToLog(ex, "", True, False, False)
            SendToActionHub("prosto_tv", "REMOVE_PROSTO_DEVICES",
                            "URL: " & url & Core_Base.NewLineConst &
                           "Ret: " & ex.Message & Core_Base.NewLineConst &
                           "Usr: " & UserLogin)
        End Try
    End Sub


End Module

End Namespace
