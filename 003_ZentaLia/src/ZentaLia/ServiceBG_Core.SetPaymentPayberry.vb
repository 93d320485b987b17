' Handles administrator commands that configure online payment providers and two other
' integrations in the shared MyParams settings, plus commands that read some provider settings
' back to a terminal. Every handler returns silently when CIND is Nothing, and acts only if the
' cashier holds CashierPermission.Administration. Setters read positional fields from MyCommand,
' convert them and overwrite MyParams. Index 0 is never read, and each later index has a fixed
' meaning per provider. The payment-provider setters then persist the settings with
' WriteWEBConfig. Getters serialize MyParams fields with AddArgsToString, send them as the
' matching SET_ command, then answer the waiter identified by MyCommand(1).
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Imports System.Text
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports System.Web.Script.Serialization

Namespace ZentaLia
Partial Friend Module ServiceBG_Core


    ''' <summary>
    ''' Expects MyCommand(1) enable flag, (2) IP-filter flag, (3) semicolon-separated IP list, (4)
    ''' commission. CType from String to Boolean accepts "True"/"False" and numeric text such as "0"
    ''' or "1"; any other text throws and lands in the Catch.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYBERRY_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            ' A cashier without Administration gets no change and no reply; setters never send
            ' anything back, success or failure.
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UsePayBerry = CType(MyCommand(1), Boolean)
                    .UsePayBerry_IPFilter = CType(MyCommand(2), Boolean)
                    ' Clearing first makes the new text replace the old addresses rather than
                    ' append to them.
                    .PayBerry_AllowedIP.Clear()
                    .PayBerry_AllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                    ' List.Remove drops only the first empty string, so the example above ends
                    ' with two addresses. An empty list text splits into one empty element, which
                    ' this removes and leaves the list empty.
                    .PayBerry_AllowedIP.Remove("")
                    ' Swapping BadDecimalSeparator for GoodDecimalSeparator lets a commission
                    ' typed with either separator convert under CSng's current-culture parsing.
                    .OnlinePayComm_PayBerry = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)) 'АРМ->Сервер: Комиссия
                    ' Reached only when every conversion above succeeded. If one throws, the Catch
                    ' skips saving, but fields already assigned before it stay changed in
                    ' MyParams.
                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            ' Errors are only logged; the caller is not told that the update failed.
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same field layout as the PayBerry setter: (1) enable, (2) IP filter, (3) IP list, (4)
    ''' commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_KASSA24_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseKassa24 = CType(MyCommand(1), Boolean)
                    .UseKassa24IPFilter = CType(MyCommand(2), Boolean)
                    .Kassa24AllowedIP.Clear()
                    ' Unlike the PayBerry setter, the split result is kept as is, so an empty
                    ' piece inside or an empty list text stays in the list as an empty string.
                    .Kassa24AllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                    .OnlinePayComm_Kassa24 = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)) 'АРМ->Сервер: Комиссия


                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same field layout as the PayBerry setter, ending with the commission at index 4 before
    ''' saving.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CKASSA_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseCkassa = CType(MyCommand(1), Boolean)
                    .UseCkassaIPFilter = CType(MyCommand(2), Boolean)
                    .CkassaAllowedIP.Clear()
                    .CkassaAllowedIP.AddRange(Split(MyCommand(3).Trim(";"c), ";"))
                    .OnlinePayComm_Ckassa = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)) 'АРМ->Сервер: Комиссия 
                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Layout differs from the others: (1) enable, (2) commission, (3) IP filter, (4) IP list, (5)
    ''' service ID stored verbatim, (6) minimum and (7) maximum payment, both normalized like the
    ''' commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseGlobalMoney = CType(MyCommand(1), Boolean)
                    .OnlinePayComm_GlobalMoney = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)) 'АРМ->Сервер: Комиссия

                    .UseGlobalMoneyIPFilter = CType(MyCommand(3), Boolean)
                    .GlobalMoneyAllowedIP.Clear()
                    .GlobalMoneyAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                    .GlobalMoneyServiceID = MyCommand(5)
                    .GlobalMoney_MinPlat = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    .GlobalMoney_MaxPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reads two flags with CBool, which converts text the same way as CType to Boolean. This
    ''' handler makes no WriteWEBConfig call, so only MyParams in memory is updated.
    ''' </summary>
    Friend Sub Service_SET_BUSINESS_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                With MyParams
                    .UseBusinessRU = CBool(MyCommand(1))
                    .BusinessLogs = CBool(MyCommand(2))
                End With
            End If

        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Layout: (1) enable, (2) logging, (3) SMS-after-payment flag, (4) SMS text stored verbatim.
    ''' As in the handler above, nothing is written with WriteWEBConfig here.
    ''' </summary>
    Friend Sub Service_SET_INITPRO_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                With MyParams
                    .UseInitPRO = CType(MyCommand(1), Boolean)
                    .InitPROLogs = CType(MyCommand(2), Boolean)
                    .InitPRO_SMSafterPay = CType(MyCommand(3), Boolean)
                    .InitPRO_SMSafterPayText = MyCommand(4)
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Layout: (1) enable, (2) commission, (3) IP filter, (4) IP list, (5) linked IDs, (6)
    ''' standard-title flag, (7) title, (8) second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PRODAMUS_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseProdamus = CType(MyCommand(1), Boolean)
                    .OnlinePayComm_Prodamus = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    .UseProdamusIPFilter = CType(MyCommand(3), Boolean)
                    .ProdamusAllowedIP.Clear()
                    .ProdamusAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                    .Prodamus_LinkedGUIDs.Clear()
                    ' String.Split keeps empty pieces, and IsNumeric drops them along with
                    ' non-numeric text, e.g. "12;;abc;34" yields 12 and 34. IsNumeric also passes
                    ' text like "1.5", which CType then rounds to a Long.
                    For Each val As String In MyCommand(5).Split(";"c)
                        If IsNumeric(val) Then .Prodamus_LinkedGUIDs.Add(CType(val, Long))
                    Next
                    .UseProdamusStdTitle = CBool(MyCommand(6))
                    .ProdamusTitle = MyCommand(7)
                    ' The second commission is parsed last, so a bad value here still leaves every
                    ' earlier field updated in MyParams without saving.
                    .OnlinePayComm_Prodamus2 = CSng(MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Layout starts with the filter: (1) IP filter, (2) IP list, (3) enable, (4) merchant and (5)
    ''' key verbatim, (6) commission, (7) minimum payment, (8) source code, (9) linked IDs, (10)
    ''' standard-title flag, (11) title, (12) second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_VIVAWALLET_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseVivaWalletIPFilter = CType(MyCommand(1), Boolean)
                    .VivaWalletAllowedIP.Clear()
                    .VivaWalletAllowedIP.AddRange(Split(MyCommand(2).Trim(";"c), ";"))
                    .UseVivaWallet = CType(MyCommand(3), Boolean)
                    .VivaWallet_Merchant = MyCommand(4)
                    .VivaWallet_Key = MyCommand(5)
                    .OnlinePayComm_VivaWallet = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    .VivaWalletMinPlat = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    ' CType to Integer throws on non-numeric text, which sends control to the
                    ' Catch before the linked IDs and titles are read.
                    .VivaWallet_SourceCode = CType(MyCommand(8), Integer)

                    .VivaWallet_LinkedGUIDs.Clear()
                    ' Same filtering as the Prodamus IDs: empty and non-numeric pieces are
                    ' skipped, and the rest become Long values.
                    For Each val As String In MyCommand(9).Split(";"c)
                        If IsNumeric(val) Then .VivaWallet_LinkedGUIDs.Add(CType(val, Long))
                    Next
                    .UseVivaWalletStdTitle = CBool(MyCommand(10))
                    .VivaWalletTitle = MyCommand(11)
                    .OnlinePayComm_VivaWallet2 = CSng(MyCommand(12).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                    WriteWEBConfig()
                End With
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Layout: (1) enable, (2) commission, (3) IP filter, (4) IP list.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SISTEMA_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseSistema = CType(MyCommand(1), Boolean)
                    .OnlinePayComm_Sistema = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    .UseSistemaIPFilter = CType(MyCommand(3), Boolean)
                    .SistemaAllowedIP.Clear()
                    .SistemaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                    WriteWEBConfig()
                End With
            End If

        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same first four fields as the previous setter, plus (5) a token stored verbatim.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_EASYPAY_AM_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then
                With MyParams
                    .UseEasypayAM = CType(MyCommand(1), Boolean)
                    .OnlinePayComm_EasypayAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    .UseEasyPayAMIPFilter = CType(MyCommand(3), Boolean)
                    .EasyPayAMAllowedIP.Clear()
                    .EasyPayAMAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                    .EasyPayAM_Token = MyCommand(5)
                    WriteWEBConfig()
                End With
            End If

        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Only MyCommand(1) is read, and it is the waiter identifier echoed back in the WAITER or
    ''' WAITER_BAD reply.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_KASSERVICE_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            ' Without Administration, neither the settings payload nor any waiter answer is sent.
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    ' The guard turns a Nothing result from Join into an empty string so that Trim
                    ' below cannot fail. Trimming ';' gives the list in the same "a;b" form the
                    ' setters split.
                    Dim Args1 As String = Join(.KASServiceAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    ' Field order here is the reply layout: enable flag, commission, IP-filter
                    ' flag, IP list. The flags go out through Int(CObj(...)) as numbers instead of
                    ' CStr's "True"/"False".
                    Core_Base.AddArgsToString(strBuildResp, CStr(Int(CObj(.UseKASService))), CStr(.OnlinePayComm_KASService), CStr(Int(CObj(.UseKASServiceIPFilter))),
                                              Args1.Trim(";"c))

                    ' The payload is sent before the WAITER answer, which carries True with the
                    ' caller's identifier.
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KASSERVICE_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            ' Any exception after the permission check answers the same waiter with WAITER_BAD and
            ' False, so the waiter gets a failure answer instead of none.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reply layout: enable, secret code, commission, service, IP-filter flag, IP list. CStr
    ''' renders the flags as "True"/"False".
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_NONSTOP_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    Dim Args1 As String = Join(.NonStopAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    Core_Base.AddArgsToString(strBuildResp, CStr(.UseNonStop), .NonStop_SecretCode,
                                              CStr(.OnlinePayComm_NonStop), .NonStop_Service, CStr(.UseNonStopIPFilter), Args1.Trim(";"c))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_NONSTOP_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


    ''' <summary>
    ''' Reply layout: enable, minimum payment, commission, IP-filter flag, IP list.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_CITYPAYSU_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    Dim Args1 As String = Join(.CitypaySUAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    Core_Base.AddArgsToString(strBuildResp, CStr(.UseCitypaySU), CStr(.CitypaySU_MinPlat),
                                              CStr(.OnlinePayComm_CitypaySU), CStr(.UseCityPaySUIPFilter), Args1.Trim(";"c))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITYPAYSU_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reply layout: enable, commission, IP-filter flag, IP list.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_TELCELL_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    Dim Args1 As String = Join(.TelCellAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    Core_Base.AddArgsToString(strBuildResp, CStr(.UseTelCell),
                                              CStr(.OnlinePayComm_TelCell), CStr(.UseTelCellIPFilter), Args1.Trim(";"c))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_TELCELL_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reply layout: enable, secret code, commission, service, IP-filter flag, IP list, the same
    ''' order as the NonStop getter.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_CITYPAY_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    Dim Args1 As String = Join(.CitypayAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    Core_Base.AddArgsToString(strBuildResp, CStr(.UseCitypay), .Citypay_SecretCode,
                                              CStr(.OnlinePayComm_Citypay), .Citypay_Service, CStr(.UseCityPayIPFilter), Args1.Trim(";"c))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITYPAY_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reply layout: enable, commission, IP-filter flag, IP list, built the same way as the TelCell
    ''' reply.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_LUGAPAY_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)

        Try
            If IsNothing(CIND) = True Then Exit Sub
            If (CIND.CheckPermission(CashierPermission.Administration) = True) Then

                Dim strBuildResp As New System.Text.StringBuilder
                With MyParams

                    Dim Args1 As String = Join(.LugaPayAllowedIP.ToArray, ";")
                    If IsNothing(Args1) = True Then Args1 = ""
                    Core_Base.AddArgsToString(strBuildResp, CStr(.UseLugaPay),
                                              CStr(.OnlinePayComm_LugaPay), CStr(.UseLugaPayIPFilter), Args1.Trim(";"c))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_LUGAPAY_PARAMS", {strBuildResp.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                End With

            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), CStr(False)}, False)
            Core_Base.ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub

End Module
End Namespace
