' Pushes configuration changes and queued commands out to connected terminals, and keeps a list of
' the host's usable IPv4 addresses. CheckResend reads the NeedToUpdate_/NeedToResend_ flags that
' other code sets in this class. For each raised flag it pushes the matching data to every entry
' of ConnectedTerminals, then lowers the flag. ProcessStack drains one terminal's CMD_Stack. For
' MikroREMOTE terminals with a long queue, it first packs queued WAITER commands into larger
' messages. CheckInterfaces refreshes InterfacesList at most once a minute.
Imports System.Collections.Generic
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Text
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports Newtonsoft.Json
Imports System.Net.Sockets
Imports Renci.SshNet

Namespace ZentaLia
Partial Class ServiceBG
    ''' <summary>
    ''' Set to True by ProcessStack each time it handles the head entry of a command stack.
    ''' </summary>
    Private FullStack As Boolean
    ''' <summary>
    ''' Time of the last interface scan. Its default is DateTime.MinValue, so the first
    ''' CheckInterfaces call always scans.
    ''' </summary>
    Friend LastCheckInterfaces As DateTime

    ''' <summary>
    ''' Goes through the pending-change flags in a fixed order and broadcasts each raised one. Flags
    ''' are lowered only after their loop finishes. If an exception escapes a loop, control jumps to
    ''' the outer Catch. That flag and every later one stay raised, so the next call tries them
    ''' again.
    ''' </summary>
    Public Sub CheckResend()
        Try
            ' Only the first three broadcasts wrap each Send in its own Try. A failure on one
            ' terminal there is swallowed, and the remaining terminals still get the message.
            If NeedToUpdate_LiqPays Then
                ' Every loop walks ConnectedTerminals from the last index down to 0. If a terminal
                ' leaves the list during a send, the indices still to be visited stay valid.
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(ConnectedTerminals(i), "UPDATE_LIQPAYS")
                    Catch ex As Exception
                    End Try
                Next
                NeedToUpdate_LiqPays = False
                ' After the broadcast, the matching Initialized flag on MyParams is also cleared.
                ' The same is done for Yandexes.
                MyParams.LiqpaysInitialized = False
            End If
            If NeedToUpdate_Yandexes Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(ConnectedTerminals(i), "UPDATE_YANDEXES")
                    Catch ex As Exception
                    End Try
                Next
                NeedToUpdate_Yandexes = False
                MyParams.YandexesInitialized = False
            End If
            If NeedToUpdate_PaymentParams Then
                ' For payment params, the Initialized flag is cleared before the broadcast, not
                ' after it.
                MyParams.PaymentParamsInitialized = False
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Try
                        Send(ConnectedTerminals(i), "UPDATE_PAYMENT_PARAMS")
                    Catch ex As Exception
                    End Try
                Next
                NeedToUpdate_PaymentParams = False
            End If

            If NeedToResend_Cashiers Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendCashiers(ConnectedTerminals(i))
                Next
                NeedToResend_Cashiers = False
            End If
            If NeedToResend_MikroTiks Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim err As String = ""
                    ' An empty string array is passed as the second argument, and the error text
                    ' written into err is discarded. Scripts, triggers and pools follow the same
                    ' pattern.
                    GetMikrotiks(ConnectedTerminals(i), New String() {}, err)
                Next
                NeedToResend_MikroTiks = False
            End If
            If NeedToResend_Tarifs Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    ' Terminals connected as API_Engine are skipped for tarifs, services, turbos,
                    ' reservs and delayed fees.
                    If Not ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        GetTarifs(ConnectedTerminals(i))
                    End If
                Next
                NeedToResend_Tarifs = False
            End If
            If NeedToResend_Groups Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    GetGroups(ConnectedTerminals(i))
                Next
                NeedToResend_Groups = False
            End If
            If NeedToResend_Services Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If Not ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                        Dim err As String = ""
                        GetServices(ConnectedTerminals(i), err)
                    End If
                Next
                NeedToResend_Services = False
            End If
            If NeedToResend_Scripts Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim err As String = ""
                    GetScripts(ConnectedTerminals(i), New String() {}, err)
                Next
                NeedToResend_Scripts = False
            End If
            If NeedToResend_Triggers Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim err As String = ""
                    SendTriggers(ConnectedTerminals(i), New String() {}, err)
                Next
                NeedToResend_Triggers = False
            End If
            If NeedToResend_Cashiers Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendCashiers(ConnectedTerminals(i))
                Next
                NeedToResend_Cashiers = False
            End If
            If NeedToResend_Lans Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    GetLans2(ConnectedTerminals(i), Nothing)
                Next
                NeedToResend_Lans = False
            End If
            If NeedToResend_Denys Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    GetDeny(ConnectedTerminals(i))
                Next
                NeedToResend_Denys = False
            End If
            If NeedToResend_Turbos Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If Not ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        Dim err As String = ""
                        SendTurbos(ConnectedTerminals(i), err)
                    End If
                Next
                NeedToResend_Turbos = False
            End If
            If NeedToResend_Reservs Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If Not ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        Dim err As String = ""
                        SendReserv(ConnectedTerminals(i), err)
                    End If
                Next
                NeedToResend_Reservs = False
            End If
            If NeedToResend_DelayedFees Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If Not ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        Dim err As String = ""
                        SendDelayedFee(ConnectedTerminals(i), err)
                    End If
                Next
                NeedToResend_DelayedFees = False
            End If
            If NeedToResend_Pools Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim err As String = ""
                    SendPools(ConnectedTerminals(i), New String() {}, err)
                Next
                NeedToResend_Pools = False
            End If
            If NeedToResend_Discounts Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendDiscounts(ConnectedTerminals(i))
                Next
                NeedToResend_Discounts = False
            End If
            If NeedToResend_MoneyAccounts Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendMoneyAccounts(ConnectedTerminals(i))
                Next
                NeedToResend_MoneyAccounts = False
            End If
            If NeedToResend_MoneyAccounts2 Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    ' The recalculation command is sent only to MikroREMOTE terminals.
                    If ConnectedTerminals(i).ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                        Send(ConnectedTerminals(i), "RECALCULATE_MONEY_USERS", Nothing)
                    End If
                Next
                NeedToResend_MoneyAccounts2 = False
            End If
            If NeedToResend_Bonuses Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendBonuses(ConnectedTerminals(i))
                Next
                NeedToResend_Bonuses = False
            End If
            If NeedToResend_Masters Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendMasters(ConnectedTerminals(i))
                Next
                NeedToResend_Masters = False
            End If
            If NeedToResend_NetActivityMasters Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendNetActivityMasters(ConnectedTerminals(i))
                Next
                NeedToResend_NetActivityMasters = False
            End If
            If NeedToResend_Telnets Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Dim err As String = ""
                    SendTelnet(ConnectedTerminals(i), Nothing, err)
                Next
                NeedToResend_Telnets = False
            End If
            If NeedToResend_Statuses Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendStatuses(ConnectedTerminals(i))
                Next
                NeedToResend_Statuses = False
            End If
            If NeedToResend_Fields Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendFields(ConnectedTerminals(i))
                Next
                NeedToResend_Fields = False
            End If
            If NeedToResend_StockTypes Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendStocksTypes(ConnectedTerminals(i))
                Next
                NeedToResend_StockTypes = False
            End If
            If NeedToResend_Stock Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(ConnectedTerminals(i), "REFRESH_STOCK")
                Next
                NeedToResend_Stock = False
            End If
            If NeedToResend_SMStemplates Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(ConnectedTerminals(i), "REFRESH_SMS_TEMPLATES")
                Next
                NeedToResend_SMStemplates = False
            End If
            If NeedToResend_Toponyms Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(ConnectedTerminals(i), "REFRESH_TOPONYMS")
                Next
                NeedToResend_Toponyms = False
            End If
            If NeedToResend_Templates Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    ' The file list built from MyParams.Templates travels as the payload of the
                    ' refresh command.
                    Send(ConnectedTerminals(i), "REFRESH_TEMPLATES", GetFilesStr(MyParams.Templates))
                Next
                NeedToResend_Templates = False
            End If
            If NeedToResend_WEB_Templates Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Send_WEB_Templates(ConnectedTerminals(i))
                Next
                NeedToResend_WEB_Templates = False
            End If
            If NeedToResend_Shortcuts Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendShortcuts(ConnectedTerminals(i))
                Next
                NeedToResend_Shortcuts = False
            End If
            If NeedToResend_CreateUsersParams Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendCreateUsersParams(ConnectedTerminals(i))
                Next
                NeedToResend_CreateUsersParams = False
            End If
            If NeedToResend_AgentParams Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendAgentParams(ConnectedTerminals(i))
                Next
                NeedToResend_AgentParams = False
            End If
            If NeedToResend_Activation Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendActivationInfo(ConnectedTerminals(i))
                Next
                NeedToResend_Activation = False
            End If
            If NeedToUpdate_SpeedTests Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    GetSpeedTest(ConnectedTerminals(i), Nothing)
                Next
                NeedToUpdate_SpeedTests = False
            End If
            If NeedToUpdate_Params Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendParams(ConnectedTerminals(i))
                Next
                NeedToUpdate_Params = False
            End If
            If NeedToResend_TempUsers Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    SendRecentlyUsers(ConnectedTerminals(i))
                Next
                NeedToResend_TempUsers = False
            End If
            ' This flag is a number, not a Boolean. -1 means nothing is pending. Any other value
            ' is matched against each terminal's ParentCashierGUID, so only that cashier's
            ' terminals get their permissions.
            If NeedToResend_Permissions > -1 Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If ConnectedTerminals(i).ParentCashierGUID = NeedToResend_Permissions Then
                        SendPermissions(ConnectedTerminals(i))
                    End If
                Next
                NeedToResend_Permissions = -1
            End If
            ' -2 sends params to every terminal. A value of 0 or above limits it to terminals
            ' whose ParentCashierGUID equals that value. Either way the flag returns to -1.
            If NeedToResend_Params2 > -1 Or NeedToResend_Params2 = -2 Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If ConnectedTerminals(i).ParentCashierGUID = NeedToResend_Params2 Or NeedToResend_Params2 = -2 Then
                        SendParams(ConnectedTerminals(i))
                    End If
                Next
                NeedToResend_Params2 = -1
            End If
            If NeedToResend_Integrity Then
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    If IntegrityCheckFiled Then
                        ' When the integrity check has failed, terminals first get an alert that
                        ' carries the bad file name after two blank lines.
                        Send(ConnectedTerminals(i), "ALERT_BAD" & ChrW(1) & "#STRINGS_1765#" & Environment.NewLine & Environment.NewLine & IntegrityBadFile, Nothing)
                    End If
                    ' The state is sent whether or not the check failed. Int(True) gives -1 and
                    ' Int(False) gives 0, so the field is -1 or 0.
                    Send(ConnectedTerminals(i), "SET_INTEGRITY_STATE" & ChrW(1) & Int(IntegrityCheckFiled) & ChrW(1) & IntegrityBadFile, Nothing)
                Next
                NeedToResend_Integrity = False
            End If
            If NeedToRemove_Users.Count > 0 Then
                Dim str As New Text.StringBuilder
                Dim uids As New List(Of Long)
                ' The pending ids are copied and cleared under the list's lock, so ids added by
                ' another thread after this point wait for the next call. The Count test above
                ' runs outside the lock.
                SyncLock NeedToRemove_Users
                    uids.AddRange(NeedToRemove_Users)
                    NeedToRemove_Users.Clear()
                End SyncLock
                For i = 0 To uids.Count - 1
                    ' Each id is prefixed with ChrW(1). For ids 5 and 9 the builder holds
                    ' ChrW(1)5ChrW(1)9, so the message has two separators between the command name
                    ' and the first id.
                    str.Append(ChrW(1) & uids(i))
                Next
                For i = ConnectedTerminals.Count - 1 To 0 Step -1
                    Send(ConnectedTerminals(i), "REMOVE_USERS_LIST" & ChrW(1) & str.ToString, Nothing)
                Next
            End If


        Catch ex As Exception
            ' Logs any exception that reached here. Flags not yet processed remain raised.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one terminal the RecentlyEditedUsers entries as records ending in "*", starting from
    ''' the last index. An empty list sends an empty payload.
    ''' </summary>
    Public Sub SendRecentlyUsers(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            Dim str As New Text.StringBuilder
            For i As Integer = RecentlyEditedUsers.Count - 1 To 0 Step -1
                With RecentlyEditedUsers(i)
                    ' For example, GUID 7, TimeVal t and SessionID s become "7|t|s*".
                    str.Append(.GUID & "|" & .TimeVal & "|" & .SessionID & "*")
                End With
            Next
            Send(ConnectedTerminal, "SET_TEMP_USERS", str.ToString)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds InterfacesList as a semicolon-separated list of this machine's IPv4 unicast
    ''' addresses. It is throttled by LastCheckInterfaces.
    ''' </summary>
    Friend Sub CheckInterfaces()
        Try
            ' Calls made within a minute of the last scan do nothing, and InterfacesList keeps its
            ' previous value.
            If (Now - LastCheckInterfaces).TotalMinutes > 1 Then
                Dim str As New Text.StringBuilder
                Dim ifs() = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                For Each Item In ifs
                    ' Each interface has its own Try, so one interface whose properties cannot be
                    ' read does not drop the others.
                    Try
                        For Each addr In Item.GetIPProperties.UnicastAddresses
                            ' Only IPv4 addresses are kept. Any address beginning with "169." or
                            ' "127." is excluded.
                            If addr.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork And Not addr.Address.ToString.StartsWith("169.") And Not addr.Address.ToString.StartsWith("127.") Then
                                str.Append(addr.Address.ToString & ";")
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                Next
                InterfacesList = str.ToString.TrimEnd(";"c)
                ' The timestamp is updated only after a completed scan, so an exception here
                ' leaves the next call free to scan again.
                LastCheckInterfaces = Now
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the permissions of the terminal's parent cashier. Non-API terminals get
    ''' SET_PERMISSIONS. API_Engine terminals get SET_PERMISSIONS2 built from the cashier's linked
    ''' objects.
    ''' </summary>
    Public Sub SendPermissions(ByVal ConnectedTerminal As ConnectedTerminalInfo)
        Try
            Dim cc As CashierInfo = ConnectedTerminal.ParentCashier
            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(cc) Then
                    Send(ConnectedTerminal, "SET_PERMISSIONS", CStr(cc.CashierPermissions))
                Else
                    ' With no parent cashier, a fixed "||"-separated list of False values is sent
                    ' in place of the cashier's permissions.
                    Send(ConnectedTerminal, "SET_PERMISSIONS", "False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False||False")
                End If
            Else
                Dim str As New Text.StringBuilder
                ' Linked objects are written from the last index down, each followed by "||". The
                ' parent cashier is used here without the Nothing test the other branch makes.
                For i As Integer = cc.LinkedObjects.Count - 1 To 0 Step -1
                    str.Append(cc.LinkedObjects(i) & "||")
                Next
                Send(ConnectedTerminal, "SET_PERMISSIONS2", str.ToString)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Sends at most one queued command per call while holding the CMD_Stack lock. For MikroREMOTE
    ''' terminals it may first pack WAITER commands and, on some calls, stop before sending the head
    ''' entry. A failed send empties the whole queue.
    ''' </summary>
    Public Sub ProcessStack(ByVal RemoteTerminal As ConnectedTerminalInfo)
        Try
            SyncLock RemoteTerminal.CMD_Stack
                If RemoteTerminal.CMD_Stack.Count > 0 Then
                    Try
                        If RemoteTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Then
                            Dim ExistsWaiters As Boolean = False
                            ' Waiter packing runs only when more than 25 commands are queued. The
                            ' scan checks the first 26 entries, indices 0 to 25.
                            If RemoteTerminal.CMD_Stack.Count > 25 Then
                                For i = 0 To 25
                                    If RemoteTerminal.CMD_Stack(i).CMD.StartsWith("WAITER" & ChrW(1)) Then
                                        ExistsWaiters = True
                                        Exit For
                                    End If
                                Next
                                If Not ExistsWaiters Then
                                    ' NoWaiters records when a long queue last had no waiter among
                                    ' its first 26 entries.
                                    RemoteTerminal.NoWaiters = Now
                                End If
                                If ExistsWaiters Then
                                    Dim ind As Integer = 0
                                    Dim str As New Text.StringBuilder
                                    Dim cnt As Integer = 0
                                    ' Waiters are collected from anywhere in the queue until the
                                    ' packed text passes 5000 characters or the end of the queue
                                    ' is reached.
                                    While str.Length < 5000 And ind < RemoteTerminal.CMD_Stack.Count
                                        If RemoteTerminal.CMD_Stack(ind).CMD.StartsWith("WAITER" & ChrW(1)) Then
                                            ' Substring(7) drops the "WAITER" + ChrW(1) prefix,
                                            ' which is 7 characters. "WAITER" + ChrW(1) + "abc" is
                                            ' appended as "abc" + ChrW(1) + ChrW(0) + ChrW(1).
                                            str.Append(RemoteTerminal.CMD_Stack(ind).CMD.Substring(7) & ChrW(1) & ChrW(0) & ChrW(1))
                                            ' RemoveAt shifts the next entry into position ind.
                                            ' That is why ind is not advanced after a removal.
                                            RemoteTerminal.CMD_Stack.RemoveAt(ind)
                                            cnt += 1
                                            If str.Length > 5000 Then
                                                Exit While
                                            End If
                                        Else
                                            ' Only non-waiter entries move the index forward.
                                            ind += 1
                                        End If
                                    End While
                                    If str.Length > 0 Then
                                        ' All collected waiters go out as one WAITER_PACK message
                                        ' through Send2.
                                        Send2(RemoteTerminal, "WAITER_PACK" & ChrW(1) & str.ToString, Nothing, True, True, Nothing)
                                    End If
                                    ' Packing more than 10 waiters in one call records
                                    ' ManyWaiters.
                                    If cnt > 10 Then
                                        RemoteTerminal.ManyWaiters = Now
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                    ' A ManyWaiters time in the future is reset to Nothing, which is
                    ' DateTime.MinValue, so the test below cannot pass on it.
                    If RemoteTerminal.ManyWaiters > Now Then RemoteTerminal.ManyWaiters = Nothing
                    ' Returns without sending the head entry when over 10 waiters were packed in
                    ' the last 5 seconds and a long queue with no leading waiter was seen in the
                    ' last 25 seconds. For example, a pack at T and a NoWaiters time at T-10s make
                    ' a call at T+3s return. If either time is still MinValue, the call proceeds.
                    If (Now - RemoteTerminal.ManyWaiters).TotalSeconds < 5 And (Now - RemoteTerminal.NoWaiters).TotalSeconds < 25 Then
                        Return
                    End If
                    ' Locks the head entry itself, or the stack when the head is Nothing, around
                    ' sending it.
                    SyncLock If(CObj(RemoteTerminal.CMD_Stack(0)), RemoteTerminal.CMD_Stack)
                        If Not IsNothing(RemoteTerminal.CMD_Stack(0)) Then
                            With RemoteTerminal.CMD_Stack(0)
                                Dim OK As Boolean = False
                                ' Send2 receives the entry itself and its NeedFlush setting, and
                                ' returns whether the send succeeded.
                                OK = Send2(RemoteTerminal, .CMD, Nothing, True, .NeedFlush, RemoteTerminal.CMD_Stack(0))
                                ' On success only the head entry is removed, and the rest waits
                                ' for later calls.
                                If OK Then
                                    RemoteTerminal.CMD_Stack.RemoveAt(0)
                                Else
                                    ' On failure every queued command for this terminal is
                                    ' discarded, not just the head.
                                    RemoteTerminal.CMD_Stack.Clear()
                                End If
                            End With
                        Else
                            ' A Nothing entry at the head is removed without sending anything.
                            RemoteTerminal.CMD_Stack.RemoveAt(0)
                        End If
                        FullStack = True
                    End SyncLock
                End If
            End SyncLock

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
