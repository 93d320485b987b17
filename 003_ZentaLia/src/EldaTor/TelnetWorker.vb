Imports System.Threading
Imports Renci.SshNet

Namespace ZentaLia
''' <summary>
''' Owns one device connection (Telnet or SSH, per IsSSH) and drains ActionStack on it. Go never
''' returns.
''' </summary>
Class TelnetWorker
    Friend MyTelnetConnection As Settings.TelnetConnectionInfo
    Friend MyThread As Thread
    Friend MyTelnet As TelnetConnections
    Friend MySSH As SshClient
    Friend SSHShellStream As ShellStream
    ''' <summary>
    ''' Commands run in order from index 0. An entry leaves the list only after its answer is
    ''' stored.
    ''' </summary>
    Friend Property ActionStack As New List(Of String)

    Dim MyConnectionIP As String = ""
    Dim MyConnectionPort As Integer = -1

    Friend TelnetAnswers As New List(Of String)

    Public Sub New(TelnetConnection_ As Settings.TelnetConnectionInfo)
        MyTelnetConnection = TelnetConnection_
    End Sub



    Public Sub ReinitConnections()
        Try
            ' A connection no longer listed in MyParams.MyTelnetConnections has its Telnet session
            ' closed and dropped. An SSH session is left as is.
            If MyParams.MyTelnetConnections.IndexOf(MyTelnetConnection) > -1 Then
                If MyTelnetConnection.IsSSH = False Then
                    CheckConnectionTelnet()
                Else
                    CheckConnectionSSH()
                End If
            Else
                If MyTelnetConnection.IsSSH = False Then
                    If Not IsNothing(MyTelnet) Then MyTelnet.Close()
                    MyTelnet = Nothing
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Public Sub Go()
        Do
            Try
                ReinitConnections()

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
            ' One pass about every second.
            Thread.Sleep(999)
        Loop
    End Sub

    Public Sub CheckConnectionTelnet()

        Try
            If IsNothing(MyTelnet) Then
                ' A session is opened only when there is an IP, the connection is enabled and
                ' commands are queued, so idle devices stay disconnected.
                If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then GoTo Do_Connect_By_TelnetConnection
            Else
                MyTelnetConnection.Connected = False

                If Not MyTelnet.IsConnected Then
                    MyTelnet = Nothing
                    GoTo Do_Connect_By_TelnetConnection
                Else

                    ' A changed IP or port forces a new session only under the same conditions.
                    ' Otherwise the old session keeps serving.
                    If MyConnectionIP <> MyTelnetConnection.IP Or MyConnectionPort <> MyTelnetConnection.Port Then
                        If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then GoTo Do_Connect_By_TelnetConnection
                    End If
                    ProcessStack()
                End If
            End If
            Exit Try

Do_Connect_By_TelnetConnection:
            MyConnectionIP = ""
            MyConnectionIP = MyTelnetConnection.IP
            MyConnectionPort = -1
            MyConnectionPort = MyTelnetConnection.Port
            MyTelnet = New TelnetConnections(MyTelnetConnection.IP, MyTelnetConnection.Port, MyTelnetConnection.Timeout)
            ' The returned text is not used; success is judged only by ErrMessage being empty. 100
            ' is the login timeout in milliseconds.
            MyTelnet.Login(MyTelnetConnection.Login, MyTelnetConnection.Pass, 100)
            If String.IsNullOrEmpty(MyTelnet.ErrMessage) Then
                MyTelnetConnection.Connected = True
                Thread.Sleep(500)
                ProcessStack()
            Else
                WriteToLog(MyTelnetConnection.IP & ":" & MyTelnetConnection.Port & " (Telnet)  -  " & MyTelnet.ErrMessage, False)
                MyTelnetConnection.Connected = False
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    Public Sub CheckConnectionSSH()
        Try
            If IsNothing(MySSH) Then
                If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then GoTo Do_Connect_By_TelnetConnection
            Else

                If MySSH.IsConnected Then
                    MyTelnetConnection.Connected = True

                    If MyConnectionIP <> MyTelnetConnection.IP Or MyConnectionPort <> MyTelnetConnection.Port Then
                        If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then GoTo Do_Connect_By_TelnetConnection
                    End If
                    ProcessStack()
                Else
                    MyTelnetConnection.Connected = False

                    If MyTelnetConnection.IP.Length > 0 And MyTelnetConnection.Enabled = True And ActionStack.Count > 0 Then GoTo Do_Connect_By_TelnetConnection
                End If

            End If
            Exit Try

Do_Connect_By_TelnetConnection:
            MyConnectionIP = ""
            MyConnectionIP = MyTelnetConnection.IP
            MyConnectionPort = -1
            MyConnectionPort = MyTelnetConnection.Port
            Try
                If Not IsNothing(SSHShellStream) Then
                    SSHShellStream.Close()
                    SSHShellStream.Dispose()
                End If

            Catch ex As Exception
            End Try
            SSHShellStream = Nothing
            MySSH = New SshClient(MyConnectionIP, MyConnectionPort, MyTelnetConnection.Login, MyTelnetConnection.Pass)
            MySSH.Connect()
            MyTelnetConnection.Connected = MySSH.IsConnected
            If MySSH.IsConnected Then
                ' Terminal name is the connection GUID, with 512×512 characters, 800×600 pixels
                ' and a 262,144-byte buffer (1024 × 256).
                SSHShellStream = MySSH.CreateShellStream(MyTelnetConnection.GUID, 512, 512, 800, 600, 1024 * 256)
                ProcessStack()
            End If
        Catch ex As Exception
            MyTelnetConnection.Connected = False
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


    Public Sub ProcessStack()
        Try
            ' A failing command stops the drain with that command still at the head, so it is
            ' retried on the next pass.
            Do While ActionStack.Count > 0
                Try
                    Dim Answer As String = ""
                    Dim CmdToRun As String = ActionStack.Item(0)
                    Select Case True
                        ' Pseudo-commands are matched after trimming. They still add an empty
                        ' answer and are removed like any command.
                        Case CmdToRun.Trim = "#DISCONNECT#"
                            If MyTelnetConnection.IsSSH = False Then
                                MyTelnet.Close()
                            Else
                                MySSH.Disconnect()
                            End If

                        Case CmdToRun.Trim = "#SLEEP#"
                            Thread.Sleep(1000)
                        Case MyTelnetConnection.IsSSH = False

                            MyTelnet.WriteLine(CmdToRun)
                            Answer = MyTelnet.Read(True, 125)
                            ' Text before a NUL is discarded: everything after the second NUL if
                            ' there are two, else after the first. E.g. "a\0b\0c" gives "c".
                            Dim First As Integer = InStr(Answer, Chr(0))

                            If First > 0 Then
                                Dim Second As Integer = InStr(First + 1, Answer, Chr(0), CompareMethod.Binary)
                                If Second > 0 Then
                                    Answer = Mid(Answer, Second + 1)
                                Else
                                    Answer = Mid(Answer, First + 1)
                                End If
                            End If
                        Case Else
                            Try
                                ' The configured Timeout is in seconds.
                                MySSH.ConnectionInfo.Timeout = TimeSpan.FromSeconds(MyTelnetConnection.Timeout)
                            Catch ex As Exception

                            End Try
                            Dim uuu As Integer = 0
                            ' If the link or shell stream is gone, a new client is connected and
                            ' the command is resent at most once.
                            Do
                                Answer = SendToSSH(MySSH, SSHShellStream, CmdToRun)
                                If MySSH.IsConnected = False Or IsNothing(SSHShellStream) Then
                                    If uuu = 0 Then
                                        uuu += 1
                                        MySSH = New SshClient(MyConnectionIP, MyConnectionPort, MyTelnetConnection.Login, MyTelnetConnection.Pass)
                                        MySSH.Connect()
                                        MyTelnetConnection.Connected = MySSH.IsConnected
                                        If MySSH.IsConnected Then
                                            Continue Do
                                        End If
                                    Else
                                        Exit Do
                                    End If
                                Else
                                    Exit Do
                                End If
                            Loop
                    End Select

                    ' Only the first CR-separated line of each answer is kept.
                    TelnetAnswers.Add(Answer.Split(vbCr)(0))
                    ' Past 9,999 entries the oldest 999 are dropped, so 10,000 becomes 9,001.
                    If TelnetAnswers.Count > 9999 Then
                        TelnetAnswers.RemoveRange(0, 999)
                    End If

                    ActionStack.RemoveAt(0)
                Catch ex As Exception
                    Exit Do
                End Try
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
