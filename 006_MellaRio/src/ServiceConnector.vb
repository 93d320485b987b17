Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

''' <summary>
''' Client end of the service's terminal link (the server end is ServiceBG). A message is a verb
''' and its parameters joined by Chr(1) and ended by Chr(0). The hello and the server's ACCEPT go
''' as plain text; ACCEPT carries the key, the hello the IV, and from then on every message is
''' encrypted with Crypto and sent as base64. After ACCEPT the client sends LOGON with the login
''' and password; the server answers GOOD_LOGIN (then its lists) or BAD_LOGIN. Once a console's
''' logon is accepted the server reads its messages as frames (see WriteMessage). Replies that carry
''' the GUID of a command ("WAITER", "WAITER_BAD", ...) go to Waiters; every other verb is handed
''' to the Service_VERB method of HandlersType. This class holds no UI.
''' </summary>
Partial Friend Class ServiceConnector

    ''' <summary>
    ''' An answer to a command: Res is the whole message split on Chr(1), Res(0) the verb, Res(1)
    ''' the GUID and Res(2) onward the answer.
    ''' </summary>
    Partial Friend Class WaiterInfo
        Friend GUID As Long
        Friend Res As String()
        Friend Sub New(GUID As Long, Res As String())
            Me.GUID = GUID
            Me.Res = Res
        End Sub
    End Class

    Private Const CH1 As Char = ChrW(1)
    Private Const CH0 As Char = ChrW(0)
    Private Shared ReadOnly Enc As Encoding = Encoding.GetEncoding(1251)

    Friend ServerHost As String
    Friend ServerPort As Integer
    Friend Login As String
    Friend Password As String
    ''' <summary>
    ''' Fourth LOGON parameter: "API_Engine" for the API library, empty for the console.
    ''' </summary>
    Friend ConnectionType As String = ""
    ''' <summary>
    ''' The module whose Service_VERB(SBG, MyCommand) methods take the verbs the server pushes.
    ''' </summary>
    Friend HandlersType As Type

    Friend Tclient As TcpClient
    Friend Crp As Crypto
    Friend HandShake As Boolean
    Friend GoodLogin As Boolean
    ''' <summary>
    ''' Nothing while the login is pending; the refusing message (BAD_LOGIN, KICK, ...) once the
    ''' server refused or dropped the login.
    ''' </summary>
    Friend LoginResult As String()
    ''' <summary>
    ''' Version the server announced inside ACCEPT.
    ''' </summary>
    Friend ServerVersion As String = ""
    Friend Disposed As Boolean
    Friend LastPingTimeExt As Date = Now
    Private LastSendTime As Date = Now

    Friend CMD_Stack As New List(Of String)
    Friend CMD_Stack2 As New List(Of CMD_Stack_info)
    Friend Waiters As New List(Of WaiterInfo)
    ''' <summary>
    ''' GUIDs of commands that will get no answer (dropped with the connection).
    ''' </summary>
    Friend RecentlyRemovedWaiters As New List(Of Long)

    Private ClientBytes(15) As Byte
    Private ReadOnly Pending As New StringBuilder
    Private ConnectorThread As Thread

    Friend Sub New(Host As String, Port As Integer, Login As String, Password As String, HandlersType As Type)
        ServerHost = Host
        ServerPort = Port
        Me.Login = Login
        Me.Password = Password
        Me.HandlersType = HandlersType
    End Sub

    ''' <summary>
    ''' Errors of the link go here; the program that holds the connector writes them to its log.
    ''' </summary>
    Partial Private Sub LogError(ex As Exception)
    End Sub

    ''' <summary>
    ''' Opens the socket (waiting at most TimeoutMs), sends the hello and starts the thread that
    ''' reads, dispatches and sends the stacks. Throws when the server cannot be reached.
    ''' </summary>
    Friend Sub Connect(Optional TimeoutMs As Integer = 10000)
        HandShake = False
        GoodLogin = False
        LoginResult = Nothing
        Pending.Clear()
        Tclient = New TcpClient
        Dim ar = Tclient.BeginConnect(ServerHost, ServerPort, Nothing, Nothing)
        If Not ar.AsyncWaitHandle.WaitOne(TimeoutMs) Then
            Tclient.Close()
            Throw New TimeoutException(ServerHost & ":" & ServerPort)
        End If
        Tclient.EndConnect(ar)
        ' The hello carries the sixteen bytes the server builds the IV from. Bytes 5, 8 and 15 go
        ' multiplied by 2, 3 and 4, as the server divides them back.
        Using Rng As Security.Cryptography.RandomNumberGenerator = Security.Cryptography.RandomNumberGenerator.Create()
            Rng.GetBytes(ClientBytes)
        End Using
        ClientBytes(5) = ClientBytes(5) Mod 127
        ClientBytes(8) = ClientBytes(8) Mod 85
        ClientBytes(15) = ClientBytes(15) Mod 63
        Dim SB As New StringBuilder("HELLO" & CH1)
        For i = 0 To 15
            Select Case i
                Case 5 : SB.Append(CInt(ClientBytes(i)) * 2 & CH1)
                Case 8 : SB.Append(CInt(ClientBytes(i)) * 3 & CH1)
                Case 15 : SB.Append(CInt(ClientBytes(i)) * 4 & CH1)
                Case Else : SB.Append(ClientBytes(i) & CH1)
            End Select
        Next
        WriteRaw(SB.ToString & CH0)
        ConnectorThread = New Thread(AddressOf Go) With {.IsBackground = True, .Name = "ServiceConnector"}
        ConnectorThread.Start()
    End Sub

    ''' <summary>
    ''' Queues a command; Params, when given, follow it joined by Chr(1).
    ''' </summary>
    Friend Sub Send(Cmd As String, Optional Params As String() = Nothing)
        If Not IsNothing(Params) AndAlso Params.Length > 0 Then Cmd &= CH1 & Join(Params, CH1)
        SyncLock CMD_Stack
            CMD_Stack.Add(Cmd)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Closes the link. Commands still queued with a GUID are marked as never answered.
    ''' </summary>
    Friend Sub Close()
        Try
            If Not IsNothing(Tclient) Then Tclient.Close()
        Catch ex As Exception
            LogError(ex)
        End Try
        HandShake = False
        SyncLock CMD_Stack2
            SyncLock RecentlyRemovedWaiters
                For Each c In CMD_Stack2
                    RecentlyRemovedWaiters.Add(c.GUID)
                Next
            End SyncLock
            CMD_Stack2.Clear()
        End SyncLock
    End Sub

    Private Sub Go()
        Do Until Disposed
            Try
                If IsNothing(Tclient) OrElse Not Tclient.Connected Then Exit Do
                Dim Worked As Boolean = False
                If GoodLogin Then Worked = ProcessStack()
                If ReadAndDispatch() Then Worked = True
                ' An idle link sends PING every 30 seconds so the server keeps it.
                If GoodLogin And (Now - LastSendTime).TotalSeconds > 30 Then WriteMessage("PING")
                If Not Worked Then Thread.Sleep(5)
            Catch ex As Exception
                LogError(ex)
                Exit Do
            End Try
        Loop
        Close()
        If IsNothing(LoginResult) And Not GoodLogin Then LoginResult = {"DISCONNECTED"}
        GoodLogin = False
    End Sub

    ''' <summary>
    ''' Sends every queued command, the GUID-keyed ones first. Returns True when anything was sent.
    ''' </summary>
    Private Function ProcessStack() As Boolean
        Dim Sent As Boolean = False
        Do
            Dim C As CMD_Stack_info = Nothing
            SyncLock CMD_Stack2
                If CMD_Stack2.Count > 0 Then C = CMD_Stack2(0) : CMD_Stack2.RemoveAt(0)
            End SyncLock
            If IsNothing(C) Then Exit Do
            If Not IsNothing(C.CMD) Then WriteMessage(C.CMD)
            Sent = True
        Loop
        Do
            Dim C As String = Nothing
            SyncLock CMD_Stack
                If CMD_Stack.Count > 0 Then C = CMD_Stack(0) : CMD_Stack.RemoveAt(0)
            End SyncLock
            If IsNothing(C) Then Exit Do
            WriteMessage(C)
            Sent = True
        Loop
        Return Sent
    End Function

    Private Sub WriteRaw(Text As String)
        WriteBytes(Enc.GetBytes(Text))
    End Sub

    Private Sub WriteBytes(B As Byte())
        Dim NS = Tclient.GetStream()
        NS.Write(B, 0, B.Length)
        NS.Flush()
        LastSendTime = Now
    End Sub

    ''' <summary>
    ''' Encrypts one command. Until the logon is accepted it goes as base64 ended by Chr(0). After
    ''' GOOD_LOGIN the server reads a console (any connection but the API library's) frame by
    ''' frame: the length of the encrypted bytes as a 4-byte Int32, then those bytes.
    ''' </summary>
    Private Sub WriteMessage(Cmd As String)
        Cmd = Cmd.TrimEnd(CH0)
        If Cmd.Length = 0 Then Return
        Dim B = Crp.EncryptBinary4(Cmd)
        If GoodLogin AndAlso ConnectionType <> "API_Engine" Then
            Dim Frame(B.Length + 3) As Byte
            BitConverter.GetBytes(B.Length).CopyTo(Frame, 0)
            B.CopyTo(Frame, 4)
            WriteBytes(Frame)
        Else
            WriteRaw(Convert.ToBase64String(B) & CH0)
        End If
    End Sub

    ''' <summary>
    ''' Reads what has arrived and handles each complete message. A message cut by the read stays
    ''' in Pending until its Chr(0) comes. Returns True when anything was read.
    ''' </summary>
    Private Function ReadAndDispatch() As Boolean
        Dim NS = Tclient.GetStream()
        If Not NS.DataAvailable Then Return False
        Dim Buf(65535) As Byte
        Dim N = NS.Read(Buf, 0, Buf.Length)
        If N <= 0 Then Tclient.Close() : Return False
        Pending.Append(Enc.GetString(Buf, 0, N))
        Dim All = Pending.ToString
        Dim LastEnd = All.LastIndexOf(CH0)
        If LastEnd < 0 Then Return True
        Pending.Clear()
        Pending.Append(All.Substring(LastEnd + 1))
        For Each Msg In All.Substring(0, LastEnd).Split(CH0)
            If Msg.Length > 0 Then
                Try
                    ProcessMessage(Msg)
                Catch ex As Exception
                    LogError(ex)
                End Try
            End If
        Next
        Return True
    End Function

    Friend Sub ProcessMessage(Msg As String)
        If HandShake Then Msg = Crp.DecryptBinary(New MemoryStream(Convert.FromBase64String(Msg)))
        If Msg.Length = 0 Then Return
        Dim Parts = Msg.Split(CH1)
        Dim Verb = Parts(0)
        Select Case Verb
            Case "ACCEPT"
                If Not HandShake And Parts.Length >= 18 Then AcceptKey(Parts)
            Case "GOOD_LOGIN"
                GoodLogin = True
            Case "BAD_LOGIN", "BAD_LOGON_IP", "BAD_TIME_TO_CONNECT", "KICK"
                LoginResult = Parts
                GoodLogin = False
                Tclient.Close()
            Case "PING"
                LastPingTimeExt = Now
            Case Else
                If Verb.StartsWith("WAITER") AndAlso Parts.Length > 1 AndAlso IsNumeric(Parts(1)) Then
                    SyncLock Waiters
                        Waiters.Add(New WaiterInfo(CLng(Parts(1)), Parts))
                    End SyncLock
                Else
                    Dispatch(Verb, Parts)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the session key from ACCEPT: Parts(1..16) are the server's bytes (2, 6 and 11 sent
    ''' multiplied by 2, 3 and 4), Parts(17) its version encrypted with the new key. Then logs on.
    ''' </summary>
    Private Sub AcceptKey(Parts As String())
        Dim T(15) As Byte
        For i = 0 To 15
            Dim V = CInt(Parts(i + 1))
            Select Case i
                Case 2 : V \= 2
                Case 6 : V \= 3
                Case 11 : V \= 4
            End Select
            T(i) = CByte(V)
        Next
        Dim C = ClientBytes
        Dim Key As Byte() = {T(7), T(4), T(11), T(3), T(0), T(14), T(9), T(8), T(2), T(1), T(13), T(5), T(15), T(6), T(12), T(10)}
        Dim IV As Byte() = {C(5), C(12), C(6), C(8), C(4), C(13), C(15), C(1), C(3), C(11), C(0), C(10), C(14), C(2), C(7), C(9)}
        Crp = New Crypto(Key, IV)
        If Parts(17).Length > 0 Then
            Dim Ver = Crp.DecryptBinary(New MemoryStream(Convert.FromBase64String(Parts(17)))).Split(CH1)
            If Ver.Length > 1 AndAlso Ver(0) = "MY_VER" Then ServerVersion = Ver(1) : TakeServerVersion()
        End If
        HandShake = True
        WriteMessage("LOGON" & CH1 & Login & CH1 & Password & If(ConnectionType.Length > 0, CH1 & ConnectionType, ""))
    End Sub

    ''' <summary>
    ''' The program that holds the connector takes the server's version (ServerVersion) here.
    ''' </summary>
    Partial Private Sub TakeServerVersion()
    End Sub

    ''' <summary>
    ''' The program that holds the connector may keep a message (the console keeps the settings
    ''' the server sends, for its settings dialogs) before it goes to its handler.
    ''' </summary>
    Partial Private Sub KeepParams(Verb As String, Parts As String())
    End Sub

    ''' <summary>
    ''' Calls HandlersType's Service_VERB(Me, Parts); a verb without a handler is skipped.
    ''' </summary>
    Private Sub Dispatch(Verb As String, Parts As String())
        KeepParams(Verb, Parts)
        If IsNothing(HandlersType) Then Return
        Dim M = HandlersType.GetMethod("Service_" & Verb, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        If IsNothing(M) Then Return
        M.Invoke(Nothing, New Object() {Me, Parts})
    End Sub

End Class
