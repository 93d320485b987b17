' Keeps the billing's client service list in step with several TV providers, and for Prosto.TV and
' Omega.TV also checks each linked subscriber's state on the provider's side. The Prosto, TrinitY
' and Sweet routines each walk a locally held packet list. They create a monthly client service,
' keyed by a fixed GUID prefix plus the packet ID, for every packet not yet in
' MyParams.ClientServices, then raise NeedToResend_Services. ProcessProstoTV goes further when the
' last ping succeeded and a token is obtained: it compares each matched user's active remote
' services with their local ones. ProcessOmegaTV reads base and bundle tariffs from the signed
' Omega.TV API and queues SQL that rewrites the subscription and channel tables, but only when a
' table's content hash changed. It then starts CheckOmegaTV on its own thread to switch users on
' or off and refresh their codes.
Imports System.Net
Imports System.Text
Imports OpenPop
Imports OpenPop.Pop3
Imports OpenPop.Common.Logging
Imports Renci.SshNet
Imports Renci.SshNet.Sftp
Imports Renci.SshNet.Common
Imports Renci.SshNet.Security
Imports Renci.SshNet.Security.Cryptography
Imports Ionic.Zip
Imports System.Net.Mail
Imports ZentaLia.DataProcessor
Imports ZentaLia.Core_Base
Imports ZentaLia.FindIndexCore
Imports ZentaLia.DataTableSerializer
Imports Newtonsoft.Json
Imports ZentaLia.ExtractorExtension


Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' Creates missing Prosto.TV client services from MyParams.ProstoBase, then reconciles remote
    ''' accounts with local users; every failure is reported to the action hub instead of being
    ''' thrown.
    ''' </summary>
    Friend Sub ProcessProstoTV()
        ' Declared outside the Try so every catch handler can report the last URL and request body
        ' that were used.
        Dim RequestURL As String = ""
        Dim ret As String = ""
        Dim Content = ""
        Try


            Dim NeedAddUpdateServices As Boolean = False
            ' The service GUID is the text "128504" followed by the packet ID, for example ID 7
            ' gives "1285047"; the lookup here and the StartsWith checks below depend on this
            ' exact concatenation.
            For i = 0 To MyParams.ProstoBase.Count - 1

                Dim PacketInfo = MyParams.ProstoBase(i)

                Dim ExistService = FindServiceIndexFromGUID("128504" & PacketInfo.ID.ToString)
                If IsNothing(ExistService) Then

                    ' The service is built with zero price and default flags. The monthly payment
                    ' type and GetoutAfterPeriod are set after construction, and the creation is
                    ' logged before the service joins the shared list.
                    ExistService = New Settings.CustomServiceInfo("Prosto.TV - " & PacketInfo.Name, 0,
                                                                  Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                                                                  "128504" & PacketInfo.ID.ToString,
                                                                  0, False, 0.0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ExistService.GUID, 0, ExistService.Name)
                    ExistService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    ExistService.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(ExistService)
                    NeedAddUpdateServices = True
                End If
            Next

            ' The resend flag is raised only when at least one service was created and SVCc is not
            ' Nothing.
            If NeedAddUpdateServices Then
                If Not IsNothing(SVCc) Then NeedToResend_Services = True
            End If

            ' The service creation above runs on every call, but the remote reconciliation runs
            ' only while LastPingState is true.
            If LastPingState Then

                Dim ret2 As String = ""
                ' The Authorization header reads MyParams.ProstoTV_Token after this call succeeds;
                ' if no token is obtained, nothing is requested.
                If GetProstoTVtoken({MyParams.ProstoTV_Login, MyParams.ProstoTV_Password}, True, ret2) Then
                    Dim Headers = {"Authorization", "Bearer " & MyParams.ProstoTV_Token}
                    Try
                        RequestURL = "https://api.prosto.tv/v1/search/accounts"
                        ' GET of the whole account list; a response without an "accounts" key ends
                        ' the reconciliation without error.
                        ret = POSTWebRequest(RequestURL, "", Headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON)
                        Dim model = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
                        If model.ContainsKey("accounts") Then

                            ' Entries that are not numeric, or that FindUsrIndexFromProstoID
                            ' cannot match to a user, are skipped silently.
                            For Each AcID In model("accounts")
                                ' Errors for a single account are reported, and one bad object or
                                ' response does not stop the rest of the list.
                                Try
                                    If IsNumeric(AcID) Then

                                        Dim fUSER = FindUsrIndexFromProstoID(AcID)

                                        If Not IsNothing(fUSER) Then

                                            RequestURL = "https://api.prosto.tv/v1/objects/" & AcID
                                            ret = POSTWebRequest(RequestURL, "", Headers, WEB_Request_Action.rGET, WEB_CONTENT_TYPE.JSON)
                                            Dim model2 = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)
                                            ' Collects the IDs of the services whose "active"
                                            ' field is 1; the second pass below uses this list to
                                            ' find local services that are missing remotely.
                                            Dim ServiceIDs As New List(Of Integer)
                                            If model2.ContainsKey("services") Then
                                                For Each serv In model2("services")

                                                    If serv("active") = 1 Then
                                                        ServiceIDs.Add(serv("id"))

                                                        ' When the user has no local handler for the
                                                        ' "128504" GUID of an active remote service, a
                                                        ' DELETE is sent for that service on the user's
                                                        ' ProstoTV_UserID object; a failure is reported and
                                                        ' the loop carries on.
                                                        If IsNothing(FindServiceHandlerFromGUID(fUSER, "128504" & serv("id"))) Then

                                                            Try
                                                                RequestURL = "https://api.prosto.tv/v1/objects/" & fUSER.Billing.ProstoTV_UserID & "/services/" & serv("id")
                                                                ret = POSTWebRequest(RequestURL, "", Headers, WEB_Request_Action.rDELETE, WEB_CONTENT_TYPE.JSON)
                                                            Catch ex As Exception
                                                                SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                                                        "URL: " & RequestURL & NewLineConst &
                                                                                        "Ret: " & ex.Message)
                                                            End Try
                                                        End If
                                                    End If
                                                Next


                                                ' Walks the user's local services from the end. For
                                                ' each GUID with the prefix, the prefix is stripped
                                                ' to get the remote ID, so "12850412" gives 12. If
                                                ' 12 is not among the active remote IDs, a POST with
                                                ' {"id":12,"auto_renewal":1} adds it.
                                                For s As Integer = fUSER.Billing.CurServices.Count - 1 To 0 Step -1
                                                    Dim cs = fUSER.Billing.CurServices(s)
                                                    If cs.DstGUID.ToString.StartsWith("128504") Then

                                                        Dim serviceID As Integer = cs.DstGUID.ToString.Replace("128504", "")
                                                        If ServiceIDs.IndexOf(serviceID) < 0 Then

                                                            Try
                                                                Content = "{""id"":" & serviceID & ",""auto_renewal"":" & 1 & "}"
                                                                RequestURL = "https://api.prosto.tv/v1/objects/" & fUSER.Billing.ProstoTV_UserID & "/services"
                                                                ret = POSTWebRequest(RequestURL, Content, Headers, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.JSON)
                                                            Catch ex As Exception
                                                                SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                                                       "URL: " & RequestURL & NewLineConst &
                                                                                       "Arg: " & Content & NewLineConst &
                                                                                       "Ret: " & ex.Message)
                                                            End Try
                                                        End If

                                                    End If
                                                Next

                                            End If

                                        End If

                                    End If

                                Catch ex As Exception
                                    ' The reported URL is whichever request ran last for this
                                    ' account: the object read, a DELETE or a POST.
                                    SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                                                "URL: " & RequestURL & NewLineConst &
                                                                                "Ret: " & ex.Message)
                                End Try
                            Next


                        End If
                    Catch ex As Exception
                        ' Catches failures of the account list request or its parsing; the
                        ' per-account loop above has its own handler.
                        SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                                                "URL: " & RequestURL & NewLineConst &
                                                                                "Ret: " & ex.Message)
                    End Try

                End If

            End If
        Catch ex As Exception
            ' Last-resort handler for errors outside the remote section, such as the service
            ' creation loop; it logs the error and reports it as well.
            ErrorToLog(ex)
            SendToActionHub("prosto_tv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                    "URL: " & RequestURL & NewLineConst &
                                                    "Ret: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same service creation as in ProcessProstoTV, using the "128503" prefix and the TrinitY
    ''' service type; it makes no remote calls, and errors go only to ErrorToLog.
    ''' </summary>
    Friend Sub ProcessTrinityTV()
        Try


            Dim NeedAddUpdateServices As Boolean = False
            For i = 0 To MyParams.TrinitYBase.Count - 1

                Dim PacketInfo = MyParams.TrinitYBase(i)

                Dim ExistService = FindServiceIndexFromGUID("128503" & PacketInfo.ID.ToString)
                If IsNothing(ExistService) Then

                    ExistService = New Settings.CustomServiceInfo("TrinitY.TV - " & PacketInfo.Name, 0,
                                                                  Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                                                                  "128503" & PacketInfo.ID.ToString,
                                                                  0, False, 0.0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ExistService.GUID, 0, ExistService.Name)
                    ExistService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    ExistService.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(ExistService)
                    NeedAddUpdateServices = True
                End If
            Next

            If NeedAddUpdateServices Then
                If Not IsNothing(SVCc) Then NeedToResend_Services = True
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Same service creation again, with the "128506" prefix and the SweetTV service type, and no
    ''' remote calls.
    ''' </summary>
    Friend Sub ProcessSweetTV()
        Try


            Dim NeedAddUpdateServices As Boolean = False
            For i = 0 To MyParams.SweetYBase.Count - 1

                Dim PacketInfo = MyParams.SweetYBase(i)

                Dim ExistService = FindServiceIndexFromGUID("128506" & PacketInfo.ID.ToString)
                If IsNothing(ExistService) Then

                    ExistService = New Settings.CustomServiceInfo("Sweet.TV - " & PacketInfo.Name, 0,
                                                                  Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                                                                  "128506" & PacketInfo.ID.ToString,
                                                                  0, False, 0.0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ExistService.GUID, 0, ExistService.Name)
                    ExistService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    ExistService.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(ExistService)
                    NeedAddUpdateServices = True
                End If
            Next

            If NeedAddUpdateServices Then
                If Not IsNothing(SVCc) Then NeedToResend_Services = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reads Omega.TV base and bundle tariffs, refreshes the local subscription and channel tables,
    ''' optionally creates services, and then starts the per-user status check.
    ''' </summary>
    Friend Sub ProcessOmegaTV()
        Dim RequestURL As String = ""
        Dim ret As String = ""


        Try
            ' Each request is signed with the current UNIX time: API_HASH is GenerateSHA256String
            ' over BuildOmegaTVMessage(UNIXtime) with the private key. The time is taken again
            ' before the second request so that each request carries its own timestamp.
            Dim dtt = Now
            Dim UNIXtime As String = DateToUNIXtime(dtt)
            RequestURL = MyParams.OmegaTV_API_URL & "/tariff/base/list"


            ret = POSTWebRequest(RequestURL, "",
                             {"API_ID", MyParams.OmegaTV_PublicKey,
                              "API_TIME", UNIXtime,
                              "API_HASH", Core_Base.GenerateSHA256String(Core_Base.BuildOmegaTVMessage(UNIXtime), MyParams.OmegaTV_PrivateKey)},
                             WEB_Request_Action.rPOST,
                             WEB_CONTENT_TYPE.URLENCODE)


            Dim model = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)

            ' Both scripts begin by deleting every row, so a queued script replaces the table's
            ' whole content instead of merging into it.
            Dim SQL As New StringBuilder
            Dim SQL2 As New StringBuilder
            SQL.AppendLine("DELETE FROM `omegatv_subscriptions`;")
            SQL2.AppendLine("DELETE FROM `omegatv_channels`;")
            ' PacketIDs removes duplicates across both tariff lists, so a tariff seen first in the
            ' base list is not inserted again from the bundle list. PacketsR collects base tariffs
            ' only.
            Dim PacketIDs As New List(Of Integer)

            Dim PacketsR As New List(Of Integer)
            Dim NeedAddUpdateServices As Boolean = False

            Dim result = model("result")
            For Each packet In result
                Dim tariff_name As String = packet("tariff_name")
                Dim tariff_id As String = packet("tariff_id")

                ' tariff_id is converted to Integer for this list, so an ID that is not numeric
                ' throws and ends the whole run in the outer catch.
                If PacketIDs.IndexOf(tariff_id) < 0 Then

                    PacketIDs.Add(tariff_id)
                    ' For example, tariff "15" is stored as the number 12850115; these values are
                    ' later joined into MyParams.OmegaRootServices.
                    PacketsR.Add("128501" & tariff_id)
                    SQL.AppendLine(String.Format("INSERT INTO `omegatv_subscriptions` VALUES ('{0}','{1}');", EscapeString(tariff_name), EscapeString(tariff_id)))


                    Dim ExistService = FindServiceIndexFromGUID("128501" & tariff_id)
                    Dim ChannelsModel = packet("hls_channels")

                    ' A new service is created only while Refresh_OmegaTV_Services is true; that
                    ' flag is cleared at the end of a successful run, so later runs only update
                    ' existing services.
                    If IsNothing(ExistService) Then
                        If MyParams.Refresh_OmegaTV_Services Then
                            ExistService = New Settings.CustomServiceInfo("Omega.TV - " & tariff_name, 0,
                                                                                Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                                                                                "128501" & tariff_id,
                                                                                0, False, 0.0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV, False, 0, 0, New List(Of Long))
                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ExistService.GUID, 0, ExistService.Name)
                            ExistService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                            ExistService.GetoutAfterPeriod = 0
                            NeedAddUpdateServices = True
                            MyParams.ClientServices.Add(ExistService)
                        End If
                    End If

                    ' Tag receives the channel count of the tariff, so a tariff with 40
                    ' hls_channels sets Tag to 40; tariffs with no service are left untagged.
                    If ExistService IsNot Nothing Then ExistService.Tag = ChannelsModel.Count

                    '' добавляем пакет
                    For Each channel In ChannelsModel
                        Dim id As String = channel("id")
                        Dim name As String = channel("name")
                        Dim logo As String = channel("logo")
                        ' Each channel row stores the name, logo and owning tariff ID, all passed
                        ' through EscapeString before being placed in the quoted SQL values.
                        SQL2.AppendLine(String.Format("INSERT INTO `omegatv_channels` VALUES ('{0}','{1}','{2}');", EscapeString(name), EscapeString(logo), EscapeString(tariff_id)))
                    Next


                End If
            Next


            dtt = Now
            UNIXtime = DateToUNIXtime(dtt)
            ' The bundle list is processed exactly like the base list, except that its tariffs are
            ' not added to PacketsR.
            RequestURL = MyParams.OmegaTV_API_URL & "/tariff/bundle/list"


            ret = POSTWebRequest(RequestURL, "",
                                 {"API_ID", MyParams.OmegaTV_PublicKey,
                                  "API_TIME", UNIXtime,
                                  "API_HASH", Core_Base.GenerateSHA256String(Core_Base.BuildOmegaTVMessage(UNIXtime), MyParams.OmegaTV_PrivateKey)},
                                 WEB_Request_Action.rPOST,
                                 WEB_CONTENT_TYPE.URLENCODE)


            model = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(ret)

            result = model("result")
            For Each packet In result
                Dim tariff_name As String = packet("tariff_name")
                Dim tariff_id As String = packet("tariff_id")

                If PacketIDs.IndexOf(tariff_id) < 0 Then

                    PacketIDs.Add(tariff_id)
                    SQL.AppendLine(String.Format("INSERT INTO `omegatv_subscriptions` VALUES ('{0}','{1}');", EscapeString(tariff_name), EscapeString(tariff_id)))


                    Dim ExistService = FindServiceIndexFromGUID("128501" & tariff_id)
                    Dim ChannelsModel = packet("hls_channels")

                    If IsNothing(ExistService) Then
                        If MyParams.Refresh_OmegaTV_Services Then
                            ExistService = New Settings.CustomServiceInfo("Omega.TV - " & tariff_name, 0,
                                                                                Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays,
                                                                                "128501" & tariff_id,
                                                                                0, False, 0.0, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV, False, 0, 0, New List(Of Long))
                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ExistService.GUID, 0, ExistService.Name)
                            ExistService.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                            ExistService.GetoutAfterPeriod = 0
                            NeedAddUpdateServices = True
                            MyParams.ClientServices.Add(ExistService)
                        End If
                    End If

                    If ExistService IsNot Nothing Then ExistService.Tag = ChannelsModel.Count

                    '' добавляем пакет
                    For Each channel In ChannelsModel
                        Dim id As String = channel("id")
                        Dim name As String = channel("name")
                        Dim logo As String = channel("logo")
                        SQL2.AppendLine(String.Format("INSERT INTO `omegatv_channels` VALUES ('{0}','{1}','{2}');", EscapeString(name), EscapeString(logo), EscapeString(tariff_id)))
                    Next


                End If
            Next
            Dim sb As New StringBuilder

            For Each pp In PacketsR
                sb.Append(pp & ",")
            Next
            ' The prefixed base IDs are joined with commas and the trailing comma is trimmed, so
            ' {12850115, 12850120} becomes "12850115,12850120" and an empty list becomes "".
            MyParams.OmegaRootServices = sb.ToString.TrimEnd(",")
            sb.Clear()
            sb = Nothing

            ' The MD5 of each script, DELETE lines included, is compared with the stored hash.
            ' Only a changed script is queued, channels before subscriptions, and the hash is
            ' saved after queueing, so unchanged data causes no database writes.
            Dim MD5A As String = GenerateMD5(SQL.ToString)
            Dim MD5B As String = GenerateMD5(SQL2.ToString)
            If MyParams.OmegaTVChannelsMD5 <> MD5B Then

                AddToSQLStack(SQL2.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.OmegaTVChannelsMD5 = MD5B
            End If

            If MyParams.OmegaTVSubscriptionsMD5 <> MD5A Then

                AddToSQLStack(SQL.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.OmegaTVSubscriptionsMD5 = MD5A
            End If

            If NeedAddUpdateServices Then
                If Not IsNothing(SVCc) Then NeedToResend_Services = True
            End If

            ' Reached only if everything above succeeded; after an exception the flag stays set
            ' and the next run may still create services.
            MyParams.Refresh_OmegaTV_Services = False


            ' The status check runs on a separate named thread and this method does not wait for
            ' it. A failure to set the name is ignored, and any earlier exception means the thread
            ' is not started at all.
            Dim oThread = New Threading.Thread(AddressOf CheckOmegaTV)
            Try
                oThread.Name = "OmegaTV_Thread"
            Catch
            End Try
            oThread.Start()

        Catch ex As Exception

            ErrorToLog(ex)
            SendToActionHub("omegatv", System.Reflection.MethodBase.GetCurrentMethod.Name,
                                            "URL: " & RequestURL & NewLineConst &
                                            "Ret: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the Omega.TV on/off state of every linked user with their local blocking flag, and
    ''' disables any linked users that were removed.
    ''' </summary>
    Friend Sub CheckOmegaTV()

        Try
            ' Iterates over a new list holding the current UsersArray entries rather than over
            ' UsersArray itself.
            Dim _usr = New List(Of User)
            _usr.AddRange(UsersArray)
            ''проверка статусов
            For u As Integer = _usr.Count - 1 To 0 Step -1
                Dim fUser = _usr(u)
                ' Only users with an OmegaTVUserID of zero or more are checked; a value of -1
                ' means the user is skipped.
                If fUser.Billing.OmegaTVUserID > -1 Then


                    ' The first current service whose DstService GUID carries the "128501" prefix
                    ' decides the state: blocked for lack of money disables the user if they are
                    ' on, otherwise enables them if they are off. Then the code is refreshed and
                    ' the loop stops, so each user is handled at most once.
                    For s As Integer = fUser.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim cs = fUser.Billing.CurServices(s)


                        Dim fService = cs.DstService
                        If Not IsNothing(fService) Then
                            If fService.GUID.ToString.StartsWith("128501") Then

                                If cs.BlockedWithNoMoney2 Then
                                    If fUser.Billing.OmegaTVStatusON Then
                                        DisableOmegaTVUser(fUser)
                                    End If
                                Else
                                    If Not fUser.Billing.OmegaTVStatusON Then
                                        EnableOmegaTVUser(fUser)
                                    End If
                                End If

                                GetOmegaTVcode(fUser)
                                Exit For
                            End If
                        End If

                    Next
                End If
            Next
            _usr.Clear()
            _usr = Nothing
        Catch ex As Exception
            ' An exception here stops the remaining users in this pass, but the removed-users pass
            ' below still runs because it has its own Try.
            ErrorToLog(ex, "", False)
        End Try

        Try
            ' Removed users who are linked and still switched on are disabled; unlike active
            ' users, their codes are not refreshed.
            For u As Integer = RemovedUsers.Count - 1 To 0 Step -1
                Dim fUser = RemovedUsers(u)
                If fUser.Billing.OmegaTVUserID > -1 Then
                    If fUser.Billing.OmegaTVStatusON Then DisableOmegaTVUser(fUser)

                End If

            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False)
        End Try
    End Sub


End Class
End Namespace
