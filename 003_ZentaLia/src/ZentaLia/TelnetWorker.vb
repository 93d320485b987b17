' Keeps one Telnet or SSH session per TelnetConnectionInfo and pushes a queue of text commands
' through it. Go loops forever, calling ReinitConnections about once a second. ReinitConnections
' drops the session once the connection info is no longer registered; otherwise it routes to
' CheckConnectionTelnet or CheckConnectionSSH. These open a session only when the IP is non-empty,
' the connection is enabled and ActionStack has work, and reopen it when the configured IP or port
' changes. ProcessStack consumes ActionStack from the front and records the first line of each
' reply in TelnetAnswers, while MyTelnetConnection.Connected mirrors the session state.
Imports Renci.SshNet
Imports ZentaLia.Settings

Namespace ZentaLia
Class TelnetWorker
    Friend MyTelnetConnection As TelnetConnectionInfo
    Friend MyThread As Threading.Thread
    Friend MyTelnet As TelnetConnections
    Friend MySSH As SshClient
    ''' <summary>
    ''' Despite the name, it is consumed first-in first-out: ProcessStack always takes index 0.
    ''' </summary>
    Friend ActionStack As New List(Of String)
    ''' <summary>
    ''' IP and port the live session was opened with; check_ compares them with MyTelnetConnection
    ''' to detect a settings change.
    ''' </summary>
    Private MyConnectionIP As String = ""
    Private MyConnectionPort As Integer = -1
    ''' <summary>
    ''' Bounded history of replies, trimmed in ProcessStack.
    ''' </summary>
    Friend TelnetAnswers As New List(Of String)
    ''' <summary>
    ''' A connection removed from MyParams.MyTelnetConnections gets its Telnet or SSH session closed
    ''' and dropped. Otherwise the session is checked and the queue is processed.
    ''' </summary>
    Sub ReinitConnections()
        Try
            If MyParams.MyTelnetConnections.IndexOf(MyTelnetConnection) > -1 Then
                If MyTelnetConnection.IsSSH = False Then
                    CheckConnectionTelnet()
                Else
                    CheckConnectionSSH()
                End If
            Else
                If MyTelnetConnection.IsSSH = False Then
                    If IsNothing(MyTelnet) = False Then
                        MyTelnet.Close()
                    End If
                    MyTelnet = Nothing
                Else
                    If IsNothing(MySSH) = False Then
                        MySSH.Disconnect()
                        MySSH.Dispose()
                    End If
                    MySSH = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub


    ''' <summary>
    ''' Never returns. Each pass logs any exception from ReinitConnections and then sleeps 999 ms
    ''' before looping again.
    ''' </summary>
    Sub Go()
goto_:
        Try
            ReinitConnections()
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
        Threading.Thread.Sleep(999)
        GoTo goto_
    End Sub

    Sub CheckConnectionTelnet()
        Try
            If IsNothing(MyTelnet) = False Then
                GoTo check_
            End If
            ' Exit Try leaves without touching Connected, so a connection with nothing to do keeps
            ' its previous flag.
            If (MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0) = False Then
                Exit Try
            End If
connect_:
            MyConnectionIP = ""
            MyConnectionIP = MyTelnetConnection.IP
            MyConnectionPort = -1
            MyConnectionPort = MyTelnetConnection.Port
            MyTelnet = New TelnetConnections(MyTelnetConnection.IP, MyTelnetConnection.Port, MyTelnetConnection.Timeout)

            MyTelnet.Login(MyTelnetConnection.Login, MyTelnetConnection.Pass, MyTelnetConnection.Timeout)
            ' Login reports failure through ErrMessage rather than by throwing. An empty message
            ' counts as success, and the 500 ms pause comes before the first command is sent.
            If String.IsNullOrEmpty(MyTelnet.ErrMessage) = True Then
                MyTelnetConnection.Connected = True
                Threading.Thread.Sleep(500)
                ProcessStack()
            Else
                WriteToLog(MyTelnetConnection.IP & ":" & MyTelnetConnection.Port & " (Telnet)  -  " & MyTelnet.ErrMessage)
                MyTelnetConnection.Connected = False
            End If
            Exit Try
check_:
            MyTelnetConnection.Connected = MyTelnet.IsConnected
            ' A dropped session jumps straight to connect_, so this reconnect does not re-check
            ' the IP, Enabled or queue conditions.
            If MyTelnet.IsConnected = False Then
                MyTelnet = Nothing
                GoTo connect_
            End If
            ' On an IP or port change, the old session is replaced only when the connect
            ' conditions hold; otherwise the existing session keeps serving ProcessStack.
            If MyConnectionIP <> MyTelnetConnection.IP Or MyConnectionPort <> MyTelnetConnection.Port Then
                If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then
                    MyTelnet.Close()
                    GoTo connect_
                End If
            End If
            ProcessStack()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Sub CheckConnectionSSH()
        Try
            If IsNothing(MySSH) = False Then
                GoTo check_
            End If
            If (MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0) = False Then
                Exit Try
            End If
connect_:
            MyConnectionIP = ""
            MyConnectionIP = MyTelnetConnection.IP
            MyConnectionPort = -1
            MyConnectionPort = MyTelnetConnection.Port
            MySSH = New SshClient(MyConnectionIP, MyConnectionPort, MyTelnetConnection.Login, MyTelnetConnection.Pass)
            ' SSH.NET's Connect throws on failure; the Catch below turns that into Connected =
            ' False.
            MySSH.Connect()
            MyTelnetConnection.Connected = MySSH.IsConnected
            If MySSH.IsConnected = True Then
                ProcessStack()
            End If
            Exit Try
check_:
            If MySSH.IsConnected = True Then
                MyTelnetConnection.Connected = True
                ' Same change detection as the Telnet path: the session is disposed and reopened
                ' only if the connect conditions hold.
                If MyConnectionIP <> MyTelnetConnection.IP Or MyConnectionPort <> MyTelnetConnection.Port Then
                    If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then
                        MySSH.Disconnect()
                        MySSH.Dispose()
                        GoTo connect_
                    End If
                End If
            Else
                MyTelnetConnection.Connected = False
                If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then
                    GoTo connect_
                End If
            End If
        Catch ex As Exception
            MyTelnetConnection.Connected = False
            ErrorToLog(ex)
        End Try
    End Sub

    Sub ProcessStack()
        Try
            ' The head command is removed only after it has been handled. Any exception leaves it
            ' in place and ends the loop, so it is retried on the next pass of Go.
            While ActionStack.Count > 0
                Try
                    Dim ActionResult As String = ""
                    Dim ActionString As String = ActionStack(0)

                    ' The markers are compared after Trim and are never sent to the device.
                    ' #DISCONNECT# closes the session and #SLEEP# waits one second; both still add
                    ' an empty answer.
                    If ActionString.Trim = "#DISCONNECT#" Then
                        If MyTelnetConnection.IsSSH = False Then
                            MyTelnet.Close()
                        Else
                            MySSH.Disconnect()
                        End If
                    ElseIf ActionString.Trim = "#SLEEP#" Then
                        Threading.Thread.Sleep(1000)
                    Else

                        If MyTelnetConnection.IsSSH = False Then
                            MyTelnet.WriteLine(ActionString)
                            ActionResult = MyTelnet.Read(True)
                            ' InStr is 1-based. For "abc" NUL "xyz" NUL "OK", pos1 = 4 and pos3 =
                            ' 8, so Mid from 9 keeps "OK". With a single NUL, only the text after
                            ' it is kept.
                            Dim pos1 As Integer = InStr(ActionResult, Chr(0).ToString)
                            If pos1 > 0 Then
                                Dim pos3 As Integer = InStr(pos1 + 1, ActionResult, Chr(0).ToString)
                                If pos3 > 0 Then
                                    ActionResult = Mid(ActionResult, pos3 + 1)
                                Else
                                    ActionResult = Mid(ActionResult, pos1 + 1)
                                End If
                            End If
                        Else
                            Try
                                ' The timeout is set in seconds from the connection settings
                                ' before each command; a failure to set it is ignored.
                                MySSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(MyTelnetConnection.Timeout)
                            Catch

                            End Try
                            ActionResult = SendToSSH(MySSH, ActionString)
                        End If
                    End If
                    ' Only the text before the first carriage return is kept.
                    TelnetAnswers.Add(ActionResult.Split(vbCr)(0))
                    ' When the count reaches 10000, the oldest 999 entries are dropped, leaving
                    ' 9001.
                    If TelnetAnswers.Count > 9999 Then
                        TelnetAnswers.RemoveRange(0, 999)
                    End If
                    ActionStack.RemoveAt(0)
                Catch

                    Exit While
                End Try

            End While
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub


    Sub New(TelnetConnection_ As TelnetConnectionInfo)
        MyTelnetConnection = TelnetConnection_
    End Sub
End Class
End Namespace
