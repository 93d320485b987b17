Imports MikroTikService
Imports Newtonsoft.Json
Imports TStuff
Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_TELNET_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        Dim TelnetIndex As TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(CLng(MyCommand(2)))
                        If Not IsNothing(TelnetIndex) Then
                            Select Case Int(MyCommand(3))
                                Case 0
                                    For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim curTelnet As TelnetConnectionInfo = MyParams.MyTelnetConnections.Item(i)
                                        If curTelnet.Name = MyCommand(4) Then
                                            If Not curTelnet.GUID = TelnetIndex.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Telnet connection with name '{0}' already exist!", MyCommand(4))})
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TelnetIndex.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    MyCommand(4) = MyCommand(4).Trim
                                    For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim curTelnet As TelnetConnectionInfo = MyParams.MyTelnetConnections.Item(i)
                                        If curTelnet.IP & ":" & curTelnet.Port = MyCommand(4) & ":" & TelnetIndex.Port Then
                                            If Not curTelnet.GUID = TelnetIndex.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Telnet connection with IP '{0}' already exist!", MyCommand(4) & ":" & curTelnet.Port)})
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TelnetIndex.IP = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    MyCommand(4) = MyCommand(4).Trim
                                    For i = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim curTelnet As TelnetConnectionInfo = MyParams.MyTelnetConnections.Item(i)
                                        If curTelnet.IP & ":" & curTelnet.Port = TelnetIndex.IP & ":" & MyCommand(4) Then
                                            If Not curTelnet.GUID = TelnetIndex.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Telnet connection with IP '{0}' already exist!", curTelnet.IP & ":" & MyCommand(4))})
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TelnetIndex.Port = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    TelnetIndex.Login = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    TelnetIndex.Pass = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    TelnetIndex.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    TelnetIndex.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 7
                                    TelnetIndex.TelnetBG.ActionStack.Add(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 8
                                    TelnetIndex.IsSSH = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 9
                                    TelnetIndex.Timeout = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            NeedToResend_Telnets = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    Friend Sub Service_GET_SERVICES(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo, ByRef Ret As String)
        Try
            If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.GetServices(ConnectedTerminal, "")
                SBG.SendTurbos(ConnectedTerminal, "")
                SBG.SendReserv(ConnectedTerminal, "")
                SBG.SendDelayedFee(ConnectedTerminal, "")
            Else
                SBG.SendTelnet(ConnectedTerminal, Nothing, "")
                SBG.GetScripts(ConnectedTerminal, {}, "")
                Ret &= "<Services>"
                SBG.GetServices(ConnectedTerminal, Ret)
                SBG.SendTurbos(ConnectedTerminal, Ret)
                SBG.SendReserv(ConnectedTerminal, Ret)
                SBG.SendDelayedFee(ConnectedTerminal, Ret)
                SBG.Send(ConnectedTerminal, "SERVICES_LIST", {Ret & "</Services>"})
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_MOVE_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindServiceIndexFromGUID2(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindServiceIndexFromGUID2(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As CustomServiceInfo = MyParams.ClientServices.Item(FirstIndex)
                MyParams.ClientServices.Item(FirstIndex) = MyParams.ClientServices.Item(SecondIndex)
                MyParams.ClientServices.Item(SecondIndex) = temp
                NeedToResend_Services = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_MOVE_TARIF(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindTarifIndexFromGUID2(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindTarifIndexFromGUID2(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As TarifInfo = MyParams.Tarifs.Item(FirstIndex)
                MyParams.Tarifs.Item(FirstIndex) = MyParams.Tarifs.Item(SecondIndex)
                MyParams.Tarifs.Item(SecondIndex) = temp
                NeedToResend_Tarifs = True
                Dim MySQ As New List(Of String)
                Dim MySQ_Objects As New List(Of Object)
                Dim MySQ_ObjectsPointerType As New List(Of Integer)
                NW.MakeTarifString(FirstIndex, MySQ_Objects, MySQ_ObjectsPointerType, MySQ, True)
                NW.MakeTarifString(SecondIndex, MySQ_Objects, MySQ_ObjectsPointerType, MySQ, True)
                If MySQ.Count > 0 Then
                    AddToSQLStack(MySQ(0))
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_SET_SERVICE_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        Dim ClientServiceIndex As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng(MyCommand(2)))
                        If Not IsNothing(ClientServiceIndex) Then
                            Select Case Int(MyCommand(3))
                                Case 0
                                    ClientServiceIndex.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            NeedToResend_Services = True
                            ClientServiceIndex.NeedToSync = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    Friend Sub Service_MOVE_GROUP(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindGroupIndexFromGUID2(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindGroupIndexFromGUID2(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As GroupInfo = MyParams.Groups.Item(FirstIndex)
                MyParams.Groups.Item(FirstIndex) = MyParams.Groups.Item(SecondIndex)
                MyParams.Groups.Item(SecondIndex) = temp
                NeedToResend_Groups = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_MOVE_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindScriptFromGUID(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindScriptFromGUID(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As ScriptInfo = MyParams.ScriptsList.Item(FirstIndex)
                MyParams.ScriptsList.Item(FirstIndex) = MyParams.ScriptsList.Item(SecondIndex)
                MyParams.ScriptsList.Item(SecondIndex) = temp
                NeedToResend_Scripts = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_MOVE_DENY(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindDenyIndex(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindDenyIndex(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As DenyListInfo = MyParams.DenyList.Item(FirstIndex)
                MyParams.DenyList.Item(FirstIndex) = MyParams.DenyList.Item(SecondIndex)
                MyParams.DenyList.Item(SecondIndex) = temp
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim MT As MikroTikObjects = MyParams.MTikObjects.Item(i)

                    If IsNothing(MT.MT_Sync) Then
                        MT.MT_Sync = New SyncStates
                        MT.MT_Sync.Back_MT_Controller = New MT_Controller(MT)
                    End If

                    If MT.MT_Sync.SyncStarted Then Continue For
                    Dim MyConnection As Connection = MT.MyConnection
                    If IsNothing(MyConnection) Then Continue For
                    If MyParams.DenyList.Item(FirstIndex).LinkedToTik.IndexOf(MyConnection.GUID) > -1 Or MyParams.DenyList.Item(SecondIndex).LinkedToTik.IndexOf(MyConnection.GUID) > -1 Then
                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyFirewallFilters) < 0 Then
                            MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                        End If
                        MT.NeedToSync = True
                    End If
                Next
                NeedToResend_Denys = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_MOVE_LANLIST(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim FirstIndex As Integer = FindIndexCore.FindLanIndexFromGUID(CLng(MyCommand(1)))
            Dim SecondIndex As Integer = FindIndexCore.FindLanIndexFromGUID(CLng(MyCommand(2)))
            If FirstIndex > -1 And SecondIndex > -1 Then
                Dim temp As LanListInfo = MyParams.LansList.Item(FirstIndex)
                MyParams.LansList.Item(FirstIndex) = MyParams.LansList.Item(SecondIndex)
                MyParams.LansList.Item(SecondIndex) = temp
                NeedToResend_Lans = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
    Friend Sub Service_GET_TARIFF_DEPENDENCE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo, ByRef Ret As String)
        Try
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Ret &= "<TariffDependece>"
                SBG.SendTelnet(ConnectedTerminal, {}, Ret)
                SBG.GetScripts(ConnectedTerminal, {}, Ret)
                SBG.SendPools(ConnectedTerminal, {}, Ret)
                SBG.SendInterfaces(ConnectedTerminal, {}, Ret)
                SBG.GetMikrotiks(ConnectedTerminal, {}, Ret)
                Ret &= "<Services>"
                SBG.GetServices(ConnectedTerminal, Ret)
                SBG.SendTurbos(ConnectedTerminal, Ret)
                SBG.SendReserv(ConnectedTerminal, Ret)
                SBG.SendDelayedFee(ConnectedTerminal, Ret)
                SBG.Send(ConnectedTerminal, "TARIFF_DEPENDENCE_LIST", {Ret & "</Services></TariffDependece>"})
                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_SET_SERVICE_AVAILABLE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        For i = 2 To MyCommand.Length - 1
                            Dim ClientServiceIndex As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng(MyCommand(i)))
                            If Not IsNothing(ClientServiceIndex) Then
                                Dim IsVis As Boolean = MyCommand(1)
                                ClientServiceIndex.IsVisible = IsVis
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, ClientServiceIndex.GUID, 0, ClientServiceIndex.Name, "", "")
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(IsVis) & "' WHERE `guid` = " & ClientServiceIndex.GUID & ";")
                                ClientServiceIndex.NeedToSync = True
                            End If
                        Next
                        NeedToResend_Services = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
    Friend Sub Service_SET_SERVICE_AVAILABLE2(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        For i = 2 To MyCommand.Length - 1
                            Dim TurboIndex As TurboInfo = FindIndexCore.FindTurboFromGUID(CLng(MyCommand(i)))
                            If Not IsNothing(TurboIndex) Then
                                Dim IsEnabled As Boolean = MyCommand(1)
                                TurboIndex.Enabled = IsEnabled
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, TurboIndex.GUID, 0, TurboIndex.Name, "", "")
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(IsEnabled) & "' WHERE `guid` = " & TurboIndex.GUID & ";")
                                TurboIndex.NeedToSync = True
                            End If
                        Next
                        NeedToResend_Services = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
