' Answers a terminal's request for one group of stored settings: an online payment provider's
' switch, commission, IP filter and credentials, or the business and InitPRO options. Each handler
' runs only for a non-null cashier who holds the Administration permission. For that cashier it
' reads the shared MyParams object and lets AddArgsToString pack the values into one
' StringBuilder. It then sends that text under a SET_ command name, followed by a WAITER reply
' carrying MyCommand(1) and True. Any exception sends WAITER_BAD with MyCommand(1) and False
' instead, and the exception goes to ErrorToLog.
Imports System.Text.Encoding
Imports System.ServiceModel
Imports System.ServiceProcess

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Reports the City24 settings. The order of the values given to AddArgsToString is the layout
    ''' of the SET_ONLINE_PAYMENT_CITY24_PARAMS text, so adding, removing or moving a value changes
    ''' what the terminal receives.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_CITY24_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' A missing cashier, or one without Administration, falls through silently: the
            ' terminal gets neither a SET_ message nor a WAITER reply.
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    ' The allowed-address list is flattened into one semicolon-separated string,
                    ' so entries "A" and "B" become "A;B".
                    Dim allowedIP = Join(.City24AllowedIP.ToArray(), ";")
                    ' Turns a Nothing result from Join into an empty string, so the Trim call
                    ' below always has a string to work on.
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Trim(";") strips semicolons only at the two ends: entries "A" and "" join to
                    ' "A;", which is sent as "A". The flags go through Int before packing, while
                    ' the commission is passed as it is.
                    AddArgsToString(MsgCmd, Int(.UseCity24), .OnlinePayComm_City24, Int(.UseCity24IPFilter), allowedIP.Trim(";"))

                    ' Sends the settings first and the acknowledgement second, the same order used
                    ' by every handler in this module.
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CITY24_PARAMS", {MsgCmd.ToString}, False)
                    ' MyCommand(1) is echoed back with True. The array must hold at least two
                    ' elements. The Catch block reads the same element, so a shorter array raises
                    ' an exception there that leaves this Sub.
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            ' The failure reply mirrors the success reply, echoing MyCommand(1) but with False. If
            ' the second Send throws, the terminal can get WAITER_BAD after the SET_ message has
            ' already been sent.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ' Only this handler passes True as ErrorToLog's third argument; every other handler
            ' here passes False.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reports the MobiDRAM settings with the City24 layout plus one trailing value.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_MOBIDRAM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.MobiDramAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' The fifth value is the stored MobiDRAM_Token, so the token is only sent back
                    ' when the cashier check above passes.
                    AddArgsToString(MsgCmd, Int(.UseMobiDRAM), .OnlinePayComm_MobiDRAM, Int(.UseMobiDramIPFilter), allowedIP.Trim(";"), .MobiDRAM_Token)

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_MOBIDRAM_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Uses exactly the City24 layout: enable flag, commission, filter flag and address list.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_SISTEMA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.SistemaAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    AddArgsToString(MsgCmd, Int(.UseSistema), .OnlinePayComm_Sistema, Int(.UseSistemaIPFilter), allowedIP.Trim(";"))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_SISTEMA_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_EASYPAY_AM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.EasyPayAMAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Appends EasyPayAM_Token after the address list, which matches the MobiDRAM
                    ' layout.
                    AddArgsToString(MsgCmd, Int(.UseEasypayAM), .OnlinePayComm_EasypayAM, Int(.UseEasyPayAMIPFilter), allowedIP.Trim(";"), .EasyPayAM_Token)

                    ' The command name is spelled with a dot ("EASYPAY.AM"), unlike the method
                    ' name, so anything matching on the name must use this exact spelling.
                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EASYPAY.AM_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_EASYPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.EasyPayAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Packs eleven values in a fixed order: UseEasypaySU, the commission, the
                    ' filter flag, the address list, EasyPayServiceID, EasyPay_MinPlat,
                    ' EasyPay_MaxPlat, EasyPayInWEB, EasyPayShopID, UseEasyPayStdTitle and
                    ' EasyPayTitle. The four flags among them go through Int.
                    AddArgsToString(MsgCmd, Int(.UseEasypaySU), .OnlinePayComm_EasypaySU, Int(.UseEasyPayIPFilter), allowedIP.Trim(";"), .EasyPayServiceID,
                                .EasyPay_MinPlat, .EasyPay_MaxPlat, Int(.EasyPayInWEB), .EasyPayShopID, Int(.UseEasyPayStdTitle), .EasyPayTitle)

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EASYPAY_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_HAYPOST_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    With MyParams
                        Dim allowedIP = Join(.HayPostAllowedIP.ToArray(), ";")
                        If IsNothing(allowedIP) Then allowedIP = ""
                        ' HayPost passes its enable and filter values without Int, and puts
                        ' HayPostToken second, ahead of the commission. Its layout therefore
                        ' differs from the providers above.
                        AddArgsToString(MsgCmd, .UseHayPost, .HayPostToken, .OnlinePayComm_HayPost,
                                    .UseHayPostIPFilter, allowedIP.Trim(";"))
                    End With

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_HAYPOST_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_TINKOFF_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    With MyParams
                        Dim allowedIP = Join(.TinkoffAllowedIP.ToArray(), ";")
                        If IsNothing(allowedIP) Then allowedIP = ""
                        Dim LinkedGUIDs = New System.Text.StringBuilder()
                        ' The linked GUIDs are read as Long values and joined into a semicolon
                        ' list: {5, 12} builds "5;12;", which TrimEnd turns into "5;12". An empty
                        ' collection gives an empty string.
                        For Each gu As Long In MyParams.Tinkoff_LinkedGUIDs
                            LinkedGUIDs.Append(gu & ";")
                        Next
                        ' Packs eleven values: enable, password, terminal ID, first commission,
                        ' filter flag, address list, TinkoffMinPlat, linked GUID list, the
                        ' standard-title flag, title and OnlinePayComm_Tinkoff2. Only the
                        ' standard-title flag goes through Int.
                        AddArgsToString(MsgCmd, .UseTinkoff, .TinkoffPassword, .TinkoffTerminalID,
                                        .OnlinePayComm_Tinkoff, .UseTinkoffIPFilter, allowedIP.Trim(";"), .TinkoffMinPlat, LinkedGUIDs.ToString.TrimEnd(";"), Int(.UseTinkoffStdTitle), .TinkoffTitle, .OnlinePayComm_Tinkoff2)
                    End With

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_TINKOFF_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_KRASPLAT_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.KrasplatAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Sends both secret words one after the other, ahead of the commission. The
                    ' enable and filter flags go through Int.
                    AddArgsToString(MsgCmd, Int(.UseKrasplat), .KrasplatSecretWord, .KrasplatSecretWord2,
                                    .OnlinePayComm_Krasplat, Int(.UseKrasplatIPFilter), allowedIP.Trim(";"))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KRASPLAT_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_GOROD74_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.Gorod74_AllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    Dim LinkedGUIDs = New System.Text.StringBuilder()
                    ' Builds the linked GUID list the same way as the Tinkoff handler:
                    ' semicolon-joined Long values with the trailing semicolon removed.
                    For Each gu As Long In MyParams.Gorod74_LinkedGUIDs
                        LinkedGUIDs.Append(gu & ";")
                    Next
                    ' The login and password come right after the enable flag. After the GUID list
                    ' come the standard-title flag, Gorod74Title, Gorod74MinPlat and
                    ' Gorod74ServiceID, in that order.
                    AddArgsToString(MsgCmd, Int(.UseGorod74), .Gorod74Login, .Gorod74Password,
                                    .OnlinePayComm_Gorod74, Int(.UseGorod74IPFilter), allowedIP.Trim(";"), LinkedGUIDs.ToString.TrimEnd(";"), Int(.UseGorod74StdTitle), .Gorod74Title, .Gorod74MinPlat, .Gorod74ServiceID)

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_GOROD74_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_COMEPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.ComepayAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Comepay passes its enable and filter values without Int. ComepaySecretWord
                    ' sits between the enable flag and OnlinePayComm_Compay.
                    AddArgsToString(MsgCmd, .UseComepay, .ComepaySecretWord, .OnlinePayComm_Compay, .UseComepayIPFilter, allowedIP.Trim(";"))

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_COMEPAY_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_GET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    Dim allowedIP = Join(.GlobalMoneyAllowedIP.ToArray(), ";")
                    If IsNothing(allowedIP) Then allowedIP = ""
                    ' Starts with the same four values as City24, then adds GlobalMoneyServiceID,
                    ' GlobalMoney_MinPlat and GlobalMoney_MaxPlat.
                    AddArgsToString(MsgCmd, Int(.UseGlobalMoney), .OnlinePayComm_GlobalMoney, Int(.UseGlobalMoneyIPFilter), allowedIP.Trim(";"), .GlobalMoneyServiceID,
                                    .GlobalMoney_MinPlat, .GlobalMoney_MaxPlat)

                    SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_GLOBALMONEY_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reports the business options, with no address list and no credentials.
    ''' </summary>
    Friend Sub Service_GET_BUSINESS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    ' The message is just two Int-converted values, UseBusinessRU then
                    ' BusinessLogs.
                    AddArgsToString(MsgCmd, Int(.UseBusinessRU), Int(.BusinessLogs))

                    SBG.Send(ConnectedTerminal, "SET_BUSINESS_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Reports the InitPRO options under the same administrator check and reply pattern as the
    ''' provider handlers.
    ''' </summary>
    Friend Sub Service_GET_INITPRO_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.Administration) Then
                Dim MsgCmd As New Text.StringBuilder

                With MyParams
                    ' Sends three Int-converted flags, followed by InitPRO_SMSafterPayText as it
                    ' is stored.
                    AddArgsToString(MsgCmd, Int(.UseInitPRO), Int(.InitPROLogs), Int(.InitPRO_SMSafterPay), .InitPRO_SMSafterPayText)

                    SBG.Send(ConnectedTerminal, "SET_INITPRO_PARAMS", {MsgCmd.ToString}, False)
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End With
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
