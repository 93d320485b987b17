Imports System.Threading
Imports System.Text
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Runs a management script. With exactly two fields, field 1 is a script GUID and the script
    ''' is started here. With more fields, the whole command goes to Waiter_BG on its own thread. A
    ''' null cashier gets no reply, and a cashier without ProcessScripts gets ALERT_BAD.
    ''' </summary>
    Friend Sub Service_RUN_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then

                    If MyCommand.Length > 1 Then
                        If MyCommand.Length = 2 Then
                            Dim ScriptIND As Integer = -1

                            ScriptIND = FindScriptFromGUID(MyCommand(1))
                            If ScriptIND > -1 Then
                                If MyParams.LogScriptsStartStack = True Then WriteToLog("[dbg] Script '" & MyParams.ScriptsList(ScriptIND).Name & "' started by cashier '" & CIND.CashierLogin & "'.", False)
                                ' The action log is written before the engine starts, so the entry
                                ' exists even if the script later fails on its thread.
                                WriteActionLog(InitiatorAction.ScriptExecuted, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptIND).GUID, 0, MyParams.ScriptsList(ScriptIND).Name, "", "")

                                Dim MyScriptEngine As New ScriptEngine(MyParams.ScriptsList(ScriptIND).Text, MyParams.ScriptsList(ScriptIND).GUID, Nothing, ConnectedTerminal)
                                ' Each call builds a new engine and thread. Repeated requests for
                                ' the same script therefore run side by side, and the handler
                                ' never waits for them.
                                Dim MyThread = New Threading.Thread(AddressOf MyScriptEngine.ProcessScripts)
                                MyThread.Start()
                            End If
                        Else
                            Dim VarWaiter As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                            Dim MyThread As New Threading.Thread(AddressOf VarWaiter.Go)
                            MyThread.Start()
                        End If
                        ' The acknowledgement is sent as soon as the work has been handed to a
                        ' thread. It confirms dispatch of the request, not that the script
                        ' finished.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the whole command to Waiter_BG on a separate thread, so the handler returns without
    ''' waiting.
    ''' </summary>
    Friend Sub Service_RUN_SCRIPT_FOR_CLIENT2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then

                    If MyCommand.Length > 1 Then

                        Dim VarWaiter As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim MyThread As New Threading.Thread(AddressOf VarWaiter.Go)
                        MyThread.Start()

                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a script for one subscriber. Field 1 is the script GUID and field 2 is the subscriber's
    ''' short id. Nothing starts if either lookup fails.
    ''' </summary>
    Friend Sub Service_RUN_SCRIPT_FOR_CLIENT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then

                    If MyCommand.Length > 1 Then
                        Dim ScriptIND As Integer = -1

                        ScriptIND = FindScriptFromGUID(MyCommand(1))
                        If ScriptIND > -1 Then
                            ' Field 2 must be the subscriber's numeric short id. Non-numeric text
                            ' makes CLng throw, and the catch block reports it.
                            Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)

                            If IsNothing(MyUser) = False Then

                                Dim MyScriptEngine As New ScriptEngine(MyParams.ScriptsList(ScriptIND).Text, MyParams.ScriptsList(ScriptIND).GUID, Nothing, ConnectedTerminal)
                                If MyParams.LogScriptsStartStack = True Then WriteToLog("[dbg] Script '" & MyParams.ScriptsList(ScriptIND).Name & "' started by cashier '" & CIND.CashierLogin & "' for user '" & MyUser.Autorize.Client & "'.", False)
                                WriteActionLog(InitiatorAction.ScriptExecuted, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptIND).GUID, MyUser.Autorize.ShortGUID, MyParams.ScriptsList(ScriptIND).Name, "", "")

                                Dim ClientLogin As String = ""
                                ClientLogin = MyUser.Autorize.Login
                                ' The variable has to be added before the thread starts, because
                                ' ProcessScripts reads the engine's state on that thread.
                                MyScriptEngine.Variables.Add(New Core_Base.VariablesInfo("CLIENTEXT", ClientLogin))
                                MyScriptEngine.NoScanVariables = True

                                Dim MyThread = New Threading.Thread(AddressOf MyScriptEngine.ProcessScripts)
                                MyThread.Start()
                            End If
                        End If
                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Resets a script's run counter. It needs exactly two fields, with field 1 as the script GUID.
    ''' An unknown GUID gets no reply.
    ''' </summary>
    Friend Sub Service_RESET_SCRIPT_RUNS_COUNTER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then

                    If MyCommand.Length > 1 Then
                        If MyCommand.Length = 2 Then
                            Dim ScriptIND As Integer = -1
                            ScriptIND = FindScriptFromGUID(MyCommand(1))
                            If ScriptIND > -1 Then
                                WriteActionLog(InitiatorAction.ScriptResetStartCounter, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptIND).GUID, 0, MyParams.ScriptsList(ScriptIND).Name, "", "")

                                MyParams.ScriptsList(ScriptIND).RunsCount = 0
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            End If
                        End If
                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Resets a trigger's run counter. It uses the same field rules as the script version but looks
    ''' the GUID up among triggers.
    ''' </summary>
    Friend Sub Service_RESET_TRIGGER_RUNS_COUNTER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                    If MyCommand.Length > 1 Then
                        If MyCommand.Length = 2 Then
                            Dim TrgIND As Integer = -1
                            TrgIND = FindTriggerIndexFromGUID(MyCommand(1))
                            If TrgIND > -1 Then
                                WriteActionLog(InitiatorAction.TriggerResetStartCounter, InitiatorType.Cashier, CIND.GUID, MyParams.Triggers(TrgIND).GUID, 0, MyParams.Triggers(TrgIND).Name, "", "")

                                MyParams.Triggers(TrgIND).RunsCount = 0
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            End If
                        End If
                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables a script's scheduler. Field 1 is the script GUID and field 2 is the new
    ''' state.
    ''' </summary>
    Friend Sub Service_SET_SCRIPT_STATUS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                    If MyCommand.Length > 1 Then
                        If MyCommand.Length > 2 Then
                            Dim ScriptIND As Integer = -1

                            ScriptIND = FindScriptFromGUID(MyCommand(1))
                            If ScriptIND > -1 Then
                                ' Non-numeric text throws here, before anything is logged or
                                ' changed. The numeric state is also written to the action log.
                                Dim NewState As Integer = Int(MyCommand(2))
                                WriteActionLog(InitiatorAction.ScriptEnableOrDisable, InitiatorType.Cashier, CIND.GUID, MyParams.ScriptsList(ScriptIND).GUID, NewState, MyParams.ScriptsList(ScriptIND).Name, "", "")
                                MyParams.ScriptsList(ScriptIND).Sheduler.Enabled = NewState
                                If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)
                            End If
                        End If
                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The lookup and the reply are left to Waiter_BG on its own thread.
    ''' </summary>
    Friend Sub Service_GET_SCRIPT_RESULT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                    If MyCommand.Length > 1 Then


                        Dim VarWaiter As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim MyThread As New Threading.Thread(AddressOf VarWaiter.Go)
                        MyThread.Start()


                    End If

                Else
                    SBG.Send(ConnectedTerminal, "ALERT_BAD", String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns defaults for creating a client. Without Administration permission, no reply is sent
    ''' at all.
    ''' </summary>
    Friend Sub Service_GET_CREATE_CLIENT_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        'GET_CREATE_CLIENT_PARAMS
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim ServicesAutoIDS As New StringBuilder
                        For Each ServiceAutoId As Long In MyParams.AutoAddServices
                            ' Service ids are joined with ";" and the trailing separator is
                            ' trimmed, so 5 and 12 become "5;12" and an empty list becomes an
                            ' empty field.
                            ServicesAutoIDS.Append(ServiceAutoId & ";")
                        Next
                        Dim rr As String = MyParams.RequiredFields.ToArray.MyJoin(";")
                        ' A null join result goes out as an empty field instead of breaking the
                        ' reply.
                        If IsNothing(rr) = True Then rr = ""
                        SBG.Send(ConnectedTerminal, "SET_CREATE_CLIENT_PARAMS", ServicesAutoIDS.ToString.TrimEnd(";"c), rr, MyParams.ContractStart)

                        ' This acknowledgement is sent for every connection type, not only
                        ' API_Engine.
                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)

                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The backup is built by Waiter_BG on a separate thread. A cashier without Administration
    ''' permission gets no reply.
    ''' </summary>
    Friend Sub Service_GET_XML_BACKUP(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        'GET_XML_BACKUP
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    If MyCommand.Length > 1 Then
                        Dim VarWaiter As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim MyThread As New Threading.Thread(AddressOf VarWaiter.Go)
                        MyThread.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Commands with fewer than seven fields are ignored. The fields are rejoined with "||" and
    ''' queued, so fields A and B become "GET_USERS=A||B". Nothing is sent back from here.
    ''' </summary>
    Friend Sub Service_USERS_IMPORT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.CreateClient) = True Then

                    If MyCommand.Length > 6 Then
                        MyParams.ActionStack.Add("GET_USERS=" & MyCommand.MyJoin("||"))
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Field 1 is the waiter id, field 2 is the subscriber's short id, and fields 3 and 4 are
    ''' booleans passed to GetTurboAndPromisePay. An unknown subscriber gets no reply.
    ''' </summary>
    Friend Sub Service_GET_TURBO_AND_PROMISE_PAY(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        '"GET_TURBO_AND_PROMISE_PAY"
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                    Dim AboId As Long = CLng(MyCommand(2))

                    Dim MyUser As User = FindIndexCore.FindUSRindexFromShortGUID(AboId, 0, Nothing, -1)
                    If IsNothing(MyUser) = False Then

                        Dim MySend As New List(Of String)
                        MySend.Add(MyCommand(1))
                        Dim NewValues() As String = GetTurboAndPromisePay(MyUser, CBool(MyCommand(3)), CBool(MyCommand(4)), False)
                        MySend.AddRange(NewValues)
                        ' The reply is the waiter id followed by every value GetTurboAndPromisePay
                        ' returned.
                        SBG.Send(ConnectedTerminal, "WAITER", MySend.ToArray)
                        MySend.Clear()
                        MySend = Nothing
                    End If
                Else
                    ' The refusal is sent as WAITER_BAD carrying the waiter id, so a caller
                    ' waiting on that id is released.
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Field 1 is an integer, fields 2 to 4 are booleans, and the optional field 5 holds archived
    ''' object ids.
    ''' </summary>
    Friend Sub Service_SET_ARCHIVE_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        ';"SET_ARCHIVE_PARAMS"
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    MyParams.ToArchiveAfter = CInt(MyCommand(1))
                    MyParams.AutoGetOutFromArchive = CBool(MyCommand(2))
                    MyParams.ToArchiveIfNegativeBallance = CBool(MyCommand(3))
                    ' The DHCP refill thread starts only when the flag actually changes, so
                    ' resending the same value does not trigger a refill. The new value is stored
                    ' before the thread starts.
                    If MyParams.FreeArchiveIP <> CBool(MyCommand(4)) Then
                        MyParams.FreeArchiveIP = CBool(MyCommand(4))

                        Dim MyThread As Threading.Thread
                        Dim FillDHCP As New BG_FILL_DHCP

                        MyThread = New Threading.Thread(AddressOf FillDHCP.Go)
                        MyThread.Start()
                    End If

                    If MyCommand.Length > 5 Then
                        ' The ids are separated by "**", so "12**34" gives 12 and 34. Pieces that
                        ' are not numeric are skipped rather than rejected.
                        Dim ArcivedUsers() As String = Split(MyCommand(5), "**")
                        ' The list is cleared before filling, so field 5 replaces the stored
                        ' objects rather than merging with them. An empty field 5 splits into one
                        ' empty piece, which fails IsNumeric and leaves the list empty. When field
                        ' 5 is absent, the stored list is kept as it is.
                        MyParams.ObjectsToArchive.Clear()

                        For Each cuser As String In ArcivedUsers
                            If IsNumeric(cuser) = True Then MyParams.ObjectsToArchive.Add(CLng(cuser))
                        Next
                    End If

                    ' Saved only after every field above has been applied. If a conversion throws
                    ' partway, for example a non-boolean field 3, the settings set before it stay
                    ' changed in memory but are not written here.
                    WriteWEBConfig(True)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Sends all archive settings as one SET_ARCHIVE_PARAMS message, followed by the WAITER
    ''' acknowledgement.
    ''' </summary>
    Friend Sub Service_GET_ARCHIVE_PARAMS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        ';"GET_ARCHIVE_PARAMS"
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    Dim MySended As New StringBuilder
                    With MyParams
                        Dim OBJTA As New StringBuilder
                        For Each user As Long In .ObjectsToArchive
                            ' Ids are joined with "**" and the trailing separator is trimmed, so
                            ' 12 and 34 become "12**34". This is the same layout that
                            ' SET_ARCHIVE_PARAMS splits in field 5.
                            OBJTA.Append(user & "**")
                        Next
                        AddArgsToString(MySended, .ToArchiveAfter, Int(.AutoGetOutFromArchive), Int(.ToArchiveIfNegativeBallance), Int(.FreeArchiveIP), OBJTA.ToString.TrimEnd("*"c))
                        SBG.Send(ConnectedTerminal, "SET_ARCHIVE_PARAMS", MySended.ToString)

                        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), True)

                        MySended.Clear()
                        OBJTA.Clear()
                        MySended = Nothing
                        OBJTA = Nothing
                    End With
                End If
            End If
        Catch ex As Exception
            ' This failure reply goes out for every connection type and is sent before the error
            ' is logged.
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), False)

            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Access depends on UseAPI_Engine rather than on a cashier permission.
    ''' </summary>
    Friend Sub Service_GET_USER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        ';"GET_USER"
        Try

            If IsNothing(CIND) = False Then
                If CIND.UseAPI_Engine = True Then

                    Dim MyText As New StringBuilder
                    AddArgsToString(MyText, MyCommand(1))

                    Dim MyUser As User = Nothing
                    ' With five or more fields, field 2 is read as a numeric short id. Otherwise
                    ' it is passed as text.
                    If MyCommand.Length >= 5 Then
                        MyUser = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                    Else
                        MyUser = FindIndexCore.FindUSRindex2(MyCommand(2), Nothing, False, -1L, False)
                    End If
                    ' When no active subscriber matches, removed subscribers are searched using
                    ' the same kind of key.
                    If IsNothing(MyUser) = True Then
                        If MyCommand.Length < 5 Then
                            MyUser = FindIndexCore.FindRemovedUSRindex2(MyCommand(2), -1)
                        Else
                            MyUser = FindIndexCore.FindRemovedUSRindexFromShortGUID(CLng(MyCommand(2)))
                        End If
                    End If

                    If IsNothing(MyUser) = False Then
                        Dim Waiter = New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        ' This runs on the calling thread, unlike the other handlers that start a
                        ' Waiter_BG thread.
                        Waiter.ProcessUsersStatesAPI(ConnectedTerminal, False, MyUser, MyUser.Ind, Nothing, True)
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)

            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), ex.Message & NewLineConst & ex.StackTrace)
        End Try
    End Sub

End Module
End Namespace
