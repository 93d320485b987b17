' Each method answers a terminal's request for one online payment provider's settings, but only
' when a cashier is given and that cashier has the Administration permission. It reads that
' provider's fields from MyParams, flattens list fields into delimited strings, packs everything
' with AddArgsToString into one string, and sends it as the matching SET_ command. It then sends
' WAITER with MyCommand(1) and True. Any exception sends WAITER_BAD with MyCommand(1) and False,
' then logs the exception. If the cashier is missing or lacks the permission, nothing at all is
' sent back.
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' This is the template the other methods repeat. The steps are: guard the cashier, build the
    ''' IP list, build the linked GUID list, pack the values in a fixed order, send
    ''' SET_ONLINE_PAYMENT_PRODAMUS_PARAMS, then send WAITER. Only the fields read and the command
    ''' name differ from method to method.
    ''' </summary>
    Friend Sub Service_GET_ONLINE_PAYMENT_PRODAMUS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' Neither the Nothing check nor the permission check has an Else branch. A request
            ' from a missing or unprivileged cashier therefore gets neither WAITER nor WAITER_BAD.
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' ToArray is called on the list itself, so a list that is Nothing throws
                        ' here and ends in the Catch branch. The following guard makes sure StrI
                        ' is a real string before TrimEnd is called on it, because calling TrimEnd
                        ' on Nothing would throw.
                        Dim StrI As String = Join(.ProdamusAllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        Dim LinkedGUIDs As New Text.StringBuilder
                        ' Each Long is turned into text by the & operator and followed by a
                        ' semicolon. For example, GUIDs 12 and 34 give "12;34;", and the TrimEnd
                        ' in the packing call turns that into "12;34". An empty GUID list leaves
                        ' an empty string.
                        For Each _GUID As Long In Core_Base.MyParams.Prodamus_LinkedGUIDs
                            LinkedGUIDs.Append(_GUID & ";")
                        Next

                        ' Values are handed to AddArgsToString in this order. Inserting or moving
                        ' one changes the position of every value after it. Int wraps some of the
                        ' flags so they are passed as numbers. The IP list here uses TrimEnd, so
                        ' only trailing semicolons are removed, not leading ones.
                        AddArgsToString(MyArgs, Int(.UseProdamus), .OnlinePayComm_Prodamus, Int(.UseProdamusIPFilter), StrI.TrimEnd(";"), LinkedGUIDs.ToString.TrimEnd(";"), Int(.UseProdamusStdTitle), .ProdamusTitle, .OnlinePayComm_Prodamus2)
                        ' The settings message is sent before WAITER. This way the data has
                        ' already gone out when the completion reply for this request is sent.
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PRODAMUS_PARAMS", {MyArgs.ToString}, False)

                        ' MyCommand must have at least two elements. Element 1 is echoed in both
                        ' the WAITER and the WAITER_BAD reply, and the Catch block reads it too.
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            ' A failure anywhere above, including after the SET_ message has gone out, ends here.
            ' In that case the terminal gets WAITER_BAD in place of WAITER, and the exception is
            ' passed to ErrorToLog.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_ONPAY_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' This guard works as in the Prodamus method. It keeps StrI from being
                        ' Nothing before Trim is called on it in the packing call.
                        Dim StrI As String = Join(.OnpayAllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        Dim LinkedGUIDs As New Text.StringBuilder
                        For Each _GUID As Long In Core_Base.MyParams.Onpay_LinkedGUIDs
                            LinkedGUIDs.Append(_GUID & ";")
                        Next

                        AddArgsToString(MyArgs, .UseOnpay, .Onpay_Login, .Onpay_SecretCode, .Onpay_VerifyAddress, .Onpay_Email, .OnlinePayComm_Onpay, .OnlinePayComm_Onpay2, .Onpay_ProviderComission, .Onpay_MinPlat, .UseOnpayIPFilter, StrI.Trim(";"), LinkedGUIDs.ToString.TrimEnd(";"), Int(.UseOnpayStdTitle), .OnpayTitle)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_ONPAY_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_CLICK2_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.Click2AllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        ' This provider has no linked GUID list. The IP list goes fifth, after the
                        ' identification options, rather than after the filter flag as in
                        ' Prodamus. None of the flags is wrapped in Int.
                        AddArgsToString(MyArgs, .UseClick2, .OnlinePayComm_2Click, .UseClick2IPFilter, .Click2IdentOptions, StrI.Trim(";"), .Click2CompanyID, .Click2ServiceID, .Click2ServiceName)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_CLICK2_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_PRIVAT24_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.Privat24AllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        ' Privat24 sends thirteen values across two source lines. Its four flags
                        ' (the use flag, the IP filter flag, the in-web flag and the standard
                        ' title flag) are wrapped in Int, and the minimum payment value comes
                        ' last.
                        AddArgsToString(MyArgs, Int(.UsePrivat24), .OnlinePayComm_Privat24, Int(.UsePrivat24IPFilter), .PrivatIdentOptions, StrI.Trim(";"), .Privat24CompanyID,
                                        .Privat24ServiceID, .Privat24ServiceName, Int(.Privat24InWEB), .Privat24_Token, Int(.UsePrivat24StdTitle), .Privat24Title, .Privat24_MinPlat)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PRIVAT24_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_KASPI_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.KASPIAllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        ' The joined IP list is passed as it is, without Trim. Any empty entry at
                        ' either end therefore leaves a semicolon at that end of the string.
                        AddArgsToString(MyArgs, .UseKASPI, .OnlinePayComm_KASPI, .UseKASPIIPFilter, StrI)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_KASPI_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.OSMPAllowedIP_SBRF.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        ' This method reads the fields with the _SBRF suffix, both for the IP list
                        ' and for the flags. Its two flags are wrapped in Int, and the IP list is
                        ' passed untrimmed.
                        AddArgsToString(MyArgs, Int(.UseOSMP_SBRF), .OnlinePayComm_OSMP_SBRF, Int(.UseOSMPIPFilter_SBRF), StrI)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP_SBRF_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP2_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        ' The OSMP2 command reads the unsuffixed OSMP fields. The command without
                        ' the 2 reads the _Qiwi fields instead.
                        Dim StrI As String = Join(.OSMPAllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        AddArgsToString(MyArgs, .UseOSMP, .OnlinePayComm_OSMP, .UseOSMPIPFilter, StrI)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP2_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_OSMP_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.OSMPAllowedIP_Qiwi.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        ' This command reads the Qiwi fields and adds the provider ID as a fifth
                        ' value after the untrimmed IP list.
                        AddArgsToString(MyArgs, .UseQiwi, .OnlinePayComm_OSMP_Qiwi, .UseOSMPIPFilter_Qiwi, StrI, .OSMP_Qiwi_ProviderID)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_OSMP_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_SMS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim MyOptions As String = Join(.SmsPaymentParams.ToArray, "-*/")
                        If IsNothing(MyOptions) Then MyOptions = ""

                        Dim MyOptions_ReplacedChars As String = Join(.SmsPaymentReplacedChars.ToArray, "-*/")
                        If IsNothing(MyOptions_ReplacedChars) Then MyOptions_ReplacedChars = ""

                        Dim MyOptions_RemovedChars As String = Join(.SmsPaymentRemovedChars.ToArray, "-*/")
                        If IsNothing(MyOptions_RemovedChars) Then MyOptions_RemovedChars = ""

                        Dim MyOptions_Senders As String = Join(.SmsPaymentTrustedSenders.ToArray, "-*/")
                        If IsNothing(MyOptions_Senders) Then MyOptions_Senders = ""


                        ' SMS sends thirteen values. The trusted senders string comes before the
                        ' parameter, replaced-character and removed-character strings, and the
                        ' port and comment come last.
                        AddArgsToString(MyArgs, .UseSMSPayment, .OnlinePayComm_SMS, .SmsPaymentReadInterval, .SmsPaymentKeyWord, .SmsPaymentDeleteSmsAfterRead, .SmsPaymentLimit, .SMSPaymentPIN, MyOptions_Senders,
                                        MyOptions, MyOptions_ReplacedChars, MyOptions_RemovedChars, .SmsPayment_Port, .SMSPaymentComment)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_SMS_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_EMAIL_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim MyOptions As String = Join(.EmailPaymentParams.ToArray, "-*/")
                        If IsNothing(MyOptions) Then MyOptions = ""

                        Dim MyOptions_ReplacedChars As String = Join(.EmailPaymentReplacedChars.ToArray, "-*/")
                        If IsNothing(MyOptions_ReplacedChars) Then MyOptions_ReplacedChars = ""

                        Dim MyOptions_RemovedChars As String = Join(.EmailPaymentRemovedChars.ToArray, "-*/")
                        If IsNothing(MyOptions_RemovedChars) Then MyOptions_RemovedChars = ""

                        Dim MyOptions_Senders As String = Join(.EmailPaymentTrustedSenders.ToArray, "-*/")
                        If IsNothing(MyOptions_Senders) Then MyOptions_Senders = ""

                        AddArgsToString(MyArgs, .UseEmailPayment, .OnlinePayComm_Email, .EmailPaymentPOP3_Login, .EmailPaymentPOP3_Pass, .EmailPaymentPOP3_Port, .EmailPaymentPOP3_Srv, .EmailPaymentPOP3_SSL,
                                        .EmailPaymentReadInterval, Join(.EmailPaymentTrustedSenders.ToArray, ", "), .EmailPaymentKeyWord, .EmailPaymentDeleteMailAfterRead, .EmailPaymentLimit, MyOptions, MyOptions_ReplacedChars,
                                        MyOptions_RemovedChars, MyOptions_Senders, .EmailPaymentComment)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_EMAIL_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_QIWIBOX_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams

                        ' QiwiBox has no IP list. Only the linked GUIDs are flattened, in the same
                        ' way as in the Prodamus method.
                        Dim LinkedGUIDs As New Text.StringBuilder
                        For Each _GUID As Long In Core_Base.MyParams.QiwiBox_LinkedGUIDs
                            LinkedGUIDs.Append(_GUID & ";")
                        Next

                        ' The GUID string is trimmed of its trailing semicolon and goes fifth,
                        ' followed by the standard title flag as a number and the title.
                        AddArgsToString(MyArgs, .UseQiwiBox, .OnlinePayComm_QIWI, .QiwiPurse, .QiwiBox_ID, LinkedGUIDs.ToString.TrimEnd(";"), Int(.UseQiwiBoxStdTitle), .QiwiBoxTitle)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_QIWIBOX_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_ONLINE_PAYMENT_PAYPLUG_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim MyArgs As New Text.StringBuilder
                    With MyParams
                        Dim StrI As String = Join(.PayPlugAllowedIP.ToArray, ";")
                        If IsNothing(StrI) Then StrI = ""

                        Dim LinkedGUIDs As New Text.StringBuilder
                        For Each _GUID As Long In Core_Base.MyParams.PayPlug_LinkedGUIDs
                            LinkedGUIDs.Append(_GUID & ";")
                        Next

                        ' PayPlug sends twelve values. The IP list is trimmed at both ends and the
                        ' GUID list only at the end, and both come after the IP filter flag. Only
                        ' the standard title flag is wrapped in Int.
                        AddArgsToString(MyArgs, .UsePayplug, .PayPlug_KEY, .PayPlug_Shop, .OnlinePayComm_PayPlug, .OnlinePayComm_PayPlug2, .PayplugMinPlat, .PayPlug_PayInIframe, .UsePayPlugIPFilter,
                                        StrI.Trim(";"), LinkedGUIDs.ToString.TrimEnd(";"), Int(.UsePayPlugStdTitle), .PayPlugTitle)
                        SBG.Send(ConnectedTerminal, "SET_ONLINE_PAYMENT_PAYPLUG_PARAMS", {MyArgs.ToString}, False)

                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End With
                End If
            End If
        Catch ex As Exception
            ' Only the WAITER_BAD reply is sent from here. Any SET_ message that has already been
            ' sent is not withdrawn.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Module
End Namespace
