' Runs the recurring background work of this class: a reachability check, an ad-host list refresh
' that becomes one LAN list plus two deny rules pushed to every router object, resetting of stale
' speed readings, draining of queued service jobs, and the endless TV loop. ProcessTV acts only
' once MyParams.Initialized and DB_To_Money_initialized2 are both true. It then drains the service
' stack, checks money rates and calls each enabled TV routine whose own timestamp is older than
' its interval. The TV routines add one CustomServiceInfo per catalogue entry that has no service
' with the derived GUID yet, and raise NeedToResend_Services only when SVCc is set.
' ProcessIPTVPORTAL also reads subscriber credentials, but only while LastPingState, maintained by
' CheckPing, is true.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' Refreshes LastPingState at most once per five minutes. It tries opening PingCheckURL first,
    ''' then a ping to PingCheckHost, and pings PingCheckIP only when the host ping threw.
    ''' </summary>
    Friend Sub CheckPing()
        Try
            ' A timestamp in the future, as after the clock is set back, becomes MinValue, so the
            ' five-minute test below passes at once instead of waiting for the clock to catch up.
            If (LastPingTime - Now).TotalSeconds > 0 Then LastPingTime = Date.MinValue

            If (Now - LastPingTime).TotalMinutes > 5 Then
                ' Stamped before probing, so a slow or failing check still waits five minutes
                ' before the next attempt.
                LastPingTime = Now
                Dim LastPingStateSet As Boolean = False

                Try
                    Using client = New WebClient()
                        ' Merely opening the stream counts as reachable and nothing is read from
                        ' it. Exit Sub skips both ping fallbacks, and the Using blocks still
                        ' dispose the stream and client on the way out.
                        Using stream = client.OpenRead(MyParams.PingCheckURL)
                            LastPingStateSet = True
                            LastPingState = True

                            Exit Sub
                        End Using
                    End Using
                Catch ex As Exception
                End Try

                ' Reached only when opening the URL threw; that exception is swallowed without
                ' logging.
                Try
                    ' PingTo's Boolean becomes the state as is, so a False result still sets
                    ' LastPingStateSet; only an exception leaves it False.
                    LastPingState = PingTo(MyParams.PingCheckHost, 3333)
                    LastPingStateSet = True
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try

                ' The IP fallback runs only after the host ping threw, not after it returned
                ' False.
                If LastPingStateSet = False Then
                    Try
                        LastPingState = PingTo(MyParams.PingCheckIP, 3333)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Set by ParseADsHosts when any download or parse throws. ProcessADs clears it before the
    ''' three downloads and checks it afterwards, so a partly downloaded list never replaces the
    ''' stored one.
    ''' </summary>
    Private ADsParseFailed As Boolean = False

    ''' <summary>
    ''' Rebuilds the ADs_List LAN list from three public hosts files at most every 12 hours. It
    ''' ensures the deny rules ADs_Deny and ADs_Deny2 exist and are enabled, queues the list for
    ''' every router object and flags everything for resync.
    ''' </summary>
    Friend Sub ProcessADs()
        Try
            ' The refresh runs only when StopAds is True.
            If MyParams.StopAds = False Then Exit Sub
            ' ADs_List
            ' ADs_Deny
            ' ADs_Deny2

            If (MyParams.LastADsDownload - Now).TotalSeconds > 0 Then MyParams.LastADsDownload = Date.MinValue
            ' The timestamp is stamped before downloading, so a failed run also waits 12 hours
            ' before retrying.
            If (Now - MyParams.LastADsDownload).TotalHours <= 12 Then Exit Sub
            MyParams.LastADsDownload = Now

            Dim ADsList As New List(Of String)
            ' Holds hash codes of names already taken, so a host listed by several sources is kept
            ' once, in order of first appearance. Example: if "a.host" is in the first and third
            ' files, only the first copy is added.
            Dim ADsIDList As New List(Of Integer)
            ADsParseFailed = False

            For Each adr In ParseADsHosts("https://winhelp2002.mvps.org/hosts.txt")
                Dim HashId As Integer = adr.GetHashCode
                If ADsIDList.IndexOf(HashId) >= 0 Then Continue For
                ADsIDList.Add(HashId)
                ADsList.Add(adr)
            Next
            For Each adr In ParseADsHosts("https://adaway.org/hosts.txt")
                Dim HashId As Integer = adr.GetHashCode
                If ADsIDList.IndexOf(HashId) >= 0 Then Continue For
                ADsIDList.Add(HashId)
                ADsList.Add(adr)
            Next
            For Each adr In ParseADsHosts("https://pgl.yoyo.org/adservers/serverlist.php?hostformat=hosts&showintro=0&mimetype=plaintext")
                Dim HashId As Integer = adr.GetHashCode
                If ADsIDList.IndexOf(HashId) >= 0 Then Continue For
                ADsIDList.Add(HashId)
                ADsList.Add(adr)
            Next

            ' On any failed source or an empty result, the existing list and rules are left
            ' untouched.
            If ADsParseFailed OrElse ADsList.Count = 0 Then Exit Sub
            Dim LIndex As Integer = FindLanIndex("ADs_List")
            Dim L As LanListInfo
            ' A new list is linked to the current AdsMikroTiks and logged as an automatic
            ' addition. An existing list instead gets its text replaced and its router links reset
            ' to AdsMikroTiks.
            If LIndex < 0 Then
                Dim LinkedTo As New List(Of Long)
                LinkedTo.AddRange(MyParams.AdsMikroTiks)
                L = New LanListInfo("ADs_List", Join(ADsList.ToArray, NewLineConst), False, 0, 0, 0, 0, 0,
                                    LinkedTo, 0, 0, 0, 0, 0, 0)
                WriteActionLog(InitiatorAction.LanListAdd, InitiatorType.Auto, 0, L.GUID, 0, L.Name, "", "")
                MyParams.LansList.Add(L)
            Else
                MyParams.LansList(LIndex).LanText = Join(ADsList.ToArray, NewLineConst)
                MyParams.LansList(LIndex).LinkedToTik.Clear()
                MyParams.LansList(LIndex).LinkedToTik.AddRange(MyParams.AdsMikroTiks)
                L = MyParams.LansList(LIndex)
            End If

            ' ADs_Deny targets all addresses on one side and the ad list (by L.GUID) on the other.
            ' If it already exists, it is only re-enabled and its other settings are kept.
            Dim DIndex As Integer = FindDenyIndex("ADs_Deny")
            Dim D As DenyListInfo
            If DIndex < 0 Then
                D = New DenyListInfo("", DenyListInfo.TargetType.AllAdr, L.GUID, DenyListInfo.TargetType.AdrList, False,
                                    True, "", "", 77777007007, 6, New List(Of Long), "ADs_Deny", 2, False)
                WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Auto, 0, D.GUID, 0, D.Name, "", "")
                MyParams.DenyList.Add(D)
            Else
                MyParams.DenyList(DIndex).Enabled = True
            End If

            ' ADs_Deny2 mirrors ADs_Deny with the two sides swapped, putting the list first. An
            ' existing rule is only re-enabled.
            Dim D2Index As Integer = FindDenyIndex("ADs_Deny2")
            Dim D2 As DenyListInfo
            If D2Index < 0 Then
                D2 = New DenyListInfo(L.GUID, DenyListInfo.TargetType.AdrList, "", DenyListInfo.TargetType.AllAdr, False,
                                    True, "", "", 77777007117, 6, New List(Of Long), "ADs_Deny2", 2, False)
                WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Auto, 0, D2.GUID, 0, D2.Name, "", "")
                MyParams.DenyList.Add(D2)
            Else
                MyParams.DenyList(D2Index).Enabled = True
            End If

            ' Each router object queues an edit of name, name, text and GUID, so the new list
            ' contents go out on its next sync.
            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                MyParams.MTikObjects(i).Mikro.LansListToEdit.Add(New String() {L.Name, L.Name, L.LanText, L.GUID})
            Next

            ' The resend flags are raised only when SVCc is present, but NeedToSync is set on
            ' every router object either way.
            If IsNothing(SVCc) = False Then
                NeedToResend_Lans = True
                NeedToResend_Denys = True
            End If
            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                MyParams.MTikObjects(i).NeedToSync = True
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Function ParseADsHosts(URL As String) As List(Of String)
        ParseADsHosts = New List(Of String)

        Dim xWebClient As MyWebClient = Nothing
        Try
            xWebClient = New MyWebClient()
            Try
                ' Enables TLS 1.0 through 1.2 for the whole process so HTTPS sources can be read;
                ' failure to set this is ignored.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Catch ex As Exception
            End Try

            ' The text is split on LF only, so a trailing CR stays in each line; it is one of the
            ' split separators and is trimmed again from the host.
            For Each line In Split(xWebClient.DownloadMyString(URL, 10000), vbLf)
                If line.StartsWith("#") Then Continue For
                If line.Length > 8 Then
                    Dim Parts As String() = line.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                    If Parts.Length > 1 Then ParseADsHosts.Add(Parts(1).TrimEnd(vbCr))
                End If
            Next
            xWebClient.Dispose()
            xWebClient = Nothing
        Catch ex As Exception
            ' On any exception the entries collected so far are still returned, but the flag makes
            ' ProcessADs discard the whole refresh.
            ADsParseFailed = True
            If Not IsNothing(xWebClient) Then xWebClient.Dispose()
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("NoWay16", System.Reflection.MethodBase.GetCurrentMethod().Name, "URL: " & URL & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Every three minutes, zeroes the current Rx or Tx of each user's speed field whose last
    ''' reading is over 180 seconds old, so idle users stop showing their last speed.
    ''' </summary>
    Friend Sub ProcessSpeedFields()
        Try
            If (LastProcessSpeedFields - Now).TotalSeconds > 0 Then LastProcessSpeedFields = Date.MinValue
            If (Now - LastProcessSpeedFields).TotalMinutes > 3 Then
                LastProcessSpeedFields = Now

                If MyParams.FindedSpeedFields Then
                    Dim UsersArray As New List(Of User)
                    ' The loop walks a new list that holds the current users, so changes to
                    ' Core_Base.UsersArray during the pass do not disturb it.
                    UsersArray.AddRange(Core_Base.UsersArray)

                    For iUSR = UsersArray.Count - 1 To 0 Step -1
                        ' Each user has its own Try, so a faulty user is logged and the remaining
                        ' users are still processed.
                        Try
                            Dim Usr = UsersArray(iUSR)

                            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                                Dim MyFields = Usr.PersonalInfo.Fields(i)
                                If MyFields.FieldType = FieldTypeInfo.Speed Then
                                    If IsArray(MyFields.FieldValue) Then
                                        If IsNothing(MyFields.SpeedField) = False Then
                                            ' Rx and Tx age separately: a fresh Rx with a
                                            ' four-minute-old Tx zeroes only CurTx.
                                            If (Now - MyFields.SpeedField.RxDate).TotalSeconds > 180 Then MyFields.SpeedField.CurRx = 0
                                            If (Now - MyFields.SpeedField.TxDate).TotalSeconds > 180 Then MyFields.SpeedField.CurTx = 0
                                        End If
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                    Next
                    UsersArray.Clear()
                    UsersArray = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the service jobs that were queued when the call began and then removes exactly those.
    ''' The count is captured first, so jobs appended during the pass stay for the next one.
    ''' </summary>
    Friend Sub ProcessServiceStack()
        Try
            Dim StackCount As Integer = MyParams.WorkOfServices.Count - 1
            If StackCount < 0 Then Exit Sub

            For i = 0 To StackCount
                ' Busy-waits in 1 ms sleeps while network actions are paused, and blocks the TV
                ' loop meanwhile.
                While TemporaryStopNetworkAction
                    Thread.Sleep(1)
                End While
                ' Leaving here skips the RemoveRange, so every queued job, including ones already
                ' run in this pass, remains in the list.
                If ExitInitialized Then Exit Sub

                Dim Service As WorkWithServicesInfo = MyParams.WorkOfServices(i)
                ' Null entries are skipped but are still removed with the rest.
                If IsNothing(Service) = False Then
                    Service.Go()
                    CleanlUp()
                End If
            Next

            SyncLock MyParams.WorkOfServices
                ' The lock guards only the removal. Removing the counted prefix keeps the items
                ' appended after the count was taken.
                MyParams.WorkOfServices.RemoveRange(0, StackCount + 1)
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Never returns. Each pass sleeps 1 ms, and an exception in a pass is logged before the loop
    ''' continues.
    ''' </summary>
    Friend Sub ProcessTV()
        While True
            Try
                If MyParams.Initialized And MyParams.DB_To_Money_initialized2 Then
                    ProcessServiceStack()
                    CheckMoneyRates()

                    If MyParams.UseSmotreshka Then
                        ' A future timestamp is set to now rather than MinValue, so after the
                        ' clock moves back the provider waits a full interval. A MinValue
                        ' timestamp at startup runs the provider on the first pass.
                        If (Now - MyParams.LastSmotreshkaRef).TotalSeconds < 0 Then MyParams.LastSmotreshkaRef = Now

                        If (Now - MyParams.LastSmotreshkaRef).TotalMinutes > 60 Then
                            MyParams.LastSmotreshkaRef = Now
                            ProcessSmotreshka()
                        End If
                    End If

                    If MyParams.UseOmegaTV Then
                        If (Now - MyParams.LastOmegaTVRef).TotalSeconds < 0 Then MyParams.LastOmegaTVRef = Now

                        If (Now - MyParams.LastOmegaTVRef).TotalMinutes > 60 Then
                            MyParams.LastOmegaTVRef = Now
                            ProcessOmegaTV()
                        End If
                    End If

                    If MyParams.Use24hTV Then
                        If (Now - MyParams.LastTV24hRef).TotalSeconds < 0 Then MyParams.LastTV24hRef = Now

                        If (Now - MyParams.LastTV24hRef).TotalMinutes > 60 Then
                            MyParams.LastTV24hRef = Now
                            ProcessTV24h()
                        End If
                    End If

                    If MyParams.UseTrinityTV Then
                        If (Now - MyParams.LastTrinityTVRef).TotalSeconds < 0 Then MyParams.LastTrinityTVRef = Now

                        If (Now - MyParams.LastTrinityTVRef).TotalMinutes > 60 Then
                            MyParams.LastTrinityTVRef = Now
                            ProcessTrinityTV()
                        End If
                    End If

                    If MyParams.UseSweetTV Then
                        If (Now - MyParams.LastSweetTVRef).TotalSeconds < 0 Then MyParams.LastSweetTVRef = Now

                        If (Now - MyParams.LastSweetTVRef).TotalMinutes > 60 Then
                            MyParams.LastSweetTVRef = Now
                            ProcessSweetTV()
                        End If
                    End If

                    If MyParams.UseProstoTV Then
                        If (Now - MyParams.LastProstoTVRef).TotalSeconds < 0 Then MyParams.LastProstoTVRef = Now

                        ' ProstoTV uses a 360-minute interval, as do IPTVPORTAL and Wink below;
                        ' the other providers use 60 minutes.
                        If (Now - MyParams.LastProstoTVRef).TotalMinutes > 360 Then
                            MyParams.LastProstoTVRef = Now
                            ProcessProstoTV()
                        End If
                    End If

                    If MyParams.UseMegogoTV Then
                        If (Now - MyParams.LastMegogoTVRef).TotalSeconds < 0 Then MyParams.LastMegogoTVRef = Now

                        If (Now - MyParams.LastMegogoTVRef).TotalMinutes > 60 Then
                            MyParams.LastMegogoTVRef = Now
                            ProcessMegogoTV()
                        End If
                    End If

                    If MyParams.UseIPTVPORTAL Then
                        If (Now - MyParams.LastIPTVPORTAL_TVRef).TotalSeconds < 0 Then MyParams.LastIPTVPORTAL_TVRef = Now

                        If (Now - MyParams.LastIPTVPORTAL_TVRef).TotalMinutes > 360 Then
                            MyParams.LastIPTVPORTAL_TVRef = Now
                            ProcessIPTVPORTAL()
                        End If
                    End If

                    If MyParams.UseWink Then
                        If (Now - MyParams.LastWink_TVRef).TotalSeconds < 0 Then MyParams.LastWink_TVRef = Now

                        If (Now - MyParams.LastWink_TVRef).TotalMinutes > 360 Then
                            MyParams.LastWink_TVRef = Now
                            ProcessWink()
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            Thread.Sleep(1)
        End While
    End Sub

    ''' <summary>
    ''' Creates a monthly service for each Megogo catalogue item that lacks one. Existing services
    ''' are found by GUID and left unchanged, so renamed catalogue items keep their old service
    ''' names.
    ''' </summary>
    Friend Sub ProcessMegogoTV()
        Try
            Dim NeedToDoSync As Boolean = False
            For i = 0 To MyParams.MegogoBase.Count - 1
                Dim CBaseItem = MyParams.MegogoBase(i)
                ' The GUID suffix is the first ten characters of the 64-bit hash's text, which
                ' includes a leading "-" for a negative hash. Hash text shorter than ten
                ' characters makes Substring throw, and the outer Catch then stops the loop for
                ' the remaining items.
                Dim SockHash As String = GetInt64HashCode(CBaseItem.ID).ToString.Substring(0, 10)
                Dim SERV As CustomServiceInfo = FindServiceIndexFromGUID("128505" & SockHash)
                If IsNothing(SERV) Then
                    SERV = New CustomServiceInfo("Megogo - " & CBaseItem.Name, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128505" & SockHash, 0,
                                                 False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.Megogo, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SERV.GUID, 0, SERV.Name, "", "")
                    SERV.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SERV.GetoutAfterPeriod = 0
                    ' Tag keeps the catalogue ID, because the GUID holds only part of its hash.
                    SERV.Tag = CBaseItem.ID
                    MyParams.ClientServices.Add(SERV)
                    NeedToDoSync = True
                End If
            Next

            ' Services are resent only when something was added and SVCc is present.
            If NeedToDoSync Then
                If IsNothing(SVCc) = False Then
                    NeedToResend_Services = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ProcessMegogoTV with GUID prefix 128509. It also checks UseWink itself, so
    ''' calling it directly does nothing while Wink is disabled.
    ''' </summary>
    Friend Sub ProcessWink()
        Dim URLNameText = ""
        Dim URLNameText2 = ""
        Dim PostData = ""
        Dim PostDataHeaders() As String = {}
        Dim Token As String = ""

        Try
            If MyParams.UseWink = False Then Exit Sub

            Dim NeedToDoSync As Boolean = False
            For i = 0 To MyParams.Wink_Base.Count - 1
                Dim CBaseItem = MyParams.Wink_Base(i)
                Dim SockHash As String = GetInt64HashCode(CBaseItem.ID).ToString.Substring(0, 10)
                Dim SERV As CustomServiceInfo = FindServiceIndexFromGUID("128509" & SockHash)
                If IsNothing(SERV) Then
                    SERV = New CustomServiceInfo("Wink - " & CBaseItem.Name, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128509" & SockHash, 0,
                                                 False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.Wink, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SERV.GUID, 0, SERV.Name, "", "")
                    SERV.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SERV.Tag = CBaseItem.ID
                    SERV.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(SERV)
                    NeedToDoSync = True
                End If
            Next

            If NeedToDoSync Then
                If IsNothing(SVCc) = False Then
                    NeedToResend_Services = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod().Name, "URL: " & URLNameText & NewLineConst & "Ret: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a monthly service per IPTVPORTAL catalogue item, then copies each matching user's
    ''' portal login and password into their billing data.
    ''' </summary>
    Friend Sub ProcessIPTVPORTAL()
        Dim URLNameText = ""
        Dim URLNameText2 = ""
        Dim PostData = ""
        Dim PostDataHeaders() As String = {}
        Dim Token As String = ""

        Try
            Dim NeedToDoSync As Boolean = False
            For i = 0 To MyParams.IPTVPORTAL_Base.Count - 1
                Dim CBaseItem = MyParams.IPTVPORTAL_Base(i)
                ' The GUID here is the raw ID after "128507", with no hashing, and Tag is not set
                ' for these services.
                Dim SERV As CustomServiceInfo = FindServiceIndexFromGUID("128507" & CBaseItem.ID.ToString)
                If IsNothing(SERV) Then
                    SERV = New CustomServiceInfo("IPTVPORTAL - " & CBaseItem.Name, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, "128507" & CBaseItem.ID.ToString, 0,
                                                 False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SERV.GUID, 0, SERV.Name, "", "")
                    SERV.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SERV.GetoutAfterPeriod = 0
                    MyParams.ClientServices.Add(SERV)
                    NeedToDoSync = True
                End If
            Next

            If NeedToDoSync Then
                If IsNothing(SVCc) = False Then
                    NeedToResend_Services = True
                End If
            End If

            ' The credential fetch is attempted only while CheckPing's last result was reachable.
            If LastPingState Then
                Try
                    URLNameText = MyParams.IPTVPORTAL_Host.Trim.TrimEnd("/") & "/api/jsonsql/"
                    If URLNameText.ToLower.StartsWith("http") = False Then URLNameText = "http://" & URLNameText

                    ' Nothing is sent when GetIPTVPORTALtoken returns False. The header uses
                    ' MyParams.IPTVPORTAL_SessionID, not the Token variable filled by that call.
                    If GetIPTVPORTALtoken(New String() {MyParams.IPTVPORTAL_Host, MyParams.IPTVPORTAL_Login, MyParams.IPTVPORTAL_Password}, True, Token) Then
                        PostDataHeaders = {"Iptvportal-Authorization", "sessionid=" & MyParams.IPTVPORTAL_SessionID}
                        ' A JSON-RPC select of id, username and password from the subscriber
                        ' table; each result row holds these values in that order.
                        PostData = "{""jsonrpc"":""2.0"",""id"":2,""method"":""select"",""params"":{""data"":[""id"",""username"",""password""],""from"":{""table"":""subscriber""}}}"
                        If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Out: " & PostData, False)
                        URLNameText2 = POSTWebRequest(URLNameText, PostData, PostDataHeaders, WEB_Request_Action.rPOST,
                                                      WEB_CONTENT_TYPE.JSON, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                        If MyParams.IPTVPORTAL_Logs Then WriteToLog("[dbg] IPTVPORTAL Ret: " & URLNameText2, False)

                        ' An "error" key reports its message to the action hub. Otherwise each
                        ' "result" row is read positionally: index 0 is the ID, 1 the login, 2 the
                        ' password.
                        Dim JResponse = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(URLNameText2)
                        If JResponse.ContainsKey("error") Then
                            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod().Name, "URL: " & URLNameText & NewLineConst & "Arg: " & PostData & NewLineConst & "Ret: " & JResponse("error")("message"))
                        ElseIf JResponse.ContainsKey("result") Then
                            For Each USR In CType(JResponse("result"), Collections.IEnumerable)
                                ' The portal ID is matched against users' ShortGUID2, and rows
                                ' with no matching user are ignored.
                                Dim MyUser = FindUSRindexFromShort2GUID2(USR(0), 0)
                                If IsNothing(MyUser) = False Then
                                    MyUser.Billing.IPTVPORTAL_UserID = MyUser.Autorize.ShortGUID2
                                    MyUser.Billing.IPTVPORTAL_UserLogin = USR(1)
                                    MyUser.Billing.IPTVPORTAL_UserPassword = USR(2)
                                End If
                            Next
                        End If

                    End If
                Catch ex As Exception
                    ' Request or parse failures are only reported to the action hub, not written
                    ' to the error log.
                    SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod().Name, "URL: " & URLNameText & NewLineConst & "Ret: " & ex.Message)
                End Try
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("IPTVPORTAL3", System.Reflection.MethodBase.GetCurrentMethod().Name, "URL: " & URLNameText & NewLineConst & "Ret: " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
