' Keeps a router's records in step with billing state. Diagnose walks the linked users, and each
' Check method passes a DelayedAction2 Add or Remove to AddToActionStack when a record should
' appear or go. Go runs once per connection tick: it opens the MTik4 API session if needed, then
' drains three queues in a fixed order: word lists (DelayedActions3), prebuilt wire strings
' (DelayedActions), then DelayedAction2 items (DelayedActions2). For each DelayedAction2 the
' matching Get builder rebuilds the command from current state at send time, and the reply's ID is
' stored on the IP or user object under the connection GUID. Buffered API log lines are flushed to
' a file at most every 30 seconds.
Imports System.Text

Namespace ZentaLia
''' <summary>
''' Holds timing state for one connection. New does nothing, so the caller must set Parent before Go
''' runs, because every method reads Parent's queues, its MTik and MTik4 links and its log buffer.
''' </summary>
Class ProcessDelayedActions
    ''' <summary>
    ''' Gives access to the three command queues, the MTik and MTik4 links, the log list and the
    ''' sync state. Every Check method also passes it to AddToActionStack.
    ''' </summary>
    Public Parent As MikroTikObjects 'Указатель на основной объект - для взаимодействия с сокетом по выполенению команд
    ''' <summary>
    ''' Set to Now after each reply is read in DoDelayedActions. Nothing in this class reads it
    ''' back.
    ''' </summary>
    Friend LastSendTime As Date = Now
    ''' <summary>
    ''' Start point for the 10-minute spacing between Diagnose runs in Go. Go pulls it back to Now
    ''' if it lies in the future, for example after the system clock was moved back.
    ''' </summary>
    Friend LastDiagnoseDate As Date = Now
    ''' <summary>
    ''' Time of the last log flush. CheckLogs writes only when more than 30 seconds have passed
    ''' since this value.
    ''' </summary>
    Friend LastLogWriten As Date = Now
    ''' <summary>
    ''' When True, the no-licence warning in DoDelayedActions and DoDelayedActions2 is never
    ''' written.
    ''' </summary>
    Friend NoLIcLog As Boolean = False
    ''' <summary>
    ''' Starts four minutes in the past. The warning needs more than five minutes since this value,
    ''' so the first one can appear about one minute after the object is created.
    ''' </summary>
    Friend LastNoLicMsg As Date = Now.AddMinutes(-4)
    ''' <summary>
    ''' Upper bound on DelayedAction2 items handled in one DoDelayedActions2 call. With 250 items
    ''' queued, one call takes 100 and the other 150 wait for later ticks.
    ''' </summary>
    Friend MAX_CMD_BLOCK As Integer = 100

    Public Sub New()

    End Sub

    ''' <summary>
    ''' One service tick for a connection. When any queue holds work and NO_DELAYED_SEND is False,
    ''' it makes sure MTik4 is connected and logged in and drains the queues. It then marks the
    ''' connection Inited after a first error, runs Diagnose at most every 10 minutes until the
    ''' first sync is processed, and flushes the logs. Exceptions are logged, not rethrown.
    ''' </summary>
    Public Sub Go(ByVal MyConnection As Settings.Connection)
        Try

            ' VB Or evaluates all three counts. This test only decides whether sending is tried;
            ' the Inited, Diagnose and log steps below run on every call that gets past the early
            ' exit.
            If ((Parent.DelayedActions.Count > 0) Or (Parent.DelayedActions2.Count > 0) Or (Parent.DelayedActions3.Count > 0)) And NO_DELAYED_SEND = False Then
                If Parent.MTik4.Connected Then
                Else
                    'Открываем новое подключение
                    If Parent.MTik.LogedIn = False Then
                        ' Inited is also set on this early-exit path, so a connection that has hit
                        ' its first error is still marked initialised.
                        If MyConnection.FirstErrorDetected Then
                            MyConnection.Inited = True
                        End If
                        ' Leaving here also skips CheckLogs, so buffered log lines wait until the
                        ' main link is logged in again.
                        Exit Sub
                    End If


                    ' The False argument is passed to ConnectToMikroTik unchanged. A Nothing
                    ' result means no socket, so sending is skipped for this tick but the rest of
                    ' Go still runs.
                    Dim Ret As Net.Sockets.TcpClient = Parent.MTik4.ConnectToMikroTik(False)
                    If IsNothing(Ret) Then
                        GoTo SkipSend
                    Else
                        ' A failed login closes the new socket so the next tick starts from a
                        ' clean connect. LogedIn then stays False and the queues are left as they
                        ' are.
                        If Parent.MTik4.Login(MyConnection.Login, MyConnection.Pass, False, False) = False Then
                            Parent.MTik4.Close()
                        End If
                    End If
                End If
                ' The order matters: word lists go first, then prebuilt strings, then
                ' DelayedAction2 items. Prebuilt strings that GetPPPCMD adds to DelayedActions
                ' during this pass are therefore sent on a later tick, because DoDelayedActions
                ' has already run.
                If Parent.MTik4.LogedIn Then
                    DoDelayedActions3()
                    DoDelayedActions()
                    DoDelayedActions2(MyConnection)

                    Dim Result As String = ""
                End If
SkipSend:
            End If
            ' Reached on every path except the early Exit Sub, so a connection with
            ' FirstErrorDetected becomes Inited on each such tick.
            If MyConnection.FirstErrorDetected Then
                MyConnection.Inited = True
            End If
            ' A LastDiagnoseDate in the future gives negative elapsed time and would block
            ' Diagnose until the clock caught up. Resetting it to Now restarts the 10-minute wait
            ' instead.
            If (LastDiagnoseDate - Now).TotalSeconds > 0 Then
                LastDiagnoseDate = Now
            End If
            ' Diagnose only runs while FirstSyncProcessed is False. If the last run was 11 minutes
            ' ago this tick runs it; at 9 minutes it waits.
            If MyConnection.FirstSyncProcessed = False Then
                If (Now - LastDiagnoseDate).TotalMinutes > 10 Then
                    Diagnose(MyConnection)
                End If
            End If
            ' Runs whether or not anything was sent, so logs are also flushed on idle ticks.
            CheckLogs()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves buffered API log lines from Parent.Logs into a text file for this connection. It does
    ''' nothing when TMP_STOP_WRITE_LOGS is set or full logging is off, and otherwise writes at most
    ''' once per 30 seconds.
    ''' </summary>
    Friend Sub CheckLogs()
        Try
            If TMP_STOP_WRITE_LOGS Then
                Exit Sub
            End If
            If MyParams.UseFullLogs = False Then
                Exit Sub
            End If

            ' Seconds since the last flush, held as a Single. A negative value means the clock
            ' went back; the timestamp is reset and nothing is written this time.
            Dim Diff As Single = (Now - LastLogWriten).TotalSeconds
            If Diff < 0 Then

                LastLogWriten = Now
            Else
                If Diff > 30 Then
                    ' The timestamp is moved before writing, so a failing file write still waits
                    ' another 30 seconds before the next try. The lines already taken out of
                    ' Parent.Logs are then lost.
                    LastLogWriten = Now
                    Dim arr As New List(Of String)
                    ' Copying and removing the same count inside one lock moves exactly the lines
                    ' that were copied. Writers that take the same lock find the list empty
                    ' afterwards.
                    SyncLock Parent.Logs
                        If Parent.Logs.Count > 0 Then
                            arr.AddRange(Parent.Logs)
                            Parent.Logs.RemoveRange(0, arr.Count)
                        End If
                    End SyncLock
                    If arr.Count > 0 Then
                        ' The file name is built from MTik.ConnectID with ':' replaced by '-', so
                        ' a ConnectID 'host:1' gives 'Log_MikroTik_API_host-1.txt' under ConfPath,
                        ' passed through PreparePath. Lines are appended in UTF-8.
                        System.IO.File.AppendAllLines(PreparePath(ConfPath & "\Log_MikroTik_API_" & Parent.MTik.ConnectID.Replace(":", "-") & ".txt"), arr.ToArray, New UTF8Encoding)
                        arr.Clear()
                    End If

                End If
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Full reconciliation pass. For each user linked to this connection it runs every per-IP check
    ''' on each IP_MAC entry, then the per-user hotspot and speed checks. The checks only queue
    ''' work; nothing is sent here. An exception for one user is logged and the loop goes on with
    ''' the next user.
    ''' </summary>
    Friend Sub Diagnose(ByVal MyConnection As Settings.Connection)
        Try
            ' Stamped at the start, so a long or failing pass still waits the full 10 minutes
            ' before Go runs it again.
            LastDiagnoseDate = Now
            ' Walks UsersArray by index from the last user down to index 0.
            For i = UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim Usr As User = UsersArray.Item(i)

                    ' Users not linked to this connection are skipped completely here, including
                    ' the removal paths inside each check.
                    If Usr.Billing.LinkedToTik3(MyConnection, False) Then
                        ' The IP entries are walked from the end. Each check below reads the
                        ' stored record ID for this IP and connection GUID and decides on its own
                        ' whether to queue an Add or a Remove.
                        For k = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim IP_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(k)
                            ' The items are handed to AddToActionStack in the order of these
                            ' calls: PPP secret first, queue tree last.
                            CheckPPP(IP_Obj, MyConnection)
                            CheckACL(IP_Obj, MyConnection)
                            CheckUserManager(IP_Obj, MyConnection)
                            CheckServices(IP_Obj, MyConnection)
                            CheckARP(IP_Obj, MyConnection)
                            CheckDHCP(IP_Obj, MyConnection)
                            CheckGroupAdrList(IP_Obj, MyConnection)
                            CheckAllUserAdrList(IP_Obj, MyConnection)
                            CheckWhiteUserAdrList(IP_Obj, MyConnection)
                            CheckOnUserAdrList(IP_Obj, MyConnection)
                            CheckOffUserAdrList(IP_Obj, MyConnection)
                            CheckTurboUsersAdrList(IP_Obj, MyConnection)
                            CheckTariffOnAdrList(IP_Obj, MyConnection)
                            CheckTariffOffAdrList(IP_Obj, MyConnection)
                            CheckCreditAdrList(IP_Obj, MyConnection)
                            CheckDelayedPayAdrList(IP_Obj, MyConnection)
                            CheckBalanceAdrList(IP_Obj, MyConnection)
                            CheckPPPactive(IP_Obj, MyConnection)
                            CheckQueueTree(IP_Obj, MyConnection)

                        Next
                        ' The hotspot and speed checks work per user and use the first IP_MAC
                        ' entry. For a user with no entries, indexing that entry throws inside
                        ' them and is only logged there.
                        CheckHotSpot(Usr, MyConnection)
                        CheckSpd(Usr, MyConnection)
                    End If

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try

            Next

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends an address-list remove for record ID. The parameter named Parent is the
    ''' DelayedAction2 being processed and hides the class field; only its GUID is read, for the
    ''' debug line written when GetStackTrace's text shows the call came through
    ''' GetBalanceAdrListCMD.
    ''' </summary>
    Friend Sub RemoveAdrlist(ByRef DelayedCMD_arr As List(Of String), ByVal ID As String, ByVal Parent As DelayedAction2)
        Try
            If GetStackTrace.Contains("GetBalanceAdrListCMD") Then
                WriteToLog("[dbg] ID: " & Parent.GUID & " Removet list at: " & Environment.NewLine & GetStackTrace, False)
            End If
            ' The command is two words: the path, then the record number. DoDelayedActions2 sends
            ' the list through Send3.
            DelayedCMD_arr.Add("/ip/firewall/address-list/remove")
            DelayedCMD_arr.Add("=numbers=" & ID)
        Catch ex As Exception
            ' On failure the list is emptied so DoDelayedActions2 sends nothing half-built.
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts an address-list set for record ID. With ChangeOnlyState the command carries only the
    ''' record number and the caller adds the disabled word. Otherwise the comment and address are
    ''' refreshed too. Callers append list or disabled words after this call, into the same command.
    ''' </summary>
    Friend Sub SetAdrlist(ByRef DelayedCMD_arr As List(Of String), ByVal ID As String, ByVal IP_Obj As Settings.IP_MAC_Info, Optional ChangeOnlyState As Boolean = False)
        Try
            Dim Usr As User = IP_Obj.Parent
            DelayedCMD_arr.Add("/ip/firewall/address-list/set")
            DelayedCMD_arr.Add("=numbers=" & ID)
            If ChangeOnlyState = False Then
                ' GetComment's second argument is False here, as in the other address-list
                ' builders. The user-manager, hotspot, access-list and PPP builders pass True.
                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
            End If
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' When this connection does not use queue trees, queues raw removals for each group's download
    ''' and upload tree records, NullGroup included, straight into Parent.DelayedActions. IP_Obj is
    ''' not used. Diagnose calls this for every IP of every linked user, so the same removals are
    ''' queued once per call for as long as the groups still return those IDs.
    ''' </summary>
    Public Sub CheckQueueTree(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim GroupList As New List(Of Settings.GroupInfo)
            ' Works on a copy of the groups with NullGroup added, so MyParams.Groups itself is
            ' left unchanged.
            GroupList.AddRange(MyParams.Groups)
            GroupList.Add(NullGroup)
            For i1 = GroupList.Count - 1 To 0 Step -1

                Dim CGroup As Settings.GroupInfo = GroupList(i1)
                Dim DownID As String = CGroup.GetDownloadTreeID(MyConnection.GUID)
                Dim UpID As String = CGroup.GetUploadTreeID(MyConnection.GUID)
                ' With queue trees in use nothing is queued here, and no tree records are created
                ' either.
                If MyConnection.UseQueueTree = False Then

                    If Not DownID.Length = 0 Then
                        Dim SB As New StringBuilder
                        ' Each word is length-prefixed by ReturnWithLen and the sentence ends with
                        ' a null char. DoDelayedActions relies on that terminator when it joins
                        ' entries with no separator.
                        SB.Append(ReturnWithLen("/queue/tree/remove"))
                        SB.Append(ReturnWithLen("=numbers=" & DownID) & vbNullChar)
                        Parent.DelayedActions.Add(SB)
                    End If
                    If Not UpID.Length = 0 Then
                        Dim SB As New StringBuilder
                        SB.Append(ReturnWithLen("/queue/tree/remove"))
                        SB.Append(ReturnWithLen("=numbers=" & UpID) & vbNullChar)
                        Parent.DelayedActions.Add(SB)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether the static ARP record for this IP should exist on this connection and queues
    ''' an ARPrecordID Add or Remove. The record ID stored under the connection GUID tells whether
    ''' one already exists.
    ''' </summary>
    Public Sub CheckARP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim RecID As String = IP_Obj.GetARPrecordID(MyConnection.GUID)
            ' With a record present, any of these sends it straight to removal: a removed user, a
            ' dial-in user whose group has NoDHCPandARPForPPP, a range IP, an empty interface
            ' name, or a user not linked to this connection.
            If RecID.Length > 0 Then
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then GoTo Del0
                If IP_Obj.IsRangeIP Then GoTo Del0
                If Usr.Autorize.InterfaseName.Length = 0 Then GoTo Del0
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo Del0
            Else
                ' Without a record, the same user rules just end the check, and a user no longer
                ' in UsersArray gets nothing.
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' ReadARPFromList governs ARP handling. When it is on, a missing record is added only
            ' for a valid MAC and a valid single IP, a tariff with MakeStaticMACOnly and a known
            ' interface, and an existing record is removed once static mode is off or the MAC is
            ' invalid. When it is off, an existing record is removed.
            If MyConnection.ReadARPFromList Then
                If RecID.Length = 0 Then
                    If IP_Obj.IsCorrectMAC And IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False And Usr.Billing.Tarif.MakeStaticMACOnly And Usr.Autorize.InterfaseName.Length > 0 Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    ' An existing record whose conditions still hold queues nothing; changes to it
                    ' are not re-queued by this check.
                    If Usr.Billing.Tarif.MakeStaticMACOnly = False Then GoTo Del0
                    If IP_Obj.IsCorrectMAC = False Then GoTo Del0
                End If
            Else
                If RecID.Length > 0 Then
' Del0 is reached from the jumps above and by falling into this branch. Both paths queue the same
' Remove item.
Del0:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same decision as CheckARP for the static DHCP lease, with ReadIPFromDHCP as the gate. Unlike
    ''' ARP, adding needs no interface name. An existing lease is removed as soon as ReadIPFromDHCP
    ''' is off.
    ''' </summary>
    Public Sub CheckDHCP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim RecID As String = IP_Obj.GetDHCPrecordID(MyConnection.GUID)
            If RecID.Length > 0 Then
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then GoTo Del0
                If IP_Obj.IsRangeIP Then GoTo Del0
                If Usr.Autorize.InterfaseName.Length = 0 Then GoTo Del0
                ' This test makes the later removal branch redundant for existing leases: with
                ' ReadIPFromDHCP off they are already sent to Del0 here.
                If MyConnection.ReadIPFromDHCP = False Then GoTo Del0
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo Del0
            Else
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.ReadIPFromDHCP Then
                If RecID.Length = 0 Then
                    ' A lease is only queued for a valid MAC, a valid single IP and a tariff with
                    ' MakeStaticMACOnly.
                    If IP_Obj.IsCorrectMAC And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectIP And Usr.Billing.Tarif.MakeStaticMACOnly Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If Usr.Billing.Tarif.MakeStaticMACOnly = False Then GoTo Del0
                    If IP_Obj.IsCorrectMAC = False Then GoTo Del0
                End If
            Else
                If RecID.Length > 0 Then
Del0:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a lease print filtered on this IP that asks only for .id, mac-address and
    ''' active-mac-address. DoDelayedActions2 reads the lease number and MAC from the reply. A
    ''' removed user gets an empty list, so nothing is sent.
    ''' </summary>
    Public Sub GetUserMAC_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            If Usr.Billing.IsRemoved = False Then
                DelayedCMD_arr.Add("/ip/dhcp-server/lease/print")
                DelayedCMD_arr.Add("=.proplist=.id,mac-address,active-mac-address")
                ' The address filter is a query word, so the print returns only leases whose
                ' address equals this IP.
                DelayedCMD_arr.Add("?=address=" & IP_Obj.IP)
                DelayedCMD_arr.Add("?#&")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the ARP command at send time from current state instead of trusting the queued
    ''' action. An existing record plus a queued Add becomes a set, a Change without a record falls
    ''' back to an add, and failing conditions lead to removal. Action2 is rewritten to what is
    ''' actually sent, so the reply handling in DoDelayedActions2 stores the ID only for a real add.
    ''' </summary>
    Public Sub GetARP_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim RecID As String = IP_Obj.GetARPrecordID(MyConnection.GUID)
            If RecID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                ' With a record present, any of these sends it to removal: ReadIPFromDHCP off, the
                ' dial-in rule for the group, a range IP, an invalid IP or MAC, an unlinked user,
                ' or a user missing from UsersArray.
                If MyConnection.ReadIPFromDHCP = False Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then GoTo RemoveELM
                If IP_Obj.IsRangeIP = True Or IP_Obj.IsCorrectIP = False Or IP_Obj.IsCorrectMAC = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add for an IP that already has a record is turned into Change, so no
                ' duplicate record is created.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                ' Without a record, nothing is built unless ARP reading from the list is on and
                ' the user is still linked and listed.
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then Exit Sub
                If MyConnection.ReadARPFromList = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' The Select only picks the entry point. The GoTo labels move between add, change and
            ' remove; for example an Add that finds a record jumps to CaseChange, and a Change
            ' that finds none jumps back to CaseADD.
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
' CaseADD is also the target of the Change branch when no record exists. A record found here
' redirects to CaseChange, so add and set never both run.
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    ' If these conditions fail on add, the list stays empty and the item is
                    ' dropped after reply handling with Action2 set to Add.
                    If IP_Obj.IsCorrectIP And IP_Obj.IsCorrectMAC And IP_Obj.IsRangeIP = False And Usr.Billing.Tarif.MakeStaticMACOnly And Usr.Autorize.InterfaseName.Length > 0 Then
                        If RecID.Length = 0 Then
                            Dim __ifaceName As String = Usr.Autorize.InterfaseName
                            ' If the user's interface is not in the connection's InterfacesList,
                            ' the first listed interface is used. For example, a user on 'ether9'
                            ' with the list ('bridge1', 'ether2') gets 'bridge1'. An empty list
                            ' keeps the user's own name.
                            If MyConnection.InterfacesList.IndexOf(__ifaceName) < 0 Then If MyConnection.InterfacesList.Count > 0 Then __ifaceName = MyConnection.InterfacesList(0)
                            DelayedCMD_arr.Add("/ip/arp/add")
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            ' The MAC is lower-cased for add; the set path below writes it as
                            ' stored.
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC.ToLower)
                            DelayedCMD_arr.Add("=interface=" & __ifaceName)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If RecID.Length > 0 Then
                        ' A set needs a valid single IP, a valid MAC and an interface name;
                        ' otherwise the record is removed.
                        If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectMAC And Usr.Autorize.InterfaseName.Length > 0 Then
                            Dim __ifaceName As String = Usr.Autorize.InterfaseName
                            If MyConnection.InterfacesList.IndexOf(__ifaceName) < 0 Then If MyConnection.InterfacesList.Count > 0 Then __ifaceName = MyConnection.InterfacesList(0)

                            ' Without MakeStaticMACOnly only the interface and comment are
                            ' rewritten, leaving the address and MAC on the router as they are.
                            If Usr.Billing.Tarif.MakeStaticMACOnly Then
                                DelayedCMD_arr.Add("/ip/arp/set")
                                DelayedCMD_arr.Add("=numbers=" & RecID)
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                                DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                                DelayedCMD_arr.Add("=interface=" & __ifaceName)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                            Else
                                DelayedCMD_arr.Add("/ip/arp/set")
                                DelayedCMD_arr.Add("=numbers=" & RecID)
                                DelayedCMD_arr.Add("=interface=" & __ifaceName)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                            End If
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
' An empty record ID builds nothing but still marks the action Remove, so the reply handling
' treats it as a removal.
RemoveELM:
                    If RecID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/ip/arp/remove")
                        DelayedCMD_arr.Add("=numbers=" & RecID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' DHCP counterpart of GetARP_CMD, with the same state checks and label jumps. It builds lease
    ''' add, set or remove commands, taking the DHCP server name from GetDHCP_Server for this user
    ''' and connection.
    ''' </summary>
    Public Sub GetDHCP_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal Parent As MikroTikObjects)  'Формирует команду добавления записей DHCP для PPP
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim RecID As String = IP_Obj.GetDHCPrecordID(MyConnection.GUID)
            If RecID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.ReadIPFromDHCP = False Then GoTo RemoveELM
                ' With a lease present, removal follows for a range IP, an invalid IP or MAC, or
                ' the dial-in rule for the group, as well as for a removed, unlinked or unlisted
                ' user.
                If IP_Obj.IsRangeIP = True Or IP_Obj.IsCorrectIP = False Or IP_Obj.IsCorrectMAC = False Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add that finds an existing lease is turned into a set of that lease.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Or ((Usr.Autorize.DialIn) And Usr.Billing.Group.NoDHCPandARPForPPP) Then Exit Sub
                If MyConnection.ReadIPFromDHCP = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    ' A new lease is only built for a valid MAC, a valid single IP and a tariff
                    ' with MakeStaticMACOnly; otherwise the list stays empty.
                    If IP_Obj.IsCorrectIP And IP_Obj.IsCorrectMAC And IP_Obj.IsRangeIP = False And Usr.Billing.Tarif.MakeStaticMACOnly Then
                        If RecID.Length = 0 Then
                            Dim DHCPserver As String = GetDHCP_Server(Usr, MyConnection)
                            DelayedCMD_arr.Add("/ip/dhcp-server/lease/add")
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=server=" & DHCPserver)
                            ' With the group's UseClientID, client-id is '1:' plus the MAC, so
                            ' 'AA:BB:CC:DD:EE:FF' gives '1:AA:BB:CC:DD:EE:FF'.
                            If Usr.Billing.Group.UseClientID Then
                                If IP_Obj.IsCorrectMAC Then
                                    DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC)
                                Else
                                    DelayedCMD_arr.Add("=client-id=")
                                End If
                            End If
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If RecID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectMAC Then

                            Dim DHCPserver As String = GetDHCP_Server(Usr, MyConnection)

                            ' Static-MAC tariffs rewrite the address, MAC and client-id. Others
                            ' only rewrite the server, client-id and comment. An empty client-id
                            ' is sent when UseClientID is off, which clears any earlier value.
                            If Usr.Billing.Tarif.MakeStaticMACOnly Then
                                DelayedCMD_arr.Add("/ip/dhcp-server/lease/set")
                                DelayedCMD_arr.Add("=numbers=" & RecID)
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                                DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                                DelayedCMD_arr.Add("=server=" & DHCPserver)
                                If Usr.Billing.Group.UseClientID Then
                                    If IP_Obj.IsCorrectMAC Then
                                        DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC)
                                    Else
                                        DelayedCMD_arr.Add("=client-id=")
                                    End If
                                Else
                                    DelayedCMD_arr.Add("=client-id=")
                                End If
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                            Else
                                DelayedCMD_arr.Add("/ip/dhcp-server/lease/set")
                                DelayedCMD_arr.Add("=numbers=" & RecID)
                                DelayedCMD_arr.Add("=server=" & DHCPserver)
                                If Usr.Billing.Group.UseClientID Then DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC) Else DelayedCMD_arr.Add("=client-id=")
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False) & " (EldaTor)")
                            End If
                        Else
                            ' An invalid IP or MAC on an existing lease leads to its removal, not
                            ' to a set.
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If RecID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/ip/dhcp-server/lease/remove")
                        DelayedCMD_arr.Add("=numbers=" & RecID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the turbo address-list entry only while Address_Lists_CreateFor_Turbo is on, the IP is
    ''' valid and IsTurbo reports turbo for the user. An existing entry is removed for a removed,
    ''' unlinked or unlisted user.
    ''' </summary>
    Public Sub CheckTurboUsersAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetTurboUsersAdrListID(MyConnection.GUID)
            If (AdrListID.Length > 0) Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' When the option is off, an existing entry is removed and nothing is added.
            If MyConnection.Address_Lists_CreateFor_Turbo Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And IsTurbo(Usr, 0) Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    ' A user who has left turbo, or an IP that became invalid, loses the entry.
                    If Not IsTurbo(Usr, 0) Then GoTo RemoveELM
                    If IP_Obj.IsCorrectIP = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If

        Catch ex As Exception

            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the turbo address-list command at send time. The list name is a fixed prefix plus the
    ''' tariff's NameToMangle, and disabled is 'no' while StatusON is True and 'yes' otherwise.
    ''' </summary>
    Public Sub GetTurboUsersAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByRef DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim AdrListID As String = IP_Obj.GetTurboUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                ' Turning the option off removes entries that still exist when their queued items
                ' are processed.
                If MyConnection.Address_Lists_CreateFor_Turbo = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add for an IP that already has an entry becomes a set.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Turbo = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP And IsTurbo(Usr, 0) Then
                        If AdrListID.Length = 0 Then

                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_Turbo_" & Usr.Billing.Tarif.NameToMangle)
                            ' IIf evaluates both branches; both are constants here, so only the
                            ' StatusON test decides.
                            DelayedCMD_arr.Add("=disabled=" & IIf(Usr.Billing.StatusON, "no", "yes"))
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And IsTurbo(Usr, 0) Then
                            ' SetAdrlist writes the record number, comment and address; the
                            ' disabled word is then appended to the same command.
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                            DelayedCMD_arr.Add("=disabled=" & IIf(Usr.Billing.StatusON, "no", "yes"))
                        Else
                            ' An entry whose IP became invalid or whose user left turbo is removed
                            ' when the item is processed.
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one group address-list entry per valid IP while Address_Lists_CreateFor_Groups is on.
    ''' Existing entries are removed when the option is off or the user is removed, unlinked or
    ''' unlisted.
    ''' </summary>
    Public Sub CheckGroupAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetGroupUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Groups = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Groups = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' This test repeats the guard above; when the option is off, an entry that exists has
            ' already been sent to RemoveELM.
            If MyConnection.Address_Lists_CreateFor_Groups Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the group address-list add, set or remove at send time, re-checking the option and
    ''' the user's state.
    ''' </summary>
    Public Sub GetGroupAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByRef DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim AdrListID As String = IP_Obj.GetGroupUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Groups = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Groups = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then

                            ' A user whose group has no name goes to the list suffixed
                            ' 'NullGroup'.
                            Dim __GroupName As String = If(Usr.Billing.Group.Name.Length = 0, "NullGroup", Usr.Billing.Group.Name)

                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Group_" & __GroupName)
                            ' Group entries are always written enabled; access control is left to
                            ' the other lists.
                            DelayedCMD_arr.Add("=disabled=" & "no")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            ' The set also rewrites the list name, so for a user moved to another
                            ' group the existing entry is moved rather than a new one added.
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                            Dim __GroupName As String = If(Usr.Billing.Group.Name.Length = 0, "NullGroup", Usr.Billing.Group.Name)
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Group_" & __GroupName)
                            DelayedCMD_arr.Add("=disabled=" & "no")
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks one service address-list entry per current service of the user, walking CurServices
    ''' from the end. RemoveMode marks removed or unlinked users, whose existing entries are
    ''' removed.
    ''' </summary>
    Public Sub CheckServices(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim RemoveMode As Boolean = False
            If Usr.Billing.IsRemoved Then
                RemoveMode = True
            Else
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then
                    RemoveMode = True
                End If
            End If
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim CurService As CurServiceInfo = Usr.Billing.CurServices(i)
                Dim DstServiceGUID As Long = CurService.DstGUID
                ' The entry ID is looked up per connection GUID and per service GUID, so one IP
                ' can hold one entry for each service.
                Dim SVC_AdrlistID As String = IP_Obj.GetServicesAdrListIDs(MyConnection.GUID, DstServiceGUID)
                Dim CSVC As Settings.CustomServiceInfo = CurService.DstService
                If SVC_AdrlistID.Length > 0 Then
                    ' An existing entry is removed when service lists are off for this connection
                    ' or the user is in RemoveMode.
                    If MyConnection.Address_Lists_CreateFor_Services = False Then GoTo Del0
                    If RemoveMode Then GoTo Del0
                Else
                    ' This is Exit Sub, not Continue For. The first service without an entry ends
                    ' the whole check when service lists are off or the user is not listed, so the
                    ' remaining services are not looked at.
                    If MyConnection.Address_Lists_CreateFor_Services = False Then Exit Sub
                    If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                End If


                    If IsNothing(CSVC) = False Then
                        If SVC_AdrlistID.Length = 0 Then
                            ' No entry and a removed user: only this service is skipped and the
                            ' loop continues.
                            If Usr.Billing.IsRemoved Then Continue For
                            If IP_Obj.IsCorrectIP Then
                                Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ServiceAdrList, CSVC, DelayedAction2.ActionType.Add, False, "")
                                AddToActionStack(newDelayedAction2, Parent)
                            End If
                        Else
                            ' An existing entry for an IP that became invalid is removed; a valid
                            ' one queues nothing.
                            If IP_Obj.IsCorrectIP = False Then GoTo Del0
                        End If

                    Else
                        ' A current service whose DstService is Nothing only has its existing
                        ' entry removed, and CSVC is then Nothing in the queued item.
                        If SVC_AdrlistID.Length > 0 Then
Del0:
                            Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ServiceAdrList, CSVC, DelayedAction2.ActionType.Remove, False, "")
                            AddToActionStack(newDelayedAction2, Parent)
                        End If
                    End If

            Next

        Catch ex As Exception

            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the address-list command for the service held in DelayedAction_Obj.SVC. Entries are
    ''' added, kept or removed depending on the service's AddressList flag, the connection option
    ''' and whether the user still has the service.
    ''' </summary>
    Public Sub GetServiceAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) ' Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim SVC As Settings.CustomServiceInfo = DelayedAction_Obj.SVC
            ' SVC.GUID is read before the Nothing test below, so an item without a service ends in
            ' the Catch with an emptied command list.
            Dim AdrListID As String = IP_Obj.GetServicesAdrListIDs(MyConnection.GUID, SVC.GUID)
            Dim curSVC As CurServiceInfo = Nothing
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If IsNothing(SVC) Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Services = False Then GoTo RemoveELM
                If SVC.AddressList = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' curSVC is only looked up when the queued action was not Add. A queued Add that
                ' finds an existing entry becomes Change with curSVC still Nothing, so no disabled
                ' word is sent for it.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                Else
                    Dim flag As Boolean = False
                    ' For a queued Change or Remove, an existing entry whose service is no longer
                    ' among CurServices is removed.
                    For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                        If Usr.Billing.CurServices(i).DstGUID = SVC.GUID Then
                            flag = True
                            curSVC = Usr.Billing.CurServices(i)
                            Exit For
                        End If
                    Next
                    If flag = False Then
                        GoTo RemoveELM
                    End If
                End If
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Services = False Then Exit Sub
                ' Without an entry, a service whose AddressList flag is off gets none.
                If SVC.AddressList = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If

            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            ' The list name is a fixed prefix plus the service Name, so each
                            ' service has its own list.
                            DelayedCMD_arr.Add("=list=" & "MikroBill_LinkedServices_" & SVC.Name)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            If IsNothing(curSVC) = False Then
                                Dim __ServiceBloked As Boolean
                                ' BlockedWithNoMoney2 True disables the entry, False enables it.
                                __ServiceBloked = curSVC.BlockedWithNoMoney2
                                DelayedCMD_arr.Add("=disabled=" & IIf(__ServiceBloked, "yes", "no"))
                            End If
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                            If IsNothing(curSVC) = False Then
                                Dim __ServiceBloked As Boolean
                                __ServiceBloked = curSVC.BlockedWithNoMoney2
                                DelayedCMD_arr.Add("=disabled=" & IIf(__ServiceBloked, "yes", "no"))
                            End If
                        Else
                            ' An invalid IP removes the entry instead of updating it.
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Queues the white-IP list entry for each valid IP of a listed, linked user, with no
    ''' connection option as a gate. Whether the IP really qualifies is decided at send time by
    ''' GetWhiteUserAdrListCMD through CheckIsWhiteIP.
    ''' </summary>
    Public Sub CheckWhiteUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent

            Dim AdrListID As String = IP_Obj.GetWhiteUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If AdrListID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            Else
                ' Only an IP that became invalid removes an existing entry here; removed, unlinked
                ' or unlisted users were already sent to removal above.
                If IP_Obj.IsCorrectIP = False Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the on-users system list entry for each valid IP. NO_SYSTEM_ADRDRESS_LISTS turns the
    ''' whole check off, including removals.
    ''' </summary>
    Public Sub CheckOnUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetOnUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If


            ' There is no per-connection option here: each valid IP of a listed user gets an
            ' entry, and the enabled state is set by the builder.
            If AdrListID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            Else
                If IP_Obj.IsCorrectIP = False Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the on-users list entry, whose disabled word carries access state: 'no' makes the
    ''' entry live, 'yes' turns it off. ChangeOnlyState is passed to SetAdrlist so a state-only
    ''' update does not rewrite the comment and address. DoDelayedActions2 passes False.
    ''' </summary>
    Public Sub GetOnUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal Parent As MikroTikObjects, Optional ByVal ChangeOnlyState As Boolean = False) 'Формирует команду для Adr_List
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            ' accidentFreeAccess is set only when accident mode, accident speed and the NoAccess
            ' speed type are all on, and this connection's GUID or the fixed GUID constant is in
            ' AccidentLinkedGUIDs.
            Dim accidentFreeAccess As Boolean = False
            If MyParams.UseAccidentMode Then
                If MyParams.UseAccidentSpeed Then
                    If MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess Then
                        If (MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1) Or (MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1) Then
                            accidentFreeAccess = True
                        End If
                    End If
                End If
            End If

            ' Later rules override earlier ones. Start from 'no' for an active user outside
            ' accident mode or with friendly access. AccessWhenBlocked forces 'no'. A group that
            ' blocks without agent forces 'yes' when no agent is connected. Unless
            ' ActivateInAllTiks is set, activity last seen through another connection forces
            ' 'yes'. For example, StatusON True with LastActivityFromTikGUID 7 while this
            ' connection is 9 gives 'yes'.
            Dim __Enable As String = IIf(((Usr.Billing.StatusON And (accidentFreeAccess = False)) Or IsFriendlyAccess(Usr)), "no", "yes")
            If Usr.Billing.Tarif.AccessWhenBlocked Then __Enable = "no"
            If Usr.Billing.Group.BlockWithoutAgent Then
                If Usr.ActiveState.ConnectedAgent = False Then __Enable = "yes"
            End If

            If MyParams.ActivateInAllTiks = False Then
                ' A LastActivityFromTikGUID of 0 never triggers this rule, so a user with no
                ' recorded activity keeps the value worked out above.
                If Usr.ActiveState.LastActivityFromTikGUID > 0 And Not Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID Then
                    __Enable = "yes"
                End If
            End If

            Dim AdrListID As String = IP_Obj.GetOnUsersAdrListID(MyConnection.GUID)

            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add for an IP that already has an entry becomes a set.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBill_Users")

                            DelayedCMD_arr.Add("=disabled=" & __Enable)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            ' Only the set path honours ChangeOnlyState; add always writes the
                            ' full entry.
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, ChangeOnlyState)
                            DelayedCMD_arr.Add("=disabled=" & __Enable)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the white-IP list entry. CheckIsWhiteIP gates both creating and keeping it, and a set
    ''' only refreshes the comment and address.
    ''' </summary>
    Public Sub GetWhiteUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP

            Dim AdrListID As String = IP_Obj.GetWhiteUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                ' An entry whose IP no longer passes CheckIsWhiteIP is removed when its item is
                ' processed.
                If Not CheckIsWhiteIP(IP_Obj) Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If Not CheckIsWhiteIP(IP_Obj) Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then

                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_WhiteIP_Users")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the all-users entry ID for this IP to decide between queuing an add and a remove.
    ''' NO_SYSTEM_ADRDRESS_LISTS turns the check off.
    ''' </summary>
    Public Sub CheckAllUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetAllUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If


            If AdrListID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            Else
                If IP_Obj.IsCorrectIP = False Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the all-users list entry. It is added enabled with comment and address, a set
    ''' refreshes the comment and address, and it is removed when the user is gone, unlinked,
    ''' unlisted or the IP is invalid.
    ''' </summary>
    Public Sub GetAllUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Adr_List
        Try
            ' Like the check, the builder builds nothing when system address lists are switched
            ' off, so existing entries are not removed then either.
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim AdrListID As String = IP_Obj.GetAllUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBill_All_Users")

                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The off-users entry exists for each valid IP only while Address_Lists_CreateFor_OFFClients
    ''' is on. An existing entry is removed when the option is off, the IP is invalid, or the user
    ''' is removed, unlinked or unlisted.
    ''' </summary>
    Public Sub CheckOffUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetOffUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM

            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_OFFClients Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of the on-users list with the sense of disabled reversed: 'yes' is written when
    ''' the user has access, so the entry is live only for users without access.
    ''' </summary>
    Public Sub GetOffUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, Optional ByVal ChangeOnlyState As Boolean = False) 'Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            ' __TarStatus becomes True for an active user, for AccessWhenBlocked, for friendly
            ' access, or, when ActivateInAllTiks is off, for activity through another connection.
            ' True gives disabled 'yes'.
            Dim __TarStatus As Boolean = Usr.Billing.StatusON
            If Usr.Billing.Tarif.AccessWhenBlocked = True Then __TarStatus = True
            If IsFriendlyAccess(Usr) Then __TarStatus = True
            If MyParams.ActivateInAllTiks = False Then
                If Usr.ActiveState.LastActivityFromTikGUID > 0 And Not Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID Then
                    __TarStatus = True
                End If
            End If

            ' For example, StatusON False with none of the overrides gives 'no', so a blocked
            ' user's entry is enabled.
            Dim __Enable As String = IIf(__TarStatus, "yes", "no")
            If Usr.Billing.Group.BlockWithoutAgent Then
                ' A group that blocks without agent sets 'no' when no agent is connected, putting
                ' the IP in the off list whatever the billing state.
                If Usr.ActiveState.ConnectedAgent = False Then __Enable = "no"
            End If
            Dim AdrListID As String = IP_Obj.GetOffUsersAdrListID(MyConnection.GUID)

            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                ' Turning the option off removes existing entries when their items are processed.
                If MyConnection.Address_Lists_CreateFor_OFFClients = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_OFFClients = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBill_OFF_Users")

                            DelayedCMD_arr.Add("=disabled=" & __Enable)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, ChangeOnlyState)
                            DelayedCMD_arr.Add("=disabled=" & __Enable)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' A tariff list entry needs Address_Lists_CreateFor_Tarifs, a named tariff and a valid IP. An
    ''' unnamed tariff or an invalid IP removes an existing entry.
    ''' </summary>
    Public Sub CheckTariffOnAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetTarifUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM

            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs Then
                If AdrListID.Length = 0 Then
                    If Usr.Billing.Tarif.Name.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(newDelayedAction2, Parent)
                        End If
                    End If
                Else
                    If Usr.Billing.Tarif.Name.Length = 0 Or IP_Obj.IsCorrectIP = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the per-tariff list entry. Its list name is a fixed prefix plus the tariff's
    ''' NameToMangle.
    ''' </summary>
    Public Sub GetTariffOnAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim __AdrListName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & Usr.Billing.Tarif.NameToMangle, "")
            ' __Enable is the disabled flag. It is True, sent as 'yes', when the user is off or in
            ' turbo, so the entry is live only for an active user at normal speed. Activity
            ' through another connection, when ActivateInAllTiks is off, forces False, so the
            ' entry is then live.
            Dim __Enable As Boolean = (Usr.Billing.StatusON = False Or IsTurbo(Usr, 0))
            If MyParams.ActivateInAllTiks = False Then
                If Usr.ActiveState.LastActivityFromTikGUID > 0 And Not Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID Then
                    __Enable = False
                End If
            End If


            Dim AdrListID As String = IP_Obj.GetTarifUsersAdrListID(MyConnection.GUID)

            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Tarifs = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    ' An unnamed tariff builds no add, because the list name would have no suffix.
                    If Usr.Billing.Tarif.Name.Length > 0 And IP_Obj.IsCorrectIP Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_" & Usr.Billing.Tarif.NameToMangle)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=disabled=" & IIf(__Enable, "yes", "no"))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                            ' Rewriting the list name moves an existing entry when the tariff or
                            ' its NameToMangle changes.
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_" & Usr.Billing.Tarif.NameToMangle)
                            DelayedCMD_arr.Add("=disabled=" & IIf(__Enable, "yes", "no"))
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same as the tariff list check, but gated by Address_Lists_CreateFor_Tarifs_OFF and using the
    ''' tariff-off entry ID.
    ''' </summary>
    Public Sub CheckTariffOffAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetTarifOffUsersAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF Then
                If AdrListID.Length = 0 Then
                    ' Add is only queued for a valid IP on a named tariff.
                    If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or Usr.Billing.Tarif.Name.Length = 0 Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tariff-off list entry, named with a fixed prefix plus the tariff's NameToMangle.
    ''' </summary>
    Public Sub GetTariffOffAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim __AdrListName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_OFF_" & Usr.Billing.Tarif.NameToMangle, "")
            ' Here True is sent as 'yes'. Active users, AccessWhenBlocked and activity through
            ' another connection disable the entry, so it is live only for a blocked user on this
            ' connection.
            Dim __Enable As Boolean = Usr.Billing.StatusON
            If Usr.Billing.Tarif.AccessWhenBlocked Then __Enable = True
            If MyParams.ActivateInAllTiks = False Then
                If Usr.ActiveState.LastActivityFromTikGUID > 0 And Not Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID Then
                    __Enable = True
                End If
            End If

            Dim AdrListID As String = IP_Obj.GetTarifOffUsersAdrListID(MyConnection.GUID)

            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_OFF_" & Usr.Billing.Tarif.NameToMangle)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=disabled=" & IIf(__Enable, "yes", "no"))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                            ' The set rewrites the list name, so a tariff change moves the
                            ' existing entry to the new tariff's list.
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_OFF_" & Usr.Billing.Tarif.NameToMangle)
                            DelayedCMD_arr.Add("=disabled=" & IIf(__Enable, "yes", "no"))
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' The credit list entry exists only while the connection option is on, IsCredit is True, the
    ''' tariff is named and the IP is valid. Losing any of these removes an existing entry.
    ''' </summary>
    Public Sub CheckCreditAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetCreditUsersTariffAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or Usr.Billing.Tarif.Name.Length = 0 Or Usr.Billing.IsCredit = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the credit-tariff list entry at send time, with the same conditions as the check.
    ''' </summary>
    Public Sub GetCreditAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim __AdrListName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & Usr.Billing.Tarif.NameToMangle, "")

            Dim AdrListID As String = IP_Obj.GetCreditUsersTariffAdrListID(MyConnection.GUID)

            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    ' Credit entries are added without a disabled word.
                    If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_Tarif_Credit_" & Usr.Billing.Tarif.NameToMangle)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                            ' The set refreshes only the comment and address and keeps the list
                            ' name already on the router.
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The promised-payment entry follows IsPromisedPay for the user, called with the arguments 0,
    ''' False, False, while Address_Lists_CreateFor_DelayedFee is on.
    ''' </summary>
    Public Sub CheckDelayedPayAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetDelayedPayAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM

            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_DelayedFee Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And IsPromisedPay(Usr, 0, False, False) Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    ' An existing entry is removed once the IP is invalid or the promised payment
                    ' no longer applies.
                    If IP_Obj.IsCorrectIP = False Or IsPromisedPay(Usr, 0, False, False) = False Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If

            End If
        Catch ex As Exception

            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the promised-payment list entry at send time, re-checking the option and
    ''' IsPromisedPay.
    ''' </summary>
    Public Sub GetDelayedPayAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim AdrListID As String = IP_Obj.GetDelayedPayAdrListID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.Address_Lists_CreateFor_DelayedFee = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_DelayedFee = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP And IsPromisedPay(Usr, 0, False, False) Then
                        If AdrListID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            ' The list name uses the tariff's DelayedFee.Name; the set path below
                            ' does not rewrite it.
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_PromisedPay_" & Usr.Billing.Tarif.DelayedFee.Name)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And IsPromisedPay(Usr, 0, False, False) Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' The balance list entry exists while LanFromBallance is non-empty and the IP is valid, except
    ''' for the IP equal to MyParams.Server_IP, compared as integers via ConvertIPtoINT.
    ''' </summary>
    Public Sub CheckBalanceAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)  'Коригируем записи пользователей в Adr_List
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim AdrListID As String = IP_Obj.GetLanBallanceID(MyConnection.GUID)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If Usr.Billing.LanFromBallance.Length > 0 Then
                If AdrListID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And Usr.Billing.LanFromBallance.Length > 0 Then
                        ' The comparison is on integers, so the server's own address is never
                        ' added to a balance list.
                        Dim __ServerIPasINT As Int32 = ConvertIPtoINT(MyParams.Server_IP)
                        If Not __ServerIPasINT = IP_Obj.IP_INT Then
                            Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(newDelayedAction2, Parent)
                        End If
                    End If
                Else
                    ' An existing entry is removed when the IP became invalid or LanFromBallance
                    ' was emptied.
                    If IP_Obj.IsCorrectIP = False Or Usr.Billing.LanFromBallance.Length = 0 Then GoTo RemoveELM
                End If
            Else
                If AdrListID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the balance list entry. It is kept only on the connection the user was last active
    ''' through, and never for the server's own IP.
    ''' </summary>
    Public Sub GetBalanceAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Adr_List
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP

            Dim AdrListID As String = IP_Obj.GetLanBallanceID(MyConnection.GUID)
            Dim __ServerIPasINT As Int32 = ConvertIPtoINT(MyParams.Server_IP)
            If AdrListID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If __ServerIPasINT = IP_Obj.IP_INT Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' An existing entry is kept only for the connection the user was last active
                ' through. A zero last-activity GUID removes it only after more than five minutes
                ' since BILLstartTime and only when the group's InfineteAdrList is off, so during
                ' the first five minutes an unknown activity source keeps it. Any other
                ' connection's GUID removes it at once.
                If Not Usr.ActiveState._LastActivityFromTikGUID = MyConnection.GUID Then
                    If Usr.ActiveState._LastActivityFromTikGUID = 0 Then
                        If (Now - BILLstartTime).TotalMinutes > 5 Then
                            If Not Usr.Billing.Group.InfineteAdrList Then
                                WriteToLog("[DBG] Balance " & DelayedAction_Obj.GUID & " Removed at: " & GetStackTrace(), False)
                                GoTo RemoveELM
                            End If
                        End If
                    Else
                        GoTo RemoveELM
                    End If
                Else
                    If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                ' Without an entry, one is built only when the user's last activity came through
                ' this connection.
                If Not Usr.ActiveState._LastActivityFromTikGUID = MyConnection.GUID Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP And Usr.Billing.LanFromBallance.Length > 0 Then
                        ' The server-IP exclusion is checked again at send time, so an entry
                        ' queued before Server_IP changed is not added.
                        If Not __ServerIPasINT = IP_Obj.IP_INT Then
                            If AdrListID.Length = 0 Then
                                'Добавляем запись
                                DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                                DelayedCMD_arr.Add("=list=" & "MikroBILL_LanBallance_" & Usr.Billing.LanFromBallance)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)

                            Else
                                GoTo CaseChange
                            End If
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If AdrListID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And Usr.Billing.LanFromBallance.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, AdrListID, IP_Obj, False)

                            ' The set rewrites the list name, so a changed LanFromBallance value
                            ' moves the entry.
                            DelayedCMD_arr.Add("=list=" & "MikroBILL_LanBallance_" & Usr.Billing.LanFromBallance)

                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If
                Case DelayedAction2.ActionType.Remove
RemoveELM:

                    If AdrListID.Length > 0 Then
DeleteELM:
                        RemoveAdrlist(DelayedCMD_arr, AdrListID, DelayedAction_Obj)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps a user-manager user for each valid single IP while the group has SyncToUserManager. An
    ''' existing one is removed for a range or invalid IP, or for a removed, unlinked or unlisted
    ''' user.
    ''' </summary>
    Public Sub CheckUserManager(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = IP_Obj.Parent
            Dim UsrMngID As String = IP_Obj.GetUserManagerID(MyConnection.GUID)
            If UsrMngID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If IP_Obj.IsRangeIP Or (IP_Obj.IsCorrectIP = False) Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' An existing user-manager entry with the option still on queues nothing here; only
            ' add and remove are decided.
            If Usr.Billing.Group.SyncToUserManager Then
                If UsrMngID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                End If
            Else
                If UsrMngID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates or updates the user-manager user with login, password, personal fields and comment.
    ''' After a successful add or change, DoDelayedActions2 also clears the user's profiles and
    ''' creates and activates one from the group or tariff.
    ''' </summary>
    Public Sub GetUserManagerCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim UsrMngID As String = IP_Obj.GetUserManagerID(MyConnection.GUID)

            If UsrMngID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.Group.SyncToUserManager = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.Group.SyncToUserManager = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If Usr.Billing.Group.SyncToUserManager Then
                        If UsrMngID.Length = 0 Then
                            Dim __callerID As String = GetCallerID(IP_Obj)
                            ' And binds tighter than Or, so the user is written when it has a
                            ' valid single IP, or when the tariff uses caller ID and the caller ID
                            ' is longer than six characters.
                            If (IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Or (Usr.Billing.Tarif.UseCallerID And __callerID.Length > 6)) Then
                                DelayedCMD_arr.Add("/tool/user-manager/user/add")
                                ' On add, the caller-id word is sent whenever the tariff uses
                                ' caller ID, even if GetCallerID returns a short value.
                                If Usr.Billing.Tarif.UseCallerID Then DelayedCMD_arr.Add("=caller-id=" & GetCallerID(IP_Obj))
                                ' Disabled is 'no' for an active user, for a group that does not
                                ' change user state, or for friendly access.
                                DelayedCMD_arr.Add("=disabled=" & IIf((Usr.Billing.StatusON Or Not Usr.Billing.Group.UserManagerChangeUserState Or IsFriendlyAccess(Usr)), "no", "yes"))
                                If Usr.Billing.Group.UserManagerCustomer.Length > 0 Then DelayedCMD_arr.Add("=customer=" & Usr.Billing.Group.UserManagerCustomer)
                                DelayedCMD_arr.Add("=email=" & Usr.PersonalInfo.Mail)
                                DelayedCMD_arr.Add("=first-name=" & Usr.PersonalInfo.Name_Translit)
                                DelayedCMD_arr.Add("=last-name=" & Usr.PersonalInfo.SecondName_Translit)
                                ' The ip-address word is left out on add when the IP is not a
                                ' valid single address.
                                If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then
                                    DelayedCMD_arr.Add("=ip-address=" & IP_Obj.IP)
                                End If
                                DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                                DelayedCMD_arr.Add("=username=" & Usr.Autorize.Login)
                            End If
                        Else
                            GoTo CaseChange
                        End If
                    Else
                        ' When the group stops syncing, an existing user is removed.
                        If UsrMngID.Length > 0 Then
                            GoTo RemoveELM
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If UsrMngID.Length > 0 Then
                        Dim __callerID As String = GetCallerID(IP_Obj)
                        If (IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Or (Usr.Billing.Tarif.UseCallerID And __callerID.Length > 6)) Then
                            DelayedCMD_arr.Add("/tool/user-manager/user/set")
                            DelayedCMD_arr.Add("=.id=" & UsrMngID)
                            ' On set, caller-id and ip-address are always sent, empty or as the
                            ' fixed placeholder address when unusable, so stale values on the
                            ' router are overwritten.
                            If Usr.Billing.Tarif.UseCallerID And __callerID.Length > 6 Then DelayedCMD_arr.Add("=caller-id=" & __callerID) Else DelayedCMD_arr.Add("=caller-id=")
                            DelayedCMD_arr.Add("=disabled=" & IIf((Usr.Billing.StatusON Or Not Usr.Billing.Group.UserManagerChangeUserState Or IsFriendlyAccess(Usr)), "no", "yes"))
                            If Usr.Billing.Group.UserManagerCustomer.Length > 0 Then DelayedCMD_arr.Add("=customer=" & Usr.Billing.Group.UserManagerCustomer)
                            DelayedCMD_arr.Add("=email=" & Usr.PersonalInfo.Mail)
                            DelayedCMD_arr.Add("=first-name=" & Usr.PersonalInfo.Name_Translit)
                            DelayedCMD_arr.Add("=last-name=" & Usr.PersonalInfo.SecondName_Translit)
                            If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then DelayedCMD_arr.Add("=ip-address=" & IP_Obj.IP) Else DelayedCMD_arr.Add("=ip-address=0.0.0.0")
                            DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                            DelayedCMD_arr.Add("=username=" & Usr.Autorize.Login)
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If UsrMngID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/tool/user-manager/user/remove")
                        DelayedCMD_arr.Add("=numbers=" & UsrMngID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Per-user check of the hotspot user, keyed by the ID held in ActiveState rather than per IP.
    ''' It queues an Add carried by the user's first IP_MAC entry when HotSpot is on and no ID is
    ''' stored, and a Remove when HotSpot is off. An existing hotspot user is not queued again here.
    ''' </summary>
    Public Sub CheckHotSpot(ByVal Usr As User, ByVal MyConnection As Settings.Connection)
        Try
            Try
                Dim __HotSpotID As String = Usr.ActiveState.GetHotSpotUserID(MyConnection.GUID)
                ' IP_MAC(0) throws for a user without entries; the inner Catch logs it.
                Dim IP_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(0)
                If __HotSpotID.Length > 0 Then
                    If Usr.Billing.IsRemoved Then GoTo RemoveELM
                    If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                    If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                Else
                    If Usr.Billing.IsRemoved Then Exit Sub
                    If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                End If
                If Usr.Autorize.HotSpot Then
                    If __HotSpotID.Length = 0 Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)

                    Else
                    End If

                Else
                    If __HotSpotID.Length > 0 Then
RemoveELM:
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                End If


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other builders, this one does I/O itself. It prints the hotspot cookie IDs for
    ''' the user's login on MTik4 with API logging switched off, then builds a remove for the first
    ''' returned item. If the link drops, nothing is built.
    ''' </summary>
    Public Sub GetHotSpotCookieCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP

            ' API logging is switched off only around the three sends, and is back on before the
            ' reply is read.
            Parent.MTik4.TemporaryNoWriteAPIlogs = True
            Parent.MTik4.Send("/ip/hotspot/cookie/print", False)
            Parent.MTik4.Send("=.proplist=.id", False)
            ' True on the last word ends the sentence, so the query is complete after the user
            ' filter.
            Parent.MTik4.Send("?=user=" & Usr.Autorize.Login, True)
            Parent.MTik4.TemporaryNoWriteAPIlogs = False
            Dim ret As List(Of String) = Parent.MTik4.ReadToEnd(False, 0, False, False)
            If Parent.MTik4.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                Exit Sub
            End If
            If ret.Count > 0 Then
                DelayedCMD_arr.Add("/ip/hotspot/cookie/remove")
                ' Only the first cookie is removed per action, and ret.Item(0) is used directly as
                ' the .id value.
                DelayedCMD_arr.Add("=.id=" & ret.Item(0))
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the hotspot user with address, optional MAC, login, password and comment, and sets
    ''' its disabled state from billing, agent and accident rules.
    ''' </summary>
    Public Sub GetHotSpotCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim __HotSpotID As String = IP_Obj.Parent.ActiveState.GetHotSpotUserID(MyConnection.GUID)
            Dim accidentFreeAccess As Boolean = False
            If MyParams.UseAccidentMode Then
                If MyParams.UseAccidentSpeed Then
                    If MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess Then
                        If (MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1) Or (MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1) Then
                            accidentFreeAccess = True
                        End If
                    End If
                End If
            End If
            ' __Blocked is the disabled word. It is 'no' for active or friendly users and for
            ' AccessWhenBlocked, and 'yes' when the group blocks without agent and none is
            ' connected.
            Dim __Blocked As String = If((Usr.Billing.StatusON Or IsFriendlyAccess(Usr)), "no", "yes")
            If Usr.Billing.Tarif.AccessWhenBlocked Then __Blocked = "no"
            If Usr.Billing.Group.BlockWithoutAgent Then
                If Usr.ActiveState.ConnectedAgent = False Then __Blocked = "yes"
            End If
            ' Accident no-access mode sets 'yes' last, so it overrides every other rule.
            If accidentFreeAccess Then __Blocked = "yes"

            If __HotSpotID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                ' A user whose HotSpot flag was turned off has its existing hotspot user removed.
                If Usr.Autorize.HotSpot = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Autorize.HotSpot = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If


            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If __HotSpotID.Length = 0 Then
                        DelayedCMD_arr.Add("/ip/hotspot/user/add")
                        If IP_Obj.IsCorrectIP Then
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        End If
                        ' The MAC is written on add only when it is valid and the connection has
                        ' WriteMACtoHotSpot.
                        If IP_Obj.IsCorrectMAC And MyConnection.WriteMACtoHotSpot Then DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                        DelayedCMD_arr.Add("=name=" & Usr.Autorize.Login)
                        DelayedCMD_arr.Add("=disabled=" & __Blocked)
                        DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                        DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                    Else
                        GoTo CaseChange
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If __HotSpotID.Length > 0 Then
                        If Usr.Autorize.HotSpot Then
                            DelayedCMD_arr.Add("/ip/hotspot/user/set")
                            DelayedCMD_arr.Add("=numbers=" & __HotSpotID)
                            ' A set always sends an address and a MAC. When the IP is invalid, or
                            ' the MAC is invalid or not to be written, fixed placeholder values
                            ' are sent so the old ones are replaced.
                            If IP_Obj.IsCorrectIP Then DelayedCMD_arr.Add("=address=" & IP_Obj.IP) Else DelayedCMD_arr.Add("=address=0.0.0.0")
                            If IP_Obj.IsCorrectMAC Then
                                If MyConnection.WriteMACtoHotSpot Then DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC) Else DelayedCMD_arr.Add("=mac-address=00:00:00:00:00:00")
                            Else
                                DelayedCMD_arr.Add("=mac-address=00:00:00:00:00:00")
                            End If
                            DelayedCMD_arr.Add("=name=" & Usr.Autorize.Login)
                            DelayedCMD_arr.Add("=disabled=" & __Blocked)
                            DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    If __HotSpotID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/ip/hotspot/user/remove")
                        DelayedCMD_arr.Add("=numbers=" & __HotSpotID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove

            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Wireless access-list entry keyed by MAC. It exists while the group has WriteToACL and the
    ''' MAC is valid, and is removed for removed, unlinked or unlisted users.
    ''' </summary>
    Public Sub CheckACL(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try

            Dim Usr As User = IP_Obj.Parent
            Dim __ACLUserID As String = IP_Obj.GetACLUserID(MyConnection.GUID)
            If __ACLUserID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.Group.WriteToACL = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.Group.WriteToACL = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If Usr.Billing.Group.WriteToACL Then

                If __ACLUserID.Length = 0 Then
                    ' An IP entry without a valid MAC gets no access-list entry.
                    If IP_Obj.IsCorrectMAC Then
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Add, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectMAC = False Then GoTo RemoveELM
                End If
            Else
                If __ACLUserID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception

            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the wireless access-list entry for the MAC on all interfaces. It is disabled when
    ''' StatusON is False.
    ''' </summary>
    Public Sub GetACL_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection) 'Формирует команду для Calling-Station-ID
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim Blocked As String = If(Usr.Billing.StatusON, "no", "yes")
            Dim __ACLUserID As String = IP_Obj.GetACLUserID(MyConnection.GUID)

            If __ACLUserID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.Group.WriteToACL = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.Group.WriteToACL = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectMAC Then
                        If __ACLUserID.Length = 0 Then
                            DelayedCMD_arr.Add("/interface/wireless/access-list/add")
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=disabled=" & Blocked)
                            ' The entry is not tied to one interface; both add and set write
                            ' 'all'.
                            DelayedCMD_arr.Add("=interface=all")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            GoTo CaseChange
                        End If
                    End If

                Case DelayedAction2.ActionType.Change
CaseChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If __ACLUserID.Length > 0 Then
                        If IP_Obj.IsCorrectMAC Then
                            DelayedCMD_arr.Add("/interface/wireless/access-list/set")
                            DelayedCMD_arr.Add("=numbers=" & __ACLUserID)
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=disabled=" & Blocked)
                            DelayedCMD_arr.Add("=interface=all")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            ' A MAC that became invalid removes the entry instead of updating it.
                            GoTo RemoveELM
                        End If
                    Else
                        GoTo CaseADD
                    End If
                Case DelayedAction2.ActionType.Remove
RemoveELM:


                    If __ACLUserID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/interface/wireless/access-list/remove")
                        DelayedCMD_arr.Add("=numbers=" & __ACLUserID)
                    End If

                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception

            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only ever queues a Remove. An active PPP session on this connection is dropped when the user
    ''' is off and ProcessPPP is on, when the user is unlinked, or when the user is removed.
    ''' </summary>
    Public Sub CheckPPPactive(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = IP_Obj.Parent
            If (Usr.Billing.StatusON = False And MyConnection.ProcessPPP) Or (Usr.Billing.LinkedToTik3(MyConnection, False) = False) Or Usr.Billing.IsRemoved Then
                ' Nothing is queued when no session ID is stored for this connection, so a session
                ' the system has not recorded is left alone.
                Dim __PPPactiveID As String = IP_Obj.GetPPPActiveID(MyConnection.GUID)
                If __PPPactiveID.Length > 0 Then


                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the removal of an active PPP session. The stored session ID is cleared as soon as the
    ''' remove is built, before any reply arrives. The action is always marked Remove, so
    ''' DoDelayedActions2 then stores whatever single-line reply comes back.
    ''' </summary>
    Public Sub GetPPPactiveCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)  'Для команд на удаление PPP-сесий
        Try

            Dim __PPPactiveID As String = DelayedAction_Obj.IP.GetPPPActiveID(MyConnection.GUID)
            If __PPPactiveID.Length > 0 Then
                DelayedCMD_arr.Add("/ppp/active/remove")
                DelayedCMD_arr.Add("=.id=" & __PPPactiveID)
                DelayedAction_Obj.IP.SetPPPActiveID("", MyConnection.GUID)
            End If
            DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps a PPP secret for dial-in users while ProcessPPP2 is on; range IPs get none. An
    ''' existing secret is removed for removed, non-dial-in, range-IP or unlinked users, and when
    ''' ProcessPPP2 is off.
    ''' </summary>
    Public Sub CheckPPP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim __PPPUserID As String = IP_Obj.GetPPPUsersID(MyConnection.GUID)
            Dim Usr As User = IP_Obj.Parent
            If __PPPUserID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If IP_Obj.IsRangeIP = True Then GoTo RemoveELM
                If Usr.Autorize.DialIn = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Autorize.DialIn = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If Usr.Autorize.DialIn Then
                ' With ProcessPPP2 on, an existing secret queues nothing here; changes are built
                ' only when other code queues a Change.
                If MyConnection.ProcessPPP2 Then
                    If __PPPUserID.Length = 0 Then
                        If IP_Obj.IsRangeIP = False Then
                            Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Add, False, "")
                            AddToActionStack(newDelayedAction2, Parent)

                        End If
                    End If
                Else
                    If __PPPUserID.Length > 0 Then
RemoveELM:
                        Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                        AddToActionStack(newDelayedAction2, Parent)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the PPP secret add or set. Clearing steps that cannot share the same sentence are
    ''' queued as separate prebuilt strings in Parent.DelayedActions. Go runs DoDelayedActions
    ''' before this method, so those strings go out on a later tick.
    ''' </summary>
    Public Sub GetPPPCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim __PPPUserID As String = IP_Obj.GetPPPUsersID(MyConnection.GUID)
            If __PPPUserID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Autorize.DialIn = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                ' Turning ProcessPPP2 off removes secrets when their items are processed.
                If MyConnection.ProcessPPP2 = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add for an IP that already has a secret becomes a set.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Autorize.DialIn = False Then Exit Sub
                If MyConnection.ProcessPPP2 = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If __PPPUserID.Length = 0 Then
                        Dim __gateway As String = ""
                        ' The gateway is only looked up for a valid IP; otherwise local-address is
                        ' left out below.
                        If IP_Obj.IsCorrectIP Then __gateway = GetGatewayIP(IP_Obj)
                        ' disabled is 'yes' only for a user with StatusON False, and ProcessPPP
                        ' off or friendly access turn it back to 'no'.
                        Dim __enable As String = "no"
                        If Usr.Billing.StatusON = False Then __enable = "yes"
                        If MyConnection.ProcessPPP = False Then __enable = "no"
                        If IsFriendlyAccess(Usr) Then __enable = "no"
                        ' The IP's position among the user's entries picks the credentials. Index
                        ' 0 uses the user's login and password; any other index uses the entry's
                        ' AdditionalCrendential.
                        Dim IP_Idx As Integer = FindIPindexFromGUIDi(Usr, IP_Obj.GUID)

                        Dim __Login As String = ""
                        Dim __Pass As String = ""
                        If IP_Idx = 0 Then
                            __Login = Usr.Autorize.Login
                            __Pass = Usr.Autorize.Pass
                        Else
                            __Login = IP_Obj.AdditionalCrendential.Login
                            __Pass = IP_Obj.AdditionalCrendential.Pass
                        End If
                        ' A login shorter than two characters builds nothing on add, and the item
                        ' is dropped with Action2 still Add.
                        If __Login.Length < 2 Then
                            Exit Sub
                        End If
                        DelayedCMD_arr.Add("/ppp/secret/add")
                        DelayedCMD_arr.Add("=name=" & __Login)
                        DelayedCMD_arr.Add("=password=" & __Pass)
                        DelayedCMD_arr.Add("=profile=" & Usr.Billing.PPPprofile)
                        Dim __Comment As String = GetComment(Usr, True) & " (EldaTor)"
                        ' local-address is written only when NoWriteGetway is False for Parent and
                        ' the gateway text is longer than six characters.
                        If Not Usr.Billing.NoWriteGetway(Parent) Then
                            If __gateway.Length > 6 Then
                                DelayedCMD_arr.Add("=local-address=" & __gateway)
                            End If
                        End If
                        ' remote-address is RealIP, written only for a valid single IP with a
                        ' non-empty RealIP.
                        If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False And IP_Obj.RealIP.Length > 0 Then
                            DelayedCMD_arr.Add("=remote-address=" & IP_Obj.RealIP)
                        End If
                        If Usr.Autorize.DialInName.Length > 0 Then
                            ' A one-character DialInName is replaced by 'any' on the user object
                            ' itself, so the change lasts beyond this command.
                            If Usr.Autorize.DialInName.Length = 1 Then Usr.Autorize.DialInName = "any"
                            DelayedCMD_arr.Add("=service=" & Usr.Autorize.DialInName)
                        End If
                        ' CallerIDMode 0 uses a RealIP of 7 to 15 characters, mode 1 the MAC, and
                        ' modes 2 and 3 the entry's CallerID of 2 to 19 characters. With no usable
                        ' value, no caller-id word is sent on add.
                        If Usr.Billing.Tarif.UseCallerID Then
                            If Usr.Billing.Tarif.CallerIDMode = 0 Then
                                If IP_Obj.RealIP.Length > 6 And IP_Obj.RealIP.Length < 16 Then DelayedCMD_arr.Add("=caller-id=" & IP_Obj.RealIP)
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 1 Then
                                If IP_Obj.IsCorrectMAC Then DelayedCMD_arr.Add("=caller-id=" & IP_Obj.MAC)
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 2 Or Usr.Billing.Tarif.CallerIDMode = 3 Then
                                If IP_Obj.CallerID.Length > 1 And IP_Obj.CallerID.Length < 20 Then DelayedCMD_arr.Add("=caller-id=" & IP_Obj.CallerID)
                            End If
                        End If

                        DelayedCMD_arr.Add("=comment=" & __Comment)
                        DelayedCMD_arr.Add("=disabled=" & __enable)
                    Else
                        GoTo CaseChange
                    End If
                Case DelayedAction2.ActionType.Change
                    If __PPPUserID.Length > 0 Then
' CaseChange lies inside this If, so a GoTo from the add branch lands here without the outer
' length test.
CaseChange:
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                        Dim __gateway2 As String = ""
                        ' On set, the gateway is taken only when RealIP is longer than six
                        ' characters, and local-address is written when the result is non-empty.
                        If IP_Obj.RealIP.Length > 6 Then __gateway2 = GetGatewayIP(IP_Obj)
                        If __PPPUserID.Length > 0 Then
                            Dim MyString As New StringBuilder
                            Dim __Comment As String = GetComment(Usr, True) & " (EldaTor)"
                            Dim IP_Idx As Integer = FindIPindexFromGUIDi(Usr, IP_Obj.GUID)

                            Dim idx As Int32 = Usr.Autorize.IP_MAC.IndexOf(IP_Obj)
                            Dim __Login As String = ""
                            Dim __Pass As String = ""
                            If IP_Idx = 0 Then
                                __Login = Usr.Autorize.Login
                                __Pass = Usr.Autorize.Pass
                            Else
                                __Login = IP_Obj.AdditionalCrendential.Login
                                __Pass = IP_Obj.AdditionalCrendential.Pass
                            End If
                            ' On change, a missing login removes the secret instead of setting one
                            ' with wrong credentials.
                            If __Login.Length < 2 Then
                                GoTo RemoveELM
                            End If

                            DelayedCMD_arr.Add("/ppp/secret/set")
                            DelayedCMD_arr.Add("=.id=" & __PPPUserID)
                            DelayedCMD_arr.Add("=name=" & __Login)
                            DelayedCMD_arr.Add("=password=" & __Pass)
                            DelayedCMD_arr.Add("=profile=" & Usr.Billing.PPPprofile)
                            ' When a caller ID cannot be written in this set, a separate set with
                            ' an empty caller-id is queued as a prebuilt string, which clears the
                            ' old value on the router. The same happens when the tariff does not
                            ' use caller ID at all.
                            If Usr.Billing.Tarif.UseCallerID Then
                                If Usr.Billing.Tarif.CallerIDMode = 0 Then

                                    If IP_Obj.RealIP.Length > 6 And IP_Obj.RealIP.Length < 16 Then
                                        DelayedCMD_arr.Add("=caller-id=" & IP_Obj.RealIP)
                                    Else
                                        MyString.Append(ReturnWithLen("/ppp/secret/set"))
                                        MyString.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                        MyString.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                        Parent.DelayedActions.Add(MyString)
                                    End If
                                End If
                                If Usr.Billing.Tarif.CallerIDMode = 1 Then
                                    If IP_Obj.IsCorrectMAC Then
                                        DelayedCMD_arr.Add("=caller-id=" & IP_Obj.MAC)
                                    Else
                                        MyString.Append(ReturnWithLen("/ppp/secret/set"))
                                        MyString.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                        MyString.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                        Parent.DelayedActions.Add(MyString)
                                    End If
                                End If
                                If Usr.Billing.Tarif.CallerIDMode = 2 Or Usr.Billing.Tarif.CallerIDMode = 3 Then
                                    If IP_Obj.CallerID.Length > 1 And IP_Obj.CallerID.Length < 20 Then
                                        DelayedCMD_arr.Add("=caller-id=" & IP_Obj.CallerID)
                                    Else
                                        MyString.Append(ReturnWithLen("/ppp/secret/set"))
                                        MyString.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                        MyString.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                        Parent.DelayedActions.Add(MyString)
                                    End If
                                End If
                            Else
                                MyString.Append(ReturnWithLen("/ppp/secret/set"))
                                MyString.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                MyString.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                Parent.DelayedActions.Add(MyString)
                            End If
                            DelayedCMD_arr.Add("=comment=" & __Comment)
                            If Not Usr.Billing.NoWriteGetway(Parent) Then
                                If __gateway2.Length > 0 Then
                                    DelayedCMD_arr.Add("=local-address=" & __gateway2)
                                End If
                            End If
                            ' Without a valid single IP and RealIP, two separate unset commands
                            ' clear remote-address and local-address through the prebuilt queue.
                            If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False And IP_Obj.RealIP.Length > 0 Then
                                DelayedCMD_arr.Add("=remote-address=" & IP_Obj.RealIP)
                            Else
                                Dim MyString2 As New StringBuilder
                                MyString2.Append(ReturnWithLen("/ppp/secret/unset"))
                                MyString2.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                MyString2.Append(ReturnWithLen("=value-name=remote-address") & vbNullChar)
                                Parent.DelayedActions.Add(MyString2)
                                MyString2 = New StringBuilder
                                MyString2.Append(ReturnWithLen("/ppp/secret/unset"))
                                MyString2.Append(ReturnWithLen("=.id=" & __PPPUserID))
                                MyString2.Append(ReturnWithLen("=value-name=local-address") & vbNullChar)
                                Parent.DelayedActions.Add(MyString2)
                            End If
                            If Usr.Autorize.DialInName.Length > 0 Then
                                DelayedCMD_arr.Add("=service=" & Usr.Autorize.DialInName)
                            End If

                            ' disabled is only managed when ProcessPPP is on: the secret is
                            ' disabled for StatusON False unless AccessWhenBlocked applies, and an
                            ' active user last seen through another connection is disabled unless
                            ' ActivateInAllTiks is set. With ProcessPPP off the secret is always
                            ' enabled.
                            If MyConnection.ProcessPPP Then
                                Dim __isdabled As String = "no"

                                If Usr.Billing.StatusON = False Then __isdabled = "yes"
                                If Usr.Billing.Tarif.AccessWhenBlocked Then __isdabled = "no"
                                If MyConnection.ProcessPPP = False Then __isdabled = "no"
                                ' With LastActivityFromTikGUID 4 and this connection 9, an active
                                ' user's secret here is disabled.
                                If Usr.Billing.StatusON And (Usr.ActiveState.LastActivityFromTikGUID > 0 And Not Usr.ActiveState.LastActivityFromTikGUID = MyConnection.GUID) And Not MyParams.ActivateInAllTiks Then
                                    __isdabled = "yes"
                                End If
                                DelayedCMD_arr.Add("=disabled=" & __isdabled)
                            Else
                                DelayedCMD_arr.Add("=disabled=" & "no")
                            End If
                        End If
                    Else
                        GoTo CaseADD
                    End If

                Case DelayedAction2.ActionType.Remove
RemoveELM:
                    ' Removal needs a stored secret ID; otherwise only the action type is set.
                    If __PPPUserID.Length > 0 Then
DeleteELM:
                        DelayedCMD_arr.Add("/ppp/secret/remove")
                        DelayedCMD_arr.Add("=.id=" & __PPPUserID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the simple-queue add or set for the whole user, with all IPs in one target. It
    ''' decides the target, queue kinds, guaranteed rates, burst and limits, and leaves the list
    ''' empty when no usable target exists.
    ''' </summary>
    Public Sub GetSpdCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal MT_Obj As MikroTikObjects) 'Формирует команду добавления спидовых очередей
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim SPD_LimID As String = Usr.ActiveState.GetSPDLimID(MyConnection.GUID)
            ' _CreateSpd comes from IsNeedCreateSimpleQueue and decides whether the queue should
            ' exist at all. False removes an existing queue and stops a new one.
            Dim _CreateSpd As Boolean = IsNeedCreateSimpleQueue(Usr, MyConnection)
            If SPD_LimID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If MyConnection.UseSimpleQueues = False Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
                If _CreateSpd = False Then GoTo RemoveELM
                If UsersArray.IndexOf(Usr) < 0 Then GoTo RemoveELM
                ' A queued Add that finds a stored queue ID becomes a set of that queue.
                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add) Then DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If MyConnection.UseSimpleQueues = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If _CreateSpd = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2

                Case DelayedAction2.ActionType.Add
CaseADD:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    DelayedCMD_arr.Add("/queue/simple/add")
                    If Not MyConnection.NoSendOthersLimitsDown Then
                        ' A new queue is placed before the router item with ID '*0', unless
                        ' NoSendOthersLimitsDown is set.
                        DelayedCMD_arr.Add("=place-before=*0")
                    End If
                Case DelayedAction2.ActionType.Change
                    If SPD_LimID.Length > 0 Then
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                        DelayedCMD_arr.Add("/queue/simple/set")
                        DelayedCMD_arr.Add("=numbers=" & SPD_LimID)
                    Else
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                        DelayedCMD_arr.Add("/queue/simple/add")
                        If Not MyConnection.NoSendOthersLimitsDown Then
                            DelayedCMD_arr.Add("=place-before=*0")
                        End If
                    End If

                Case DelayedAction2.ActionType.Remove
                    GoTo RemoveELM
                ' Any other action value sends nothing.
                Case Else
                    GoTo Esc1
            End Select
            '===зааполняем общ параметры для Add и Set==============================
            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, False))
            ' The queue name is a fixed prefix plus the login, giving one queue per user.
            DelayedCMD_arr.Add("=name=" & "EldaTor_" & Usr.Autorize.Login)

            Dim IP_Strings As New Text.StringBuilder
            'Сформируем список IP адресов
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                ' At most 128 entries, indexes 0 to 127, are looked at. A valid IP is taken as is;
                ' for dial-in users an invalid one falls back to PPP_IP when it is 7 to 15
                ' characters long. Entries A and B give 'A,B' after the trailing comma is trimmed.
                If i > 127 Then Exit For
                If Usr.Autorize.IP_MAC(i).IsCorrectIP Then
                    IP_Strings.Append(Usr.Autorize.IP_MAC(i).IP & ",")
                Else
                    If Usr.Autorize.DialIn Then
                        If Usr.Autorize.IP_MAC(i).PPP_IP.Length > 6 Then
                            If Usr.Autorize.IP_MAC(i).PPP_IP.Length < 16 Then
                                IP_Strings.Append(Usr.Autorize.IP_MAC(i).PPP_IP & ",")
                            End If
                        End If
                    End If
                End If
            Next
            Dim __IPstring As String = IP_Strings.ToString.TrimEnd(","c)
            Dim actParam As String = ""
            ' The target key depends on the router's major version: above 5 uses '=target=',
            ' otherwise '=target-addresses='. Groups limiting by interface drop the IP list, and
            ' the interface is written further down.
            If Not IsNothing(Parent.MTik.Ver) Then

                If Not Usr.Billing.Group.UseInterfaceSpeedLimit Then
                    If Parent.MTik.Ver.MajorVer > 5 Then
                        actParam = "=target="
                    Else
                        actParam = "=target-addresses="
                    End If
                Else
                    __IPstring = ""

                End If
            End If
            actParam &= __IPstring
            ' An IP list shorter than five characters means no target, so for IP-based groups the
            ' list is emptied and nothing is sent.
            If __IPstring.Length < 5 Then

                If Not Usr.Billing.Group.UseInterfaceSpeedLimit Then
                    DelayedCMD_arr.Clear()
                    Exit Sub
                End If
            End If
            Dim __GarantRx As Long = 0
            Dim __GarantTx As Long = 0
            Dim __TotalSpeed As Long = 0
            Dim __TotalSpeedLimAt As Long = 0
            ' Rates are tariff values multiplied by MyParams.Kbit_Size. With group TotalSpeed, the
            ' total is (SetRx + SetTx) times TotalSpeedProz percent: 10000 and 5000 at 50% with a
            ' Kbit_Size of 1000 gives 7,500,000.
            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.TotalSpeed Then
                    __TotalSpeed = (Usr.Billing.SetRx + Usr.Billing.SetTx) * (Usr.Billing.Group.TotalSpeedProz / 100) * MyParams.Kbit_Size
                End If
                If Usr.Billing.Group.AbsoluteSpeed Then
                    ' AbsoluteSpeedType 0 takes AbsoluteSpeedProz percent of each tariff rate; any
                    ' other type uses AbsoluteSpeedProz itself as the rate. The total limit-at
                    ' equals the total speed only when absolute speed is on, and stays 0
                    ' otherwise.
                    If Usr.Billing.Group.AbsoluteSpeedType = 0 Then
                        __GarantRx = CLng((Usr.Billing.SetRx * (Usr.Billing.Group.AbsoluteSpeedProz / 100))) * MyParams.Kbit_Size
                        __GarantTx = CLng((Usr.Billing.SetTx * (Usr.Billing.Group.AbsoluteSpeedProz / 100))) * MyParams.Kbit_Size
                    Else
                        __GarantRx = (Usr.Billing.Group.AbsoluteSpeedProz * MyParams.Kbit_Size)
                        __GarantTx = (Usr.Billing.Group.AbsoluteSpeedProz * MyParams.Kbit_Size)
                    End If
                    __TotalSpeedLimAt = __TotalSpeed
                End If
            End If

            ' A personal guaranteed speed replaces the group values, again as a percent (type 0)
            ' or as a rate.
            If Usr.Billing.UsePersonalGuarantieedSpeed Then
                If Usr.Billing.PersonalGuarantieedType = 0 Then
                    __GarantRx = (Usr.Billing.SetRx * (Usr.Billing.PersonalGuarantieedSpeed / 100)) * MyParams.Kbit_Size
                    __GarantTx = (Usr.Billing.SetTx * (Usr.Billing.PersonalGuarantieedSpeed / 100)) * MyParams.Kbit_Size
                Else
                    __GarantRx = (Usr.Billing.PersonalGuarantieedSpeed * MyParams.Kbit_Size)
                    __GarantTx = (Usr.Billing.PersonalGuarantieedSpeed * MyParams.Kbit_Size)
                End If
            End If
            ' Guarantees are capped at the tariff rate and then raised from 0 to 1. A guarantee of
            ' 12,000,000 against SetRx 10000 with a Kbit_Size of 1000 becomes 10,000,000.
            If __GarantRx > (Usr.Billing.SetRx * MyParams.Kbit_Size) Then __GarantRx = (Usr.Billing.SetRx * MyParams.Kbit_Size)
            If __GarantTx > (Usr.Billing.SetTx * MyParams.Kbit_Size) Then __GarantTx = (Usr.Billing.SetTx * MyParams.Kbit_Size)

            If __GarantRx = 0 Then __GarantRx = 1
            If __GarantTx = 0 Then __GarantTx = 1
            ' When FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES applies with queue trees, the
            ' guarantees, burst limit and max limit are all set to 1000000000 in each direction.
            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then
                __GarantRx = 1000000000
                __GarantTx = 1000000000
            End If
            Dim SpeedDL As Long = Usr.Billing.SetRx
            Dim SpeedUL As Long = Usr.Billing.SetTx
            Dim SpdTarName As String = ""
            ' Interface-limited groups need InterfaseName, written as '=target=' on major version
            ' 6 and above and as '=interface=' below. Without a name, an existing queue is removed
            ' after the partly built list is cleared; otherwise nothing is sent.
            If Usr.Billing.Group.UseInterfaceSpeedLimit Then
                Dim speedPref As String = ""
                If Not Usr.Autorize.InterfaseName.Length = 0 Then
                    If Parent.MTik.Ver.MajorVer > 5 Then
                        SpdTarName = "=target=" & Usr.Autorize.InterfaseName
                    Else
                        SpdTarName = "=interface=" & Usr.Autorize.InterfaseName
                    End If
                Else
                    If SPD_LimID.Length > 0 Then
                        DelayedCMD_arr.Clear()
                        GoTo RemoveELM
                    End If
                    DelayedCMD_arr.Clear()
                    Exit Sub
                End If
                If SpdTarName.Length > 0 Then
                    DelayedCMD_arr.Add(SpdTarName)
                End If
            End If
            Dim Queue As String = ""
            ' Default total queue kind, used unless the named group sets TotalQueueType.
            Dim TotalQueue As String = "default-small"

            ' With PCQ for simple queues and a named tariff without personal speed, the queue kind
            ' pair is tariff-specific. The assignments below run in order and later ones win:
            ' credit (when Tarif.Credit is above 0), blocked, normal, then turbo. A credit user
            ' whose tariff has Credit 0 is treated as normal while StatusON is True.
            If MyConnection.UseSimpleQueues And MyConnection.UsePCQforSimpleQueues And Usr.Billing.Tarif.Name.Length > 0 Then
                If Usr.Billing.UsePersonalSpeed = False Then
                    Dim TarOfOn As Boolean = False
                    If Usr.Billing.IsCredit Then
                        If Usr.Billing.Tarif.Credit > 0 Then
                            Queue = "MikroBILL_Tarif_CREDIT_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/MikroBILL_Tarif_CREDIT_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                        Else
                            TarOfOn = True
                        End If
                    End If
                    If Usr.Billing.StatusON = False Then Queue = "MikroBILL_Tarif_BLOCKED_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/MikroBILL_Tarif_BLOCKED_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    If (Usr.Billing.UsePersonalSpeed = False And Usr.Billing.IsCredit = False And Usr.Billing.StatusON) Or (Usr.Billing.StatusON And TarOfOn) Then Queue = "MikroBILL_Tarif_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/MikroBILL_Tarif_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    If IsTurbo(Usr, 0) Then Queue = "MikroBILL_Tarif_TURBO_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/MikroBILL_Tarif_TURBO_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    ' No matching state leaves Queue empty, and control falls through to the group
                    ' or tariff queue kind.
                    If Queue.Length = 0 Then
                        GoTo UseNotPCQ
                    Else
                        ' With a tariff queue and no day or month traffic limit active, both rates
                        ' are zeroed; later this makes max-limit '1000M' in each direction.
                        If Usr.DayTrafLimits.TrafLimActive = False And Usr.MonthTrafLimits.TrafLimActive = False Then
                            SpeedDL = 0
                            SpeedUL = 0
                        End If

                    End If
                    GoTo UseTariff


                End If
            End If
UseNotPCQ:

            ' Kind 'PCQ' gets separate _UP and _DOWN names; any other kind uses the same name in
            ' both directions.
            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.SQkind_UP = "PCQ" Then
                    Queue = "MikroBILL_" & Usr.Billing.Group.SQkind_UP & "_UP" & "/MikroBILL_" & Usr.Billing.Group.SQkind_UP & "_DOWN"
                Else
                    Queue = "MikroBILL_" & Usr.Billing.Group.SQkind_UP & "/MikroBILL_" & Usr.Billing.Group.SQkind_UP
                End If
            Else
                If Usr.Billing.Group.SQkind_UP = "PCQ" Then
                    Queue = "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "_UP" & "/MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "_DOWN"
                Else
                    Queue = "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "/MikroBILL_" & Usr.Billing.Tarif.SQkind_UP
                End If
            End If
UseTariff:


            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.TotalQueueType.Length > 0 Then
                    TotalQueue = Usr.Billing.Group.TotalQueueType
                End If
            End If
            ' The target word is added only when the IP list is longer than six characters.
            If __IPstring.Length > 6 Then
                DelayedCMD_arr.Add(actParam)
            End If
            ' For a Ver_INT below 700, CAKE kinds are renamed to PCQ and CODEL to SFQ in both
            ' queue strings.
            If MT_Obj.MTik.Ver.Ver_INT < 700 Then
                Queue = Queue.Replace("MikroBILL_CAKE_UP", "MikroBILL_PCQ_UP").Replace("MikroBILL_CAKE_DOWN", "MikroBILL_PCQ_DOWN").Replace("MikroBILL_CAKE", "MikroBILL_PCQ").Replace("MikroBILL_CODEL", "MikroBILL_SFQ")
                TotalQueue = TotalQueue.Replace("MikroBILL_CAKE_UP", "MikroBILL_PCQ_UP").Replace("MikroBILL_CAKE_DOWN", "MikroBILL_PCQ_DOWN").Replace("MikroBILL_CAKE", "MikroBILL_PCQ").Replace("MikroBILL_CODEL", "MikroBILL_SFQ")

            End If
            If TotalQueue.Length > 0 Then
                DelayedCMD_arr.Add("=total-queue=" & TotalQueue)
            End If
            If Queue.Length > 0 Then
                DelayedCMD_arr.Add("=queue=" & Queue)
            End If
            ' Routers below major version 6 also get '=interface=all' for IP-based queues.
            If Not IsNothing(Parent.MTik.Ver) Then
                If Parent.MTik.Ver.MajorVer < 6 Then
                    If Not Usr.Billing.Group.UseInterfaceSpeedLimit Then
                        DelayedCMD_arr.Add("=interface=all")
                    End If
                End If
            End If


            '======ОПРЕДЕЛЯЕМ BURST==========================
            Dim SpdBurstUL As Long = CLng(SpeedUL * MyParams.Kbit_Size + SpeedUL * Usr.Billing.SetBurstProz * 10)
            ' Burst limit = rate × Kbit_Size + rate × SetBurstProz × 10, capped at 4294967295, the
            ' UInt32 maximum. With rate 10000, Kbit_Size 1000 and SetBurstProz 20 this gives
            ' 10,000,000 + 2,000,000 = 12,000,000. SetBurstProz 0 makes it equal the plain rate.
            Dim SpdBurstDL As Long = CLng(SpeedDL * MyParams.Kbit_Size + SpeedDL * Usr.Billing.SetBurstProz * 10)
            If SpdBurstDL > 4294967295 Then SpdBurstDL = 4294967295
            If SpdBurstUL > 4294967295 Then SpdBurstUL = 4294967295

            If Usr.Billing.SetBurstProz = 0 Then
                SpdBurstDL = SpeedDL * MyParams.Kbit_Size
                SpdBurstUL = SpeedUL * MyParams.Kbit_Size
            End If

            Dim SpdBurst_Out As String = SpdBurstUL & "/" & SpdBurstDL
            Dim SpdBurst_time As String = ""
            ' Burst time is 't/t' from SetBurstTime, with negative values treated as 0.
            SpdBurst_time = If(Usr.Billing.SetBurstTime >= 0, Usr.Billing.SetBurstTime, 0) & "/" & If(Usr.Billing.SetBurstTime >= 0, Usr.Billing.SetBurstTime, 0)

            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then SpdBurst_Out = "1000000000/1000000000"


            ' Long-to-String conversion; the CDbl tests below check for zero through the text.
            Dim SPD_out_UL As String = SpeedUL * MyParams.Kbit_Size
            Dim SPD_out_Dl As String = SpeedDL * MyParams.Kbit_Size
            ' A zero rate becomes '1000M', so a user whose rates were zeroed above gets a
            ' 1000M/1000M max limit.
            If CDbl(SPD_out_UL) = 0 Then SPD_out_UL = "1000M"
            If CDbl(SPD_out_Dl) = 0 Then SPD_out_Dl = "1000M"
            Dim SPD_out As String = ""
            SPD_out = SPD_out_UL & "/" & SPD_out_Dl

            ' With no burst time, the time becomes '1/1' and the burst limit equals max-limit.
            If SpdBurst_time = "0/0" Then

                SpdBurst_time = "1/1"
                SpdBurst_Out = SPD_out
            End If
            ' Tariff BurstTime 0 together with Billing.BurstProz 0 sets every burst value to zero.
            ' Otherwise the threshold is rate × 900 in each direction, so an upload rate of 5000
            ' gives 4,500,000.
            If Usr.Billing.Tarif.BurstTime = 0 And Usr.Billing.BurstProz = 0 Then
                SpdBurst_time = "0/0"
                SpdBurst_Out = "0/0"
                DelayedCMD_arr.Add("=burst-threshold=0/0")
            Else
                DelayedCMD_arr.Add("=burst-threshold=" & SpeedUL * 900 & "/" & SpeedDL * 900)
            End If
            DelayedCMD_arr.Add("=burst-time=" & SpdBurst_time)
            DelayedCMD_arr.Add("=burst-limit=" & SpdBurst_Out)
            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then SPD_out = "1000000000/1000000000"
            DelayedCMD_arr.Add("=max-limit=" & SPD_out)
            If Not IsNothing(Parent.MTik) Then
                If Not IsNothing(Parent.MTik.Ver) Then
                    ' Routers below major version 6 take a single priority value; newer ones take
                    ' 'p/p'.
                    DelayedCMD_arr.Add("=priority=" & If(Parent.MTik.Ver.MajorVer < 6, Usr.Billing.Priority, Usr.Billing.Priority & "/" & Usr.Billing.Priority))
                End If
            End If

            ' limit-at and the other pairs are written upload first, then download.
            DelayedCMD_arr.Add("=limit-at=" & If(__GarantTx = 0, "1", __GarantTx) & "/" & If(__GarantRx = 0, "1", __GarantRx))
            ' Total values are capped at the UInt32 maximum like the burst limits; a total of 0 is
            ' sent when the group has no total speed.
            If __TotalSpeed > 4294967295 Then __TotalSpeed = 4294967295
            If __TotalSpeedLimAt > 4294967295 Then __TotalSpeedLimAt = 4294967295
            DelayedCMD_arr.Add("=total-limit-at=" & __TotalSpeedLimAt)
            DelayedCMD_arr.Add("=total-max-limit=" & __TotalSpeed)
            ' An empty SimpleQueueParent is sent as 'none'.
            DelayedCMD_arr.Add("=parent=" & If(Usr.Billing.Tarif.SimpleQueueParent.Length = 0, "none", Usr.Billing.Tarif.SimpleQueueParent))

            '=====================================================
            GoTo Esc1
' Removal uses the stored queue ID. It is reached from the checks at the top, from the Remove case
' and from the interface-limit path.
RemoveELM:
            'Пользователя отключать нельзя - значит удалим очередь
            DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            DelayedCMD_arr.Add("/queue/simple/remove")
            DelayedCMD_arr.Add("=numbers=" & SPD_LimID)

Esc1:
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Tells whether a user should have a simple queue on this connection. It returns True on an
    ''' exception, so a queue is kept or created then.
    ''' </summary>
    Friend Function IsNeedCreateSimpleQueue(ByVal Usr As User, ByVal MyConnection As Settings.Connection) As Boolean
        Try
            Dim CancelSimpleQueue As Boolean = False


            Dim IP_Strings As New Text.StringBuilder
            'Сформируем список IP адресов
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                If Usr.Autorize.IP_MAC(i).IsCorrectIP Then
                    IP_Strings.Append(Usr.Autorize.IP_MAC(i).IP & ",")
                Else
                    If Usr.Autorize.DialIn Then
                        If Usr.Autorize.IP_MAC(i).PPP_IP.Length > 6 Then
                            If Usr.Autorize.IP_MAC(i).PPP_IP.Length < 16 Then
                                IP_Strings.Append(Usr.Autorize.IP_MAC(i).PPP_IP & ",")
                            End If
                        End If
                    End If
                End If
            Next
            Dim __IPstring As String = IP_Strings.ToString.TrimEnd(","c)


            ' With queue trees in use and not forced to simple queues, a named tariff without
            ' traffic limits or personal speed needs no simple queue.
            If MyConnection.UseQueueTree And Not FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And Not Usr.DayTrafLimits.TrafLimActive And Not Usr.MonthTrafLimits.TrafLimActive And Not Usr.Billing.UsePersonalSpeed Then
                If Usr.Billing.Tarif.Name.Length > 0 Then
                    CancelSimpleQueue = True
                End If
            Else
                ' Otherwise, with SimpleQueuesWithOnlyConnectedUsers, an unconnected user who
                ' dials in, or who is on a connection whose GetTrafficAndSpeedFrom is 2, gets
                ' none. An IP list shorter than seven characters, the shortest dotted IPv4 text,
                ' also gets none unless the group limits by interface.
                If Not Usr.Billing.Connected And (Usr.Autorize.DialIn Or MyConnection.GetTrafficAndSpeedFrom = 2) And MyConnection.SimpleQueuesWithOnlyConnectedUsers Then
                    CancelSimpleQueue = True
                ElseIf IP_Strings.ToString.Length < 7 And Not Usr.Billing.Group.UseInterfaceSpeedLimit Then
                    CancelSimpleQueue = True
                End If
            End If
            If Not CancelSimpleQueue Then

                ' A connected dial-in user also needs its ShortGUID in the connection's
                ' ConnectedGUIDS list.
                If MyConnection.SimpleQueuesWithOnlyConnectedUsers Then
                    If Usr.Billing.Connected Then
                        If Usr.Autorize.DialIn Then
                            If MyConnection.ConnectedGUIDS.IndexOf(Usr.Autorize.ShortGUID) < 0 Then
                                CancelSimpleQueue = True
                            End If
                        End If
                    End If
                End If
            End If

            Return Not CancelSimpleQueue
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Queues the per-user simple queue Add or Remove, using the first IP_MAC entry as the carrier.
    ''' GetSpdCMD later builds the queue from all of the user's entries.
    ''' </summary>
    Public Sub CheckSpd(ByVal Usr As User, ByVal MyConnection As Settings.Connection)
        Try
            Dim __SpdLimID As String = Usr.ActiveState.GetSPDLimID(MyConnection.GUID)
            Dim IP_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(0)
            ' Worked out before the state checks, so the removal path reuses the same decision.
            Dim CancelSimpleQueue As Boolean = Not IsNeedCreateSimpleQueue(Usr, MyConnection)

            If __SpdLimID.Length > 0 Then
                If Usr.Billing.IsRemoved Then GoTo RemoveELM
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo RemoveELM
            Else
                If Usr.Billing.IsRemoved Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
            End If

            If MyConnection.UseSimpleQueues Then
                ' Add happens only when UseSimpleQueues is on, no queue is stored and one is
                ' needed. A stored queue that is no longer needed is removed, and with
                ' UseSimpleQueues off any stored queue is removed.
                If __SpdLimID.Length = 0 And Not CancelSimpleQueue Then
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Add, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                Else
                    If __SpdLimID.Length > 0 And CancelSimpleQueue Then
                        GoTo RemoveELM
                    End If
                End If
            Else
                If __SpdLimID.Length > 0 Then
RemoveELM:
                    Dim newDelayedAction2 As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Remove, False, "")
                    AddToActionStack(newDelayedAction2, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hides password values in command text before logging. '=password=' followed by a run of
    ''' characters other than '=', NUL, CR or LF becomes '=password=***', so
    ''' '=name=u=password=p1=comment=c' logs as '=name=u=password=***=comment=c'. Nothing is
    ''' returned unchanged.
    ''' </summary>
    Private Function MaskSecrets(ByVal Value As String) As String
        If Value Is Nothing Then Return Value
        Return System.Text.RegularExpressions.Regex.Replace(Value, "(=password=)[^=\x00\r\n]*", "$1***")
    End Function

    ''' <summary>
    ''' Processes up to MAX_CMD_BLOCK DelayedAction2 items from the head of Parent.DelayedActions2.
    ''' Each item goes to the builder for its Action kind, the built command is sent on MTik4, and
    ''' the reply either stores the returned record ID under the connection GUID or is handled as an
    ''' error. An item is removed after its pass even when the pass threw, but stays queued when the
    ''' pass leaves through Exit Sub, for example on a lost link.
    ''' </summary>
    Public Sub DoDelayedActions2(ByVal MyConnection As Settings.Connection)
        Try
            If Parent.DelayedActions2.Count > 0 Then
                Dim CountUsers As Int32 = 0
                CountUsers = UsersArray.Count
                ' Only logs the no-licence warning, at most every five minutes and not at all when
                ' NoLIcLog is set. Unlike DoDelayedActions, sending goes on.
                If CountUsers > MyParams.Activation.ETALON_USR_LIM Or (MyParams.Activation.NoProblem = False) Then
                    If NoLIcLog = False Then
                        If (Now - LastNoLicMsg).TotalMinutes > 5 Then
                            LastNoLicMsg = Now
                            WriteToLog("No license! Changes will not be sent to the devices!", True)
                        End If
                    End If
                End If
                Dim MyStrings As New StringBuilder
                Dim CMDArr As New List(Of String)
                Dim total As Integer = 0
                Dim MTRIobj As MTRI
                Dim Count As Integer = 0
                Count = Parent.DelayedActions2.Count
                Dim DelayedAction_Obj As DelayedAction2 = Nothing
                ' Count is fixed before the loop. Each pass works on item 0 and removes it at the
                ' end, so the list shrinks from the front without skipping items.
                If Count > MAX_CMD_BLOCK Then Count = MAX_CMD_BLOCK
                For i = 0 To Count - 1

                    Try
                        ' Each pass first checks that the connection is enabled, MTik4 is logged
                        ' in, the main link has a ParentConnection and no shutdown has started.
                        ' Failing any ends the call with the head item still queued.
                        If MyConnection.Enabled = False Then Exit Sub
                        If Not Parent.MTik4.LogedIn Then Exit Sub
                        If IsNothing(Parent.MTik.ParentConnection) Then Exit Sub
                        If ExitInitialized Then Exit Sub '5.74
                        Dim Answer As New List(Of String)
                        ' Reset on each pass. For raw items MyStrings becomes the item's own CMD
                        ' builder, so this reset on the next pass empties that builder.
                        MyStrings.Length = 0
                        CMDArr.Clear()
                        DelayedAction_Obj = Parent.DelayedActions2.Item(0)
                        If Not IsNothing(DelayedAction_Obj) Then


                            Select Case DelayedAction_Obj.Action

                                Case DelayedAction2.DelayedActionID.SpdLimID

                                    GetSpdCMD(DelayedAction_Obj, CMDArr, MyConnection, Parent)
                                Case DelayedAction2.DelayedActionID.TurboAdrListID
                                    GetTurboUsersAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.GroupAdrListID
                                    GetGroupAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.ServiceAdrList
                                    GetServiceAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.AllUsrAdrListID
                                    GetAllUserAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.WhiteUsrAdrListID
                                    GetWhiteUserAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.OnUsrAdrListID
                                    GetOnUserAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection, Parent, False)
                                Case DelayedAction2.DelayedActionID.OffUsrAdrListID
                                    GetOffUserAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection, False)
                                Case DelayedAction2.DelayedActionID.TariffOnAdrListID
                                    GetTariffOnAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.TariffOffAdrListID
                                    GetTariffOffAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.CreditAdrListID
                                    GetCreditAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.DelayedPayAdrListID
                                    GetDelayedPayAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.BalanceAdrListID
                                    GetBalanceAdrListCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.UserManager
                                    GetUserManagerCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.HotSpotID
                                    GetHotSpotCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.HotSpotCookieID
                                    GetHotSpotCookieCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.AccessWirelessListID
                                    GetACL_CMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.PPPactiveID
                                    GetPPPactiveCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.PPPsecretID
                                    GetPPPCMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.ARPrecordID
                                    GetARP_CMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case DelayedAction2.DelayedActionID.DHCPrecordID
                                    GetDHCP_CMD(DelayedAction_Obj, CMDArr, MyConnection, Parent)
                                Case DelayedAction2.DelayedActionID.GetUserMAC
                                    GetUserMAC_CMD(DelayedAction_Obj, CMDArr, MyConnection)
                                Case Else
                                    ' Items of other kinds carry a prebuilt wire string in CMD.
                                    ' One without it skips sending and goes straight to reply
                                    ' handling with an empty answer.
                                    If Not IsNothing(DelayedAction_Obj.CMD) Then
                                        MyStrings = DelayedAction_Obj.CMD
                                    Else
                                        GoTo Esc1
                                    End If
                            End Select
                            ' Prebuilt strings go through Send2 and built word lists through
                            ' Send3. An empty list means the builder decided nothing is to be
                            ' sent, and the item is dropped.
                            If (MyStrings.ToString.Length > 0) Then

                                ' MAC lookups are sent with API logging switched off.
                                If DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.GetUserMAC Then Parent.MTik4.TemporaryNoWriteAPIlogs = True
                                Parent.MTik4.Send2(MyStrings.ToString)
                                If DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.GetUserMAC Then Parent.MTik4.TemporaryNoWriteAPIlogs = False
                                Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                ' A lost link ends the call before the item is removed, so it is
                                ' retried on a later tick.
                                If Parent.MTik4.Connected = False Then
                                    WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                    Exit Sub
                                End If
                            Else
                                If CMDArr.Count > 0 Then
                                    Parent.MTik4.Send3(CMDArr)
                                    Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                    If Parent.MTik4.Connected = False Then
                                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                        Exit Sub
                                    End If
                                End If

                            End If
Esc1:
                            ' An answer of at most one line counts as success. For a user-manager
                            ' add or change, the user's profiles are then cleared and a profile
                            ' from the group, or else from the tariff, is created and activated
                            ' for the login under the group's customer.
                            If Not Answer.Count > 1 Then
                                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Or DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change Then
                                    If DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.UserManager Then
                                        Try
                                            Dim usr As User = DelayedAction_Obj.IP.Parent
                                            Dim _Profile As String = usr.Billing.Group.UserManagerProfile
                                            If _Profile.Length = 0 Then
                                                _Profile = usr.Billing.Tarif.UserManagerProfile
                                            End If
                                            ' With no profile set on either the group or the
                                            ' tariff, the user-manager entry is left without
                                            ' profile changes.
                                            If _Profile.Length > 0 Then
                                                Dim CMDS As New System.Text.StringBuilder
                                                CMDS.Append(ReturnWithLen("/tool/user-manager/user/clear-profiles"))
                                                CMDS.Append(ReturnWithLen("=numbers=" & usr.Autorize.Login) & vbNullChar)
                                                Parent.MTik4.Send2(CMDS.ToString)
                                                Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                                If Parent.MTik4.Connected = False Then
                                                    WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                    Exit Sub
                                                End If
                                                CMDS = New System.Text.StringBuilder
                                                CMDS.Append(ReturnWithLen("/tool/user-manager/user/create-and-activate-profile"))
                                                CMDS.Append(ReturnWithLen("=numbers=" & usr.Autorize.Login))
                                                CMDS.Append(ReturnWithLen("=customer=" & usr.Billing.Group.UserManagerCustomer))
                                                CMDS.Append(ReturnWithLen("=profile=" & _Profile) & vbNullChar)
                                                Parent.MTik4.Send2(CMDS.ToString)
                                                Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                                ' An answer of two to four lines is logged as a bad
                                                ' command; the same two-to-four test marks errors
                                                ' throughout this class.
                                                If Answer.Count > 1 And Answer.Count < 5 Then
                                                    WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & CMDS.ToString & NewLineConst & "Answer: " & Join(Answer.ToArray, NewLineConst), False)
                                                End If
                                                If Parent.MTik4.Connected = False Then
                                                    WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                    Exit Sub
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", True, False, False)
                                        End Try
                                    End If
                                End If
                            End If

                            ' A single-line answer is parsed by FindParams_Ret. For an add with a
                            ' non-empty Ret, or for any remove, Ret is stored as the record ID of
                            ' that kind for this connection GUID. Changes store nothing, because
                            ' the ID is already known.
                            If Answer.Count = 1 Then
                                MTRIobj = FindParams_Ret(Answer.Item(0))
                                If (DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add And MTRIobj.Ret.Length > 0) Or DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove Then
                                    Select Case DelayedAction_Obj.Action

                                        Case DelayedAction2.DelayedActionID.ServiceAdrList
                                            ' Service entries are stored per service GUID as well
                                            ' as per connection, matching the lookup in
                                            ' GetServiceAdrListCMD.
                                            DelayedAction_Obj.IP.SetServicesAdrListIDs(MTRIobj.Ret, DelayedAction_Obj.SVC.GUID, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.SpdLimID
                                            ' Queue IDs live on the user's ActiveState rather than
                                            ' on the IP entry, because one queue covers all of the
                                            ' user's IPs.
                                            DelayedAction_Obj.IP.Parent.ActiveState.SetSPDLimID(MTRIobj.Ret, 0, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.HotSpotID
                                            DelayedAction_Obj.IP.Parent.ActiveState.SetHotSpotUserID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.UserManager
                                            DelayedAction_Obj.IP.SetUserManagerID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.AccessWirelessListID
                                            DelayedAction_Obj.IP.SetACLUserID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.TurboAdrListID
                                            DelayedAction_Obj.IP.SetTurboUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.GroupAdrListID
                                            DelayedAction_Obj.IP.SetGroupUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.TariffOffAdrListID
                                            DelayedAction_Obj.IP.SetTarifOffUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.TariffOnAdrListID
                                            DelayedAction_Obj.IP.SetTarifUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.DelayedPayAdrListID
                                            DelayedAction_Obj.IP.SetDelayedPayAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.AllUsrAdrListID
                                            DelayedAction_Obj.IP.SetAllUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.WhiteUsrAdrListID
                                            DelayedAction_Obj.IP.SetWhiteUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.OnUsrAdrListID
                                            DelayedAction_Obj.IP.SetOnUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.OffUsrAdrListID
                                            DelayedAction_Obj.IP.SetOffUsersAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.CreditAdrListID
                                            DelayedAction_Obj.IP.SetCreditUsersTariffAdrListID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.BalanceAdrListID
                                            DelayedAction_Obj.IP.SetLanBallanceID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.PPPsecretID
                                            DelayedAction_Obj.IP.SetPPPUsersID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.PPPactiveID
                                            DelayedAction_Obj.IP.SetPPPActiveID(MTRIobj.Ret, MyConnection.GUID)
                                        Case DelayedAction2.DelayedActionID.ARPrecordID
                                            ' -1 is passed on to SetARPrecordID and
                                            ' SetDHCPrecordID unchanged.
                                            DelayedAction_Obj.IP.SetARPrecordID(MTRIobj.Ret, MyConnection.GUID, -1)
                                        Case DelayedAction2.DelayedActionID.DHCPrecordID
                                            DelayedAction_Obj.IP.SetDHCPrecordID(MTRIobj.Ret, MyConnection.GUID, -1)
                                    End Select
                                End If
                            Else
                                ' Two to four lines mark an error. For address-list kinds, when a
                                ' sync started more than five minutes ago and no address-list-only
                                ' sync is pending, one is requested by adding OnlyAdrList and
                                ' setting NeedToSync.
                                If Answer.Count > 1 And Answer.Count < 5 Then
                                    If DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.AllUsrAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.CreditAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.DelayedPayAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.GroupAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.OffUsrAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.OnUsrAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.ServiceAdrList Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.TariffOffAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.TariffOnAdrListID Or
                                    DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.TurboAdrListID Then
                                        If Not IsNothing(Parent.MT_Sync) Then
                                            If (Now - Parent.MT_Sync.StartedAt).TotalMinutes > 5 Then
                                                If Parent.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                                    Parent.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                                    Parent.NeedToSync = True
                                                End If

                                            End If
                                        End If
                                    ElseIf (DelayedAction_Obj.Action = DelayedAction2.DelayedActionID.GetUserMAC) Then
                                        ' For a MAC lookup the first answer line is split on '='.
                                        ' Part 2 is used as the lease number and part 4 as the
                                        ' MAC, so at least five parts are needed.
                                        Dim AnswerParts = Answer.Item(0).ToString.Split("="c)
                                        If AnswerParts.Length > 4 Then
                                            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
                                            ' The MAC is taken only once: when the IP has none
                                            ' yet, none was obtained before, and the value is
                                            ' longer than six characters. The lease is then made
                                            ' static and set to this user's server, client-id and
                                            ' comment, with a link check after each step.
                                            If IP_Obj.MAC.Length = 0 And (Not IP_Obj.FirstMACwasObtained) Then
                                                If AnswerParts(4).Length > 6 Then
                                                    IP_Obj.MAC = AnswerParts(4)
                                                    IP_Obj.FirstMACwasObtained = True
                                                    Dim COMS As New List(Of String)
                                                    If AnswerParts(2).Length > 0 Then
                                                        COMS.Add("/ip/dhcp-server/lease/make-static")
                                                        COMS.Add("=numbers=" & AnswerParts(2))
                                                        Parent.MTik4.Send3(COMS)
                                                        Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                                    End If
                                                    If Parent.MTik4.Connected = False Then
                                                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                        Exit Sub
                                                    End If
                                                    Dim _Usr As User = IP_Obj.Parent
                                                    Dim DHCPserver As String = GetDHCP_Server(_Usr, MyConnection)
                                                    COMS.Clear()
                                                    COMS.Add("/ip/dhcp-server/lease/set")
                                                    COMS.Add("=numbers=" & AnswerParts(2))
                                                    COMS.Add("=server=" & DHCPserver)
                                                    ' The client-id rule matches GetDHCP_CMD: '1:' plus
                                                    ' the MAC with UseClientID, an empty value
                                                    ' otherwise.
                                                    If _Usr.Billing.Group.UseClientID Then COMS.Add("=client-id=1:" & IP_Obj.MAC) Else COMS.Add("=client-id=")
                                                    COMS.Add("=comment=" & GetComment(_Usr, False) & " (EldaTor)")
                                                    Parent.MTik4.Send3(COMS)
                                                    Answer = Parent.MTik4.ReadToEnd(True, 0, False, False)
                                                    If Parent.MTik4.Connected = False Then
                                                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                                        Exit Sub
                                                    End If
                                                End If
                                            End If
                                            ' An IP that already has a MAC is marked as obtained,
                                            ' so later replies never overwrite it.
                                            If IP_Obj.MAC.Length > 0 Then IP_Obj.FirstMACwasObtained = True
                                        End If



                                        ' MAC lookups are never logged as bad commands.
                                        GoTo Esc2
                                    End If
                                    ' Built word lists are joined with '=' for the log, so
                                    ' ('/ip/arp/remove', '=numbers=*5') logs as
                                    ' '/ip/arp/remove==numbers=*5'. Passwords are masked.
                                    If MyStrings.Length = 0 Then
                                        MyStrings.Append(Join(CMDArr.ToArray, "="))
                                    End If
                                    WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & MaskSecrets(MyStrings.ToString) & NewLineConst & "Answer: " & Join(Answer.ToArray, NewLineConst) & NewLineConst & [Enum].GetName(GetType(DelayedAction2.DelayedActionID), DelayedAction_Obj.Action) & NewLineConst & [Enum].GetName(GetType(DelayedAction2.ActionType), DelayedAction_Obj.Action2), False)
Esc2:
                                End If
                            End If
                            ' A dropped or logged-out link ends the call before the item is
                            ' removed, so it is retried on a later tick; the command and reply are
                            ' logged first.
                            If Not Parent.MTik4.Connected Or Not Parent.MTik4.LogedIn Then
                                If MyStrings.Length = 0 Then
                                    MyStrings.Append(Join(CMDArr.ToArray, "="))
                                End If
                                Dim itm As DelayedAction2 = Parent.DelayedActions2.Item(0)
                                WriteToLog("Connection to MikroTik " & Parent.MTik4.ConnectID & " lost!", False)
                                WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & MaskSecrets(MyStrings.ToString), False)
                                WriteToLog("Ret: " & Join(Answer.ToArray, NewLineConst), False)
                                Exit Sub
                            End If

                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    ' Removal by reference runs after the Try, so an item whose pass threw is
                    ' discarded rather than retried.
                    If Not IsNothing(DelayedAction_Obj) Then
                        Parent.DelayedActions2.Remove(DelayedAction_Obj)
                    End If
                Next
                ' Afterwards, unread replies left on the socket are drained 1 ms apart, so the
                ' next read starts with an empty input.
                Threading.Thread.Sleep(1)
                Do While Parent.MTik4.IsDataAvailable
                    Parent.MTik4.ReadToEnd(True, 0, False, False)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                        Exit Sub
                    End If
                    Threading.Thread.Sleep(1)
                Loop
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends each queued word list in Parent.DelayedActions3 through Send3, one at a time from the
    ''' head. Answers of two to four lines are logged as bad commands, with passwords masked.
    ''' </summary>
    Public Sub DoDelayedActions3()
        Try
            If Parent.DelayedActions3.Count = 0 Then Exit Sub
            Dim i As Integer
            ' The loop runs for the count at entry and always takes item 0. The head is removed
            ' only after the link checks pass, so a lost link or an exception leaves it to be sent
            ' again on the next pass or tick.
            For i = 0 To Parent.DelayedActions3.Count - 1
                Try
                    If ExitInitialized Then Exit Sub '5.74
                    Dim Cmd As List(Of String) = Parent.DelayedActions3.Item(0)
                    Parent.MTik4.Send3(Cmd)
                    ' One ReadToEnd call per command gives the reply lines used in the error test
                    ' below.
                    Dim Answer As List(Of String) = Parent.MTik4.ReadToEnd(True, 0, False, False)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                        Exit Sub
                    End If
                    If Answer.Count > 1 And Answer.Count < 5 Then
                        WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & MaskSecrets(Join(Cmd.ToArray, " ")), False)
                        WriteToLog("Ret: " & Join(Answer.ToArray, NewLineConst), False)

                    End If
                    ' A link that is no longer logged in ends the call before removal, so the
                    ' command is kept for a later tick.
                    If Not Parent.MTik4.Connected Or Not Parent.MTik4.LogedIn Then Exit Sub
                    Parent.DelayedActions3.RemoveAt(0)
                    ' The sent list is cleared after removal, so the list object the producer
                    ' queued is emptied too.
                    Cmd.Clear()
                    Cmd = Nothing

                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the prebuilt wire strings from Parent.DelayedActions in batches, reading one reply per
    ''' command and logging trap replies. Commands left after the batching loop are sent as one
    ''' block, and only one reply is read for it.
    ''' </summary>
    Public Sub DoDelayedActions()
        Try
            If Parent.DelayedActions.Count = 0 Then Exit Sub
            Dim CountUsers As Int32 = 0

            CountUsers = UsersArray.Count

            ' Over the user limit the queue is kept and nothing is sent. A licence problem below
            ' the limit only logs.
            If CountUsers > MyParams.Activation.ETALON_USR_LIM Or (MyParams.Activation.NoProblem = False) Then
                If NoLIcLog = False Then
                    If (Now - LastNoLicMsg).TotalMinutes > 5 Then
                        LastNoLicMsg = Now
                        WriteToLog("No license! Changes will not be sent to the devices! ", False)
                    End If
                End If
                If CountUsers > MyParams.Activation.ETALON_USR_LIM Then
                    Exit Sub
                End If
            End If
            ' Takes a snapshot, then removes the same count from the front, so entries appended
            ' after the snapshot stay for the next call. From here the snapshot owns the commands,
            ' and a failure does not put them back in the queue.
            Dim COMMANDs As New List(Of StringBuilder)
            COMMANDs.AddRange(Parent.DelayedActions)
            Parent.DelayedActions.RemoveRange(0, COMMANDs.Count)
            Dim Strings As New List(Of String)
            Dim Count As Integer = 0
            Dim Tr As Integer = 0

            For i = 0 To COMMANDs.Count - 1
                Try
                    If ExitInitialized Then Exit Sub
                    ' Commands are gathered until Count reaches a multiple of CMDsPerTick or the
                    ' last command; that command is added too and the batch is sent. With
                    ' CMDsPerTick 3 and six commands, i 0 to 2 gather, i 3 sends commands 0 to 3
                    ' and reads four replies, i 4 gathers, and i 5, the last, sends commands 4 and
                    ' 5.
                    If (Count Mod MyParams.CMDsPerTick = 0 Or i >= COMMANDs.Count - 1) And Count > 0 Then
                        Count += 1
                        If Not IsNothing(COMMANDs.Item(i)) Then Strings.Add(COMMANDs.Item(i).ToString)
                        ' Entries are joined with no separator because each one already ends with
                        ' its own null terminator.
                        Dim MyString As String = Join(Strings.ToArray, "")
                        ' A batch under ten characters is not sent. Count is reset, but the
                        ' gathered strings stay in Strings.
                        If MyString.Length < 10 Then
                            Count = 0
                            Continue For
                        End If
                        Parent.MTik4.Send2(MyString)
                        If Not Parent.MTik4.Connected Then GoTo Esc
                        Dim _Now As Date = Now
                        ' One ReadToEnd per command in the batch, in send order.
                        For n = 0 To Count - 1
                            Dim ListX As List(Of String) = Parent.MTik4.ReadToEnd(True, 0, False, False)
                            If Parent.MTik4.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                                Exit Sub
                            End If

                            LastSendTime = Now
                            If ListX.Count > 0 Then

                                If ListX.Item(0).Length > 6 Then
                                    If ListX.Item(0).StartsWith("!trap=") Then
                                        Tr += 1
                                        ' A trap is matched to its command by position: index i -
                                        ' Count + n + 1. For i 3, Count 4 and reply n 0 this is
                                        ' command 0.
                                        If MyParams.WriteLogs Then WriteToLog(Parent.MTik4.ConnectID & "   " & ListX.Item(0) & "  (" & MaskSecrets(COMMANDs.Item(i - Count + n + 1).ToString) & ") Stack length: " & COMMANDs.Count, False)
                                    End If
                                End If
                            End If
                            If Not Parent.MTik4.Connected Or Not Parent.MTik4.LogedIn Then Exit Sub
                        Next
                        Strings.Clear()
                        Count = 0
                        ' HangStatus is True when reading a batch's replies took more than 35
                        ' seconds, and HangStart then records when that was seen.
                        Parent.HangStatus = (Now - _Now).TotalMilliseconds > 35000
                        If Parent.HangStatus Then
                            Parent.HangStart = Now
                        End If
                        If Not Parent.MTik4.Connected Then
                            ' On a lost link MyParams.LastRefStates is reset to Date.MinValue
                            ' before leaving through Esc.
                            MyParams.LastRefStates = Date.MinValue
                            GoTo Esc
                        End If
                    Else
                        If Not IsNothing(COMMANDs.Item(i)) Then Strings.Add(COMMANDs.Item(i).ToString)
                        Count += 1
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "#2", False, False, False)
                End Try
            Next
            If Strings.Count > 0 Then
                ' Leftover commands are joined with null chars plus a trailing null, and a single
                ' reply is read for the whole block.
                Dim MyString As String = Join(Strings.ToArray, vbNullChar) & vbNullChar
                If MyString.Length < 10 Then Count = 0
                Dim StringToWriteLogs As String = ""
                If MyString.Length > 3 Then
                    Parent.MTik4.Send2(MyString)



                    Dim ListX As List(Of String) = Parent.MTik4.ReadToEnd(False, 0, False, False)
                    StringToWriteLogs = ""

                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                        Exit Sub
                    End If

                End If
                Strings.Clear()
                StringToWriteLogs = ""

            End If

            If Parent.MTik4.Connected Then
                Dim Cnt As Int32
                ' Waits through about 112 one-millisecond sleeps for a late reply and reads one if
                ' it arrives.
                Do
                    Threading.Thread.Sleep(1)
                    If Parent.MTik4.IsDataAvailable Then
                        Dim LST = Parent.MTik4.ReadToEnd(False, 0, False, False)
                        If Parent.MTik4.Connected = False Then
                            WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                            Exit Sub
                        End If
                        Exit Do
                    End If
                    Cnt += 1
                Loop While Cnt <= 111
            End If
            COMMANDs.Clear()

' Esc is also the jump target after a failed send. Any remaining data is drained before returning.
Esc:
            Threading.Thread.Sleep(1)
            Do While Parent.MTik4.IsDataAvailable
                Parent.MTik4.ReadToEnd(True, 0, False, False)
                If Parent.MTik4.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace, False)
                    Exit Sub
                End If
                Threading.Thread.Sleep(1)
            Loop

        Catch ex As Exception
            ErrorToLog(ex, "#3", False, False, False)
        End Try
    End Sub

End Class
End Namespace
