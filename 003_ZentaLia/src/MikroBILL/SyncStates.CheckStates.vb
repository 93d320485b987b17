' Synchronises one router's state with the billing data in a single long pass. It reads
' interfaces, DHCP servers, PPP profiles and secrets, firewall filters, ARP, queues, addresses,
' pools, address lists, hotspot sessions and user-manager records over the router API, then hands
' each set to the matching Process/Check routine or queues add, change and remove actions. When
' OnlyActionList holds entries, only those partial actions run, front to back, and the full pass
' is skipped. Otherwise the pass is split by labels L1 to L25, and the number of the label reached
' is saved in HandOnState, so a call that left early is resumed at that section on the next call.
' Connection and error checks between sections clear SyncStarted and NeedToSync and mark the
' connection's first sync as done before returning, while a loss found right after a read only
' logs it and returns.
Imports System.Text
Imports System.Threading    'подключаем пространство имён System.Threading

Namespace ZentaLia
Partial Class SyncStates

    ''' <summary>
    ''' tmp_UsersArray is the full user set. It is filtered into UsersOnThisTik for the per-router
    ''' checks, yet SetMTLimits, Check_SFQ_and_PFIFO_types, CheckACL, CheckAllPPP, ProcessAdrLists,
    ''' ProcessDHCP and the interface renames still receive or walk the whole array. Every ending
    ''' that reaches L_outp, including the partial-action path and any exception caught by the outer
    ''' Try, sets HandOnState to -1 and marks the first sync of this connection as finished.
    ''' </summary>
    Public Sub CheckStates(ByVal tmp_UsersArray As List(Of User))
        Dim tmp_sb As New List(Of StringBuilder)

        ' Connection settings for this router. They carry the per-router switches (UseFirewall,
        ' ProcessPPP2, ReadIPFromDHCP and others) and the lists this method rebuilds, such as
        ' Pools, PPPprofiles, DHCP_Servers, InterfacesList and InterfaceBallance.
        Dim ts As Settings.Connection = Back_MT_Controller.Parent.MyConnection
        Dim BackObj As MikroTikObjects = Back_MT_Controller.Parent

        ' Set only after the interface table is read and parsed in the full pass. The
        ' interface-balance step after L8 and ProcessLanBallance at L21 need it. A call resumed at
        ' any label jumps past that read, so it stays False then.
        Dim InterInfoLoaded As Boolean = False

        ' Raw reply lines from the router reads. Each is filled in an early section and parsed in
        ' a later one: DHCP after L9, profiles at L10, secrets at L11 and firewall at L12. A
        ' resumed call that jumps past the filling section therefore works with an empty list.
        Dim InterfacesList As New List(Of String)
        Dim InterfacesListRouterOS As New List(Of MTRI)

        Dim LanListUP As New List(Of String)
        Dim OutDHCPList As New List(Of String)
        Dim OutPPPList As New List(Of String)
        Dim OutPPPSecretList As New List(Of String)
        Dim OutFirewallList As New List(Of String)

        ' TempList receives the firewall filter rules parsed at L12 for ProcessFireWall at L13.
        ' MT_Addresses holds the address-list entries read at L15 for RefAdrLists and
        ' ProcessAdrLists.
        Dim TempList As New List(Of MTRI)
        Dim MT_Addresses As New List(Of MTRI)

        ' Collects the NameUP value of every configured LAN list, walking from the last entry to
        ' the first, so LanListUP is in reverse order. An empty result makes both address-list
        ' partial actions and the address-list read do nothing useful.
        For i As Integer = Core_Base.MyParams.LansList.Count - 1 To 0 Step -1
            LanListUP.Add(Core_Base.MyParams.LansList(i).NameUP)
        Next
        ' Without connection settings the method returns before touching any sync flag or
        ' HandOnState.
        If IsNothing(ts) Then
            Exit Sub
        End If

        Try
            Try ' Обновляется список пользователей, которые относятся к данном устройству
                ' чтобы проверки и прочие действия производились только с этими пользователями.
                UsersOnThisTik.Clear()
                ' The reverse walk leaves UsersOnThisTik in the opposite order of tmp_UsersArray.
                ' LinkedToTik3 decides membership for this connection, and a user it rejects is
                ' left out of every per-router check below.
                For ui As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                    Dim U As User = tmp_UsersArray(ui)
                    If U.Billing.LinkedToTik3(ts, False) Then UsersOnThisTik.Add(U)
                Next
            Catch ex As Exception
                Core_Base.ErrorToLog(ex, "", False, False, False)
                ' This reset recurs at the abort points below. SyncStarted is cleared, the
                ' connection's first-sync flags are set as if the sync had ended, and NeedToSync
                ' on the parent is cleared, so the cycle counts as finished. HandOnState is left
                ' as it is, which lets the next call resume at the last label reached.
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try

            Dim str As List(Of String) = New List(Of String)
            ' Names of simple queues that don't start with "MikroBILL_". It replaces
            ' ts.NoBillSimpleQueue after the simple-queue read, both in the partial queue action
            ' and in the full pass.
            Dim InputList As List(Of String) = New List(Of String)

            ' Filled with NameIntHash of each vlan interface in the interface-balance step. The
            ' server address list at L10 leaves out addresses whose interface-name hash is in it.
            Dim lanIndex As New List(Of Integer)
            Dim MT As MikroTik = BackObj.MTik
            ' Cleared so that the ErrText.Length checks between sections react only to errors
            ' recorded during this call.
            MT.ErrText = ""

            ' Partial mode. Each queued SyncActions value is handled from the head, and the head
            ' is removed only after its case finishes. If the connection drops inside a case, the
            ' method returns with that action still at the head, so it runs again on the next
            ' call. After the loop the full pass is skipped through L_outp.
            If OnlyActionList.Count > 0 Then
                Do Until OnlyActionList.Count = 0
                    Select Case OnlyActionList(0)
                        Case SyncActions.OnlyQueueTree

                            ' API logging is muted only around Send. The reply is read after the
                            ' lock is released and logging is back on.
                            MT.TemporaryNoWriteAPIlogs = True
                            SyncLock MT.NetworkLock
                                MT.Send("/queue/type/print", True)
                            End SyncLock
                            MT.TemporaryNoWriteAPIlogs = False

                            ' The queue-type reply is placed in QueueRAW_Global before
                            ' ProcessQueueTree and Check_SFQ_and_PFIFO_types are called, so both
                            ' run while it holds this fresh reply.
                            str = MT.ReadToEnd(False, 0, False, False)
                            If MT.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                Exit Sub
                            End If
                            ' The list is cleared before filling it here and again at the end
                            ' of this action. The full pass also clears it before filling it.
                            QueueRAW_Global.Clear()
                            QueueRAW_Global.AddRange(str)
                            ProcessQueueTree(MT, ts, BackObj)

                            Check_SFQ_and_PFIFO_types(ts, MT, tmp_UsersArray)

                            If ts.UseSimpleQueues Then
                                MT.TemporaryNoWriteAPIlogs = True
                                ' The print command and its =stats= word are sent in two calls
                                ' inside one lock, so no other sender can put words between them.
                                ' Only the last call passes True.
                                SyncLock MT.NetworkLock
                                    MT.Send("/queue/simple/print", False)
                                    MT.Send("=stats=", True)
                                End SyncLock
                                MT.TemporaryNoWriteAPIlogs = False
                                Dim MTRI_NoBillUserList As New List(Of MTRI)
                                Dim str_cons As List(Of String) = MT.ReadToEnd(False, 0, False, False)
                                If MT.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                                ' Every simple queue is parsed and passed to SetMTLimits, while
                                ' only those whose name lacks the "MikroBILL_" prefix are
                                ' collected as foreign queues. Example: queues "MikroBILL_42" and
                                ' "office" give InputList = {"office"}.
                                For Each [cStr] As String In str_cons
                                    Dim Ri As MTRI = MTstackF.FindParams_SimpleQueue([cStr], Back_MT_Controller.Parent)
                                    If Not Ri.Name.StartsWith("MikroBILL_") Then
                                        InputList.Add(Ri.Name)
                                    End If
                                    MTRI_NoBillUserList.Add(Ri)
                                Next
                                SetMTLimits(UsersOnThisTik, MTRI_NoBillUserList, ts, tmp_UsersArray, BackObj)
                            End If
                            QueueRAW_Global.Clear()

                            ' Replaced even when simple queues are off. InputList is then empty,
                            ' so the router's foreign-queue list becomes empty.
                            ts.NoBillSimpleQueue.Clear()
                            ts.NoBillSimpleQueue.AddRange(InputList)
                        Case SyncActions.OnlyFirewallFilters
                            ' Unlike the full pass, which reads the filter table whenever Quick is
                            ' False, this partial action reads and processes it only when
                            ' UseFirewall is set.
                            If ts.UseFirewall Then
                                MT.TemporaryNoWriteAPIlogs = True
                                SyncLock MT.NetworkLock
                                    MT.Send("/ip/firewall/filter/print", True)
                                End SyncLock
                                MT.TemporaryNoWriteAPIlogs = False
                                Dim MT_FwList1 As List(Of String) = MT.ReadToEnd(False, 0, False, False)
                                If MT.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                                ' Parsed with GetMTRI and handed to ProcessFireWall, the same two
                                ' steps the full pass does at L12 and L13.
                                Dim SS As List(Of MTRI) = GetMTRI(MT_FwList1, Back_MT_Controller.Parent)
                                ProcessFireWall(SS, MT, ts)
                            End If
                        Case SyncActions.OnlyNAT
                            ' NAT and pools are handled entirely by ProcessNAT and ProcessPools,
                            ' so no reply is fetched in this method for them.
                            ProcessNAT(MT, ts)
                        Case SyncActions.OnlyPools
                            ProcessPools(MT, ts)
                        Case SyncActions.OnlyAdrList
                            ' Both address-list actions read the lists of the configured LANs and
                            ' refresh them with RefAdrLists. Only OnlyAdrList also runs
                            ' ProcessAdrLists on the same entries. With no LAN lists configured
                            ' nothing is read.
                            If LanListUP.Count > 0 Then
                                ' Чтение списка адресов
                                Dim Sp As List(Of MTRI) = ReadAdrLists(MT, LanListUP, BackObj, Quick)

                                ' проверка соединения обязательна после операция чтения из Микротика
                                If MT.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                                RefAdrLists(BackObj, MT, Sp, ts)
                                ProcessAdrLists(BackObj, MT, Sp, ts, tmp_UsersArray)

                                Sp.Clear()
                                Sp = Nothing
                            End If
                        Case SyncActions.OnlyLansLists
                            If LanListUP.Count > 0 Then
                                Dim Sp1 As List(Of MTRI) = ReadAdrLists(MT, LanListUP, BackObj, Quick)

                                ' проверка соединения обязательна после операция чтения из Микротика
                                If MT.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                                    Exit Sub
                                End If
                                RefAdrLists(BackObj, MT, Sp1, ts)

                                Sp1.Clear()
                                Sp1 = Nothing
                            End If
                    End Select
                    ' Reached only when a case completes without returning. A value that matches
                    ' no case falls through Select Case and is simply dropped.
                    OnlyActionList.RemoveAt(0)
                Loop
                ' Leaves the partial run without the full pass, and L_outp then sets HandOnState
                ' to -1.
                GoTo L_outp

                ' ЕСЛИ МЫ ВСЁ-ТАКИ ВЫШЛИ ИЗ ВОЗОБНОВЛЯЕМОЙ ЧАСТИ ?
            ElseIf HandOnState > 0 Then
                ' переход на необходимую секцию
                Select Case HandOnState
                    ' Resume point. HandOnState holds the number of the last label reached by an
                    ' earlier full pass that returned early, and the jump restarts that section.
                    ' Everything before the label is skipped: the interface read, the settings
                    ' snapshot, the version check and the NO_SYNC tests. Locals set there keep
                    ' their initial values. A value above 25 matches no case, and the pass starts
                    ' from the top.
                    Case 1
                        GoTo L1
                    Case 2
                        GoTo L2
                    Case 3
                        GoTo L3
                    Case 4
                        GoTo L4
                    Case 5
                        GoTo L5
                    Case 6
                        GoTo L6
                    Case 7
                        GoTo L7
                    Case 8
                        GoTo L8
                    Case 9
                        GoTo L9
                    Case 10
                        GoTo L10
                    Case 11
                        GoTo L11
                    Case 12
                        GoTo L12
                    Case 13
                        GoTo L13
                    Case 14
                        GoTo L14
                    Case 15
                        GoTo L15
                    Case 16
                        GoTo L16
                    Case 17
                        GoTo L17
                    Case 18
                        GoTo L18
                    Case 19
                        GoTo L19
                    Case 20
                        GoTo L20
                    Case 21
                        GoTo L21
                    Case 22
                        GoTo L22
                    Case 23
                        GoTo L23
                    Case 24
                        GoTo L24
                    Case 25
                        GoTo L25
                End Select
            End If
            ' First check of the full pass. With no live connection the cycle is reported finished
            ' without reading anything.
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            Try
                ' A zero value means the source is not chosen yet. It is set to 1 from the API
                ' version and stays 0 otherwise. Examples: 6.9 and 6.48 pass major >= 6 and minor
                ' >= 9. 7.0 and 7.1 fail the minor test but pass major > 6. 6.8 fails both and
                ' stays 0. A missing version also leaves it 0.
                If ts.GetTrafficAndSpeedFrom = 0 Then
                    If Not IsNothing(BackObj.MTik.Ver) Then
                        If BackObj.MTik.Ver.MajorVer >= 6 And BackObj.MTik.Ver.MinorVer >= 9 Then
                            ts.GetTrafficAndSpeedFrom = 1
                        Else
                            If BackObj.MTik.Ver.MajorVer > 6 Then
                                ts.GetTrafficAndSpeedFrom = 1
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' If the version check throws, the source is forced to 1 before the error is
                ' logged. The inner Try keeps a failure of that assignment from escaping.
                Try
                    ts.GetTrafficAndSpeedFrom = 1
                Catch exx As Exception

                End Try
                ErrorToLog(ex, "", False, False, False)
            End Try


            ' NO_SYNC and TemporaryNoSyncStates both end the cycle before any read, with the same
            ' reset as a lost connection.
            If NO_SYNC Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            If TemporaryNoSyncStates Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If


            ' Also stops when the API client has recorded an error text since it was cleared near
            ' the start of this call.
            If MT.Connected = False Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' JobLast and JobTime time the steps. JobTime is set to the seconds elapsed since
            ' JobLast, and JobLast is moved to Now after a measured step.
            Dim JobLast As DateTime = Now
            Dim JobTime As Single

            '=================СИНХРОНИЗАЦИЯ С БИЛЛИНГА ПРОИСХОДИТ ЗДЕСЬ=============== 

            Dim s5 As New List(Of String)

            ' Stamped when the full pass starts its reads, not when it ends. It is stamped on
            ' every call that gets this far, even if the pass later aborts.
            Core_Base.MyParams.LastRefStates = Now

            Dim UseFirewall As Boolean = ts.UseFirewall
            Dim CreateNATrules As Boolean = ts.CreateNATrules

            ' Read once into a local, so a change of the setting during the pass applies from the
            ' next pass. A resumed call jumps past this line, which leaves it False, so ARP is not
            ' read at L5 then.
            Dim ReadARPFromList As Boolean = ts.ReadARPFromList


            ' –----------------------------------------------------------------------------


            If OnlyActionList.Count = 0 Then HandOnState = 0

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If


            ' –--------------Чтение интерфейсов-------------------
            Try
                ' The interface table is read in full. Its parsed form feeds the interface-balance
                ' step after L8, the vlan index and ProcessLanBallance at L21.
                MT.ErrText = ""
                MT.TemporaryNoWriteAPIlogs = True
                SyncLock MT.NetworkLock
                    MT.Send("/interface/print", True)
                End SyncLock
                MT.TemporaryNoWriteAPIlogs = False

                InterfacesList = MT.ReadToEnd(False, 0, False, False)
                If MT.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If

                InterfacesListRouterOS = GetMTRI(InterfacesList, Back_MT_Controller.Parent)

                InterInfoLoaded = True
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            If MT.Connected = False Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

L1:
            ' Each label records its own number in HandOnState before its section runs. An early
            ' return from inside the section therefore resumes at its start on the next call and
            ' repeats its reads. The guard on OnlyActionList stops the saved position from
            ' advancing if actions get queued during the pass.
            If OnlyActionList.Count = 0 Then HandOnState = 1
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' ================ЧТЕНИЕ DHCP СЕРВЕРА=================
            If ts.ReadIPFromDHCP Then

                ' DHCP server records are read only when IPs are taken from DHCP. The raw lines
                ' are parsed after L9 into ts.DHCP_Servers.
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ip/dhcp-server/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False

                    OutDHCPList = MT.ReadToEnd(False, 0, False, False)
                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If MT.Connected = False Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If

L2:
            If OnlyActionList.Count = 0 Then HandOnState = 2
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' -------------Чтение всех профилей ppp--------------
            If Not Quick Then
                ' Skipped in Quick mode or when PPP processing is off. The lines are parsed at L10
                ' into ts.PPPprofiles and ts.PPPprofilesWithPool.
                If ts.ProcessPPP2 Then
                    Try
                        MT.ErrText = ""
                        MT.TemporaryNoWriteAPIlogs = True
                        SyncLock MT.NetworkLock
                            MT.Send("/ppp/profile/print", True)
                        End SyncLock
                        MT.TemporaryNoWriteAPIlogs = False

                        OutPPPList = MT.ReadToEnd(False, 0, False, False)
                        If MT.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                        ts.FirstSyncStatesEnded = True
                        ts.FirstSyncProcessed = True
                        Back_MT_Controller.Parent.NeedToSync = False
                        SyncStarted = False
                        Exit Sub
                    End Try
                    If MT.Connected = False Or MT.ErrText.Length > 0 Then
                        SyncStarted = False
                        ts.FirstSyncStatesEnded = True
                        ts.FirstSyncProcessed = True
                        Back_MT_Controller.Parent.NeedToSync = False
                        Exit Sub
                    End If
                End If
            End If
            If MT.Connected = False Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

L3:
            If OnlyActionList.Count = 0 Then HandOnState = 3

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Unlike profiles, secrets are read in Quick mode too. CheckAllPPP at L11 runs on
            ' every pass and gets an empty list when PPP processing is off.
            If ts.ProcessPPP2 Then

                ' --------------------Чтение secret ppp-----------------
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ppp/secret/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False

                    OutPPPSecretList = MT.ReadToEnd(False, 0, False, False)
                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If MT.Connected = False Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
L4:
            If OnlyActionList.Count = 0 Then HandOnState = 4

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' The filter table is read whenever Quick is False, whatever UseFirewall says. In
            ' Quick mode OutFirewallList stays empty and ProcessFireWall at L13 gets an empty rule
            ' list.
            If Not Quick Then
                ' чтение firewall filter
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ip/firewall/filter/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False

                    OutFirewallList = MT.ReadToEnd(False, 0, False, False)
                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                If MT.Connected = False Or MT.ErrText.Length > 0 Then
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
            '---------------Читаем arp-------------------------
L5:
            If OnlyActionList.Count = 0 Then HandOnState = 5

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            Dim MTARPList As New List(Of MTRI)
            If ReadARPFromList Then
                Try
                    MT.ErrText = ""
                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        ' The .proplist word limits each ARP reply to id, address, MAC address,
                        ' interface, dynamic flag and comment.
                        MT.Send("/ip/arp/print", False)
                        MT.Send("=.proplist=.id,address,mac-address,interface,dynamic,comment", True)

                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False


                    Dim r As List(Of String) = MT.ReadToEnd(False, 0, False, False)
                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If

                    For Each MS As String In r
                        MTARPList.Add(MTstackF.FindParams_ARP_Full(MS, Back_MT_Controller.Parent))
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End Try
                ' ProcessARP's result only selects an empty branch, so a False result doesn't stop
                ' the pass.
                If ProcessARP(MTARPList, MT, ts) = False Then
                    ' считалось, но не произошла его обработка
                End If
            End If
            If MT.Connected = False Or MT.ErrText.Length > 0 Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

L6:
            If OnlyActionList.Count = 0 Then HandOnState = 6

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' чтение очередей полное с начала -------------------------
            Try
                ' Queue read of the full pass. QueueRAW_Global is refilled with the queue types
                ' and, unlike the partial action, not cleared afterwards. It still holds this
                ' reply when ProcessQueueTree runs at L22.
                MT.TemporaryNoWriteAPIlogs = True
                SyncLock MT.NetworkLock
                    MT.Send("/queue/type/print", True)
                End SyncLock
                MT.TemporaryNoWriteAPIlogs = False

                str = MT.ReadToEnd(False, 0, False, False)

                If MT.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' очищаем от старых данных
            QueueRAW_Global.Clear()
            ' и  добавляется новых
            QueueRAW_Global.AddRange(str)

            ' Runs before the simple-queue read and CheckACL, with the fresh queue types already
            ' in QueueRAW_Global.
            Check_SFQ_and_PFIFO_types(ts, MT, tmp_UsersArray)
            JobTime = CSng((Now - JobLast).TotalSeconds)
            JobLast = Now
            '---------------Читаем simplequeues-------------------------------
            If Quick = False Then
                ' In Quick mode simple queues are not read, and ts.NoBillSimpleQueue keeps its
                ' previous contents.
                If ts.UseSimpleQueues Then

                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/queue/simple/print", False)
                        MT.Send("=stats=", True)

                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False

                    Dim MTRI_NoBillUserList As New List(Of MTRI)
                    Dim str_cons As List(Of String) = MT.ReadToEnd(False, 0, False, False)

                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If

                    JobTime = CSng((Now - JobLast).TotalSeconds)

                    For Each [cStr] As String In str_cons
                        Dim Ri As MTRI = MTstackF.FindParams_SimpleQueue([cStr], Back_MT_Controller.Parent)
                        If Not Ri.Name.StartsWith("MikroBILL_") Then
                            InputList.Add(Ri.Name)
                        End If
                        MTRI_NoBillUserList.Add(Ri)
                    Next
                    SetMTLimits(UsersOnThisTik, MTRI_NoBillUserList, ts, tmp_UsersArray, BackObj)

                    ts.NoBillSimpleQueue.Clear()
                    ts.NoBillSimpleQueue.AddRange(InputList)
                End If
            End If

            JobTime = CSng((Now - JobLast).TotalSeconds)
            JobLast = Now
            JobTime = CSng((Now - JobLast).TotalSeconds)
            JobLast = Now

            ' CheckACL runs on every pass, Quick or not, with the whole user array.
            CheckACL(MT, ts, tmp_UsersArray)
            JobTime = CSng((Now - JobLast).TotalSeconds)
            JobLast = Now

L7:
            If OnlyActionList.Count = 0 Then HandOnState = 7

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            JobTime = CSng((Now - JobLast).TotalSeconds)
L8:
            If OnlyActionList.Count = 0 Then HandOnState = 8

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' JobLast restarts here, so the measurement taken just before CheckHotSpot covers the
            ' address read, the interface balance and the interface IP steps.
            JobLast = Now

            '-------------проверка соответствия маршрутов--------------------
            Dim routs As New List(Of String)
            Try
                MT.TemporaryNoWriteAPIlogs = True
                SyncLock MT.NetworkLock
                    ' The /ip/address reply goes into AdrS, which is not a local. It is used after
                    ' L9, at L10 and at L21. On a call resumed past this section those steps use
                    ' the addresses left from an earlier call.
                    MT.Send("/ip/address/print", True)
                End SyncLock
                MT.TemporaryNoWriteAPIlogs = False

                routs = MT.ReadToEnd(False, 0, False, False)
                If MT.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                AdrS = GetMTRI(routs, Back_MT_Controller.Parent)
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try
            If TESTBALANCE Then
            End If
            ' Проверка наличия PPP интерфейса в балансах.

            Dim NeedToUpdate_ZoneBallance As Boolean = False

            ' Пометка на удаление несуществующих интерфейсов из балансов
            If Quick = False Then
                ' Names of router interfaces kept for the balance. After this step they become
                ' ts.InterfacesList when at least one name was kept.
                Dim interfaces_templist As New List(Of String)

                Dim NewMTInterList_Balance As New List(Of InterfaceBallanceInfo)
                ' Names of disabled router interfaces. A balance entry whose interface is listed
                ' here is hidden below.
                Dim Disabled_ZoneListUP As New List(Of String)
                If InterInfoLoaded Then
                    Try
                        For Each miRI As MTRI In InterfacesListRouterOS
                            ' Names of one character or less are skipped. Names starting with "<"
                            ' are kept only when the interface type contains "-out". Example:
                            ' "<pppoe-a>" of type "pppoe-in" is dropped, the same name of type
                            ' "pppoe-out" is kept, and "ether1" is kept.
                            If miRI.Name.Length > 1 Then
                                If Not miRI.Name.StartsWith("<") Or miRI.Type.Contains("-out") Then
                                    interfaces_templist.Add(miRI.Name)
                                    If miRI.Disabled Then Disabled_ZoneListUP.Add(miRI.Name)
                                    ' Vlan interfaces are recorded by NameIntHash so that their
                                    ' addresses can be left out of ServerIPList at L10.
                                    If miRI.Type = "vlan" Then lanIndex.Add(miRI.NameIntHash)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    Try
                        ' Walks backwards so that RemoveAt leaves the entries still to visit at
                        ' their indices. A removal also marks the zone balance as changed.
                        For t As Integer = interfaces_templist.Count - 1 To 0 Step -1
                            Dim exists As Boolean = False
                            For Each miRI As MTRI In InterfacesListRouterOS
                                If miRI.Name = interfaces_templist(t) Then
                                    exists = True
                                    Exit For
                                End If
                            Next
                            If Not exists Then
                                NeedToUpdate_ZoneBallance = True
                                interfaces_templist.RemoveAt(t)
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                End If

                ' CheckPPPSrv runs between reading the interface list and reconciling the balance
                ' entries, and only when Quick is False.
                CheckPPPSrv(MT, ts)

                Try

                    Dim interfaceDeleted As Boolean = False
                    ' пометка на удаление из базы 
                    For x As Integer = ts.InterfaceBallance.Count - 1 To 0 Step -1
                        If interfaces_templist.IndexOf(ts.InterfaceBallance(x).InterfaceName) < 0 Then
                            ' если интерфейса нету в списке интерфейсов, то удаляем из баланс-массива
                            If ts.InterfaceBallance(x).IsVisible Then NeedToUpdate_ZoneBallance = True
                            ts.InterfaceBallance(x).IsVisible = False
                            ' SQL is queued through AddToSQLStack rather than run here. The name
                            ' goes through EscapeString, and the router is identified by ts.GUID.
                            AddToSQLStack($"DELETE FROM `interfaces` WHERE `router` = {ts.GUID} AND `name` = '{EscapeString(ts.InterfaceBallance(x).InterfaceName)}';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            interfaceDeleted = True
                        End If
                    Next

                    ' A balance entry survives this loop only when a router interface has its name,
                    ' ignoring letter case, and that interface is enabled. A disabled or missing interface
                    ' hides the entry and queues the deletion of its database row on every cycle.
                    For x As Integer = ts.InterfaceBallance.Count - 1 To 0 Step -1
                        For y As Integer = 0 To interfaces_templist.Count - 1
                            If String.Equals(ts.InterfaceBallance(x).InterfaceName, interfaces_templist(y), StringComparison.OrdinalIgnoreCase) Then

                                ' Case-only rename, e.g. balance "Ether1" against router "ether1".
                                ' The router spelling replaces the old one in each user's balance
                                ' link for this router, in tariff OutInterface, OutInterface2 and
                                ' DefInterface, in group DefInterface and OutInterface2, and in
                                ' the balance entry itself. Together with the loops before and
                                ' after, the stack receives a DELETE for "Ether1" and an INSERT
                                ' for "ether1".
                                If ts.InterfaceBallance(x).InterfaceName <> interfaces_templist(y) Then ' сравнение должно быть обязательно с учётом регистра. RouterOS не позволяет давать интерфейсам,
                                    ' названия которые отличаются регистром букв.
                                    ' Заменяем значения интерфейсов в балансах пользователей
                                    For i As Integer = tmp_UsersArray.Count - 1 To 0 Step -1
                                        Dim U As User = tmp_UsersArray(i)
                                        Dim LanName2 As String = U.Billing.GetLanFromBallance(ts.GUID)

                                        ' Only users whose lan for this router equals the old name
                                        ' are relinked to the new spelling.
                                        If LanName2 = ts.InterfaceBallance(x).InterfaceName Then
                                            U.Billing.AddLanFromBallance(ts.GUID, interfaces_templist(y))
                                        End If
                                    Next
                                    ' ===================================================
                                    ' Заменяются значения интерфейсов в тарифах
                                    For i As Integer = MyParams.Tarifs.Count - 1 To 0 Step -1
                                        If MyParams.Tarifs(i).OutInterface = ts.InterfaceBallance(x).InterfaceName Then MyParams.Tarifs(i).OutInterface = interfaces_templist(y)
                                        If MyParams.Tarifs(i).OutInterface2 = ts.InterfaceBallance(x).InterfaceName Then MyParams.Tarifs(i).OutInterface2 = interfaces_templist(y)
                                        If MyParams.Tarifs(i).DefInterface = ts.InterfaceBallance(x).InterfaceName Then MyParams.Tarifs(i).DefInterface = interfaces_templist(y)
                                    Next
                                    ' ====================================================
                                    ' Замена значений интерфейсов в группах
                                    For i As Integer = MyParams.Groups.Count - 1 To 0 Step -1
                                        If MyParams.Groups(i).DefInterface = ts.InterfaceBallance(x).InterfaceName Then MyParams.Groups(i).DefInterface = interfaces_templist(y)
                                        If MyParams.Groups(i).OutInterface2 = ts.InterfaceBallance(x).InterfaceName Then MyParams.Groups(i).OutInterface2 = interfaces_templist(y)
                                    Next
                                    If ts.InterfaceBallance(x).InterfaceName <> interfaces_templist(y) Then NeedToUpdate_ZoneBallance = True
                                    ts.InterfaceBallance(x).InterfaceName = interfaces_templist(y)
                                End If

                                ' An enabled match keeps the entry as it is and jumps to the next
                                ' entry. A disabled match or no match at all falls through to the
                                ' hiding code below.
                                If Disabled_ZoneListUP.IndexOf(interfaces_templist(y)) = -1 Then GoTo lNextBallance
                            Else
                                If Disabled_ZoneListUP.IndexOf(interfaces_templist(y)) = -1 Then GoTo lNextBallance
                            End If
                        Next
                        If ts.InterfaceBallance(x).IsVisible Then NeedToUpdate_ZoneBallance = True
                        ts.InterfaceBallance(x).IsVisible = False
                        AddToSQLStack($"DELETE FROM `interfaces` WHERE `router` = {ts.GUID} AND `name` = '{EscapeString(ts.InterfaceBallance(x).InterfaceName)}';", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
lNextBallance:
                    Next

                    '=========================================================
                    ' Програмное восстановление видимости интерфейса объявленного и видимого на Микротике
                    For Ui As Integer = 0 To interfaces_templist.Count - 1

                        ' Third pass, from the router side. Each kept interface either matches a
                        ' balance entry by exact name, or falls through to create a new one. A
                        ' matched entry has its visibility restored with an INSERT when enabled,
                        ' and its Address refreshed from AdrS.
                        For Ji As Integer = 0 To ts.InterfaceBallance.Count - 1
                            If ts.InterfaceBallance(Ji).InterfaceName = interfaces_templist(Ui) Then

                                ' Only enabled interfaces get visibility back, so a disabled one
                                ' hidden in the loop above stays hidden.
                                If Disabled_ZoneListUP.IndexOf(interfaces_templist(Ui)) = -1 Then
                                    If Not ts.InterfaceBallance(Ji).IsVisible Then
                                        ts.InterfaceBallance(Ji).IsVisible = True
                                        AddToSQLStack($"INSERT INTO `interfaces` (`name`,`router`) VALUES('{EscapeString(interfaces_templist(Ui))}',{ts.GUID});", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                End If

                                ' Проверка корректности IP адреса в заметке интерфейса.
                                Dim esss As String = GetInterfaceAddress(ts.InterfaceBallance(Ji).InterfaceName, AdrS)
                                ts.InterfaceBallance(Ji).Address = esss
                                GoTo lIp
                            End If
                        Next

                        ' Блок для найденного интерфейса на роутере, но ранее не зарегистрированного в базе данных.
                        Dim NewInterfaceInBalance1 As New InterfaceBallanceInfo(interfaces_templist(Ui), 0, 0, 0, False, Disabled_ZoneListUP.IndexOf(interfaces_templist(Ui)) = -1, New User.TimeBillingInfo(New Single(-1, -1) {}, New Single(-1, -1) {}, New Single(-1, -1) {}, New String(-1, -1) {}, New String(-1) {}, New Boolean(-1, -1) {}, New Boolean(-1, -1) {}), False, 0, "", 0, ts)
                        ' The entry created just above has time-billing info built from empty
                        ' arrays and receives the interface's enabled state. Its address is looked
                        ' up in AdrS, and an INSERT is queued whether or not the interface is
                        ' enabled.
                        Dim IP As String = GetInterfaceAddress(interfaces_templist(Ui), AdrS)
                        NewInterfaceInBalance1.Address = IP

                        ts.InterfaceBallance.Add(NewInterfaceInBalance1)

                        AddToSQLStack($"INSERT INTO `interfaces` (`name`,`router`) VALUES('{EscapeString(interfaces_templist(Ui))}',{ts.GUID});", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        NeedToUpdate_ZoneBallance = True

lIp:
                    Next
                    ' The router's interface list is replaced only when at least one name was
                    ' kept, so an empty result leaves the previous list.
                    If interfaces_templist.Count > 0 Then
                        ts.InterfacesList.Clear()
                        ts.InterfacesList = interfaces_templist
                    End If

                    ' A change to the balance requests a resend of the router list, but only when
                    ' SVCc is set.
                    If NeedToUpdate_ZoneBallance Then
                        If Not IsNothing(SVCc) Then NeedToResend_MikroTiks = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            End If
L9:
            If OnlyActionList.Count = 0 Then HandOnState = 9

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' убираем из список адресов в микротике бесполезные ссылки
            Try

                ' Interface IP management runs only when some group or client service has
                ' SetInterfaceIP. Otherwise router addresses are left alone in this step.
                Dim needTocheckServers As Boolean = False
                For Each g As Settings.GroupInfo In MyParams.Groups
                    If g.SetInterfaceIP Then
                        needTocheckServers = True
                        Exit For
                    End If
                Next
                If Not needTocheckServers Then
                    For Each sv As Settings.CustomServiceInfo In MyParams.ClientServices
                        If sv.SetInterfaceIP Then
                            needTocheckServers = True
                            Exit For
                        End If
                    Next
                End If

                If needTocheckServers Then

                    For u2 As Integer = 0 To UsersOnThisTik.Count - 1
                        Dim U As User = UsersOnThisTik(u2)

                        If U.Billing.NeedToSetInterfaceIP Then
                            ' Each IP of a user needing interface IPs starts the matching as not
                            ' found. The router address loop below marks the ones it matches.
                            For Ip2 As Integer = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                Dim IP As Settings.IP_MAC_Info = U.Autorize.IP_MAC(Ip2)
                                IP.FindedToInterface = False
                            Next
                        End If
                    Next

                    For Each MtR As MTRI In AdrS
                        ' Проверяются записи содержащие #UserAccount(номер аккаунта), если аккаунт удалён
                        ' То Удаляется соотв. адрес
                        Dim CommParams() As String = Split(MtR.Comment, "|")
                        Try
                            ' GetStartIndex yields the server index in element 0 and the account
                            ' short GUID in element 1, taken from the address comment.
                            Dim ShortGuid As Long() = GetStartIndex(MtR.Comment)
                            Dim useraccount As Long = ShortGuid(1)
                            Dim srvInd As Integer = ShortGuid(0)
                            Dim arrInd As Integer = -1
                            Dim U As User = FindIndexCore.FindUSRindexFromShortGUID(useraccount, srvInd, ts, arrInd)
                            ' An address whose comment doesn't lead to a user is removed only when
                            ' it carries the "MikroBILL_" prefix. Other such addresses are left
                            ' untouched.
                            If IsNothing(U) Then
                                If MtR.Comment.StartsWith("MikroBILL_") Then
                                    ' Сюда попадают адреса, если сервер с записью был деактивирован
                                    GoTo Lbl_RemovingIpFromAdrList
                                Else
                                    Continue For
                                End If
                            End If
                            Dim IPm As Settings.IP_MAC_Info = FindIndexCore.FindIPIndex2(U, MtR.address.Replace("/32", ""))
                            If Not IsNothing(IPm) Then
                                IPm.FindedToInterface = True
                                IPm.SetInterfaceRecordID(MtR.ID, ts.GUID, -1)
                                Dim comment As String = "MikroBILL_" & GetComment(U, False)
                                If MtR.Comment <> comment Or MtR.Network <> IPm.IP_HALF2 Then
                                    Dim d As New DelayedAction2(Nothing, IPm, DelayedAction2.DelayedActionID.InterfaceIP, Nothing, DelayedAction2.ActionType.Change, False, "")
                                    AddToActionStack(d, Back_MT_Controller.Parent)
                                End If
                            Else
' Also reached for an address whose comment names a known user but whose IP isn't one of that
' user's. The remove sentence is built with ReturnWithLen, ended with a null char, and queued
' through AddToActionStack instead of being sent now.
Lbl_RemovingIpFromAdrList:
                                Dim sb As New StringBuilder
                                sb.Append(ReturnWithLen("/ip/address/remove"))
                                sb.Append(ReturnWithLen("=numbers=" & MtR.ID) & vbNullChar)
                                Dim d2 As New DelayedAction2(sb, Nothing, DelayedAction2.DelayedActionID.NoAction, Nothing, DelayedAction2.ActionType.Remove, False, "")
                                AddToActionStack(d2, Back_MT_Controller.Parent)
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                    Try
                        ' Second half of the matching. Each IP left unmatched has its record ID
                        ' cleared for this router and an Add action queued, so it is created on
                        ' the router.
                        For u2 As Integer = 0 To UsersOnThisTik.Count - 1
                            Dim U As User = UsersOnThisTik(u2)
                            If U.Billing.NeedToSetInterfaceIP Then
                                For Ip2 As Integer = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    Dim IP As Settings.IP_MAC_Info = U.Autorize.IP_MAC(Ip2)
                                    If IP.FindedToInterface Then Continue For

                                    IP.SetInterfaceRecordID("", ts.GUID, -1)
                                    ' записывается команда на создание нового адреса
                                    Dim d As New DelayedAction2(Nothing, IP, DelayedAction2.DelayedActionID.InterfaceIP, Nothing, DelayedAction2.ActionType.Add, False, "")
                                    AddToActionStack(d, Back_MT_Controller.Parent)
                                Next
                            End If
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            JobTime = CSng((Now - JobLast).TotalSeconds)
            ' ------------проверка наличия hotspot----------------
            CheckHotSpot(MT, ts)

            ' DHCP server names are rebuilt from the lines read at L1, with an upper-case copy
            ' kept at the same index in DHCP_Servers_UP. Records without a name are skipped. On a
            ' call resumed after L1 the reply list is empty, so both lists end up empty.
            If ts.ReadIPFromDHCP Then
                Try
                    ts.DHCP_Servers.Clear()
                    ts.DHCP_Servers_UP.Clear()
                    For Each strDHCP As String In OutDHCPList
                        Try

                            Dim MRI As MTRI = FindParams(strDHCP, Nothing)
                            If MRI.Name.Length > 0 Then
                                ts.DHCP_Servers.Add(MRI.Name)
                                ts.DHCP_Servers_UP.Add(MRI.Name.ToUpper)
                            End If

                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If MT.Connected = False Then
                    SyncStarted = False
                    ts.FirstSyncStatesEnded = True
                    ts.FirstSyncProcessed = True
                    Back_MT_Controller.Parent.NeedToSync = False
                    Exit Sub
                End If
            End If
L10:
            If OnlyActionList.Count = 0 Then HandOnState = 10
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Skipped in Quick mode, so pools, PPP profiles and ServerIPList keep their values
            ' from the last full pass.
            If Quick = False Then
                ' Pools list
                Try
                    ' Pools are cleared before the read, so a failure inside this block leaves
                    ' them empty until the next full pass.
                    ts.Pools.Clear()

                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ip/pool/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False

                    Dim s1 As List(Of String) = MT.ReadToEnd(False, 0, False, False)
                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If
                    ' Pools are filled before the profile loop, which tests each profile's remote
                    ' address against ts.Pools.
                    For Each r As MTRI In MTstackF.GetMTRI(s1, Nothing)
                        ts.Pools.Add(r.Name)
                    Next
                    ts.PPPprofiles.Clear()
                    ts.PPPprofilesWithPool.Clear()
                    PPPprofiles.Clear()
                    ' Profiles list
                    If IsNothing(OutPPPList) = False Then
                        For Each item As String In OutPPPList

                            Try
                                Dim MRI As MTRI = FindParams(item, Nothing)
                                If MRI.Name.Length > 0 Then
                                    ts.PPPprofiles.Add(MRI.Name)
                                    If MRI.Name.Length > 0 Then PPPprofiles.Add(MRI.Name)
                                    If ts.Pools.IndexOf(MRI.remote_address) > -1 Then
                                        ts.PPPprofilesWithPool.Add(MRI.Name)
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        Next
                    End If
                    ' Адреса роутера вне vlan-интерфейсов
                    BackObj.ServerIPList.Clear()
                    For Each ri As MTRI In AdrS
                        Try
                            If Not IsNothing(ri) Then
                                If ri.Dynamic = False And ri.Disabled = False Then
                                    If lanIndex.IndexOf(ri.InterfaceName.GetHashCode) < 0 Then
                                        Dim ipaddress As String = ri.address
                                        Dim pos As Integer = InStr(ipaddress, "/")
                                        If pos > 0 Then ipaddress = Mid(ipaddress, 1, pos - 1)
                                        BackObj.ServerIPList.Add(ipaddress)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
L11:
            If OnlyActionList.Count = 0 Then HandOnState = 11

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' –------------Проверка всех ppp------------------
            CheckAllPPP(OutPPPSecretList, ts, tmp_UsersArray)
            ' Cleared right after CheckAllPPP, so a True value is seen by at most one CheckAllPPP
            ' call.
            ts.NowCleanPPPGateway = False
L12:
            If OnlyActionList.Count = 0 Then HandOnState = 12

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            '-------------Проверка nat rule----------------------
            ProcessNAT(MT, ts)

            ' –----------------Проверка firewall filter-------------
            TempList = GetMTRI(OutFirewallList, Back_MT_Controller.Parent)
L13:
            If OnlyActionList.Count = 0 Then HandOnState = 13

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ProcessFireWall receives the filter rules parsed just before L13. A call resumed at
            ' L13 skips that parsing and passes the empty initial list.
            ProcessFireWall(TempList, MT, ts)
L14:
            If OnlyActionList.Count = 0 Then HandOnState = 14
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            '-----------------проверка ip pool-------------------
            ProcessPools(MT, ts)
L15:
            If OnlyActionList.Count = 0 Then HandOnState = 15
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            '-----------------проверка address-list--------------
            If Quick = False Then
                ' The address lists of the configured LANs are read only in full mode. In Quick
                ' mode MT_Addresses stays empty, and neither RefAdrLists nor ProcessAdrLists is
                ' called.
                MT_Addresses = ReadAdrLists(MT, LanListUP, BackObj, Quick)
                ' проверка соединения обязательна после операция чтения из Микротика
                If MT.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
            End If
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            Try
                ' Links the LAN list named "WhiteHosts" to this router by adding the connection
                ' GUID once. Nothing is added when that list does not exist.
                Dim index As Integer = FindIndexCore.FindLanIndex("WhiteHosts")
                If index > -1 Then
                    If MyParams.LansList(index).LinkedToTik.IndexOf(MT.ParentConnection.GUID) < 0 Then
                        MyParams.LansList(index).LinkedToTik.Add(MT.ParentConnection.GUID)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
L16:
            If OnlyActionList.Count = 0 Then HandOnState = 16
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Cleared on every pass, Quick included, before RefAdrLists runs.
            ts.DeletedAdressListIDsInLastCycle.Clear()
            If Quick = False Then
                ' RefAdrLists waits until FirstHostResolvingEnded is set. Until then only
                ' ProcessAdrLists works on the entries read.
                If FirstHostResolvingEnded Then
                    If IsNothing(MT_Addresses) Then MT_Addresses = New List(Of MTRI)
                    RefAdrLists(BackObj, MT, MT_Addresses, ts)
                End If
            End If
L17:
            If OnlyActionList.Count = 0 Then HandOnState = 17
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' Uses the entries read at L15. A call resumed at L16 or L17 passes the empty initial
            ' list.
            If Quick = False Then ProcessAdrLists(BackObj, MT, MT_Addresses, ts, tmp_UsersArray)

L18:
            If OnlyActionList.Count = 0 Then HandOnState = 18
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            '-----------------проверка dhcp Lease-----------------
            If Quick = False Then ProcessDHCP(MT, ts, tmp_UsersArray)
L19:
            If OnlyActionList.Count = 0 Then HandOnState = 19
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' ================== HOTSPOT=================================
            Try

                ' Active hotspot sessions are read only when at least one user on this router uses
                ' hotspot authorisation.
                Dim HotSpotOnThisUsersTik As Boolean = False
                For Each U As User In UsersOnThisTik
                    If U.Autorize.HotSpot Then
                        HotSpotOnThisUsersTik = True
                        Exit For
                    End If
                Next

                If Not HotSpotOnThisUsersTik Then
                Else
                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ip/hotspot/active/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False
                    Dim str_d As New List(Of String)
                    str_d = MT.ReadToEnd(False, 0, False, False)

                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If

                    For Each s8 As String In str_d
                        Dim MRI As MTRI = FindParams_HotSpotActive(s8)
                        ' Sessions are matched to users by the session's user name, and sessions
                        ' without a match are ignored. The session ID is stored per router GUID.
                        ' With ReadHotspot, the session's address and MAC overwrite the user's
                        ' first IP_MAC entry.
                        Dim U As User = FindIndexCore.FindUSRindex2(MRI.User, ts, False, -1, False)
                        If Not IsNothing(U) Then
                            U.ActiveState.SetHotSpotActiveUserID(MRI.ID, ts.GUID)

                            If ts.ReadHotspot Then
                                U.Autorize.IP_MAC(0).IP = MRI.address
                                U.Autorize.IP_MAC(0).MAC = MRI.MAC
                            End If

                        End If
                    Next
                End If
            Catch ex As Exception
                ' A failure in the hotspot step aborts the cycle with the usual reset.
                ErrorToLog(ex, "", False, False, False)
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End Try

            '================== HOTSPOT===============
L20:
            If OnlyActionList.Count = 0 Then HandOnState = 20
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
L21:
            ' ProcessLanBallance below needs both AdrS and the parsed interface table. It is
            ' skipped when the interface read of this call did not happen.
            If OnlyActionList.Count = 0 Then HandOnState = 21

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' -------------------LanBalance-------------------
            If InterInfoLoaded Then ProcessLanBallance(MT, AdrS, InterfacesListRouterOS, ts)
L22:
            If OnlyActionList.Count = 0 Then HandOnState = 22
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If
            ' Runs with QueueRAW_Global still holding the queue types read at L6. On a call
            ' resumed past L6 it holds whatever an earlier call left there.
            ProcessQueueTree(MT, ts, BackObj)
L23:
            ' The DNS settings are read at most once per router while its GUID stays in
            ' ReadedDNSformMikroTik, which this method only adds to. LastReadDNScache is stamped
            ' on each pass with NetFlow and host resolving enabled.
            If ts.UseNetFlow And MyParams.AutoResolveHostsInFlow Then
                ts.LastReadDNScache = Now
                If MyParams.ReadedDNSformMikroTik.IndexOf(ts.GUID) < 0 Then
                    MyParams.ReadedDNSformMikroTik.Add(ts.GUID)

                    MT.TemporaryNoWriteAPIlogs = True
                    SyncLock MT.NetworkLock
                        MT.Send("/ip/dns/print", True)
                    End SyncLock
                    MT.TemporaryNoWriteAPIlogs = False
                    Dim s1 As List(Of String) = MT.ReadToEnd(False, 0, False, False)

                    If MT.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                        Exit Sub
                    End If

                    If s1.Count > 0 Then
                        ' Only the first reply line is inspected. When remote DNS requests are
                        ' allowed, an MTdnsReader for this connection runs on a new thread of
                        ' lowest priority, started without waiting for it.
                        If s1(0).Contains("allow-remote-requests=true") Or s1(0).Contains("allow-remote-requests=yes") Then
                            Dim DnsReader As New MTdnsReader(ts)

                            Dim th As New Thread(AddressOf DnsReader.Go)
                            th.Name = "DNS_TO_MT_Thread"
                            th.Priority = System.Threading.ThreadPriority.Lowest
                            th.Start()
                        End If
                    End If
                End If
            End If

            ' Checkpoint 23 is saved only after the DNS step, so a resume at L23 repeats that
            ' step, still guarded by the GUID list.
            If OnlyActionList.Count = 0 Then HandOnState = 23
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            '---------user manager syncing-------
            Dim NeedToCheckUserManager As Boolean = False
            ' Decides whether user-manager users are checked at L25. The connection must process
            ' the user manager, and at least one linked user's group must sync to it.
            If MT.ParentConnection.ProcessUserManager Then
                For ugg As Integer = UsersOnThisTik.Count - 1 To 0 Step -1
                    If UsersOnThisTik(ugg).Billing.Group.SyncToUserManager Then
                        NeedToCheckUserManager = True
                        Exit For
                    End If
                Next
            End If

L24:
            If OnlyActionList.Count = 0 Then HandOnState = 24

            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If


            ' Customers and profiles are read on every pass, whether or not any user syncs to the
            ' user manager, and replace the connection's lists.
            MT.TemporaryNoWriteAPIlogs = True
            SyncLock MT.NetworkLock
                MT.Send("/tool/user-manager/customer/print", True)
            End SyncLock
            MT.TemporaryNoWriteAPIlogs = False
            s5 = MT.ReadToEnd(False, 0, False, False)
            If MT.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim TempListUserManagerCustomers As List(Of MTRI) = GetMTRI(s5, Back_MT_Controller.Parent)
            MT.ParentConnection.UserManagerCustomers.Clear()
            For Each MTRI1 As MTRI In TempListUserManagerCustomers
                MT.ParentConnection.UserManagerCustomers.Add(MTRI1.Login)
            Next


            MT.TemporaryNoWriteAPIlogs = True
            SyncLock MT.NetworkLock
                MT.Send("/tool/user-manager/profile/print", True)
            End SyncLock
            MT.TemporaryNoWriteAPIlogs = False
            s5 = MT.ReadToEnd(False, 0, False, False)
            If MT.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                Exit Sub
            End If
            Dim TempListUserManagerProfiles As List(Of MTRI) = GetMTRI(s5, Back_MT_Controller.Parent)
            MT.ParentConnection.UserManagerProfiles.Clear()
            For Each MTRI1 As MTRI In TempListUserManagerProfiles
                MT.ParentConnection.UserManagerProfiles.Add(MTRI1.Name)
            Next

            ' The global lists are rebuilt as the distinct union over all connections, walked from
            ' last to first. Example: connection A with customers {c1, c2} and B after it with
            ' {c2, c3} gives {c3, c2, c1}.
            Core_Base.MyParams.UserManagerCustomers.Clear()
            Core_Base.MyParams.UserManagerProfiles.Clear()
            ' Collapsing user manager customers
            For cp As Integer = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                For ucn As Integer = Core_Base.MyParams.ConnectParams(cp).UserManagerCustomers.Count - 1 To 0 Step -1
                    If Core_Base.MyParams.UserManagerCustomers.IndexOf(Core_Base.MyParams.ConnectParams(cp).UserManagerCustomers(ucn)) < 0 Then
                        Core_Base.MyParams.UserManagerCustomers.Add(Core_Base.MyParams.ConnectParams(cp).UserManagerCustomers(ucn))
                    End If
                Next
            Next
            ' Collapsing user manager profiles
            Core_Base.MyParams.UserManagerProfiles.Add("")
            ' Profiles get the same union, after an empty entry placed first so that it sits at
            ' index 0.
            For cp As Integer = Core_Base.MyParams.ConnectParams.Count - 1 To 0 Step -1
                For ucn As Integer = Core_Base.MyParams.ConnectParams(cp).UserManagerProfiles.Count - 1 To 0 Step -1
                    If Core_Base.MyParams.UserManagerProfiles.IndexOf(Core_Base.MyParams.ConnectParams(cp).UserManagerProfiles(ucn)) < 0 Then
                        Core_Base.MyParams.UserManagerProfiles.Add(Core_Base.MyParams.ConnectParams(cp).UserManagerProfiles(ucn))
                    End If
                Next
            Next

L25:
            If OnlyActionList.Count = 0 Then HandOnState = 25
            If MT.Connected = False Then
                SyncStarted = False
                ts.FirstSyncStatesEnded = True
                ts.FirstSyncProcessed = True
                Back_MT_Controller.Parent.NeedToSync = False
                Exit Sub
            End If

            ' User-manager users are processed only when the decision above is True. A call
            ' resumed at L25 skips that decision and leaves it False.
            If NeedToCheckUserManager Then
                MT.TemporaryNoWriteAPIlogs = True
                SyncLock MT.NetworkLock
                    MT.Send("/tool/user-manager/user/print", True)
                End SyncLock
                MT.TemporaryNoWriteAPIlogs = False
                s5 = MT.ReadToEnd(False, 0, False, False)
                If MT.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MT.ConnectID & "'." & Environment.NewLine & GetStackTrace(), False)
                    Exit Sub
                End If
                Dim UserManagerList As New List(Of Settings.IP_MAC_Info)
                Dim TempList2 As List(Of MTRI) = GetMTRI(s5, Back_MT_Controller.Parent)
                For Each MTRIuser As MTRI In TempList2
                    ' Only records whose comment starts with "MikroBILL_" are examined. The
                    ' comment is split on "|", and fields 1 and 2 hold a short GUID and an index.
                    If MTRIuser.Comment.StartsWith("MikroBILL_") Then
                        Dim CommParams() As String = Split(MTRIuser.Comment, "|")
                        If CommParams.Length > 1 Then
                            Dim shortguid As Long = -1
                            Dim SrvInd As Integer = 0
                            Try
                                ' The length of field 2 decides the order.
                                ' "MikroBILL_Basic\acme|0|12345678" gives shortguid 12345678 and
                                ' SrvInd 0, and "...|12345678|0" gives the same pair. With only
                                ' two fields, reading field 2 throws, the empty Catch swallows it,
                                ' and shortguid stays -1.
                                If IsNumeric(CommParams(2)) And IsNumeric(CommParams(1)) Then
                                    If CommParams(2).Length > 6 Then
                                        shortguid = CommParams(2)
                                        SrvInd = CommParams(1)
                                    Else
                                        shortguid = CommParams(1)
                                        SrvInd = CommParams(2)
                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                            ' An unparsed GUID sends the record to removal. A GUID that names no
                            ' user skips the record and keeps it.
                            If shortguid <= -1 Then GoTo lRemove
                            Dim arind As Integer = -1
                            Dim U As User = FindIndexCore.FindUSRindexFromShortGUID(shortguid, SrvInd, ts, arind)
                            If IsNothing(U) Then Continue For
                            Dim IPm As Integer = -1
                            ' The login is looked up separately to find which IP_MAC index of the
                            ' user it belongs to. The index comes back through IPm and is used on
                            ' the user found by GUID.
                            FindIndexCore.FindUSRindex5(MTRIuser.UserName, Nothing, False, 0, IPm)

                            If IPm > -1 Then
                                Dim ip As Settings.IP_MAC_Info = U.Autorize.IP_MAC(IPm)
                                UserManagerList.Add(ip)
                                ' A user whose group no longer syncs has its user-manager ID
                                ' cleared for this router and the record removed.
                                If U.Billing.Group.SyncToUserManager Then
                                    ip.SetUserManagerID(MTRIuser.ID, MT.ParentConnection.GUID)
                                Else
                                    ip.SetUserManagerID("", MT.ParentConnection.GUID)
                                    GoTo lRemove
                                End If
                                Dim nooipp As Integer = U.Ind

                                If nooipp < 0 Then nooipp = 0
                                ' The expected comment is "MikroBILL_", then the tariff name and a
                                ' backslash when the tariff has a name, then the client, the
                                ' user's Ind clamped to at least 0, and the short GUID, joined by
                                ' "|". Example: tariff "Basic", client "acme", Ind -1 and short
                                ' GUID 12345678 give "MikroBILL_Basic\acme|0|12345678".
                                Dim CommentUserManager As String = "MikroBILL_" & If(U.Billing.Tarif.Name.Length > 0, U.Billing.Tarif.Name & "\" & U.Autorize.Client & "|" & nooipp & "|" & U.Autorize.ShortGUID, U.Autorize.Client & "|" & nooipp & "|" & U.Autorize.ShortGUID)
                                ' Any differing field leads to an update. The disabled test flags
                                ' a record when Disabled equals StatusON, so an active user needs
                                ' a record that is not disabled, and an inactive one a disabled
                                ' record.
                                If MTRIuser.Comment <> CommentUserManager Or
                                        GetCallerID(U.Autorize.IP_MAC(0)) <> MTRIuser.CallerID Or
                                        U.PersonalInfo.Mail <> MTRIuser.email Or
                                        MTRIuser.Customer <> U.Billing.Group.UserManagerCustomer Or
                                        MTRIuser.Disabled = U.Billing.StatusON Or
                                        MTRIuser.first_name <> U.PersonalInfo.Name_Translit Or
                                        MTRIuser.last_name <> U.PersonalInfo.SecondName_Translit Or
                                        MTRIuser.IP_Address <> U.Autorize.IP_MAC(0).IP Or
                                        MTRIuser.Pass <> U.Autorize.Pass Or
                                        MTRIuser.UserName <> U.Autorize.Login Or
                                        MTRIuser.ActualProfile <> U.Billing.Group.UserManagerProfile Then

                                    ' If the group's customer doesn't exist on this router, the
                                    ' group is switched to the router's first customer. With no
                                    ' customers on the router, the record is left as it is.
                                    If MT.ParentConnection.UserManagerCustomers.IndexOf(U.Billing.Group.UserManagerCustomer) < 0 Then
                                        If MT.ParentConnection.UserManagerCustomers.Count > 0 Then
                                            U.Billing.Group.UserManagerCustomer = MT.ParentConnection.UserManagerCustomers(0)
                                        Else
                                            Continue For
                                        End If
                                    End If
                                    ' With a known ID the rule is applied at once through
                                    ' SetUserManagerRule. Otherwise its result is queued in
                                    ' DelayedActions.
                                    Dim userManagerID As String = ip.GetUserManagerID(MT.ParentConnection.GUID)
                                    If userManagerID.Length > 0 Then
                                        SetUserManagerRule(ip, userManagerID)
                                    Else
                                        BackObj.DelayedActions.Add(SetUserManagerRule(ip, ""))
                                    End If
                                End If
                            Else
' Removal sentences go to BackObj.DelayedActions rather than to the action stack used for
' interface addresses.
lRemove:
                                Dim sb2 As New StringBuilder
                                sb2.Append(ReturnWithLen("/tool/user-manager/user/remove"))
                                sb2.Append(ReturnWithLen("=numbers=" & MTRIuser.ID) & vbNullChar)
                                BackObj.DelayedActions.Add(sb2)
                            End If

                        End If
                    End If
                Next

                ' Если есть пользователи у которых менеджер userManager не включен но зато прописан IP то стоит удалить их оттуда
                For Each U As User In UsersOnThisTik
                    If U.Billing.Group.SyncToUserManager Then
                        For ii As Integer = U.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim ip As Settings.IP_MAC_Info = U.Autorize.IP_MAC(ii)
                            If UserManagerList.IndexOf(ip) < 0 Then ip.SetUserManagerID("", MT.ParentConnection.GUID)
                            Dim userManagerID As String = ""
                            userManagerID = ip.GetUserManagerID(MT.ParentConnection.GUID)
                            If String.IsNullOrEmpty(userManagerID) And U.Autorize.IP_MAC(0).IP.Length > 6 And Not U.Autorize.IP_MAC(0).IP.Contains("/") Then
                                BackObj.DelayedActions.Add(SetUserManagerRule(ip, ""))
                            End If
                        Next
                    End If
                Next

            End If

            ' ========================================================================
        Catch ex As Exception
            ' Any exception in the pass is logged and falls through to L_outp, which drops the
            ' resume point. Unlike the early returns, this makes the next call start from the top.
            ErrorToLog(ex, "", True, False, False)
        End Try

L_outp:

        ' -1 means there is no resume point. It is not above 0, so the next call takes the full
        ' pass from the start unless partial actions are queued.
        HandOnState = -1
        ts.FirstSyncStatesEnded = True
        ts.FirstSyncProcessed = True
        Back_MT_Controller.Parent.NeedToSync = False

    End Sub

End Class
End Namespace
