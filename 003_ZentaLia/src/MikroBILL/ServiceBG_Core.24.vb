Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports MikroTikHostSpot
Imports MySqlConnector
Imports Newtonsoft.Json

Namespace ZentaLia
Partial Module ServiceBG_Core


    Friend Sub Service_REMOVE_LANS_LIST(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessLanLists) = True Then
                        Dim InnerLog As String = ""
                        For I As Integer = 1 To MyCommand.Length - 1
                            Dim LanID As Integer = -1
                            ' CLng throws on a non-numeric GUID. The catch then replies with an
                            ' error, and lists already removed earlier in the loop stay removed.
                            LanID = FindIndexCore.FindLanIndexFromGUID(CLng(MyCommand(I)))
                            ' An unknown GUID is skipped without any reply.
                            If LanID > -1 Then
                                InnerLog = "REMOVE_LAN_LIST=" & MyParams.LansList(LanID).Name
                                For J As Integer = MyParams.LansList(LanID).LinkedToTik.Count - 1 To 0 Step -1
                                    For J2 As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                        Dim TikObj = MyParams.MTikObjects(J2)
                                        Dim JConnection = TikObj.MyConnection
                                        If Not IsNothing(JConnection) Then
                                            If MyParams.LansList(LanID).LinkedToTik.IndexOf(JConnection.GUID) > -1 Then
                                                TikObj.ActionStack.Add(InnerLog)
                                            End If
                                        End If
                                    Next
                                Next
                                ' The log entry is written before RemoveAt because it needs the
                                ' list's GUID and name. The index is looked up again for each
                                ' GUID, so earlier removals do not shift later lookups.
                                WriteActionLog(InitiatorAction.LanListRemove, InitiatorType.Cashier, CIND.GUID, MyParams.LansList(LanID).GUID, 0, MyParams.LansList(LanID).Name, "", "")
                                MyParams.LansList.RemoveAt(LanID)
                            End If
                        Next
                        ' Every router, not only the linked ones, gets an address-list sync. This
                        ' runs even when none of the GUIDs matched. The IndexOf check keeps the
                        ' action from being queued twice.
                        For I As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim TObject = MyParams.MTikObjects(I)
                            If IsNothing(TObject.MT_Sync) Then
                                TObject.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(TObject)}
                            End If
                            If Not IsNothing(TObject.MT_Sync) Then
                                If TObject.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                    TObject.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                End If
                                TObject.NeedToSync = True
                            End If
                        Next
                        NeedToResend_Lans = True
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' The error reply echoes MyCommand(1), which here is the first LAN GUID. No
                ' success reply is ever sent by this handler.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    Friend Sub Service_SET_TURBO_DATA(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            ' Only API clients are served. The request id is MyCommand(1), the turbo GUID is
            ' MyCommand(2), the parameter code is MyCommand(3) and the value is MyCommand(4).
            ' Fewer than five fields throws, and the catch sends WAITER_BAD.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) = True Then
                        Dim CurrentTurbo = FindIndexCore.FindTurboFromGUID(CLng(MyCommand(2)))
                        If Not IsNothing(CurrentTurbo) Then
                            ' Int floors a fractional code, so "3.9" selects case 3.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    CurrentTurbo.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    ' If a conversion fails, it throws before the assignment, so
                                    ' the field keeps its old value and the catch sends
                                    ' WAITER_BAD.
                                    CurrentTurbo.UseScript = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    Dim CritScript = FindIndexCore.FindScriptFromGUID2(CLng(MyCommand(4)))
                                    ' A script GUID that is not found unlinks the script instead
                                    ' of failing. Cases 3 and 5 work the same way.
                                    CurrentTurbo.LinkedOnScriptGUID = If(Not IsNothing(CritScript), CritScript.GUID, Nothing)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    Dim CritScript = FindIndexCore.FindScriptFromGUID2(CLng(MyCommand(4)))
                                    CurrentTurbo.LinkedOffScriptGUID = If(Not IsNothing(CritScript), CritScript.GUID, Nothing)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    CurrentTurbo.UseTelnet = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    Dim CritTelnet = FindIndexCore.FindTelnetIndexFromGUID2(CLng(MyCommand(4)))
                                    CurrentTurbo.TelnetConnection = If(Not IsNothing(CritTelnet), CritTelnet.GUID, Nothing)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    CurrentTurbo.OnCommands = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 7
                                    CurrentTurbo.OffCommands = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 8
                                    CurrentTurbo.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 9
                                    ' This value is converted without the separator replacement
                                    ' used in cases 10, 11 and 14, so it must already use the
                                    ' separator CSng expects.
                                    CurrentTurbo.TurboLen = CSng(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 10
                                    CurrentTurbo.TurboProzRx = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 11
                                    CurrentTurbo.TurboProzTx = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 12
                                    CurrentTurbo.TurboType = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 13
                                    CurrentTurbo.TurboPause = CLng(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 14
                                    CurrentTurbo.TurboCost = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 15
                                    CurrentTurbo.PayTime = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' This flag is set for an unknown parameter code as well, after its
                            ' error reply has been sent.
                            NeedToResend_Cashiers = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Turbo service not found!"})
                        End If
                    Else
                        ' A missing cashier gets no reply. A cashier without permission gets this
                        ' formatted message.
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


#Region "Declaration"

    Friend Sub Service_ADD_MIKROTIK(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                    If MyCommand.Length > 1 Then
                        Dim MTXML As New XmlDocument
                        MTXML.LoadXml(MyCommand(1))
                        ' A null result from the parser ends the handler without a reply. The
                        ' refresh steps below also run only for a parsed router.
                        Dim Conn = SLC2.GetMikrotikFromXML(MTXML.FirstChild, False, 999)
                        If Not IsNothing(Conn) Then
                            ' Only ADD_MIKROTIK gets a newly allocated flow port. Any other
                            ' command that reaches this handler with an unknown GUID keeps the
                            ' port from its XML.
                            If MyCommand(0) = "ADD_MIKROTIK" Then
                                Conn.FlowPort = GetFirstFreeFlowPort()
                            End If
                            Dim Index As Integer = -1
                            ' The GUID parsed from the XML decides whether this is an add or an
                            ' edit, not the command name.
                            Index = FindIndexCore.FindTikIndexFromGUID(Conn.GUID)
                            If Index < 0 Then
                                ' The router is logged and added to ConnectParams before
                                ' ReFillMikroTiks runs for its GUID.
                                WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.Cashier, CIND.GUID, Conn.GUID, Nothing, Conn.IP & ":" & Conn.Port, "", "")
                                MyParams.ConnectParams.Add(Conn)
                                ReFillMikroTiks(Conn.GUID, TikActionInfo.Add)
                                Conn.NeedToSync = True
                                Dim SQLCommands As New List(Of String)
                                Dim SQLParams As New List(Of Object)
                                Dim SQLParamTypes As New List(Of Integer)
                                NW.MakeConnectionString2(Conn, SQLCommands, False)
                                Try
                                    ' Only the first generated statement is queued. A queueing
                                    ' failure is logged and does not undo the in-memory add.
                                    If SQLCommands.Count > 0 Then
                                        AddToSQLStack(SQLCommands(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            Else
                                ' A change of address, port, login or password closes both
                                ' sessions, interrupts their threads and drops delayed actions, so
                                ' nothing queued for the old router runs against the new one.
                                ' Other field edits keep the live sessions. The same Index is used
                                ' in ConnectParams and MTikObjects, so the two lists must stay in
                                ' the same order.
                                If MyParams.ConnectParams(Index).IP <> Conn.IP Or MyParams.ConnectParams(Index).Port <> Conn.Port Or MyParams.ConnectParams(Index).Login <> Conn.Login Or MyParams.ConnectParams(Index).Pass <> Conn.Pass Then
                                    MyParams.MTikObjects(Index).MTik.Close()
                                    If Not IsNothing(MyParams.MTikObjects(Index).MTik.MyThread) Then
                                        MyParams.MTikObjects(Index).MTik.MyThread.Interrupt()
                                    End If
                                    MyParams.MTikObjects(Index).MTik2.Close()
                                    If Not IsNothing(MyParams.MTikObjects(Index).MTik2.MyThread) Then
                                        MyParams.MTikObjects(Index).MTik2.MyThread.Interrupt()
                                    End If
                                    MyParams.MTikObjects(Index).DelayedActions.Clear()
                                End If
                                ' This logs the old IP and port, because it runs before
                                ' ConnectParams(Index) is overwritten.
                                WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.Cashier, CIND.GUID, Conn.GUID, Nothing, MyParams.ConnectParams(Index).IP & ":" & MyParams.ConnectParams(Index).Port, "", "")
                                ' The stored flow port is kept on edit, and any port in the
                                ' incoming XML is ignored.
                                Dim SaveFlowPort = MyParams.ConnectParams(Index).FlowPort
                                ' The USB validation flag and USB IDs are copied out before the
                                ' connection is replaced and ReFillMikroTiks runs. They are
                                ' written back afterwards so an edit does not reset them.
                                Dim SaveDHCPLease As Boolean = False
                                Dim SaveUSB_IDs As New List(Of String)
                                For I As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim TempMTO = MyParams.MTikObjects(I)
                                    Dim JConnection = TempMTO.MyConnection
                                    If Not IsNothing(JConnection) Then
                                        If JConnection.GUID = Conn.GUID Then
                                            SaveDHCPLease = JConnection.USB_Tick_Validated
                                            SaveUSB_IDs = TempMTO.MTik.USB_IDs
                                        End If
                                    End If
                                Next
                                MyParams.ConnectParams(Index) = Conn
                                MyParams.ConnectParams(Index).FlowPort = SaveFlowPort
                                ReFillMikroTiks(Conn.GUID, TikActionInfo.Edit)
                                Conn.NeedToSync = True
                                Dim SQLCommands As New List(Of String)
                                Dim SQLParams As New List(Of Object)
                                Dim SQLParamTypes As New List(Of Integer)
                                NW.MakeConnectionString2(Conn, SQLCommands, False)
                                Try
                                    If SQLCommands.Count > 0 Then
                                        AddToSQLStack(SQLCommands(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                For I As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim TempMTO = MyParams.MTikObjects(I)
                                    Dim JConnection = TempMTO.MyConnection
                                    If Not IsNothing(JConnection) Then
                                        If JConnection.GUID = Conn.GUID Then
                                            JConnection.USB_Tick_Validated = SaveDHCPLease
                                            TempMTO.MTik.USB_IDs = SaveUSB_IDs
                                        End If
                                    End If
                                Next
                                Try
                                    If IsNothing(MyParams.MTikObjects(Index).MT_Sync) Then
                                        MyParams.MTikObjects(Index).MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MyParams.MTikObjects(Index))}
                                    End If
                                    ' The limited action list is cleared only when no sync is
                                    ' running, so the next sync is a full one. A sync already in
                                    ' progress keeps its list.
                                    If MyParams.MTikObjects(Index).MT_Sync.SyncStarted = False Then
                                        MyParams.MTikObjects(Index).MT_Sync.OnlyActionList.Clear()
                                        MyParams.MTikObjects(Index).NeedToSync = True
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                            End If
                            EnableTrafficFlow()
                            WriteWEBConfig(True)
                            UpdTarifsInDB2()
                            UpdGroupsInDB2()
                            NeedToResend_MikroTiks = True
                            NeedToResend_Groups = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                ' On failure the reply echoes MyCommand(1), which for this handler is the router
                ' XML. A successful add or edit sends no reply.
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


    Friend Sub Service_ADD_ROUTER(ByVal ConnectedTerminal As Settings.ConnectedTerminalInfo, ByVal SBG As ServiceBG, ByVal MyCommand() As String, ByVal CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) = True Then
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        ' The length check only guards index 1. Indexes 2 to 4 are read too, and a
                        ' short command throws into the catch.
                        If MyCommand.Length > 1 Then
                            ' Duplicates are detected by IP plus port. A duplicate is not added,
                            ' but it still receives a success reply.
                            Dim A = FindIndexCore.FindTikIndex(MyCommand(3), CInt(MyCommand(4)), False)
                            If A < 0 Then
                                Dim Conn As New Settings.Connection
                                Conn.ConnectionName = MyCommand(2)
                                Conn.IP = MyCommand(3)
                                Conn.Port = CInt(MyCommand(4))
                                MyParams.ConnectParams.Add(Conn)
                                ' API-created routers are logged as CashierAPI, while the XML
                                ' handler logs as Cashier.
                                WriteActionLog(InitiatorAction.MikroTikAdd, InitiatorType.CashierAPI, CIND.GUID, Conn.GUID, Nothing, "", "", "")
                            End If
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            NeedToResend_MikroTiks = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub


#End Region

End Module
End Namespace
