' Runs an endless polling loop that sends queued shell commands to a remote host over SSH with
' SSH.NET. Go wakes every 111 ms and, when sync is enabled and the shared list
' MyParams.Skat_Stack_Commands has entries, builds a connected SshClient and calls ProcessStack.
' ProcessStack drains the list oldest-first. SkatDisconnect closes and releases the client.
Imports System.Threading
Imports Renci.SshNet

Namespace ZentaLia
Friend Class Skat_BG
    ''' <summary>
    ''' Endpoint of the most recently created client.
    ''' </summary>
    Friend _PrevIP As String = ""
    Friend _PrevPort As Integer = -1
    Friend Skat_SSH As SshClient
    Friend LastSkatActivity As Date = Now

    Friend Sub Go()

        While (True)
            Try

                ' An empty queue never opens a connection.
                If MyParams.SkatSyncEnabled And MyParams.Skat_Stack_Commands.Count > 0 Then
                    'если стек не пуст
                    If IsNothing(Skat_SSH) Then
                        'и коннекта нет
                        Skat_SSH = New SshClient(MyParams.SkatSSH_IP, MyParams.SkatSSH_Port, MyParams.SkatSSH_Login, MyParams.SkatSSH_Pass)

                        _PrevIP = MyParams.SkatSSH_IP
                        _PrevPort = MyParams.SkatSSH_Port

                    Else
                        'иначе
                        Skat_SSH.Dispose()
                        Skat_SSH = Nothing
                    End If

                    If IsNothing(Skat_SSH) OrElse Skat_SSH.IsConnected = False Then
                        If Not IsNothing(Skat_SSH) Then Skat_SSH.Dispose()
                        Skat_SSH = New SshClient(MyParams.SkatSSH_IP, MyParams.SkatSSH_Port, MyParams.SkatSSH_Login, MyParams.SkatSSH_Pass)

                        _PrevIP = MyParams.SkatSSH_IP
                        _PrevPort = MyParams.SkatSSH_Port

                        ' Connect failures throw into the Catch below and are retried on the next
                        ' pass.
                        Skat_SSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(10)
                        Skat_SSH.Connect()
                        Skat_SSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(10)

                        Skat_SSH.KeepAliveInterval = TimeSpan.FromSeconds(10)
                    End If

                    If Skat_SSH.IsConnected Then ProcessStack()
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            Threading.Thread.Sleep(111)
            ' Updated on every iteration, idle or not.
            LastSkatActivity = Now
        End While

    End Sub

    ''' <summary>
    ''' A Nothing client throws on IsConnected and is silently caught.
    ''' </summary>
    Friend Sub SkatDisconnect()

        Try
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
            ' Without the licence flag the whole queue is discarded, not kept for later.
            If MyParams.Activation.NoProblemSoft = False Then
                MyParams.Skat_Stack_Commands.Clear()
                WriteToLog("SKAT module license required! Changes will not be sent to the devices!", True)
            Else
                While (MyParams.Skat_Stack_Commands.Count > 0)
                    ' A dropped connection leaves the remaining commands queued for the next pass.
                    If Skat_SSH.IsConnected = False Then Exit Sub

                    SomeDelay()
                    ' The head is removed only after RunCommand returns, so a thrown exception
                    ' leaves it to be retried.
                    Dim Res As SshCommand = Skat_SSH.RunCommand(MyParams.Skat_Stack_Commands(0))
                    ' The count includes the current command: "in stack 3" means two remain after
                    ' it.
                    If MyParams.UseSkatLogs Or Res.Error.Length > 0 Then
                        WriteToLog("[dbg] Execute SKAT command: " & MyParams.Skat_Stack_Commands(0) & " in stack " & MyParams.Skat_Stack_Commands.Count, False)
                        WriteToLog("[dbg] SKAT result: " & Res.Result, False)
                        If Res.Error.Length > 0 Then WriteToLog("[dbg] SKAT error: " & Res.Error, False)
                    End If

                    MyParams.Skat_Stack_Commands.RemoveAt(0)
                    Thread.Sleep(1)
                End While
            End If
            LastSkatActivity = Now
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

    End Sub
End Class
End Namespace
