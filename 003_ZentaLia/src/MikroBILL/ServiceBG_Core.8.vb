Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Applies an administrator's Onpay settings from the command fields, which start at index 1.
    ''' Nothing changes when the cashier is missing or lacks administration rights. The caller gets
    ''' no reply either way.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ONPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        ' Fields are assigned one at a time. A bad value or a short command throws
                        ' part way through, leaving the earlier fields changed in memory while the
                        ' web config is not written and the sync flag stays unset. CBool accepts
                        ' "True"/"False" or a numeric string, where zero means False.
                        .UseOnpay = CBool(MyCommand(1))
                        .Onpay_Login = MyCommand(2)
                        .Onpay_SecretCode = MyCommand(3)
                        .Onpay_VerifyAddress = MyCommand(4)
                        .Onpay_Email = MyCommand(5)
                        ' CSng follows the current culture, so the other decimal separator is
                        ' swapped in first. Without that, a commission typed with the wrong
                        ' separator would fail to convert.
                        .OnlinePayComm_Onpay = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .OnlinePayComm_Onpay2 = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .Onpay_ProviderComission = CBool(MyCommand(8))
                        .Onpay_MinPlat = CSng(MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseOnpayIPFilter = CBool(MyCommand(10))
                        .OnpayAllowedIP.Clear()
                        .OnpayAllowedIP.AddRange(Split(MyCommand(11).Trim(";"c), ";"))
                        .Onpay_LinkedGUIDs.Clear()
                        ' Empty and non-numeric pieces are dropped, so "5;;x;7" links only 5 and
                        ' 7.
                        For Each item As String In MyCommand(12).Split(";"c)
                            If IsNumeric(item) Then .Onpay_LinkedGUIDs.Add(CLng(item))
                        Next
                        .UseOnpayStdTitle = CBool(MyCommand(13))
                        .OnpayTitle = MyCommand(14)

                        ' The sync flag is raised only after the config write returns, so a write
                        ' that throws leaves nothing marked for sync.
                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ' Every failure ends here and is only logged. Whatever fields were assigned before the
            ' failure keep their new values.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Click2 settings, following the same permission check, field order and failure rules as the
    ''' Onpay handler.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK2_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseClick2 = CBool(MyCommand(1))
                        .OnlinePayComm_2Click = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseClick2IPFilter = CBool(MyCommand(3))
                        .Click2IdentOptions = CInt(MyCommand(4))
                        .Click2AllowedIP.Clear()
                        .Click2AllowedIP.AddRange(Split(MyCommand(5).Trim(";"c), ";"))

                        .Click2CompanyID = MyCommand(6)
                        .Click2ServiceID = MyCommand(7)
                        .Click2ServiceName = MyCommand(8)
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
    ''' Privat24 settings, following the same rules as the Onpay handler. Decimal fields get the
    ''' separator swap, and IP lists are split on semicolons.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PRIVAT24_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UsePrivat24 = CBool(MyCommand(1))
                        .OnlinePayComm_Privat24 = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UsePrivat24IPFilter = CBool(MyCommand(3))
                        .PrivatIdentOptions = CInt(MyCommand(4))
                        .Privat24AllowedIP.Clear()
                        .Privat24AllowedIP.AddRange(Split(MyCommand(5).Trim(";"c), ";"))

                        .Privat24CompanyID = MyCommand(6)
                        .Privat24ServiceID = MyCommand(7)
                        .Privat24ServiceName = MyCommand(8)
                        .Privat24InWEB = CBool(MyCommand(9))
                        .Privat24_Token = MyCommand(10)
                        .UsePrivat24StdTitle = CBool(MyCommand(11))
                        .Privat24Title = MyCommand(12)
                        .Privat24_MinPlat = CSng(MyCommand(13).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_KASPI_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseKASPI = CBool(MyCommand(1))
                        .OnlinePayComm_KASPI = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseKASPIIPFilter = CBool(MyCommand(3))
                        .KASPIAllowedIP.Clear()
                        .KASPIAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_RNKB_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseRNKB = CBool(MyCommand(1))
                        .OnlinePayComm_RNKB = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseRNKBIPFilter = CBool(MyCommand(3))
                        .RNKBAllowedIP.Clear()
                        .RNKBAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseOSMP_SBRF = CBool(MyCommand(1))
                        .OnlinePayComm_OSMP_SBRF = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseOSMPIPFilter_SBRF = CBool(MyCommand(3))
                        .OSMPAllowedIP_SBRF.Clear()
                        .OSMPAllowedIP_SBRF.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_IDRAM_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseiDRAM = CBool(MyCommand(1))
                        .OnlinePayComm_iDRAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseiDRAMIPFilter = CBool(MyCommand(3))
                        .iDRAMAllowedIP.Clear()
                        .iDRAMAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP2_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseOSMP = CBool(MyCommand(1))
                        .OnlinePayComm_OSMP = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseOSMPIPFilter = CBool(MyCommand(3))
                        .OSMPAllowedIP.Clear()
                        .OSMPAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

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
    ''' Qiwi settings. The provider ID is trimmed before storing, unlike the other text fields.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseQiwi = CBool(MyCommand(1))
                        .OnlinePayComm_OSMP_Qiwi = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .UseOSMPIPFilter_Qiwi = CBool(MyCommand(3))

                        .OSMPAllowedIP_Qiwi.Clear()
                        .OSMPAllowedIP_Qiwi.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        .OSMP_Qiwi_ProviderID = MyCommand(5).Trim

                        WriteWEBConfig(True)
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_SMS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseSMSPayment = CBool(MyCommand(1))
                        .OnlinePayComm_SMS = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        .SmsPaymentReadInterval = CInt(MyCommand(3))
                        .SmsPaymentKeyWord = MyCommand(4)
                        .SmsPaymentDeleteSmsAfterRead = CBool(MyCommand(5))
                        .SmsPaymentLimit = CInt(MyCommand(6))
                        .SMSPaymentPIN = MyCommand(7)

                        .SmsPaymentTrustedSenders.Clear()
                        .SmsPaymentTrustedSenders.AddRange(Split(MyCommand(8), "-*/"))

                        .SmsPaymentParams.Clear()
                        .SmsPaymentParams.AddRange(Split(MyCommand(9), "-*/"))

                        .SmsPaymentReplacedChars.Clear()
                        .SmsPaymentReplacedChars.AddRange(Split(MyCommand(10), "-*/"))

                        .SmsPaymentRemovedChars.Clear()
                        .SmsPaymentRemovedChars.AddRange(Split(MyCommand(11), "-*/"))

                        .SmsPayment_Port = MyCommand(12)
                        .SMSPaymentComment = MyCommand(13)

                        ' A reader is started only when none exists yet and the channel is
                        ' switched on. Switching the option off does not stop a running reader,
                        ' and switching it on again never starts a second one.
                        If IsNothing(BG_SMS_Read) And .UseSMSPayment Then
                            BG_SMS_Read = New SMS_BG_Read
                            BG_SMS_Read_Thread = New Threading.Thread(AddressOf BG_SMS_Read.Go)
                            ' A failure to name the thread is ignored so the reader still starts.
                            Try
                                BG_SMS_Read_Thread.Name = "SMS_Reader"
                            Catch ex As Exception

                            End Try
                            BG_SMS_Read_Thread.Start()
                        End If

                        ' Only the sync flag is set here; the web config is not rewritten by this
                        ' handler.
                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Friend Sub Service_SET_ONLINE_PAYMENT_EMAIL_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseEmailPayment = CBool(MyCommand(1))
                        .OnlinePayComm_Email = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .EmailPaymentPOP3_Login = MyCommand(3)
                        .EmailPaymentPOP3_Pass = MyCommand(4)
                        .EmailPaymentPOP3_Port = CInt(MyCommand(5))
                        .EmailPaymentPOP3_Srv = MyCommand(6)
                        .EmailPaymentPOP3_SSL = CBool(MyCommand(7))
                        .EmailPaymentReadInterval = CInt(MyCommand(8))

                        .EmailPaymentTrustedSenders.Clear()
                        .EmailPaymentTrustedSenders.AddRange(Split(MyCommand(9), "-*/"))

                        .EmailPaymentKeyWord = MyCommand(10)
                        .EmailPaymentDeleteMailAfterRead = CBool(MyCommand(11))
                        .EmailPaymentLimit = CInt(MyCommand(12))

                        .EmailPaymentParams.Clear()
                        .EmailPaymentParams.AddRange(Split(MyCommand(13), "-*/"))

                        .EmailPaymentReplacedChars.Clear()
                        .EmailPaymentReplacedChars.AddRange(Split(MyCommand(14), "-*/"))

                        .EmailPaymentRemovedChars.Clear()
                        .EmailPaymentRemovedChars.AddRange(Split(MyCommand(15), "-*/"))

                        .EmailPaymentTrustedSenders.Clear()
                        .EmailPaymentTrustedSenders.AddRange(Split(MyCommand(16), "-*/"))

                        .EmailPaymentComment = MyCommand(17)

                        .EmailPaymentMinPayment = CSng(MyCommand(18).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        ' The same rule applies as for SMS: at most one POP3 reader, created only
                        ' when the option is on, and not stopped when it is turned off.
                        If IsNothing(BG_Mailing) And .UseEmailPayment Then
                            BG_Mailing = New Mail_BG
                            POP3_Read_Thread = New Threading.Thread(AddressOf BG_Mailing.Go)
                            Try
                                POP3_Read_Thread.Name = "POP3_Reader"
                            Catch ex As Exception

                            End Try
                            POP3_Read_Thread.Start()
                        End If

                        .NeedToSync_Config_Online_Payments = True
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' QiwiBox settings, with linked IDs parsed the same way as for Onpay.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_QIWIBOX_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    With MyParams
                        .UseQiwiBox = CBool(MyCommand(1))
                        .OnlinePayComm_QIWI = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                        .QiwiPurse = MyCommand(3)
                        ' CLng throws on a non-numeric box ID. That aborts the update after the
                        ' purse has already changed and before the config is written.
                        .QiwiBox_ID = CLng(MyCommand(4))
                        .QiwiBox_LinkedGUIDs.Clear()
                        For Each item As String In MyCommand(5).Split(";"c)
                            If IsNumeric(item) Then .QiwiBox_LinkedGUIDs.Add(CLng(item))
                        Next
                        .UseQiwiBoxStdTitle = CBool(MyCommand(6))
                        .QiwiBoxTitle = MyCommand(7)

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
