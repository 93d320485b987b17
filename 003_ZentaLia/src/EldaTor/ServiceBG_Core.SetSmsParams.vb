' Handles a group of terminal commands that read or change stored settings or start client
' diagnostics. Each handler receives the caller's terminal, the ServiceBG used for replies, the
' command split into a string array, and the logged-in cashier. Every handler does nothing when
' the cashier is Nothing, and otherwise checks a cashier permission before acting. Setter handlers
' copy positional command fields into the shared MyParams object and persist it with
' WriteWEBConfig, while getter handlers pack MyParams values with AddArgsToString, send them back
' and acknowledge with WAITER. Diagnostic handlers pass the command to a Waiter_BG running on its
' own thread and return at once.
Imports System.Data.Common
Imports System.IO.Compression
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Applies the full SMS, messenger and phone-input configuration from one command. Fields are
    ''' read by fixed position up to index 69. Each scalar assignment relies on implicit conversion
    ''' from the string to the field's type, so a value that cannot convert throws.
    ''' </summary>
    Friend Sub Service_SET_SMS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' Only a length above 2 is checked. A shorter array raises IndexOutOfRangeException at
            ' the first missing index, which lands in the inner Catch after the earlier
            ' assignments have already been applied to MyParams. WriteWEBConfig is then skipped.
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        With MyParams
                            Try
                                .SMSInformer.UseSMSInformer = MyCommand(1)
                                .SMSInformer.UseDateAlarmCheck = MyCommand(2)
                                .SMSInformer.UseMoneyAlarmCheck = MyCommand(3)
                                .SMSInformer.UseSMSInformerWithAddCash = MyCommand(4)
                                .SMSInformer.SMSSendPeriod = MyCommand(6)
                                .SMSInformer.SMSSendPeriod2 = MyCommand(7)
                                ' Multi-part texts arrive joined by the three-character separator
                                ' /|\ and are split back into arrays, e.g. "Hello/|\Bye" becomes
                                ' {"Hello", "Bye"}. A field without the separator yields a
                                ' one-element array.
                                .SMSInformer.SMSInformerTextCash = Split(MyCommand(8), "/|\")
                                .SMSInformer.SMSInformerAddCashText = Split(MyCommand(9), "/|\")
                                .SMSInformer.UseDelayedFeeSMS = MyCommand(10)
                                .SMSInformer.UseDelayedFeeEndSMS = MyCommand(11)
                                .SMSInformer.DelayedFeeSMSText = Split(MyCommand(12), "/|\")
                                .SMSInformer.DelayedFeeEndSMSText = Split(MyCommand(13), "/|\")
                                .SMSInformer.SendStartHour = MyCommand(14)
                                .SMSInformer.SendStopHour = MyCommand(15)
                                .SMSInformer.MinBal = MyCommand(16)
                                .SMSInformer.MinBal2 = MyCommand(17)
                                .SMSInformer.SendInSleepTime = MyCommand(18)
                                .SMSInformer.NoSMSifAgent = MyCommand(19)

                                .SMS_ToArchive = MyCommand(21)
                                .AutoSMSservice = MyCommand(22)

                                .AllSMSTranslit = MyCommand(23)
                                .SMSInformer.DelayedFeeEndSMSifNoMoney = MyCommand(25)
                                .SMSInformer.ChangeTelText = Split(MyCommand(26), "/|\")
                                .AutoEmailService = MyCommand(27)
                                .SMSInformer.Signature = Split(MyCommand(28), "/|\")

                                ' Prefixes are trimmed so surrounding spaces in the command do not
                                ' become part of the stored value.
                                .SMS_Tel_RemovePrefix = MyCommand(29).Trim
                                .SMS_Tel_AddPrefix = MyCommand(30).Trim
                                ' Explicit CInt: a non-numeric string throws here and stops every
                                ' assignment that follows.
                                .SMS_Send_Interval = CInt(MyCommand(31))
                                ' The decimal separator is swapped before the implicit conversion,
                                ' so the stored value uses GoodDecimalSeparator whichever
                                ' separator the sender used.
                                .SMSInformer.MinSMSsumm = MyCommand(32).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                                .AutoRecheckUsersMobTel = MyCommand(33)
                                .AutoRecheckUsersMobTelInterval = MyCommand(34).Replace(BadDecimalSeparator, GoodDecimalSeparator)

                                .UseTelegramMessages = MyCommand(35)
                                .TelegramHelloMessage = MyCommand(36)
                                .UseMaskedTel = MyCommand(37)
                                .TelPattern = MyCommand(38)
                                .TelPlaceholder = MyCommand(39)
                                .TelInputSlot = MyCommand(40)

                                .SMSOnlyToMessangers = MyCommand(41)

                                .SMSInformer.SMSInformerTextCash2 = Split(MyCommand(42), "/|\")
                                .SMSInformer.SMSInformerAddCashText2 = Split(MyCommand(43), "/|\")
                                .SMSInformer.DelayedFeeSMSText2 = Split(MyCommand(44), "/|\")
                                .SMSInformer.DelayedFeeEndSMSText2 = Split(MyCommand(45), "/|\")
                                .SMSInformer.Signature2 = Split(MyCommand(46), "/|\")
                                .SMSInformer.SMS_ToArchiveText2 = Split(MyCommand(47), "/|\")
                                .SMSInformer.SMS_FromArchiveText2 = Split(MyCommand(48), "/|\")
                                .SMSInformer.RestorePassSMSText = Split(MyCommand(49), "/|\")
                                .SMSInformer.RestorePassSMSText2 = Split(MyCommand(50), "/|\")

                                ' These fields are not replaced; the existing objects receive the
                                ' raw string through FillIntegerArr.
                                .SMSInformer.SMSInformerTextCash3.FillIntegerArr(MyCommand(51))
                                .SMSInformer.SMSInformerAddCashText3.FillIntegerArr(MyCommand(52))
                                .SMSInformer.SMS_ToArchiveText3.FillIntegerArr(MyCommand(53))
                                .SMSInformer.SMS_FromArchiveText3.FillIntegerArr(MyCommand(54))
                                .SMSInformer.DelayedFeeSMSText3.FillIntegerArr(MyCommand(55))
                                .SMSInformer.DelayedFeeEndSMSText3.FillIntegerArr(MyCommand(56))

                                .SMSInformer.RestorePassEmailText3.FillIntegerArr(MyCommand(57))
                                .SMSInformer.CreateClientEmailText3.FillIntegerArr(MyCommand(58))

                                .SmsErrorThreshold = MyCommand(59)

                                .SMSInformer.UseStartClientSMS = MyCommand(60)
                                .SMSInformer.StartClientSMSText = Split(MyCommand(61), "/|\")
                                .SMSInformer.StartClientSMSText2 = Split(MyCommand(62), "/|\")

                                .SMSInformer.UseStopClientSMS = MyCommand(64)
                                .SMSInformer.StopClientSMSText = Split(MyCommand(65), "/|\")
                                .SMSInformer.StopClientSMSText2 = Split(MyCommand(66), "/|\")

                                ' Indexes 63 and 67 are consumed here, after the start and stop
                                ' text arrays, so the position order in the command differs from
                                ' the order of assignment.
                                .SMSInformer.StartClientSMSText3.FillIntegerArr(MyCommand(63))
                                .SMSInformer.StopClientSMSText3.FillIntegerArr(MyCommand(67))

                                .SMSInformer.AllLanguagesOneText = MyCommand(68)

                                .AlwaysSMS = MyCommand(69)

                                ' Persisting runs last inside the same Try, so it happens only
                                ' when every field above was read and converted without error.
                                WriteWEBConfig(True)
                            Catch ex As Exception
                                ' Parsing errors are reported only to API_Engine terminals. Other
                                ' connection types get no reply, and this Catch writes nothing to
                                ' the error log.
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
                                End If
                            End Try
                        End With

                        ' Runs after the inner Try even when parsing failed, flagging every
                        ' connected terminal, the caller included, with SMSConfigChanged. The loop
                        ' walks the list from the last index to the first.
                        For i As Integer = ConnectedTerminals.Count - 1 To 0 Step -1
                            ConnectedTerminals(i).SMSConfigChanged = True
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Starts a LAN activity request in the background for cashiers holding any of EditClient,
    ''' ShowPersonalInfo or ViewClientInfo. Unlike the test handlers, it has no length check and
    ''' sends no reply when permission is missing.
    ''' </summary>
    Friend Sub Service_GET_LAN_ACTIVITY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Or
                        CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Or
                        CIND.CheckPermission(CashierPermission.ViewClientInfo) Then

                    ' Waiter_BG receives the whole command and the terminal, and Go runs on a new
                    ' thread, so the handler returns without waiting for the work to finish.
                    Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim T As New Threading.Thread(AddressOf WB.Go)
                    T.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Hands a mail request to Waiter_BG on a new thread when the cashier holds SendSMSorEmail. No
    ''' reply is sent here, whether on success or on missing permission.
    ''' </summary>
    Friend Sub Service_SEND_MAIL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) Then
                    Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim T As New Threading.Thread(AddressOf WB.Go)
                    T.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Background telnet test gated by ProcessTelnets. It requires more than two command fields and
    ''' ignores shorter commands without replying.
    ''' </summary>
    Friend Sub Service_TELNET_TEST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then 'Process telnets
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim T As New Threading.Thread(AddressOf WB.Go)
                        T.Start()
                    Else
                        ' The denial reply uses the localized message at Strings(1125), formatted
                        ' with the cashier's login, and only API_Engine terminals receive it.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Same flow as the telnet test, gated by ProcessMikroTik instead.
    ''' </summary>
    Friend Sub Service_MIKROTIK_TEST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                        Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim T As New Threading.Thread(AddressOf WB.Go)
                        T.Start()
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Validates the target client before starting a ping in the background. API_Engine callers get
    ''' WAITER_BAD when the client is unknown, the account index is out of range, or permission is
    ''' missing.
    ''' </summary>
    Friend Sub Service_GET_PING(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 2 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Or
                            CIND.CheckPermission(CashierPermission.ShowPersonalInfo) Or
                            CIND.CheckPermission(CashierPermission.ViewClientInfo) Then
                        Dim U As User
                        ' API_Engine commands carry the client short GUID at index 2 and an
                        ' account index at 3, while other callers send the GUID at index 1.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            U = FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)
                        Else
                            U = FindUSRindexFromShortGUID(MyCommand(1), 0, Nothing, -1)
                        End If
                        If Not IsNothing(U) Then
                            ' AndAlso means only API_Engine calls parse index 3. The check itself
                            ' uses Or, so both CInt calls run and a non-numeric value throws into
                            ' the Catch. With IP_MAC.Count = 2, an index of 2 passes (2 < 2 is
                            ' False), while 3 or -1 is rejected.
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine AndAlso
                                    (U.Autorize.IP_MAC.Count < CInt(MyCommand(3)) Or CInt(MyCommand(3)) < 0) Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Bad client account number!"})

                            Else
                                ' Reached for non-API callers with any found client, and for API
                                ' callers whose index passed the range check.
                                Dim WB As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                                Dim T As New Threading.Thread(AddressOf WB.Go)
                                T.Start()
                            End If
                        Else
                            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Stores the two news flags from indexes 1 and 2, records the change in the action log against
    ''' the cashier's GUID, then persists. There is no length check, and no reply is sent.
    ''' </summary>
    Friend Sub Service_SET_NEWS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .ShowNews = MyCommand(1)
                        .LKStartWithNews = MyCommand(2)

                        WriteActionLog(InitiatorAction.NewsConfigChanged, InitiatorType.Cashier, CIND.GUID, 0, 0, "", "", "")

                        WriteWEBConfig(True)
                    End With

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the two news flags as a SET_NEWS_PARAMS message, followed by a WAITER
    ''' acknowledgement carrying MyCommand(1) and True.
    ''' </summary>
    Friend Sub Service_GET_NEWS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim SB As New Text.StringBuilder
                    With MyParams
                        ' Int converts each flag to a number before AddArgsToString packs them
                        ' into one string, so the order here fixes the order of values in the sent
                        ' string.
                        AddArgsToString(SB, {Int(.ShowNews), Int(.LKStartWithNews)})

                        SBG.Send(ConnectedTerminal, "SET_NEWS_PARAMS", {SB.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                        ' WriteWEBConfig also runs on this read path, after both replies are sent.
                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            ' Unlike most handlers here, the failure reply goes to every connection type and is
            ' sent before logging. It carries False rather than the exception text.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
    ''' <summary>
    ''' Stores three money-account flags from indexes 1 to 3 and persists them. It writes no action
    ''' log and sends no reply.
    ''' </summary>
    Friend Sub Service_SET_MONEY_ACCOUNTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams
                        .CashFromUsersToMoneyAcc = MyCommand(1)
                        .FullPayRecomendationOnMoneyAcc = MyCommand(2)
                        .FullPayRecomendationOnMoneyAccAdmin = MyCommand(3)
                    End With
                    WriteWEBConfig(True)

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub
    ''' <summary>
    ''' Mirrors the news getter for the three money-account flags, packed in the same order the
    ''' setter reads them.
    ''' </summary>
    Friend Sub Service_GET_MONEY_ACCOUNTS_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then

                    Dim SB As New Text.StringBuilder
                    With MyParams
                        AddArgsToString(SB, {Int(.CashFromUsersToMoneyAcc), Int(.FullPayRecomendationOnMoneyAcc), Int(.FullPayRecomendationOnMoneyAccAdmin)})

                        SBG.Send(ConnectedTerminal, "SET_MONEY_ACCOUNTS_PARAMS", {SB.ToString})
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})

                        WriteWEBConfig(True)
                    End With
                End If
            End If
        Catch ex As Exception
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False})
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Applies client-preference settings, the interface language and the
    ''' NoInternetWithoutOfertaObjects list, then persists, logs the change and flags the config for
    ''' sync. A language change also triggers a config save and a call to RestartMe.
    ''' </summary>
    Friend Sub Service_SET_CLIENTS_EXTRA_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    With MyParams

                        .AllowAutoCredit = MyCommand(1)
                        .UserCanStartAt1st = MyCommand(2)
                        .TicketsToEmail = MyCommand(3)

                        .EmailsToTickets = MyCommand(4)

                        .ClientCanReadTickets = MyCommand(5)
                        .ArchiveWEBLogin = MyCommand(6)
                        .UsePhpTime = MyCommand(7)

                        .NoAccessWithoutPassport = MyCommand(13)

                        ' The language arrives as a display string, and only the text before " ("
                        ' is kept. For example, "English (EN)" becomes "English", and a value
                        ' without " (" is kept whole.
                        Dim NewLang As String = Split(MyCommand(14), " (")(0)
                        ' A stored "RUS" or empty language is normalized to "Русский" before
                        ' comparing, so such a value is not counted as a change when "Русский" is
                        ' sent.
                        If Core_Base.MyParams.Language = "RUS" Or Core_Base.MyParams.Language.Length = 0 Then Core_Base.MyParams.Language = "Русский"
                        If Core_Base.MyParams.Language = "RUS" Or Core_Base.MyParams.Language.Length = 0 Then Core_Base.MyParams.Language = "Русский"

                        ' The comparison must come before the assignment below, since afterwards
                        ' both sides are equal.
                        Dim LNGwasChanged As Boolean = Core_Base.MyParams.Language <> NewLang

                        Core_Base.MyParams.Language = NewLang
                        Try
                            ' A failure writing the base parameter is logged but does not stop the
                            ' remaining settings from being applied.
                            Core_Unix.WriteBaseParam("lng", NewLang)
                        Catch ex As Exception
                            ErrorToLog(ex, "", True, False, False)
                        End Try

                        .NoInternetWithoutOferta = MyCommand(15)
                        .BookmarkMessage = MyCommand(16)


                        ' The list is cleared first so the command fully replaces it; an empty
                        ' field leaves it empty.
                        .NoInternetWithoutOfertaObjects.Clear()
                        Dim ObjNums() As String = MyCommand(17).Split(";"c)
                        For Each abn As String In ObjNums
                            ' Entries of two characters or fewer are skipped, as are non-numeric
                            ' ones. For "12;34567;abc;890", only 34567 and 890 are added. A
                            ' numeric entry too large for Long makes CLng throw, and the empty
                            ' Catch drops just that entry.
                            If abn.Length > 2 Then
                                Try
                                    If IsNumeric(abn) Then
                                        .NoInternetWithoutOfertaObjects.Add(CLng(abn))
                                    End If
                                Catch
                                End Try
                            End If
                        Next

                        WriteWEBConfig(True)
                        WriteActionLog(InitiatorAction.ClientsPrefsChanged, InitiatorType.Cashier, CIND.GUID, 0, 0, "", "", "")

                        .NeedToSync_Config_Abon_And_Logs = True 'Любые изменения в Client_Prefrences являются членом конфига!!!

                        ' SaveCFG runs before RestartMe, so the configuration is saved before
                        ' RestartMe is called.
                        If LNGwasChanged Then
                            SLC.SaveCFG(True, False, False, False, "")
                            RestartMe()
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


End Module
End Namespace
