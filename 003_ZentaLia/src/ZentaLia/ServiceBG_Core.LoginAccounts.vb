' Command handlers that let a cashier change client accounts: set an account login, flag clients
' for MAC/IP resync, clear the no-money block, disconnect clients, permanently delete clients, and
' add or remove extra authorization accounts. Bulk day and state changes are handed to a Waiter_BG
' worker thread. Each handler receives the split command array MyCommand. Element 1 is the request
' id echoed in WAITER or WAITER_BAD replies to API_Engine terminals, and later elements carry
' client short GUIDs and values. All handlers except the two thread launchers need a non-null
' cashier with EditClient permission, and they change the shared Core_Base.UsersArray,
' RemovedUsers and MyParams.TriggerActions.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Works only for API_Engine terminals with a cashier present. Fields are 1 request id, 2
    ''' client short GUID, 3 new login and 4 account index. Without a cashier nothing happens and no
    ''' reply is sent.
    ''' </summary>
    Friend Sub Service_SET_LOGIN(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Active clients are searched first, then removed ones, so a deleted
                        ' client's logins can still be edited.
                        Dim USR = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                        If IsNothing(USR) Then USR = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(2)))

                        If Not IsNothing(USR) Then
                            Try
                                ' Runs before anything is changed, and pairs with the NetIdent and
                                ' Edited trigger actions queued after the inner Try.
                                preClientEditedNetIdent_Trigger(USR)
                                ' Converts the account index from the command into a position in
                                ' IP_MAC. A missing account gives -1 and the Unknown parameter
                                ' reply.
                                Dim indx = FindAccIndex2(USR, CInt(MyCommand(4)))
                                If indx > -1 Then
                                    'Проверка на совпадение логина
                                    For indx2 As Integer = Core_Base.UsersArray.Count - 1 To 0 Step -1
                                        Dim USR2 = Core_Base.UsersArray(indx2)
                                        ' Other clients are checked for a clash with the new
                                        ' login, while the edited client's own accounts are
                                        ' checked in the Else branch below.
                                        If USR.Autorize.ShortGUID <> USR2.Autorize.ShortGUID Then

                                            ' Any non-negative result from FindUSRindex2_2 for the
                                            ' new login rejects the change before anything is
                                            ' assigned.
                                            If FindUSRindex2_2(USR, MyCommand(3)) > -1 Then
                                                ' This rejection is queued on the terminal's
                                                ' CMD_Stack as a Chr(1)-separated command instead of
                                                ' being sent at once. Exit Try skips the assignment,
                                                ' but the trigger actions after End Try are still
                                                ' queued.
                                                Dim aCMD1 As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format("Client with login '{0}' already exist!", MyCommand(3)), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                                If Not IsNothing(aCMD1) Then ConnectedTerminal.CMD_Stack.Add(aCMD1)
                                                Exit Try
                                            End If
                                        Else
                                            ' Gathers the client's logins except the one being
                                            ' edited. Position 0 stands for the main
                                            ' Autorize.Login, and positions 1 and up are
                                            ' additional credentials. Example: with three entries
                                            ' and indx 2, the list holds the main login and
                                            ' IP_MAC(1)'s login. With indx 0 it holds the logins
                                            ' of IP_MAC(1) and IP_MAC(2).
                                            Dim logins As New List(Of String)
                                            If indx <> 0 Then
                                                logins.Add(USR.Autorize.Login)
                                            End If
                                            For indx3 As Integer = 1 To USR.Autorize.IP_MAC.Count - 1
                                                If indx3 <> indx Then
                                                    If USR.Autorize.IP_MAC(indx3).AdditionalCrendential.Login.Length > 0 Then
                                                        logins.Add(USR.Autorize.IP_MAC(indx3).AdditionalCrendential.Login)
                                                    Else
                                                        logins.Add("923jofc092jrdfm9243fm24msi4fd")
                                                    End If
                                                End If
                                            Next
                                            ' List.IndexOf compares strings exactly and
                                            ' case-sensitively, so a login that differs only in
                                            ' case is accepted.
                                            If logins.IndexOf(MyCommand(3)) > -1 Then
                                                Dim aCMD1 As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & String.Format("Client with login {0} already exist!", MyCommand(3)), Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                                If Not IsNothing(aCMD1) Then ConnectedTerminal.CMD_Stack.Add(aCMD1)
                                                Exit Try
                                            End If
                                        End If
                                    Next
                                    ' Reached only when no other client and none of the client's
                                    ' own accounts already use the new login.
                                    USR.Autorize.IP_MAC(indx).AdditionalCrendential.Login = MyCommand(3)
                                    ' Account position 0 also serves as the main login, so both
                                    ' copies are kept equal.
                                    If indx = 0 Then USR.Autorize.Login = MyCommand(3)
                                    ' The list position indx is logged as the account value, not
                                    ' the account index from the command.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, indx, USR.Autorize.Client)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Else
                                    Dim aCMD1 As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                    If Not IsNothing(aCMD1) Then ConnectedTerminal.CMD_Stack.Add(aCMD1)
                                End If
                            Catch ex As Exception
                                ' Errors inside the edit are reported here, and execution then
                                ' continues so the trigger actions are still queued.
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
                            End Try
                            ' Queued whenever the client was found, whether the login was changed,
                            ' rejected or failed.
                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.NetIdent, Nothing))
                            MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.Edited, {False, False, False, False}))
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                        End If
                    Else
                        ' Permission-denied reply, with the cashier's login formatted into a
                        ' shared message string.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ' Outer handler: the error is logged, and only API_Engine terminals also get the
            ' message and stack trace in a reply.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Every element from 1 onward is a client short GUID. For terminals other than API_Engine,
    ''' each found active client is logged and marked with Billing.SyncMacAndIP. Unknown ids are
    ''' skipped without a reply.
    ''' </summary>
    Friend Sub Service_RENEW_MAC(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' An API_Engine terminal that has the permission changes nothing and gets
                        ' no reply. It is answered only when the permission is missing.
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' Example: MyCommand {x, "101", "102"} has Length 3, so indx runs over
                            ' 1 and 2 and both ids are processed.
                            For indx = 1 To MyCommand.Length - 1
                                ' CLng throws on a non-numeric id, which ends the whole loop in
                                ' the outer Catch. Ids after it are not processed.
                                Dim USR As User = FindUSRindexFromShortGUID(CLng(MyCommand(indx)))
                                If Not IsNothing(USR) Then
                                    WriteActionLog(InitiatorAction.CashierEdit, InitiatorType.Cashier, CIND.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client)
                                    USR.Billing.SyncMacAndIP = True
                                End If
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Same id handling as Service_RENEW_MAC, but it clears Billing.BlockedWithNoMoney on each
    ''' found active client and writes no action log.
    ''' </summary>
    Friend Sub Service_RESET_PREPAY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For indx = 1 To MyCommand.Length - 1
                                Dim USR As User = FindUSRindexFromShortGUID(CLng(MyCommand(indx)))
                                If Not IsNothing(USR) Then
                                    USR.Billing.BlockedWithNoMoney = False
                                End If
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' The command is handed to Waiter_BG.Go on a new thread, so this returns at once. No
    ''' permission check is made here, and no success reply is sent here.
    ''' </summary>
    Friend Sub Service_USERS_ADD_DAYS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            Dim waiter As New Waiter_BG(ConnectedTerminal, MyCommand)
            ' A new Thread is a foreground thread by default, so it keeps the process running
            ' until Go returns.
            Dim HT = New System.Threading.Thread(AddressOf waiter.Go)
            HT.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects each listed active client. On API_Engine terminals the ids start at element 2
    ''' because element 1 is the request id, and each id gets its own WAITER or WAITER_BAD reply.
    ''' </summary>
    Friend Sub Service_USERS_DISCONNECT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' The upper bound shrinks by one for API_Engine so that indx + 1 stays
                        ' inside the array. Example: {x, "req", "101", "102"} has Length 4, so the
                        ' loop runs over 1 and 2 and reads elements 2 and 3.
                        For indx = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                            If IsNumeric(MyCommand(indx)) Then
                                Dim USR As User
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    USR = FindUSRindexFromShortGUID(CLng(MyCommand(indx + 1)))
                                Else
                                    USR = FindUSRindexFromShortGUID(CLng(MyCommand(indx)))
                                End If

                                If Not IsNothing(USR) Then
                                    ' The disconnect is logged as a Cashier action even when the
                                    ' request came through API_Engine.
                                    UserDisconnect(USR, InitiatorType.Cashier, CIND.GUID)
                                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Else
                                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                                End If
                            End If
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_USERS_STATE2(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            Dim waiter As New Waiter_BG(ConnectedTerminal, MyCommand)
            Dim HT = New System.Threading.Thread(AddressOf waiter.Go)
            HT.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Permanently deletes clients, looking first in the removed list and then among active
    ''' clients. The id offset follows the same API_Engine rule as Service_USERS_DISCONNECT.
    ''' </summary>
    Friend Sub Service_REMOVE_REMOVED_USER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Example: for API_Engine, {x, "req", "101"} runs indx 1 only and reads
                        ' element 2.
                        For indx = 1 To MyCommand.Length - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 2, 1)
                            Dim USR As User
                            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                USR = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(indx)))
                            Else
                                USR = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(indx + 1)))
                            End If
                            ' Falls back to active clients, so this can delete a client that was
                            ' never moved to the removed list.
                            If IsNothing(USR) Then
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    USR = FindUSRindexFromShortGUID(CLng(MyCommand(indx + 1)))
                                Else
                                    USR = FindUSRindexFromShortGUID(CLng(MyCommand(indx)))
                                End If
                            End If

                            If Not IsNothing(USR) Then
                                ' The row deletion is queued through AddToSQLStack rather than run
                                ' here. The short GUID is numeric and is concatenated into the
                                ' statement.
                                AddToSQLStack("DELETE from `users_list` WHERE `shortguid`=" & USR.Autorize.ShortGUID & ";", True)
                                ' The client is removed from both lists because it may sit in
                                ' either one. List.Remove does nothing when the item is absent.
                                RemovedUsers.Remove(USR)
                                UsersArray.Remove(USR)
                                ' Records the short GUID in NeedToRemove_Users after the in-memory
                                ' lists are updated.
                                NeedToRemove_Users.Add(USR.Autorize.ShortGUID)
                                InitFee(USR, FeesType.PermanentlyDeleted)
                                ' The initiator type starts as enum value 1 and is switched to
                                ' CashierAPI only for API_Engine terminals.
                                Dim iTypeTmp As InitiatorType = 1
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    iTypeTmp = InitiatorType.CashierAPI
                                End If
                                WriteActionLog(InitiatorAction.ClientPermanentlyDeleted, iTypeTmp, CIND.GUID, USR.Autorize.ShortGUID, 0, USR.Autorize.Client)
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                            Else
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else

                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Adds an extra authorization account for an active client, for API_Engine only. Fields are 1
    ''' request id, 2 short GUID, 3 IP, 4 and 7 further IP_MAC_Info values, 5 login and 6 password.
    ''' </summary>
    Friend Sub Service_ADD_AUTORIZATION_ACCOUNT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim USR = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(USR) Then
                                preClientEditedNetIdent_Trigger(USR)
                                ' The new login is accepted only when FindUSRindex2 finds no
                                ' client that already uses it.
                                If IsNothing(FindUSRindex2(MyCommand(5))) Then
                                    Dim accIndex As Integer = 0
                                    ' The Do loop runs at least once, so it stops at the first
                                    ' account index counting from 1 that FindAccIndex2 does not
                                    ' find. Example: with accounts 0, 1 and 3, it tries 1 (found),
                                    ' then 2 (missing), and stops at 2.
                                    Do
                                        accIndex += 1
                                    Loop Until FindAccIndex2(USR, accIndex) < 0
                                    ' The IP text is passed both as a string and converted to an
                                    ' integer through ConvertIPtoINT.
                                    Dim IPMAC = New Settings.IP_MAC_Info(MyCommand(3), MyCommand(4), ConvertIPtoINT(MyCommand(3)), MyCommand(7), 0, USR)
                                    IPMAC.AdditionalCrendential.Login = MyCommand(5)
                                    IPMAC.AdditionalCrendential.Pass = MyCommand(6)
                                    ' The log is written before the account is added to the list,
                                    ' using the Acc_index held by the new IP_MAC_Info.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, IPMAC.Acc_index, USR.Autorize.Client)

                                    USR.Autorize.IP_MAC.Add(IPMAC)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    ' Trigger actions are queued only on success. A duplicate
                                    ' login or an unknown client queues none.
                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.NetIdent, Nothing))
                                    MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.Edited, {False, False, False, False}))
                                Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client with same login already exist!"})
                                End If
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    ''' <summary>
    ''' Removes one authorization account from an active client, for API_Engine only. Fields are 1
    ''' request id, 2 short GUID and 3 account index.
    ''' </summary>
    Friend Sub Service_REMOVE_AUTORIZATION_ACCOUNT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, ByVal MyCommand() As String, Optional CIND As Settings.CashierInfo = Nothing)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim USR = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(USR) Then
                                preClientEditedNetIdent_Trigger(USR)
                                ' Converts the account index into a list position. A missing
                                ' account gives -1 and the queued Unknown parameter reply.
                                Dim indx = FindAccIndex2(USR, CInt(MyCommand(3)))
                                If indx > -1 Then
                                    ' The log is written while the entry still exists, and it
                                    ' records the account index and IP of the entry about to be
                                    ' removed.
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USR.Autorize.ShortGUID, USR.Autorize.IP_MAC(indx).Acc_index, USR.Autorize.IP_MAC(indx).IP)
                                    ' The entry is disposed before it is taken out of the list,
                                    ' while indx still points at it.
                                    USR.Autorize.IP_MAC(indx).Dispose()
                                    USR.Autorize.IP_MAC.RemoveAt(indx)
                                    ' Removing the last entry adds a blank one, so IP_MAC always
                                    ' keeps a position 0, which Service_SET_LOGIN treats as the
                                    ' main login.
                                    If USR.Autorize.IP_MAC.Count = 0 Then USR.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("", "", 0, "", 0, USR))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Else
                                    Dim aCMD1 As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                    If Not IsNothing(aCMD1) Then ConnectedTerminal.CMD_Stack.Add(aCMD1)
                                End If
                                ' Queued for any found client, including when the account index
                                ' was unknown.
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.NetIdent, Nothing))
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USR, Settings.TriggerAction.Edited, {False, False, False, False}))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
