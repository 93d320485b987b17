' Synchronises one router connection with the program's in-memory model. It reads interfaces, DHCP
' servers, PPP profiles and secrets, firewall filters, ARP, queue types, simple queues, addresses,
' pools, address lists, hotspot sessions, DNS settings and user-manager records over the router's
' API, and queues corrective SQL and router actions. CheckStates runs in one of two modes: when
' OnlyActionList holds entries it performs only those targeted refreshes and finishes; otherwise
' it walks a fixed chain of labelled stages. Each stage label writes its number to HandOnState,
' and the Select Case near the top jumps straight to that label, so a call that stopped early
' resumes at the stage it last reached. Quick mode skips most of the heavier reads and processing,
' and results land in conn, shared lists such as UsersOnThisTik, QueueRAW_Global and AdrS, global
' parameter lists and the controller's DelayedActions.
Imports System.Threading

Namespace ZentaLia
Partial Friend Class SyncStates

    ''' <summary>
    ''' tmp_UsersArray is the full user list. Users linked to this connection are copied from it
    ''' into UsersOnThisTik, yet several later steps still receive the whole list: interface
    ''' renaming, queue types, the ACL check, SetMTLimits, address lists and DHCP. The method
    ''' returns nothing; its result is the state it writes into conn, the controller, the global
    ''' parameters and the queued SQL and router actions.
    ''' </summary>
    Public Sub CheckStates(tmp_UsersArray As List(Of User))

        Dim text As New List(Of System.Text.StringBuilder)

        ' conn and MT_Cntrls both come from the controller's parent. conn is tested for Nothing
        ' only after LanListUP is built.
        Dim conn = Back_MT_Controller.Parent.MyConnection
        Dim MT_Cntrls As MikroTikObjects = Back_MT_Controller.Parent
        ' These Loaded flags record which reads this call actually performed. A resume jump passes
        ' over their assignments, so they stay False and the processing that depends on them
        ' further down is skipped instead of running on empty lists.
        Dim InterfacesLoaded As Boolean = False
        Dim DhcpLoaded As Boolean = False
        Dim ProfilesLoaded As Boolean = False
        Dim SecretsLoaded As Boolean = False
        Dim FirewallLoaded As Boolean = False

        ' Raw reply lines from the router start as empty lists, so a read that is skipped yields
        ' no entries rather than Nothing.
        Dim IntefaceList As New List(Of String)
        Dim Interfaces As New List(Of MTRI)
        Dim LanListUP As New List(Of String)
        Dim dhcpList As New List(Of String)
        Dim ppprofileList As New List(Of String)
        Dim pppSecretList As New List(Of String)
        Dim FirewallList As New List(Of String)
        Dim FirewallRules As New List(Of MTRI)
        ' AdrListsTMP starts as an empty list. Only a non-Quick pass through the address-list
        ' stage replaces it with what ReadAdrLists returns.
        Dim AdrListsTMP As New List(Of MTRI)

        ' LanListUP takes NameUP of each configured LAN list, walking LansList from the end, so it
        ' holds them in reverse order. When it is empty, both targeted address-list actions do
        ' nothing.
        For kk = Core_Base.MyParams.LansList.Count - 1 To 0 Step -1
            LanListUP.Add(Core_Base.MyParams.LansList(kk).NameUP)
        Next

        ' A missing connection ends the call before any sync flag is touched, so NeedToSync and
        ' the first-sync flags keep whatever values they had.
        If IsNothing(conn) Then Exit Sub

        Try
            Dim MT As MikroTik
            Dim qt As List(Of String)
            Dim readA As List(Of String)
            Dim iqt As List(Of Integer)
            Try
                ' UsersOnThisTik is a shared list rebuilt on every call. It is cleared, then
                ' filled with each user whose billing reports a link to this connection, walking
                ' tmp_UsersArray from the end so the resulting order is reversed.
                UsersOnThisTik.Clear()
                For i9 = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim eUser As User = tmp_UsersArray(i9)
                    If eUser.Billing.LinkedToTik3(conn, False) Then
                        UsersOnThisTik.Add(eUser)
                    End If
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                ' Every early abort in this method follows this pattern. SyncStarted is cleared,
                ' conn is marked as having ended and processed its first states sync, and
                ' NeedToSync is cleared. These exits do not pass through NegativeHands, so
                ' HandOnState keeps the stage number last written and the next call jumps back to
                ' that stage. The 'Connection lost' exits differ: they only log with a stack trace
                ' and return, leaving these flags and HandOnState as they are.
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            readA = New List(Of String)
            qt = New List(Of String)
            iqt = New List(Of Integer)
            ' MT is the controller's API session. ErrText is cleared here so that only errors
            ' raised during this call trip the ErrText checks further down.
            MT = MT_Cntrls.MTik
            MT.ErrText = ""
            ' Targeted mode: when actions were queued, only those are performed and the staged
            ' sync below is skipped entirely. Entries are handled first-in, first-out. An entry is
            ' removed only after its work completes, so an early Exit Sub on a lost connection
            ' leaves the current entry and those after it queued for the next call.
            If OnlyActionList.Count > 0 Then
                Do While OnlyActionList.Count > 0
                    Select Case OnlyActionList.Item(0)
                        Case SyncActions.OnlyQueueTree
                            ' TemporaryNoWriteAPIlogs is set only for the duration of Send and
                            ' lowered before the reply is read. The same bracket is used around
                            ' every command in this method.
                            MT.TemporaryNoWriteAPIlogs = True
                            MT.Send("/queue/type/print", True)
                            MT.TemporaryNoWriteAPIlogs = False
                            ' ReadToEnd returns the reply as a list of raw lines. A dropped
                            ' connection is detected afterwards through MT.Connected, not by an
                            ' exception.
                            readA = MT.ReadToEnd(False, 0, False, False)
                            If Not MT.Connected Then
                                Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' Cleared before filling it here and again at the end of this action.
                            QueueRAW_Global.Clear()
                            QueueRAW_Global.AddRange(readA)
                            ' The order matters: ProcessQueueTree and Check_SFQ_and_PFIFO_types
                            ' both run while QueueRAW_Global holds this reply.
                            ProcessQueueTree(MT, conn, MT_Cntrls)
                            Check_SFQ_and_PFIFO_types(conn, MT, tmp_UsersArray)
                            If conn.UseSimpleQueues Then
                                MT.TemporaryNoWriteAPIlogs = True
                                ' The print command and its =stats= argument go out as two words.
                                ' Only the second Send passes True, as with every multi-word
                                ' command here.
                                MT.Send("/queue/simple/print", False)
                                MT.Send("=stats=", True)
                                MT.TemporaryNoWriteAPIlogs = False
                                Dim QueueSimple As New List(Of MTRI)
                                Dim SimplesList = MT.ReadToEnd(False, 0, False, False)
                                If Not MT.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                    Exit Sub
                                End If
                                ' Each simple queue is parsed into an MTRI. Names without the
                                ' prefix are collected in qt, while every queue, prefixed or not,
                                ' goes to SetMTLimits. For example, one queue whose name starts
                                ' with the prefix plus one named 'guest' give qt = {'guest'} and
                                ' two entries in QueueSimple.
                                For Each _mt In SimplesList
                                    Dim params = MTstackF.FindParams_SimpleQueue(_mt, Back_MT_Controller.Parent)
                                    If Not params.Name.StartsWith("MikroBILL_") Then
                                        qt.Add(params.Name)
                                    End If
                                    QueueSimple.Add(params)
                                Next
                                SetMTLimits(UsersOnThisTik, QueueSimple, conn, tmp_UsersArray, MT_Cntrls) 'Помещаем настройки в SimpleQueue
                            End If
                            ' NoBillSimpleQueue is replaced with qt even when simple queues are
                            ' off. In that case qt was never filled, so the list ends up empty.
                            QueueRAW_Global.Clear()
                            conn.NoBillSimpleQueue.Clear()
                            conn.NoBillSimpleQueue.AddRange(qt)
                        Case SyncActions.OnlyFirewallFilters
                            ' In targeted mode the filters are read only when conn.UseFirewall is
                            ' set. The staged path reads them on every non-Quick run regardless of
                            ' that setting.
                            If conn.UseFirewall Then
                                MT.TemporaryNoWriteAPIlogs = True
                                MT.Send("/ip/firewall/filter/print", True)
                                MT.TemporaryNoWriteAPIlogs = False
                                Dim FirewallTmp = MT.ReadToEnd(False, 0, False, False)
                                If Not MT.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                    Exit Sub
                                End If
                                Dim fl = MTstackF.GetMTRI(FirewallTmp, Back_MT_Controller.Parent)
                                ProcessFireWall(fl, MT, conn)
                            End If
                        ' NAT and pool actions take only the session and the connection and need
                        ' no data read in this method.
                        Case SyncActions.OnlyNAT
                            ProcessNAT(MT, conn)
                        Case SyncActions.OnlyPools
                            ProcessPools(MT, conn)
                        Case SyncActions.OnlyAdrList
                            ' A Nothing result from ReadAdrLists is replaced by an empty list, so
                            ' RefAdrLists and ProcessAdrLists always receive a list.
                            If LanListUP.Count > 0 Then
                                Dim OnlyAdrLists = ReadAdrLists(MT, LanListUP, MT_Cntrls, Quick)
                                If Not MT.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                    Exit Sub
                                End If
                                If IsNothing(OnlyAdrLists) Then OnlyAdrLists = New List(Of MTRI)
                                RefAdrLists(MT_Cntrls, MT, OnlyAdrLists, conn)
                                ' OnlyAdrList runs RefAdrLists and then ProcessAdrLists on the
                                ' same list, while OnlyLansLists below stops after RefAdrLists.
                                ' Unlike the staged path, RefAdrLists here does not wait for
                                ' Core_Base.FirstHostResolvingEnded.
                                ProcessAdrLists(MT_Cntrls, MT, OnlyAdrLists, conn, tmp_UsersArray)
                                OnlyAdrLists.Clear()
                                OnlyAdrLists = Nothing
                            End If
                        Case SyncActions.OnlyLansLists
                            If LanListUP.Count > 0 Then
                                Dim OnlyAdrLists = ReadAdrLists(MT, LanListUP, MT_Cntrls, Quick)
                                If Not MT.Connected Then
                                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                                    Exit Sub
                                End If
                                If IsNothing(OnlyAdrLists) Then OnlyAdrLists = New List(Of MTRI)
                                RefAdrLists(MT_Cntrls, MT, OnlyAdrLists, conn)
                                OnlyAdrLists.Clear()
                                OnlyAdrLists = Nothing
                            End If
                    End Select
                    ' Once every queued action has finished, the jump to NegativeHands resets
                    ' HandOnState to -1. This also discards any stage an interrupted staged sync
                    ' had reached, so the next full sync starts from the top.
                    OnlyActionList.RemoveAt(0)
                Loop
                GoTo NegativeHands
            End If
            ' Resume table: HandOnState holds the number written by the last stage label reached,
            ' and each number jumps to the label that wrote it, so that label's checks and the
            ' work after it run again. For example, a call that lost the connection during the ARP
            ' read left HandOnState = 5, so the next call jumps to FirewallFiltersRole and skips
            ' the interface, DHCP, PPP and filter reads. The values 0 and -1 match no case and
            ' start from the top.
            Select Case HandOnState
                Case 1
                    GoTo Interfaces
                Case 2
                    GoTo DHCP
                Case 3
                    GoTo PPPprofiles
                Case 4
                    GoTo PPPSecrets
                Case 5
                    GoTo FirewallFiltersRole
                Case 6
                    GoTo ARP
                Case 7
                    GoTo profileType
                Case 8
                    GoTo SimpleQueues
                Case 9
                    GoTo InterfaceBallances
                Case 10
                    GoTo LanList
                Case 11
                    GoTo PPP
                Case 12
                    GoTo NAT
                Case 13
                    GoTo FirewallFiltersWorker
                Case 14
                    GoTo ProcessPools
                Case 15
                    GoTo AdrList
                Case 16
                    GoTo LoadRefAdrLists
                Case 17
                    GoTo RefAdrLists
                Case 18
                    GoTo ProcessAdrLists
                Case 19
                    GoTo ProcessDHCP
                Case 20
                    GoTo LoadHotSpots
                Case 21
                    GoTo LoadHotSpotAdrLists
                Case 22
                    GoTo UpdateHotSpots
                Case 23
                    GoTo ProcessLanBallance
                Case 24
                    GoTo ProcessQueueTree
                Case 25
                    GoTo LoadUserManagerProfiles
            End Select

            ' A resume jump lands past everything from here to the Interfaces label: the NO_SYNC
            ' and TemporaryNoSyncStates checks, the traffic-source detection and every Dim with an
            ' initialiser. Skipped locals keep their defaults, so tmpReadARPFromList is False and
            ' the ARP read is skipped. Lists read before the resume point also stay empty. For
            ' example, resuming at 3 leaves dhcpList and ppprofileList empty, so the DHCP server
            ' and PPP profile lists keep their previous contents. It also leaves InterfacesLoaded False,
            ' which skips interface maintenance and ProcessLanBallance.
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            Try
                ' GetTrafficAndSpeedFrom is changed only while it is 0. It becomes 1 when both
                ' major >= 6 and minor >= 9, or when major > 6. Examples: 6.9 and 6.48 give 1, 6.5
                ' keeps 0, and 7.1 fails the first test on its minor 1 but passes MajorVer > 6. A
                ' missing Ver leaves the value at 0.
                If conn.GetTrafficAndSpeedFrom = 0 Then
                    If Not IsNothing(MT_Cntrls.MTik.Ver) Then
                        If MT_Cntrls.MTik.Ver.MajorVer >= 6 And MT_Cntrls.MTik.Ver.MinorVer >= 9 Then
                            conn.GetTrafficAndSpeedFrom = 1
                        ElseIf MT_Cntrls.MTik.Ver.MajorVer > 6 Then
                            conn.GetTrafficAndSpeedFrom = 1
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure during the version check forces the setting to 1. A failure of that
                ' assignment itself is ignored, and then the original error is logged.
                Try
                    conn.GetTrafficAndSpeedFrom = 1
                Catch exx As Exception
                End Try
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try

            ' NO_SYNC and TemporaryNoSyncStates abort the run with the standard reset before
            ' anything is read from the router.
            If Core_Base.NO_SYNC Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            If MTstackF.TemporaryNoSyncStates Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' A non-empty MT.ErrText counts as a failure here and after each read, even when the
            ' session is still connected.
            If Not MT.Connected Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            Dim StartTime = Now
            Dim s As New List(Of String)

            ' LastRefStates is set before any read, so it advances even when the run aborts later.
            Core_Base.MyParams.LastRefStates = Now
            Dim tmpUseFIrewall = conn.UseFirewall
            Dim tmpCreateNATrules = conn.CreateNATrules
            ' The ARP stage uses this snapshot, so changing conn.ReadARPFromList while the run is
            ' in progress does not affect it.
            Dim tmpReadARPFromList = conn.ReadARPFromList

            ' 0 marks a run in progress that has not yet passed a stage label. Like -1, it matches
            ' no case in the resume table.
            If OnlyActionList.Count = 0 Then HandOnState = 0
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            Try
                MT.ErrText = ""
                MT.TemporaryNoWriteAPIlogs = True
                MT.Send("/interface/print", True)
                MT.TemporaryNoWriteAPIlogs = False
                IntefaceList = MT.ReadToEnd(False, 0, False, False)
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
                ' Interfaces keeps the parsed reply for interface maintenance and
                ' ProcessLanBallance. InterfacesLoaded is set only after parsing succeeds.
                Interfaces = MTstackF.GetMTRI(IntefaceList, Back_MT_Controller.Parent)
                InterfacesLoaded = True
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            If Not MT.Connected Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
Interfaces:
            ' Each label writes its stage number first, so a failure anywhere in the block that
            ' follows makes the next call restart at this label. The write depends on
            ' OnlyActionList being empty, which holds on this path because the targeted branch
            ' always leaves through NegativeHands, unless entries are added while the run is in
            ' progress.
            If OnlyActionList.Count = 0 Then HandOnState = 1
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' The DHCP server list is read only when conn.ReadIPFromDHCP is set. DhcpLoaded is set
            ' either way, but its consumer also tests ReadIPFromDHCP.
            If conn.ReadIPFromDHCP Then
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ip/dhcp-server/print", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    dhcpList = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If Not MT.Connected Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
            DhcpLoaded = True
DHCP:
            If OnlyActionList.Count = 0 Then HandOnState = 2
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' PPP profiles are read only outside Quick mode and only with conn.ProcessPPP2, yet
            ' ProfilesLoaded is set either way.
            If Not Quick Then
                If conn.ProcessPPP2 Then
                    Try
                        MT.ErrText = ""
                        MT.TemporaryNoWriteAPIlogs = True
                        MT.Send("/ppp/profile/print", True)
                        MT.TemporaryNoWriteAPIlogs = False
                        ppprofileList = MT.ReadToEnd(False, 0, False, False)
                        If Not MT.Connected Then
                            Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                            Exit Sub
                        End If
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", False, False, False)
                        conn.FirstSyncStatesEnded = True
                        conn.FirstSyncProcessed = True
                        Back_MT_Controller.Parent.NeedToSync = False
                        SyncStarted = False
                        Exit Sub
                    End Try
                    If Not MT.Connected Or MT.ErrText.Length > 0 Then
                        SyncStarted = False
                        conn.FirstSyncStatesEnded = True
                        conn.FirstSyncProcessed = True
                        Back_MT_Controller.Parent.NeedToSync = False
                        Exit Sub
                    End If
                End If
            End If
            If Not MT.Connected Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' With ProfilesLoaded True but no profiles read, as when ProcessPPP2 is off in a
            ' non-Quick run, the pool stage clears conn.PPPprofiles, conn.PPPprofilesWithPool and
            ' PPPprofiles and leaves them empty.
            ProfilesLoaded = True
PPPprofiles:
            If OnlyActionList.Count = 0 Then HandOnState = 3
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' PPP secrets are read whenever conn.ProcessPPP2 is set, Quick runs included, because
            ' CheckAllPPP runs in every mode.
            If conn.ProcessPPP2 Then
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ppp/secret/print", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    pppSecretList = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If Not MT.Connected Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
            SecretsLoaded = True
PPPSecrets:
            If OnlyActionList.Count = 0 Then HandOnState = 4
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Filter rules are read on every non-Quick run, independent of conn.UseFirewall.
            If Not Quick Then
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ip/firewall/filter/print", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    FirewallList = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If Not MT.Connected Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
                FirewallLoaded = True
            End If
FirewallFiltersRole:
            If OnlyActionList.Count = 0 Then HandOnState = 5
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ARPlist is declared after the FirewallFiltersRole label, so it is created afresh
            ' even on a resume that lands there.
            Dim ARPlist As New List(Of MTRI)
            If tmpReadARPFromList Then
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ip/arp/print", False)
                    ' The .proplist word limits each ARP reply to ID, address, MAC, interface,
                    ' dynamic flag and comment, which is all that FindParams_ARP_Full is given.
                    MT.Send("=.proplist=.id,address,mac-address,interface,dynamic,comment", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    Dim ARPlist_Tmp = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                    ' Each raw line becomes one MTRI. A parse error aborts the whole run through
                    ' the Catch below, not just that entry.
                    For Each tmpLine In ARPlist_Tmp
                        ARPlist.Add(MTstackF.FindParams_ARP_Full(tmpLine, Back_MT_Controller.Parent))
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If Not ProcessARP(ARPlist, MT, conn) Then

                End If
            End If
            If Not MT.Connected Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
ARP:
            If OnlyActionList.Count = 0 Then HandOnState = 6
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Queue types are read on every run, Quick included, and stored in QueueRAW_Global.
            ' Unlike the targeted queue-tree action, this path does not clear the list afterwards,
            ' so it still holds this reply at the later ProcessQueueTree call.
            Try
                MT.TemporaryNoWriteAPIlogs = True
                MT.Send("/queue/type/print", True)
                MT.TemporaryNoWriteAPIlogs = False
                readA = MT.ReadToEnd(False, 0, False, False)
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try

            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            QueueRAW_Global.Clear()
            QueueRAW_Global.AddRange(readA)
            ' Check_SFQ_and_PFIFO_types receives the whole user list, not just UsersOnThisTik.
            Check_SFQ_and_PFIFO_types(conn, MT, tmp_UsersArray)
            Dim AllTime = (Now - StartTime).TotalSeconds
            StartTime = Now
            If Not Quick Then
                ' Unlike the targeted action, NoBillSimpleQueue is replaced only when simple
                ' queues are used and the run is not Quick. Otherwise it keeps its previous
                ' contents.
                If conn.UseSimpleQueues Then
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/queue/simple/print", False)
                    MT.Send("=stats=", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    Dim QueueSimple As New List(Of MTRI)
                    Dim SimplesList = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If

                    AllTime = (Now - StartTime).TotalSeconds
                    ' This is the same split as in the targeted action: qt gathers names without
                    ' the prefix, and QueueSimple keeps every parsed queue for SetMTLimits.
                    For Each _mt In SimplesList
                        Dim params = MTstackF.FindParams_SimpleQueue(_mt, Back_MT_Controller.Parent)
                        If Not params.Name.StartsWith("MikroBILL_") Then
                            qt.Add(params.Name)
                        End If
                        QueueSimple.Add(params)
                    Next
                    SetMTLimits(UsersOnThisTik, QueueSimple, conn, tmp_UsersArray, MT_Cntrls) 'Помещаем настройки в SimpleQueue
                    conn.NoBillSimpleQueue.Clear()
                    conn.NoBillSimpleQueue.AddRange(qt)
                End If
            End If
            AllTime = (Now - StartTime).TotalSeconds
            StartTime = Now

            AllTime = (Now - StartTime).TotalSeconds
            StartTime = Now
            ' CheckACL runs in every mode, Quick included, and receives the full user list.
            CheckACL(MT, conn, tmp_UsersArray)
            AllTime = (Now - StartTime).TotalSeconds
            StartTime = Now
profileType:
            If OnlyActionList.Count = 0 Then HandOnState = 7
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            AllTime = (Now - StartTime).TotalSeconds
SimpleQueues:
            If OnlyActionList.Count = 0 Then HandOnState = 8
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            If Core_Base.TESTBALANCE Then
            End If

            ' SomeChanged collects any interface addition, removal, rename or visibility change.
            ' When it is set, the controller is flagged to resend its router data, but only if
            ' ServiceBG_Core.SVCc exists.
            Dim SomeChanged As Boolean = False

            ' Interface maintenance runs only outside Quick mode. tmpIntefacelist becomes the
            ' router's current interface names and DisabledList the disabled ones. iqt collects
            ' the NameIntHash of VLAN interfaces, later compared with address interface hashes to
            ' keep those addresses out of ServerIPList.
            If Not Quick Then

                Dim tmpIntefacelist As New List(Of String)
                Dim NewLANs As New List(Of InterfaceBallanceInfo)
                Dim DisabledList As New List(Of String)

                If InterfacesLoaded Then

                    Try

                        For Each ppp In Interfaces
                            ' Names of one character or less are ignored. A name beginning with
                            ' '<' is kept only when its type contains '-out'; every other name is
                            ' kept.
                            If ppp.Name.Length > 1 Then
                                If Not ppp.Name.StartsWith("<") Or ppp.Type.Contains("-out") Then
                                    tmpIntefacelist.Add(ppp.Name)
                                    If ppp.Disabled Then DisabledList.Add(ppp.Name)
                                    If ppp.Type = "vlan" Then
                                        iqt.Add(ppp.NameIntHash)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        For i = tmpIntefacelist.Count - 1 To 0 Step -1
                            For Each ifl In Interfaces
                                If ifl.Name = tmpIntefacelist(i) Then GoTo SkipAllThGood
                            Next
                            SomeChanged = True
                            tmpIntefacelist.RemoveAt(i)
SkipAllThGood:
                        Next
                    Catch ex As Exception
                        Core_Base.ErrorToLog(ex, "", True, False, False)
                    End Try
                End If

                ' CheckPPPSrv runs even when the interface read was skipped by a resume.
                CheckPPPSrv(MT, conn)

                'Автоматически создаём интерфейсы для ввода коррекций
                Try
                    Dim keei As Boolean = False
                    ' First pass: each balance entry whose name has no exact, case-sensitive match
                    ' among the router's interfaces is hidden, and a DELETE for its name is
                    ' queued. This counts as a change only if the entry was visible.
                    For iff = conn.InterfaceBallance.Count - 1 To 0 Step -1 'Авторматически Удаляем интерфейсы из ручной настройки
                        If tmpIntefacelist.IndexOf(conn.InterfaceBallance(iff).InterfaceName) < 0 Then
                            If conn.InterfaceBallance(iff).IsVisible Then SomeChanged = True
                            conn.InterfaceBallance(iff).IsVisible = False
                            Core_Base.AddToSQLStack($"DELETE FROM `interfaces` WHERE `router` = {conn.GUID} AND `name` = '{Core_Base.EscapeString(conn.InterfaceBallance(iff).InterfaceName)}';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            keei = True
                        End If
                    Next
                    ' Second pass, matching case-insensitively through InterfaceNameUP. An entry
                    ' matched to an enabled interface is kept. An entry with no match, or matched
                    ' only to disabled interfaces, is hidden and its DELETE queued.
                    For iff = conn.InterfaceBallance.Count - 1 To 0 Step -1
                        For ipf = 0 To tmpIntefacelist.Count - 1
                            If conn.InterfaceBallance(iff).InterfaceNameUP = tmpIntefacelist(ipf).ToUpper Then
                                ' When the router's spelling differs only in case, every reference
                                ' to the old name is rewritten before the entry itself is renamed:
                                ' users' LanFromBallance, tariffs' OutInterface, OutInterface2 and
                                ' DefInterface, and groups' DefInterface and OutInterface2.
                                ' Example: for entry 'ether1' and router interface 'Ether1', the
                                ' first pass hides it and queues a DELETE for 'ether1'. This pass
                                ' then renames all references and the entry to 'Ether1', and the
                                ' third pass makes it visible again with an INSERT for 'Ether1'.
                                If Not conn.InterfaceBallance(iff).InterfaceName = tmpIntefacelist(ipf) Then
                                    For ssr = tmp_UsersArray.Count - 1 To 0 Step -1
                                        Dim EUSX = tmp_UsersArray(ssr)
                                        If EUSX.Billing.LanFromBallance = conn.InterfaceBallance(iff).InterfaceName Then
                                            EUSX.Billing.LanFromBallance = tmpIntefacelist(ipf)
                                        End If
                                    Next
                                    For ssr = Core_Base.MyParams.Tarifs.Count - 1 To 0 Step -1
                                        If Core_Base.MyParams.Tarifs(ssr).OutInterface = conn.InterfaceBallance(iff).InterfaceName Then
                                            Core_Base.MyParams.Tarifs(ssr).OutInterface = tmpIntefacelist(ipf)
                                        End If
                                        If Core_Base.MyParams.Tarifs(ssr).OutInterface2 = conn.InterfaceBallance(iff).InterfaceName Then
                                            Core_Base.MyParams.Tarifs(ssr).OutInterface2 = tmpIntefacelist(ipf)
                                        End If
                                        If Core_Base.MyParams.Tarifs(ssr).DefInterface = conn.InterfaceBallance(iff).InterfaceName Then
                                            Core_Base.MyParams.Tarifs(ssr).DefInterface = tmpIntefacelist(ipf)
                                        End If
                                    Next
                                    For ssr = Core_Base.MyParams.Groups.Count - 1 To 0 Step -1
                                        If Core_Base.MyParams.Groups(ssr).DefInterface = conn.InterfaceBallance(iff).InterfaceName Then
                                            Core_Base.MyParams.Groups(ssr).DefInterface = tmpIntefacelist(ipf)
                                        End If
                                        If Core_Base.MyParams.Groups(ssr).OutInterface2 = conn.InterfaceBallance(iff).InterfaceName Then
                                            Core_Base.MyParams.Groups(ssr).OutInterface2 = tmpIntefacelist(ipf)
                                        End If
                                    Next
                                    If Not conn.InterfaceBallance(iff).InterfaceName = tmpIntefacelist(ipf) Then SomeChanged = True
                                    conn.InterfaceBallance(iff).InterfaceName = tmpIntefacelist(ipf)
                                End If
                                ' The jump to NextIFF skips the hiding below, so the entry keeps
                                ' whatever visibility it has. An entry hidden by the first pass is
                                ' shown again only by the third pass.
                                If DisabledList.IndexOf(tmpIntefacelist(ipf)) = -1 Then GoTo NextIFF
                            End If
                        Next
                        If conn.InterfaceBallance(iff).IsVisible Then SomeChanged = True
                        conn.InterfaceBallance(iff).IsVisible = False
                        Core_Base.AddToSQLStack($"DELETE FROM `interfaces` WHERE `router` = {conn.GUID} AND `name` = '{Core_Base.EscapeString(conn.InterfaceBallance(iff).InterfaceName)}';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
NextIFF:
                    Next
                    ' Third pass, per router interface. An existing entry with the same upper-case
                    ' name is made visible, with an INSERT, when the interface is enabled and the
                    ' entry hidden; a disabled interface leaves its entry as it is. An interface
                    ' with no entry gets a new InterfaceBallanceInfo whose flag argument is True
                    ' only when the interface is not disabled, and an INSERT is queued for it
                    ' either way.
                    For ipf = 0 To tmpIntefacelist.Count - 1 'Авторматически Создаём интерфейсы в ручной настройке
                        For iff = 0 To conn.InterfaceBallance.Count - 1
                            If conn.InterfaceBallance(iff).InterfaceNameUP = tmpIntefacelist(ipf).ToUpper Then
                                If DisabledList.IndexOf(tmpIntefacelist(ipf)) = -1 Then
                                    If Not conn.InterfaceBallance(iff).IsVisible Then
                                        conn.InterfaceBallance(iff).IsVisible = True
                                        Core_Base.AddToSQLStack($"INSERT INTO `interfaces` (`name`,`router`) VALUES('{Core_Base.EscapeString(tmpIntefacelist(ipf))}',{conn.GUID});", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                End If
                                GoTo NextIFF_FR
                            End If
                        Next
                        conn.InterfaceBallance.Add(New InterfaceBallanceInfo(tmpIntefacelist(ipf), 0, 0, 0, False, (DisabledList.IndexOf(tmpIntefacelist(ipf)) = -1), New User.TimeBillingInfo(New Single() {}, New Single() {}, New Single() {}, New String() {}, New String() {}, New Boolean() {}), False, 0, "", 0, conn))
                        Core_Base.AddToSQLStack($"INSERT INTO `interfaces` (`name`,`router`) VALUES('{Core_Base.EscapeString(tmpIntefacelist(ipf))}',{conn.GUID});", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        SomeChanged = True
NextIFF_FR:
                    Next
                    ' InterfacesList is replaced only when the router reported at least one
                    ' interface, so an empty read keeps the old list. Clear empties the old list
                    ' object before conn is pointed at tmpIntefacelist, so any code still holding
                    ' the old reference sees it empty.
                    If tmpIntefacelist.Count > 0 Then
                        conn.InterfacesList.Clear()
                        conn.InterfacesList = tmpIntefacelist
                    End If

                    If SomeChanged Then
                        If Not IsNothing(ServiceBG_Core.SVCc) Then Core_Base.NeedToResend_MikroTiks = True
                    End If
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", True, False, False)
                End Try
            End If

InterfaceBallances:
            If OnlyActionList.Count = 0 Then HandOnState = 9
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            StartTime = Now
            ' The address reply is parsed into AdrS, a class-level list. A resume landing past
            ' this stage leaves AdrS as the previous run left it, and the ServerIPList step and
            ' ProcessLanBallance then use that older data.
            Dim AdrList_raw As New List(Of String)
            Try
                MT.TemporaryNoWriteAPIlogs = True
                MT.Send("/ip/address/print", True)
                MT.TemporaryNoWriteAPIlogs = False
                AdrList_raw = MT.ReadToEnd(False, 0, False, False)
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
                AdrS = MTstackF.GetMTRI(AdrList_raw, Back_MT_Controller.Parent)
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            AllTime = (Now - StartTime).TotalSeconds

            ' CheckHotSpot runs in every mode.
            CheckHotSpot(MT, conn)

            If conn.ReadIPFromDHCP And DhcpLoaded Then
                Try
                    ' DHCP_Servers and DHCP_Servers_UP are rebuilt together in the same order, the
                    ' second holding the upper-case form. Entries whose parsed name is empty are
                    ' left out, and a line that fails to parse is logged and skipped.
                    conn.DHCP_Servers.Clear()
                    conn.DHCP_Servers_UP.Clear()
                    For Each Dhcp In dhcpList
                        Try
                            Dim nm = MTstackF.FindParams(Dhcp, Nothing)
                            If nm.Name.Length > 0 Then
                                conn.DHCP_Servers.Add(nm.Name)
                                conn.DHCP_Servers_UP.Add(nm.Name.ToUpper)
                            End If
                        Catch ex As Exception
                            Core_Base.ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
                If Not MT.Connected Then
                    SyncStarted = False
                    conn.FirstSyncStatesEnded = True
                    conn.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
LanList:
            If OnlyActionList.Count = 0 Then HandOnState = 10
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Pools, PPP profiles and ServerIPList are rebuilt only outside Quick mode. conn.Pools
            ' is cleared before the read, so a failure during it leaves the list empty or partial.
            ' Errors in this block are logged and the run continues.
            If Not Quick Then
                Try
                    conn.Pools.Clear()
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ip/pool/print", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    Dim PollstmpAllEl As List(Of String) = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                    For Each mtr In MTstackF.GetMTRI(PollstmpAllEl, Nothing)
                        conn.Pools.Add(mtr.Name)
                    Next
                    If ProfilesLoaded Then
                        conn.PPPprofiles.Clear()
                        conn.PPPprofilesWithPool.Clear()
                        PPPprofiles.Clear()
                    End If
                    If ProfilesLoaded AndAlso Not IsNothing(ppprofileList) Then
                        For Each Profiles In ppprofileList
                            Try
                                Dim mainParams = MTstackF.FindParams(Profiles, Nothing)
                                If mainParams.Name.Length > 0 Then
                                    conn.PPPprofiles.Add(mainParams.Name)
                                    If mainParams.Name.Length > 0 Then
                                        PPPprofiles.Add(mainParams.Name)
                                    End If
                                    ' A profile goes into PPPprofilesWithPool when its remote
                                    ' address equals the name of a pool read above. For example,
                                    ' remote-address 'pool1' with a pool named 'pool1' qualifies,
                                    ' while a literal address matches only if some pool carries
                                    ' exactly that name. This is why Pools must be filled first.
                                    If conn.Pools.IndexOf(mainParams.remote_address) > -1 Then
                                        conn.PPPprofilesWithPool.Add(mainParams.Name)
                                    End If
                                End If
                            Catch ex As Exception
                                Core_Base.ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next
                    End If
                    MT_Cntrls.ServerIPList.Clear()
                    For Each Adr In AdrS
                        Try
                            If Not Adr.Dynamic And Not Adr.Disabled Then
                                If iqt.IndexOf(Adr.InterfaceName.GetHashCode) < 0 Then
                                    Dim tmpIP = Adr.address
                                    Dim sslh As Integer = InStr(tmpIP, "/")
                                    If sslh > 0 Then tmpIP = Mid(tmpIP, 1, sslh - 1)
                                    MT_Cntrls.ServerIPList.Add(tmpIP)
                                End If
                            End If
                        Catch ex As Exception
                            Core_Base.ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    Core_Base.ErrorToLog(ex, "", False, False, False)
                End Try
            End If
PPP:
            If OnlyActionList.Count = 0 Then HandOnState = 11
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' pppSecretList is empty here when ProcessPPP2 is off. A call that resumed past the
            ' secrets read skips the check.
            If SecretsLoaded Then CheckAllPPP(pppSecretList, conn, tmp_UsersArray)

            ' NowCleanPPPGateway is cleared on every run that gets past the PPP check.
            conn.NowCleanPPPGateway = False
NAT:
            If OnlyActionList.Count = 0 Then HandOnState = 12
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ProcessNAT runs in every mode, Quick included.
            ProcessNAT(MT, conn)
            ' FirewallList is parsed here, not where it is read. A resume past the filter read, or
            ' Quick mode, where the filters are never read, skips the firewall processing.
            FirewallRules = MTstackF.GetMTRI(FirewallList, Back_MT_Controller.Parent)
FirewallFiltersWorker:
            If OnlyActionList.Count = 0 Then HandOnState = 13
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            If FirewallLoaded Then ProcessFireWall(FirewallRules, MT, conn)
ProcessPools:
            If OnlyActionList.Count = 0 Then HandOnState = 14
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ProcessPools runs in every mode, Quick included.
            ProcessPools(MT, conn)
AdrList:
            If OnlyActionList.Count = 0 Then HandOnState = 15
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            If Not Quick Then
                ' ReadAdrLists receives LanListUP. A non-Nothing result also becomes
                ' MT_Cntrls.AddressListsGlobalData. A Nothing result leaves that data untouched,
                ' and AdrListsTMP stays Nothing until the next stage replaces it with an empty
                ' list before calling RefAdrLists. In Quick mode AdrListsTMP stays the empty list
                ' created at the start.
                AdrListsTMP = ReadAdrLists(MT, LanListUP, MT_Cntrls, Quick)
                If Not IsNothing(AdrListsTMP) Then MT_Cntrls.AddressListsGlobalData = AdrListsTMP
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
            End If

            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            Try
                ' The LAN list named 'WhiteHosts' is linked to this router's connection GUID. The
                ' IndexOf test keeps the GUID from being added twice, and a missing list is
                ' ignored.
                Dim indx As Integer = FindIndexCore.FindLanIndex("WhiteHosts")
                If indx > -1 Then
                    If Core_Base.MyParams.LansList.Item(indx).LinkedToTik.IndexOf(MT.ParentConnection.GUID) < 0 Then
                        Core_Base.MyParams.LansList.Item(indx).LinkedToTik.Add(MT.ParentConnection.GUID)
                    End If
                End If
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
            End Try

LoadRefAdrLists:
            If OnlyActionList.Count = 0 Then HandOnState = 16
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' DeletedAdressListIDsInLastCycle is cleared on every pass through this stage, Quick
            ' included, before the address-list calls below.
            conn.DeletedAdressListIDsInLastCycle.Clear()
            If Not Quick Then
                ' RefAdrLists waits until Core_Base.FirstHostResolvingEnded is set; until then
                ' this stage does nothing.
                If Core_Base.FirstHostResolvingEnded Then
                    If IsNothing(AdrListsTMP) Then AdrListsTMP = New List(Of MTRI)
                    RefAdrLists(MT_Cntrls, MT, AdrListsTMP, conn)
                End If
            End If
RefAdrLists:
            If OnlyActionList.Count = 0 Then HandOnState = 17
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            If Not Quick Then
                ' ProcessAdrLists receives AdrListsTMP. After a resume at stage 17, that is still
                ' the empty list created at the start of the call.
                ProcessAdrLists(MT_Cntrls, MT, AdrListsTMP, conn, tmp_UsersArray)
            End If
ProcessAdrLists:
            If OnlyActionList.Count = 0 Then HandOnState = 18
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            If Not Quick Then
                ' ProcessDHCP runs only outside Quick mode and receives the full user list.
                ProcessDHCP(MT, conn, tmp_UsersArray)
            End If
ProcessDHCP:
            If OnlyActionList.Count = 0 Then HandOnState = 19
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            Try

                ' Active hotspot sessions are read only when at least one user on this router has
                ' HotSpot authorization. Otherwise the jump to noHotIPs skips the read.
                Dim HOTSPOT_NEED As Boolean = False
                For Each USS In UsersOnThisTik
                    If USS.Autorize.HotSpot Then
                        HOTSPOT_NEED = True
                        Exit For
                    End If
                Next
                If Not HOTSPOT_NEED Then GoTo noHotIPs

                MT.TemporaryNoWriteAPIlogs = True
                MT.Send("/ip/hotspot/active/print", True)
                MT.TemporaryNoWriteAPIlogs = False
                Dim HotSpotList As New List(Of String)
                HotSpotList = MT.ReadToEnd(False, 0, False, False)
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
                For Each HotS In HotSpotList
                    ' Each session's user name is looked up among this connection's users. A match
                    ' records the session ID under conn.GUID, and an unknown name is ignored.
                    Dim HotSX = MTstackF.FindParams_HotSpotActive(HotS)
                    Dim eUser As User = FindIndexCore.FindUSRindex2(HotSX.User, conn, False)
                    If Not IsNothing(eUser) Then
                        eUser.ActiveState.SetHotSpotActiveUserID(HotSX.ID, conn.GUID)
                        If conn.ReadHotspot AndAlso eUser.Autorize.IP_MAC.Count > 0 Then
                            ' This overwrites the first IP_MAC entry. A user with no entries
                            ' is left as it is.
                            eUser.Autorize.IP_MAC.Item(0).IP = HotSX.address
                            eUser.Autorize.IP_MAC.Item(0).MAC = HotSX.MAC
                        End If
                    End If
                Next
noHotIPs:
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
LoadHotSpots:
            If OnlyActionList.Count = 0 Then HandOnState = 20
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
LoadHotSpotAdrLists:
            If OnlyActionList.Count = 0 Then HandOnState = 21
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            If InterfacesLoaded Then
                ' ProcessLanBallance works from Interfaces and AdrS as read in this call.
                ProcessLanBallance(MT, AdrS, Interfaces, conn)
            End If
UpdateHotSpots:
            If OnlyActionList.Count = 0 Then HandOnState = 22
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ProcessQueueTree runs in every mode, after the queue types were stored in
            ' QueueRAW_Global earlier in the run.
            ProcessQueueTree(MT, conn, MT_Cntrls)
ProcessLanBallance:
            ' A router's DNS settings are read only while its GUID is absent from
            ' ReadedDNSformMikroTik. The GUID is added before the read, so a failed or empty read
            ' is not retried. LastReadDNScache is still updated on every run that has both NetFlow
            ' and host auto-resolving enabled.
            If conn.UseNetFlow And Core_Base.MyParams.AutoResolveHostsInFlow Then
                conn.LastReadDNScache = Now
                If Core_Base.MyParams.ReadedDNSformMikroTik.IndexOf(conn.GUID) < 0 Then
                    Core_Base.MyParams.ReadedDNSformMikroTik.Add(conn.GUID)
                    Dim dnsList As List(Of String)
                    MT.TemporaryNoWriteAPIlogs = True
                    MT.Send("/ip/dns/print", True)
                    MT.TemporaryNoWriteAPIlogs = False
                    dnsList = MT.ReadToEnd(False, 0, False, False)
                    If Not MT.Connected Then
                        Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                        Exit Sub
                    End If
                    ' Only the first reply line is inspected. When it shows allow-remote-requests
                    ' as true or yes, an MTdnsReader for conn runs Go on a new lowest-priority
                    ' thread, and this method continues without waiting for it.
                    If dnsList.Count > 0 Then
                        If dnsList.Item(0).Contains("allow-remote-requests=true") Or dnsList.Item(0).Contains("allow-remote-requests=yes") Then
                            Dim Tmp_DNS_TO_MT As New Core_Base.MTdnsReader(conn)
                            Dim TH_Main As New Thread(AddressOf Tmp_DNS_TO_MT.Go)
                            TH_Main.Name = "DNS_TO_MT_Thread"
                            TH_Main.Priority = ThreadPriority.Lowest
                            TH_Main.Start()
                        End If
                    End If
                End If
            End If
            If OnlyActionList.Count = 0 Then HandOnState = 23
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' NeedUserManagerClients is declared after the ProcessLanBallance label. A resume at
            ' stage 24 or 25 therefore skips this Dim and the loop below, leaving it False, which
            ' skips the user-manager user sync.
            Dim NeedUserManagerClients As Boolean = False

            ' The user sync is needed only when the connection processes the user manager and at
            ' least one user on this router is in a group marked SyncToUserManager.
            If MT.ParentConnection.ProcessUserManager Then
                For qa = UsersOnThisTik.Count - 1 To 0 Step -1
                    If UsersOnThisTik.Item(qa).Billing.Group.SyncToUserManager Then
                        NeedUserManagerClients = True
                        Exit For
                    End If
                Next
            End If
ProcessQueueTree:
            If OnlyActionList.Count = 0 Then HandOnState = 24
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' User-manager customers and profiles are read on every run, Quick included, whether
            ' or not ProcessUserManager is set. The connection's lists are replaced with the
            ' customers' logins and the profiles' names.
            MT.TemporaryNoWriteAPIlogs = True
            MT.Send("/tool/user-manager/customer/print", True)
            MT.TemporaryNoWriteAPIlogs = False
            s = MT.ReadToEnd(False, 0, False, False)

            If Not MT.Connected Then
                Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                Exit Sub
            End If
            Dim profList = MTstackF.GetMTRI(s, Back_MT_Controller.Parent)

            MT.ParentConnection.UserManagerCustomers.Clear()
            For Each umCustomer In profList
                MT.ParentConnection.UserManagerCustomers.Add(umCustomer.Login)
            Next

            MT.TemporaryNoWriteAPIlogs = True
            MT.Send("/tool/user-manager/profile/print", True)
            MT.TemporaryNoWriteAPIlogs = False
            s = MT.ReadToEnd(False, 0, False, False)

            If Not MT.Connected Then
                Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                Exit Sub
            End If
            profList = MTstackF.GetMTRI(s, Back_MT_Controller.Parent)

            MT.ParentConnection.UserManagerProfiles.Clear()
            For Each umProfile In profList
                MT.ParentConnection.UserManagerProfiles.Add(umProfile.Name)
            Next

            ' The global customer list is rebuilt as the union of every connection's customers,
            ' without duplicates, walking connections and entries from the end. It therefore
            ' reflects each connection's lists as last read, not only this one.
            Core_Base.MyParams.UserManagerCustomers.Clear()
            For jo = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                For jj = Core_Base.MyParams.ConnectParams.Item(jo).UserManagerCustomers.Count - 1 To 0 Step -1
                    If Core_Base.MyParams.UserManagerCustomers.IndexOf(Core_Base.MyParams.ConnectParams.Item(jo).UserManagerCustomers.Item(jj)) < 0 Then
                        Core_Base.MyParams.UserManagerCustomers.Add(Core_Base.MyParams.ConnectParams.Item(jo).UserManagerCustomers.Item(jj))
                    End If
                Next
            Next

            Core_Base.MyParams.UserManagerProfiles.Clear()
            ' The global profile list always starts with an empty entry, followed by the union of
            ' all connections' profiles without duplicates.
            Core_Base.MyParams.UserManagerProfiles.Add("")
            For jo = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                For jj = Core_Base.MyParams.ConnectParams.Item(jo).UserManagerProfiles.Count - 1 To 0 Step -1
                    If Core_Base.MyParams.UserManagerProfiles.IndexOf(Core_Base.MyParams.ConnectParams.Item(jo).UserManagerProfiles.Item(jj)) < 0 Then
                        Core_Base.MyParams.UserManagerProfiles.Add(Core_Base.MyParams.ConnectParams.Item(jo).UserManagerProfiles.Item(jj))
                    End If
                Next
            Next
LoadUserManagerProfiles:
            If OnlyActionList.Count = 0 Then HandOnState = 25
            If Not MT.Connected Then
                SyncStarted = False
                conn.FirstSyncStatesEnded = True
                conn.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            If NeedUserManagerClients Then
                MT.TemporaryNoWriteAPIlogs = True
                MT.Send("/tool/user-manager/user/print", True)
                MT.TemporaryNoWriteAPIlogs = False
                s = MT.ReadToEnd(False, 0, False, False)
                If Not MT.Connected Then
                    Core_Base.WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & System.Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Exit Sub
                End If
                ' tmpA collects the IP_MAC entries matched to an existing user-manager user in
                ' this reply. The follow-up loop uses it to find entries that have no user on the
                ' router.
                Dim tmpA As New List(Of Settings.IP_MAC_Info)
                Dim UserManagerClients = MTstackF.GetMTRI(s, Back_MT_Controller.Parent)
                For Each Clint As MTRI In UserManagerClients
                    ' Only users whose comment starts with the prefix are examined. The comment is
                    ' split on '|', and one with no '|' at all is left untouched.
                    If Clint.Comment.StartsWith("MikroBILL_") Then
                        Dim SepComment As String() = Split(Clint.Comment, "|")
                        If SepComment.Length > 1 Then
                            Dim tmpA_GUID As Long = -1
                            Dim tmpA_IND As Integer = 0
                            Try
                                ' The two numeric fields are told apart by length. A third field
                                ' longer than 6 characters is taken as the short GUID and the
                                ' second as the index; otherwise the roles swap. Example: fields
                                ' '5' and '12345678' give GUID 12345678 and index 5, and so do
                                ' fields '12345678' and '5'. A non-numeric field leaves tmpA_GUID
                                ' at -1, and a comment with only two fields raises inside the Try
                                ' and does the same.
                                If IsNumeric(SepComment(2)) And IsNumeric(SepComment(1)) Then
                                    If SepComment(2).Length > 6 Then
                                        tmpA_GUID = CLng(SepComment(2))
                                        tmpA_IND = CInt(SepComment(1))
                                    Else
                                        tmpA_GUID = CLng(SepComment(1))
                                        tmpA_IND = CInt(SepComment(2))
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' Outcome for each router user. The entry falls through to NeedDisable
                            ' and is queued for removal when the comment has no usable GUID, when
                            ' the owner is found but has no IP_MAC entry for this login, or when
                            ' the owner's group no longer syncs. A GUID that matches no user of
                            ' this connection jumps to NeedEnable, and the router entry is left
                            ' alone.
                            If tmpA_GUID > -1 Then
                                Dim uFIND As Integer = -1
                                Dim NEED_IND As User = FindIndexCore.FindUSRindexFromShortGUID(tmpA_GUID, tmpA_IND, conn, uFIND)
                                If Not IsNothing(NEED_IND) Then
                                    Dim ip_Find As Integer = -1
                                    ' ip_Find is filled by FindUSRindex5 from the router user's
                                    ' name and then used as an index into NEED_IND's IP_MAC list;
                                    ' -1 means no entry matched.
                                    FindIndexCore.FindUSRindex5(Clint.UserName, Nothing, False, 0, ip_Find)
                                    If ip_Find > -1 Then
                                        Dim ACl = NEED_IND.Autorize.IP_MAC(ip_Find)
                                        tmpA.Add(ACl)
                                        ' The router ID is stored per connection GUID on the
                                        ' matched entry. For a group that no longer syncs, the ID
                                        ' is blanked before removal is queued.
                                        If NEED_IND.Billing.Group.SyncToUserManager Then
                                            ACl.SetUserManagerID(Clint.ID, MT.ParentConnection.GUID)
                                        Else
                                            ACl.SetUserManagerID("", MT.ParentConnection.GUID)
                                            GoTo NeedDisable
                                        End If
                                        Dim UID As Integer = NEED_IND.Ind
                                        ' A negative user index is written as 0 in the expected
                                        ' comment.
                                        If UID < 0 Then UID = 0

                                        Dim COMM As String
                                        ' The expected comment is the prefix, then the tariff name
                                        ' and a backslash when a tariff is named, then the client,
                                        ' the index and the short GUID separated by '|'. This is
                                        ' the layout the parsing above reads back, with the index
                                        ' second and the short GUID third.
                                        If NEED_IND.Billing.Tarif.Name.Length > 0 Then
                                            COMM = "MikroBILL_" & NEED_IND.Billing.Tarif.Name & "\" & NEED_IND.Autorize.Client & "|" & UID & "|" & NEED_IND.Autorize.ShortGUID
                                        Else
                                            COMM = "MikroBILL_" & NEED_IND.Autorize.Client & "|" & UID & "|" & NEED_IND.Autorize.ShortGUID
                                        End If

                                        ' A difference in any of the eleven compared fields queues
                                        ' a SetUserManagerRule action instead of changing the
                                        ' router directly. The fields are comment, caller ID from
                                        ' the first IP_MAC entry, e-mail, customer, disabled state
                                        ' against StatusON, the two transliterated names, IP of
                                        ' the first entry, password, login and profile.
                                        If Not Clint.Comment = COMM Or
                                        Not Core_Base.GetCallerID(NEED_IND.Autorize.IP_MAC(0)) = Clint.CallerID Or
                                        Not NEED_IND.PersonalInfo.Mail = Clint.email Or
                                        Not Clint.Customer = NEED_IND.Billing.Group.UserManagerCustomer Or
                                        Not Clint.Disabled = Not (NEED_IND.Billing.StatusON) Or
                                        Not Clint.first_name = NEED_IND.PersonalInfo.Name_Translit Or
                                        Not Clint.last_name = NEED_IND.PersonalInfo.SecondName_Translit Or
                                        Not Clint.IP_Address = NEED_IND.Autorize.IP_MAC(0).IP Or
                                        Not Clint.Pass = NEED_IND.Autorize.Pass Or
                                        Not Clint.UserName = NEED_IND.Autorize.Login Or
                                        Not Clint.ActualProfile = NEED_IND.Billing.Group.UserManagerProfile Then
                                            ' If the group's customer is not among this router's
                                            ' customers, the group is reassigned to the router's
                                            ' first customer, which changes the group for every
                                            ' user sharing it. For example, group customer 'admin'
                                            ' with router customers {'main', 'sub'} becomes
                                            ' 'main'. A router with no customers skips the update
                                            ' entirely.
                                            If MT.ParentConnection.UserManagerCustomers.IndexOf(NEED_IND.Billing.Group.UserManagerCustomer) < 0 Then
                                                If MT.ParentConnection.UserManagerCustomers.Count > 0 Then
                                                    NEED_IND.Billing.Group.UserManagerCustomer = MT.ParentConnection.UserManagerCustomers.Item(0)
                                                Else
                                                    GoTo NeedEnable
                                                End If
                                            End If
                                            Dim golset As String = ACl.GetUserManagerID(MT.ParentConnection.GUID)
                                            If golset.Length > 0 Then
                                                MT_Cntrls.DelayedActions.Add(SetUserManagerRule(ACl, golset))
                                            Else
                                                MT_Cntrls.DelayedActions.Add(SetUserManagerRule(ACl, ""))
                                            End If
                                        End If
                                        GoTo NeedEnable
                                    End If
                                Else
                                    GoTo NeedEnable
                                End If
                            End If
NeedDisable:
                            ' The removal is built as API words through Core_Base.ReturnWithLen,
                            ' ending with a null character. It is added to DelayedActions to be
                            ' sent later, not immediately.
                            Dim bb As New System.Text.StringBuilder
                            bb.Append(Core_Base.ReturnWithLen("/tool/user-manager/user/remove"))
                            bb.Append(Core_Base.ReturnWithLen("=numbers=" & Clint.ID) & vbNullChar)
                            MT_Cntrls.DelayedActions.Add(bb)
NeedEnable:
                        End If
                    End If
                Next
                For Each uss2 In UsersOnThisTik
                    If uss2.Billing.Group.SyncToUserManager Then
                        For g = uss2.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim ACl = uss2.Autorize.IP_MAC(g)
                            If tmpA.IndexOf(ACl) < 0 Then ACl.SetUserManagerID("", MT.ParentConnection.GUID)
                            Dim Id As String = ""
                            Id = ACl.GetUserManagerID(MT.ParentConnection.GUID)
                            If String.IsNullOrEmpty(Id) And ACl.IP.Length > 6 And Not ACl.IP.Contains("/") Then
                                MT_Cntrls.DelayedActions.Add(SetUserManagerRule(ACl, ""))
                            End If
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            ' An exception from anywhere in the staged or targeted work is logged and then falls
            ' through to NegativeHands, so the next call starts from the top rather than resuming.
            Core_Base.ErrorToLog(ex, "", True, False, False)
        End Try
NegativeHands:
        ' Reached after a complete staged run, after the targeted actions, or after a caught
        ' exception. HandOnState -1 matches no resume case. Unlike the early-abort exits,
        ' SyncStarted is not cleared here.
        HandOnState = -1
        conn.FirstSyncStatesEnded = True
        conn.FirstSyncProcessed = True
        Back_MT_Controller.Parent.NeedToSync = False
    End Sub
End Class
End Namespace
