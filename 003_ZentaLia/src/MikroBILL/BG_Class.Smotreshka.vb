' Synchronises local billing users with two external TV platforms over their HTTP JSON APIs.
' CheckTV24h sets each linked user on or off according to whether their TV service is blocked for
' lack of money, and switches off removed users. It then pulls the remote user list and links
' unlinked accounts to local users by email or phone. ProcessSmotreshka mirrors the remote
' subscription catalogue into two SQL tables and, when a refresh is requested, into new client
' services. It then pulls all remote accounts to enable or disable subscriptions per user, and a
' final pass posts unblocked local subscriptions the listing did not report, reading per-user
' scratch lists filled earlier in the same call, so the stages must run in that order.
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Friend Class BG_Class
    ''' <summary>
    ''' Runs three stages, each in its own Try, so a failure in one still lets the later ones run.
    ''' UserL is a separate list holding the users, and both the status loop and the contact
    ''' matching walk it.
    ''' </summary>
    Friend Sub CheckTV24h()
        Dim tmpStr As String
        Dim DownloadURL_Accounts As String = ""
        Dim Res As String = ""

        Try

            Dim UserL As List(Of User) = New List(Of User)

            UserL.AddRange(Core_Base.UsersArray)

            Try
                For i As Integer = UserL.Count - 1 To 0 Step -1
                    Dim sUserCore = UserL.Item(i)
                    ' A TV24hUserID of -1 or below means the user has no linked remote account and
                    ' is skipped.
                    If sUserCore.Billing.TV24hUserID > -1 Then
                        For ii As Integer = sUserCore.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim sCurService = sUserCore.Billing.CurServices.Item(ii)
                            Dim dServ As Settings.CustomServiceInfo = sCurService.DstService
                            If Not IsNothing(dServ) Then
                                ' Only the first current service of type TV24h decides the state,
                                ' because of the Exit For below. BlockedWithNoMoney2 set means the
                                ' account must be off and clear means on. Each call is made only
                                ' when TV24hStatusON differs, so a user already in the right state
                                ' causes no request.
                                If dServ.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TV24h Then
                                    If sCurService.BlockedWithNoMoney2 Then
                                        If sUserCore.Billing.TV24hStatusON Then
                                            DisableTV24hUser(sUserCore)
                                        End If
                                    Else
                                        If Not sUserCore.Billing.TV24hStatusON Then

                                            EnableTV24hUser(sUserCore)
                                        End If
                                    End If
                                    Exit For
                                End If

                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Try
                ' Users in RemovedUsers that still have a linked id and an active status are
                ' switched off, whatever their services are.
                For i As Integer = RemovedUsers.Count - 1 To 0 Step -1
                    Dim sUser = RemovedUsers.Item(i)
                    If sUser.Billing.TV24hUserID > -1 Then
                        If sUser.Billing.TV24hStatusON Then
                            DisableTV24hUser(sUser)
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            tmpStr = ""
            Try
                Dim webClntLtouch As MyWebClient
                Dim curTvAcc As Dictionary(Of Object, Object)
                Dim accUsrs As Object
                Dim accUsr As Object

                webClntLtouch = New MyWebClient With {.Encoding = New UTF8Encoding}
                Try
                    ' Sets the process-wide allowed TLS versions, which affects every later
                    ' connection in the process. Any exception here is ignored and the download
                    ' goes ahead with the current setting.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

                Catch ex As Exception
                End Try

                DownloadURL_Accounts = "https://api.24h.tv/v2/users?token="

                ' The logged URL ends at token=, because MyParams.TV24h_Token is appended only in
                ' the request on the next line.
                If MyParams.Logs24hTV Then WriteToLog("[Dbg] 24h.TV [URL]: " & DownloadURL_Accounts, False)

                ' The reply is a bare JSON array, so it is wrapped as {"result": ...} to
                ' deserialize into a dictionary. The array then sits under "result" as a
                ' Newtonsoft token that is enumerated and indexed late-bound.
                Res = "{""result"": " & webClntLtouch.DownloadMyString(DownloadURL_Accounts & MyParams.TV24h_Token, 10000) & "}"
                If MyParams.Logs24hTV Then WriteToLog("[Dbg] 24h.TV [Out]: " & Res, False)

                curTvAcc = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res)
                accUsrs = curTvAcc("result")

                For Each accUsr In accUsrs
                    Dim UserX = FindUsrIndexFrom24hID(CInt(accUsr("id")))
                    ' An account not yet linked to any local user is matched by its contact data
                    ' instead.
                    If IsNothing(UserX) Then
                        Dim nsEMail As String = (If(Not IsNothing(accUsr("email")), accUsr("email"), "")).ToString.ToUpper
                        ' The phone is normalised to a leading 7. "+79001112233" loses the "+" and
                        ' its leading 7, and "89001112233" loses the 8, so both end as
                        ' "79001112233". TrimStart strips every repeat of a leading character, so
                        ' "7790..." loses both sevens.
                        Dim nsPhone As String = "7" & (If(Not IsNothing(accUsr("phone")), accUsr("phone"), "")).ToString.ToUpper.TrimStart("+"c).TrimStart("8"c).TrimStart("7"c)
                        For I As Integer = UserL.Count - 1 To 0 Step -1
                            Dim UserX2 = UserL.Item(I)
                            ' The upper-cased email is compared with _MailUP and the phone with
                            ' MobileTel. The length checks stop empty or short local values from
                            ' matching missing remote fields. The loop does not stop at the first
                            ' hit, so every matching local user receives the id, and tmpStr keeps
                            ' the last matched login for the error report.
                            If (UserX2.PersonalInfo._MailUP = nsEMail And UserX2.PersonalInfo._MailUP.Length > 3) Or (UserX2.PersonalInfo.MobileTel = nsPhone And UserX2.PersonalInfo.MobileTel.Length > 3) Then
                                tmpStr = UserX2.Autorize.Login
                                UserX2.Billing.TV24hUserID = CInt(accUsr("id"))
                                UserX2.Billing.TV24hLogin = If(Not IsNothing(accUsr("username")), accUsr("username"), "")
                            End If
                        Next
                    Else
                        ' Users that are already linked only get their remote username refreshed.
                        UserX.Billing.TV24hLogin = If(Not IsNothing(accUsr("username")), accUsr("username"), "")
                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
                ' Reports the URL without the token, the exception message and the last login
                ' matched before the failure.
                SendToActionHub("_24h", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & DownloadURL_Accounts & Core_Base.NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & tmpStr)
            End Try

            UserL.Clear()
            UserL = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub


    Friend Sub ProcessSmotreshka()
        Dim tmpStr As String

        Dim Res As String = ""
        Dim UrlSTR As String = ""
        Dim ArgsSTR As String = ""

        Try
            Dim WCx1 As System.Net.WebClient = New WebClient

            ' A URL setting shorter than 10 characters leaves the whole method, so none of the
            ' account stages run and Refresh_Smotreshka_Services keeps its value.
            If MyParams.SmotreshkaURL.Length < 10 Then
                Exit Sub
            End If

            ' SmotreshkaServiceOK stays True only when no client service of type Smotreshka exists
            ' yet, and only then is ProcessSmotreshkaRoot called further down.
            Dim SmotreshkaServiceOK As Boolean = True
            For i As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim findService = MyParams.ClientServices.Item(i)
                If (findService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka) Then
                    SmotreshkaServiceOK = False
                    Exit For
                End If
            Next

            Try
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

            Catch ex As Exception
            End Try

            UrlSTR = "https://" & MyParams.SmotreshkaURL.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/subscriptions"
            Res = "{""result"": " & WCx1.DownloadString(UrlSTR) & "}"
            Dim ResDic As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res)

            Dim ResChl = ResDic("result")
            If Res.Length > 0 Then
                Dim sDB As System.Text.StringBuilder = New System.Text.StringBuilder
                Dim cDB As System.Text.StringBuilder = New System.Text.StringBuilder

                Dim AddedSrvsLst As List(Of Settings.CustomServiceInfo) = New List(Of Settings.CustomServiceInfo)
                Dim addedRootsLst As List(Of Settings.CustomServiceInfo) = New List(Of Settings.CustomServiceInfo)
                Dim addedChilds As List(Of Long) = New List(Of Long)
                Dim FirstChildID As Long = 9999999999999

                ' Each table is rebuilt whole: the script deletes all rows and reinserts the
                ' current catalogue, so its text fully describes the remote state and can be
                ' hashed below.
                sDB.AppendLine("DELETE FROM `smotreshka_subscriptions`;")
                cDB.AppendLine("DELETE FROM `smotreshka_channels`;")
                For Each RecX In ResChl
                    Dim z1 As String = RecX("id")

                    Dim z2 As String = RecX("name")
                    ' An empty name becomes a single space before it is used in the SQL row and in
                    ' the service name.
                    If z2.Length = 0 Then z2 = " "
                    Dim z3 = RecX("channels")

                    If Not IsNothing(z1) And Not IsNothing(z3) Then
                        If z1.Length > 0 Then


                            sDB.AppendLine(String.Format("INSERT INTO `smotreshka_subscriptions` VALUES ('{0}','{1}');", EscapeString(z2), EscapeString(z1)))

                            ' A local service GUID is the remote id with "128500" in front, so id
                            ' "42" maps to 12850042, and Substring(6) elsewhere turns it back. A
                            ' non-numeric id makes CLng throw, which ends the catalogue stage in
                            ' the outer Catch.
                            Dim SS1 As Settings.CustomServiceInfo = FindServiceIndexFromGUID(CLng("128500" & z1))

                            If IsNothing(SS1) Then
                                Dim ParrentsList = New List(Of Long)

                                If MyParams.Smotreshka_By_Client Then
                                    ParrentsList.Add(12211221122112)
                                End If

                                ' New services are created only while Refresh_Smotreshka_Services
                                ' is set. That flag is cleared after this stage, so creation
                                ' happens on one run per request.
                                If MyParams.Refresh_Smotreshka_Services Then


                                    ' If a service with the generated name already exists, a
                                    ' random six-character suffix from MyParams.EtalonChars is
                                    ' appended to keep the names distinct.
                                    Dim ExTmpServ = FindServiceIndex(Core_Base.Strings(1243) & " - " & z2)

                                    Dim S3 As String = ""

                                    If Not IsNothing(ExTmpServ) Then
                                        S3 = "_" & GetRandomString(6, MyParams.EtalonChars)
                                    End If

                                    ' The new service has type Smotreshka, the derived GUID and
                                    ' the parent list built above. It is switched to monthly
                                    ' payment and added to MyParams.ClientServices, so later
                                    ' lookups by GUID find it.
                                    SS1 = New Settings.CustomServiceInfo(Core_Base.Strings(1243) & " - " & z2 & S3, 0.0F, Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, CLng("128500" & z1), 0, False, 0.0F, False, 0, "", "", Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka, False, 0, 0, ParrentsList)
                                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SS1.GUID, 0, SS1.Name, "", "")
                                    SS1.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                                    SS1.GetoutAfterPeriod = 0
                                    ' FirstChildID tracks the smallest GUID created in this run
                                    ' and is removed from addedChilds after the loop.
                                    If FirstChildID > SS1.GUID Then FirstChildID = SS1.GUID
                                    If SS1.GUID < 128500105 Or SS1.GUID = 128500109 Or SS1.GUID = 128500118 Or SS1.GUID = 128500116 Or SS1.GUID = 1285001001 Or SS1.GUID = 128500117 Then
                                        addedChilds.Add(SS1.GUID)
                                    End If
                                    addedRootsLst.Add(SS1)
                                    MyParams.ClientServices.Add(SS1)
                                End If
                            End If
                            If z3.Count > 0 Then
                                Dim RG1 As Integer = 0
                                For Each RecXc In z3
                                    ' A channel with a "regions" list is kept only if one of its
                                    ' entries equals MyParams.SmotreshkaRegion. Channels without
                                    ' that key are always kept.
                                    If RecXc.ContainsKey("regions") Then
                                        Dim NextReg As Boolean = False

                                        For Each RecXD In RecXc("regions")
                                            If RecXD = MyParams.SmotreshkaRegion Then
                                                NextReg = True
                                                Exit For
                                            End If
                                        Next
                                        If Not NextReg Then Continue For
                                    End If

                                    Dim z4 As String = RecXc("name")
                                    Dim z5 As String = RecXc("image")
                                    cDB.AppendLine(String.Format("INSERT INTO `smotreshka_channels` VALUES ('{0}','{1}','{2}');", EscapeString(z4), EscapeString(z5), EscapeString(z1)))
                                    ' RG1 counts the kept channels and is stored as text in
                                    ' SS1.Tag, also for services that already existed. A
                                    ' subscription with no channels gets "0".
                                    RG1 += 1
                                Next

                                If Not IsNothing(SS1) Then SS1.Tag = CStr(RG1)
                            Else
                                If Not IsNothing(SS1) Then SS1.Tag = CStr(0)
                            End If

                        End If
                    End If
                Next

                ' The hashes cover the full scripts, DELETE lines included. A script is queued
                ' only when its hash differs from the one stored in MyParams, so an unchanged
                ' catalogue causes no database writes. The stored hash is updated right after
                ' queueing.
                Dim rMD5 As String = GenerateMD5(sDB.ToString)
                Dim rMD52 As String = GenerateMD5(cDB.ToString)

                If MyParams.SmotreshkaChannelsMD5 <> rMD52 Then
                    AddToSQLStack(cDB.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                    MyParams.SmotreshkaChannelsMD5 = rMD52
                End If

                If MyParams.SmotreshkaSubscriptionsMD5 <> rMD5 Then
                    AddToSQLStack(sDB.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                    MyParams.SmotreshkaSubscriptionsMD5 = rMD5
                End If
                Try
                    addedChilds.Remove(FirstChildID)

                Catch ex As Exception

                End Try

                If SmotreshkaServiceOK Then
                    ProcessSmotreshkaRoot()
                End If

                ' Services are marked for resending only when new ones were created and
                ' ServiceBG_Core.SVCc is set.
                If addedRootsLst.Count > 0 Then

                    If Not IsNothing(ServiceBG_Core.SVCc) Then
                        NeedToResend_Services = True
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)

            SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & UrlSTR & NewLineConst & "Ret: " & ex.Message)

        End Try

        ' This is cleared outside the Try, so a failed catalogue request still ends the refresh
        ' request.
        MyParams.Refresh_Smotreshka_Services = False

        Try
            Dim WCx1 As New MyWebClient
            ' Every user's scratch list of remote subscription ids is emptied first. The account
            ' loop fills it and the final pass reads it, so a user missing from the listing ends
            ' with an empty list.
            For i As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim sUC = UsersArray.Item(i)
                sUC.Billing.tmp_SmotreshkaFindedServices.Clear()
            Next

            Try
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

            Catch ex As Exception
            End Try

            UrlSTR = "https://" & MyParams.SmotreshkaURL.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts?page_size=10000000&page=0"
            ' All accounts are requested as one page of up to 10000000 entries, and the "accounts"
            ' array of the reply is walked late-bound.
            Res = WCx1.DownloadMyString(UrlSTR, 60000)
            Dim allJsn As Dictionary(Of Object, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(Res)

            Dim lastUserLogin As String = ""

            For Each accSmUsr In CType(allJsn("accounts"), Object)

                ' Each account has its own Try, so a bad record is reported with the last matched
                ' login and the loop moves on.
                Try

                    Dim xUsrX = FindUsrIndexFromSmotreshkaID(CStr((accSmUsr)("id")))
                    If Not IsNothing(xUsrX) Then
                        lastUserLogin = xUsrX.Autorize.Login

                        ' The remote subscription ids go into the scratch list before any changes
                        ' are made, so the final pass sees the account as it was listed.
                        For Each FindChannel In CType(accSmUsr("subscriptions"), Object)
                            xUsrX.Billing.tmp_SmotreshkaFindedServices.Add(FindChannel("id"))
                        Next

                        Dim AddedSubscriptions As New List(Of Integer)
                        xUsrX.Billing.SmotreshkaLogin = (accSmUsr)("username")

                        ' Each unblocked local Smotreshka service is recorded in
                        ' AddedSubscriptions and enabled if the account lacks it. A service with
                        ' BlockedWithNoMoney2 set is disabled without checking the remote list.
                        For lm1 As Integer = xUsrX.Billing.CurServices.Count - 1 To 0 Step -1
                            Try

                                Dim sCurService = xUsrX.Billing.CurServices.Item(lm1)
                                Dim SM6 = sCurService.DstService
                                If Not IsNothing(SM6) Then

                                    If SM6.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
                                        If Not sCurService.BlockedWithNoMoney2 Then

                                            ' GUID 12850042 gives "42" and SrvID 42, which is the
                                            ' value compared with the remote subscription ids.
                                            Dim SrvID As Integer = CInt(SM6.GUID.ToString.Substring(6))
                                            AddedSubscriptions.Add(SrvID)

                                            Dim fndID As Boolean = False

                                            For Each FindChannel In CType(accSmUsr("subscriptions"), Object)
                                                If SrvID = CInt(FindChannel("id")) Then
                                                    fndID = True
                                                    Exit For
                                                End If
                                            Next

                                            If Not fndID Then
                                                ProcessSmotreshkaEnable(xUsrX, SM6, True)
                                            End If
                                        Else

                                            ProcessSmotreshkaDisable(xUsrX, SM6, True, False)
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next

                        ' A remote subscription not matched by an unblocked local service is
                        ' disabled when the local catalogue knows it and the user either has no
                        ' such current service or has it blocked. Unknown ids are left alone.
                        For Each FindChannel In CType(accSmUsr("subscriptions"), Object)

                            Dim FindChID As Integer = FindChannel("id")

                            If AddedSubscriptions.IndexOf(FindChID) < 0 Then
                                Dim L123 = FindServiceIndexFromGUID("128500" & FindChID.ToString)
                                If Not IsNothing(L123) Then

                                    Dim L124 = FindServiceHandlerFromGUID(xUsrX, "128500" & FindChID.ToString)
                                    If Not IsNothing(L124) Then
                                        If L124.BlockedWithNoMoney2 Then
                                            ProcessSmotreshkaDisable(xUsrX, L123, True, False)

                                        End If
                                    Else
                                        ProcessSmotreshkaDisable(xUsrX, L123, True, False)
                                    End If
                                End If
                            End If
                        Next

                        AddedSubscriptions.Clear()
                        AddedSubscriptions = Nothing

                    End If
                Catch ex As Exception
                    SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & UrlSTR & Core_Base.NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & lastUserLogin)
                End Try
            Next
            tmpStr = ""
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

        For i As Integer = UsersArray.Count - 1 To 0 Step -1
            Dim sUC = UsersArray.Item(i)
            ' Only users whose SmotreshkaUserID is longer than five characters are treated as
            ' linked accounts.
            If sUC.Billing.SmotreshkaUserID.Length > 5 Then

                For ii As Integer = sUC.Billing.CurServices.Count - 1 To 0 Step -1
                    Dim sCS = sUC.Billing.CurServices.Item(ii)
                    ' A current service whose GUID suffix is not in the scratch list and that is
                    ' not blocked is posted as a new subscription. With GUID 12850042 the body is
                    ' {"id": "42", "valid": true}.
                    If sUC.Billing.tmp_SmotreshkaFindedServices.IndexOf(CLng(sCS.DstGUID.ToString.Substring(6))) < 0 Then
                        If Not sCS.BlockedWithNoMoney Then
                            Dim SCr01 = sCS.DstService
                            If Not IsNothing(SCr01) Then
                                If SCr01.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Smotreshka Then

                                    Try

                                        UrlSTR = "https://" & MyParams.SmotreshkaURL.ToLower.Replace(".lfstrm.tv", "").TrimEnd("/"c).Replace("https://", "").Replace("http://", "") & ".lfstrm.tv/v2/accounts/" & sUC.Billing.SmotreshkaUserID & "/subscriptions"

                                        Dim sSVx01 = """" & "id" & """: """ & SCr01.GUID.ToString.Substring(6) & """, " & """valid" & """: true"

                                        If MyParams.Smotreshka_Logs Then
                                            WriteToLog("[Dbg] Smotreshka.TV [Out]: " & UrlSTR, False)
                                            WriteToLog("[Dbg] Smotreshka.TV [Out]: {" & sSVx01 & "}", False)
                                        End If
                                        ' Each post has its own Try, so a failed request is
                                        ' reported with the user's login and the loop goes on to
                                        ' the next service.
                                        Res = POSTWebRequest(UrlSTR, "{" & sSVx01 & "}", Nothing, WEB_Request_Action.rPOST, WEB_CONTENT_TYPE.URLENCODE, False, Nothing, "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/51.0.2704.103 Safari/537.36")
                                        If MyParams.Smotreshka_Logs Then WriteToLog("[Dbg] Smotreshka.TV [In]: " & Res, False)


                                    Catch ex As Exception
                                        SendToActionHub("smotreshka_tv", System.Reflection.MethodInfo.GetCurrentMethod.Name, "URL: " & UrlSTR & Core_Base.NewLineConst & "Arg: " & ArgsSTR & Core_Base.NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & sUC.Autorize.Login)
                                    End Try
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        Next
    End Sub

End Class
End Namespace
