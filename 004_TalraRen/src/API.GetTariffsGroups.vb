' Logs on to the billing service through a ServiceConnector, then fetches tariffs, groups,
' cashiers, services, telnet entries, MikroTik entries and money accounts by request and reply.
' Each getter checks isConnected, makes a numeric request id, sends a command name joined to its
' arguments by ChrW(1), and waits for that id through GetWaiter. The single-item getters parse XML
' from the waiter's Res(2). The list getters return the shared lists once the third element of
' GetWaiter's result is true. The constructor must finish first, because it creates the connector
' and every list the getters read.
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Xml

Partial Public Class API

    ''' <summary>
    ''' Shared result lists. The getters below return or search them after the wait for their
    ''' request succeeds, and within this file they are only created and read.
    ''' </summary>
    Friend TarifsOUT As List(Of Tariff)
    Friend GroupsOUT As List(Of Group)
    Friend Cashiers As List(Of Cashier)
    Friend ServicesObj As List(Of Service)

#Region "Constructor"

    ''' <summary>
    ''' Connects to the billing service at Server:Port (its console/API port, MikroREMOTE_Port)
    ''' and logs on as the cashier Login, whom the server must allow the API (UseAPI_Engine).
    ''' Throws when the server cannot be reached or refuses the logon (its answer, e.g.
    ''' "BAD_LOGIN -1", in the message).
    ''' </summary>
    Public Sub New(Server As String, Port As Integer, Login As String, Password As String)
        ' GetAnyTariff, GetAnyGroup and GetArchiveTariff pass API_BG as the owner of the objects
        ' they build, so it must be set before they are used.
        API_BG = Me
        DVD = ChrW(3)
        BILL_Crp = New Crypto
        ' The PPP methods in the order of AuthorizationType from PPP_Any (2) on.
        PPP_Auth = New List(Of String) From {"any", "async", "l2tp", "ovpn", "pppoe", "pptp", "sstp"}
        ' Every list is created before Connect, so none of them is Nothing once the connector is
        ' running.
        Tarifs = New List(Of Tariff)
        TarifsOUT = New List(Of Tariff)
        Groups = New List(Of Group)
        GroupsOUT = New List(Of Group)
        Cashiers = New List(Of Cashier)
        ServicesObj = New List(Of Service)
        Telnets = New List(Of TelnetConnection)
        Scripts = New List(Of Script)
        MikroTiks = New List(Of MikroTik)
        Interfaces = New List(Of LANInterface)
        DHCPPools = New List(Of IPPool)
        MoneyAccounts = New List(Of MoneyAccountInfo)
        FieldsList = New List(Of Fields)
        SVC_Connector = New ServiceConnector(Server, Port, Login, Password, GetType(ServiceConnector_Core)) With {.ConnectionType = "API_Engine", .API_Parent = Me}
        SVC_Connector.Connect()
        SVC_Connector_Thread = SVC_Connector.Thread
        ' Polls every 10 ms for at most 30 seconds. The loop ends on a good logon, on any logon
        ' answer or at the deadline, so a refusal stops the wait at once instead of after 30
        ' seconds.
        Dim Till = Now.AddSeconds(30)
        Do Until SVC_Connector.GoodLogin OrElse Not IsNothing(SVC_Connector.LoginResult) OrElse Now > Till
            Threading.Thread.Sleep(10)
        Loop
        If Not SVC_Connector.GoodLogin Then
            ' If no answer arrived before the deadline, LoginResult is still Nothing and the
            ' message reads "MikroBILL refused the logon: TIMEOUT". Close runs before the throw so
            ' the started connector is shut down.
            Dim Answer As String() = If(SVC_Connector.LoginResult, {"TIMEOUT"})
            Close()
            Throw New Exception("MikroBILL refused the logon: " & Join(Answer, " "))
        End If
    End Sub

#End Region

#Region "Getters"

    ''' <summary>
    ''' Fetches one telnet entry by the given id and parses the root TelnetItem element of the
    ''' reply.
    ''' </summary>
    Friend Function _GetTelnet(GroupGUID As Long) As TelnetConnection
        ' This check sits outside the Try, so it reaches the caller. Anything thrown inside the
        ' Try is only logged, and the method then returns Nothing.
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            ' The request id is 16 random digits converted to Long. The largest possible value,
            ' 9999999999999999, is far below Long.MaxValue, so the conversion cannot overflow.
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID, GroupGUID)
            ' Wire format: the command name, ChrW(1), then the arguments that AddArgsToString
            ' wrote, with the request id first.
            SVC_Connector.Send("GET_ONE_TELNET" + ChrW(1) + tmpSB.ToString, Nothing)

            ' With True as its second argument, a WaiterInfo result means an answer arrived. Any
            ' other result is treated as a timeout.
            Dim Waiter As Object = GetWaiter(Req_GUID, True, False, False)
            If TypeOf Waiter Is WaiterInfo Then
                Dim _Waiter As WaiterInfo = Waiter
                If Not IsNothing(_Waiter) Then
                    Dim xmlDoc = New XmlDocument()
                    xmlDoc.LoadXml(_Waiter.Res(2))
                    Dim elements As XmlNodeList = xmlDoc.SelectNodes("/TelnetItem")
                    ' If the reply has no TelnetItem root, Item(0) is Nothing and the parse
                    ' throws. That is logged and Nothing is returned.
                    Return GetTelnetFromXML(elements.Item(0))
                End If
            Else
                ' Thrown inside the Try, so it is caught below and logged. The caller gets
                ' Nothing, not an exception.
                Throw New Exception("Request timeout!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same request pattern as _GetTelnet, but the MikroTik is built from the value of the first
    ''' attribute on the MikroTikItem root, not from the element itself.
    ''' </summary>
    Friend Function _GetMikroTik(MikroTikGUID As Long) As MikroTik
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID, MikroTikGUID)
            SVC_Connector.Send("GET_MIKROTIK" + ChrW(1) + tmpSB.ToString, Nothing)

            Dim Waiter As Object = GetWaiter(Req_GUID, True, False, False)
            If TypeOf Waiter Is WaiterInfo Then
                Dim _Waiter As WaiterInfo = Waiter
                If Not IsNothing(_Waiter) Then
                    Dim xmlDoc = New XmlDocument()
                    xmlDoc.LoadXml(_Waiter.Res(2))
                    Dim elements As XmlNodeList = xmlDoc.SelectNodes("/MikroTikItem")
                    Return GetMikrotikFromString2(elements.Item(0).Attributes(0).Value)
                End If
            Else
                Throw New Exception("Request timeout!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Friend Function _GetCashier(GroupGUID As Long) As Cashier
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID, GroupGUID)
            SVC_Connector.Send("GET_CASHIER" + ChrW(1) + tmpSB.ToString, Nothing)

            Dim Waiter As Object = GetWaiter(Req_GUID, True, False, False)
            If TypeOf Waiter Is WaiterInfo Then
                Dim _Waiter As WaiterInfo = Waiter
                If Not IsNothing(_Waiter) Then
                    Dim xmlDoc = New XmlDocument()
                    xmlDoc.LoadXml(_Waiter.Res(2))
                    Dim elements As XmlNodeList = xmlDoc.SelectNodes("/CashierItem")
                    Return GetCashierFromXML(elements.Item(0), False, 999)
                End If
            Else
                Throw New Exception("Request timeout!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Calls GetTariffDependence before sending GET_TARIFS. The result is a read-only wrapper over
    ''' the live TarifsOUT list, so a later refresh of that list shows through it. A false wait
    ''' result returns Nothing without logging.
    ''' </summary>
    Public Function GetTariffs() As ReadOnlyCollection(Of Tariff)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffDependence()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_TARIFS" + ChrW(1) + tmpSB.ToString, Nothing)

            ' With False as its second argument, the waiter's result is indexed late-bound, and
            ' its third element decides success.
            If GetWaiter(Req_GUID, False, False, False)(2) Then
                Return TarifsOUT.AsReadOnly
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetTariffs(TariffName As String) As Tariff
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffDependence()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_TARIFS" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                ' Matching ignores case: the argument is uppercased and compared to _NameUP, so
                ' "basic" finds a tariff whose _NameUP is "BASIC". No match throws inside the Try,
                ' so the caller gets Nothing after a log entry, and a Nothing name does the same
                ' through a NullReferenceException.
                TariffName = TariffName.ToUpper
                For Each xTariff In TarifsOUT
                    If xTariff._NameUP = TariffName Then Return xTariff
                Next
                Throw New Exception("Tariff not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Built locally with no request and no connection check. The Tariff here and the Group from
    ''' GetAnyGroup carry the same GUID value.
    ''' </summary>
    Public Function GetAnyTariff() As Tariff
        Return New Tariff(12211221122112, "ANY TARIFF", API_BG)
    End Function

    Public Function GetAnyGroup() As Group
        Return New Group(12211221122112, "ANY GROUP", API_BG)
    End Function

    ''' <summary>
    ''' Also built locally with a fixed GUID, so it works even while disconnected.
    ''' </summary>
    Public Function GetArchiveTariff() As Tariff
        Return New Tariff(777777777777, "ARCHIVE TARIFF", API_BG)
    End Function

    ''' <summary>
    ''' Same flow as GetTariffs, using GET_GROUPS and GroupsOUT.
    ''' </summary>
    Public Function GetGroups() As ReadOnlyCollection(Of Group)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffDependence()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_GROUPS" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                Return GroupsOUT.AsReadOnly
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Name lookup works like GetTariffs(TariffName): uppercase compare against _NameUP, and a miss
    ''' is logged and returns Nothing.
    ''' </summary>
    Public Function GetGroups(GroupName As String) As Group
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffDependence()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_GROUPS" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                GroupName = GroupName.ToUpper
                For Each xGroup In GroupsOUT
                    If xGroup._NameUP = GroupName Then Return xGroup
                Next
                Throw New Exception("Group not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Refreshes tariffs and groups first and discards their results. Those methods log their own
    ''' failures, so a failure there does not stop the cashier request, and one call sends three
    ''' requests.
    ''' </summary>
    Public Function GetCashiers() As ReadOnlyCollection(Of Cashier)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffs()
            GetGroups()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_CASHIERS" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                Return Cashiers.AsReadOnly
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetCashiers(CashierName_Or_Login As String) As Cashier
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            GetTariffs()
            GetGroups()
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_CASHIERS" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                For Each xCashier In Cashiers
                    ' The name is compared without regard to case, but the login must match
                    ' exactly, case included. Or evaluates both sides, so a Nothing Name throws
                    ' even when the login would match.
                    If xCashier.Name.ToUpper = CashierName_Or_Login.ToUpper Or xCashier.Login = CashierName_Or_Login Then Return xCashier
                Next
                Throw New Exception("Cashier not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike tariffs, groups and cashiers, services are requested with no dependency refresh
    ''' first.
    ''' </summary>
    Public Function GetServices() As ReadOnlyCollection(Of Service)
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_SERVICES" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                Return ServicesObj.AsReadOnly
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetServices(ServiceName As String) As Service
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_SERVICES" + ChrW(1) + tmpSB.ToString, Nothing)

            If GetWaiter(Req_GUID, False, False, False)(2) Then
                ServiceName = ServiceName.ToUpper
                For Each xService In ServicesObj
                    If xService._NameUP = ServiceName Then Return xService
                Next
                Throw New Exception("Service not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The wait result is ignored and ServicesObj is searched anyway, so a timed-out request can
    ''' still match an entry already in the list. Unlike the public getters, a miss throws to the
    ''' caller instead of returning Nothing.
    ''' </summary>
    Private Function _GetService(ServiceGUID As Long) As Service
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_SERVICES" + ChrW(1) + tmpSB.ToString, Nothing)

            GetWaiter(Req_GUID, False, False, False)
            For Each xService In ServicesObj
                If xService.GUID = ServiceGUID Then Return xService
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Reached on a miss or after a logged exception, so every failure ends as this exception.
        Throw New Exception("Service not found!")
    End Function

    ''' <summary>
    ''' Returns whatever FindMoneyAccountFromGUID gives after the GET_MONEY_ACCOUNTS wait, whether
    ''' or not the wait succeeded.
    ''' </summary>
    Private Function _GetMoneyAccount(MoneyAccGUID As Long) As MoneyAccountInfo
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim Req_GUID As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim tmpSB As New StringBuilder
            AddArgsToString(tmpSB, Req_GUID)
            SVC_Connector.Send("GET_MONEY_ACCOUNTS" + ChrW(1) + tmpSB.ToString, Nothing)

            GetWaiter(Req_GUID, False, False, False)
            Return FindMoneyAccountFromGUID(MoneyAccGUID)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Only reached after an exception inside the Try. That exception is logged and then
        ' replaced by this new one, which the caller receives.
        Throw New Exception("Service not found!")
    End Function

#End Region

End Class
