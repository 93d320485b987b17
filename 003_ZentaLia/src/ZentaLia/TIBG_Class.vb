' Keeps local billing clients and the TI server in step, in whichever direction the settings
' choose. Go runs an endless loop on a background caller: it connects through ConnectToTI, then
' either pushes local users and their tariff groups to TI (TIsync) or pulls TI users into the
' local client list (TIsync2). ConnectToTI picks between two server API versions and leaves their
' user and group data in the class fields. ReReadTIUsersAndTarifs fills these fields and
' CachedUsers for version 2, and the rest of the class reads them. All sync errors are logged and
' swallowed so that the loop keeps running.
Imports System.Text
Imports System.Xml
Imports ZentaLia.Core
Imports ZentaLia.Settings
Imports ZentaLia.SaveLoadCore3
Namespace ZentaLia
Class TIBG_Class
    ''' <summary>
    ''' Late-bound COM object made by ConnectToTI. It is created once and reused while
    ''' TrafficInspectorConnected stays True.
    ''' </summary>
    Dim TrafInspSRV

    ''' <summary>
    ''' Version 1 group and user data from ApiGetBillProp, refreshed on each ConnectToTI call while
    ''' MyParams.TIver is 1.
    ''' </summary>
    Friend TI1GrpList
    Friend TI1UsrList

    ''' <summary>
    ''' Version 2 user and group nodes parsed by ReReadTIUsersAndTarifs. They are replaced on each
    ''' successful reread.
    ''' </summary>
    Friend TI2UsersX As XmlNodeList
    Friend TI2GroupsX As XmlNodeList

    ''' <summary>
    ''' Decides whether ConnectToTI creates and logs on a new COM object or only refreshes lists on
    ''' the existing one.
    ''' </summary>
    Friend TrafficInspectorConnected As Boolean = False
    ''' <summary>
    ''' Rebuilt from TI2UsersX on every reread. Each entry's Index is its position in that node
    ''' list.
    ''' </summary>
    Friend CachedUsers As New List(Of CashedUsersInfo)


    Class CashedUsersInfo
        Friend Name As String = ""
        Friend Index As Integer = -1
        Friend GUID As String = ""
        Sub New(Name_ As String, Index_ As Integer, GUID_ As String)
            Name = Name_
            Index = Index_
            GUID = GUID_
        End Sub
    End Class

    ''' <summary>
    ''' The loop never exits. Each pass reconnects, which also refreshes the cached lists, and then
    ''' runs one sync direction.
    ''' </summary>
    Sub Go()
        If NO_TRAFFIC_INSPECTOR Then Exit Sub
        ' Starts the Windows service and waits for NET to return before the first connection
        ' attempt.
        Shell("NET START TrafInspSrv", AppWinStyle.Hide, True)
        Dim SRV

        Do
            Try
                ' AndAlso skips the connection attempt entirely while syncing is turned off.
                If MyParams.BillParams.SyncToTI AndAlso ConnectToTI(SRV) Then
                    If MyParams.BillParams.TISyncDirection Then
MainLoopTop:
                        TIsync(SRV)
                        Dim kKk As Long = 0
                        ' Waits in RefreshTime steps between pushes. With RefreshTime = 5000, kKk
                        ' reaches 100000 on the 20th step, which is over 99000, so TIsync runs
                        ' again without reconnecting. With RefreshTime = 1000, all 21 steps total
                        ' only 21000, so the For ends and control falls out to the outer
                        ' reconnect.
                        For i = 0 To 20
                            Threading.Thread.Sleep(MyParams.RefreshTime)
                            ' A direction switched during the wait takes effect at once, by
                            ' jumping to the pull sync.
                            If Not MyParams.BillParams.TISyncDirection Then GoTo MainLoopBottom

                            kKk += MyParams.RefreshTime
                            If kKk > 99000 Then GoTo MainLoopTop
                        Next
                        GoTo MainLoopEnd
                    End If
MainLoopBottom:
                    TIsync2(SRV)
                End If
MainLoopEnd:

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try


                Threading.Thread.Sleep(MyParams.RefreshTime)
        Loop
    End Sub

    ''' <summary>
    ''' Push direction. It walks UsersArray and, for each user whose tariff is a synced group, finds
    ''' or creates the TI user, moves it to the matching group and copies its parameters.
    ''' </summary>
    Sub TIsync(ByVal SRV)
        Try
            If Not MyParams.BillParams.SyncToTI Then Exit Sub

            If MyParams.BillParams.TISyncDirection Then
                Dim chk = 0
                ' chk counts every local user, not only synced ones. So USR_LIM caps users by
                ' their position in UsersArray.
                For Each us In UsersArray
                    If FindTISyncGroupIndex(us.Billing.Tarif.Name) >= 0 Then
                        Dim TIGrpGuid As String = ""
                        Dim TIUserGUID As String = ""
                        ' TIUserGUID and TIGrpGuid start empty and are passed to the lookup
                        ' helpers before any server call uses them.
                        If chk < MyParams.Activation.USR_LIM Then
                            Dim TIUserIndx = FindTIUserIND(us.Autorize.Client, TIUserGUID)
                            FindTIGroupIND(us.Billing.Tarif.Name, TIGrpGuid)
                            If TIUserIndx < 0 Then
                                If MyParams.TIConnectionInfo.CanCreateUsers Then
                                    TICreateUser(SRV, us.Autorize.Client, TIGrpGuid, TIUserGUID, chk)
                                End If
                            Else
                                ' The TI user's current group name is compared with the local
                                ' tariff name. Only a mismatch causes a group change on the
                                ' server.
                                If Not GetTIUser(SRV, TIUserIndx).Group = us.Billing.Tarif.Name Then

                                    Select Case MyParams.TIver
                                        Case 1
                                            ' Version 1 sets the group through a single attribute
                                            ' call. List type 3 is used for users throughout this
                                            ' class, and 2 for groups.
                                            SRV.APISetAttr(3, TIUserGUID, {7}, {TIGrpGuid}, True)
                                        Case 2

                                            ' Version 2 takes an XML batch instead:
                                            ' UserList/UserItem with GUID and Group attributes,
                                            ' sent through UpdateList on the user list.
                                            Dim sb As New StringBuilder("")

                                            Dim writer As XmlWriter = XmlWriter.Create(sb)

                                            ' Write the Xml declaration.
                                            writer.WriteStartDocument()

                                            ' Write the root element.
                                            writer.WriteStartElement("UserList")
                                            writer.WriteStartElement("UserItem")
                                            writer.WriteStartAttribute("GUID")
                                            writer.WriteValue(TIUserGUID)
                                            writer.WriteEndAttribute()

                                            writer.WriteStartAttribute("Group")
                                            writer.WriteValue(TIGrpGuid)
                                            writer.WriteEndAttribute()
                                            writer.WriteEndElement()

                                            writer.WriteEndElement()

                                            writer.WriteEndDocument()
                                            writer.Flush()
                                            SRV.UpdateList(3, sb.ToString)


                                    End Select
                                End If
                            End If
                            ' Runs for every user within the limit, whether it already existed,
                            ' was just created, or creation was not allowed.
                            TISetUserParams(SRV, us.Autorize.Client, chk, TIUserGUID)
                        End If
                    End If
                    chk += 1
                Next
                ' Deletion is left until after the loop, so that every in-limit user has been
                ' processed first.
                If MyParams.TIConnectionInfo.CanDeleteUsers Then
                    TIRemoveUsers(SRV)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pull direction. It walks the TI users and updates or creates local clients, their tariffs
    ''' and IP bindings to match.
    ''' </summary>
    Sub TIsync2(ByVal SRV)
        Try
            If Not MyParams.BillParams.SyncToTI Then Exit Sub

            If MyParams.BillParams.TISyncDirection = False Then
                For a As Integer = 0 To TIGetUsersCount() - 1
                    Dim us As TIUser
                    us = GetTIUser(SRV, a)

                    If Not IsNothing(us) AndAlso Not IsNothing(us.Name) Then

                        Dim USRIndex = FindUSRindex(us.Name, True, -1, False)

                        ' SyncGruoIndex says whether the TI group is in the synced list. TarObj is
                        ' the local tariff with the same name, or Nothing.
                        Dim SyncGruoIndex = FindTISyncGroupIndex(us.Group)
                        Dim TarObj = FindTarifIndex(us.Group, False, Nothing)

                        If SyncGruoIndex >= 0 Then
                            If Not IsNothing(TarObj) Then TarObj.TIGroup = True
                        Else
                            ' When every group should sync, an unknown non-empty group is added to
                            ' the sync list. A zero-priced daily tariff is created for it, and
                            ' both lookups are redone so the test below sees the new tariff.
                            If MyParams.TIConnectionInfo.SyncAllGroups Then
                                If us.Group.Length > 0 Then
                                    MyParams.TIConnectionInfo.GroupsToSync.Add(us.Group)
                                    Dim SaveLoader As New SaveLoadCore3
                                    Dim NewTarif As New TarifInfo(us.Group, 0.0F, CStr(0), TarifInfo.TariffPaymentType.Everyday, False, 0.0F, False, 0D)
                                    WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, NewTarif.GUID, 0, NewTarif.Name, "", "")
                                    MyParams.Tarifs.Add(NewTarif)
                                    TarObj = FindTarifIndex(us.Group, False, Nothing)
                                    SyncGruoIndex = FindTISyncGroupIndex(us.Group)
                                    AddTariffToAdminCashiers(TarObj)
                                    NewTarif.NeedToSync = True
                                End If
                            End If
                            ' This branch always clears TIGroup, including on a tariff created
                            ' just above.
                            If Not IsNothing(TarObj) Then TarObj.TIGroup = False
                        End If
                        ' Only users with an empty group, or with a synced group that has a local
                        ' tariff, go on. For example, group "A" with no tariff and SyncAllGroups
                        ' off is skipped.
                        If Not (String.IsNullOrEmpty(us.Group) OrElse (SyncGruoIndex >= 0 And Not IsNothing(TarObj))) Then Continue For

                        If Not IsNothing(USRIndex) Then
                            Dim ShouldRestart As Boolean = False
                            ' The old IP is captured before any change, so it can be used below to
                            ' stop sessions on the address the client is leaving.
                            Dim ClientPrevIP As String = USRIndex.Autorize.IP_MAC(0).IP
                            If USRIndex.Autorize.IP_MAC.Count > 0 AndAlso USRIndex.Autorize.IP_MAC(0).IP <> us.IP Then
                                preClientEditedNetIdent_Trigger(USRIndex)
                                USRIndex.Autorize.PrevIP = USRIndex.Autorize.IP_MAC(0).IP
                                USRIndex.Autorize.IP_MAC(0).IP = us.IP
                                Dim TikIndx = -1
                                If USRIndex.Billing.Tarif.Name.Length > 0 Then TikIndx = FindTikIndex(USRIndex.Billing.Tarif.LinkedToTik, -1, True)
                                ' Other local clients already holding the new IP lose that
                                ' binding, so that only this client keeps the address. The search
                                ' is limited to the linked tik when the client has a tariff.
                                Dim RepeatedIPUSR = FindUsersFromIP(us.IP, TikIndx, -1)
                                For Each RepClient In RepeatedIPUSR
                                    If RepClient.Autorize.ShortGUID = USRIndex.Autorize.ShortGUID Then Continue For

                                    Dim clientIPIND As Integer
                                    ' A zero integer form means the string could not be converted,
                                    ' so the lookup falls back to searching by the IP string.
                                    clientIPIND = ConvertIPtoINT(us.IP)
                                    Dim client_IPMACInfo As IP_MAC_Info
                                    If clientIPIND <> 0 Then
                                        client_IPMACInfo = FindIPIndex(RepClient, clientIPIND, False, "", -1, Nothing, False)
                                    Else
                                        client_IPMACInfo = FindIPIndex(RepClient, us.IP, -1)
                                    End If

                                    client_IPMACInfo.Dispose(0L, False, False, True)
                                    RepClient.Autorize.IP_MAC.Remove(client_IPMACInfo)


                                    ' A leftover first entry with an empty IP is dropped. An empty
                                    ' placeholder is then re-added if no entries remain, so
                                    ' IP_MAC(0) can still be read later.
                                    If RepClient.Autorize.IP_MAC.Count > 0 AndAlso String.IsNullOrEmpty(RepClient.Autorize.IP_MAC(0).IP) Then
                                        RepClient.Autorize.IP_MAC(0).Dispose(0L, False, False, True)
                                        RepClient.Autorize.IP_MAC.RemoveAt(0)
                                    End If

                                    If RepClient.Autorize.IP_MAC.Count = 0 Then RepClient.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, RepClient))
                                Next

                                InsertUserToRADIUS(USRIndex)

                                ' ShouldRestart is raised only for an IP string longer than 5
                                ' characters.
                                If us.IP.Length > 5 Then
                                    ShouldRestart = True
                                End If
                            End If

                            USRIndex.Billing.LastChangeMoneyComment = "Sync From Traffic Inspector"
                            USRIndex.Billing.Money = CSng(us.Cash)
                            ' Combined with the check below, StatusON always ends equal to
                            ' us.StatusON. For example, Autorized = True and StatusON = False
                            ' first gives True, then the mismatch sets it back to False.
                            USRIndex.Billing.StatusON = us.Autorized Or us.StatusON
                            If USRIndex.Billing.Tarif.Name <> us.Group Then
                                USRIndex.Billing.ChangeTariffInitiator = 2
                                USRIndex.Billing.SetTarif(us.Group, False, False, False, False, False, False, False, False, True, False, False)
                            End If


                            USRIndex.Autorize.SetMac(us.MAC, 0)
                            If USRIndex.Autorize.Enabled <> us.Autorized Then
                                USRIndex.Autorize.Enabled = us.Autorized
                                ShouldRestart = True
                            End If

                            If (USRIndex.Billing.TIStatusON <> us.StatusON) Or (USRIndex.Billing.StatusON <> us.StatusON) Then

                                USRIndex.Billing.TIStatusON = us.StatusON
                                USRIndex.Billing.StatusON = us.StatusON
                            End If
                            USRIndex.Autorize.DialIn = us.DialIn
                            If us.DialIn Then
                                ' Strings(372) marks the no-dial-in case. Turning dial-in on
                                ' replaces that marker with "Any", and any other name is kept.
                                If USRIndex.Autorize.DialInName = Strings(372) Then USRIndex.Autorize.DialInName = "Any"
                            Else
                                USRIndex.Autorize.DialInName = Strings(372)
                            End If

                            ' TI bandwidth limits are applied only when enabled, and they turn off
                            ' time billing for the client.
                            If MyParams.TIConnectionInfo.TILims Then
                                USRIndex.Billing.TopRx = us.LimRx
                                USRIndex.Billing.TopTx = us.LimTx
                                USRIndex.Billing.UseTimeBilling = False
                            End If

                            USRIndex.Billing.TIUser = True


                            ' Credentials are copied only when TI has a non-empty login and either
                            ' the login or the password differs.
                            If (USRIndex.Autorize.Login <> us.Login Or USRIndex.Autorize.Pass <> us.Password) AndAlso us.Login.Length > 0 Then
                                USRIndex.Autorize.Login = us.Login
                                USRIndex.Autorize.Pass = us.Password
                            End If
                            USRIndex.ActiveState.TIClientGUID = us.GUID

                            ' When the client changed and its new IP is short (6 characters or
                            ' fewer) while the old one was longer, sessions on the old address are
                            ' queued for stopping.
                            If ShouldRestart AndAlso us.IP.Length <= 6 AndAlso ClientPrevIP.Length > 6 Then

                                MyParams.ActionStack.Add("STOP_CLIENTS=" & ClientPrevIP)
                            End If

                        Else
                            If MyParams.TIConnectionInfo.CanCreateUsers Then

                                ' A TI user with no local match becomes a new client, with its
                                ' name used as both login and display name.
                                Dim TCreate As New User(False)
                                TCreate.Autorize.IP_MAC(0).LastActiveTime = Nothing
                                TCreate.Billing.LastActiveTime2 = Now()
                                TCreate.Autorize.Login = us.Name
                                TCreate.Autorize.Client = us.Name
                                TCreate.Autorize.IP_MAC(0).Traffic = CDbl(us.Traffic)
                                TCreate.Billing.LastChangeMoneyComment = "Sync from Traffic Inspector"
                                TCreate.Billing.Money = CSng(us.Cash)
                                TCreate.Autorize.IP_MAC(0).IP = us.IP
                                TCreate.Billing.Connected = us.Autorized
                                TCreate.Billing.ChangeTariffInitiator = 2

                                AddInitServicesForClient(TCreate)


                                TCreate.Billing.SetTarif(us.Group, False, False, False, False, False, False, False, True, True, False, False)
                                TCreate.Autorize.SetMac(us.MAC, 0)
                                TCreate.Billing.StatusON = us.StatusON
                                TCreate.Autorize.Enabled = us.StatusON
                                TCreate.Billing.TIUser = True
                                TCreate.Autorize.DialIn = us.DialIn
                                TCreate.ActiveState.TIClientGUID = us.GUID
                                If Not us.DialIn Then TCreate.Autorize.DialInName = "Нет"
                                ' Regenerates a 15-digit ShortGUID until no existing client uses
                                ' it.
                                Do While Not IsNothing(FindUSRindexFromShortGUID(TCreate.Autorize.ShortGUID, 0, Nothing, -1))
                                    WriteToLog("Null GUID: " & Environment.StackTrace, False)
                                    TCreate.Autorize.ShortGUID = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
                                Loop


                                ' Clients over the activation limit are built but never added, so
                                ' they are discarded.
                                If UsersArray.Count < MyParams.Activation.USR_LIM Then
                                    TCreate.Billing.LastProcessSubscriptionFee = Now()
                                    TCreate.Billing.RemovedDate = Date.MaxValue
                                    WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 9, TCreate.Autorize.ShortGUID, 0, TCreate.Autorize.Client, "", "")
                                    UsersArray.Add(TCreate)
                                    InitUser(TCreate, True, False, Nothing)
                                    RefreshWorkparams(TCreate.Billing.Tarif, TCreate.Billing.Group)
                                End If

                            End If
                        End If
                    End If
                Next
                If MyParams.TIConnectionInfo.CanDeleteUsers Then
                    TIRemoveUsers(SRV)
                End If


            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the version 2 user and group lists as XML and rebuilds CachedUsers. It returns False
    ''' on any failure, after logging.
    ''' </summary>
    Function ReReadTIUsersAndTarifs(SRV) As Boolean
        Try
            Dim U_LST As String = SRV.GetList(3, , , 5)
            Dim G_LST As String = SRV.GetList(2, , , 1)
            Dim Udoc As New XmlDocument
            Dim Gdoc As New XmlDocument

            Udoc.LoadXml(U_LST)
            Gdoc.LoadXml(G_LST)
            TI2UsersX = Udoc.SelectNodes("/UserList/UserItem")
            TI2GroupsX = Gdoc.SelectNodes("/UserGroupList/UserGroupItem")

            ' The cache is cleared before parsing the attributes. A node without DisplayName or
            ' GUID throws, leaving the cache only partly filled and returning False.
            CachedUsers.Clear()
            Dim counter As Integer = 0
            For Each nd As Xml.XmlElement In TI2UsersX

                CachedUsers.Add(New CashedUsersInfo(
                                nd.Attributes.GetNamedItem("DisplayName").Value, counter,
                                nd.Attributes.GetNamedItem("GUID").Value))
                counter += 1
            Next

            Return True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the shared COM object through SRV and reports whether the lists were read. Empty
    ''' optional arguments fall back to the saved connection settings.
    ''' </summary>
    Function ConnectToTI(ByRef SRV As Object, Optional _TIIP As String = "", Optional _TILogin As String = "", Optional _TIPass As String = "") As Boolean
        Dim TIIP As String = ""
        Dim TIPass As String = ""
        Dim TILogin As String = ""

        Try
            ' NeedToStartTISVC is a shared flag, so the service start runs once per request, not
            ' on every call.
            If NeedToStartTISVC Then
                Shell("NET START TrafInspSrv", AppWinStyle.Hide, True)
                NeedToStartTISVC = False
            End If

            If _TIIP.Length > 0 Then
                TIIP = _TIIP
            Else
                TIIP = MyParams.TIConnectionInfo.TIIP
            End If
            If _TIPass.Length > 0 Then
                TIPass = _TIPass
            Else
                TIPass = MyParams.TIConnectionInfo.TIPass
            End If
            If _TILogin.Length > 0 Then
                TILogin = _TILogin
            Else
                TILogin = MyParams.TIConnectionInfo.TILogin
            End If

            If Not TrafficInspectorConnected Then
                ' Created on the host given by TIIP. It is stored in the field before logon, so
                ' the catch block can still use it if logon fails.
                TrafInspSRV = CreateObject("TrafInsp.TrafInspAdmin", TIIP)
                TrafInspSRV.APILogon(TIPass)
                MyParams.TIver = 1
                ' Reaching this line means version 1 logon succeeded, so the version 1 lists are
                ' read.
                TI1GrpList = TrafInspSRV.ApiGetBillProp(2, "")
                TI1UsrList = TrafInspSRV.ApiGetBillProp(3, "")
                TrafficInspectorConnected = True

                SRV = TrafInspSRV
                Return True

            Else
                ' Already connected: only the lists for the known version are refreshed. Any TIver
                ' other than 1 or 2 falls through to the final Return False.
                Select Case MyParams.TIver
                    Case 1
                        TI1GrpList = TrafInspSRV.ApiGetBillProp(2, "")
                        TI1UsrList = TrafInspSRV.ApiGetBillProp(3, "")
                        TrafficInspectorConnected = True
                        SRV = TrafInspSRV

                        Return TrafficInspectorConnected

                    Case 2
                        TrafficInspectorConnected = ReReadTIUsersAndTarifs(TrafInspSRV)
                        SRV = TrafInspSRV
                        Return TrafficInspectorConnected
                End Select

            End If
        Catch ex As Exception
            Try
                ' A failure whose message mentions APILogon is taken to mean a version 2 server.
                ' It then logs on with the login and password, and a nonzero result counts as
                ' failure.
                If ex.Message.Contains("APILogon") Then
                    MyParams.TIver = 2

                    Dim resO = TrafInspSRV.QueryPermissions.DoSharedLogon(TILogin, TIPass, "")
                    If CInt(resO) <> 0 Then
                        TrafficInspectorConnected = False
                        SRV = TrafInspSRV
                        Return False

                    Else
                        TrafficInspectorConnected = ReReadTIUsersAndTarifs(TrafInspSRV)
                        SRV = TrafInspSRV
                        Return TrafficInspectorConnected

                    End If
                End If

                ' Any other failure is logged and leaves the class disconnected, so the next call
                ' creates a new object.
                ErrorToLog(ex, "", False, False, False)
                SRV = TrafInspSRV
                TrafficInspectorConnected = False
                Return False

            Catch ex2 As Exception
                ErrorToLog(ex2, "", False, False, False)
            End Try
        End Try
        Return False
    End Function
End Class
End Namespace
