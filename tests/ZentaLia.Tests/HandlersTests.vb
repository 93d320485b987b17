Imports Xunit
Imports ZentaLia

''' <summary>
''' The server's command handlers as a console drives them through the dispatcher: their answers,
''' the clients a console has open, and the lists the consoles are sent again after a change.
''' </summary>
<Collection("Core state")>
Public Class HandlersTests

    Private Const CH1 As Char = ChrW(1)

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    ''' <summary>
    ''' A console logged on as cashier GUID (every permission when Admin is set), with no socket:
    ''' what is sent to it stays in its CMD_Stack.
    ''' </summary>
    Private Shared Function LoggedConsole(GUID As Long, Admin As Boolean) As Settings.ConnectedTerminalInfo
        Dim Perms As String = If(Admin, String.Join("||", Enumerable.Repeat("True", 120)), "")
        SyncLock Core.MyParams.CashiersList
            Core.MyParams.CashiersList.RemoveAll(Function(C) C.GUID = GUID)
            Core.MyParams.CashiersList.Add(New Settings.CashierInfo("cashier" & GUID, "pass", Perms, New List(Of String), "", GUID, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing))
        End SyncLock
        Return New Settings.ConnectedTerminalInfo(Nothing, GUID) With {.HandShake = True, .GoodLogin = True, .ParentCashierGUID = GUID, .ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.MikroREMOTE}
    End Function

    Private Shared Function Queued(T As Settings.ConnectedTerminalInfo) As List(Of String)
        SyncLock T.CMD_Stack
            Return T.CMD_Stack.Where(Function(C) Not IsNothing(C) AndAlso Not IsNothing(C.CMD)).Select(Function(C) C.CMD).ToList
        End SyncLock
    End Function

    ''' <summary>
    ''' An API terminal of the administrator cashier GUID, with client U in the clients' list.
    ''' </summary>
    Private Shared Function ApiWithClient(GUID As Long, U As User) As Settings.ConnectedTerminalInfo
        LoggedConsole(GUID, True)
        Core.UsersArray.Add(U)
        Return RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(X) X.GUID = GUID))
    End Function

    <Fact>
    Public Sub ParamsRequestIsAnsweredWithTheFieldsAndTheTag()
        Dim T = LoggedConsole(74901, True)
        Core.MyParams.UseKITonline = True
        Core.MyParams.KITonline_SMSafterPayText = "after pay"
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"GET_KITONLINE_PARAMS", "77"}, T)
        Dim Q = Queued(T)
        ' A flag goes as Int of the Boolean, whose value for True is the VB runtime's own (-1 or 1).
        Assert.Contains("SET_KITONLINE_PARAMS" & CH1 & Int(True) & CH1 & "0" & CH1 & "0" & CH1 & "after pay" & CH1, Q)
        Assert.Contains("WAITER" & CH1 & "77" & CH1 & "True", Q)
    End Sub

    <Fact>
    Public Sub ParamsRequestWithoutPermissionGetsNoParams()
        Dim T = LoggedConsole(74902, False)
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"GET_KITONLINE_PARAMS", "78"}, T)
        Assert.DoesNotContain(Queued(T), Function(C) C.StartsWith("SET_KITONLINE_PARAMS"))
    End Sub

    <Fact>
    Public Sub ClientOpenInAConsoleIsListedUntilItIsFreed()
        Dim T = LoggedConsole(74903, False)
        Dim SBG As New ServiceBG
        Core.NeedToResend_TempUsers = False
        SBG.ProcessCommand2({"ADD_TEMP_USER", "5551"}, T)
        Assert.True(Core.RecentlyEditedUsers.Exists(Function(R) R.GUID = 5551 And R.SessionID = CStr(T.TerminalGUID)))
        Assert.True(Core.NeedToResend_TempUsers)
        SBG.ProcessCommand2({"ADD_TEMP_USER", "5551"}, T)
        Assert.Equal(1, Core.RecentlyEditedUsers.FindAll(Function(R) R.GUID = 5551).Count)
        SBG.ProcessCommand2({"FREE_TEMP_USER", "5551"}, T)
        Assert.False(Core.RecentlyEditedUsers.Exists(Function(R) R.GUID = 5551))
    End Sub

    <Fact>
    Public Sub ChangeMadeInTheLocalWindowsIsPushedToTheConsoles()
        Dim T = LoggedConsole(74904, False)
        Dim SBG As New ServiceBG
        SyncLock SBG.ConnectedTerminals
            SBG.ConnectedTerminals.Add(T)
        End SyncLock
        Dim Prev = ServiceBG_Core.SVCc
        ServiceBG_Core.SVCc = SBG
        Try
            SBG.NeeedToUpdate_LiqPays = True
            Assert.True(Core.NeedToUpdate_LiqPays)
            SBG.CheckResend()
            Assert.Contains("UPDATE_LIQPAYS", Queued(T))
            Assert.False(SBG.NeeedToUpdate_LiqPays)
        Finally
            ServiceBG_Core.SVCc = Prev
            SyncLock SBG.ConnectedTerminals
                SBG.ConnectedTerminals.Remove(T)
            End SyncLock
        End Try
    End Sub

    <Fact>
    Public Sub SmsTextsOfEveryLanguageGoToTheConsole()
        Dim T = LoggedConsole(74905, True)
        If IsNothing(Core.MyParams.SMSInformer) Then Core.MyParams.SMSInformer = New Settings.SMSInformerInfo
        Core.MyParams.SMSInformer.SMSInformerTextCash = {"first text", "second text"}
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"GET_SMS_PARAMS", "79"}, T)
        Dim Msg = Queued(T).Find(Function(C) C.StartsWith("SET_SMS_PARAMS" & CH1))
        Assert.NotNull(Msg)
        Assert.Equal("first text/|\second text", Msg.Split(CH1)(8))
    End Sub

    ''' <summary>
    ''' A Win32 error (5, access denied) is logged with its own number.
    ''' </summary>
    <Fact>
    Public Sub Win32ErrorIsLoggedWithItsOwnNumber()
        Core.ErrorToLog(New ComponentModel.Win32Exception(5))
        Assert.StartsWith("[Err №5] ", Core.MyParams.ErrorsStack.Last)
    End Sub

    <Fact>
    Public Sub ClientAddressIsBuiltFromItsToponyms()
        Dim Prev = Core.MyParams.Toponyms
        Core.MyParams.Toponyms = New List(Of Settings.ToponymsClass) From {
            New Settings.ToponymsClass(10, "City", 0, 0), New Settings.ToponymsClass(11, "[Region]", 1, 10),
            New Settings.ToponymsClass(12, "Street", 2, 11), New Settings.ToponymsClass(13, "5", 3, 12),
            New Settings.ToponymsClass(14, "7", 6, 13)}
        Core.MyParams.UseApartmentPrefix = True
        Core.MyParams.ApartmentPrefix = "ap."
        Try
            Dim U As New User
            U.PersonalInfo.AddressComponents = {10, 11, 12, 13, -1, -1, 14}
            Assert.Equal("City, Street, 5, ap. 7", Core.GetAddressFromComponents(U))
            Assert.Equal("Street, 5, ap. 7", U.PersonalInfo.ShortAddress)
            U.PersonalInfo.AddressComponents = {-1, -1, -1, -1, -1, -1, -1}
            Assert.Equal("", Core.GetAddressFromComponents(U))
            Assert.Equal("", U.PersonalInfo.ShortAddress)
        Finally
            Core.MyParams.Toponyms = Prev
            Core.MyParams.UseApartmentPrefix = False
        End Try
    End Sub

    ''' <summary>
    ''' A tariff removed by an API terminal: it is gone, the removal is answered, and the routers
    ''' are set to sync their queues and address lists again.
    ''' </summary>
    <Fact>
    Public Sub TariffRemovedThroughTheApiQueuesTheRoutersSync()
        Dim PrevConn As New List(Of Settings.Connection)(Core.MyParams.ConnectParams)
        Dim PrevObjs As New List(Of MikroTikObjects)(Core.MyParams.MTikObjects)
        Try
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.MTikObjects.Clear()
            ' Switched off, so no router thread is started for it.
            Core.MyParams.ConnectParams.Add(RouterTests.Router(7490600001L))
            Core.ReFillMikroTiks(0, Core.TikActionInfo.Edit)
            LoggedConsole(74906, True)
            Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(X) X.GUID = 74906))
            Dim SBG As New ServiceBG
            Core.BG_Worker = New BG_Class
            Dim Old As New Settings.TarifInfo("Old", 0, "10", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0)
            Core.MyParams.Tarifs.Add(Old)
            Dim Tik = Core.MyParams.MTikObjects(0)
            Tik.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(Tik)}
            Tik.NeedToSync = False

            SBG.ProcessCommand2({"REMOVE_TARIF", "2", CStr(Old.GUID)}, T)
            Assert.True(MyConfigTests.PumpUntil(Function() Tik.NeedToSync, 10), "no router sync")
            Assert.DoesNotContain(Old, Core.MyParams.Tarifs)
            Assert.Contains("WAITER" & CH1 & "2" & CH1 & "True", Queued(T))
            Assert.Contains(SyncStates.SyncActions.OnlyQueueTree, Tik.MT_Sync.OnlyActionList)
            Assert.Contains(SyncStates.SyncActions.OnlyAdrList, Tik.MT_Sync.OnlyActionList)
        Finally
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.ConnectParams.AddRange(PrevConn)
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.MTikObjects.AddRange(PrevObjs)
        End Try
    End Sub

    ''' <summary>
    ''' An API terminal sets the personal fee of a client's service: the fee is the value sent.
    ''' </summary>
    <Fact>
    Public Sub ServiceFeeSetThroughTheApiIsTheValueSent()
        Dim U As New User(False)
        U.Billing.CurServices.Add(New CurServiceInfo(U, 7490701, Now, "", 0, Now, "", Date.MaxValue))
        Dim T = ApiWithClient(74907, U)
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"SET_SERVICE_HANDLER_DATA", "3", CStr(U.Autorize.ShortGUID), "7490701", "0", "150"}, T)
        Assert.Contains("WAITER" & CH1 & "3" & CH1 & "True", Queued(T))
        Assert.Equal(150D, U.Billing.CurServices(0).PersonalFee)
    End Sub

    ''' <summary>
    ''' An API terminal sets a group's guaranteed speed: the group takes the value sent, and its
    ''' switch of the guaranteed speed stays as it was.
    ''' </summary>
    <Fact>
    Public Sub GroupGuaranteedSpeedSetThroughTheApiIsTheValueSent()
        Dim G As New Settings.GroupInfo("North", 7491001001001, "", 0, 0)
        Core.MyParams.Groups.Add(G)
        LoggedConsole(74910, True)
        Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(X) X.GUID = 74910))
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"SET_GROUP_DATA", "7", CStr(G.GUID), "1", "9", "12.5"}, T)
        Assert.Contains("WAITER" & CH1 & "7" & CH1 & "True", Queued(T))
        Assert.Equal(12.5F, G.AbsoluteSpeedProz)
        Assert.False(G.AbsoluteSpeed)
    End Sub

    ''' <summary>
    ''' The same time interval given to a client twice through the API is kept once; one whose
    ''' start hour is after its end hour is refused and leaves it.
    ''' </summary>
    <Fact>
    Public Sub TimeIntervalAddedTwiceThroughTheApiIsKeptOnce()
        Dim U As New User(False)
        Dim T = ApiWithClient(74908, U)
        Dim SBG As New ServiceBG
        For Each Id In {"4", "5"}
            SBG.ProcessCommand2({"SET_SPEED_AND_TIME_INTERVAL", Id, CStr(U.Autorize.ShortGUID), "0", "6", "10", "15", "1000", "1000", "8", "day"}, T)
        Next
        Assert.Contains("WAITER" & CH1 & "5" & CH1 & "True", Queued(T))
        Assert.Single(U.Billing.TimeBilling.TimeBillingData, Function(D) D.StartsWith("10:00  --  15:00||"))

        SBG.ProcessCommand2({"SET_SPEED_AND_TIME_INTERVAL", "6", CStr(U.Autorize.ShortGUID), "0", "6", "20", "5", "2000", "2000", "8", "night"}, T)
        Assert.Contains("WAITER_BAD" & CH1 & "6" & CH1 & "Invalid time interval!", Queued(T))
        Assert.Equal(1, U.Billing.TimeBilling.TimeBillingData.Length)
        Assert.StartsWith("10:00  --  15:00||", U.Billing.TimeBilling.TimeBillingData(0))
    End Sub

    ''' <summary>
    ''' A router interface's time interval whose start hour is after its end hour is refused
    ''' through the API and leaves the interface's intervals.
    ''' </summary>
    <Fact>
    Public Sub RouterTimeIntervalWithItsStartAfterItsEndIsRefused()
        Dim PrevConn As New List(Of Settings.Connection)(Core.MyParams.ConnectParams)
        Try
            Dim C = RouterTests.Router(7491100001L)
            Dim I As New InterfaceBallanceInfo("ether2", 0, 0, 0, False, True, New User.TimeBillingInfo({}, {}, {}, {}, {"10:00  --  15:00||1000||1000||8||day||123"}, {}), True, 7491100002L, "", 0, C)
            C.InterfaceBallance.Add(I)
            Core.MyParams.ConnectParams.Add(C)
            LoggedConsole(74911, True)
            Dim T = RestartTests.ApiTerminal(Core.MyParams.CashiersList.Single(Function(X) X.GUID = 74911))
            Dim SBG As New ServiceBG
            SBG.ProcessCommand2({"SET_SPEED_AND_TIME_INTERVAL_FOR_MIKROTIK2", "3", CStr(C.GUID), CStr(I.GUID), "0", "6", "20", "5", "2000", "2000", "8", "night"}, T)
            Assert.Contains("WAITER_BAD" & CH1 & "3" & CH1 & "Invalid time interval!", Queued(T))
            Assert.Equal({"10:00  --  15:00||1000||1000||8||day||123"}, I.TimeBilling.TimeBillingData)
        Finally
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.ConnectParams.AddRange(PrevConn)
        End Try
    End Sub

    ''' <summary>
    ''' A contract that another client already has is refused through the API, with the refusal as
    ''' the one answer.
    ''' </summary>
    <Fact>
    Public Sub ContractOfAnotherClientIsRefusedWithOneAnswer()
        Dim Other As New User(False)
        Other.PersonalInfo.Contract = "123456"
        Core.UsersArray.Add(Other)
        Dim U As New User(False)
        Dim T = ApiWithClient(74909, U)
        Dim SBG As New ServiceBG
        SBG.ProcessCommand2({"SET_PERSONAL_INFO", "6", CStr(U.Autorize.ShortGUID), "9", "123456"}, T)
        Assert.Equal({"WAITER_BAD" & CH1 & "6" & CH1 & "Client with contract '123456' already exist!"}, Queued(T).Where(Function(C) C.StartsWith("WAITER")))
        Assert.NotEqual("123456", U.PersonalInfo.Contract)
    End Sub

End Class
