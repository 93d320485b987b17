' Applies payment-gateway and payment-channel settings to the shared MyParams object, taking them
' from a positional string array in which index 0 is never read and each later index has a fixed
' meaning per handler. Each handler converts its fields with CBool, CSng, CDec, CInt or CLng,
' swapping BadDecimalSeparator for GoodDecimalSeparator before each CSng or CDec call, which parse
' by the current culture. IP allow-lists come from semicolon-separated text, linked-ID lists keep
' only the parts IsNumeric accepts, and the SMS and e-mail lists split on a three-character
' delimiter. The OSMP handler converts every field before it assigns any; every other handler
' assigns as it converts, so a failure partway leaves the earlier settings changed and the later
' ones as they were.
Partial Module ServiceConnector_Core

    ''' <summary>
    ''' Applies the gateway's settings from positional fields: index 0 is not read, and 1 to 5 must
    ''' follow the sender's order. All fields are converted before any is assigned, so if a
    ''' conversion throws or a field is missing, every setting keeps its old value.
    ''' </summary>
    Friend Sub Service_SET_ONLINE_PAYMENT_OSMP_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            Dim NewUseQiwi As Boolean = CBool(MyCommand(1))
            ' The separator swap lets a sender using the other decimal mark still parse here; text
            ' that is still not a number after the swap throws InvalidCastException before
            ' anything is assigned.
            Dim NewComm As Single = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            Dim NewUseFilter As Boolean = CBool(MyCommand(3))
            Dim NewIPs As String() = Split(MyCommand(4).Trim(";"c), ";")
            Dim NewProviderID As String = MyCommand(5)

            With MyParams
                .UseQiwi = NewUseQiwi
                .OnlinePayComm_OSMP_Qiwi = NewComm
                .UseOSMPIPFilter_Qiwi = NewUseFilter
                .OSMPAllowedIP_Qiwi.Clear()
                .OSMPAllowedIP_Qiwi.AddRange(NewIPs)
                ' Split on an empty string returns one empty element, so an empty field would
                ' otherwise leave a list with one blank address; a single whitespace-only entry is
                ' cleared too, but blanks between semicolons, as in "a;;b", stay in the list.
                If .OSMPAllowedIP_Qiwi.Count = 1 Then If .OSMPAllowedIP_Qiwi(0).Trim.Length = 0 Then .OSMPAllowedIP_Qiwi.Clear()
                .OSMP_Qiwi_ProviderID = NewProviderID
            End With

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the caller gets no signal that the
            ' settings were not applied.
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_HAZNA_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            ' Needs at least seven fields (indices 0 to 6); if index 2 fails to convert, UseHazna
            ' has already been replaced while the commission, filter, list and credentials keep
            ' their old values.
            With MyParams
                .UseHazna = CBool(MyCommand(1))
                .OnlinePayComm_Hazna = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseHaznaIPFilter = CBool(MyCommand(3))
                .HaznaAllowedIP.Clear()
                ' Clear runs before AddRange, so a conversion failure at index 3 leaves the old
                ' list intact, but once cleared the list is always refilled because Split and
                ' AddRange take any string.
                .HaznaAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .HaznaAllowedIP.Count = 1 Then If .HaznaAllowedIP(0).Trim.Length = 0 Then .HaznaAllowedIP.Clear()
                .HaznaLogin = MyCommand(5)
                .HaznaPassword = MyCommand(6)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_UZUM_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseUzum = CBool(MyCommand(1))
                .OnlinePayComm_Uzum = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseUzumIPFilter = CBool(MyCommand(3))
                .UzumAllowedIP.Clear()
                .UzumAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .UzumAllowedIP.Count = 1 Then If .UzumAllowedIP(0).Trim.Length = 0 Then .UzumAllowedIP.Clear()
                .UzumLogin = MyCommand(5)
                .UzumPassword = MyCommand(6)
                ' CLng rounds fractional text to the nearest whole number, ties to even, and
                ' throws on text that is not numeric or is beyond Long range; since this is the
                ' last step, every Uzum field above is already applied when it fails.
                .UzumServiceID = CLng(MyCommand(7))
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_DCBANK_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseDCbank = CBool(MyCommand(1))
                .OnlinePayComm_DCbank = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseDCbankIPFilter = CBool(MyCommand(3))
                .DCbankAllowedIP.Clear()
                .DCbankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .DCbankAllowedIP.Count = 1 Then If .DCbankAllowedIP(0).Trim.Length = 0 Then .DCbankAllowedIP.Clear()
                ' Only six fields are read here (indices 0 to 5); the last one is stored as text
                ' without conversion, so it cannot fail.
                .DCbankSecret = MyCommand(5)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_ALIFBANK_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseAlifBank = CBool(MyCommand(1))
                .OnlinePayComm_AlifBank = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseAlifBankIPFilter = CBool(MyCommand(3))
                .AlifBankAllowedIP.Clear()
                .AlifBankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .AlifBankAllowedIP.Count = 1 Then If .AlifBankAllowedIP(0).Trim.Length = 0 Then .AlifBankAllowedIP.Clear()
                .AlifBankSecret = MyCommand(5)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PAYVANDBANK_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UsePayvandBank = CBool(MyCommand(1))
                .OnlinePayComm_PayvandBank = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UsePayvandBankIPFilter = CBool(MyCommand(3))
                .PayvandBankAllowedIP.Clear()
                .PayvandBankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .PayvandBankAllowedIP.Count = 1 Then If .PayvandBankAllowedIP(0).Trim.Length = 0 Then .PayvandBankAllowedIP.Clear()
                .PayvandBankSecret = MyCommand(5)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_ESKHATABANK_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseEskhataBank = CBool(MyCommand(1))
                .OnlinePayComm_EskhataBank = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseEskhataBankIPFilter = CBool(MyCommand(3))
                .EskhataBankAllowedIP.Clear()
                .EskhataBankAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                If .EskhataBankAllowedIP.Count = 1 Then If .EskhataBankAllowedIP(0).Trim.Length = 0 Then .EskhataBankAllowedIP.Clear()
                .EskhataBankSecret = MyCommand(5)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_IDRAM_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseiDRAM = CBool(MyCommand(1))
                .OnlinePayComm_iDRAM = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseiDRAMIPFilter = CBool(MyCommand(3))
                .iDRAMAllowedIP.Clear()
                .iDRAMAllowedIP.AddRange(Split(MyCommand(4).Trim(";"c), ";"))
                ' Reads only indices 0 to 4; no credential field is taken for this channel.
                If .iDRAMAllowedIP.Count = 1 Then If .iDRAMAllowedIP(0).Trim.Length = 0 Then .iDRAMAllowedIP.Clear()
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_SMS_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseSMSPayment = CBool(MyCommand(1))
                .OnlinePayComm_SMS = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' CInt rounds to the nearest integer with ties to even, so "2.5" becomes 2 and
                ' "3.5" becomes 4; the decimal separator is not swapped for this field or for
                ' index 6.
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
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_EMAIL_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseEmailPayment = CBool(MyCommand(1))
                .OnlinePayComm_Email = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .EmailPaymentPOP3_Login = MyCommand(3)
                .EmailPaymentPOP3_Pass = MyCommand(4)
                ' The port is converted with CInt and stored without any range check.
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
                ' Reading index 18 means nineteen fields are needed; this conversion is last, so
                ' if it fails, all the e-mail settings above are already replaced.
                .EmailPaymentMinPayment = CSng(MyCommand(18).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_QIWIBOX_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UseQiwiBox = CBool(MyCommand(1))
                ' Field 2 sets OnlinePayComm_QIWI, a different setting from
                ' OnlinePayComm_OSMP_Qiwi written by the OSMP handler.
                .OnlinePayComm_QIWI = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .QiwiPurse = MyCommand(3)
                ' Index 4 must be an integer text in Long range; if it fails, UseQiwiBox, the
                ' commission and the purse are already changed while the linked IDs and title are
                ' not.
                .QiwiBox_ID = CLng(MyCommand(4))
                .QiwiBox_LinkedGUIDs.Clear()
                ' Parts that IsNumeric rejects are skipped without error, so "12;;abc;34" stores
                ' 12 and 34; a part IsNumeric accepts but that exceeds Long range makes CLng
                ' throw, leaving the list partly filled.
                For Each ID As String In MyCommand(5).Split(";"c)
                    If IsNumeric(ID) Then .QiwiBox_LinkedGUIDs.Add(CLng(ID))
                Next

                .UseQiwiBoxStdTitle = CBool(MyCommand(6))
                .QiwiBoxTitle = MyCommand(7)
            End With

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_PAYPLUG_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .UsePayplug = CBool(MyCommand(1))
                .PayPlug_KEY = MyCommand(2)
                .PayPlug_Shop = MyCommand(3)
                ' Here the commissions sit at indices 4 and 5, after the key and shop, so the
                ' sender's field order differs from the bank handlers.
                .OnlinePayComm_PayPlug = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_PayPlug2 = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .PayplugMinPlat = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .PayPlug_PayInIframe = CBool(MyCommand(7))
                .UsePayPlugIPFilter = CBool(MyCommand(8))
                .PayPlugAllowedIP.Clear()
                .PayPlugAllowedIP.AddRange(Split(MyCommand(9).Trim(";"c), ";"))
                ' Remove takes out one matching entry: for an empty field the split gives exactly
                ' one blank, so the list ends empty, while any further blank entries would stay.
                .PayPlugAllowedIP.Remove("")
                .PayPlug_LinkedGUIDs.Clear()
                ' Uses the same numeric filter as the QiwiBox IDs, so non-numeric parts are
                ' dropped and fractional parts are rounded by CLng.
                For Each ID As String In MyCommand(10).Split(";"c)
                    If IsNumeric(ID) Then .PayPlug_LinkedGUIDs.Add(CLng(ID))
                Next

                .UsePayPlugStdTitle = CBool(MyCommand(11))
                .PayPlugTitle = MyCommand(12)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Friend Sub Service_SET_ONLINE_PAYMENT_LIQPAY_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                ' Field 1 sets EnablePayCreditCards, and the minimum payment at index 2 precedes
                ' the two commissions, so positions differ from the PayPlug layout even though the
                ' list handling matches.
                .EnablePayCreditCards = CBool(MyCommand(1))
                .LiqpayMinPlat = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_LiqPay = CSng(MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_LiqPay2 = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .UseLiqPayIPFilter = CBool(MyCommand(5))
                .LiqPayAllowedIP.Clear()
                .LiqPayAllowedIP.AddRange(Split(MyCommand(6).Trim(";"c), ";"))
                .LiqPayAllowedIP.Remove("")
                ' The provider-commission flag sits between the IP list and the linked IDs; a
                ' sender that omits it shifts every later field by one.
                .LiqPay_ProviderComission = CBool(MyCommand(7))
                .LiqPay_LinkedGUIDs.Clear()
                For Each ID As String In MyCommand(8).Split(";"c)
                    If IsNumeric(ID) Then .LiqPay_LinkedGUIDs.Add(CLng(ID))
                Next

                .UseLiqPayStdTitle = CBool(MyCommand(9))
                .LiqpayTitle = MyCommand(10)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub


    Friend Sub Service_SET_ONLINE_PAYMENT_PAYEER_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                ' Shop ID and key are stored as raw text; the first numeric conversion is at index
                ' 4, so a bad field there leaves only the enable flag, shop ID and key changed.
                .EnablePayWithPayeer = CBool(MyCommand(1))
                .PayeerShopID = MyCommand(2)
                .PayeerShopKey = MyCommand(3)
                .PayInIframe = CBool(MyCommand(4))
                .PayeerMinPlat = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .OnlinePayComm_Payeer = CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' Two commission values are kept separately, at indices 6 and 7, each converted
                ' after the separator swap.
                .OnlinePayComm_Payeer2 = CSng(MyCommand(7).Replace(BadDecimalSeparator, GoodDecimalSeparator))

                .UsePayeerIPFilter = CBool(MyCommand(8))
                .PayeerAllowedIP.Clear()
                .PayeerAllowedIP.AddRange(Split(MyCommand(9).Trim(";"c), ";"))
                ' As with the other Remove-based lists, a single blank produced by an empty field
                ' is dropped.
                .PayeerAllowedIP.Remove("")
                .Payeer_LinkedGUIDs.Clear()
                For Each ID As String In MyCommand(10).Split(";"c)
                    If IsNumeric(ID) Then .Payeer_LinkedGUIDs.Add(CLng(ID))
                Next

                .UsePayeerStdTitle = CBool(MyCommand(11))
                .PayeerTitle = MyCommand(12)
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub


    Friend Sub Service_SET_ONLINE_PAYMENT_ROBOKASSA_PARAMS(SBG As ServiceConnector, MyCommand() As String)
        Try

            With MyParams
                .Use_ROBOKASSA = CBool(MyCommand(1))
                .ROBOKASSA_Login = MyCommand(2)
                .ROBOKASSA_Password = MyCommand(3)
                .ROBOKASSA_Password2 = MyCommand(4)
                .OnlinePayComm_ROBOKASSA = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                ' The IP-filter flag is at index 6, but its address list is at index 9, with the
                ' provider-commission flag and second commission at 7 and 8 in between; the sender
                ' must keep this exact order.
                .Use_ROBOKASSA_IPFilter = CBool(MyCommand(6))
                .ROBOKASSA_ProviderComission = CBool(MyCommand(7))
                .OnlinePayComm_ROBOKASSA2 = CSng(MyCommand(8).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                .ROBOKASSA_AllowedIP.Clear()
                .ROBOKASSA_AllowedIP.AddRange(Split(MyCommand(9).Trim(";"c), ";"))
                .ROBOKASSA_AllowedIP.Remove("")
                .ROBOKASSA_LinkedGUIDs.Clear()
                For Each ID As String In MyCommand(10).Split(";"c)
                    ' Non-numeric parts are skipped, so an empty field leaves the ID list empty
                    ' rather than failing.
                    If IsNumeric(ID) Then .ROBOKASSA_LinkedGUIDs.Add(CLng(ID))
                Next

                .UseROBOKASSAStdTitle = CBool(MyCommand(11))
                .ROBOKASSA_Title = MyCommand(12)
                ' Unlike the other amounts, the minimum is converted with CDec, which keeps
                ' decimal precision instead of single-precision rounding, and needs fourteen
                ' fields; being last, a failure here leaves all earlier ROBOKASSA settings
                ' applied.
                .ROBOKASSA_MinPlat = CDec(MyCommand(13).Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

End Module
