' Each handler applies one online-payment provider's settings sent as a positional command array,
' where the values begin at index 1. The caller must be a cashier with Administration permission;
' otherwise nothing happens. A handler copies the fields into the shared MyParams object and then
' persists them with WriteWEBConfig. The SMS and e-mail handlers instead start their background
' reader thread if one is not already running. Any exception is logged, and the update stops at
' the failing step, so fields assigned before it remain in MyParams and the config is not written.
Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Comepay layout: 1 enable flag, 2 secret word, 3 commission, 4 IP-filter flag, 5
    ''' semicolon-separated allowed IPs; a shorter array throws when the first missing index is
    ''' read.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_COMEPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            ' A missing cashier, or one without Administration permission, makes the call a silent
            ' no-op: MyParams is untouched and no reply or error is produced.
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        ' Values are assigned straight from the strings; any conversion to the
                        ' property's type happens implicitly, and a value that cannot convert
                        ' throws into the outer Catch.
                        .UseComepay = MyCommand(1)
                        .ComepaySecretWord = MyCommand(2)
                        ' Every BadDecimalSeparator in the commission text is replaced by
                        ' GoodDecimalSeparator, so the stored number always uses the same
                        ' separator whatever the sender typed.
                        .OnlinePayComm_Compay = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseComepayIPFilter = MyCommand(4)

                        ' Clearing first makes the new list replace the old one instead of being
                        ' appended to it.
                        .ComepayAllowedIP.Clear()
                        .ComepayAllowedIP.AddRange(Split(MyCommand(5).Trim(";"c), ";"))

                        ' Runs only after every field above has been assigned, so the written
                        ' config reflects the complete new set of values.
                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ' The exception is logged and swallowed; the caller gets no signal that the settings
            ' were only partly applied.
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Onpay layout: 1 enable, 2 login, 3 secret code, 4 verify address, 5 e-mail, 6 and 7 two
    ''' commissions, 8 provider commission, 9 minimum payment, 10 IP-filter flag, 11 allowed IPs, 12
    ''' linked GUIDs, 13 standard-title flag, 14 title.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_ONPAY_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseOnpay = MyCommand(1)
                        .Onpay_Login = MyCommand(2)
                        .Onpay_SecretCode = MyCommand(3)
                        .Onpay_VerifyAddress = MyCommand(4)
                        .Onpay_Email = MyCommand(5)
                        .OnlinePayComm_Onpay = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .OnlinePayComm_Onpay2 = MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' Stored as sent, without the decimal-separator replacement applied to
                        ' fields 6, 7 and 9.
                        .Onpay_ProviderComission = MyCommand(8)
                        .Onpay_MinPlat = MyCommand(9).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseOnpayIPFilter = MyCommand(10)

                        .OnpayAllowedIP.Clear()
                        .OnpayAllowedIP.AddRange(Split(MyCommand(11).Trim(";"c), ";"))

                        .Onpay_LinkedGUIDs.Clear()
                        ' Only pieces that IsNumeric accepts are kept, so "12;abc;;7" stores 12
                        ' and 7; empty and non-numeric pieces are dropped rather than raising an
                        ' error.
                        For Each s As String In MyCommand(12).Split(";")
                            If IsNumeric(s) Then
                                .Onpay_LinkedGUIDs.Add(s)
                            End If
                        Next

                        .UseOnpayStdTitle = MyCommand(13)
                        .OnpayTitle = MyCommand(14)

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Click2 layout: 1 enable, 2 commission, 3 IP-filter flag, 4 identification options, 5 allowed
    ''' IPs, 6 company ID, 7 service ID, 8 service name.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_CLICK2_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseClick2 = MyCommand(1)
                        .OnlinePayComm_2Click = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UseClick2IPFilter = MyCommand(3)

                        .Click2IdentOptions = MyCommand(4)

                        .Click2AllowedIP.Clear()
                        .Click2AllowedIP.AddRange(Split(MyCommand(5).Trim(";"c), ";"))

                        .Click2CompanyID = MyCommand(6)
                        .Click2ServiceID = MyCommand(7)
                        .Click2ServiceName = MyCommand(8)

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Privat24 layout: 1 enable, 2 commission, 3 IP-filter flag, 4 identification options, 5
    ''' allowed IPs, 6 to 8 company, service ID and name, 9 in-web flag, 10 token, 11 standard-title
    ''' flag, 12 title, 13 minimum payment.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PRIVAT24_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePrivat24 = MyCommand(1)
                        .OnlinePayComm_Privat24 = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .UsePrivat24IPFilter = MyCommand(3)

                        .PrivatIdentOptions = MyCommand(4)

                        .Privat24AllowedIP.Clear()
                        .Privat24AllowedIP.AddRange(Split(MyCommand(5).Trim(";"c), ";"))

                        .Privat24CompanyID = MyCommand(6)
                        .Privat24ServiceID = MyCommand(7)
                        .Privat24ServiceName = MyCommand(8)
                        .Privat24InWEB = MyCommand(9)

                        .Privat24_Token = MyCommand(10)

                        .UsePrivat24StdTitle = MyCommand(11)
                        .Privat24Title = MyCommand(12)

                        ' The minimum payment is separator-normalised like the commission in field
                        ' 2.
                        .Privat24_MinPlat = MyCommand(13).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' KASPI takes the shortest layout: 1 enable, 2 commission, 3 IP-filter flag, 4 allowed IPs.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_KASPI_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseKASPI = MyCommand(1)
                        .OnlinePayComm_KASPI = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseKASPIIPFilter = MyCommand(3)
                        .KASPIAllowedIP.Clear()
                        .KASPIAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Same four-field layout as KASPI, written to the OSMP settings with the _SBRF suffix.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseOSMP_SBRF = MyCommand(1)
                        .OnlinePayComm_OSMP_SBRF = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseOSMPIPFilter_SBRF = MyCommand(3)
                        .OSMPAllowedIP_SBRF.Clear()
                        .OSMPAllowedIP_SBRF.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same four-field layout, written to the OSMP settings without a suffix.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP2_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseOSMP = MyCommand(1)
                        .OnlinePayComm_OSMP = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseOSMPIPFilter = MyCommand(3)
                        .OSMPAllowedIP.Clear()
                        .OSMPAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler writes the Qiwi-suffixed OSMP settings plus a provider ID in
    ''' field 5.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseQiwi = MyCommand(1)
                        .OnlinePayComm_OSMP_Qiwi = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .UseOSMPIPFilter_Qiwi = MyCommand(3)
                        .OSMPAllowedIP_Qiwi.Clear()
                        .OSMPAllowedIP_Qiwi.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                        ' Surrounding whitespace is removed so the stored provider ID matches
                        ' without stray spaces.
                        .OSMP_Qiwi_ProviderID = MyCommand(5).Trim

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' SMS layout: 1 enable, 2 commission, 3 read interval, 4 keyword, 5 delete-after-read, 6
    ''' limit, 7 PIN, 8 to 11 lists, 12 port, 13 comment. Unlike the other handlers, it ends by
    ''' starting a reader thread rather than calling WriteWEBConfig.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_SMS_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseSMSPayment = MyCommand(1)
                        .OnlinePayComm_SMS = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .SmsPaymentReadInterval = MyCommand(3)
                        .SmsPaymentKeyWord = MyCommand(4)
                        .SmsPaymentDeleteSmsAfterRead = MyCommand(5)
                        .SmsPaymentLimit = MyCommand(6)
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

                        ' A reader is created only when none exists and the feature is enabled;
                        ' both operands of And are evaluated. Later calls never create a second
                        ' reader, and disabling the feature here does not stop one that is already
                        ' running.
                        If IsNothing(BG_SMS_Read) And .UseSMSPayment Then
                            BG_SMS_Read = New SMS_BG_Read
                            ' The thread runs BG_SMS_Read.Go, and both objects are kept in module
                            ' fields, which is what the IsNothing check above relies on.
                            BG_SMS_Read_Thread = New Threading.Thread(AddressOf BG_SMS_Read.Go)
                            ' A failure to set the thread name is ignored so that it cannot
                            ' prevent the thread from starting.
                            Try
                                BG_SMS_Read_Thread.Name = "SMS_Reader"
                            Catch ex As Exception

                            End Try

                            BG_SMS_Read_Thread.Start()
                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' E-mail layout: 1 enable, 2 commission, 3 to 7 POP3 login, password, port, server and SSL
    ''' flag, 8 read interval, 9 senders, 10 keyword, 11 delete-after-read, 12 limit, 13 to 15
    ''' parameter, replaced and removed character lists, 16 senders, 17 comment.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_EMAIL_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseEmailPayment = MyCommand(1)
                        .OnlinePayComm_Email = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .EmailPaymentPOP3_Login = MyCommand(3)
                        .EmailPaymentPOP3_Pass = MyCommand(4)
                        .EmailPaymentPOP3_Port = MyCommand(5)
                        .EmailPaymentPOP3_Srv = MyCommand(6)
                        .EmailPaymentPOP3_SSL = MyCommand(7)
                        .EmailPaymentReadInterval = MyCommand(8)

                        .EmailPaymentTrustedSenders.Clear()
                        .EmailPaymentTrustedSenders.AddRange(Split(MyCommand(9), "-*/"))

                        .EmailPaymentKeyWord = MyCommand(10)
                        .EmailPaymentDeleteMailAfterRead = MyCommand(11)
                        .EmailPaymentLimit = MyCommand(12)

                        .EmailPaymentParams.Clear()
                        .EmailPaymentParams.AddRange(Split(MyCommand(13), "-*/"))

                        .EmailPaymentReplacedChars.Clear()
                        .EmailPaymentReplacedChars.AddRange(Split(MyCommand(14), "-*/"))

                        .EmailPaymentRemovedChars.Clear()
                        .EmailPaymentRemovedChars.AddRange(Split(MyCommand(15), "-*/"))

                        .EmailPaymentTrustedSenders.Clear()
                        .EmailPaymentTrustedSenders.AddRange(Split(MyCommand(16), "-*/"))

                        .EmailPaymentComment = MyCommand(17)

                        ' Follows the same start-once rule as the SMS reader: a POP3 reader thread
                        ' runs BG_Mailing.Go only if no Mail_BG instance exists yet and e-mail
                        ' payment is enabled.
                        If IsNothing(BG_Mailing) And .UseEmailPayment Then
                            BG_Mailing = New Mail_BG
                            POP3_Read_Thread = New Threading.Thread(AddressOf BG_Mailing.Go)
                            Try
                                POP3_Read_Thread.Name = "POP3_Reader"
                            Catch ex As Exception

                            End Try

                            POP3_Read_Thread.Start()
                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' QiwiBox layout: 1 enable, 2 commission, 3 purse, 4 box ID, 5 linked GUIDs, 6 standard-title
    ''' flag, 7 title.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_QIWIBOX_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UseQiwiBox = MyCommand(1)
                        .OnlinePayComm_QIWI = MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .QiwiPurse = MyCommand(3)
                        .QiwiBox_ID = MyCommand(4)

                        .QiwiBox_LinkedGUIDs.Clear()
                        ' Uses the same numeric filter as the Onpay GUID list, so non-numeric and
                        ' empty pieces are silently discarded.
                        For Each s As String In MyCommand(5).Split(";")
                            If IsNumeric(s) Then
                                .QiwiBox_LinkedGUIDs.Add(s)
                            End If
                        Next
                        .UseQiwiBoxStdTitle = MyCommand(6)
                        .QiwiBoxTitle = MyCommand(7)

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' PayPlug layout: 1 enable, 2 key, 3 shop, 4 and 5 two commissions, 6 minimum payment, 7
    ''' pay-in-iframe flag, 8 IP-filter flag, 9 allowed IPs, 10 linked GUIDs, 11 standard-title
    ''' flag, 12 title.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_PAYPLUG_PARAMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try

            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .UsePayplug = MyCommand(1)
                        .PayPlug_KEY = MyCommand(2)
                        .PayPlug_Shop = MyCommand(3)
                        .OnlinePayComm_PayPlug = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        .OnlinePayComm_PayPlug2 = MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                        ' Fields 4, 5 and 6 all pass through the same separator replacement before
                        ' they are stored.
                        .PayplugMinPlat = MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        .PayPlug_PayInIframe = MyCommand(7)

                        .UsePayPlugIPFilter = MyCommand(8)

                        .PayPlugAllowedIP.Clear()
                        .PayPlugAllowedIP.AddRange(Split(MyCommand(9).Trim(";"c), ";"))

                        .PayPlug_LinkedGUIDs.Clear()
                        ' The linked GUIDs are filtered the same way as in the Onpay handler: only
                        ' IsNumeric pieces survive.
                        For Each s As String In MyCommand(10).Split(";")
                            If IsNumeric(s) Then
                                .PayPlug_LinkedGUIDs.Add(s)
                            End If
                        Next

                        .UsePayPlugStdTitle = MyCommand(11)
                        .PayPlugTitle = MyCommand(12)

                        WriteWEBConfig()
                    End With
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub


End Module
End Namespace
