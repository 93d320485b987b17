Imports System.Text
Imports System.Xml

Namespace ZentaLia
''' <summary>
''' Verbs the API library (004) sends that no other terminal sends, with the arguments the library
''' writes: MyCommand(1) is the request tag, the answer is WAITER (tag, result) or WAITER_BAD (tag,
''' reason). An exception of a handler reaches the caller as WAITER_BAD (ProcessCommand2).
''' </summary>
Partial Module ServiceBG_Core

    ''' <summary>
    ''' The client MyCommand(2) names, when the cashier has Permission; else WAITER_BAD and Nothing.
    ''' </summary>
    Private Function APIClient(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo, Permission As CashierPermission) As User
        If IsNothing(CIND) OrElse Not CIND.CheckPermission(Permission) Then
            SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), String.Format(Strings(1125), If(CIND?.CashierLogin, "")))
            Return Nothing
        End If
        Dim U As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
        If IsNothing(U) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Client not found!")
        Return U
    End Function

    ''' <summary>
    ''' A change of the client's record is logged, handed to the triggers and answered True.
    ''' </summary>
    Private Sub APIClientEdited(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo, U As User)
        WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, U.Autorize.ShortGUID, 0, U.Autorize.Client)
        MyParams.TriggerActions.Add(New TriggerActionInfo(U, TriggerAction.Edited, {False, False, False, False}))
        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
    End Sub

    ''' <summary>
    ''' SET_PASS (tag, client, password, account number): the client's own password for his first
    ''' account, the account's password for the others.
    ''' </summary>
    Friend Sub Service_SET_PASS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.EditClient)
        If IsNothing(U) Then Exit Sub
        Dim i As Integer = FindAccIndex2(U, CInt(MyCommand(4)))
        If i < 0 Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Account not found!") : Exit Sub
        preClientEditedNetIdent_Trigger(U)
        If i = 0 Then U.Autorize.Pass = MyCommand(3) Else U.Autorize.IP_MAC(i).AdditionalCrendential.Pass = MyCommand(3)
        MyParams.TriggerActions.Add(New TriggerActionInfo(U, TriggerAction.NetIdent, Nothing))
        APIClientEdited(ConnectedTerminal, SBG, MyCommand, CIND, U)
    End Sub

    ''' <summary>
    ''' SET_AUTHORIZATION (tag, client, type): 0 address and MAC, 1 hotspot, 2 to 8 PPP of any kind,
    ''' async, L2TP, OVPN, PPPoE, PPTP, SSTP.
    ''' </summary>
    Friend Sub Service_SET_AUTHORIZATION(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.EditClient)
        If IsNothing(U) Then Exit Sub
        Dim Kind As Integer = CInt(MyCommand(3))
        If Kind < 0 Or Kind > 8 Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Unknown parameter!") : Exit Sub
        preClientEditedNetIdent_Trigger(U)
        U.Autorize.HotSpot = (Kind = 1)
        U.Autorize.DialIn = (Kind >= 2)
        If Kind >= 2 Then U.Autorize.DialInName = PPP_Auth(Kind - 2)
        MyParams.TriggerActions.Add(New TriggerActionInfo(U, TriggerAction.NetIdent, Nothing))
        APIClientEdited(ConnectedTerminal, SBG, MyCommand, CIND, U)
    End Sub

    ''' <summary>
    ''' RESET_TRAFFIC (tag, client, period): 0 the day's counters of every account, 1 the month's,
    ''' 2 all of them.
    ''' </summary>
    Friend Sub Service_RESET_TRAFFIC(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.EditClient)
        If IsNothing(U) Then Exit Sub
        Dim Period As Integer = CInt(MyCommand(3))
        For Each A In U.Autorize.IP_MAC
            If Period <> 1 Then A.CurDayTraffic = 0 : A.CurDayTrafficOut = 0
            If Period <> 0 Then A.CurMonthTraffic = 0 : A.CurMonthTrafficOut = 0
            If Period = 2 Then A.Traffic = 0 : A.TrafficOut = 0
        Next
        APIClientEdited(ConnectedTerminal, SBG, MyCommand, CIND, U)
    End Sub

    ''' <summary>
    ''' SET_BILLING_DATE (tag, client, 0 start date / 1 stop date, date as DateToBinary): the dates
    ''' of the client's service (Date1, Date2), as the card sets them.
    ''' </summary>
    Friend Sub Service_SET_BILLING_DATE(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.EditClient)
        If IsNothing(U) Then Exit Sub
        Dim Value As Date = DateFromBinary(CLng(MyCommand(4)))
        If CInt(MyCommand(3)) = 0 Then U.Autorize.Date1 = Value.ToString Else U.Autorize.Date2 = Value.ToString
        APIClientEdited(ConnectedTerminal, SBG, MyCommand, CIND, U)
    End Sub

    ''' <summary>
    ''' RESET_BALLANCE_INTERFACE (tag, client): the client's balancing interfaces are cleared.
    ''' </summary>
    Friend Sub Service_RESET_BALLANCE_INTERFACE(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.EditClient)
        If IsNothing(U) Then Exit Sub
        U.Billing.LanFromBallance = ""
        APIClientEdited(ConnectedTerminal, SBG, MyCommand, CIND, U)
    End Sub

    ''' <summary>
    ''' MSG_TO_AGENT (tag, client, RTF text): a message to the client's agent (002).
    ''' </summary>
    Friend Sub Service_MSG_TO_AGENT(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.SendSMSorEmail)
        If IsNothing(U) Then Exit Sub
        SendMessageToAgent(U, MyCommand(3))
        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
    End Sub

    ''' <summary>
    ''' IS_TURBO_ALLOWED and IS_RESERVATION_ALLOWED (tag, client): whether the client may start
    ''' them now, as his agent is told (GetTurboAndPromisePay).
    ''' </summary>
    Friend Sub Service_IS_TURBO_ALLOWED(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.ProcessServices)
        If Not IsNothing(U) Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(CBool(GetTurboAndPromisePay(U, True, False, False)(0))))
    End Sub

    Friend Sub Service_IS_RESERVATION_ALLOWED(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.ProcessServices)
        If Not IsNothing(U) Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(CBool(GetTurboAndPromisePay(U, True, False, False)(12))))
    End Sub

    ''' <summary>
    ''' START_TURBO (tag, client, turbo GUID; 0 the tariff's turbo) and STOP_TURBO (tag, client); from
    ''' a console START_TURBO (turbo GUID, client) and STOP_TURBO (client).
    ''' </summary>
    Friend Sub Service_START_TURBO(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
            ' A console's form: turbo GUID, client; no answer.
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.ProcessServices) Then
                Dim C As User = FindUSRindexFromShortGUID(CLng(MyCommand(2)))
                If Not IsNothing(C) Then StartTurbo(C, "*", CLng(Val(MyCommand(1))), CIND.GUID, InitiatorType.Cashier)
            End If
            Exit Sub
        End If
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.ProcessServices)
        If Not IsNothing(U) Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(StartTurbo(U, "*", CLng(Val(MyCommand(3))), CIND.GUID, InitiatorType.CashierAPI)))
    End Sub

    Friend Sub Service_STOP_TURBO(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
            ' A console's form: the client; no answer.
            If Not IsNothing(CIND) AndAlso CIND.CheckPermission(CashierPermission.ProcessServices) Then
                Dim C As User = FindUSRindexFromShortGUID(CLng(MyCommand(1)))
                If Not IsNothing(C) Then StopTurbo(C, CIND.GUID, InitiatorType.Cashier)
            End If
            Exit Sub
        End If
        Dim U = APIClient(ConnectedTerminal, SBG, MyCommand, CIND, CashierPermission.ProcessServices)
        If Not IsNothing(U) Then SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(StopTurbo(U, CIND.GUID, InitiatorType.CashierAPI)))
    End Sub

    ''' <summary>
    ''' GET_USERS_FROM_GROUP (tag, group GUID): the API state records of the group's clients the
    ''' cashier may see, as UsersStates/UserState XML.
    ''' </summary>
    Friend Sub Service_GET_USERS_FROM_GROUP(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim GroupGUID As Long = CLng(MyCommand(2))
        Dim Doc As New XmlDocument
        Dim Root = Doc.AppendChild(Doc.CreateElement("UsersStates"))
        For Each U In Waiter_BG.VisibleUsers(UsersArray, CIND)
            If U.Billing.Group.GUID <> GroupGUID Then Continue For
            Dim Item = CType(Root.AppendChild(Doc.CreateElement("UserState")), XmlElement)
            Item.SetAttribute("UserStateItem", Waiter_BG.StateOf(U, UsersArray.IndexOf(U), 2))
        Next
        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), Doc.OuterXml)
    End Sub

    ''' <summary>
    ''' GET_FIRST_FREE_IP (started by Service_GET_FIRST_FREE_IP): the NumberOfFree-th free address
    ''' of a pool (GetFirstFreeIP). A console sends (tag, pool, number, client, group, -1, previous
    ''' address, routers joined by "||"), the API library (tag, number, pool, tariff, group).
    ''' </summary>
    Friend Sub Waiter_GET_FIRST_FREE_IP(ConnectedTerminal As ConnectedTerminalInfo, WBG As Waiter_BG, MyCommand As String())
        Dim IP As String
        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
            IP = GetFirstFreeIP(True, CLng(MyCommand(3)), CInt(MyCommand(2)), Nothing, Nothing, FindGroupIndexFromGUID(CLng(MyCommand(5))), FindTarifIndexFromGUID(CLng(MyCommand(4))))
        Else
            Dim Tiks = If(MyCommand.Length > 8, MyCommand(8).Split({"||"}, StringSplitOptions.RemoveEmptyEntries), New String() {})
            IP = GetFirstFreeIP(True, CLng(MyCommand(2)), CInt(MyCommand(3)), If(Tiks.Length > 0, Tiks, Nothing), FindUSRindexFromShortGUID(CLng(MyCommand(4))), FindGroupIndexFromGUID(CLng(MyCommand(5))))
        End If
        WBG.Send(ConnectedTerminal, "WAITER" & Chr(1) & MyCommand(1) & Chr(1) & IP)
    End Sub

    ''' <summary>
    ''' GET_CASHIER (tag, cashier GUID): the cashier as the cashier list writes him (CashierItem).
    ''' </summary>
    Friend Sub Service_GET_CASHIER(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        Dim C As CashierInfo = FindCashierIndexFromGUID(CLng(MyCommand(2)))
        If IsNothing(C) Then SBG.Send(ConnectedTerminal, "WAITER_BAD", MyCommand(1), "Cashier not found!") Else SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), SLC3.GetCashierXMLstring(C))
    End Sub

    ''' <summary>
    ''' GET_MONEY_ACCOUNTS (tag): the money accounts (MONEY_ACCOUNTS_LIST), then True.
    ''' </summary>
    Friend Sub Service_GET_MONEY_ACCOUNTS(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        SBG.SendMoneyAccounts(ConnectedTerminal)
        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(True))
    End Sub

    ''' <summary>
    ''' GET_SERVER_TIME (tag): the server's time as DateToBinary.
    ''' </summary>
    Friend Sub Service_GET_SERVER_TIME(ConnectedTerminal As ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As CashierInfo)
        SBG.Send(ConnectedTerminal, "WAITER", MyCommand(1), CStr(DateToBinary(Now)))
    End Sub

End Module
End Namespace
