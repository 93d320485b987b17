Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The console's tariff window, its payment plug-in window and the settings window's server
''' settings, logged on to the server's dispatcher (ServiceBG on a loopback socket, as LoginTests
''' starts it): what their OK sends reaches the server, and what the server answers is shown.
''' </summary>
Public Class TariffPaymentWindowsTests

    ''' <summary>
    ''' The server's own tariffs and services the console gets at logon.
    ''' </summary>
    Private Shared Sub ServerLists()
        With Global.Core.MyParams
            .Tarifs.Add(New Global.ZentaLia.Settings.TarifInfo("Базовый", 0, 300, 0, False, 0, False, 0) With {.GUID = 71000000000001})
            .Turbos.Add(New Global.ZentaLia.Settings.TurboInfo(71000000000002, "Турбо", 60, 200, 50, 1440, 0, True, 0, 200))
            .DelayedPays.Add(New Global.ZentaLia.Settings.DelayedFeeInfo With {.GUID = 71000000000003, .Name = "Обещанный"})
        End With
    End Sub

    ''' <summary>
    ''' Runs Body on a window thread logged on as an administrator, and closes the connection
    ''' after it; what Body throws fails the test. MoreLists adds to the server's lists before the
    ''' logon.
    ''' </summary>
    Friend Shared Sub LoggedOn(Body As Action(Of MellaRio.ServiceConnector), Optional MoreLists As Action = Nothing)
        Dim Err As Exception = Nothing
        Dim T As New Threading.Thread(Sub()
                                          Dim C As MellaRio.ServiceConnector = Nothing
                                          Try
                                              Dim Port = LoginTests.StartServer(String.Join("||", Enumerable.Repeat("True", 60)))
                                              Global.Core.SLC = New Global.ZentaLia.SaveLoadCore
                                              Global.Core.SLC2 = New Global.ZentaLia.SaveLoadCore2
                                              Global.Core.NW = New Global.ZentaLia.NewWeb
                                              Global.Core.Ver = 999
                                              ServerLists()
                                              If Not IsNothing(MoreLists) Then MoreLists()
                                              C = LoginTests.Connect(Port, "pass1")
                                              Assert.True(C.GoodLogin)
                                              MellaRio.Core.InitStrings()
                                              MellaRio.Core.SVC_Connector = C
                                              Assert.True(WaitFor(Function() MellaRio.Core.MyParams.Tarifs.Count > 0 And MellaRio.Core.MyParams.Turbos.Count > 0), "the console got no tariffs or turbos")
                                              Body(C)
                                          Catch ex As Exception
                                              Err = ex
                                          Finally
                                              If Not IsNothing(C) Then LoginTests.Close(C)
                                          End Try
                                      End Sub)
        T.SetApartmentState(Threading.ApartmentState.STA)
        T.IsBackground = True
        T.Start()
        Assert.True(T.Join(120000), "the window did not finish within two minutes")
        If Not IsNothing(Err) Then Throw New Exception("window", Err)
    End Sub

    ''' <summary>
    ''' Lets the window's messages run until Done holds, for at most Seconds.
    ''' </summary>
    Friend Shared Function WaitFor(Done As Func(Of Boolean), Optional Seconds As Integer = 20) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        Do Until Done()
            If Now > Deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Private Shared Function ServerTariff(Name As String) As Global.ZentaLia.Settings.TarifInfo
        SyncLock Global.Core.MyParams.Tarifs
            Return Global.Core.MyParams.Tarifs.FirstOrDefault(Function(T) T.Name = Name)
        End SyncLock
    End Function

    ''' <summary>
    ''' Closes each message box or dialog other than Keep that comes up while Body runs (the
    ''' server's logon messages may bring up questions too); returns how many message boxes it
    ''' closed.
    ''' </summary>
    Friend Shared Function CloseDialogs(Keep As Form, Body As Action) As Integer
        Dim Closed As Integer = 0
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F In Application.OpenForms.Cast(Of Form).ToList
                                    If F IsNot Keep AndAlso F.Visible AndAlso F.Modal Then F.Close() : Closed += If(F.GetType.Name = "MessageBoxForm", 1, 0)
                                Next
                            End Sub
        Tm.Start()
        Body()
        Tm.Stop()
        Tm.Dispose()
        Return Closed
    End Function

    ''' <summary>
    ''' A new tariff with its cost and speed, sent by the window's OK, is on the server.
    ''' </summary>
    <Fact>
    Public Sub NewTariffReachesTheServer()
        LoggedOn(Sub(C)
                     Using F As New MellaRio.ADD_Tarif
                         F.PrepareNew()
                         F.Show()
                         F.NameText.Text = "Домашний"
                         F.DayCost.Text = "450"
                         F.RxText.Text = "20480"
                         F.TxText.Text = "10240"
                         Assert.Equal(0, CloseDialogs(F, Sub() F.OkButtonMain.PerformClick()))
                         Assert.True(WaitFor(Function() Not IsNothing(ServerTariff("Домашний"))), "the server has no new tariff")
                         Dim T = ServerTariff("Домашний")
                         Assert.Equal(450.0F, T.DayCost)
                         Assert.Equal(20480L, T.TopRx)
                         Assert.Equal(10240L, T.TopTx)
                         ' The window stays open, empty, for the next tariff.
                         Assert.True(F.Visible)
                         Assert.Equal("", F.NameText.Text)
                     End Using
                 End Sub)
    End Sub

    ''' <summary>
    ''' A tariff without a name is refused with a message and nothing is sent.
    ''' </summary>
    <Fact>
    Public Sub TariffWithoutNameIsRefused()
        LoggedOn(Sub(C)
                     Using F As New MellaRio.ADD_Tarif
                         F.PrepareNew()
                         F.Show()
                         F.NameText.Text = "  "
                         F.DayCost.Text = "100"
                         Assert.Equal(1, CloseDialogs(F, Sub() F.OkButtonMain.PerformClick()))
                         Threading.Thread.Sleep(1000)
                         Assert.Equal(1, Global.Core.MyParams.Tarifs.Count)
                         Assert.True(F.Visible)
                     End Using
                 End Sub)
    End Sub

    ''' <summary>
    ''' The server's tariff, shown in the window, gets a new cost; OK replaces it on the server.
    ''' </summary>
    <Fact>
    Public Sub TariffCostIsChangedOnTheServer()
        LoggedOn(Sub(C)
                     Using F As New MellaRio.ADD_Tarif
                         F.FillFromTariff(MellaRio.Core.MyParams.Tarifs.First(Function(T) T.Name = "Базовый"))
                         F.Show()
                         Assert.Equal("300", F.DayCost.Text)
                         F.DayCost.Text = "350"
                         F.OkButtonMain.PerformClick()
                         Assert.True(WaitFor(Function() ServerTariff("Базовый").DayCost = 350), "the server's tariff kept its cost")
                         Assert.Equal(71000000000001L, ServerTariff("Базовый").GUID)
                         Assert.Equal(1, Global.Core.MyParams.Tarifs.Count)
                         Assert.Equal(DialogResult.OK, F.DialogResult)
                     End Using
                 End Sub)
    End Sub

    ''' <summary>
    ''' The tariff's turbo and promised payment, chosen and switched on in the window, reach the
    ''' server with the tariff.
    ''' </summary>
    <Fact>
    Public Sub TariffTurboAndPromisedPaymentReachTheServer()
        LoggedOn(Sub(C)
                     Using F As New MellaRio.ADD_Tarif
                         F.FillFromTariff(MellaRio.Core.MyParams.Tarifs.First(Function(X) X.Name = "Базовый"))
                         F.Show()
                         F.TurbosBOX.SelectedIndex = 0
                         F.TurboEnabled.Checked = True
                         F.CreditsBOX.SelectedIndex = 0
                         F.DelayedFeeEnable.Checked = True
                         F.OkButtonMain.PerformClick()
                         Assert.True(WaitFor(Function() ServerTariff("Базовый").TurboEnabled), "the turbo did not reach the server")
                         Dim T = ServerTariff("Базовый")
                         Assert.Equal(71000000000002L, T.LinkedTurbo)
                         Assert.Equal(71000000000003L, T.LinkedDelayedPay)
                         Assert.True(T.DelayedFeeEnabled)
                     End Using
                 End Sub)
    End Sub

    ''' <summary>
    ''' Works the settings dialog Name that Open brings up, once its fields are shown: the text of
    ''' field Field is returned, replaced by NewText and sent with OK.
    ''' </summary>
    Private Shared Function WorkParamsDialog(Open As Action, Name As String, Field As Integer, NewText As String) As String
        Dim Shown As String = Nothing
        Dim Tm As New Timer With {.Interval = 200}
        AddHandler Tm.Tick, Sub()
                                Dim D = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(X) X.Name = Name AndAlso X.Visible)
                                Dim Box = If(IsNothing(D), Nothing, D.Controls.Find(Name & "_" & Field, True).FirstOrDefault)
                                If IsNothing(Box) Then Return
                                Tm.Stop()
                                Shown = Box.Text
                                Box.Text = NewText
                                Call CType(D.Controls.Find("OkButtonMain", True).First, Button).PerformClick()
                            End Sub
        Tm.Start()
        Open()
        Tm.Dispose()
        Return Shown
    End Function

    ''' <summary>
    ''' A payment system's settings from the settings window's menu, which its payment button shows:
    ''' the server's values are shown, one is changed and sent back, and asked for again the server
    ''' answers the new one.
    ''' </summary>
    <Fact>
    Public Sub PaymentSystemSettingsGoToTheServerAndBack()
        LoggedOn(Sub(C)
                     Global.Core.MyParams.Gorod74Login = "shop74"
                     Using F As New MellaRio.MyConfig_new
                         F.Show()
                         F.TabControl1.SelectedTab = F.TabPage3
                         F.Button4.PerformClick()
                         Assert.True(WaitFor(Function() F.OnlinePaymentContext.Visible), "the payment systems' menu did not open")
                         Assert.Equal("shop74", WorkParamsDialog(Sub() F.Gorod74_Menu.PerformClick(), "ONLINE_PAYMENT_GOROD74", 2, "shop75"))
                         Assert.True(WaitFor(Function() Global.Core.MyParams.Gorod74Login = "shop75"), "the server kept the old login")
                         SyncLock C.LastParams
                             C.LastParams.Clear()
                         End SyncLock
                         Assert.Equal("shop75", WorkParamsDialog(Sub() F.Gorod74_Menu.PerformClick(), "ONLINE_PAYMENT_GOROD74", 2, "shop75"))
                         Assert.Equal("shop75", MellaRio.Core.MyParams.Gorod74Login)
                     End Using
                 End Sub)
    End Sub

    ''' <summary>
    ''' The plug-in window writes the payment system's parameters to payment_params under the
    ''' names of its boxes, and tells the server to read them.
    ''' </summary>
    <Fact>
    Public Sub PaymentPluginParametersAreSaved()
        LoggedOn(Sub(C)
                     With MellaRio.Core.MyParams
                         .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
                     End With
                     Dim Db As MellaRio.ZentaLia.SQL = MellaRio.Core.GetNewSQLConnection(False, Nothing, False, False)
                     Db.ExecuteSQL("CREATE TABLE IF NOT EXISTS `payment_params` (`id` bigint(0) UNSIGNED NOT NULL, `name` tinytext NOT NULL, `type` tinyint(255) NOT NULL, `params` text NOT NULL, PRIMARY KEY (`id`));")
                     Db.ExecuteSQL("DELETE FROM `payment_params` WHERE `name` = 'PSB test';")
                     Using F As New MellaRio.AddPayment
                         F.EditPayment(MellaRio.ZentaLia.Settings.PaymentTypeID.PSB)
                         F.Show()
                         Assert.True(F.PSBpanel.Visible And Not F.PayeerPanel.Visible)
                         F.PSBNameText.Text = "PSB test"
                         F.PSBMerchantID.Text = "M-100"
                         F.PSBTerminalID.Text = "T-7"
                         F.PSB_isTest.Checked = True
                         F.OkButtonMain.PerformClick()
                         Assert.Equal(DialogResult.OK, F.DialogResult)
                     End Using
                     Dim Rows = Db.ReadSQLQuery("SELECT `type`, `params` FROM `payment_params` WHERE `name` = 'PSB test';")
                     Db.ConnectionClose()
                     Assert.Equal(1, Rows.Count)
                     Assert.Equal(CInt(MellaRio.ZentaLia.Settings.PaymentTypeID.PSB), CInt(Rows(0)(0)))
                     Dim Params = Split(CStr(Rows(0)(1)), "||")
                     Assert.Equal("M-100", Params(Array.IndexOf(Params, "PSBMerchantID") + 1))
                     Assert.Equal("T-7", Params(Array.IndexOf(Params, "PSBTerminalID") + 1))
                     Assert.Equal("True", Params(Array.IndexOf(Params, "PSB_isTest") + 1))
                 End Sub)
    End Sub

    ''' <summary>
    ''' A new tariff sent by the window goes before the server's archive tariff, which stays last:
    ''' the router window lists every tariff but the last, so the new one can be ticked there.
    ''' </summary>
    <Fact>
    Public Sub NewTariffLeavesTheArchiveLast()
        LoggedOn(Sub(C)
                     Using F As New MellaRio.ADD_Tarif
                         F.PrepareNew()
                         F.Show()
                         F.NameText.Text = "Дачный"
                         F.DayCost.Text = "100"
                         F.OkButtonMain.PerformClick()
                         Assert.True(WaitFor(Function() Not IsNothing(ServerTariff("Дачный")) AndAlso Global.Core.MyParams.Tarifs.Last.Archive), "the archive tariff is not last")
                     End Using
                 End Sub, Sub() Global.Core.AddArchive())
    End Sub
End Class
