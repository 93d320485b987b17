Imports System.ServiceProcess
Imports System.Management
Imports MySql.Data.MySqlClient
Imports System.Xml
Imports System.Net.Mail
Imports System.Threading
Imports System.Security
Imports System.Security.Cryptography
Imports OpenPop
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports OpenPop.Mime.Header
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Web
Imports System.Web.Script.Serialization
Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Service_MOVE_GROUP(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            '! MOVE_GROUP 
            Dim SrcIndex As Integer = FindIndexCore.FindGroupIndexFromGUID2(MyCommand(1))
            Dim DestIndex As Integer = FindIndexCore.FindGroupIndexFromGUID2(MyCommand(2))
            If SrcIndex > -1 And DestIndex > -1 Then
                Dim R As GroupInfo = MyParams.Groups(SrcIndex)
                MyParams.Groups(SrcIndex) = MyParams.Groups(DestIndex)
                MyParams.Groups(DestIndex) = R
                NeedToResend_Groups = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_MOVE_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            '! MOVE_SCRIPT 
            Dim SrcIndex As Integer = FindIndexCore.FindScriptFromGUID(MyCommand(1))
            Dim DestIndex As Integer = FindIndexCore.FindScriptFromGUID(MyCommand(2))
            If SrcIndex > -1 And DestIndex > -1 Then
                Dim S As ScriptInfo = MyParams.ScriptsList(SrcIndex)
                MyParams.ScriptsList(SrcIndex) = MyParams.ScriptsList(DestIndex)
                MyParams.ScriptsList(DestIndex) = S
                NeedToResend_Scripts = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_MOVE_DENY(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            '! MOVE_DENY
            Dim SrcIndex As Integer = FindIndexCore.FindDenyIndex(MyCommand(1))
            Dim DestIndex As Integer = FindIndexCore.FindDenyIndex(MyCommand(2))
            If SrcIndex > -1 And DestIndex > -1 Then
                Dim DNY As DenyListInfo = MyParams.DenyList(SrcIndex)
                MyParams.DenyList(SrcIndex) = MyParams.DenyList(DestIndex)
                MyParams.DenyList(DestIndex) = DNY
                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                    Dim TIK As MikroTikObjects = MyParams.MTikObjects.Item(i)
                    If IsNothing(TIK.MT_Sync) Then
                        TIK.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(TIK)}
                    End If
                    If TIK.MT_Sync.SyncStarted = False Then
                        Dim CONN As Connection = TIK.MyConnection
                        If Not IsNothing(CONN) Then
                            If MyParams.DenyList(SrcIndex).LinkedToTik.IndexOf(CONN.GUID) > -1 Or MyParams.DenyList(DestIndex).LinkedToTik.IndexOf(CONN.GUID) > -1 Then
                                If TIK.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyFirewallFilters) < 0 Then
                                    TIK.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                End If
                                TIK.NeedToSync = True
                            End If
                        End If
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
            '! MOVE_LANLIST
            Dim SrcIndex As Integer = FindIndexCore.FindLanIndexFromGUID(MyCommand(1))
            Dim DestIndex As Integer = FindIndexCore.FindLanIndexFromGUID(MyCommand(2))
            If SrcIndex > -1 And DestIndex > -1 Then
                Dim LN As LanListInfo = MyParams.LansList(SrcIndex)
                MyParams.LansList(SrcIndex) = MyParams.LansList(DestIndex)
                MyParams.LansList(DestIndex) = LN
                NeedToResend_Lans = True
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Service_GET_TARIFF_DEPENDENCE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo, ByRef Ret As String)
        Try

            '! GET_TARIFF_DEPENDENCE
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
                    If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                        '! SET_SERVICE_AVAILABLE ({Enabled},GUID)
                        For PMX As Integer = 2 To MyCommand.Length - 1
                            Dim SRV As CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(MyCommand(PMX))
                            If Not IsNothing(SRV) Then
                                Dim V As Boolean = MyCommand(1)
                                SRV.IsVisible = V
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SRV.GUID, 0, SRV.Name)
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(V) & "' WHERE `guid` = " & SRV.GUID & ";" & NewLineConst)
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
                    If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                        '! SET_SERVICE_AVAILABLE2 ({Enabled},GUID)
                        For PMX As Integer = 2 To MyCommand.Length - 1
                            Dim SRV As TurboInfo = FindIndexCore.FindTurboFromGUID(MyCommand(PMX))
                            If Not IsNothing(SRV) Then
                                Dim V As Boolean = MyCommand(1)
                                SRV.Enabled = V
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SRV.GUID, 0, SRV.Name)
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(V) & "' WHERE `guid` = " & SRV.GUID & ";" & NewLineConst)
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


    Friend Sub Service_SET_SERVICE_AVAILABLE3(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                        '! SET_SERVICE_AVAILABLE3 ({Enabled},GUID)
                        For PMX As Integer = 2 To MyCommand.Length - 1
                            Dim SRV As DelayedFeeInfo = FindIndexCore.FindDelayedPayFromGUID(MyCommand(PMX))
                            If Not IsNothing(SRV) Then
                                Dim V As Boolean = MyCommand(1)
                                SRV.Enabled = V
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SRV.GUID, 0, SRV.Name)
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(V) & "' WHERE `guid` = " & SRV.GUID & ";" & NewLineConst)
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
    
    Friend Sub Service_SET_SERVICE_AVAILABLE4(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                        '! SET_SERVICE_AVAILABLE4 ({Enabled},GUID)
                        For PMX As Integer = 2 To MyCommand.Length - 1
                            Dim SRV As ReservingInfo = FindIndexCore.FindReservationFromGUID(MyCommand(PMX))
                            If Not IsNothing(SRV) Then
                                Dim V As Boolean = MyCommand(1)
                                SRV.Enabled = V
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SRV.GUID, 0, SRV.Name)
                                AddToSQLStack("UPDATE `services` set `isvisible`= '" & Int(V) & "' WHERE `guid` = " & SRV.GUID & ";" & NewLineConst)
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

    Friend Sub Service_START_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim Wait_BG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ThreadWait As New Thread(AddressOf Wait_BG.Go)
            ThreadWait.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_STOP_SERVICE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            Dim Wait_BG As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
            Dim ThreadWait As New Thread(AddressOf Wait_BG.Go)
            ThreadWait.Start()
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    Friend Sub Service_ADD_SCRIPT(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                    If MyCommand.Length > 1 Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            '! ADD_SCRIPT (XML)
                            Dim xmlDoc As New XmlDocument
                            xmlDoc.LoadXml(MyCommand(1))
                            Dim S As ScriptInfo = SLC2.GetScriptFromXML(xmlDoc.FirstChild)
                            If Not IsNothing(S) Then
                                Dim index As Integer = -1
                                index = FindIndexCore.FindScriptFromGUID(S.GUID)
                                If index < 0 Then
                                    WriteActionLog(InitiatorAction.ScriptAdd, InitiatorType.Cashier, CIND.GUID, S.GUID, 0, S.Name)
                                    MyParams.ScriptsList.Add(S)
                                Else
                                    WriteActionLog(InitiatorAction.ScriptEdit, InitiatorType.Cashier, CIND.GUID, S.GUID, 0, S.Name)
                                    MyParams.ScriptsList(index) = S
                                End If
                                NeedToResend_Scripts = True
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                        Else
                            Dim S As New ScriptInfo(GetRandomString(15, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9))
                            If Not IsNothing(S) Then
                                S.Name = MyCommand(2)
                                S.Text = MyCommand(3)
                                MyParams.ScriptsList.Add(S)
                                WriteActionLog(InitiatorAction.ScriptAdd, InitiatorType.CashierAPI, CIND.GUID, S.GUID, 0, S.Name)
                                NeedToResend_Scripts = True
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                        End If
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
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

    Friend Sub Service_SET_SCRIPT_DATA(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessScripts) = True Then
                        '! SET_SCRIPT_DATA (ScriptGUID,CMD_GUID,Operation,Value)
                        Dim Sc As ScriptInfo = FindIndexCore.FindScriptFromGUID2(MyCommand(2))
                        If Not IsNothing(Sc) Then
                            Select Case Int(MyCommand(3))
                                Case Is = 0 ' Name
                                    Sc.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 1 ' Text
                                    Sc.Text = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 2 ' IgnoreErrors
                                    Sc.IgnoreErrors = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 3 ' Sheduller.Enabled
                                    Sc.Sheduler.Enabled = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 4 ' Sheduller.Enabled
                                    Sc.Sheduler.Enabled = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 5 ' Sheduller.Days
                                    Sc.Sheduler.Days(MyCommand(5)) = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Is = 6 ' Sheduler.Hours
                                    Sc.Sheduler.Hours(MyCommand(5)) = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            NeedToResend_Scripts = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Cashier not found!"})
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

End Module
End Namespace
