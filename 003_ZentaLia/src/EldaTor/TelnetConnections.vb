' Wraps one TCP client as a simple Telnet session to a network device: the constructor connects,
' Login walks the username and password prompts, and WriteLine/Write and Read then exchange text.
' Read hands the raw bytes to ParseTelnet. ParseTelnet answers Telnet option negotiation,
' unescapes data, and stops at a prompt or after Timeout idle seconds; Read then strips colour
' codes. Write escapes byte 255, resets LastByteReaded so the next read's idle clock starts at the
' command, and logs the text, masked while HideFromLog is set. Errors go into ErrMessage rather
' than being thrown, and a failed send or read closes and disposes the socket.
Imports System.IO
Imports System.Threading

Namespace ZentaLia
Class TelnetConnections
    ''' <summary>
    ''' Nothing until the constructor connects; every I/O member checks it before use.
    ''' </summary>
    Friend tcpSocket As System.Net.Sockets.TcpClient
    ''' <summary>
    ''' Login replaces this with its LoginTimeOutMs argument and puts the saved value back before
    ''' its normal returns.
    ''' </summary>
    Dim TimeOutMs As Integer = 100

    ''' <summary>
    ''' Last constructor or login failure text, emptied on a successful connect or login; callers
    ''' test it instead of catching exceptions.
    ''' </summary>
    Friend ErrMessage As String = ""
    Friend IP As String = ""
    Friend Port As Integer = 23
    ''' <summary>
    ''' Idle limit in seconds for ParseTelnet, compared with TotalSeconds.
    ''' </summary>
    Friend Timeout As Integer = 10

    ''' <summary>
    ''' Time of the last byte seen or command written. ParseTelnet measures its idle timeout from it, and the value
    ''' carries over between reads.
    ''' </summary>
    Friend LastByteReaded As Date = Now

    ''' <summary>
    ''' While True, Write logs eight asterisks in place of the text sent; Login sets it only around
    ''' the password.
    ''' </summary>
    Dim HideFromLog As Boolean = False

    ''' <summary>
    ''' Connects synchronously. On any failure the exception text lands in ErrMessage and tcpSocket
    ''' stays Nothing, so callers must check ErrMessage or IsConnected after New.
    ''' </summary>
    Friend Sub New(ByVal Hostname As String, ByVal Port_ As Integer, Timeout_ As Integer) ' By Default TCP Port 23
        Try
            If NoTik Then
                ErrMessage = "No license"
                Exit Sub
            End If
            ' Host names of zero or one character are refused; a Nothing host throws here and is
            ' reported through the Catch.
            If Hostname.Length > 1 Then
                ErrMessage = ""
                tcpSocket = New System.Net.Sockets.TcpClient(Hostname, Port_)
                ' Ten-second limit for blocking stream reads such as ParseTelnet's ReadByte calls.
                tcpSocket.ReceiveTimeout = 10000
                ' IP, Port and Timeout are set only after the connect succeeds, so on failure they
                ' keep their defaults.
                IP = Hostname
                Port = Port_
                Timeout = Timeout_
            Else
                ErrMessage = "No host"
            End If

        Catch ex As Exception
            ErrMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Close connection
    ''' </summary>
    Friend Sub Close()
        Try
            ' Only a connected client is closed; errors while closing are ignored.
            If Not (IsNothing(tcpSocket)) Then
                If (tcpSocket.Connected) Then
                    tcpSocket.Close()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Login to telnet device
    ''' </summary>
    Friend Function Login(ByVal Username As String, ByVal Password As String, ByVal LoginTimeOutMs As Integer) As String
        ' Expects a login prompt, then a password prompt, then a shell prompt; each Read uses
        ' WaitLogon so it returns as soon as a prompt character appears, and the collected
        ' dialogue is returned.
        Try
            Dim _TimeOutMs As Integer = TimeOutMs

            'change timeput
            TimeOutMs = LoginTimeOutMs

            'Wait for login
            Dim ReadTmp As String = Read(True)

            'type username
            WriteLine(Username)

            ' wait password
            ReadTmp &= Read(True)

            'type password
            HideFromLog = True
            ' Finally clears HideFromLog even if the write throws, so later commands are logged in
            ' clear.
            Try
                WriteLine(Password)
            Finally
                HideFromLog = False
            End Try

            'Wait for logged in
            Dim RoS As String = ""
            RoS = Read(True)
            ' Strips leading and trailing CR and LF so the prompt test sees the last visible
            ' character.
            If Not IsNothing(RoS) Then RoS = RoS.Trim(vbCr).Trim(vbLf).Trim(Chr(13)).Trim(Chr(10))


            'End wait for logon promt
            ReadTmp &= RoS
            If ReadTmp.TrimEnd().EndsWith(">") Or ReadTmp.TrimEnd().EndsWith("#") Or ReadTmp.TrimEnd().EndsWith("$") Then
                ErrMessage = ""
                'return value to previous value
                TimeOutMs = _TimeOutMs
                Return ReadTmp
            Else
                'run empty command
                WriteLine("")
                ' One empty line nudges devices that print the prompt only after another Enter.
                ' A prompt in that reply means success; otherwise its first line becomes the error text.
                Dim RoSS As String = Read(True)
                ' RoS gathers both post-password replies; its first line becomes the error text
                ' below.
                If Not IsNothing(RoSS) Then RoS += RoSS.Trim(vbCr).Trim(vbLf).Trim(Chr(13)).Trim(Chr(10))
                If Not IsNothing(RoSS) AndAlso (RoSS.TrimEnd().EndsWith(">") Or RoSS.TrimEnd().EndsWith("#") Or RoSS.TrimEnd().EndsWith("$")) Then
                    ErrMessage = ""
                    TimeOutMs = _TimeOutMs
                    Return ReadTmp & RoSS
                End If

                'cehck for logiin error
                Dim LArr() As String = Split(RoS, Chr(13))

                ' Example: RoS = "Bad password" & vbCr & vbLf & "login:" splits at CR and gives
                ' ErrMessage "Bad password".
                If ReadTmp.Length > 0 Then ErrMessage = LArr(0).Trim(vbLf)

                'return value to previous value
                TimeOutMs = _TimeOutMs

                'check for login pass error
                If ReadTmp.Contains("Login failed") Then
                    ErrMessage = "Login failed"
                    Close()
                    Return ""
                End If

                Return ReadTmp
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            ErrMessage = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Write line to telnet
    ''' </summary>
    Friend Sub WriteLine(ByVal cmd As String)
        Write(cmd & vbNewLine)
    End Sub

    ''' <summary>
    ''' Write text to telnet
    ''' </summary>
    Friend Sub Write(ByVal cmd As String)
        ' Does nothing, and logs nothing, without a connected socket.
        If IsNothing(tcpSocket) Then Exit Sub
        If Not tcpSocket.Connected Then Exit Sub
        Dim LogCmd As String = If(HideFromLog, "********", cmd)

        Try
            If TMP_STOP_WRITE_LOGS = False And MyParams.UseFullLogs Then
                ' The per-endpoint log file is named from IP and Port joined by a dash.
                Dim path_ As String = IP & "-" & Port
                File.AppendAllLines(PreparePath(ConfPath & "\Log_Telnet_" & path_ & ".txt"), {LogCmd}, New Text.UTF8Encoding)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Try
            SomeDelay()
            ' Each 255 byte is sent twice because a single 255 would start a Telnet command: bytes
            ' 41 255 42 go out as 41 255 255 42.
            Dim raw As Byte() = System.Text.Encoding.Default.GetBytes(cmd)
            Dim ms As New MemoryStream
            For Each b As Byte In raw
                ms.WriteByte(b)
                If b = 255 Then ms.WriteByte(b)
            Next
            Dim byData As Byte() = ms.ToArray()
            tcpSocket.GetStream().Write(byData, 0, byData.Length)
            tcpSocket.GetStream().Flush()
            ' The next Read then measures its idle timeout from this command, not from the
            ' previous reply.
            LastByteReaded = Now
        Catch ex As Exception
            Try
                tcpSocket.GetStream().Close()
                tcpSocket.GetStream().Dispose()
                tcpSocket.Close()
                tcpSocket.Dispose()
            Catch ex2 As Exception

            End Try
        End Try
        ' Skipped when the send failed and closed the socket, since WriteToTelnetLog requires
        ' IsConnected.
        WriteToTelnetLog(LogCmd)

        ' Fixed 100 ms pause after every write.
        Thread.Sleep(100)
    End Sub

#Region "Read"
    ''' <summary>
    ''' Read line from telnet
    ''' </summary>
    Friend Function Read(Optional WaitLogon As Boolean = False, Optional WaitSize As Integer = 25) As String
        ' Returns Nothing, not "", when unconnected; Login guards its trims with IsNothing for
        ' this.
        If IsNothing(tcpSocket) Then Return Nothing
        If Not tcpSocket.Connected Then Return Nothing

        Dim stringBuilder As New Text.StringBuilder
        Dim _Text As String = ""
        Try
            ParseTelnet(stringBuilder, WaitLogon)
            tcpSocket.GetStream().Flush()

            WriteToTelnetLog(stringBuilder.ToString)

            ' Removes colour markers such as "[m[32m". The pattern with a trailing backslash must
            ' run before the one without it, or the backslash would be left behind; a leftover
            ' "[m" goes last.
            _Text = Text.RegularExpressions.Regex.Replace(stringBuilder.ToString, "\[m\[[0-9][0-9]m", String.Empty)
            _Text = Text.RegularExpressions.Regex.Replace(_Text, "\[m\[[0-9][0-9];[0-9]m\\", String.Empty)
            _Text = Text.RegularExpressions.Regex.Replace(_Text, "\[m\[[0-9][0-9];[0-9]m", String.Empty)
            _Text = Text.RegularExpressions.Regex.Replace(_Text, "\[m", String.Empty)

        Catch ex As Exception
            ' A read error closes and disposes the socket; the method then returns an empty string
            ' if the failure came before the cleanup.
            Try
                tcpSocket.GetStream().Close()
                tcpSocket.GetStream().Dispose()
                tcpSocket.Close()
                tcpSocket.Dispose()
            Catch ex2 As Exception
            End Try
        End Try
        If IsNothing(_Text) Then Return ""

        Return _Text.Replace(Chr(27) & "[K", "")
    End Function

    ''' <summary>
    ''' write to telnet log
    ''' </summary>
    Friend Sub WriteToTelnetLog(ByVal CMD As String)
        If LogTelnet And IsConnected Then
            Try
                Telnet_Log_File.WriteLine(IP & ":" & Port & "    " & Now & "  -  " & CMD)
                Telnet_Log_File.Flush()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' False without a socket; otherwise the client's Connected flag, which reflects the last I/O
    ''' rather than a fresh probe.
    ''' </summary>
    Friend ReadOnly Property IsConnected As Boolean
        Get
            Return If(Not (IsNothing(tcpSocket)), tcpSocket.Connected, False)
        End Get
    End Property

    ''' <summary>
    ''' Parse telnet to readable string
    ''' </summary>
    Private Sub ParseTelnet(ByVal sb As Text.StringBuilder, Optional WaitLogon As Boolean = False)
        ' The inner loop reads byte by byte until a prompt, the idle timeout or a login fail
        ' marker; the outer loop restarts it with a fresh start time while more than one byte is
        ' still waiting.
        If IsNothing(tcpSocket) Then Exit Sub

        SomeDelay()

        Dim input As Integer
        Dim Works As Boolean = True
        Do
            Dim _avail As Integer = 0
            Dim _startReade As Date = Now
            Do While Works
                Dim ItsOK As Boolean = True
                _avail = tcpSocket.Available
                If _avail > 0 Then LastByteReaded = Now

                If _avail > 0 Then
                    input = tcpSocket.GetStream().ReadByte()
                Else
                    Dim tmpstrb As String = sb.ToString.Trim
                    ' With nothing pending, a trimmed buffer ending in a prompt character or the
                    ' words login or password means the device is waiting, so reading stops.
                    Works = Not (tmpstrb.EndsWith(">") Or tmpstrb.EndsWith("#") Or tmpstrb.EndsWith("$") Or tmpstrb.EndsWith(":") Or tmpstrb.EndsWith("login") Or tmpstrb.EndsWith("password"))

                    'check logon finish
                    If _avail < 10 AndAlso WaitLogon AndAlso (sb.ToString.EndsWith(">") Or sb.ToString.EndsWith("#") Or sb.ToString.EndsWith("$") Or sb.ToString.EndsWith(":")) Then
                        Exit Sub
                    End If

                    'if no data and stop buffer changed exit
                    If Works = False And _avail = 0 Then Exit Sub

                    ' Skips byte handling but still runs the timeout checks; ItsOK stays True so
                    ' the idle poll sleeps 1 ms.
                    GoTo SkipTimeDelay
                End If
                If input = -1 Then
                    GoTo ContForever
                End If
                Select Case input
                    ' 255 is the Telnet IAC byte, which starts a command or escapes a literal 255.
                    Case 255
                        Dim verb As Integer = tcpSocket.GetStream().ReadByte()
                        If verb = -1 Then
                            Exit Select
                        End If
                        Select Case verb
                            ' For WILL, WONT, DO or DONT, option 3 (suppress go-ahead) is
                            ' accepted: DO gets WILL and the others get DO. Every other option is
                            ' refused: DO gets WONT and the others get DONT, so 255 253 24 is
                            ' answered 255 252 24.
                            Case 251, 252, 253, 254
                                Dim _option As Integer = tcpSocket.GetStream().ReadByte()
                                If _option = -1 Then
                                    Exit Select
                                End If
                                tcpSocket.GetStream().WriteByte((CByte(255)))
                                If _option = 3 Then
                                    tcpSocket.GetStream().WriteByte(If(verb = 253, CByte(251), CByte(253)))
                                Else
                                    tcpSocket.GetStream().WriteByte(If(verb = 253, CByte(252), CByte(254)))
                                End If
                                tcpSocket.GetStream().WriteByte(CByte(_option))
                            ' IAC IAC is one literal 255 data byte.
                            Case 255
                                sb.Append(Chr(verb))
                                ItsOK = False
                            Case Else

                        End Select
                    Case Else

                        sb.Append(Chr(input))

                        'check logon finish
                        If _avail < 10 AndAlso WaitLogon AndAlso (sb.ToString.EndsWith(">") Or sb.ToString.EndsWith("#") Or sb.ToString.EndsWith("$") Or sb.ToString.EndsWith(":")) Then
                            Exit Sub
                        End If

                        ItsOK = False
                End Select
ContForever:
                _avail = tcpSocket.Available

                ' Login replies starting with CR LF "fail" stop the inner loop.
                If sb.ToString.StartsWith(ControlChars.Cr + ControlChars.Lf + "fail") And WaitLogon Then
                    Works = False
                Else
                    Dim _resp As String = sb.ToString.Trim
                    ' Reading continues while more than one byte is pending or the text lacks a
                    ' prompt ending. Outside login, '>', '#' or '$' with fewer than ten bytes
                    ' pending returns at once.
                    Works = _avail > 1 Or Not (_resp.EndsWith(">") Or _resp.EndsWith("#") Or _resp.EndsWith("$") Or _resp.EndsWith(":"))

                    'check logon finish
                    If Not WaitLogon Then
                        If _avail < 10 And (_resp.EndsWith(">") Or _resp.EndsWith("#") Or _resp.EndsWith("$")) Then
                            Exit Sub
                        End If
                    End If
                End If

SkipTimeDelay:
                If WaitLogon Then
                    ' And binds tighter than Or. During login the read ends once nothing is
                    ' pending and either this pass or the last byte is over Timeout seconds old;
                    ' otherwise only the last byte's age counts, so with Timeout 10 a byte 11 s
                    ' old ends it.
                    If (Now - _startReade).TotalSeconds > Timeout And _avail = 0 Or (Now - LastByteReaded).TotalSeconds > Timeout And _avail = 0 Then
                        Exit Do
                    End If
                Else
                    If (Now - LastByteReaded).TotalSeconds > Timeout Then
                        Exit Do
                    End If
                End If

                ' Only idle polls and negotiation sleep; data bytes clear ItsOK so a burst is read
                ' without pauses.
                If ItsOK Then
                    Thread.Sleep(1)
                End If

            Loop
            ' More than one waiting byte restarts the inner loop; otherwise the read is over.
            If _avail > 1 Then
                Works = True
            Else
                Exit Do
            End If
        Loop
    End Sub
#End Region

End Class
End Namespace
