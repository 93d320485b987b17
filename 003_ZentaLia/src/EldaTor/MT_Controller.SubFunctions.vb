' Supports the per-router cycle. The link check returns login state and starts a reconnect, router
' byte counters become per-cycle deltas for charging, and balanced WAN interfaces are tested by
' pinging through them. Liveness is computed into tmAlive and only then copied to Alive, so a
' dead-to-alive change can be seen and users moved back. A one-off import, driven by a GET_USERS
' stack item, first exports each router table to a timestamped file, then creates clients. Each
' gets a generated contract number, a unique 15-digit short ID and, in several sections, a tariff
' named after the router and the /24 of its IP.
Imports EldaTor

Namespace ZentaLia
Partial Class MT_Controller



    Protected Friend Function CheckMTState(MyConnection As Settings.Connection) As Boolean ' Check mt structure & Try auto reconnect. 
        Try
            ' If the main client is missing, it is created and marked IamaFirstTik, and False is
            ' returned. Checks resume on the next call.
            If Not IsNothing(Parent.MTik) Then
                ' All three clients are retagged with this connection's GUID on every call. If
                ' MTik2 or MTik4 is Nothing, the call throws, the error is logged, and False is
                ' returned.
                Parent.MTik.ParentGUID = MyConnection.GUID
                Parent.MTik2.ParentGUID = MyConnection.GUID
                Parent.MTik4.ParentGUID = MyConnection.GUID
                If Not Parent.MTik.LogedIn And MyConnection.Enabled Then
                    If MyConnection.IP.Length > 0 Then
                        Dim NewIP As String = ""
                        ' The address comes from ConnectionArray at PrevGoodIPind, and an index
                        ' past the end is reset to 0. Example: with 2 entries and PrevGoodIPind 5,
                        ' entry 0 is used. With no entries, no attempt starts.
                        If MyConnection.ConnectionArray.Count > 0 Then
                            If MyConnection.PrevGoodIPind < MyConnection.ConnectionArray.Count Then
                                NewIP = MyConnection.ConnectionArray(MyConnection.PrevGoodIPind)
                            Else
                                MyConnection.PrevGoodIPind = 0
                                NewIP = MyConnection.ConnectionArray(MyConnection.PrevGoodIPind)
                            End If
                        End If

                        If NewIP.Length > 0 Then
                            ' OnlyActionList is cleared on each attempt. The result below reads
                            ' LogedIn right after the attempt is started.
                            Parent.MTik.ConnectToMikroTikAsync(NewIP, MyConnection.Port)

                            Parent.MT_Sync.OnlyActionList.Clear()
                        End If

                    End If
                ElseIf MyConnection.Enabled = False Then
                    ' A disabled connection closes whichever of the three clients are still
                    ' connected.
                    Try
                        If Parent.MTik.Connected Then Parent.MTik.Close()
                        If Parent.MTik2.Connected Then Parent.MTik2.Close()
                        If Parent.MTik4.Connected Then Parent.MTik4.Close()


                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
                Return Parent.MTik.LogedIn
            Else
                Parent.MTik = New MikroTik(MyConnection.GUID)
                Parent.MTik.IamaFirstTik = True
                Return False
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Charges traffic as the difference between the router's cumulative counters in M and the
    ''' values stored for this router. Example: stored Rx 1000 and BytesIN 1500 give DerivIN 500. A
    ''' lower reading gives a negative difference, which is clamped to 0, and the new value becomes
    ''' the stored baseline.
    ''' </summary>
    Protected Friend Sub ProcessMoney(Usr As User, M As MTRI, Acc_index As Settings.IP_MAC_Info, MyConnection As Settings.Connection)
        Try
            Dim CurTikGUID As Long = MyConnection.GUID
            Dim Traffic2 As SpeedData = Usr.Billing.GetUserMikrotikTraffic(CurTikGUID)
            ' A stored value of -1 marks a missing baseline. The current counters are stored and
            ' nothing is charged. Only one direction is handled per call.
            If Traffic2.Rx = -1 And M.BytesIN > 0 Then
                Traffic2.Rx = M.BytesIN
                Usr.Billing.SetUserMikrotikTraffic(M.BytesIN, M.BytesOUT, CurTikGUID)
                Exit Try
            End If
            If Traffic2.Tx = -1 And M.BytesOUT > 0 Then
                Traffic2.Tx = M.BytesOUT
                Usr.Billing.SetUserMikrotikTraffic(M.BytesIN, M.BytesOUT, CurTikGUID)
                Exit Try
            End If
            Dim DerivIN As Decimal = M.BytesIN - Traffic2.Rx
            Dim DerivOUT As Decimal = M.BytesOUT - Traffic2.Tx

            If DerivIN < 0 Then DerivIN = 0
            If DerivOUT < 0 Then DerivOUT = 0

            ' LastResetTraffic zeroes one cycle's deltas and is consumed.
            If Usr.ActiveState.LastResetTraffic Then
                Usr.ActiveState.LastResetTraffic = False
                DerivIN = 0
                DerivOUT = 0
            End If

            If Not DerivIN = 0 Or Not DerivOUT = 0 Then
                ' Deltas reach ProcessMoney2 only when GetTrafficAndSpeedFrom is below 2 and both
                ' are under 999999999. Either way, the baseline is updated below.
                If MyConnection.GetTrafficAndSpeedFrom < 2 Then
                    If DerivIN < 999999999 And DerivOUT < 999999999 Then
                        ProcessMoney2(Usr, DerivIN, DerivOUT, -1, -1, Parent, Acc_index, False)
                    End If
                End If
            End If
            Usr.Billing.SetUserMikrotikTraffic(M.BytesIN, M.BytesOUT, CurTikGUID)

        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' Params is the "||"-split GET_USERS payload: 1 PPP, 2 simple queues, 4 User Manager, 6 PPP
    ''' credential mode, 7 wireless, 8 HotSpot, 9 DHCP leases, each read with CBool. A missing index
    ''' or text that CBool cannot parse throws before any import, outside any Try here, so the error
    ''' reaches the caller.
    ''' </summary>
    Protected Friend Sub ReadUsers(Params() As String, MyConnection As Settings.Connection)
        Dim _importPPP As Boolean = CBool(Params(1))
        Dim _importSimpleQueues As Boolean = CBool(Params(2))
        Dim ImportDAC_Rules As Boolean = True
        Dim UserManager_import As Boolean = CBool(Params(4))
        Dim PPP_Secret_import As Boolean = CBool(Params(6))
        Dim ImportWireless As Boolean = CBool(Params(7))
        Dim ImportHotSPot As Boolean = CBool(Params(8))
        Dim ImportDHCPLease As Boolean = CBool(Params(9))
        MyConnection.ImportFromDHCP = ImportDHCPLease

        Dim received As List(Of String)
        Dim Index As Integer = MyParams.MTikObjects.IndexOf(Parent)
        Dim TikConnections As New List(Of Settings.Connection) : TikConnections.Add(MyConnection)

        If ImportDHCPLease Then
            Try
                Dim LeasesArray As New List(Of MTRI)
                Parent.MTik.TemporaryNoWriteAPIlogs = True

                Parent.MTik.TemporaryNoWriteAPIlogs = False
                SyncLock Parent.MTik.NetworkLock
                    ' Each section exports the table to a timestamped file on the router before
                    ' printing it. The export reply is not examined.
                    Parent.MTik.Send("/ip/dhcp-server/lease/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_DHCPLease_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd

                SyncLock Parent.MTik.NetworkLock
                    '_+ _+ _+ Делаем набивку за лиз
                    Parent.MTik.Send("/ip/dhcp-server/lease/print", False)
                    Parent.MTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd

                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Dim Leases2 As New List(Of MTRI)
                For Each line As String In received
                    Leases2.Add(MTstackF.FindParams_DHCP(line, Nothing))
                Next
                ' Leases with a MAC under 6 chars, or an address in ServerIPList, are skipped. A
                ' user is created only when no user has the MAC and none holds the lease address
                ' on this router. These users get IP and MAC but no tariff.
                For I As Integer = 0 To Leases2.Count - 1
                    Dim LeaseMAC As String = Leases2(I).MAC_address
                    Dim LeaseMACLong As Long = MACtoLong(Leases2(I).MAC_address)
                    If Leases2(I).MAC.Length > 5 And LeaseMAC.Length < 6 Then LeaseMAC = Leases2(I).MAC : LeaseMACLong = MACtoLong(Leases2(I).MAC)
                    LeaseMAC = LeaseMAC.ToUpper
                    If LeaseMAC.Length < 6 Then Continue For
                    Dim activeIP As String = Leases2(I).address
                    If activeIP.Length < 6 Then activeIP = Leases2(I).active_address
                    If Parent.ServerIPList.IndexOf(activeIP) > -1 Then Continue For ' don`t import server IP's
                    Dim UserIndex As Integer = -1

                    FindUSRindexFromLeaseMAC2(LeaseMACLong, MyConnection, True, -1, , , UserIndex)
                    Dim UserAtIP As User = FindUserFromIP2(Leases2(I).address2, 0, TikConnections, True)
                    If UserIndex = -1 And IsNothing(UserAtIP) Then
                        '-- -- -- Созданём нового клиента
                        Dim u = New User(False)

                        Dim _rc() As String = GenNewCrendals2()
                        u.Autorize.Client = _rc(0)
                        u.Autorize.Login = _rc(0)
                        u.Autorize.Pass = _rc(1)
                        If IsNothing(activeIP) Then activeIP = ""
                        u.Autorize.IP_MAC(0).IP = activeIP
                        u.Autorize.IP_MAC(0).MAC = LeaseMAC
                        u.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                        u.Billing.LastActiveTime2 = Now

                        u.Billing.RemovedDate = Date.MaxValue
                        WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 3, u.Autorize.ShortGUID, 0, u.Autorize.Client)
                        CheckLoginPrefix(u)
                        Dim Res2 As Boolean = CleanUserAndAdd(u)
                        If Res2 Then
                            InitUser(u, True)
                            AddInitServicesForClient(u)
                        End If


                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If

        '==<<== ppp <<==== -- 
#Region "==<<== ppp <<==== -- "

        If _importPPP Then '-V- Importing PPP... -V-
            Try
                ''+ Exporting file to Mikrotik FLASH memory. __ __ __--_
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ppp/secret/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_PPP_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ppp/secret/print", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                For Each line As String In received
                    Dim MTR As New MTRI
                    Dim u = New User(False)
                    MTR = MTstackF.FindParams(line, Parent)
                    ' Entries whose comment contains "ELDATOR" in any case are skipped. All import
                    ' sections below follow the same rule.
                    If MTR.Comment.ToUpper.Contains("ELDATOR") Then
                    Else
                        If Not PPP_Secret_import Then
                            ' In normal mode, a secret whose name is unused on this router becomes
                            ' a dial-in user. In credential mode, the secret's name and password
                            ' are copied to the single user found at its IP. The first record gets
                            ' them as the main login; any other record gets them as its additional
                            ' credential.
                            Dim U_test As User = FindUSRindex2(MTR.Name, MyConnection, False)
                            If IsNothing(U_test) And MTR.Name.Length > 0 Then
                                Dim TName As String = ""


                                TName = Parent.MTik.ConnectID.Replace(":", "_") & "_" & Mid(MTR.IP, 1, InStrRev(MTR.IP, ".")) & "0/24"
                                If TName.Length > 9 Then
                                    If ImportDAC_Rules Then
                                        Dim TIndex As Settings.TarifInfo = FindTarifIndex(TName)
                                        Dim TiNew As New Settings.TarifInfo(TName, "0", "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0.0) ' Connect is not disable!

                                        Dim LinkTar As Settings.TarifInfo = If(IsNothing(TIndex), TiNew, TIndex)
                                        If Not MyConnection.LinkedTarifs.Contains(LinkTar.GUID) Then MyConnection.LinkedTarifs.Add(LinkTar.GUID)
                                        If IsNothing(TIndex) Then
                                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, TiNew.GUID, 0, TiNew.Name)
                                            MyParams.Tarifs.Add(TiNew)
                                            AddTariffToAdminCashiers(TiNew)
                                            TiNew.NeedToSync = True
                                        End If
                                    Else
                                        TName = ""
                                    End If
                                Else
                                    TName = ""
                                End If

                                Dim DefAcc As New List(Of Settings.IP_MAC_Info)
                                DefAcc.Add(New Settings.IP_MAC_Info(MTR.IP, "", ConvertIPtoINT(MTR.IP), "", 0, u))
                                ' The client name is the comment when present and the secret name
                                ' otherwise. Enabled is the inverse of the secret's disabled flag.
                                u.Autorize = New User.AutorizeSettings(If(MTR.Comment.Length > 0, MTR.Comment, MTR.Name), MTR.Name, MTR.Pass, DefAcc, "", "", "", Not MTR.Disabled, "Any", -1, u)
                                u.PersonalInfo.Contract = GetFirstFreeContract(True)


                                u.Autorize.DialIn = True
                                u.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0D, 0.01F, True, 0, 0, 8, False, 0, 0, Date.MinValue, Now, u)

                                If ImportDAC_Rules Then
                                    u.Billing.ChangeTariffInitiator = 2
                                    u.Billing.SetTarif(TName)
                                End If
                                AddInitServicesForClient(u)
                                u.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                                u.Billing.LastActiveTime2 = Now

                                Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(u.Autorize.ShortGUID, 0))
                                    u.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                                Loop

                                u.Billing.LastProcessSubscriptionFee = Now
                                u.Billing.RemovedDate = Date.MaxValue
                                WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 4, u.Autorize.ShortGUID, 0, u.Autorize.Client)
                                CheckLoginPrefix(u)
                                Dim IsSuceessAdd As Boolean = CleanUserAndAdd(u)
                                If IsSuceessAdd Then
                                    InitUser(u)
                                    RefreshWorkparams(u.Billing.Tarif, u.Billing.Group)
                                End If

                            Else
                                WriteToLog(String.Format(Core_Base.Strings(929), MTR.Name))
                            End If
                        Else
                            Dim CurUsr As List(Of User) = FindUsersFromIP(MTR.IP, Index, 1)
                            If CurUsr.Count = 1 Then
                                Dim CurAcc As Settings.IP_MAC_Info = FindIPIndex2(CurUsr(0), MTR.IP)
                                If Not IsNothing(CurAcc) Then
                                    If CurUsr(0).Autorize.IP_MAC.IndexOf(CurAcc) = 0 Then
                                        CurUsr(0).Autorize.Login = MTR.Name
                                        CurUsr(0).Autorize.Pass = MTR.Pass
                                    Else
                                        CurAcc.AdditionalCrendential.Login = MTR.Name
                                        CurAcc.AdditionalCrendential.Pass = MTR.Pass
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If
#End Region

        '==<<== SimpleQueues <<== -- 
#Region "==<<== SimpleQueues <<== --"
        If _importSimpleQueues Then '-q- Import Simple Queue -q- -- 
            Try
                ''+ Exporting file to Mikrotik FLASH memory. __ __ __--_
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/queue/simple/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_SimpleQueues_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/queue/simple/print", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/dhcp-server/lease/print", False)
                    Parent.MTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment", True)
                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                Dim Leases2 As New List(Of MTRI)
                For Each line As String In Parent.MTik.ReadToEnd
                    Leases2.Add(MTstackF.FindParams_DHCP(line, Nothing))
                Next
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Dim Removed As New List(Of String)
                Dim RemovedClient As New List(Of String)
                For Each line As String In received
                    Dim MTR As New MTRI
                    MTR = MTstackF.FindParams(line, Parent)
                    If MTR.Comment.ToUpper.Contains("ELDATOR") Then
                    Else
                        ' The first target address, cut at '/', is the client IP. Later targets
                        ' become extra records when CheckIP accepts them.
                        Dim ClientIP As String() = MTR.target_addresses2(0).Split(CChar("/"))
                        ' The "EldaTor_" prefix is removed. A name already in use gets "_" plus 7
                        ' random chars from CharsToLogin.
                        MTR.Name = MTR.Name.Replace("EldaTor_", "")
                        Dim user1 As User

                        user1 = FindUSRindex2(MTR.Name, MyConnection, False)
                        If Not IsNothing(user1) Then
                            MTR.Name = MTR.Name & "_" & GetRandomString(7, MyParams.CharsToLogin)
                        End If
                        Dim ip_This As Integer = ConvertIPtoINT(ClientIP(0))

                        ' A queue whose IP already belongs to a user on this router is only
                        ' logged. Dynamic queues are not imported.
                        Dim IPUser As User = FindUserFromIP2(ip_This, 0, TikConnections, False)

                        If IsNothing(IPUser) Then
                            If MTR.Dynamic = False Then 'Имя динамической и статической очереди совпадает. mikrotik не позволяет иметь одинаковые имена очередей, для того чтобы не создавать задвоение записей делаем проверку на динамику
                                '++ Get current tarif name (By Remote IP)


                                Dim u_1 = New User(False)
                                Dim TName As String = ""

                                TName = Parent.MTik.ConnectID.Replace(":", "_") & "_" & Mid(ClientIP(0), 1, InStrRev(ClientIP(0), ".")) & "0/24"
                                If TName.Length > 9 Then
                                    If ImportDAC_Rules Then
                                        Dim _curTar As Settings.TarifInfo = FindTarifIndex(TName)
                                        Dim curTariff As New Settings.TarifInfo(TName, "0", "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0.0) ' Connect is not disable!

                                        If IsNothing(_curTar) Then
                                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, curTariff.GUID, 0, curTariff.Name)
                                            MyConnection.LinkedTarifs.Add(curTariff.GUID)
                                            MyParams.Tarifs.Add(curTariff)
                                            AddTariffToAdminCashiers(curTariff)
                                            curTariff.NeedToSync = True
                                        End If
                                    Else
                                        TName = ""
                                    End If
                                Else
                                    TName = ""
                                End If

                                Dim DefAcc As New List(Of Settings.IP_MAC_Info)
                                ' An IP that fails CheckIP leaves the first record empty.
                                If CheckIP(ClientIP(0), False, Index, -1, False, -1, False) = Good_Data_Color Then
                                    DefAcc.Add(New Settings.IP_MAC_Info(ClientIP(0), "", ConvertIPtoINT(ClientIP(0)), "", 0, u_1))
                                Else
                                    DefAcc.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, u_1))
                                End If


                                u_1.Autorize = New User.AutorizeSettings(If(MTR.Comment.Length > 0, MTR.Comment, MTR.Name), MTR.Name, "", DefAcc, "", "", "", True, "Нет", -1, u_1)
                                u_1.Autorize.DialIn = False


                                u_1.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0D, 0.01F, True, MTR.MaxLimits.MaxTx, MTR.MaxLimits.MaxRx, 8, False, 0, 0, Date.MinValue, Now, u_1)
                                If ImportDAC_Rules Then
                                    u_1.Billing.ChangeTariffInitiator = 2
                                    u_1.Billing.SetTarif(TName)
                                End If
                                AddInitServicesForClient(u_1)
                                For I As Integer = 1 To MTR.target_addresses.Length - 1
                                    Dim ClientIP2 As String() = MTR.target_addresses2(I).Split(CChar("/"))
                                    If CheckIP(ClientIP2(0), False, Index, -1, False, -1, False) = Good_Data_Color Then
                                        u_1.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info(ClientIP2(0), "", ConvertIPtoINT(ClientIP2(0)), "", 0, u_1))
                                    End If
                                Next
                                ''FindMAC on DHCP 
                                For I As Integer = 0 To u_1.Autorize.IP_MAC.Count - 1
                                    For I2 As Integer = 0 To Leases2.Count - 1
                                        If Leases2(I2).address = u_1.Autorize.IP_MAC(I).IP Then
                                            u_1.Autorize.IP_MAC(I).MAC = Leases2(I2).MAC_address
                                        End If
                                    Next
                                Next

                                u_1.PersonalInfo.Contract = GetFirstFreeContract(True)
                                u_1.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                                u_1.Billing.LastActiveTime2 = Now
                                Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(u_1.Autorize.ShortGUID, 0))
                                    u_1.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                                Loop
                                ' The interface comes from InterfaceName, then Dst, then Target.
                                ' "all" or an empty value keeps the default.
                                Dim InterfaceName As String = ""
                                If MTR.InterfaceName.Length > 0 Then InterfaceName = MTR.InterfaceName
                                If InterfaceName.Length = 0 Then InterfaceName = MTR.Dst
                                If InterfaceName.Length = 0 Then InterfaceName = MTR.Target
                                If Not InterfaceName = "all" And InterfaceName.Length > 0 Then u_1.Autorize.InterfaseName = InterfaceName

                                u_1.Billing.LastProcessSubscriptionFee = Now
                                u_1.Billing.RemovedDate = Date.MaxValue
                                WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 5, u_1.Autorize.ShortGUID, 0, u_1.Autorize.Client)
                                CheckLoginPrefix(u_1)
                                Dim Res2 As Boolean = CleanUserAndAdd(u_1)
                                If Res2 Then
                                    InitUser(u_1)
                                    RefreshWorkparams(u_1.Billing.Tarif, u_1.Billing.Group)
                                    ' Removed and RemovedClient are filled together, so the same
                                    ' index gives the queue ID and its new name. Each imported
                                    ' queue is then renamed to "EldaTor_" plus the name through
                                    ' DelayedActions.
                                    Removed.Add(MTR.ID)
                                    RemovedClient.Add(MTR.Name)
                                End If
                            End If
                        Else
                            WriteToLog(String.Format(Core_Base.Strings(929), MTR.Name))
                        End If
                    End If
                Next
                For i = 0 To Removed.Count - 1
                    Dim sb As New Text.StringBuilder
                    sb.Append(ReturnWithLen("/queue/simple/set"))
                    sb.Append(ReturnWithLen("=.id=" & Removed(i)))
                    sb.Append(ReturnWithLen("=name=EldaTor_" & RemovedClient(i)) & vbNullChar)
                    Parent.DelayedActions.Add(sb)
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        End If

#End Region


        If ImportWireless Then
            Dim TIndexString As String = ""

            Try
                ''+ Exporting file to Mikrotik FLASH memory. __ __ __--_
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/interface/wireless/access-list/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_WirelessAccessList_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                '==<<== Wireless AP Access List <<== -- 

                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/interface/wireless/access-list/print", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                TIndexString = ""

                TIndexString = Parent.MTik.ConnectID
                ' Wireless and HotSpot imports use a tariff named just ConnectID, which must be
                ' longer than 9 chars.
                If TIndexString.Length > 9 Then
                    If ImportDAC_Rules Then
                        Dim _curTar As Settings.TarifInfo = FindTarifIndex(TIndexString)
                        Dim newTariff As New Settings.TarifInfo(TIndexString, "0", "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0.0)

                        MyConnection.LinkedTarifs.Add(newTariff.GUID)
                        If IsNothing(_curTar) Then
                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, newTariff.GUID, 0, newTariff.Name)
                            MyParams.Tarifs.Add(newTariff)
                            AddTariffToAdminCashiers(newTariff)
                            newTariff.NeedToSync = True
                        End If
                    Else
                        TIndexString = ""
                    End If

                End If

                For Each line As String In received
                    Dim MTR As MTRI = MTstackF.FindParams(line, Parent)
                    If MTR.Comment.ToUpper.Contains("ELDATOR") Then
                    Else
                        Dim UserIndex As Integer = -1

                        ' Entries whose MAC already belongs to a user are logged and skipped. A
                        ' new user needs a comment longer than 2 chars, which becomes both client
                        ' name and login.
                        UserIndex = FindUSRindexFromMAC2(MTR.MAC2)
                        If UserIndex >= 0 Then
                            WriteToLog(String.Format(Core_Base.Strings(929), MTR.Name))
                            Continue For
                        End If

                        '-- -- -- Созданём нового клиента

                        If MTR.Comment.Length > 2 Then
                            Dim u = New User(False)

                            Dim DefAcc As New List(Of Settings.IP_MAC_Info)
                            DefAcc.Add(New Settings.IP_MAC_Info("", MTR.MAC, 0, "", 0, u))
                            u.Autorize = New User.AutorizeSettings(MTR.Comment, MTR.Comment, "", DefAcc, "", "", "", Not MTR.Disabled, "", -1, u)
                            u.PersonalInfo.Contract = GetFirstFreeContract(True)
                            u.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0D, 0.01F, True, MTR.MaxLimits.MaxRx, MTR.MaxLimits.MaxTx, 8, False, 0, 0, Date.MinValue, Now, u)
                            u.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                            u.Billing.LastActiveTime2 = Now
                            If ImportDAC_Rules Then
                                u.Billing.ChangeTariffInitiator = 2
                                u.Billing.SetTarif(TIndexString)
                            End If
                            AddInitServicesForClient(u)
                            ' The interface is set only if it appears in this connection's
                            ' InterfacesList.
                            If MyConnection.InterfacesList.IndexOf(MTR.InterfaceName) > -1 Then u.Autorize.InterfaseName = MTR.InterfaceName
                            Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(u.Autorize.ShortGUID, 0))
                                u.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                            Loop
                            u.Billing.LastProcessSubscriptionFee = Now
                            u.Billing.RemovedDate = Date.MaxValue
                            WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 6, u.Autorize.ShortGUID, 0, u.Autorize.Client)
                            CheckLoginPrefix(u)
                            Dim Res2 As Boolean = CleanUserAndAdd(u)
                            If Res2 Then InitUser(u)

                        End If

                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

        End If

        '==<<== User Manager Table <<== -- 
#Region "==<<== User Manager Table <<== --"
        If UserManager_import Then
            Try
                ''+ Exporting file to Mikrotik FLASH memory. __ __ __--_
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/tool/user-manager/user/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_UserManager_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try

                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/tool/user-manager/user/print", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                For Each line As String In received
                    Dim MTR As MTRI = MTstackF.FindParams(line, Parent)
                    If MTR.Comment.ToUpper.Contains("ELDATOR") Then
                    Else
                        Dim AccCode() As String = MTR.IP_Address.Split(CChar("/"))

                        ' An entry is imported only when its IP passes CheckIP and neither its
                        ' user name nor its IP is taken on this router. Comment, first and last
                        ' name, phone and mail are copied into PersonalInfo.
                        Dim user1 As User = FindUSRindex2(MTR.UserName, MyConnection, False)
                        If CheckIP(AccCode(0), False, -1, -1, False, -1, False) = Good_Data_Color Then

                            Dim ip_ As Integer = ConvertIPtoINT(AccCode(0))

                            Dim IPUser As User = FindUserFromIP2(ip_, 0, TikConnections, False)
                            If IsNothing(user1) And IsNothing(IPUser) Then
                                If IsNothing(IPUser) Then
                                    Dim u_1 = New User(False)

                                    '++ Get current tarif name (By Remote IP)
                                    Dim TName As String = ""
                                    TName = Parent.MTik.ConnectID.Replace(":", "_") & "_" & Mid(AccCode(0), 1, InStrRev(AccCode(0), ".")) & "0/24"
                                    If TName.Length > 9 Then
                                        If ImportDAC_Rules Then
                                            Dim _curTar As Settings.TarifInfo = FindTarifIndex(TName)
                                            Dim tariff_ As New Settings.TarifInfo(TName, "0", "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0.0) ' Connect is not disable!

                                            MyConnection.LinkedTarifs.Add(tariff_.GUID)
                                            If IsNothing(_curTar) Then
                                                WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, tariff_.GUID, 0, tariff_.Name)
                                                MyParams.Tarifs.Add(tariff_)
                                                AddTariffToAdminCashiers(tariff_)
                                                tariff_.NeedToSync = True
                                            End If
                                        Else
                                            TName = ""
                                        End If
                                    Else
                                        TName = ""
                                    End If

                                    Dim DefAcc As New List(Of Settings.IP_MAC_Info)
                                    DefAcc.Add(New Settings.IP_MAC_Info(AccCode(0), "", ConvertIPtoINT(AccCode(0)), "", 0, u_1))
                                    u_1.Autorize = New User.AutorizeSettings(MTR.UserName, MTR.UserName, MTR.Pass, DefAcc, "", "", "", Not MTR.Disabled, "Any", -1, u_1)
                                    u_1.PersonalInfo.Comments = MTR.Comment
                                    u_1.PersonalInfo.FIO2 = MTR.first_name & " " & MTR.last_name
                                    u_1.PersonalInfo.MobileTel = MTR.phone
                                    u_1.PersonalInfo.Mail = MTR.email

                                    u_1.PersonalInfo.Contract = GetFirstFreeContract(True)

                                    u_1.Autorize.DialIn = True
                                    u_1.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0D, 0.01F, True, MTR.MaxLimits.MaxRx, MTR.MaxLimits.MaxTx, 8, False, 0, 0, Date.MinValue, Now, u_1)
                                    If ImportDAC_Rules Then
                                        u_1.Billing.ChangeTariffInitiator = 2
                                        u_1.Billing.SetTarif(TName)
                                    End If
                                    AddInitServicesForClient(u_1)
                                    u_1.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                                    u_1.Billing.LastActiveTime2 = Now

                                    Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(u_1.Autorize.ShortGUID, 0))
                                        u_1.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                                    Loop

                                    u_1.Billing.LastProcessSubscriptionFee = Now
                                    u_1.Billing.RemovedDate = Date.MaxValue
                                    WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 7, u_1.Autorize.ShortGUID, 0, u_1.Autorize.Client)
                                    CheckLoginPrefix(u_1)
                                    Dim Res2 As Boolean = CleanUserAndAdd(u_1)
                                    If Res2 Then
                                        InitUser(u_1)
                                        RefreshWorkparams(u_1.Billing.Tarif, u_1.Billing.Group)
                                    End If

                                End If
                            Else
                                WriteToLog(String.Format(Core_Base.Strings(929), MTR.UserName))
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

        End If
#End Region

        ''==<<== HotSpot Users <<== -- 
#Region "==<<== HotSpot Users <<== --"
        If ImportHotSPot Then

            Try
                ''+ Exporting file to Mikrotik FLASH memory. __ __ __--_
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/hotspot/user/export", False)
                    Parent.MTik.Send("=file=EldaTor_Before_Import_HotSpot_" & Now.ToString("dd-MM-yyyy HH_mm_ss"), True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/hotspot/user/print", True)
                End SyncLock
                received = Parent.MTik.ReadToEnd
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try

                Parent.MTik.TemporaryNoWriteAPIlogs = False
                Dim TIndexString As String = ""
                TIndexString = Parent.MTik.ConnectID
                If TIndexString.Length > 9 Then
                    If ImportDAC_Rules Then
                        Dim _curTar As Settings.TarifInfo = FindTarifIndex(TIndexString)
                        Dim newTariff As New Settings.TarifInfo(TIndexString, "0", "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0.0)

                        MyConnection.LinkedTarifs.Add(newTariff.GUID)
                        If IsNothing(_curTar) Then
                            WriteActionLog(InitiatorAction.TariffAdd, InitiatorType.Auto, 0, newTariff.GUID, 0, newTariff.Name)
                            MyParams.Tarifs.Add(newTariff)
                            AddTariffToAdminCashiers(newTariff)
                            newTariff.NeedToSync = True
                        End If
                    Else
                        TIndexString = ""
                    End If

                End If

                For Each line As String In received
                    Dim MTR As MTRI = MTstackF.FindParams(line, Parent)
                    If MTR.Comment.ToUpper.Contains("ELDATOR") Then
                    Else

                        Dim U_Index As Integer = -1
                        ' An entry needs a MAC or an address. Each non-zero value is looked up,
                        ' and a user is created only when neither matches. A comment under 2 chars
                        ' gets its login from GetFirstLogin.
                        If MTR.MAC2 <> 0 Then U_Index = FindUSRindexFromMAC2(MTR.MAC2)
                        Dim U_Index_IP As Integer = -1
                        If MTR.address2 <> 0 Then U_Index_IP = FindUserFromIP2I(MTR.address2)


                        If U_Index < 0 And U_Index_IP < 0 And (MTR.MAC2 <> 0 Or MTR.address2 <> 0) Then
                            Dim _name As String = MTR.Comment
                            If _name.Length < 2 Then _name = GetFirstLogin()(0)
                            Dim newUser As New User(False)
                            Dim DefAcc As New List(Of Settings.IP_MAC_Info)
                            DefAcc.Add(New Settings.IP_MAC_Info(MTR.address, MTR.MAC, MTR.address2, "", 0, newUser))
                            newUser.Autorize = New User.AutorizeSettings(_name, _name, "", DefAcc, "", "", "", Not MTR.Disabled, "", -1, newUser)
                            newUser.Autorize.HotSpot = True
                            newUser.PersonalInfo.Contract = GetFirstFreeContract(True)
                            newUser.Billing = New User.BillingInfo(Date.MinValue, Date.MinValue, Date.MinValue, 0D, 0.01F, True, MTR.MaxLimits.MaxRx, MTR.MaxLimits.MaxTx, 8, False, 0, 0, Date.MinValue, Now, newUser)
                            newUser.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                            newUser.Billing.LastActiveTime2 = Now
                            If ImportDAC_Rules Then
                                newUser.Billing.ChangeTariffInitiator = 2
                                newUser.Billing.SetTarif(TIndexString)
                            End If
                            AddInitServicesForClient(newUser)
                            If MyConnection.InterfacesList.IndexOf(MTR.InterfaceName) > -1 Then newUser.Autorize.InterfaseName = MTR.InterfaceName
                            Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(newUser.Autorize.ShortGUID, 0))
                                newUser.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                            Loop

                            newUser.Billing.LastProcessSubscriptionFee = Now
                            newUser.Billing.RemovedDate = Date.MaxValue
                            WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 8, newUser.Autorize.ShortGUID, 0, newUser.Autorize.Client)
                            CheckLoginPrefix(newUser)
                            Dim Res2 As Boolean = CleanUserAndAdd(newUser)
                            If Res2 Then
                                InitUser(newUser)
                            End If

                        End If
                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

        End If
#End Region


        ' After every section, a sync is requested and the group and tariff counts are
        ' recalculated, even when no section ran.
        Parent.NeedToSync = True
        CalcUsersInGroupsAndTarifs()
    End Sub

    ''' <summary>
    ''' At most once per CheckInterval seconds, works out tmAlive for each visible WAN interface,
    ''' then passes each one to ReturnUsersToInterface, which copies it to Alive. With
    ''' CheckAliveOnBallance off, each such interface is alive. With it on, /ping is run through the
    ''' interface toward PingHosts.
    ''' </summary>
    Public Sub CheckPing(MyTik As MikroTik, MyConnection As Settings.Connection)
        Try
            If (Now - LastPingTime).TotalSeconds < MyConnection.CheckInterval Then Exit Try
            LastPingTime = Now
            ' When checking is on, the interfaces start as dead, so only a successful ping below
            ' marks one alive.
            For _i As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                Dim _interface As InterfaceBallanceInfo = MyConnection.InterfaceBallance(_i)
                If _interface.IsWAN Then
                    If _interface.IsVisible Then

                        If MyConnection.CheckAliveOnBallance Then
                            _interface.tmAlive = False
                        Else
                            _interface.tmAlive = True
                        End If
                    End If
                End If
            Next
            For ifI As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                Try

                    Dim _interface As InterfaceBallanceInfo = MyConnection.InterfaceBallance(ifI)
                    If _interface.IsWAN = True Then
                        If _interface.IsVisible Then
                            If MyConnection.CheckAliveOnBallance Then

                                ' PingHosts is comma-separated, and invalid hosts are logged and
                                ' skipped. A round pings host after host with count 2 until one
                                ' reply arrives. A round with no replies is followed by one more
                                ' round with count 4, and its result stands. Example: hosts A and
                                ' B, where A answers 0 and B answers 1, are alive after the first
                                ' round.
                                Dim IPs() As String = MyConnection.PingHosts.Split(CChar(","))
                                Dim test1 As Integer = 0
                                Dim _count As Integer = 2
                                Dim _gCount As Integer = 0
                                Do
                                    For Each IP2 As String In IPs
                                        IP2 = IP2.Trim
                                        If CheckIP(IP2, True, -1, -1, False, -1, False) = Bad_Data_Color Then
                                            WriteToLog("Invalid IP for checking the interface alive: " & IP2)
                                            Continue For
                                        End If
                                        Dim CurrentSendParams = New List(Of String)
                                        CurrentSendParams.Add("/ping")
                                        CurrentSendParams.Add("=address=" & IP2)
                                        ' The source is the interface address without its prefix
                                        ' length. The interval is MaxPing in seconds to one
                                        ' decimal, with '.' as separator. Example: MaxPing 1250
                                        ' gives 1.25, which rounds away from zero to interval=1.3.
                                        If _interface.Address.Length > 6 Then CurrentSendParams.Add("=src-address=" & _interface.Address.Split(CChar("/"))(0))
                                        CurrentSendParams.Add("=size=" & MyConnection.PingPacketSize)
                                        CurrentSendParams.Add("=interval=" & Math.Round(MyConnection.MaxPing / 1000, 1, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
                                        CurrentSendParams.Add("=interface=" & _interface.InterfaceName)
                                        If Not IsNothing(MyTik.Ver) Then
                                            ' Before Ver_INT 700, a routing-table named after the
                                            ' interface is added. From 700 on, it is left out.
                                            If MyTik.Ver.Ver_INT < 700 Then
                                                CurrentSendParams.Add("=routing-table=" & "MikroBILL_LanBallance_MARK_" & _interface.InterfaceName)
                                            End If
                                        End If
                                        CurrentSendParams.Add("=count=" & _count)
                                        MyTik.Send3(CurrentSendParams)
                                        Dim _ping3 As List(Of String) = MyTik.ReadToEnd()


                                        ' A lost main connection ends the whole check. Interfaces
                                        ' not yet reached keep their pre-set tmAlive, and none is
                                        ' passed on.
                                        If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Return
                                        For Each line As String In _ping3
                                            ' A trap reply marks this interface alive. Exit Try
                                            ' leaves its per-interface block, and the loop moves
                                            ' on to the next interface.
                                            If _ping3(0).StartsWith("!trap") Then
                                                WriteToLog("Error at check lan: " & _ping3(0) & NewLineConst & MyJoin(CurrentSendParams.ToArray, "="))
                                                _interface.tmAlive = True
                                                Exit Try
                                            End If
                                            Dim MTR33 As MTRI = MTstackF.FindParams(line, Nothing)
                                            ' Numeric received counts from every reply line are
                                            ' summed into test1.
                                            If IsNumeric(MTR33.received) Then test1 += MTR33.received
                                        Next
                                        If test1 > 0 Then
                                            Exit For
                                        End If
                                    Next
                                    If Not MyTik.Connected Then
                                        WriteToLog(MyTik.ConnectID & " Err connection when ping test")
                                        _interface.tmAlive = True
                                        Exit Try
                                    End If
                                    If Not test1 = 0 Then Exit Do


                                    'With new master connection it's breaked
                                    If _gCount <> 0 Then Exit Do
                                    _gCount += 1
                                    _count = 4
                                Loop
                                _interface.tmAlive = test1 > 0

                            Else
                                _interface.tmAlive = True

                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any error also counts the interface as alive, so it stays in the balancing
                    ' list.
                    ErrorToLog(ex, , True)
                    MyConnection.InterfaceBallance(ifI).tmAlive = True
                End Try

            Next
            Dim NeedToDown As Boolean = True
            For _i As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                Try

                    Dim _interface As InterfaceBallanceInfo = MyConnection.InterfaceBallance(_i)
                    If _interface.IsWAN Then
                        If _interface.IsVisible Then
                            If MyConnection.CheckAliveOnBallance Then
                                If _interface.tmAlive Then NeedToDown = False : Exit For
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try
            Next

            ' Each visible WAN interface is passed on. There, users are moved back and tmAlive is
            ' copied to Alive.
            For _i As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                Try

                    Dim _interface As InterfaceBallanceInfo = MyConnection.InterfaceBallance(_i)
                    If _interface.IsWAN Then
                        If _interface.IsVisible Then
                            If MyConnection.CheckAliveOnBallance Then
                                If NeedToDown Then
                                    ReturnUsersToInterface(MyConnection, _interface)
                                Else
                                    ReturnUsersToInterface(MyConnection, _interface)
                                End If
                            Else
                                ReturnUsersToInterface(MyConnection, _interface)
                            End If

                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                End Try

            Next
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' On a dead-to-alive change (Alive False, tmAlive True), each connected user linked here whose
    ''' saved previous interface is this one gets it back, and the saved entry is cleared. Alive
    ''' then takes tmAlive in every case, and CheckLanBalance builds its live list from Alive.
    ''' </summary>
    Public Sub ReturnUsersToInterface(MyConnection As Settings.Connection, CurInterface As InterfaceBallanceInfo)
        Try
            If Not CurInterface.Alive = CurInterface.tmAlive And CurInterface.tmAlive Then
                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                    Dim usr As User = UsersArray(I)
                    If usr.Billing.Connected Then
                        If usr.Billing.LinkedToTik3(MyConnection) Then
                            If usr.Billing.GetPrevLanFromBallance(MyConnection.GUID) = CurInterface.InterfaceName Then
                                usr.Billing.AddLanFromBallance(MyConnection.GUID, CurInterface.InterfaceName)
                                usr.Billing.AddPrevLanFromBallance(MyConnection.GUID, "")
                            End If

                        End If
                    End If
                Next
            End If
            CurInterface.Alive = CurInterface.tmAlive
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
