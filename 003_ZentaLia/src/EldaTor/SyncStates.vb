' Keeps a router's PPP and address-list setup in line with the users assigned to it: it enables
' the PPTP, SSTP and L2TP servers, adds and removes PPPoE servers, reconciles PPP secrets and
' maintains per-service firewall address-list entries. Each method builds its router commands as
' StringBuilder sentences in a local list and hands the whole list to ProcessDelayed at the end.
' Service address-list adds and changes are queued through AddToActionStack instead. The
' UsersOnThisTik field and the BreakSyncOneTime flag are shared between calls, and reads from the
' router follow a Send made under MyTik.NetworkLock.
Imports System.Text
Imports EldaTor

Namespace ZentaLia
Partial Class SyncStates
    ''' <summary>
    ''' Users handled for the current router; CheckPPPSrv scans it for dial-in needs and
    ''' CheckAddressList_Services both looks up address owners in it and walks it to add or change
    ''' entries. If it is Nothing, the first use throws inside the caller's Try and is only logged.
    ''' </summary>
    Private UsersOnThisTik As List(Of User)

    ''' <summary>
    ''' Enables the PPTP, SSTP and L2TP servers when a dial-in user linked to this router needs
    ''' them. Adds PPPoE servers on the needed interfaces and removes unused EldaTor_ ones. All
    ''' commands are queued and sent together at the end.
    ''' </summary>
    Public Sub CheckPPPSrv(MyTik As MikroTik, MyConnection As Settings.Connection)
        ' Queued command sentences. They reach ProcessDelayed at the end even after a caught
        ' exception, but a Return on connection loss leaves the method first, so anything queued
        ' by then is dropped.
        Dim Str As New List(Of StringBuilder)
        Try
            ' With CreatePPPserv off, the router is not queried and ProcessDelayed receives an
            ' empty list.
            If MyConnection.CreatePPPserv Then
                Dim PPTP_server As Boolean = False
                Dim SSTP_server As Boolean = False
                Dim l2tp_server As Boolean = False
                Dim PPPoE As Boolean = False

                ' PPPoE_Devices holds interfaces of "pppoe" users only and drives which servers
                ' get added; PPPoE_Devices2 also holds interfaces of "any" users and is used only
                ' to keep existing servers from removal.
                Dim PPPoE_Devices, PPPoE_Devices2 As New List(Of String)

                ' Each user has its own Try, so one user that throws is logged and skipped while
                ' the scan goes on.
                For i = UsersOnThisTik.Count - 1 To 0 Step -1
                    Try

                        With UsersOnThisTik(i)
                            If .Billing.LinkedToTik3(MyConnection, False) Then
                                If .Autorize.DialIn Then
                                    ' Select Case compares exact, case-sensitive strings; any
                                    ' other DialInName sets nothing.
                                    Select Case .Autorize.DialInName
                                        Case "pptp"
                                            PPTP_server = True
                                        Case "sstp"
                                            SSTP_server = True
                                        Case "l2tp"
                                            l2tp_server = True
                                        Case "pppoe"
                                            PPPoE = True
                                            If .Autorize.InterfaseName.Length > 0 Then
                                                If PPPoE_Devices.IndexOf(.Autorize.InterfaseName) < 0 Then
                                                    PPPoE_Devices.Add(.Autorize.InterfaseName)
                                                End If
                                                If PPPoE_Devices2.IndexOf(.Autorize.InterfaseName) < 0 Then
                                                    PPPoE_Devices2.Add(.Autorize.InterfaseName)
                                                End If
                                            End If
                                        Case "any"
                                            ' Unlike the "pppoe" case, the interface name is added
                                            ' even when it is empty.
                                            If PPPoE_Devices2.IndexOf(.Autorize.InterfaseName) < 0 Then
                                                PPPoE_Devices2.Add(.Autorize.InterfaseName)
                                            End If
                                    End Select
                                End If
                            End If
                        End With

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next

                MyTik.ErrText = ""
                ' API logging is turned off only for the print request and turned back on right
                ' after it.
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/interface/pptp-server/server/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False

                ' The reply is read after the lock is released; if the connection dropped, the
                ' method logs and returns without sending anything.
                Dim PPTPString As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return
                End If
                ' Only the first reply line is parsed. The enable command is skipped when the
                ' server is already enabled and needed, or when it is not needed at all. Example:
                ' PPTP is needed and the reply shows Disabled=True, so neither branch jumps and
                ' "=enabled=yes" is queued. With an empty reply both checks are skipped and the
                ' enable command is queued whatever PPTP_server holds. Servers are only ever
                ' enabled here, never disabled.
                If PPTPString.Count > 0 Then
                    Dim MTRI As MTRI = MTstackF.FindParams(PPTPString.Item(0), Nothing)
                    If MTRI.Disabled = False And PPTP_server = True Then
                        GoTo pass1
                    ElseIf PPTP_server = False Then
                        GoTo pass1
                    End If
                End If

                Dim Teststr As New StringBuilder
                ' The command word and its attribute word form one sentence; vbNullChar is
                ' appended only after the last word.
                Teststr.Append(ReturnWithLen("/interface/pptp-server/server/set"))
                Teststr.Append(ReturnWithLen("=enabled=yes") & vbNullChar)
                Str.Add(Teststr)
pass1:
                ' Same print, parse and enable steps as for PPTP, this time for the SSTP server.
                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/interface/sstp-server/server/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False

                Dim SSTPString As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return
                End If
                If SSTPString.Count > 0 Then
                    Dim MTRI As MTRI = MTstackF.FindParams(SSTPString.Item(0), Nothing)
                    If MTRI.Disabled = False And SSTP_server = True Then
                        GoTo pass2
                    ElseIf SSTP_server = False Then
                        GoTo pass2
                    End If
                End If

                ' A new builder is made rather than clearing the old one, because the old instance
                ' is already held in Str and clearing it would empty the queued PPTP command.
                Teststr = New StringBuilder
                Teststr.Append(ReturnWithLen("/interface/sstp-server/server/set"))
                Teststr.Append(ReturnWithLen("=enabled=yes") & vbNullChar)
                Str.Add(Teststr)
pass2:
                ' Same steps again for the L2TP server.
                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/interface/l2tp-server/server/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False

                Dim L2TPString As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return
                End If
                If L2TPString.Count > 0 Then
                    Dim MTRI As MTRI = MTstackF.FindParams(L2TPString.Item(0), Nothing)
                    If MTRI.Disabled = False And l2tp_server = True Then
                        GoTo pass3
                    ElseIf l2tp_server = False Then
                        GoTo pass3
                    End If
                End If

                Teststr = New StringBuilder
                Teststr.Append(ReturnWithLen("/interface/l2tp-server/server/set"))
                Teststr.Append(ReturnWithLen("=enabled=yes") & vbNullChar)
                Str.Add(Teststr)
pass3:
                MyTik.ErrText = ""
                MyTik.TemporaryNoWriteAPIlogs = True
                SyncLock MyTik.NetworkLock
                    MyTik.Send("/interface/pppoe-server/server/print", True)
                End SyncLock
                MyTik.TemporaryNoWriteAPIlogs = False

                Dim PPPoEString As List(Of String) = MyTik.ReadToEnd(False, 0L, False, False)
                If MyTik.Connected = False Then
                    WriteToLog("[dbg] Connection lost to '" & MyTik.ConnectID & "'." & Environment.NewLine & JsonConversionExtensions.GetStackTrace(), False)
                    Return
                End If

                ' Every existing PPPoE server on the router, whatever its service name or state,
                ' is parsed so it can be matched by interface.
                Dim PPPoESrvList As List(Of MTRI) = MTstackF.GetMTRI(PPPoEString, Back_MT_Controller.Parent)

                ' An interface that already has any PPPoE server is skipped; GoTo pass4 jumps to
                ' the Next, acting as a continue for the outer loop.
                For Each i In PPPoE_Devices
                    For Each item2 In PPPoESrvList
                        If item2.InterfaceName = i Then
                            GoTo pass4
                        End If
                    Next

                    ' Only interfaces listed in the connection's InterfacesList get a new server.
                    ' Example: pppoe users sit on ether2 and ether9, a server already exists on
                    ' ether2 and only ether9 is listed, so one add is queued for ether9.
                    If MyConnection.InterfacesList.IndexOf(i) > -1 Then
                        Dim Teststr4 As New StringBuilder
                        Teststr4.Append(ReturnWithLen("/interface/pppoe-server/server/add"))
                        Teststr4.Append(ReturnWithLen("=service-name=EldaTor_PPPoE"))
                        Teststr4.Append(ReturnWithLen("=disabled=no"))
                        Teststr4.Append(ReturnWithLen("=interface=" & i) & vbNullChar)
                        Str.Add(Teststr4)
                    End If
pass4:
                Next

                For Each item3 In PPPoESrvList
                    ' A server is removed only when no pppoe or "any" user needs its interface and
                    ' its service name starts with EldaTor_. Servers with other service names are
                    ' kept.
                    If PPPoE_Devices.IndexOf(item3.InterfaceName) < 0 And PPPoE_Devices2.IndexOf(item3.InterfaceName) < 0 Then
                        ' StartsWith here is case-sensitive, so a service name with a different
                        ' letter case is kept.
                        If item3.Service_Name.StartsWith("EldaTor_") Then
                            Dim Teststr5 As New StringBuilder
                            Teststr5.Append(ReturnWithLen("/interface/pppoe-server/server/remove"))
                            Teststr5.Append(ReturnWithLen("=numbers=" & item3.ID) & vbNullChar)
                            Str.Add(Teststr5)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        ' Sends every queued add, remove and enable sentence in one batch.
        ProcessDelayed(Str)
    End Sub

    ''' <summary>
    ''' Reconciles the router's PPP secrets with the users' dial-in addresses. Unmatched ELDATOR_
    ''' secrets are removed and accounts that have no secret are added.
    ''' </summary>
    Public Sub CheckAllPPP(ByVal PPP_Secrets As IList(Of String), ByVal MyConnection As Settings.Connection, ByVal tmp_UsersArray As List(Of User))
        ' Holds the queued remove sentences, plus whatever CheckPPP and AddPPP put in through the
        ' same list.
        Dim Str As New List(Of StringBuilder)
        If MyConnection.ProcessPPP2 Then
            Try
                If IsNothing(MyConnection) Then Return

                ' Clears this connection's found flag on every address entry of every user, so
                ' flags left from an earlier pass cannot block an add below; only flags set again
                ' after this reset count.
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    With tmp_UsersArray(i)
                        For q = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                            With .Autorize.IP_MAC(q)
                                .SetFindedPPP(False, MyConnection.GUID)
                            End With
                        Next
                    End With
                Next

                ' StringStat(j) records the check result for PPP_Secrets(j); all entries start
                ' False. With no secrets the array has length zero and both following loops do
                ' nothing.
                Dim StringStat(PPP_Secrets.Count - 1) As Boolean

                Dim j As Integer = 0
                Do Until j > PPP_Secrets.Count - 1
                    Try
                        ' A secret whose check throws keeps the default False, so it counts as
                        ' unmatched and is queued for removal if its comment starts with ELDATOR_.
                        StringStat(j) = CheckPPP(PPP_Secrets.Item(j), MyConnection, Str)
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False, False)
                    End Try
                    j += 1
                Loop

                ' Every secret not confirmed by CheckPPP is parsed again to read its comment and
                ' id for removal.
                For i = StringStat.Length - 1 To 0 Step -1
                    If Not StringStat(i) Then
                        Dim Temp_Value As MTRI = MTstackF.FindParams(PPP_Secrets.Item(i), Nothing)
                        ' Only secrets whose comment starts with ELDATOR_ are removed. All other
                        ' secrets are left alone.
                        If Temp_Value.CommentUP.StartsWith("ELDATOR_") Then
                            Dim Teststr3 As New StringBuilder
                            Teststr3.Append(ReturnWithLen("/ppp/secret/remove"))
                            Teststr3.Append(ReturnWithLen("=.id=" & Temp_Value.ID) + vbNullChar)
                            Str.Add(Teststr3)
                        End If
                    End If
                Next

                ' Add pass: for every dial-in user linked to this connection, each address entry
                ' still unflagged gets a secret queued through AddPPP.
                For i = tmp_UsersArray.Count - 1 To 0 Step -1
                    With tmp_UsersArray(i)
                        If .Billing.LinkedToTik3(MyConnection, False) Then
                            If .Autorize.DialIn Then
                                For q = .Autorize.IP_MAC.Count - 1 To 0 Step -1
                                    With .Autorize.IP_MAC(q)
                                        If Not .GetFindedPPP(MyConnection.GUID) Then
                                            ' Entry 0 uses the user's main Login and later entries
                                            ' use their AdditionalCrendential login. A login
                                            ' shorter than three characters, such as "ab", gets no
                                            ' secret, and Continue For moves on to the next entry.
                                            If q = 0 Then
                                                If tmp_UsersArray(i).Autorize.Login.Length < 3 Then
                                                    Continue For
                                                End If
                                            Else
                                                If .AdditionalCrendential.Login.Length < 3 Then
                                                    Continue For
                                                End If
                                            End If
                                            .SetPPPUsersID("", MyConnection.GUID)
                                            AddPPP(tmp_UsersArray.Item(i), tmp_UsersArray(i).Autorize.IP_MAC(q), Str)
                                        End If
                                    End With

                                Next
                            End If
                        End If
                    End With
                Next

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End If
        ' Runs even when ProcessPPP2 is off, in which case the list is empty.
        ProcessDelayed(Str)
    End Sub

    ''' <summary>
    ''' Works in three phases. First it records which users hold each client service. Next it walks
    ''' the router's service address-list entries, queuing a remove for each one that cannot be tied
    ''' to a known, list-enabled service held by the user who owns the address, and recording the
    ''' IDs of entries it keeps. Last it walks this router's users and queues Change or Add actions
    ''' for their service entries. Removals go out through ProcessDelayed, while adds and changes go
    ''' to AddToActionStack. Each phase stops early when BreakSyncOneTime is set.
    ''' </summary>
    Public Sub CheckAddressList_Services(ByVal MyTik As MikroTik,
                                  ByRef AddressLists As List(Of MTRI), MyConnection As Settings.Connection, tmp_UsersArray As List(Of User))

        Dim ReturnValue As New List(Of StringBuilder)
        Try
            ' Returns before anything is queued, so skipping ProcessDelayed loses nothing.
            If NO_ADDRESS_LISTS Then
                Return
            ElseIf MyConnection.Address_Lists_CreateFor_Services Then
                ' UsersServices is indexed like MyParams.ClientServices, and each slot holds
                ' positions in tmp_UsersArray of users who hold that service. The membership test
                ' below compares these with User.Ind, so it relies on Ind equalling the user's
                ' position in tmp_UsersArray.
                Dim UsersServices(MyParams.ClientServices.Count - 1) As List(Of Long)
                For i = 0 To UsersServices.Length - 1
                    UsersServices(i) = New List(Of Long)
                Next

                For i = 0 To tmp_UsersArray.Count - 1
                    Try
                        With tmp_UsersArray(i)
                            For idx As Integer = .Billing.CurServices.Count - 1 To 0 Step -1
                                ' Services whose LastFeeDate is Date.MaxValue are left out, so
                                ' here such a user does not count as holding that service.
                                If .Billing.CurServices(idx).LastFeeDate <> Date.MaxValue Then
                                    Dim SrvIDx As Integer = FindServiceIndexFromGUID2(.Billing.CurServices(idx).DstGUID)
                                    If SrvIDx > -1 Then
                                        UsersServices(SrvIDx).Add(i)
                                    End If
                                End If
                            Next
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    ' Checked after each user. The flag is reset so it stops only this one run,
                    ' and removals queued so far are still sent before returning.
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(ReturnValue)
                        Return
                    End If
                Next

                For k = AddressLists.Count - 1 To 0 Step -1
                    Try
                        With AddressLists.Item(k)
                            If .MTRI_Type = AdrListType.ServiceAdrList Then
                                Dim srvName As String = Mid(.list, 26)
                                Dim srvIdx As Settings.CustomServiceInfo = FindServiceIndex(srvName)

                                ' Every removal path lands at removeAddress through GoTo: unknown
                                ' service, service with AddressList off, no matching user, service
                                ' missing from ClientServices, or a user who does not hold the
                                ' service.
                                If IsNothing(srvIdx) Then
                                    '// Not contains service. Must be removed.
removeAddress:
                                    Dim tstStr2 As New StringBuilder
                                    tstStr2.Append(ReturnWithLen("/ip/firewall/address-list/remove"))
                                    tstStr2.Append(ReturnWithLen("=numbers=" & .ID) & vbNullChar)
                                    ReturnValue.Add(tstStr2)

                                    Dim removeId As Settings.IP_MAC_Info = Nothing
                                    Dim removeName As User

                                    ' A nonzero address2 uses FindUserFromIP3 on it, and otherwise
                                    ' the range-aware lookup on address is used. Both search
                                    ' UsersOnThisTik and return the matching entry through the
                                    ' ByRef argument.
                                    If .address2 <> 0 Then
                                        removeName = FindUserFromIP3(.address2, GetStartIndex(.Comment)(0), False, -1, removeId, UsersOnThisTik, -1)
                                    Else
                                        removeName = FindUserFromIP3withRanger(.address, GetStartIndex(.Comment)(0), False, -1, removeId, UsersOnThisTik, -1)
                                    End If

                                    ' When the owner is found, this entry's ID is dropped from its
                                    ' records for this connection, so the removed entry is not
                                    ' referenced later.
                                    If Not IsNothing(removeName) Then
                                        removeId.RemoveServiceAdrListID(.ID, MyConnection.GUID)
                                    End If
                                Else
                                    If Not srvIdx.AddressList Then
                                        GoTo removeAddress
                                    End If

                                    Dim findId As Settings.IP_MAC_Info = Nothing
                                    Dim findName As User

                                    If .address2 <> 0 Then
                                        findName = FindUserFromIP3(.address2, GetStartIndex(.Comment)(0), False, -1, findId, UsersOnThisTik, -1)
                                    Else
                                        findName = FindUserFromIP3withRanger(.address, GetStartIndex(.Comment)(0), False, -1, findId, UsersOnThisTik, -1)
                                    End If

                                    If Not IsNothing(findName) Then
                                        Dim searchIdx As Integer = MyParams.ClientServices.IndexOf(srvIdx)
                                        If searchIdx > -1 Then
                                            ' Example: the entry belongs to the service at index 3
                                            ' and the owner's Ind is 12; if UsersServices(3) does
                                            ' not contain 12, the entry is removed.
                                            If UsersServices(searchIdx).IndexOf(findName.Ind) < 0 Then
                                                GoTo removeAddress
                                            End If
                                        Else
                                            GoTo removeAddress
                                        End If

                                        '// Founded.
                                        findId.SetServicesAdrListIDs(.ID, srvIdx.GUID, MyConnection.GUID)
                                    Else
                                        GoTo removeAddress
                                    End If
                                End If
                            End If
                        End With
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(ReturnValue)
                        Return
                    End If
                Next

                ' Third phase, which creates or updates entries for users of this router.
                ' CommentAdr is computed once per user and compared with each matching entry.
                For u = UsersOnThisTik.Count - 1 To 0 Step -1
                    Dim item As User = UsersOnThisTik(u)
                    Dim CommentAdr As String = GetComment(item, False)

                    For i = item.Billing.CurServices.Count - 1 To 0 Step -1
                        Dim SvsItem As CurServiceInfo = item.Billing.CurServices(i)
                        Dim Srv As Settings.CustomServiceInfo = SvsItem.DstService

                        ' Services with no DstService are skipped for this user.
                        If Not IsNothing(Srv) Then

                            For q = item.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                With item.Autorize.IP_MAC.Item(q)

                                    For j = AddressLists.Count - 1 To 0 Step -1
                                        Dim AddrItem As MTRI = AddressLists(j)
                                        If AddrItem.MTRI_Type = AdrListType.ServiceAdrList Then
                                            If CompareIPwithMTRI(item.Autorize.IP_MAC(q), AddrItem) Then

                                                ' A match needs both the same address and the exact
                                                ' list name built from the service name.
                                                If AddrItem.list = "EldaTor_LinkedServices_" & Srv.Name Then
                                                    ' A change is needed when the comment differs
                                                    ' (unless the entry has CommentEncodeProblem) or
                                                    ' when Disabled differs from BlockedWithNoMoney2.
                                                    ' Example: the comments match, Disabled is False and
                                                    ' the service is blocked, so a Change action is
                                                    ' queued.
                                                    Dim NeedChange As Boolean = AddrItem.Comment <> CommentAdr
                                                    If NeedChange Then
                                                        If AddrItem.CommentEncodeProblem Then NeedChange = False
                                                    End If
                                                    Dim Blocked As Boolean = SvsItem.BlockedWithNoMoney2
                                                    NeedChange = NeedChange OrElse Not (AddrItem.Disabled = Blocked)
                                                    If NeedChange Then
                                                        .SetServicesAdrListIDs(AddrItem.ID, Srv.GUID, MyConnection.GUID)
                                                        Dim tmpAction As New DelayedAction2(Nothing, item.Autorize.IP_MAC(q), DelayedAction2.DelayedActionID.ServiceAdrList, Srv, DelayedAction2.ActionType.Change, False, "")
                                                        AddToActionStack(tmpAction, Back_MT_Controller.Parent)
                                                    End If
                                                    ' Stops the search at the first matching entry and
                                                    ' skips the Add, because pass2 sits at the end of
                                                    ' the With body.
                                                    GoTo pass2
                                                End If

                                            End If
                                        End If
                                    Next

                                    ' An address with no matching entry gets an Add only when
                                    ' IsCorrectIP holds; otherwise nothing is queued for it.
                                    If .IsCorrectIP Then
                                        .SetServicesAdrListIDs("", Srv.GUID, MyConnection.GUID)
                                        Dim tmpAction As New DelayedAction2(Nothing, item.Autorize.IP_MAC(q), DelayedAction2.DelayedActionID.ServiceAdrList, Srv, DelayedAction2.ActionType.Add, False, "")
                                        AddToActionStack(tmpAction, Back_MT_Controller.Parent)
                                    End If
pass2:
                                End With
                            Next

                        End If

                    Next

                    ' The break check runs after each user of this phase, with the same reset and
                    ' flush as in the first two phases.
                    If BreakSyncOneTime Then
                        BreakSyncOneTime = False
                        ProcessDelayed(ReturnValue)
                        Return
                    End If

                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' Sends the removals queued in the second phase; adds and changes have already gone to the
        ' action stack.
        ProcessDelayed(ReturnValue)
    End Sub
End Class
End Namespace
