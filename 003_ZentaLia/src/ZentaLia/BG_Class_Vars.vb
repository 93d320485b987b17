' Synchronises billing with the Smotreshka service and refreshes local network address caches.
' ProcessSmotreshka runs three passes in order. The first pulls the provider's subscription
' catalogue into SQL scripts and local service records. The second reads every provider account to
' enable or disable subscriptions per user. The third posts back any unblocked local subscription
' that the provider did not list. The second and third passes share each user's
' tmp_SmotreshkaFindedServices list, which the second pass clears and refills. GetAllIPs caches
' this machine's IPv4 addresses, and ProcessHostIP copies resolved host addresses into LAN ranges
' and mirrors the LAN list into each MTik object's edit list.
Imports System.Text
Imports System.Net
Imports System.Net.NetworkInformation

Imports Newtonsoft.Json

Namespace ZentaLia
Friend Partial Class BG_Class


#Region "Smotreshka.tv"

    ''' <summary>
    ''' Each pass has its own Try block, so a failed catalogue download still lets the two account
    ''' passes run.
    ''' </summary>
    Friend Sub ProcessSmotreshka()
        Dim retstr As String = ""
        Dim retsubs As String = ""
        Dim retacc As String = ""

        Dim cmdid As String

        Try
            Dim SmWC As New MyWebClient
            ' A URL under ten characters counts as not configured. Exit Sub here skips every pass
            ' and leaves Refresh_Smotreshka_Services set.
            If MyParams.SmotreshkaURL.Length < 10 Then Exit Sub

            ' Scans the configured services before any are added below. If none has the Smotreshka
            ' type, ProcessSmotreshkaRoot runs once the catalogue is built.
            Dim SmotreshkaDisabled As Boolean = True
            For iM As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim TSI = MyParams.ClientServices(iM)
                If TSI.ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
                    SmotreshkaDisabled = False : Exit For
                End If
            Next

            Try
                ' Enables TLS 1.0 to 1.2 process-wide before the HTTPS call. A failure to set it
                ' is ignored and the download is attempted anyway.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Catch ex As Exception

            End Try

            retsubs = "https://" & MyParams.SmotreshkaURL.ToLower().Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/subscriptions"
            ' The response body is wrapped as the value of a "result" key so it can be
            ' deserialized into a dictionary. Each item below is then read through its "id",
            ' "name" and "channels" keys.
            retstr = "{" & Chr(34) & "result" & Chr(34) & ": " & SmWC.DownloadMyString(retsubs, 60000) & "}"
            Dim ServResult = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(retstr)

            Dim ResultEarr = ServResult("result")

            If retstr.Length > 0 Then
                Dim strSubs As New StringBuilder
                Dim strChannels As New StringBuilder

                Dim SubList As New List(Of CustomServiceInfo)
                Dim AddedSubs As New List(Of CustomServiceInfo)

                ' Starts above any service GUID so the first created service lowers it. It ends as
                ' the smallest GUID created in this run.
                Dim MaxSmServ As Long = 9999999999999

                ' Each script begins by emptying its table, so applying it replaces the whole
                ' table with the current catalogue rather than merging.
                strSubs.AppendLine("DELETE FROM `smotreshka_subscriptions`;")
                strChannels.AppendLine("DELETE FROM `smotreshka_channels`;")
                Dim AddedServices As New List(Of Long)
                For Each mrow In ResultEarr
                    Dim SmServ_ID As String = mrow("id")
                    Dim SmServ_Name As String = mrow("name")
                    ' An empty name is stored as a single space.
                    If SmServ_Name.Length = 0 Then SmServ_Name = " "
                    Dim channels = mrow("channels")
                    ' Items lacking an id or a channels list are skipped entirely: they get no SQL
                    ' row and no service.
                    If Not IsNothing(SmServ_ID) And Not IsNothing(channels) Then
                        If SmServ_ID.Length > 0 Then
                            strSubs.AppendLine(String.Format("INSERT INTO `smotreshka_subscriptions` VALUES ('{0}','{1}');", EscapeString(SmServ_Name), EscapeString(SmServ_ID)))
                            ' Local service GUIDs are the digits 128500 followed by the provider
                            ' id, so id "105" maps to 128500105. The later passes recover the id
                            ' with Substring(6).
                            Dim CurSmServID = FindIndexCore.FindServiceIndexFromGUID(128500 & SmServ_ID)

                            ' Unknown subscriptions become local services only while
                            ' Refresh_Smotreshka_Services is set. That flag is cleared after this
                            ' pass, so creation happens on a single run per request.
                            If IsNothing(CurSmServID) Then
                                Dim ChkGrp As New List(Of Long)
                                If MyParams.Smotreshka_By_Client Then ChkGrp.Add(12211221122112)
                                If MyParams.Refresh_Smotreshka_Services Then
                                    ' New services are named from Strings(1243) plus the provider
                                    ' name. They are billed every month and have GetoutAfterPeriod
                                    ' 0.
                                    CurSmServID = New CustomServiceInfo(Strings(1243) & " - " & SmServ_Name, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, 128500 & SmServ_ID, 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.Smotreshka, False, 0, 0, ChkGrp)
                                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, CurSmServID.GUID, 0, CurSmServID.Name, "", "")
                                    CurSmServID.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                                    CurSmServID.GetoutAfterPeriod = 0

                                    If MaxSmServ > CurSmServID.GUID Then MaxSmServ = CurSmServID.GUID

                                    If CurSmServID.GUID < 128500105 Or CurSmServID.GUID = 128500109 Or CurSmServID.GUID = 128500118 Or CurSmServID.GUID = 128500116 Or CurSmServID.GUID = 1285001001 Or CurSmServID.GUID = 128500117 Then AddedServices.Add(CurSmServID.GUID) 'таро гадание не сбрасываем
                                    AddedSubs.Add(CurSmServID)
                                    ' The new service joins ClientServices at once and is also
                                    ' kept in AddedSubs, which decides below whether services must
                                    ' be resent.
                                    MyParams.ClientServices.Add(CurSmServID)
                                End If
                            End If
                            If channels.Count > 0 Then
                                Dim chcnt As Integer = 0
                                For Each ch In channels
                                    ' A channel that has a regions list is kept only if
                                    ' MyParams.SmotreshkaRegion is among them. A channel without
                                    ' that key is kept for every region.
                                    If ch.ContainsKey("regions") Then
                                        Dim rgFind As Boolean = False
                                        For Each rg In ch("regions")
                                            If rg = MyParams.SmotreshkaRegion Then
                                                rgFind = True
                                                Exit For
                                            End If
                                        Next
                                        If Not rgFind Then Continue For
                                    End If
                                    Dim smch_name As String = ch("name")
                                    Dim smch_img As String = ch("image")

                                    strChannels.AppendLine(String.Format("INSERT INTO `smotreshka_channels` VALUES ('{0}','{1}','{2}');", EscapeString(smch_name), EscapeString(smch_img), EscapeString(SmServ_ID)))
                                    chcnt += 1
                                Next
                                ' Tag receives the number of channels written for this
                                ' subscription after region filtering, or 0 when the list is
                                ' empty. It stays untouched when no local service exists.
                                If Not IsNothing(CurSmServID) Then CurSmServID.Tag = chcnt
                            Else
                                If Not IsNothing(CurSmServID) Then CurSmServID.Tag = 0
                            End If

                        End If
                    End If
                Next

                ' Hashes of the generated scripts are compared with the stored ones so the SQL is
                ' queued only when the output changed. Each stored hash is updated right after its
                ' script is queued.
                Dim md5S As String = GenerateMD5(strSubs.ToString)
                Dim md5C As String = GenerateMD5(strChannels.ToString)

                If MyParams.SmotreshkaChannelsMD5 <> md5C Then
                    AddToSQLStack(strChannels.ToString, False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                    MyParams.SmotreshkaChannelsMD5 = md5C
                End If
                If MyParams.SmotreshkaSubscriptionsMD5 <> md5S Then
                    AddToSQLStack(strSubs.ToString, False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                    MyParams.SmotreshkaSubscriptionsMD5 = md5S
                End If
                Try
                    ' Removes the smallest newly created GUID from AddedServices, if any service
                    ' was created.
                    AddedServices.Remove(MaxSmServ)
                Catch ex As Exception
                End Try

                If SmotreshkaDisabled Then ProcessSmotreshkaRoot()

                If AddedSubs.Count > 0 Then
                    ' A resend of the service list is flagged only when a service was created and
                    ' SVCc exists.
                    If Not IsNothing(SVCc) Then NeedToResend_Services = True
                End If

            End If

        Catch ex As Exception
            ' Failures of the catalogue pass are logged and reported with the URL, and the account
            ' passes still run.
            ErrorToLog(ex, "", True, False, False)
            SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & retsubs & NewLineConst & "Ret: " & ex.Message)
        End Try
        ' Cleared whether the catalogue pass succeeded or failed.
        MyParams.Refresh_Smotreshka_Services = False


        Try
            Dim SmWC As New MyWebClient

            ' Every user's found-subscription list is cleared before the accounts download. A user
            ' absent from the response, or a failed download, therefore leaves that list empty for
            ' the third pass.
            For UsrInd As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim CurUsr As User = UsersArray(UsrInd)
                CurUsr.Billing.tmp_SmotreshkaFindedServices.Clear()
            Next

            Try
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Catch ex As Exception

            End Try

            ' Requests all accounts on one page by using a very large page_size.
            retsubs = "https://" & MyParams.SmotreshkaURL.ToLower().Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts?page_size=10000000&page=0"
            retstr = SmWC.DownloadMyString(retsubs, 60000)
            Dim ServResult = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(retstr)

            Dim LastUsrTxt As String = ""

            For Each usr In ServResult("accounts")
                Try
                    ' Accounts with no matching local user are ignored. LastUsrTxt holds the last
                    ' matched login for error reports.
                    Dim CurUsr As User = FindIndexCore.FindUsrIndexFromSmotreshkaID(usr("id"))
                    If Not IsNothing(CurUsr) Then
                        LastUsrTxt = CurUsr.Autorize.Login
                        For Each ssub In usr("subscriptions")
                            ' Records the provider's subscription ids for this user. The third
                            ' pass looks up local service ids in this list.
                            CurUsr.Billing.tmp_SmotreshkaFindedServices.Add(ssub("id"))
                        Next
                        Dim CurUsedServIDs As New List(Of Integer)

                        CurUsr.Billing.SmotreshkaLogin = usr("username")

                        ' Walks the user's local services backwards. For each Smotreshka service
                        ' not blocked for lack of money, Substring(6) strips the 128500 prefix, so
                        ' GUID 128500105 gives id 105. A service missing from the provider account
                        ' is then enabled there.
                        For ssind As Integer = CurUsr.Billing.CurServices.Count - 1 To 0 Step -1
                            Try
                                Dim CurServ As CurServiceInfo = CurUsr.Billing.CurServices(ssind)
                                Dim DstServ As CustomServiceInfo = CurServ.DstService
                                If Not IsNothing(DstServ) Then
                                    If DstServ.ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
                                        If Not CurServ.BlockedWithNoMoney2 Then
                                            Dim smid As Integer = DstServ.GUID.ToString.Substring(6)
                                            ' Ids collected here are the locally active ones. The
                                            ' next loop uses them to find provider subscriptions
                                            ' with no active local counterpart.
                                            CurUsedServIDs.Add(smid)
                                            Dim findVar As Boolean = False
                                            For Each ssub In usr("subscriptions")
                                                If smid = ssub("id") Then findVar = True : Exit For
                                            Next
                                            If Not findVar Then
                                                ProcessSmotreshkaEnable(CurUsr, DstServ, True)
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' An error on one service is logged without a report, and the loop
                                ' moves on.
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next
                        ' A provider subscription not active locally is disabled when its local
                        ' service exists and the user either has no handler for it or has one
                        ' blocked for lack of money. Subscriptions with no local service are left
                        ' alone.
                        For Each ssub In usr("subscriptions")
                            Dim smid As Integer = ssub("id")
                            If CurUsedServIDs.IndexOf(smid) < 0 Then
                                Dim chSmServ = FindIndexCore.FindServiceIndexFromGUID(128500 & smid.ToString())
                                If Not IsNothing(chSmServ) Then
                                    Dim CurServ As CurServiceInfo = FindIndexCore.FindServiceHandlerFromGUID(CurUsr, 128500 & smid.ToString)
                                    If Not IsNothing(CurServ) Then
                                        If CurServ.BlockedWithNoMoney2 Then
                                            ProcessSmotreshkaDisable(CurUsr, chSmServ, True, False)
                                        End If
                                    Else
                                        ProcessSmotreshkaDisable(CurUsr, chSmServ, True, False)
                                    End If
                                End If
                            End If
                        Next
                        CurUsedServIDs.Clear()
                        CurUsedServIDs = Nothing
                    End If
                Catch ex As Exception
                    ' Errors for one account are reported with the last matched login, and the
                    ' loop continues with the next account.
                    SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & retsubs & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & LastUsrTxt)
                End Try
            Next

            cmdid = ""

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        ' Third pass, for users whose SmotreshkaUserID is longer than five characters. Each
        ' unblocked local Smotreshka service whose id is absent from the found list is posted to
        ' the account's subscriptions endpoint as valid.
        For UsrInd As Integer = UsersArray.Count - 1 To 0 Step -1
            Dim CurUsr As User = UsersArray(UsrInd)
            If CurUsr.Billing.SmotreshkaUserID.Length > 5 Then
                For CSInd As Integer = CurUsr.Billing.CurServices.Count - 1 To 0 Step -1
                    Dim CurServ As CurServiceInfo = CurUsr.Billing.CurServices(CSInd)
                    ' DstGUID without its first six digits is the provider id, as in the second
                    ' pass.
                    If CurUsr.Billing.tmp_SmotreshkaFindedServices.IndexOf(CurServ.DstGUID.ToString.Substring(6)) < 0 Then
                        If Not CurServ.BlockedWithNoMoney Then

                            Dim DstServ As CustomServiceInfo = CurServ.DstService
                            If Not IsNothing(DstServ) Then
                                If DstServ.ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
                                    Try
                                        retsubs = "https://" & MyParams.SmotreshkaURL.ToLower().Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts/" & CurUsr.Billing.SmotreshkaUserID & "/subscriptions"
                                        ' The body is built by hand. With id 105 it reads {"id":
                                        ' "105", "valid": true}.
                                        Dim str1 As String = String.Format("""id"": ""{0}"", ""valid"": true", DstServ.GUID.ToString.Substring(6))

                                        ' With Smotreshka_Logs on, the request URL, body and
                                        ' response are all written to the log.
                                        If MyParams.Smotreshka_Logs Then
                                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & retsubs, False)
                                            WriteToLog("[Dbg] Smotreshka.TV [Out]: {" & str1 & "}", False)
                                        End If

                                        retstr = POSTWebRequest(retsubs, "{" & str1 & "}", Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                        If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & retstr, False)

                                    Catch ex As Exception
                                        ' A failed post is reported with the user's login, and the
                                        ' loop continues.
                                        SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & retsubs & NewLineConst & "Arg: " & retacc & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & CurUsr.Autorize.Login)
                                    End Try
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Refreshes AllMyIPs from the local network interfaces at most once every five minutes. Calls
    ''' in between leave the cached list as it is.
    ''' </summary>
    Friend Sub GetAllIPs()
        Try

            ' A LastRefAllIPs in the future, as after the clock is set back, is reset to MinValue
            ' so the next check forces a refresh instead of waiting.
            If (LastRefAllIPs - Now).TotalSeconds > 0 Then LastRefAllIPs = Date.MinValue
            If (Now - LastRefAllIPs).TotalMinutes > 5 Then
                LastRefAllIPs = Now
                AllMyIPs.Clear()

                For Each netIc As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    For Each ip As UnicastIPAddressInformation In netIc.GetIPProperties.UnicastAddresses
                        ' Keeps only IPv4 unicast addresses, skipping those that start with 169.
                        ' or 127. Each is stored as the integer from ConvertIPtoINT.
                        If (ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork) And (Not ip.Address.ToString.StartsWith("169.")) And (Not ip.Address.ToString.StartsWith("127.")) Then
                            AllMyIPs.Add(ConvertIPtoINT(ip.Address.ToString))
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each resolved host's addresses into the matching LAN range entry, then makes every
    ''' MTik object's LansListToEdit mirror MyParams.LansList.
    ''' </summary>
    Friend Sub ProcessHostIP()
        Try
            ' The flag is cleared first, so a request raised while this runs triggers another run.
            NeedProcessHostIP = False

            For Each HostItem As HostToResolve In MyParams.HostIPCache
                Try
                    ' Hosts whose LAN or host entry cannot be found are skipped. An error on one
                    ' host is logged and the remaining hosts continue.
                    Dim LanIND As Integer = FindIndexCore.FindLanIndex(HostItem.SrcLanList)

                    If LanIND > -1 Then
                        Dim ObjectIND As Integer = -1
                        ObjectIND = FindIndexCore.FindHostIndInLanList(MyParams.LansList(LanIND), HostItem.SrcHost)

                        If ObjectIND > -1 Then
                            ' All three address lists are cleared and refilled together, so they
                            ' stay index-aligned with AddressList.
                            MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses.Clear()
                            MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses2.Clear()
                            MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses3.Clear()

                            For Each addr In HostItem.host.AddressList
                                MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses.Add(addr.ToString)

                                Dim arrIpByt As Byte() = New Byte(3) {}
                                arrIpByt = IPAddress.Parse(addr.ToString).GetAddressBytes

                                Array.Reverse(arrIpByt)
                                MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses2.Add(BitConverter.ToInt32(arrIpByt, 0))

                                MyParams.LansList(LanIND).IpRanges(ObjectIND).HostAddresses3.Add(BitConverter.ToInt32(IPAddress.Parse(addr.ToString).GetAddressBytes, 0))
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

            ' Each LansListToEdit row is {Name, Name, LanText, GUID}. A row whose fourth element
            ' matches the LAN GUID as text is replaced, otherwise a new row is appended, so rows
            ' for LANs removed from LansList are kept.
            For lcnt As Integer = MyParams.LansList.Count - 1 To 0 Step -1
                Try
                    For QR As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim LanFound As Boolean = False
                        For z As Integer = MyParams.MTikObjects(QR).Mikro.LansListToEdit.Count - 1 To 0 Step -1
                            If MyParams.MTikObjects(QR).Mikro.LansListToEdit(z)(3) = MyParams.LansList(lcnt).GUID.ToString Then
                                MyParams.MTikObjects(QR).Mikro.LansListToEdit(z) = {MyParams.LansList(lcnt).Name, MyParams.LansList(lcnt).Name, MyParams.LansList(lcnt).LanText, MyParams.LansList(lcnt).GUID}
                                LanFound = True
                                Exit For
                            End If
                        Next
                        If Not LanFound Then
                            MyParams.MTikObjects(QR).Mikro.LansListToEdit.Add({MyParams.LansList(lcnt).Name, MyParams.LansList(lcnt).Name, MyParams.LansList(lcnt).LanText, MyParams.LansList(lcnt).GUID})
                        End If
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
