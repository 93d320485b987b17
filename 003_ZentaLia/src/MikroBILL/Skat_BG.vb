' Runs a background loop that drains a shared queue of shell command strings in MyParams by
' executing them over SSH with Renci.SshNet. Go polls about every 111 ms. When sync is enabled and
' commands are queued, it builds an SshClient from the MyParams connection settings, connects, and
' hands off to ProcessStack. ProcessStack runs the commands oldest first. SkatDisconnect tears the
' shared client down.
Imports MikroBILL

Namespace ZentaLia
Class Skat_BG
    Friend _PrevIP As String = ""
    Friend _PrevPort As Integer = -1
    Friend Skat_SSH As Renci.SshNet.SshClient
    Friend LastSkatActivity As Date = Now

    Friend Sub Go()
        While 1 = 1
            Try
                If MyParams.SkatSyncEnabled And MyParams.Skat_Stack_Commands.Count > 0 Then

                    If IsNothing(Skat_SSH) Then
                        Skat_SSH = New Renci.SshNet.SshClient(MyParams.SkatSSH_IP, MyParams.SkatSSH_Port, MyParams.SkatSSH_Login, MyParams.SkatSSH_Pass)
                        _PrevIP = MyParams.SkatSSH_IP
                        _PrevPort = MyParams.SkatSSH_Port
                    Else
                        ' An existing client is disposed and dropped here, so each pass with
                        ' queued commands reconnects using the current settings.
                        Skat_SSH.Dispose()
                        Skat_SSH = Nothing
                        GoTo NEXT_
                    End If

                    ' A client just created above has not called Connect yet, so this check falls
                    ' through to the connect block.
                    If Skat_SSH.IsConnected Then GoTo DONE_

NEXT_:

                    If Not IsNothing(Skat_SSH) Then Skat_SSH.Dispose()
                    Skat_SSH = New Renci.SshNet.SshClient(MyParams.SkatSSH_IP, MyParams.SkatSSH_Port, MyParams.SkatSSH_Login, MyParams.SkatSSH_Pass)
                    _PrevIP = MyParams.SkatSSH_IP
                    _PrevPort = MyParams.SkatSSH_Port
                    ' Setting the timeout before Connect bounds how long a connection attempt can
                    ' block the loop.
                    Skat_SSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(10)
                    Skat_SSH.Connect()
                    Skat_SSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(10)
                    Skat_SSH.KeepAliveInterval = TimeSpan.FromSeconds(10)
DONE_:

                    If Skat_SSH.IsConnected Then ProcessStack()

                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try


            Threading.Thread.Sleep(111)
            LastSkatActivity = Now
        End While
    End Sub

    Friend Sub SkatDisconnect()
        Try
            ' If no client exists, this throws and the outer Catch silently ends the call.
            If Skat_SSH.IsConnected Then
                Try
                    Skat_SSH.Disconnect()
                Catch ex As Exception

                End Try
            End If

            Skat_SSH.Dispose()
            Skat_SSH = Nothing

        Catch ex As Exception

        End Try
    End Sub

    Friend Sub ProcessStack()
        Try

            If MyParams.Activation.NoProblemSoft = True Then

                While MyParams.Skat_Stack_Commands.Count > 0

                    If Skat_SSH.IsConnected Then

                        SomeDelay()

                        ' Commands are always read from index 0 and removed only after running, so
                        ' they execute in queue order. If RunCommand throws, the command stays at
                        ' the head and is retried on a later pass.
                        Dim r As Renci.SshNet.SshCommand = Skat_SSH.RunCommand(MyParams.Skat_Stack_Commands(0))

                        If MyParams.UseSkatLogs Or r.Error.Length > 0 Then
                            WriteToLog("[dbg] Execute SKAT command: " & MyParams.Skat_Stack_Commands(0) & " in stack " & MyParams.Skat_Stack_Commands.Count,
                                       False)
                            WriteToLog("[dbg] SKAT result: " & r.Result, False)
                            If r.Error.Length > 0 Then WriteToLog("[dbg] SKAT error: " & r.Error, False)
                        End If

                        MyParams.Skat_Stack_Commands.RemoveAt(0)

                        Threading.Thread.Sleep(1)

                    Else
                        ' When the connection drops, the remaining commands stay queued and
                        ' LastSkatActivity is not updated.
                        Return
                    End If

                End While

            Else

                ' Without the license flag, the whole queue is discarded rather than kept for
                ' later.
                MyParams.Skat_Stack_Commands.Clear()
                WriteToLog("SKAT module license required! Changes will not be sent to the devices!", True)
            End If

            LastSkatActivity = Now
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
