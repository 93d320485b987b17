Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit
Imports TalraRen
Imports ZentaLia

''' <summary>
''' The API library's own calls against the server's terminal server (003's ServiceBG) on a
''' loopback socket: the logon of an API cashier, the lists, a client added, edited, paid and
''' removed, and the refusals.
''' </summary>
Public Class ApiLibraryTests

    ''' <summary>
    ''' A server that knows the cashier "api" (allowed the API when UseAPI is set) and the tariffs
    ''' "Basic" and "Plus", and serves one terminal on a free loopback port.
    ''' </summary>
    Private Shared Function StartServer(Optional UseAPI As Boolean = True) As Integer
        Global.Core.CreateParams(False)
        Global.Core.SLC3 = New SaveLoadCore3
        Global.Core.SLC2 = New SaveLoadCore2
        Global.Core.SLC = New SaveLoadCore
        Global.Core.BG_Fee = New FeeMonitor
        Dim Rights = String.Join("||", Enumerable.Repeat("True", 40))
        Dim Cashier As New Settings.CashierInfo("api", "pass1", Rights, New List(Of String), "", 556, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing) With {.UseAPI_Engine = UseAPI}
        Global.Core.MyParams.CashiersList.Add(Cashier)
        For Each Name In {"Basic", "Plus"}
            Dim T As New Settings.TarifInfo(Name, 0, "300", Settings.TarifInfo.TariffPaymentType.Everymonth, False, 0, False, 0)
            Global.Core.MyParams.Tarifs.Add(T)
            Cashier.LinkedObjects.Add(T.GUID)
        Next
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Dim Srv As New Thread(Sub()
                                  Dim T As New Settings.ConnectedTerminalInfo(L.AcceptTcpClient(), 78) With {.ConnectTime = Now}
                                  L.Stop()
                                  Dim SBG As New ServiceBG With {.DSTterminal = T}
                                  SBG.GoTCPTransport2()
                              End Sub) With {.IsBackground = True}
        Srv.Start()
        Return CType(L.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>
    ''' The errors the library logs to the trace listeners while Action runs.
    ''' </summary>
    Private Shared Function LoggedErrors(Action As Action) As String
        Dim Log As New IO.StringWriter
        Dim Listener As New TextWriterTraceListener(Log)
        Trace.Listeners.Add(Listener)
        Try
            Action()
        Finally
            Trace.Listeners.Remove(Listener)
        End Try
        Return Log.ToString
    End Function

    <Fact>
    Public Sub ListsTariffsAddsEditsPaysAndRemovesAClient()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Try
            Dim Tariffs = Api.GetTariffs()
            Assert.Equal({"Basic", "Plus"}, Tariffs.Select(Function(T) T.Name).ToArray)

            Dim C = Api.AddClient("Ivanov", "ivanov", "pw1", "10.0.0.5", "", Api.GetTariffs("Plus"))
            Assert.NotNull(C)
            Assert.Equal("Ivanov", C.Authorize.Name)
            Assert.Equal("Plus", C.Billing.Tariff.Name)
            Assert.Contains(Api.GetClients(), Function(X) X.GUID = C.GUID)

            C.Authorize.Name = "Ivanov I."
            Assert.Equal("Ivanov I.", Api.GetClients(C.GUID).Authorize.Name)

            ' Blocked switches the client off and on (SET_USERS_STATE), journalled as on a
            ' running server.
            Dim U = Global.Core.UsersArray.First(Function(X) X.Autorize.ShortGUID = C.GUID)
            Assert.True(U.Autorize.Enabled, "the client the API added is switched off")
            Global.Core.MyParams.Initialized = True
            For Each Blocked In {False, True}
                C.Status.Blocked = Blocked
                Assert.Equal(Blocked, C.Status.Blocked)
                Assert.Equal(Not Blocked, U.Autorize.Enabled)
            Next
            Global.Core.MyParams.Initialized = False

            Dim Before = Api.GetClients(C.GUID).Billing.Money
            Assert.True(C.Billing.AddCash(150, "payment"))
            Assert.Equal(Before + 150, Api.GetClients(C.GUID).Billing.Money)

            Assert.True(C.Remove())
            Assert.DoesNotContain(Api.GetClients(), Function(X) X.Authorize.Name = "Ivanov I.")
        Finally
            Api.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New API("127.0.0.1", StartServer(), "api", "wrong"))
        Assert.Contains("BAD_LOGIN", ex.Message)
    End Sub

    ''' <summary>
    ''' The right password is not enough: the cashier must be allowed the API.
    ''' </summary>
    <Fact>
    Public Sub CashierWithoutTheApiFlagIsRefused()
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New API("127.0.0.1", StartServer(False), "api", "pass1"))
        Assert.Contains("BAD_LOGIN", ex.Message)
    End Sub

    ''' <summary>
    ''' A client's payment goes in the fields the server reads a payment from (as the console sends
    ''' it): the server takes it without an error, and the balance read back holds it.
    ''' </summary>
    <Fact>
    Public Sub PaymentIsTakenInTheServersFormat()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Try
            Dim C = Api.AddClient("Petrov", "petrov", "pw2", "10.0.0.6", "", Api.GetTariffs("Basic"))
            Assert.True(C.Billing.AddCash(150, "payment"))
            Assert.Equal(150.0F, Api.GetClients(C.GUID).Billing.Money)
            Assert.DoesNotContain(Global.Core.MyParams.ErrorsStack, Function(E) E.Contains("USERS_ADD_CASH"))
        Finally
            Api.Close()
        End Try
    End Sub

    <Fact>
    Public Sub VerbTheServerRefusesComesBackAsWaiterBad()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Try
            Dim Result As Object = Nothing
            Dim Errors = LoggedErrors(Sub() Result = Api.ExecuteCommand("NO_SUCH_VERB"))
            Assert.Equal(False, Result)
            Assert.Contains("WAITER_BAD: Unknown command: NO_SUCH_VERB", Errors)
        Finally
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A client's block reason reads as the library numbers it: on, NoBlock; switched off (and
    ''' his state worked out again), Disabled.
    ''' </summary>
    <Fact>
    Public Sub BlockReasonIsReadAsTheServerGivesIt()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        ' As on a running server: a change of the balance or the state works the state out.
        Global.Core.MyParams.Initialized = True
        Try
            Dim C = Api.AddClient("Kuznetsov", "kuzm04", "pw4", "10.0.0.14", "", Api.AddTariff("home"))
            Assert.Equal(API.BlockReasonType.NoBlock, Api.GetClients(C.GUID).Status.BlockReason)
            C.Status.Blocked = True
            ' A payment works his state out anew.
            Assert.True(C.Billing.AddCash(10, "payment"))
            Assert.Equal(API.BlockReasonType.Disabled, Api.GetClients(C.GUID).Status.BlockReason)
        Finally
            Global.Core.MyParams.Initialized = False
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A turbo made through the API is listed by GetServices as a turbo, takes its cost and a
    ''' tariff through the library, and a paid client on that tariff takes it.
    ''' </summary>
    <Fact>
    Public Sub TurboMadeThroughTheApiIsListedPricedAndTaken()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        ' As on a running server: a change of the balance or the state works the state out.
        Global.Core.MyParams.Initialized = True
        Try
            Dim S = Api.AddService("Turbo50", API.ServiceTypeInfo.Turbo)
            Assert.Contains(Api.GetServices(), Function(X) X.Name = "Turbo50" And X.ServiceType = API.ServiceTypeInfo.Turbo)
            CType(S.ServiceObject, API.Service.TurboInfo).TurboCost = 50
            Dim T = Api.AddTariff("home")
            T.LinkedServices.TurboEnabled = True
            T.LinkedServices.Turbo = S
            Assert.Equal(50.0F, CType(Api.GetServices("Turbo50").ServiceObject, API.Service.TurboInfo).TurboCost)
            Assert.Equal("Turbo50", Api.GetTariffs("home").LinkedServices.Turbo.Name)
            Dim C = Api.AddClient("Turbin", "turbin", "pw5", "10.0.0.15", "", Api.GetTariffs("home"))
            Assert.True(C.Billing.AddCash(100, "payment"))
            Dim Started As Boolean
            Dim Errors = LoggedErrors(Sub() Started = C.Billing.StartTurbo(Api.GetServices("Turbo50")))
            Assert.True(Started, "the turbo was not started: " & Errors)
            Assert.Equal(50.0F, Api.GetClients(C.GUID).Billing.Money)
        Finally
            Global.Core.MyParams.Initialized = False
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The promised-payment flag set through the API is the tariff's promised-payment flag on the
    ''' server, and leaves its reservation flag as it was.
    ''' </summary>
    <Fact>
    Public Sub PromisedPaymentFlagReachesTheTariffsOwnFlag()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Global.Core.MyParams.Initialized = True
        Try
            Dim S = Api.AddService("Promise", API.ServiceTypeInfo.PromisedPayment)
            Dim Linked = Api.GetTariffs("Basic").LinkedServices
            Linked.PromisedPayment = S
            Linked.PromisedPaymentEnabled = True
            Dim T = Global.Core.MyParams.Tarifs.First(Function(X) X.Name = "Basic")
            Assert.True(T.DelayedFeeEnabled, "the promised payment was not enabled")
            Assert.False(T.ReservingEnabled, "the reservation was enabled instead")
        Finally
            Global.Core.MyParams.Initialized = False
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A tariff added through the API goes before the archive tariff, which stays last, as the
    ''' router window takes it (it lists every tariff but the last).
    ''' </summary>
    <Fact>
    Public Sub TariffAddedThroughTheApiLeavesTheArchiveLast()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        ' As on a running server: the archive tariff and the web writer are made at the start.
        Global.Core.AddArchive()
        Global.Core.NW = New NewWeb
        Try
            Assert.NotNull(Api.AddTariff("home"))
            Dim Tarifs = Global.Core.MyParams.Tarifs
            Assert.True(Tarifs.Last.Archive, "the archive tariff is not last")
            Assert.Equal("home", Tarifs(Tarifs.Count - 2).Name)
        Finally
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A payment is read back at once by a new read of the client and of all clients, though the
    ''' state pass kept his records before it (a server with no remote console), and by the client
    ''' object it was made through, which loads itself again after each change.
    ''' </summary>
    <Fact>
    Public Sub PaymentIsReadBackAtOnceAfterAStatePass()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        ' As on a running server whose balances are read.
        Global.Core.MyParams.Initialized = True
        Global.Core.MyParams.DB_To_Money_initialized2 = True
        Try
            Dim C = Api.AddClient("Richov", "richov", "pw6", "10.0.0.16", "", Api.GetTariffs("Basic"))
            Assert.True(C.Billing.AddCash(165, "payment"))
            Call New States_BG().CheckONStatuses(Global.Core.UsersArray.ToList)
            Assert.True(C.Billing.AddCash(10, "payment"))
            Assert.Equal(175.0F, Api.GetClients(C.GUID).Billing.Money)
            Assert.Equal(175.0F, Api.GetClients().Single(Function(X) X.GUID = C.GUID).Billing.Money)
            Assert.Equal(175.0F, C.Billing.Money)
        Finally
            Global.Core.MyParams.Initialized = False
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A tariff's auto-add range of one address is taken, as the console's range window makes it.
    ''' </summary>
    <Fact>
    Public Sub AutoAddRangeOfOneAddressIsAdded()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Try
            Dim R = Api.GetTariffs("Basic").Automatization.AddAutoAddClientsRange("10.0.1.9", "10.0.1.9")
            Assert.NotNull(R)
            Assert.Contains(Global.Core.MyParams.Tarifs.First(Function(T) T.Name = "Basic").AutoAddRanges, Function(X) X.GUID = R.GUID)
        Finally
            Api.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A range made by the public constructor lists every address from its first to its last one,
    ''' across a first octet (fourth octets 0 and 1 left out).
    ''' </summary>
    <Fact>
    Public Sub RangeAcrossAFirstOctetListsEveryAddress()
        Dim R As New API.IPRange("10.255.255.250", "11.0.0.5")
        Assert.Equal({"10.255.255.250", "10.255.255.251", "10.255.255.252", "10.255.255.253", "10.255.255.254", "10.255.255.255",
                      "11.0.0.2", "11.0.0.3", "11.0.0.4", "11.0.0.5"}, R.IPs.ToArray)
    End Sub

    ''' <summary>
    ''' An account added to a client through the API reaches the server with its comment.
    ''' </summary>
    <Fact>
    Public Sub AccountAddedThroughTheApiReachesTheServerWithItsComment()
        Dim Api As New API("127.0.0.1", StartServer(), "api", "pass1")
        Try
            Dim C = Api.AddClient("Petrov", "petrov", "pw2", "10.0.0.7", "", Api.GetTariffs("Basic"))
            Assert.True(C.Authorize.AddAccount("10.0.0.8", "", "petrov2", "pw3", "second line"))
            Dim U = Global.Core.UsersArray.First(Function(X) X.Autorize.ShortGUID = C.GUID)
            Assert.Contains(U.Autorize.IP_MAC, Function(A) A.IP = "10.0.0.8" AndAlso A.Comment = "second line")
            C.Remove()
        Finally
            Api.Close()
        End Try
    End Sub

End Class
