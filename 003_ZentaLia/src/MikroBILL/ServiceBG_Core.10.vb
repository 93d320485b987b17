Imports System.Drawing
Imports System.Net.Mail
Imports Newtonsoft
Imports System.Drawing.Printing
Imports System.Security.Principal
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.Mime.MediaTypeNames
Imports MikroTikService

Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "Служебные методы"

    '---------------------------------------------------СЛУЖЕБНЫЕ МЕТОДЫ------------------------------------------------------------

#Region "Настройки"

    ''' <summary>
    ''' Every handler here has the same shape. MyCommand(0) is never read, and payload fields start
    ''' at index 1. A missing cashier, or one without Administration rights, makes the call a silent
    ''' no-op with no reply.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YANDEX_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    ' Fields are written one by one into the live MyParams. If an index is missing
                    ' or a value fails to convert, the catch below runs after the earlier fields
                    ' have already changed. WriteWEBConfig is then skipped, so the in-memory
                    ' settings and the saved config differ until the next successful save.
                    With MyParams
                        .UseYa = MyCommand(1)
                        .Ya_ProviderComission = MyCommand(2)

                        ' The decimal separator is swapped before the value is assigned, so a
                        ' commission typed with the other separator converts the same way.
                        .OnlinePayComm_Ya = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Ya2 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Ya_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseYandexIPFilter = MyCommand(6)

                        .Ya_PhonePay = MyCommand(7)

                        ' Clear before AddRange replaces the list rather than appending to it.
                        ' Trimming the outer ";" stops a trailing separator from adding an entry,
                        ' so "a;b;" gives two entries, not three.
                        .YandexAllowedIP.Clear()
                        .YandexAllowedIP.AddRange(Strings.Split(MyCommand(8).Trim(";"c), ";"))
                        .YaMoney_LinkedGUIDs.Clear()

                        ' This list is split without trimming. IsNumeric drops empty pieces and
                        ' anything non-numeric without any error, so "12;ab;;7" keeps only "12"
                        ' and "7".
                        Dim arr As String() = MyCommand(9).Split(";"c)

                        For Each a In arr
                            If IsNumeric(a) = True Then
                                .YaMoney_LinkedGUIDs.Add(a)
                            End If
                        Next

                        .UseYandexStdTitle = MyCommand(10)
                        .YandexTitle = MyCommand(11)

                        ' The sync flag is raised only after the write returns. If WriteWEBConfig
                        ' throws, the flag keeps its previous value.
                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True

                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Field layout is: enable flag, IP filter flag, IP list, commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GOSBANKSU_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseGosBankSU = MyCommand(1)

                        .UseGosBankSU_IPFilter = MyCommand(2)

                        .GosBankSU_AllowedIP.Clear()
                        .GosBankSU_AllowedIP.AddRange(Strings.Split(MyCommand(3).Trim(";"c), ";"))
                        ' Strings.Split on an empty string returns one empty element, so an empty
                        ' IP field would otherwise leave "" in the list. Remove takes out only the
                        ' first "" it finds.
                        .GosBankSU_AllowedIP.Remove("")

                        .OnlinePayComm_GosBankSU = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PAYBERRY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UsePayBerry = MyCommand(1)

                        .UsePayBerry_IPFilter = MyCommand(2)

                        .PayBerry_AllowedIP.Clear()
                        .PayBerry_AllowedIP.AddRange(Strings.Split(MyCommand(3).Trim(";"c), ";"))
                        ' Same empty-entry handling as the GosBankSU list.
                        .PayBerry_AllowedIP.Remove("")

                        .OnlinePayComm_PayBerry = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_KASSA24_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseKassa24 = MyCommand(1)

                        .UseKassa24IPFilter = MyCommand(2)

                        .Kassa24AllowedIP.Clear()
                        .Kassa24AllowedIP.AddRange(Strings.Split(MyCommand(3).Trim(";"c), ";"))

                        .OnlinePayComm_Kassa24 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_CKASSA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseCkassa = MyCommand(1)

                        .UseCkassaIPFilter = MyCommand(2)

                        .CkassaAllowedIP.Clear()
                        .CkassaAllowedIP.AddRange(Strings.Split(MyCommand(3).Trim(";"c), ";"))

                        .OnlinePayComm_Ckassa = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The commission sits at index 2, before the IP filter flag at 3. This differs from the
    ''' GosBankSU and PayBerry layouts, where the IP fields come first.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseGlobalMoney = MyCommand(1)

                        .OnlinePayComm_GlobalMoney = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseGlobalMoneyIPFilter = MyCommand(3)

                        .GlobalMoneyAllowedIP.Clear()
                        .GlobalMoneyAllowedIP.AddRange(Strings.Split(MyCommand(4).Trim(";"c), ";"))

                        .GlobalMoneyServiceID = MyCommand(5)

                        .GlobalMoney_MinPlat = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .GlobalMoney_MaxPlat = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_BUSINESS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseBusinessRU = MyCommand(1)
                        .BusinessLogs = MyCommand(2)

                        ' Unlike the payment handlers, both flags are set before saving. They
                        ' therefore stay set even if WriteWEBConfig throws.
                        .NeedToSync_Config_Online_Payments = True
                        NeedToUpdate_Params = True
                        WriteWEBConfig(True)

                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_INITPRO_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseInitPRO = MyCommand(1)
                        .InitPROLogs = MyCommand(2)

                        .InitPRO_SMSafterPay = MyCommand(3)
                        .InitPRO_SMSafterPayText = MyCommand(4)

                        ' Same order as Service_SET_BUSINESS_PARAMS: the flags are raised before
                        ' the save.
                        .NeedToSync_Config_Online_Payments = True
                        NeedToUpdate_Params = True
                        WriteWEBConfig(True)

                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_KITONLINE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseKITonline = MyCommand(1)
                        .KITonlineLogs = MyCommand(2)

                        .KITonline_SMSafterPay = MyCommand(3)
                        .KITonline_SMSafterPayText = MyCommand(4)

                        ' Same order as Service_SET_BUSINESS_PARAMS: the flags are raised before
                        ' the save.
                        .NeedToSync_Config_Online_Payments = True
                        NeedToUpdate_Params = True
                        WriteWEBConfig(True)

                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PRODAMUS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseProdamus = MyCommand(1)
                        .OnlinePayComm_Prodamus = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseProdamusIPFilter = MyCommand(3)

                        .ProdamusAllowedIP.Clear()
                        .ProdamusAllowedIP.AddRange(Strings.Split(MyCommand(4).Trim(";"c), ";"))
                        ' Same numeric-only filter as the Yandex linked list.
                        .Prodamus_LinkedGUIDs.Clear()

                        Dim arr As String() = MyCommand(5).Split(";"c)

                        For Each a In arr
                            If IsNumeric(a) = True Then
                                .Prodamus_LinkedGUIDs.Add(a)
                            End If
                        Next

                        .UseProdamusStdTitle = MyCommand(6)
                        .ProdamusTitle = MyCommand(7)

                        .OnlinePayComm_Prodamus2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' This layout starts with the IP filter flag and IP list at indexes 1 and 2, and the enable
    ''' flag comes at 3. Twelve fields are read, so a shorter command stops part-way through the
    ''' assignments.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_VIVAWALLET_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseVivaWalletIPFilter = MyCommand(1)
                        .VivaWalletAllowedIP.Clear()
                        .VivaWalletAllowedIP.AddRange(Strings.Split(MyCommand(2).Trim(";"c), ";"))

                        .UseVivaWallet = MyCommand(3)
                        .VivaWallet_Merchant = MyCommand(4)
                        .VivaWallet_Key = MyCommand(5)

                        .OnlinePayComm_VivaWallet = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .VivaWalletMinPlat = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .VivaWallet_SourceCode = MyCommand(8)
                        ' Same numeric-only filter as the Yandex linked list.
                        .VivaWallet_LinkedGUIDs.Clear()

                        Dim arr As String() = MyCommand(9).Split(";"c)

                        For Each a In arr
                            If IsNumeric(a) = True Then
                                .VivaWallet_LinkedGUIDs.Add(a)
                            End If
                        Next

                        .UseVivaWalletStdTitle = MyCommand(10)
                        .VivaWalletTitle = MyCommand(11)

                        .OnlinePayComm_VivaWallet2 = MyCommand(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_SISTEMA_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseSistema = MyCommand(1)

                        .OnlinePayComm_Sistema = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseSistemaIPFilter = MyCommand(3)

                        .SistemaAllowedIP.Clear()
                        .SistemaAllowedIP.AddRange(Strings.Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True

                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_AM_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    With MyParams

                        .UseEasypayAM = MyCommand(1)

                        .OnlinePayComm_EasypayAM = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseEasyPayAMIPFilter = MyCommand(3)

                        .EasyPayAMAllowedIP.Clear()
                        .EasyPayAMAllowedIP.AddRange(Strings.Split(MyCommand(4).Trim(";"c), ";"))

                        .EasyPayAM_Token = MyCommand(5)
                        .EasyPayAM_Language = MyCommand(6)

                        WriteWEBConfig(True)

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The GET handlers reply only to the requesting terminal. They send the values first, then
    ''' WAITER echoing MyCommand(1). If the cashier check fails, nothing at all is sent back.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_KASSERVICE_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim ArgsStr As New StringBuilder

                    With MyParams
                        ' MyJoin can yield Nothing here. It is replaced with "" so the Trim below
                        ' does not fail.
                        Dim IPslist As String = .KASServiceAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(IPslist) Then
                            IPslist = ""
                        End If

                        ' The flags pass through Int before packing. The order of this array is
                        ' the field order of the SET_ONLINE_PAYMENT_KASSERVICE_PARAMS reply.
                        AddArgsToString(ArgsStr, {
                                                Int(.UseKASService),
                                                .OnlinePayComm_KASService,
                                                Int(.UseKASServiceIPFilter),
                                                IPslist.Trim(";"c)
                                                   })

                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KASSERVICE_PARAMS", {ArgsStr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ' WAITER_BAD carries the same MyCommand(1) as the success path. A values message sent
            ' before the failure has already gone out and is not withdrawn.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_NONSTOP_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim ArgsStr As New StringBuilder

                    With MyParams
                        ' MyJoin can yield Nothing here. It is replaced with "" so the Trim below
                        ' does not fail.
                        Dim IPslist As String = .NonStopAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(IPslist) Then
                            IPslist = ""
                        End If

                        ' These values go in as stored, without the Int conversion used for
                        ' KASService. The array order is the reply's field order.
                        AddArgsToString(ArgsStr, {
                                                    .UseNonStop,
                                                    .NonStop_SecretCode,
                                                    .OnlinePayComm_NonStop,
                                                    .NonStop_Service,
                                                    .UseNonStopIPFilter,
                                                    IPslist.Trim(";"c)
                                                   })


                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_NONSTOP_PARAMS", {ArgsStr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ' WAITER_BAD carries the same MyCommand(1) as the success path.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim ArgsStr As New StringBuilder

                    With MyParams
                        ' MyJoin can yield Nothing here. It is replaced with "" so the Trim below
                        ' does not fail.
                        Dim IPslist As String = .CitypaySUAllowedIP.ToArray.MyJoin(";")
                        If IsNothing(IPslist) Then
                            IPslist = ""
                        End If

                        ' The array order is the reply's field order. The minimum payment comes
                        ' before the commission here.
                        AddArgsToString(ArgsStr, {
                                                    .UseCitypaySU,
                                                    .CitypaySU_MinPlat,
                                                    .OnlinePayComm_CitypaySU,
                                                    .UseCityPaySUIPFilter,
                                                    IPslist.Trim(";"c)
                                                   })

                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS", {ArgsStr.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                    End With
                End If
            End If
        Catch ex As Exception
            ' WAITER_BAD carries the same MyCommand(1) as the success path.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex)
        End Try
    End Sub

#End Region

#End Region

End Module
End Namespace
