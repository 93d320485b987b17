' Runs one polling cycle for a router. Go checks the link, drains the queued command stack, reads
' active state, balances users across WAN interfaces and matches DHCP leases and ARP entries to
' users' IP/MAC records, then triggers a state sync. The read steps run only after the first sync
' has finished and while no sync is running. SyncStates is called at the end unless a step cut the
' cycle short through ThrowThisLoop. Shared state lives on Parent (ActionStack, DelayedActions,
' MT_Sync, NeedToSync) and on the Connection settings object. Router queries are written while
' holding Parent.MTik.NetworkLock, and their replies are read with ReadToEnd after the lock is
' released.
Imports System.Net.Security
Imports EldaTor
Imports Renci.SshNet.Security

Namespace ZentaLia
Partial Class MT_Controller
    ''' <summary>
    ''' Returns Parent.MTik.LogedIn as it stands after the cycle, whatever path was taken.
    ''' Exceptions inside are logged and do not change the result.
    ''' </summary>
    Protected Friend Function Go() As Boolean
        Try
            If MyParams.Initialized Then
                Dim Connection As Settings.Connection = Parent.MyConnection
                ' When the parent has no bound connection, one is looked up by the API client's
                ' ParentGUID and stored in the backing field _MyConnection. If nothing matches,
                ' the cycle ends after a debug log line.
                If IsNothing(Connection) Then
                    Parent._MyConnection = FindIndexCore.FindTikIndexFromGUID2(Parent.MTik.ParentGUID)
                    If IsNothing(Parent._MyConnection) Then
                        WriteToLog("[Dbg] Null object " & Parent.MTik.ParentGUID & "!")
                        Exit Try
                    End If
                    Connection = Parent._MyConnection
                End If
                ' A disabled connection skips the whole cycle, including CheckMTState.
                If Connection.Enabled = False Then Exit Try

                ' CheckMTState returns the login state and starts a reconnect when logged out.
                ' When it returns False, the Else branch still calls ProcessStack, whose duplicate
                ' removal runs, but its command loop stops at the first item because LogedIn is
                ' False.
                Dim mt_cs As Boolean = CheckMTState(Connection)
                If mt_cs Then
                    ' Initialization is checked again after CheckMTState. If it has turned False
                    ' meanwhile, the cycle stops before any state is touched.
                    If MyParams.Initialized = False Then Exit Try
                    ' Cleared at the start of each logged-in cycle. Go checks it after
                    ' ProcessStack, ReadActive and CheckLanBalance, and a True value leaves the
                    ' cycle before SyncStates.
                    ThrowThisLoop = False
                    ' NO_SYNC forces the first-sync gate open, so reads start without waiting for
                    ' MT_Sync.
                    If NO_SYNC Then Connection.FirstSyncStatesEnded = True
                    ' Until the first full state sync has ended, no reading happens. The Else
                    ' branch requests a sync instead.
                    If Connection.FirstSyncStatesEnded Then
                        ' Reads are also skipped while MT_Sync runs. SyncStates clears SyncStarted
                        ' after MT_Sync.Go returns.
                        If Parent.MT_Sync.SyncStarted = False Then
                            ' ConnectionStartRead is reset to Date.MaxValue below only when a read
                            ' actually ran. If the cycle exits early or no read runs, it keeps
                            ' this start time.
                            Connection.ConnectionStartRead = Now
                            If Not NO_PROCESS_STACK Then ProcessStack(Connection)
                            If ThrowThisLoop Then Exit Try
                            Dim CurTime As Date = Now
                            Dim AtLeastOneRead As Boolean = False
                            If Not NO_READ_ACTIVE Then
                                ' Active state, LAN balance and DHCP leases are read only when all
                                ' three delayed-action queues are empty. Otherwise AtLeastOneRead
                                ' stays False and no timing sample is recorded.
                                If Parent.DelayedActions.Count = 0 And Parent.DelayedActions2.Count = 0 And Parent.DelayedActions3.Count = 0 Then
                                    AtLeastOneRead = True
                                    ReadActive(Connection, Parent)
                                    If ThrowThisLoop Then Exit Try
                                    If Not NO_CHECK_LAN_BALANCE Then CheckLanBalance(Connection)
                                    If ThrowThisLoop Then Exit Try
                                    If Not NO_READ_DHCP_LEASE Then ReadFromDHCPLease(Connection)
                                End If
                            End If
                            Try
                                ' LastTs is the time in seconds spent on the read steps.
                                ' CycleIntervals keeps at most 10 samples, so when an 11th is
                                ' added, the oldest at index 0 is removed.
                                Dim LastTs As Single = (Now - CurTime).TotalSeconds
                                If AtLeastOneRead Then
                                    Connection.CycleIntervals.Add(LastTs)
                                    If Connection.CycleIntervals.Count > 10 Then Connection.CycleIntervals.RemoveAt(0)
                                    Connection.ConnectionStartRead = Date.MaxValue
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        Else
                        End If
                    Else
                        ' NeedToSync makes the SyncStates call below start a sync at once.
                        ' LastDiagnoseDate is moved to now only while it is under 5 minutes old.
                        ' Example: at 3 minutes old it is refreshed; at 6 minutes it is left alone
                        ' and stays old from then on.
                        Parent.NeedToSync = True
                        If (Now - Parent.DelayedActionsObj.LastDiagnoseDate).TotalMinutes < 5 Then Parent.DelayedActionsObj.LastDiagnoseDate = Now
                    End If
                    SyncStates()
                Else

                    If MyParams.Initialized Then
                        If Not NO_PROCESS_STACK Then ProcessStack(Connection, True)
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Parent.MTik.LogedIn
    End Function

    ''' <summary>
    ''' Starts an MT_Sync run when NeedToSync is set or when more than FullReReadTime minutes have
    ''' passed since the last full sync. It then runs MT_Sync.Go, resets the run flags and calls
    ''' UpdTarifsInDB2 and UpdGroupsInDB2.
    ''' </summary>
    Protected Friend Sub SyncStates()
        Try
            If Parent.NeedToSync Then
            Else
                ' A LastSyncStatesTime in the future is clamped to now. Otherwise the elapsed time
                ' stays negative and no timed sync starts until that future moment.
                If (LastSyncStatesTime - Now).TotalSeconds > 0 Then LastSyncStatesTime = Now
                ' FullReReadTime is in minutes, and a floor of 5 is written back to the settings.
                ' Example: a value of 2 becomes 5, so a timed sync needs more than 300 seconds
                ' since LastSyncStatesTime.
                If MyParams.FullReReadTime < 5 Then MyParams.FullReReadTime = 5
                If (Now - LastSyncStatesTime).TotalSeconds > MyParams.FullReReadTime * 60 Then

                Else
                    Exit Try
                End If
            End If

            Parent.NeedToSync = False
            ' NeedToSync is already cleared here. A request made while a sync is running is
            ' therefore dropped, not deferred.
            If Parent.MT_Sync.SyncStarted Then Exit Try
            LastSyncStarted = Now
            WaitSyncQueueStartAt = Date.MinValue
            Parent.MT_Sync.SyncStarted = True
            ' A pending quick-sync request is handed to MT_Sync and consumed. A quick sync updates
            ' only LastSyncStatesTimeQuick, so the timed full sync stays due on schedule.
            Parent.MT_Sync.Quick = Parent.QuickSync
            Parent.QuickSync = False
            Parent.NeedToSync = False
            If Parent.MT_Sync.Quick Then
                LastSyncStatesTimeQuick = Now
            Else
                LastSyncStatesTime = Now
                LastSyncStatesTimeQuick = Now
            End If
            Parent.MT_Sync.StartedAt = Now
            Parent.MT_Sync.Back_MT_Controller = Me
            ' SyncStarted and LastSyncStarted are reset only after MT_Sync.Go returns. An
            ' exception skips those lines and goes to the Catch.
            Parent.MT_Sync.Go()
            Parent.MT_Sync.SyncStarted = False ' Else -> процесс уже запушен Им
            LastSyncStarted = Date.MaxValue
            ' A positive HandOnState sets LastSyncStatesTime to MinValue. The next SyncStates call
            ' then finds the period elapsed and starts a full sync again.
            If Parent.MT_Sync.HandOnState > 0 Then LastSyncStatesTime = Date.MinValue
            UpdTarifsInDB2()
            UpdGroupsInDB2()


        Catch ex As Exception
            ' LastSyncStarted goes back to MaxValue, the same idle value set after a completed
            ' run.
            LastSyncStarted = Date.MaxValue
            ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' At most once every 60 minutes, removes IP or MAC records that two users linked to this
    ''' router share. Every ordered pair of such users is compared, and the second user's matching
    ''' record is disposed and removed. Example: if UsersArray holds A at 0 and B at 1 with the same
    ''' IP, the list is built in reverse (B, A) and scanned from its end. A is the source first, so
    ''' B loses the record, and the user with the lower UsersArray index keeps the address.
    ''' </summary>
    Friend Sub CheckIPCorrect(MyConnection As Settings.Connection)
        Try

            ' A PrevCheckLeases in the future is reset to MinValue, so the check runs now instead
            ' of waiting for that time.
            If (PrevCheckLeases - Now).TotalSeconds > 0 Then PrevCheckLeases = Date.MinValue
            ' PrevCheckLeases starts 5 minutes in the past, so the first check comes about 55
            ' minutes after the controller is built.
            If (Now - PrevCheckLeases).TotalMinutes >= 60 Then
                PrevCheckLeases = Now

                Dim LinkedUsersList As New List(Of User)

                ' Only users linked to this router that have at least one non-empty IP or MAC take
                ' part. Exit For adds each such user once.
                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray(I)
                    If Usr.Billing.LinkedToTik3(MyConnection) = False Then Continue For
                    For I2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                        Dim IPMAC As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(I2)
                        If IPMAC.IP.Length > 0 Or IPMAC.MAC.Length > 0 Then LinkedUsersList.Add(Usr) : Exit For
                    Next
                Next
                ' Backward index loops keep RemoveAt on the inner lists from skipping elements.
                For I As Integer = LinkedUsersList.Count - 1 To 0 Step -1
                    Dim SourceUsr As User = LinkedUsersList(I)
                    For I2 As Integer = LinkedUsersList.Count - 1 To 0 Step -1
                        Dim DestUsr As User = LinkedUsersList(I2)
                        If I = I2 Then Continue For
                        For I3 As Integer = SourceUsr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim IPMAC1 As Settings.IP_MAC_Info = SourceUsr.Autorize.IP_MAC(I3)

                            For I4 As Integer = DestUsr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim IPMAC2 As Settings.IP_MAC_Info = DestUsr.Autorize.IP_MAC(I4)
                                ' An IP match needs both IP strings to be non-empty. With a
                                ' non-zero IP_INT, the destination record is removed at once. With
                                ' IP_INT 0, it is removed only if the IP strings are also equal.
                                If IPMAC1.IP_INT = IPMAC2.IP_INT Then
                                    If IPMAC2.IP.Length > 0 And IPMAC1.IP.Length > 0 Then
                                        If (IPMAC1.IP_INT <> 0) Then
                                            IPMAC2.Dispose(0, False, False, True)
                                            DestUsr.Autorize.IP_MAC.RemoveAt(I4)
                                            ' A user whose last record was removed gets an empty
                                            ' IP_MAC_Info. Users keep at least one record, which
                                            ' the IP_MAC(0) accesses in this class rely on.
                                            If DestUsr.Autorize.IP_MAC.Count = 0 Then
                                                DestUsr.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, DestUsr))
                                            End If
                                            ' Continue For moves on to the next lower I4. After
                                            ' RemoveAt, that index is still valid in the backward
                                            ' loop.
                                            Continue For
                                        Else
                                            If IPMAC1.IP = DestUsr.Autorize.IP_MAC(I4).IP Then
                                                If FULL_LOG Then FullLog("[Dbg] Remove IP from:" & GetStackTrace())
                                                IPMAC2.Dispose(0, False, False, True)
                                                DestUsr.Autorize.IP_MAC.RemoveAt(I4)
                                                If DestUsr.Autorize.IP_MAC.Count = 0 Then
                                                    DestUsr.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, DestUsr))
                                                End If
                                                Continue For
                                            End If
                                        End If
                                    End If
                                End If
                                ' A MAC match removes the destination record the same way when
                                ' both MAC strings are non-empty.
                                If IPMAC1.MAC_INT = IPMAC2.MAC_INT Then
                                    If IPMAC1.MAC.Length > 0 And IPMAC2.MAC.Length > 0 Then
                                        IPMAC2.Dispose(0, False, False, True)
                                        DestUsr.Autorize.IP_MAC.RemoveAt(I4)
                                        If DestUsr.Autorize.IP_MAC.Count = 0 Then
                                            DestUsr.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, DestUsr))
                                        End If
                                    End If
                                End If
                            Next
                        Next

                    Next
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Matches router DHCP leases and ARP entries with users in two parts. First, users flagged
    ''' SyncMacAndIP get the MAC of any lease or ARP entry whose IP equals one of their records.
    ''' Then, if ReadIPFromDHCP is on, leases are tied to users found by MAC: the lease ID is
    ''' stored, the lease is made static once, and a comment is queued. Leases inside a linked
    ''' tariff's auto-add range with no owner can create new users.
    ''' </summary>
    Friend Sub ReadFromDHCPLease(MyConnection As Settings.Connection)
        Try
            ' The hourly duplicate cleanup runs before any lease is matched by IP.
            CheckIPCorrect(MyConnection)
            Dim SyncLanAdded As Boolean = False
            Dim WriteLog As Boolean = False
            Dim CurTikGUID As Long = MyConnection.GUID
            Dim LinkedToTik3Usrs As New List(Of User)
            ' Candidates are users flagged SyncMacAndIP that are linked to this router.
            For I3 As Integer = UsersArray.Count - 1 To 0 Step -1
                Dim Usr As User = UsersArray(I3)
                If Usr.Billing.SyncMacAndIP = False Then Continue For
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Continue For
                LinkedToTik3Usrs.Add(Usr)
            Next
            Dim Leases2 As New List(Of String)
            Dim Leases3 As New List(Of MTRI)
            Dim Leases4 As New List(Of MTRI)
            ' Leases and ARP are fetched only when some user needs MAC sync. Otherwise Leases3
            ' stays empty, and the ReadIPFromDHCP part fetches dynamic leases itself.
            If LinkedToTik3Usrs.Count > 0 Then
                ''Read leases
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                ' The command and its proplist are written under NetworkLock, with True passed on
                ' the final word. The reply is read after the lock is released.
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/dhcp-server/lease/print", False)
                    Parent.MTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment", True)
                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                ' Leases2 keeps the raw reply lines and Leases3 the parsed records, index for
                ' index.
                For Each Line In Parent.MTik.ReadToEnd
                    Leases2.Add(Line)
                    Leases3.Add(MTstackF.FindParams_DHCP(Line))
                Next
                ' A lost connection ends the method after a log line, so nothing read so far is
                ' applied.
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                ''Read arplist
                Parent.MTik.TemporaryNoWriteAPIlogs = True
                SyncLock Parent.MTik.NetworkLock
                    Parent.MTik.Send("/ip/arp/print", False)
                    Parent.MTik.Send("=.proplist=.id,address,mac-address", True)
                End SyncLock
                Parent.MTik.TemporaryNoWriteAPIlogs = False
                For Each Line In Parent.MTik.ReadToEnd
                    Leases4.Add(MTstackF.FindParams_ARP_Compact(Line, Parent))
                Next
                If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try

                For I As Integer = Leases3.Count - 1 To 0 Step -1
                    If ExitInitialized Then Return
                    Dim Lease1 As MTRI = Leases3(I)
                    Dim LeaseMAC As String = Lease1.MAC_address
                    If Lease1.MAC.Length > 5 And LeaseMAC.Length < 6 Then LeaseMAC = Lease1.MAC
                    If LeaseMAC.Length < 10 Then Continue For
                    Dim LeaseIP As String = Lease1.address
                    If LeaseIP.Length < 7 Then Continue For
                    Dim LeaseIPlong As Integer = ConvertIPtoINT(LeaseIP)
                    ' Every non-hotspot candidate with a record at this IP gets the MAC and has
                    ' SyncMacAndIP cleared. Several users sharing the IP all receive it.
                    For Each Usr As User In LinkedToTik3Usrs
                        If Usr.User_Hotspot Then Continue For
                        For I2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            If Usr.Autorize.IP_MAC(I2).IP_INT = LeaseIPlong Then
                                Usr.Autorize.IP_MAC(I2).MAC = LeaseMAC
                                Usr.Billing.SyncMacAndIP = False
                            End If
                        Next
                    Next
                Next
                ' ARP entries are applied after leases with the same rules. Where both exist for
                ' an IP, the ARP MAC is the one that remains.
                For I As Integer = Leases4.Count - 1 To 0 Step -1
                    If ExitInitialized Then Return
                    Dim Lease1 As MTRI = Leases4(I)
                    Dim LeaseMAC As String = Lease1.MAC_address
                    If Lease1.MAC.Length > 5 And LeaseMAC.Length < 6 Then LeaseMAC = Lease1.MAC
                    If LeaseMAC.Length < 10 Then Continue For
                    Dim LeaseIP As String = Lease1.address
                    If LeaseIP.Length < 7 Then Continue For
                    Dim LeaseIPlong As Integer = ConvertIPtoINT(LeaseIP)
                    For Each Usr As User In LinkedToTik3Usrs
                        If Usr.User_Hotspot Then Continue For
                        For I2 As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            If Usr.Autorize.IP_MAC(I2).IP_INT = LeaseIPlong Then
                                Usr.Autorize.IP_MAC(I2).MAC = LeaseMAC
                                Usr.Billing.SyncMacAndIP = False
                            End If
                        Next
                    Next
                Next
                ' Every candidate has SyncMacAndIP and SyncMacAndIP_Adr reset whether or not a
                ' match was found, so each flagged user is tried once per request.
                For Each Usr As User In LinkedToTik3Usrs
                    Usr.Billing.SyncMacAndIP_Adr = 0
                    Usr.Billing.SyncMacAndIP = False
                Next
            End If

            ' Runs when ReadIPFromDHCP is set, whether or not any user needed MAC sync above.
            If MyConnection.ReadIPFromDHCP Then
                Dim DoneAdd As Boolean = True
                If DoneAdd Then
                    ' When the MAC-sync part did not fetch the full lease table, only dynamic
                    ' leases are fetched here, and each is marked Dynamic.
                    If Leases3.Count = 0 Then
                        '_+ _+ _+ Читаем dhcp-server/lease только динамические записи
                        Parent.MTik.TemporaryNoWriteAPIlogs = True
                        SyncLock Parent.MTik.NetworkLock
                            Parent.MTik.Send("/ip/dhcp-server/lease/print", False)
                            Parent.MTik.Send("=.proplist=.id,address,mac-address,active-address,client-id,server,host-name,comment", False)
                            Parent.MTik.Send("?=dynamic=true", True)
                        End SyncLock
                        Parent.MTik.TemporaryNoWriteAPIlogs = False
                        For Each Line In Parent.MTik.ReadToEnd
                            Dim MTR As MTRI = MTstackF.FindParams_DHCP(Line)
                            MTR.Dynamic = True
                            Leases3.Add(MTR)
                        Next
                        If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                    End If

                    For I As Integer = Leases3.Count - 1 To 0 Step -1
                        If ExitInitialized Then Return
                        Dim Lease1 As MTRI = Leases3(I)
                        Dim LeaseMAC As String = Lease1.MAC_address
                        Dim LeaseMACLong As Long = MACtoLong(Leases3(I).MAC_address)
                        If Lease1.MAC.Length > 5 And LeaseMAC.Length < 6 Then LeaseMAC = Lease1.MAC : LeaseMACLong = MACtoLong(Lease1.MAC)

                        Dim UserIndex As Integer = -1

                        ' ClintCode is the first value from GetStartIndex on the lease comment,
                        ' converted with CInt. Both user lookups below take it.
                        Dim ClintCode As Integer = CInt(GetStartIndex(Lease1.Comment)(0))
                        ' The MAC lookup runs only when the MAC converts to a non-zero value.
                        ' UserIndex is filled by the call and stays -1 if no lookup runs.
                        If LeaseMACLong <> 0 Then FindUSRindexFromLeaseMAC2(LeaseMACLong, MyConnection, True, -1, ClintCode, Lease1.Server, UserIndex)

                        ' For a user found by MAC, each record with the lease MAC gets this lease
                        ' ID for the router. A record without an IP takes the lease address and
                        ' jumps to NextChecks, which skips auto-add. For a dial-in user whose
                        ' group has NoDHCPandARPForPPP, a DHCPrecordID change is queued first.
                        If UserIndex > -1 Then
                            For I2 As Integer = UsersArray(UserIndex).Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim ip_mac As Settings.IP_MAC_Info = UsersArray(UserIndex).Autorize.IP_MAC(I2)
                                If ip_mac.MAC_INT = LeaseMACLong Then
                                    ip_mac.SetDHCPrecordID(Lease1.ID, CurTikGUID)
                                    If String.IsNullOrEmpty(ip_mac.IP) Then
                                        ip_mac.IP = Lease1.address
                                        If UsersArray(UserIndex).Autorize.DialIn And UsersArray(UserIndex).Billing.Group.NoDHCPandARPForPPP Then

                                            Dim NewAct As New DelayedAction2(Nothing, ip_mac, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                            AddToActionStack(NewAct, Parent)
                                        End If
                                        GoTo NextChecks
                                    End If

                                End If
                            Next
                        End If
                        ' UserAtIP is an existing user on this router that holds the lease
                        ' address. If one is found, no new user is created.
                        Dim TikConnections As New List(Of Settings.Connection) : TikConnections.Add(MyConnection)
                        Dim UserAtIP As User = FindUserFromIP2(Lease1.address2, ClintCode, TikConnections, True)
                        ' The address prefers address and falls back to active_address when
                        ' address is under 6 chars. Its integer form is compared with the range
                        ' ends IP1 and IP2.
                        Dim ActiveIPstr As String = Lease1.address
                        If ActiveIPstr.Length < 6 Then ActiveIPstr = Lease1.active_address
                        Dim ActiveIP As Long = ConvertIPtoINT2(ActiveIPstr)
                        ' A new user needs all of these: a tariff with AutoAddClients that is
                        ' linked to this connection, a range with both ends set, no user matched
                        ' by MAC, no user at the IP, the IP inside the range, and the cooldown
                        ' below expired.
                        For Each t As Settings.TarifInfo In MyParams.Tarifs
                            If t.AutoAddClients Then
                                If MyConnection.LinkedTarifs.IndexOf(t.GUID) > -1 Then
                                    For Each IPRange In t.AutoAddRanges
                                        If IPRange.StartIP.Length > 6 And IPRange.StopIP.Length > 6 Then
                                            If UserIndex < 0 Then
                                                If IsNothing(UserAtIP) Then
                                                    ' The range ends IP1 and IP2 are part of the range.
                                                    If ActiveIP >= IPRange.IP1 And ActiveIP <= IPRange.IP2 Then
                                                        ' _30secL is the cooldown in seconds after
                                                        ' NoProcessDHCPLease30seconds: 90 by default, or
                                                        ' RefreshTime/350 when RefreshTime/750 exceeds 75.
                                                        ' Example: RefreshTime 70000 gives 93.3, which is
                                                        ' over 75, so the cooldown is CInt(200) = 200 s.
                                                        ' Math.Abs makes a timestamp in the future block
                                                        ' creation as well.
                                                        Dim _30secL As Integer = 90
                                                        If MyParams.RefreshTime / 750 > 75 Then _30secL = CInt(MyParams.RefreshTime / 350)
                                                        If Math.Abs((Now - NoProcessDHCPLease30seconds).TotalSeconds) < _30secL Then
                                                        Else
                                                            'Создаём новую запись

                                                            Dim u As New User(False)
                                                            ' GenNewCrendals2 returns the login, which is used
                                                            ' as both Client and Login, and the password.
                                                            Dim rc() As String = GenNewCrendals2()
                                                            u.Autorize.Client = rc(0)
                                                            u.Autorize.Login = rc(0)
                                                            u.Autorize.Pass = rc(1)
                                                            If IsNothing(ActiveIPstr) Then ActiveIPstr = ""
                                                            Try
                                                                Dim comSend As Boolean = False
                                                                ' The lease is made static at most once per lease ID
                                                                ' per connection, because MakedDHCPstatic remembers
                                                                ' IDs already sent. comSend records whether this
                                                                ' pass sent it, and only then is the comment queued
                                                                ' below.
                                                                If Lease1.ID.Length > 0 Then
                                                                    If MyConnection.MakedDHCPstatic.IndexOf(Lease1.ID) < 0 Then
                                                                        MyConnection.MakedDHCPstatic.Add(Lease1.ID)
                                                                        Dim sb As New Text.StringBuilder
                                                                        ' The words are length-encoded with ReturnWithLen
                                                                        ' and written raw with Send2. The vbNullChar after
                                                                        ' the last word ends the API sentence as a
                                                                        ' zero-length word. A reply starting with !trap= is
                                                                        ' logged with the command.
                                                                        sb.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                                                        sb.Append(ReturnWithLen("=numbers=" & Lease1.ID) & vbNullChar)
                                                                        Parent.MTik.Send2(sb.ToString)
                                                                        Dim line As List(Of String) = Parent.MTik.ReadToEnd
                                                                        If line.Count > 0 Then
                                                                            If line(0).StartsWith("!trap=") Then WriteToLog(Parent.MTik.ConnectID & "   " & line(0) & "  (" & sb.ToString & ") ")
                                                                        End If
                                                                        comSend = True
                                                                    End If
                                                                End If
                                                                u.Autorize.Enabled = True

                                                                u.Autorize.DialIn = False
                                                                ' Contract, opening balance, tariff (change
                                                                ' initiator 2) and initial services are set before
                                                                ' any group is applied.
                                                                u.PersonalInfo.Contract = GetFirstFreeContract(True)
                                                                ProcessInitialBallance(u, t)
                                                                u.Billing.ChangeTariffInitiator = 2
                                                                u.Billing.SetTarif(t.Name)
                                                                AddInitServicesForClient(u)
                                                                ' Groups with AutoAdd and AddOnlyOnCreate apply when
                                                                ' the IP lies inside one of their ranges, ends included,
                                                                ' and the group is linked to this router or to none.
                                                                ' Each match calls SetGroup, so the last matching
                                                                ' group is the one set.
                                                                For Each g As Settings.GroupInfo In MyParams.Groups
                                                                    If g.AutoAdd Then
                                                                        If g.Name.Length > 0 Then
                                                                            For Each IPRange2 In g.AutoAddRanges
                                                                                If g.AddOnlyOnCreate Then
                                                                                    If IPRange2.StartIP.Length > 6 And IPRange2.StopIP.Length > 6 Then
                                                                                        If ActiveIP >= IPRange2.IP1 And ActiveIP <= IPRange2.IP2 Then
                                                                                            If g.LinkedTiks.IndexOf(CurTikGUID) > -1 Or g.LinkedTiks.Count = 0 Then
                                                                                                u.Billing.SetGroup(g.Name)
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                End If

                                                                            Next
                                                                        End If
                                                                    End If
                                                                Next
                                                                u.Billing.LastActiveTime2 = Now

                                                                u.Billing.CreationDate = Now

                                                                u.Autorize.IP_MAC(0).IP = ActiveIPstr
                                                                u.Autorize.InterfaseName = t.DefInterface

                                                                u.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                                                                u.Billing.LastActiveTime2 = Now
                                                                u.Autorize.SetMac(LeaseMAC, 0)
                                                                u.Autorize.IP_MAC(0).SetDHCPrecordID(Lease1.ID, CurTikGUID)
                                                                ' The ShortGUID is regenerated as 15 random digits
                                                                ' until no existing user has it. Each collision is
                                                                ' logged.
                                                                Do While Not IsNothing(FindIndexCore.FindUSRindexFromShortGUID(u.Autorize.ShortGUID, 0))
                                                                    WriteToLog("Null GUID: " & GetStackTrace)
                                                                    u.Autorize.ShortGUID = GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))
                                                                Loop

                                                                u.Billing.LastProcessSubscriptionFee = Now

                                                                u.Billing.RemovedDate = Date.MaxValue
                                                                WriteActionLog(InitiatorAction.ClientAdded, InitiatorType.Auto, 2, u.Autorize.ShortGUID, 0, u.Autorize.Client)
                                                                CheckLoginPrefix(u)
                                                                ' The lease comment is queued on comSend alone,
                                                                ' before Res2 is checked. Logging, InitUser and
                                                                ' RefreshWorkparams run only when CleanUserAndAdd
                                                                ' returns True.
                                                                Dim Res2 As Boolean = CleanUserAndAdd(u)
                                                                If comSend Then
                                                                    comSend = False
                                                                    Dim sb As New Text.StringBuilder
                                                                    sb.Append(ReturnWithLen("/ip/dhcp-server/lease/set"))
                                                                    sb.Append(ReturnWithLen("=numbers=" & Lease1.ID))
                                                                    sb.Append(ReturnWithLen("=comment=" & GetComment(u) & " (EldaTor)"))
                                                                    ' The comment sentence is queued on DelayedActions
                                                                    ' for a later write, not sent now.
                                                                    Parent.DelayedActions.Add(sb)
                                                                End If

                                                                If Res2 Then
                                                                    WriteToLog(String.Format("User '{0}' added from DHCP Lease with IP: '{1}' and MAC: '{2}'", u.Autorize.Client, u.Autorize.IP_MAC(0).IP, u.Autorize.IP_MAC(0).MAC))
                                                                    InitUser(u)
                                                                    RefreshWorkparams(u.Billing.Tarif, u.Billing.Group)
                                                                End If

                                                            Catch ex As Exception
                                                                ErrorToLog(ex)
                                                            End Try
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
NextChecks:
                        ' For a lease tied to a user by MAC, the lease is made static once per ID.
                        ' The reply is read, and then a set-comment sentence built from that user
                        ' is queued. The same StringBuilder is cleared and reused, so a logged
                        ' trap line shows the set command.
                        If UserIndex > -1 Then
                            If Lease1.ID.Length > 0 Then
                                If MyConnection.MakedDHCPstatic.IndexOf(Lease1.ID) < 0 Then
                                    MyConnection.MakedDHCPstatic.Add(Lease1.ID)
                                    Dim sb As New Text.StringBuilder
                                    sb.Append(ReturnWithLen("/ip/dhcp-server/lease/make-static"))
                                    sb.Append(ReturnWithLen("=numbers=" & Lease1.ID) & vbNullChar)
                                    Parent.MTik.Send2(sb.ToString)
                                    Dim line As List(Of String) = Parent.MTik.ReadToEnd
                                    sb.Clear()
                                    sb.Append(ReturnWithLen("/ip/dhcp-server/lease/set"))
                                    sb.Append(ReturnWithLen("=numbers=" & Lease1.ID))
                                    sb.Append(ReturnWithLen("=comment=" & GetComment(UsersArray(UserIndex)) & " (EldaTor)"))
                                    Parent.DelayedActions.Add(sb)
                                    If line.Count > 0 Then
                                        If line(0).StartsWith("!trap=") Then WriteToLog(Parent.MTik.ConnectID & "   " & line(0) & "  (" & sb.ToString & ") ")
                                    End If
                                End If
                            End If

                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    ''' <summary>
    ''' Spreads balanced users on this router across live WAN interfaces. It refreshes liveness with
    ''' CheckPing, clears assignments that point to dead or hidden interfaces and applies
    ''' recommended WANs. Connected users without an interface get the least-loaded one. An
    ''' interface's load is the sum of its connected users' SetRx divided by its MaxLoad.
    ''' </summary>
    Protected Friend Sub CheckLanBalance(MyConnection As Settings.Connection)
        Try
            ' Nothing runs during the first minute after BILLstartTime.
            If (Now - BILLstartTime).TotalMinutes < 1 Then Exit Try
            Dim CurTikGUID As Long = MyConnection.GUID
            ' With UseOutBalance off, every user's interface for this router is set to empty, and
            ' no ping check runs.
            If MyConnection.UseOutBalance = False Then
                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                    Dim usr As User = UsersArray(i)
                    usr.Billing.AddLanFromBallance(MyConnection.GUID, "")
                Next
                Exit Try
            End If
            ' CheckPing updates the Alive flags, at most once per CheckInterval, before the live
            ' list is built.
            CheckPing(Parent.MTik, MyConnection)
            Dim TickIP As Integer = ConvertIPtoINT(MyParams.Server_IP)

            Dim LansList As New List(Of String)
            Dim LansListBill3s As New List(Of InterfaceBallanceInfo)
            Try
                Dim BadLansList3 As New List(Of InterfaceBallanceInfo)
                ' LansList holds the names of visible WAN interfaces that are alive (any of them
                ' when CheckAliveOnBallance is off). LansListBill3s holds the same objects in the
                ' same order, so one index serves both. Interfaces that fail the test and are not
                ' alive go to BadLansList3.
                For I As Integer = 0 To MyConnection.InterfaceBallance.Count - 1
                    Dim Lan2 As InterfaceBallanceInfo = MyConnection.InterfaceBallance(I)
                    If (Lan2.Alive Or MyConnection.CheckAliveOnBallance = False) And Lan2.IsWAN And Lan2.IsVisible Then
                        LansList.Add(Lan2.InterfaceName)
                        LansListBill3s.Add(Lan2)
                    Else
                        If Lan2.Alive = False Then BadLansList3.Add(Lan2)
                    End If
                Next
                ' A user last active on this router whose interface is no longer in LansList has
                ' it cleared. If that interface is one of the dead ones, it is saved as the
                ' previous interface, and ReturnUsersToInterface restores it when the interface
                ' comes back.
                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                    If ExitInitialized Then Return ' When initializing new....
                    Dim usr As User = UsersArray(I)
                    Dim newLan As New List(Of User.BillingInfo.LansAndTiks)
                    newLan.AddRange(usr.Billing.LanFromBallance)
                    If newLan.Count > 0 Then
                        Dim TmpGUIDSList As New List(Of Long)
                        TmpGUIDSList.AddRange(usr.ActiveState.LastActivityTiksGUID)

                        If TmpGUIDSList.IndexOf(CurTikGUID) > -1 Then
                            Dim InterfaceName As String = usr.Billing.GetLanFromBallance(CurTikGUID)
                            If LansList.IndexOf(InterfaceName) < 0 Then
                                For I2 As Integer = BadLansList3.Count - 1 To 0 Step -1
                                    Dim BadLan As InterfaceBallanceInfo = BadLansList3(I2)
                                    If BadLan.InterfaceName = InterfaceName Then
                                        usr.Billing.AddPrevLanFromBallance(MyConnection.GUID, BadLan.InterfaceName)
                                        Exit For
                                    End If
                                Next
                                usr.Billing.AddLanFromBallance(CurTikGUID, "")
                            End If
                        End If

                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Dim UsrList As New List(Of User)
            ' UsrList collects users linked here that are connected, or whose group has
            ' InfineteAdrList, and whose tariff or group GUID is in ObjectsForBallancing. Other
            ' linked users lose their interface here: disconnected ones in every case, connected
            ' ones only if last active on this router.
            For I As Integer = UsersArray.Count - 1 To 0 Step -1
                Try
                    If ExitInitialized Then Return ' When initializing new....
                    Dim usr As User = UsersArray(I)

                    If usr.Billing.LinkedToTik3(MyConnection) Then
                        If usr.Billing.Connected Or usr.Billing.Group.InfineteAdrList Then

                            Dim TmpGUIDSList As New List(Of Long)
                            TmpGUIDSList.AddRange(usr.ActiveState.LastActivityTiksGUID)
                            If MyConnection.ObjectsForBallancing.IndexOf(usr.Billing.Tarif.GUID) > -1 Or
                                MyConnection.ObjectsForBallancing.IndexOf(usr.Billing.Group.GUID) > -1 Then
                                UsrList.Add(usr)
                            Else
                                If TmpGUIDSList.IndexOf(CurTikGUID) > -1 Then usr.Billing.AddLanFromBallance(CurTikGUID, "")
                            End If

                        Else
                            usr.Billing.AddLanFromBallance(CurTikGUID, "")
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next

            For Each Usr2 As User In UsrList


                Try
                    If ExitInitialized Then Return ' When initializing new....
                    ' NoBalanceThisUser opts a user out: its interface is cleared and it is
                    ' skipped.
                    If Usr2.Billing.NoBalanceThisUser Then
                        Usr2.Billing.AddLanFromBallance(CurTikGUID, "")
                        Continue For
                    End If
                    ' Only users with a tariff, group or WAN_Interface name are handled.
                    If Usr2.Billing.Tarif.Name.Length > 0 Or Usr2.Billing.Group.Name.Length > 0 Or Usr2.Billing.WAN_Interface.Length > 0 Then
                        Dim asginedLAN As String = Usr2.Billing.GetLanFromBallance(CurTikGUID)
                        If asginedLAN.Length > 0 Then
                            Dim TmpGUIDSList As New List(Of Long)
                            TmpGUIDSList.AddRange(Usr2.ActiveState.LastActivityTiksGUID)

                            ' For users last active here that already have an interface, a dead or
                            ' hidden interface is cleared. Otherwise a live Recomended_WAN
                            ' replaces it. Unless the user was just moved to a different
                            ' recommended WAN, each IP record without a balance address-list ID
                            ' for this router gets a BalanceAdrListID change queued on this
                            ' router's stack.
                            Dim currentTik_InArray As Boolean = TmpGUIDSList.IndexOf(CurTikGUID) > -1
                            If currentTik_InArray Then
                                If LansList.IndexOf(asginedLAN) < 0 Then

                                    Usr2.Billing.AddLanFromBallance(CurTikGUID, "")
                                Else
                                    Dim RecomendedWAN As String = Usr2.Billing.Recomended_WAN
                                    Dim AvailableWAN As Boolean = False
                                    If RecomendedWAN.Length > 0 Then
                                        If LansList.IndexOf(RecomendedWAN) > -1 Then
                                            AvailableWAN = asginedLAN <> RecomendedWAN
                                            Usr2.Billing.AddLanFromBallance(CurTikGUID, RecomendedWAN)
                                        End If
                                    End If
                                    If asginedLAN.Length > 0 And AvailableWAN = False Then
                                        For I2 As Integer = Usr2.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                            Dim IPmac As Settings.IP_MAC_Info = Usr2.Autorize.IP_MAC(I2)
                                            Dim AdrListCurID As String = IPmac.GetLanBallanceID(CurTikGUID)
                                            If AdrListCurID.Length = 0 Then
                                                Dim NewAct As New DelayedAction2(Nothing, IPmac, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Change, False, "")
                                                Dim curMTObj As MikroTikObjects = FindTikIndexFromGUID3(CurTikGUID)
                                                If IsNothing(curMTObj) = False Then AddToActionStack(NewAct, curMTObj)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Continue For
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try

            Next
Start_NewCheck:
            While True
                ' One slot per LansList entry. Each connected user adds its SetRx to its
                ' interface, with 0 counted as 100000. Example: SetRx values 0 and 50000 on one
                ' interface sum to 150000, and a MaxLoad of 3 makes that 50000. An empty LansList
                ' gives a zero-length array, and nothing is assigned.
                Dim Ballance(LansList.Count - 1) As Single


                For Each usr As User In UsrList
                    Try
                        Dim asginedLAN As String = usr.Billing.GetLanFromBallance(CurTikGUID)
                        If asginedLAN.Length > 0 Then
                            Dim index As Integer = LansList.IndexOf(asginedLAN)
                            If index > -1 Then
                                Dim Speed As Integer = usr.Billing.SetRx
                                If Speed = 0 Then Speed = 100000
                                Dim BSpeed As Single = Speed
                                If usr.Billing.Connected Then Ballance(index) += BSpeed

                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                Next
                For I As Integer = 0 To Ballance.Length - 1
                    ' The divisor is the MaxLoad of the InterfaceBallance entry with the same
                    ' name. If none is found, the raw sum stays.
                    Dim currentInterfaceballanceIndex As Integer = FindBallancedInterfaceIndex(MyConnection, LansList(I))
                    If currentInterfaceballanceIndex > -1 Then
                        Ballance(I) /= MyConnection.InterfaceBallance(currentInterfaceballanceIndex).MaxLoad
                    End If
                Next


                ' The first interface with the smallest load wins, and every load is stored in
                ' LastBalancePriority. A load of 9999999 or more can never win. If every interface
                ' is that high, LeastBalanceIndex stays -1.
                Dim MinBalance As Single = 9999999.0F
                Dim LeastBalanceIndex As Integer = -1
                For I = 0 To Ballance.Length - 1
                    LansListBill3s(I).LastBalancePriority = Ballance(I)
                    If MinBalance > Ballance(I) Then MinBalance = Ballance(I) : LeastBalanceIndex = I
                Next
                ' Connected users with no interface get Recomended_WAN when it is live, and the
                ' least-loaded interface otherwise. This applies only if they were last active on
                ' this router.
                If LeastBalanceIndex > -1 Then
                    For Each usr As User In UsrList
                        Try
                            If ExitInitialized Then Return ' When initializing new....
                            If usr.Billing.NoBalanceThisUser Then
                                usr.Billing.AddLanFromBallance(CurTikGUID, "")
                                Continue For
                            End If
                            If usr.Billing.Tarif.Name.Length > 0 Or usr.Billing.Group.Name.Length > 0 Or usr.Billing.WAN_Interface.Length > 0 Then
                                Dim asginedLAN As String = usr.Billing.GetLanFromBallance(CurTikGUID)

                                If asginedLAN.Length = 0 And usr.Billing.Connected Then
                                    Dim NewLan As String = LansList(LeastBalanceIndex)
                                    Dim RecomendedWAN As String = usr.Billing.Recomended_WAN
                                    If RecomendedWAN.Length > 0 Then
                                        If LansList.IndexOf(RecomendedWAN) > -1 Then NewLan = RecomendedWAN
                                    End If
                                    Dim TmpGUIDSList As New List(Of Long)
                                    TmpGUIDSList.AddRange(usr.ActiveState.LastActivityTiksGUID)

                                    If NewLan.Length = 0 Then
                                        For I As Integer = 0 To LansList.Count - 1
                                            If LansList(I) = NewLan And TmpGUIDSList.IndexOf(CurTikGUID) > -1 Then
                                                Dim NeedToKillConnectonToThisCustomer As Boolean = asginedLAN <> usr.Billing.Group.DefInterface

                                                usr.Billing.AddLanFromBallance(CurTikGUID, usr.Billing.Group.DefInterface)
                                                If NeedToKillConnectonToThisCustomer Then
                                                    KILL_CONNECTIONS2(usr, Parent, MyConnection)
                                                    GoTo Start_NewCheck
                                                End If
                                            End If
                                            Dim NeedToKillConnectonToThisCustomer_ As Boolean = asginedLAN <> LansList(LeastBalanceIndex)
                                            usr.Billing.AddLanFromBallance(CurTikGUID, LansList(LeastBalanceIndex))
                                            If NeedToKillConnectonToThisCustomer_ Then
                                                KILL_CONNECTIONS2(usr, Parent, MyConnection)
                                                GoTo Start_NewCheck
                                            End If
                                        Next
                                    Else
                                        ' Such a user had no interface, so any new one differs
                                        ' from the old value. Each assignment therefore calls
                                        ' KILL_CONNECTIONS2 and restarts from Start_NewCheck with
                                        ' the loads recomputed.
                                        If TmpGUIDSList.IndexOf(CurTikGUID) > -1 Then
                                            Dim NeedToKillConnectonToThisCustomer As Boolean = asginedLAN <> NewLan
                                            usr.Billing.AddLanFromBallance(CurTikGUID, NewLan)
                                            If NeedToKillConnectonToThisCustomer Then
                                                KILL_CONNECTIONS2(usr, Parent, MyConnection)
                                                GoTo Start_NewCheck
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    Next
                End If
                Exit While
            End While

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs queued text commands from Parent.ActionStack in FIFO order while logged in. Each item
    ''' is NAME=params, with params split by "||". The name selects the action, and the item is
    ''' removed once handled.
    ''' </summary>
    Protected Friend Sub ProcessStack(MyConnection As Settings.Connection, Optional NoConnectionAction As Boolean = False)
        Try
            ' Drops later duplicates: an item whose first occurrence has a lower index is removed,
            ' so the earliest copy stays.
            For I As Integer = Parent.ActionStack.Count - 1 To 0 Step -1
                Dim Idx As Integer = -1
                Idx = Parent.ActionStack.IndexOf(Parent.ActionStack(I))
                If Idx < I Then Parent.ActionStack.RemoveAt(I)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Try
            Dim CurTikGUID As Long = MyConnection.GUID
            Do While Parent.ActionStack.Count > 0
                If ExitInitialized Then Return ' When initializing new....
                Dim loopStart As Date = Now
                ' A second, pairwise duplicate sweep runs only while CleanedStackSize is 0 or
                ' below. Afterwards it stores the remaining count there. If the sweep empties the
                ' stack, the loop ends.
                If CleanedStackSize <= 0 Then
                    For c = Parent.ActionStack.Count - 1 To 0 Step -1
                        For c2 = Parent.ActionStack.Count - 1 To 0 Step -1
                            If Parent.ActionStack.Count > c Then
                                If Parent.ActionStack.Count > c2 Then
                                    If Parent.ActionStack.Item(c) = Parent.ActionStack.Item(c2) And Not c = c2 Then
                                        Parent.ActionStack.RemoveAt(c2)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    CleanedStackSize = Parent.ActionStack.Count
                    If Parent.ActionStack.Count = 0 Then Continue Do

                End If

                ' TmpParams(0) is the command name, and TmpParams(1), split on "||", gives
                ' Params1. Text after a second '=' is cut off, except for CLOSE_CONNECTION, which
                ' takes everything after the name. With no '=', Params1 is {""}.
                Dim TmpParams() As String = Parent.ActionStack.Item(0).Split("="c)

                Dim Params1() As String = {""}
                If TmpParams.Length > 1 Then Params1 = Split(TmpParams(1), "||")
                ' When logged out, the loop stops and the head item stays queued for a later call.
                If Parent.MTik.LogedIn Then
                    Dim LastCheck As String = TmpParams(0)
                    Select Case LastCheck
                        ' GET_USERS imports only on the router whose GUID is in parameter 5.
                        ' ReadUsers reads parameters 1, 2, 4 and 6 to 9.
                        Case "GET_USERS"
                            If CLng(Params1(5)) = CurTikGUID Then
                                ReadUsers(Params1, MyConnection)
                            End If
                            GoTo Go_Next
                        ' A lost connection exits before RemoveAt, so this item stays at the head.
                        Case "CLOSE_CONNECTION"
                            SyncLock Parent.MTik.NetworkLock
                                Parent.MTik.Send("/ip/firewall/connection/remove", False)
                                Parent.MTik.Send("=numbers=" & Parent.ActionStack.Item(0).Substring(LastCheck.Length + 1), True)
                            End SyncLock
                            Parent.MTik.ReadToEnd()
                            If Parent.MTik.Connected = False Then WriteToLog("[dbg] Connection lost to '" & Parent.MTik.ConnectID & "'." & Environment.NewLine & GetStackTrace()) : Exit Try
                        ' EDIT_LAN_LIST parameters are only collected into LansListToEdit here.
                        Case "EDIT_LAN_LIST"
                            LansListToEdit.Add(Params1)
                            GoTo Go_Next
                        Case "REMOVE_LAN_LIST"
                            REMOVE_LAN_LIST(Params1, Parent.MTik)
                            GoTo Go_Next
                        Case "REMOVE_DNS_LIST"
                            REMOVE_DNS_LIST(Params1, Parent.MTik)
                        ' REFRESH_IP_CASH only sets a flag on BG_Worker.
                        Case "REFRESH_IP_CASH"
                            BG_Worker.NeedProcessHostIP = True

                        Case "CREATE_NETFLOW_TARGET"
                            CREATE_NETFLOW_TARGET(MyConnection)

                        Case "KILL_CONNECTIONS"
                            KILL_CONNECTIONS(Params1(0), MyConnection)
                        Case "REBOOT"
                            REBOOT()

                    End Select
                Else
                    Exit Do
                End If
' Every item reached here is removed, including names that match no Case.
Go_Next:
                Parent.ActionStack.RemoveAt(0)
            Loop
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
