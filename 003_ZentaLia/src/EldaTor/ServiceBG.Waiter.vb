' Handles one group of terminal commands for the background service. Each handler takes a split
' command array and usually sends its answer through WBG.Send as "WAITER" on success or
' "WAITER_BAD" with a message on failure, with fields joined by Chr(1). Some handlers send no
' reply at all. The handlers cover installing an ACME client, saving SMS cards and testing
' Telegram tokens, checking a QIWI token, pushing account data to a remote accounts API, pinging
' user accounts, generating MAC strings, and reloading payment or HTTPS settings. They share state
' through MyParams, the module-level SVCc and the TelegramHTTPSerror flag.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports Newtonsoft.Json
Imports OpenPop

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Checked only by Waiter_UPDATE_PAYMENT_PARAMS: the NeedToUpdate_PaymentParams flag is raised
    ''' only while this reference is set.
    ''' </summary>
    Friend SVCc As ServiceBG

    ''' <summary>
    ''' MyCommand(1) is echoed back as the reply's second field, and MyCommand(2) carries the
    ''' account email on non-Windows hosts. On Windows the method returns right after starting an
    ''' asynchronous download and sends no reply itself; the handlers attached to WBG receive the
    ''' download's events.
    ''' </summary>
    Friend Sub Waiter_INSTALL_WINACME(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If IsWin Then
                Try
                    ' A failure to set the protocol list is only logged, and the download is still
                    ' attempted.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

                Dim WC = New WebClient()
                AddHandler WC.DownloadProgressChanged, AddressOf WBG.WC_DownloadProgressChanged
                AddHandler WC.DownloadFileCompleted, AddressOf WBG.WC_DownloadFileCompleted
                Randomize()
                ' The temp file name is seven random characters drawn from WBG.CharsToLogin plus
                ' ".zip". It is stored on WBG rather than in a local variable because this method
                ' has already returned when the download finishes.
                WBG.LastDownloadedFile = PreparePath(Path.GetTempPath.TrimEnd(PathDelemiter) & "\" & GetRandomString(7, WBG.CharsToLogin) & ".zip")
                WC.DownloadFileAsync(New Uri("https://updates.example/files/winacme.zip"), WBG.LastDownloadedFile)
            Else
                ' The email is kept in MyParams, so it is still available after this call ends.
                MyParams.EmailsForACME = MyCommand(2)

                Dim cmd As String = "wget -O - https://get.acme.sh | sh"
                WriteToLog("[dbg] ACME cmd: " & cmd, False)

                ' Runs the downloaded installer script through the shell. Its output is the only
                ' result captured in Ret, and the debug lines below log that same value.
                Dim Ret As String = UnixShell(cmd, True, False)

                WriteToLog("[dbg] ACME Ret: " & Ret, False)

                cmd = "source ~/.bashrc"
                WriteToLog("[dbg] ACME cmd: " & cmd, False)
                UnixShell(cmd, True, False)
                WriteToLog("[dbg] ACME Ret: " & Ret, False)

                ' Each single quote in the email becomes '\'' so the whole address stays one
                ' quoted shell word. For example, O'Neil is passed as 'O'\''Neil'. A missing email
                ' becomes an empty quoted string.
                cmd = "/root/.acme.sh/acme.sh --register-account -m '" & If(MyParams.EmailsForACME, "").Replace("'", "'\''") & "'"
                WriteToLog("[dbg] ACME cmd: " & cmd, False)
                UnixShell(cmd, True, False)
                WriteToLog("[dbg] ACME Ret: " & Ret, False)

                ' Telegram hooks are refreshed on a separate thread, so the success reply below
                ' does not wait for them.
                Dim T As New Thread(AddressOf UpdateTelegramHooks)
                T.Start()

                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & "1", True, Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Any exception on either platform is reported back with its message as the third
            ' field.
            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message, False, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' MyCommand(1) holds the card as XML, and only the document's first child node is parsed. The
    ''' card is added or replaced in MyParams.SMSCards, keyed by its GUID. No reply is sent to the
    ''' terminal, and failures are only logged.
    ''' </summary>
    Friend Sub Waiter_ADD_SMS_CARD(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim ParentCashier As Settings.CashierInfo = ConnectedTerminal.ParentCashier
                If Not IsNothing(ParentCashier) Then
                End If
                Dim X As New XmlDocument
                X.LoadXml(MyCommand(1))
                Dim SMSc = SLC2.GetSMScardFromXML(X.FirstChild, False)
                If Not IsNothing(SMSc) Then
                    ' A GUID that is already present means an edit: the existing entry is
                    ' overwritten at the same list position, so card order is kept.
                    Dim SC = FindSMSCardIndexFromGUID(SMSc.GUID)
                    If IsNothing(SC) Then
                        WriteActionLog(InitiatorAction.SMScardAdd, InitiatorType.Cashier, ParentCashier.GUID, SMSc.GUID, 0, SMSc.Name, "", "")
                        MyParams.SMSCards.Add(SMSc)
                    Else
                        WriteActionLog(InitiatorAction.SMScardEdit, InitiatorType.Cashier, ParentCashier.GUID, SMSc.GUID, 0, SMSc.Name, "", "")
                        MyParams.SMSCards(MyParams.SMSCards.IndexOf(SC)) = SMSc
                    End If
                    ' For Telegram bot cards the web config is rewritten before the hook is
                    ' updated. An error in either step is logged without undoing the saved card.
                    If SMSc.CardType = SMScard.TelegramBot Then
                        Try
                            WriteWEBConfig(True)
                            UpdateTelegramHook(SMSc)
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' MyCommand(2) is the bot token, which is tested by calling getMe, and MyCommand(1) is echoed
    ''' back in the reply. The token is never written to the log; the logged URL masks it.
    ''' </summary>
    Friend Sub Waiter_SEND_TEST_TELEGRAM(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim token = MyCommand(2)
            Dim MyWC = New MyWebClient
            Dim URL As String
            Dim Ret As String
            Try
                ' These settings change process-wide ServicePointManager defaults, not just this
                ' request. Failures are ignored.
                Net.ServicePointManager.DefaultConnectionLimit = 9999
                Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
                Net.ServicePointManager.Expect100Continue = True
            Catch ex As Exception
            End Try
            Dim TLG As String = token.Trim & "/getMe"

            URL = "https://api.telegram.org/bot" & TLG
            WriteToLog("[dbg] Telegram = https://api.telegram.org/bot***/getMe", False)
            Ret = ""

            Try
                ' TelegramHTTPSerror is shared module state. Once any call sees an exception whose
                ' message contains " SSL ", this call and all later ones skip the direct HTTPS
                ' request and use AlternateSendToTelegram instead.
                If Not TelegramHTTPSerror Then
                    Ret = MyWC.DownloadMyString(URL, 10000)
                Else
                    Ret = AlternateSendToTelegram(MyWC, TLG)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                If ex.Message.Contains(" SSL ") Then
                    TelegramHTTPSerror = True
                    Ret = AlternateSendToTelegram(MyWC, TLG)
                End If
            End Try


            WriteToLog("[dbg] Ret = " & Ret, False)

            ' The reply is read as a loose dictionary. If the result object has a
            ' last_error_message containing "ERROR" in any letter case, the message is treated as
            ' a failure: ok is forced to False and that message becomes the description sent back.
            Dim ConvertedJSON = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Ret)
            MyWC.Dispose()
            MyWC = Nothing
            If ConvertedJSON.ContainsKey("result") Then
                If ConvertedJSON("result").ContainsKey("last_error_message") Then
                    If ConvertedJSON("result")("last_error_message").ToString.ToUpper.Contains("ERROR") Then
                        ConvertedJSON("ok") = False
                        ConvertedJSON("description") = ConvertedJSON("result")("last_error_message")
                    End If
                End If
            End If
            ' A success reply carries only the echoed field. A failure reply adds the description
            ' from the response, or from the overwrite above.
            If ConvertedJSON("ok") = "true" Then
                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1), True, Nothing, Nothing)
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ConvertedJSON("description"), True, Nothing, Nothing)
            End If
        Catch ex As Exception

            WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message, False, Nothing, Nothing)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks a bearer token from MyCommand(2) against the current-accounts endpoint. Only whether
    ''' the request throws matters; the response body is never examined.
    ''' </summary>
    Friend Sub Waiter_QIWI_CONNECTION_TEST(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Err As Integer = 0
            Dim ErrText As String = ""
            Try
                Dim request = DirectCast(HttpWebRequest.Create("https://edge.qiwi.com/funding-sources/v1/accounts/current"), HttpWebRequest)
                With request
                    .Accept = "application/json"
                    .ContentType = "application/json"
                    .Headers.Add("Authorization", "Bearer " & MyCommand(2).Trim)
                End With
                Dim responseString As String = ReadRequest(request, False)
            Catch ex As Exception
                Err = 1
                ErrText = ex.Message
            End Try

            Dim SB As New StringBuilder
            ' The reply fields are the echoed MyCommand(1), the error flag (0 for success, 1 for
            ' failure) and the exception text. TrimEnd removes any trailing Chr(1) separators from
            ' the joined arguments.
            AddArgsToString(SB, MyCommand(1), Err, ErrText)
            WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & SB.ToString.TrimEnd(Chr(1)), False, Nothing, Nothing)
            SB.Length = 0
            SB = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Expected fields are: MyCommand(1) the user's short GUID, (2) the remote user ID, (3) the
    ''' login and (4) the password. After the remote push, the reply always reports True, whether or
    ''' not the user was found and whether or not any POST succeeded.
    ''' </summary>
    Friend Sub Waiter_SET_SMOTRESHKA_USER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Ret As String = ""
            Dim ShortGUID As Long = CLng(MyCommand(1))
            Dim x As Integer = 0
            Dim usrIndex As Integer = -1
            Dim USR As User = FindUSRindexFromShortGUID(ShortGUID, x, Nothing, usrIndex)
            If Not IsNothing(USR) Then
                If MyCommand.Length < 2 Then
                    USR.Billing.SmotreshkaUserID = ""
                    USR.Billing.SmotreshkaLogin = ""
                    USR.Billing.SmotreshkaPass = ""
                    Exit Sub
                Else
                    ' The remote ID is assigned only when no other user already holds it. Login
                    ' and password are stored either way.
                    If IsNothing(FindUsrIndexFromSmotreshkaID(MyCommand(2))) Then
                        USR.Billing.SmotreshkaUserID = MyCommand(2)
                    End If
                    USR.Billing.SmotreshkaLogin = MyCommand(3)
                    USR.Billing.SmotreshkaPass = MyCommand(4)
                    Dim url As String = "https://" & MyParams.SmotreshkaURL.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts"
                    Dim argz As String = "{""username"" : """ & EscapeString(USR.Billing.SmotreshkaLogin) & """,  ""email"": """ & USR.PersonalInfo.Mail & """, ""password"": """ & EscapeString(USR.Billing.SmotreshkaPass) & """, ""info"": {""fio"": """ & EncodeJSON(USR.PersonalInfo.FIO2) & """}}"
                    Try

                        If MyParams.Smotreshka_Logs Then
                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & url, False)
                            ' The logged copy replaces the escaped password with ***. The search
                            ' string is built with the same EscapeString call used in argz, so it
                            ' matches.
                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & argz.Replace("""password"": """ & EscapeString(USR.Billing.SmotreshkaPass) & """", """password"": ""***"""), False)
                        End If
                        Ret = POSTWebRequest(url, argz, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                        If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & Ret, False)
                    Catch ex As Exception
                        ' Each failed POST is reported to the action hub and retried with a
                        ' smaller body. The first retry drops the password. The second sends only
                        ' the username. The outer exception is logged only if all three attempts
                        ' fail.
                        Try
                            SendToActionHub("smotreshka_tv", MethodBase.GetCurrentMethod.Name, "URL: " & url & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & USR.Autorize.Login)

                            argz = "{""username"" : """ & USR.Billing.SmotreshkaLogin & """,  ""email"": """ & USR.PersonalInfo.Mail & """, ""info"": {""fio"": """ & EncodeJSON(USR.PersonalInfo.FIO2) & """}}"
                            If MyParams.Smotreshka_Logs Then
                                WriteToLog("[Dbg] Smotreshka.TV [Out]: " & url, False)
                                WriteToLog("[Dbg] Smotreshka.TV [Out]: " & argz, False)
                            End If
                            Ret = POSTWebRequest(url, argz, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                            If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & Ret, False)
                        Catch e2 As Exception
                            Try
                                SendToActionHub("smotreshka_tv", MethodBase.GetCurrentMethod.Name, "URL: " & url & NewLineConst & "Arg: " & argz & NewLineConst & "Ret: " & e2.Message & NewLineConst & "Usr: " & USR.Autorize.Login)
                                argz = "{""username"" : """ & USR.Billing.SmotreshkaLogin & """}"
                                If MyParams.Smotreshka_Logs Then
                                    WriteToLog("[Dbg] Smotreshka.TV [Out]: " & url, False)
                                    WriteToLog("[Dbg] Smotreshka.TV [Out]: " & argz, False)
                                End If
                                Ret = POSTWebRequest(url, argz, Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

                                If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & Ret, False)
                            Catch ex2 As Exception
                                ErrorToLog(ex, "", True, False, False)
                                SendToActionHub("smotreshka_tv", MethodBase.GetCurrentMethod.Name, "URL: " & url & NewLineConst & "Arg: " & argz & NewLineConst & "Ret: " & e2.Message & NewLineConst & "Usr: " & USR.Autorize.Login)
                            End Try
                        End Try

                    End Try
                End If
            End If

            ' Reached whenever the user lookup does not throw. The Exit Sub branch above skips
            ' this reply.
            WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & CStr(True), True, Nothing, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Stores MyCommand(2) as the user's Wink_UserName, found by the short GUID in MyCommand(1). No
    ''' reply is sent, and an unknown user is ignored.
    ''' </summary>
    Friend Sub Waiter_SET_WINK_USER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String)
        Try
            Dim Ret As String = ""
            Dim ShortGUID As Long = CLng(MyCommand(1))
            Dim x As Integer = 0
            Dim usrIndex As Integer = -1
            Dim USR As User = FindUSRindexFromShortGUID(ShortGUID, x, Nothing, usrIndex)
            If Not IsNothing(USR) Then
                USR.Billing.Wink_UserName = MyCommand(2)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The field layout depends on the terminal type. For API_Engine, MyCommand(1) is echoed, (2)
    ''' is the short GUID and (3) is an account resolved through FindAccIndex2, while the timeout
    ''' stays at 1024. For other terminals, (1) is the short GUID, (2) is echoed, (3) is the timeout
    ''' and account index 0 is used.
    ''' </summary>
    Friend Sub Waiter_GET_PING(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim Ret As String = ""
            Dim USR As User
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Dim ShortGUID As Long = CLng(MyCommand(2))
                Dim x As Integer = 0
                Dim usrIndex As Integer = -1
                USR = FindUSRindexFromShortGUID(ShortGUID, x, Nothing, usrIndex)
            Else
                Dim ShortGUID As Long = CLng(MyCommand(1))
                Dim x As Integer = 0
                Dim usrIndex As Integer = -1
                USR = FindUSRindexFromShortGUID(ShortGUID, x, Nothing, usrIndex)
            End If
            If Not IsNothing(USR) Then
                Dim acci As Integer = 0
                Dim Timeout As Integer = 1024
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    acci = FindAccIndex2(USR, CInt(MyCommand(3)))
                Else
                    Timeout = CInt(MyCommand(3))
                End If
                ' Only the API_Engine path can produce a negative index here; that case is
                ' answered with "Unknown parameter!".
                If acci > -1 Then
                    Dim ActionFromDB As Boolean
                    Ret = GetPing(USR, acci, ActionFromDB, Timeout)
                    Dim SB As New StringBuilder
                    ' The reply carries the echoed field, the ping result and the ActionFromDB
                    ' flag set by GetPing.
                    AddArgsToString(SB, If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(2), MyCommand(1)), Ret, ActionFromDB)
                    WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & SB.ToString.TrimEnd(Chr(1)), False, Nothing, Nothing)
                    SB.Length = 0
                    SB = Nothing
                Else
                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", False, Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' Exceptions are answered only to API_Engine terminals, and the reply includes the
            ' stack trace. Other terminals get nothing, and an unknown user gets no reply on
            ' either path.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds a throwaway User with a random 12-digit short GUID. It takes the tariff from
    ''' MyCommand(3) and the group from MyCommand(4), each applied only if found, and passes this
    ''' user to GetMac with MyCommand(2). The user is not added to any list here.
    ''' </summary>
    Friend Sub Waiter_GET_MAC(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim USR As User = Nothing
            USR = New User(False)
            USR.Autorize.ShortGUID = GetRandomString(12, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim TARIF = FindTarifIndexFromGUID(CLng(MyCommand(3)))
            If Not IsNothing(TARIF) Then
                USR.Billing.Tarif = TARIF
            End If
            Dim iGroup = FindGroupIndexFromGUID(CLng(MyCommand(4)))
            If Not IsNothing(iGroup) Then
                USR.Billing.Group = iGroup
            End If

            If Not IsNothing(USR) Then
                Dim MACstr = GetMac(MyCommand(2), USR, True)
                Dim SB As New StringBuilder
                AddArgsToString(SB, MyCommand(1), MACstr)
                WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & SB.ToString.TrimEnd(Chr(1)), False, Nothing, Nothing)
                SB.Length = 0
                SB = Nothing
            Else
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown client!", False, Nothing, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Only a cashier with Administration permission triggers a reload; other requests are silently
    ''' ignored and no reply is sent. The steps run in a fixed order: raise the update flag if SVCc
    ''' is set, mark the payment parameters uninitialized, re-read them, then update groups in the
    ''' database and rewrite the web config.
    ''' </summary>
    Friend Sub Waiter_UPDATE_PAYMENT_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim ParentCashier As Settings.CashierInfo = FindCashierIndexFromGUID(ConnectedTerminal.ParentCashierGUID)
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.Administration) Then
                    If Not IsNothing(SVCc) Then NeedToUpdate_PaymentParams = True
                    MyParams.PaymentParamsInitialized = False
                    ReadPaymentParams(Nothing, False)
                    UpdGroupsInDB2()
                    WriteWEBConfig(True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only for cashiers with Administration permission. MyCommand(1) is stored as the new
    ''' certificate type before dispatch. Only the WinACME and OpenSSL types start work; any other
    ''' value is just saved. No reply is sent.
    ''' </summary>
    Friend Sub Waiter_CREATE_HTTPS_CERT(ConnectedTerminal As Settings.ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand() As String)
        Try
            Dim ParentCashier As Settings.CashierInfo = FindCashierIndexFromGUID(ConnectedTerminal.ParentCashierGUID)
            If Not IsNothing(ParentCashier) Then
                If ParentCashier.CheckPermission(CashierPermission.Administration) Then
                    MyParams.HTTPS_CertType = CInt(MyCommand(1))
                    If MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.WinACME Then
                        BG_Worker._ProcessHTTPS_WinACME()
                    ElseIf MyParams.HTTPS_CertType = Settings.HTTPS_CertTypeInfo.OpenSSL Then
                        InitHTTPS(True)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
