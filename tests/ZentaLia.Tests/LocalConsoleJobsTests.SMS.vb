Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' SMS: the lists window of the main menu on its SMS cards; a card of the own-API gateway
    ''' type whose address is a local HTTP listener of this test (its #TEL# and #MSG# tags), tested
    ''' from the card window with a number (the test SMS reaches the listener), then added.
    ''' </summary>
    <Fact>
    Public Sub SmsCardOfAnHttpGatewaySendsItsTestSmsToTheGateway()
        Dim Port As Integer = ConsoleWindows.FreePort()
        Dim Gateway As New Net.HttpListener
        Gateway.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Gateway.Start()
        Dim Asked As New List(Of String)
        Gateway.BeginGetContext(Sub(R)
                                    Dim C = Gateway.EndGetContext(R)
                                    SyncLock Asked
                                        Asked.Add(Uri.UnescapeDataString(C.Request.RawUrl))
                                    End SyncLock
                                    Dim Body = Text.Encoding.ASCII.GetBytes("OK")
                                    C.Response.OutputStream.Write(Body, 0, Body.Length)
                                    C.Response.Close()
                                End Sub, Nothing)
        Try
            WithMainWindow(
                Sub(F)
                    F.SMSкартыToolStripMenuItem.PerformClick()
                    Dim Lists = Opened(Of GRPForm)()
                    Answer(Of AddSMSCard)(Sub(C)
                                              C.CardType.SelectedIndex = 6
                                              C.NameText.Text = "Gateway"
                                              C.LoginText.Text = "http://127.0.0.1:" & Port & "/send?to=#TEL#&text=#MSG#"
                                              Answer(Of Form)(Sub(Ask)
                                                                  Ask.Controls.OfType(Of TextBox).First.Text = "+79990000001"
                                                                  Ask.AcceptButton.PerformClick()
                                                              End Sub)
                                              C.Button3.PerformClick()
                                              C.Button1.PerformClick()
                                          End Sub)
                    Lists.ToolStripMenuItem3.PerformClick()
                    Dim Card = Core.MyParams.SMSCards.Single
                    Assert.Equal("Gateway", Card.Name)
                    Assert.Equal(SMScard.customapi, Card.CardType)
                    Assert.True(MyConfigTests.PumpUntil(Function() Asked.Count > 0), "the gateway got no SMS")
                    Assert.StartsWith("/send?to=", Asked(0))
                    Assert.Contains("79990000001", Asked(0))
                    Assert.EndsWith("&text=customapi", Asked(0))
                End Sub)
        Finally
            Gateway.Close()
        End Try
    End Sub

    ''' <summary>
    ''' SMS: the first card added in the card window of the lists window is the active one.
    ''' </summary>
    <Fact>
    Public Sub FirstSmsCardAddedIsActive()
        WithMainWindow(
            Sub(F)
                F.SMSкартыToolStripMenuItem.PerformClick()
                Dim Lists = Opened(Of GRPForm)()
                Answer(Of AddSMSCard)(Sub(C)
                                          C.CardType.SelectedIndex = 6
                                          C.NameText.Text = "Gateway"
                                          C.LoginText.Text = "http://127.0.0.1:9/send?to=#TEL#&text=#MSG#"
                                          C.Button1.PerformClick()
                                      End Sub)
                Lists.ToolStripMenuItem3.PerformClick()
                Assert.True(Core.MyParams.SMSCards.Single.Active)
            End Sub)
    End Sub

    ''' <summary>
    ''' The SMS schedule of the main menu: two messages queued for two clients in the message
    ''' window, the first one's text changed, the
    ''' second sent at once, then removed.
    ''' </summary>
    <Fact>
    Public Sub SmsScheduleQueuesEditsSendsNowAndRemovesMessages()
        AddClients()
        Core.MyParams.SMSInformer.SendStartHour = 0 : Core.MyParams.SMSInformer.SendStopHour = 0
        WithMainWindow(
            Sub(F)
                F.ПланировщикРассылкиToolStripMenuItem.PerformClick()
                Dim Plan = Opened(Of SMS_Sheduler)()
                For Each N In {1, 2}
                    Answer(Of AddSMS)(Sub(A)
                                          A.ClientsBOX.Text = "client" & N
                                          A.MessageTextBox.Text = "Pay " & N
                                          A.SetTime(Now.AddHours(N))
                                          A.Button1.PerformClick()
                                      End Sub)
                    Plan.ToolStripButton1.PerformClick()
                Next
                Assert.Equal({"client1=Pay 1", "client2=Pay 2"}, Core.MyParams.SMS_Stack.Select(Function(S) S.Usr.Autorize.Client & "=" & S.Text).ToArray)
                Assert.Equal(2, Plan.SMSsList.VirtualListSize)
                Dim Row = Function(Text As String) Enumerable.Range(0, 2).Single(Function(i) Plan.SMSsList.Items(i).SubItems(2).Text = Text)

                Plan.SMSsList.SelectedIndices.Add(Row("Pay 1"))
                Answer(Of AddSMS)(Sub(A)
                                      Assert.Equal("client1", A.ClientsBOX.Text)
                                      A.MessageTextBox.Text = "Pay today"
                                      A.Button1.PerformClick()
                                  End Sub)
                Plan.ToolStripButton2.PerformClick()
                Assert.Equal("Pay today", Core.MyParams.SMS_Stack(0).Text)

                Plan.SMSsList.SelectedIndices.Clear()
                Plan.SMSsList.SelectedIndices.Add(Row("Pay 2"))
                Dim Second = Core.MyParams.SMS_Stack(1)
                Answer(Of Form)(Sub(Ask)
                                    ConfirmMessage()
                                    Ask.DialogResult = DialogResult.OK
                                End Sub, "MessageBoxForm")
                Plan.ОтправитьНемедленноToolStripMenuItem.PerformClick()
                Assert.True(Second.Forced)
                Assert.True(Second.SendTime <= Now)
                ' Now due first, it has moved to the top of the list (sorted by time).
                Plan.SMSsList.SelectedIndices.Clear()
                Plan.SMSsList.SelectedIndices.Add(Row("Pay 2"))
                Answer(Of Form)(Sub(Ask) Ask.DialogResult = DialogResult.Yes)
                Plan.ToolStripButton3.PerformClick()
                Assert.DoesNotContain(Second, Core.MyParams.SMS_Stack)
                Assert.Equal(1, Plan.SMSsList.VirtualListSize)
            End Sub)
    End Sub

    ''' <summary>
    ''' The SMS schedule's queue sent by the SMS worker's passes: a message for a client whose agent
    ''' is connected (the settings send no SMS then) goes to his agent; a message for a number of no
    ''' client, queued after it, does not.
    ''' </summary>
    <Fact>
    Public Sub QueuedSmsForANumberDoesNotGoToThePreviousClientsAgent()
        AddClients()
        Dim Client = Core.UsersArray(0)
        Client.ActiveState.ConnectedAgent_ = True : Client.Billing.Connected_ = True
        Core.MyParams.SMSInformer.NoSMSifAgent = True
        Core.QueueSMS(New Settings.SMS_SEND_INFO(0, "Pay", Client, 0, "0", True, Now, True, -1, False))
        Core.QueueSMS(New Settings.SMS_SEND_INFO(0, "Hello", Nothing, 0, "+79990000009", True, Now, True, -1, False))
        Dim Worker As New SMSMonitor
        GetType(SMSMonitor).GetField("SMSObj", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Worker, New SMS With {.NoShowWindow = True})
        For Pass = 1 To 2
            GetType(SMSMonitor).GetMethod("ProcessSMSstack", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Worker, Nothing)
        Next
        Assert.Empty(Core.MyParams.SMS_Stack)
        Assert.EndsWith("Pay", Assert.Single(Client.ActiveState.MSGtoSend))
    End Sub

    ''' <summary>
    ''' A queued SMS whose text has the TV service's login and password tags, for a client whose
    ''' agent is connected (the settings send no SMS then): his agent gets his TV login and password.
    ''' </summary>
    <Fact>
    Public Sub QueuedSmsGivesTheClientsTvLoginAndPassword()
        AddClients()
        Dim Client = Core.UsersArray(0)
        Client.Autorize.IP_MAC.Add(New Settings.IP_MAC_Info("10.24.0.8", "", Core.ConvertIPtoINT("10.24.0.8"), "", 0, Client))
        Client.Billing.SmotreshkaLogin = "tvlogin" : Client.Billing.SmotreshkaPass = "tvpass"
        Client.ActiveState.ConnectedAgent_ = True : Client.Billing.Connected_ = True
        Core.MyParams.SMSInformer.NoSMSifAgent = True
        Core.QueueSMS(New Settings.SMS_SEND_INFO(0, "TV #SMOTRESHKA_LOGIN# #SMOTRESHKA_PASS#", Client, 0, "0", True, Now, True, -1, False))
        Dim Worker As New SMSMonitor
        GetType(SMSMonitor).GetField("SMSObj", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Worker, New SMS With {.NoShowWindow = True})
        GetType(SMSMonitor).GetMethod("ProcessSMSstack", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Worker, Nothing)
        Assert.EndsWith("TV tvlogin tvpass", Assert.Single(Client.ActiveState.MSGtoSend))
    End Sub

    ''' <summary>
    ''' The SMS schedule with three messages for a client, queued in the order of their times:
    ''' the two earliest removed at once; the latest stays.
    ''' </summary>
    <Fact>
    Public Sub SmsScheduleRemovesTheSelectedMessages()
        AddClients()
        For N = 1 To 3
            Core.QueueSMS(New Settings.SMS_SEND_INFO(0, "Pay " & N, Core.UsersArray(0), 0, "0", True, Now.AddHours(N), False, -1, False))
        Next
        WithMainWindow(
            Sub(F)
                F.ПланировщикРассылкиToolStripMenuItem.PerformClick()
                Dim Plan = Opened(Of SMS_Sheduler)()
                Plan.FillList()
                For Each M In {"Pay 1", "Pay 2"}
                    Plan.SMSsList.SelectedIndices.Add(Enumerable.Range(0, 3).Single(Function(i) Plan.SMSsList.Items(i).SubItems(2).Text = M))
                Next
                Answer(Of Form)(Sub(Ask) Ask.DialogResult = DialogResult.Yes)
                Plan.ToolStripButton3.PerformClick()
                Assert.Equal({"Pay 3"}, Core.MyParams.SMS_Stack.Select(Function(S) S.Text).ToArray)
            End Sub)
    End Sub

End Class
