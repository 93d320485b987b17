' Runs the service's network front end: a connector loop restarts the user-states worker thread
' and opens two TCP listeners on all IPv4 interfaces, one for remote terminals and one for the PHP
' API. Each listener is served by an asynchronous accept callback that re-arms itself before
' handling the accepted client, so the loop only has to start each listener once. Remote terminals
' go into the shared ConnectedTerminals list, and each is served by its own ServiceBG instance on
' a dedicated thread. A PHP API client sends one length-prefixed encrypted JSON message. If its
' "auth" block passes the cashier, password-hash and IP allow-list checks, the client is kept in
' ConnectedPHPTerminals. The connector loop ends when NeedToRestart is set, and both listeners are
' stopped first.
Imports System.Net.Sockets
Imports System.Net
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Threading
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Cryptography
Imports ZentaLia.MsgsHandler

Namespace ZentaLia
Partial Class ServiceBG
    ''' <summary>
    ''' Cipher for PHP API messages. PHP_API_ReceiveCallback builds it on first use from the Base64
    ''' DB_Key and DB_IV settings, and later callbacks on the same instance reuse it.
    ''' </summary>
    Friend CrpPHP As Crypto
    Private FullStack As Boolean

    ''' <summary>
    ''' MikroREMOTE_ReceiveCallback sets this on a fresh ServiceBG before that instance's
    ''' GoTCPTransport2 thread starts, so each such instance serves exactly one terminal.
    ''' </summary>
    Friend DSTterminal As ConnectedTerminalInfo 'Current terminal

    Private Const CH1 As Char = ChrW(1)

    ''' <summary>
    ''' Blocks the calling thread until NeedToRestart is seen. A previous states thread is only
    ''' asked to stop through BreakStatesThread and is not waited for. If a listener fails to start,
    ''' the error is logged and the start is retried on the next pass after a 999 ms pause, because
    ''' each started flag is set only after Start and BeginAcceptTcpClient both succeed.
    ''' </summary>
    <STAThread>
    Friend Sub GoConector()
        Try
            Try

                If Not (IsNothing(SVC_States_Thread)) Then
                    SVC_States_Thread_Obj.BreakStatesThread = True
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            SVC_States_Thread_Obj = New Waiter_BG(Nothing, New String() {}, New Object() {})
            SVC_States_Thread_Obj.Parent = Me
            SVC_States_Thread = New Thread(AddressOf SVC_States_Thread_Obj.Go_ProcessUsersStates)
            Try
                SVC_States_Thread.Name = "SVC_States_Thread"
            Catch ex As Exception

            End Try
            SVC_States_Thread.Priority = ThreadPriority.Highest
            SVC_States_Thread.Start()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Dim RemoteStarted As Boolean = False
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim endRemotePoint As New IPEndPoint(Net.IPAddress.Parse("0.0.0.0"), MyParams.MikroREMOTE_Port)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim MikroREMOTE_listener As New TcpListener(endRemotePoint)
        Dim PHPapiStarted As Boolean = False
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim endPHPapiPoint As New IPEndPoint(Net.IPAddress.Parse("0.0.0.0"), MyParams.PHP_API_Port)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim PHP_API_listener As New TcpListener(endPHPapiPoint)

        Dim rlistened As Boolean = False

        Do
            Try

                Try
                    ' PHPapiStarted guards the remote-terminal listener here. Once it is True this
                    ' block does nothing more, because MikroREMOTE_ReceiveCallback keeps the
                    ' accept chain going itself.
                    If Not PHPapiStarted Then
                        MikroREMOTE_listener.Start()

                        Dim scb As New AsyncCallback(AddressOf MikroREMOTE_ReceiveCallback)
                        MikroREMOTE_listener.BeginAcceptTcpClient(scb, MikroREMOTE_listener)
                    End If
                    PHPapiStarted = True
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                    Threading.Thread.Sleep(999)
                End Try

                Try
                    ' The PHP API port opens only when the PHP API is enabled or the new user side
                    ' is in use. MyParams is read on every pass, so if a setting turns on later,
                    ' the listener starts then.
                    If MyParams.UsePHPapi Or (MyParams.UseUserSide And MyParams.NewUserSide) Then
                        If Not rlistened Then
                            PHP_API_listener.Start()

                            Dim scb2 As New AsyncCallback(AddressOf PHP_API_ReceiveCallback)
                            PHP_API_listener.BeginAcceptTcpClient(scb2, PHP_API_listener)
                        End If
                        rlistened = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, , True)
                    Threading.Thread.Sleep(999)
                End Try

                ' Stopping the listeners completes their pending accepts, and the callbacks then
                ' fail in EndAcceptTcpClient and log it. The flag is cleared before leaving, so a
                ' later call to GoConector does not exit on its first pass.
                If NeedToRestart Then
                    Try
                        MikroREMOTE_listener.Stop()
                    Catch
                    End Try
                    Try
                        PHP_API_listener.Stop()
                    Catch
                    End Try
                    NeedToRestart = False

                    Exit Do
                End If
            Catch ex As Exception
                ErrorToLog(ex, , True)
                Threading.Thread.Sleep(999)
            End Try
            ' The 10 ms pause keeps this polling loop from spinning a core while it waits for
            ' NeedToRestart.
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Finishes one accept on the remote-terminal listener and begins the next one. If
    ''' GLOBAL_EXIT_INITIALIZED is set, the chain stops and the pending client is never ended.
    ''' </summary>
    Friend Sub MikroREMOTE_ReceiveCallback(ByVal ar As IAsyncResult)
        Try

            Try
                ' Throttle: with more than 10 terminals connected, a connection arriving within 1
                ' s of the previous one waits 1111 ms. Example: 12 terminals and a previous accept
                ' 0.4 s ago, so this callback sleeps. Because the next accept is not re-armed
                ' until after the sleep, further clients wait in the listen backlog.
                If ConnectedTerminals.Count > 10 Then
                    If (Now - LastConnectionTime).TotalSeconds < 1 Then
                        Threading.Thread.Sleep(1111)
                    End If
                End If
                LastConnectionTime = Now
            Catch ex As Exception
                ErrorToLog(ex)

            End Try

            Dim listen As TcpListener = ar.AsyncState

            Try

                ' Re-arming before EndAcceptTcpClient lets the next client be accepted while this
                ' one is being set up. A failure here is ignored silently, which ends the accept
                ' chain.
                If Not GLOBAL_EXIT_INITIALIZED Then
                    Dim scb As New AsyncCallback(AddressOf MikroREMOTE_ReceiveCallback)
                    listen.BeginAcceptTcpClient(scb, listen)
                End If

            Catch
            End Try


            Try
                If GLOBAL_EXIT_INITIALIZED Then Exit Sub

                Dim cl As TcpClient = listen.EndAcceptTcpClient(ar)
                Dim stream As NetworkStream = cl.GetStream()

                ' The terminal's ID is a random 14-character value built from the digits 0 to 9.
                ' Fourteen digits stay below Long.MaxValue, so the CLng conversion fits.
                Dim tript As New ConnectedTerminalInfo(cl, CLng(GetRandomString(14, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})))


                tript.ConnectTime = Now()

                ConnectedTerminals.Add(tript)

                ' A separate ServiceBG per terminal keeps its DSTterminal apart from this
                ' listener's instance. The new thread runs GoTCPTransport2 for that one client.
                Dim sbg As New ServiceBG

                sbg.DSTterminal = tript
                Dim T As New Thread(AddressOf sbg.GoTCPTransport2)
                T.Priority = ThreadPriority.AboveNormal
                T.Start()

                ' Past 100 terminals, at least five connections are dropped. First come all
                ' terminals with no ping for more than 299 s; if fewer than five are idle, the
                ' lowest-index entries not already chosen fill the gap. Example: 101 terminals
                ' with 2 idle adds the first 3 non-idle entries from index 0, so 5 are closed and
                ' removed. With 8 idle, all 8 go.
                If ConnectedTerminals.Count > 100 Then

                    Try

                        Dim IdleTs As New List(Of ConnectedTerminalInfo)
                        For i As Integer = 0 To ConnectedTerminals.Count - 1
                            Try
                                Dim TT As ConnectedTerminalInfo = ConnectedTerminals(i)
                                If (Now - TT.LastPingTime).TotalSeconds > 299 Then
                                    IdleTs.Add(TT)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                        Next

                        Dim llll As Integer = 0
                        ' The loop stops once five entries are chosen. The terminal added just
                        ' above sits at the end of the list, so it is reached only if every
                        ' earlier entry has been taken.
                        Do Until IdleTs.Count > 4
                            Dim TT As ConnectedTerminalInfo = ConnectedTerminals(llll)
                            If IdleTs.IndexOf(TT) < 0 Then IdleTs.Add(TT)
                            llll += 1
                        Loop

                        For i As Integer = 0 To IdleTs.Count - 1
                            Try
                                Dim DieTerminal As ConnectedTerminalInfo = IdleTs.Item(i)
                                ' Only a still-connected client is closed, but every chosen
                                ' terminal has its Tclient cleared and is removed, so dead entries
                                ' leave the list too.
                                If DieTerminal.Tclient.Connected Then
                                    DieTerminal.Tclient.GetStream().Close()
                                    DieTerminal.Tclient.Close()
                                End If
                                DieTerminal.Tclient = Nothing
                                ConnectedTerminals.Remove(DieTerminal)
                            Catch ex As Exception
                                ErrorToLog(ex, , True)
                            End Try
                        Next

                    Catch ex As Exception
                    End Try


                End If


            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a PHP_State to a fixed English message and sends it through MakePHPanswer with Path.
    ''' Not_found, Bad_ID, Bad_Path, Bad_Credentials, Other and Already_processed use the caller's
    ''' Msg as the text instead, and Permissoins inserts Msg into the template Strings(1125). The
    ''' last SendToPHP argument is True only for parse errors, a disabled API, an unknown cashier, a
    ''' wrong password and a denied IP. A state not listed sends nothing.
    ''' </summary>
    Public Sub SendPHPerror(ByVal PHPterminl As ConnectedPHPTerminalInfo, ByVal PS As PHP_State, ByVal Path As String, Optional ByVal Msg As String = "")
        Select Case PS
            Case PHP_State.JSON_parse_error
                SendToPHP(PHPterminl, MakePHPanswer("JSON parse error!", Path, PS), True)
            Case PHP_State.PHP_API_is_disabled
                SendToPHP(PHPterminl, MakePHPanswer("PHP API is disabled!", Path, PS), True)
            Case PHP_State.Cashier_not_found
                SendToPHP(PHPterminl, MakePHPanswer("Cashier not found!", Path, PS), True)

            Case PHP_State.Wrong_login_or_password
                SendToPHP(PHPterminl, MakePHPanswer("Wrong login or password!", Path, PS), True)

            Case PHP_State.Invalid_data
                SendToPHP(PHPterminl, MakePHPanswer("Invalid data!", Path, PS), False)

            Case PHP_State.Not_found
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.Bad_ID
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.Bad_Path
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.Bad_Credentials
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.Other
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.Already_processed
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)

            Case PHP_State.ReadonlyErr
                SendToPHP(PHPterminl, MakePHPanswer("This is readonly value!", Path, PS), False)

            Case PHP_State.Permissoins
                SendToPHP(PHPterminl, MakePHPanswer(String.Format(Strings(1125), Msg), Path, PS), False)

            Case PHP_State.Bad_Number
                SendToPHP(PHPterminl, MakePHPanswer("Bad number!", Path, PS), False)

            Case PHP_State.Bad_Date
                SendToPHP(PHPterminl, MakePHPanswer("Bad date!", Path, PS), False)

            Case PHP_State.Deny_ip_or_host
                SendToPHP(PHPterminl, MakePHPanswer("Access from " & Msg & " is denied", Path, PS), True)
        End Select
    End Sub

    ''' <summary>
    ''' Handles one PHP API client per accept. It reads a 4-byte little-endian length and then that
    ''' many encrypted bytes, decrypts them, parses the JSON and processes an auth request. Unlike
    ''' the remote callback, it re-arms the next accept without checking GLOBAL_EXIT_INITIALIZED.
    ''' </summary>
    Friend Sub PHP_API_ReceiveCallback(ByVal ar As IAsyncResult)
        Try

            If IsNothing(CrpPHP) Then
                CrpPHP = New Crypto(Convert.FromBase64String(MyParams.DB_Key), Convert.FromBase64String(MyParams.DB_IV))
            End If

            Dim listen As TcpListener = ar.AsyncState

            Try
                Dim scb As New AsyncCallback(AddressOf PHP_API_ReceiveCallback)
                listen.BeginAcceptTcpClient(scb, listen)
            Catch
            End Try


            Dim cl As TcpClient = Nothing
            Try
                cl = listen.EndAcceptTcpClient(ar)

                Dim PHPTi As New ConnectedPHPTerminalInfo(cl, CLng(GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})))
                Dim tReader As New BinaryReader(cl.GetStream())
                Dim msgLength As UInt32 = tReader.ReadUInt32()
                Dim msgBytes As Byte()
                Using msgBuffer As New MemoryStream()
                    Dim chunk As Byte() = New Byte(8191) {}
                    Dim remaining As Long = msgLength
                    ' Example: a prefix of 20000 is read as 8192, 8192 and 3616 bytes, or in
                    ' smaller pieces if Read returns less. If the stream ends early and Read
                    ' returns 0, the shorter buffer is decrypted as it is.
                    Do While remaining > 0
                        Dim got As Integer = tReader.Read(chunk, 0, CInt(Math.Min(remaining, CLng(chunk.Length))))
                        If got <= 0 Then Exit Do
                        msgBuffer.Write(chunk, 0, got)
                        remaining -= got
                    Loop
                    msgBytes = msgBuffer.ToArray()
                End Using

                msgBytes = CrpPHP.DecryptBinary2(msgBytes, PaddingMode.None)

                TrimZeros(msgBytes)
                Dim json As String = Enc.GetString(msgBytes)
                Dim MsgDicti As Dictionary(Of Object, Object)

                Try
                    ' The top-level JSON must be an object. Anything that fails to deserialize
                    ' into the dictionary gets JSON_parse_error, and the handler returns.
                    MsgDicti = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(json)
                Catch ex As Exception
                    SendPHPerror(PHPTi, PHP_State.JSON_parse_error, "")
                    Exit Sub
                End Try

                Dim AuthedCashier As CashierInfo = Nothing


                Dim TmpCashierName As String = ""
                Dim TmpCashierPass As String = ""

                ' Only an "auth" request is handled. A message without it, or any exception inside
                ' the auth block, falls through to NowCashierHere, gets Invalid_data, and then
                ' gets the empty send at finish.
                If MsgDicti.ContainsKey("auth") Then
                    ' This is the negation of the listener-start condition in GoConector, so auth
                    ' is refused whenever neither the PHP API nor the new user side is enabled.
                    If Not MyParams.UsePHPapi And (Not MyParams.UseUserSide Or Not MyParams.NewUserSide) Then
                        SendPHPerror(PHPTi, PHP_State.PHP_API_is_disabled, "")
                        Exit Sub
                    End If

                    Dim A As Object = MsgDicti("auth")
                    Try
                        TmpCashierName = A("login")
                        AuthedCashier = FindIndexCore.FindCashierIndexFromLogin(TmpCashierName)

                        ' A found cashier is accepted only if it has UseAPI_Engine, or if
                        ' NewUserSide is on and it is the configured UserSideCashier. Otherwise
                        ' the reply is Cashier_not_found, the same reply an unknown login gets.
                        If IsNothing(AuthedCashier) OrElse (Not AuthedCashier.UseAPI_Engine AndAlso (Not MyParams.NewUserSide Or (Not MyParams.UserSideCashier = AuthedCashier.GUID))) Then
                            SendPHPerror(PHPTi, PHP_State.Cashier_not_found, "")
                            Exit Sub
                        End If

                        ' The password field holds no plain password. The client sends a sign
                        ' value together with the SHA-1 hex of the stored password followed by
                        ' that sign, and the server recomputes it. Example: stored "abc" with sign
                        ' "42" hashes the UTF-8 bytes of "abc42". The comparison is exact, so the
                        ' hex letter case must match what GetHEHstringFromByteArray produces.
                        TmpCashierPass = A("password")
                        Dim Sign As String = A("sign")
                        Dim shaM As New System.Security.Cryptography.SHA1Managed()
                        Dim demo = GetHEHstringFromByteArray(shaM.ComputeHash(System.Text.Encoding.UTF8.GetBytes(AuthedCashier.CashierPassword & Sign)))
                        If demo <> TmpCashierPass Then
                            SendPHPerror(PHPTi, PHP_State.Wrong_login_or_password, "")

                            Exit Sub
                        End If

                        ' The host is the text before the first colon of the remote endpoint,
                        ' which fits the IPv4 "a.b.c.d:port" form.
                        Dim IP As String = cl.Client.RemoteEndPoint.ToString.Split(":")(0).Trim
                        'Проверяем по IP (хосты? не надо, ибо не обновляются)

                        If AuthedCashier.AvailableFrom.Length < 7 Then


                        Else
                            ' An AvailableFrom shorter than 7 characters means no restriction; 7
                            ' is the length of the shortest dotted IPv4 address, such as 1.1.1.1.
                            ' Otherwise GetIpList3 expands each comma-separated entry into
                            ' numbers, and the client's ConvertIPtoINT2 value must equal one of
                            ' them. Zero values are skipped, an empty expanded list lets everyone
                            ' through, and any exception denies access.
                            Dim iI As Long = ConvertIPtoINT2(IP)
                            Try
                                Dim WaitingList As New List(Of Long)
                                Dim All() As String = AuthedCashier.AvailableFrom.Split(",")

                                For Each ipx As String In All
                                    ipx = ipx.Trim
                                    Dim iipl As List(Of Long) = GetIpList3(ipx)
                                    WaitingList.AddRange(iipl)
                                Next

                                If WaitingList.Count = 0 Then
                                    Exit Try
                                End If

                                For Each je As Long In WaitingList
                                    If je = 0 Then Continue For

                                    If je = iI Then
                                        Exit Try
                                    End If
                                Next

                                SendPHPerror(PHPTi, PHP_State.Deny_ip_or_host, "", IP)

                                Exit Sub

                            Catch ex As Exception
                                ErrorToLog(ex)
                                SendPHPerror(PHPTi, PHP_State.Deny_ip_or_host, "", IP)
                                Exit Sub
                            End Try

                        End If

                        ' When enabled, a successful API logon is queued as a row in logons with
                        ' user_type 1 and the current UNIX time.
                        If MyParams.SaveChangeOnOfflineStatus Then
                            AddToSQLStack("INSERT INTO `logons` (`user_id`, `user_type`, `actiondate`, `ip`,`state`,`result`) VALUES (" & AuthedCashier.GUID & ",1," & DateToUNIXtime(Now) & ",'" & IP & "',1,1);", False, "-1", PaymentTypeID.BusinessRU, Nothing, False)
                        End If


                        ' Only after the granted reply is the client tagged with the cashier's
                        ' GUID and kept in ConnectedPHPTerminals. The failure exits above never
                        ' add it.
                        SendToPHP(PHPTi, MakePHPanswer("Access granted!", "", PHP_State.GoodAction), False)

                        If Not IsNothing(PHPTi) Then
                            PHPTi.ParentCashierGUID = AuthedCashier.GUID
                            ConnectedPHPTerminals.Add(PHPTi)
                        End If

                    Catch ex As Exception
                        GoTo NowCashierHere
                    End Try

                    ' Success skips the Invalid_data reply and goes straight to the closing empty
                    ' send with the flag True.
                    GoTo finish
                End If

NowCashierHere:
                SendPHPerror(PHPTi, PHP_State.Invalid_data, "")

finish:
                SendToPHP(PHPTi, "", True)
            Catch ex As Exception
                ErrorToLog(ex, , True)
                ' On any unexpected error, such as a failed read or decryption, the accepted
                ' client is closed rather than left open.
                If Not IsNothing(cl) Then
                    Try
                        cl.Close()
                    Catch
                    End Try
                End If
            End Try
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub


End Class
End Namespace
