Imports System.Drawing
Imports System.Windows.Forms
Imports MySqlConnector
Imports Xunit

''' <summary>
''' The activity window, the SMS settings and the message log of both consoles (the remote
''' console's MellaRio windows, the server's console's windows of App), driven through their own
''' handlers: the activity window and the log read the local database (billing/billing), the SMS
''' settings go to the server's dispatcher (as LoginTests starts it) and come back.
''' </summary>
Public Class ActivitySmsTests

    Private Const DB As String = "Server=127.0.0.1;Port=3306;Database=billing;User ID=billing;Password=billing;CharSet=utf8"

    Friend Shared Sub Exec(Query As String, ParamArray Values() As Object)
        Using C As New MySqlConnection(DB)
            C.Open()
            Using Cmd As New MySqlCommand(Query, C)
                For i = 0 To Values.Length - 1
                    Cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Friend Shared Function Count(Query As String) As Long
        Using C As New MySqlConnection(DB)
            C.Open()
            Using Cmd As New MySqlCommand(Query, C)
                Return CLng(Cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Both consoles' settings pointed at the local database.
    ''' </summary>
    Friend Shared Sub Databases()
        With MellaRio.Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        With Global.Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
    End Sub

    ''' <summary>
    ''' A control of the window (its fields are the project's own, not public).
    ''' </summary>
    Private Shared Function Ctl(F As Form, Name As String) As Object
        Return F.GetType.GetProperty(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(F)
    End Function

    ''' <summary>
    ''' A private handler of the window, called as its control's event calls it.
    ''' </summary>
    Private Shared Sub Raise(F As Form, Handler As String, e As EventArgs)
        F.GetType.GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {F, e})
    End Sub

    ''' <summary>
    ''' Today's flow table (as the flow writer makes it) holds three flows of the last minutes, two
    ''' to 10.1.1.1 and one to 10.2.2.2. In each console's activity window (the remote console logged
    ''' on, the server's console beside it) the flows page lists the three; the IP filter 10.2.2.2 leaves one; an address that is no IP is shown bad, its letter
    ''' refused, and the filter then lets all through again; an export with no spreadsheet program
    ''' here ends at its message, and the page reads the flows again after it.
    ''' </summary>
    <Fact>
    Public Sub ActivityWindowListsTheFlowsAndFiltersThemByIP()
        Dim Table As String = "trafflow2_" & Today.ToString("yyyy-MM-dd")
        Exec("CREATE TABLE IF NOT EXISTS `" & Table & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext NULL) ENGINE = MyISAM")
        Exec("DELETE FROM `" & Table & "`")
        Dim Time As Long = CLng((Now.AddMinutes(-10) - #1/1/1970#).TotalSeconds)
        For Each IP In {"10.1.1.1", "10.1.1.1", "10.2.2.2"}
            Exec("INSERT INTO `" & Table & "` VALUES (0, @p0, @p1, @p2, 134, 1500, 0, NULL)", Time, BitConverter.ToInt32(Net.IPAddress.Parse(IP).GetAddressBytes, 0), 443 - 32768)
        Next
        TariffPaymentWindowsTests.LoggedOn(Sub(C)
                           MellaRio.Core.NEW_FLOW_ALGORITM = True
                           Databases()
                           CheckActivity(New MellaRio.Activity With {.AllClients = True}, MellaRio.Core.Bad_Data_Color)
                           CheckActivity(New Global.ZentaLia.Activity With {.AllClients = True}, Global.Core.Bad_Data_Color)
                       End Sub)
    End Sub

    Private Shared Sub CheckActivity(F As Form, Bad As Color)
        Try
            F.Show()
            Application.DoEvents()
            Dim Flows As ListView = Ctl(F, "FlowList"), IPText As ToolStripTextBox = Ctl(F, "IPText"), Apply As ToolStripButton = Ctl(F, "ToolStripButton4")
            CType(Ctl(F, "TabControl1"), TabControl).SelectedIndex = 1
            Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Flows.VirtualListSize = 3), "the flows page shows " & Flows.VirtualListSize & " flows")
            CType(Ctl(F, "FilterButton"), ToolStripButton).PerformClick()
            IPText.Text = "10.2.2.2"
            Assert.NotEqual(Bad, IPText.ForeColor)
            Apply.PerformClick()
            Assert.Equal(1, Flows.VirtualListSize)
            Assert.Equal("10.2.2.2:443", Flows.Items(0).SubItems(3).Text)
            IPText.Text = "10.2.2.300"
            Assert.Equal(Bad, IPText.ForeColor)
            Dim Letter As New KeyPressEventArgs("x"c)
            Raise(F, "IPText_KeyPress", Letter)
            Assert.True(Letter.Handled)
            Apply.PerformClick()
            Assert.Equal(3, Flows.VirtualListSize)
            ' The export, with no spreadsheet program here, ends at its message; the page then reads
            ' the flows again.
            Flows.SelectedIndices.Add(0)
            AnswerOK(Sub() CType(Ctl(F, "ToExcel"), ToolStripButton).PerformClick())
            CType(Ctl(F, "ToolStripButton3"), ToolStripButton).PerformClick()
            Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Flows.VirtualListSize = 3), "after the export the flows page shows " & Flows.VirtualListSize & " flows")
        Finally
            F.Close()
            F.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The server's SMS settings (alert text, send hours, minimum sum) shown in the remote console's
    ''' window, changed and sent by its OK, are the server's then and come back on the next opening
    ''' though the console's own copy changed; the server's console changes them again in its window.
    ''' </summary>
    <Fact>
    Public Sub SMSSettingsAreSavedOnTheServerAndReadBack()
        TariffPaymentWindowsTests.LoggedOn(Sub(C)
                           Dim Server = Global.Core.MyParams.SMSInformer
                           Server.SendStartHour = 9 : Server.SendStopHour = 21 : Server.MinSMSsumm = 5 : Server.SMSInformerTextCash(0) = "Баланс #CASH#"
                           Using F As New MellaRio.SMSConfig
                               F.Show()
                               Assert.Equal({"21", "9", "5", "Баланс #CASH#"}, {F.NoSendSMSHour1.Text, F.NoSendSMSHour2.Text, F.MinSMSsumm.Text, F.SMSAlarmText.Text})
                               F.NoSendSMSHour1.Text = "20" : F.NoSendSMSHour2.Text = "8" : F.MinSMSsumm.Text = "15" : F.SMSAlarmText.Text = "Пополните счёт"
                               F.OkButtonMain.PerformClick()
                           End Using
                           Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Server.SendStartHour = 8), "the server did not take the settings")
                           Assert.Equal(20, Server.SendStopHour)
                           Assert.Equal(15.0F, Server.MinSMSsumm)
                           Assert.Equal("Пополните счёт", Server.SMSInformerTextCash(0))
                           With MellaRio.Core.MyParams.SMSInformer
                               .SendStartHour = 0 : .SendStopHour = 0 : .MinSMSsumm = 0 : .SMSInformerTextCash(0) = ""
                           End With
                           Using F As New MellaRio.SMSConfig
                               F.Show()
                               Assert.Equal({"20", "8", "15", "Пополните счёт"}, {F.NoSendSMSHour1.Text, F.NoSendSMSHour2.Text, F.MinSMSsumm.Text, F.SMSAlarmText.Text})
                           End Using
                           Using G As New Global.SMSConfig
                               G.Show()
                               Assert.Equal({"20", "8", "15", "Пополните счёт"}, {G.NoSendSMSHour1.Text, G.NoSendSMSHour2.Text, G.MinSMSsumm.Text, G.SMSAlarmText.Text})
                               G.NoSendSMSHour2.Text = "7" : G.MinSMSsumm.Text = "25" : G.SMSAlarmText.Text = "Оплатите"
                               G.OkButtonMain.PerformClick()
                           End Using
                           Assert.Equal({7, 25}, {Server.SendStartHour, CInt(Server.MinSMSsumm)})
                           Using G As New Global.SMSConfig
                               G.Show()
                               Assert.Equal({"7", "25", "Оплатите"}, {G.NoSendSMSHour2.Text, G.MinSMSsumm.Text, G.SMSAlarmText.Text})
                           End Using
                       End Sub)
    End Sub

    ''' <summary>
    ''' Presses OK in the message box that Body brings up.
    ''' </summary>
    Private Shared Sub AnswerOK(Body As Action)
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each Box In Application.OpenForms.Cast(Of Form).Where(Function(W) W.Modal).ToList
                                    Box.DialogResult = DialogResult.OK
                                Next
                            End Sub
        Tm.Start()
        Body()
        Tm.Stop()
        Tm.Dispose()
    End Sub

    ''' <summary>
    ''' Three SMS the server's sender logged (sms), one of them twenty days ago: the remote console's
    ''' log shows the three, the day's period two; one resent is in the server's SMS queue again,
    ''' one deleted is gone from the log and the table; its export to a file that cannot be made
    ''' shows the error alone.
    ''' </summary>
    <Fact>
    Public Sub SMSLogShowsTheSentMessagesResendsOneAndDeletesOne()
        Exec("CREATE TABLE IF NOT EXISTS `sms` (`user_name` tinytext NULL, `tel` tinytext NULL, `smstime` datetime NULL, `smstext` mediumtext NULL, `srvret` tinytext NULL, `user_guid` bigint(20) NULL, `id` int UNSIGNED NOT NULL AUTO_INCREMENT, `message_type` smallint UNSIGNED NOT NULL DEFAULT 0, `provider_type` smallint NOT NULL DEFAULT 0, PRIMARY KEY (`id`)) ENGINE = MyISAM CHARACTER SET = utf8")
        Exec("DELETE FROM `sms`")
        TariffPaymentWindowsTests.LoggedOn(Sub(C)
                           For Each M In {"+79990000001|Первое", "+79990000002|Второе", "+79990000003|Давнее"}
                               Dim Sender As New Global.ZentaLia.SMS With {.ToAbonent = M.Split("|"c)(0), .SMSText = M.Split("|"c)(1)}
                               Sender.WriteToSMSLog("OK")
                           Next
                           For Each R In Global.Core.MyParams.SQL_Delayed_Requests0.ToList
                               Exec(R.SQLtext)
                           Next
                           Exec("UPDATE `sms` SET `smstime` = @p0 WHERE `smstext` = 'Давнее'", Now.AddDays(-20))
                           Databases()
                           Using F As New MellaRio.SMSstat
                               F.Show()
                               Assert.True(TariffPaymentWindowsTests.WaitFor(Function() F.SMSlist.VirtualListSize = 3), "the log shows " & F.SMSlist.VirtualListSize & " SMS")
                               F.ЗаСуткиToolStripMenuItem.PerformClick()
                               Assert.Equal(2, F.SMSlist.VirtualListSize)
                               Assert.Equal("Второе", F.SMSlist.Items(0).SubItems(3).Text)
                               Assert.Equal("+79990000002", F.SMSlist.Items(0).SubItems(2).Text)
                               F.SMSlist.SelectedIndices.Add(0)
                               F.ОтправитьПовторноToolStripMenuItem.PerformClick()
                               Assert.True(TariffPaymentWindowsTests.WaitFor(Function() Global.Core.MyParams.SMS_Stack.Exists(Function(S) S.Text = "Второе" And S.Tel = "+79990000002")), "the resent SMS is not in the server's queue")
                               F.SMSlist.SelectedIndices.Clear()
                               F.SMSlist.SelectedIndices.Add(1)
                               AnswerOK(Sub() F.УдалитьЗаписиToolStripMenuItem.PerformClick())
                               Assert.Equal(1, F.SMSlist.VirtualListSize)
                               Assert.Equal(0L, Count("SELECT COUNT(*) FROM `sms` WHERE `smstext` = 'Первое'"))
                               Dim Shown As New List(Of String)
                               Answer(Of Form)(Sub(D)
                                                   D.Controls.OfType(Of ComboBox).First(Function(X) X.DropDownStyle = ComboBoxStyle.DropDown).Text = "/proc/sms.txt"
                                                   Answer(Of Form)(Sub(M)
                                                                       Shown.Add("error")
                                                                       M.DialogResult = DialogResult.OK
                                                                   End Sub, "ErrBox")
                                                   Answer(Of Form)(Sub(M)
                                                                       Shown.Add("saved")
                                                                       M.DialogResult = DialogResult.OK
                                                                   End Sub, "Form")
                                                   D.AcceptButton.PerformClick()
                                               End Sub, "DialogForm")
                               F.SMSlist.SelectedIndices.Add(0)
                               F.ЭкспортВТекстовыйФайлToolStripMenuItem.PerformClick()
                               StopAnswers()
                               Assert.Equal({"error"}, Shown)
                           End Using
                       End Sub)
    End Sub

End Class
