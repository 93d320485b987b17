' Runs the server side of a TCP link with client agent programs on port 7401. One thread accepts
' connections into ConnectedClients, and a second thread polls every connection, reads
' NUL-terminated messages and passes them to ProcessCommand. A command is a name and a parameter
' string joined by Chr(1), with parameters split on "||"; after CRYPTO_LOGIN, each message is
' encrypted with the connection's Crp object and carried as base64. Replies go out through Send,
' and GetBallanceCommand formats the account summary that most replies carry. GoConector and
' GoTCPTransport lock ConnectedClients before changing it, and ProcessCommand, reached from Read
' inside GoTCPTransport's lock, edits the list under that same lock.
Imports System.Net
Imports System.Net.Sockets

Namespace ZentaLia
Class AgentBG
    Dim Tlister As TcpListener
    ''' <summary>
    ''' One entry per accepted TCP connection. The accept thread adds entries, and the transport
    ''' thread reads, prunes and (through login) removes duplicates. Both lock the list itself, and
    ''' loops that remove entries run from the last index down so that RemoveAt does not shift
    ''' entries still to be visited.
    ''' </summary>
    Public Property ConnectedClients As New List(Of ConnectedAgentInfo)
    Friend MyUDP_Repeater As UPD_Repeater
    Friend Repeater_Thread As Threading.Thread
    ''' <summary>
    ''' Separator between a command name and its parameter string, and between the fields of the
    ''' CRYPTO_LOGIN and ACCEPT messages.
    ''' </summary>
    Const CH1 As Char = Chr(1)
    ''' <summary>
    ''' Login compares both received hashes with this value: when both equal it and
    ''' AgentWithoutCrendentials is on, the user is found by source IP instead of by credentials.
    ''' </summary>
    Const NullHash As String = "1B2M2Y8AsgTpgAmY7PhCfg=="

    ''' <summary>
    ''' Runs on its own thread and keeps accepting once the listener is bound, unless NO_AGENT is
    ''' set or NeedToRestart is seen after an accept. Binding is retried every 777 ms until it
    ''' succeeds, so a busy port delays the accept loop rather than ending it.
    ''' </summary>
    Friend Sub GoConector()
        Try
            Dim UDP_conected As Boolean = False

            ' The repeater's Go runs on a background thread, so it does not keep the process alive
            ' on exit; it is started before the TCP listener is bound.
            MyUDP_Repeater = New UPD_Repeater()
            Repeater_Thread = New System.Threading.Thread(AddressOf MyUDP_Repeater.Go)
            Repeater_Thread.IsBackground = True

            Core_Unix.WinSetApartmentState(Repeater_Thread, Threading.ApartmentState.STA)

            Repeater_Thread.Start()

            ' Despite its name, the flag tracks whether the TCP listener started; a failed Start
            ' is logged, the listener is dropped and the loop sleeps before the next try.
            Do While Not UDP_conected
                Try
                    Dim EPLister As New IPEndPoint(IPAddress.Parse("0.0.0.0"), 7401)
                    Tlister = New TcpListener(EPLister)
                    Tlister.Start()
                    UDP_conected = True
                Catch ex As Exception
                    UDP_conected = False
                    ErrorToLog(ex, "", True, False, False)
                    Try
                        Tlister = Nothing
                        Threading.Thread.Sleep(777)
                    Catch exx As Exception

                    End Try
                End Try
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        ' NO_AGENT is checked only after binding, so the port stays held even when agents are off.
        If NO_AGENT Then Exit Sub
        Do
            Try
                ' AcceptTcpClient blocks until a connection arrives, so a NeedToRestart set
                ' meanwhile is seen only after the next accepted connection has been added.
                Dim NewAgent As New ConnectedAgentInfo(Tlister.AcceptTcpClient, "")
                SyncLock ConnectedClients
                    ConnectedClients.Add(NewAgent)
                End SyncLock
                If NeedToRestart = True Then Exit Do
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' NeedToRestart ends GoConector's accept loop and NeedToRestart2 ends GoTCPTransport; neither
    ''' is cleared here, so a restarted loop would exit at once unless they are reset first.
    ''' </summary>
    Public NeedToRestart As Boolean = False
    Public NeedToRestart2 As Boolean = False
    ''' <summary>
    ''' Time of the last sweep that moves queued user messages onto agent connections; see LargePing
    ''' below.
    ''' </summary>
    Friend LastCheckAgentMessages As Date = Now

    <STAThread>
    Friend Sub GoTCPTransport()
        Try
            Do
                Try
                    SyncLock ConnectedClients
                        For cC As Integer = ConnectedClients.Count - 1 To 0 Step -1
                            Try
                                ' Read, and everything ProcessCommand does for it, runs while this
                                ' lock is held, so the accept thread waits for it before adding a
                                ' client.
                                Read(ConnectedClients(cC), ConnectedClients(cC).Crypted)
                            Catch ex As Exception

                            End Try
                        Next
                    End SyncLock
                    Dim LargePing As Boolean = False
                    ' A negative gap means the system clock moved back; resetting the mark avoids
                    ' waiting for the clock to catch up. A gap over one minute turns on LargePing
                    ' for this pass only.
                    If Now - LastCheckAgentMessages < New TimeSpan(0) Then
                        LastCheckAgentMessages = Now
                    ElseIf Now - LastCheckAgentMessages > New TimeSpan(0, 1, 0) Then
                        LastCheckAgentMessages = Now
                        LargePing = True
                    End If
                    Dim usersMsgs As New List(Of User)
                    If LargePing Then
                        ' The scan uses a copy of UsersArray, so users added or removed elsewhere
                        ' meanwhile do not disturb the index loop.
                        Dim CopyOfUsersArray As New List(Of User)
                        CopyOfUsersArray.AddRange(UsersArray)
                        For i = CopyOfUsersArray.Count - 1 To 0 Step -1
                            Dim SrchUser = CopyOfUsersArray(i)
                            If SrchUser.ActiveState.MSGtoSend.Count > 0 Then usersMsgs.Add(SrchUser)
                        Next
                        CopyOfUsersArray.Clear()
                        CopyOfUsersArray = Nothing
                    End If
                    If LargePing Then
                        ' With no pending messages, the per-connection message step below is
                        ' skipped.
                        If usersMsgs.Count = 0 Then LargePing = False
                    End If

                    SyncLock ConnectedClients
                    For cC As Integer = ConnectedClients.Count - 1 To 0 Step -1
                        Try
                            Dim sInfo = ConnectedClients(cC)
                            ' A dropped socket is removed once BadPingCount has passed 2, or at
                            ' once if it never logged in (MyShortGUID 0), and its user loses the
                            ' agent flag. Counts 0, 1 and 2 keep the entry, so the fourth pass
                            ' that sees it down removes it. The count is capped at 15.
                            If sInfo.Tclient.Connected = False Then
                                If sInfo.BadPingCount > 2 Or sInfo.MyShortGUID = 0 Then
                                    Dim usr = FindIndexCore.FindUSRindexFromShortGUID(sInfo.MyShortGUID, 0, Nothing, -1)
                                    If IsNothing(usr) = False Then usr.ActiveState.ConnectedAgent = False
                                    ConnectedClients.RemoveAt(cC)
                                End If
                                If sInfo.BadPingCount < 15 Then sInfo.BadPingCount += 1
                            Else
                                sInfo.BadPingCount = 0
                                ' A keepalive ping goes out once 90 seconds have passed since the
                                ' last one. A failed write in Send closes the client, which the
                                ' branch above then prunes on later passes.
                                If Now - sInfo.LastPingTime > New TimeSpan(0, 1, 30) Then
                                    Send(sInfo, "ping", sInfo.Crypted)
                                    sInfo.LastPingTime = Now
                                End If
                                ' Messages are matched by ShortGUID, moved to the connection's own
                                ' queue and cleared from the user, so each reaches one connection;
                                ' the agent's next ping command delivers them.
                                If LargePing Then
                                    For ii = usersMsgs.Count - 1 To 0 Step -1
                                        Dim usr = usersMsgs(ii)
                                        If sInfo.Usr.Autorize.ShortGUID = usr.Autorize.ShortGUID Then
                                            sInfo.MSGtoSend.AddRange(usr.ActiveState.MSGtoSend)
                                            usr.ActiveState.MSGtoSend.Clear()
                                        End If
                                    Next
                                End If
                            End If
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    Next
                    End SyncLock
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If NeedToRestart2 = True Then Exit Do
                Threading.Thread.Sleep(5)
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Frames a message as its code page 1251 bytes followed by one NUL byte, which Read uses to
    ''' find the end of a message; for example, "ping" sent unencrypted goes out as the five bytes
    ''' p, i, n, g, 0. Encrypted messages pass through Crp.Encrypt and GenerateBASE64_2 before
    ''' framing.
    ''' </summary>
    Sub Send(ConnectedAgent As ConnectedAgentInfo, Msg As String, Crypted As Boolean)
        Try
            Dim RES As Net.Sockets.NetworkStream = ConnectedAgent.Tclient.GetStream()
            Dim barray As Byte() = New Byte() {}
            ' If building the bytes fails, barray stays empty and only a zero-length write
            ' follows.
            Try
                If Crypted = True Then
                    barray = GetByteMessage(GenerateBASE64_2(ConnectedAgent.Crp.Encrypt(Msg, True)) & Chr(0))
                Else
                    barray = GetByteMessage(Msg & Chr(0))
                End If
            Catch ex As Exception

            End Try
            Try
                RES.Flush()
                RES.Write(barray, 0, barray.Length)
                RES.Flush()
            Catch ex As Exception
                Try
                    RES.Close()
                    ConnectedAgent.Tclient.Close()
                Catch exx As Exception
                End Try
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when data is already waiting, so idle clients do not block the poll loop. The
    ''' first read takes up to 8192 bytes. If the last byte is not NUL, further blocking reads of up
    ''' to 35000 bytes are appended until a chunk ends in NUL. It also stops when the text passes
    ''' 650000 characters, which closes the client, or after eleven extra chunks with no end, which
    ''' drops the partial text.
    ''' </summary>
    Sub Read(ConnectedAgent As ConnectedAgentInfo, Crypted As Boolean)
        Dim RES As NetworkStream = Nothing
        Try
            RES = ConnectedAgent.Tclient.GetStream()
            If RES.DataAvailable = True And RES.CanRead = True Then
                Dim DataBuf As Byte() = New Byte(8192) {}
                RES.Flush()
                Dim Prc As Integer = RES.Read(DataBuf, 0, DataBuf.Length - 1)
                ' Trims the buffer to the bytes actually read, so GetStringFromBytes tests the
                ' real last byte; a zero-byte read leaves an empty array.
                ReDim Preserve DataBuf(Prc - 1)
                Dim EndSentence As Boolean = False
                Dim MainStringX As New Text.StringBuilder
                MainStringX.Append(GetStringFromBytes(DataBuf, EndSentence))
                Dim brekCount As Integer = 0
                Do
                    If EndSentence = True Then
                        ' The whole text is split on NUL, so several messages in one read become
                        ' separate commands. For example, ping, NUL, logout, NUL gives "ping",
                        ' "logout" and a trailing empty piece that ProcessCommand skips. Text of
                        ' two characters or fewer is ignored.
                        If MainStringX.ToString.Length > 2 Then
                            ProcessCommand(ConnectedAgent, Split(MainStringX.ToString, Chr(0)))
                        End If
                        Exit Do
                    End If
                    DataBuf = New Byte(35000) {}
                    RES.Flush()
                    Dim NextPrc As Integer = RES.Read(DataBuf, 0, DataBuf.Length - 1)
                    ReDim Preserve DataBuf(NextPrc - 1)
                    Prc += NextPrc
                    MainStringX.Append(GetStringFromBytes(DataBuf, EndSentence))
                    If MainStringX.Length > 650000 Then
                        RES.Close()
                        ConnectedAgent.Tclient.Close()
                        Exit Do
                    End If
                    ' Goes back to the top of the loop, where the now complete text is processed.
                    If EndSentence = True Then Continue Do
                    brekCount += 1
                    Threading.Thread.Sleep(1)
                    If brekCount > 10 Then Exit Do
                Loop
                MainStringX.Clear()
                MainStringX = Nothing
            End If
        Catch ex As Exception
            ' Any read or parse error closes the stream and the client; GoTCPTransport then prunes
            ' the entry on later passes.
            Try
                RES.Close()
            Catch exx As Exception

            End Try
            ConnectedAgent.Tclient.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Code page 1251 is single-byte, so the byte count equals the string length, and
    ''' GetStringFromBytes decodes with the same page.
    ''' </summary>
    Public Function GetByteMessage(Msg As String) As Byte()
        Return Text.Encoding.GetEncoding(1251).GetBytes(Msg)
    End Function

    ''' <summary>
    ''' Sets EndSentence only when the chunk's last byte is NUL and never clears it; an empty chunk
    ''' returns "" and leaves the flag unchanged.
    ''' </summary>
    Private Function GetStringFromBytes(Bbuf As Byte(), Optional ByRef EndSentence As Boolean = False) As String
        If Bbuf.Length = 0 Then Return ""
        If Bbuf(Bbuf.Length - 1) = 0 Then EndSentence = True
        Return Text.Encoding.GetEncoding(1251).GetString(Bbuf)
    End Function

    ''' <summary>
    ''' Handles each NUL-separated piece in turn. On an encrypted connection a piece is
    ''' base64-decoded and decrypted first, then split on Chr(1) into a command name and a parameter
    ''' string split on "||". An error in one piece is logged and the next piece is still handled.
    ''' The card, start_promisepay, start_turbo and i_need_help commands end the whole call when the
    ''' connection has no logged-in user.
    ''' </summary>
    Public Sub ProcessCommand(ConnectedAgent As ConnectedAgentInfo, CMDs As String())
        Try
            If IsNothing(CMDs) Then Exit Sub
            If CMDs.Length = 0 Then Exit Sub
            For Each encryptedCommand As String In CMDs
                If IsNothing(encryptedCommand) Then Continue For
                If encryptedCommand.Length = 0 Then Continue For

                ' Crypted is set by CRYPTO_LOGIN; from then on, every piece goes through
                ' BASE64ToString and Decrypt before it is parsed.
                If ConnectedAgent.Crypted = True Then encryptedCommand = ConnectedAgent.Crp.Decrypt(BASE64ToString(encryptedCommand), True)
                If IsNothing(encryptedCommand) Then Continue For
                If encryptedCommand.Length = 0 Then Continue For
                Try
                    If encryptedCommand.Length > 2 Then

                        Dim Parameters() As String = {""}
                        Dim ccommand As String() = encryptedCommand.Split(CH1)
                        ' Parameters keeps a single empty entry when there is no Chr(1). Commands
                        ' that read Parameters(1), such as login and card, therefore need at least
                        ' two "||"-separated fields; otherwise the index throws and the case's
                        ' Catch logs it.
                        If ccommand.Length > 1 Then Parameters = Split(ccommand(1), "||")
                        Select Case ccommand(0)
                            Case "ping"
                                Try
                                    If IsNothing(ConnectedAgent.Usr) = False Then
                                        With ConnectedAgent.Usr
                                            .Billing.AgentLastConnectionTime = Now
                                            If ConnectedAgent.MSGtoSend.Count > 0 Then
                                                For Each vAgentMsg As String In ConnectedAgent.MSGtoSend
                                                    Dim VProps = Split(vAgentMsg, "/*\")
                                                    AddToSQLStack("UPDATE agent_msgs SET isreaded=1 WHERE msg_guid='" & VProps(0) & "';", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                    ' The agent reads one line a message: the RTF's line breaks, which RTF
                                                    ' ignores, go as spaces.
                                                    Send(ConnectedAgent, "RTFMSG" & CH1 & VProps(1).Replace(vbCrLf, " ").Replace(vbLf, " "), ConnectedAgent.Crypted)
                                                Next
                                                ConnectedAgent.MSGtoSend.Clear()
                                            End If
                                            If IsNothing(ConnectedAgent.Usr) = False Then
                                                ' With StatusON2 False a balance reply is sent. If
                                                ' the previous ping saw True, this is the change to
                                                ' off, so a second balance and alert 807 follow.
                                                ' PrevStatusON keeps the state for the next ping:
                                                ' pings seeing True, False, False send the alert on
                                                ' the second ping only.
                                                If .Billing.StatusON2 = False Then
                                                    Send(ConnectedAgent, GetBallanceCommand(ConnectedAgent.Usr), ConnectedAgent.Crypted)
                                                    If ConnectedAgent.PrevStatusON = True Then
                                                        Send(ConnectedAgent, GetBallanceCommand(ConnectedAgent.Usr), ConnectedAgent.Crypted)
                                                        Send(ConnectedAgent, "alert" & CH1 & Strings(807), ConnectedAgent.Crypted)
                                                    End If
                                                    ConnectedAgent.PrevStatusON = .Billing.StatusON2
                                                Else
                                                    ConnectedAgent.PrevStatusON = .Billing.StatusON2
                                                    Send(ConnectedAgent, GetBallanceCommand(ConnectedAgent.Usr), ConnectedAgent.Crypted)
                                                End If
                                            End If
                                        End With
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            ' Sets up encryption for the connection. The request needs at least 18
                            ' Chr(1)-separated items. Items 1 to 16 become the second byte array
                            ' of the new Crypto object, after items 13, 10 and 7 are divided by 2,
                            ' 3 and 4; a received "200" in item 7 becomes 50. Crypted is set to
                            ' True even when the item-count check fails.
                            Case "CRYPTO_LOGIN"
                                Try
                                    If ccommand.Length >= 18 Then
                                        Dim RNG As New System.Security.Cryptography.RNGCryptoServiceProvider
                                        ' rn(n) returns a random value from 0 to n-1, made from
                                        ' four bytes of the cryptographic generator reduced modulo
                                        ' n.
                                        Dim rn As Func(Of Integer, Integer) = Function(n As Integer) As Integer
                                                                                  Dim B(3) As Byte
                                                                                  RNG.GetBytes(B)
                                                                                  Return CInt(BitConverter.ToUInt32(B, 0) Mod CUInt(n))
                                                                              End Function
                                        ' Positions 4, 7 and 14 use smaller limits because ACCEPT
                                        ' sends them multiplied by 2, 3 and 4: the largest values,
                                        ' 126, 84 and 62, become 252, 252 and 248, all within byte
                                        ' range.
                                        Dim KEYBUF As Byte() = New Byte(15) {rn(255), rn(255), rn(255), rn(255), rn(127), rn(255), rn(255), rn(85), rn(255), rn(255), rn(255), rn(255), rn(255), rn(255), rn(63), rn(255)}

                                        ccommand(13) = Int(ccommand(13)) / 2
                                        ccommand(10) = Int(ccommand(10)) / 3
                                        ccommand(7) = Int(ccommand(7)) / 4

                                        ' Crypto receives the generated bytes in the order listed
                                        ' here, while ACCEPT sends them in KEYBUF order, so
                                        ' changing this order alone changes what Crypto holds
                                        ' without changing what ACCEPT carries.
                                        Dim KeyArr2 As Byte() = New Byte() {
                                           KEYBUF(7), KEYBUF(10), KEYBUF(11),
                                           KEYBUF(3), KEYBUF(0),
                                           KEYBUF(14),
                                           KEYBUF(9), KEYBUF(8),
                                           KEYBUF(2), KEYBUF(1),
                                           KEYBUF(13),
                                          KEYBUF(5),
                                                KEYBUF(15),
                                                KEYBUF(6), KEYBUF(12), KEYBUF(4)
                                        }
                                        ConnectedAgent.Crp = New Crypto(KeyArr2,
                                                                        {CByte(ccommand(6)), CByte(ccommand(13)),
                                                                         CByte(ccommand(7)),
                                                                         CByte(ccommand(15)),
                                                                         CByte(ccommand(5)),
                                                                         CByte(ccommand(14)), CByte(ccommand(16)),
                                                                         CByte(ccommand(2)), CByte(ccommand(4)),
                                                                         CByte(ccommand(12)),
                                                                         CByte(ccommand(1)), CByte(ccommand(11)),
                                                                         CByte(ccommand(9)), CByte(ccommand(3)),
                                                                         CByte(ccommand(8)),
                                                                         CByte(ccommand(10))
                                                                         }
                                                                        )
                                        Dim SBkey As New Text.StringBuilder
                                        For i = 0 To 15
                                            If i = 4 Then
                                                SBkey.Append(Math.Round(New Decimal(KEYBUF(i) * 2)) & CH1)
                                            ElseIf i = 7 Then
                                                SBkey.Append(Math.Round(New Decimal(KEYBUF(i) * 3)) & CH1)
                                            ElseIf i = 14 Then
                                                SBkey.Append(Math.Round(New Decimal(KEYBUF(i) * 4)) & CH1)
                                            Else
                                                SBkey.Append(KEYBUF(i) & CH1)
                                            End If
                                        Next
                                        ' ACCEPT goes out in plain text (Crypted argument False),
                                        ' and the flag is set only after it, so every later reply
                                        ' on this connection is encrypted.
                                        Send(ConnectedAgent, "ACCEPT" & CH1 & SBkey.ToString, False)
                                    End If

                                    ConnectedAgent.Crypted = True
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            ' Binds the connection to a user, searching a snapshot of UsersArray
                            ' from the end. Users are matched by login and password hashes against
                            ' a non-archived tariff. When AgentWithoutCrendentials is on and both
                            ' hashes equal NullHash, they are matched instead by the connection's
                            ' IP among each user's addresses longer than six characters.
                            Case "login"
                                Try
                                    If MyParams.UseAgent = True Then
                                        Dim FoundedUsers As New List(Of User)
                                        FoundedUsers.AddRange(UsersArray)
                                        Dim FindedUIndex As Integer = -1
                                        If MyParams.AgentWithoutCrendentials = False OrElse Not (Parameters(0) = NullHash And Parameters(1) = NullHash) Then
                                            For h = FoundedUsers.Count - 1 To 0 Step -1
                                                Dim USRdata = FoundedUsers(h)
                                                If USRdata.Autorize.LoginHash = Parameters(0) And USRdata.Autorize.PassHash = Parameters(1) And USRdata.Billing.Tarif.Archive = False Then
                                                    FindedUIndex = h
                                                    Exit For
                                                End If
                                            Next
                                        Else
                                            For h = FoundedUsers.Count - 1 To 0 Step -1
                                                Dim USRdata = FoundedUsers(h)
                                                For hx As Integer = 0 To USRdata.Autorize.IP_MAC.Count - 1
                                                    If USRdata.Autorize.IP_MAC(hx).IP.Length > 6 Then
                                                        If USRdata.Autorize.IP_MAC(hx).IP_INT = ConnectedAgent.IP_INT Then
                                                            FindedUIndex = h
                                                            GoTo LoginFound
                                                        End If
                                                    End If
                                                Next
                                            Next
                                        End If
LoginFound:
                                        Dim USR As User = Nothing
                                        If FindedUIndex > -1 And FindedUIndex < FoundedUsers.Count Then USR = FoundedUsers(FindedUIndex)
                                        ' Both the login result and a balance reply are sent; for
                                        ' a failed login GetBallanceCommand(Nothing) returns an
                                        ' empty string, which Send still frames and writes.
                                        Send(ConnectedAgent, If(FindedUIndex > -1, "goodlogin", "badlogin"), ConnectedAgent.Crypted)
                                        Send(ConnectedAgent, GetBallanceCommand(USR), ConnectedAgent.Crypted)
                                        If IsNothing(USR) = False Then
                                            ConnectedAgent.MyGUID = USR.ActiveState.MyGUID
                                            ConnectedAgent.MyShortGUID = USR.Autorize.ShortGUID
                                            ConnectedAgent.Usr = USR
                                            ' Other connections already bound to the same user are
                                            ' closed and removed, leaving only this one. This
                                            ' connection is skipped because its Usr was just set,
                                            ' and entries with no user are left alone.
                                            Dim PrevIndex As Integer = ConnectedClients.IndexOf(ConnectedAgent)
                                            If PrevIndex > -1 Then
                                                Dim UB As Integer = ConnectedClients.Count - 1
                                                For iiii As Integer = UB To 0 Step -1
                                                    If iiii = PrevIndex AndAlso IsNothing(ConnectedClients(iiii).Usr) = False Then Continue For
                                                    If IsNothing(ConnectedClients(iiii).Usr) Then Continue For
                                                    If IsNothing(ConnectedClients(iiii).Usr) = False Then
                                                        If USR.Autorize.ShortGUID <> ConnectedClients(iiii).Usr.Autorize.ShortGUID Then Continue For
                                                    End If
                                                    If IsNothing(ConnectedClients(iiii).Tclient) = False Then
                                                        ConnectedClients(iiii).Tclient.Close()
                                                        ConnectedClients(iiii).Tclient = Nothing
                                                    End If
                                                    ConnectedClients.RemoveAt(iiii)
                                                Next
                                            End If
                                            USR.ActiveState.ConnectedAgent = True
                                            USR.Billing.AgentLastConnectionTime = Now
                                            ' A user with StatusON2 False still gets the agent
                                            ' flag, and non-dial-in users are marked connected.
                                            ' Unless BlockedAgentCanConnectPPP is on, Continue For
                                            ' ends login handling here and moves on to the next
                                            ' piece.
                                            If USR.Billing.StatusON2 = False Then
                                                If USR.Autorize.DialIn = False Then USR.Billing.Connected = True
                                                If MyParams.BlockedAgentCanConnectPPP = False Then Continue For
                                            End If
                                            ' For dial-in users with a name, and with
                                            ' AgentCreatePPP on, the agent gets a pppcfg line
                                            ' built from the first connection the user is linked
                                            ' to. It holds the connection address, the tunnel type
                                            ' ("any" becomes "pptp") and the portal name. If no
                                            ' connection is linked, the line's parameter part is
                                            ' empty.
                                            If USR.Autorize.DialIn = True And USR.Autorize.DialInName.Length > 1 Then
                                                If MyParams.AgentCreatePPP = True Then
                                                    Dim dAdr As String = ""
                                                    For Lix As Integer = 0 To MyParams.ConnectParams.Count - 1
                                                        If USR.Billing.LinkedToTik2(Lix, False) = True Then
                                                            dAdr = MyParams.ConnectParams(Lix).ConnectionArray(0) & "||" & If(USR.Autorize.DialInName = "any", "pptp", USR.Autorize.DialInName) & "||" & MyParams.PortalName
                                                            Exit For
                                                        End If
                                                    Next
                                                    Send(ConnectedAgent, GetBallanceCommand(USR), ConnectedAgent.Crypted)
                                                    Send(ConnectedAgent, "pppcfg" & CH1 & dAdr, ConnectedAgent.Crypted)
                                                    dAdr = ""
                                                    ' With BlockedAgentCanConnectPPP on, login handling
                                                    ' stops after the pppcfg reply, so the IP rebinding
                                                    ' below is skipped.
                                                    If MyParams.BlockedAgentCanConnectPPP = True Then Continue For
                                                End If
                                            End If
                                            USR.ActiveState.ConnectedAgent = True
                                            If Not USR.Autorize.DialIn Then USR.Billing.Connected = True
                                            ' Moves the user's first address to the IP the agent
                                            ' connected from, unless AgentNoChangeIP is on or the
                                            ' user is dial-in. NewIP is the remote endpoint text
                                            ' up to the first colon: a.b.c.d:port gives a.b.c.d.
                                            If MyParams.AgentNoChangeIP = False And USR.Autorize.DialIn = False And IsNothing(ConnectedAgent.Tclient) = False Then
                                                Dim NewIP As String = Mid(ConnectedAgent.Tclient.Client.RemoteEndPoint.ToString, 1, InStr(1, ConnectedAgent.Tclient.Client.RemoteEndPoint.ToString, ":") - 1)
                                                For Lix As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                                    ' If the IP appears in the ServerIPList of any
                                                    ' connection the user is linked to, the whole
                                                    ' rebinding is skipped.
                                                    If USR.Billing.LinkedToTik2(Lix, False) AndAlso MyParams.MTikObjects(Lix).ServerIPList.IndexOf(NewIP) > -1 Then GoTo SkipNewIP 'Криво синхронизировано! Не возможно определить, какой MTik подключился!
                                                Next
                                                Dim UserToEmpty As User = Nothing
                                                Dim TheIP2 As Integer = ConvertIPtoINT(NewIP)
                                                ' When ConvertIPtoINT returns 0, the lookup switches
                                                ' to the string-based search.
                                                If TheIP2 <> 0 Then UserToEmpty = FindIndexCore.FindUserFromIP2(TheIP2, 0, Nothing, False, -1, Nothing, False, -1, False) Else UserToEmpty = FindIndexCore.FindUserFromIP_old(NewIP, 0, Nothing, Nothing, -1, True)
                                                Try
                                                    If IsNothing(UserToEmpty) = False Then
                                                        Dim ClearIp = FindIndexCore.FindIPIndex(UserToEmpty, TheIP2, False, "", -1, Nothing, False)
                                                        ' The other holder loses the matching entry only
                                                        ' when it is not its first (index above 0). A user
                                                        ' left with no entries gets an empty placeholder,
                                                        ' which keeps IP_MAC(0) valid.
                                                        If UserToEmpty.Autorize.IP_MAC.IndexOf(ClearIp) > 0 Then
                                                            ClearIp.Dispose(0, False, False, True)
                                                            UserToEmpty.Autorize.IP_MAC.Remove(ClearIp)
                                                            If UserToEmpty.Autorize.IP_MAC.Count = 0 Then UserToEmpty.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, UserToEmpty))
                                                        End If
                                                    End If
                                                Catch exx As Exception
                                                End Try
                                                Dim FreeUser As User = Nothing
                                                Dim TheIP As Integer = ConvertIPtoINT(NewIP)
                                                If TheIP <> 0 Then FreeUser = FindIndexCore.FindUserFromIP2(TheIP, 0, Nothing, False, -1, Nothing, False, -1, False) Else FreeUser = FindIndexCore.FindUserFromIP_old(NewIP, 0, Nothing, Nothing, -1, True)
                                                preClientEditedNetIdent_Trigger(USR)
                                                ' A different user still holding the IP has its
                                                ' first address saved to PrevIP and then cleared; if
                                                ' the holder is the logged-in user, nothing changes.
                                                If IsNothing(FreeUser) = False And FindedUIndex > -1 Then
                                                    If FreeUser.Autorize.ShortGUID = FoundedUsers(FindedUIndex).Autorize.ShortGUID Then
                                                    Else
                                                        FreeUser.Autorize.PrevIP = FreeUser.Autorize.IP_MAC(0).IP
                                                        FreeUser.Autorize.IP_MAC(0).IP = ""
                                                    End If
                                                End If
                                                If USR.Autorize.IP_MAC.Count = 0 Then USR.Autorize.IP_MAC.Add(New IP_MAC_Info("", "", 0, "", 0, USR))
                                                USR.Autorize.IP_MAC(0).IP = NewIP
                                                If USR.Autorize.IP_MAC.Count > 0 Then
                                                    ' A changed address queues SET_STATE with the user's
                                                    ' index in the snapshot, Client and MTstatusON.
                                                    ' PrevIP is then updated, so the same address is not
                                                    ' queued again on the next login.
                                                    If USR.Autorize.IP_MAC(0).IP <> USR.Autorize.PrevIP Then
                                                        MyParams.ActionStack.Add("SET_STATE=" & FindedUIndex & "||" & USR.Autorize.Client & "||" & USR.Billing.MTstatusON)
                                                        USR.Autorize.PrevIP = USR.Autorize.IP_MAC(0).IP
                                                    End If
                                                End If
                                                ' NetIdent and Edited triggers are queued after the
                                                ' address change, while
                                                ' preClientEditedNetIdent_Trigger was called before
                                                ' it.
                                                MyParams.TriggerActions.Add(New TriggerActionInfo(USR, TriggerAction.NetIdent, Nothing))
                                                MyParams.TriggerActions.Add(New TriggerActionInfo(USR, TriggerAction.Edited, {False, False, False, False}))
SkipNewIP:
                                            End If
                                        End If
                                        FoundedUsers.Clear()
                                        FoundedUsers = Nothing
                                    Else
                                        ' With UseAgent off, every login is refused with alert 808
                                        ' and a kick command.
                                        Send(ConnectedAgent, "alert" & CH1 & Strings(808) & CH1 & "False", ConnectedAgent.Crypted)
                                        Send(ConnectedAgent, "kick", ConnectedAgent.Crypted)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            ' Clears the agent flag, and for non-dial-in users the connected flag;
                            ' the connection stays open and stays bound to the user.
                            Case "logout"
                                Try
                                    If IsNothing(ConnectedAgent.Usr) = False Then
                                        With ConnectedAgent.Usr
                                            .ActiveState.ConnectedAgent = False
                                            If .Autorize.DialIn = False Then .Billing.Connected = False
                                        End With
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            ' Redeems a prepaid card given by login and password in Parameters(0)
                            ' and Parameters(1). The query finds only a card whose activator is
                            ' empty, and redemption queues an update that sets activator to the
                            ' user's login, so the card no longer matches this query.
                            Case "card"
                                Try
                                    Dim rds As List(Of Object()) = New SQL("", False, False, False, True, False, False, False, True, False, 0).ReadSQLQuery("SELECT * FROM cards WHERE cardlogin = '" & EscapeString(Parameters(0)) & "' and cardpassword = '" & EscapeString(Parameters(1)) & "' and `activator` = '';", False)
                                    If IsNothing(rds) OrElse rds.Count = 0 Then Send(ConnectedAgent, "alert" & CH1 & Strings(809) & CH1 & "False", ConnectedAgent.Crypted) : Continue For
                                    ' Without a logged-in user, the stream is closed and Exit Sub
                                    ' drops the remaining pieces of this message.
                                    If IsNothing(ConnectedAgent.Usr) Then
                                        If IsNothing(ConnectedAgent.Tclient) = False Then ConnectedAgent.Tclient.GetStream.Close()
                                        Exit Sub
                                    Else
                                        If rds.Count > 0 Then
                                            With ConnectedAgent
                                                If IsNothing(.Usr) = False Then
                                                    Dim tost = rds(0)(7).ToString.Length
                                                    Dim GrT = rds(0)(13).ToString.Length
                                                    ' Columns 7 and 13 restrict the card to a tariff or
                                                    ' a group. Values under three characters mean no
                                                    ' restriction; numeric values over three characters
                                                    ' must equal the user's tariff or group GUID. Two
                                                    ' empty columns allow any user, while a
                                                    ' three-character value in column 7 with an empty
                                                    ' column 13 allows none.
                                                    Dim CardAllowed As Boolean = tost < 3 And GrT < 3
                                                    If CardAllowed = False Then
                                                        If (IsNumeric(rds(0)(7)) = True And rds(0)(7).ToString.Length > 3) AndAlso CLng(rds(0)(7)) = .Usr.Billing.Tarif.GUID Then CardAllowed = True
                                                        If CardAllowed = False AndAlso (IsNumeric(rds(0)(13)) = True And rds(0)(13).ToString.Length > 3) AndAlso CLng(rds(0)(13)) = .Usr.Billing.Group.GUID Then CardAllowed = True
                                                    End If
                                                    If CardAllowed Then
                                                        Dim moneyto As Single = 0
                                                        moneyto = CSng(rds(0)(2))
                                                        Dim bonus As Single = 0
                                                        Dim bPsize As Single = 0

                                                        ' The amount must lie between two neighbouring
                                                        ' PaySize values, inclusive; a later matching pair
                                                        ' overwrites an earlier one, and amounts at or above
                                                        ' the last tier use that tier. The bonus is
                                                        ' BonusSize per whole hundred: with tiers 500 (size
                                                        ' 2) and 1000 (size 3), an amount of 550 gives 550 \
                                                        ' 100 = 5, a bonus of 10 and bPsize 500.
                                                        If MyParams.UsePayBonus = True And MyParams.PayBonuses.Count > 0 Then
                                                            For i = 0 To MyParams.PayBonuses.Count - 2
                                                                If moneyto >= MyParams.PayBonuses(i).PaySize And moneyto <= MyParams.PayBonuses(i + 1).PaySize Then
                                                                    bonus = (moneyto \ CLng(100)) * MyParams.PayBonuses(i).BonusSize
                                                                    bPsize = MyParams.PayBonuses(i).PaySize
                                                                End If
                                                            Next
                                                            If bonus = 0 Then
                                                                If moneyto >= MyParams.PayBonuses(MyParams.PayBonuses.Count - 1).PaySize Then
                                                                    bonus = (moneyto \ CLng(100)) * MyParams.PayBonuses(MyParams.PayBonuses.Count - 1).BonusSize
                                                                    bPsize = MyParams.PayBonuses(MyParams.PayBonuses.Count - 1).PaySize
                                                                End If
                                                            End If
                                                        End If

                                                        ' Column 5 equal to 0 marks a money card: the amount
                                                        ' is added to the balance, rounded to two decimals,
                                                        ' and written to moneys, with a second row for any
                                                        ' bonus of 0.01 or more. Other values take the
                                                        ' date-based path below, which records days to stop
                                                        ' instead of a balance.
                                                        If rds(0)(5) = 0 Then
                                                            SendMoneyOfDay(.Usr)
                                                            .Usr.Billing.LastChangeMoneyComment = EscapeString(Strings(373)) & rds(0)(8)
                                                            .Usr.Billing.Money = CSng(Math.Round(CDec(moneyto) + CDec(.Usr.Billing.Money), 2, MidpointRounding.AwayFromZero))
                                                            AddToSQLStack("" &
                                                                          "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & .Usr.Autorize.ShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & Math.Round(CDec(moneyto), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & MyParams.CurrencyName & "','" & EscapeString(Strings(373)) & rds(0)(8) & "','" & Math.Round(CDec(.Usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & .Usr.Autorize.Login & "',2, '" & rds(0)(8) & "', 0, '" & Math.Round(CDec(moneyto), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','',0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                            If bonus >= 0.01 Then AddToSQLStack("" &
                                                                                                "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & .Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & bonus.ToString.Replace(",", ".") & "','" & MyParams.CurrencyName & "','" & EscapeString(Strings(809)) & " " & Math.Round(bPsize, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & " " & MyParams.CurrencyName & ")','" & Math.Round(CDec(.Usr.Billing.Money) + CDec(moneyto) + CDec(bonus), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(.Usr.Autorize.ShortGUID) & "',7, '" & Math.Round(CDec(bPsize), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "', 0, '" & bonus.ToString.Replace(",", ".") & "','',0);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                        Else
                                                            ' A Date2 whose year contains the digits 999 counts
                                                            ' as unlimited and is left unchanged. Otherwise
                                                            ' Date2 is rewritten through CDate and CStr before
                                                            ' ProcessStopDate runs. The days left until
                                                            ' DaysToStop2, floored at 0, go into the moneys row.
                                                            If IsDate(.Usr.Autorize.Date2) = True Then
                                                                Dim st = CDate(.Usr.Autorize.Date2)
                                                                If st.Year.ToString.Contains(999) Then st = Date.MaxValue
                                                                If st <> Date.MaxValue Then .Usr.Autorize.Date2 = CStr(st)
                                                                If IsDate(.Usr.Autorize.Date2) = True Then
                                                                    ProcessStopDate(.Usr, Now)
                                                                    Dim DaysToStopLCL As Long = (CDate(.Usr.ActiveState.DaysToStop2) - Today).TotalDays
                                                                    If DaysToStopLCL < 0 Then DaysToStopLCL = 0
                                                                    AddToSQLStack("" &
                                                                                  "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & .Usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now) & "', '" & Math.Round(CDec(moneyto), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(Strings(210)) & "','" & EscapeString(Strings(373)) & rds(0)(8) & "','" & DaysToStopLCL.ToString.Replace(",", ".") & "','" & EscapeString(.Usr.Autorize.ShortGUID) & "',2, '" & rds(0)(8) & "', 0, '" & rds(0)(2).Replace(",", ".") & "', '', 1);", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                                End If
                                                            End If
                                                        End If
                                                        ' After either path, the agent gets the new balance
                                                        ' and message 810, and the card row is marked used
                                                        ' with the user's login and the activation time.
                                                        Send(ConnectedAgent, GetBallanceCommand(.Usr), ConnectedAgent.Crypted)
                                                        Send(ConnectedAgent, "msg" & CH1 & Strings(810), ConnectedAgent.Crypted)
                                                        AddToSQLStack("UPDATE cards SET cardpar = '0', activatedate = '" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "', activator = '" & EscapeString(.Usr.Autorize.Login) & "' WHERE cardlogin = '" & EscapeString(Parameters(0)) & "' and cardpassword = '" & EscapeString(Parameters(1)) & "'", True, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                                                    Else
                                                        Send(ConnectedAgent, "alert" & CH1 & Strings(811), ConnectedAgent.Crypted)
                                                    End If
                                                End If
                                            End With
                                        End If
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Case "start_promisepay"
                                Try
                                    ' start_promisepay, start_turbo and i_need_help act only for a
                                    ' logged-in user; without one, the stream is closed and the
                                    ' rest of the message is dropped.
                                    If IsNothing(ConnectedAgent.Usr) Then
                                        If IsNothing(ConnectedAgent) = False Then ConnectedAgent.Tclient.GetStream.Close()
                                        Exit Sub
                                    Else
                                        StartPromisePay(ConnectedAgent.Usr, "*", False, 0, False, False, ConnectedAgent.Usr.Autorize.ShortGUID, InitiatorType.Client, 0, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Case "start_turbo"
                                Try
                                    If IsNothing(ConnectedAgent.Usr) Then
                                        If IsNothing(ConnectedAgent) = False Then ConnectedAgent.Tclient.GetStream.Close()
                                        Exit Sub
                                    Else
                                        StartTurbo(ConnectedAgent.Usr, -1, 0, ConnectedAgent.Usr.Autorize.ShortGUID, InitiatorType.Client, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Case "i_need_help"
                                Try
                                    If IsNothing(ConnectedAgent.Usr) Then
                                        If IsNothing(ConnectedAgent) = False Then ConnectedAgent.Tclient.GetStream.Close()
                                        Exit Sub
                                    Else
                                        Send(ConnectedAgent, GetBallanceCommand(ConnectedAgent.Usr), ConnectedAgent.Crypted)
                                        Send(ConnectedAgent, "alert" & CH1 & Strings(1042), ConnectedAgent.Crypted)
                                        ' The ticket text is Parameters(0) with double quotes
                                        ' removed, and it is due OldTicketsRemontTime days from
                                        ' now; NeedRefreshTickets then flags that the ticket list
                                        ' changed.
                                        Dim tret = CreateTicket(ConnectedAgent.Usr.Autorize.Client, Parameters(0).Replace(Chr(34), ""), Strings(812), Nothing, ConnectedAgent.Usr.Autorize.ShortGUID, ConnectedAgent.Usr.PersonalInfo.Address, "", "", Now.AddDays(MyParams.OldTicketsRemontTime), True, False, 0, Nothing, True, True)
                                        NeedRefreshTickets = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                        End Select
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "ballance" reply: Chr(1), then eleven "||"-separated fields. They are balance,
    ''' stop-date text, currency, days left with unit text, the date setting, two promise-pay
    ''' values, action name, gift, days left again and HTTP_Back. Returns an empty string for
    ''' Nothing or on error.
    ''' </summary>
    Function GetBallanceCommand(Usr As User) As String
        Try
            If IsNothing(Usr) Then Return ""
            Dim DAysToStop As String = ""
            ' Stop-date text appears only when DaysToStop2 is after today; a date 9999 or more
            ' days away shows ∞ instead of the date.
            If (Usr.ActiveState.DaysToStop2 - Today).TotalDays > 0 Then
                If (Usr.ActiveState.DaysToStop2 - Now).TotalDays < 9999 Then
                    DAysToStop = Strings(793) & ": " & Usr.ActiveState.DaysToStop2
                Else
                    DAysToStop = Strings(793) & ": ∞"
                End If
            End If
            ' A Date1 still in the future replaces that text with string 817 and Date1.
            If IsDate(Usr.Autorize.Date1) = True Then
                If (Now - CDate(Usr.Autorize.Date1)).TotalSeconds < 0 Then
                    DAysToStop = Strings(817) & ": " & Usr.Autorize.Date1
                End If
            End If
            Dim tp = GetTurboAndPromisePay(Usr, False, False, False)
            Dim promisestarttimeLCL As Boolean = tp(0)
            Dim islimitedstartLCL As Boolean = tp(1)
            Dim moneydayPromiseLCL As Boolean = tp(2)
            Dim PayedTurboLcl As Boolean = tp(3)
            Dim DateLastPayTurboDiff As Long = tp(4)
            Dim PromisePLayedLcl As Boolean = tp(5)
            Dim LastPromisePayDate As Date = tp(6)
            Dim ActGUID As String = tp(7)
            Dim ActName As String = tp(8)
            Dim ActGiftName As String = tp(9)
            Dim UserLogin As String = tp(10)
            Dim PayedGift As String = tp(11)

            ' Bars are removed from HTTP_Back, so it cannot add a "||" separator and change the
            ' field count.
            Return "ballance" & CH1 & Usr.Billing.Money & "||" & DAysToStop & "||" & MyParams.CurrencyName & "||" & Usr.ActiveState.DaysToStop3 & " " & Strings(322) & "||" & MyParams.AgentDateBallance & "||" & moneydayPromiseLCL & "||" & promisestarttimeLCL & "||" & ActName & "||" & PayedGift & "||" & Usr.ActiveState.DaysToStop3 & "||" & MyParams.HTTP_Back.Replace("|", "")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return ""
    End Function

 End Class

End Namespace
