' Handles cashier commands that split a client's network identities into separate clients, merge
' clients into one, change balances, enable or disable clients, add days and stop a service. Each
' handler gets the sending terminal, the waiter used for replies and the command already split
' into fields. It resolves the terminal's cashier, checks that cashier's permissions, looks
' clients up by short GUID and changes them. In several handlers the field layout depends on the
' connection type: API_Engine terminals put a request tag in field 1 and get WAITER or WAITER_BAD
' replies carrying it, while other terminals often get no reply. Changes are recorded with
' WriteActionLog and queued on MyParams.TriggerActions. Every handler catches its own errors and
' logs them, and reports them back only to API_Engine terminals.
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Splits each listed client so that every network identity after the first becomes a new
    ''' client, and shares the balance equally among them. Fields 1 onward are short GUIDs. Both
    ''' CreateClient and EditClient are required, and And evaluates both checks. Unknown GUIDs are
    ''' skipped without a reply.
    ''' </summary>
    Friend Sub Waiter_DIVIDE_USERS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    If MC.CheckPermission(CashierPermission.CreateClient) And MC.CheckPermission(CashierPermission.EditClient) Then
                        For i = 1 To MyCommand.Length - 1
                            Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i))
                            If IsNothing(tmpUsr) = False Then

                                ' Called before any identity is moved, so the trigger sees the
                                ' client's identities as they were.
                                preClientEditedNetIdent_Trigger(tmpUsr)
                                ' The share is computed once, from the starting identity count, so
                                ' every new client gets the same amount. For example, a balance of
                                ' 90 over 3 identities gives shares of 30; the loop then subtracts
                                ' 30 twice from the original.
                                Dim MoneyForMember = TrimDigit(tmpUsr.Billing.Money / tmpUsr.Autorize.IP_MAC.Count, 2)
                                ' Walks backwards down to index 1, so each removal does not shift
                                ' the indexes still to visit. Index 0 stays with the original
                                ' client, and with a single identity the loop does not run.
                                For li = tmpUsr.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                    Dim Mem = tmpUsr.Autorize.IP_MAC(li)
                                    Mem.Dispose()
                                    tmpUsr.Autorize.IP_MAC.Remove(Mem)
                                    Dim newMem = New User(False)
                                    ' The argument is the outer index i - 1, not li, so every new
                                    ' client split from the same user calls GetFirstLogin with the
                                    ' same value. NL(0), NL(1) and NL(2) supply the client name,
                                    ' the login and the contract.
                                    Dim NL = GetFirstLogin(i - 1)
                                    ' A login stored on the identity is reused. COMBINE_USERS
                                    ' stores the source client's login and password there, so a
                                    ' merged client that is split again gets its old login back.
                                    If Mem.AdditionalCrendential.Login.Length > 0 Then
                                        newMem.Autorize.Client = Mem.AdditionalCrendential.Login
                                        newMem.Autorize.Login = Mem.AdditionalCrendential.Login
                                    Else
                                        newMem.Autorize.Client = NL(0)
                                        newMem.Autorize.Login = NL(1)
                                    End If
                                    newMem.PersonalInfo.Contract = NL(2)
                                    newMem.PersonalInfo.Comments = tmpUsr.Autorize.Client
                                    ' Fallback when both the stored login and NL(1) are empty: a
                                    ' random string of MyParams.LoginLenght characters from
                                    ' MyParams.CharsToLogin becomes both the login and the client
                                    ' name.
                                    If newMem.Autorize.Login.Length = 0 Then
                                        newMem.Autorize.Client = GetRandomString(MyParams.LoginLenght, MyParams.CharsToLogin)
                                        newMem.Autorize.Login = newMem.Autorize.Client
                                    End If
                                    ' Reparents the identity and writes it into slot 0 of the new
                                    ' client's list. It replaces what the new User put there
                                    ' instead of appending.
                                    Mem.Parent = newMem
                                    newMem.Autorize.IP_MAC(0) = Mem

                                    ' InitUser runs before the limit check, so the new client is
                                    ' initialised even when it is then refused.
                                    Core_Base.InitUser(newMem, True, False, ConnectedTerminal)
                                    Dim UserCount = 0
                                    UserCount = UsersArray.Count
                                    ' UsersArray.Count includes clients added earlier in this same
                                    ' call. When the limit is reached, the cashier is alerted and
                                    ' the original client is logged and triggered as edited. GoTo
                                    ' Finish then leaves both loops, so the remaining identities
                                    ' and clients are not processed and the post-loop update for
                                    ' this client does not run.
                                    If UserCount >= MyParams.Activation.USR_LIM Then
                                        WBG.Send(ConnectedTerminal, "ALERT_BAD" & ChrW(1) & Strings(99) & " " & MyParams.Activation.USR_LIM & " " & Strings(100), False)

                                        WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier), MC.GUID, tmpUsr.Autorize.ShortGUID, 0, tmpUsr.Autorize.Client)
                                        MyParams.TriggerActions.Add(New TriggerActionInfo(tmpUsr, TriggerAction.Edited, New Object() {False, True, False, False}))

                                        GoTo Finish
                                    End If

                                    ' The new client is logged as added and queued with an Edited
                                    ' trigger before it joins UsersArray.
                                    WriteActionLog(InitiatorAction.ClientAdded, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier), MC.GUID, newMem.Autorize.ShortGUID, 0, newMem.Autorize.Client)
                                    MyParams.TriggerActions.Add(New TriggerActionInfo(newMem, TriggerAction.Edited, New Object() {False, True, False, False}))

                                    CheckLoginPrefix(newMem)

                                    UsersArray.Add(newMem)
                                    ' Money moves only when the share rounds to at least 0.01. For
                                    ' example, 0.01 over 4 identities gives 0.0025, which rounds
                                    ' to 0.00, so no transfer is made. Each of the paired credit
                                    ' and debit is described with the other client's login.
                                    If Math.Round(MoneyForMember, 2, MidpointRounding.AwayFromZero) >= CDbl(0.01) Then
                                        AddCash(newMem, MoneyForMember, 0, False, String.Format(Strings(1485), tmpUsr.Autorize.Login), , MC)
                                        AddCash(tmpUsr, -MoneyForMember, 0, False, String.Format(Strings(1485), newMem.Autorize.Login), , MC)
                                    End If
                                Next
                                ' Runs only after all identities are split. It pushes the original
                                ' through UpdateUserInREMOTE, logs it and queues a trigger, then
                                ' flags its recommendations to be recomputed.
                                UpdateUserInREMOTE(tmpUsr)
                                WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier), MC.GUID, tmpUsr.Autorize.ShortGUID, 0, tmpUsr.Autorize.Client)
                                MyParams.TriggerActions.Add(New TriggerActionInfo(tmpUsr, TriggerAction.Edited, New Object() {False, False, False, False}))
                                tmpUsr.Billing.NeedToUpdateRecomendations = True
                            End If
                        Next
Finish:
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' In this handler field 1 is the first client GUID, and that is the value echoed
                ' as the tag.
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Merges clients into one. Field 1 is the target and fields 2 onward are sources whose
    ''' identities and balance move to the target. RemoveClients and EditClient are both required.
    ''' </summary>
    Friend Sub Waiter_COMBINE_USERS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    If MC.CheckPermission(CashierPermission.RemoveClients) And MC.CheckPermission(CashierPermission.EditClient) Then
                        Dim ctx As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(1))
                        If IsNothing(ctx) = False Then
                            ' A HotSpot target merges nothing, but it still gets the edited log
                            ' and trigger after the loop. HotSpot sources are skipped one by one.
                            If ctx.Autorize.HotSpot = False Then
                                For i = 2 To MyCommand.Length - 1
                                    Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i))
                                    If IsNothing(tmpUsr) = False Then
                                        If tmpUsr.Autorize.HotSpot = False Then
                                            preClientEditedNetIdent_Trigger(tmpUsr)
                                            ' The loop runs down to index 0, so every identity
                                            ' leaves the source. The target receives them in
                                            ' reverse order because each one is appended.
                                            For li = tmpUsr.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                Dim Mem = tmpUsr.Autorize.IP_MAC(li)
                                                ' Tags each moved identity with the source client
                                                ' name so its origin stays visible; an existing
                                                ' comment such as "office" becomes "office
                                                ' (client2)".
                                                If Mem.Comment.Length > 0 Then
                                                    Mem.Comment &= " (" & tmpUsr.Autorize.Client & ")"
                                                Else
                                                    Mem.Comment = tmpUsr.Autorize.Client
                                                End If

                                                ' The identity is disposed and detached from the
                                                ' source before it is reparented.
                                                ' RefreshAddressLists then runs for it under the
                                                ' target.
                                                Mem.Dispose()
                                                tmpUsr.Autorize.IP_MAC.Remove(Mem)
                                                Mem.Parent = ctx
                                                ' Index 0 is the last one processed. Only that
                                                ' identity keeps the source's login and password,
                                                ' which DIVIDE_USERS reads back when splitting.
                                                If li = 0 Then
                                                    Mem.AdditionalCrendential.Login = tmpUsr.Autorize.Login
                                                    Mem.AdditionalCrendential.Pass = tmpUsr.Autorize.Pass
                                                End If

                                                ctx.Autorize.IP_MAC.Add(Mem)
                                                Mem.RefreshAddressLists(False)
                                            Next
                                            ' Dial-in only turns on for the target: any dial-in
                                            ' source enables it and sets DialInName to "any", and
                                            ' a source without dial-in leaves it as it was.
                                            If tmpUsr.Autorize.DialIn = True Then
                                                ctx.Autorize.DialIn = True
                                                ctx.Autorize.DialInName = "any"
                                            End If
                                            ' The source's full balance is credited to the target,
                                            ' with the source login in the description. The source
                                            ' is then logged as removed and queued with a
                                            ' three-flag Removed trigger.
                                            AddCash(ctx, tmpUsr.Billing.Money, 0, False, String.Format(Strings(1484), tmpUsr.Autorize.Login),, MC)

                                            WriteActionLog(InitiatorAction.ClientRemove, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier), MC.GUID, tmpUsr.Autorize.ShortGUID, 0, tmpUsr.Autorize.Client)
                                            MyParams.TriggerActions.Add(New TriggerActionInfo(tmpUsr, TriggerAction.Removed, {True, True, True}))
                                        End If

                                    End If
                                Next
                            End If
                            ' Runs once per command for the target, whether or not any source was
                            ' merged.
                            WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier), MC.GUID, ctx.Autorize.ShortGUID, 0, ctx.Autorize.Client)
                            MyParams.TriggerActions.Add(New TriggerActionInfo(ctx, TriggerAction.Edited, {False, False, False, False}))
                            ctx.Billing.NeedToUpdateRecomendations = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds one signed amount to each listed client's balance. Field 1 is the request tag, field 2
    ''' the amount and fields 3 onward the short GUIDs. EditMoneyStat is required.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_CASH_DIFF(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    If MC.CheckPermission(CashierPermission.EditMoneyStat) Then
                        ' The decimal separator is normalised before CSng. A command with only two
                        ' fields fails here and ends in the catch block.
                        Dim DIFF_CASH As Single = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        ' Success is acknowledged to every terminal type before any balance
                        ' changes. API_Engine terminals get only this reply: the loop below is
                        ' skipped for them, so their balances do not change.
                        WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 3 To MyCommand.Length - 1
                                Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i))
                                If IsNothing(tmpUsr) = False Then
                                    ' NoUpdateInRemote is held True only around SetCash.
                                    ' LastSendUsersStates is moved 30 seconds ahead, and a failure
                                    ' there is logged without stopping the balance change.
                                    tmpUsr.Billing.NoUpdateInRemote = True
                                    Try
                                        SVC_States_Thread_Obj.LastSendUsersStates = Now.AddSeconds(30)
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                    ' New balance is the current one plus the difference, e.g. 50
                                    ' with -12.5 gives 37.5.
                                    SetCash(tmpUsr, tmpUsr.Billing.Money + DIFF_CASH,, MC)
                                    tmpUsr.Billing.NoUpdateInRemote = False
                                End If
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), MC.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets balances to an absolute value. SetBallance is required.
    ''' </summary>
    Friend Sub Waiter_USERS_SET_CASH(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    If MC.CheckPermission(CashierPermission.SetBallance) Then
                        ' Normalises field 1 in place. For non-API terminals that field is the
                        ' amount.
                        MyCommand(1) = MyCommand(1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' Non-API layout: field 1 is the amount, 2 a flag, 3 text and 4 onward the
                        ' clients, with no reply. API layout: 1 is the tag, 2 the amount, 3 text
                        ' and 4 a single client. For API the flag is fixed to True and any later
                        ' fields are ignored.
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 4 To MyCommand.Length - 1
                                Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i))
                                If IsNothing(tmpUsr) = False Then
                                    SetCash(tmpUsr, CSng(MyCommand(1)), CBool(MyCommand(2)), MC, MyCommand(3))
                                End If
                            Next
                        Else
                            Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(4))
                            If IsNothing(tmpUsr) = False Then
                                SetCash(tmpUsr, CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), True, MC, MyCommand(3))
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), MC.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables clients, and needs more than three fields. Non-API layout: field 1 is
    ''' the new state, 2 the comment, 3 onward the clients. API layout: 1 is the tag, 2 the state, 3
    ''' the comment, 4 onward the clients.
    ''' </summary>
    Friend Sub Waiter_SET_USERS_STATE2(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 3 Then
                Dim MC = ConnectedTerminal.ParentCashier
                ' The state is parsed before the cashier is checked, so a bad value ends in the
                ' catch block.
                Dim newStateON As Boolean = CBool(If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(1), MyCommand(2)))
                Dim STS As Integer = CInt(Int(newStateON))
                ' For API the upper bound drops by one and the index reads i + 1, so both layouts
                ' reach the last field. For example, an API command of 6 fields loops i from 3 to
                ' 4 and reads fields 4 and 5.
                For i = 3 To MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0)
                    Dim UsrID As String = If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(i), MyCommand(i + 1))

                    ' Non-numeric IDs are skipped without any reply, even for API terminals.
                    If IsNumeric(UsrID) Then
                        Dim tmpUsr As User = FindIndexCore.FindUSRindexFromShortGUID(UsrID)
                        If IsNothing(tmpUsr) = False Then
                            ' With no cashier, found clients are left unchanged and nothing is
                            ' sent. The permission is checked per client, so an API terminal gets
                            ' one denial for each client.
                            If IsNothing(MC) = False Then
                                If MC.CheckPermission(CashierPermission.EnableDisableClient) Then
                                    ' Logged with the Cashier initiator for both terminal types.
                                    ' STS is the numeric form of the new state.
                                    WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Cashier, MC.GUID, tmpUsr.Autorize.ShortGUID, STS, tmpUsr.Autorize.Client)
                                    tmpUsr.Autorize.ChangeEnabledParentGUID = MC.GUID
                                    tmpUsr.Autorize.EnabledComment = If(ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(2), MyCommand(3))
                                    tmpUsr.Autorize.Enabled = newStateON
                                    ' Status is recomputed after Enabled changes, so it reflects
                                    ' the new state. Element 0 goes to StatusON2 and element 1 to
                                    ' StatusON, and ProcessStopDate runs afterwards.
                                    Dim ns = GetUserStatusON_NEW(tmpUsr, Now, True)
                                    tmpUsr.Billing.StatusON2 = ns(0)
                                    tmpUsr.Billing.StatusON = ns(1)
                                    ProcessStopDate(tmpUsr, Now)
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        ' One reply is sent per client, each with the same tag.
                                        WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                    End If
                                Else
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), MC.CashierLogin))
                                    End If
                                End If
                            End If

                        Else
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                            End If
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds days to clients, reading the command in records of seven fields. ChangeBallance is
    ''' required.
    ''' </summary>
    Friend Sub Waiter_USERS_ADD_DAYS(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    If MC.CheckPermission(CashierPermission.ChangeBallance) Then
                        Dim skip As Boolean
                        ' Records start at fields 1, 8, 15 and so on. A non-API record is: client,
                        ' amount, three flags, text, flag. For API, field 1 is the tag and every
                        ' record field moves one later. For example, one non-API record has 8
                        ' fields, and the loop from 1 to 6 runs once.
                        For i = 1 To MyCommand.Length - 2 Step 7
                            ' Separator fix in place on field i + 1. For non-API that field is the
                            ' amount; for API it is the client GUID, fixed before the lookup.
                            MyCommand(i + 1) = MyCommand(i + 1).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            Dim tmpUsr As User = If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i + 1)), FindIndexCore.FindUSRindexFromShortGUID(MyCommand(i)))

                            If IsNothing(tmpUsr) = False Then
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' skip starts False and is passed in three argument positions.
                                    AddDays(tmpUsr, CSng(MyCommand(i + 2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(i + 3)), CBool(MyCommand(i + 4)), CBool(MyCommand(i + 5)), skip, skip, skip, MyCommand(i + 6), MC, CBool(MyCommand(i + 7)))

                                    ' One reply is sent per record, each with the same tag.
                                    WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                Else
                                    AddDays(tmpUsr, CSng(MyCommand(i + 1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(i + 2)), CBool(MyCommand(i + 3)), CBool(MyCommand(i + 4)), skip, skip, skip, MyCommand(i + 5), MC, CBool(MyCommand(i + 6)))
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                                End If
                            End If

                        Next

                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), MC.CashierLogin))
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Disables one service for a client. The layout, the checks and the replies differ between
    ''' non-API and API terminals.
    ''' </summary>
    Friend Sub Waiter_STOP_SERVICE(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Try
            If MyCommand.Length > 1 Then
                Dim MC = ConnectedTerminal.ParentCashier
                If IsNothing(MC) = False Then
                    ' Non-API layout: field 1 is a numeric request id, 2 the service GUID, 3 the
                    ' client and 4 a flag. A denied permission sends no reply.
                    If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If MC.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim result As Boolean = False
                            ' Duplicate filter: an id already in LastGuids, or a non-numeric id,
                            ' leaves result False, so nothing happens and nothing is sent. Past
                            ' 10000 entries the oldest 1000 are dropped before the add; for
                            ' example, 10001 entries become 9001 and then 9002.
                            If IsNumeric(MyCommand(1)) Then
                                result = MC.LastGuids.IndexOf(CLng(MyCommand(1))) < 0
                                If MC.LastGuids.Count > 10000 Then
                                    MC.LastGuids.RemoveRange(0, 1000)
                                End If
                            End If
                            If result Then
                                ' The id is recorded before the client lookup, so a retry with the
                                ' same id is ignored even if this attempt found no client. The
                                ' acknowledgement is sent either way.
                                MC.LastGuids.Add(CLng(MyCommand(1)))
                                Dim ClientIndx As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(3))
                                If IsNothing(ClientIndx) = False Then
                                    ProcessServiceDisable(FindIndexCore.FindServiceIndexFromGUID(MyCommand(2)), ClientIndx, CBool(MyCommand(4)), True, InitiatorType.Cashier, MC.GUID)
                                End If
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                            End If
                        End If
                    Else
                        ' API layout: field 1 is the tag, 2 the client and 3 the service GUID. The
                        ' service must be among the client's current services.
                        If MC.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim ClientIndx As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2))
                            If IsNothing(ClientIndx) = False Then
                                Dim ServiceGUID As Long = CLng(MyCommand(3))
                                ' Scans from the end and disables only the first match it finds,
                                ' with the flag fixed to False. GoTo Finish then skips the
                                ' not-used reply.
                                For i = ClientIndx.Billing.CurServices.Count - 1 To 0 Step -1
                                    If ClientIndx.Billing.CurServices(i).DstGUID = ServiceGUID Then
                                        ProcessServiceDisable(FindIndexCore.FindServiceIndexFromGUID(ServiceGUID), ClientIndx, False, True, InitiatorType.CashierAPI, MC.GUID)
                                        WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & True)
                                        GoTo Finish
                                    End If
                                Next
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Service not use by client!")
Finish:
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!")
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), MC.CashierLogin))
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace)
            End If
        End Try
    End Sub


End Module
End Namespace
