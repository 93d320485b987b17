Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit
Imports ZentaLia

''' <summary>
''' The server's command dispatch (ServiceBG.ProcessCommand / ProcessCommand2 and Waiter_BG) as a
''' terminal drives it, and the licence device engine.
''' </summary>
<Collection("Core state")>
Public Class DispatcherTests

    Private Const CH1 As Char = ChrW(1)

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    ''' <summary>
    ''' A terminal that has logged on as cashier GUID, with no socket: what is sent to it stays in
    ''' its CMD_Stack.
    ''' </summary>
    Private Shared Function LoggedOnTerminal(GUID As Long, ConnectionType As Settings.ConnectedTerminalInfo.ConnectionTypeInfo) As Settings.ConnectedTerminalInfo
        SyncLock Core.MyParams.CashiersList
            If Not Core.MyParams.CashiersList.Exists(Function(C) C.GUID = GUID) Then
                Core.MyParams.CashiersList.Add(New Settings.CashierInfo("cashier" & GUID, "pass", "", New List(Of String), "", GUID, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
            End If
        End SyncLock
        Return New Settings.ConnectedTerminalInfo(Nothing, GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = GUID, .ConnectionType = ConnectionType}
    End Function

    Private Shared Function Queued(T As Settings.ConnectedTerminalInfo) As List(Of String)
        SyncLock T.CMD_Stack
            Return T.CMD_Stack.Where(Function(C) Not IsNothing(C) AndAlso Not IsNothing(C.CMD)).Select(Function(C) C.CMD).ToList
        End SyncLock
    End Function

    Private Shared Function WaitQueued(T As Settings.ConnectedTerminalInfo, Start As String, Seconds As Integer) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do
            If Queued(T).Exists(Function(C) C.StartsWith(Start)) Then Return True
            Thread.Sleep(20)
        Loop While Now < Till
        Return False
    End Function

    ''' <summary>
    ''' Reads one plain message (up to its Chr(0)) from the socket, waiting at most 5 seconds.
    ''' </summary>
    Private Shared Function ReadMessage(Client As TcpClient) As String
        Client.ReceiveTimeout = 5000
        Dim NS = Client.GetStream
        Dim Bytes As New List(Of Byte)
        Do
            Dim B = NS.ReadByte()
            If B <= 0 Then Exit Do
            Bytes.Add(CByte(B))
        Loop
        Return Encoding.GetEncoding(1251).GetString(Bytes.ToArray)
    End Function

    <Fact>
    Public Sub ConsoleHandshakeAndEncryptedLogonReachTheirHandlers()
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Using Client As New TcpClient
            Client.Connect(IPAddress.Loopback, CType(L.LocalEndpoint, IPEndPoint).Port)
            Using ServerSide = L.AcceptTcpClient()
                L.Stop()
                Dim T As New Settings.ConnectedTerminalInfo(ServerSide, 11)
                Dim SBG As New ServiceBG

                ' The hello carries the sixteen bytes of the IV; bytes 5, 8 and 15 go multiplied
                ' by 2, 3 and 4.
                Dim C(15) As Byte
                For i = 0 To 15
                    C(i) = CByte((i * 7 + 3) Mod 60)
                Next
                Dim Hello As New StringBuilder("HELLO" & CH1)
                For i = 0 To 15
                    Hello.Append(CInt(C(i)) * If(i = 5, 2, If(i = 8, 3, If(i = 15, 4, 1))) & CH1)
                Next
                SBG.ProcessCommand(T, {Hello.ToString, ""})
                Assert.True(T.HandShake)

                ' ACCEPT: the server's sixteen key bytes (2, 6 and 11 multiplied by 2, 3 and 4)
                ' and its version encrypted with the new key.
                Dim Parts = ReadMessage(Client).Split(CH1)
                Assert.Equal("ACCEPT", Parts(0))
                Dim S(15) As Byte
                For i = 0 To 15
                    S(i) = CByte(CInt(Parts(i + 1)) \ If(i = 2, 2, If(i = 6, 3, If(i = 11, 4, 1))))
                Next
                ' The program's Crypto class through reflection: another Crypto is visible to this project too.
                Dim CrpType As Type = GetType(ServiceBG).Assembly.GetType("Crypto")
                Dim Crp As Object = Activator.CreateInstance(CrpType, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, New Object() {New Byte() {S(7), S(4), S(11), S(3), S(0), S(14), S(9), S(8), S(2), S(1), S(13), S(5), S(15), S(6), S(12), S(10)},
                                      New Byte() {C(5), C(12), C(6), C(8), C(4), C(13), C(15), C(1), C(3), C(11), C(0), C(10), C(14), C(2), C(7), C(9)}}, Nothing)
                ' The method of that name taking Arg, its optional parameters left at their defaults.
                Dim CrpCall = Function(Name As String, Arg As Object)
                                  Dim M = CrpType.GetMethods(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).First(Function(X) X.Name = Name AndAlso X.GetParameters()(0).ParameterType.IsInstanceOfType(Arg) AndAlso X.GetParameters().Skip(1).All(Function(P) P.IsOptional))
                                  Return M.Invoke(Crp, M.GetParameters().Select(Function(P, i) If(i = 0, Arg, P.DefaultValue)).ToArray)
                              End Function
                Dim Ver = CrpCall("DecryptBinary", New MemoryStream(Convert.FromBase64String(Parts(17))))
                Assert.StartsWith("MY_VER" & CH1 & "1869", Ver)

                ' LOGON of an unknown cashier, encrypted as a console sends it, is refused.
                SBG.ProcessCommand(T, {Convert.ToBase64String(CrpCall("EncryptBinary4", "LOGON" & CH1 & "nobody" & CH1 & "x")), ""})
                Assert.Contains("BAD_LOGIN" & CH1 & "-1", Queued(T))
                Assert.False(T.GoodLogin)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub VerbsGoToWaiterThreadsOrAreRefused()
        Dim SBG As New ServiceBG

        ' A verb with only a Waiter_ handler runs on a Waiter_BG thread: GET_CORE_FILE without a
        ' console package answers CORE_FILE with empty fields.
        Dim T = LoggedOnTerminal(74901, Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE)
        SBG.ProcessCommand2({"GET_CORE_FILE", "5"}, T)
        Assert.True(WaitQueued(T, "CORE_FILE", 10))

        ' An API client gets WAITER_BAD with its tag for a verb nothing handles.
        Dim A = LoggedOnTerminal(74902, Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine)
        SBG.ProcessCommand2({"NO_SUCH_VERB", "42"}, A)
        Assert.Contains("WAITER_BAD" & CH1 & "42" & CH1 & "Unknown command: NO_SUCH_VERB", Queued(A))

        ' Before the logon only LOGON and PING are taken.
        Dim N = LoggedOnTerminal(74903, Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine)
        N.GoodLogin = False
        SBG.ProcessCommand2({"GET_CORE_FILE", "7"}, N)
        SBG.ProcessCommand2({"NO_SUCH_VERB", "8"}, N)
        Assert.False(WaitQueued(N, "", 1))
    End Sub

    ''' <summary>
    ''' A PHP API terminal of a cashier with every right sends BLOCKED with the number 1 for a
    ''' client of his tariff (CLIENT.id.STATUSINFO.BLOCKED): the client is no longer enabled. The
    ''' number 0 enables him again.
    ''' </summary>
    <Fact>
    Public Sub PhpBlockedWithANumberSetsTheClientsEnabledFlag()
        Dim Perms As String = String.Join("||", Enumerable.Repeat("True", 120))
        SyncLock Core.MyParams.CashiersList
            Core.MyParams.CashiersList.RemoveAll(Function(C) C.GUID = 74904)
            Core.MyParams.CashiersList.Add(New Settings.CashierInfo("cashier74904", "pass", Perms, New List(Of String) From {CStr(Core.NullTarif.GUID)}, "", 74904, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        End SyncLock
        Dim U As New User
        U.Autorize.ShortGUID = 749040000000001
        U.Autorize.Enabled = True
        U.Billing.Tarif = Core.NullTarif
        U.Billing.Group = Core.NullGroup
        Core.UsersArray.Add(U)
        Dim SBG As New ServiceBG
        Dim Prev = ServiceBG_Core.SVCc
        ServiceBG_Core.SVCc = SBG
        Try
            Dim T As New Settings.ConnectedPHPTerminalInfo(Nothing, 74904) With {.ParentCashierGUID = 74904}
            SBG.ProcessPHPcommand(T, New List(Of String) From {"CLIENT", "749040000000001", "STATUSINFO", "BLOCKED"}, New Dictionary(Of String, Object) From {{"value", 1L}})
            Assert.False(U.Autorize.Enabled)
            SBG.ProcessPHPcommand(T, New List(Of String) From {"CLIENT", "749040000000001", "STATUSINFO", "BLOCKED"}, New Dictionary(Of String, Object) From {{"value", 0L}})
            Assert.True(U.Autorize.Enabled)
        Finally
            ServiceBG_Core.SVCc = Prev
        End Try
    End Sub

    ''' <summary>
    ''' A payment batch from an API client (six fields a payment) ending in a short record: the
    ''' whole records are paid, the client gets WAITER and no WAITER_BAD.
    ''' </summary>
    <Fact>
    Public Sub PaymentBatchWithAShortLastRecordIsAnsweredWaiter()
        Dim SBG As New ServiceBG
        Core.MyParams.CashiersList.Add(New Settings.CashierInfo("cashier74904", "pass", String.Join("||", Enumerable.Repeat("True", 40)), New List(Of String), "", 74904, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        Dim A = LoggedOnTerminal(74904, Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine)
        Dim U1 As New User(False)
        Dim U2 As New User(False)
        Core.UsersArray.Add(U1)
        Core.UsersArray.Add(U2)
        Dim G1 = CStr(U1.Autorize.ShortGUID)
        Dim G2 = CStr(U2.Autorize.ShortGUID)

        SBG.ProcessCommand2({"USERS_ADD_CASH", "43", G1, "100", "False", "False", "pay", "True", G2, "50", "False", "False", "pay", "True", G1, "10", "False"}, A)
        Assert.True(WaitQueued(A, "WAITER" & CH1 & "43" & CH1 & "True", 10))
        Assert.False(WaitQueued(A, "WAITER_BAD", 1))
        Assert.Equal(100.0F, U1.Billing.Money)
        Assert.Equal(50.0F, U2.Billing.Money)
    End Sub

    ''' <summary>
    ''' A console past the handshake closes its connection in the middle of a message: the read
    ''' ends and the server drops the connection.
    ''' </summary>
    <Fact>
    Public Sub ReadEndsWhenTheTerminalClosesInTheMiddleOfAMessage()
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Client As New TcpClient("127.0.0.1", CType(L.LocalEndpoint, IPEndPoint).Port)
        Dim T As New Settings.ConnectedTerminalInfo(L.AcceptTcpClient(), 12) With {.HandShake = True}
        L.Stop()
        Client.GetStream.Write({65, 66, 67}, 0, 3)
        Client.Close()
        Thread.Sleep(200)
        Dim SBG As New ServiceBG
        Dim Processed As Boolean
        Dim R As New Thread(Sub() SBG.Read(T, Processed)) With {.IsBackground = True}
        R.Start()
        Assert.True(R.Join(5000))
        Assert.Null(T.Tclient)
    End Sub

    ''' <summary>
    ''' An administrator's console sets the archive parameters with the archived clients'
    ''' addresses to be freed: the server keeps that setting.
    ''' </summary>
    <Fact>
    Public Sub ArchiveParamsKeepTheNewFreeArchiveIP()
        SyncLock Core.MyParams.CashiersList
            Core.MyParams.CashiersList.RemoveAll(Function(C) C.GUID = 74906)
            Core.MyParams.CashiersList.Add(New Settings.CashierInfo("cashier74906", "pass", String.Join("||", Enumerable.Repeat("True", 40)), New List(Of String), "", 74906, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        End SyncLock
        Dim T = LoggedOnTerminal(74906, Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE)
        Core.MyParams.FreeArchiveIP = False
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"SET_ARCHIVE_PARAMS", "30", "False", "False", "True"}, T)
        Assert.True(Core.MyParams.FreeArchiveIP)
    End Sub

    <Fact>
    Public Sub DeviceCheckWithoutLicenceLeavesTheInstallUnlicensed()
        Dim P As New Settings With {.Activation = New Activation}
        P.Activation.NoProblem = True
        P.Activation.USR_LIM = 1000
        Dim D As New DevInfo_New With {.RemoteParams = P}
        D.GetAllHDDs(True)
        Assert.True(D.LicenseChecked)
        Assert.False(P.Activation.NoProblem)
        Assert.True(P.Activation.USR_LIM <= 20)
    End Sub

End Class
