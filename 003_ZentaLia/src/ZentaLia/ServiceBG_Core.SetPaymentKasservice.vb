' Handles administrative configuration commands from connected terminals: one sends the
' client-permission flags back to the terminal, one starts a background reprocessing job, and each
' of the rest overwrites one online payment provider's settings in Core_Base.MyParams and saves
' them with Core_Base.WriteWEBConfig. Every handler takes the terminal, the ServiceBG used for
' replies, the split command array and the cashier. Each handler does nothing unless the cashier
' exists and holds the Administration permission. The setter handlers read fixed positions of
' MyCommand starting at index 1, so the sender must supply every field in exactly that order. All
' handlers catch exceptions and log them with Core_Base.ErrorToLog, and only the permissions
' reader reports a failure back to the terminal.
Imports System.Threading
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Обработка комманды GET_CLIENTS_PERMISSIONS_PARAMS(Получение настроек разрешений)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_GET_CLIENTS_PERMISSIONS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        ' Any exception while packing or sending the flags lands in the Catch, which answers
        ' WAITER_BAD instead of WAITER.
        Try
            ' With no cashier or without Administration permission the method returns without
            ' sending anything, so the terminal gets neither WAITER nor WAITER_BAD.
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    ' Collects all flags into one string so they travel as the single argument of
                    ' SET_CLIENTS_PERMISSIONS_PARAMS.
                    Dim Temp As New Text.StringBuilder
                    With Core_Base.MyParams
                        ' Each Boolean setting is passed through Int so that it goes into the
                        ' string as a number. The argument order fixes each flag's position, so
                        ' adding or reordering a flag means changing whatever reads this message
                        ' in the same way.
                        Core_Base.AddArgsToString(Temp, Int(.UserCanChangeTarif), Int(.EnablePayCards), Int(.CanSendMoney), Int(.EnableUseServices), Int(.UseCardEnter),
                                                  Int(.SMS_Registr), Int(.Email_Registr), Int(.UserCanChangePassword), Int(.WEB_Pass_Restore),
                                                  Int(.WEB_Pass_Restore_Email), Int(.SMS_RestoreWithoutLogin), Int(.CanSendMoney2), Int(.ClientCanChangeMAC), Int(.HideServicesList), Int(.UseSpeedTest), Int(.UseExtermalSpeedTest), Int(.UseTicketsForUsers))
                    End With
                    ' The data is sent before the WAITER acknowledgement, so the acknowledgement
                    ' is always the second message of the pair.
                    SBG.Send(ConnectedTerminal, "SET_CLIENTS_PERMISSIONS_PARAMS", New String() {Temp.ToString}, False)
                    ' Echoes MyCommand(1) with True. The Boolean becomes its string form when the
                    ' String array is built.
                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            ' The failure reply carries the same MyCommand(1) value with False, and the exception
            ' is logged after the send.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), False}, False)
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Обработка комманды REPROCESS_EMAIL_PAYS
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_REPROCESS_EMAIL_PAYS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    ' Waiter_BG receives the terminal and the whole command array but not the
                    ' ServiceBG. What it does with them happens in Go.
                    Dim W As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    ' Go runs on a new thread, so this handler returns at once. Exceptions thrown
                    ' inside Go never reach this Try.
                    Dim WT As New Threading.Thread(AddressOf W.Go)
                    WT.Start()
                End If
            End If
        Catch ex As Exception
            ' Only failures in the permission check or in creating and starting the thread get
            ' here. Nothing is sent to the terminal.
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_KASSERVICE_PARAMS(Установка настроек КАССЕРВИС)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_KASSERVICE_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 commission, 3 IP-filter
                        ' flag, 4 semicolon-separated allowed IPs.
                        .UseKASService = CBool(MyCommand(1))
                        ' Every BadDecimalSeparator in the text is replaced with
                        ' GoodDecimalSeparator before CSng. Text that is still not numeric throws
                        ' InvalidCastException and ends in the Catch.
                        .OnlinePayComm_KASService = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseKASServiceIPFilter = CBool(MyCommand(3))

                        ' The list is cleared and refilled, so the command replaces the allowed
                        ' IPs rather than adding to them. Trim first drops leading and trailing
                        ' semicolons, so "a;b;" gives the two entries a and b. An empty field
                        ' still adds one empty entry, because VB Split returns a single empty
                        ' element for empty input.
                        .KASServiceAllowedIP.Clear()
                        .KASServiceAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        ' Runs only after every field has converted. If any CBool or CSng above
                        ' throws, the fields already assigned keep their new values in memory, but
                        ' nothing is written.
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ' Only logged. This handler sends nothing to the terminal, whether it succeeds or
            ' fails.
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_NONSTOP_PARAMS(Установка настроек NONSTOP)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_NONSTOP_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 secret code, 3 commission, 4
                        ' service, 5 IP-filter flag, 6 semicolon-separated allowed IPs.
                        .UseNonStop = CBool(MyCommand(1))
                        ' The secret code and the service at index 4 are stored exactly as
                        ' received, with no trimming or checks.
                        .NonStop_SecretCode = MyCommand(2)
                        .OnlinePayComm_NonStop = CSng(MyCommand(3).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .NonStop_Service = MyCommand(4)
                        .UseNonStopIPFilter = CBool(MyCommand(5))

                        .NonStopAllowedIP.Clear()
                        ' The same clear-and-refill rule applies here: trailing semicolons are
                        ' ignored, and an empty field leaves one empty entry.
                        .NonStopAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(Установка настроек CITYPAYSU)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 minimum payment, 3
                        ' commission, 4 IP-filter flag, 5 allowed IPs.
                        .UseCitypaySU = CBool(MyCommand(1))
                        ' The minimum payment and the commission each go through the same
                        ' separator replacement before CSng.
                        .CitypaySU_MinPlat = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .OnlinePayComm_CitypaySU = CSng(MyCommand(3).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseCityPaySUIPFilter = CBool(MyCommand(4))

                        .CitypaySUAllowedIP.Clear()
                        .CitypaySUAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handles SET_ONLINE_PAYMENT_TELCELL_PARAMS. MyCommand layout: 1 enable flag, 2 commission, 3
    ''' IP-filter flag, 4 allowed IPs. After these, the web config is written.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_TELCELL_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        .UseTelCell = CBool(MyCommand(1))
                        .OnlinePayComm_TelCell = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseTelCellIPFilter = CBool(MyCommand(3))

                        .TelCellAllowedIP.Clear()
                        .TelCellAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_CITYPAY_PARAMS(Установка настроек CITYPAY)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITYPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout, the same as the NonStop handler: 1 enable
                        ' flag, 2 secret code, 3 commission, 4 service, 5 IP-filter flag, 6
                        ' allowed IPs.
                        .UseCitypay = CBool(MyCommand(1))
                        .Citypay_SecretCode = MyCommand(2)
                        .OnlinePayComm_Citypay = CSng(MyCommand(3).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .Citypay_Service = MyCommand(4)
                        .UseCityPayIPFilter = CBool(MyCommand(5))

                        .CitypayAllowedIP.Clear()
                        .CitypayAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_LUGAPAY_PARAMS(Установка настроек LUGAPAY)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_LUGAPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 commission, 3 IP-filter
                        ' flag, 4 allowed IPs.
                        .UseLugaPay = CBool(MyCommand(1))
                        .OnlinePayComm_LugaPay = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseLugaPayIPFilter = CBool(MyCommand(3))

                        .LugaPayAllowedIP.Clear()
                        .LugaPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ' Passes True as the third ErrorToLog argument, as the City24 and MobiDRAM handlers
            ' also do. The other handlers pass only the exception.
            Core_Base.ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_CITY24_PARAMS(Установка настроек CITY24)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_CITY24_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 commission, 3 IP-filter
                        ' flag, 4 allowed IPs.
                        .UseCity24 = CBool(MyCommand(1))
                        .OnlinePayComm_City24 = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseCity24IPFilter = CBool(MyCommand(3))

                        .City24AllowedIP.Clear()
                        .City24AllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(Установка настроек MobiDRAM)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 commission, 3 IP-filter
                        ' flag, 4 allowed IPs, 5 token.
                        .UseMobiDRAM = CBool(MyCommand(1))
                        .OnlinePayComm_MobiDRAM = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseMobiDramIPFilter = CBool(MyCommand(3))

                        .MobiDramAllowedIP.Clear()
                        .MobiDramAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        ' The token is read after the IP list has already been replaced. A command
                        ' without index 5 therefore throws with the new IP list in memory but not
                        ' written.
                        .MobiDRAM_Token = MyCommand(5)
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_EASYPAY_PARAMS(Установка настроек EASYPAY)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 commission, 3 IP-filter
                        ' flag, 4 allowed IPs, 5 service ID, 6 minimum, 7 maximum, 8 EasyPayInWEB
                        ' flag, 9 shop ID, 10 standard-title flag, 11 title.
                        .UseEasypaySU = CBool(MyCommand(1))
                        .OnlinePayComm_EasypaySU = CSng(MyCommand(2).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseEasyPayIPFilter = CBool(MyCommand(3))

                        .EasyPayAllowedIP.Clear()
                        .EasyPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .EasyPayServiceID = MyCommand(5)
                        ' The minimum and maximum payments each use the separator replacement and
                        ' are parsed independently of each other.
                        .EasyPay_MinPlat = CSng(MyCommand(6).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .EasyPay_MaxPlat = CSng(MyCommand(7).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .EasyPayInWEB = CBool(MyCommand(8))
                        .EasyPayShopID = MyCommand(9)

                        ' The standard-title flag and the title text are both stored from every
                        ' command, whatever value the flag has.
                        .UseEasyPayStdTitle = CBool(MyCommand(10))
                        .EasyPayTitle = MyCommand(11)

                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_HAYPOST_PARAMS(Установка настроек HAYPOST)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_HAYPOST_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 token, 3 commission, 4
                        ' IP-filter flag, 5 allowed IPs.
                        .UseHayPost = CBool(MyCommand(1))
                        .HayPostToken = MyCommand(2)
                        .OnlinePayComm_HayPost = CSng(MyCommand(3).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseHayPostIPFilter = CBool(MyCommand(4))
                        .HayPostAllowedIP.Clear()
                        .HayPostAllowedIP.AddRange(Split(MyCommand(5).Trim(";"), ";"))
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_TINKOFF_PARAMS(Установка настроек TINKOFF)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_TINKOFF_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 password, 3 terminal ID, 4
                        ' commission, 5 IP-filter flag, 6 allowed IPs, 7 minimum payment, 8 linked
                        ' IDs, 9 standard-title flag, 10 title, 11 second commission.
                        .UseTinkoff = CBool(MyCommand(1))
                        .TinkoffPassword = MyCommand(2)
                        .TinkoffTerminalID = MyCommand(3)
                        .OnlinePayComm_Tinkoff = CSng(MyCommand(4).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseTinkoffIPFilter = CBool(MyCommand(5))
                        .TinkoffAllowedIP.Clear()
                        .TinkoffAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        .TinkoffMinPlat = CSng(MyCommand(7).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))

                        ' The linked IDs are rebuilt from MyCommand(8) using String.Split without
                        ' Trim. IsNumeric drops empty and non-numeric pieces, so "5;12;;x;" adds
                        ' only 5 and 12. An empty field leaves this list empty, unlike the IP
                        ' lists.
                        .Tinkoff_LinkedGUIDs.Clear()
                        For Each El As String In MyCommand(8).Split(";")
                            If IsNumeric(El) Then .Tinkoff_LinkedGUIDs.Add(CLng(El))
                        Next

                        .UseTinkoffStdTitle = CBool(MyCommand(9))
                        .TinkoffTitle = MyCommand(10)
                        ' The second commission is the last field. A command with fewer than 12
                        ' items throws here after every other Tinkoff field has already changed in
                        ' memory, and the config is not written.
                        .OnlinePayComm_Tinkoff2 = CSng(MyCommand(11).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_KRASPLAT_PARAMS(Установка настроек KRASPLAT)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_KRASPLAT_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 first secret word, 3 second
                        ' secret word, 4 commission, 5 IP-filter flag, 6 allowed IPs.
                        .UseKrasplat = CBool(MyCommand(1))
                        ' Both secret words are kept exactly as received text.
                        .KrasplatSecretWord = MyCommand(2)
                        .KrasplatSecretWord2 = MyCommand(3)
                        .OnlinePayComm_Krasplat = CSng(MyCommand(4).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseKrasplatIPFilter = CBool(MyCommand(5))
                        .KrasplatAllowedIP.Clear()
                        .KrasplatAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Обработка комманды SET_ONLINE_PAYMENT_GOROD74_PARAMS(Установка настроек GOROD74)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    Friend Sub Service_SET_ONLINE_PAYMENT_GOROD74_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo,
    ByVal SBG As ServiceBG, ByVal MyCommand As String(), ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(Core_Base.CashierPermission.Administration) = True Then
                    With Core_Base.MyParams
                        ' Expected MyCommand layout: 1 enable flag, 2 login, 3 password, 4
                        ' commission, 5 IP-filter flag, 6 allowed IPs, 7 linked IDs, 8
                        ' standard-title flag, 9 title, 10 minimum payment, 11 service ID.
                        .UseGorod74 = CBool(MyCommand(1))
                        .Gorod74Login = MyCommand(2)
                        .Gorod74Password = MyCommand(3)
                        .OnlinePayComm_Gorod74 = CSng(MyCommand(4).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .UseGorod74IPFilter = CBool(MyCommand(5))
                        .Gorod74_AllowedIP.Clear()
                        .Gorod74_AllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        ' The same numeric filter as for the Tinkoff linked IDs applies: empty and
                        ' non-numeric pieces of MyCommand(7) are skipped, and each remaining piece
                        ' is converted with CLng.
                        .Gorod74_LinkedGUIDs.Clear()
                        For Each El As String In MyCommand(7).Split(";")
                            If IsNumeric(El) Then .Gorod74_LinkedGUIDs.Add(CLng(El))
                        Next
                        .UseGorod74StdTitle = CBool(MyCommand(8))
                        .Gorod74Title = MyCommand(9)
                        ' The minimum payment and the service ID come after the title, at indices
                        ' 10 and 11. A shorter command throws here, with the earlier Gorod74
                        ' fields already updated in memory.
                        .Gorod74MinPlat = CSng(MyCommand(10).Replace(Core_Base.BadDecimalSeparator, Core_Base.GoodDecimalSeparator))
                        .Gorod74ServiceID = MyCommand(11)
                        Core_Base.WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex)
        End Try
    End Sub

End Module
End Namespace
