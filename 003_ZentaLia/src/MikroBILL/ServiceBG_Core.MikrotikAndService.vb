' Handles two cashier commands from connected terminals: editing one field of a stored MikroTik
' connection and deleting billing services. Each handler reads positional arguments from
' MyCommand, checks the cashier's permission, changes the shared MyParams collections in memory,
' and replies to API-engine terminals with WAITER on success or WAITER_BAD with a reason, echoing
' MyCommand(1) as the request tag. Database changes are only queued through AddToSQLStack, and
' flags such as NeedToResend_MikroTiks and NeedToResend_Services are raised so the new state is
' sent out later. Service removal ends by clearing matching TV-provider records through
' RemoveTVBaseItems and marking every MikroTik object for an address-list sync.
Imports System.Text.Json
Imports MikroBILL.Settings
Imports Newtonsoft.Json.Linq

Namespace ZentaLia
Partial Module ServiceBG_Core

    ''' <summary>
    ''' Sets one field of a MikroTik connection. MyCommand(2) picks the connection by GUID,
    ''' MyCommand(3) selects the field (0 IP, 1 port, 2 login, 3 password, 4 enabled, 5 comment, 6
    ''' name, 7 location) and MyCommand(4) carries the new value.
    ''' </summary>
    Friend Sub Service_SET_MIKROTIK_DATA(ConnectedTerminal As ConnectedTerminalInfo,
                                              SBG As ServiceBG,
                                              MyCommand() As String,
                                              CIND As CashierInfo)

        Try
            ' Only API-engine terminals are served, and a missing cashier gets no reply at all. A
            ' command without indexes 2 to 4 raises an index exception, which the Catch reports
            ' back.
            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    ' Every field edit requires Administration rights, a stricter check than the
                    ' ProcessServices permission that service removal uses.
                    If CIND.CheckPermission(CashierPermission.Administration) Then

                        Dim CurTelnetTMP As Connection = FindTikIndexFromGUID2(MyCommand(2))
                        If Not IsNothing(CurTelnetTMP) Then
                            ' Int converts the selector text and rounds down, so "2.7" selects
                            ' case 2. Non-numeric text throws and is reported by the Catch.
                            Select Case Int(MyCommand(3))
                                Case 0
                                    ' Trimmed before both the duplicate check and the assignment,
                                    ' so surrounding spaces neither hide a clash nor get stored.
                                    MyCommand(4) = MyCommand(4).Trim
                                    For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim item = MyParams.ConnectParams(i)
                                        ' Both sides append the same item.Port, so this compares
                                        ' IPs alone: any other connection already at the new IP is
                                        ' a clash whatever its port. For example, moving to an IP
                                        ' that another connection uses on port 8729 is refused
                                        ' even if this one uses 8728.
                                        If item.IP & ":" & item.Port = MyCommand(4) & ":" & item.Port Then
                                            ' The edited connection matches itself when its IP is
                                            ' unchanged, so it is excluded by GUID.
                                            If item.GUID <> CurTelnetTMP.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), $"MikroTik connection with IP '{MyCommand(4) & ":" & item.Port}' already exist!"})
                                                ' Leaving here skips the resend flag and
                                                ' CheckFlowThreads, so a refused edit changes
                                                ' nothing.
                                                Exit Sub
                                            End If
                                        End If
                                    Next

                                    ' Reached only when no other connection holds this IP.
                                    CurTelnetTMP.IP = MyCommand(4)

                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 1
                                    MyCommand(4) = MyCommand(4).Trim
                                    For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                                        Dim item = MyParams.ConnectParams(i)
                                        ' A clash is another connection with this connection's IP
                                        ' together with the new port.
                                        If item.IP & ":" & item.Port = CurTelnetTMP.IP & ":" & MyCommand(4) Then
                                            If item.GUID <> CurTelnetTMP.GUID Then
                                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), $"MikroTik connection with IP '{item.IP & ":" & MyCommand(4)}' already exist!"})
                                                Exit Sub
                                            End If
                                        End If
                                    Next
                                    ' Example: if this connection uses port 8728 and another
                                    ' connection with the same IP uses 8729, a request for 8729 is
                                    ' refused while 8730 is stored.
                                    CurTelnetTMP.Port = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 2
                                    CurTelnetTMP.Login = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 3
                                    CurTelnetTMP.Pass = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 4
                                    ' MyCommand(4) is converted implicitly to the type of Enabled.
                                    ' Text that cannot convert throws into the Catch.
                                    CurTelnetTMP.Enabled = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 5
                                    CurTelnetTMP.Comment = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 6
                                    CurTelnetTMP.ConnectionName = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case 7
                                    CurTelnetTMP.LocationInfo = MyCommand(4)
                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                Case Else
                                    ' An unknown selector still falls through to the resend flag
                                    ' and CheckFlowThreads below.
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Unknown parameter!"})
                            End Select
                            ' Runs after every selector that did not leave early, including the
                            ' unknown one. The connection list is then marked for resending, and
                            ' CheckFlowThreads is called.
                            NeedToResend_MikroTiks = True
                            CheckFlowThreads()
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Telnet connection not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}) 'You ({0}) do not have sufficient permissions to PERFORM OPERATION!
                    End If
                End If
            End If
        Catch ex As System.Exception
            ' Any exception is logged. Only API-engine terminals receive the message with its
            ' stack trace.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes billing services. Non-API terminals send a batch: every argument from MyCommand(1)
    ''' onward is a service GUID, unknown GUIDs are skipped and no reply is sent. API-engine
    ''' terminals send one GUID in MyCommand(2) and get a reply tagged with MyCommand(1).
    ''' </summary>
    Friend Sub Service_REMOVE_SERVICE(ConnectedTerminal As ConnectedTerminalInfo,
                                      SBG As ServiceBG,
                                      MyCommand() As String,
                                      CIND As CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType <> ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i1 = 1 To MyCommand.Length - 1
                                Dim CurService As CustomServiceInfo = FindServiceIndexFromGUID(MyCommand(i1))
                                If Not IsNothing(CurService) Then
                                    ' The action is logged while the service name is still at
                                    ' hand. Deletes for the service row and its system_objects row
                                    ' (object_type 3) are queued, and only then is the service
                                    ' dropped from memory.
                                    WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, CurService.GUID, , CurService.Name)
                                    AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(CurService.GUID) & ";", False)
                                    AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " & CStr(CurService.GUID) & " and `object_type` = 3;", False)
                                    MyParams.ClientServices.Remove(CurService)

                                    ' Each user's billing is scanned, and the handler bound to
                                    ' this service GUID, if any, is detached, so no user keeps a
                                    ' reference to the removed service.
                                    For i = UsersArray.Count - 1 To 0 Step -1
                                        Dim CurUserTmp = UsersArray(i)
                                        Dim CurService2 As CurServiceInfo = FindServiceHandlerFromGUID(CurUserTmp, CurService.GUID)
                                        If Not IsNothing(CurService2) Then
                                            CurUserTmp.Billing.CurServices.Remove(CurService2)
                                        End If
                                    Next

                                    ' Runs last. It reads the type and GUID of the service object,
                                    ' which is no longer in ClientServices.
                                    RemoveTVBaseItems(CurService)
                                End If
                            Next
                        Else
                            ' Same steps as the batch path, but for the single GUID. Success or
                            ' failure is reported to the caller.
                            Dim CurService As CustomServiceInfo = FindServiceIndexFromGUID(MyCommand(2))
                            If Not IsNothing(CurService) Then
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, CurService.GUID, , CurService.Name)
                                AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CStr(CurService.GUID) & ";", False)
                                AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " & CStr(CurService.GUID) & " and `object_type` = 3;", False)
                                MyParams.ClientServices.Remove(CurService)

                                For i = UsersArray.Count - 1 To 0 Step -1
                                    Dim CurUserTmp = UsersArray(i)
                                    Dim CurService2 As CurServiceInfo = FindServiceHandlerFromGUID(CurUserTmp, CurService.GUID)
                                    If Not IsNothing(CurService2) Then
                                        CurUserTmp.Billing.CurServices.Remove(CurService2)
                                    End If
                                Next

                                RemoveTVBaseItems(CurService)

                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"})
                            End If
                        End If

                        ' Runs after either path, even when no service was found. Whenever the
                        ' permission check passes, tariffs and groups are rewritten and services
                        ' are resent.
                        UpdTarifsInDB2()
                        UpdGroupsInDB2()
                        NeedToResend_Services = True

                        ' Each MikroTik object gets a sync state created on demand and has
                        ' OnlyAdrList queued once, because the IndexOf check prevents duplicates.
                        ' Each is then flagged NeedToSync.
                        For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim CurMT = MyParams.MTikObjects(i)
                            If IsNothing(CurMT.MT_Sync) Then
                                CurMT.MT_Sync = New SyncStates With {
                                .Back_MT_Controller = New MT_Controller(CurMT)
                            }
                            End If
                            If Not IsNothing(CurMT.MT_Sync) Then
                                If CurMT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then
                                    CurMT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                End If
                                CurMT.NeedToSync = True
                            End If
                        Next
                        NeedToResend_Services = True
                    Else
                        ' Non-API terminals get no reply when permission is denied.
                        If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)}) 'You ({0}) do not have sufficient permissions to PERFORM OPERATION!
                        End If
                    End If
                End If
            End If
        Catch ex As System.Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Drops the TV-provider base records of a removed service.
    ''' </summary>
    Private Sub RemoveTVBaseItems(CurService As CustomServiceInfo)
        ' Only five provider types are handled; any other service type leaves every base
        ' untouched. A base record matches when its ID text equals the service GUID text without
        ' its first six characters, so a GUID reading 90000112 matches ID 12. A GUID text shorter
        ' than six characters makes Substring throw into the caller's Catch, after the service has
        ' already left memory.
        If CurService.ServiceType = CustomServiceInfo.ServiceTypeInfo.ProstoTV Then
            ' Walking from the end means removing the current record cannot shift any record still
            ' to be visited.
            For i = MyParams.ProstoBase.Count - 1 To 0 Step -1
                Dim CurProsto = MyParams.ProstoBase(i)
                If CurProsto.ID.ToString = CurService.GUID.ToString.Substring(6) Then
                    MyParams.ProstoBase.Remove(CurProsto)
                End If
            Next
        ElseIf CurService.ServiceType = CustomServiceInfo.ServiceTypeInfo.TrinitY Then
            For i = MyParams.TrinitYBase.Count - 1 To 0 Step -1
                Dim CurTrinitYtmp = MyParams.TrinitYBase(i)
                If CurTrinitYtmp.ID.ToString = CurService.GUID.ToString.Substring(6) Then
                    MyParams.TrinitYBase.Remove(CurTrinitYtmp)
                End If
            Next
        ElseIf CurService.ServiceType = CustomServiceInfo.ServiceTypeInfo.SweetTV Then
            For i = MyParams.SweetYBase.Count - 1 To 0 Step -1
                Dim CurSweetYTmp = MyParams.SweetYBase(i)
                If CurSweetYTmp.ID.ToString = CurService.GUID.ToString.Substring(6) Then
                    MyParams.SweetYBase.Remove(CurSweetYTmp)
                End If
            Next
        ElseIf CurService.ServiceType = CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL Then
            For i = MyParams.IPTVPORTAL_Base.Count - 1 To 0 Step -1
                Dim CurIPTVPORTAL_Tmp = MyParams.IPTVPORTAL_Base(i)
                If CurIPTVPORTAL_Tmp.ID.ToString = CurService.GUID.ToString.Substring(6) Then
                    MyParams.IPTVPORTAL_Base.Remove(CurIPTVPORTAL_Tmp)
                End If
            Next
        ElseIf CurService.ServiceType = CustomServiceInfo.ServiceTypeInfo.Wink Then
            For i = MyParams.Wink_Base.Count - 1 To 0 Step -1
                Dim CurWink_Tmp = MyParams.Wink_Base(i)
                If CurWink_Tmp.ID.ToString = CurService.GUID.ToString.Substring(6) Then
                    MyParams.Wink_Base.Remove(CurWink_Tmp)
                End If
            Next
        End If
    End Sub

End Module
End Namespace
