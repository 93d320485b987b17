Imports Xunit
Imports ZentaLia

''' <summary>
''' The router-script interpreter (ScriptEngine) with the API functions of ApiCore, and the router
''' actions (DelayedAction2) queued on the stack the router worker (ProcessDelayedActions) takes
''' from.
''' </summary>
<Collection("Core state")>
Public Class ScriptAndDelayedTests

    ''' <summary>
    ''' Each test starts from the settings and lists the core starts from.
    ''' </summary>
    Public Sub New()
        Core.CreateParams(False)
    End Sub

    ''' <summary>
    ''' A script as the callers hand it over: its lines joined by ";".
    ''' </summary>
    Private Shared Function Run(GUID As Long, ParamArray Lines As String()) As ScriptEngine
        Dim SE As New ScriptEngine(String.Join(";", Lines), CStr(GUID))
        SE.RunScript()
        Return SE
    End Function

    <Fact>
    Public Sub ScriptWithVariablesIfElseAndGotoLoopGivesItsValues()
        Dim SE = Run(0,
            "VAR i = 0, odd = """", even = 0 // the counters",
            "LOOP:",
            "i = i + 1",
            "IF i MOD 2 = 0 THEN",
            "even = even + i",
            "ELSE",
            "odd = odd & ""o""",
            "END IF",
            "IF i < 5 THEN GOTO LOOP",
            "i = i * 10")

        Assert.False(SE.IsEror, SE.ErrorMesage)
        Assert.Equal(50.0, CDbl(SE.FindVariable("I").Value))
        Assert.Equal(6.0, CDbl(SE.FindVariable("even").Value))
        Assert.Equal("ooo", SE.FindVariable("odd").Value)
        Assert.Equal("56", SE.ProcessCommand("i + even", 0, False))
    End Sub

    <Fact>
    Public Sub FailingLineStopsTheRunWithItsPlaceUnlessTheScriptIgnoresErrors()
        Dim Lines = {"VAR a = 1", "a = a + 1", "a = b + 1", "a = 100"}
        Dim SE = Run(0, Lines)
        Assert.True(SE.IsEror)
        Assert.Contains("Unknown variable", SE.ErrorMesage)
        Assert.Equal(2, SE.ErrorPosY)
        Assert.Equal("a = b + 1", SE.EndCMD)
        Assert.Equal(2.0, CDbl(SE.FindVariable("a").Value))

        ' A block IF left open is reported before any statement runs.
        Dim Open = Run(0, "VAR a = 1", "IF a = 1 THEN", "a = 2")
        Assert.True(Open.IsEror)
        Assert.Equal(1, Open.ErrorPosY)
        Assert.Equal("", Open.FindVariable("a").Value)

        ' A saved script with IgnoreErrors goes on after the failing line.
        Dim SI As New ScriptInfo("ignoring", String.Join(vbLf, Lines), 1, Date.MinValue, 0, True, 7501000001, New Boolean(30) {}, New Boolean(23) {})
        SI.IgnoreErrors = True
        Core.MyParams.ScriptsList.Add(SI)
        Dim Ignoring = Run(SI.GUID, Lines)
        Assert.False(Ignoring.IsEror)
        Assert.Equal(100.0, CDbl(Ignoring.FindVariable("a").Value))
    End Sub

    <Fact>
    Public Sub ApiFunctionsAreCalledByNameAndGiveTheirResults()
        Dim SE = Run(0,
            "VAR parts(), joined, found, missing",
            "split(""a;b;c"", "";"", parts)",
            "joined = JOIN(parts, ""-"")",
            "found = ArraySearch(parts, ""b"")",
            "missing = ARRAYSEARCH(parts, ""d"")")

        Assert.False(SE.IsEror, SE.ErrorMesage)
        Assert.Equal({"a", "b", "c"}, CType(SE.FindVariable("parts").Value, String()))
        Assert.Equal("a-b-c", SE.FindVariable("joined").Value)
        Assert.Equal("True", SE.FindVariable("found").Value)
        Assert.Equal("False", SE.FindVariable("missing").Value)
        Assert.Equal("""900150983cd24fb0d6963f7d28e17f72""", SE.ProcessCommand("MD5(""abc"")", 0, False))

        Assert.Null(SE.ProcessCommand("NoSuchFunction(1)", 4, False))
        Assert.True(SE.IsEror)
        Assert.Equal(4, SE.ErrorPosY)
    End Sub

    <Fact>
    Public Sub DisconnectQueuesThePppRemovalAheadOnTheRouterOfTheSession()
        Dim PrevConn As New List(Of Settings.Connection)(Core.MyParams.ConnectParams)
        Dim PrevObjs As New List(Of MikroTikObjects)(Core.MyParams.MTikObjects)
        Try
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.MTikObjects.Clear()
            For Each GUID In {7502000001L, 7502000002L}
                ' Switched off, so no router thread is started for it.
                Dim C As New Settings.Connection(GUID)
                C.IP = "127.0.0.1"
                C.Enabled = False
                Core.MyParams.ConnectParams.Add(C)
            Next
            Core.ReFillMikroTiks(0, Core.TikActionInfo.Edit)
            Dim Tik = Core.MyParams.MTikObjects(0)
            Dim Other = Core.MyParams.MTikObjects(1)
            ' The router worker as the router thread sets it up.
            Tik.DelayedActionsObj = New ProcessDelayedActions
            Tik.DelayedActionsObj.Parent = Tik

            Dim U As New User
            Dim IP0 As New Settings.IP_MAC_Info("10.75.0.10", "", Core.ConvertIPtoINT("10.75.0.10"), "", 0, U)
            Dim IP1 As New Settings.IP_MAC_Info("10.75.0.11", "", Core.ConvertIPtoINT("10.75.0.11"), "", 0, U)
            U.Autorize.IP_MAC.AddRange({IP0, IP1})
            IP0.SetPPPActiveID("*1A", 7502000001)
            IP1.SetPPPActiveID("*1B", 7502000001)
            U.Billing.Connected = True
            Dim Queued As New Core.DelayedAction2(Nothing, IP0, Core.DelayedAction2.DelayedActionID.ARPrecordID, Nothing, Core.DelayedAction2.ActionType.Change)
            Core.AddToActionStack(Queued, Tik)

            Core.UserDisconnect(U, Core.InitiatorType.NoLog, 0)

            Assert.False(U.Billing.Connected)
            Assert.Empty(Other.DelayedActions2)
            Dim Stack = Tik.DelayedActions2
            Assert.Equal(3, Stack.Count)
            Assert.Same(Queued, Stack(2))
            Assert.All(Stack.Take(2), Sub(A)
                                          Assert.Equal(Core.DelayedAction2.DelayedActionID.PPPactiveID, A.Action)
                                          Assert.Equal(Core.DelayedAction2.ActionType.Remove, A.Action2)
                                      End Sub)
            Assert.Equal({IP1, IP0}, Stack.Take(2).Select(Function(A) A.IP).ToArray)

            ' Without a router to send to, a worker pass keeps the stack for later.
            Tik.DelayedActionsObj.Go(Tik.MyConnection)
            Assert.Equal(3, Stack.Count)

            ' The worker turns the head of the stack into the removal of that session.
            Dim CMD As New List(Of String)
            Tik.DelayedActionsObj.GetPPPactiveCMD(Stack(0), CMD, Tik.MyConnection)
            Assert.Equal({"/ppp/active/remove", "=.id=*1B"}, CMD.ToArray)
        Finally
            Core.MyParams.ConnectParams.Clear()
            Core.MyParams.ConnectParams.AddRange(PrevConn)
            Core.MyParams.MTikObjects.Clear()
            Core.MyParams.MTikObjects.AddRange(PrevObjs)
        End Try
    End Sub

    ''' <summary>
    ''' ResetChangeTarifDate clears the planned tariff change of the one client it is given.
    ''' </summary>
    <Fact>
    Public Sub ResetChangeTarifDateClearsTheDateOfASingleClient()
        Dim U As New User
        U.Autorize.Login = "change24"
        U.Billing.NextTarifChangeDate = New Date(2031, 1, 1)
        Core.UsersArray.Add(U)
        Try
            Dim SE = Run(0, "VAR done", "done = ResetChangeTarifDate(""change24"")")
            Assert.False(SE.IsEror, SE.ErrorMesage)
            Assert.Equal("True", SE.FindVariable("done").Value)
            Assert.Equal(Nothing, U.Billing.NextTarifChangeDate)
        Finally
            Core.UsersArray.Remove(U)
        End Try
    End Sub

    ''' <summary>
    ''' SetServicePersonalFee keeps the client's entry for the service as the new algorithm asks:
    ''' "as in service" removes it, a fee for a service without an entry adds one.
    ''' </summary>
    <Fact>
    Public Sub ServicePersonalFeeEntryFollowsTheNewAlgorithm()
        Dim S As New Settings.CustomServiceInfo("Fee24", 30, False, 0, 0, True, 50, False, 0, "", "", False, False, 0, 0, New List(Of Long), False)
        Core.MyParams.ClientServices.Add(S)
        Dim U As New User
        U.Autorize.Login = "fee24"
        U.Billing.ServicesWithPersonalFee.Add(New User.BillingInfo.ServicesPersonalFee(S.GUID, 100, CurServiceInfo.PersonalFeeAlgoritmType.Absolute, False, Date.MaxValue))
        Core.UsersArray.Add(U)
        Try
            Dim SE = Run(0, "SetServicePersonalFee(""fee24"", ""Fee24"", 0, 0)")
            Assert.False(SE.IsEror, SE.ErrorMesage)
            Assert.Empty(U.Billing.ServicesWithPersonalFee)
            SE = Run(0, "SetServicePersonalFee(""fee24"", ""Fee24"", 2, 150)")
            Assert.False(SE.IsEror, SE.ErrorMesage)
            Dim Entry = Assert.Single(U.Billing.ServicesWithPersonalFee)
            Assert.Equal(150.0F, Entry.PersonalFee)
            Assert.Equal(CurServiceInfo.PersonalFeeAlgoritmType.Absolute, Entry.PersonalFeeAlgoritm)
        Finally
            Core.UsersArray.Remove(U)
        End Try
    End Sub

    ''' <summary>
    ''' ResetCallerID clears the caller ID bound to the client's address it is given.
    ''' </summary>
    <Fact>
    Public Sub ResetCallerIDClearsTheCallerIDOfTheAddress()
        Dim U As New User
        U.Autorize.Login = "caller24"
        Dim IP As New Settings.IP_MAC_Info("10.24.0.7", "", Core.ConvertIPtoINT("10.24.0.7"), "", 0, U)
        IP.CallerID = "AA:BB:CC:DD:EE:24"
        U.Autorize.IP_MAC.Add(IP)
        Core.UsersArray.Add(U)
        Try
            Dim SE = Run(0, "VAR done", "done = ResetCallerID(""caller24"", ""10.24.0.7"")")
            Assert.False(SE.IsEror, SE.ErrorMesage)
            Assert.Equal("True", SE.FindVariable("done").Value)
            Assert.Equal("", IP.CallerID)
        Finally
            Core.UsersArray.Remove(U)
        End Try
    End Sub

End Class
