Imports System.Threading
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' API only. Fields: 1 request id echoed in every reply, 2 client short GUID, 3 IP, 4 MAC, 5
    ''' login, 6 password, 7 passed on to IP_MAC_Info. Requires EditClient.
    ''' </summary>
    Friend Sub Service_ADD_AUTORIZATION_ACCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    ' Non-API terminals, a missing cashier or a command of one field get no reply
                    ' at all.
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim User_tmp As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            If Not IsNothing(User_tmp) Then
                                preClientEditedNetIdent_Trigger(User_tmp)
                                ' A login may belong to only one client. A duplicate is refused
                                ' before anything is built.
                                If IsNothing(FindIndexCore.FindUSRindex2(MyCommand(5))) Then
                                    Dim ACC_index As Integer = 0
                                    Do
                                        ACC_index += 1
                                    Loop While FindIndexCore.FindAccIndex2(User_tmp, ACC_index) < 0
                                    ' The IP is passed both as text and as the integer from
                                    ' ConvertIPtoINT, so both forms come from the same field.
                                    Dim IPMAC_li_tmp As New IP_MAC_Info(MyCommand(3), MyCommand(4), ConvertIPtoINT(MyCommand(3)), MyCommand(7), 0, User_tmp)
                                    IPMAC_li_tmp.AdditionalCrendential.Login = MyCommand(5)
                                    IPMAC_li_tmp.AdditionalCrendential.Pass = MyCommand(6)
                                    Dim SccessAdded As Boolean = CleanCrendentialAndAdd(IPMAC_li_tmp)
                                    If SccessAdded Then
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, User_tmp.Autorize.ShortGUID, IPMAC_li_tmp.Acc_index, User_tmp.Autorize.Client)
                                        MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.NetIdent))
                                        MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.Edited, {False, False, False, False}))
                                        ' The account joins the client's list only when
                                        ' CleanCrendentialAndAdd succeeded. The log entry and
                                        ' triggers depend on the same result.
                                        User_tmp.Autorize.IP_MAC.Add(IPMAC_li_tmp)
                                    End If
                                    ' This reply is sent whichever way CleanCrendentialAndAdd
                                    ' went.
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client with same login already exist!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            ' API terminals get the message and stack trace under the request id. Other terminals
            ' only get the error logged.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' API only. Fields: 1 request id, 2 client short GUID, 3 account key for FindAccIndex2.
    ''' Requires EditClient.
    ''' </summary>
    Friend Sub Service_REMOVE_AUTORIZATION_ACCOUNT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim User_tmp As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            If Not IsNothing(User_tmp) Then
                                preClientEditedNetIdent_Trigger(User_tmp)
                                Dim ACC_index As Integer = FindIndexCore.FindAccIndex2(User_tmp, MyCommand(3))
                                If ACC_index > -1 Then
                                    ' The log is written before Dispose and RemoveAt because it
                                    ' reads Acc_index and IP from the entry that is about to go.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, User_tmp.Autorize.ShortGUID, User_tmp.Autorize.IP_MAC(ACC_index).Acc_index, User_tmp.Autorize.IP_MAC(ACC_index).IP)
                                    ' Dispose runs while the list still holds the entry. After
                                    ' RemoveAt the index points at the next account.
                                    User_tmp.Autorize.IP_MAC(ACC_index).Dispose()
                                    User_tmp.Autorize.IP_MAC.RemoveAt(ACC_index)
                                    ' A client always keeps at least one account entry. Removing
                                    ' the last one leaves a placeholder with blank IP and MAC and
                                    ' integer IP 0, so code reading IP_MAC(0) still finds an
                                    ' entry.
                                    If User_tmp.Autorize.IP_MAC.Count = 0 Then User_tmp.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, User_tmp))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    ' An unknown account is reported by queuing a raw command on
                                    ' CMD_Stack, with fields joined by ChrW(1).
                                    Dim acmb As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!")
                                    If Not IsNothing(acmb) Then ConnectedTerminal.CMD_Stack.Add(acmb)
                                End If
                                ' Triggers are queued even when no account matched.
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.NetIdent))
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.Edited, {False, False, False, False}))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Terminal fields: API gives 1 request id and 2 client short GUID. Other terminals give 1
    ''' client short GUID. Requires EditClient.
    ''' </summary>
    Friend Sub Service_SET_MAC(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Each pass reads one group of three fields. The client always comes from
                        ' the fixed position (2 for API, 1 otherwise), so every group edits the
                        ' same client. Example, non-API command of length 7: i = 1, 4, so MACs
                        ' come from fields 2 and 5 and list positions from 3 and 6. Field 4 is not
                        ' read.
                        For i As Integer = 1 To MyCommand.Length - 2 Step 3
                            Dim User_tmp As User
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                User_tmp = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            Else
                                User_tmp = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(1))
                            End If
                            If Not IsNothing(User_tmp) Then
                                preClientEditedNetIdent_Trigger(User_tmp)
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' For API terminals the account is found by key through
                                    ' FindAccIndex2. The MAC is at i + 2 and the key at i + 3.
                                    Dim ACC_index As Integer = FindIndexCore.FindAccIndex2(User_tmp, MyCommand(i + 3))
                                    If ACC_index > -1 Then
                                        User_tmp.Autorize.IP_MAC(ACC_index).MAC = MyCommand(i + 2)
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, User_tmp.Autorize.ShortGUID, User_tmp.Autorize.IP_MAC(ACC_index).Acc_index, User_tmp.Autorize.Client)
                                        ' A reply goes out on every pass, so a command with
                                        ' several groups gets several WAITER replies with the same
                                        ' request id.
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        Dim acmb As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!")
                                        If Not IsNothing(acmb) Then ConnectedTerminal.CMD_Stack.Add(acmb)
                                    End If
                                Else
                                    ' For non-API terminals the field is a position in IP_MAC,
                                    ' converted from text to Integer. It is not an account key.
                                    ' Text that is not a number throws and ends in the Catch
                                    ' block.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, User_tmp.Autorize.ShortGUID, User_tmp.Autorize.IP_MAC(MyCommand(i + 2)).Acc_index, User_tmp.Autorize.Client)
                                    User_tmp.Autorize.IP_MAC(MyCommand(i + 2)).MAC = MyCommand(i + 1)
                                End If
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.NetIdent))
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.Edited, {False, False, False, False}))
                            Else
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_IP(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Same grouping as SET_MAC, but the bound is Length - 3. Example, command
                        ' of length 4: only i = 1, giving the IP at field 3 and the key at field 4
                        ' for API.
                        For i As Integer = 1 To MyCommand.Length - 3 Step 3
                            Dim User_tmp As User
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                User_tmp = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            Else
                                User_tmp = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(1))
                            End If
                            If Not IsNothing(User_tmp) Then
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' Here only the API path calls
                                    ' preClientEditedNetIdent_Trigger. SET_MAC calls it for both
                                    ' paths.
                                    preClientEditedNetIdent_Trigger(User_tmp)
                                    Dim ACC_index As Integer = FindIndexCore.FindAccIndex2(User_tmp, MyCommand(i + 3))
                                    If ACC_index > -1 Then
                                        User_tmp.Autorize.IP_MAC(ACC_index).IP = MyCommand(i + 2)
                                    Else
                                        Dim acmb As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!")
                                        If Not IsNothing(acmb) Then ConnectedTerminal.CMD_Stack.Add(acmb)
                                    End If
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, User_tmp.Autorize.ShortGUID, ACC_index, User_tmp.Autorize.Client)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    ' The IP is set first. The log then reads Acc_index from the
                                    ' same list position.
                                    User_tmp.Autorize.IP_MAC(MyCommand(i + 2)).IP = MyCommand(i + 1)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, User_tmp.Autorize.ShortGUID, User_tmp.Autorize.IP_MAC(MyCommand(i + 2)).Acc_index, User_tmp.Autorize.Client)
                                End If
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.NetIdent))
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User_tmp, TriggerAction.Edited, {False, False, False, False}))
                            Else
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' No length check and no reply here. A request is dropped when ActiveActions already holds
    ''' RemovedUsersList. The list is built on its own thread so this handler returns at once.
    ''' </summary>
    Friend Sub Service_GET_REMOVED_USERS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.RemoveClients) Then
                    If Not ConnectedTerminal.ActiveActions.IndexOf(TerminalActiveActionsInfo.RemovedUsersList) >= 0 Then
                        Dim wbg As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim th As New Thread(AddressOf wbg.GetRemovedUsers)
                        th.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Looks up clients among the removed ones. A restore goes ahead only when no active client has
    ''' the same login.
    ''' </summary>
    Friend Sub Service_RESTORE_REMOVED_USER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        For i As Integer = 1 To MyCommand.Length - 1 Step 1
                            Dim User_tmp As User
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                User_tmp = FindIndexCore.FindRemovedUSRindexFromShortGUID(MyCommand(i + 1))
                            Else
                                User_tmp = FindIndexCore.FindRemovedUSRindexFromShortGUID(MyCommand(i))
                            End If
                            Dim ChkUsr As User = Nothing
                            Dim ChkUsr2 As User = Nothing
                            If Not IsNothing(User_tmp) Then
                                ChkUsr = FindIndexCore.FindUSRindex2(User_tmp.Autorize.Login)
                                If IsNothing(User_tmp) Then ChkUsr2 = FindIndexCore.FindUSRindex(User_tmp.Autorize.Client)
                                If IsNothing(ChkUsr) And IsNothing(ChkUsr2) Then
                                    ' Billing fields are set before CleanUserAndAdd, so the client
                                    ' is added with them in place.
                                    User_tmp.Billing.LastProcessSubscriptionFee = Now()
                                    User_tmp.Billing.RemovedDate = DateTime.MaxValue
                                    User_tmp.Billing.RemovedDate = DateTime.MaxValue
                                    ' The second argument is False here.
                                    Dim AddSccess As Boolean = CleanUserAndAdd(User_tmp, False)
                                    If AddSccess Then
                                        If FULL_LOG Then FullLog("[DBG] AddNewUsr: " & GetStackTrace())
                                        InitUser(User_tmp, True, , ConnectedTerminal)
                                        InitFee(User_tmp)
                                        ' The client leaves RemovedUsers only after
                                        ' CleanUserAndAdd succeeded. A failed add keeps it in the
                                        ' removed list, so the restore can be tried again.
                                        RemovedUsers.Remove(User_tmp)
                                        ' Queued for the database writer, not run here.
                                        AddToSQLStack("UPDATE `users_list` SET `user_type` = 1 WHERE `shortguid` = " & User_tmp.Autorize.ShortGUID & ";")
                                        ' The initiator type follows the connection type.
                                        Dim InType As InitiatorType = If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier)
                                        WriteActionLog(InitiatorAction.ClientRestored, InType, CIND.GUID, User_tmp.Autorize.ShortGUID, 0, User_tmp.Autorize.Client)
                                        ' Set after the client is back in the active set.
                                        MyParams.RefreshClientsLanBuffer = True
                                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        If Not IsNothing(ChkUsr) Then
                                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(String.Format("Client with login '{0}' already exist!", User_tmp.Autorize.Login), "IP")})
                                        ElseIf Not IsNothing(ChkUsr2) Then
                                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(String.Format("Client with name '{0}' already exist!", User_tmp.Autorize.Client), "IP")})
                                        End If
                                    End If
                                Else
                                    'user2 exist
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_USERS_STATE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                ' The state field is parsed into a Boolean. Text that is neither a Boolean nor a
                ' number throws and ends in the Catch block.
                Dim vall As Boolean = If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(1), MyCommand(2))
                ' A Boolean converted to a number gives -1 for True and 0 for False, so the logged
                ' value is -1 for enable and 0 for disable.
                Dim vali As Integer = CInt(Int(vall))
                ' API commands carry the request id at 1, the state at 2 and short GUIDs from 3.
                ' Other terminals carry the state at 1 and GUIDs from 2. Example, API command of
                ' length 5: i = 2, 3, reading GUIDs at fields 3 and 4.
                For i As Integer = 2 To MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0) Step 1
                    Dim IsUShortGUID As String = If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(i), MyCommand(i + 1))
                    ' Entries that are not numeric are skipped with no reply.
                    If IsNumeric(IsUShortGUID) Then
                        Dim User_tmp As User = FindIndexCore.FindUSRindexFromShortGUID(IsUShortGUID)
                        If Not IsNothing(User_tmp) Then
                            ' With no cashier nothing changes and no reply is sent. The permission
                            ' is checked again for each client.
                            If Not IsNothing(CIND) Then
                                If CIND.CheckPermission(CashierPermission.EnableDisableClient) Then
                                    WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Cashier, CIND.GUID, User_tmp.Autorize.ShortGUID, vali, User_tmp.Autorize.Client)
                                    ' Set before Enabled, so the cashier GUID is already in place
                                    ' when the state changes.
                                    User_tmp.Autorize.ChangeEnabledParentGUID = CIND.GUID
                                    User_tmp.Autorize.Enabled = vall
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                                End If
                            End If
                        Else
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Fields: 2 new locked state, 3 client short GUID. Requires Administration. Success sends no
    ''' reply.
    ''' </summary>
    Friend Sub Service_SET_BLOCKED_STATE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                Dim NewState As Boolean = MyCommand(2)
                Dim User_tmp As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(3))
                If Not IsNothing(User_tmp) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        User_tmp.Billing.Locked = NewState
                        ' Called after Locked changes so the web side gets the new value.
                        UpdateUserInWEB(User_tmp)
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Requires ChangeBallance. The work runs in Waiter_BG.Go on a new thread. A refused or short
    ''' command gets no reply from here.
    ''' </summary>
    Friend Sub Service_RECALCULATE_CASH(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim wbg As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim th As New Thread(AddressOf wbg.Go)
                        th.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
