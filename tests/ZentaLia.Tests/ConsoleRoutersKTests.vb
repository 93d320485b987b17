Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows24

''' <summary>
''' Routers and devices from the console: a router added in the settings window's router list and
''' the router sync run against the RouterOS API stand-in (stubs/RouterOS), the NetFlow settings.
''' </summary>
<Collection("Core state")>
Public Class ConsoleRoutersKTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    <Fact>
    Public Sub RouterAddedInTheSettingsIsSynced()
        Dim Api As New RouterOSApi("billing", "tik-secret")
        Dim Port As Integer = Api.Start()
        Core.MyParams.Initialized = True
        Dim C As Settings.Connection = Nothing
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Assert.True(Dialog(Of AddTik)(Sub() F.ToolStripButton4.PerformClick(),
                                                             Sub(W)
                                                                 W.MTSrvText.Text = "127.0.0.1"
                                                                 W.MTSrvPort.Text = CStr(Port)
                                                                 W.MTSrvLogin.Text = "billing"
                                                                 W.MTSrvPass.Text = "tik-secret"
                                                                 W.OKButton.PerformClick()
                                                             End Sub))
                               C = Assert.Single(Core.MyParams.ConnectParams)
                               Assert.True(PumpUntil(Function() Api.Items("/ip/firewall/nat").Count >= 4, 60), "the router sync made no NAT rules")
                           End Sub)
            ' Logged in with the router's login, the sync read the router and made the billing's
            ' queue types and NAT rules on it.
            Assert.Contains("/system/resource/print", Api.Sentences)
            Assert.Contains(Api.Items("/queue/type"), Function(I) I.ContainsKey("name") AndAlso I("name") = "MikroBILL_PCQ")
            Assert.Contains(Api.Items("/ip/firewall/nat"), Function(I) I("comment") = "MikroBILL Users NAT" And I("action") = "masquerade")
        Finally
            If Not IsNothing(C) Then
                C.Enabled = False
                Core.MyParams.ConnectParams.Remove(C)
                Core.ReFillMikroTiks(C.GUID, Core.TikActionInfo.Remove)
            End If
            Api.Stop()
        End Try
    End Sub

End Class
