' Handles cashier or API-engine commands that change or read router connections, tariffs, groups,
' telnet connections and client services held in the shared MyParams settings. Each handler takes
' the split command array, checks the cashier object and a permission, and changes the in-memory
' objects. It then queues SQL through AddToSQLStack, writes an action log or raises a
' NeedToResend_ flag so other code pushes the change out. For API_Engine terminals MyCommand(1) is
' the request key echoed in WAITER or WAITER_BAD replies, while the MOVE handlers read it as an
' object GUID. Errors are caught per handler and logged with ErrorToLog.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports Renci.SshNet

Namespace ZentaLia
Partial Module ServiceBG_Core
    ''' <summary>
    ''' Reads the command as id/state pairs starting at index 1. For {cmd, "12", "True", "15"} the
    ''' pair 12/True is applied, and the trailing 15 is skipped because no state follows it. A
    ''' router is only touched when the requested state differs from CN.Enabled, so repeating a
    ''' command queues no SQL and writes no log. A missing cashier or a missing ProcessMikroTik
    ''' permission ends the call with no reply.
    ''' </summary>
    Friend Sub Service_ENABLE_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                    For gk = 1 To MyCommand.Length - 1 Step 2
                        If gk + 1 < MyCommand.Length Then
                            Dim EnableState As Boolean
                            ' CBool converts "True", "False" and numeric text; any other text
                            ' throws and the catch reports it.
                            EnableState = CBool(MyCommand(gk + 1))
                            Dim MyTIK As MikroTikObjects = FindIndexCore.FindTikIndexFromGUID3(CLng(MyCommand(gk)))
                            If Not IsNothing(MyTIK) Then
                                Dim CN As Settings.Connection = MyTIK.MyConnection
                                If Not IsNothing(CN) Then
                                    If EnableState <> CN.Enabled Then
                                        CN.Enabled = EnableState
                                        ' Persists the flag as lowercase "true" or "false" in the
                                        ' quick_info column of the row whose id is the router id
                                        ' from the command.
                                        AddToSQLStack("UPDATE `system_objects` SET `quick_info`='" & EnableState.ToString.ToLower & "' WHERE `id`=" & CLng(MyCommand(gk)) & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                        WriteActionLog(InitiatorAction.MikroTikEdit, InitiatorType.Cashier, CIND.GUID, CN.GUID, 0, CN.IP & ":" & CN.Port, "", "")
                                        ' Only enabling marks the router for sync; disabling just
                                        ' clears the flag in memory and in the database.
                                        If EnableState Then MyTIK.NeedToSync = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' These run once after the loop whenever the permission check passed, even if
                    ' no router changed.
                    WriteWEBConfig()
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
            ' Only API_Engine terminals get the failure text, keyed by MyCommand(1), with the
            ' message and stack trace.
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Every element from index 1 on is a router id, and ids with no matching connection are
    ''' skipped silently. For each one found, the id is removed from every group's LinkedTiks, the
    ''' connection is dropped from ConnectParams and a delete of its interface rows is queued.
    ''' </summary>
    Friend Sub Service_REMOVE_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(CashierPermission.ProcessMikroTik) Then
                    If MyCommand.Length > 1 Then
                        ' T keeps the GUID of the last router found, and that is the only GUID
                        ' passed to ReFillMikroTiks. With ids 5 and 9 both found it gets 9; it
                        ' stays 0 if none were found.
                        Dim T As Long = 0
                        For gk = 1 To MyCommand.Length - 1
                            Dim TI As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(CLng(MyCommand(gk)))
                            If Not IsNothing(TI) Then
                                T = TI.GUID
                                WriteActionLog(InitiatorAction.MikroTikRemove, InitiatorType.Cashier, CIND.GUID, TI.GUID, 0, TI.IP & ":" & TI.Port, "", "")
                                ' A failure while unlinking from groups is logged on its own, so
                                ' the connection is still removed from ConnectParams and its
                                ' interfaces deleted.
                                Try
                                    For kT = MyParams.Groups.Count - 1 To 0 Step -1
                                        Dim GR As Settings.GroupInfo = MyParams.Groups(kT)
                                        GR.LinkedTiks.Remove(T)
                                    Next
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try
                                MyParams.ConnectParams.Remove(TI)
                                AddToSQLStack(String.Format("DELETE FROM `interfaces` WHERE `router` = {0};", TI.GUID), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        Next
                        WriteWEBConfig()
                        ReFillMikroTiks(T, TikActionInfo.Remove)
                    End If
                    ' These four steps run whenever the permission check passed, including when
                    ' the command carried no ids.
                    NeedToResend_MikroTiks = True
                    EnableTrafficFlow()
                    UpdTarifsInDB2()
                    UpdGroupsInDB2()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Read-only lookup that returns the serialized router for the id in MyCommand(2), only to
    ''' API_Engine terminals and only for cashiers with Administration permission. A null cashier
    ''' gets no reply at all. A cashier without the permission gets the text from Strings(1125)
    ''' filled with the login.
    ''' </summary>
    Friend Sub Service_GET_MIKROTIK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.Administration) Then
                        ' A non-numeric id makes CLng throw, which ends in the catch and a
                        ' WAITER_BAD reply.
                        Dim MyTIK As MikroTikObjects = FindIndexCore.FindTikIndexFromGUID3(CLng(MyCommand(2)))
                        If Not IsNothing(MyTIK) Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.GetMikrotikString2(MyTIK)}, False)
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "MikroTik not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Access is decided by the cashier's LinkedObjects rather than a permission: the tariff must
    ''' exist and its GUID must be in that list. A missing tariff and an unlinked one get the same
    ''' "Tariff not found!" reply, so the client cannot tell them apart.
    ''' </summary>
    Friend Sub Service_GET_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    Dim MyTAR As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(CLng(MyCommand(2)))
                    If Not IsNothing(MyTAR) Then
                        If CIND.LinkedObjects.IndexOf(MyTAR.GUID) > -1 Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.GetTarifString2(MyTAR)}, False)
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Tariff not found!"}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Removes nothing itself. With ProcessTarifs permission it hands the whole command to a
    ''' Waiter_BG object, runs its Go method on a new thread and returns at once. On that path this
    ''' method sends no reply of its own; a permission failure is answered only to API_Engine
    ''' terminals.
    ''' </summary>
    Friend Sub Service_REMOVE_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTarifs) Then
                        ' No reference to the thread is kept, so this method cannot wait for or
                        ' observe the work it starts.
                        Dim SRV As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim BGTX As New Thread(AddressOf SRV.Go)
                        BGTX.Start()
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
    ''' <summary>
    ''' Same pattern as Service_GET_TARIF, applied to groups. The group must exist and be listed in
    ''' the cashier's LinkedObjects; otherwise "Group not found!" is sent in both cases.
    ''' </summary>
    Friend Sub Service_GET_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    Dim MyTAR As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(CLng(MyCommand(2)))
                    If Not IsNothing(MyTAR) Then
                        If CIND.LinkedObjects.IndexOf(MyTAR.GUID) > -1 Then
                            SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.GetGroupString2(MyTAR)}, False)
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Group not found!"}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub

    ''' <summary>
    ''' Like Service_REMOVE_TARIF, it starts a Waiter_BG worker thread with the full command, here
    ''' under ProcessGroups permission. Unlike it, a cashier without the permission gets no reply.
    ''' </summary>
    Friend Sub Service_REMOVE_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then
                        Dim SRV As New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                        Dim BGTX As New Thread(AddressOf SRV.Go)
                        BGTX.Start()
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sets one field of a telnet connection: MyCommand(2) is its id, MyCommand(3) the field code 0
    ''' to 9 and MyCommand(4) the new value. Name, IP and port changes first scan every other
    ''' connection and refuse a value that would duplicate one. A refusal leaves via Exit Sub before
    ''' NeedToResend_Telnets is set.
    ''' </summary>
    Friend Sub Service_SET_TELNET_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessTelnets) Then
                        Dim TC As Settings.TelnetConnectionInfo = FindIndexCore.FindTelnetIndexFromGUID2(CLng(MyCommand(2)))
                        If Not IsNothing(TC) Then
                            ' The code from MyCommand(3) is converted to a number for the Select;
                            ' text that is not numeric throws into the catch.
                            Select Case Int(MyCommand(3))
                                Case 0 'Name
                                    For gk = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim TL As Settings.TelnetConnectionInfo = MyParams.MyTelnetConnections(gk)
                                        ' The whole name must match. The GUID check lets a
                                        ' connection keep its own name without being refused.
                                        If TL.Name = MyCommand(4) Then
                                            If Not TL.GUID = TC.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection with name '" & MyCommand(4) & "' already exist!"}, False)
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TC.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 1 'IP
                                    ' The trimmed value is written back into the command array, so
                                    ' the same text is both compared and stored.
                                    MyCommand(4) = MyCommand(4).Trim
                                    For gk = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim TL As Settings.TelnetConnectionInfo = MyParams.MyTelnetConnections(gk)
                                        ' Compares IP:port pairs using this connection's current
                                        ' port. A new IP is refused only when another connection
                                        ' already uses that IP with the same port.
                                        If TL.IP & ":" & TL.Port = MyCommand(4) & ":" & TC.Port Then
                                            If Not TL.GUID = TC.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection with IP '" & MyCommand(4) & ":" & TL.Port & "' already exist!"}, False)
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    TC.IP = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 2 'Port
                                    MyCommand(4) = MyCommand(4).Trim
                                    For gk = MyParams.MyTelnetConnections.Count - 1 To 0 Step -1
                                        Dim TL As Settings.TelnetConnectionInfo = MyParams.MyTelnetConnections(gk)
                                        ' The port is compared as text, with this connection's IP.
                                        ' Another connection on the same IP and port 23 blocks
                                        ' "23", but "023" does not match.
                                        If TL.IP & ":" & TL.Port = TC.IP & ":" & MyCommand(4) Then
                                            If Not TL.GUID = TC.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection with IP '" & TL.IP & ":" & MyCommand(4) & "' already exist!"}, False)
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    ' CInt runs only after the duplicate scan. Text like "abc"
                                    ' passes the scan, then throws here and leaves the port
                                    ' unchanged.
                                    TC.Port = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 3 'Login
                                    TC.Login = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 4 'Pass
                                    TC.Pass = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 5 'Enabled
                                    TC.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 6 'Comment
                                    TC.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 7 'ActionStack
                                    ' Appends the value to the connection's background action list
                                    ' rather than storing a field, so each call adds one more
                                    ' entry.
                                    TC.TelnetBG.ActionStack.Add(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 8 'IsSSH
                                    TC.IsSSH = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case 9 'Timeout
                                    TC.Timeout = CInt(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                            End Select
                            ' Set after every case that did not exit early, including the
                            ' unknown-parameter case, so a rejected code still triggers a resend.
                            NeedToResend_Telnets = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace}, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the service-related lists to a terminal. Other terminal types get each list through
    ''' its own SBG call with an empty string. API_Engine terminals first get telnet and script
    ''' data, then services, turbos, reservations and delayed fees written with Ret after
    ''' "&lt;Services&gt;" is appended. They then get one SERVICES_LIST message that wraps Ret with
    ''' the closing tag, and a WAITER acknowledgement. No cashier or permission is checked, and a
    ''' failure is only logged, with no reply.
    ''' </summary>
    Friend Sub Service_GET_SERVICES(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo, ByRef Ret As String)
        Try
            If Not ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.GetServices(ConnectedTerminal, "")
                SBG.SendTurbos(ConnectedTerminal, "")
                SBG.SendReserv(ConnectedTerminal, "")
                SBG.SendDelayedFee(ConnectedTerminal, "")
            Else
                SBG.SendTelnet(ConnectedTerminal, Nothing, "")
                SBG.GetScripts(ConnectedTerminal, New String() {}, "")
                ' Ret is ByRef, so the opening tag stays in the caller's string; the closing tag
                ' is only added to the sent copy.
                Ret &= "<Services>"
                SBG.GetServices(ConnectedTerminal, Ret)
                SBG.SendTurbos(ConnectedTerminal, Ret)
                SBG.SendReserv(ConnectedTerminal, Ret)
                SBG.SendDelayedFee(ConnectedTerminal, Ret)
                SBG.Send(ConnectedTerminal, "SERVICES_LIST", {Ret & "</Services>"}, False)

                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Swaps two services in MyParams.ClientServices by position; here MyCommand(1) and
    ''' MyCommand(2) are both service GUIDs, not a request key. Nothing is sent back in any case,
    ''' and the resend flag is set only when both GUIDs were found. Passing the same GUID twice
    ''' swaps an entry with itself and still sets the flag.
    ''' </summary>
    Friend Sub Service_MOVE_SERVICE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.ProcessServices) Then Exit Sub
            Dim ServiceIndex As Integer = FindIndexCore.FindServiceIndexFromGUID2(CLng(MyCommand(1)))
            Dim ServiceIndex2 As Integer = FindIndexCore.FindServiceIndexFromGUID2(CLng(MyCommand(2)))
            ' Only indexes above -1 count as found, and both must be found before the swap.
            If ServiceIndex > -1 And ServiceIndex2 > -1 Then
                Dim TR As Settings.CustomServiceInfo = MyParams.ClientServices(ServiceIndex)
                MyParams.ClientServices(ServiceIndex) = MyParams.ClientServices(ServiceIndex2)
                MyParams.ClientServices(ServiceIndex2) = TR
                NeedToResend_Services = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Swaps two tariffs in MyParams.Tarifs in the same way as Service_MOVE_SERVICE. It then builds
    ''' database commands for both positions and queues the first one built.
    ''' </summary>
    Friend Sub Service_MOVE_TARIF(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) Then Exit Sub
            If Not CIND.CheckPermission(CashierPermission.ProcessTarifs) Then Exit Sub
            Dim TarifIndex As Integer = FindIndexCore.FindTarifIndexFromGUID2(CLng(MyCommand(1)))
            Dim TarifIndex2 As Integer = FindIndexCore.FindTarifIndexFromGUID2(CLng(MyCommand(2)))
            If TarifIndex > -1 And TarifIndex2 > -1 Then
                Dim TR As Settings.TarifInfo = MyParams.Tarifs(TarifIndex)
                MyParams.Tarifs(TarifIndex) = MyParams.Tarifs(TarifIndex2)
                MyParams.Tarifs(TarifIndex2) = TR
                NeedToResend_Tarifs = True

                Dim MyCommandsLst As New List(Of String)
                Dim MyCommandArg As New List(Of Object)
                Dim MyCommandTypeLst As New List(Of Integer)

                ' Both calls are given the same three lists, so the output for both indexes is
                ' collected together.
                NW.MakeTarifString(TarifIndex, MyCommandArg, MyCommandTypeLst, MyCommandsLst, True)
                NW.MakeTarifString(TarifIndex2, MyCommandArg, MyCommandTypeLst, MyCommandsLst, True)

                ' Only the first command string in MyCommandsLst is queued; an empty list queues
                ' nothing.
                If MyCommandsLst.Count > 0 Then AddToSQLStack(MyCommandsLst(0), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only field code 0, the name, can be set; other codes get "Unknown parameter!". The service
    ''' is found by the GUID in MyCommand(2), and the new name is taken from MyCommand(4) with no
    ''' duplicate check, unlike telnet names.
    ''' </summary>
    Friend Sub Service_SET_SERVICE_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        Dim SRV As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(CLng(MyCommand(2)))
                        If Not IsNothing(SRV) Then
                            Select Case Int(MyCommand(3))
                                Case 0 'Name
                                    SRV.Name = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True}, False)
                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"}, False)
                            End Select
                            ' Raised for every service that was found, including when the
                            ' parameter code was rejected.
                            NeedToResend_Services = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"}, False)
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}, False)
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
