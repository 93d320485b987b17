' Sets tariff speed-limit fields, client billing speed fields, and each client's oferta-accepted
' and auto promised-pay flags, reports whether a promised payment is allowed, and passes the
' start, stop and reset delayed-fee commands to a Waiter_BG worker thread. Each handler takes the
' parsed command array, the connected terminal and the cashier record, and answers through
' SBG.Send with "WAITER" or "WAITER_BAD", echoing element 1 as the request id. API_Engine
' terminals send the id in element 1, a GUID in element 2, and a selector or value in elements 3
' and 4. Each handler logs any exception it catches and, for API_Engine terminals, returns the
' exception's message and stack trace.
#Region "Imports"
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Net.Sockets
Imports System.Threading
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports MikroTikHelperUtils.Utils
Imports SimpleRouterOSApi.Configuration
Imports SimpleRouterOSApi.Commands
Imports SimpleRouterOSApi
#End Region

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Changes one field of a tariff, for API_Engine terminals only, when the cashier holds
    ''' ProcessTarifs. Element 2 is the tariff GUID, element 3 selects the field and element 4 holds
    ''' the new value. Selectors 4 to 7 are not handled here and fall to the unknown-parameter
    ''' reply.
    ''' </summary>
    Friend Sub Service_SET_SPEED_LIMITS_TARIFF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' No reply is sent when the array has at most one element, when there is no cashier,
            ' or when the terminal is not API_Engine. Only the permission, lookup and selector
            ' branches answer.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                            ' A non-numeric GUID makes CLng throw, and the exception path below
                            ' sends the error back instead of "Tariff not found!".
                            Dim NewTar As Settings.TarifInfo = FindTarifIndexFromGUID(CLng(MyCommand(2)))
                            If Not IsNothing(NewTar) Then
                                ' The log entry is written before the selector is checked, so a
                                ' request with an unknown selector still leaves an entry.
                                WriteActionLog(InitiatorAction.TariffEdit, InitiatorType.CashierAPI, CIND.GUID, NewTar.GUID, 0,
                                               NewTar.Name, "", "")
                                ' Worked example: elements 1 to 4 are "42", "1001", "0" and
                                ' "5000". Tariff 1001 gets TopRx = 5000, and the reply is WAITER
                                ' {"42", "True"}. A value that does not convert (for example "abc"
                                ' for a CLng field) throws into the catch.
                                Select Case [Int](MyCommand(3))
                                    Case 0
                                        NewTar.TopRx = CLng(MyCommand(4))
                                    Case 1
                                        NewTar.TopTx = CLng(MyCommand(4))
                                    Case 2
                                        NewTar.BurstProz = CInt(MyCommand(4))
                                    Case 3
                                        NewTar.BurstTime = CInt(MyCommand(4))
                                    Case 8
                                        NewTar.UseTimeBilling = CBool(MyCommand(4))
                                    Case 9
                                        NewTar.Priority = CInt(MyCommand(4))
                                    Case 10
                                        NewTar.LimitsOnOFF = CBool(MyCommand(4))
                                    Case 11
                                        NewTar.UseFakeLimits = CBool(MyCommand(4))
                                    Case 12
                                        NewTar.FakeTopRx = CLng(MyCommand(4))
                                    Case 13
                                        NewTar.FakeTopTx = CLng(MyCommand(4))
                                    Case 14
                                        ' Element 4 picks the queue kind by index: 0 sfq, 1 pfifo,
                                        ' 2 pcq, 3 cake, 4 codel. For example "2" stores "pcq".
                                        ' Any other index leaves SQkind unchanged and ends with an
                                        ' unknown-parameter reply.
                                        Select Case CInt(MyCommand(4))
                                            Case 0
                                                NewTar.SQkind = "sfq"
                                            Case 1
                                                NewTar.SQkind = "pfifo"
                                            Case 2
                                                NewTar.SQkind = "pcq"
                                            Case 3
                                                NewTar.SQkind = "cake"
                                            Case 4
                                                NewTar.SQkind = "codel"
                                            Case Else
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                                         New String() _
                                                             {MyCommand(1), "Unknown parameter!"}, False)
                                                ' Exit Try leaves the whole Try block, so the
                                                ' success reply below is never sent for a rejected
                                                ' selector.
                                                Exit Try
                                        End Select
                                    Case 15
                                        NewTar.HideTrafficLimits = CBool(MyCommand(4))
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                                 New String() {MyCommand(1), "Unknown parameter!"}, False)
                                        Exit Try
                                End Select
                                ' Under implicit conversion the Boolean True becomes the string
                                ' "True" in the reply array.
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                         New String() {MyCommand(1), "Tariff not found!"}, False)
                            End If
                        Else
                            ' Sent when the permission check fails. It carries Strings entry 1125
                            ' formatted with the cashier's login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                     New String() _
                                         {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)},
                                     False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Missing elements 2 to 4 and failed conversions both arrive here. Earlier assignments
            ' in this request are not undone.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then _
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' The client-side counterpart of the tariff handler. It needs EditClient and edits fields of
    ''' the user's Billing object selected by element 3. Selectors 4 to 7 exist only here, and the
    ''' tariff-only selectors 10 to 15 are rejected as unknown.
    ''' </summary>
    Friend Sub Service_SET_SPEED_LIMITS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG,
                                        MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                        Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            ' Element 2 is the client's ShortGUID. The other three arguments are
                            ' passed as fixed values.
                            Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(NewUSR) Then
                                ' Logged before the selector is validated, as in the tariff
                                ' handler.
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID,
                                               NewUSR.Autorize.ShortGUID, 0, NewUSR.Autorize.Client, "", "")
                                Select Case [Int](MyCommand(3))
                                    Case 0
                                        NewUSR.Billing.TopRx = CLng(MyCommand(4))
                                    Case 1
                                        NewUSR.Billing.TopTx = CLng(MyCommand(4))
                                    Case 2
                                        NewUSR.Billing.BurstProz = CInt(MyCommand(4))
                                    Case 3
                                        NewUSR.Billing.BurstTime = CInt(MyCommand(4))
                                    Case 4
                                        NewUSR.Billing.UsePersonalSpeed = CBool(MyCommand(4))
                                    Case 5
                                        ' BadDecimalSeparator is replaced with
                                        ' GoodDecimalSeparator before CSng parses the text with
                                        ' the current culture, so a client's decimal text is read
                                        ' the same way whichever separator it used.
                                        NewUSR.Billing.PersonalGuarantieedSpeed = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    Case 6
                                        NewUSR.Billing.UsePersonalGuarantieedSpeed = CBool(MyCommand(4))
                                    Case 7
                                        NewUSR.Billing.PersonalGuarantieedType = CInt(MyCommand(4))
                                    Case 8
                                        NewUSR.Billing.UseTimeBilling = CBool(MyCommand(4))
                                    Case 9
                                        NewUSR.Billing.Priority = CInt(MyCommand(4))
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                                 New String() {MyCommand(1), "Unknown parameter!"}, False)
                                        Exit Try
                                End Select
                                ' Reached only after a recognised selector's assignment has
                                ' succeeded.
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                         New String() {MyCommand(1), "Client not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                     New String() _
                                         {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)},
                                     False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then _
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the oferta-accepted flag. API_Engine terminals change a single client and get a reply.
    ''' Other terminals change every listed client and get no reply.
    ''' </summary>
    Friend Sub Service_SET_OFERTA_STATE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG,
                                        MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            'SET_OFERTA_STATE|...State;List of guids
            'SET_OFERTA_STATE|...State;GUID
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EnableDisableClient) Then
                        ' The state comes from element 3 for API_Engine and from element 1
                        ' otherwise. For example, CBool("True") gives True; text that cannot be
                        ' converted throws into the catch.
                        Dim OfertaState As Boolean = CBool(If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(3), MyCommand(1)))
                        ' The integer form of the state is stored in the action log's numeric
                        ' slot.
                        Dim OfertaStateInt As Integer = [Int](OfertaState)
                        If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                            Then
                            ' Elements 2 onward are all client ShortGUIDs. Unknown ones are
                            ' skipped silently, and a non-numeric one throws and stops the loop,
                            ' leaving earlier clients already changed.
                            For Counter As Integer = 2 To MyCommand.Length - 1
                                Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(Counter)), 0, Nothing, -1)
                                If Not IsNothing(NewUSR) Then
                                    WriteActionLog(InitiatorAction.ChangeOfertaState, InitiatorType.Cashier, CIND.GUID,
                                                   NewUSR.Autorize.ShortGUID, OfertaStateInt, NewUSR.Autorize.Client, "", "")
                                    NewUSR.Billing.OfertaAccepted = OfertaState
                                End If
                            Next
                        Else
                            ' The API path handles exactly one client, taken from element 2, and
                            ' answers either way.
                            Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(NewUSR) Then
                                WriteActionLog(InitiatorAction.ChangeOfertaState, InitiatorType.CashierAPI, CIND.GUID,
                                               NewUSR.Autorize.ShortGUID, OfertaStateInt, NewUSR.Autorize.Client, "", "")
                                NewUSR.Billing.OfertaAccepted = OfertaState
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                         New String() {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        ' A cashier without EnableDisableClient gets a reply only on an API_Engine
                        ' terminal. Other terminals get nothing.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                            Then _
                            SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                     New String() _
                                         {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns the user's AutoPromisePay flag on or off under the ProcessServices permission, using
    ''' the same element layout and terminal split as the oferta handler. When the flag actually
    ''' changes, it also calls WaitNewCash and queues a row in the moneys table.
    ''' </summary>
    Friend Sub Service_AUTO_DELAYED_FEE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        Dim PromisePayNew As Boolean = CBool(If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(3), MyCommand(1)))
                        Dim PromisePayNewInt As Integer = [Int](PromisePayNew)
                        If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                            Then
                            For Counter As Integer = 2 To MyCommand.Length - 1
                                Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(Counter)), 0, Nothing, -1)
                                If Not IsNothing(NewUSR) Then
                                    ' The log entry is written for every found client, even when
                                    ' the flag already has the requested value.
                                    WriteActionLog(InitiatorAction.ClientAutoPromisedPay, InitiatorType.Cashier,
                                                   CIND.GUID, NewUSR.Autorize.ShortGUID, PromisePayNewInt,
                                                   NewUSR.Autorize.Client, "", "")
                                    ' The comparison stops repeated requests from calling
                                    ' WaitNewCash or queuing duplicate moneys rows.
                                    If (Not (NewUSR.Billing.AutoPromisePay = PromisePayNew)) Then
                                        NewUSR.Billing.AutoPromisePay = PromisePayNew
                                        WaitNewCash(NewUSR)
                                        ' The row text is Strings entry 1755 when the flag has
                                        ' just been turned on and 1756 when it has been turned
                                        ' off.
                                        Dim ltext As String =
                                                If(NewUSR.Billing.AutoPromisePay, Strings(1755), Strings(1756))
                                        ' The row has cash 0, the current balance as actball,
                                        ' action id 26 and the cashier GUID. The balance is
                                        ' rounded half away from zero to two places, and any comma
                                        ' becomes a dot, so 12.345 is written as "12.35" even
                                        ' under a comma-decimal culture.
                                        AddToSQLStack(
                                            "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" _
                                            & NewUSR.Autorize.MoneyAccountOrShortGUID & "','" &
                                            DateToUNIXtime2(Now) & "', '0','" &
                                            EscapeString(MyParams.CurrencyName) & "','" & EscapeString(ltext) & "','" _
                                            &
                                            Math.Round(CDec(NewUSR.Billing.Money), 2, MidpointRounding.AwayFromZero) _
                                                .ToString().Replace(",", ".") & "','" &
                                            EscapeString(NewUSR.Autorize.ShortGUID) & "',26, '" & CIND.GUID &
                                            "', '0', '0','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                End If
                            Next
                        Else
                            ' The single-client API path. It makes the same comparison and queues
                            ' the same row as the loop above.
                            Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(NewUSR) Then
                                WriteActionLog(InitiatorAction.ClientAutoPromisedPay, InitiatorType.CashierAPI,
                                               CIND.GUID, NewUSR.Autorize.ShortGUID, PromisePayNewInt,
                                               NewUSR.Autorize.Client, "", "")
                                If (Not (NewUSR.Billing.AutoPromisePay = PromisePayNew)) Then
                                    NewUSR.Billing.AutoPromisePay = PromisePayNew
                                    WaitNewCash(NewUSR)
                                    Dim ltext As String =
                                            If(NewUSR.Billing.AutoPromisePay, Strings(1755), Strings(1756))
                                    AddToSQLStack(
                                        "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" _
                                        & NewUSR.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) &
                                        "', '0','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(ltext) & "','" _
                                        & Math.Round(CDec(NewUSR.Billing.Money), 2, MidpointRounding.AwayFromZero) _
                                            .ToString().Replace(",", ".") & "','" &
                                        EscapeString(NewUSR.Autorize.ShortGUID) & "',26, '" & CIND.GUID &
                                        "', '0', '0','',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                End If
                                ' Success is reported whether or not the flag changed.
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                         New String() {MyCommand(1), "Client not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                            Then _
                            SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                     New String() _
                                         {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A read-only query for API_Engine terminals under ProcessServices. It answers with a Boolean
    ''' taken from GetTurboAndPromisePay for the client in element 2.
    ''' </summary>
    Friend Sub Service_IS_PROMISED_PAYMENT_ALLOWED(ConnectedTerminal As Settings.ConnectedTerminalInfo,
                                                   SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine _
                        Then
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim NewUSR As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(NewUSR) Then
                                ' Only element 2 of GetTurboAndPromisePay's result is used, and
                                ' CBool turns it into the Boolean answer.
                                SBG.Send(ConnectedTerminal, "WAITER",
                                         New String() _
                                             {MyCommand(1), CBool(GetTurboAndPromisePay(NewUSR, True, False, False)(2))}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                         New String() {MyCommand(1), "Client not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD",
                                     New String() _
                                         {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Does no permission check and sends no success reply itself. The command array and terminal
    ''' go to a new Waiter_BG whose Go runs on a separate thread, so this method returns before that
    ''' work starts.
    ''' </summary>
    Friend Sub Service_STOP_DELAYED_FEE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG,
                                        MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' Only the terminal and the command array are passed. The SBG and CIND arguments are
            ' not passed on.
            Dim ServiceThread As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ServiceThreadInitializator As New Thread(AddressOf ServiceThread.Go)
            ServiceThreadInitializator.Start()
        Catch ex As Exception
            ' Only failures in creating or starting the thread land here. Exceptions raised inside
            ' Go run on the other thread and are not caught by this block.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then _
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same hand-off as the stop command: a Waiter_BG built from the terminal and command
    ''' array, run on its own thread.
    ''' </summary>
    Friend Sub Service_RESET_DELAYED_FEE_COUNTER(ConnectedTerminal As Settings.ConnectedTerminalInfo,
                                                 SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim ServiceThread As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ServiceThreadInitializator As New Thread(AddressOf ServiceThread.Go)
            ServiceThreadInitializator.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then _
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same thread hand-off as the stop and reset commands. The cashier argument is not
    ''' used.
    ''' </summary>
    Friend Sub Service_START_DELAYED_FEE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG,
                                          MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim ServiceThread As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ServiceThreadInitializator As New Thread(AddressOf ServiceThread.Go)
            ServiceThreadInitializator.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then _
                SBG.Send(ConnectedTerminal, "WAITER_BAD",
                         New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

End Module
End Namespace
