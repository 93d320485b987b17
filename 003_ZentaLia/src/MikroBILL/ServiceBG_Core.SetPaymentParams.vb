' Handles administrative commands that replace one online payment provider's settings at a time in
' the shared MyParams object. Each handler reads a positional string array, where index 0 is not
' read and every later index has a fixed meaning per handler. It converts flags with CBool,
' normalizes decimal text, rebuilds the IP allow-list and linked ID list, then calls
' WriteWEBConfig(True) and only afterwards raises NeedToSync_Config_Online_Payments. Callers
' without a CashierInfo or without the Administration permission change nothing. Any exception,
' including a too-short array or an unparsable value, is logged and stops the handler where it
' occurred, leaving already assigned fields in place without the write or the sync flag.
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Expects at least 13 elements: 1 enable flag, 2 key, 3 shop, 4 and 5 the two commission
    ''' values, 6 minimum amount, 7 iframe flag, 8 IP filter flag, 9 semicolon-separated IPs, 10
    ''' semicolon-separated linked IDs, 11 standard-title flag, 12 title; elements past 12 are
    ''' ignored.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYPLUG_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            ' A missing cashier and a cashier lacking Administration both fall through silently:
            ' no field changes, nothing is logged and the config is not rewritten.
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    ' Fields are assigned directly on the live shared object in order, so if a
                    ' later conversion throws, earlier fields keep their new values while the
                    ' write and sync flag below are skipped.
                    With MyParams
                        ' CBool on a string accepts True/False text and numeric text (zero gives
                        ' False, any other number True); other text throws InvalidCastException
                        ' and lands in the Catch.
                        .UsePayplug = CBool(MyCommand(1))
                        .PayPlug_KEY = MyCommand(2)
                        .PayPlug_Shop = MyCommand(3)
                        ' Every occurrence of BadDecimalSeparator is replaced with
                        ' GoodDecimalSeparator before assignment, so the stored value uses one
                        ' separator whichever way the sender formatted it.
                        .OnlinePayComm_PayPlug = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_PayPlug2 = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayplugMinPlat = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayPlug_PayInIframe = CBool(MyCommand(7))
                        .UsePayPlugIPFilter = CBool(MyCommand(8))
                        .PayPlugAllowedIP.Clear()
                        .PayPlugAllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                        .PayPlug_LinkedGUIDs.Clear()
                        ' Only entries passing IsNumeric are kept, so "12;abc;;7" yields 12 and 7
                        ' and an empty string yields an empty list. Decimal text passes IsNumeric
                        ' and CLng rounds halves to even ("2.5" becomes 2); a number beyond the
                        ' Long range throws OverflowException, leaving the list partly filled.
                        ' Duplicates are kept.
                        For Each TmpIt In MyCommand(10).Split(";")
                            If IsNumeric(TmpIt) = True Then .PayPlug_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UsePayPlugStdTitle = CBool(MyCommand(11))
                        .PayPlugTitle = MyCommand(12)
                        ' WriteWEBConfig runs before the sync flag is raised, so if the write
                        ' throws, the flag keeps its previous value and the new in-memory values
                        ' are not marked for syncing.
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' Failures are only logged; this handler gives the caller no other sign that the
            ' update stopped.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Expects at least 11 elements: 1 card-payment enable flag, 2 minimum amount, 3 and 4
    ''' commissions, 5 IP filter flag, 6 IPs, 7 provider-commission flag, 8 linked IDs, 9
    ''' standard-title flag, 10 title. Fields not listed keep their current values.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_LIQPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .EnablePayCreditCards = CBool(MyCommand(1))
                        ' Here the minimum amount precedes the two commissions, the reverse of the
                        ' order in the handler above, so the sender's field order has to match
                        ' each handler individually.
                        .LiqpayMinPlat = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_LiqPay = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_LiqPay2 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseLiqPayIPFilter = CBool(MyCommand(5))
                        .LiqPayAllowedIP.Clear()
                        .LiqPayAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        ' Stored as a flag only; this handler does not use it to adjust the
                        ' commission values it has just set.
                        .LiqPay_ProviderComission = CBool(MyCommand(7))
                        .LiqPay_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(8).Split(";")
                            If IsNumeric(TmpIt) = True Then .LiqPay_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseLiqPayStdTitle = CBool(MyCommand(9))
                        .LiqpayTitle = MyCommand(10)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 13 elements: 1 enable flag, 2 shop ID, 3 shop key, 4 iframe flag, 5 minimum
    ''' amount, 6 and 7 commissions, 8 IP filter flag, 9 IPs, 10 linked IDs, 11 standard-title flag,
    ''' 12 title.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYEER_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .EnablePayWithPayeer = CBool(MyCommand(1))
                        .PayeerShopID = MyCommand(2)
                        .PayeerShopKey = MyCommand(3)
                        ' Writes PayInIframe, a different field from the PayPlug_PayInIframe set
                        ' by the first handler, so the two iframe settings stay independent.
                        .PayInIframe = CBool(MyCommand(4))
                        .PayeerMinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Payeer = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Payeer2 = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayeerIPFilter = CBool(MyCommand(8))
                        .PayeerAllowedIP.Clear()
                        .PayeerAllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                        .Payeer_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(10).Split(";")
                            If IsNumeric(TmpIt) = True Then .Payeer_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UsePayeerStdTitle = CBool(MyCommand(11))
                        .PayeerTitle = MyCommand(12)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 13 elements: 1 enable flag, 2 login, 3 and 4 the two passwords, 5 first
    ''' commission, 6 IP filter flag, 7 provider-commission flag, 8 second commission, 9 IPs, 10
    ''' linked IDs, 11 standard-title flag, 12 title. No minimum amount is read.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ROBOKASSA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .Use_ROBOKASSA = CBool(MyCommand(1))
                        .ROBOKASSA_Login = MyCommand(2)
                        .ROBOKASSA_Password = MyCommand(3)
                        .ROBOKASSA_Password2 = MyCommand(4)
                        .OnlinePayComm_ROBOKASSA = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Use_ROBOKASSA_IPFilter = CBool(MyCommand(6))
                        .ROBOKASSA_ProviderComission = CBool(MyCommand(7))
                        ' The second commission sits at index 8, after the two flags rather than
                        ' beside the first commission at index 5; misplacing them need not throw,
                        ' since CBool accepts numeric text and the values would just land in the
                        ' wrong fields.
                        .OnlinePayComm_ROBOKASSA2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .ROBOKASSA_AllowedIP.Clear()
                        .ROBOKASSA_AllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                        .ROBOKASSA_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(10).Split(";")
                            If IsNumeric(TmpIt) = True Then .ROBOKASSA_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseROBOKASSAStdTitle = CBool(MyCommand(11))
                        .ROBOKASSA_Title = MyCommand(12)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 10 elements: 1 enable flag, 2 first commission, 3 IP filter flag, 4 IPs, 5
    ''' minimum amount, 6 linked IDs, 7 standard-title flag, 8 title, 9 second commission. The next
    ''' two handlers share this layout.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_IPAYUA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseiPay = CBool(MyCommand(1))
                        .OnlinePayComm_iPay = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseiPayIPFilter = CBool(MyCommand(3))
                        .iPayAllowedIP.Clear()
                        .iPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .iPay_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .iPay_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(6).Split(";")
                            If IsNumeric(TmpIt) = True Then .iPay_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseiPayStdTitle = CBool(MyCommand(7))
                        .iPayTitle = MyCommand(8)
                        ' The second commission comes last at index 9, after the title, unlike the
                        ' layouts of the earlier handlers in this module.
                        .OnlinePayComm_iPay2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same ten-element layout as the previous handler, index for index, writing into its own set
    ''' of fields.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseClick = CBool(MyCommand(1))
                        .OnlinePayComm_Click = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseClickIPFilter = CBool(MyCommand(3))
                        .ClickAllowedIP.Clear()
                        .ClickAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .Click_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Click_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(6).Split(";")
                            If IsNumeric(TmpIt) = True Then .Click_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseClickStdTitle = CBool(MyCommand(7))
                        .ClickTitle = MyCommand(8)
                        .OnlinePayComm_Click2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same ten-element layout as the two previous handlers; it differs only in calling
    ''' ReadPaymentParams before the config write.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYME_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UsePayMe = CBool(MyCommand(1))
                        .OnlinePayComm_PayMe = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayMeIPFilter = CBool(MyCommand(3))
                        .PayMeAllowedIP.Clear()
                        .PayMeAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .PayMe_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayMe_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(6).Split(";")
                            If IsNumeric(TmpIt) = True Then .PayMe_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UsePayMeStdTitle = CBool(MyCommand(7))
                        .PayMeTitle = MyCommand(8)
                        .OnlinePayComm_PayMe2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' The only handler that calls ReadPaymentParams, placed after every field
                        ' has been assigned and before WriteWEBConfig; if it throws, the write and
                        ' the sync flag are skipped like any other failure.
                        ReadPaymentParams(Nothing, True)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 13 elements: 1 enable flag, 2 first commission, 3 IP filter flag, 4 IPs, 5
    ''' username, 6 password, 7 minimum amount, 8 test-mode flag, 9 linked IDs, 10 standard-title
    ''' flag, 11 title, 12 second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SBERBANK_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseSberbank = CBool(MyCommand(1))
                        .OnlinePayComm_Sberbank = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseSberbankIPFilter = CBool(MyCommand(3))
                        .SberbankAllowedIP.Clear()
                        .SberbankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .SberbankUsername = MyCommand(5)
                        .SberbankPassword = MyCommand(6)
                        .Sberbank_MinPlat = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' Parsed with CBool like the other flags, so "0" or "False" clears test
                        ' mode and any non-zero number sets it.
                        .Sberbank_IsTest = CBool(MyCommand(8))
                        .Sberbank_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(9).Split(";")
                            If IsNumeric(TmpIt) = True Then .Sberbank_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseSberbankStdTitle = CBool(MyCommand(10))
                        .SberbankTitle = MyCommand(11)
                        .OnlinePayComm_Sberbank2 = MyCommand(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 10 elements: 1 enable flag, 2 first commission, 3 IP filter flag, 4 IPs, 5
    ''' linked IDs, 6 standard-title flag, 7 title, 8 second commission, 9 minimum amount. Unlike
    ''' the ten-element layout above, linked IDs come at 5 and the minimum amount is last.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYHUB_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UsePayHUB = CBool(MyCommand(1))
                        .OnlinePayComm_PayHUB = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayHUBIPFilter = CBool(MyCommand(3))
                        .PayHUBAllowedIP.Clear()
                        .PayHUBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .PayHUB_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(5).Split(";")
                            If IsNumeric(TmpIt) = True Then .PayHUB_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UsePayHUBStdTitle = CBool(MyCommand(6))
                        .PayHUBTitle = MyCommand(7)
                        .OnlinePayComm_PayHUB2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' Read last, so a nine-element array updates every other field here, then
                        ' throws IndexOutOfRangeException and skips the write and sync flag.
                        .PayHUBMinPlat = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Expects at least 12 elements: 1 enable flag, 2 first commission, 3 IP filter flag, 4 IPs, 5
    ''' shop ID, 6 shop key, 7 linked IDs, 8 standard-title flag, 9 title, 10 and 11 the second and
    ''' third commissions. This is the only handler here with three commission fields and no minimum
    ''' amount.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YAKASSA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseYaKassa = CBool(MyCommand(1))
                        .OnlinePayComm_YaKassa = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseYaKassaIPFilter = CBool(MyCommand(3))
                        .YaKassaAllowedIP.Clear()
                        .YaKassaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .YaKassaShopID = MyCommand(5)
                        .YaKassaShopKey = MyCommand(6)
                        .YaKassa_LinkedGUIDs.Clear()
                        For Each TmpIt In MyCommand(7).Split(";")
                            If IsNumeric(TmpIt) = True Then .YaKassa_LinkedGUIDs.Add(CLng(TmpIt))
                        Next
                        .UseYandexKassaStdTitle = CBool(MyCommand(8))
                        .YandexKassaTitle = MyCommand(9)
                        .OnlinePayComm_YaKassa2 = MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_YaKassa3 = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
