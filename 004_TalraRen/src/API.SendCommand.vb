Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text

Partial Public Class API

#Region "Connection"

    ''' <summary>
    ''' Reads of a cached object reload it from the server once AutoUpdateInterval seconds have
    ''' passed since its last load, and a change made through the library reloads it at once.
    ''' </summary>
    Public AutoUpdate As Boolean = True
    Public AutoUpdateInterval As Integer = 60

    Friend ReadOnly Property isConnected As Boolean
        Get
            Return Not IsNothing(SVC_Connector) AndAlso SVC_Connector.GoodLogin AndAlso Not SVC_Connector.Disposed
        End Get
    End Property

    ''' <summary>
    ''' Waits for the server's answer to the request ID (WAITER, ID, answer...) and returns its
    ''' fields, or, with AsWaiterInfo, the WaiterInfo, which then stays queued so that a later call
    ''' may read the same answer. LongWait gives a list more time; WithStream puts the answer's
    ''' payload in WaiterInfo.MS. A refusal (WAITER_BAD) throws the server's message; after the
    ''' wait (or a lost connection) the result is Nothing.
    ''' </summary>
    Friend Function GetWaiter(ID As Long, AsWaiterInfo As Boolean, LongWait As Boolean, WithStream As Boolean) As Object
        Const MaxWait As Integer = 180
        Dim Till = Now.AddSeconds(If(LongWait, MaxWait, 40))
        Do While isConnected AndAlso Now < Till
            SyncLock SVC_Connector.Waiters
                ' Answers older than the longest wait have no reader any more.
                SVC_Connector.Waiters.RemoveAll(Function(W) (Now - W.Received).TotalSeconds > MaxWait)
                Dim Found = SVC_Connector.Waiters.Find(Function(W) W.GUID = ID)
                If Not IsNothing(Found) Then
                    If Found.Res(0) = "WAITER_BAD" Then
                        SVC_Connector.Waiters.Remove(Found)
                        Throw New Exception("WAITER_BAD: " & If(Found.Res.Length > 2, Found.Res(2), ""))
                    End If
                    If Not AsWaiterInfo Then
                        SVC_Connector.Waiters.Remove(Found)
                        Return Found.Res
                    End If
                    If WithStream Then Found.MS = New MemoryStream(Encoding.UTF8.GetBytes(String.Join(vbSOH, Found.Res, 2, Found.Res.Length - 2)))
                    Return Found
                End If
            End SyncLock
            Threading.Thread.Sleep(2)
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' The rights of the logged-on cashier ("True||False||..." in CashierPermission order), taken
    ''' from his entry in the cashier list (CASHIERS_LIST).
    ''' </summary>
    Friend Permissions As String

    Private Function CheckPermission(Permission As CashierPermission) As Boolean
        If IsNothing(Permissions) Then
            GetCashiers()
            If IsNothing(Permissions) Then Permissions = ""
        End If
        Dim P = Split(Permissions, "||")
        Return P.Length > Permission AndAlso CBool(P(Permission))
    End Function

    ''' <summary>
    ''' Sends Command with a new request number and Args, and returns the first field of the
    ''' answer: True, or what the command answers (a new GUID, a record). A refusal or a timeout
    ''' is logged and gives False.
    ''' </summary>
    Private Function SendCommand(Command As String, ParamArray Args() As Object) As Object
        If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
        Try
            Dim ReqGuid As Long = GetRandomString(16, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim SB As New StringBuilder
            AddArgsToString(SB, ReqGuid, Args)
            SVC_Connector.Send(Command & ChrW(1) & SB.ToString, Nothing)
            Return GetWaiter(ReqGuid, False, False, False)(2)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

#End Region

#Region "Setters of objects (GUID, parameter, value)"

    Friend Function SetTurboData(TurboGUID As Long, Param As TurboSetDataInfo, Value As Object) As Boolean
        Return SendCommand("SET_TURBO_DATA", TurboGUID, Param, Value)
    End Function

    Friend Function SetInformingServiceData(ServiceGUID As Long, Param As InformingSetDataInfo, Value As Object) As Boolean
        Return SendCommand("SET_INFORMING_DATA", ServiceGUID, Param, Value)
    End Function

    Friend Function SetServiceData(Service As Service, Param As ServiceParamsInfo, Value As Object) As Boolean
        Return SendCommand("SET_SERVICE_DATA", Service._GUID, Param, Value)
    End Function

    Friend Function SetTelnetParam(Telnet As TelnetConnection, Param As TelnetParams, Value As Object) As Boolean
        Return SendCommand("SET_TELNET_DATA", Telnet._GUID, Param, Value)
    End Function

    ''' <summary>
    ''' A range is sent as its two ends joined by LimiterForAddCommads.
    ''' </summary>
    Friend Function SetPoolData(Pool As IPPool, Param As PoolParamsInfo, Value As Object) As Boolean
        If TypeOf Value Is Array Then Value = Join(CType(Value, Object()), LimiterForAddCommads)
        Return SendCommand("SET_POOL_DATA", Pool._GUID, Param, Value)
    End Function

    ''' <summary>
    ''' Linked tariffs go as their GUIDs joined by "~", linked groups as "group*tariff*tariff"
    ''' joined by "~"; the access of an hour as day, hour and access.
    ''' </summary>
    Friend Function SetCashierData(CashierGUID As Long, Param As CashierParamsInfo, ParamArray Value() As Object) As Boolean
        Dim V As Object = Value
        If TypeOf Value(0) Is List(Of Long) Then
            V = Join(CType(Value(0), List(Of Long)).Select(Function(G) CStr(G)).ToArray, "~")
        ElseIf TypeOf Value(0) Is ReadOnlyCollection(Of Cashier.LinkedTarifsFromGroupsInfo) Then
            V = Join(CType(Value(0), ReadOnlyCollection(Of Cashier.LinkedTarifsFromGroupsInfo)).Select(Function(L) Join({CStr(L.Group._GUID)}.Concat(L.LinkedTarifs.Select(Function(T) CStr(T._GUID))).ToArray, "*")).ToArray, "~")
        End If
        Return SendCommand("SET_CASHIER_DATA", CashierGUID, Param, V)
    End Function

    ''' <summary>
    ''' The server answers a change of a queued SMS with the SMS's record. A time goes as
    ''' DateToBinary, a client as his GUID.
    ''' </summary>
    Friend Function SetSMSSchedulerParam(SMS As SMSscheduler, Param As SMS_SchedulerParams, Value As Object) As Boolean
        If TypeOf Value Is Date Then Value = DateToBinary(Value)
        If TypeOf Value Is Client Then Value = CType(Value, Client)._GUID
        Dim Answer = SendCommand("EDIT_SMS", SMS._GUID, Param, Value)
        Return TypeOf Answer Is String AndAlso CStr(Answer).StartsWith("<")
    End Function

    ''' <summary>
    ''' A client's billing value (BillingSetDataInfo): a date goes as DateToBinary.
    ''' </summary>
    Friend Function SetBillingData(ClientGUID As Long, Param As BillingSetDataInfo, Value As Object) As Boolean
        If TypeOf Value Is Date Then Value = DateToBinary(Value)
        Return SendCommand("SET_BILLING_DATA", ClientGUID, Param, Value)
    End Function

    ''' <summary>
    ''' A custom field of the client's personal data (PersonalDataType.Field).
    ''' </summary>
    Friend Function SetPersonalInfo(ClientGUID As Long, PersonalInfoType As Client.PersonalDataInfo.PersonalDataType, Field As Client.PersonalDataInfo.FieldInfo, Value As Object) As Object
        Return SetPersonalInfo(ClientGUID, PersonalInfoType, New Object() {Field, Value})
    End Function

    Friend Function RemoveRADIUSattr(Parent As Object, Attr As RADIUS_Attribute_Info) As Boolean
        If TypeOf Parent Is Tariff Then Return SendCommand("REMOVE_RADIUS_ATTR_FROM_TARIFF", CType(Parent, Tariff)._GUID, Attr._GUID)
        Return SendCommand("REMOVE_RADIUS_ATTR_FROM_GROUP", CType(Parent, Group)._GUID, Attr._GUID)
    End Function

    Friend Function RemoveSMS(SMS As SMSscheduler) As Boolean
        Return SendCommand("REMOVE_SMS", SMS._GUID)
    End Function

#End Region

#Region "Clients"

    Friend Function SetName(ClientGUID As Long, Name As String) As Boolean
        Return SendCommand("SET_NAME", ClientGUID, Name)
    End Function

    ''' <summary>
    ''' Switches the client on (True) or off.
    ''' </summary>
    Friend Function SetClientState(ClientGUID As Long, Enabled As Boolean) As Boolean
        Return SendCommand("SET_USERS_STATE", Enabled, ClientGUID)
    End Function

    Friend Function SetBlockedState(ClientGUID As Long, Blocked As Boolean) As Boolean
        Return SendCommand("SET_BLOCKED_STATE", Blocked, ClientGUID)
    End Function

    Friend Function SendEmail2(ClientGUID As Long, Text As String, Theme As String) As Boolean
        Return SendCommand("SEND_EMAIL", ClientGUID, Text, Theme)
    End Function

    ''' <summary>
    ''' Moves the client to the removed clients.
    ''' </summary>
    Friend Function RemoveClient(ClientGUID As Long) As Boolean
        Return SendCommand("REMOVE_USER", ClientGUID)
    End Function

    ''' <summary>
    ''' Deletes a removed client for good.
    ''' </summary>
    Friend Function DeleteClient(ClientGUID As Long) As Boolean
        Return SendCommand("REMOVE_REMOVED_USER", ClientGUID)
    End Function

    Friend Function RestoreClient(ClientGUID As Long) As Boolean
        Return SendCommand("RESTORE_REMOVED_USER", ClientGUID)
    End Function

    Friend Function DisconnectClient(ClientGUID As Long) As Boolean
        Return SendCommand("USERS_DISCONNECT", ClientGUID)
    End Function

    ''' <summary>
    ''' The clients of the tariff (all of them, or the one with ClientLogin or ClientGUID), from the
    ''' client list.
    ''' </summary>
    Friend Function GetUsersFromTariff(Tariff As Tariff, ClientLogin As String, ClientGUID As Long) As ReadOnlyCollection(Of Client)
        Dim All = GetClients()
        If IsNothing(All) Then Return Nothing
        Return All.Where(Function(C) C.Billing._Tariff Is Tariff OrElse (Not IsNothing(C.Billing._Tariff) AndAlso C.Billing._Tariff._GUID = Tariff._GUID)).ToList.AsReadOnly
    End Function

    Friend Function GetUsersFromTariff2(Tariff As Tariff, ClientLogin As String, ClientGUID As Long) As Client
        Dim All = GetUsersFromTariff(Tariff, ClientLogin, ClientGUID)
        If IsNothing(All) Then Return Nothing
        ClientLogin = ClientLogin.ToUpper
        For Each C In All
            If ClientLogin.Length > 2 Then
                If C.Authorize._Accounts.Exists(Function(A) A._LoginUP = ClientLogin) Then Return C
            ElseIf C.GUID = ClientGUID Then
                Return C
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Refresh of cached objects"

    ''' <summary>
    ''' The lists the server sends with the tariff dependences (routers, interfaces, pools,
    ''' telnet connections, scripts, services).
    ''' </summary>
    Friend Sub GetInterfaces()
        SendCommand("GET_TARIFF_DEPENDENCE")
    End Sub

    Friend Function _GetTariff(TariffGUID As Long) As Tariff
        GetTariffs()
        Return FindTarifIndexFromGUID(TariffGUID)
    End Function

    Friend Function _GetGroup(GroupGUID As Long) As Group
        GetGroups()
        Return FindGroupIndexFromGUID(GroupGUID)
    End Function

    Friend Function _GetIPPools(PoolGUID As Long) As IPPool
        GetInterfaces()
        Return FindDHCPPoolIndexFromGUID(PoolGUID)
    End Function

    Friend Function _GetInterfaces(InterfaceGUID As Long) As LANInterface
        GetInterfaces()
        Return FindInterfaceIndexFromGUID(InterfaceGUID)
    End Function

    Friend Function _GetScripts(ScriptGUID As Long) As Script
        GetScripts()
        Return FindScriptIndexFromGUID(ScriptGUID)
    End Function

    ''' <summary>
    ''' The queued SMS from the server's SMS queue (GET_SMS_STACK).
    ''' </summary>
    Friend Function _GetSMSScheduler(SMSGUID As Long) As SMSscheduler
        Dim Answer = SendCommand("GET_SMS_STACK")
        If Not TypeOf Answer Is String Then Return Nothing
        Dim Doc As New Xml.XmlDocument
        Doc.LoadXml(Answer)
        Return Get_SMS_STACK_FromXML(Doc.SelectSingleNode("/SMS_STACK_Items/SMS_STACK_Item[@GUID='" & SMSGUID & "']"))
    End Function

#End Region

End Class
