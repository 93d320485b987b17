Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports System.Net.Sockets
Imports System.IO.Compression
Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_MAC(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                        For Val As Integer = 1 To MyCommand.Length - 2 Step 3
                            Dim USRInd As User
                            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                USRInd = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            Else
                                USRInd = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                            End If

                            If Not IsNothing(USRInd) Then ' перевірка на наявність обєкту у базі
                                preClientEditedNetIdent_Trigger(USRInd)
                                If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                    Dim i As Integer = FindIndexCore.FindAccIndex2(USRInd, CInt(MyCommand(Val + 3)))
                                    If (i > -1) Then
                                        USRInd.Autorize.IP_MAC(i).MAC = MyCommand(Val + 2)
                                        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USRInd.Autorize.ShortGUID, USRInd.Autorize.IP_MAC(i).Acc_index, USRInd.Autorize.Client)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                    Else
                                        Dim ACMDE As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                        If Not IsNothing(ACMDE) Then ConnectedTerminal.CMD_Stack.Add(ACMDE)
                                    End If
                                Else
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, USRInd.Autorize.ShortGUID, USRInd.Autorize.IP_MAC(MyCommand(Val + 2)).Acc_index, USRInd.Autorize.Client)
                                    USRInd.Autorize.IP_MAC(MyCommand(Val + 2)).MAC = MyCommand(Val + 1)
                                End If
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USRInd, Settings.TriggerAction.NetIdent, Nothing))
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USRInd, Settings.TriggerAction.Edited, {False, False, False, False}))
                            Else
                                If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_IP(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                        For Val As Integer = 1 To MyCommand.Length - 3 Step 3
                            Dim USRInd As User
                            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                USRInd = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            Else
                                USRInd = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                            End If

                            If Not IsNothing(USRInd) Then ' перевірка на наявність обєкту у базі
                                If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                    preClientEditedNetIdent_Trigger(USRInd)
                                    Dim i As Integer = FindIndexCore.FindAccIndex2(USRInd, CInt(MyCommand(Val + 3)))
                                    If (i > -1) Then
                                        USRInd.Autorize.IP_MAC(i).IP = MyCommand(Val + 2)
                                    Else
                                        Dim ACMDE As New Settings.ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & Chr(1) & MyCommand(1) & Chr(1) & "Unknown parameter!", Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1)
                                        If Not IsNothing(ACMDE) Then ConnectedTerminal.CMD_Stack.Add(ACMDE)
                                    End If
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, USRInd.Autorize.ShortGUID, i, USRInd.Autorize.Client)
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Else
                                    USRInd.Autorize.IP_MAC(MyCommand(Val + 2)).IP = MyCommand(Val + 1)
                                    WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, USRInd.Autorize.ShortGUID, USRInd.Autorize.IP_MAC(MyCommand(Val + 2)).Acc_index, USRInd.Autorize.Client)
                                End If
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USRInd, Settings.TriggerAction.NetIdent, Nothing))
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(USRInd, Settings.TriggerAction.Edited, {False, False, False, False}))
                            Else
                                If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_GET_REMOVED_USERS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.RemoveClients) = True Then
                    If ConnectedTerminal.ActiveActions.IndexOf(TerminalActiveActionsInfo.RemovedUsersList) < 0 Then
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim T As New Thread(AddressOf WB.GetRemovedUsers)
                        T.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_RESTORE_REMOVED_USER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) = True Then
                        For Val As Integer = 1 To MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0)

                            Dim USRInd As User
                            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                USRInd = FindIndexCore.FindRemovedUSRindexFromShortGUID(CLng(MyCommand(Val + 1)))
                            Else
                                USRInd = FindIndexCore.FindRemovedUSRindexFromShortGUID(CLng(MyCommand(Val)))
                            End If

                            Dim USRL As User = Nothing
                            Dim USRC As User = Nothing
                            If Not IsNothing(USRInd) Then
                                USRL = FindIndexCore.FindUSRindex2(USRInd.Autorize.Login) ' пошук стата з іменем та паролем 
                                If IsNothing(USRL) Then USRC = FindIndexCore.FindUSRindex(USRInd.Autorize.Client) ' пошук стата з іменем

                                If IsNothing(USRL) And IsNothing(USRC) Then ' Перевірка на можливість додавання юзера 
                                    USRInd.Billing.LastProcessSubscriptionFee = Now
                                    USRInd.Billing.RemovedDate = Date.MaxValue
                                    USRInd.Billing.RemovedDate = Date.MaxValue
                                    UsersArray.Add(USRInd)
                                    If FULL_LOG Then FullLog("[DBG] AddNewUsr: " & JsonConversionExtensions.GetStackTrace())
                                    InitUser(USRInd, True, False, ConnectedTerminal)
                                    InitFee(USRInd, FeesType.AddedManualy)
                                    RemovedUsers.Remove(USRInd)
                                    AddToSQLStack("UPDATE `users_list` SET `user_type` = 1 WHERE `shortguid` = " & USRInd.Autorize.ShortGUID & ";" & NewLineConst)
                                    Dim i As InitiatorType = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.CashierAPI, InitiatorType.Cashier)
                                    WriteActionLog(InitiatorAction.ClientRestored, i, CIND.GUID, USRInd.Autorize.ShortGUID, 0, USRInd.Autorize.Client)
                                    MyParams.RefreshClientsLanBuffer = True
                                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                ElseIf Not IsNothing(USRL) Then
                                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(String.Format("Client with login '{0}' already exist!", USRInd.Autorize.Login), "IP")})
                                ElseIf Not IsNothing(USRC) Then
                                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(String.Format("Client with name '{0}' already exist!", USRInd.Autorize.Client), "IP")})
                                End If
                            Else
                                If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                            End If
                        Next
                    Else
                        If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_SET_USERS_STATE(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                Dim NewState As Boolean = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, CBool(MyCommand(2)), CBool(MyCommand(1))) ' зчитування з команди нового стану картки
                Dim Events As Integer = CInt(Int(NewState))
                For Val As Integer = 2 To MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0)
                    Dim Com As String = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(Val + 1), MyCommand(Val))
                    If (IsNumeric(Com)) Then ' отримали номер картки
                        Dim USRInd As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(Com))
                        If Not IsNothing(USRInd) Then
                            If Not IsNothing(CIND) Then
                                If CIND.CheckPermission(CashierPermission.EnableDisableClient) = True Then
                                    WriteActionLog(InitiatorAction.ClientEnableOrDisable, InitiatorType.Cashier, CIND.GUID, USRInd.Autorize.ShortGUID, Events, USRInd.Autorize.Client)
                                    USRInd.Autorize.ChangeEnabledParentGUID = CIND.GUID
                                    USRInd.Autorize.Enabled = NewState ' зміна стану картки
                                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                Else
                                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                                End If
                            End If
                        Else
                            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Client not found!"})
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_RECALCULATE_CASH(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) = True Then
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim T As New Thread(AddressOf WB.Go)
                        T.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_USERS_SET_CASH(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ChangeBallance) = True Then
                    Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand)
                    Dim T As New Thread(AddressOf WB.Go)
                    T.Start()
                Else
                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_USERS_SET_CASH_DIFF(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ChangeBallance) = True Then
                    Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand)
                    Dim T As New Thread(AddressOf WB.Go)
                    T.Start()
                Else
                    If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_USERS_ADD_CASH(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ChangeBallance) = True Then
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand)
                        Dim T As New Thread(AddressOf WB.Go)
                        T.Start()
                    Else
                        If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
