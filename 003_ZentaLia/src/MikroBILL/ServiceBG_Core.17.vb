Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Renci.SshNet
Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Пересылает в WEB список SMS карт в виде XML
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_GET_SMS_CARDS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim response As New Text.StringBuilder
            response.Append("<SMSCards>")
            For Each pcard As SMSCardsInfo In MyParams.SMSCards
                response.Append(SLC3.GetSMScardXMLstring(pcard))
            Next
            response.Append("</SMSCards>")
            SBG.Send(ConnectedTerminal, "SMS_CARDS_LIST", New String() {response.ToString()})
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Удаляет из списка DenyList правило с идентификатором, указанным в MyCommand(1)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_REMOVE_DENY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessFirewall) Then
                        For i = 1 To MyCommand.Length - 1
                            Dim IND As Integer = -1
                            IND = FindIndexCore.FindDenyIndex(CLng(MyCommand(i)))
                            If IND > -1 Then
                                WriteActionLog(InitiatorAction.FirewallRuleRemove, InitiatorType.Cashier, CIND.GUID, MyParams.DenyList(IND).GUID, 0, MyParams.DenyList(IND).Name, "", "")
                                MyParams.DenyList.RemoveAt(IND)
                            End If
                        Next
                        For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MTObject As MikroTikObjects = MyParams.MTikObjects(i)
                            If IsNothing(MTObject.MT_Sync) Then
                                MTObject.MT_Sync = New SyncStates
                                MTObject.MT_Sync.Back_MT_Controller = New MT_Controller(MTObject)
                            End If
                            If MTObject.MT_Sync.SyncStarted = False Then
                                If Not MTObject.MT_Sync.OnlyActionList.Contains(SyncStates.SyncActions.OnlyFirewallFilters) Then
                                    MTObject.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                End If
                                MTObject.NeedToSync = True
                            End If
                        Next
                    End If
                    NeedToResend_Denys = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Добавляет или заменяет в списке DenyList правило объектом MyCommand(1)
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_ADD_DENY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessFirewall) Then
                    If MyCommand.Length > 1 Then
                        Dim MyXMLdoc As New XmlDocument
                        MyXMLdoc.LoadXml(MyCommand(1))
                        Dim Deny As Settings.DenyListInfo = SLC2.GetDenyFromXML(MyXMLdoc.FirstChild, False, 999)
                        If Not IsNothing(Deny) Then
                            Dim IND As Integer = -1
                            IND = FindIndexCore.FindDenyIndex(Deny.GUID)
                            If IND < 0 Then
                                WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Cashier, CIND.GUID, Deny.GUID, 0, Deny.Name, "", "")
                                MyParams.DenyList.Add(Deny)
                            Else
                                WriteActionLog(InitiatorAction.FirewallRuleEdit, InitiatorType.Cashier, CIND.GUID, Deny.GUID, 0, Deny.Name, "", "")
                                MyParams.DenyList(IND) = Deny
                            End If
                            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                Dim MTObject As MikroTikObjects = MyParams.MTikObjects(i)
                                If IsNothing(MTObject.MT_Sync) Then
                                    MTObject.MT_Sync = New SyncStates
                                    MTObject.MT_Sync.Back_MT_Controller = New MT_Controller(MTObject)
                                End If
                                If MTObject.MT_Sync.SyncStarted = False Then
                                    If Not MTObject.MT_Sync.OnlyActionList.Contains(SyncStates.SyncActions.OnlyFirewallFilters) Then
                                        MTObject.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                    End If
                                    MTObject.NeedToSync = True
                                End If
                            Next
                            NeedToResend_Denys = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Запускает в фоне процесс сканирования сетей биллинга
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_GET_LAN_LIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessLanLists) Then
                    Dim MyThread As New Waiter_BG(ConnectedTerminal, MyCommand)
                    Dim BckgTask As New Thread(New ThreadStart(AddressOf MyThread.Go))
                    BckgTask.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub
    Friend Sub Service_SET_MIKROTIK_FOR_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.TikForActivation = MyCommand(1)
                    NeedToUpdate_Params = True
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    Friend Sub Service_UNSET_MIKROTIK_FOR_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    MyParams.TikForActivation = 0
                    NeedToUpdate_Params = True
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    Friend Sub Service_ENABLE_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                    For i = 1 To MyCommand.Length - 1 Step 2
                        If i + 1 < MyCommand.Length Then
                            Dim Newval As Boolean = CBool(MyCommand(i + 1))
                            Dim MTObject As MikroTikObjects = FindIndexCore.FindTikIndexFromGUID3(CLng(MyCommand(i)))
                            If Not IsNothing(MTObject) Then
                                Dim Conn As Settings.Connection = MTObject.MyConnection
                                If Not IsNothing(Conn) Then
                                    If Newval <> Conn.Enabled Then
                                        Conn.Enabled = Newval
                                        AddToSQLStack("UPDATE `system_objects` SET `quick_info`='" & Newval.ToString.ToLower & "' WHERE `id`=" & Conn.GUID & ";",, "-1", Settings.PaymentTypeID.BusinessRU)
                                        WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.Cashier, CIND.GUID, Conn.GUID, 0, Conn.IP & ":" & Conn.Port, "", "")
                                        If Newval = True Then
                                            MTObject.NeedToSync = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    WriteWEBConfig(True)
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    Friend Sub Service_REMOVE_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                    Dim MTGUIDtoRemove As Long = 0
                    If MyCommand.Length > 1 Then
                        Dim i As Integer = 1
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then i = 2
                        For j = i To MyCommand.Length - 1
                            Dim Conn As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(CLng(MyCommand(j)))
                            If Not IsNothing(Conn) Then
                                MTGUIDtoRemove = Conn.GUID
                                WriteActionLog(InitiatorAction.MikroTikRemove, InitiatorType.Cashier, CIND.GUID, Conn.GUID, 0, Conn.IP & ":" & Conn.Port, "", "")
                                Try
                                    For g As Integer = MyParams.Groups.Count - 1 To 0 Step -1
                                        Dim G1 As Settings.GroupInfo = MyParams.Groups(g)
                                        G1.LinkedTiks.Remove(MTGUIDtoRemove)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex)
                                End Try
                                MyParams.ConnectParams.Remove(Conn)
                                AddToSQLStack(String.Format("DELETE FROM `interfaces` WHERE `router` = {0};", Conn.GUID),, "-1", Settings.PaymentTypeID.BusinessRU)
                                AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " & Conn.GUID & " and `object_type` = 2;",, "-1", Settings.PaymentTypeID.BusinessRU)
                            End If
                        Next
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                        WriteWEBConfig(True)
                        ReFillMikroTiks(MTGUIDtoRemove, TikActionInfo.Remove)
                    End If
                    NeedToResend_MikroTiks = True
                    EnableTrafficFlow()
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    Friend Sub Service_GET_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        Dim MTObject As MikroTikObjects = FindIndexCore.FindTikIndexFromGUID3(MyCommand(2))
                        If Not IsNothing(MTObject) Then
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.GetMikrotikString2(MTObject)})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "MikroTik not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Пересылает в WEB список неопределенных платежей в виде XML
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_GET_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String)
        Try
            Dim response As New Text.StringBuilder
            response.Append("<PaymentItems>")
            For Each LPay As Settings.PaymentInfo In MyParams.LostPayments
                response.Append(SLC3.GetPaymentXMLstring(LPay))
            Next
            response.Append("</PaymentItems>")
            SBG.Send(ConnectedTerminal, "LOST_PAYMENTS_LIST", New String() {response.ToString()})
            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1)})
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Проводит неопределенные платежи
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_PROCESS_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String)
        Try
            For i = 1 To MyCommand.Length - 1
                If IsNumeric(MyCommand(i)) Then
                    Dim LPay As Settings.PaymentInfo = FindIndexCore.GetLostPayments(MyCommand(i))
                    If Not IsNothing(LPay) Then
                        Dim UnKnownUser As User = FindIndexCore.FindUSRindexFromShortGUID(LPay.Usr, 0, Nothing, -1)
                        If Not IsNothing(UnKnownUser) Then
                            Dim UserCash As Single = LPay.PaySize
                            Dim PaymentType As Integer = 3
                            Dim PID As String = CInt(LPay.From)
                            Dim PayComment As String = LPay.Comment
                            SendMoneyOfDay(UnKnownUser)
                            WaitNewCash(UnKnownUser)
                            If IsPromisedPay(UnKnownUser, 0, False, False) Then
                                UnKnownUser.Billing.PayedAfterDelayedFee += UserCash
                            End If
                            Dim pblnc As Single = Math.Round(CDec(UnKnownUser.Billing.Money) + CDec(UserCash), 2, MidpointRounding.AwayFromZero)
                            Dim EvDate As Date = Now
                            AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`," & _
                                          "`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" &
                                          UnKnownUser.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(EvDate) &
                                          "', '" & UserCash & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(PayComment) & "','" & Math.Round(CDec(pblnc), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") &
                                          "','" & EscapeString(UnKnownUser.Autorize.ShortGUID) & "'," & PaymentType & ", '" & PID & "', " & 0 & ", '" & UserCash & "', '', 0);", True, "-1", Settings.PaymentTypeID.BusinessRU, _
                                          New ReceiptObjectInfo(UnKnownUser, EvDate, UserCash, PayComment, UnKnownUser.PersonalInfo.MyVAT))
                            UnKnownUser.Billing.Money = pblnc
                            MyParams.LostPayments.Remove(LPay)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Удяляет неопределенные платежи
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="MyCommand"></param>
    Friend Sub Service_REMOVE_LOST_PAYMENTS(ConnectedTerminal As Settings.ConnectedTerminalInfo, MyCommand() As String)
        Try
            For i = 1 To MyCommand.Length - 1
                If IsNumeric(MyCommand(i)) Then
                    Dim LPay As Settings.PaymentInfo = FindIndexCore.GetLostPayments(MyCommand(i))
                    If Not IsNothing(LPay) Then
                        MyParams.LostPayments.Remove(LPay)
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Запрос тарифа
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_GET_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    Dim TF As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(MyCommand(2))
                    If Not IsNothing(TF) Then
                        If CIND.LinkedObjects.IndexOf(TF.GUID) > -1 Then
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.GetTarifString2(TF)})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Tariff not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Tariff not found!"})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Удаляет тариф
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_REMOVE_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        Dim MyThread As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim BckgTask As New Thread(New ThreadStart(AddressOf MyThread.Go))
                        BckgTask.Start()
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Запрос группы
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_GET_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    Dim TG As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(CLng(MyCommand(2)))
                    If Not IsNothing(TG) Then
                        If CIND.LinkedObjects.IndexOf(TG.GUID) > -1 Then
                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), SLC3.GetGroupString2(TG)})
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Group not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Group not found!"})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
    ''' <summary>
    ''' Удаляет группу
    ''' </summary>
    ''' <param name="ConnectedTerminal"></param>
    ''' <param name="SBG"></param>
    ''' <param name="MyCommand"></param>
    ''' <param name="CIND"></param>
    Friend Sub Service_REMOVE_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                        Dim MyThread As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim BckgTask As New Thread(New ThreadStart(AddressOf MyThread.Go))
                        BckgTask.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Concat(ex.Message, NewLineConst, ex.StackTrace)})
        End Try
    End Sub
End Module
End Namespace
