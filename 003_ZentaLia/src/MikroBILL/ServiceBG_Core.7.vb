Imports MikroBILL.Core_Base

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Handles a save request from a terminal. The request is dropped without any reply if CIND is
    ''' Nothing or lacks Administration. The strings are converted to each setting's type as they
    ''' are assigned, and a conversion failure jumps to the Catch. Settings assigned before the
    ''' failing index stay changed in memory, but WriteWEBConfig and the sync flag are skipped.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_CARDS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .CardClientsIP = MyCommand(1)
                        .CardClientsPPP = MyCommand(2)
                        .TarifForUsersCreatedWithCard = MyCommand(3)
                        .GroupForUsersCreatedWithCard = MyCommand(4)
                        .GetClientsMAC = MyCommand(5)
                        .Card_RegistrOnlyDirectLink = MyCommand(6)
                        .Card_RegistrFullData = MyCommand(7)
                        .Card_RegistrShowOferta = MyCommand(8)
                        ' The config is written before the sync flag is raised, so the flag is
                        ' only set once the write has succeeded.
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' Save handlers never answer the terminal, not even on failure; the error is only
            ' logged.
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Here MyCommand(1) is the id of the terminal's waiter, not a setting. The reply reuses the
    ''' SET command name, so the fields must stay in the same order the SET handler reads them from
    ''' MyCommand(2) on.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_CARDS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' Each Boolean goes through Int, so True is sent as -1 and False as 0. The
                        ' SET handler converts these strings back into Booleans.
                        AddArgsToString(MyArgs, {.CardClientsIP, .CardClientsPPP, .TarifForUsersCreatedWithCard, .GroupForUsersCreatedWithCard, Int(.GetClientsMAC), Int(.Card_RegistrOnlyDirectLink), Int(.Card_RegistrFullData), Int(.Card_RegistrShowOferta)})
                        SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_CARDS_PARAMS", {MyArgs.ToString})
                        ' The WAITER reply goes out only after the data, so the terminal has the
                        ' settings when its wait ends. If the permission check fails, neither
                        ' message is sent.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString})
                    End With
                End If
            End If
        Catch ex As Exception
            ' This also runs when MyCommand(1) is the cause. In that case this line throws again,
            ' and the exception leaves the handler without being logged.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False.ToString})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SendMoneyPrice2 = MyCommand(1)
                        ' The decimal separator is swapped before storing the commission so the
                        ' value uses the separator the server expects. The price on the line above
                        ' is stored as sent.
                        .SendMoneyCommission2 = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .QiwiLogin = MyCommand(3)
                        .QiwiToken = MyCommand(4)
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_CLIENTS_SEND_MONEY_PARAMS2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' The order here must match MyCommand(1..4) in
                        ' Service_SET_CLIENTS_SEND_MONEY_PARAMS2.
                        AddArgsToString(MyArgs, {.SendMoneyPrice2, .SendMoneyCommission2, .QiwiLogin, .QiwiToken})
                        SBG.Send(ConnectedTerminal, "SET_CLIENTS_SEND_MONEY_PARAMS2", {MyArgs.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False.ToString})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SendMoneyPrice = MyCommand(1)
                        .SendMoneyCommission = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_CLIENTS_SEND_MONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' The order here must match MyCommand(1..2) in
                        ' Service_SET_CLIENTS_SEND_MONEY_PARAMS.
                        AddArgsToString(MyArgs, {.SendMoneyPrice, .SendMoneyCommission})
                        SBG.Send(ConnectedTerminal, "SET_CLIENTS_SEND_MONEY_PARAMS", {MyArgs.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False.ToString})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_CLIENTS_PERMISSIONS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        ' Indices 1 to 17 must stay in step with the Int(...) list in
                        ' Service_GET_CLIENTS_PERMISSIONS_PARAMS.
                        .UserCanChangeTarif = MyCommand(1)
                        .EnablePayCards = MyCommand(2)
                        .CanSendMoney = MyCommand(3)
                        .EnableUseServices = MyCommand(4)
                        .UseCardEnter = MyCommand(5)
                        .SMS_Registr = MyCommand(6)
                        .Email_Registr = MyCommand(7)
                        .UserCanChangePassword = MyCommand(8)
                        .WEB_Pass_Restore = MyCommand(9)
                        .WEB_Pass_Restore_Email = MyCommand(10)
                        .SMS_RestoreWithoutLogin = MyCommand(11)
                        .CanSendMoney2 = MyCommand(12)
                        .ClientCanChangeMAC = MyCommand(13)
                        .HideServicesList = MyCommand(14)
                        .UseSpeedTest = MyCommand(15)
                        .UseExtermalSpeedTest = MyCommand(16)
                        .UseTicketsForUsers = MyCommand(17)
                        WriteWEBConfig(True)
                        ' Only the client permissions save writes an action log, and it does so
                        ' only after the config write succeeds.
                        WriteActionLog(InitiatorAction.ClientsPrefsChanged, InitiatorType.Cashier, CIND.GUID, 0, 0)
                        MyParams.NeedToSync_Config_Abon_And_Logs = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' There is no cashier check here, so the job starts even when CIND is Nothing. The whole
    ''' MyCommand is passed to Waiter_BG.
    ''' </summary>
    Friend Sub Service_RECHECK_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim W As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim WThread As New Threading.Thread(AddressOf W.Go)
            ' The handler returns at once. Exceptions thrown inside W.Go happen on the new thread
            ' and are not caught by this Try. The thread is a foreground thread, so it keeps the
            ' process alive until Go finishes.
            WThread.Start()
        Catch ex As Exception
            ' Only failures while creating or starting the thread reach this WAITER_BAD reply.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False.ToString})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_CLIENTS_PERMISSIONS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' There are 17 flags, in the same order as MyCommand(1..17) in the SET
                        ' handler.
                        AddArgsToString(MyArgs, {Int(.UserCanChangeTarif), Int(.EnablePayCards), Int(.CanSendMoney), Int(.EnableUseServices), Int(.UseCardEnter), Int(.SMS_Registr), Int(.Email_Registr), Int(.UserCanChangePassword), Int(.WEB_Pass_Restore), Int(.WEB_Pass_Restore_Email), Int(.SMS_RestoreWithoutLogin), Int(.CanSendMoney2), Int(.ClientCanChangeMAC), Int(.HideServicesList), Int(.UseSpeedTest), Int(.UseExtermalSpeedTest), Int(.UseTicketsForUsers)})
                        SBG.Send(ConnectedTerminal, "SET_CLIENTS_PERMISSIONS_PARAMS", {MyArgs.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString})
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False.ToString})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_REPROCESS_EMAIL_PAYS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim W As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim WThread As New Threading.Thread(AddressOf W.Go)
                    WThread.Start()
                End If
            End If
        Catch ex As Exception
            ' Unlike Service_RECHECK_ACTIVATION, a failure to start this job is only logged and no
            ' WAITER_BAD is sent.
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_KASSERVICE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseKASService = MyCommand(1)
                        .UseKASServiceIPFilter = MyCommand(2)
                        .KASServiceAllowedIP.Clear()
                        ' Trimming the separators first keeps the edge ones from adding entries,
                        ' for example "a;b;" becomes {"a", "b"}. There is no Remove("") here, so
                        ' an empty string leaves one "" entry in the list.
                        .KASServiceAllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                        .OnlinePayComm_KASService = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        ' Online payment providers raise their own sync flag, not
                        ' NeedToSync_Config_Abon_And_Logs.
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PSB_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePSB = MyCommand(1)
                        .OnlinePayComm_PSB = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePSBIPFilter = MyCommand(3)
                        .PSBAllowedIP.Clear()
                        .PSBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        ' Remove drops only the first "" entry, such as the one Split returns for
                        ' an empty string. An inner ";;" leaves further empty entries.
                        .PSBAllowedIP.Remove("")
                        .PSB_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PSB_LinkedGUIDs.Clear()
                        ' Pieces that are not numeric are skipped without error, for example
                        ' "12;x;;7" keeps 12 and 7. The list is cleared first, so an empty string
                        ' leaves it empty.
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .PSB_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UsePSBStdTitle = MyCommand(7)
                        .PSBTitle = MyCommand(8)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_ALPHABANK_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseAlphabank = MyCommand(1)
                        .OnlinePayComm_Alphabank = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseAlphabankIPFilter = MyCommand(3)
                        .AlphabankAllowedIP.Clear()
                        .AlphabankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        ' Same rule as for PSB: only the first empty entry is removed.
                        .AlphabankAllowedIP.Remove("")
                        .Alphabank_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Alphabank_LinkedGUIDs.Clear()
                        ' Only numeric pieces are kept, as for PSB.
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .Alphabank_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UseAlphabankStdTitle = MyCommand(7)
                        .AlphabankTitle = MyCommand(8)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PAYKEEPER_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePayKeeper = MyCommand(1)
                        .OnlinePayComm_PayKeeper = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayKeeperIPFilter = MyCommand(3)
                        .PayKeeper_AllowedIP.Clear()
                        .PayKeeper_AllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        ' Same rule as for PSB: only the first empty entry is removed.
                        .PayKeeper_AllowedIP.Remove("")
                        .PayKeeper_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayKeeper_LinkedGUIDs.Clear()
                        ' Only numeric pieces are kept, as for PSB.
                        For Each s As String In MyCommand(6).Split(";"c)
                            If IsNumeric(s) Then
                                .PayKeeper_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UsePayKeeperStdTitle = MyCommand(7)
                        .PayKeeperTitle = MyCommand(8)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
