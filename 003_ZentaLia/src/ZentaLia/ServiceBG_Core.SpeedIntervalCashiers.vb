Imports System.Xml

Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_SPEED_AND_TIME_INTERVAL(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.EditClient) Then
                            Dim FindedUser As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If Not IsNothing(FindedUser) Then
                                WriteActionLog(InitiatorAction.ClientEdited, InitiatorType.CashierAPI, CIND.GUID, FindedUser.Autorize.ShortGUID, 0, FindedUser.Autorize.Client, "", "")

                                Dim CurrentID As Long

                                If Int(MyCommand(4)) = 6 Then
                                    Dim hhh As Integer = CInt(MyCommand(5))
                                    Dim hh2 As Integer = CInt(MyCommand(6))
                                    If hhh > hh2 Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Invalid time interval!"}, False) : Exit Sub

                                    For ii = FindedUser.Billing.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        Dim Data() As String = Split(FindedUser.Billing.TimeBilling.TimeBillingData(ii), "||")
                                        If Data.Length > 1 Then
                                            Data = Split(Data(0), "  --  ")
                                            If Data.Length > 1 Then
                                                Dim hh11 As Integer = CInt(Split(Data(0), ":")(0))
                                                Dim hh22 As Integer = CInt(Split(Data(1), ":")(0))
                                                Dim Update As Boolean = False
                                                Dim tm1 As Integer = hh11
                                                Dim tm2 As Integer = hh22

                                                If hh11 >= hhh And hh11 <= hh2 Then
                                                    tm1 = hh2 + 1
                                                    Update = True
                                                End If
                                                If hh22 >= hhh And hh22 <= hh2 Then
                                                    tm2 = hhh - 1
                                                    Update = True
                                                End If

                                                If tm2 < 0 Or tm2 > 23 Or tm1 > 23 Or tm1 < 0 Or hhh < tm1 And hh2 > tm2 Or tm1 > tm2 Then
                                                    Dim tmStr() As String = FindedUser.Billing.TimeBilling.TimeBillingData
                                                    ReDim Preserve FindedUser.Billing.TimeBilling.TimeBillingData(FindedUser.Billing.TimeBilling.TimeBillingData.Length - 2)
                                                    Dim Cntr0 As Integer = 0
                                                    For jj = 0 To tmStr.Length - 1
                                                        If ii <> jj Then
                                                            FindedUser.Billing.TimeBilling.TimeBillingData(Cntr0) = tmStr(jj)
                                                            Cntr0 += 1
                                                        End If
                                                    Next
                                                Else
                                                    If Update Then
                                                        Dim tm1Str As String = CStr(tm1)
                                                        Dim tm2Str As String = CStr(tm2)

                                                        If tm1Str.Length = 1 Then
                                                            tm1Str = "0" & tm1Str & ":00"
                                                        Else
                                                            tm1Str += ":00"
                                                        End If

                                                        If tm2Str.Length = 1 Then
                                                            tm2Str = "0" & tm2Str & ":00"
                                                        Else
                                                            tm2Str += ":00"
                                                        End If

                                                        FindedUser.Billing.TimeBilling.TimeBillingData(ii) = FindedUser.Billing.TimeBilling.TimeBillingData(ii).Replace(Data(0) & "  --  " & Data(1), tm1Str & "  --  " & tm2Str)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ReDim Preserve FindedUser.Billing.TimeBilling.TimeBillingData(FindedUser.Billing.TimeBilling.TimeBillingData.Length)

                                    If MyCommand(5).Length = 1 Then
                                        MyCommand(5) = "0" & MyCommand(5) & ":00"
                                    Else
                                        MyCommand(5) += ":00"
                                    End If

                                    If MyCommand(6).Length = 1 Then
                                        MyCommand(6) = "0" & MyCommand(6) & ":00"
                                    Else
                                        MyCommand(6) += ":00"
                                    End If

                                    FindedUser.Billing.TimeBilling.TimeBillingData(FindedUser.Billing.TimeBilling.TimeBillingData.Length - 1) = MyCommand(5) & "  --  " & MyCommand(6) & "||" & MyCommand(7) & "||" & MyCommand(8) & "||" & MyCommand(9) & "||" & MyCommand(10) & "||" & GetRandomString(15, CStr(0), CStr(1), CStr(2), CStr(3), CStr(4), CStr(5), CStr(6), CStr(7), CStr(8), CStr(9))

                                    FindedUser.Billing.TimeBilling.TopRx24h = New Single(23) {}
                                    FindedUser.Billing.TimeBilling.TopTx24h = New Single(23) {}
                                    FindedUser.Billing.TimeBilling.Priority24h = New Single(23) {}
                                    FindedUser.Billing.TimeBilling.Comment24h = New String(23) {}
                                    FindedUser.Billing.TimeBilling.Useds = New Boolean(23) {}
                                    TimeBill(FindedUser.Billing.TimeBilling.TimeBillingData, FindedUser.Billing.TimeBilling.TopRx24h, FindedUser.Billing.TimeBilling.TopTx24h, FindedUser.Billing.TimeBilling.Priority24h, FindedUser.Billing.TimeBilling.Comment24h, FindedUser.Billing.TimeBilling.Useds, False, False)
                                    FindedUser.ActiveState.MikroExport = ""
                                Else
                                    CurrentID = MyCommand(3)
                                    For ii = FindedUser.Billing.TimeBilling.TimeBillingData.Length - 1 To 0 Step -1
                                        Dim Data() As String = Split(FindedUser.Billing.TimeBilling.TimeBillingData(ii), "||")
                                        If Data.Length > 5 Then
                                            If CLng(Data(5)) = CurrentID Then
                                                Dim Data2() As String = Split(Data(0), "  --  ")
                                                Dim FLSpeed_RX As Long = Data(1)
                                                Dim FLSpeed_TX As Long = Data(2)
                                                Dim FLPriority As Integer = Data(3)
                                                Dim FLComment As String = Data(4)

                                                Select Case Int(MyCommand(4))
                                                    Case 0
                                                        FLSpeed_RX = MyCommand(5)
                                                    Case 1
                                                        FLSpeed_TX = MyCommand(5)
                                                    Case 2
                                                        FLPriority = MyCommand(5)
                                                    Case 3
                                                        FLComment = MyCommand(5).Replace("||", "ll")
                                                    Case 4
                                                        Data2(0) = MyCommand(5)
                                                        If Data2(0).Length = 1 Then
                                                            Data2(0) = "0" & Data2(0)
                                                        End If
                                                        Data2(0) += ":00"
                                                    Case 5
                                                        Data2(1) = MyCommand(5)
                                                        If Data2(1).Length = 1 Then
                                                            Data2(1) = "0" & Data2(1)
                                                        End If
                                                        Data2(1) += ":00"

                                                    Case 7
                                                        Dim tmStr() As String = FindedUser.Billing.TimeBilling.TimeBillingData
                                                        ReDim Preserve FindedUser.Billing.TimeBilling.TimeBillingData(FindedUser.Billing.TimeBilling.TimeBillingData.Length - 2)
                                                        Dim Cntr0 As Integer = 0
                                                        For jj = 0 To tmStr.Length - 1
                                                            If ii <> jj Then
                                                                FindedUser.Billing.TimeBilling.TimeBillingData(Cntr0) = tmStr(jj)
                                                                Cntr0 += 1
                                                            End If
                                                        Next

                                                        GoTo NextIterarion
                                                    Case Else
                                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                                                        Exit Sub
                                                End Select

                                                FindedUser.Billing.TimeBilling.TimeBillingData(ii) = Data2(0) & "  --  " & Data2(1) & "||" & FLSpeed_RX & "||" & FLSpeed_TX & "||" & FLPriority & "||" & FLComment & "||" & CurrentID

NextIterarion:
                                                FindedUser.Billing.TimeBilling.TopRx24h = New Single(23) {}
                                                FindedUser.Billing.TimeBilling.TopTx24h = New Single(23) {}
                                                FindedUser.Billing.TimeBilling.Priority24h = New Single(23) {}
                                                FindedUser.Billing.TimeBilling.Comment24h = New String(23) {}
                                                FindedUser.Billing.TimeBilling.Useds = New Boolean(23) {}
                                                TimeBill(FindedUser.Billing.TimeBilling.TimeBillingData, FindedUser.Billing.TimeBilling.TopRx24h, FindedUser.Billing.TimeBilling.TopTx24h, FindedUser.Billing.TimeBilling.Priority24h, FindedUser.Billing.TimeBilling.Comment24h, FindedUser.Billing.TimeBilling.Useds, False, False)
                                                FindedUser.ActiveState.MikroExport = ""

                                                GoTo CalmlyComplete
                                            End If
                                        End If
                                    Next
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Time interval not found!"}, False)
                                    Exit Sub
                                End If

CalmlyComplete:
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"}, False)
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the masters linked to a removed cashier: a master no longer creates a linked
    ''' cashier, and a network-activity master goes with him.
    ''' </summary>
    Private Sub ReleaseCashierMasters(FindedCashier As Settings.CashierInfo)
        If FindedCashier.MasterGUID > 0 Then
            Dim FindedMaster As Settings.MasterInfo = FindIndexCore.FindMasterFromGUID(FindedCashier.MasterGUID)
            If Not IsNothing(FindedMaster) Then
                FindedMaster.CreateLinkedCashier = False
                NeedToResend_Masters = True
            End If
        End If

        If FindedCashier.NetMasterGUID > 0 Then
            Dim FindedMaster As Settings.NetActivityMasterInfo = FindIndexCore.FindNetworkActivityMasterFromGUID(FindedCashier.NetMasterGUID)
            If Not IsNothing(FindedMaster) Then
                MyParams.NetActivityMasters.Remove(FindedMaster)
                NeedToResend_NetActivityMasters = True
            End If
        End If
    End Sub

    Friend Sub Service_REMOVE_CASHIER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim FindedCashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(MyCommand(1))
                            If Not IsNothing(FindedCashier) Then
                                WriteActionLog(InitiatorAction.CashierRemove, InitiatorType.Cashier, CIND.GUID, FindedCashier.GUID, 0,
                                               If(FindedCashier.CashierFIO.Length > 3, FindedCashier.CashierFIO, FindedCashier.CashierLogin), "", "")
                                MyParams.CashiersList.Remove(FindedCashier)
                                NeedToResend_Cashiers = True
                                Try
                                    Dim i As Integer
                                    For i = SBG.ConnectedTerminals.Count - 1 To 0 Step -1
                                        If SBG.ConnectedTerminals(i).ParentCashierGUID = FindedCashier.GUID Then
                                            SBG.ConnectedTerminals(i).Tclient.GetStream.Close()
                                            SBG.ConnectedTerminals(i).Tclient.Close()
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                CheckAdminCashiers()

                                AddToSQLStack("DELETE FROM `cashiers` WHERE `guid` = '" & FindedCashier.GUID & "';" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                ReleaseCashierMasters(FindedCashier)
                            End If
                        Else
                            Dim FindedCashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(MyCommand(2))
                            If Not IsNothing(FindedCashier) Then
                                AddToSQLStack("DELETE FROM `cashiers` WHERE `guid` = '" & FindedCashier.GUID & "';" & NewLineConst, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                WriteActionLog(InitiatorAction.CashierRemove, InitiatorType.CashierAPI, CIND.GUID, FindedCashier.GUID, 0,
                                               If(FindedCashier.CashierFIO.Length > 3, FindedCashier.CashierFIO, FindedCashier.CashierLogin), "", "")
                                MyParams.CashiersList.Remove(FindedCashier)
                                NeedToResend_Cashiers = True

                                Try
                                    Dim i As Integer
                                    For i = SBG.ConnectedTerminals.Count - 1 To 0 Step -1
                                        If SBG.ConnectedTerminals(i).ParentCashierGUID = FindedCashier.GUID Then
                                            SBG.ConnectedTerminals(i).Tclient.GetStream.Close()
                                            SBG.ConnectedTerminals(i).Tclient.Close()
                                        End If
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                CheckAdminCashiers()

                                ReleaseCashierMasters(FindedCashier)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Cashier not found!"}, False)
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If

                    NeedToResend_Cashiers = True

                    WriteWEBConfig()
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    Friend Sub Service_ADD_CASHIER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim CashierXML As New XmlDocument
                            CashierXML.LoadXml(MyCommand(1))
                            Dim FindedNewCashier As Settings.CashierInfo = SLC2.GetCashierFromXML(CashierXML.FirstChild, False, 999)
                            If Not IsNothing(FindedNewCashier) Then
                                Dim FindedOldCashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(FindedNewCashier.GUID)
                                If IsNothing(FindedOldCashier) Then
                                    Dim PPar As String = If((MyParams.MySQLSrv.ToLower = "localhost" Or MyParams.MySQLSrv.ToLower = "127.0.0.1") And MyParams.WEB_CapIP.Length > 5, MyParams.WEB_CapIP, MyParams.MySQLSrv)
                                    Dim PPar2 As String = If((MyParams.MySQLSrv_NetFlow.ToLower = "localhost" Or MyParams.MySQLSrv_NetFlow.ToLower = "127.0.0.1") And MyParams.WEB_CapIP.Length > 5, MyParams.WEB_CapIP, MyParams.MySQLSrv_NetFlow)
                                    FindedNewCashier.PersonalParams = PPar & "||" & MyParams.MySQL_Port & "||" & PPar2 & "||" & MyParams.MySQL_Port_NetFlow

                                    AddStandartTools(FindedNewCashier)
                                    MyParams.CashiersList.Add(FindedNewCashier)
                                    FindedNewCashier.ProcessCashierGroups()
                                    WriteActionLog(InitiatorAction.CashierAdd, InitiatorType.Cashier, CIND.GUID, FindedNewCashier.GUID, 0,
                                                   If(FindedNewCashier.CashierFIO.Length > 3, FindedNewCashier.CashierFIO, FindedNewCashier.CashierLogin), "", "")

                                    CheckAdminCashiers()

                                    UpdateCashierInWEB(FindedNewCashier)
                                Else
                                    FindedNewCashier.InitialColumnsParams = FindedOldCashier.InitialColumnsParams

                                    Dim iii As Integer = MyParams.CashiersList.IndexOf(FindedOldCashier)
                                    WriteActionLog(InitiatorAction.CashierEdit, InitiatorType.Cashier, CIND.GUID, FindedNewCashier.GUID, 0,
                                                   If(FindedOldCashier.CashierFIO.Length > 3, FindedOldCashier.CashierFIO, FindedOldCashier.CashierLogin), "", "")
                                    MyParams.CashiersList(iii) = FindedNewCashier

                                    CheckAdminCashiers()

                                    UpdateCashierInWEB(FindedNewCashier)
                                    FindedNewCashier.ProcessCashierGroups()
                                    NeedToResend_Permissions = FindedNewCashier.GUID
                                End If
                                NeedToResend_Cashiers = True
                                WriteWEBConfig()

                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                        Else
                            Dim i As Integer
                            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                                If MyParams.CashiersList(i).CashierLogin = MyCommand(2) Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Cashier with login '{0}' already exist!", MyCommand(2))}, False)
                                    Exit Sub
                                End If
                            Next
                            Dim i2 As New List(Of String)
                            Dim CI As New Settings.CashierInfo(MyCommand(2), MyCommand(3),
                                                               "False||False||False||False||False||False||False||False||False||False||False||False||False||" &
                                                               "False||False||False||False||False||False||False||False||False||False||False||False||False||" &
                                                               "False||False||False||False||False||False||False||False||False||False||False||False||False||" &
                                                               "False||False||False||False||False||", i2, "", 0, "", "", New List(Of ULong), New List(Of ULong), 0, 0, Nothing)

                            If Not IsNothing(CI) Then
                                CI.Comment = MyCommand(4)
                                CI.Enabled = CBool(MyCommand(5))
                                AddStandartTools(CI)
                                CI.ProcessCashierGroups()
                                MyParams.CashiersList.Add(CI)
                                WriteActionLog(InitiatorAction.CashierAdd, InitiatorType.CashierAPI, CIND.GUID, CI.GUID, 0,
                                               If(CI.CashierFIO.Length > 3, CI.CashierFIO, CI.CashierLogin), "", "")
                                Dim UPD As New List(Of String)
                                Dim PSL As New List(Of Object)
                                Dim PSLi As New List(Of Integer)
                                NW.MakeCashierString(MyParams.CashiersList.Count - 1, PSL, PSLi, UPD, True)
                                If UPD.Count > 0 Then AddToSQLStack(UPD(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                NeedToResend_Cashiers = True
                                WriteWEBConfig()
                                UpdTarifsInDB2()
                                UpdGroupsInDB2()
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    Friend Sub Service_REMOVE_LANS_LIST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessLanLists) Then
                        Dim FindIndex As Integer
                        Dim CMD As String = ""

                        Dim i, f As Integer
                        For i = 1 To MyCommand.Length - 1
                            FindIndex = -1
                            FindIndex = FindIndexCore.FindLanIndexFromGUID(MyCommand(i))
                            If FindIndex > -1 Then

                                CMD = "REMOVE_LAN_LIST=" & MyParams.LansList(FindIndex).Name
                                For f = MyParams.LansList(FindIndex).LinkedToTik.Count - 1 To 0 Step -1
                                    For Ii2 = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim MT As MikroTikObjects = MyParams.MTikObjects(Ii2)
                                        Dim FoundedConnection As Settings.Connection = MT.MyConnection
                                        If Not IsNothing(FoundedConnection) Then
                                            If MyParams.LansList(FindIndex).LinkedToTik(f).Equals(FoundedConnection.GUID) Then
                                                MT.ActionStack.Add(CMD)
                                            End If
                                        End If
                                    Next
                                Next
                                WriteActionLog(InitiatorAction.LanListRemove, InitiatorType.Cashier, CIND.GUID, MyParams.LansList(FindIndex).GUID, 0, MyParams.LansList(FindIndex).Name, "", "")
                                MyParams.LansList.RemoveAt(FindIndex)
                            End If
                        Next

                        For Mi = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MT As MikroTikObjects = MyParams.MTikObjects(Mi)
                            If IsNothing(MT.MT_Sync) Then MT.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MT)}
                            If Not IsNothing(MT.MT_Sync) Then
                                If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                MT.NeedToSync = True
                            End If
                        Next

                        NeedToResend_Lans = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

End Module
End Namespace
