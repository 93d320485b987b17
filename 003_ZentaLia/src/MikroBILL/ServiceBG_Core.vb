' Applies cashier commands that change a tariff's speed settings, a client's speed and billing
' settings, a client's offer-acceptance flag and a client's automatic promised-payment flag, and
' answers whether a promised payment is allowed. Each handler gets the parsed command array, the
' connection and the cashier, checks the cashier's permission, finds the tariff or client by GUID,
' writes an action log entry and then changes the in-memory object. API_Engine connections get a
' WAITER or WAITER_BAD reply through ServiceBG.Send, with MyCommand(1) echoed back. The three
' delayed-fee commands are passed unchanged to a Waiter_BG run on its own thread.
Imports System.Net.Mail
Imports System.Threading
Imports Newtonsoft.Json
Imports Renci.SshNet
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Sets one tariff field chosen by a numeric code. Layout: MyCommand(2) is the tariff GUID,
    ''' MyCommand(3) the field code and MyCommand(4) the new value. It only runs for API_Engine
    ''' connections with a cashier present; otherwise nothing is changed and no reply is sent.
    ''' </summary>
    Friend Sub Service_SET_SPEED_LIMITS_TARIFF(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' A cashier without ProcessTarifs gets the Strings(1125) message formatted
                        ' with their login.
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            Dim T = FindTarifIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(T) Then
                                ' The log entry is written before the field code is checked, so an
                                ' unknown code still leaves a TariffEdit entry.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, T.GUID, 0, T.Name)
                                ' Only codes 0–3 and 8–15 are handled for tariffs; codes 4–7,
                                ' which the client handler accepts, end up in Case Else here.
                                Select Case Int(MyCommand(3))
                                    Case 0
                                        T.TopRx = CLng(MyCommand(4))
                                    Case 1
                                        T.TopTx = CLng(MyCommand(4))
                                    Case 2
                                        T.BurstProz = CInt(MyCommand(4))
                                    Case 3
                                        T.BurstTime = CInt(MyCommand(4))
                                    Case 8
                                        T.UseTimeBilling = CBool(MyCommand(4))
                                    Case 9
                                        T.Priority = CInt(MyCommand(4))
                                    Case 10
                                        T.LimitsOnOFF = CBool(MyCommand(4))
                                    Case 11
                                        T.UseFakeLimits = CBool(MyCommand(4))
                                    Case 12
                                        T.FakeTopRx = CLng(MyCommand(4))
                                    Case 13
                                        T.FakeTopTx = CLng(MyCommand(4))
                                    Case 14
                                        ' Code 14 picks a queue kind by index: 0 sfq, 1 pfifo, 2
                                        ' pcq, 3 cake, 4 codel. Any other index leaves SQkind
                                        ' unchanged and returns an error.
                                        Select Case CInt(MyCommand(4))
                                            Case 0
                                                T.SQkind = "sfq"
                                            Case 1
                                                T.SQkind = "pfifo"
                                            Case 2
                                                T.SQkind = "pcq"
                                            Case 3
                                                T.SQkind = "cake"
                                            Case 4
                                                T.SQkind = "codel"
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown parameter!")
                                                Exit Sub
                                        End Select
                                    Case 15
                                        T.HideTrafficLimits = CBool(MyCommand(4))
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown parameter!")
                                        Exit Sub
                                End Select
                                ' The success reply is sent first, and the tariff is marked with
                                ' NeedToSync only after that. An early Exit Sub in either Case
                                ' Else branch skips both.
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
                                T.NeedToSync = True
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Tariff not found!")
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any conversion failure lands here, such as non-numeric text for CLng or CInt, or a
            ' command too short for MyCommand(2..4). The error is logged, and only API connections
            ' get the message and stack trace.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Same layout and guards as the tariff handler, but MyCommand(2) is a client short GUID and
    ''' the fields changed are on UI.Billing. It needs the EditClient permission.
    ''' </summary>
    Friend Sub Service_SET_SPEED_LIMITS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(UI) Then
                                ' The ClientEdited entry is logged before the code is validated,
                                ' so a rejected code still leaves a log entry.
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, UI.Autorize.ShortGUID, 0, UI.Autorize.Client)
                                ' Codes 0–9 are accepted here; 4–7 control personal and guaranteed
                                ' speed, and anything else returns "Unknown parameter!".
                                Select Case Int(MyCommand(3))
                                    Case 0
                                        UI.Billing.TopRx = CLng(MyCommand(4))
                                    Case 1
                                        UI.Billing.TopTx = CLng(MyCommand(4))
                                    Case 2
                                        UI.Billing.BurstProz = CInt(MyCommand(4))
                                    Case 3
                                        UI.Billing.BurstTime = CInt(MyCommand(4))
                                    Case 4
                                        UI.Billing.UsePersonalSpeed = CBool(MyCommand(4))
                                    Case 5
                                        ' CSng follows the current culture's decimal separator, so
                                        ' the separator in the text is swapped first for the value
                                        ' to parse.
                                        UI.Billing.PersonalGuarantieedSpeed = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    Case 6
                                        UI.Billing.UsePersonalGuarantieedSpeed = CBool(MyCommand(4))
                                    Case 7
                                        UI.Billing.PersonalGuarantieedType = CInt(MyCommand(4))
                                    Case 8
                                        UI.Billing.UseTimeBilling = CBool(MyCommand(4))
                                    Case 9
                                        UI.Billing.Priority = CInt(MyCommand(4))
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown parameter!")
                                        Exit Sub
                                End Select
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Sets or clears OfertaAccepted. The binary protocol carries the flag in MyCommand(1) and any
    ''' number of client short GUIDs from MyCommand(2) on. The API carries one client in
    ''' MyCommand(2) and the flag in MyCommand(3).
    ''' </summary>
    Friend Sub Service_SET_OFERTA_STATE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EnableDisableClient) Then
                        ' CBool takes text such as "True"/"False" or a number, where any non-zero
                        ' value is True; text it cannot convert throws into the Catch block.
                        Dim Block = CBool(If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(3), MyCommand(1)))
                        ' BLN is the numeric form of the flag, recorded as the value in the action
                        ' log.
                        Dim BLN = CInt(Int(Block))
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then 'Свой бинарный
                            ' In the binary path, GUIDs that match no client are skipped silently,
                            ' and nothing is sent back on completion.
                            For s = 2 To MyCommand.Length - 1 Step 1
                                Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(s)))
                                If Not IsNothing(UI) Then
                                    WriteActionLog(InitiatorAction.ChangeOfertaState, InitiatorType.Cashier, CIND.GUID, UI.Autorize.ShortGUID, BLN, UI.Autorize.Client)
                                    UI.Billing.OfertaAccepted = Block
                                End If
                            Next
                        Else  'Через API, единичная команда
                            Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(UI) Then
                                WriteActionLog(InitiatorAction.ChangeOfertaState, InitiatorType.CashierAPI, CIND.GUID, UI.Autorize.ShortGUID, BLN, UI.Autorize.Client)
                                UI.Billing.OfertaAccepted = Block
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                            End If
                        End If
                    Else
                        ' A permission refusal is reported only to API connections; binary callers
                        ' get no answer.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Switches a client's automatic promised payment (AutoPromisePay), using the same two argument
    ''' layouts as the offer handler. It needs ProcessServices. A row is written to the moneys table
    ''' only when the flag actually changes.
    ''' </summary>
    Friend Sub Service_AUTO_DELAYED_FEE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        Dim Block = CBool(If(ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(3), MyCommand(1)))
                        Dim BLN = CInt(Int(Block))
                        If Not ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then 'Свой бинарный
                            For s = 2 To MyCommand.Length - 1 Step 1
                                Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(s)))
                                If Not IsNothing(UI) Then
                                    ' The action is logged for every client found, even when the
                                    ' flag already has the requested value and nothing else
                                    ' happens.
                                    WriteActionLog(InitiatorAction.ClientAutoPromisedPay, InitiatorType.Cashier, CIND.GUID, UI.Autorize.ShortGUID, BLN, UI.Autorize.Client)
                                    If Not UI.Billing.AutoPromisePay = Block Then
                                        UI.Billing.AutoPromisePay = Block
                                        ' WaitNewCash is called right after the flag changes and
                                        ' before the balance is read for the moneys row, so that
                                        ' row uses whatever UI.Billing.Money holds after the call.
                                        WaitNewCash(UI)
                                        Dim MessageText = If(UI.Billing.AutoPromisePay = True, Strings(1755), Strings(1756))
                                        ' Queues a zero-cash moneys row with actionid 26 and
                                        ' Strings(1755) or Strings(1756) as its text, chosen by
                                        ' the new flag value. The balance is rounded to two
                                        ' places, with midpoints going away from zero, and commas
                                        ' become dots; for example 12.345 becomes "12.35".
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & CStr(UI.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '0','" & MyParams.CurrencyName & "','" & EscapeString(MessageText) & "','" & Decimal.Round(UI.Billing.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CStr(UI.Autorize.ShortGUID)) & "',26, '" & CIND.GUID & "', '0', '0','',0);", True, "-1", PaymentTypeID.BusinessRU)
                                    End If
                                End If
                            Next
                        Else  'Через API, единичная команда
                            ' The API path handles one client and replies WAITER True once the
                            ' client is found, whether or not the flag changed.
                            Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(UI) Then
                                WriteActionLog(InitiatorAction.ClientAutoPromisedPay, InitiatorType.CashierAPI, CIND.GUID, UI.Autorize.ShortGUID, BLN, UI.Autorize.Client)
                                If Not UI.Billing.AutoPromisePay = Block Then
                                    UI.Billing.AutoPromisePay = Block
                                    WaitNewCash(UI)
                                    Dim MessageText = If(UI.Billing.AutoPromisePay = True, Strings(1755), Strings(1756))
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & CStr(UI.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '0','" & MyParams.CurrencyName & "','" & EscapeString(MessageText) & "','" & Decimal.Round(UI.Billing.Money, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(CStr(UI.Autorize.ShortGUID)) & "',26, '" & CIND.GUID & "', '0', '0','',0);", True, "-1", PaymentTypeID.BusinessRU)
                                End If
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Answers an API query for one client with "True" or "False", taken from element 2 of
    ''' GetTurboAndPromisePay(UI, True, False, False) converted through CBool. It changes nothing
    ''' and writes no action log.
    ''' </summary>
    Friend Sub Service_IS_PROMISED_PAYMENT_ALLOWED(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim UI = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                            If Not IsNothing(UI) Then
                                ' If that element cannot be converted to Boolean, CBool throws and
                                ' the caller gets the exception text instead of an answer.
                                SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(CBool(GetTurboAndPromisePay(UI, True, False, False)(2))))
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a Waiter_BG from the connection and the unchanged command, then starts its Go method
    ''' on a new thread, so this method returns at once without replying. CIND and SBG are used only
    ''' in the Catch block.
    ''' </summary>
    Friend Sub Service_STOP_DELAYED_FEE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            Dim WBG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim FeeThread As New Thread(AddressOf WBG.Go)
            FeeThread.Start()
        Catch ex As Exception
            ' This block only catches errors from creating or starting the thread; exceptions
            ' thrown later inside Go on the new thread never reach this Try.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Same hand-off as the stop command: the unchanged command goes to Waiter_BG.Go on a new
    ''' thread, and any reply comes from there rather than from here.
    ''' </summary>
    Friend Sub Service_RESET_DELAYED_FEE_COUNTER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            Dim WBG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim FeeThread As New Thread(AddressOf WBG.Go)
            FeeThread.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Same thread hand-off as the other two delayed-fee commands. The three methods differ only in
    ''' which command they are registered for, not in their code.
    ''' </summary>
    Friend Sub Service_START_DELAYED_FEE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, CIND As CashierInfo)
        Try
            Dim WBG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim FeeThread As New Thread(AddressOf WBG.Go)
            FeeThread.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

End Module
End Namespace
