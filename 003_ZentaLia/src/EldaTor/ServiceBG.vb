Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports EldaTor.Core_Base
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Class ServiceBG

    Friend CrpPHP As Crypto

#Region "Exchange"
    Private My_Hash As String
    Private FullStack As Boolean
    Friend LastConnectionTime As Date
    Friend VR As Boolean
    Private StartTime As Date
    Private LastCheckRecentlyUsers As Date
    Friend DSTterminal As Settings.ConnectedTerminalInfo
    Friend LastCheckInterfaces As Date
    Friend InterfacesList As String
    Friend LastRefLists As Date
    Private MAX_SEND_CHUNK As Integer
    Private LastRemoteFlush As Date
    Private Const CH1 As Char = ChrW(1)
    Private EditedUsersAfterReboot As Integer
    Friend NSlT As Date

    <STAThread()>
    Friend Sub GoConector()

        If NO_START_MIKROREMOTE_READER Then
            Return
        End If

        Try
            Try
                If Not IsNothing(SVC_States_Thread) Then SVC_States_Thread_Obj.BreakStatesThread = True
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            SVC_States_Thread_Obj = New Waiter_BG(Nothing, New String() {}, New Object() {})
            SVC_States_Thread_Obj.Parent = Me
            SVC_States_Thread =
            New Thread(AddressOf SVC_States_Thread_Obj.Go_ProcessUsersStates)
            Try : SVC_States_Thread.Name = "SVC_States_Thread" : Catch : End Try
            SVC_States_Thread.Priority = ThreadPriority.Highest
            SVC_States_Thread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

        Dim X As Boolean = False

        Dim tcpadres As New IPEndPoint(IPAddress.Parse("0.0.0.0"), MyParams.MikroREMOTE_Port)
        Dim tcpListener As New TcpListener(tcpadres)
        Dim X2 As Boolean = False

        Dim tcpadres2 As New IPEndPoint(IPAddress.Parse("0.0.0.0"), MyParams.PHP_API_Port)
        Dim tcpListener2 As New TcpListener(tcpadres2)
        Dim X3 As Boolean = False

        Do
            Try
                Try
                    If Not X2 Then
                        tcpListener.Start()
                        tcpListener.BeginAcceptTcpClient(
                        New AsyncCallback(AddressOf MikroREMOTE_ReceiveCallback), tcpListener)
                    End If
                    X2 = True
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                    Thread.Sleep(999)
                End Try

                Try
                    If (MyParams.UsePHPapi Or (MyParams.UseUserSide And MyParams.NewUserSide)) Then
                        If Not X3 Then
                            tcpListener2.Start()

                            tcpListener2.BeginAcceptTcpClient(
                            New AsyncCallback(AddressOf PHP_API_ReceiveCallback), tcpListener2)
                        End If
                        X3 = True
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                    Thread.Sleep(999)
                End Try


                If NeedToRestart Then
                    Try
                        tcpListener.Stop()
                    Catch
                    End Try

                    Try
                        tcpListener2.Stop()
                    Catch
                    End Try

                    NeedToRestart = False

                    Exit Do
                End If


            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
                Thread.Sleep(999)
            End Try

            Thread.Sleep(10)
        Loop
    End Sub

    Friend Sub MikroREMOTE_ReceiveCallback(ByVal ar As IAsyncResult)

        Try

            Try
                If ServiceBG_Core.ConnectedTerminals.Count > 10 Then
                    If (Now - LastConnectionTime).TotalSeconds < 1 Then
                        Thread.Sleep(1111)
                    End If
                End If

                LastConnectionTime = Now
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            Dim tcpListener As TcpListener = ar.AsyncState

            Try
                If Not GLOBAL_EXIT_INITIALIZED Then tcpListener.BeginAcceptTcpClient(
                                                    New AsyncCallback(AddressOf MikroREMOTE_ReceiveCallback), tcpListener)
            Catch

            End Try

            Try
                If GLOBAL_EXIT_INITIALIZED Then Exit Sub

                Dim tcpClient As TcpClient = tcpListener.EndAcceptTcpClient(ar)
                Dim DataStream As NetworkStream = tcpClient.GetStream()
                Dim terminal As Settings.ConnectedTerminalInfo =
                    New Settings.ConnectedTerminalInfo _
                    (tcpClient, GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))

                terminal.ConnectTime = Now
                ServiceBG_Core.ConnectedTerminals.Add(terminal)

                Dim BG As New ServiceBG() With {.DSTterminal = terminal}


                Dim T_transport As New Threading.Thread(AddressOf BG.GoTCPTransport2)
                Try
                    T_transport.Name = "Cashier_" & GetRandomString(8, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
                Catch : End Try

                T_transport.Priority = ThreadPriority.AboveNormal
                T_transport.Start()

                If ServiceBG_Core.ConnectedTerminals.Count > 100 Then
                    Try
                        Dim Li As New List(Of Settings.ConnectedTerminalInfo)
                        For N = 0 To ServiceBG_Core.ConnectedTerminals.Count - 1
                            Try
                                Dim T As Settings.ConnectedTerminalInfo = ServiceBG_Core.ConnectedTerminals(N)
                                If (Now - T.LastPingTime).TotalSeconds > 299 Then
                                    Li.Add(T)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next

                        Dim N2 As Integer = 0
                        Do While Li.Count < 5
                            Dim T As Settings.ConnectedTerminalInfo = ServiceBG_Core.ConnectedTerminals(N2)
                            Dim XX = Li.IndexOf(T)
                            If XX < 0 Then
                                Li.Add(T)
                            End If
                            N2 += 1
                        Loop

                        For N = 0 To Li.Count - 1
                            Try
                                Dim T As Settings.ConnectedTerminalInfo = Li(N)
                                If T.Tclient.Connected Then
                                    T.Tclient.GetStream.Close()
                                    T.Tclient.Close()
                                End If
                                T.Tclient = Nothing
                                ServiceBG_Core.ConnectedTerminals.Remove(T)

                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try
                        Next

                    Catch ex As Exception

                    End Try

                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub

    Private Shared Function ReadPrefixedBlock(R As System.IO.BinaryReader, Length As UInt32) As Byte()
        Using MS As New System.IO.MemoryStream()
            Dim Chunk(8191) As Byte
            Dim Remaining As Long = Length
            Do While Remaining > 0
                Dim Got As Integer = R.Read(Chunk, 0, CInt(Math.Min(Remaining, CLng(Chunk.Length))))
                If Got <= 0 Then Exit Do
                MS.Write(Chunk, 0, Got)
                Remaining -= Got
            Loop
            Return MS.ToArray()
        End Using
    End Function

    Public Sub SendPHPerror(PHPterminl As Settings.ConnectedPHPTerminalInfo, PS As PHP_State, Path As String, Optional Msg As String = "")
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
            Case PHP_State.Not_found, PHP_State.Bad_ID, PHP_State.Bad_Path, PHP_State.Bad_Credentials, PHP_State.Other, PHP_State.Already_processed
                SendToPHP(PHPterminl, MakePHPanswer(Msg, Path, PS), False)
            Case PHP_State.ReadonlyErr
                SendToPHP(PHPterminl, MakePHPanswer("This is readonly value!", Path, PS), False)
            Case PHP_State.Permissoins
                SendToPHP(PHPterminl, MakePHPanswer(String.Format(Core_Base.Strings(1125), Msg), Path, PS), False)
            Case PHP_State.Bad_Number
                SendToPHP(PHPterminl, MakePHPanswer("Bad number!", Path, PS), False)
            Case PHP_State.Bad_Date
                SendToPHP(PHPterminl, MakePHPanswer("Bad date!", Path, PS), False)
            Case PHP_State.Deny_ip_or_host
                SendToPHP(PHPterminl, MakePHPanswer("Access from " & Msg & " is denied", Path, PS), True)
        End Select
    End Sub

    Friend Sub PHP_API_ReceiveCallback(ByVal ar As IAsyncResult)

        Dim tcpListener As TcpListener = Nothing

        Try
            Try
                If IsNothing(CrpPHP) Then CrpPHP = New Crypto(
                            Convert.FromBase64String(MyParams.DB_Key), Convert.FromBase64String(MyParams.DB_IV))
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            Try
                If ServiceBG_Core.ConnectedPHPTerminals.Count > 100 Then
                    Thread.Sleep(150)
                ElseIf ServiceBG_Core.ConnectedPHPTerminals.Count > 50 Then
                    Thread.Sleep(15)
                ElseIf ServiceBG_Core.ConnectedPHPTerminals.Count > 30 Then
                    Thread.Sleep(5)
                ElseIf ServiceBG_Core.ConnectedPHPTerminals.Count > 10 Then
                    Thread.Sleep(1)
                End If

                tcpListener = ar.AsyncState
                Dim tcpClient As TcpClient = tcpListener.EndAcceptTcpClient(ar)

                Dim terminal As Settings.ConnectedPHPTerminalInfo =
                    New Settings.ConnectedPHPTerminalInfo _
                    (tcpClient, GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))

                Dim D1 As New System.IO.BinaryReader(tcpClient.GetStream())

                Dim N As UInt32 = D1.ReadUInt32
                Dim B As Byte() = ReadPrefixedBlock(D1, N)

                B = CrpPHP.DecryptBinary2(B, PaddingMode.None)
                TrimZeros(B)

                Dim js As String = Enc.GetString(B)
                Dim X As Dictionary(Of Object, Object)
                Try
                    X = JsonConvert.DeserializeObject(Of Dictionary(Of Object, Object))(js)
                Catch ex As Exception
                    SendPHPerror(terminal, PHP_State.JSON_parse_error, "", "")
                    GoTo BeginAC
                End Try

                Dim Cand As Settings.CashierInfo = Nothing
                Dim CandLogin As String = ""
                Dim CanPass As String = ""
                If X.ContainsKey("auth") Then
                    If (Not MyParams.UsePHPapi) And ((Not MyParams.UseUserSide) Or (Not MyParams.NewUserSide)) Then
                        SendPHPerror(terminal, PHP_State.PHP_API_is_disabled, "", "")
                        GoTo BeginAC
                    End If

                    Dim B2 As Object = X("auth")

                    Try

                        CandLogin = B2("login")
                        Cand = FindIndexCore.FindCashierIndexFromLogin(CandLogin)
                        If Not IsNothing(Cand) Then GoTo CashierFound
NoCashiersToLogin:
                        SendPHPerror(terminal, PHP_State.Cashier_not_found, "", "")
                        GoTo BeginAC
CashierFound:
                        If Not Cand.UseAPI_Engine Then
                            If (Not MyParams.NewUserSide) Or (MyParams.UserSideCashier <> Cand.GUID) Then GoTo NoCashiersToLogin
                        End If
                        CanPass = B2("password")

                        Dim CanSign As String = B2("sign")

                        Dim SHAM As New SHA1Managed()
                        Dim Vh As String = GetHEHstringFromByteArray _
                            (SHAM.ComputeHash(Encoding.UTF8.GetBytes(Cand.CashierPassword & CanSign)))


                        If Vh <> CanPass Then
                            SendPHPerror(terminal, PHP_State.Wrong_login_or_password, "", "")
                            GoTo BeginAC
                        Else
                            Dim RemoteIP As String = tcpClient.Client.RemoteEndPoint.ToString.Split(":")(0).Trim()

                            If Cand.AvailableFrom.Length < 7 Then
                                GoTo SendLogonIfOK
                            Else
                                Dim remoteIPAddress As Long = ConvertIPtoINT2(RemoteIP)
                                Dim AV As Boolean = False
                                Try
                                    Dim AvailableList As New List(Of Long)
                                    For Each AV2 In Cand.AvailableFrom.Split(","c)
                                        AV2 = AV2.Trim
                                        Dim L As List(Of Long) = GetIpList3(AV2)
                                        AvailableList.AddRange(L)
                                    Next
                                    If AvailableList.Count = 0 Then GoTo SendLogonIfOK
                                    For Each AV2 In AvailableList
                                        If AV2 = 0 Then Continue For
                                        If AV2 = remoteIPAddress Then GoTo SendLogonIfOK
                                    Next
                                    SendPHPerror(terminal, PHP_State.Deny_ip_or_host, "", RemoteIP)
                                    GoTo BeginAC
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If

SendLogonIfOK:
                            If MyParams.SaveChangeOnOfflineStatus Then
                                AddToSQLStack("INSERT INTO `logons` (`user_id`, `user_type`, `actiondate`, `ip`,`state`,`result`) VALUES (" _
                                              & Cand.GUID & ",1," & DateToUNIXtime(Now) & ",'" _
                                              & RemoteIP & "',1,1);", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If

                            SendToPHP(terminal, MakePHPanswer("Access granted!", "", PHP_State.GoodAction), False)

                            If terminal IsNot Nothing Then
                                terminal.ParentCashierGUID = Cand.GUID
                                ServiceBG_Core.ConnectedPHPTerminals.Add(terminal)
                            End If

                        End If

                    Catch ex As Exception
                        GoTo WrongCommand
                    End Try

                    GoTo CloseConnection
                End If

WrongCommand:

                SendPHPerror(terminal, PHP_State.Invalid_data, "", "")

CloseConnection:
                SendToPHP(terminal, "", True)

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try

BeginAC:
        Try
            tcpListener.BeginAcceptTcpClient(
                        New AsyncCallback(AddressOf PHP_API_ReceiveCallback), tcpListener)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Class

End Namespace
