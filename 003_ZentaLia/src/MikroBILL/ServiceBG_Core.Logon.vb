Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_Logon(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ConnectedTerminal.PingTime = (Now - ConnectedTerminal.HelloTime).TotalMilliseconds
            If MyCommand.Length > 2 Then
                Dim Result As Integer
                Dim PreparedLogon As Boolean = False
                If MyParams.UseQiwiBox Then
                    If MyCommand.Length > 3 Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            If IsNumeric(MyCommand(3)) Then
                                If MyCommand(1) = "QiwiBOX_Adm_s-user" And MyCommand(2) = "<QIWIBOX_ADMIN_PASSWORD>" And CDbl(MyCommand(3)) = MyParams.QiwiBox_ID Then
                                    Dim DevsList As New System.Text.StringBuilder
                                    For i = 0 To MyParams.Activation.DevLayout.Count - 1
                                        DevsList.Append(MyParams.Activation.DevLayout(i).ID & "||" & MyParams.Activation.DevLayout(i).CleanID & "||True||" & MyParams.Activation.DevLayout(i).Name & "||" & Int(MyParams.Activation.DevLayout(i).ID.ToUpper = DevEngine.AutorizedID.ToUpper) & "||" & Int(MyParams.Activation.NoProblemPayEngine) & Int(MyParams.Activation.NoProblemMikroEXPORT) & "||" & Int(MyParams.Activation.NoProblemSoft) & "**")
                                    Next
                                    SBG.Send(ConnectedTerminal, "DEV_INFO", DevsList.ToString.TrimEnd("*"c))
                                    SBG.Send(ConnectedTerminal, "BAD_LOGIN", Nothing)
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
                If MyCommand.Length > 3 Then
                    If MyCommand(3) = "API_Engine" Then
                        ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine
                    Else
                        ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE
                    End If
                Else
                    ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE
                End If



                Result = -1
                For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                    Dim C As Settings.CashierInfo = MyParams.CashiersList(i)
                    If C.CashierLogin = MyCommand(1) And C.Enabled Then
                        If C.CashierPassword = MyCommand(2) Then
                            If C.UseMikroREMOTE Or (C.UseAPI_Engine And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                                If Not C.UseAPI_Engine And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    Exit For
                                End If
                                With ConnectedTerminal.Tclient
                                    Dim SenderIP = .Client.RemoteEndPoint.ToString.Split(":")(0).Trim
                                    If C.AvailableFrom.Length < 7 Then GoTo 4
                                    Dim SenderIP_L = ConvertIPtoINT2(SenderIP)
                                    Try
                                        Dim AvailableFrom As New List(Of Long)
                                        For Each s In C.AvailableFrom.Split(","c)
                                            s = s.Trim
                                            Dim tmp = GetIpList3(s)
                                            AvailableFrom.AddRange(tmp)
                                        Next
                                        If AvailableFrom.Count = 0 Then GoTo 4
                                        For Each a In AvailableFrom
                                            If a = 0 Then Continue For
                                            If SenderIP_L = a Then GoTo 4
                                        Next
                                        SBG.Send(ConnectedTerminal, "BAD_LOGON_IP", SenderIP)
                                        Exit Sub
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                        SBG.Send(ConnectedTerminal, "BAD_LOGON_IP", SenderIP)
                                        Exit Sub
                                    End Try
4:
                                    Try
                                        Dim DayOfWeekIND As Integer = Now.DayOfWeek - 1
                                        If DayOfWeekIND < 0 Then DayOfWeekIND = 6
                                        If C.Access.GetLength(0) > DayOfWeekIND And C.Access.GetLength(1) > Now.Hour Then
                                            If C.Access(DayOfWeekIND, Now.Hour) = False Then
                                                SBG.Send(ConnectedTerminal, "BAD_TIME_TO_CONNECT", Nothing)
                                                Exit Sub
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try

                                    If MyParams.SaveChangeOnOfflineStatus Then AddToSQLStack("INSERT INTO `logons` (`user_id`, `user_type`, `actiondate`, `ip`,`state`,`result`) VALUES (" & C.GUID & ",1," & DateToUNIXtime(Now) & ",'" & SenderIP & "',1,1);", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)


                                    ConnectedTerminal.ParentCashierGUID = C.GUID
                                    Dim StartTime As Date = Now
                                    If ConnectDBerrorOnReadUsers.Length = 0 Then SBG.SendInit(ConnectedTerminal, True, C)
                                    Dim Delta As Single = (Now - StartTime).TotalSeconds
                                    If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And ConnectDBerrorOnReadUsers.Length = 0 Then
                                        SBG.SendActivationInfo(ConnectedTerminal)
                                        SBG.Send(ConnectedTerminal, "COLUMNS_LIST", C.InitialColumnsParams)
                                        If NO_ALERTS Then SBG.Send(ConnectedTerminal, "NO_ALERTS")
                                    End If
                                    If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And ConnectDBerrorOnReadUsers.Length = 0 Then
                                        Dim Prc1 As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                                        Dim th1 As New Thread(AddressOf Prc1.ProcessUsersStatesExt)
                                        Core_Unix.WinSetApartmentState(th1, ApartmentState.STA)
                                        th1.Priority = ThreadPriority.Highest
                                        th1.Start()
                                    End If
                                    If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine And ConnectDBerrorOnReadUsers.Length = 0 Then
                                        If Not IsNothing(CIND) Then
                                            If CIND.CheckPermission(CashierPermission.Administration) Then
                                                NeedToShoowLicense = DevEngine.IntNeedToShoowLicense
                                                If NeedToShoowLicense Then
                                                    If MyParams.Activation.BlockedAutirizedID <> DevEngine.AutorizedID.ToUpper Then
                                                        SBG.Send(ConnectedTerminal, "SHOW_LIC", MyParams.Activation.ETALON_USR_LIM)
                                                        SendLicImg = False
                                                        DevEngine.IntNeedToShoowLicense = False
                                                    End If
                                                End If
                                                If Not MyParams.AnonymStat_Alert Then
                                                    SBG.Send(ConnectedTerminal, "OFFER_ANON_STAT")
                                                    MyParams.AnonymStat_Alert = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    Result = 0
                                    GoTo 6
                                End With
                            Else
                                If Not C.UseMikroREMOTE Then
                                    Result = 2
                                End If
                            End If
                        Else
                            If MyParams.SaveChangeOnOfflineStatus Then
                                Dim SenderIP = ConnectedTerminal.Tclient.Client.RemoteEndPoint.ToString.Split(":")(0).Trim
                                AddToSQLStack("INSERT INTO `logons` (`user_id`, `user_type`, `actiondate`, `ip`,`state`,`result`) VALUES (" & C.GUID & ",1," & DateToUNIXtime(Now) & ",'" & SenderIP & "',0,0);", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                    ElseIf Not C.Enabled And C.CashierLogin = MyCommand(1) And C.CashierPassword = MyCommand(2) Then
                        Result = 1
                    End If
                Next
GoOut:
                PreparedLogon = True
                SBG.Send(ConnectedTerminal, "BAD_LOGIN" & ChrW(1) & Result, Nothing)
6:
                If MyParams.CashiersPreemptiveAuthorization AndAlso Not PreparedLogon Then
                    SyncLock ConnectedTerminals
                        'Раздаем команду на отключение
                        For i = ConnectedTerminals.Count - 1 To 0 Step -1
                            With ConnectedTerminals(i)
                                If .ParentCashierGUID = ConnectedTerminal.ParentCashierGUID AndAlso .TerminalGUID <> ConnectedTerminal.TerminalGUID AndAlso .ConnectionType = ConnectedTerminal.ConnectionType Then
                                    Dim M = New Settings.ConnectedTerminalInfo.ActionCommand("KICK" & ChrW(1) & 1 & ChrW(1) & ConnectedTerminal.IP, Settings.ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Unknown, -1, False)
                                    If Not IsNothing(M) Then .CMD_Stack.Add(M)
                                End If
                            End With
                        Next
                    End SyncLock
                End If
                If Not PreparedLogon Then
                    ConnectedTerminal.NewMode = ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE Or ConnectedTerminal.ForceNewMode
                    If ConnectDBerrorOnReadUsers.Length = 0 Then
7:
                        If Not MyParams.Initialized Or NowBackupRestoring Then SBG.Send(ConnectedTerminal, "INIT_STATUS" & ChrW(1) & 0 & ChrW(1) & "", Nothing)
                        SBG.Send(ConnectedTerminal, "USERS_TOTAL" & ChrW(1) & UsersArray.Count, Nothing)
                        If NowUpdateToponyms Then SBG.Send(ConnectedTerminal, "ALERT_GOOD", "#STRINGS_1276#", 1)
                    Else
                        If MyParams.ReadedDBUsers Then
                            ConnectDBerrorOnReadUsers = ""
                            GoTo 7
                        Else
                            SBG.SendPermissions(ConnectedTerminal)
                            SBG.Send(ConnectedTerminal, "INIT_STATUS" & ChrW(1) & 1 & ChrW(1) & ConnectDBerrorOnReadUsers, Nothing)
                        End If
                    End If
                End If
            Else : GoTo GoOut
            End If
            Dim r = ""
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_REMOVE_USER(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.RemoveClients) Then
                        ' An API client's command ends with an empty field.
                        For i = 2 To MyCommand.Length - 1 - If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, 1, 0)
                            Dim UID As Long = CLng(MyCommand(i))
                            Dim ResultU As User = FindUSRindexFromShortGUID(UID, 0, Nothing, -1)
                            If Not IsNothing(ResultU) Then
                                ResultU.Billing.Tarif.UsersFromTarif.Remove(ResultU)
                                RemovedUsers.Add(ResultU)
                                UsersArray.Remove(ResultU)
                                NeedToRemove_Users.Add(ResultU.Autorize.ShortGUID)
                                ResultU.Billing.RemovedDate = Now
                                ' Kept as the add is: his row becomes a removed client's at once.
                                UpdateUserInDB(ResultU, False, Nothing, False, True)
                                Dim IT As InitiatorType = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API_Engine, InitiatorType.Cashier)
                                WriteActionLog(InitiatorAction.ClientRemove, IT, CIND.GUID, ResultU.Autorize.ShortGUID, 0, ResultU.Autorize.Client, "", "")
                                MyParams.TriggerActions.Add(New Settings.TriggerActionInfo(ResultU, Settings.TriggerAction.Removed, New Object() {False, False, False}))
                                If ResultU.Billing.MasterGUID > 0 Then
                                    Dim FM = FindMasterFromGUID(ResultU.Billing.MasterGUID)
                                    If Not IsNothing(FM) Then FM.CreateLinkedUser = False
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!") : Continue For
                            End If

                            SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                        Next
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    Friend Sub Service_COMBINE_USERS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim Prc1 As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim th1 As New Thread(AddressOf Prc1.Go)
            th1.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    Friend Sub Service_DIVIDE_USERS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim Prc1 As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim th1 As New Thread(AddressOf Prc1.Go)
            th1.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    Friend Sub Service_RESEND_AUTO_SMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Try
                If MyCommand.Length > 1 Then
                    If Not IsNothing(CIND) Then
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            For i = 1 To MyCommand.Length - 1
                                Dim UID As Long = CLng(MyCommand(i))
                                Dim ResultU As User = FindUSRindexFromShortGUID(UID, 0, Nothing, -1)
                                If Not IsNothing(ResultU) Then
                                    WriteActionLog(InitiatorAction.ResendAutoSMS, InitiatorType.Cashier, CIND.GUID, ResultU.Autorize.ShortGUID, 0, ResultU.Autorize.Client, "", "")
                                    ResultU.Billing.SMSFirstSend_ByDays = False
                                    ResultU.Billing.SMSSecondSend_ByDays = False
                                    ResultU.Billing.SMSFirstSend_ByMoney = False
                                    ResultU.Billing.SMSSecondSend_ByMoney = False
                                End If
                            Next
                        Else
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
End Module
End Namespace
