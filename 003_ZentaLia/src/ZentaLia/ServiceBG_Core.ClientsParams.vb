' Handles administrator requests from connected terminals that read or change client self-service
' settings held in MyParams. These settings cover password restore texts, client creation by
' email, SMS or card, send-money settings and client permissions. Each GET handler packs the
' current values into one string with AddArgsToString. It sends that string under the matching
' SET_ command name, then sends WAITER with the request's element 1 and True. Each SET handler
' copies positional elements of MyCommand into MyParams, calls WriteWEBConfig and sends no reply.
' Every handler except the activation recheck acts only when CIND is present and passes the
' Administration check.
Imports System.Text
Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Sends the stored email restore text array back as one field, flattened by ArrToStr, under
    ''' SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS. A missing cashier, or one without Administration,
    ''' gets no reply at all, not even WAITER_BAD.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    ' Ret collects the packed reply; AddArgsToString is the only code that writes
                    ' to it, and each value passed becomes one part of the string.
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret, ArrToStr(.SMSInformer.RestorePassEmailText3))
                    End With
                    ' The whole reply travels as a one-element array holding Ret's text, so the
                    ' terminal receives a single packed field rather than separate arguments.
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_RESTORE_WITH_EMAIL_PARAMS", New String() {Ret.ToString}, False)
                    ' MyCommand(1) is the only request element a GET handler reads; it is echoed
                    ' back with True once the data has been sent.
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            ' On any exception, the same element is echoed with False under WAITER_BAD before the
            ' error is logged; the SET handlers in this module only log.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the SMS restore text array with the parts of MyCommand(1) split on the
    ''' three-character separator /|\. For example, "Hi/|\code" becomes {"Hi", "code"}, and an empty
    ''' MyCommand(1) gives a one-element array holding an empty string.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_RESTORE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SMSInformer.RestorePassSMSText = Split(MyCommand(1), "/|\")
                    End With
                    ' Persisting comes after the assignment; if the index or split throws, the
                    ' catch is reached and WriteWEBConfig is skipped.
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reads back the array that Service_SET_CLIENTS_RESTORE_WITH_SMS_PARAMS stores, flattened by
    ''' ArrToStr into a single field of the reply.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_RESTORE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret, ArrToStr(.SMSInformer.RestorePassSMSText))
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_RESTORE_WITH_SMS_PARAMS", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub



    ''' <summary>
    ''' Stores the email self-registration settings from eleven positional elements, MyCommand(1)
    ''' through MyCommand(11). They come in the same order in which
    ''' Service_GET_CLIENTS_CREATE_WITH_EMAIL_PARAMS sends them, so a value read with the getter can
    ''' be returned unchanged.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .Email_Registr_Tarif = MyCommand(1)
                        .Email_Registr_Group = MyCommand(2)
                        .Email_Registr_PPP = MyCommand(3)
                        .Email_Registr_LoginEqMail = MyCommand(4)
                        ' Element 5 is a list joined by /|\, which Split turns into the text
                        ' array.
                        .SMSInformer.CreateClientEmailText = Split(MyCommand(5), "/|\")
                        .GetClientsMAC3 = MyCommand(6)
                        .EmailRegistrClientsIP = MyCommand(7)
                        .Email_RegistrOnlyDirectLink = MyCommand(8)
                        .Email_RegistrFullData = MyCommand(9)
                        .Email_RegistrShowOferta = MyCommand(10)
                        ' Element 11 is not assigned directly: FillIntegerArr fills
                        ' CreateClientEmailText3 from it, and the getter sends that array as its
                        ' last value.
                        FillIntegerArr(.SMSInformer.CreateClientEmailText3, MyCommand(11))
                    End With
                    ' If MyCommand has fewer than twelve elements, an index throws partway through
                    ' the With block. The fields assigned before it stay changed in memory, but
                    ' this write is never reached.
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the email registration settings as eleven values in setter order. Flags pass through
    ''' Int and arrays through ArrToStr, so each setting becomes exactly one value in the packed
    ''' string.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret,
                            .Email_Registr_Tarif,
                            .Email_Registr_Group,
                            .Email_Registr_PPP,
                            Int(.Email_Registr_LoginEqMail),
                            ArrToStr(.SMSInformer.CreateClientEmailText),
                            Int(.GetClientsMAC3),
                            .EmailRegistrClientsIP,
                            Int(.Email_RegistrOnlyDirectLink),
                            Int(.Email_RegistrFullData),
                            Int(.Email_RegistrShowOferta),
                            ArrToStr(.SMSInformer.CreateClientEmailText3)
                            )
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_EMAIL_PARAMS", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Follows the email setter's layout with ten elements and no integer array. MyCommand(6) goes
    ''' to GetClientsMAC2 and MyCommand(7) goes to SmsRegistrClientsIP.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SMS_Registr_Tarif = MyCommand(1)
                        .SMS_Registr_Group = MyCommand(2)
                        .SMS_Registr_PPP = MyCommand(3)
                        .SMS_Registr_LoginEqTel = MyCommand(4)
                        ' Element 5 holds the SMS text parts separated by /|\.
                        .SMSInformer.CreateClientSMSText = Split(MyCommand(5), "/|\")
                        .GetClientsMAC2 = MyCommand(6)
                        .SmsRegistrClientsIP = MyCommand(7)
                        .SMS_RegistrOnlyDirectLink = MyCommand(8)
                        .SMS_RegistrFullData = MyCommand(9)
                        .SMS_RegistrShowOferta = MyCommand(10)
                    End With
                    ' Reached only when all ten elements were present and assigned without an
                    ' exception.
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ten SMS registration values in the order the SMS setter reads them, ending at
    ''' SMS_RegistrShowOferta; the text array is flattened by ArrToStr.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret,
                            .SMS_Registr_Tarif,
                            .SMS_Registr_Group,
                            .SMS_Registr_PPP,
                            Int(.SMS_Registr_LoginEqTel),
                            ArrToStr(.SMSInformer.CreateClientSMSText),
                            Int(.GetClientsMAC2),
                            .SmsRegistrClientsIP,
                            Int(.SMS_RegistrOnlyDirectLink),
                            Int(.SMS_RegistrFullData),
                            Int(.SMS_RegistrShowOferta)
                            )
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_SMS_PARAMS", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores card-based client creation settings from MyCommand(1) through MyCommand(8). Unlike
    ''' the email and SMS setters, the IP and PPP values come first and the tariff and group follow
    ''' them.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_CREATE_WITH_CARDS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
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
                    End With
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the eight card settings in the order the card setter reads them, with the four flags
    ''' converted by Int.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_CREATE_WITH_CARDS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret,
                            .CardClientsIP,
                            .CardClientsPPP,
                            .TarifForUsersCreatedWithCard,
                            .GroupForUsersCreatedWithCard,
                            Int(.GetClientsMAC),
                            Int(.Card_RegistrOnlyDirectLink),
                            Int(.Card_RegistrFullData),
                            Int(.Card_RegistrShowOferta)
                            )
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_CREATE_WITH_CARDS_PARAMS", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores the second send-money price and commission, plus the Qiwi login and token, from
    ''' elements 1 to 4.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SendMoneyPrice2 = MyCommand(1)
                        ' Only the commission has its decimal separator normalised, replacing
                        ' BadDecimalSeparator with GoodDecimalSeparator before storing. The price
                        ' is stored exactly as sent.
                        .SendMoneyCommission2 = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .QiwiLogin = MyCommand(3)
                        .QiwiToken = MyCommand(4)
                    End With
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the four second send-money values in setter order, token included; the commission
    ''' comes back already normalised because only the normalised text was stored.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_SEND_MONEY_PARAMS2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret,
                            .SendMoneyPrice2,
                            .SendMoneyCommission2,
                            .QiwiLogin,
                            .QiwiToken
                            )
                    End With
                    ' The reply name matches the setter's command, so the four values can be sent
                    ' back in the same positions they were read from.
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_SEND_MONEY_PARAMS2", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Stores the first send-money price and commission from elements 1 and 2; the second variant's
    ''' fields and the Qiwi values are left unchanged.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_SEND_MONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .SendMoneyPrice = MyCommand(1)
                        ' Same separator replacement as the second variant, applied only to the
                        ' commission.
                        .SendMoneyCommission = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    End With
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the price and commission as two values, in the order this module's setter reads
    ''' them.
    ''' </summary>
    Friend Sub Service_GET_CLIENTS_SEND_MONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim Ret As New StringBuilder
                    With MyParams
                        AddArgsToString(Ret,
                            .SendMoneyPrice,
                            .SendMoneyCommission
                            )
                    End With
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_SEND_MONEY_PARAMS", New String() {Ret.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores seventeen client permission values, MyCommand(1) through MyCommand(17), each assigned
    ''' directly from its string. A shorter command throws at the first missing index, leaving the
    ''' earlier flags changed in memory and the config unwritten.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_PERMISSIONS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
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
                    End With
                    ' Writes the configuration once for the whole batch of seventeen values rather
                    ' than once per field.
                    WriteWEBConfig()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a Waiter_BG for the terminal and command on a new thread and returns at once. It
    ''' applies no CIND or permission check, and CIND is not used.
    ''' </summary>
    Friend Sub Service_RECHECK_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            ' The third constructor argument is passed as Nothing; the terminal and the full
            ' command array are handed over as received.
            Dim Waiter As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim Thr As New Thread(AddressOf Waiter.Go)
            ' Exceptions raised inside Waiter.Go occur on the new thread and are not caught by
            ' this Try; the catch covers only creating and starting the thread.
            Thr.Start()
        Catch ex As Exception
            ' A failure to start echoes MyCommand(1) with False under WAITER_BAD, as the GET
            ' handlers do, so this handler also reads element 1 of the request.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
