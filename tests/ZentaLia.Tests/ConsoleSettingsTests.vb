Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The settings beyond the main settings window, opened from it as the console's main window
''' shows it: the interface options, the other options (logs, updates), the plugins.
''' </summary>
<Collection("Core state")>
Public Class ConsoleSettingsTests

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
    End Sub

    <Fact>
    Public Sub InterfaceOptionsGoBackThroughOK()
        OnWindowThread(Sub()
                           Core.MyParams.ShowDayTraffic = True
                           Core.MyParams.ShowMonthTraffic = True
                           Core.MyParams.TrafSortColumn = 0
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of MikroBILL_InterfaceConfig)(Sub() Press(F.Button10),
                                                                           Sub(W)
                                                                               W.ShowDayTraffic.Checked = False
                                                                               W.HidePassCheck.Checked = True
                                                                               W.DialogResult = DialogResult.OK
                                                                           End Sub))
                           Assert.False(Core.MyParams.ShowDayTraffic)
                           Assert.True(Core.MyParams.HidePasswords)
                           ' The hidden day column no longer sorts the traffic.
                           Assert.Equal(1, CInt(Core.MyParams.TrafSortColumn))
                       End Sub)
    End Sub

    <Fact>
    Public Sub OtherOptionsGoBackThroughOKAndNotThroughCancel()
        OnWindowThread(Sub()
                           Core.MyParams.WriteLogs = False
                           Core.MyParams.AnonymStat = False
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of MikroBILL_OtherParams)(Sub() Press(F.Button21),
                                                                       Sub(W)
                                                                           Assert.False(W.WriteLogs.Checked)
                                                                           W.AnonymStat.Checked = True
                                                                           W.Button2.PerformClick()
                                                                       End Sub))
                           Assert.False(Core.MyParams.AnonymStat)
                           Assert.True(Dialog(Of MikroBILL_OtherParams)(Sub() Press(F.Button21),
                                                                       Sub(W)
                                                                           W.WriteLogs.Checked = True
                                                                           W.Button1.PerformClick()
                                                                       End Sub))
                           Assert.True(Core.MyParams.WriteLogs)
                       End Sub)
    End Sub

    ''' <summary>
    ''' A plugin folder with its Plugin.cfg under the data folder: the plugins window lists it, its
    ''' box is ticked (the plugin is switched off) and OK writes the marker and reads the plugins.
    ''' </summary>
    <Fact>
    Public Sub PluginFolderIsListedAndSwitchedOff()
        Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "plugins-o-" & Now.Ticks)
        Dim Folder As String = IO.Path.Combine(Root, "MikroBILL", "Plugins", "Pay1")
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllLines(IO.Path.Combine(Folder, "Plugin.cfg"), {"NAME=Касса у дома", "TYPE=PayPlugin", "ID=101", "COMMENT=pay point"})
        Dim Prev As String = Environment.GetEnvironmentVariable("allusersprofile")
        Environment.SetEnvironmentVariable("allusersprofile", Root)
        Try
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               Assert.True(Dialog(Of PluginsForm)(Sub() Press(F.Button42),
                                                                  Sub(W)
                                                                      Assert.Equal(1, W.PluginsList.VirtualListSize)
                                                                      Dim B = W.PluginsList.Items(0).Bounds
                                                                      GetType(PluginsForm).GetMethod("PluginsList_MouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(W, {W.PluginsList, New MouseEventArgs(MouseButtons.Left, 1, 5, B.Top + 2, 0)})
                                                                      W.Button1.PerformClick()
                                                                  End Sub))
                           End Sub)
            Assert.True(IO.File.Exists(IO.Path.Combine(Folder, "Disabled")))
            Dim P = Assert.Single(Core.PluginsList)
            Assert.Equal("Касса у дома", P.Name)
            Assert.Equal(101L, P.ID)
            Assert.False(P.Enabled)
        Finally
            Environment.SetEnvironmentVariable("allusersprofile", Prev)
            IO.Directory.Delete(Root, True)
        End Try
    End Sub

    ''' <summary>
    ''' Citypay's allowed addresses: a range added in the address window that crosses a second
    ''' octet lists every address from its start to its end.
    ''' </summary>
    <Fact>
    Public Sub CitypayRangeAcrossAnOctetListsEveryAddress()
        OnWindowThread(Sub()
                           Core.MyParams.CitypayAllowedIP.Clear()
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of Citypay_Prefences)(Sub() Press(F.Button30),
                                                                   Sub(W)
                                                                       Dialog(Of IP3)(Sub() W.ToolStripButton7.PerformClick(),
                                                                                      Sub(R)
                                                                                          R.IpText.Text = "10.0.255.254"
                                                                                          R.IpText2.Text = "10.1.0.1"
                                                                                          R.Button1.PerformClick()
                                                                                      End Sub)
                                                                       W.Button1.PerformClick()
                                                                   End Sub))
                           Assert.Equal({"10.0.255.254", "10.0.255.255", "10.1.0.0", "10.1.0.1"}, Core.MyParams.CitypayAllowedIP)
                       End Sub)
    End Sub

    ''' <summary>
    ''' The e-mail and SMS payment readers' windows with their limit field cleared: OK takes the
    ''' key word and the fields after the limit, and the stored limit stays.
    ''' </summary>
    <Fact>
    Public Sub PaymentReadersTakeTheirSettingsWithTheLimitCleared()
        OnWindowThread(Sub()
                           Core.MyParams.EmailPaymentLimit = 20
                           Core.MyParams.SmsPaymentLimit = 30
                           Dim F = SettingsWindow(MainWindow())
                           Assert.True(Dialog(Of MailPay_Prefences)(Sub() Press(F.Button37),
                                                                   Sub(W)
                                                                       W.EmailPaymentLimit.Text = ""
                                                                       W.EmailPaymentKeyWord.Text = "paid"
                                                                       W.Button1.PerformClick()
                                                                   End Sub))
                           Assert.Equal("paid", Core.MyParams.EmailPaymentKeyWord)
                           Assert.Equal(20, Core.MyParams.EmailPaymentLimit)
                           Assert.True(Dialog(Of SmsPay_Prefences)(Sub() Press(F.Button41),
                                                                  Sub(W)
                                                                      W.SmsPaymentLimit.Text = ""
                                                                      W.SmsPaymentKeyWord.Text = "paid"
                                                                      W.Button1.PerformClick()
                                                                  End Sub))
                           Assert.Equal("paid", Core.MyParams.SmsPaymentKeyWord)
                           Assert.Equal(30, Core.MyParams.SmsPaymentLimit)
                       End Sub)
    End Sub

End Class
