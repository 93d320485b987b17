' Handles terminal commands that read or write the SMS and messaging settings, and commands that
' start LAN-activity, mail, telnet and MikroTik jobs. Each handler receives the connected
' terminal, the ServiceBG used to reply, the command split into fields, and the cashier. It acts
' only if the field count is high enough, the cashier is present and the cashier holds the
' required permission. The two settings handlers work on the shared MyParams object and then set
' SMSConfigChanged on every entry of SVCc.ConnectedTerminals. The four job handlers hand the whole
' command to a Waiter_BG on a new thread and return at once. Failure replies go only to API_Engine
' connections, as WAITER_BAD with MyCommand(1) as the first argument.
Imports Renci.SshNet
Imports System.Threading
Imports System.Runtime
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports OpenPop.Common.Logging
Imports OpenPop.Mime
Imports OpenPop.Pop3
Imports System.Web.Script.Serialization

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Needs at least two fields, because MyCommand(1) is echoed as the first argument of each
    ''' reply. A cashier without Administration permission gets no reply at all.
    ''' </summary>
    Friend Sub Service_GET_SMS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        Dim cc = MyParams
                        Try
                            ' The settings text from SMSParamsText() follows the command name,
                            ' separated by Chr(1). Service_SET_SMS_PARAMS expects its fields in
                            ' the same order.
                            SBG.Send(ConnectedTerminal, "SET_SMS_PARAMS" & Chr(1) & SMSParamsText(), Nothing, False)

                            ' The WAITER reply, carrying CStr(True), is sent only after the
                            ' settings have been sent. If building or sending the settings throws,
                            ' WAITER is skipped and control goes to the catch below.
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CStr(True)}, False)
                        Catch ex As Exception
                            ' This inner catch handles the error itself, so it is not logged.
                            ' Terminals of other connection types get no reply at all.
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
                        End Try

                        ' This loop sits outside the inner Try, so the flags are set whether or
                        ' not the send succeeded. The requesting terminal is included. The loop
                        ' runs from the last index down to 0, and the bound is read once when the
                        ' loop starts.
                        For i = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                            SVCc.ConnectedTerminals(i).SMSConfigChanged = True
                        Next

                    End If
                End If

            End If
        Catch ex As Exception
            ' Reached only for failures outside the inner Try, such as the permission check. These
            ' are logged and no reply is sent.
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Field indexes mirror the layout built by Service_GET_SMS_PARAMS. Indexes 5, 20 and 24 are
    ''' not read. The guard only requires three fields, but indexes up to 69 are read.
    ''' </summary>
    Friend Sub Service_SET_SMS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        ' Needs at least three fields to pass the guard. This handler echoes MyCommand(1) in
        ' WAITER_BAD, which here is also the UseSMSInformer value.
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        Dim cc = MyParams
                        Try
                            ' If the command has fewer than 70 fields, or a value does not
                            ' convert, the exception stops the assignments. Fields set before that
                            ' point keep their new values, WriteWEBConfig is not reached, and the
                            ' change is not saved.
                            cc.SMSInformer.UseSMSInformer = CBool(MyCommand(1))
                            cc.SMSInformer.UseDateAlarmCheck = CBool(MyCommand(2))
                            cc.SMSInformer.UseMoneyAlarmCheck = CBool(MyCommand(3))
                            cc.SMSInformer.UseSMSInformerWithAddCash = CBool(MyCommand(4))
                            cc.SMSInformer.SMSSendPeriod = CInt(MyCommand(6))
                            cc.SMSInformer.SMSSendPeriod2 = CInt(MyCommand(7))
                            ' Split on the three-character separator "/|\" turns one field into a
                            ' new string array that replaces the old one. For example, "a/|\b"
                            ' becomes {"a", "b"}.
                            cc.SMSInformer.SMSInformerTextCash = Split(MyCommand(8), "/|\")
                            cc.SMSInformer.SMSInformerAddCashText = Split(MyCommand(9), "/|\")
                            cc.SMSInformer.UseDelayedFeeSMS = CBool(MyCommand(10))
                            cc.SMSInformer.UseDelayedFeeEndSMS = CBool(MyCommand(11))
                            cc.SMSInformer.DelayedFeeSMSText = Split(MyCommand(12), "/|\")
                            cc.SMSInformer.DelayedFeeEndSMSText = Split(MyCommand(13), "/|\")
                            cc.SMSInformer.SendStartHour = CInt(MyCommand(14))
                            cc.SMSInformer.SendStopHour = CInt(MyCommand(15))
                            cc.SMSInformer.MinBal = CInt(MyCommand(16))
                            cc.SMSInformer.MinBal2 = CInt(MyCommand(17))
                            cc.SMSInformer.SendInSleepTime = CBool(MyCommand(18))
                            cc.SMSInformer.NoSMSifAgent = CBool(MyCommand(19))
                            cc.SMS_ToArchive = CBool(MyCommand(21))
                            cc.AutoSMSservice = CBool(MyCommand(22))
                            cc.AllSMSTranslit = CBool(MyCommand(23))
                            cc.SMSInformer.DelayedFeeEndSMSifNoMoney = CBool(MyCommand(25))
                            cc.SMSInformer.ChangeTelText = Split(MyCommand(26), "/|\")
                            cc.AutoEmailService = CBool(MyCommand(27))
                            cc.SMSInformer.Signature = Split(MyCommand(28), "/|\")
                            ' Trim removes surrounding spaces so they do not become part of the
                            ' prefixes.
                            cc.SMS_Tel_RemovePrefix = MyCommand(29).Trim
                            cc.SMS_Tel_AddPrefix = MyCommand(30).Trim
                            ' From here on, some fields are assigned without CBool or CInt. Their
                            ' conversion is whatever the target property's type requires, so a bad
                            ' value throws at the assignment like the others.
                            cc.SMS_Send_Interval = MyCommand(31)
                            ' The decimal separator is swapped before assignment so the text
                            ' reaches the property in the form its conversion accepts. Field 34
                            ' gets the same treatment.
                            cc.SMSInformer.MinSMSsumm = MyCommand(32).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            cc.AutoRecheckUsersMobTel = MyCommand(33)
                            cc.AutoRecheckUsersMobTelInterval = MyCommand(34).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            cc.UseTelegramMessages = MyCommand(35)
                            cc.TelegramHelloMessage = MyCommand(36)
                            cc.UseMaskedTel = MyCommand(37)
                            cc.TelPattern = MyCommand(38)
                            cc.TelPlaceholder = MyCommand(39)
                            cc.TelInputSlot = MyCommand(40)
                            cc.SMSOnlyToMessangers = MyCommand(41)
                            cc.SMSInformer.SMSInformerTextCash2 = Split(MyCommand(42), "/|\")
                            cc.SMSInformer.SMSInformerAddCashText2 = Split(MyCommand(43), "/|\")
                            cc.SMSInformer.DelayedFeeSMSText2 = Split(MyCommand(44), "/|\")
                            cc.SMSInformer.DelayedFeeEndSMSText2 = Split(MyCommand(45), "/|\")
                            cc.SMSInformer.Signature2 = Split(MyCommand(46), "/|\")
                            cc.SMSInformer.SMS_ToArchiveText2 = Split(MyCommand(47), "/|\")
                            cc.SMSInformer.SMS_FromArchiveText2 = Split(MyCommand(48), "/|\")
                            cc.SMSInformer.RestorePassSMSText = Split(MyCommand(49), "/|\")
                            cc.SMSInformer.RestorePassSMSText2 = Split(MyCommand(50), "/|\")
                            ' These fields are not split. The current array and the field text are
                            ' both passed to FillIntegerArr.
                            FillIntegerArr(cc.SMSInformer.SMSInformerTextCash3, MyCommand(51))
                            FillIntegerArr(cc.SMSInformer.SMSInformerAddCashText3, MyCommand(52))
                            FillIntegerArr(cc.SMSInformer.SMS_ToArchiveText3, MyCommand(53))
                            FillIntegerArr(cc.SMSInformer.SMS_FromArchiveText3, MyCommand(54))
                            FillIntegerArr(cc.SMSInformer.DelayedFeeSMSText3, MyCommand(55))
                            FillIntegerArr(cc.SMSInformer.DelayedFeeEndSMSText3, MyCommand(56))
                            FillIntegerArr(cc.SMSInformer.RestorePassEmailText3, MyCommand(57))
                            FillIntegerArr(cc.SMSInformer.CreateClientEmailText3, MyCommand(58))
                            cc.SmsErrorThreshold = MyCommand(59)
                            cc.SMSInformer.UseStartClientSMS = CBool(MyCommand(60))
                            cc.SMSInformer.StartClientSMSText = Split(MyCommand(61), "/|\")
                            cc.SMSInformer.StartClientSMSText2 = Split(MyCommand(62), "/|\")
                            FillIntegerArr(cc.SMSInformer.StartClientSMSText3, MyCommand(63))
                            cc.SMSInformer.UseStopClientSMS = CBool(MyCommand(64))
                            cc.SMSInformer.StopClientSMSText = Split(MyCommand(65), "/|\")
                            cc.SMSInformer.StopClientSMSText2 = Split(MyCommand(66), "/|\")
                            FillIntegerArr(cc.SMSInformer.StopClientSMSText3, MyCommand(67))
                            cc.SMSInformer.AllLanguagesOneText = CBool(MyCommand(68))
                            cc.AlwaysSMS = CBool(MyCommand(69))


                            ' Unlike Service_GET_SMS_PARAMS, success sends no WAITER reply. The
                            ' caller sees only the absence of WAITER_BAD.
                            WriteWEBConfig()
                        Catch ex As Exception
                            ' A failed conversion of any field lands here, and only API_Engine
                            ' connections are told about it.
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
                        End Try

                        ' This loop runs even after a failed parse, because it is outside the
                        ' inner Try. Other terminals are therefore flagged whenever the cashier
                        ' passed the permission check.
                        For i = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                            SVCc.ConnectedTerminals(i).SMSConfigChanged = True
                        Next

                    End If
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Any one of three permissions is enough. VB's Or evaluates all three calls before the If
    ''' decides. No field count is checked before the job starts.
    ''' </summary>
    Friend Sub Service_GET_LAN_ACTIVITY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Or CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Or CIND.CheckPermission(CashierPermission.ViewClientInfo) Then
                    ' The full command array goes to Waiter_BG with Nothing as the third argument.
                    ' Go runs on its own thread, so this handler returns before the job finishes.
                    Dim c As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim t As New Thread(AddressOf c.Go)
                    t.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Only failures while creating or starting the thread reach this catch. Errors inside
            ' Go happen on the other thread and are not caught here. The error is both logged and
            ' reported.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same pattern as Service_GET_LAN_ACTIVITY, but requires SendSMSorEmail. Without
    ''' that permission nothing is sent back.
    ''' </summary>
    Friend Sub Service_SEND_MAIL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim c As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim t As New Thread(AddressOf c.Go)
                    t.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try

    End Sub

    ''' <summary>
    ''' Requires at least three fields and ProcessTelnets permission. Unlike the mail and LAN
    ''' handlers, a missing permission is reported to API_Engine connections.
    ''' </summary>
    Friend Sub Service_TELNET_TEST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        Dim c As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim t As New Thread(AddressOf c.Go)
                        t.Start()
                    Else
                        ' String.Format places the cashier's login into the Strings(1125)
                        ' template, which becomes the WAITER_BAD message.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If

            End If

        Catch ex As Exception
            ' Logs the failure first, then reports it to API_Engine connections, in the same way
            ' as the other job handlers.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as Service_TELNET_TEST, gated by ProcessMikroTik instead of ProcessTelnets. It
    ''' gives the same Strings(1125) reply when the permission is missing.
    ''' </summary>
    Friend Sub Service_MIKROTIK_TEST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                        Dim c As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim t As New Thread(AddressOf c.Go)
                        t.Start()
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If

                End If
            End If

        Catch ex As Exception
            ' Catches only failures raised before or while starting the thread. Failures inside
            ' the MikroTik job stay on the Waiter_BG thread.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message + NewLineConst + ex.StackTrace}, False)
        End Try

    End Sub

End Module
End Namespace
