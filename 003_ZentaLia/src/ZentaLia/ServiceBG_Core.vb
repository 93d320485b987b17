' Handlers for commands from connected terminals. Each receives the terminal, the ServiceBG used
' for replies, the command split into MyCommand, and the cashier (CIND). Most handlers check that
' the cashier exists and holds a permission, then change shared MyParams settings or a client
' record. Replies go through SBG.Send as "WAITER" with MyCommand(1) echoed back as the request
' token, or as "WAITER_BAD" with a reason; a few handlers queue ActionCommand objects on a
' terminal's CMD_Stack instead. Slower jobs go to Waiter_BG on a new thread, and every handler's
' outer Catch logs through ErrorToLog instead of letting the exception escape.
Imports System.ServiceModel.Configuration
Imports System.Threading

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' The ping time is stored before the cashier check, so a terminal with no cashier still counts
    ''' as alive; only the error popup needs a cashier.
    ''' </summary>
    Friend Sub Service_Ping(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            ConnectedTerminal.LastPingTime = Now
            If IsNothing(CIND) Then Exit Sub

            ' The shown flag is set before sending, so pending MySQL update errors reach only the
            ' first non-API administrator who pings, and later pings skip this block.
            If Not MyParams.MySLQ_Update_Errors_Showned And MyParams.MySLQ_Update_Errors.ToString.Length > 0 Then
                If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        MyParams.MySLQ_Update_Errors_Showned = True
                        SBG.Send(ConnectedTerminal, "SHOW_MYSQL_ERRORS", {MyParams.MySLQ_Update_Errors.ToString}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' MyCommand carries (1) the client's short GUID, (2) the amount, (3) a payment type ID turned
    ''' into a name, and (4) text added in parentheses. A row is queued in the moneys table and the
    ''' client's in-memory balance is raised by the same amount.
    ''' </summary>
    Friend Sub Service_PROCESS_UNKNOWN_PAYMENTS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.EditClient) Then
                    Dim USRind As User, UserID As Long = CLng(MyCommand(1))

                    USRind = FindUSRindexFromShortGUID(UserID, 0, Nothing, -1)
                    If Not IsNothing(USRind) Then
                        SendMoneyOfDay(USRind)
                        WaitNewCash(USRind)

                        Dim CashSumm As Single = CSng(MyCommand(2))
                        Dim cashsumm2 As String = ""
                        ' Replacing the comma gives SQL a dot decimal whatever the culture, e.g.
                        ' "12,5" becomes "12.5".
                        cashsumm2 = CashSumm.ToString.Replace(",", ".")

                        ' While a promised payment is active, the amount is also added to
                        ' PayedAfterDelayedFee, so it counts toward what was paid after the
                        ' delayed fee.
                        If IsPromisedPay(USRind, 0, False, False) Then USRind.Billing.PayedAfterDelayedFee += CashSumm

                        ' The sum is done in Decimal and rounded away from zero, e.g. 10.1 + 2.345
                        ' = 12.445 becomes 12.45, where banker's rounding would give 12.44.
                        Dim BillingBallance As Single = CSng(Math.Round(CDec(USRind.Billing.Money) + CDec(CashSumm), 2, MidpointRounding.AwayFromZero))

                        Dim MoneyTime As Date = Now
                        Dim MYactionid As Integer = 1
                        ' actionid 1 with the cashier's GUID as actionsubid records which cashier
                        ' entered the payment.
                        Dim MYactionsubid As Long = CIND.GUID

                        Dim msg As String = GetPaymentNameByID(CInt(MyCommand(3))) & " (" & MyCommand(4) & ")"

                        ' The amount goes into both cash and basevalue, and the balance after
                        ' payment into actball. Text fields pass through EscapeString; numbers are
                        ' written with a dot separator. The statement is queued on the SQL stack,
                        ' not run here.
                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & USRind.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(MoneyTime) & "', '" & cashsumm2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(msg) & "','" & Math.Round(CDec(BillingBallance), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(USRind.Autorize.ShortGUID) & "'," & MYactionid & ", '" & MYactionsubid & "', 0, '" & cashsumm2 & "', '', 0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)

                        ' The balance is set after the row is queued from the same
                        ' BillingBallance, so actball and Money stay equal.
                        USRind.Billing.Money = BillingBallance

                    End If

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' DefMasterGUID is changed locally, and the new value is then broadcast to every connected
    ''' terminal, the sender included.
    ''' </summary>
    Friend Sub Service_SET_DEFAULT_MASTER(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                    MyParams.DefMasterGUID = CLng(MyCommand(1))
                    For I As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                        ' The command string joins name and value with ChrW(1), the same field
                        ' separator used elsewhere for queued commands; each terminal gets its own
                        ' ActionCommand object.
                        Dim WaiterAction As New ConnectedTerminalInfo.ActionCommand("SET_DEFAULT_MASTER" & ChrW(1) & MyCommand(1), ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Unknown, -1L)
                        SVCc.ConnectedTerminals(I).CMD_Stack.Add(WaiterAction)
                    Next
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_THREADS_CONFIG(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    ' The four values go out in the order SET_THREADS_CONFIG reads them back at
                    ' positions 1 to 4, followed by a WAITER reply that completes the request.
                    SBG.Send(ConnectedTerminal, "SET_THREADS_CONFIG", {Int(MyParams.UseManualSlowThreads), MyParams.MaxThreadsCount, Int(MyParams.UseManualSlowThreads), MyParams.MaxSlowThreads}, False)

                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_THREADS_CONFIG(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    ' Positions 1 and 3 both write UseManualSlowThreads, so the value at position
                    ' 3 is the one kept. No reply is sent.
                    MyParams.UseManualSlowThreads = CBool(MyCommand(1))
                    MyParams.MaxThreadsCount = CInt(MyCommand(2))

                    MyParams.UseManualSlowThreads = CBool(MyCommand(3))
                    MyParams.MaxSlowThreads = CInt(MyCommand(4))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Position 1 is the filter switch and position 2 a semicolon-separated address list; the
    ''' settings are saved through WriteWEBConfig once the list is rebuilt.
    ''' </summary>
    Friend Sub Service_SET_TELEGRAM_ALLOWED_IP(MyCommand() As String)
        Try
            MyParams.UseTelegramIPFilter = CBool(MyCommand(1))
            MyParams.TelegramAllowedIP.Clear()
            MyParams.TelegramAllowedIP.AddRange(Split(MyCommand(2).Trim(";"c), ";"))
            ' List.Remove drops only the first empty entry. "a;;b" ends up clean, but "a;;;b"
            ' keeps one empty string.
            MyParams.TelegramAllowedIP.Remove("")
            WriteWEBConfig()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_GET_TELEGRAM_ALLOWED_IP(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String)
        Try
            Dim AllIPs As String = Join(MyParams.TelegramAllowedIP.ToArray, ";")
            If IsNothing(AllIPs) Then AllIPs = ""

            Dim SB As New Text.StringBuilder
            ' The flag and the joined list are packed into a single string argument, the same two
            ' fields SET_TELEGRAM_ALLOWED_IP reads at positions 1 and 2.
            AddArgsToString(SB, {Int(MyParams.UseTelegramIPFilter), AllIPs})
            SBG.Send(ConnectedTerminal, "SET_TELEGRAM_ALLOWED_IP", {SB.ToString}, False)

            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Friend Sub Service_CREATE_HTTPS_CERT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Try
                        ' The whole command goes to Waiter_BG on a new thread, so this handler
                        ' returns at once. The inner Catch covers failures while building or
                        ' starting the thread.
                        Dim WorkerClass As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim myThread As New Thread(AddressOf WorkerClass.Go)
                        myThread.Start()
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Any logged-in cashier can read this, with no permission check. The reply is the token, then
    ''' each activation flag as a number, then the activation login.
    ''' </summary>
    Friend Sub Service_GET_ACTIVATION_INFO(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                Try
                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1),
                             Int(MyParams.Activation.NoProblem), Int(MyParams.Activation.NoProblemPayEngine),
                             Int(MyParams.Activation.NoProblemTV), Int(MyParams.Activation.NoProblemSoft),
                             Int(MyParams.Activation.NoProblemStaff), Int(MyParams.Activation.NoProblemMikroEXPORT),
                             Int(MyParams.Activation.NoProblemStock), MyParams.Activation.Login}, False)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Friend Sub Service_SEND_MONEY(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                Try
                    Dim OldUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, -1)
                    Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                    ' The separator is normalised before IsNumeric and CSng so both see the same
                    ' text.
                    MyCommand(3) = MyCommand(3).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    ' VB And does not short-circuit, so both lookups and the permission check
                    ' always run. Money moves only when all four conditions hold, and no reply is
                    ' sent either way.
                    If IsNumeric(MyCommand(3)) And Not IsNothing(OldUSR) And Not IsNothing(NewUSR) And CIND.CheckPermission(CashierPermission.ChangeBallance) Then SendMoney(OldUSR, NewUSR, CSng(MyCommand(3)))

                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_CREATE_CARDS_PARAMS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Or CIND.CheckPermission(CashierPermission.ProcessCards) Then
                    Try
                        ' The array is resized to the string length and gets one character per
                        ' element, e.g. "AB1" gives three entries. An empty string gives an empty
                        ' array.
                        ReDim MyParams.CharsToLogin2(MyCommand(1).Length - 1)

                        For XX As Integer = 0 To MyParams.CharsToLogin2.Length - 1
                            MyParams.CharsToLogin2(XX) = MyCommand(1)(XX)
                        Next
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Service_SET_SERVICE_HANDLER_DATA(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            ' Only API_Engine terminals are handled; for others the call is silently ignored.
            ' Positions are (1) token, (2) client short GUID, (3) service handler GUID, (4)
            ' property selector, (5) value.
            If Not IsNothing(CIND) And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If CIND.CheckPermission(CashierPermission.ChangeBallance) Then
                    Dim newUser As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                    If Not IsNothing(newUser) Then
                        Dim cs As CurServiceInfo = FindServiceHandlerFromGUID(newUser, CLng(MyCommand(3)))
                        If Not IsNothing(cs) Then
                            ' The log entry is written before the selector is checked, so an
                            ' unknown property is still logged as an edit.
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, newUser.Autorize.ShortGUID, 0, newUser.Autorize.Client, "", "")
                            ' Int turns the selector text into a number; only 0 to 4 match a
                            ' property.
                            Select Case Int(MyCommand(4))
                                Case 0 'PersonalFee
                                    cs.PersonalFee = CSng(MyCommand(5).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                Case 1 'PersonalFeeAlgoritm
                                    cs.PersonalFeeAlgoritm = CInt(MyCommand(5))
                                Case 2 'PersonalFeePlaneDisable
                                    cs.PersonalFeePlaneDisable = CBool(MyCommand(5))
                                Case 3 'PersonalFeeDisableTime
                                    cs.PersonalFeeDisableTime = DateFromBinary(CLng(MyCommand(5)))
                                Case 4 'PersonalFeeDisableAtTariffChanged
                                    cs.PersonalFeeDisableAtTariffChanged = CBool(MyCommand(5))
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown property!"}, False)
                                    Exit Sub
                            End Select
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"}, False)
                            Exit Sub
                        End If
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                    End If
                Else
                    ' The refusal text comes from Strings(1125), formatted with the cashier's
                    ' login.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' API callers receive the exception message and stack trace in place of a WAITER
            ' reply.
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    Friend Sub Service_RENEW_IP(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            ' At least two elements are needed so MyCommand(1) exists for Waiter_BG and for the
            ' refusal reply.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim WorkerClass As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim myThread As New Thread(AddressOf WorkerClass.Go)
                        myThread.Start()
                    Else
                        ' Only API callers are told about a missing permission; other terminals
                        ' get no answer.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub


    ''' <summary>
    ''' Renames a client for API_Engine terminals only. Position 2 is the short GUID and position 3
    ''' the new name, which must not match the name of any other client in UsersArray.
    ''' </summary>
    Friend Sub Service_SET_NAME(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim FindedUSRindex As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                        ' Removed clients are searched second, so a removed client can also be
                        ' renamed.
                        If IsNothing(FindedUSRindex) Then FindedUSRindex = FindRemovedUSRindexFromShortGUID(CLng(MyCommand(2)))
                        If Not IsNothing(FindedUSRindex) Then
                            Try
                                For I As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim TMP_User As User = UsersArray(I)
                                    ' The client itself is skipped, so resending its current name
                                    ' is accepted.
                                    If FindedUSRindex.Autorize.ShortGUID = TMP_User.Autorize.ShortGUID Then Continue For
                                    If MyCommand(3) = TMP_User.Autorize.Client Then
                                        ' The duplicate-name refusal is queued on this terminal's
                                        ' CMD_Stack as a Waiter command rather than sent directly;
                                        ' Exit Sub also skips the trigger below.
                                        Dim WCMD As New ConnectedTerminalInfo.ActionCommand("WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client with name '" & MyCommand(3) & "' already exist!", ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Waiter, -1L)
                                        If Not IsNothing(WCMD) Then ConnectedTerminal.CMD_Stack.Add(WCMD)
                                        Exit Sub
                                    End If
                                Next

                                FindedUSRindex.Autorize.Client = MyCommand(3)

                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, FindedUSRindex.Autorize.ShortGUID, 0, FindedUSRindex.Autorize.Client, "", "")
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)

                            Catch ex As Exception
                                ' This inner Catch replies to the caller but does not log, and
                                ' execution continues to the trigger.
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
                            End Try
                            ' The edit trigger is added after the inner Try, so it runs after a
                            ' rename that failed partway as well as after a successful one.
                            MyParams.TriggerActions.Add(New TriggerActionInfo(FindedUSRindex, TriggerAction.Edited, {True, True, True, True}))
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub


End Module
End Namespace
