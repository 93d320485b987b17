' Wraps requests to the billing service: each public getter checks isConnected, makes a request id
' from 16 random digits, sends a command and its arguments through SVC_Connector.Send joined by
' Chr(1), then waits on GetWaiter with that id. Client replies are parsed either from XML or from
' a length-prefixed stream into Client objects through CreateUserFromString2. The telnet and
' script getters do not read the reply and instead return the shared Telnets and Scripts lists as
' they stand after the wait. RefreshMe fetches a fresh copy of an object by its GUID and copies
' its fields onto the caller's instance. GetTariffDependence is throttled to once a minute and
' runs before every client request.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Collections.ObjectModel

Partial Public Class API

	''' <summary>
	''' Shared list that GetTelnets returns read-only, or searches by name, after waiting for the
	''' GET_TELNET reply; the methods here only read it.
	''' </summary>
	Friend Telnets As List(Of TelnetConnection)
	''' <summary>
	''' Shared list that GetScripts returns read-only, or searches by name, after waiting for the
	''' GET_SCRIPTS reply; the methods here only read it.
	''' </summary>
	Friend Scripts As List(Of Script)

#Region "SVC COMMANDS"
	''' <summary>
	''' Time of the last GetTariffDependence pass; a gap of less than one minute from Now skips the
	''' refresh, and a value in the future is reset to Date.MinValue.
	''' </summary>
	Friend LastReadTariffDependence As Date

	''' <summary>
	''' Passed as the last constructor argument of the ANY CONNECTION TelnetConnection built by
	''' GetAnyTelnetConnection.
	''' </summary>
	Friend API_BG As API
	''' <summary>
	''' Set to True before the GET_TARIFF_DEPENDENCE request is sent; while it is True,
	''' GetTariffDependence only updates LastReadTariffDependence.
	''' </summary>
	Private ReadTariffDependences As Boolean
#End Region

	''' <summary>
	''' Обновляет данные в текущей единице
	''' </summary>
	'''<param name="RemoveClient">Требуется только для объектов Client</param>
	Friend Sub RefreshMe(ByRef Obj As Object, Optional RemoveClient As Boolean = False)
		' Chooses a branch by the runtime type of Obj, fetches a fresh copy by GUID through the
		' matching _GetX function and copies its fields onto the existing instance, so code that
		' already holds that instance sees the new data. Any type not listed is ignored. Any
		' exception, including a Nothing fresh copy, is logged and swallowed, and assignments made
		' before it stay in place.
		Try
			If TypeOf Obj Is Client Then
				Dim tmpClient As Client = CType(Obj, Client)
				' Stamped before the fetch, so LastRefresh changes even when the fetch fails or
				' the client is being removed.
				tmpClient.LastRefresh = Now

				If RemoveClient = False Then
					' The existing client is passed as Parent, which _GetClient forwards to
					' CreateUserFromString2.
					Dim tmpClientO As Client = _GetClient(tmpClient.GUID, True, tmpClient)

					tmpClient.Authorize = tmpClientO.Authorize
					tmpClient.Authorize._Accounts = tmpClientO.Authorize._Accounts
					tmpClient.Billing = tmpClientO.Billing
					tmpClient.PersonalData = tmpClientO.PersonalData
					tmpClient.Status = tmpClientO.Status
					tmpClient.LastRefresh = Now

					' Raised only after every field is copied, so handlers see the complete
					' refreshed state.
					tmpClient.MakeEvent()
				Else
					' _Accounts is reached through Authorize, so it is cleared before Authorize is
					' set to Nothing; if Authorize is already Nothing this line throws and the
					' exception is logged.
					tmpClient.Authorize._Accounts = Nothing
					tmpClient.Authorize = Nothing
					tmpClient.Billing = Nothing
					tmpClient.PersonalData = Nothing
					tmpClient.Status = Nothing
					tmpClient._GUID = Nothing

					' Only the local variable is cleared; Obj still refers to the emptied Client.
					tmpClient = Nothing
				End If
			ElseIf TypeOf Obj Is Tariff Then
				Dim tmpTariff As Tariff = CType(Obj, Tariff)
				' Each remaining branch follows the same pattern: fetch by GUID, stamp
				' LastRefresh, then copy the fields one by one.
				Dim tmpTariffP As Tariff = _GetTariff(tmpTariff._GUID)

				tmpTariff.LastRefresh = Now
				tmpTariff.Automatization = tmpTariffP.Automatization
				tmpTariff.Billing = tmpTariffP.Billing
				tmpTariff.ChangeTariffConditions = tmpTariffP.ChangeTariffConditions
				tmpTariff.Options = tmpTariffP.Options
				tmpTariff.Tariffication = tmpTariffP.Tariffication
				tmpTariff.LinkedServices = tmpTariffP.LinkedServices
				tmpTariff._Name = tmpTariffP._Name
			ElseIf TypeOf Obj Is Group Then
				Dim tmpGroup As Group = CType(Obj, Group)
				Dim tmpGroupP As Group = _GetGroup(tmpGroup._GUID)

				tmpGroup.LastRefresh = Now
				tmpGroup.Automatization = tmpGroupP.Automatization
				tmpGroup.Options = tmpGroupP.Options
				tmpGroup._Name = tmpGroupP._Name
			ElseIf TypeOf Obj Is TelnetConnection Then
				Dim tmpTelnet As TelnetConnection = CType(Obj, TelnetConnection)
				Dim tmpTelnetP As TelnetConnection = _GetTelnet(tmpTelnet._GUID)

				tmpTelnet.LastRefresh = Now
				tmpTelnet._Comment = tmpTelnetP._Comment
				tmpTelnet._Connected = tmpTelnetP._Connected
				tmpTelnet._Enabled = tmpTelnetP._Enabled
				tmpTelnet._IP = tmpTelnetP._IP
				tmpTelnet._Login = tmpTelnetP._Login
				tmpTelnet._Name = tmpTelnetP._Name
				tmpTelnet._Password = tmpTelnetP._Password
				tmpTelnet._Port = tmpTelnetP._Port
			ElseIf TypeOf Obj Is Cashier Then
				Dim tmpCashier As Cashier = CType(Obj, Cashier)
				Dim tmpCashierP As Cashier = _GetCashier(tmpCashier._GUID)

				tmpCashier.LastRefresh = Now
				tmpCashier._AllowedIP = tmpCashierP._AllowedIP
				tmpCashier._Comment = tmpCashierP._Comment
				tmpCashier._CreationDate = tmpCashierP._CreationDate
				tmpCashier._Email = tmpCashierP._Email
				tmpCashier._Enabled = tmpCashierP._Enabled
				tmpCashier._LinkedGroups = tmpCashierP._LinkedGroups
				tmpCashier._LinkedTariffs = tmpCashierP._LinkedTariffs
				tmpCashier._LinkedTariffsArr = tmpCashierP._LinkedTariffsArr
				tmpCashier._Login = tmpCashierP._Login
				tmpCashier._MobileTel = tmpCashierP._MobileTel
				tmpCashier._Name = tmpCashierP._Name
				tmpCashier._Password = tmpCashierP._Password
				tmpCashier._UseTalraRen = tmpCashierP._UseTalraRen
				tmpCashier._UseMikroREMOTE = tmpCashierP._UseMikroREMOTE
				tmpCashier._UsePHP_API = tmpCashierP._UsePHP_API
			ElseIf TypeOf Obj Is MikroTik Then
				Dim tmpMikrotik As MikroTik = CType(Obj, MikroTik)
				Dim tmpMikrotikP As MikroTik = _GetMikroTik(tmpMikrotik.GUID)

				tmpMikrotik.LastRefresh = Now
				tmpMikrotik._Comment = tmpMikrotikP._Comment
				tmpMikrotik._Connected = tmpMikrotikP._Connected
				tmpMikrotik._DHCPservers = tmpMikrotikP._DHCPservers
				tmpMikrotik._Enabled = tmpMikrotikP._Enabled
				tmpMikrotik._Interfaces = tmpMikrotikP._Interfaces
				tmpMikrotik._IP = tmpMikrotikP._IP
				tmpMikrotik._Login = tmpMikrotikP._Login
				tmpMikrotik._Password = tmpMikrotikP._Password
				tmpMikrotik._Port = tmpMikrotikP._Port
				tmpMikrotik._PPPprofiles = tmpMikrotikP._PPPprofiles
			ElseIf TypeOf Obj Is SMSscheduler Then
				Dim tmpSmsSheduler As SMSscheduler = CType(Obj, SMSscheduler)
				Dim tmpSmsShedulerP As SMSscheduler = _GetSMSScheduler(tmpSmsSheduler._GUID)

				tmpSmsSheduler.LastRefresh = Now
				tmpSmsSheduler._Client = tmpSmsShedulerP._Client
				tmpSmsSheduler._IgnoreQuietTime = tmpSmsShedulerP._IgnoreQuietTime
				tmpSmsSheduler._Phone = tmpSmsShedulerP._Phone
				tmpSmsSheduler._SendError = tmpSmsShedulerP._SendError
				tmpSmsSheduler._SendErrorsCount = tmpSmsShedulerP._SendErrorsCount
				tmpSmsSheduler._SendTime = tmpSmsShedulerP._SendTime
				tmpSmsSheduler._SMSText = tmpSmsShedulerP._SMSText
			ElseIf TypeOf Obj Is IPPool Then
				Dim tmpIPpool As IPPool = CType(Obj, IPPool)
				Dim tmpIPpoolP As IPPool = _GetIPPools(tmpIPpool._GUID)

				tmpIPpool.LastRefresh = Now
				tmpIPpool._IsWhitePool = tmpIPpoolP._IsWhitePool
				tmpIPpool._PoolName = tmpIPpoolP._PoolName
				tmpIPpool._Ranges = tmpIPpoolP._Ranges
			ElseIf TypeOf Obj Is LANInterface Then
				Dim tmpLanInterface As LANInterface = CType(Obj, LANInterface)
				tmpLanInterface.LastRefresh = Now
				Dim tmpLanInterfaceP As LANInterface = _GetInterfaces(tmpLanInterface._GUID)

				tmpLanInterface.LastRefresh = Now
				tmpLanInterface._SpeedAndTimeIntervals = tmpLanInterfaceP._SpeedAndTimeIntervals
				tmpLanInterface._ParentMikroTik = tmpLanInterfaceP._ParentMikroTik
				tmpLanInterface._GatewayOption = tmpLanInterfaceP._GatewayOption
				tmpLanInterface._GetewayIP = tmpLanInterfaceP._GetewayIP
				tmpLanInterface._InputSpeedLimit = tmpLanInterfaceP._InputSpeedLimit
				tmpLanInterface._IsVisible = tmpLanInterfaceP._IsVisible
				tmpLanInterface._IsWAN = tmpLanInterfaceP._IsWAN
				tmpLanInterface._Name = tmpLanInterfaceP._Name
				tmpLanInterface._OutputSpeedLimit = tmpLanInterfaceP._OutputSpeedLimit
				tmpLanInterface._ParentMikroTik = tmpLanInterfaceP._ParentMikroTik
				tmpLanInterface._UseTimeVaryingSpeedLimits = tmpLanInterfaceP._UseTimeVaryingSpeedLimits

			ElseIf TypeOf Obj Is Script Then
				Dim tmpScript As Script = CType(Obj, Script)
				Dim tmpScriptP As Script = _GetScripts(tmpScript.GUID)

				tmpScript.LastRefresh = Now
				tmpScript._IgnoreErrors = tmpScriptP._IgnoreErrors
				tmpScript._LastRun = tmpScriptP._LastRun
				tmpScript._Name = tmpScriptP._Name
				tmpScript._RunsCount = tmpScriptP._RunsCount
				tmpScript._ScriptText = tmpScriptP._ScriptText
				tmpScript.Scheduler = tmpScriptP.Scheduler
			ElseIf TypeOf Obj Is Service.TurboInfo _
				Or TypeOf Obj Is Service.InformingServiceInfo _
				Or TypeOf Obj Is Service.PromisedPaymentInfo _
				Or TypeOf Obj Is Service.ReservingInfo _
				Or TypeOf Obj Is Service.TempoparyAccessInfo Then

				' All five nested info types are handled as a Service; only _ServiceObject is
				' copied from the copy fetched by GUID.
				Dim tmpServiceInfo As Service = CType(Obj, Service)
				Dim tmpScriptP As Service = _GetService(tmpServiceInfo.GUID)

				tmpServiceInfo.LastRefresh = Now
				tmpServiceInfo._ServiceObject = tmpScriptP._ServiceObject

			ElseIf TypeOf Obj Is MoneyAccountInfo Then
				Dim tmpMoneyAccount As MoneyAccountInfo = CType(Obj, MoneyAccountInfo)
				Dim tmpMoneyAccountP As MoneyAccountInfo = _GetMoneyAccount(tmpMoneyAccount.GUID)

				tmpMoneyAccount.LastRefresh = Now
				' Values are read through the public Name and Money of the fresh copy and written
				' into the private fields of the existing object.
				tmpMoneyAccount._Name = tmpMoneyAccountP.Name
				tmpMoneyAccount._Money = tmpMoneyAccountP.Money
			End If
		Catch ex As Exception
			Core.ErrorToLog(ex)
		End Try
	End Sub

#Region "Клиенты"
	'''<Summary>
	'''Добавляет нового клиента в базу клиентов. В зависимости от конфигурации базы клиентов, требуется также указать MAC-адрес клиента.
	'''</Summary>
	'''<param name="ClientName">Имя пользователя</param>
	'''<param name="ClientLogin">Логин пользователя</param>
	'''<param name="ClientPassword">Пароль пользователя</param>
	'''<param name="IP">IP-адрес пользователя</param>
	'''<param name="MAC">MAC-адрес пользователя</param>
	'''<param name="Tariff">Объект тарифа, которым будет пользоваться клиент (по-умолчанию Nothing)</param>
	'''<param name="Group">Объект группы, к которой будет приписан клиент (по-умолчанию Nothing)</param>
	'''<remarks>Если звершено без ошибок, то возвращает объект клиента, в противном случае - Nothing</remarks>
	Public Function AddClient(ClientName As String, ClientLogin As String, ClientPassword As String, IP As String, Optional MAC As String = "", Optional Tariff As Tariff = Nothing, Optional Group As Group = Nothing) As Client
		' Validation runs in order: connection, then IP through CheckIP, then MAC only when it is
		' non-empty. For example, MAC "" skips CheckMAC entirely. Any failure throws, is logged,
		' and the function returns Nothing.
		Try
			If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
			If Not CheckIP(IP, True) Then Throw New Exception("Bad IP address!")
			If MAC.Length > 0 Then If Not CheckMAC(MAC) Then Throw New Exception("Bad MAC address!")

			' A missing tariff or group is sent as GUID 0.
			Dim TariffGUID As Long = If(IsNothing(Tariff), 0, Tariff.GUID)
			Dim GroupGUID As Long = If(IsNothing(Group), 0, Group.GUID)
			' The id is 16 characters drawn from the digits 0 to 9 and converted to Long; 16
			' digits stay below the Long limit of about 9.22E18, so the conversion cannot
			' overflow.
			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			' Arguments are appended in this order after the id, and the whole string follows
			' ADD_USER and a Chr(1) separator.
			AddArgsToString(GUID, RandomGUID, ClientName, ClientLogin, ClientPassword, IP, MAC, TariffGUID, GroupGUID)
			SVC_Connector.Send("ADD_USER" & Chr(1) & GUID.ToString, Nothing)

			Dim AddedClient As Client = Nothing

			' Any result that is not a WaiterInfo, such as Nothing, is reported as a timeout.
			' AddClient and _GetClient pass the same flags and read wt.MS, while GetRemovedClients
			' passes different flags and reads wt.Res(2).
			Dim Obj As Object = GetWaiter(RandomGUID, True, False, True)
			If TypeOf Obj IsNot WaiterInfo Then Throw New Exception("Request timeout!")

			Dim wt As WaiterInfo = CType(Obj, WaiterInfo)

			If Not IsNothing(wt) Then
				If Not IsNothing(wt.Res) Then
					Dim RES As New XmlDocument()
					' The reply is XML, and only the UserStateItem attribute of the first
					' /UsersStates/UserState node is parsed; with no such node, Nothing is
					' returned.
					RES.Load(wt.MS)

					Dim UsersStates = RES.SelectNodes("/UsersStates/UserState")
					Dim UserItem As Client
					If UsersStates.Count > 0 Then
						UserItem = CreateUserFromString2(UsersStates(0).Attributes("UserStateItem").Value)
						If Not IsNothing(UserItem) Then AddedClient = UserItem
					End If
				End If
			End If

			Return AddedClient
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	''' <Summary>
	''' Возвращает коллекцию удаленных клиентов
	''' </Summary>
	Public Function GetRemovedClients() As List(Of Client)
		' Sends GET_REMOVED_USERS with only the request id and builds one Client per
		' /RemovedUsers/UserItem node.
		Try
			If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_REMOVED_USERS" & Chr(1) & GUID.ToString, Nothing)
			Dim Obj As Object = GetWaiter(RandomGUID, True, True, False)
			If TypeOf Obj IsNot WaiterInfo Then Throw New Exception("Request timeout!")

			Dim wt As WaiterInfo = CType(Obj, WaiterInfo)
			Dim RemovedClients As New List(Of Client)

			Dim RES As New XmlDocument()
			' The XML text is taken from the third element of wt.Res, not from the stream used by
			' the other client calls.
			RES.LoadXml(wt.Res(2))

			Dim RemovedUsers = RES.SelectNodes("/RemovedUsers/UserItem")

			For i = 0 To RemovedUsers.Count - 1
				' Results are added without a Nothing check, so the list keeps one entry per
				' UserItem node.
				Dim RemovedUserItem As Client = GetUserFromXML(RemovedUsers(i), False, Nothing)
				RemovedClients.Add(RemovedUserItem)
			Next

			Return RemovedClients
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Позволяет получить полную коллекцию данных об абонентах
	''' </summary>
	''' <remarks></remarks>
	Public Function GetClients() As ReadOnlyCollection(Of Client)
		' GetTariffDependence runs first so tariff, group and interface data can be refreshed
		' before clients are parsed; it does nothing if the last pass was under a minute ago.
		Try
			If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
			GetTariffDependence()

			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_USERS" & Chr(1) & GUID.ToString, Nothing)
			Dim Obj As Object = GetWaiter(RandomGUID, True, True, True)
			If TypeOf Obj IsNot WaiterInfo Then Throw New Exception("Request timeout!")

			Dim wt As WaiterInfo = CType(Obj, WaiterInfo)
			Dim Clients As New List(Of Client)


			' A parse error here is logged, and the clients parsed before it are still returned.
			Try
				Dim MS As MemoryStream = wt.MS
				' Rewound because the stream may already have been read or written up to its end.
				MS.Position = 0
				Dim posCount As Integer = 0
				Dim byteArray As Byte()
				Do
					' Each record is a 6-byte decimal length header followed by that many UTF-8
					' bytes of client data. For example, header "000042" gives sizer 42, the next
					' 42 bytes are read, and posCount advances by 48. An empty stream still enters
					' the loop once, CInt fails on the empty header, and an empty list is
					' returned.
					byteArray = New Byte((6) - 1) {}
					MS.Read(byteArray, 0, (6))

					Dim sizer = CInt(Encoding.UTF8.GetString(byteArray))
					posCount += 6
					byteArray = New Byte((sizer) - 1 - 0) {}
					MS.Read(byteArray, 0, sizer)

					Dim NewClient = CreateUserFromString2(Encoding.UTF8.GetString(byteArray))
					' Records that CreateUserFromString2 cannot turn into a Client are skipped.
					If Not IsNothing(NewClient) Then Clients.Add(NewClient)
					' The loop ends once the counted bytes reach the stream length, so the last
					' record must end exactly at the end of the stream.
					posCount += sizer
				Loop Until posCount >= MS.Length
			Catch ex As Exception
				ErrorToLog(ex)
			End Try

			Return Clients.AsReadOnly
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Возвращает объект клиента по его лицевому счету
	''' </summary>
	''' <param name="ClientLogin">Лицевой счет клиента</param>
	''' <returns>Возвращает объект клиента, найденный по его лицевому счету</returns>
	Public Function GetClients(ClientLogin As String) As Client
		' Searches by login: IsGuidSearch is False, so no extra flag is sent.
		Return _GetClient(ClientLogin, False, Nothing)
	End Function

	''' <summary>
	''' Возвращает объект клиента по его GUID
	''' </summary>
	''' <param name="ClientGUID">GUID клиента</param>
	''' <returns>Возвращает объект клиента, найденный по его GUID</returns>
	Public Function GetClients(ClientGUID As Long) As Client
		' The Long GUID is passed to a String parameter and converted implicitly; for example, 123
		' is sent as "123" along with the GUID-search flag.
		Return _GetClient(ClientGUID, True, Nothing)
	End Function

	''' <summary>
	''' Shared by both GetClients overloads and by RefreshMe. It returns the first UserState of the
	''' GET_USER reply as a Client, or Nothing on any failure.
	''' </summary>
	Private Function _GetClient(ClientLogin As String, Optional IsGuidSearch As Boolean = False, Optional Parent As Client = Nothing) As Client
		Try
			If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
			GetTariffDependence()

			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID, ClientLogin)
			' The extra True argument is appended only for a GUID search, so a login search sends
			' two arguments and a GUID search sends three.
			If IsGuidSearch Then AddArgsToString(GUID, True)

			SVC_Connector.Send("GET_USER" & Chr(1) & GUID.ToString, Nothing)
			Dim Obj As Object = GetWaiter(RandomGUID, True, False, True)
			If TypeOf Obj IsNot WaiterInfo Then Throw New Exception("Request timeout!")

			Dim wt As WaiterInfo = CType(Obj, WaiterInfo)

			If Not IsNothing(wt) Then
				If Not IsNothing(wt.Res) Then
					Dim RES As New XmlDocument()
					RES.Load(wt.MS)

					Dim UsersStates = RES.SelectNodes("/UsersStates/UserState")
					Dim UserItem As Client
					If UsersStates.Count > 0 Then
						' Parent is forwarded so RefreshMe can have the new data built in relation
						' to the existing client.
						UserItem = CreateUserFromString2(UsersStates(0).Attributes("UserStateItem").Value, Parent)
						If Not IsNothing(UserItem) Then Return UserItem
					End If
				End If
			End If
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function
#End Region

#Region "Tariff Dependence"

	''' <summary>
	''' Обновляет параметры о зависимостях тарифа
	''' </summary>
	Friend Sub GetTariffDependence()
		' Returns silently when not connected instead of throwing, because it is called from
		' inside other requests.
		Try
			If Not isConnected Then Return
			' If the clock has moved backwards, resetting to Date.MinValue forces the next check
			' to see a large gap and refresh.
			If Now < LastReadTariffDependence Then LastReadTariffDependence = Date.MinValue
			' For example, last read at 10:00:30 and Now at 10:01:10 gives about 0.67 minutes, so
			' the method exits without a request.
			If (Now - LastReadTariffDependence).TotalMinutes < 1 Then Exit Sub

			If ReadTariffDependences = False Then
				ReadTariffDependences = True

				Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
				Dim GUID As New StringBuilder()
				AddArgsToString(GUID, RandomGUID)

				SVC_Connector.Send("GET_TARIFF_DEPENDENCE" & Chr(1) & GUID.ToString, Nothing)
				' The wait result is ignored; the call only blocks until the reply arrives or the
				' wait ends.
				GetWaiter(RandomGUID, False, False, False)

				' After the dependence request, interfaces, tariffs and groups are fetched in this
				' order.
				GetInterfaces()
				GetTariffs()
				GetGroups()

			End If

			' The timestamp is updated even when the request block was skipped because
			' ReadTariffDependences was already True.
			LastReadTariffDependence = Now

		Catch ex As Exception
			ErrorToLog(ex)
		End Try
	End Sub

#End Region

#Region "Telnet/SSH"
	''' <summary>
	'''Возвращает коллекцию всех доступных telnet-серверов, на которых могут быть разрешены или запрещены подключения.
	''' </summary>
	''' <remarks></remarks>
	Public Function GetTelnets() As ReadOnlyCollection(Of TelnetConnection)
		' Waits for the GET_TELNET reply without reading it, then returns the shared Telnets list.
		' If Telnets is Nothing, the resulting exception is logged and Nothing is returned.
		Try
			If Not isConnected Then Throw New Exception("MikroBILL is not connected!")

			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_TELNET" & Chr(1) & GUID.ToString, Nothing)
			GetWaiter(RandomGUID, False, False, False)
			Return Telnets.AsReadOnly
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	'''Возвращает объект Telnet-подключения  по его названию
	''' </summary>
	''' <param name="TelnetName">Название Telnet-сервера</param>
	''' <returns>Если TelnetConnection найден, то возвращает его в виде объекта. В противном случае, возвращает Nothing</returns>
	''' <remarks></remarks>
	Public Function GetTelnets(TelnetName As String) As TelnetConnection
		' This check sits outside the Try, so a missing connection throws to the caller here,
		' while GetTelnets() logs it and returns Nothing.
		If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
		Try
			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_TELNET" & Chr(1) & GUID.ToString, Nothing)
			GetWaiter(RandomGUID, False, False, False)

			' Both sides are upper-cased, so "router" matches a connection named "Router".
			TelnetName = TelnetName.ToUpper()

			For Each X In Telnets
				If X.Name.ToUpper() = TelnetName Then Return X
			Next

			' A name that is not found is thrown, caught just below, logged and returned as
			' Nothing.
			Throw New Exception("Telnet connection not found!")
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	'''Возвращает объект Telnet-подключения - ANY_CONNECTION, который позволяет выполнять команды на любом аутентифициированном Telnet-сервере. В таком случае, результат выполнения будет неизвестен, однако известно, что команда выполнена, если отсутствуют какие-либо ошибки.
	''' </summary>
	''' <remarks></remarks>
	Public Function GetAnyTelnetConnection() As TelnetConnection
		' No request is sent and isConnected is not checked; a new object is built from constants
		' on every call, with API_BG as the last argument.
		Return New TelnetConnection(77777777777, "", 0, "", "", True, "ANY CONNECTION", "ANY CONNECTION", False, API_BG)
	End Function

#End Region

#Region "Scripts"


	''' <summary>
	''' Возвращает коллекцию скриптов
	''' </summary>
	''' <returns></returns>
	Public Function GetScripts() As ReadOnlyCollection(Of Script)
		' Same flow as GetTelnets: a connection failure throws to the caller, while any other
		' failure is logged and returns Nothing.
		If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
		Try
			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_SCRIPTS" & Chr(1) & GUID.ToString, Nothing)
			GetWaiter(RandomGUID, False, False, False)
			Return Scripts.AsReadOnly
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

	Public Function GetScripts(ScriptName As String) As Script
		' Same flow as GetTelnets(TelnetName): scripts are refreshed, then matched by name
		' ignoring case, and a script that is not found is logged and returned as Nothing.
		If Not isConnected Then Throw New Exception("MikroBILL is not connected!")
		Try
			Dim RandomGUID As Long = GetRandomString(16, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})

			Dim GUID As New StringBuilder()
			AddArgsToString(GUID, RandomGUID)

			SVC_Connector.Send("GET_SCRIPTS" & Chr(1) & GUID.ToString, Nothing)
			GetWaiter(RandomGUID, False, False, False)

			ScriptName = ScriptName.ToUpper()

			For Each X In Scripts
				If X.Name.ToUpper() = ScriptName Then Return X
			Next

			Throw New Exception("Script not found!")
		Catch ex As Exception
			ErrorToLog(ex)
		End Try
		Return Nothing
	End Function

#End Region


End Class
