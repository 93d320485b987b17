' Synchronises the TV package catalogues of two external TV providers into local billing.
' ProcessOmegaTV and ProcessTV24h each fetch the provider's tariff list and build a pair of SQL
' scripts: a DELETE, then INSERTs for subscriptions and for channels. They create missing billing
' services while the matching Refresh flag is set, store the comma-joined base service GUIDs in
' MyParams, and queue a script only when its MD5 differs from the last stored one. Service GUIDs
' are the provider's tariff id prefixed with "128501" for Omega.TV or "128502" for 24h.TV, and
' CheckOmegaTV uses that prefix to recognise a user's Omega.TV service. Each sync ends by starting
' a background thread (CheckOmegaTV or CheckTV24h) that reconciles per-user state, while
' ProcessTV24hChannels is the per-packet worker used by ProcessTV24h for top-level packets and
' their add-ons.
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports MikroBILL.Settings
Imports MikroBILL.FindIndexCore
Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' Fetches base tariffs, then bundle tariffs, from the Omega.TV API and merges both into one
    ''' subscriptions script and one channels script; only base tariffs reach OmegaRootServices.
    ''' Services are created only while MyParams.Refresh_OmegaTV_Services is set. That flag is
    ''' cleared near the end of a run that throws nothing, so a failed run keeps it set for the next
    ''' attempt and starts no check thread.
    ''' </summary>
    Friend Sub ProcessOmegaTV()
        ' Declared outside the Try so the Catch can report which endpoint was being called when
        ' the error happened.
        Dim request_URL As String = ""
        Dim result As String = ""
        Try
            Dim TimeNow As DateTime = Now
            ' API_TIME and API_HASH must come from this one value, because the hash is a keyed
            ' SHA-256 of the message built from this same timestamp and an empty body.
            Dim UnixTime As String = DateToUNIXtime(TimeNow)
            request_URL = MyParams.OmegaTV_API_URL & "/tariff/base/list"
            result = Core_Base.POSTWebRequest(request_URL,
                                          "", New String() {"API_ID", MyParams.OmegaTV_PublicKey,
                                                            "API_TIME", UnixTime,
                                                            "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(UnixTime, ""), MyParams.OmegaTV_PrivateKey)},
                                          WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            ' {"result":[{"tariff_id":2,"tariff_name":"Chanel Cook","tariff_type":0,"catch_up_duration":3,"enable_recordings":0,"enable_catchup":0,"vod_rental_period":0,"vod_rental_period_type":null},{"tariff_id":3,"tariff_name":"Babyklub","tariff_type":0,"catch_up_duration":1,"enable_recordings":0,"enable_catchup":0,"vod_rental_period":0,"vod_rental_period_type":null},{"tariff_id":4,"tariff_name":"Pochvenicheski","tariff_type":0,"catch_up_duration":2,"enable_recordings":0,"enable_catchup":0,"vod_rental_period":0,"vod_rental_period_type":null},{"tariff_id":5,"tariff_name":"Sofia Pack 3","tariff_type":0,"catch_up_duration":1,"enable_recordings":0,"enable_catchup":0,"vod_rental_period":0,"vod_rental_period_type":null}],"success":true}
            Dim resultObject = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)
            ' Each script begins with a DELETE, so when queued it replaces the whole table
            ' contents rather than adding to them.
            Dim CSV_SQL_OMEGAloadtask As New StringBuilder
            Dim CSV_SQL_OMEGAloadtask_Channels As New StringBuilder

            CSV_SQL_OMEGAloadtask.AppendLine("DELETE FROM `omegatv_subscriptions`;")
            CSV_SQL_OMEGAloadtask_Channels.AppendLine("DELETE FROM `omegatv_channels`;")

            ' RootIDs holds raw tariff ids across both requests, so a tariff returned by both
            ' lists is written only once; RootServices holds prefixed GUIDs of base tariffs only.
            Dim RootIDs As New List(Of Integer)
            Dim RootServices As New List(Of Integer)
            Dim ServicesAdded As Boolean = False

            For Each OmegaTVAccount In resultObject.Item("result")
                Dim SubscriptionName As String = OmegaTVAccount("tariff_name")
                Dim SubscriptionID As String = OmegaTVAccount("tariff_id")
                ' The string id is matched against a List(Of Integer) through implicit conversion,
                ' so "3" matches 3.
                If RootIDs.IndexOf(SubscriptionID) < 0 Then
                    RootIDs.Add(SubscriptionID)
                    ' Concatenation, then conversion to Integer: tariff id 3 gives the text
                    ' "1285013" and the stored value 1285013, the same GUID looked up below.
                    RootServices.Add("128501" & SubscriptionID)

                    CSV_SQL_OMEGAloadtask.AppendLine(String.Format("INSERT INTO `omegatv_subscriptions` VALUES ('{0}','{1}');",
                                              EscapeString(SubscriptionName),
                                              EscapeString(SubscriptionID)))

                    Dim ServiceObject As CustomServiceInfo = Nothing
                    ' A service already known by this GUID is reused as it is and never renamed,
                    ' even if the tariff name has changed.
                    ServiceObject = FindIndexCore.FindServiceIndexFromGUID("128501" & SubscriptionID)
                    Dim ChList = OmegaTVAccount("hls_channels")
                    If IsNothing(ServiceObject) Then
                        If MyParams.Refresh_OmegaTV_Services Then
                            ' If another service already has this display name, "_" plus six
                            ' random characters from EtalonChars is appended, giving for example
                            ' "Omega.TV - Babyklub_ab12cd", so the new name is distinct.
                            Dim SameIndex = FindServiceIndex("Omega.TV - " & SubscriptionName)
                            Dim RandStr As String = If(IsNothing(SameIndex), "", "_" & GetRandomString(6, MyParams.EtalonChars))

                            ServiceObject = New CustomServiceInfo("Omega.TV - " & SubscriptionName & RandStr, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128501" & SubscriptionID, 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.OmegaTV, False, 0, 0, New List(Of Long)) ' use '-днев.вперед' property value as service's id in 3rd-party billing system (it is UNIXTIME) and SpecialProperty as days count in service type 0
                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ServiceObject.GUID, 0, ServiceObject.Name)
                            ' New services bill every month and have no removal period.
                            ServiceObject.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                            ServiceObject.GetoutAfterPeriod = 0
                            ' Only creation sets this flag here; it triggers the service resend
                            ' after both loops.
                            ServicesAdded = True
                            MyParams.ClientServices.Add(ServiceObject)
                        End If
                    End If
                    ' Tag carries the tariff's channel count; it is left alone when no service
                    ' exists and none was created.
                    If Not IsNothing(ServiceObject) Then ServiceObject.Tag = ChList.Count

                    ' Channel rows are written even when no service exists, and they are keyed by
                    ' the raw tariff id, not the prefixed GUID.
                    For Each Channel In ChList
                        Dim channel_id As String = Channel("id")
                        Dim channel_name As String = Channel("name")
                        Dim channel_logo As String = Channel("logo")

                        CSV_SQL_OMEGAloadtask_Channels.AppendLine(String.Format("INSERT INTO `omegatv_channels` VALUES ('{0}','{1}','{2}');",
                                                  EscapeString(channel_name),
                                                  EscapeString(channel_logo),
                                                          SubscriptionID))
                    Next
                End If
            Next

            ' A fresh timestamp and hash are computed for the second request instead of reusing
            ' the first pair.
            TimeNow = Now
            UnixTime = DateToUNIXtime(TimeNow)
            request_URL = MyParams.OmegaTV_API_URL & "/tariff/bundle/list"
            result = Core_Base.POSTWebRequest(request_URL,
                                          "", New String() {"API_ID", MyParams.OmegaTV_PublicKey,
                                                            "API_TIME", UnixTime,
                                                            "API_HASH", GenerateSHA256String(BuildOmegaTVMessage(UnixTime, ""), MyParams.OmegaTV_PrivateKey)},
                                          WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")

            ' Reusing resultObject discards the base list, but RootIDs keeps its ids, so bundle
            ' entries that repeat a base tariff are skipped.
            resultObject = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(result)

            For Each OmegaTVAccount In resultObject.Item("result")
                Dim SubscriptionName As String = OmegaTVAccount("tariff_name")
                Dim SubscriptionID As String = OmegaTVAccount("tariff_id")
                ' Bundles are never added to RootServices, so they never appear in
                ' OmegaRootServices.
                If RootIDs.IndexOf(SubscriptionID) < 0 Then
                    RootIDs.Add(SubscriptionID)

                    CSV_SQL_OMEGAloadtask.AppendLine(String.Format("INSERT INTO `omegatv_subscriptions` VALUES ('{0}','{1}');",
                                              EscapeString(SubscriptionName),
                                              EscapeString(SubscriptionID)))

                    Dim ServiceObject As CustomServiceInfo = Nothing
                    ServiceObject = FindIndexCore.FindServiceIndexFromGUID("128501" & SubscriptionID)
                    Dim ChList = OmegaTVAccount("hls_channels")
                    If IsNothing(ServiceObject) Then
                        If MyParams.Refresh_OmegaTV_Services Then
                            ' Unlike the base loop, this branch makes no duplicate-name check and
                            ' adds no random suffix.
                            ServiceObject = New CustomServiceInfo("Omega.TV - " & SubscriptionName, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128501" & SubscriptionID, 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.OmegaTV, False, 0, 0, New List(Of Long)) ' use '-днев.вперед' property value as service's id in 3rd-party billing system (it is UNIXTIME) and SpecialProperty as days count in service type 0
                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ServiceObject.GUID, 0, ServiceObject.Name)
                            ServiceObject.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                            ServiceObject.GetoutAfterPeriod = 0
                            ServicesAdded = True
                            MyParams.ClientServices.Add(ServiceObject)
                        End If
                    End If
                    If Not IsNothing(ServiceObject) Then ServiceObject.Tag = ChList.Count

                    For Each Channel In ChList
                        Dim channel_id As String = Channel("id")
                        Dim channel_name As String = Channel("name")
                        Dim channel_logo As String = Channel("logo")

                        CSV_SQL_OMEGAloadtask_Channels.AppendLine(String.Format("INSERT INTO `omegatv_channels` VALUES ('{0}','{1}','{2}');",
                                                  EscapeString(channel_name),
                                                  EscapeString(channel_logo),
                                                  SubscriptionID))
                    Next
                End If
            Next

            ' Joins the base GUIDs, for example "1285012,1285013"; TrimEnd removes the trailing
            ' comma left by the loop.
            Dim RootChannels As New StringBuilder
            For Each RS In RootServices
                RootChannels.Append(RS & ",")
            Next
            MyParams.OmegaRootServices = RootChannels.ToString.TrimEnd(",")
            RootChannels.Clear()
            RootChannels = Nothing

            ' The hash covers the whole script text, DELETE included. An unchanged catalogue in
            ' the same API order gives the same MD5 and nothing is queued, while the same tariffs
            ' in a different order produce a new hash and a requeue.
            Dim SubscriptionsMD5 As String = Core_Base.GenerateMD5(CSV_SQL_OMEGAloadtask.ToString)
            Dim ChannelsMD5 As String = Core_Base.GenerateMD5(CSV_SQL_OMEGAloadtask_Channels.ToString)
            If Not MyParams.OmegaTVChannelsMD5 = ChannelsMD5 Then
                ' Each stored MD5 is updated only after its script has been queued, so if queuing
                ' throws, the old hash stays and the next run retries.
                Core_Base.AddToSQLStack(CSV_SQL_OMEGAloadtask_Channels.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.OmegaTVChannelsMD5 = ChannelsMD5
            End If
            If Not MyParams.OmegaTVSubscriptionsMD5 = SubscriptionsMD5 Then
                Core_Base.AddToSQLStack(CSV_SQL_OMEGAloadtask.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.OmegaTVSubscriptionsMD5 = SubscriptionsMD5
            End If

            ' A resend is requested only when SVCc exists; otherwise the flag is not touched.
            If ServicesAdded Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If

            ' Reached only when nothing above threw, so a failed run leaves the flag set.
            MyParams.Refresh_OmegaTV_Services = False

            '####### OmegaTV Thread #######

            Dim PrimaryWorkingThread2_Obj As New Thread(AddressOf Me.CheckOmegaTV)
            ' Naming sits in its own Try so a failure to set the name cannot stop the thread from
            ' starting.
            Try
                PrimaryWorkingThread2_Obj.Name = "OmegaTV_Thread"
            Catch ex As Exception
            End Try
            ' ProcessOmegaTV does not wait for CheckOmegaTV, and every run starts another such
            ' thread.
            PrimaryWorkingThread2_Obj.Start()

        Catch ex As Exception
            ' Errors are logged and also sent to the action hub with the URL in use, which is the
            ' bundle URL if the second request failed.
            Core_Base.ErrorToLog(ex,,, False)
            Core_Base.SendToActionHub("omegatv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & request_URL & Core_Base.NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each user with an Omega.TV account, finds their Omega.TV service, switches the account
    ''' on or off to match the service's no-money block, and refreshes the user's code. Afterwards
    ''' it disables any removed user still switched on. The two phases have separate Try blocks, so
    ''' an error among active users still lets removed users be processed.
    ''' </summary>
    Friend Sub CheckOmegaTV()
        Try
            ' Works over a copy so the loop's indexes stay fixed even if UsersArray changes
            ' meanwhile.
            Dim UsersCopy As New List(Of User)
            UsersCopy.AddRange(UsersArray)
            For Ui = UsersCopy.Count - 1 To 0 Step -1
                Dim CurUser = UsersCopy(Ui)
                ' Only users whose OmegaTVUserID is 0 or more are checked.
                If CurUser.Billing.OmegaTVUserID > -1 Then
                    ' Scans services from last to first, and Exit For below means only the last
                    ' Omega.TV service in the list decides the status.
                    For iii = CurUser.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim CurService As CurServiceInfo = CurUser.Billing.CurServices.Item(iii)
                        Dim CurDstService As CustomServiceInfo = CurService.DstService
                        If Not IsNothing(CurDstService) Then
                            ' Omega.TV services are recognised solely by the "128501" GUID prefix
                            ' given to them in ProcessOmegaTV.
                            If CurDstService.GUID.ToString.StartsWith("128501") Then
                                If CurService.BlockedWithNoMoney2 Then
                                    ' Remote calls happen only on a change: disable when blocked
                                    ' and currently on, enable when not blocked and currently off.
                                    If CurUser.Billing.OmegaTVStatusON Then DisableOmegaTVUser(CurUser)
                                Else
                                    If Not CurUser.Billing.OmegaTVStatusON Then EnableOmegaTVUser(CurUser)
                                End If
                                ' Called for every matched user, whether or not the status
                                ' changed.
                                GetOmegaTVcode(CurUser, False, False)
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
            UsersCopy.Clear()
            UsersCopy = Nothing
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, , False, False)
        End Try

        Try
            ' RemovedUsers is read in place, not copied, and users are only disabled here, never
            ' removed from it.
            For Ui = RemovedUsers.Count - 1 To 0 Step -1
                Dim CurRemovedUser As User = RemovedUsers(Ui)
                If CurRemovedUser.Billing.OmegaTVUserID > -1 Then
                    If CurRemovedUser.Billing.OmegaTVStatusON Then
                        DisableOmegaTVUser(CurRemovedUser)
                    End If
                End If
            Next
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, , False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds SmotreshkaRootServices as a comma list of GUIDs of Smotreshka services with no
    ''' parent, meaning RootService below 1000 and an empty RootService2. Because iteration runs
    ''' from the end, the list comes out in reverse order of ClientServices.
    ''' </summary>
    Friend Sub ProcessSmotreshkaRoot()
        Try
            Dim RootChannels As New StringBuilder
            For Si = MyParams.ClientServices.Count - 1 To 0 Step -1
                ' All three tests must hold; a single entry in RootService2 excludes the service
                ' even if RootService is small.
                If (MyParams.ClientServices.Item(Si).RootService < 1000) And (MyParams.ClientServices.Item(Si).RootService2.Count = 0) And (MyParams.ClientServices.Item(Si).ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka) Then
                    RootChannels.Append(MyParams.ClientServices.Item(Si).GUID & ",")
                End If
            Next
            MyParams.SmotreshkaRootServices = RootChannels.ToString.TrimEnd(",")
            ' Setting Length to 0 empties the builder before the reference is dropped.
            RootChannels.Length = 0 ' mem
            RootChannels = Nothing
        Catch ex As Exception
            Core_Base.ErrorToLog(ex,,, False)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one 24h.TV packet: writes its subscription and channel rows and creates or links its
    ''' billing service. ParentGUID is -1 for a top-level packet, or the prefixed GUID of the packet
    ''' that lists this one as available. The caller passes its RootServices list as RootIDs, so
    ''' only base packets are recorded there, and ServicesAdded is ByRef so creations and new links
    ''' reach the caller.
    ''' </summary>
    Friend Sub ProcessTV24hChannels(ByRef R As Object, ByRef RootIDs As List(Of Integer), ByRef ServicesAdded As Boolean, ByRef TV24h_Subscriptions As StringBuilder, ByRef TV24h_Channels As StringBuilder, ParentGUID As Integer)
        Try
            Dim SubscriptionName As String = R("name")
            Dim SubscriptionID As String = R("id")
            ' Only packets whose "base" field is true become roots, stored prefixed: id 5 gives
            ' 1285025.
            Dim IsBase As Boolean = R("base")
            If IsBase Then
                RootIDs.Add("128502" & SubscriptionID)
            End If

            TV24h_Subscriptions.AppendLine(String.Format("INSERT INTO `tv24h_subscriptions` VALUES ('{0}','{1}');",
                                                  EscapeString(SubscriptionName),
                                                  EscapeString(SubscriptionID)))

            Dim ServiceObject As CustomServiceInfo = Nothing
            ServiceObject = FindIndexCore.FindServiceIndexFromGUID("128502" & SubscriptionID)
            Dim ChList = R("channels")
            If IsNothing(ServiceObject) Then
                ' Without the refresh flag a missing service stays missing, but its subscription
                ' and channel rows are still written.
                If MyParams.Refresh_TV24h_Services Then
                    Dim SameIndex = FindServiceIndex("24h.TV - " & SubscriptionName)
                    Dim RandStr As String = If(IsNothing(SameIndex), "", "_" & GetRandomString(6, MyParams.EtalonChars))

                    ServiceObject = New CustomServiceInfo("24h.TV - " & SubscriptionName & RandStr, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128502" & SubscriptionID, 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.TV24h, False, 0, 0, New List(Of Long)) ' use '-днев.вперед' property value as service's id in 3rd-party billing system (it is UNIXTIME) and SpecialProperty as days count in service type 0
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, ServiceObject.GUID, 0, ServiceObject.Name)
                    ServiceObject.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    ServiceObject.GetoutAfterPeriod = 0
                    ' A newly created add-on gets its parent straight into RootService.
                    If ParentGUID > -1 Then ServiceObject.RootService = ParentGUID
                    ServicesAdded = True
                    MyParams.ClientServices.Add(ServiceObject)
                End If
            Else
                If ParentGUID > -1 Then
                    ' Links a parent only if it is not already linked. The first parent goes into
                    ' RootService while that is negative, and later parents go into RootService2.
                    ' For example, a packet offered under 1285027 and 1285028 ends with
                    ' RootService 1285027 and RootService2 {1285028}.
                    If Not ServiceObject.RootService = ParentGUID And Not ServiceObject.RootService2.IndexOf(ParentGUID) > -1 Then
                        If ServiceObject.RootService < 0 Then
                            ServiceObject.RootService = ParentGUID
                        Else
                            ServiceObject.RootService2.Add(ParentGUID)
                        End If
                        ' A new link also sets ServicesAdded, so the service list is resent after
                        ' parent changes as well as after creations.
                        ServicesAdded = True
                    End If
                End If
            End If
            If Not IsNothing(ServiceObject) Then ServiceObject.Tag = ChList.Count

            For Each Channel In ChList
                Dim channel_id As String = Channel("id")
                Dim channel_name As String = Channel("name")
                Dim channel_logo As Object = Channel("icon")
                ' The icon may be a plain string, a JSON token wrapping a value, or something
                ' else. Token values are unwrapped, and any other shape becomes an empty string
                ' before escaping.
                If Not TypeOf (channel_logo) Is String Then
                    If TypeOf (channel_logo) Is Newtonsoft.Json.Linq.JValue Then
                        channel_logo = channel_logo.Value
                    Else
                        channel_logo = ""
                    End If
                End If

                ' Like the Omega.TV rows, channel rows are keyed by the raw packet id.
                TV24h_Channels.AppendLine(String.Format("INSERT INTO `tv24h_channels` VALUES ('{0}','{1}','{2}');",
                                              EscapeString(channel_name),
                                              EscapeString(channel_logo),
                                               SubscriptionID))
            Next
        Catch ex As Exception
            ' Errors are logged and swallowed per packet, so one bad packet does not stop the
            ' rest, though rows appended before the error stay in the scripts.
            Core_Base.ErrorToLog(ex,,, False)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads every 24h.TV packet with its available add-ons and channels and processes each
    ''' packet once through ProcessTV24hChannels. It links already-seen add-ons to every packet that
    ''' offers them. It then publishes root GUIDs, queues changed scripts and starts CheckTV24h.
    ''' </summary>
    Friend Sub ProcessTV24h()
        Try
            Dim STPMngr As MyWebClient = New MyWebClient() With {.Encoding = New System.Text.UTF8Encoding()}
            Dim tv24hDataClient As MyWebClient = STPMngr
            Try
                ' Any failure to assign the protocol setting is ignored, and the download proceeds
                ' with whatever setting is in effect.
                System.Net.ServicePointManager.SecurityProtocol = 4032
            Catch ex As Exception
            End Try
            ' The response is wrapped as {"result": ...} so it deserialises into the same
            ' dictionary shape as the Omega.TV replies, with the packet array under "result".
            Dim TV24h_result_ As String = "{""result"": " & tv24hDataClient.DownloadMyString("https://api.24h.tv/v2/packets?includes=availables,includes,channels&token=" & MyParams.TV24h_Token & "&format=json", 10000) & "}"
            Dim resultObject = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(TV24h_result_)
            Dim CSV_SQL_TV24hloadtask As New StringBuilder
            Dim CSV_SQL_TV24hloadtask_Channels As New StringBuilder

            CSV_SQL_TV24hloadtask.AppendLine("DELETE FROM `tv24h_subscriptions`;")
            CSV_SQL_TV24hloadtask_Channels.AppendLine("DELETE FROM `tv24h_channels`;")

            ' Here RootIDs holds raw ids of every packet handled so far, top-level and add-on
            ' alike, while RootServices collects prefixed base GUIDs through ProcessTV24hChannels.
            Dim RootIDs As New List(Of Integer)
            Dim RootServices As New List(Of Integer)
            Dim ServicesAdded As Boolean = False

            For Each R In resultObject.Item("result")
                Dim SubscriptionID As String = R("id")
                ' A packet already handled as an add-on of an earlier packet is not processed
                ' again as top-level, so it keeps the parent link from that earlier call.
                If RootIDs.IndexOf(SubscriptionID) < 0 Then

                    '### find and process its channels, run recursively ###


                    RootIDs.Add(SubscriptionID)

                    ' -1 marks a top-level packet, so no parent link is made.
                    ProcessTV24hChannels(R, RootServices, ServicesAdded, CSV_SQL_TV24hloadtask, CSV_SQL_TV24hloadtask_Channels, -1)
                End If

                    ' Add-ons are walked even when the packet itself was seen before, so every
                    ' parent–child pair is recorded.
                    For Each Rc In R("available")
                        Dim SubscriptionID2 As Integer = Rc("id")
                        If RootIDs.IndexOf(SubscriptionID2) < 0 Then
                            RootIDs.Add(SubscriptionID2)
                            ' The parent text, for example "1285027", is converted to Integer for
                            ' the ParentGUID parameter.
                            ProcessTV24hChannels(Rc, RootServices, ServicesAdded, CSV_SQL_TV24hloadtask, CSV_SQL_TV24hloadtask_Channels, "128502" & SubscriptionID)
                        Else
                            Dim SubscriptionName2 As String = Rc("name")

                            Dim ServiceObject As CustomServiceInfo = Nothing
                            ' For an add-on already processed, only the parent link is updated; no
                            ' rows are written again.
                            ServiceObject = FindIndexCore.FindServiceIndexFromGUID("128502" & SubscriptionID2)
                            If Not IsNothing(ServiceObject) Then
                                Dim ParentGUID As Integer = "128502" & SubscriptionID
                                ' Uses the same linking rule as ProcessTV24hChannels: first parent
                                ' into RootService while it is negative, others appended to
                                ' RootService2.
                                If Not ServiceObject.RootService = ParentGUID And Not ServiceObject.RootService2.IndexOf(ParentGUID) > -1 Then
                                    If ServiceObject.RootService < 0 Then
                                        ServiceObject.RootService = ParentGUID
                                    Else
                                        ServiceObject.RootService2.Add(ParentGUID)
                                    End If
                                    ServicesAdded = True
                                End If
                            End If
                        End If
                    Next
            Next

            Dim RootChannels As New StringBuilder
            For Each RS In RootServices
                RootChannels.Append(RS & ",")
            Next
            ' TrimEnd drops the final comma of the joined base GUIDs.
            MyParams.TV24hRootServices = RootChannels.ToString.TrimEnd(",")
            RootChannels.Clear()
            RootChannels = Nothing

            ' Same change detection as for Omega.TV: a script is queued and its hash stored only
            ' when the MD5 differs.
            Dim SubscriptionsMD5 As String = Core_Base.GenerateMD5(CSV_SQL_TV24hloadtask.ToString)
            Dim ChannelsMD5 As String = Core_Base.GenerateMD5(CSV_SQL_TV24hloadtask_Channels.ToString)
            If Not MyParams.TV24hChannelsMD5 = ChannelsMD5 Then
                Core_Base.AddToSQLStack(CSV_SQL_TV24hloadtask_Channels.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.TV24hChannelsMD5 = ChannelsMD5
            End If
            If Not MyParams.TV24hSubscriptionsMD5 = SubscriptionsMD5 Then
                Core_Base.AddToSQLStack(CSV_SQL_TV24hloadtask.ToString, False, , Settings.PaymentTypeID.BusinessRU)
                MyParams.TV24hSubscriptionsMD5 = SubscriptionsMD5
            End If
            If ServicesAdded Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If


            '####### TV24h Thread #######

            Dim PrimaryWorkingThread2_Obj As New Thread(AddressOf Me.CheckTV24h)
            Try
                PrimaryWorkingThread2_Obj.Name = "TV24h_Thread"
            Catch ex As Exception
            End Try
            PrimaryWorkingThread2_Obj.Start()
            ' Here the flag is cleared after the check thread starts, but, as for Omega.TV, only
            ' when nothing earlier threw.
            MyParams.Refresh_TV24h_Services = False

        Catch ex As Exception
            ' Errors are only logged here; unlike ProcessOmegaTV, nothing goes to the action hub.
            Core_Base.ErrorToLog(ex,,, False)
        End Try
    End Sub

End Class
End Namespace
