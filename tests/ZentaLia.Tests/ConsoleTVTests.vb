Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The TV service from the console's settings window: the Smotreshka settings, and the operator's
''' packages and channels listed (TV_List) from its API, here the stand-in stubs/TVProvider reached
''' through the HTTP proxy setting.
''' </summary>
<Collection("Core state")>
Public Class ConsoleTVTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.BG_Worker = New BG_Class
    End Sub

    <Fact>
    Public Sub OperatorsPackagesAreListedAndTheSettingsGoBackThroughOK()
        Dim Provider As New TVProviderProxy
        Provider.Packages.Add(Tuple.Create("basic", "Базовый", {"Первый", "Россия 1"}))
        Provider.Packages.Add(Tuple.Create("kids", "Детский", {"Карусель"}))
        Dim PrevProxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy(Provider.Start())
        Dim Tree As New List(Of String)
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Dialog(Of Smotreshka_Prefences)(Sub() Press(F.Button44),
                                                               Sub(W)
                                                                   W.TV_URL.Text = "isp24"
                                                                   W.Prefix.Text = "tv_"
                                                                   W.SmotreshkaLoginOption2.Checked = True
                                                                   Dialog(Of TV_List)(Sub() W.Button3.PerformClick(),
                                                                                      Sub(L)
                                                                                          For Each P As TreeNode In L.TVTree.Nodes
                                                                                              Tree.Add(P.Text & ": " & String.Join(", ", P.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text)))
                                                                                          Next
                                                                                          L.Close()
                                                                                      End Sub)
                                                                   W.Button1.PerformClick()
                                                               End Sub)
                           End Sub)
        Finally
            Net.WebRequest.DefaultWebProxy = PrevProxy
            Provider.Stop()
        End Try
        Assert.Equal({"http://isp24.lfstrm.tv/v2/subscriptions"}, Provider.Asked)
        Assert.Equal({"Базовый: Первый, Россия 1", "Детский: Карусель"}, Tree)
        Assert.Equal("isp24", Core.MyParams.SmotreshkaURL)
        Assert.Equal("tv_", Core.MyParams.SmotreshkaPreffix)
        Assert.Equal(1, CInt(Core.MyParams.SmotreshkaLoginOption))
    End Sub

End Class
