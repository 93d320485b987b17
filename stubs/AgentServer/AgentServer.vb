' Stands in for the agent side of the billing server (003_ZentaLia: AgentBG on TCP 7401, UPD_Repeater on UDP 7402)
' on this machine. It speaks the same protocol: NUL-ended cp1251 messages, fields split by Chr(1) and "||";
' CRYPTO_LOGIN -> ACCEPT opens a session, after which each message is Base64 of Crypto.Encrypt. Subscribers, cards
' and waiting messages come from a data file (agents.txt); help requests are written to tickets.txt beside it.
' Texts of the server's string table are sent as placeholders naming their index, e.g. "Strings(810)".
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module AgentServerStart
    ''' <summary>AgentServer.exe [data file] [listen address]; defaults: agents.txt beside the program, 127.0.0.1.</summary>
    Sub Main(ByVal args() As String)
        Dim DataFile As String = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "agents.txt"))
        Dim Address As String = If(args.Length > 1, args(1), "127.0.0.1")
        Dim Server As New AgentServer(DataFile, Address)
        AddHandler Server.Logged, Sub(Line As String) Console.WriteLine(Line)
        Server.Start()
        Console.WriteLine("agent server on " & Address & ":" & AgentServer.AgentPort & " (UDP " & AgentServer.DiscoveryPort & "), data " & DataFile)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Public Class AgentServer
    Public Const AgentPort As Integer = 7401
    Public Const DiscoveryPort As Integer = 7402
    Const CH1 As Char = Chr(1)

    Public Class Subscriber
        Public Login, Password, PaidUntil, PPPType, PPPServer, PPPEntry As String
        Public Money, TurboCost, PromiseCost As Decimal
        Public TurboOn, PromiseOn As Boolean
        Public Waiting As New List(Of String)
    End Class

    Public Class Card
        Public Login, Password, Activator As String
        Public Value As Decimal
    End Class

    Public ReadOnly Subscribers As New List(Of Subscriber)
    Public ReadOnly Cards As New List(Of Card)
    Public AnnouncedIP As String = "127.0.0.1"
    Public SiteURL As String = ""
    Public CurrencyName As String = ""
    Public ReadOnly TicketsFile As String
    Public Event Logged(ByVal Line As String)

    Private ReadOnly ListenAddress As IPAddress
    Private Listener As TcpListener
    Private UDP As UdpClient
    Private Stopping As Boolean

    Public Sub New(ByVal DataFile As String, ByVal Address As String)
        ListenAddress = IPAddress.Parse(Address)
        TicketsFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(DataFile)), "tickets.txt")
        For Each Line As String In File.ReadAllLines(DataFile)
            If Line.Trim.Length = 0 OrElse Line.StartsWith("#") Then Continue For
            Dim F() As String = Line.Split("|"c)
            Select Case F(0)
                Case "server"
                    AnnouncedIP = F(1) : SiteURL = F(2) : CurrencyName = F(3)
                Case "user"
                    Subscribers.Add(New Subscriber With {.Login = F(1), .Password = F(2), .Money = Num(F(3)), .PaidUntil = F(4),
                                    .TurboCost = Num(F(5)), .PromiseCost = Num(F(6)), .PPPType = F(7), .PPPServer = F(8), .PPPEntry = F(9)})
                Case "card"
                    Cards.Add(New Card With {.Login = F(1), .Password = F(2), .Value = Num(F(3)), .Activator = ""})
                Case "msg"
                    FindSubscriber(F(1)).Waiting.Add("msg" & CH1 & F(2))
                Case "rtf"
                    FindSubscriber(F(1)).Waiting.Add("RTFMSG" & CH1 & String.Join("|", F, 2, F.Length - 2))
            End Select
        Next
    End Sub

    Private Shared Function Num(ByVal Text As String) As Decimal
        Return Decimal.Parse(Text, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function FindSubscriber(ByVal Login As String) As Subscriber
        Return Subscribers.Find(Function(S) S.Login = Login)
    End Function

    Public Sub Start()
        Listener = New TcpListener(ListenAddress, AgentPort)
        Listener.Start()
        Dim Accepting As New Thread(AddressOf AcceptAgents) With {.IsBackground = True}
        Accepting.Start()
        UDP = New UdpClient()
        UDP.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        UDP.Client.Bind(New IPEndPoint(ListenAddress, DiscoveryPort))
        UDP.EnableBroadcast = True
        Dim Answering As New Thread(AddressOf AnswerDiscovery) With {.IsBackground = True}
        Answering.Start()
    End Sub

    Public Sub [Stop]()
        Stopping = True
        Listener.Stop()
        UDP.Close()
    End Sub

    Private Sub Log(ByVal Line As String)
        RaiseEvent Logged(Now.ToString("HH:mm:ss") & " " & Line)
    End Sub

    ' ---- UDP 7402: "MikroAgent_GET_INTERFACES" is answered by broadcast with "MikroWELCOME=" and the announced address.
    Private Sub AnswerDiscovery()
        Dim Crp As New Crypto(New Byte(15) {}, New Byte(15) {})
        Do Until Stopping
            Try
                Dim From As New IPEndPoint(IPAddress.Any, 0)
                Dim Received As String = Text.Encoding.ASCII.GetString(UDP.Receive(From))
                If Received <> "MikroAgent_GET_INTERFACES" Then Continue Do
                Log("discovery asked by " & From.Address.ToString)
                Dim Welcome() As Byte = Text.Encoding.GetEncoding(1251).GetBytes("MikroWELCOME=" & Crp.Encrypt(AnnouncedIP, False) & Chr(0))
                UDP.Send(Welcome, Welcome.Length, New IPEndPoint(BroadcastOf(From.Address), DiscoveryPort))
            Catch ex As Exception
                If Not Stopping Then Log("UDP: " & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>The broadcast address of the local network the question came from.</summary>
    Private Shared Function BroadcastOf(ByVal Address As IPAddress) As IPAddress
        For Each _interface In NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            For Each ipInfo In _interface.GetIPProperties.UnicastAddresses
                If ipInfo.Address.AddressFamily <> AddressFamily.InterNetwork OrElse IsNothing(ipInfo.IPv4Mask) Then Continue For
                Dim Own() As Byte = ipInfo.Address.GetAddressBytes(), Mask() As Byte = ipInfo.IPv4Mask.GetAddressBytes(), Asker() As Byte = Address.GetAddressBytes()
                Dim Same As Boolean = True
                For i As Integer = 0 To 3
                    If (Own(i) And Mask(i)) <> (Asker(i) And Mask(i)) Then Same = False
                    Own(i) = Own(i) Or (Mask(i) Xor &HFF)
                Next
                If Same Then Return New IPAddress(Own)
            Next
        Next
        Return IPAddress.Broadcast
    End Function

    ' ---- TCP 7401: one thread per agent.
    Private Sub AcceptAgents()
        Do Until Stopping
            Try
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                Dim Session As New AgentSession(Me, Client)
                Dim Reading As New Thread(AddressOf Session.Run) With {.IsBackground = True}
                Reading.Start()
            Catch ex As Exception
                If Not Stopping Then Log("TCP: " & ex.Message)
            End Try
        Loop
    End Sub

    Private Class AgentSession
        ReadOnly Server As AgentServer
        ReadOnly Client As TcpClient
        ReadOnly Stream As NetworkStream
        Dim Crp As Crypto
        Dim Usr As Subscriber

        Sub New(ByVal Server_ As AgentServer, ByVal Client_ As TcpClient)
            Server = Server_ : Client = Client_ : Stream = Client.GetStream()
        End Sub

        Sub Run()
            Dim Pending As New List(Of Byte)
            Dim Buf(8191) As Byte
            Try
                Do
                    Dim Count As Integer = Stream.Read(Buf, 0, Buf.Length)
                    If Count <= 0 Then Exit Do
                    For i As Integer = 0 To Count - 1
                        If Buf(i) = 0 Then
                            Dim Msg As String = Text.Encoding.GetEncoding(1251).GetString(Pending.ToArray)
                            Pending.Clear()
                            If Not IsNothing(Crp) Then Msg = Crp.Decrypt(Text.Encoding.GetEncoding(1251).GetString(Convert.FromBase64String(Msg)), True)
                            If Not IsNothing(Msg) AndAlso Msg.Length > 2 Then Process(Msg)
                        Else
                            Pending.Add(Buf(i))
                        End If
                    Next
                Loop
            Catch ex As Exception
                Server.Log("agent " & If(IsNothing(Usr), "?", Usr.Login) & ": " & ex.Message)
            End Try
            Client.Close()
        End Sub

        Sub Send(ByVal Msg As String)
            Dim Text As String = If(IsNothing(Crp), Msg, If(Msg.Length = 0, "", Convert.ToBase64String(System.Text.Encoding.GetEncoding(1251).GetBytes(Crp.Encrypt(Msg, True)))))
            Dim Bytes() As Byte = System.Text.Encoding.GetEncoding(1251).GetBytes(Text & Chr(0))
            SyncLock Stream
                Stream.Write(Bytes, 0, Bytes.Length)
            End SyncLock
        End Sub

        Sub Process(ByVal Msg As String)
            Dim Cmd() As String = Msg.Split(CH1)
            Dim Parameters() As String = If(Cmd.Length > 1, Split(Cmd(1), "||"), {""})
            If Cmd(0) <> "CRYPTO_LOGIN" And Cmd(0) <> "login" Then Server.Log("<- " & If(IsNothing(Usr), "?", Usr.Login) & ": " & Cmd(0) & If(Cmd.Length > 1, " " & Cmd(1), ""))
            SyncLock Server
                Select Case Cmd(0)
                    Case "CRYPTO_LOGIN"
                        If Cmd.Length < 18 Then Exit Select
                        Dim KEYBUF(15) As Byte
                        Dim Limits() As Integer = {255, 255, 255, 255, 127, 255, 255, 85, 255, 255, 255, 255, 255, 255, 63, 255}
                        Using Rng As New System.Security.Cryptography.RNGCryptoServiceProvider
                            Rng.GetBytes(KEYBUF)
                        End Using
                        For i As Integer = 0 To 15
                            KEYBUF(i) = KEYBUF(i) Mod Limits(i)
                        Next
                        Cmd(13) = CInt(Cmd(13)) \ 2
                        Cmd(10) = CInt(Cmd(10)) \ 3
                        Cmd(7) = CInt(Cmd(7)) \ 4
                        Dim Key() As Byte = {KEYBUF(7), KEYBUF(10), KEYBUF(11), KEYBUF(3), KEYBUF(0), KEYBUF(14), KEYBUF(9), KEYBUF(8),
                                             KEYBUF(2), KEYBUF(1), KEYBUF(13), KEYBUF(5), KEYBUF(15), KEYBUF(6), KEYBUF(12), KEYBUF(4)}
                        Dim IV() As Byte = {CByte(Cmd(6)), CByte(Cmd(13)), CByte(Cmd(7)), CByte(Cmd(15)), CByte(Cmd(5)), CByte(Cmd(14)), CByte(Cmd(16)), CByte(Cmd(2)),
                                            CByte(Cmd(4)), CByte(Cmd(12)), CByte(Cmd(1)), CByte(Cmd(11)), CByte(Cmd(9)), CByte(Cmd(3)), CByte(Cmd(8)), CByte(Cmd(10))}
                        Dim Reply As New Text.StringBuilder("ACCEPT" & CH1)
                        For i As Integer = 0 To 15
                            Reply.Append(CInt(KEYBUF(i)) * If(i = 4, 2, If(i = 7, 3, If(i = 14, 4, 1))) & CH1)
                        Next
                        Send(Reply.ToString)
                        Crp = New Crypto(Key, IV)

                    Case "login"
                        Usr = Server.Subscribers.Find(Function(S) GenerateMD5(S.Login) = Parameters(0) And GenerateMD5(S.Password) = Parameters(1))
                        Send(If(IsNothing(Usr), "badlogin", "goodlogin"))
                        Server.Log("login " & If(IsNothing(Usr), "refused", Usr.Login))
                        Send(Server.BallanceCommand(Usr))
                        If Not IsNothing(Usr) AndAlso Usr.PPPType.Length > 0 AndAlso Usr.PPPEntry.Length > 1 Then
                            Send("pppcfg" & CH1 & Usr.PPPServer & "||" & If(Usr.PPPType = "any", "pptp", Usr.PPPType) & "||" & Usr.PPPEntry)
                        End If

                    Case "ping"
                        If IsNothing(Usr) Then Exit Select
                        For Each Waiting As String In Usr.Waiting
                            Send(Waiting)
                        Next
                        Usr.Waiting.Clear()
                        Send(Server.BallanceCommand(Usr))

                    Case "card"
                        Dim Found As Card = Server.Cards.Find(Function(C) C.Login = Parameters(0) And C.Password = Parameters(1) And C.Activator = "")
                        If IsNothing(Found) Then
                            Send("alert" & CH1 & "Strings(809)" & CH1 & "False")
                        ElseIf IsNothing(Usr) Then
                            Client.Close()
                        Else
                            Usr.Money += Found.Value
                            Found.Activator = Usr.Login
                            Send(Server.BallanceCommand(Usr))
                            Send("msg" & CH1 & "Strings(810)")
                        End If

                    Case "start_turbo", "start_promisepay", "i_need_help"
                        If IsNothing(Usr) Then
                            Client.Close()
                        ElseIf Cmd(0) = "start_turbo" And Usr.TurboCost > 0 And Not Usr.TurboOn Then
                            Usr.Money -= Usr.TurboCost : Usr.TurboOn = True
                            Send(Server.BallanceCommand(Usr))
                        ElseIf Cmd(0) = "start_promisepay" And Usr.PromiseCost > 0 And Not Usr.PromiseOn Then
                            Usr.Money -= Usr.PromiseCost : Usr.PromiseOn = True
                            Send(Server.BallanceCommand(Usr))
                        ElseIf Cmd(0) = "i_need_help" Then
                            Send(Server.BallanceCommand(Usr))
                            Send("alert" & CH1 & "Strings(1042)")
                            File.AppendAllText(Server.TicketsFile, Now.ToString("s") & "|" & Usr.Login & "|" & Parameters(0).Replace(Chr(34), "") & Environment.NewLine)
                        End If
                End Select
            End SyncLock
        End Sub
    End Class

    ''' <summary>"ballance": money||paid until||currency||days left||date mode||promise offered||turbo offered||promise cost||turbo cost||days left||cabinet URL.</summary>
    Friend Function BallanceCommand(ByVal Usr As Subscriber) As String
        If IsNothing(Usr) Then Return ""
        Dim DaysLeft As Long = 0
        If IsDate(Usr.PaidUntil) Then DaysLeft = Math.Max(0, (CDate(Usr.PaidUntil) - Today).Days)
        Dim DaysToStop As String = If(DaysLeft > 0, "Strings(793): " & Usr.PaidUntil, "")
        Return "ballance" & CH1 & Usr.Money.ToString(Globalization.CultureInfo.CurrentCulture) & "||" & DaysToStop & "||" & CurrencyName & "||" & DaysLeft & " Strings(322)" & "||False||" &
            (Usr.PromiseCost > 0 And Not Usr.PromiseOn) & "||" & (Usr.TurboCost > 0 And Not Usr.TurboOn) & "||" & Usr.PromiseCost & "||" & Usr.TurboCost & "||" & DaysLeft & "||" & SiteURL
    End Function

    ''' <summary>MD5 of the UTF-16 text, Base64: the form the agent sends its login and password in.</summary>
    Friend Shared Function GenerateMD5(ByVal SourceText As String) As String
        Using Md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
            Return Convert.ToBase64String(Md5.ComputeHash(New Text.UnicodeEncoding().GetBytes(SourceText)))
        End Using
    End Function
End Class
