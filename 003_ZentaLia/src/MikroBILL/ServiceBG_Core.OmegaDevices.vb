' Handles terminal commands that add, list and remove a subscriber's devices on the OmegaTV API,
' and that remove playlists and devices on the ProstoTV API. Each handler first needs a parent
' cashier with the EditClient permission, and otherwise returns without any reply. It then
' resolves the subscriber from the short id in MyCommand(2) and echoes MyCommand(1) back in a
' "WAITER" or "WAITER_BAD" reply. OmegaTV calls share one signing scheme: a UNIX timestamp and the
' form body go to BuildOmegaTVMessage, and the result is hashed with the private key into the
' API_HASH header. Failures are also reported to the action hub with the URL, arguments, response
' and login. Option Strict Off permits the late-bound lookups on the parsed JSON.
Option Strict Off
Imports System
Imports MikroTikService
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports MySqlConnector
Imports System.Net.Mail
Imports MikroBILL
Imports MikrotikLib
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Removes one device, identified by MyCommand(3), from the subscriber's OmegaTV account and
    ''' replies with the API status. The four locals are declared before Try so the catch block can
    ''' put whatever they hold into its hub report.
    ''' </summary>
    Friend Sub Waiter_REMOVE_OMEGA_DEVICES(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim result$ = ""
        Dim url$ = ""
        Dim req_data$ = ""
        Dim usr_for_error$ = ""
        'COMMAND:
        'WAITER REMOVE_OMEGA_DEVICES [SUBSCRIBER_ID] [DATE] [DEVICE_HASH]
        'WAITER_BAD [DATE] [ERROR_TEXT]= BAD
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            ' A missing cashier or permission ends the call with no reply, so the terminal
            ' receives no answer at all.
            If IsNothing(MyCashier) Then Exit Sub
            If Not MyCashier.CheckPermission(CashierPermission.EditClient) Then
                Exit Sub
            End If
            ' CLng throws on a non-numeric id, and the catch block turns that into a "WAITER_BAD …
            ' False" reply.
            Dim authUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
            If IsNothing(authUSR) Then
                ' Appending the Boolean False puts the text "False" in the reply. url, req_data
                ' and result are still empty in the hub report that follows.
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
                SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
                Exit Sub
            Else
                Dim errortext$ = ""
                Dim answer_status$ = ""
                ' Set before any request so every later hub report can name the subscriber's
                ' login.
                usr_for_error = authUSR.Autorize.Login
                Dim d$ = DateToUNIXtime(Now)
                ' With OmegaTVUserID 57 and MyCommand(3) "ABC", the body is
                ' "customer_id=57&uniq=ABC". The same string is both signed and posted.
                req_data = "customer_id=" & authUSR.Billing.OmegaTVUserID & "&uniq=" & MyCommand(3)
                Dim m = BuildOmegaTVMessage(d, req_data)
                ' d is used for both the hashed message and the API_TIME header, so both carry the
                ' same timestamp.
                Dim ah = GenerateSHA256String(m, MyParams.OmegaTV_PrivateKey)
                url = MyParams.OmegaTV_API_URL & "/customer/device/remove"
                result = POSTWebRequest(url, req_data, {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", d, "API_HASH", ah}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE)
                ' A response that is not a JSON object throws here and goes to the catch block. If
                ' it has neither "status" nor "error", both strings stay empty.
                Dim DeserializedResults As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)
                If DeserializedResults.ContainsKey("status") Then
                    answer_status = DeserializedResults("status")
                ElseIf DeserializedResults.ContainsKey("error") Then
                    errortext = DeserializedResults("error")("msg")
                End If
                ' Success needs status "ok" and no error text. An empty or missing status counts
                ' as a failure, with blank error text.
                If answer_status <> "ok" Or errortext.Length > 0 Then
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & errortext)
                    SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER" & ComChar & MyCommand(1) & ComChar & answer_status)
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
            ErrorToLog(ex)
            SendToActionHub("omegatv", "REMOVE_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & usr_for_error)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a device to the subscriber's OmegaTV account, then fetches the device list and confirms
    ''' the new device appears in it. Success is reported only when the add returned "ok" and a
    ''' matching list entry is found.
    ''' </summary>
    Friend Sub Waiter_ADD_OMEGA_DEVICES(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim result$ = ""
        Dim url$ = ""
        Dim req_data$ = ""
        Dim usr_for_error$ = ""
        'COMMAND:
        'WAITER ADD_OMEGA_DEVICES [SUBSCRIBER_ID] [DATE] [DEVICE_HASH]
        'WAITER_BAD [DATE] [ERROR_TEXT]= BAD
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashier) Then Exit Sub
            If Not MyCashier.CheckPermission(CashierPermission.EditClient) Then
                Exit Sub
            End If
            Dim authUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
            If IsNothing(authUSR) Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
                SendToActionHub("omegatv", "ADD_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
                Exit Sub
            Else
                Dim errortext$ = ""
                Dim answer_status$ = ""
                usr_for_error = authUSR.Autorize.Login
                Dim d$ = DateToUNIXtime(Now)
                ' The body has the same shape as in the remove handler, and it is posted to the
                ' add endpoint instead.
                req_data = "customer_id=" & authUSR.Billing.OmegaTVUserID & "&uniq=" & MyCommand(3)
                Dim m = BuildOmegaTVMessage(d, req_data)
                Dim ah = GenerateSHA256String(m, MyParams.OmegaTV_PrivateKey)
                url = MyParams.OmegaTV_API_URL & "/customer/device/add"
                result = POSTWebRequest(url, req_data, {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", d, "API_HASH", ah}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE)
                Dim DeserializedResults As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)
                If DeserializedResults.ContainsKey("status") Then
                    answer_status = DeserializedResults("status")
                ElseIf DeserializedResults.ContainsKey("error") Then
                    ' The add result is kept in answer_status and errortext and is only acted on
                    ' after the label at the end of the list check.
                    errortext = DeserializedResults("error")("msg")
                End If
                '===Сразу посылаем запрос на список устройств======================================================================================
                d = DateToUNIXtime(Now)
                ' The list request is signed with a fresh timestamp and an empty body, and it
                ' overwrites url, req_data and result. Any later hub report therefore shows the
                ' list call, not the add call.
                req_data = ""
                m = BuildOmegaTVMessage(d, req_data)
                ah = GenerateSHA256String(m, MyParams.OmegaTV_PrivateKey)
                url = MyParams.OmegaTV_API_URL & "/device/list"
                result = POSTWebRequest(url, req_data, {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", d, "API_HASH", ah}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE)
                DeserializedResults = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)
                Dim list_answer_status$ = ""
                Dim list_errortext$ = ""
                If DeserializedResults.ContainsKey("status") Then
                    list_answer_status = DeserializedResults("status")
                ElseIf DeserializedResults.ContainsKey("error") Then
                    list_errortext = DeserializedResults("error")("msg")
                End If
                ' A failed list call is logged and reported but does not return early. Control
                ' falls through to the failure assignment below.
                If list_answer_status <> "ok" Then
                    WriteToLog("Read OmegaTV devices error: " & list_errortext, False)
                    SendToActionHub("omegatv", "ADD_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
                Else
                    '===========Проверяем список устройств в аккаунте на наличие только что добавленного============================================
                    For Each omegadevice In DeserializedResults("result")("items")
                        ' customer_id is compared as text against the stored id, and uniq against
                        ' MyCommand(3). The first entry matching both jumps past the failure
                        ' assignment and keeps the add's own status.
                        If authUSR.Billing.OmegaTVUserID.ToString = omegadevice("customer_id") And MyCommand(3) = omegadevice("uniq") Then GoTo omegatvdevice_fined
                    Next
                End If
                ' Reached when the list failed or no entry matched, and it overrides even an "ok"
                ' from the add call.
                errortext = "Bad UNIQ type!"
                answer_status = ""
omegatvdevice_fined:
                If answer_status <> "ok" Then
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & errortext)
                    SendToActionHub("omegatv", "ADD_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER" & ComChar & MyCommand(1) & ComChar & answer_status)
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
            ErrorToLog(ex)
            SendToActionHub("omegatv", "ADD_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Arg: " & req_data & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & usr_for_error)
        End Try
    End Sub
    ''' <summary>
    ''' Stores MyCommand(3) as the subscriber's OmegaTV id, fetches that customer, and replies with
    ''' its devices in one payload.
    ''' </summary>
    Friend Sub Waiter_GET_OMEGA_DEVICES(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim result$ = ""
        Dim url$ = ""
        Dim usr_for_error$ = ""
        'COMMAND:
        'WAITER GET_OMEGA_DEVICES [SUBSCRIBER_ID] [OMEGA_ID]
        'WAITER_BAD [DATE] [ERROR_TEXT]= BAD
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashier) Then Exit Sub
            If Not MyCashier.CheckPermission(CashierPermission.EditClient) Then
                Exit Sub
            End If
            Dim authUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
            ' The reply is sent only when the subscriber exists and MyCommand(3) is numeric.
            ' Otherwise control drops to give_no_results.
            If Not IsNothing(authUSR) And IsNumeric(MyCommand(3)) Then
                usr_for_error = authUSR.Autorize.Login
                ' The id is written to the subscriber's billing record before the API call, so it
                ' stays set even if the call fails. A numeric value outside Integer range throws.
                authUSR.Billing.OmegaTVUserID = CInt(MyCommand(3))
                Dim d$ = DateToUNIXtime(Now)
                Dim req_data$ = "customer_id=" & authUSR.Billing.OmegaTVUserID
                Dim m = BuildOmegaTVMessage(d, req_data)
                Dim ah = GenerateSHA256String(m, MyParams.OmegaTV_PrivateKey)
                url = MyParams.OmegaTV_API_URL & "/customer/get"
                result = POSTWebRequest(url, req_data, {"API_ID", MyParams.OmegaTV_PublicKey, "API_TIME", d, "API_HASH", ah}, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE)
                Dim DeserializedResults As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)
                Dim answer_status$ = ""
                Dim errortext$ = ""
                If DeserializedResults.ContainsKey("status") Then
                    answer_status = DeserializedResults("status")
                ElseIf DeserializedResults.ContainsKey("error") Then
                    errortext = DeserializedResults("error")("msg")
                End If
                ' A non-ok answer is logged, reported with the error text instead of the raw
                ' response, and jumps to the generic failure reply.
                If answer_status <> "ok" Then
                    WriteToLog("Read OmegaTV devices error: " & errortext, False)
                    SendToActionHub("omegatv", "GET_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Ret: " & errortext & NewLineConst & "Usr: " & usr_for_error)
                    GoTo give_no_results
                End If
                '===================================================================================================
                Dim channels_result As New StringBuilder
                ' Each device adds its uniq, model and activation_data to the builder through
                ' AddArgsToString. No devices gives an empty "WAITER" payload.
                For Each omegadevice In DeserializedResults("result")("devices")
                    AddArgsToString(channels_result, {omegadevice("uniq"), omegadevice("model"), omegadevice("activation_data")})
                Next
                WBG.Send(ConnectedTerminal, "WAITER" & ComChar & MyCommand(1) & ComChar & channels_result.ToString)
                channels_result.Clear()
                channels_result = Nothing
                ' Exiting here skips the give_no_results reply, which only the failure paths
                ' reach.
                Exit Sub
            End If
give_no_results:
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False)
            ErrorToLog(ex)
            SendToActionHub("omegatv", "GET_OMEGA_DEVICES", "URL: " & url & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & usr_for_error)
        End Try
    End Sub
    ''' <summary>
    ''' Drops the playlist whose ID equals MyCommand(4) from the subscriber's local list, then
    ''' issues a DELETE for it on the ProstoTV objects API.
    ''' </summary>
    Friend Sub Waiter_REMOVE_PROSTO_PLAYLIST(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashier) Then Exit Sub
            If Not MyCashier.CheckPermission(CashierPermission.EditClient) Then
                Exit Sub
            End If
            Dim usr As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
            If IsNothing(usr) Then Exit Sub
            Dim prosto_params = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
            ' If GetProstoTVtoken returns False, no reply is sent and nothing is removed.
            If GetProstoTVtoken(prosto_params, True) Then
                '===================================================================================================================
                Dim HeadersArray() As String = {}
                Dim Url$ = ""
                HeadersArray = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}
                ' A subscriber with no positive ProstoTV id gets a failure reply, and the local
                ' list is left untouched.
                If usr.Billing.ProstoTV_UserID > 0 Then
                    ' The loop walks backward and stops after the first match, so at most one
                    ' entry is removed even when IDs repeat.
                    For index = usr.Billing.ProstoPlaylist.Count - 1 To 0 Step -1
                        Dim PT = usr.Billing.ProstoPlaylist(index)
                        If PT.ID = MyCommand(4) Then
                            usr.Billing.ProstoPlaylist.Remove(PT)
                            Exit For
                        End If
                    Next
                    ' The DELETE goes through BG_WEB_Reques with WithUpdateUser and Usr set. The
                    ' success reply follows Go() without checking the request's outcome.
                    Dim ProstoRequest As New BG_WEB_Reques("https://api.prosto.tv/v1/objects/" & usr.Billing.ProstoTV_UserID & "/playlists/" & MyCommand(4), "", HeadersArray, WEB_Request_Action.rDELETE)
                    ProstoRequest.WithUpdateUser = True
                    ProstoRequest.Usr = usr
                    ProstoRequest.Go()
                    WBG.Send(ConnectedTerminal, "WAITER" & ComChar & MyCommand(1), True)
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False, True)
                End If
            End If
        Catch ex As Exception
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False, False)
            ErrorToLog(ex, , False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes device MyCommand(4) from ProstoTV object MyCommand(3) and then calls UpdateUserInWEB
    ''' for the subscriber.
    ''' </summary>
    Friend Sub Waiter_REMOVE_PROSTO_DEVICES(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Dim result$ = ""
        Dim url$ = ""
        Dim usr_for_error$ = ""
        'WAITER REMOVE_PROSTO_DEVICES [SUBSCRIBER_ID] [PROSTO_USER_ID] [DEVICE_ID]
        Try
            Dim MyCashier As CashierInfo = ConnectedTerminal.ParentCashier
            If IsNothing(MyCashier) Then Exit Sub
            If Not MyCashier.CheckPermission(CashierPermission.EditClient) Then
                Exit Sub
            End If
            Dim authUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
            If IsNothing(authUSR) Then Exit Sub
            usr_for_error = authUSR.Autorize.Login
            ' A non-numeric object id ends the call silently, after the login has already been
            ' captured.
            If IsNumeric(MyCommand(3)) = False Then Exit Sub
            Dim prosto_params = {MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}
            If GetProstoTVtoken(prosto_params, True) Then
                ' The subscriber's ProstoTV id is overwritten from the command once a token is
                ' obtained. If it is zero or negative, no DELETE is sent, yet a success reply
                ' still follows.
                authUSR.Billing.ProstoTV_UserID = CInt(MyCommand(3))
                '===================================================================================================================
                Dim HeadersArray() As String = {}
                HeadersArray = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}
                If authUSR.Billing.ProstoTV_UserID > 0 Then
                    url = "https://api.prosto.tv/v1/objects/" & authUSR.Billing.ProstoTV_UserID & "/devices/" & MyCommand(4)
                    ' The DELETE response is stored in result but is not inspected. A success
                    ' reply is sent either way.
                    result = POSTWebRequest(url, "", HeadersArray, WEB_Request_Action.rDELETE)
                    UpdateUserInWEB(authUSR)
                End If
                WBG.Send(ConnectedTerminal, "WAITER" & ComChar & MyCommand(1), True)
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False, True)
                ' Only a failed token fetch reaches this branch, so url and result are still empty
                ' in the report.
                SendToActionHub("prosto_tv", "REMOVE_PROSTO_DEVICES", "URL: " & url & NewLineConst & "Ret: " & result & NewLineConst & "Usr: " & usr_for_error)
            End If
        Catch ex As Exception
            ' Any exception, including an id too large for CInt, ends here with a failure reply, a
            ' logged error and a hub report carrying the exception message.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ComChar & MyCommand(1) & ComChar & False, False)
            ErrorToLog(ex)
            SendToActionHub("prosto_tv", "REMOVE_PROSTO_DEVICES", "URL: " & url & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & usr_for_error)
        End Try
    End Sub
End Module
End Namespace
