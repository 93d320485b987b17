' Synchronises TV packages, channels and user accounts from a remote HTTP API with local billing
' data. ProcessTV24h downloads the package list and passes each top-level package and each of its
' available child packages to ProcessTV24hChannels, which fills shared SQL builders and creates or
' links CustomServiceInfo entries through ByRef accumulators. The SQL batches are queued only when
' their MD5 differs from the stored hash, and CheckTV24h then runs on a new thread to enable or
' disable users by payment state and to match remote accounts to local users.
' ProcessSmotreshkaRoot separately builds a comma list of root services for another service type.
#Region "Imports"

Imports System.Text
Imports ZentaLia.Settings
Imports Newtonsoft.Json

#End Region

Namespace ZentaLia
Partial Class BG_Class

    ''' <summary>
    ''' Walks ClientServices backwards and keeps only GUIDs of that service type whose RootService
    ''' is below 1000 and which have no extra roots; TrimEnd then drops the trailing comma, so
    ''' "5,3," becomes "5,3".
    ''' </summary>
    Friend Sub ProcessSmotreshkaRoot()
        Try
            Dim SB As New System.Text.StringBuilder
            For m As Integer = MyParams.ClientServices.Count - 1 To 0 Step -1
                If MyParams.ClientServices(m).RootService < 1000 And MyParams.ClientServices(m).RootService2.Count = 0 And MyParams.ClientServices(m).ServiceType = CustomServiceInfo.ServiceTypeInfo.Smotreshka Then
                    SB.Append(MyParams.ClientServices(m).GUID & ",")
                End If
            Next
            MyParams.SmotreshkaRootServices = SB.ToString.TrimEnd(",")
            SB.Length = 0
            SB = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

#Region "24h.TV"
    ''' <summary>
    ''' R is one package JSON object with name, id, base and channels. RootIDs, ServicesAdded and
    ''' both builders are shared across every call from ProcessTV24h. ParentGUID is -1 for a
    ''' top-level package, otherwise the parent's prefixed GUID.
    ''' </summary>
    Friend Sub ProcessTV24hChannels(ByRef R As Object, ByRef RootIDs As List(Of Integer), ByRef ServicesAdded As Boolean, ByRef TV24h_Subscriptions As System.Text.StringBuilder, ByRef TV24h_Channels As System.Text.StringBuilder, ByVal ParentGUID As Integer)
        Try
            Dim PackageName As String = R("name")
            Dim PackageID As String = R("id")
            Dim IsBaseLoaded As Boolean = R("base")
            ' The string is converted implicitly to Integer, so package id "7" adds 1285027 to the
            ' list later published as TV24hRootServices.
            If IsBaseLoaded Then RootIDs.Add("128502" & PackageID)
            TV24h_Subscriptions.AppendLine($"INSERT INTO `tv24h_subscriptions` VALUES ('{EscapeString(PackageName)}','{EscapeString(PackageID)}');")
            ' A package's service GUID is its id with the fixed prefix in front, the same form
            ' used for parents and root lists.
            Dim SI As CustomServiceInfo = FindServiceIndexFromGUID("128502" & PackageID)
            Dim ChArr = R("channels")
            If IsNothing(SI) Then
                ' Unknown packages become new services only while the refresh flag is set;
                ' otherwise they still contribute SQL rows but get no service.
                If MyParams.Refresh_TV24h_Services Then
                    SI = New CustomServiceInfo("24h.TV - " & PackageName, 0, CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays, CLng("128502" & PackageID), 0, False, 0, False, 0, "", "", CustomServiceInfo.ServiceTypeInfo.TV24h, False, 0, 0, New List(Of Long))
                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Auto, 0, SI.GUID, 0, SI.Name, "", "")
                    SI.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.Everymonth
                    SI.GetoutAfterPeriod = 0
                    ' A top-level call passes -1, so RootService keeps the value given by the
                    ' constructor.
                    If ParentGUID > -1 Then
                        SI.RootService = ParentGUID
                    End If
                    ServicesAdded = True
                    MyParams.ClientServices.Add(SI)
                End If
            Else
                If ParentGUID > -1 Then
                    ' A parent already stored as primary or extra root is skipped, so repeated
                    ' calls add no duplicates. A negative RootService counts as unset and takes
                    ' the parent; otherwise the parent goes to RootService2.
                    If SI.RootService <> ParentGUID And SI.RootService2.IndexOf(ParentGUID) < 0 Then
                        If SI.RootService < 0 Then
                            SI.RootService = ParentGUID
                        Else
                            SI.RootService2.Add(ParentGUID)
                        End If
                        ServicesAdded = True
                    End If
                End If
            End If
            ' Tag keeps the package's channel count.
            If Not IsNothing(SI) Then SI.Tag = ChArr.Count
            For Each CH In ChArr
                Dim ChanID As String = CH("id")
                Dim ChanName As String = CH("name")
                Dim ChanIcon = CH("icon")
                ' The icon may arrive as a JValue rather than a string, so its inner value is
                ' unwrapped; any other token type becomes an empty icon.
                If Not TypeOf ChanIcon Is String Then
                    If TypeOf ChanIcon Is Newtonsoft.Json.Linq.JValue Then
                        ChanIcon = ChanIcon.Value
                    Else
                        ChanIcon = ""
                    End If
                End If
                TV24h_Channels.AppendLine($"INSERT INTO `tv24h_channels` VALUES ('{EscapeString(ChanName)}','{EscapeString(ChanIcon)}','{EscapeString(PackageID)}');")
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub ProcessTV24h()
        Try
            Dim CurrentWebRequest As New MyWebClient With {
                .Encoding = New System.Text.UTF8Encoding
            }
            Dim WebRequest As MyWebClient = CurrentWebRequest
            Try
                Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
            Catch : End Try
            ' The API returns a bare JSON array; wrapping it as {"result": ...} lets it
            ' deserialize into a dictionary whose "result" entry is the array.
            Dim URL As String = "{" & Chr(34) & "result" & Chr(34) & ": " & WebRequest.DownloadMyString("https://api.24h.tv/v2/packets?includes=availables,includes,channels&token=" & MyParams.TV24h_Token & "&format=json", 10000) & "}"
            Dim PackageInfo = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(URL)
            Dim data = PackageInfo("result")
            Dim SB_Subscriptions As New System.Text.StringBuilder
            Dim SB_Channels As New System.Text.StringBuilder
            ' Each batch begins with a DELETE, so running it replaces the whole table contents.
            SB_Subscriptions.AppendLine("DELETE FROM `tv24h_subscriptions`;")
            SB_Channels.AppendLine("DELETE FROM `tv24h_channels`;")
            Dim AllProcessedPackagesIDs As New List(Of Integer)
            Dim AllProcessingServicesIDs As New List(Of Integer)
            Dim ServicesAdded As Boolean = False
            For Each R In data
                Dim PackageID As String = R("id")
                ' A package can appear both at the top level and as another package's child; the
                ' processed-id list makes sure its rows are written only once. Its child list is
                ' still walked every time.
                If AllProcessedPackagesIDs.IndexOf(PackageID) < 0 Then
                    AllProcessedPackagesIDs.Add(PackageID)
                    ProcessTV24hChannels(R, AllProcessingServicesIDs, ServicesAdded, SB_Subscriptions, SB_Channels, -1)
                End If
                    For Each R2 In R("available")
                        Dim ChildPackageID As Integer = R2("id")
                        If AllProcessedPackagesIDs.IndexOf(ChildPackageID) < 0 Then
                            AllProcessedPackagesIDs.Add(ChildPackageID)
                            ' The parent GUID string is converted to Integer for the ParentGUID
                            ' parameter.
                            ProcessTV24hChannels(R2, AllProcessingServicesIDs, ServicesAdded, SB_Subscriptions, SB_Channels, "128502" & PackageID)
                        Else
                            ' A child already processed gets only its parent link here, using the
                            ' same primary-or-extra-root rule as ProcessTV24hChannels.
                            Dim ChitldPackageName As String = R2("name")
                            Dim ChitldPackageSI As CustomServiceInfo = FindServiceIndexFromGUID("128502" & ChildPackageID)
                            If Not IsNothing(ChitldPackageSI) Then
                                Dim CPI As Integer = "128502" & PackageID
                                If ChitldPackageSI.RootService <> CPI And ChitldPackageSI.RootService2.IndexOf(CPI) < 0 Then
                                    If ChitldPackageSI.RootService < 0 Then
                                        ChitldPackageSI.RootService = CPI
                                    Else
                                        ChitldPackageSI.RootService2.Add(CPI)
                                    End If
                                    ServicesAdded = True
                                End If
                            End If
                        End If
                    Next
            Next
            Dim SB As New System.Text.StringBuilder
            ' Joins the GUIDs of packages flagged as base into a comma list.
            For Each R In AllProcessingServicesIDs
                SB.Append(R & ",")
            Next
            MyParams.TV24hRootServices = SB.ToString.TrimEnd(",")
            SB.Clear()
            SB = Nothing
            Dim NewMD5 As String = GenerateMD5(SB_Subscriptions.ToString)
            Dim NewMD5_2 As String = GenerateMD5(SB_Channels.ToString)
            ' Comparing hashes avoids requeueing SQL that has not changed; each stored hash is
            ' updated only when its batch is queued.
            If MyParams.TV24hChannelsMD5 <> NewMD5_2 Then
                AddToSQLStack(SB_Channels.ToString,, , PaymentTypeID.BusinessRU)
                MyParams.TV24hChannelsMD5 = NewMD5_2
            End If
            If MyParams.TV24hSubscriptionsMD5 <> NewMD5 Then
                AddToSQLStack(SB_Subscriptions.ToString,, , PaymentTypeID.BusinessRU)
                MyParams.TV24hSubscriptionsMD5 = NewMD5
            End If
            ' The services resend flag is raised only when SVCc exists.
            If ServicesAdded Then
                If Not IsNothing(SVCc) Then
                    NeedToResend_Services = True
                End If
            End If
            ' CheckTV24h runs on its own thread, and ProcessTV24h does not wait for it; the
            ' refresh flag is cleared right after the start.
            Dim Th As New Threading.Thread(AddressOf CheckTV24h)
            Try
                Th.Name = "TV24h_Thread"
            Catch : End Try
            Th.Start()
            MyParams.Refresh_TV24h_Services = False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' First applies payment state to linked users and to removed users, then downloads remote
    ''' users and links them to local users by id, email or phone. Each stage has its own Try, so a
    ''' failure in one does not stop the next.
    ''' </summary>
    Friend Sub CheckTV24h()
        Dim URL As String = ""
        Dim URL_RET As String = ""
        Try

            Dim UserArr As New List(Of User)
            ' Iterates a separate list so changes to UsersArray during the loop do not disturb it;
            ' the same list is reused later for matching.
            UserArr.AddRange(UsersArray)
            Try
                For I = UserArr.Count - 1 To 0 Step -1
                    Dim BusUser As User = UserArr.Item(I)
                    If BusUser.Billing.TV24hUserID > -1 Then
                        ' Only the first service of this type found from the end of CurServices
                        ' decides the state. Enable and disable are called only when the state
                        ' must change.
                        For s = BusUser.Billing.CurServices.Count - 1 To 0 Step -1
                            Dim CSI As CurServiceInfo = BusUser.Billing.CurServices.Item(s)
                            Dim SvcInfo As CustomServiceInfo = CSI.DstService
                            If Not IsNothing(SvcInfo) Then
                                If SvcInfo.ServiceType = CustomServiceInfo.ServiceTypeInfo.TV24h Then
                                    If CSI.BlockedWithNoMoney2 Then
                                        If BusUser.Billing.TV24hStatusON Then
                                            DisableTV24hUser(BusUser)
                                        End If
                                    Else
                                        If Not BusUser.Billing.TV24hStatusON Then
                                            EnableTV24hUser(BusUser)
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            Try
                ' Removed users still linked and switched on are disabled.
                For I = RemovedUsers.Count - 1 To 0 Step -1
                    Dim BusUser As User = RemovedUsers(I)
                    If BusUser.Billing.TV24hUserID > -1 Then
                        If BusUser.Billing.TV24hStatusON Then DisableTV24hUser(BusUser)
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, , False)
            End Try

            Dim BusyUserLogin As String = ""
            Try
                Dim CurrentWebRequest As New MyWebClient With {
                                                   .Encoding = New System.Text.UTF8Encoding
                                                }
                Dim WebRequest As MyWebClient = CurrentWebRequest
                Try
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12
                Catch : End Try
                URL = "https://api.24h.tv/v2/users?token="
                If MyParams.Logs24hTV Then WriteToLog("[Dbg] 24h.TV [URL]: " & URL)
                ' The token is appended only to the request, so the logged URL and the error
                ' report do not contain it.
                URL_RET = "{" & Chr(34) & "result" & Chr(34) & ": " & WebRequest.DownloadMyString(URL & MyParams.TV24h_Token, 10000) & "}"
                If MyParams.Logs24hTV Then WriteToLog("[Dbg] 24h.TV [Out]: " & URL_RET)
                Dim UsersArr = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(URL_RET)
                Dim data_usr = UsersArr("result")
                For Each R In data_usr
                    '-----------------Get 24hID-----------------
                    Dim CurUser As User = FindUsrIndexFrom24hID(R("id"))
                    If IsNothing(CurUser) Then
                        Dim Ch_TV24h_email As String = If(Not IsNothing(R("email")), R("email"), "").ToString.ToUpper
                        ' Leading "+" is trimmed, then all leading 8s, then all leading 7s, and a
                        ' single "7" is put in front: "+7123" gives "7123", and "8123" also gives
                        ' "7123".
                        Dim Ch_TV24h_phone As String = "7" & If(Not IsNothing(R("phone")), R("phone"), "").ToString.ToUpper.TrimStart("+").TrimStart("8").TrimStart("7")
                        For s = UserArr.Count - 1 To 0 Step -1
                            Dim BusUser As User = UserArr.Item(s)
                            ' Matches upper-cased email or normalised phone, ignoring values of
                            ' three characters or fewer. The loop does not stop at a match, so
                            ' every matching user is given the same remote id, and BusyUserLogin
                            ' keeps the last match.
                            If (BusUser.PersonalInfo._MailUP = Ch_TV24h_email And BusUser.PersonalInfo._MailUP.Length > 3) Or (BusUser.PersonalInfo.MobileTel = Ch_TV24h_phone And BusUser.PersonalInfo.MobileTel.Length > 3) Then
                                BusyUserLogin = BusUser.Autorize.Login
                                BusUser.Billing.TV24hUserID = R("id")
                                BusUser.Billing.TV24hLogin = If(Not IsNothing(R("username")), R("username"), "")
                            End If
                        Next
                    Else
                        CurUser.Billing.TV24hLogin = If(Not IsNothing(R("username")), R("username"), "")
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
                ' The report includes the tokenless URL, the error message and the last matched
                ' login.
                SendToActionHub("_24h", System.Reflection.MethodBase.GetCurrentMethod.Name, "URL: " & URL & NewLineConst & "Ret: " & ex.Message & NewLineConst & "Usr: " & BusyUserLogin)
            End Try
            UserArr.Clear()
            UserArr = Nothing

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
