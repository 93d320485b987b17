' Keeps the billing service catalogue and user accounts in step with four external TV platforms.
' Each Process routine walks its provider list in MyParams and, for every entry that has no
' service whose GUID is a fixed six-digit prefix plus the entry ID, creates a monthly service,
' logs the addition and raises NeedToResend_Services when SVCc exists. Two routines go further
' when LastPingState is true. One copies each subscriber's login and password onto the matching
' user. The other compares each account's active remote services with the user's billed ones,
' deleting extras remotely and subscribing missing ones. Errors are logged or sent to the action
' hub, not rethrown.
Imports System.Net
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports Renci.SshNet.Common

Namespace ZentaLia
Partial Class BG_Class
    ''' <summary>
    ''' Registers a catalogue service for each portal base entry. When LastPingState is true, it
    ''' also pulls the subscriber table over JSON-RPC and stores each row's username and password on
    ''' the user whose short GUID matches the row's id.
    ''' </summary>
    Friend Sub ProcessIPTVPORTAL()
        Dim prUrl = ""
        Dim prReply = ""
        Dim prArg = ""
        ' Header name and value pair handed to POSTWebRequest; it stays empty until a token is
        ' obtained.
        Dim Argtemp() As String = {}
        ' Handed to the token request; its contents are not read afterwards in this routine.
        Dim prError = ""
        Try
            ' Set once any service is created, so the resend flag is raised at most once per run
            ' however many entries are new.
            Dim isUpdated As Boolean = False
            'Loading svc war
            For index = 0 To MyParams.IPTVPORTAL_Base.Count - 1
                Dim iBI = MyParams.IPTVPORTAL_Base.Item(index)

                ' Entries are matched to services by GUID, the prefix 128507 followed by the entry
                ' ID, e.g. ID 15 gives "12850715". The name is only used for display, so renaming
                ' an entry does not produce a second service.
                Dim Servc = FindServiceIndexFromGUID($"128507{iBI.ID.ToString}")

                If IsNothing(Servc) Then
                    'srv not exist
                    Dim DuplicateByName = FindServiceIndex($"IPTVPORTAL - {iBI.Name}")
                    ' When a service already holds the display name, a random six-character suffix
                    ' from EtalonChars is appended (e.g. "IPTVPORTAL - Basic_XXXXXX"), keeping
                    ' names distinguishable while the GUID remains the real key.
                    Dim additName = If(IsNothing(DuplicateByName), "", $"_{GetRandomString(6, MyParams.EtalonChars)}")
                    ' Created with zero prices and the portal service type. The arguments are
                    ' positional, so a change to the CustomServiceInfo constructor signature
                    ' touches each of the four routines here.
                    Servc = New CustomServiceInfo($"IPTVPORTAL - {iBI.Name}{additName}", 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, $"128507{iBI.ID.ToString}", 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL, False, 0, 0, New List(Of Long))
                    ' Logged with the final name, including any suffix, since the constructor has
                    ' already assigned GUID and Name.
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, Servc.GUID, 0, Servc.Name)
                    ' The monthly payment period and a zero GetoutAfterPeriod are set after
                    ' construction, not through the constructor arguments.
                    Servc.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    Servc.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(Servc)
                    isUpdated = True
                End If
            Next
            ' Resending is requested only when SVCc is present; otherwise the new services are
            ' just added to ClientServices.
            If isUpdated Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If


            ' All remote calls are skipped when LastPingState is false; the catalogue step above
            ' still runs.
            If LastPingState Then


                Try
                    prUrl = MyParams.IPTVPORTAL_Host.Trim.TrimEnd("/") & "/api/jsonsql/"
                    If Not prUrl.ToLower.StartsWith("http") Then prUrl = "http://" & prUrl
                    ' The header below reads IPTVPORTAL_SessionID, so it is built only after the
                    ' token call returns True.
                    Dim tokenState = GetIPTVPORTALtoken({MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, prError)
                    If tokenState Then
                        Argtemp = {"Iptvportal-Authorization", $"sessionid={MyParams.IPTVPORTAL_SessionID}"}

                        ' JSON-RPC select of id, username and password from the subscriber table.
                        ' Each result row is an array in that column order, which the loop below
                        ' indexes as 0, 1 and 2.
                        prArg = "{""jsonrpc"":""2.0"",""id"":2,""method"":""select"",""params"":{""data"":[""id"",""username"",""password""],""from"":{""table"":""subscriber""}}}"
                        If MyParams.IPTVPORTAL_Logs Then WriteToLog($"[dbg] IPTVPORTAL Out: {prArg}")
                        prReply = POSTWebRequest(prUrl, prArg, Argtemp, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON)
                        If MyParams.IPTVPORTAL_Logs Then WriteToLog($"[dbg] IPTVPORTAL Ret: {prReply}")
                        ' Parsed loosely into a dictionary. An error object takes precedence over
                        ' a result, and a reply with neither is ignored.
                        Dim prResult = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(prReply)
                        If prResult.ContainsKey("error") Then
                            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Arg: " & prArg & NewLineConst & "Ret: " & prResult.Item("error")("message"))
                        ElseIf prResult.ContainsKey("result") Then
                            For Each item In prResult("result")
                                ' The row id is matched against the user's short GUID, and rows
                                ' with no matching user are skipped. A non-numeric id makes CInt
                                ' throw, which lands in the Catch below and stops processing of
                                ' the remaining rows.
                                Dim u = FindIndexCore.FindUSRindexFromShort2GUID2(CInt(item(0)))
                                If Not IsNothing(u) Then
                                    u.Billing.IPTVPORTAL_UserLogin = CStr(item(1))
                                    u.Billing.IPTVPORTAL_UserPassword = CStr(item(2))
                                End If
                            Next
                        End If
                    End If


                Catch ex As Exception
                    SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
                End Try


            End If

        Catch ex As Exception
            ' Reached by failures in the catalogue step, which has no handler of its own; the
            ' error is both logged and reported.
            ErrorToLog(ex)
            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same catalogue step with prefix 128504. Then, when LastPingState is true and a
    ''' bearer token is obtained, it reconciles every remote account that maps to a local user.
    ''' Remote active services with no billed counterpart are deleted, and billed services with this
    ''' prefix that are missing from the active list are added with auto renewal.
    ''' </summary>
    Friend Sub ProcessProstoTV()
        Dim prUrl = ""
        Dim prReply = ""
        Dim prArg = ""
        Try
            Dim isUpdated As Boolean = False
            'Loading svc war
            For index = 0 To MyParams.ProstoBase.Count - 1
                Dim iBI = MyParams.ProstoBase.Item(index)

                Dim Servc = FindServiceIndexFromGUID($"128504{iBI.ID.ToString}")

                If IsNothing(Servc) Then
                    'srv not exist
                    Dim DuplicateByName = FindServiceIndex($"Prosto.TV - {iBI.Name}")
                    Dim additName = If(IsNothing(DuplicateByName), "", $"_{GetRandomString(6, MyParams.EtalonChars)}")
                    Servc = New CustomServiceInfo($"Prosto.TV - {iBI.Name}{additName}", 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, $"128504{iBI.ID.ToString}", 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, Servc.GUID, 0, Servc.Name)
                    Servc.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    Servc.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(Servc)
                    isUpdated = True
                End If
            Next
            If isUpdated Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If


            If LastPingState Then

                ' The bearer header reads MyParams.ProstoTV_Token, so it is built only once the
                ' token call succeeds.
                Dim tokenState As Boolean = GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, "")
                If tokenState Then
                    Dim Argtemp() As String = {"Authorization", $"Bearer {MyParams.ProstoTV_Token}"}

                    Try
                        ' The first GET lists account IDs; each numeric one then gets its own
                        ' object request.
                        prUrl = $"https://api.prosto.tv/v1/search/accounts"
                        prReply = POSTWebRequest(prUrl, "", Argtemp, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON)
                        Dim prSETT = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(prReply)
                        If prSETT.ContainsKey("accounts") Then
                            For Each AcStr In prSETT("accounts")
                                ' Any error for one account is reported by the Catch below, and
                                ' the remaining accounts are still processed.
                                Try
                                    ' Non-numeric account entries are skipped without any report.
                                    If IsNumeric(AcStr) Then
                                        ' Only accounts linked to a local user are touched;
                                        ' unknown remote accounts are left as they are.
                                        Dim u = FindIndexCore.FindUsrIndexFromProstoID(CInt(AcStr))
                                        If Not IsNothing(u) Then
                                            prUrl = "https://api.prosto.tv/v1/objects/" & AcStr
                                            prReply = POSTWebRequest(prUrl, "", Argtemp, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON)
                                            Dim prSVC = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(prReply)
                                            ' IDs of services marked active remotely, used by the
                                            ' second loop to decide which billed services must be
                                            ' added.
                                            Dim ActualServices As New List(Of Integer)
                                            If prSVC.ContainsKey("services") Then
                                                For Each SvcStr In prSVC("services")
                                                    ' Only services with active = 1 count. Inactive ones
                                                    ' are neither deleted nor treated as present, so a
                                                    ' billed service that is inactive remotely is posted
                                                    ' again below.
                                                    If SvcStr("active") = 1 Then
                                                        ActualServices.Add(CInt(SvcStr("id")))
                                                        If IsNothing(FindIndexCore.FindServiceHandlerFromGUID(u, "128504" & SvcStr("id"))) Then
                                                            'ВИЖУ, ЧТО У ЮЗЕРА ЕСТЬ ПОДКЛЮЧЕННЫЙ СЕРВИС, ЕГО НЕТ В МОЕМ БИЛЛИНГЕ ГУИДОВ. ОТКЛЮЧАЮ.
                                                            Try
                                                                ' Each delete has its own Try, so one failed request
                                                                ' does not stop the remaining services of this
                                                                ' account.
                                                                prUrl = "https://api.prosto.tv/v1/objects/" & u.Billing.ProstoTV_UserID & "/services/" & SvcStr("id")
                                                                prReply = POSTWebRequest(prUrl, "", Argtemp, WEB_Request_Action.rDELETE, WEB_CONTENT_TYPE.JSON)
                                                            Catch ex As Exception
                                                                SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
                                                            End Try
                                                        End If
                                                    End If
                                                Next
                                                ' Walks the billed services from the end. The list
                                                ' is not modified here, so the order only affects
                                                ' the sequence of POSTs.
                                                For ua = u.Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim Service = u.Billing.CurServices.Item(ua)
                                                    If Service.DstGUID.ToString.StartsWith("128504") Then
                                                        ' The prefix is stripped by Replace and the rest is
                                                        ' converted implicitly to Integer, e.g. DstGUID
                                                        ' 12850442 gives k = 42. A non-numeric remainder
                                                        ' throws into the per-account handler and skips that
                                                        ' account's remaining services.
                                                        Dim k As Integer = Service.DstGUID.ToString.Replace("128504", "")
                                                        If ActualServices.IndexOf(k) < 0 Then
                                                            Try
                                                                'ВИЖУ, ЧТО В СКУЛИ У ЮЗЕРА ЕСТЬ ПОДКЛЮЧЕННАЯ ПРОСТО УСЛУГА, А В ТВ НЕТ ПОДКЛЮЧЕНИЯ. ВКЛЮЧАЮ!
                                                                prArg = "{" & Chr(34) & "id" & Chr(34) & ":" & k & "," & Chr(34) & "auto_renewal" & Chr(34) & ":" & 1 & "}"
                                                                prUrl = "https://api.prosto.tv/v1/objects/" & u.Billing.ProstoTV_UserID & "/services"
                                                                prReply = POSTWebRequest(prUrl, prArg, Argtemp, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON)
                                                            Catch ex As Exception
                                                                SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Arg: " & prArg & NewLineConst & "Ret: " & ex.Message)
                                                            End Try
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Per-account handler: the failure is reported and the loop
                                    ' moves on to the next account.
                                    SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
                                End Try
                            Next
                        End If
                    Catch ex As Exception
                        ' Covers the listing request and its parsing. A failure here abandons the
                        ' whole reconciliation for this run.
                        SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
                    End Try
                End If


            End If

        Catch ex As Exception
            ErrorToLog(ex)
            SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & prUrl & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Catalogue step only, with prefix 128503 and the TrinitY type. No remote synchronisation
    ''' follows, and failures are only written to the error log.
    ''' </summary>
    Friend Sub ProcessTrinityTV()
        Try
            Dim isUpdated As Boolean = False
            'Loading svc war
            For index = 0 To MyParams.TrinitYBase.Count - 1
                Dim iBI = MyParams.TrinitYBase.Item(index)

                Dim Servc = FindServiceIndexFromGUID($"128503{iBI.ID.ToString}")

                If IsNothing(Servc) Then
                    'srv not exist
                    Dim DuplicateByName = FindServiceIndex($"TrinitY.TV - {iBI.Name}")
                    Dim additName = If(IsNothing(DuplicateByName), "", $"_{GetRandomString(6, MyParams.EtalonChars)}")
                    Servc = New CustomServiceInfo($"TrinitY.TV - {iBI.Name}{additName}", 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, $"128503{iBI.ID.ToString}", 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, Servc.GUID, 0, Servc.Name)
                    Servc.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    Servc.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(Servc)
                    isUpdated = True
                End If
            Next
            If isUpdated Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Catalogue step only, with prefix 128506 and the SweetTV type. As in the previous routine,
    ''' errors go to the error log and nothing is sent to the action hub.
    ''' </summary>
    Friend Sub ProcessSweetTV()
        Try
            Dim isUpdated As Boolean = False
            'Loading svc war
            For index = 0 To MyParams.SweetYBase.Count - 1

                Dim iBI = MyParams.SweetYBase.Item(index)

                ' A service counts as existing only if one carries this exact GUID, whatever its
                ' current name.
                Dim Servc = FindServiceIndexFromGUID($"128506{iBI.ID.ToString}")

                If IsNothing(Servc) Then
                    'srv not exist
                    Dim DuplicateByName = FindServiceIndex($"Sweet.TV - {iBI.Name}")
                    Dim additName = If(IsNothing(DuplicateByName), "", $"_{GetRandomString(6, MyParams.EtalonChars)}")
                    Servc = New CustomServiceInfo($"Sweet.TV - {iBI.Name}{additName}", 0, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, $"128506{iBI.ID.ToString}", 0, False, 0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, Servc.GUID, 0, Servc.Name)
                    Servc.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    Servc.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(Servc)
                    isUpdated = True
                End If
            Next
            If isUpdated Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
