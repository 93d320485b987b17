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
    ''' A server with two tariffs and a client on each and an administrator "Admin" whose cashier
    ''' groups hold the tariffs, listening on a free port; returns the port.
    ''' </summary>
    Private Shared Function StartServer() As Integer
        Global.Core.CreateParams(False)
        Global.Core.SLC = New Global.ZentaLia.SaveLoadCore
        Global.Core.SLC2 = New Global.ZentaLia.SaveLoadCore2
        Global.Core.SLC3 = New Global.ZentaLia.SaveLoadCore3
        Global.Core.BG_Fee = New Global.ZentaLia.FeeMonitor
        Global.Core.MyParams.RefreshTime = 1000
        Dim Groups As New List(Of String)
        For Each Name In {"Home 100", "Office 200"}
            Dim T As New Global.ZentaLia.Settings.TarifInfo(Name, 0, "10", Global.ZentaLia.Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
            T.GUID = 700000 + Global.Core.MyParams.Tarifs.Count
            Global.Core.MyParams.Tarifs.Add(T)
            Groups.Add(CStr(T.GUID))
        Next
        Global.Core.MyParams.CashiersList.Add(New Global.ZentaLia.Settings.CashierInfo("Admin", "secret1", String.Join("||", Enumerable.Repeat("True", 120)), Groups, "", 555, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        For Each Name In {"Ivanov", "Petrov"}
            Dim U As New Global.ZentaLia.User(False)
            U.Autorize.Client = Name
            U.Autorize.Login = Name.ToLower
            U.Autorize.Enabled = True
            U.Billing.Money = 100
            U.Billing.SetTarif(Global.Core.MyParams.Tarifs(Global.Core.UsersArray.Count).Name)
            Global.Core.UsersArray.Add(U)
        Next
        Dim L As New TcpListener(IPAddress.Loopback, 0)
        L.Start()
        Global.Core.MyParams.MikroREMOTE_Port = CType(L.LocalEndpoint, IPEndPoint).Port
        L.Stop()
        Dim SBG As New Global.ZentaLia.ServiceBG
        Call New Thread(AddressOf SBG.GoConector) With {.IsBackground = True}.Start()
        Return Global.Core.MyParams.MikroREMOTE_Port
    End Function

    ''' <summary>
    ''' The console as its start makes it, its login form shown and OK pressed with these values.
    ''' </summary>
    Private Shared Function LogIn(Port As Integer, Password As String) As MellaRio.MainLogin
        MellaRio.Core.InitStrings()
        MellaRio.Core.CreateParams()
        Dim F As New MellaRio.MainLogin
        F.Show()
        F.ServerText.Text = "127.0.0.1:" & Port
        F.LoginText.Text = "Admin"
        F.PassText.Text = Password
        F.ConnectButton.PerformClick()
        Return F
    End Function

    Private Shared Function WaitFor(Cond As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Till = Now.AddSeconds(Seconds)
        Do
            Application.DoEvents()
            If Cond() Then Return True
            Thread.Sleep(20)
        Loop While Now < Till
        Return False
    End Function

    Private Shared Sub Close(F As MellaRio.MainLogin)
        If Not IsNothing(MellaRio.Core.SVC_Connector) Then
            MellaRio.Core.SVC_Connector.Disposed = True
            MellaRio.Core.SVC_Connector.Close()
        End If
        If Not IsNothing(MellaRio.Core.MainFRM) Then MellaRio.Core.MainFRM.Dispose()
        MellaRio.Core.MainFRM = Nothing
        F.Dispose()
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
