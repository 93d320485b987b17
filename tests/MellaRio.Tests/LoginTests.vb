Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>
''' The console's logon: its ServiceConnector with the handlers the login form hands it
''' (ServiceConnector_Core), against the server's terminal dispatcher (003's ServiceBG) on a
''' loopback socket.
''' </summary>
Public Class LoginTests

    ''' <summary>
    ''' A server that knows one cashier (with Permissions, the cashier's "True||…" list) and serves
    ''' one terminal on a free loopback port.
    ''' </summary>
    Friend Shared Function StartServer(Optional Permissions As String = "") As Integer
        Global.Core.CreateParams(False)
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.MyParams.CashiersList.Add(New Global.ZentaLia.Settings.CashierInfo("kassa", "pass1", Permissions, New List(Of String), "", 555, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Srv As New Thread(Sub()
                                  Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(L.AcceptTcpClient(), 77) With {.ConnectTime = Now}
                                  L.Stop()
                                  Dim SBG As New Global.ZentaLia.ServiceBG With {.DSTterminal = T}
                                  SBG.GoTCPTransport2()
                              End Sub) With {.IsBackground = True}
        Srv.Start()
        Return CType(L.LocalEndpoint, IPEndPoint).Port
    End Function

    Friend Shared Function Connect(Port As Integer, Password As String) As MellaRio.ServiceConnector
        MellaRio.Core.CreateParams()
        ' A connector of its own: no login form (an earlier test's) opens a main window for it.
        MellaRio.Core.MainLoginForm = Nothing
        Dim C As New MellaRio.ServiceConnector("127.0.0.1", Port, "kassa", Password, GetType(MellaRio.ServiceConnector_Core))
        C.Connect()
        Dim Till = Now.AddSeconds(20)
        Do While Not C.GoodLogin AndAlso IsNothing(C.LoginResult) AndAlso Now < Till
            Thread.Sleep(50)
        Loop
        Return C
    End Function

    ''' <summary>
    ''' Closes the connector, and the console's cashier the server's cashier list named goes with
    ''' it: the next logon's first cashier opens its main window.
    ''' </summary>
    Friend Shared Sub Close(C As MellaRio.ServiceConnector)
        C.Disposed = True
        C.Close()
        MellaRio.Core.MyCashier = Nothing
    End Sub

    Private Shared Function ConsoleKnowsCashier(Seconds As Integer) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do
            SyncLock MellaRio.Core.MyParams.CashiersList
                If MellaRio.Core.MyParams.CashiersList.Exists(Function(X) X.CashierLogin = "kassa") Then Return True
            End SyncLock
            Thread.Sleep(50)
        Loop While Now < Till
        Return False
    End Function

    <Fact>
    Public Sub ConsoleLogsOnAndItsCommandsReachTheServerAfterwards()
        Dim C = Connect(StartServer(), "pass1")
        Try
            Assert.True(C.GoodLogin)
            ' The server sends its cashier list at logon; asked again after the logon, it answers
            ' only if it reads the console's framed messages.
            Assert.True(ConsoleKnowsCashier(20))
            SyncLock MellaRio.Core.MyParams.CashiersList
                MellaRio.Core.MyParams.CashiersList.Clear()
            End SyncLock
            C.Send("GET_CASHIERS")
            Assert.True(ConsoleKnowsCashier(20))
        Finally
            Close(C)
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim C = Connect(StartServer(), "wrong")
        Try
            Assert.False(C.GoodLogin)
            Assert.Equal("BAD_LOGIN", C.LoginResult(0))
        Finally
            Close(C)
        End Try
    End Sub
End Class
