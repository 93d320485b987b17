Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The console's start as the program runs it: the login form (MainLogin) connects through
''' ServiceConnector to the server's console port (003's ServiceBG.GoConector) on 127.0.0.1 and
''' opens MainForm, whose client list shows the server's clients.
''' </summary>
Public Class MainLoginTests

    ''' <summary>
    ''' A server with two tariffs, a group and a client on each tariff, added as an API terminal of
    ''' its administrator "Admin" adds them, listening for consoles on a free port; returns the port.
    ''' </summary>
    Friend Shared Function StartServer() As Integer
        Global.Core.CreateParams(False)
        Global.Core.SLC = New Global.ZentaLia.SaveLoadCore
        Global.Core.SLC2 = New Global.ZentaLia.SaveLoadCore2
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.BG_Fee = New Global.ZentaLia.FeeMonitor
        Global.Core.MyParams.RefreshTime = 1000
        Dim Admin As New Global.ZentaLia.Settings.CashierInfo("Admin", "secret1", String.Join("||", Enumerable.Repeat("True", 120)), New List(Of String), "", 74955, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)
        Global.Core.MyParams.CashiersList.Add(Admin)
        Dim T As New Global.ZentaLia.Settings.ConnectedTerminalInfo(Nothing, 74955) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = 74955, .ConnectionType = Global.ZentaLia.Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine}
        Dim API As New Global.ZentaLia.ServiceBG
        API.ProcessCommand2({"ADD_TARIFF", "1", "Home", "0", "0", "10240", "10240", "0", "0", "1", "10", "0", "0", "1"}, T)
        API.ProcessCommand2({"ADD_TARIFF", "2", "Office", "0", "0", "20480", "20480", "0", "0", "1", "20", "0", "0", "1"}, T)
        API.ProcessCommand2({"ADD_GROUP", "3", "North"}, T)
        Dim Home = Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Home")
        Dim Office = Global.Core.MyParams.Tarifs.Single(Function(X) X.Name = "Office")
        Dim North = Global.Core.MyParams.Groups.Single(Function(X) X.Name = "North")
        API.ProcessCommand2({"ADD_USER", "4", "Ivanov", "ivanov", "pass1", "10.0.0.1", "00:11:22:33:44:01", CStr(Home.GUID), CStr(North.GUID)}, T)
        API.ProcessCommand2({"ADD_USER", "5", "Petrov", "petrov", "pass2", "10.0.0.2", "00:11:22:33:44:02", CStr(Office.GUID), CStr(North.GUID)}, T)
        ' Their authorization switched on, as the client card's switch does.
        For Each U In Global.Core.UsersArray
            U.Autorize.Enabled = True
        Next
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Global.Core.MyParams.MikroREMOTE_Port = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Dim SBG As New Global.ZentaLia.ServiceBG
        Call New Thread(AddressOf SBG.GoConector) With {.IsBackground = True}.Start()
        Dim Port = Global.Core.MyParams.MikroREMOTE_Port
        WaitFor(Function() NetworkInformation.IPGlobalProperties.GetIPGlobalProperties.GetActiveTcpListeners.Any(Function(E) E.Port = Port), 10)
        Return Port
    End Function

    ''' <summary>
    ''' The console as its start makes it, its login form shown and OK pressed with these values.
    ''' </summary>
    Friend Shared Function LogIn(Port As Integer, Password As String, Optional Cashier As String = "Admin") As MellaRio.MainLogin
        MellaRio.Core.InitStrings()
        MellaRio.Core.CreateParams()
        Dim F As New MellaRio.MainLogin
        F.Show()
        F.ServerText.Text = "127.0.0.1:" & Port
        F.LoginText.Text = Cashier
        F.PassText.Text = Password
        F.ConnectButton.PerformClick()
        Return F
    End Function

    Friend Shared Function WaitFor(Cond As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do
            Application.DoEvents()
            If Cond() Then Return True
            Thread.Sleep(20)
        Loop While Now < Till
        Return False
    End Function

    Friend Shared Sub Close(F As MellaRio.MainLogin)
        If Not IsNothing(MellaRio.Core.SVC_Connector) Then
            MellaRio.Core.SVC_Connector.Disposed = True
            MellaRio.Core.SVC_Connector.Close()
        End If
        If Not IsNothing(MellaRio.Core.MainFRM) Then MellaRio.Core.MainFRM.Dispose()
        MellaRio.Core.MainFRM = Nothing
        F.Dispose()
        ' The next logon's first cashier opens its main window again (and clearing a cashier
        ' never named opens none through the closed form).
        MellaRio.Core.MainLoginForm = Nothing
        MellaRio.Core.MyCashier = Nothing
    End Sub

    ''' <summary>
    ''' The list shows both clients, and a client switched off on the server turns to the stopped
    ''' colour from the state records the server pushes.
    ''' </summary>
    <Fact>
    Public Sub LoginOpensTheMainWindowWithTheServersClients()
        Dim F = LogIn(StartServer(), "secret1")
        Try
            Assert.True(WaitFor(Function() Not IsNothing(MellaRio.Core.MainFRM) AndAlso MellaRio.Core.MainFRM.Visible, 30), "no main window: " & F.StateLabel.Text)
            Dim MF = MellaRio.Core.MainFRM
            Assert.True(WaitFor(Function() MF.UsersList.VirtualListSize = 2, 30), "clients in the list: " & MF.UsersList.VirtualListSize)
            Dim Rows = Enumerable.Range(0, 2).Select(Function(i) MF.UsersList.Items(i)).ToList
            Assert.Equal({"Ivanov", "Petrov"}, Rows.Select(Function(R) R.Text).OrderBy(Function(S) S).ToArray)
            ' A client switched off on the server shows so within a refresh: the state records
            ' the server pushes every RefreshTime give the row the stopped colour.
            Dim Petrov As Integer = Rows.FindIndex(Function(R) R.Text = "Petrov")
            Assert.NotEqual(MellaRio.Core.Stoped_User_color, Rows(Petrov).ForeColor)
            Global.Core.UsersArray.Single(Function(U) U.Autorize.Client = "Petrov").Autorize.Enabled = False
            Assert.True(WaitFor(Function() MF.UsersList.Items(Petrov).ForeColor = MellaRio.Core.Stoped_User_color, 20), "the switched-off client's row")
        Finally
            Close(F)
        End Try
    End Sub

    ''' <summary>
    ''' A wrong password keeps the login form, names the password box and opens no main window.
    ''' </summary>
    <Fact>
    Public Sub WrongPasswordIsRefusedOnTheLoginForm()
        Dim F = LogIn(StartServer(), "wrong")
        Try
            Assert.Null(MellaRio.Core.MainFRM)
            Assert.True(F.Visible)
            Assert.Equal(F.PassLabel.Text, F.StateLabel.Text)
        Finally
            Close(F)
        End Try
    End Sub
End Class
