Namespace ZentaLia
Partial Module ServiceBG_Core
#Region "Waiter Command"

    Friend Sub Service_SET_USER_FILES(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 3 Then
                ' When CheckWaiter fails, the command is answered as successful without applying
                ' any change.
                If Not CheckWaiter(MyCommand(1), CIND) Then
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    Exit Sub
                End If

                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim TMPUser As User = Nothing
                        ' A non-numeric client id makes CLng throw, which goes to the Catch and
                        ' sends the message and stack trace back.
                        TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                        If Not IsNothing(TMPUser) Then
                            ' The list is cleared first, so the file list in MyCommand(3) replaces
                            ' the old files instead of merging with them.
                            TMPUser.PersonalInfo.UserFiles.Clear()
                            AddFilesToObj(TMPUser.PersonalInfo.UserFiles, MyCommand(3))
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, TMPUser.Autorize.ShortGUID, 0, TMPUser.Autorize.Client, "", "")

                            ' The success reply goes out before the remote update, so the terminal
                            ' does not wait on it.
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                            UpdateUserInREMOTE(TMPUser, Nothing, -1)
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Unlike the other handlers, this Catch replies whatever the connection type is.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_LOGIN(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            'Waiter LOgin
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim TMPUser As User
                        TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                        If IsNothing(TMPUser) Then
                            ' Login changes also reach removed clients when no active client
                            ' matches.
                            TMPUser = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(2)))
                        End If
                        If Not IsNothing(TMPUser) Then
                            Try
                                ' Runs before any login field changes, so it sees the client's
                                ' previous login.
                                preClientEditedNetIdent_Trigger(TMPUser)

                                ' Field layout: 1 is the waiter id, 2 is the client short GUID, 3
                                ' is the new login and 4 selects the account. ClientNUM 0 is the
                                ' main account.
                                Dim ClientNUM As Integer = FindAccIndex2(TMPUser, MyCommand(4))
                                If ClientNUM > -1 Then
                                    For iii As Integer = UsersArray.Count - 1 To 0 Step -1
                                        If Not TMPUser.Autorize.ShortGUID = UsersArray(iii).Autorize.ShortGUID Then
                                            If FindUSRindex2_2(TMPUser, MyCommand(3)) > -1 Then
                                                Dim ACM As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format("Client with login '{0}' already exist!", MyCommand(3)), ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1, False)
                                                ' Rejections in this handler are queued on CMD_Stack
                                                ' as waiter actions, not sent directly like the
                                                ' success reply.
                                                If Not IsNothing(ACM) Then ConnectedTerminal.CMD_Stack.Add(ACM)
                                                Exit Try
                                            End If
                                        Else
                                            Dim LoginList As New List(Of String)
                                            ' The main login is compared only when another account
                                            ' is being renamed. The account being renamed is never
                                            ' compared with itself, so re-sending its current
                                            ' login is accepted.
                                            If ClientNUM <> 0 Then LoginList.Add(TMPUser.Autorize.Login)
                                            ' Starts at 1 because slot 0 is represented by the
                                            ' main login added above.
                                            For CLNT As Integer = 1 To TMPUser.Autorize.IP_MAC.Count - 1
                                                If CLNT <> ClientNUM Then
                                                    If TMPUser.Autorize.IP_MAC(CLNT).AdditionalCrendential.Login.Length > 0 Then
                                                        LoginList.Add(TMPUser.Autorize.IP_MAC(CLNT).AdditionalCrendential.Login)
                                                    Else
                                                        LoginList.Add("923jofc092jrdfm9243fm24msi4fd")
                                                    End If
                                                End If
                                            Next
                                            If LoginList.IndexOf(MyCommand(3)) > -1 Then
                                                Dim ACM As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format("Client with login {0} already exist!", MyCommand(3)), ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1, False)
                                                If Not IsNothing(ACM) Then ConnectedTerminal.CMD_Stack.Add(ACM)
                                                Exit Try
                                            End If
                                        End If
                                    Next
                                    TMPUser.Autorize.IP_MAC(ClientNUM).AdditionalCrendential.Login = MyCommand(3)
                                    ' For the main account the login is stored twice, on IP_MAC(0)
                                    ' and on Autorize.Login.
                                    If ClientNUM = 0 Then TMPUser.Autorize.Login = MyCommand(3)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, TMPUser.Autorize.ShortGUID, ClientNUM, TMPUser.Autorize.Client, "", "")
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    Dim ACM As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown parameter!", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1, False)
                                    If Not IsNothing(ACM) Then ConnectedTerminal.CMD_Stack.Add(ACM)
                                End If
                            Catch ex As Exception
                                ' This path replies but does not call ErrorToLog, so failures
                                ' after the client is found are not logged.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
                            End Try

                            ' These triggers are queued on every path that found a client,
                            ' including rejected logins and exceptions, because Exit Try only
                            ' leaves the inner Try.
                            MyParams.TriggerActions.Add(New TriggerActionInfo(TMPUser, TriggerAction.NetIdent))
                            MyParams.TriggerActions.Add(New TriggerActionInfo(TMPUser, TriggerAction.Edited, {False, False, False, False}))
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                        End If
                    Else
                        ' Strings(1125) is the refusal text, formatted with the cashier's login.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_RENEW_MAC(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Only terminal connections get here. Each field from 1 on is a client
                        ' short GUID, and unknown ids are skipped silently.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For iii As Integer = 1 To MyCommand.Length - 1
                                Dim TMPUser As User
                                TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                If Not IsNothing(TMPUser) Then
                                    WriteActionLog(InitiatorAction.CashierEdit, InitiatorType.Cashier, CIND.GUID, TMPUser.Autorize.ShortGUID, 0, TMPUser.Autorize.Client, "", "")
                                    ' Only a flag is set here. The actual sync happens wherever
                                    ' SyncMacAndIP is read.
                                    TMPUser.Billing.SyncMacAndIP = True

                                End If
                            Next
                        End If
                    Else
                        ' Only API connections get a refusal reply, but API requests never reach
                        ' the work branch above. Terminals get no reply at all.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_RESET_PREPAY(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        ' Same layout as RENEW_MAC: terminals only, client ids from field 1,
                        ' unknown ids skipped. Only the client-wide block is lifted; per-service
                        ' blocks stay.
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For iii As Integer = 1 To MyCommand.Length - 1
                                Dim TMPUser As User
                                TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                If Not IsNothing(TMPUser) Then
                                    TMPUser.Billing.BlockedWithNoMoney = False
                                End If
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_RESET_SERVICE_PREPAY(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                            ' Field 1 is the service GUID and clients follow from field 2. If the
                            ' service is unknown, nothing changes.
                            Dim TMPService As CustomServiceInfo = FindServiceIndexFromGUID(CLng(MyCommand(1)))

                            If Not IsNothing(TMPService) Then
                                For iii As Integer = 2 To MyCommand.Length - 1
                                    Dim TMPUser As User
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                    If Not IsNothing(TMPUser) Then
                                        ' Clients that do not have this service are skipped.
                                        Dim TMPSRVC As CurServiceInfo = FindServiceHandlerFromGUID(TMPUser, TMPService.GUID)
                                        If Not IsNothing(TMPSRVC) Then
                                            TMPSRVC.BlockedWithNoMoney = False
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_USERS_ADD_DAYS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            Try
                If MyCommand.Length > 1 Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If Not CheckWaiter(MyCommand(1), CIND) Then
                            ' This handler sends a prebuilt ChrW(1)-joined string with Nothing
                            ' arguments, while the other handlers pass an argument array.
                            SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), Nothing)
                            Exit Sub
                        End If
                    End If

                    If Not IsNothing(CIND) Then
                        If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                            ' Each record is 8 fields wide. In API mode MyCommand(1) is the waiter
                            ' id and the record's fields start one position later than for
                            ' terminals.
                            For iii As Integer = 1 To MyCommand.Length - 2 Step 8
                                ' This rewrites the decimal separator in field iii+1 before
                                ' anything reads it. For terminals that field is the day count;
                                ' for API it is the client id.
                                MyCommand((iii + 1)) = MyCommand((iii + 1)).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                Dim TMPUser As User
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii + 1)), 0, Nothing, -1)
                                Else
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                End If
                                If Not IsNothing(TMPUser) Then
                                    Dim OutPayID As Boolean
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        ' Days are a Single, so fractional days pass through.
                                        ' OutPayID receives all three output arguments, so only
                                        ' the last value written survives.
                                        AddDays(TMPUser, CSng(MyCommand(iii + 2).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(iii + 3)), CBool(MyCommand(iii + 4)), CBool(MyCommand(iii + 5)), OutPayID, OutPayID, OutPayID, MyCommand(iii + 6), CIND, CBool(MyCommand(iii + 7)))
                                        ' API callers get one WAITER reply per record, so a
                                        ' command with several records produces several replies
                                        ' under the same waiter id.
                                        SBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), Nothing)
                                    Else
                                        AddDays(TMPUser, CSng(MyCommand(iii + 1).Replace(BadDecimalSeparator, GoodDecimalSeparator)), CBool(MyCommand(iii + 2)), CBool(MyCommand(iii + 3)), CBool(MyCommand(iii + 4)), OutPayID, OutPayID, OutPayID, MyCommand(iii + 5), CIND, CBool(MyCommand(iii + 6)))
                                    End If
                                Else
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!", Nothing)
                                End If
                            Next
                        Else
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), CIND.CashierLogin), Nothing)
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, Nothing)
            End Try
        Catch ex As Exception
            ' The outer Catch only sees failures raised inside the inner Catch, such as the reply
            ' Send itself.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_USERS_DISCONNECT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        For iii As Integer = 1 To MyCommand.Length - 1
                            ' Non-numeric fields are skipped, which lets the API waiter id field
                            ' pass in position 1.
                            If IsNumeric(MyCommand(iii)) Then
                                Dim TMPUser As User
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    ' In API mode the client id is read one position after the
                                    ' loop index, just after the waiter id.
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii + 1)), 0, Nothing, -1)
                                Else
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                End If
                                If Not IsNothing(TMPUser) Then
                                    UserDisconnect(TMPUser, InitiatorType.Cashier, CIND.GUID)
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Else
                                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                                End If
                            End If
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_USERS_STATE2(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            ' The work runs on its own thread. This Try only covers creating and starting it, and
            ' it does no permission check and does not pass CIND.
            Dim BG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim BGr As New Threading.Thread(AddressOf BG.Go)
            BGr.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_REMOVE_REMOVED_USER(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then

                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        For iii As Integer = 1 To MyCommand.Length - 1
                            Dim TMPUser As User
                            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                ' Removed clients are looked up first and active clients second,
                                ' so an active client's id is also permanently deleted here, not
                                ' only a removed one.
                                TMPUser = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(iii + 1)))
                            Else
                                TMPUser = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(iii)))
                            End If
                            If IsNothing(TMPUser) Then
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii + 1)), 0, Nothing, -1)
                                Else
                                    TMPUser = FindUSRindexFromShortGUID(CLng(MyCommand(iii)), 0, Nothing, -1)
                                End If
                            End If
                            If Not IsNothing(TMPUser) Then
                                ' The row delete is only queued. The in-memory lists are changed
                                ' right away, before the SQL runs.
                                AddToSQLStack("DELETE from `users_list` WHERE `shortguid`=" & TMPUser.Autorize.ShortGUID & ";", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                RemovedUsers.Remove(TMPUser)
                                ' The client is removed from both lists, whichever one it was
                                ' found in.
                                UsersArray.Remove(TMPUser)

                                DeInitDeletedSearchUser(TMPUser)

                                NeedToRemove_Users.Add(TMPUser.Autorize.ShortGUID)
                                InitFee(TMPUser, 101)
                                Dim InitType As InitiatorType
                                ' The numeric InitiatorType values differ for API and terminal
                                ' callers. The other handlers use named members instead.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then InitType = 4 Else InitType = 1
                                WriteActionLog(InitiatorAction.ClientPermanentlyDeleted, InitType, CIND.GUID, TMPUser.Autorize.ShortGUID, 0, TMPUser.Autorize.Client, "", "")

                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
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
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub



#End Region


End Module
End Namespace
