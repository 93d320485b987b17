' Handles service commands that create, edit and remove DHCP pools and telnet connections, and
' that start an e-mail send, all against the shared settings in MyParams. Each handler gets the
' connected terminal, the ServiceBG used for replies, the split command and the cashier, and acts
' only when a cashier is present and holds the needed permission. API_Engine callers get a
' "WAITER" or "WAITER_BAD" reply keyed by MyCommand(1); other terminals mostly send XML and get no
' reply. After a change the handlers raise NeedToResend_Pools or NeedToResend_Telnets, and pool
' changes also start a BG_FILL_DHCP thread and flag MikroTik objects for a pool-only sync.
Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Applies one edit to a pool for an API_Engine caller. MyCommand(1) is the waiter id echoed in
    ''' every reply, MyCommand(2) the pool GUID, MyCommand(3) the edit code and MyCommand(4) the
    ''' value. Codes 0 and 1 set the name and the white-pool flag, 2 appends an IP range, and 3
    ''' creates a new pool. If the command is shorter than an index it reads, the exception is
    ''' caught below and reported to the caller.
    ''' </summary>
    Friend Sub Service_SET_POOL_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' The length test only ensures MyCommand(1) exists. Deeper indexes are not checked
            ' here, and a missing one ends in the Catch.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.Administration) = True Then
                        Dim mypool As DHCPpool = FindIndexCore.FindPoolIndexFromGUID(MyCommand(2))

                        ' Code 3 builds a new pool and never touches mypool, so it must get past
                        ' this test even when the GUID lookup finds nothing. VB's Or evaluates
                        ' both sides, so Int(MyCommand(3)) runs in every case.
                        If IsNothing(mypool) = False Or Int(MyCommand(3)) = 3 Then
                            ' The code in MyCommand(3) goes through Int, so a text like "2"
                            ' selects Case 2, and text that is not numeric raises into the Catch.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    mypool.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    ' The value goes through CBool, so both "True"/"False" and
                                    ' numeric text are accepted, with any nonzero number read as
                                    ' True.
                                    mypool.IsWhitePool = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    Dim sParts As String() = Split(MyCommand(4), "||")
                                    If sParts.Length >= 2 Then
                                        ' The range's GUID comes from GetRandomString, called with
                                        ' 16 and the digit set 0-9. The same call is used for
                                        ' every new range and pool in this file.
                                        Dim NewRange As New IPRange(sParts(0), sParts(1), GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                                        If IsNothing(NewRange) = False Then
                                            mypool.Ranges.Add(NewRange)
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                            ' The log records the cashier, the new range GUID and
                                            ' the range written as "IP1 - IP2".
                                            WriteActionLog(InitiatorAction.PoolEdit, InitiatorType.CashierAPI, CIND.GUID, NewRange.GUID, 0, CStr(NewRange.IP1) + " - " + CStr(NewRange.IP2))
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad parameters!"})
                                        End If
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad params count!"})
                                    End If
                                Case 3
                                    Dim sParts As String() = Split(MyCommand(4), "||")
                                    Dim sRanges As String() = Split(sParts(2), "/\")

                                    ' Names of two characters or fewer are rejected.
                                    If sParts(0).Length > 2 Then
                                        ' Pool names must be unique. The name lookup returns -1
                                        ' when no pool has the name.
                                        If FindIndexCore.FindPoolIndexFromName(sParts(0)) > -1 Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Pool with name '{0}' already exist!", sParts(0))})
                                        Else
                                            Dim NewRanges As New List(Of IPRange)
                                            For Each ipr As String In sRanges
                                                Dim IPp As String() = ipr.Split("~")
                                                If IPp.Length > 1 Then
                                                    If IPp(0).Length > 6 And IPp(1).Length > 6 Then
                                                        NewRanges.Add(New IPRange(IPp(0), IPp(1), (GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))))
                                                    End If
                                                End If
                                            Next

                                            ' sParts(1) goes through CBool to become the
                                            ' white-pool flag, and the pool gets its own random
                                            ' GUID.
                                            Dim NewPool As New DHCPpool(sParts(0), NewRanges, GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), CBool(sParts(1)))
                                            If IsNothing(NewPool) = False Then
                                                MyParams.DHCPPools.Add(NewPool)
                                            End If
                                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                        End If
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad pool name!"})
                                    End If
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' This flag is raised after every branch of the Select, including
                            ' rejected ones, so pools are re-sent whenever a known pool or a
                            ' create request was handled.
                            NeedToResend_Pools = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Pool not found!"})
                        End If
                    Else
                        ' When the permission check fails, the reply is entry 1125 of Strings,
                        ' formatted with the cashier's login.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True)
            ' Only API_Engine callers get the exception text back. The message and stack trace are
            ' joined by NewLineConst and keyed by the waiter id.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Removes every pool whose GUID is listed from MyCommand(1) onward. GUIDs that match no pool
    ''' are skipped. For each pool found, the handler clears its links in tariffs and groups, drops
    ''' it from MyParams.DHCPPools, starts a DHCP refill thread, and queues a pool sync on MikroTik
    ''' objects. No success reply is sent.
    ''' </summary>
    Friend Sub Service_REMOVE_POOL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        For i = 1 To MyCommand.Length - 1
                            Dim CurrentPool As DHCPpool = FindIndexCore.FindDHCPPoolIndexFromGUID2(MyCommand(i))
                            If IsNothing(CurrentPool) = False Then
                                WriteActionLog(InitiatorAction.PoolRemove, InitiatorType.Cashier, CIND.GUID, CurrentPool.GUID, 0, CurrentPool.Name)
                                ' Tariff and group links to the pool are zeroed before the pool
                                ' leaves the list, so no tariff or group keeps pointing at a GUID
                                ' that no longer exists. Each clean-up has its own Try, so a
                                ' failure there is logged and the removal still goes on.
                                Try
                                    Dim mypid As Long = CurrentPool.GUID
                                    Dim IsUpdated As Boolean = False
                                    For ji = MyParams.Tarifs.Count - 1 To 0 Step -1
                                        Dim CurrentTarif As Settings.TarifInfo = MyParams.Tarifs(ji)
                                        ' A tariff holds two pool links, and both are checked.
                                        ' NeedToResend_Tarifs is raised only if at least one link
                                        ' was actually cleared.
                                        If CurrentTarif.LinkedPoolGUID = mypid Then
                                            CurrentTarif.LinkedPoolGUID = 0
                                            IsUpdated = True
                                        End If
                                        If CurrentTarif.LinkedPoolGUID2 = mypid Then
                                            CurrentTarif.LinkedPoolGUID2 = 0
                                            IsUpdated = True
                                        End If
                                    Next
                                    If IsUpdated = True Then
                                        NeedToResend_Tarifs = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                Try
                                    Dim mypid As Long = CurrentPool.GUID
                                    Dim IsUpdated As Boolean = False
                                    For ji = MyParams.Groups.Count - 1 To 0 Step -1
                                        Dim CurrentGroup As Settings.GroupInfo = MyParams.Groups(ji)
                                        ' Groups are handled the same way as tariffs, with both
                                        ' links checked. NeedToResend_Groups is raised only if
                                        ' something changed.
                                        If CurrentGroup.LinkedPoolGUID = mypid Then
                                            CurrentGroup.LinkedPoolGUID = 0
                                            IsUpdated = True
                                        End If
                                        If CurrentGroup.LinkedPoolGUID2 = mypid Then
                                            CurrentGroup.LinkedPoolGUID2 = 0
                                            IsUpdated = True
                                        End If
                                    Next
                                    If IsUpdated = True Then
                                        NeedToResend_Groups = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try

                                MyParams.DHCPPools.Remove(CurrentPool)

                                ' A separate BG_FILL_DHCP thread is started for each removed pool,
                                ' and the handler does not wait for it.
                                Dim CurBG As New BG_FILL_DHCP
                                Dim CBGt As New Threading.Thread(AddressOf CurBG.Go)
                                CBGt.Start()

                                For J = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MTObject As MikroTikObjects = MyParams.MTikObjects(J)
                                    ' Only MikroTik objects that already have a MT_Sync get the
                                    ' OnlyPools action, and it is appended each time without a
                                    ' check for an existing entry. Objects without a MT_Sync are
                                    ' not flagged here, unlike in Service_ADD_POOL.
                                    If IsNothing(MTObject.MT_Sync) = False Then
                                        MTObject.MT_Sync.OnlyActionList.AddRange({SyncStates.SyncActions.OnlyPools})
                                        MTObject.NeedToSync = True
                                    End If
                                Next
                            End If
                        Next
                        ' Raised once after the loop whenever at least one GUID was given, even if
                        ' none matched.
                        NeedToResend_Pools = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Adds a pool or replaces an existing one from XML in MyCommand(1), for any connection type.
    ''' The pool is parsed from the document's first child node. Its GUID decides the outcome: an
    ''' unknown GUID appends a new pool, and a known one overwrites the entry at the same index,
    ''' keeping the list order. Then a DHCP refill thread starts, every MikroTik object is queued
    ''' for a pool sync, and pools are flagged for resending.
    ''' </summary>
    Friend Sub Service_ADD_POOL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim xml As New Xml.XmlDocument
                        xml.LoadXml(MyCommand(1))
                        ' If GetDHCPpoolFromXML returns Nothing, nothing is changed and no reply
                        ' is sent.
                        Dim EditPool As DHCPpool = SLC2.GetDHCPpoolFromXML(xml.FirstChild, False, 999)
                        If IsNothing(EditPool) = False Then
                            Dim MyIndex As Integer = -1
                            MyIndex = FindIndexCore.FindDHCPPoolIndexFromGUID(EditPool.GUID)
                            If MyIndex < 0 Then
                                WriteActionLog(InitiatorAction.PoolAdd, InitiatorType.Cashier, CIND.GUID, EditPool.GUID, 0, EditPool.Name)
                                MyParams.DHCPPools.Add(EditPool)
                            Else
                                WriteActionLog(InitiatorAction.PoolEdit, InitiatorType.Cashier, CIND.GUID, EditPool.GUID, 0, EditPool.Name)
                                MyParams.DHCPPools(MyIndex) = EditPool
                            End If


                            Dim CurBG As New BG_FILL_DHCP
                            Dim CBGt As New Threading.Thread(AddressOf CurBG.Go)
                            CBGt.Start()

                            For J = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim MTObject As MikroTikObjects = MyParams.MTikObjects(J)
                                ' A MikroTik object without sync state gets a new SyncStates with
                                ' its own MT_Controller, so every object receives the pool sync.
                                ' The IndexOf test keeps OnlyPools from appearing twice in the
                                ' action list.
                                If IsNothing(MTObject.MT_Sync) = True Then
                                    MTObject.MT_Sync = New SyncStates
                                    MTObject.MT_Sync.Back_MT_Controller = New MT_Controller(MTObject)
                                End If
                                If IsNothing(MTObject.MT_Sync) = False Then
                                    If MTObject.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyPools) < 0 Then
                                        MTObject.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyPools)
                                    End If
                                    MTObject.NeedToSync = True
                                End If
                            Next
                            NeedToResend_Pools = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Removes telnet connections. Non-API terminals list one or more GUIDs from MyCommand(1)
    ''' onward. An API_Engine caller gives its waiter id in MyCommand(1) and a single GUID in
    ''' MyCommand(2). Each connection found is logged, disposed, then removed from
    ''' MyParams.MyTelnetConnections. The API path replies "WAITER" True even when the GUID matched
    ''' nothing.
    ''' </summary>
    Friend Sub Service_REMOVE_TELNET(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessTelnets) = True Then
                    If MyCommand.Length > 1 Then
                        If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 1 To MyCommand.Length - 1
                                Dim CurrentTelnet As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(i))
                                If IsNothing(CurrentTelnet) = False Then
                                    WriteActionLog(InitiatorAction.TelnetRemove, InitiatorType.Cashier, CIND.GUID, CurrentTelnet.GUID, 0, CurrentTelnet.Name, CurrentTelnet.IP & ":" & CurrentTelnet.Port)
                                    CurrentTelnet.Dispose()
                                    MyParams.MyTelnetConnections.Remove(CurrentTelnet)
                                End If
                            Next
                        Else
                            Dim CurrentTelnet As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(2))
                            If IsNothing(CurrentTelnet) = False Then
                                WriteActionLog(InitiatorAction.TelnetRemove, InitiatorType.CashierAPI, CIND.GUID, CurrentTelnet.GUID, 0, CurrentTelnet.Name, CurrentTelnet.IP & ":" & CurrentTelnet.Port)
                                CurrentTelnet.Dispose()
                                MyParams.MyTelnetConnections.Remove(CurrentTelnet)
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                        ' These run after any removal request with arguments, whether or not a
                        ' connection was found.
                        NeedToResend_Telnets = True
                        UpdTarifsInDB2()
                        UpdGroupsInDB2()
                    End If
                Else
                    ' Only API_Engine callers hear about a refused permission. Other terminals get
                    ' no reply.
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Adds or edits a telnet connection. Non-API terminals send XML in MyCommand(1), and the GUID
    ''' decides between adding a new entry and replacing one in place, as in Service_ADD_POOL.
    ''' API_Engine callers send fields instead: MyCommand(2) is the name, 3 and 4 the IP and port,
    ''' and 5 to 9 further constructor values. This path always adds a new connection.
    ''' </summary>
    Friend Sub Service_ADD_TELNET(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then

                If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) = True Then
                        If MyCommand.Length > 1 Then
                            Dim xml As New Xml.XmlDocument
                            xml.LoadXml(MyCommand(1))
                            Dim EditTelnet As Settings.TelnetConnectionInfo = SLC2.GetTelnetFromXML(xml.FirstChild, False, 999)
                            If IsNothing(EditTelnet) = False Then
                                Dim MyIndex As Integer = -1
                                MyIndex = FindIndexCore.FindTelnetIndexFromGUID(EditTelnet.GUID)
                                If MyIndex < 0 Then
                                    WriteActionLog(InitiatorAction.TelnetAdd, InitiatorType.Cashier, CIND.GUID, EditTelnet.GUID, 0, EditTelnet.Name, EditTelnet.IP & ":" & EditTelnet.Port)
                                    MyParams.MyTelnetConnections.Add(EditTelnet)
                                Else
                                    WriteActionLog(InitiatorAction.TelnetEdit, InitiatorType.Cashier, CIND.GUID, EditTelnet.GUID, 0, EditTelnet.Name, EditTelnet.IP & ":" & EditTelnet.Port)
                                    MyParams.MyTelnetConnections(MyIndex) = EditTelnet
                                End If
                                NeedToResend_Telnets = True
                            End If
                        End If
                    End If
                Else
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) = True Then
                        ' IP and port are trimmed before the duplicate check, so stray spaces
                        ' cannot get past the address comparison or break CInt later.
                        MyCommand(3) = MyCommand(3).Trim
                        MyCommand(4) = MyCommand(4).Trim

                        For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                            Dim oldTc As Settings.TelnetConnectionInfo = MyParams.MyTelnetConnections(i)
                            If oldTc.Name = MyCommand(2) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Telnet connection with name '{0}' already exist!", MyCommand(2))})
                                Exit Sub
                            End If

                            If oldTc.IP & ":" & oldTc.Port = MyCommand(3) & ":" & MyCommand(4) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Telnet connection with IP '{0}' already exist!", MyCommand(3) & ":" & MyCommand(4))})
                                Exit Sub
                            End If
                        Next

                        ' CInt and CBool convert the port, MyCommand(8) and MyCommand(9). Text
                        ' that cannot be converted raises into the Catch, which reports it to the
                        ' caller.
                        Dim new_tc As New Settings.TelnetConnectionInfo(MyCommand(3), CInt(MyCommand(4)), MyCommand(5), MyCommand(6), 0, MyCommand(7), CBool(MyCommand(8)), MyCommand(2), True, False, CInt(MyCommand(9)))
                        WriteActionLog(InitiatorAction.TelnetAdd, InitiatorType.CashierAPI, CIND.GUID, new_tc.GUID, 0, new_tc.Name, new_tc.IP & ":" & new_tc.Port)
                        MyParams.MyTelnetConnections.Add(new_tc)
                        NeedToResend_Telnets = True
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
                ' These run on every path that reaches here with a cashier present, including
                ' refused permissions and XML that parsed to Nothing.
                UpdTarifsInDB2()
                UpdGroupsInDB2()
            End If

        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Enabled flag of one telnet connection, for non-API terminals only. MyCommand(1) is
    ''' the GUID and MyCommand(2) goes through CBool. No reply is sent and no resend flag is raised.
    ''' </summary>
    Friend Sub Service_ENABLE_TELNET(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) = True Then
                        If MyCommand.Length > 1 Then
                            Dim CurrentTelnet As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(1))
                            If IsNothing(CurrentTelnet) = False Then
                                CurrentTelnet.Enabled = CBool(MyCommand(2))
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Returns one telnet connection as an XML string to an API_Engine caller. The GUID is taken
    ''' from MyCommand(2), and a miss is answered with "WAITER_BAD".
    ''' </summary>
    Friend Sub Service_GET_ONE_TELNET(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) = True Then
                        Dim CurrentTelnet As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(MyCommand(2))
                        If IsNothing(CurrentTelnet) = False Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.GetTelnetConnectionXMLstring(CurrentTelnet)})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Starts an e-mail or SMS send for an API_Engine caller with the SendSMSorEmail permission.
    ''' The whole command is handed to a Waiter_BG on a new thread, and this handler returns right
    ''' after Start without waiting. Only a refused permission gets a reply from here.
    ''' </summary>
    Friend Sub Service_SEND_EMAIL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                        Dim nSMS As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim BGt As New Threading.Thread(AddressOf nSMS.Go)
                        BGt.Start()
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unlike the other handlers, this Catch only logs and sends nothing back to the
            ' caller.
            ErrorToLog(ex)
        End Try
    End Sub
End Module
End Namespace
