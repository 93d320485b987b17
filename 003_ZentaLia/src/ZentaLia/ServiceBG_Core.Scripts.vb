' Handles script and administration commands that connected terminals send to the service. Each
' handler takes the same four arguments: the terminal, the ServiceBG used to reply, the split
' command array and the cashier. Each one first returns quietly when the cashier is Nothing, then
' checks a cashier permission or flag, then checks how many elements the command has. The handlers
' read and change the shared MyParams collections, such as ScriptsList, ActionStack and the
' archive settings, and record what they did through WriteActionLog. Slow work runs on a new
' thread through ScriptEngine.GO_Sub or Waiter_BG.Go, so a WAITER reply keyed by MyCommand(1) can
' arrive before that work ends.
Imports System.Collections.Concurrent

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Non-API terminals may list several script GUIDs after the command name, and each one that is
    ''' found gets logged and removed. API_Engine terminals use MyCommand(1) as the key echoed in
    ''' the WAITER reply, so that branch reads a single GUID from MyCommand(2). GUIDs with no
    ''' matching script are skipped without any error.
    ''' </summary>
    Friend Sub Service_REMOVE_SCRIPT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then
                        If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then

                            ' Starts at 1 because element 0 is the command name. The index is
                            ' looked up again for each GUID because RemoveAt shifts later entries
                            ' down, so an index saved earlier would point at the wrong script.
                            For i As Integer = 1 To MyCommand.Length - 1
                                Dim ScriptInd As Integer = -1
                                ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(i))
                                If ScriptInd > -1 Then
                                    ' The log entry is written before RemoveAt because it reads
                                    ' the GUID and Name from the entry that is about to be
                                    ' removed.
                                    WriteActionLog(InitiatorAction.ScriptRemove, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, 0, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                    MyParams.ScriptsList.RemoveAt(ScriptInd)
                                End If
                            Next

                        Else
                            Dim ScriptInd As Integer = -1
                            ' In the API layout element 1 is the reply key, so the script GUID
                            ' sits one position later.
                            ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(2))
                            If ScriptInd > -1 Then
                                WriteActionLog(InitiatorAction.ScriptRemove, InitiatorType.CashierAPI, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, 0, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                MyParams.ScriptsList.RemoveAt(ScriptInd)
                            End If
                        End If
                        NeedToResend_Scripts = True
                    End If
                    ' These steps run whenever the permission check passes, even for a command
                    ' with no GUIDs. The resend flag is raised and tariffs and groups are written
                    ' back after scripts are removed.
                    NeedToResend_Scripts = True
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                Else
                    ' The denial text is Strings(1125) with the cashier login filled in. This
                    ' handler reports denial as WAITER_BAD keyed by MyCommand(1), while most other
                    ' handlers here use ALERT_BAD.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ' Errors are logged for every terminal, but only API_Engine terminals get the message
            ' and stack trace back.
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' The element count picks the path. {"RUN_SCRIPT","g"} has 2 elements, so script g runs here.
    ''' {"RUN_SCRIPT","g","x"} has 3, so the whole array goes to Waiter_BG.Go on its own thread.
    ''' </summary>
    Friend Sub Service_RUN_SCRIPT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then

                    If MyCommand.Length > 1 Then
                        If MyCommand.Length = 2 Then
                            Dim ScriptInd As Integer = -1
                            ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(1))
                            If ScriptInd > -1 Then
                                WriteActionLog(InitiatorAction.ScriptExecuted, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, 0, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                ' Replacing each line feed with ";" turns a multi-line script into
                                ' one statement string. Carriage returns are not touched, so a
                                ' CRLF line ending leaves the CR before the ";".
                                Dim ScriptEngine As New ScriptEngine(MyParams.ScriptsList(ScriptInd).Text.Replace(ControlChars.Lf, ";"), MyParams.ScriptsList(ScriptInd).GUID, Nothing, ConnectedTerminal)
                                ' The script runs on its own thread, so this handler returns at
                                ' once. The WAITER reply below only confirms that the request was
                                ' dispatched.
                                Dim th As New Threading.Thread(AddressOf ScriptEngine.GO_Sub)
                                th.Start()
                            End If
                        Else
                            Dim WD As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                            Dim th As New Threading.Thread(AddressOf WD.Go)
                            th.Start()
                        End If
                        ' This reply goes out for both paths, and also when no script matched the
                        ' GUID.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs a script on behalf of one client. Both the script and the client must be found,
    ''' otherwise nothing happens and no reply is sent. Even on success this handler sends no WAITER
    ''' reply.
    ''' </summary>
    Friend Sub Service_RUN_SCRIPT_FOR_CLIENT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo) 'RUN_SCRIPT_FOR_CLIENT
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then

                    If MyCommand.Length > 1 Then

                        'MyCommand(1) - SCRIPT GUID
                        'MyCommand(2) - user short GUID
                        Dim ScriptInd As Integer = -1
                        ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(1))
                        If ScriptInd > -1 Then
                            Dim USRInd As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)
                            If Not IsNothing(USRInd) Then
                                Dim ScriptEngine As New ScriptEngine(MyParams.ScriptsList(ScriptInd).Text.Replace(ControlChars.Lf, ";"), MyParams.ScriptsList(ScriptInd).GUID, Nothing, ConnectedTerminal)
                                ' The client's short GUID goes into the numeric log field where
                                ' the other script handlers pass 0.
                                WriteActionLog(InitiatorAction.ScriptExecuted, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, USRInd.Autorize.ShortGUID, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                Dim p As String = ""
                                p = USRInd.Autorize.Login
                                ' The variable is added before the thread starts, so the script
                                ' can see CLIENTEXT, which holds the client's login, from its
                                ' first statement.
                                ScriptEngine.Variables.Add(New VariablesInfo("CLIENTEXT", p))
                                ' This is set before the thread starts, as with the variable
                                ' above.
                                ScriptEngine.NoScanVariables = True
                                Dim th As New Threading.Thread(AddressOf ScriptEngine.GO_Sub)
                                th.Start()
                            End If
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only a command of exactly two elements is acted on. Longer commands and unknown GUIDs are
    ''' ignored with no reply.
    ''' </summary>
    Friend Sub Service_RESET_SCRIPT_RUNS_COUNTER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then
                        If MyCommand.Length = 2 Then
                            Dim ScriptInd As Integer = -1
                            ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(1))
                            If ScriptInd > -1 Then
                                WriteActionLog(InitiatorAction.ScriptResetStartCounter, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, 0, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                ' Sets the stored run counter of the matched script back to 0.
                                MyParams.ScriptsList(ScriptInd).RunsCount = 0
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            End If
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Needs at least three elements: command, script GUID and the enable value.
    ''' </summary>
    Friend Sub Service_SET_SCRIPT_STATUS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo) 'APP_SET_SCRIPT_ENABLED_REQ
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then
                        If MyCommand.Length > 2 Then
                            Dim ScriptInd As Integer = -1
                            ScriptInd = FindIndexCore.FindScriptFromGUID(MyCommand(1))
                            If ScriptInd > -1 Then
                                ' Int converts the string to a number, so "1" or "2" enables the
                                ' scheduler and "0" disables it. Text that is not numeric throws,
                                ' and the Catch below reports that error.
                                Dim Enable As Integer = Int(MyCommand(2))
                                ' The numeric Enable value is logged as-is, so the log shows the
                                ' raw requested value rather than a boolean.
                                WriteActionLog(InitiatorAction.ScriptEnableOrDisable, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptInd).GUID, Enable, MyParams.ScriptsList(ScriptInd).Name, "", "")
                                MyParams.ScriptsList(ScriptInd).Sheduler.Enabled = Not Enable = 0
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            End If
                        End If
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Does no script work itself and sends nothing on success. The whole command array goes to
    ''' Waiter_BG.Go on a new thread.
    ''' </summary>
    Friend Sub Service_GET_SCRIPT_RESULT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) Then
                    If MyCommand.Length > 1 Then 'COMMAND,GUID,...,IF_RESET,CASHIER_GUID,PARAMS[]
                        Dim WD As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim th As New Threading.Thread(AddressOf WD.Go)
                        th.Start()
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", {String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Needs the Administration permission. Unlike the script handlers, it sends nothing at all
    ''' when that permission is missing.
    ''' </summary>
    Friend Sub Service_GET_CREATE_CLIENT_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        Dim APS As New System.Text.StringBuilder
                        ' Service ids are joined with ";" so that {5,12} becomes "5;12;". The
                        ' trailing separator is trimmed when the reply is built.
                        For Each sadd As Int64 In MyParams.AutoAddServices
                            APS.Append(sadd & ";")
                        Next
                        Dim StringReq As String = Join(MyParams.RequiredFields.ToArray, ";")
                        ' Makes sure a string, never Nothing, is placed in the reply.
                        If IsNothing(StringReq) Then StringReq = ""
                        ' The settings reply is sent before the WAITER acknowledgement. Both go to
                        ' every connection type, not only API_Engine.
                        SBG.Send(ConnectedTerminal, "SET_CREATE_CLIENT_PARAMS", {APS.ToString.TrimEnd(";"c), StringReq, MyParams.ContractStart}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Needs the Administration permission and hands the whole command to Waiter_BG.Go on a new
    ''' thread. It sends no reply of its own.
    ''' </summary>
    Friend Sub Service_GET_XML_BACKUP(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then 'COMMAND,GUID,FORMNAME,||,PARAMS
                        Dim WD As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim th As New Threading.Thread(AddressOf WD.Go)
                        th.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' The import is not done here. The command is queued as a string on MyParams.ActionStack for
    ''' later processing, and no reply is sent.
    ''' </summary>
    Friend Sub Service_USERS_IMPORT(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.CreateClient) Then
                    If MyCommand.Length > 6 Then
                        ' The join keeps every element, including the command name. For example
                        ' {"USERS_IMPORT","g",a,b,c,d,e} becomes
                        ' "GET_USERS=USERS_IMPORT||g||a||b||c||d||e".
                        MyParams.ActionStack.Add("GET_USERS=" & Join(MyCommand, "||"))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the client by the short GUID in MyCommand(2) and passes MyCommand(3) and MyCommand(4)
    ''' to GetTurboAndPromisePay. If the client is not found, nothing is sent.
    ''' </summary>
    Friend Sub Service_GET_TURBO_AND_PROMISE_PAY(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessServices) Then

                    Dim USRInd As User = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)
                    If Not IsNothing(USRInd) Then
                        Dim ALD As New List(Of String)
                        ' The reply key goes first, so the terminal receives MyCommand(1) followed
                        ' by each value that GetTurboAndPromisePay returns, in order.
                        ALD.Add(MyCommand(1))
                        Dim Params() As String = GetTurboAndPromisePay(USRInd, MyCommand(3), MyCommand(4), False)
                        ALD.AddRange(Params)
                        SBG.Send(ConnectedTerminal, "WAITER", ALD.ToArray, False)
                        ALD.Clear()
                        ALD = Nothing
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Element 1 goes to ToArchiveAfter, element 2 to AutoGetOutFromArchive, element 3 to
    ''' ToArchiveIfNegativeBallance and element 4 to FreeArchiveIP. No reply is sent.
    ''' </summary>
    Friend Sub Service_SET_ARCHIVE_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.ToArchiveAfter = MyCommand(1)
                    MyParams.AutoGetOutFromArchive = MyCommand(2)
                    MyParams.ToArchiveIfNegativeBallance = MyCommand(3)
                    ' BG_FILL_DHCP is started on a new thread only when FreeArchiveIP actually
                    ' changes. Sending the same value again does not start it.
                    If Not MyParams.FreeArchiveIP = MyCommand(4) Then
                        MyParams.FreeArchiveIP = MyCommand(4)
                        Dim cth As New BG_FILL_DHCP()
                        Dim th1 As New Threading.Thread(AddressOf cth.Go)
                        th1.Start()
                    End If
                    ' The object list is cleared and rebuilt only when element 5 is present, so
                    ' leaving it out keeps the old list.
                    If MyCommand.Length > 5 Then
                        Dim ALD() As String = Split(MyCommand(5), "**")
                        MyParams.ObjectsToArchive.Clear()
                        For Each El As String In ALD
                            ' Entries that are not numeric are dropped, so "3**x**7" keeps 3 and
                            ' 7.
                            If IsNumeric(El) Then MyParams.ObjectsToArchive.Add(El)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the archive settings back in the same order that SET_ARCHIVE_PARAMS reads them, packed
    ''' by AddArgsToString into one string. That string is the only argument of SET_ARCHIVE_PARAMS,
    ''' and a WAITER acknowledgement follows it.
    ''' </summary>
    Friend Sub Service_GET_ARCHIVE_PARAMS(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim sb As New Text.StringBuilder
                    With MyParams
                        Dim SBC As New Text.StringBuilder
                        For Each lid As Int64 In .ObjectsToArchive
                            ' {3,7} builds "3**7**". TrimEnd then gives "3**7", which is the form
                            ' the setter splits on "**".
                            SBC.Append(lid & "**")
                        Next
                        AddArgsToString(sb, {.ToArchiveAfter, Int(.AutoGetOutFromArchive), Int(.ToArchiveIfNegativeBallance), Int(.FreeArchiveIP), SBC.ToString.TrimEnd("*"c)})
                        SBG.Send(ConnectedTerminal, "SET_ARCHIVE_PARAMS", {sb.ToString}, False)
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        sb.Clear()
                        SBC.Clear()
                        sb = Nothing
                        SBC = Nothing
                    End With
                End If
            End If
        Catch ex As Exception
            ' On failure this handler replies to every connection type with False instead of the
            ' error text. The reply is sent before the error is logged.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), False}, False)
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Access depends on the cashier's UseAPI_Engine flag, not on a permission. Unlike most
    ''' handlers here, the found client is processed on the calling thread.
    ''' </summary>
    Friend Sub Service_GET_USER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.UseAPI_Engine Then
                    Dim sb As New Text.StringBuilder
                    AddArgsToString(sb, {MyCommand(1)})
                    ' A command of five or more elements treats MyCommand(2) as a short GUID. A
                    ' shorter one uses FindUSRindex2 on the same element.
                    Dim USRInd As User = If(MyCommand.Length >= 5, FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1), FindIndexCore.FindUSRindex2(MyCommand(2), Nothing, False))
                    ' If no active client matches, removed clients are searched with the same kind
                    ' of key, so a removed client can still be returned.
                    If IsNothing(USRInd) Then USRInd = If(MyCommand.Length < 5, FindIndexCore.FindRemovedUSRindex2(MyCommand(2), -1), FindIndexCore.FindRemovedUSRindexFromShortGUID(MyCommand(2)))
                    If Not IsNothing(USRInd) Then
                        Dim WD As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        WD.ProcessUsersStatesAPI(ConnectedTerminal, False, USRInd, USRInd.Ind, Nothing)
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Needs more than three elements: the reply key, the client's short GUID and the file data in
    ''' MyCommand(3).
    ''' </summary>
    Friend Sub Service_SET_USER_FILES(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 3 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.EditClient) Then
                        Dim USRInd As User = Nothing
                        USRInd = FindIndexCore.FindUSRindexFromShortGUID(MyCommand(2), 0, Nothing, -1)
                        If Not IsNothing(USRInd) Then
                            ' The list is cleared first, so MyCommand(3) replaces the client's
                            ' files completely rather than adding to them.
                            USRInd.PersonalInfo.UserFiles.Clear()
                            AddFilesToObj(USRInd.PersonalInfo.UserFiles, MyCommand(3))
                            WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.Cashier, CIND.GUID, USRInd.Autorize.ShortGUID, 0, USRInd.Autorize.Client, "", "")
                            ' The success reply goes out before UpdateUserInREMOTE runs, so the
                            ' terminal is told of success before the remote update has finished.
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            UpdateUserInREMOTE(USRInd, Nothing, -1)
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ' Unlike most handlers here, the error text and stack trace go back to every
            ' connection type.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

End Module
End Namespace
