' Two service command handlers that act only for a cashier holding the ProcessScripts permission.
' One passes the whole command to a Waiter_BG object and runs it on a new thread. The other finds
' a trigger by GUID, logs the reset and sets its run counter to zero. Both send ALERT_BAD when the
' permission is missing. On an exception, both log it and, for API_Engine connections, reply
' WAITER_BAD with the message and stack trace.
Imports System.Threading
Imports System.Text
Imports MikroBILL.Settings

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_RUN_SCRIPT_FOR_CLIENT2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            ' When no cashier is given, the call does nothing and sends no reply.
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then

                    If MyCommand.Length > 1 Then

                        ' The thread is started but never joined, so this handler returns at once
                        ' and any reply comes from Waiter_BG.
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

    Friend Sub Service_RESET_TRIGGER_RUNS_COUNTER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try

            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                    If MyCommand.Length > 1 Then
                        ' Only a two-part command is accepted, so a longer command is ignored
                        ' without a reply.
                        If MyCommand.Length = 2 Then
                            Dim TrgIND As Integer = -1
                            TrgIND = FindTriggerIndexFromGUID(MyCommand(1))
                            ' An index of -1 is treated as not found, so no reply is sent then.
                            If TrgIND > -1 Then
                                ' The log entry is written before the counter is cleared and
                                ' records the trigger's GUID and name.
                                WriteActionLog(InitiatorAction.TriggerResetStartCounter, InitiatorType.Cashier, CIND.GUID, MyParams.Triggers(TrgIND).GUID, 0, MyParams.Triggers(TrgIND).Name, "", "")

                                MyParams.Triggers(TrgIND).RunsCount = 0
                                ' Only API_Engine connections get a WAITER confirmation, which
                                ' echoes the trigger GUID.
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

End Module
End Namespace
