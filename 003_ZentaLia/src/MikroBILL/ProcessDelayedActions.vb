Namespace ZentaLia
''' <summary>
''' Drives one router connection. It sends the three delayed queues through Parent.MTik4, and runs a
''' full consistency pass while the first sync has not finished. It also flushes API logs to disk.
''' </summary>
Friend Class ProcessDelayedActions
    Public Parent As MikroTikObjects
    Friend LastSendTime As Date = Now
    Friend LastDiagnoseDate As Date = Now
    Friend LastLogWriten As Date = Now
    Friend NoLIcLog As Boolean = False
    ''' <summary>
    ''' Starting four minutes back lets the first "No license" message appear one minute after start
    ''' instead of five.
    ''' </summary>
    Friend LastNoLicMsg As Date = Now.AddMinutes(-4)
    ''' <summary>
    ''' Upper bound on DelayedActions2 entries handled per DoDelayedActions2 call; the rest wait for
    ''' later calls.
    ''' </summary>
    Friend MAX_CMD_BLOCK As Integer = 100
    Public Sub Go(ByVal MyConnection As Settings.Connection)
        Try
            ' NO_DELAYED_SEND holds back all three queues. The diagnose and log steps below still
            ' run.
            If (Parent.DelayedActions.Count > 0 Or Parent.DelayedActions2.Count > 0 Or Parent.DelayedActions3.Count > 0) And NO_DELAYED_SEND = False Then
                If Parent.MTik4.Connected = True Then
                Else
                    ' A Nothing return from ConnectToMikroTik skips only the sending. A failed
                    ' login closes the connection and leaves the whole call, so diagnose and log
                    ' flushing are skipped this time.
                    If IsNothing(Parent.MTik4.ConnectToMikroTik(False)) = False Then
                        If Parent.MTik4.Login(MyConnection.Login, MyConnection.Pass, False, False) = False Then
                            Parent.MTik4.Close()
                            Exit Sub
                        End If
                    Else
                        GoTo SkipSend
                    End If
                End If
                If Parent.MTik4.LogedIn = True Then
                    ' The queues are sent in this order: prepared word lists, raw sentences, then
                    ' DelayedAction2 entries. Sentences that DoDelayedActions2 adds to
                    ' Parent.DelayedActions therefore go out on a later call.
                    DoDelayedActions3()
                    DoDelayedActions()
                    DoDelayedActions2(MyConnection)
                Else
                    Parent.MTik4.Close()
                End If
SkipSend:
            End If
            If MyConnection.FirstErrorDetected = True Then
                MyConnection.Inited = True
            End If
            ' A LastDiagnoseDate in the future, for example after the clock was set back, is reset
            ' so the ten-minute interval below keeps working.
            If (LastDiagnoseDate - Date.Now).TotalSeconds > 0 Then
                LastDiagnoseDate = Date.Now
            End If
            ' The full pass repeats every ten minutes, and only while FirstSyncProcessed is false.
            If MyConnection.FirstSyncProcessed = False Then
                If (Date.Now - LastDiagnoseDate).TotalMinutes > 10 Then
                    Diagnose(MyConnection)
                End If
            End If
            CheckLogs()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends buffered API log lines to a per-connection UTF-8 file, at most every 30 seconds.
    ''' Runs only while UseFullLogs is on and TMP_STOP_WRITE_LOGS is off.
    ''' </summary>
    Friend Sub CheckLogs()
        Try
            If TMP_STOP_WRITE_LOGS Then Exit Sub
            If MyParams.UseFullLogs = False Then Exit Sub
            Dim TM_DIF As Single = (Now - LastLogWriten).TotalSeconds
            ' A negative difference means the clock moved back; the timer restarts instead of
            ' waiting out the gap.
            If TM_DIF < 0 Then
                LastLogWriten = Now
            ElseIf TM_DIF > 30 Then
                LastLogWriten = Now
                Dim MyAr As New List(Of String)
                ' The lock covers only the copy and removal; the file write happens outside it.
                ' RemoveRange takes exactly the copied count.
                SyncLock Parent.Logs
                    If Parent.Logs.Count > 0 Then
                        MyAr.AddRange(Parent.Logs)
                        Parent.Logs.RemoveRange(0, MyAr.Count)
                    End If
                End SyncLock
                If MyAr.Count > 0 Then
                    ' ":" is not allowed in Windows file names, so a ConnectID "a:b" gives
                    ' "Log_MikroTik_API_a-b.txt" under ConfPath.
                    IO.File.AppendAllLines(PreparePath(ConfPath & "\Log_MikroTik_API_" & Parent.MTik.ConnectID.Replace(":", "-") & ".txt"), MyAr.ToArray, New Text.UTF8Encoding())
                    MyAr.Clear()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Compares every linked user's state with the cached router IDs and queues add or remove
    ''' actions. It only queues; the commands are built later in DoDelayedActions2.
    ''' </summary>
    Friend Sub Diagnose(ByVal MyConnection As Settings.Connection)
        Try
            LastDiagnoseDate = Date.Now
            ' Walking backwards, removing an element at or after k does not shift those still to
            ' visit. Each user has its own Try, so one failing user does not stop the pass.
            For k As Integer = UsersArray.Count - 1 To 0 Step -1
                Try
                    Dim Usr = UsersArray(k)
                    If Usr.Billing.LinkedToTik3(MyConnection, False) Then
                        For i As Integer = Usr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                            Dim IP_Obj = Usr.Autorize.IP_MAC(i)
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
                        ' Hotspot users and simple queues belong to the user, not to an address,
                        ' so they are checked once after the address loop.
                        CheckHotSpot(Usr, MyConnection)
                        CheckSpd(Usr, MyConnection)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends an address-list remove for record ID. On failure the list is cleared, so a partial
    ''' command is never sent.
    ''' </summary>
    Friend Sub RemoveAdrlist(ByRef DelayedCMD_arr As List(Of String), ByVal ID As String)
        Try
            DelayedCMD_arr.Add("/ip/firewall/address-list/remove")
            DelayedCMD_arr.Add("=numbers=" & ID)
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the start of an address-list set; callers add their own fields after it. With
    ''' ChangeOnlyState only the record number is written, so the comment and address on the router
    ''' stay as they are.
    ''' </summary>
    Friend Sub SetAdrlist(ByRef DelayedCMD_arr As List(Of String), ByVal ID As String, ByVal IP_Obj As Settings.IP_MAC_Info, Optional ByVal ChangeOnlyState As Boolean = False)
        Try
            Dim Usr = IP_Obj.Parent
            DelayedCMD_arr.Add("/ip/firewall/address-list/set")
            DelayedCMD_arr.Add("=numbers=" & ID)
            If ChangeOnlyState = False Then
                DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
            End If
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only removes entries. When queue trees are off for this connection, the download and upload
    ''' tree entries of every group, NullGroup included, are queued for removal.
    ''' </summary>
    Public Sub CheckQueueTree(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Grps As New List(Of Settings.GroupInfo)
            Grps.AddRange(MyParams.Groups)
            Grps.Add(NullGroup)
            For h As Integer = Grps.Count - 1 To 0 Step -1
                Dim Gr = Grps(h)
                Dim IDDown = Gr.GetDownloadTreeID(MyConnection.GUID)
                Dim IDUp = Gr.GetUploadTreeID(MyConnection.GUID)
                If MyConnection.UseQueueTree = False Then
                    If IDDown.Length > 0 Then
                        Dim MyCMD As New Text.StringBuilder
                        MyCMD.Append(ReturnWithLen("/queue/tree/remove"))
                        ' The trailing vbNullChar is the empty word that ends an API sentence.
                        ' DoDelayedActions sends each entry as one complete sentence.
                        MyCMD.Append(ReturnWithLen("=numbers=" & IDDown) & vbNullChar)
                        Parent.DelayedActions.Add(MyCMD)
                    End If
                    If IDUp.Length > 0 Then
                        Dim MyCMD As New Text.StringBuilder
                        MyCMD.Append(ReturnWithLen("/queue/tree/remove"))
                        MyCMD.Append(ReturnWithLen("=numbers=" & IDUp) & vbNullChar)
                        Parent.DelayedActions.Add(MyCMD)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the pattern of every Check* method. With a cached ID, any condition that forbids the
    ''' record jumps to the remove; without one, the same conditions just return. Then a missing
    ''' record that should exist is queued as Add, and an existing one that should not exist is
    ''' queued as Remove. Commands are built later, at send time.
    ''' </summary>
    Public Sub CheckARP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetARPrecordID(MyConnection.GUID)
            If ID.Length > 0 Then
                ' And binds tighter than Or in VB. This reads: IsRemoved, or a dial-in user whose
                ' group has NoDHCPandARPForPPP.
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then GoTo label1
                If IP_Obj.IsRangeIP = True Then GoTo label1
                If Usr.Autorize.InterfaseName.Length = 0 Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' ARP records are managed only while ReadARPFromList is on. With it off, any cached
            ' record is removed.
            If MyConnection.ReadARPFromList Then
                If ID.Length = 0 Then
                    ' An add needs a valid MAC and IP, a single address rather than a range,
                    ' MakeStaticMACOnly on the tariff, and an interface name.
                    If IP_Obj.IsCorrectMAC = True And IP_Obj.IsCorrectIP = True And IP_Obj.IsRangeIP = False _
             And Usr.Billing.Tarif.MakeStaticMACOnly = True And Usr.Autorize.InterfaseName.Length > 0 Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    ' An existing record is removed once the tariff stops requiring static MACs or
                    ' the MAC becomes invalid.
                    If Usr.Billing.Tarif.MakeStaticMACOnly = False Or IP_Obj.IsCorrectMAC = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ARPrecordID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same decision as CheckARP, for static DHCP leases controlled by ReadIPFromDHCP. An interface
    ''' name is needed to keep a lease but not to add one.
    ''' </summary>
    Public Sub CheckDHCP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetDHCPrecordID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then GoTo label1
                If IP_Obj.IsRangeIP = True Then GoTo label1
                If Usr.Autorize.InterfaseName.Length = 0 Then GoTo label1
                If MyConnection.ReadIPFromDHCP = False Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.ReadIPFromDHCP Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectMAC = True And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectIP = True _
           And Usr.Billing.Tarif.MakeStaticMACOnly = True Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If Usr.Billing.Tarif.MakeStaticMACOnly = False Or IP_Obj.IsCorrectMAC = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a lease print filtered by the user's address, asking only for .id, mac-address and
    ''' active-mac-address. The reply is handled in DoDelayedActions2. Nothing is built for removed
    ''' users.
    ''' </summary>
    Public Sub GetUserMAC_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            If Usr.Billing.IsRemoved = False Then
                DelayedCMD_arr.Add("/ip/dhcp-server/lease/print")
                DelayedCMD_arr.Add("=.proplist=.id,mac-address,active-mac-address")
                DelayedCMD_arr.Add("?=address=" & IP_Obj.IP)
                DelayedCMD_arr.Add("?#&")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the ARP command at send time and re-checks the state, since it may have changed after
    ''' queuing. Like every Get*CMD method, an Add whose record already exists becomes a Change, and
    ''' a Change without a record falls back to Add. A Change whose conditions fail becomes a
    ''' Remove. Action2 is left set to what was built, because only Add and Remove replies update
    ''' the cached ID.
    ''' </summary>
    Public Sub GetARP_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ARPrecordID As String = IP_Obj.GetARPrecordID(MyConnection.GUID)
            If ARPrecordID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.ReadIPFromDHCP = False Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then GoTo label2
                If IP_Obj.IsRangeIP = True Or IP_Obj.IsCorrectIP = False Or IP_Obj.IsCorrectMAC = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then Exit Sub
                If MyConnection.ReadARPFromList = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And IP_Obj.IsCorrectMAC = True And IP_Obj.IsRangeIP = False _
               And Usr.Billing.Tarif.MakeStaticMACOnly = True And Usr.Autorize.InterfaseName.Length > 0 Then
                        If ARPrecordID.Length = 0 Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            ' An interface missing from InterfacesList cannot take the entry, so
                            ' the add is skipped.
                            If MyConnection.InterfacesList.IndexOf(Interface1) < 0 Then Exit Sub
                            DelayedCMD_arr.Add("/ip/arp/add")
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC.ToLower)
                            DelayedCMD_arr.Add("=interface=" & Interface1)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ARPrecordID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectMAC = True And Usr.Autorize.InterfaseName.Length > 0 Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            ' On a change, an interface missing from InterfacesList removes the
                            ' existing entry.
                            If MyConnection.InterfacesList.IndexOf(Interface1) < 0 Then GoTo label2
                            If Usr.Billing.Tarif.MakeStaticMACOnly = True Then
                                DelayedCMD_arr.Add("/ip/arp/set")
                                DelayedCMD_arr.Add("=numbers=" & ARPrecordID)
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                                DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                                DelayedCMD_arr.Add("=interface=" & Interface1)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                            Else
                                ' Without MakeStaticMACOnly, only interface and comment are
                                ' rewritten; the address and MAC on the router stay as they are.
                                DelayedCMD_arr.Add("/ip/arp/set")
                                DelayedCMD_arr.Add("=numbers=" & ARPrecordID)
                                DelayedCMD_arr.Add("=interface=" & Interface1)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                            End If
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ARPrecordID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/ip/arp/remove")
                        DelayedCMD_arr.Add("=numbers=" & ARPrecordID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps an address on the user's interface while NeedToSetInterfaceIP is set. Comments here
    ''' are prefixed "MikroBILL_", unlike the other records.
    ''' </summary>
    Public Sub GetInterface_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim InterfaceRecordID As String = IP_Obj.GetInterfaceRecordID(MyConnection.GUID)
            If InterfaceRecordID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.NeedToSetInterfaceIP = False Then GoTo label2
                If IP_Obj.IsCorrectIP = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.NeedToSetInterfaceIP = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.NeedToSetInterfaceIP = True Then
                        If InterfaceRecordID.Length = 0 Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            DelayedCMD_arr.Add("/ip/address/add")
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=interface=" & Interface1)
                            DelayedCMD_arr.Add("=network=" & IP_Obj.IP_HALF2)
                            DelayedCMD_arr.Add("=comment=MikroBILL_" & GetComment(Usr))
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If InterfaceRecordID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And Usr.Billing.NeedToSetInterfaceIP = True Then
                            Dim Interface1 As String = Usr.Autorize.InterfaseName
                            DelayedCMD_arr.Add("/ip/address/set")
                            DelayedCMD_arr.Add("=numbers=" & InterfaceRecordID)
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=interface=" & Interface1)
                            DelayedCMD_arr.Add("=network=" & IP_Obj.IP_HALF2)
                            DelayedCMD_arr.Add("=comment=MikroBILL_" & GetComment(Usr))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If InterfaceRecordID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/ip/address/remove")
                        DelayedCMD_arr.Add("=numbers=" & InterfaceRecordID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the static-lease command for this address. The server comes from GetDHCP_Server at
    ''' send time.
    ''' </summary>
    Public Sub GetDHCP_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal Parent As MikroTikObjects)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim DHCPrecordID As String = IP_Obj.GetDHCPrecordID(MyConnection.GUID)
            If DHCPrecordID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.ReadIPFromDHCP = False Then GoTo label2
                If IP_Obj.IsRangeIP = True Or IP_Obj.IsCorrectIP = False Or IP_Obj.IsCorrectMAC = False Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Or Usr.Autorize.DialIn = True And Usr.Billing.Group.NoDHCPandARPForPPP = True Then Exit Sub
                If MyConnection.ReadIPFromDHCP = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And IP_Obj.IsCorrectMAC = True And IP_Obj.IsRangeIP = False And Usr.Billing.Tarif.MakeStaticMACOnly = True Then
                        If DHCPrecordID.Length = 0 Then
                            Dim DHCP_Server__ As String = GetDHCP_Server(Usr, MyConnection)
                            DelayedCMD_arr.Add("/ip/dhcp-server/lease/add")
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            DelayedCMD_arr.Add("=server=" & DHCP_Server__)
                            If Usr.Billing.Group.UseClientID = True Then
                                If IP_Obj.IsCorrectMAC Then
                                    ' "1:" followed by the MAC is a client identifier of hardware
                                    ' type 1, Ethernet.
                                    DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC)
                                Else
                                    DelayedCMD_arr.Add("=client-id=")
                                End If
                            End If
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If DHCPrecordID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And IP_Obj.IsRangeIP = False And IP_Obj.IsCorrectMAC = True Then
                            Dim DHCP_Server__ As String = GetDHCP_Server(Usr, MyConnection)
                            If Usr.Billing.Tarif.MakeStaticMACOnly = True Then
                                DelayedCMD_arr.Add("/ip/dhcp-server/lease/set")
                                DelayedCMD_arr.Add("=numbers=" & DHCPrecordID)
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                                DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                                DelayedCMD_arr.Add("=server=" & DHCP_Server__)
                                If Usr.Billing.Group.UseClientID = True Then
                                    If IP_Obj.IsCorrectMAC Then
                                        DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC)
                                    Else
                                        DelayedCMD_arr.Add("=client-id=")
                                    End If
                                Else
                                    ' An empty client-id clears a value left on the router when
                                    ' the group does not use client IDs.
                                    DelayedCMD_arr.Add("=client-id=")
                                End If
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                            Else
                                ' Without MakeStaticMACOnly, the address and MAC are left alone;
                                ' only server, client-id and comment are updated.
                                DelayedCMD_arr.Add("/ip/dhcp-server/lease/set")
                                DelayedCMD_arr.Add("=numbers=" & DHCPrecordID)
                                DelayedCMD_arr.Add("=server=" & DHCP_Server__)
                                If Usr.Billing.Group.UseClientID = True Then
                                    DelayedCMD_arr.Add("=client-id=1:" & IP_Obj.MAC)
                                Else
                                    DelayedCMD_arr.Add("=client-id=")
                                End If
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                            End If
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If DHCPrecordID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/ip/dhcp-server/lease/remove")
                        DelayedCMD_arr.Add("=numbers=" & DHCPrecordID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the address in the tariff's turbo list while IsTurbo holds and the address is valid.
    ''' Needs Address_Lists_CreateFor_Turbo.
    ''' </summary>
    Public Sub CheckTurboUsersAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetTurboUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Turbo Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP = True And IsTurbo(Usr, 0) Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IsTurbo(Usr, 0) = False Or IP_Obj.IsCorrectIP = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TurboAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetTurboUsersAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByRef DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetTurboUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Turbo = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Turbo = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And IsTurbo(Usr) = True Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBILL_Tarif_Turbo_" & Usr.Billing.Tarif.NameToMangle)
                            ' The entry is active only with CheckAccessInWeekend; otherwise it is
                            ' created disabled.
                            DelayedCMD_arr.Add("=disabled=" & If(Usr.Billing.CheckAccessInWeekend, "no", "yes"))
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And IsTurbo(Usr) = True Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                            ' A change also refreshes the disabled state, so the weekend rule is
                            ' reapplied on every update.
                            DelayedCMD_arr.Add("=disabled=" & If(Usr.Billing.CheckAccessInWeekend, "no", "yes"))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckGroupAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetGroupUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If MyConnection.Address_Lists_CreateFor_Groups = False Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Groups = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Groups Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.GroupAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetGroupAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByRef DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetGroupUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Groups = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Groups = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If ID.Length = 0 Then
                            ' A user without a group goes into "MikroBILL_Group_NullGroup".
                            Dim GrName As String = If(Usr.Billing.Group.Name.Length = 0, "NullGroup", Usr.Billing.Group.Name)
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBILL_Group_" & GrName)
                            DelayedCMD_arr.Add("=disabled=no")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                            Dim GrName As String = If(Usr.Billing.Group.Name.Length = 0, "NullGroup", Usr.Billing.Group.Name)
                            ' The list name is rewritten on change, so moving a user to another
                            ' group moves the existing entry instead of adding a second one.
                            DelayedCMD_arr.Add("=list=MikroBILL_Group_" & GrName)
                            DelayedCMD_arr.Add("=disabled=no")
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Walks the user's current services and keeps one address-list entry per service and address.
    ''' A removed or unlinked user has every existing service entry removed.
    ''' </summary>
    Public Sub CheckServices(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim RemoveAll As Boolean = False
            If Usr.Billing.IsRemoved Then
                RemoveAll = True
            Else
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then
                    RemoveAll = True
                End If
            End If
            For j As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim TrfService = Usr.Billing.CurServices(j)
                Dim SVC_guid = TrfService.DstGUID
                Dim ID_SVC = IP_Obj.GetServicesAdrListIDs(MyConnection.GUID, SVC_guid)
                Dim CustomService = TrfService.DstService
                If ID_SVC.Length > 0 Then
                    If MyConnection.Address_Lists_CreateFor_Services = False Or RemoveAll Then GoTo PerformRemove
                Else
                    If MyConnection.Address_Lists_CreateFor_Services = False Then Exit Sub
                    If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                End If
                If Not IsNothing(CustomService) Then
                    If ID_SVC.Length = 0 Then
                        If Usr.Billing.IsRemoved = True Then Continue For
                        If IP_Obj.IsCorrectIP Then
                            ' The service object travels with the action, so the builder knows
                            ' which list and cached ID to use.
                            Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ServiceAdrList, CustomService, DelayedAction2.ActionType.Add)
                            AddToActionStack(NewAction, Parent)
                        End If
                    Else
                        If IP_Obj.IsCorrectIP = False Then
                            GoTo PerformRemove
                        End If
                    End If
                Else
                    If ID_SVC.Length > 0 Then
PerformRemove:
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.ServiceAdrList, CustomService, DelayedAction2.ActionType.Remove)
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetServiceAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim SVC = DelayedAction_Obj.SVC
            Dim ID_SVC As String = IP_Obj.GetServicesAdrListIDs(MyConnection.GUID, SVC.GUID)
            ' TrfSvc is looked up only for a non-Add action on an existing entry. Only that path
            ' writes "=disabled=".
            Dim TrfSvc As CurServiceInfo = Nothing
            If ID_SVC.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If IsNothing(SVC) Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Services = False Then GoTo label2
                If SVC.AddressList = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                Else
                    Dim IsFound As Boolean = False
                    For j As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                        ' A service no longer among CurServices has its entry removed.
                        If Usr.Billing.CurServices(j).DstGUID = SVC.GUID Then
                            IsFound = True
                            TrfSvc = Usr.Billing.CurServices(j)
                            Exit For
                        End If
                    Next
                    If IsFound = False Then GoTo label2
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Services = False Then Exit Sub
                If SVC.AddressList = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If ID_SVC.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            ' The list is "MikroBill_LinkedServices_" plus the service name. The
                            ' entry is disabled while BlockedWithNoMoney2 is set.
                            DelayedCMD_arr.Add("=list=MikroBill_LinkedServices_" & SVC.Name)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            If Not IsNothing(TrfSvc) Then
                                DelayedCMD_arr.Add("=disabled=" & If(TrfSvc.BlockedWithNoMoney2 = True, "yes", "no"))
                            End If
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID_SVC.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, ID_SVC, IP_Obj)
                            If Not IsNothing(TrfSvc) Then
                                DelayedCMD_arr.Add("=disabled=" & If(TrfSvc.BlockedWithNoMoney2 = True, "yes", "no"))
                            End If
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID_SVC.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID_SVC)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' No connection switch applies to this list: every linked user with a valid address is queued
    ''' here. GetWhiteUserAdrListCMD then skips or removes addresses that fail CheckIsWhiteIP.
    ''' </summary>
    Public Sub CheckWhiteUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetWhiteUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If ID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Add)
                    AddToActionStack(NewAction, Parent)
                End If
            Else
                If IP_Obj.IsCorrectIP = False Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.WhiteUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The On and All lists are skipped entirely when NO_SYSTEM_ADRDRESS_LISTS is set. Existing
    ''' entries are then left untouched rather than removed.
    ''' </summary>
    Public Sub CheckOnUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetOnUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If ID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Add)
                    AddToActionStack(NewAction, Parent)
                End If
            Else
                If IP_Obj.IsCorrectIP = False Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OnUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps every user in "MikroBill_Users" and switches access through the disabled flag: "no"
    ''' means the entry is active.
    ''' </summary>
    Public Sub GetOnUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal Parent As MikroTikObjects, Optional ChangeOnlyState As Boolean = False)
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim AccidentBlockedForAll As Boolean = MyParams.UseAccidentMode And MyParams.UseAccidentSpeed And MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess And (MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1 Or MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1)
            ' The checks that follow override one another in order, so the last one that applies
            ' wins. AccessWhenBlocked enables. A missing agent under BlockWithoutAgent disables.
            ' Accident mode with NoAccess disables. Activity on other routers disables. For
            ' example, a paid user (StatusON) in a BlockWithoutAgent group with no connected agent
            ' ends up "yes".
            Dim LocFlagValue As String = If((Usr.Billing.StatusON = True Or IsFriendlyAccess(Usr) = True Or Usr.Billing.CheckAccessInWeekend = True), "no", "yes")
            If Usr.Billing.Tarif.AccessWhenBlocked Then LocFlagValue = "no"
            If Usr.Billing.Group.BlockWithoutAgent = True Then
                If Usr.ActiveState.ConnectedAgent = False Then
                    LocFlagValue = "yes"
                End If
            End If
            If AccidentBlockedForAll Then LocFlagValue = "yes"
            ' With ActivateInAllTiks off, a user last active only on other routers is disabled
            ' here. An empty activity list changes nothing, so a user never seen anywhere keeps
            ' the flag computed above.
            If MyParams.ActivateInAllTiks = False Then
                Dim GuidAr As New List(Of Long)
                GuidAr.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                If GuidAr.Count > 0 And GuidAr.IndexOf(MyConnection.GUID) < 0 Then
                    LocFlagValue = "yes"
                End If
            End If
            Dim ID As String = IP_Obj.GetOnUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBill_Users")
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            ' With ChangeOnlyState, only the record number and the flag are
                            ' written.
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj, ChangeOnlyState)
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetWhiteUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetWhiteUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If Not CheckIsWhiteIP(IP_Obj) Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If Not CheckIsWhiteIP(IP_Obj) Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBILL_WhiteIP_Users")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckAllUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetAllUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If ID.Length = 0 Then
                If IP_Obj.IsCorrectIP Then
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, DelayedAction2.ActionType.Add)
                    AddToActionStack(NewAction, Parent)
                End If
            Else
                If IP_Obj.IsCorrectIP = False Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AllUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetAllUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            If NO_SYSTEM_ADRDRESS_LISTS Then Exit Sub
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetAllUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBill_All_Users")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckOffUserAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetOffUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_OFFClients Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.OffUsrAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of the On list: FlagDis true disables the OFF entry, so the entry is active only for
    ''' users without access.
    ''' </summary>
    Public Sub GetOffUserAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, Optional ChangeOnlyState As Boolean = False)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim FlagDis As Boolean = Usr.Billing.StatusON Or Usr.Billing.CheckAccessInWeekend
            If Usr.Billing.Tarif.AccessWhenBlocked Or IsFriendlyAccess(Usr) Then FlagDis = True
            If MyParams.ActivateInAllTiks = False Then
                Dim GuidAr As New List(Of Long)
                GuidAr.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                If GuidAr.Count > 0 And GuidAr.IndexOf(MyConnection.GUID) < 0 Then
                    FlagDis = True
                End If
            End If
            Dim LocFlagValue As String = If(FlagDis, "yes", "no")
            ' A missing agent under BlockWithoutAgent forces the OFF entry active, whatever the
            ' checks above gave.
            If Usr.Billing.Group.BlockWithoutAgent = True Then
                If Usr.ActiveState.ConnectedAgent = False Then
                    LocFlagValue = "no"
                End If
            End If
            Dim ID As String = IP_Obj.GetOffUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_OFFClients = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_OFFClients = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBill_OFF_Users")
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj, ChangeOnlyState)
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckTariffOnAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetTarifUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs Then
                If ID.Length = 0 Then
                    If Usr.Billing.Tarif.Name.Length > 0 Then
                        If IP_Obj.IsCorrectIP Then
                            Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Add)
                            AddToActionStack(NewAction, Parent)
                        End If
                    End If
                Else
                    If Usr.Billing.Tarif.Name.Length = 0 Or IP_Obj.IsCorrectIP = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOnAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetTariffOnAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            ' The list is "MikroBILL_Tarif_" plus NameToMangle. An empty tariff name gives "", and
            ' such users are removed rather than added.
            Dim TarifGroupName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_" & Usr.Billing.Tarif.NameToMangle, "")
            ' The entry starts disabled unless StatusON and CheckAccessInWeekend both hold and
            ' IsTurbo is false.
            Dim FlagDis As Boolean = If(Usr.Billing.StatusON = False Or IsTurbo(Usr) Or Usr.Billing.CheckAccessInWeekend = False, True, False)
            If MyParams.ActivateInAllTiks = False Then
                Dim GuidAr As New List(Of Long)
                GuidAr.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                If GuidAr.Count > 0 And GuidAr.IndexOf(MyConnection.GUID) < 0 Then
                    FlagDis = False
                End If
            End If
            Dim ID As String = IP_Obj.GetTarifUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Tarifs = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If Usr.Billing.Tarif.Name.Length > 0 And IP_Obj.IsCorrectIP Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & TarifGroupName)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=disabled=" & If(FlagDis = True, "yes", "no"))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP And Usr.Billing.Tarif.Name.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                            ' The list name is rewritten on change, so a tariff change moves the
                            ' existing entry to the new list.
                            DelayedCMD_arr.Add("=list=" & TarifGroupName)
                            DelayedCMD_arr.Add("=disabled=" & If(FlagDis = True, "yes", "no"))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    Public Sub CheckTariffOffAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetTarifOffUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs_OFF Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or Usr.Billing.Tarif.Name.Length = 0 Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.TariffOffAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetTariffOffAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim TarifGroupName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_OFF_" & Usr.Billing.Tarif.NameToMangle, "")
            ' True when the user has access or weekend access. AccessWhenBlocked or last activity
            ' on another router also makes it true, disabling the OFF entry.
            Dim FlagDis As Boolean = Usr.Billing.StatusON Or Usr.Billing.CheckAccessInWeekend
            If Usr.Billing.Tarif.AccessWhenBlocked Then FlagDis = True
            If MyParams.ActivateInAllTiks = False Then
                Dim GuidAr As New List(Of Long)
                GuidAr.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                If GuidAr.Count > 0 And GuidAr.IndexOf(MyConnection.GUID) < 0 Then
                    FlagDis = True
                End If
            End If
            Dim ID As String = IP_Obj.GetTarifOffUsersAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs_OFF = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & TarifGroupName)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=disabled=" & If(FlagDis = True, "yes", "no"))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                            DelayedCMD_arr.Add("=list=" & TarifGroupName)
                            DelayedCMD_arr.Add("=disabled=" & If(FlagDis = True, "yes", "no"))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Kept only while IsCredit holds and the tariff has a name. The list is
    ''' "MikroBILL_Tarif_Credit_" plus NameToMangle.
    ''' </summary>
    Public Sub CheckCreditAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetCreditUsersTariffAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_Tarifs_Credit Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or Usr.Billing.Tarif.Name.Length = 0 Or Usr.Billing.IsCredit = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.CreditAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetCreditAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim TarifGroupName As String = If(Usr.Billing.Tarif.Name.Length > 0, "MikroBILL_Tarif_Credit_" & Usr.Billing.Tarif.NameToMangle, "")
            Dim ID As String = IP_Obj.GetCreditUsersTariffAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_Tarifs_Credit = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=" & TarifGroupName)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And Usr.Billing.Tarif.Name.Length > 0 And Usr.Billing.IsCredit Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Kept while IsPromisedPay holds. The list name comes from the tariff's DelayedFee name.
    ''' </summary>
    Public Sub CheckDelayedPayAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetDelayedPayAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If MyConnection.Address_Lists_CreateFor_DelayedFee Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And IsPromisedPay(Usr) Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or IsPromisedPay(Usr) = False Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.DelayedPayAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetDelayedPayAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetDelayedPayAdrListID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If MyConnection.Address_Lists_CreateFor_DelayedFee = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.Address_Lists_CreateFor_DelayedFee = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And IsPromisedPay(Usr) Then
                        If ID.Length = 0 Then
                            DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                            DelayedCMD_arr.Add("=list=MikroBILL_PromisedPay_" & Usr.Billing.Tarif.DelayedFee.Name)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                            DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        Else
                            GoTo label1
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And IsPromisedPay(Usr) Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckBalanceAdrList(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetLanBallanceID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' An empty GetLanFromBallance means no balance list on this connection, and any
            ' existing entry is removed.
            Dim FromAddr As String = Usr.Billing.GetLanFromBallance(MyConnection.GUID)
            If FromAddr.Length > 0 Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And FromAddr.Length > 0 Then
                        ' The billing server's own address, compared as an integer, is never
                        ' added.
                        Dim MyIP As Integer = ConvertIPtoINT(MyParams.Server_IP)
                        If MyIP <> IP_Obj.IP_INT Then
                            Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Add)
                            AddToActionStack(NewAction, Parent)
                        End If
                    End If
                Else
                    If IP_Obj.IsCorrectIP = False Or FromAddr.Length = 0 Then
                        GoTo label1
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.BalanceAdrListID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
        End Try
    End Sub
    Public Sub GetBalanceAdrListCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetLanBallanceID(MyConnection.GUID)
            Dim MyIP As Integer = ConvertIPtoINT(MyParams.Server_IP)
            Dim GT_Lst As New List(Of Long)
            GT_Lst.AddRange(Usr.ActiveState.LastActivityTiksGUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If MyIP = IP_Obj.IP_INT Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                ' For an existing entry on a router where the user was not last active: within
                ' five minutes of BILLstartTime it is kept. After that it is removed unless the
                ' group has InfineteAdrList.
                If GT_Lst.IndexOf(MyConnection.GUID) < 0 Then
                    If (Now - BILLstartTime).TotalMinutes > 5 Then
                        If Usr.Billing.Group.InfineteAdrList = False Then GoTo label2
                    End If
                Else
                    If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    End If
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                ' New entries are created only on routers listed in the user's activity.
                If GT_Lst.IndexOf(MyConnection.GUID) < 0 Then Exit Sub
            End If
            Dim FromAddr As String = Usr.Billing.GetLanFromBallance(MyConnection.GUID)
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectIP = True And FromAddr.Length > 0 Then
                        If MyIP <> IP_Obj.IP_INT Then
                            If ID.Length = 0 Then
                                DelayedCMD_arr.Add("/ip/firewall/address-list/add")
                                DelayedCMD_arr.Add("=list=MikroBill_LanBallance_" & FromAddr)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            Else
                                GoTo label1
                            End If
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If IP_Obj.IsCorrectIP = True And FromAddr.Length > 0 Then
                            SetAdrlist(DelayedCMD_arr, ID, IP_Obj)
                            DelayedCMD_arr.Add("=list=MikroBill_LanBallance_" & FromAddr)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        RemoveAdrlist(DelayedCMD_arr, ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only adds missing users and removes unwanted ones; a Change is never queued from here.
    ''' </summary>
    Public Sub CheckUserManager(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetUserManagerID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If IP_Obj.IsRangeIP Or IP_Obj.IsCorrectIP = False Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If Usr.Billing.Group.SyncToUserManager Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetUserManagerCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetUserManagerID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Billing.Group.SyncToUserManager = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.Group.SyncToUserManager = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If Usr.Billing.Group.SyncToUserManager Then
                        If ID.Length = 0 Then
                            Dim CallerIDval As String = GetCallerID(IP_Obj)
                            ' A user is written when it has a single valid address, or when the
                            ' tariff uses caller ID and GetCallerID gives more than 6 characters.
                            If (IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False) Or (Usr.Billing.Tarif.UseCallerID And CallerIDval.Length > 6) Then
                                DelayedCMD_arr.Add("/tool/user-manager/user/add")
                                If Usr.Billing.Tarif.UseCallerID Then DelayedCMD_arr.Add("=caller-id=" & GetCallerID(IP_Obj))
                                ' The user is enabled with access, weekend access or friendly
                                ' access. It is also enabled when the group does not let billing
                                ' change the state.
                                DelayedCMD_arr.Add("=disabled=" & If(Usr.Billing.StatusON = True Or Usr.Billing.CheckAccessInWeekend = True Or Usr.Billing.Group.UserManagerChangeUserState = False Or IsFriendlyAccess(Usr), "no", "yes"))
                                If Usr.Billing.Group.UserManagerCustomer.Length > 0 Then DelayedCMD_arr.Add("=customer=" & Usr.Billing.Group.UserManagerCustomer)
                                DelayedCMD_arr.Add("=email=" & Usr.PersonalInfo.Mail)
                                DelayedCMD_arr.Add("=first-name=" & Usr.PersonalInfo.Name_Translit)
                                DelayedCMD_arr.Add("=last-name=" & Usr.PersonalInfo.SecondName_Translit)
                                If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then DelayedCMD_arr.Add("=ip-address=" & IP_Obj.IP)
                                DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                                DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                                DelayedCMD_arr.Add("=username=" & Usr.Autorize.Login)
                            End If
                        Else
                            GoTo label1
                        End If
                    Else
                        If ID.Length > 0 Then
                            GoTo label2
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        Dim CallerIDval As String = GetCallerID(IP_Obj)
                        If (IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False) Or (Usr.Billing.Tarif.UseCallerID And CallerIDval.Length > 6) Then
                            DelayedCMD_arr.Add("/tool/user-manager/user/set")
                            DelayedCMD_arr.Add("=.id=" & ID)
                            If Usr.Billing.Tarif.UseCallerID And CallerIDval.Length > 6 Then
                                DelayedCMD_arr.Add("=caller-id=" & CallerIDval)
                            Else
                                DelayedCMD_arr.Add("=caller-id=")
                            End If
                            DelayedCMD_arr.Add("=disabled=" & If(Usr.Billing.StatusON = True Or Usr.Billing.CheckAccessInWeekend = True Or Usr.Billing.Group.UserManagerChangeUserState = False Or IsFriendlyAccess(Usr), "no", "yes"))
                            If Usr.Billing.Group.UserManagerCustomer.Length > 0 Then DelayedCMD_arr.Add("=customer=" & Usr.Billing.Group.UserManagerCustomer)
                            DelayedCMD_arr.Add("=email=" & Usr.PersonalInfo.Mail)
                            DelayedCMD_arr.Add("=first-name=" & Usr.PersonalInfo.Name_Translit)
                            DelayedCMD_arr.Add("=last-name=" & Usr.PersonalInfo.SecondName_Translit)
                            If IP_Obj.IsCorrectIP And IP_Obj.IsRangeIP = False Then
                                DelayedCMD_arr.Add("=ip-address=" & IP_Obj.IP)
                            Else
                                DelayedCMD_arr.Add("=ip-address=0.0.0.0")
                            End If
                            DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                            DelayedCMD_arr.Add("=username=" & Usr.Autorize.Login)
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/tool/user-manager/user/remove")
                        DelayedCMD_arr.Add("=numbers=" & ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckHotSpot(ByVal Usr As User, ByVal MyConnection As Settings.Connection)
        Try
            Try
                Dim ID = Usr.ActiveState.GetHotSpotUserID(MyConnection.GUID)
                ' The first address only carries the user into the action. A user without
                ' addresses throws here and is logged.
                Dim IP_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(0)
                If ID.Length > 0 Then
                    If Usr.Billing.IsRemoved = True Then GoTo label1
                    If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                    If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
                Else
                    If Usr.Billing.IsRemoved = True Then Exit Sub
                    If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
                End If
                If Usr.Autorize.HotSpot Then
                    If ID.Length = 0 Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If ID.Length > 0 Then
label1:
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.HotSpotID, Nothing, DelayedAction2.ActionType.Remove)
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the user's hotspot cookie with a direct print outside the queues, then queues its
    ''' removal. API logging is off while the print is sent, and the lock covers only the send.
    ''' </summary>
    Public Sub GetHotSpotCookieCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Parent.MTik4.TemporaryNoWriteAPIlogs = True
            Dim MyAns As List(Of String)
            SyncLock Parent.MTik4.NetworkLock
                Parent.MTik4.Send("/ip/hotspot/cookie/print", False)
                Parent.MTik4.Send("=.proplist=.id", False)
                Parent.MTik4.Send("?=user=" & Usr.Autorize.Login, True)
            End SyncLock
            Parent.MTik4.TemporaryNoWriteAPIlogs = False
            MyAns = Parent.MTik4.ReadToEnd(False)
            If Parent.MTik4.Connected = False Then
                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                Exit Sub
            End If
            If MyAns.Count > 0 Then
                DelayedCMD_arr.Add("/ip/hotspot/cookie/remove")
                ' The first reply line is used as the cookie's .id.
                DelayedCMD_arr.Add("=.id=" & MyAns(0))
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetHotSpotCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.Parent.ActiveState.GetHotSpotUserID(MyConnection.GUID)
            Dim AccidentBlockedForAll As Boolean = MyParams.UseAccidentMode And MyParams.UseAccidentSpeed And MyParams.AccidentSpeedType = Settings.AccidentSpeedTypeInfo.NoAccess And (MyParams.AccidentLinkedGUIDs.IndexOf(MyConnection.GUID) > -1 Or MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1)
            ' Same precedence as the On list without the activity rule: base access, then
            ' AccessWhenBlocked, then a missing agent, then accident mode. The last one that
            ' applies wins.
            Dim LocFlagValue As String = If(Usr.Billing.StatusON = True Or Usr.Billing.CheckAccessInWeekend = True Or IsFriendlyAccess(Usr), "no", "yes")
            If Usr.Billing.Tarif.AccessWhenBlocked Then LocFlagValue = "no"
            If Usr.Billing.Group.BlockWithoutAgent = True Then
                If Usr.ActiveState.ConnectedAgent = False Then
                    LocFlagValue = "yes"
                End If
            End If
            If AccidentBlockedForAll Then LocFlagValue = "yes"
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Autorize.HotSpot = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Autorize.HotSpot = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If ID.Length = 0 Then
                        DelayedCMD_arr.Add("/ip/hotspot/user/add")
                        If IP_Obj.IsCorrectIP Then DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                        If IP_Obj.IsCorrectMAC And MyConnection.WriteMACtoHotSpot Then
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                        End If
                        DelayedCMD_arr.Add("=name=" & Usr.Autorize.Login)
                        DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                        DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                        DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                    Else
                        GoTo label1
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        If Usr.Autorize.HotSpot Then
                            DelayedCMD_arr.Add("/ip/hotspot/user/set")
                            DelayedCMD_arr.Add("=numbers=" & ID)
                            If IP_Obj.IsCorrectIP Then
                                DelayedCMD_arr.Add("=address=" & IP_Obj.IP)
                            Else
                                DelayedCMD_arr.Add("=address=0.0.0.0")
                            End If
                            If IP_Obj.IsCorrectMAC Then
                                If MyConnection.WriteMACtoHotSpot Then
                                    DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                                Else
                                    DelayedCMD_arr.Add("=mac-address=00:00:00:00:00:00")
                                End If
                            Else
                                DelayedCMD_arr.Add("=mac-address=00:00:00:00:00:00")
                            End If
                            DelayedCMD_arr.Add("=name=" & Usr.Autorize.Login)
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                            DelayedCMD_arr.Add("=password=" & Usr.Autorize.Pass)
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            GoTo label2
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/ip/hotspot/user/remove")
                        DelayedCMD_arr.Add("=numbers=" & ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Wireless access-list entries are keyed by MAC. An address without a valid MAC never gets one
    ''' and loses an existing one.
    ''' </summary>
    Public Sub CheckACL(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            Dim ID = IP_Obj.GetACLUserID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.Group.WriteToACL = False Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.Group.WriteToACL = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            If Usr.Billing.Group.WriteToACL Then
                If ID.Length = 0 Then
                    If IP_Obj.IsCorrectMAC Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Add)
                        AddToActionStack(NewAction, Parent)
                    End If
                Else
                    If IP_Obj.IsCorrectMAC = False Then
label1:
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.AccessWirelessListID, Nothing, DelayedAction2.ActionType.Remove)
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Else
                If ID.Length > 0 Then GoTo label1
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetACL_CMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            ' Enabled only with access or weekend access; AccessWhenBlocked and friendly access
            ' are not considered here.
            Dim FlagDis = If(Usr.Billing.StatusON = True Or Usr.Billing.CheckAccessInWeekend = True, "no", "yes")
            Dim ACLuserID As String = IP_Obj.GetACLUserID(MyConnection.GUID)
            If ACLuserID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo PerformRemove
                If Usr.Billing.Group.WriteToACL = False Then GoTo PerformRemove
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo PerformRemove
                If UsersArray.IndexOf(Usr) < 0 Then GoTo PerformRemove
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.Group.WriteToACL = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If IP_Obj.IsCorrectMAC Then
                        If ACLuserID.Length = 0 Then
                            DelayedCMD_arr.Add("/interface/wireless/access-list/add")
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=disabled=" & FlagDis)
                            DelayedCMD_arr.Add("=interface=all")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            GoTo PerformChange
                        End If
                    End If
                Case DelayedAction2.ActionType.Change
PerformChange:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    If ACLuserID.Length > 0 Then
                        If IP_Obj.IsCorrectMAC Then
                            DelayedCMD_arr.Add("/interface/wireless/access-list/set")
                            DelayedCMD_arr.Add("=numbers=" & ACLuserID)
                            DelayedCMD_arr.Add("=mac-address=" & IP_Obj.MAC)
                            DelayedCMD_arr.Add("=disabled=" & FlagDis)
                            DelayedCMD_arr.Add("=interface=all")
                            DelayedCMD_arr.Add("=comment=" & GetComment(Usr, True))
                        Else
                            GoTo PerformRemove
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ACLuserID.Length > 0 Then
PerformRemove:
                        DelayedCMD_arr.Add("/interface/wireless/access-list/remove")
                        DelayedCMD_arr.Add("=numbers=" & ACLuserID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckPPPactive(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr = IP_Obj.Parent
            ' And binds tighter than Or, so this reads: (blocked and ProcessPPP), or not linked,
            ' or removed. Only existing sessions are queued; an active session is never added.
            If Usr.Billing.StatusON = False And MyConnection.ProcessPPP Or Usr.Billing.LinkedToTik3(MyConnection, False) = False Or Usr.Billing.IsRemoved Then
                Dim ID As String = IP_Obj.GetPPPActiveID(MyConnection.GUID)
                If ID.Length > 0 Then
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPactiveID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetPPPactiveCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim ID As String = DelayedAction_Obj.IP.GetPPPActiveID(MyConnection.GUID)
            If ID.Length > 0 Then
                DelayedCMD_arr.Add("/ppp/active/remove")
                DelayedCMD_arr.Add("=.id=" & ID)
                ' The cached session ID is cleared as soon as the command is built, so the next
                ' pass does not queue the same session again.
                DelayedAction_Obj.IP.SetPPPActiveID("", MyConnection.GUID)
            End If
            DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub CheckPPP(ByVal IP_Obj As Settings.IP_MAC_Info, ByVal MyConnection As Settings.Connection)
        Try
            Dim ID As String = IP_Obj.GetPPPUsersID(MyConnection.GUID)
            Dim Usr = IP_Obj.Parent
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                ' An address range cannot be a PPP secret, so an existing one is removed.
                If IP_Obj.IsRangeIP = True Then GoTo label1
                If Usr.Autorize.DialIn = False Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Autorize.DialIn = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            ' Secrets are managed only with ProcessPPP2. ProcessPPP separately decides whether the
            ' disabled flag follows billing.
            If Usr.Autorize.DialIn And MyConnection.ProcessPPP2 Then
                If ID.Length = 0 Then
                    If IP_Obj.IsRangeIP = False Then
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Add)
                        Dim ResetProfileFlag As Boolean = False
                        If Usr.Billing.PPPprofile.Length > 0 Then
                            If MyConnection.PPPprofiles.IndexOf(Usr.Billing.PPPprofile) < 0 Then
                                ResetProfileFlag = True
                            End If
                        End If
                        If ResetProfileFlag Then
                            ' Tag "1" marks an add whose billing profile is missing on this
                            ' router. The builder uses "default" in that case.
                            NewAction.Tag = "1"
                        End If
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Else
                If ID.Length > 0 Then
label1:
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.PPPsecretID, Nothing, DelayedAction2.ActionType.Remove)
                    AddToActionStack(NewAction, Parent)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Public Sub GetPPPCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = IP_Obj.GetPPPUsersID(MyConnection.GUID)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label2
                If Usr.Autorize.DialIn = False Then GoTo label2
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label2
                If MyConnection.ProcessPPP2 = False Then GoTo label2
                If UsersArray.IndexOf(Usr) < 0 Then GoTo label2
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Autorize.DialIn = False Then Exit Sub
                If MyConnection.ProcessPPP2 = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
label0:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    If ID.Length = 0 Then
                        Dim GatewayIP As String = ""
                        If IP_Obj.IsCorrectIP Then GatewayIP = GetGatewayIP(IP_Obj)
                        Dim FlagDis = If(Usr.Billing.StatusON = True OrElse Usr.Billing.CheckAccessInWeekend = True, "no", "yes")
                        If MyConnection.ProcessPPP = False Then FlagDis = "no"
                        If IsFriendlyAccess(Usr) Then FlagDis = "no"
                        ' The first address uses the account login; each further address uses its
                        ' own AdditionalCrendential.
                        Dim ResultIndex As Integer = FindIPindexFromGUIDi(Usr, IP_Obj.GUID)
                        Dim PPPuser As String = ""
                        Dim PPPpass As String = ""
                        If ResultIndex = 0 Then
                            PPPuser = Usr.Autorize.Login
                            PPPpass = Usr.Autorize.Pass
                        Else
                            PPPuser = IP_Obj.AdditionalCrendential.Login
                            PPPpass = IP_Obj.AdditionalCrendential.Pass
                        End If
                        ' A login shorter than 2 characters is not created. On a change, the
                        ' secret is removed instead.
                        If PPPuser.Length < 2 Then Exit Sub
                        DelayedCMD_arr.Add("/ppp/secret/add")
                        DelayedCMD_arr.Add("=name=" & PPPuser)
                        DelayedCMD_arr.Add("=password=" & PPPpass)
                        Dim LocProf As String = Usr.Billing.PPPprofile
                        ' A profile the router does not have falls back to "default".
                        If MyConnection.PPPprofiles.IndexOf(Usr.Billing.PPPprofile) < 0 Then LocProf = "default"
                        DelayedCMD_arr.Add("=profile=" & LocProf)
                        Dim CommentVAL As String = GetComment(Usr, True)
                        If Usr.Billing.NoWriteGetway(Parent) = False Then
                            If GatewayIP.Length > 6 Then DelayedCMD_arr.Add("=local-address=" & GatewayIP)
                        End If
                        If IP_Obj.IsCorrectIP And (IP_Obj.IsRangeIP = False And IP_Obj.RealIP.Length > 0) Then
                            DelayedCMD_arr.Add("=remote-address=" & IP_Obj.RealIP)
                        End If
                        If Usr.Autorize.DialInName.Length > 0 Then
                            ' A one-character service name becomes "any". This is written back to
                            ' the user object, not only into the command.
                            If Usr.Autorize.DialInName.Length = 1 Then
                                Usr.Autorize.DialInName = "any"
                            End If
                            DelayedCMD_arr.Add("=service=" & Usr.Autorize.DialInName)
                        End If
                        If Usr.Billing.Tarif.UseCallerID = True Then
                            If Usr.Billing.Tarif.CallerIDMode = 0 Then
                                If IP_Obj.RealIP.Length > 6 And IP_Obj.RealIP.Length < 16 Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.RealIP)
                                End If
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 1 Then
                                If IP_Obj.IsCorrectMAC Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.MAC)
                                End If
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 2 Or Usr.Billing.Tarif.CallerIDMode = 3 Then
                                ' Stored caller IDs of 2 to 19 characters are accepted.
                                If IP_Obj.CallerID.Length > 1 And IP_Obj.CallerID.Length < 20 Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.CallerID)
                                End If
                            End If
                        End If
                        DelayedCMD_arr.Add("=comment=" & CommentVAL)
                        DelayedCMD_arr.Add("=disabled=" & FlagDis)
                    Else
                        GoTo label1
                    End If
                Case DelayedAction2.ActionType.Change
label1:
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                    Dim GatewayIP As String = ""
                    If IP_Obj.RealIP.Length > 6 Then GatewayIP = GetGatewayIP(IP_Obj)
                    If ID.Length > 0 Then
                        Dim ComStr As New Text.StringBuilder
                        Dim CommentVAL As String = GetComment(Usr, True)
                        Dim ResultIndex As Integer = FindIPindexFromGUIDi(Usr, IP_Obj.GUID)
                        Dim PPPindex As Integer = Usr.Autorize.IP_MAC.IndexOf(IP_Obj)
                        Dim PPPuser As String = ""
                        Dim PPPpass As String = ""
                        If ResultIndex = 0 Then
                            PPPuser = Usr.Autorize.Login
                            PPPpass = Usr.Autorize.Pass
                        Else
                            PPPuser = IP_Obj.AdditionalCrendential.Login
                            PPPpass = IP_Obj.AdditionalCrendential.Pass
                        End If
                        If PPPuser.Length < 2 Then GoTo label2
                        DelayedCMD_arr.Add("/ppp/secret/set")
                        DelayedCMD_arr.Add("=.id=" & ID)
                        DelayedCMD_arr.Add("=name=" & PPPuser)
                        DelayedCMD_arr.Add("=password=" & PPPpass)
                        Dim LocProf As String = Usr.Billing.PPPprofile
                        If MyConnection.PPPprofiles.IndexOf(Usr.Billing.PPPprofile) < 0 Then LocProf = "default"
                        DelayedCMD_arr.Add("=profile=" & LocProf)
                        If Usr.Billing.Tarif.UseCallerID = True Then
                            If Usr.Billing.Tarif.CallerIDMode = 0 Then
                                If IP_Obj.RealIP.Length > 6 And IP_Obj.RealIP.Length < 16 Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.RealIP)
                                Else
                                    ' Clearing caller-id goes out as its own sentence through
                                    ' Parent.DelayedActions. Go sends that queue before
                                    ' DelayedActions2, so the clear reaches the router on a later
                                    ' call, after this set.
                                    ComStr.Append(ReturnWithLen("/ppp/secret/set"))
                                    ComStr.Append(ReturnWithLen("=.id=" & ID))
                                    ComStr.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                    Parent.DelayedActions.Add(ComStr)
                                End If
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 1 Then
                                If IP_Obj.IsCorrectMAC Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.MAC)
                                Else
                                    ComStr.Append(ReturnWithLen("/ppp/secret/set"))
                                    ComStr.Append(ReturnWithLen("=.id=" & ID))
                                    ComStr.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                    Parent.DelayedActions.Add(ComStr)
                                End If
                            End If
                            If Usr.Billing.Tarif.CallerIDMode = 2 Or Usr.Billing.Tarif.CallerIDMode = 3 Then
                                If IP_Obj.CallerID.Length > 1 And IP_Obj.CallerID.Length < 20 Then
                                    DelayedCMD_arr.Add("=caller-id=" & IP_Obj.CallerID)
                                Else
                                    ComStr.Append(ReturnWithLen("/ppp/secret/set"))
                                    ComStr.Append(ReturnWithLen("=.id=" & ID))
                                    ComStr.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                                    Parent.DelayedActions.Add(ComStr)
                                End If
                            End If
                        Else
                            ComStr.Append(ReturnWithLen("/ppp/secret/set"))
                            ComStr.Append(ReturnWithLen("=.id=" & ID))
                            ComStr.Append(ReturnWithLen("=caller-id=") & vbNullChar)
                            Parent.DelayedActions.Add(ComStr)
                        End If
                        DelayedCMD_arr.Add("=comment=" & CommentVAL)
                        If Usr.Billing.NoWriteGetway(Parent) = False Then
                            If GatewayIP.Length > 0 Then
                                DelayedCMD_arr.Add("=local-address=" & GatewayIP)
                            End If
                        End If
                        If IP_Obj.IsCorrectIP And (IP_Obj.IsRangeIP = False And IP_Obj.RealIP.Length > 0) Then
                            DelayedCMD_arr.Add("=remote-address=" & IP_Obj.RealIP)
                        Else
                            ' Without a single valid address, remote-address and local-address are
                            ' both unset, again through Parent.DelayedActions.
                            Dim UnsetStr As New Text.StringBuilder
                            UnsetStr.Append(ReturnWithLen("/ppp/secret/unset"))
                            UnsetStr.Append(ReturnWithLen("=.id=" & ID))
                            UnsetStr.Append(ReturnWithLen("=value-name=remote-address") & vbNullChar)
                            Parent.DelayedActions.Add(UnsetStr)
                            UnsetStr = New Text.StringBuilder
                            UnsetStr.Append(ReturnWithLen("/ppp/secret/unset"))
                            UnsetStr.Append(ReturnWithLen("=.id=" & ID))
                            UnsetStr.Append(ReturnWithLen("=value-name=local-address") & vbNullChar)
                            Parent.DelayedActions.Add(UnsetStr)
                        End If
                        If Usr.Autorize.DialInName.Length > 0 Then
                            DelayedCMD_arr.Add("=service=" & Usr.Autorize.DialInName)
                        End If
                        ' With ProcessPPP the flag follows billing. Blocked users are disabled
                        ' unless the tariff has AccessWhenBlocked. Active users last seen on
                        ' another router are disabled when ActivateInAllTiks is off. Without
                        ' ProcessPPP the secret is always enabled.
                        If MyConnection.ProcessPPP Then
                            Dim LocFlagValue As String = "no"
                            If Usr.Billing.StatusON = False Then LocFlagValue = "yes"
                            If Usr.Billing.Tarif.AccessWhenBlocked Or MyConnection.ProcessPPP = False Then LocFlagValue = "no"
                            If Usr.Billing.StatusON Then
                                If MyParams.ActivateInAllTiks = False Then
                                    Dim GuidAr As New List(Of Long)
                                    GuidAr.AddRange(Usr.ActiveState.LastActivityTiksGUID)
                                    If GuidAr.Count > 0 And GuidAr.IndexOf(MyConnection.GUID) < 0 Then
                                        LocFlagValue = "yes"
                                    End If
                                End If
                            End If
                            DelayedCMD_arr.Add("=disabled=" & LocFlagValue)
                        Else
                            DelayedCMD_arr.Add("=disabled=no")
                        End If
                    Else
                        GoTo label0
                    End If
                Case DelayedAction2.ActionType.Remove
                    If ID.Length > 0 Then
label2:
                        DelayedCMD_arr.Add("/ppp/secret/remove")
                        DelayedCMD_arr.Add("=.id=" & ID)
                    End If
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            End Select
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one simple queue per user, with all of the user's addresses in a single target. The
    ''' queue ID is cached on ActiveState, not on an address.
    ''' </summary>
    Public Sub GetSpdCMD(ByVal DelayedAction_Obj As DelayedAction2, ByVal DelayedCMD_arr As List(Of String), ByVal MyConnection As Settings.Connection, ByVal MT_Obj As MikroTikObjects)
        Try
            Dim Usr As User = DelayedAction_Obj.IP.Parent
            Dim IP_Obj As Settings.IP_MAC_Info = DelayedAction_Obj.IP
            Dim ID As String = Usr.ActiveState.GetSPDLimID(MyConnection.GUID)
            Dim NeedCreate As Boolean = IsNeedCreateSimpleQueue(Usr, MyConnection)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo PerformRemove
                If MyConnection.UseSimpleQueues = False Then GoTo PerformRemove
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo PerformRemove
                If NeedCreate = False Then GoTo PerformRemove
                If UsersArray.IndexOf(Usr) < 0 Then GoTo PerformRemove
                If DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add Then
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                End If
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If MyConnection.UseSimpleQueues = False Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
                If NeedCreate = False Then Exit Sub
                If UsersArray.IndexOf(Usr) < 0 Then Exit Sub
            End If
            Select Case DelayedAction_Obj.Action2
                Case DelayedAction2.ActionType.Add
                    DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                    DelayedCMD_arr.Add("/queue/simple/add")
                    ' New queues are placed before item *0 unless NoSendOthersLimitsDown is set.
                    If MyConnection.NoSendOthersLimitsDown = False Then DelayedCMD_arr.Add("=place-before=*0")
                Case DelayedAction2.ActionType.Change
                    If ID.Length > 0 Then
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Change
                        DelayedCMD_arr.Add("/queue/simple/set")
                        DelayedCMD_arr.Add("=numbers=" & ID)
                    Else
                        DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Add
                        DelayedCMD_arr.Add("/queue/simple/add")
                        If MyConnection.NoSendOthersLimitsDown = False Then DelayedCMD_arr.Add("=place-before=*0")
                    End If
                Case DelayedAction2.ActionType.Remove
                    GoTo PerformRemove
                Case Else
                    Exit Sub
            End Select
            DelayedCMD_arr.Add("=comment=" & GetComment(Usr))
            DelayedCMD_arr.Add("=name=MikroBILL_" & Usr.Autorize.Login)
            Dim DestIP_Str As New Text.StringBuilder
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                ' At most 128 addresses, indexes 0 to 127, go into the target.
                If i > 127 Then Exit For
                Dim M = Usr.Autorize.IP_MAC(i)
                If M.IsCorrectIP Then
                    DestIP_Str.Append(M.IP & ",")
                Else
                    If Usr.Autorize.DialIn Then
                        ' A dial-in address without a valid IP uses PPP_IP when that is 7 to 15
                        ' characters long.
                        If M.PPP_IP.Length > 6 Then
                            If M.PPP_IP.Length < 16 Then
                                DestIP_Str.Append(M.PPP_IP & ",")
                            End If
                        End If
                    End If
                End If
            Next
            Dim DestIP As String = DestIP_Str.ToString.TrimEnd(","c)
            Dim TrgIpStr As String = ""
            If IsNothing(Parent.MTik.Ver) = False Then
                If Usr.Billing.Group.UseInterfaceSpeedLimit = False Then
                    ' RouterOS major versions above 5 take "=target=", older ones
                    ' "=target-addresses=". With interface speed limits, the address list is
                    ' dropped and the interface becomes the target instead.
                    TrgIpStr = If(Parent.MTik.Ver.MajorVer > 5, "=target=", "=target-addresses=")
                Else
                    DestIP = ""
                End If
            End If
            TrgIpStr = TrgIpStr & DestIP
            ' A queue on user addresses needs at least one address. Under 5 characters, the
            ' command list is cleared and nothing is sent.
            If DestIP.Length < 5 Then
                If Usr.Billing.Group.UseInterfaceSpeedLimit = False Then
                    DelayedCMD_arr.Clear()
                    Exit Sub
                End If
            End If
            Dim MIN_UP_LIM As Long = 0
            Dim MIN_DOWN_LIM As Long = 0
            Dim TOTAL_UP_LIM As Long = 0
            Dim TOTAL_DOWN_LIM As Long = 0
            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.TotalSpeed Then
                    ' Example: SetRx 10000 plus SetTx 20000, TotalSpeedProz 50 and Kbit_Size 1000
                    ' give 30000 × 0.5 × 1000 = 15,000,000.
                    TOTAL_UP_LIM = CLng((Usr.Billing.SetRx + Usr.Billing.SetTx) * (Usr.Billing.Group.TotalSpeedProz / 100) * MyParams.Kbit_Size)
                End If
                If Usr.Billing.Group.AbsoluteSpeed Then
                    ' Type 0 is a percentage of the user's speed; any other type takes
                    ' AbsoluteSpeedProz as an absolute value. Example: SetRx 10000, 20 % and
                    ' Kbit_Size 1000 give 2000 × 1000 = 2,000,000.
                    If Usr.Billing.Group.AbsoluteSpeedType = 0 Then
                        MIN_UP_LIM = CLng(Usr.Billing.SetRx * (Usr.Billing.Group.AbsoluteSpeedProz / 100)) * MyParams.Kbit_Size
                        MIN_DOWN_LIM = CLng(Usr.Billing.SetTx * (Usr.Billing.Group.AbsoluteSpeedProz / 100)) * MyParams.Kbit_Size
                    Else
                        MIN_UP_LIM = CLng((Usr.Billing.Group.AbsoluteSpeedProz) * MyParams.Kbit_Size)
                        MIN_DOWN_LIM = CLng((Usr.Billing.Group.AbsoluteSpeedProz) * MyParams.Kbit_Size)
                    End If
                    TOTAL_DOWN_LIM = TOTAL_UP_LIM
                End If
            End If
            ' A personal guaranteed speed overrides the group values.
            If Usr.Billing.UsePersonalGuarantieedSpeed Then
                If Usr.Billing.PersonalGuarantieedType = 0 Then
                    MIN_UP_LIM = CLng(Usr.Billing.SetRx * (Usr.Billing.PersonalGuarantieedSpeed / 100) * MyParams.Kbit_Size)
                    MIN_DOWN_LIM = CLng(Usr.Billing.SetTx * (Usr.Billing.PersonalGuarantieedSpeed / 100) * MyParams.Kbit_Size)
                Else
                    MIN_UP_LIM = CLng(Usr.Billing.PersonalGuarantieedSpeed * MyParams.Kbit_Size)
                    MIN_DOWN_LIM = CLng(Usr.Billing.PersonalGuarantieedSpeed * MyParams.Kbit_Size)
                End If
            End If
            ' The guaranteed speed never exceeds the maximum, and a zero becomes 1.
            If MIN_UP_LIM > (Usr.Billing.SetRx * MyParams.Kbit_Size) Then MIN_UP_LIM = (Usr.Billing.SetRx * MyParams.Kbit_Size)
            If MIN_DOWN_LIM > (Usr.Billing.SetTx * MyParams.Kbit_Size) Then MIN_DOWN_LIM = (Usr.Billing.SetTx * MyParams.Kbit_Size)
            If MIN_UP_LIM = 0 Then MIN_UP_LIM = 1
            If MIN_DOWN_LIM = 0 Then MIN_DOWN_LIM = 1
            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then
                ' When traffic and speed are forced from simple queues while queue trees are used,
                ' limit-at, burst-limit and max-limit are all 1,000,000,000.
                MIN_UP_LIM = 1000 * 1000 * 1000
                MIN_DOWN_LIM = 1000 * 1000 * 1000
            End If
            Dim SPEED_UP_LIM As Long = Usr.Billing.SetRx
            Dim SPEED_DOWN_LIM As Long = Usr.Billing.SetTx
            Dim SimpleQueueTarget As String = ""
            If Usr.Billing.Group.UseInterfaceSpeedLimit Then
                Dim InterfName As String = ""
                If Usr.Autorize.InterfaseName.Length > 0 Then
                    If Parent.MTik.Ver.MajorVer > 5 Then
                        SimpleQueueTarget = "=target=" & Usr.Autorize.InterfaseName
                    Else
                        SimpleQueueTarget = "=interface=" & Usr.Autorize.InterfaseName
                    End If
                Else
                    If ID.Length > 0 Then
                        DelayedCMD_arr.Clear()
                        GoTo PerformRemove
                    Else
                        DelayedCMD_arr.Clear()
                        Exit Sub
                    End If
                End If
                If SimpleQueueTarget.Length > 0 Then
                    DelayedCMD_arr.Add(SimpleQueueTarget)
                End If
            End If
            Dim SimpleQueuesParentTree As String = ""
            Dim SqKind_Total As String = "default-small"
            ' With per-tariff PCQ parents, the later checks override the earlier ones in this
            ' order: credit, blocked, normal, then turbo. A credit user whose tariff has no Credit
            ' is placed in the normal tree while StatusON holds.
            If MyConnection.UseSimpleQueues And MyConnection.UsePCQforSimpleQueues And Usr.Billing.Tarif.Name.Length > 0 Then
                If Usr.Billing.UsePersonalSpeed = False Then
                    Dim BlokedGroup As Boolean = False
                    If Usr.Billing.IsCredit = True Then
                        If Usr.Billing.Tarif.Credit > 0 Then
                            SimpleQueuesParentTree = "MikroBILL_Tarif_CREDIT_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/" & "MikroBILL_Tarif_CREDIT_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                        Else
                            BlokedGroup = True
                        End If
                    End If
                    If Usr.Billing.StatusON = False Then
                        SimpleQueuesParentTree = "MikroBILL_Tarif_BLOCKED_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/" & "MikroBILL_Tarif_BLOCKED_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    End If
                    If (Usr.Billing.UsePersonalSpeed = False And Usr.Billing.IsCredit = False And Usr.Billing.StatusON = True) Or (Usr.Billing.StatusON = True And BlokedGroup = True) Then
                        SimpleQueuesParentTree = "MikroBILL_Tarif_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/" & "MikroBILL_Tarif_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    End If
                    If IsTurbo(Usr) Then
                        SimpleQueuesParentTree = "MikroBILL_Tarif_TURBO_UP_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID & "/" & "MikroBILL_Tarif_TURBO_DOWN_" & Usr.Billing.Tarif.NameToMangle & "|" & Usr.Billing.Tarif.GUID
                    End If
                    ' Under a tariff parent with no active day or month traffic limit, the user's
                    ' own speeds are zeroed. max-limit then falls back to "1000M" below.
                    If SimpleQueuesParentTree.Length > 0 Then
                        If Usr.DayTrafLimits.TrafLimActive Or Usr.MonthTrafLimits.TrafLimActive Then
                        Else
                            SPEED_UP_LIM = 0
                            SPEED_DOWN_LIM = 0
                        End If
                        GoTo QueueSelected
                    End If
                End If
            End If
            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.SQkind_UP = "PCQ" Then
                    SimpleQueuesParentTree = "MikroBILL_" & Usr.Billing.Group.SQkind_UP & "_UP/" & "MikroBILL_" & Usr.Billing.Group.SQkind_UP & "_DOWN"
                Else
                    SimpleQueuesParentTree = "MikroBILL_" & Usr.Billing.Group.SQkind_UP & "/" & "MikroBILL_" & Usr.Billing.Group.SQkind_UP
                End If
            Else
                If Usr.Billing.Group.SQkind_UP = "PCQ" Then
                    SimpleQueuesParentTree = "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "_UP/" & "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "_DOWN"
                Else
                    SimpleQueuesParentTree = "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP & "/" & "MikroBILL_" & Usr.Billing.Tarif.SQkind_UP
                End If
            End If
QueueSelected:
            If Usr.Billing.Group.Name.Length > 0 Then
                If Usr.Billing.Group.TotalQueueType.Length > 0 Then
                    SqKind_Total = Usr.Billing.Group.TotalQueueType
                End If
            End If
            If DestIP.Length > 6 Then
                DelayedCMD_arr.Add(TrgIpStr)
            End If
            ' Below version 700, CAKE queue names are mapped to PCQ and CODEL to SFQ, both in the
            ' parent and in total-queue.
            If MT_Obj.MTik.Ver.Ver_INT < 700 Then
                SimpleQueuesParentTree = SimpleQueuesParentTree.Replace("MikroBILL_CAKE_UP", "MikroBILL_PCQ_UP").Replace("MikroBILL_CAKE_DOWN", "MikroBILL_PCQ_DOWN").Replace("MikroBILL_CAKE", "MikroBILL_PCQ").Replace("MikroBILL_CODEL", "MikroBILL_SFQ")
                SqKind_Total = SqKind_Total.Replace("MikroBILL_CAKE_UP", "MikroBILL_PCQ_UP").Replace("MikroBILL_CAKE_DOWN", "MikroBILL_PCQ_DOWN").Replace("MikroBILL_CAKE", "MikroBILL_PCQ").Replace("MikroBILL_CODEL", "MikroBILL_SFQ")
            End If
            If SqKind_Total.Length > 0 Then DelayedCMD_arr.Add("=total-queue=" & SqKind_Total)
            If SimpleQueuesParentTree.Length > 0 Then DelayedCMD_arr.Add("=queue=" & SimpleQueuesParentTree)
            If IsNothing(Parent.MTik.Ver) = False Then
                If Parent.MTik.Ver.MajorVer < 6 Then
                    If Usr.Billing.Group.UseInterfaceSpeedLimit = False Then DelayedCMD_arr.Add("=interface=all")
                End If
            End If
            ' Example with Kbit_Size 1000, SPEED_DOWN_LIM 10000 and SetBurstProz 50: 10,000,000 +
            ' 10000 × 50 × 10 = 15,000,000, which is 150 % of max-limit.
            Dim MAX_BURST_DOWN As Long = SPEED_DOWN_LIM * MyParams.Kbit_Size + ((SPEED_DOWN_LIM * Usr.Billing.SetBurstProz) * 10)
            Dim MAX_BURST_UP As Long = SPEED_UP_LIM * MyParams.Kbit_Size + ((SPEED_UP_LIM * Usr.Billing.SetBurstProz) * 10)

            ' 4294967295 is the largest unsigned 32-bit value.
            If MAX_BURST_UP > 4294967295 Then MAX_BURST_UP = 4294967295
            If MAX_BURST_DOWN > 4294967295 Then MAX_BURST_DOWN = 4294967295
            ' With SetBurstProz 0, burst-limit equals max-limit.
            If Usr.Billing.SetBurstProz = 0 Then
                MAX_BURST_UP = SPEED_UP_LIM * MyParams.Kbit_Size
                MAX_BURST_DOWN = SPEED_DOWN_LIM * MyParams.Kbit_Size
            End If
            Dim BurstLimitVar As String = MAX_BURST_DOWN & "/" & MAX_BURST_UP
            Dim BurstTimeVar As String = ""

            ' A negative SetBurstTime counts as 0.
            BurstTimeVar = If(Usr.Billing.SetBurstTime >= 0, Usr.Billing.SetBurstTime, 0) & "/" & If(Usr.Billing.SetBurstTime >= 0, Usr.Billing.SetBurstTime, 0)
            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then BurstLimitVar = "1000000000/1000000000"
            Dim Down_Vs As String = (SPEED_DOWN_LIM * MyParams.Kbit_Size)
            Dim Up_Vs As String = (SPEED_UP_LIM * MyParams.Kbit_Size)
            If Down_Vs = 0 Then Down_Vs = "1000M"
            If Up_Vs = 0 Then Up_Vs = "1000M"
            Dim SpeedBaseStr As String = ""
            SpeedBaseStr = Down_Vs & "/" & Up_Vs
            ' A zero burst time becomes "1/1", with burst-limit equal to max-limit.
            If BurstTimeVar = "0/0" Then
                BurstTimeVar = "1/1"
                BurstLimitVar = SpeedBaseStr
            End If
            ' When tariff BurstTime and BurstProz are both 0, bursting is switched off entirely.
            If Usr.Billing.Tarif.BurstTime = 0 And Usr.Billing.BurstProz = 0 Then
                BurstTimeVar = "0/0"
                BurstLimitVar = "0/0"
                DelayedCMD_arr.Add("=burst-threshold=0/0")
            Else
                ' The threshold is the speed × 900. With Kbit_Size 1000 and a speed of 10000 that
                ' is 9,000,000, or 90 % of max-limit.
                DelayedCMD_arr.Add("=burst-threshold=" & (SPEED_DOWN_LIM * 900) & "/" & (SPEED_UP_LIM * 900))
            End If
            DelayedCMD_arr.Add("=burst-time=" & BurstTimeVar)
            DelayedCMD_arr.Add("=burst-limit=" & BurstLimitVar)
            If FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES And MyConnection.UseQueueTree Then
                SpeedBaseStr = "1000000000/1000000000"
            End If
            DelayedCMD_arr.Add("=max-limit=" & SpeedBaseStr)
            If IsNothing(Parent.MTik) = False Then
                If IsNothing(Parent.MTik.Ver) = False Then
                    ' RouterOS below 6 takes one priority value; later versions take "down/up".
                    DelayedCMD_arr.Add("=priority=" & If(Parent.MTik.Ver.MajorVer < 6, Usr.Billing.Priority, Usr.Billing.Priority & "/" & Usr.Billing.Priority))
                End If
            End If
            ' Written as download/upload: MIN_DOWN_LIM comes from SetTx and MIN_UP_LIM from SetRx.
            DelayedCMD_arr.Add("=limit-at=" & If(MIN_DOWN_LIM = 0, "1", MIN_DOWN_LIM) & "/" & If(MIN_UP_LIM = 0, "1", MIN_UP_LIM))
            If TOTAL_UP_LIM > 4294967295 Then TOTAL_UP_LIM = 4294967295
            If TOTAL_DOWN_LIM > 4294967295 Then TOTAL_DOWN_LIM = 4294967295
            DelayedCMD_arr.Add("=total-limit-at=" & TOTAL_DOWN_LIM)
            DelayedCMD_arr.Add("=total-max-limit=" & TOTAL_UP_LIM)
            ' An empty SimpleQueueParent is sent as "none", which clears a parent set earlier.
            DelayedCMD_arr.Add("=parent=" & If(Usr.Billing.Tarif.SimpleQueueParent.Length = 0, "none", Usr.Billing.Tarif.SimpleQueueParent))
            Exit Sub
' Reached only by GoTo; a normal build leaves the method just above.
PerformRemove:
            DelayedAction_Obj.Action2 = DelayedAction2.ActionType.Remove
            DelayedCMD_arr.Add("/queue/simple/remove")
            DelayedCMD_arr.Add("=numbers=" & ID)
        Catch ex As Exception
            DelayedCMD_arr.Clear()
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether the user should have a simple queue on this connection. Returns True if an
    ''' exception is thrown.
    ''' </summary>
    Friend Function IsNeedCreateSimpleQueue(ByVal Usr As User, ByVal MyConnection As Settings.Connection) As Boolean
        IsNeedCreateSimpleQueue = True
        Try
            Dim AvoidCreateSimpleQueues As Boolean = False
            Dim DestIP_Str As New Text.StringBuilder
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                Dim M = Usr.Autorize.IP_MAC(i)
                If M.IsCorrectIP Then
                    DestIP_Str.Append(M.IP & ",")
                Else
                    If Usr.Autorize.DialIn Then
                        If M.PPP_IP.Length > 6 Then
                            If M.PPP_IP.Length < 16 Then
                                DestIP_Str.Append(M.PPP_IP & ",")
                            End If
                        End If
                    End If
                End If
            Next
            Dim DestIP As String = DestIP_Str.ToString.TrimEnd(","c)
            ' Users handled by queue trees get no simple queue. That means queue trees are on, not
            ' forced from simple queues, no traffic limit is active, there is no personal speed,
            ' and the tariff has a name.
            If MyConnection.UseQueueTree And FORCED_TRAF_AND_SPEED_FROM_SIMPLE_QUEUES = False And Usr.DayTrafLimits.TrafLimActive = False And Usr.MonthTrafLimits.TrafLimActive = False And Usr.Billing.UsePersonalSpeed = False Then
                If Usr.Billing.Tarif.Name.Length > 0 Then
                    AvoidCreateSimpleQueues = True
                End If
            Else
                If Usr.Billing.Connected = False And (Usr.Autorize.DialIn = True Or MyConnection.GetTrafficAndSpeedFrom = 2) And MyConnection.SimpleQueuesWithOnlyConnectedUsers = True Then
                    AvoidCreateSimpleQueues = True
                Else
                    If DestIP_Str.ToString.Length < 7 And Usr.Billing.Group.UseInterfaceSpeedLimit = False Then
                        AvoidCreateSimpleQueues = True
                    End If
                End If
            End If
            If AvoidCreateSimpleQueues = False Then
                If MyConnection.SimpleQueuesWithOnlyConnectedUsers Then
                    If Usr.Billing.Connected And Usr.Autorize.DialIn Then
                        ' A dial-in user marked connected still gets no queue unless its ShortGUID
                        ' is among this connection's connected sessions.
                        If MyConnection.ConnectedGUIDS.IndexOf(Usr.Autorize.ShortGUID) < 0 Then AvoidCreateSimpleQueues = True
                    End If
                End If
            End If
            Return AvoidCreateSimpleQueues = False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Function
    Public Sub CheckSpd(ByVal Usr As User, ByVal MyConnection As Settings.Connection)
        Try
            Dim ID As String = Usr.ActiveState.GetSPDLimID(MyConnection.GUID)
            ' The first address only carries the user into the action. A user without addresses
            ' throws and is logged.
            Dim IP_Obj As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(0)
            Dim AvoidCreateSimpleQueues As Boolean = Not IsNeedCreateSimpleQueue(Usr, MyConnection)
            If ID.Length > 0 Then
                If Usr.Billing.IsRemoved = True Then GoTo label1
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then GoTo label1
            Else
                If Usr.Billing.IsRemoved = True Then Exit Sub
                If Usr.Billing.LinkedToTik3(MyConnection, False) = False Then Exit Sub
            End If
            ' An action is queued only when need and state differ. An existing queue that is still
            ' needed is left alone here.
            If MyConnection.UseSimpleQueues Then
                If ID.Length = 0 And AvoidCreateSimpleQueues = False Then
                    Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Add)
                    AddToActionStack(NewAction, Parent)
                Else
                    If ID.Length > 0 And AvoidCreateSimpleQueues = True Then
label1:
                        Dim NewAction As New DelayedAction2(Nothing, IP_Obj, DelayedAction2.DelayedActionID.SpdLimID, Nothing, DelayedAction2.ActionType.Remove)
                        AddToActionStack(NewAction, Parent)
                    End If
                End If
            Else
                If ID.Length > 0 Then
                    GoTo label1
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Works through Parent.DelayedActions2, at most MAX_CMD_BLOCK entries per call, always taking
    ''' the head. Each DelayedAction2 is turned into a command by the matching Get*CMD method at
    ''' send time. The command therefore reflects the user state now, not the state when it was
    ''' queued.
    ''' </summary>
    Public Sub DoDelayedActions2(ByVal MyConnection As Settings.Connection)
        Try
            If Parent.DelayedActions2.Count > 0 Then
                Dim UsersLen As Integer = 0
                UsersLen = UsersArray.Count
                ' Only logs here. Unlike DoDelayedActions, this path does not stop sending when
                ' the license check fails.
                If UsersLen > MyParams.Activation.ETALON_USR_LIM Or MyParams.Activation.NoProblem = False Then
                    If NoLIcLog = False Then
                        If (Now - LastNoLicMsg).TotalMinutes > 5 Then
                            LastNoLicMsg = Now
                            WriteToLog("No license! Changes will not be sent to the devices!", True)
                        End If
                    End If
                End If
                Dim DelayedCMD As New Text.StringBuilder
                Dim DelayedCMD_arr As New List(Of String)
                Dim PacketSended_c As Integer = 0
                Dim CMDlen As Integer = 0
                CMDlen = Parent.DelayedActions2.Count
                Dim NewAction As DelayedAction2 = Nothing
                If CMDlen > MAX_CMD_BLOCK Then CMDlen = MAX_CMD_BLOCK
                For i = 0 To CMDlen - 1
                    Try
                        ' Leaving here keeps the head entry queued, so it is tried again on a
                        ' later call.
                        If MyConnection.Enabled = False Or Parent.MTik4.LogedIn = False Or IsNothing(Parent.MTik.ParentConnection) Or ExitInitialized Then Exit Sub
                        Dim MyAns As New List(Of String)
                        DelayedCMD.Length = 0
                        DelayedCMD_arr.Clear()
                        NewAction = Parent.DelayedActions2(0)
                        If IsNothing(NewAction) Then GoTo label1
                        Select Case NewAction.Action
                            Case DelayedAction2.DelayedActionID.SpdLimID
                                GetSpdCMD(NewAction, DelayedCMD_arr, MyConnection, Parent)
                            Case DelayedAction2.DelayedActionID.TurboAdrListID
                                GetTurboUsersAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.GroupAdrListID
                                GetGroupAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.ServiceAdrList
                                GetServiceAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.AllUsrAdrListID
                                GetAllUserAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.WhiteUsrAdrListID
                                GetWhiteUserAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.OnUsrAdrListID
                                GetOnUserAdrListCMD(NewAction, DelayedCMD_arr, MyConnection, Parent)
                            Case DelayedAction2.DelayedActionID.OffUsrAdrListID
                                GetOffUserAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.TariffOnAdrListID
                                GetTariffOnAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.TariffOffAdrListID
                                GetTariffOffAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.CreditAdrListID
                                GetCreditAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.DelayedPayAdrListID
                                GetDelayedPayAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.BalanceAdrListID
                                GetBalanceAdrListCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.UserManager
                                GetUserManagerCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.HotSpotID
                                GetHotSpotCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.HotSpotCookieID
                                GetHotSpotCookieCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.AccessWirelessListID
                                GetACL_CMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.PPPactiveID
                                GetPPPactiveCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.PPPsecretID
                                GetPPPCMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.ARPrecordID
                                GetARP_CMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.DHCPrecordID
                                GetDHCP_CMD(NewAction, DelayedCMD_arr, MyConnection, Parent)
                            Case DelayedAction2.DelayedActionID.InterfaceIP
                                GetInterface_CMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case DelayedAction2.DelayedActionID.GetUserMAC
                                GetUserMAC_CMD(NewAction, DelayedCMD_arr, MyConnection)
                            Case Else
                                ' Entries of any other kind carry a ready-made sentence in CMD.
                                ' One without CMD is dropped without sending.
                                If IsNothing(NewAction.CMD) = False Then
                                    DelayedCMD = NewAction.CMD
                                Else
                                    GoTo AfterSend
                                End If
                        End Select
                        ' A builder may leave both DelayedCMD and DelayedCMD_arr empty when there
                        ' is nothing to do. Then nothing is sent and MyAns stays empty.
                        If DelayedCMD.ToString.Length > 0 Then
                            ' API logging is switched off only around the MAC lookup.
                            If NewAction.Action = DelayedAction2.DelayedActionID.GetUserMAC Then
                                Parent.MTik4.TemporaryNoWriteAPIlogs = True
                            End If
                            Parent.MTik4.Send2(DelayedCMD.ToString)
                            If NewAction.Action = DelayedAction2.DelayedActionID.GetUserMAC Then
                                Parent.MTik4.TemporaryNoWriteAPIlogs = False
                            End If
                            MyAns = Parent.MTik4.ReadToEnd(True)
                            If Parent.MTik4.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                Exit Sub
                            End If
                        ElseIf DelayedCMD_arr.Count > 0 Then
                            Parent.MTik4.Send3(DelayedCMD_arr)
                            MyAns = Parent.MTik4.ReadToEnd(True)
                            If Parent.MTik4.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                Exit Sub
                            End If
                        End If
AfterSend:
                        ' Zero or one reply line counts as success. For a User Manager add or
                        ' change, the user's profiles are then reset: clear-profiles first, then
                        ' create-and-activate-profile. The profile used is the group's, or the
                        ' tariff's when the group names none.
                        If MyAns.Count <= 1 Then
                            If NewAction.Action2 = DelayedAction2.ActionType.Add Or NewAction.Action2 = DelayedAction2.ActionType.Change Then
                                If NewAction.Action = DelayedAction2.DelayedActionID.UserManager Then
                                    Try
                                        Dim Usr = NewAction.IP.Parent
                                        Dim PrName As String = Usr.Billing.Group.UserManagerProfile
                                        If PrName.Length = 0 Then PrName = Usr.Billing.Tarif.UserManagerProfile
                                        If PrName.Length > 0 Then
                                            Dim MyCMD = New Text.StringBuilder
                                            MyCMD.Append(ReturnWithLen("/tool/user-manager/user/clear-profiles"))
                                            MyCMD.Append(ReturnWithLen("=numbers=" & Usr.Autorize.Login) & vbNullChar)
                                            Parent.MTik4.Send2(MyCMD.ToString)
                                            MyAns = Parent.MTik4.ReadToEnd(True)
                                            If Parent.MTik4.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                                Exit Sub
                                            End If
                                            MyCMD = New Text.StringBuilder
                                            MyCMD.Append(ReturnWithLen("/tool/user-manager/user/create-and-activate-profile"))
                                            MyCMD.Append(ReturnWithLen("=numbers=" & Usr.Autorize.Login))
                                            MyCMD.Append(ReturnWithLen("=customer=" & Usr.Billing.Group.UserManagerCustomer))
                                            MyCMD.Append(ReturnWithLen("=profile=" & PrName) & vbNullChar)
                                            Parent.MTik4.Send2(MyCMD.ToString)
                                            MyAns = Parent.MTik4.ReadToEnd(True)
                                            If MyAns.Count > 1 And MyAns.Count < 5 Then
                                                WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & MyCMD.ToString & NewLineConst & "Answer: " & MyAns.ToArray.MyJoin(NewLineConst), False)
                                            End If
                                            If Parent.MTik4.Connected = False Then
                                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                                Exit Sub
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", True)
                                    End Try
                                End If
                            End If
                        End If
                        If MyAns.Count = 1 Then
                            Dim RetParams As MTRI = FindParams_Ret(MyAns(0))
                            ' And binds tighter than Or in VB, so this reads (Add with a non-empty
                            ' Ret) or Remove. An add stores the new record ID for this connection.
                            ' A remove writes Ret as well, so the cached ID follows the reply. A
                            ' Change stores nothing, which is why every builder leaves Action2 set
                            ' to the action it actually built.
                            If NewAction.Action2 = DelayedAction2.ActionType.Add And RetParams.Ret.Length > 0 Or NewAction.Action2 = DelayedAction2.ActionType.Remove Then
                                Select Case NewAction.Action
                                    Case DelayedAction2.DelayedActionID.ServiceAdrList
                                        NewAction.IP.SetServicesAdrListIDs(RetParams.Ret, NewAction.SVC.GUID, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.SpdLimID
                                        NewAction.IP.Parent.ActiveState.SetSPDLimID(RetParams.Ret, 0, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.HotSpotID
                                        NewAction.IP.Parent.ActiveState.SetHotSpotUserID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.UserManager
                                        NewAction.IP.SetUserManagerID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.AccessWirelessListID
                                        NewAction.IP.SetACLUserID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.TurboAdrListID
                                        NewAction.IP.SetTurboUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.GroupAdrListID
                                        NewAction.IP.SetGroupUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.TariffOffAdrListID
                                        NewAction.IP.SetTarifOffUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.TariffOnAdrListID
                                        NewAction.IP.SetTarifUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.DelayedPayAdrListID
                                        NewAction.IP.SetDelayedPayAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.AllUsrAdrListID
                                        NewAction.IP.SetAllUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.WhiteUsrAdrListID
                                        NewAction.IP.SetWhiteUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.OnUsrAdrListID
                                        NewAction.IP.SetOnUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.OffUsrAdrListID
                                        NewAction.IP.SetOffUsersAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.CreditAdrListID
                                        NewAction.IP.SetCreditUsersTariffAdrListID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.BalanceAdrListID
                                        NewAction.IP.SetLanBallanceID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.PPPsecretID
                                        NewAction.IP.SetPPPUsersID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.PPPactiveID
                                        NewAction.IP.SetPPPActiveID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.ARPrecordID
                                        NewAction.IP.SetARPrecordID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.DHCPrecordID
                                        NewAction.IP.SetDHCPrecordID(RetParams.Ret, MyConnection.GUID)
                                    Case DelayedAction2.DelayedActionID.InterfaceIP
                                        NewAction.IP.SetInterfaceRecordID(RetParams.Ret, MyConnection.GUID)
                                End Select
                            End If
                        ElseIf MyAns.Count > 1 And MyAns.Count < 5 Then
                            ' Two to four lines are an error reply. For address lists, if a sync
                            ' started more than five minutes ago, an address-list-only resync is
                            ' requested; OnlyAdrList is added only when it is not already listed.
                            If NewAction.Action = DelayedAction2.DelayedActionID.AllUsrAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.CreditAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.DelayedPayAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.GroupAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.OffUsrAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.OnUsrAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.ServiceAdrList Or
                          NewAction.Action = DelayedAction2.DelayedActionID.TariffOffAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.TariffOnAdrListID Or
                          NewAction.Action = DelayedAction2.DelayedActionID.TurboAdrListID Then
                                If IsNothing(Parent.MT_Sync) = False Then
                                    If (Now - Parent.MT_Sync.StartedAt).TotalMinutes > 5 Then
                                        If Parent.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                            Parent.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                            Parent.NeedToSync = True
                                        End If
                                    End If
                                End If
                            ElseIf NewAction.Action = DelayedAction2.DelayedActionID.GetUserMAC Then
                                ' A lease print that finds a record answers with more than one
                                ' line, so the MAC lookup lands here instead of in the error
                                ' branch. In the first line split on "=", index 2 is used as the
                                ' lease record number and index 4 as the MAC.
                                Dim MyData = MyAns(0).ToString.Split("="c)
                                If MyData.Length > 4 Then
                                    Dim IP_Obj = NewAction.IP
                                    ' The MAC is taken only once: none stored, none obtained
                                    ' before, and a value longer than 6 characters. The lease is
                                    ' then made static, and its server, client-id and comment are
                                    ' rewritten.
                                    If IP_Obj.MAC.Length = 0 And IP_Obj.FirstMACwasObtained = False And MyData(4).Length > 6 Then
                                        IP_Obj.MAC = MyData(4)
                                        IP_Obj.FirstMACwasObtained = True
                                        Dim DelayedCMD_arr2 As New List(Of String)
                                        If MyData(2).Length > 0 Then
                                            DelayedCMD_arr2.Add("/ip/dhcp-server/lease/make-static")
                                            DelayedCMD_arr2.Add("=numbers=" & MyData(2))
                                            Parent.MTik4.Send3(DelayedCMD_arr2)
                                            MyAns = Parent.MTik4.ReadToEnd(True)
                                        End If
                                        If Parent.MTik4.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                            Exit Sub
                                        End If
                                        Dim Usr As User = IP_Obj.Parent
                                        Dim DHCP_Server As String = GetDHCP_Server(Usr, MyConnection)
                                        DelayedCMD_arr2.Clear()
                                        DelayedCMD_arr2.Add("/ip/dhcp-server/lease/set")
                                        DelayedCMD_arr2.Add("=numbers=" & MyData(2))
                                        DelayedCMD_arr2.Add("=server=" & DHCP_Server)
                                        If Usr.Billing.Group.UseClientID Then
                                            DelayedCMD_arr2.Add("=client-id=1:" & IP_Obj.MAC)
                                        Else
                                            DelayedCMD_arr2.Add("=client-id=")
                                        End If
                                        DelayedCMD_arr2.Add("=comment=" & GetComment(Usr) & " (MikroBill)")
                                        Parent.MTik4.Send3(DelayedCMD_arr2)
                                        MyAns = Parent.MTik4.ReadToEnd(True)
                                        If Parent.MTik4.Connected = False Then
                                            WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                            Exit Sub
                                        End If
                                    End If
                                    If IP_Obj.MAC.Length > 0 Then
                                        IP_Obj.FirstMACwasObtained = True
                                    End If
                                End If
                            Else
                                ' Word lists are joined with "=" and passwords are masked before
                                ' logging.
                                If DelayedCMD.Length = 0 Then
                                    DelayedCMD.Append(Join(DelayedCMD_arr.Select(Function(s) If(s.StartsWith("=password="), "=password=***", s)).ToArray(), "="))
                                End If
                                WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & DelayedCMD.ToString & NewLineConst & "Answer: " & MyAns.ToArray.MyJoin(NewLineConst) _
                                           & NewLineConst & System.Enum.GetName(GetType(DelayedAction2.DelayedActionID), NewAction.Action) & NewLineConst & System.Enum.GetName(GetType(DelayedAction2.ActionType), NewAction.Action2), False)
                            End If
                        End If
                        ' On a lost connection the loop stops before the head entry is removed, so
                        ' it is retried.
                        If Parent.MTik4.Connected = False Or Parent.MTik4.LogedIn = False Then
                            If DelayedCMD.Length = 0 Then
                                DelayedCMD.Append(Join(DelayedCMD_arr.Select(Function(s) If(s.StartsWith("=password="), "=password=***", s)).ToArray(), "="))
                            End If
                            NewAction = Parent.DelayedActions2(0)
                            WriteToLog("Connection to MikroTik " & Parent.MTik4.ConnectID & " lost!")
                            WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & DelayedCMD.ToString)
                            WriteToLog("Ret: " & MyAns.ToArray.MyJoin(NewLineConst))
                            Exit Sub
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True)
                    End Try
' Reached after the command and also after an exception, so a failing entry is dropped rather than
' retried. Removal is by reference, so it takes out the entry that was processed even if the list
' order changed meanwhile.
label1:
                    If IsNothing(NewAction) = False Then
                        Parent.DelayedActions2.Remove(NewAction)
                    Else
                        Parent.DelayedActions2.RemoveAt(0)
                    End If
                Next
                ' Remaining replies are drained before returning so they are not matched to later
                ' commands.
                While Parent.MTik4.IsDataAvailable
                    Parent.MTik4.ReadToEnd(True)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Threading.Thread.Sleep(1)
                End While
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends each prepared word list in Parent.DelayedActions3 one at a time, always from index 0.
    ''' An entry is removed only after its reply was read on a live, logged-in connection. On
    ''' disconnect it stays at the head and is sent again on a later call.
    ''' </summary>
    Public Sub DoDelayedActions3()
        Try
            If Parent.DelayedActions3.Count = 0 Then Exit Sub
            ' The bound is taken from the count at entry, so entries added meanwhile wait for the
            ' next call. An entry that throws is not removed, and the next iteration sends the
            ' same entry again.
            For i = 0 To Parent.DelayedActions3.Count - 1
                Try
                    If ExitInitialized Then Exit Sub
                    Dim DelayedCMD_arr As List(Of String) = Parent.DelayedActions3(0)
                    Parent.MTik4.Send3(DelayedCMD_arr)
                    Dim MyAns As List(Of String) = Parent.MTik4.ReadToEnd(True)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    ' Two to four reply lines are treated as an error reply. Passwords are masked
                    ' before the command is logged.
                    If MyAns.Count > 1 And MyAns.Count < 5 Then
                        WriteToLog("[" & Parent.MTik4.ConnectID & "] Bad command: " & DelayedCMD_arr.Select(Function(s) If(s.StartsWith("=password="), "=password=***", s)).ToArray.MyJoin(""), False)
                        WriteToLog("Ret: " & MyAns.ToArray.MyJoin(NewLineConst), False)
                    End If
                    If Parent.MTik4.Connected = False Or Parent.MTik4.LogedIn = False Then Exit Sub
                    Parent.DelayedActions3.RemoveAt(0)
                    DelayedCMD_arr.Clear()
                    DelayedCMD_arr = Nothing
                Catch ex As Exception
                    ErrorToLog(ex, "", True)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the raw API sentences in Parent.DelayedActions in batches of about
    ''' MyParams.CMDsPerTick and reads one reply per sentence. Every "!trap=" reply is counted and,
    ''' with WriteLogs on, logged with the sentence that caused it. Each queued StringBuilder is
    ''' expected to hold one complete sentence ending in the empty terminating word.
    ''' </summary>
    Public Sub DoDelayedActions()
        Try
            If Parent.DelayedActions.Count = 0 Then Exit Sub
            Dim UsersLen As Integer = 0
            UsersLen = UsersArray.Count
            If UsersLen > MyParams.Activation.ETALON_USR_LIM Or MyParams.Activation.NoProblem = False Then
                If NoLIcLog = False Then
                    If (Now - LastNoLicMsg).TotalMinutes > 5 Then
                        LastNoLicMsg = Now
                        WriteToLog("No license! Changes will not be sent to the devices! ", False)
                    End If
                End If
                ' With too many users nothing is sent and the queue stays as it is. A failed
                ' activation check without the user limit being exceeded only logs and still
                ' sends.
                If UsersLen > MyParams.Activation.ETALON_USR_LIM Then Exit Sub
            End If
            Dim OnceArray As New List(Of Text.StringBuilder)
            Dim OnceArrayStr As New List(Of String)
            ' The queue is snapshotted and emptied before anything is sent, so sentences queued
            ' while this runs wait for the next call. Anything in the snapshot left unsent by an
            ' early exit is not put back.
            OnceArray.AddRange(Parent.DelayedActions)
            Parent.DelayedActions.RemoveRange(0, OnceArray.Count)
            Dim StrToSend As String
            Dim TrapsStack As Integer = 0
            Dim TrapErrors As Integer = 0
            For i = 0 To OnceArray.Count - 1
                Try
                    If ExitInitialized Then Exit Sub
                    ' A batch closes on the element that arrives when TrapsStack is a positive
                    ' multiple of CMDsPerTick, or on the last element, and that element joins the
                    ' batch. With CMDsPerTick = 10 and 25 queued sentences, indexes 0..10 go out
                    ' as 11 sentences, 11..21 as 11, and 22..24 as 3.
                    If (TrapsStack Mod MyParams.CMDsPerTick = 0 Or i >= OnceArray.Count - 1) And TrapsStack > 0 Then
                        TrapsStack += 1
                        If IsNothing(OnceArray(i)) = False Then OnceArrayStr.Add(OnceArray(i).ToString)
                        StrToSend = OnceArrayStr.ToArray.MyJoin("")
                        If StrToSend.Length < 10 Then
                            TrapsStack = 0
                            Continue For
                        End If
                        Parent.MTik4.Send2(StrToSend)
                        If Parent.MTik4.Connected = False Then GoTo L2
                        Dim BeforeTime As Date = Now
                        ' One ReadToEnd per sentence in the batch. The count must match
                        ' TrapsStack, or replies shift onto the next batch.
                        For j = 0 To TrapsStack - 1
                            Dim MyAns2 As List(Of String) = Parent.MTik4.ReadToEnd(True)
                            If Parent.MTik4.Connected = False Then
                                WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                                Exit Sub
                            End If
                            LastSendTime = Now
                            If MyAns2.Count > 0 Then
                                If MyAns2(0).Length > 6 Then
                                    If MyAns2(0).StartsWith("!trap=") Then
                                        TrapErrors += 1
                                        ' i - TrapsStack + j + 1 maps reply j back to its
                                        ' sentence. For the first batch above, i = 10 and
                                        ' TrapsStack = 11, so reply j belongs to OnceArray(j).
                                        If MyParams.WriteLogs Then WriteToLog(Parent.MTik4.ConnectID & "   " & MyAns2(0) & "  (" & OnceArray.Item(i - TrapsStack + j + 1).ToString & ") Stack length: " & OnceArray.Count)
                                    End If
                                End If
                            End If
                            If Parent.MTik4.Connected = False Or Parent.MTik4.LogedIn = False Then Exit Sub
                        Next
                        OnceArrayStr.Clear()
                        TrapsStack = 0
                        ' A batch whose replies took more than 35 seconds marks the router as
                        ' hanging and records when that started.
                        Parent.HangStatus = (Now - BeforeTime).TotalMilliseconds > 35000
                        If Parent.HangStatus Then
                            Parent.HangStart = Now
                        End If
                        If Parent.MTik4.Connected = False Then
                            MyParams.LastRefStates = Nothing
                            GoTo L2
                        End If
                    Else
                        If IsNothing(OnceArray(i)) = False Then OnceArrayStr.Add(OnceArray(i).ToString)
                        TrapsStack += 1
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "#2")
                End Try
            Next
            ' Holds sentences only when the loop ended without a send at the last index. A queue
            ' of one sentence always ends up here, because at i = 0 TrapsStack is still 0. So does
            ' a lone trailing sentence right after a batch: with CMDsPerTick = 10 and 12 entries,
            ' index 11 arrives with TrapsStack reset to 0. These are joined with an extra null
            ' separator and get a single read.
            If OnceArrayStr.Count > 0 Then
                Dim LastStrToSend As String = OnceArrayStr.ToArray.MyJoin(vbNullChar) & vbNullChar
                If LastStrToSend.Length < 10 Then
                    TrapsStack = 0
                End If
                If LastStrToSend.Length > 3 Then
                    Parent.MTik4.Send2(LastStrToSend)
                    Dim MyAns2 As List(Of String) = Parent.MTik4.ReadToEnd(False)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Dim RetStr As String = ""
                End If
                OnceArrayStr.Clear()
                StrToSend = ""
            End If
            ' Leftover replies are drained so they are not read as answers to the next sentences
            ' sent on this connection.
            If Parent.MTik4.Connected Then
                While Parent.MTik4.IsDataAvailable
                    Parent.MTik4.ReadToEnd(True)
                    If Parent.MTik4.Connected = False Then
                        WriteToLog("[dbg] Connection lost to '" & Parent.MTik4.ConnectID & "'." & Environment.NewLine & GetStackTrace)
                        Exit Sub
                    End If
                    Threading.Thread.Sleep(1)
                End While
            End If
            OnceArray.Clear()
L2:
        Catch ex As Exception
            ErrorToLog(ex, "#3")
        End Try
    End Sub
End Class
End Namespace
