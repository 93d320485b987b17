' Applies online payment provider settings sent as positional string commands. Each handler copies
' entries of a MyCommand array into the shared MyParams object, then calls WriteWEBConfig to
' persist them. Every handler acts only for a non-null cashier holding the Administration
' permission, and otherwise returns without changing anything. All handlers follow one pattern:
' they normalize decimal separators, clear and rebuild the IP allow-lists and linked-ID lists from
' semicolon-separated text, and pass any exception to ErrorToLog, which swallows it. Index 0 of
' MyCommand is never read, and these bodies do not use the ConnectedTerminal and SBG arguments.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Expects MyCommand to hold at least 11 elements (indices 1 to 10) in the LiqPay order shown;
    ''' the sender must build the array in exactly this order, since each field is taken by
    ''' position, not by name.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_LIQPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' A missing cashier, or one without Administration rights, falls through both If
            ' blocks silently: no field changes, nothing is written, and nothing is logged or
            ' returned.
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        ' Assignments run in order and are not rolled back: if a later index is
                        ' missing or a value cannot be assigned, the fields already set keep their
                        ' new values in MyParams, WriteWEBConfig is skipped, and the exception
                        ' goes to the Catch below.
                        .EnablePayCreditCards = MyCommand(1)

                        ' Amounts and commissions pass through Replace, so a value typed with
                        ' BadDecimalSeparator reaches MyParams with GoodDecimalSeparator instead;
                        ' only these numeric fields are normalized, while flags, titles and
                        ' ProviderComission at index 7 are assigned as received.
                        .LiqpayMinPlat = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_LiqPay = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_LiqPay2 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseLiqPayIPFilter = MyCommand(5)
                        .LiqPayAllowedIP.Clear()
                        .LiqPayAllowedIP.AddRange(Split(MyCommand(6).Trim(";"), ";"))
                        .LiqPay_ProviderComission = MyCommand(7)
                        .LiqPay_LinkedGUIDs.Clear()
                        ' The linked-ID list uses String.Split without Trim and relies on
                        ' IsNumeric instead: for "12;ab;;7;" the pieces "ab" and the empty ones
                        ' are skipped, and only "12" and "7" are added.
                        For Each TMP_MGUID In MyCommand(8).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .LiqPay_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseLiqPayStdTitle = MyCommand(9)
                        .LiqpayTitle = MyCommand(10)

                        ' Sits after every assignment in the With block, so it is reached only
                        ' when all of them succeeded.
                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller gets no result telling it
            ' whether the new settings were saved.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Payeer layout needs 13 elements (indices 1 to 12); indices 2 and 3 carry the shop ID and
    ''' key, stored as received without trimming or normalization, and index 4 sets PayInIframe.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYEER_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .EnablePayWithPayeer = MyCommand(1)

                        .PayeerShopID = MyCommand(2)
                        .PayeerShopKey = MyCommand(3)
                        .PayInIframe = MyCommand(4)

                        ' The minimum payment and both commission values at indices 5 to 7 are the
                        ' only Payeer fields passed through separator normalization.
                        .PayeerMinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Payeer = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Payeer2 = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayeerIPFilter = MyCommand(8)
                        .PayeerAllowedIP.Clear()
                        ' Same allow-list rebuild as for LiqPay: outer semicolons are trimmed,
                        ' inner empty entries are kept.
                        .PayeerAllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                        .Payeer_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(10).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .Payeer_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UsePayeerStdTitle = MyCommand(11)
                        .PayeerTitle = MyCommand(12)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The ROBOKASSA layout needs 13 elements; its two commission fields are not adjacent, with the
    ''' first at index 5 and the second at index 8, and the IP-filter flag and ProviderComission sit
    ''' between them.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ROBOKASSA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .Use_ROBOKASSA = MyCommand(1)
                        .ROBOKASSA_Login = MyCommand(2)
                        ' Both passwords, like the login, are copied as received with no
                        ' transformation.
                        .ROBOKASSA_Password = MyCommand(3)
                        .ROBOKASSA_Password2 = MyCommand(4)
                        .OnlinePayComm_ROBOKASSA = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Use_ROBOKASSA_IPFilter = MyCommand(6)
                        .ROBOKASSA_ProviderComission = MyCommand(7)
                        .OnlinePayComm_ROBOKASSA2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .ROBOKASSA_AllowedIP.Clear()
                        ' The allow-list text comes at index 9, after the second commission,
                        ' whereas for LiqPay it directly follows the filter flag.
                        .ROBOKASSA_AllowedIP.AddRange(Split(MyCommand(9).Trim(";"), ";"))
                        .ROBOKASSA_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(10).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .ROBOKASSA_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseROBOKASSAStdTitle = MyCommand(11)
                        .ROBOKASSA_Title = MyCommand(12)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' iPay, Click and PayMe share one 10-element layout: 1 enable flag, 2 commission, 3 IP-filter
    ''' flag, 4 allow-list, 5 minimum payment, 6 linked IDs, 7 standard-title flag, 8 title, 9
    ''' second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_IPAYUA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseiPay = MyCommand(1)
                        .OnlinePayComm_iPay = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseiPayIPFilter = MyCommand(3)
                        .iPayAllowedIP.Clear()
                        .iPayAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .iPay_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .iPay_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(6).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .iPay_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseiPayStdTitle = MyCommand(7)
                        .iPayTitle = MyCommand(8)
                        ' The second commission arrives last, at index 9, so a shorter array fails
                        ' here only after every other iPay field has already changed in memory.
                        .OnlinePayComm_iPay2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same field order as the iPay handler, applied to the Click fields of MyParams.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseClick = MyCommand(1)
                        .OnlinePayComm_Click = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseClickIPFilter = MyCommand(3)
                        .ClickAllowedIP.Clear()
                        .ClickAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .Click_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Click_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(6).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .Click_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseClickStdTitle = MyCommand(7)
                        .ClickTitle = MyCommand(8)
                        .OnlinePayComm_Click2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as the iPay handler; of the handlers here, only PayMe calls ReadPaymentParams
    ''' before saving.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYME_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePayMe = MyCommand(1)
                        .OnlinePayComm_PayMe = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayMeIPFilter = MyCommand(3)
                        .PayMeAllowedIP.Clear()
                        .PayMeAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .PayMe_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayMe_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(6).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .PayMe_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UsePayMeStdTitle = MyCommand(7)
                        .PayMeTitle = MyCommand(8)
                        .OnlinePayComm_PayMe2 = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        ' Called after every PayMe field is assigned and before WriteWEBConfig, so
                        ' it runs with MyParams already holding the new PayMe values; an exception
                        ' from it also skips the write.
                        ReadPaymentParams(Nothing, True)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Sberbank layout needs 13 elements: the credentials sit at indices 5 and 6, the test-mode
    ''' flag at 8, and the second commission comes last at 12.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SBERBANK_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseSberbank = MyCommand(1)
                        .OnlinePayComm_Sberbank = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseSberbankIPFilter = MyCommand(3)
                        .SberbankAllowedIP.Clear()
                        .SberbankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .SberbankUsername = MyCommand(5)
                        .SberbankPassword = MyCommand(6)
                        .Sberbank_MinPlat = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        ' The test-mode flag is assigned as received, with no separator handling.
                        .Sberbank_IsTest = MyCommand(8)

                        .Sberbank_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(9).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .Sberbank_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseSberbankStdTitle = MyCommand(10)
                        .SberbankTitle = MyCommand(11)
                        .OnlinePayComm_Sberbank2 = MyCommand(12).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The PayHUB layout needs 10 elements and carries no credentials; its minimum payment is the
    ''' last value, at index 9, after the second commission.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYHUB_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePayHUB = MyCommand(1)
                        .OnlinePayComm_PayHUB = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UsePayHUBIPFilter = MyCommand(3)
                        .PayHUBAllowedIP.Clear()
                        .PayHUBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .PayHUB_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(5).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .PayHUB_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UsePayHUBStdTitle = MyCommand(6)
                        .PayHUBTitle = MyCommand(7)
                        .OnlinePayComm_PayHUB2 = MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayHUBMinPlat = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The YaKassa layout needs 12 elements; it carries three commission values at indices 2, 10
    ''' and 11, plus the shop ID and key at 5 and 6.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YAKASSA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseYaKassa = MyCommand(1)
                        .OnlinePayComm_YaKassa = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseYaKassaIPFilter = MyCommand(3)
                        .YaKassaAllowedIP.Clear()
                        .YaKassaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"), ";"))
                        .YaKassaShopID = MyCommand(5)
                        .YaKassaShopKey = MyCommand(6)
                        .YaKassa_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(7).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .YaKassa_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseYandexKassaStdTitle = MyCommand(8)
                        .YandexKassaTitle = MyCommand(9)
                        .OnlinePayComm_YaKassa2 = MyCommand(10).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' This third commission value exists only for YaKassa, so a sender that
                        ' omits index 11 makes the handler throw here and skip the save.
                        .OnlinePayComm_YaKassa3 = MyCommand(11).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Yandex layout needs 12 elements; indices 2 to 5 hold ProviderComission, two commissions
    ''' and the minimum payment, and index 7 sets Ya_PhonePay between the IP-filter flag and the
    ''' allow-list.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_YANDEX_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseYa = MyCommand(1)
                        ' ProviderComission is assigned without separator normalization, unlike
                        ' the three amounts that follow it.
                        .Ya_ProviderComission = MyCommand(2)
                        .OnlinePayComm_Ya = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Ya2 = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .Ya_MinPlat = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseYandexIPFilter = MyCommand(6)
                        .Ya_PhonePay = MyCommand(7)
                        .YandexAllowedIP.Clear()
                        .YandexAllowedIP.AddRange(Split(MyCommand(8).Trim(";"), ";"))
                        .YaMoney_LinkedGUIDs.Clear()
                        For Each TMP_MGUID In MyCommand(9).Split(";")
                            If IsNumeric(TMP_MGUID) Then
                                .YaMoney_LinkedGUIDs.Add(TMP_MGUID)
                            End If
                        Next
                        .UseYandexStdTitle = MyCommand(10)
                        .YandexTitle = MyCommand(11)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The smallest layout, needing five elements: enable flag, IP-filter flag, allow-list and one
    ''' commission, with no linked-ID list, title or minimum payment.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_GOSBANKSU_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseGosBankSU = MyCommand(1)
                        .UseGosBankSU_IPFilter = MyCommand(2)
                        .GosBankSU_AllowedIP.Clear()
                        .GosBankSU_AllowedIP.AddRange(Split(MyCommand(3).Trim(";"), ";"))
                        ' Only this handler removes an empty entry after rebuilding its
                        ' allow-list, so an empty allow-list text leaves the list empty rather
                        ' than holding one zero-length address; Remove takes out only the first
                        ' empty entry, so empties from doubled semicolons can remain.
                        .GosBankSU_AllowedIP.Remove("")

                        ' Here the commission comes after the allow-list, at index 4, whereas the
                        ' other providers send it before their list.
                        .OnlinePayComm_GosBankSU = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Module
End Namespace
