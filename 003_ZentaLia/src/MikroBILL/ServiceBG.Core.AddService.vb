' Handles cashier commands that create, replace or patch billing services held in MyParams, and
' queues the matching SQL through AddToSQLStack. Service_ADD_SERVICE takes one of two inputs. An
' ordinary terminal sends a whole service as XML, which is added or swapped in for the entry with
' the same GUID. An API_Engine terminal sends a type and a name, and an empty service of that kind
' is created when the name is free. Service_SET_INFORMING_DATA lets an API_Engine terminal change
' one field of an existing service by numeric code. Replies go through SBG.Send as WAITER or
' WAITER_BAD, echoing MyCommand(1).
Namespace ZentaLia
    Partial Module ServiceBG_Core

        ''' <summary>
        ''' Both branches need a non-null CIND with the ProcessServices permission. If either is
        ''' missing, the command is dropped without a reply. The length check only guarantees
        ''' MyCommand(1); the API branch also reads MyCommand(2) and MyCommand(3).
        ''' </summary>
        Friend Sub Service_ADD_SERVICE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
            Try
                If MyCommand.Length > 1 Then
                    If Not IsNothing(CIND) Then
                        ' Non-API terminals take the XML path below. API_Engine terminals fall to
                        ' the Else branch, which creates a service from a type code and name.
                        If Not (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Dim doc = New Xml.XmlDocument
                                ' For non-API terminals MyCommand(1) is the service XML itself.
                                ' Malformed XML throws here and ends in the Catch, which replies
                                ' only to API_Engine connections, so this caller gets no answer.
                                doc.LoadXml(MyCommand(1))
                                Dim NewService = SLC2.GetServiceFromXML(doc.FirstChild, False, 999)

                                Dim NeedToEditAgent = False
                                Dim OldGUID As Int64 = 0
                                ' If the XML does not yield a service, nothing is changed, saved
                                ' or sent.
                                If Not IsNothing(NewService) Then
                                    Dim ServiceIndex As Integer = -1
                                    ' A negative index means no service with this GUID is in
                                    ' ClientServices yet, so the incoming one is appended.
                                    ' Otherwise it replaces the existing entry at the same
                                    ' position.
                                    ServiceIndex = FindIndexCore.FindServiceIndexFromGUID2(NewService.GUID)

                                    If ServiceIndex < 0 Then
                                        WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Cashier, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")
                                        MyParams.ClientServices.Add(NewService)
                                    Else
                                        WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.Cashier, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")
                                        ' A NewGUID other than "0" and other than the current GUID
                                        ' asks for the service to be re-keyed. The target value is
                                        ' kept in OldGUID and applied to dependent references
                                        ' further down, and only to the service itself at the end.
                                        ' For example, GUID 100 with NewGUID "250" sets
                                        ' NeedToEditAgent and OldGUID = 250.
                                        If NewService.NewGUID <> "0" Then
                                            If NewService.NewGUID <> NewService.GUID.ToString Then
                                                NeedToEditAgent = True
                                                OldGUID = NewService.NewGUID

                                                ' NewGUID is cleared before the save so that the
                                                ' stored service does not ask to be re-keyed again.
                                                NewService.NewGUID = 0

                                                If NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Megogo Then
                                                    ' For this type the previous external ID is carried
                                                    ' in Tag2. Every MegogoBase entry whose ID equals
                                                    ' Tag2 is given the current Tag. Tag2 is then
                                                    ' emptied so the rename is not repeated on the next
                                                    ' edit.
                                                    If NewService.Tag2.Length > 0 Then
                                                        For i = (MyParams.MegogoBase.Count - 1) To 0 Step -1
                                                            Dim MB As Settings.TrinitYBaseInfo = MyParams.MegogoBase(i)
                                                            If MB.ID = NewService.Tag2 Then
                                                                MB.ID = NewService.Tag
                                                            End If
                                                        Next
                                                        NewService.Tag2 = ""
                                                    End If
                                                ElseIf NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV Then
                                                    ' The base-list IDs here are the GUID digits after
                                                    ' the first six characters, parsed as Int64. For
                                                    ' example, GUID 123456789 gives "789", so OldID =
                                                    ' 789. A target of 555555001 gives "001", which
                                                    ' parses to 1, so leading zeros are lost. A GUID of
                                                    ' six digits or fewer makes Substring throw, and the
                                                    ' Catch handles it.
                                                    Dim OldID As Int64 = NewService.GUID.ToString.Substring(6)
                                                    Dim NewID As Int64 = OldGUID.ToString.Substring(6)
                                                    For i = (MyParams.ProstoBase.Count - 1) To 0 Step -1
                                                        Dim MB As Settings.TrinitYBaseInfo = MyParams.ProstoBase(i)
                                                        ' Entries still carrying the current GUID's suffix
                                                        ' are switched to the target suffix, which keeps
                                                        ' them tied to the service after its GUID changes.
                                                        If MB.ID = OldID.ToString Then
                                                            MB.ID = NewID
                                                        End If
                                                    Next
                                                ElseIf NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                                                    ' This branch renames IDs by the same suffix rule,
                                                    ' applied to TrinitYBase.
                                                    Dim OldID As Int64 = NewService.GUID.ToString.Substring(6)
                                                    Dim NewID As Int64 = OldGUID.ToString.Substring(6)
                                                    For i = (MyParams.TrinitYBase.Count - 1) To 0 Step -1
                                                        Dim MB As Settings.TrinitYBaseInfo = MyParams.TrinitYBase(i)
                                                        If MB.ID = OldID.ToString Then
                                                            MB.ID = NewID
                                                        End If
                                                    Next
                                                ElseIf NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                                                    ' This branch applies the same suffix rename to
                                                    ' SweetYBase.
                                                    Dim OldID As Int64 = NewService.GUID.ToString.Substring(6)
                                                    Dim NewID As Int64 = OldGUID.ToString.Substring(6)
                                                    For i = (MyParams.SweetYBase.Count - 1) To 0 Step -1
                                                        Dim MB As Settings.TrinitYBaseInfo = MyParams.SweetYBase(i)
                                                        If MB.ID = OldID.ToString Then
                                                            MB.ID = NewID
                                                        End If
                                                    Next
                                                ElseIf NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL Then
                                                    ' This branch applies the same suffix rename to
                                                    ' IPTVPORTAL_Base.
                                                    Dim OldID As Int64 = NewService.GUID.ToString.Substring(6)
                                                    Dim NewID As Int64 = OldGUID.ToString.Substring(6)
                                                    For i = (MyParams.IPTVPORTAL_Base.Count - 1) To 0 Step -1
                                                        Dim MB As Settings.TrinitYBaseInfo = MyParams.IPTVPORTAL_Base(i)
                                                        If MB.ID = OldID.ToString Then
                                                            MB.ID = NewID
                                                        End If
                                                    Next
                                                ElseIf NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Wink Then
                                                    ' This branch applies the same suffix rename to
                                                    ' Wink_Base. A service type with no matching branch
                                                    ' re-keys only its own GUID, its user references and
                                                    ' its database rows.
                                                    Dim OldID As Int64 = NewService.GUID.ToString.Substring(6)
                                                    Dim NewID As Int64 = OldGUID.ToString.Substring(6)
                                                    For i = (MyParams.Wink_Base.Count - 1) To 0 Step -1
                                                        Dim MB As Settings.TrinitYBaseInfo = MyParams.Wink_Base(i)
                                                        If MB.ID = OldID.ToString Then
                                                            MB.ID = NewID
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                        ' The entry is replaced in place, so its index, which
                                        ' SaveServiceToDB looks up again, stays valid.
                                        ' Trigger_ServiceEdited fires only on edits, never when
                                        ' the service is newly added.
                                        MyParams.ClientServices(ServiceIndex) = NewService
                                        Trigger_ServiceEdited(NewService)
                                    End If

                                    ' These two calls run after every XML add or edit, before the
                                    ' sync flags and fee checks below.
                                    UpdTarifsInDB2()
                                    UpdGroupsInDB2()

                                    ' This flag is raised again inside SaveServiceToDB; it is set
                                    ' here as well, ahead of the router and user passes.
                                    NeedToResend_Services = True

                                    ' Every MTikObjects entry is queued for an address-list sync.
                                    ' Lazily creating the sync state first means the guard below
                                    ' always passes, so no entry is skipped.
                                    For i = (MyParams.MTikObjects.Count - 1) To 0 Step -1
                                        Dim ob As MikroTikObjects = MyParams.MTikObjects(i)
                                        If IsNothing(ob.MT_Sync) Then
                                            ob.MT_Sync = New SyncStates
                                            ob.MT_Sync.Back_MT_Controller = New MT_Controller(ob)
                                        End If
                                        If Not IsNothing(ob.MT_Sync) Then
                                            ' The presence check keeps OnlyAdrList from being
                                            ' listed twice when several services change before a
                                            ' sync runs.
                                            If ob.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then ob.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                            ' A FriendlyAccess service also asks for a
                                            ' firewall-filter sync. This action is appended
                                            ' without a presence check.
                                            If NewService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then ob.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                            ' NeedToSync marks the entry so that the queued
                                            ' actions are picked up.
                                            ob.NeedToSync = True
                                        End If
                                    Next

                                    ' Every user is checked for current services that point at
                                    ' this service's GUID, so that fees can be re-evaluated and
                                    ' references moved when the GUID is re-keyed.
                                    For u = (UsersArray.Count - 1) To 0 Step -1
                                        Dim user As User = UsersArray(u)
                                        ' Each user gets fresh lists filled from the billing data.
                                        ' CheckServiceFeeExist therefore receives its own list
                                        ' objects rather than the ones held in user.Billing.
                                        Dim DaysInLastMonthWithNegativeBallance = New List(Of Date)
                                        Dim DaysInLastMonthWithPositiveBallance = New List(Of Date)

                                        DaysInLastMonthWithNegativeBallance.AddRange(user.Billing.DaysInLastMonthWithNegativeBallance2)
                                        DaysInLastMonthWithPositiveBallance.AddRange(user.Billing.DaysInLastMonthWithPositiveBallance2)

                                        For acs = (user.Billing.CurServices.Count - 1) To 0 Step -1
                                            Dim CSI As CurServiceInfo = user.Billing.CurServices(acs)
                                            If Not IsNothing(CSI) Then
                                                If CSI.DstGUID = NewService.GUID Then
                                                    ' The fee check runs while DstGUID and
                                                    ' NewService.GUID still hold the current GUID. The
                                                    ' reference is moved to OldGUID only afterwards.
                                                    BG_Fee.CheckServiceFeeExist(user, NewService, DaysInLastMonthWithNegativeBallance, DaysInLastMonthWithPositiveBallance, False, False, Date.MinValue, Nothing)
                                                    If NeedToEditAgent Then CSI.DstGUID = OldGUID
                                                End If
                                            End If
                                        Next
                                        ' Scheduled payments aimed at the current GUID are moved
                                        ' to the target GUID as well, so they keep following the
                                        ' re-keyed service.
                                        If NeedToEditAgent Then
                                            For i = (user.Billing.ScheduledPaying.Count - 1) To 0 Step -1
                                                Dim SP = user.Billing.ScheduledPaying(i)
                                                If Not IsNothing(SP) Then
                                                    If SP.DstGUID = NewService.GUID Then SP.DstGUID = OldGUID
                                                End If
                                            Next
                                        End If

                                    Next

                                    If NeedToEditAgent Then
                                        ' The rows stored under the GUID being retired are queued
                                        ' for deletion from services and system_objects. This must
                                        ' happen before GUID is reassigned on the next line,
                                        ' because the deletes use the old value. SaveServiceToDB
                                        ' then writes the service under its new GUID.
                                        AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & NewService.GUID & ";", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                        AddToSQLStack("DELETE FROM `system_objects` WHERE `id` = " & NewService.GUID & " and `object_type` = 3;", False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                                        NewService.GUID = OldGUID
                                    End If

                                    ' Saving comes last, after the GUID swap and NewGUID reset, so
                                    ' the queued SQL reflects the final state.
                                    SaveServiceToDB(NewService)

                                End If
                            End If

                        Else
                            ' In this API branch MyCommand(2) is the service type code,
                            ' MyCommand(3) the new name, and MyCommand(1) a request token echoed
                            ' in every reply.
                            If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                                Select Case MyCommand(2)
                                    ' All these type codes produce a generic CustomServiceInfo in
                                    ' ClientServices. The type is stored as given in MyCommand(2).
                                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Unknown, Settings.CustomServiceInfo.ServiceTypeInfo.All,
                                             Settings.CustomServiceInfo.ServiceTypeInfo.DDOS, Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess,
                                        Settings.CustomServiceInfo.ServiceTypeInfo.Megogo, Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV,
                                        Settings.CustomServiceInfo.ServiceTypeInfo.SpeedInet, Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY,
                                        Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV, Settings.CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL,
                                        Settings.CustomServiceInfo.ServiceTypeInfo.Wink
                                        Dim NewServiceName As String = MyCommand(3)
                                        ' The name must not already belong to a service; a match
                                        ' sends WAITER_BAD with the name. Uniqueness is checked
                                        ' only against ClientServices, not against Turbos,
                                        ' Reservings or DelayedPays.
                                        Dim ServiceIndex = FindIndexCore.FindServiceIndex(NewServiceName)
                                        If IsNothing(ServiceIndex) Then
                                            Dim NewService = New Settings.CustomServiceInfo()
                                            NewService.Name = MyCommand(3)
                                            ' The new service starts with GUID 0. The same value
                                            ' goes into the action log.
                                            NewService.GUID = 0
                                            NewService.ServiceType = MyCommand(2)

                                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")

                                            MyParams.ClientServices.Add(NewService)

                                            Dim NewCmd As New List(Of String)

                                            Dim ExecParams = New List(Of Object)
                                            Dim ExecCmds = New List(Of Integer)

                                            ' The index comes from IndexOf right after Add, so it
                                            ' points at the just-appended entry. The SQL from both
                                            ' builders is then joined with spaces into one queued
                                            ' statement. Nothing is queued if both return empty.
                                            NW.MakeServiceString(MyParams.ClientServices.IndexOf(NewService), ExecParams, ExecCmds, NewCmd, True)
                                            NW.MakeServiceString2(NewService, NewCmd, False)

                                            If NewCmd.Count > 0 Then AddToSQLStack(Join(NewCmd.ToArray, " "), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                            ' Success is reported only after the SQL is queued,
                                            ' not after it runs.
                                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                        End If
                                    ' Turbo services live in MyParams.Turbos, and the name must be
                                    ' unique only there. No GUID is assigned in this branch, and
                                    ' only MakeServiceString2 builds its SQL.
                                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Turbo
                                        Dim NewServiceName As String = MyCommand(3)
                                        Dim ServiceIndex = FindIndexCore.FindTurboFromName(NewServiceName)
                                        If IsNothing(ServiceIndex) Then
                                            Dim NewService = New Settings.TurboInfo()
                                            NewService.Name = MyCommand(3)
                                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")

                                            MyParams.Turbos.Add(NewService)

                                            Dim NewCmd As New List(Of String)
                                            NW.MakeServiceString2(NewService, NewCmd, False)
                                            If NewCmd.Count > 0 Then AddToSQLStack(Join(NewCmd.ToArray, " "), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                        End If
                                    ' Reservations follow the same create, log, queue and reply
                                    ' steps, using MyParams.Reservings and a name lookup among
                                    ' reservations.
                                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Reserving
                                        Dim NewServiceName As String = MyCommand(3)
                                        Dim ServiceIndex = FindIndexCore.FindReservationFromName(NewServiceName)
                                        If IsNothing(ServiceIndex) Then
                                            Dim NewService = New Settings.ReservingInfo()
                                            NewService.Name = MyCommand(3)
                                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")

                                            MyParams.Reservings.Add(NewService)

                                            Dim NewCmd As New List(Of String)
                                            NW.MakeServiceString2(NewService, NewCmd, False)
                                            If NewCmd.Count > 0 Then AddToSQLStack(Join(NewCmd.ToArray, " "), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                        End If
                                    ' Delayed-payment services follow the same steps, using
                                    ' MyParams.DelayedPays.
                                    Case Settings.CustomServiceInfo.ServiceTypeInfo.Delayed
                                        Dim NewServiceName As String = MyCommand(3)
                                        Dim ServiceIndex = FindIndexCore.FindDelayedPayFromName(NewServiceName)
                                        If IsNothing(ServiceIndex) Then
                                            Dim NewService = New Settings.DelayedFeeInfo()
                                            NewService.Name = MyCommand(3)
                                            WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, NewService.GUID, 0, NewService.Name, "", "")

                                            MyParams.DelayedPays.Add(NewService)

                                            Dim NewCmd As New List(Of String)
                                            NW.MakeServiceString2(NewService, NewCmd, False)
                                            If NewCmd.Count > 0 Then AddToSQLStack(Join(NewCmd.ToArray, " "), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)

                                            SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                                        Else
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                        End If
                                End Select
                            End If

                        End If

                    End If
                End If
            Catch ex As Exception
                ' Every failure is logged. Only API_Engine connections get a WAITER_BAD carrying
                ' the exception message and stack trace; other terminals get nothing back.
                ErrorToLog(ex, "", False, False, False)
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Changes a single field of a service chosen by GUID. MyCommand(2) is the GUID,
        ''' MyCommand(3) the field code and MyCommand(4) the new value. The call is accepted only
        ''' from API_Engine connections with a non-null CIND; other connections are ignored
        ''' silently.
        ''' </summary>
        Friend Sub Service_SET_INFORMING_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
            Try
                If MyCommand.Length > 1 And (ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine) Then
                    If Not IsNothing(CIND) Then
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            ' Despite the name, the result is used as the service object itself. A
                            ' non-numeric GUID makes CLng throw, which is answered by the Catch.
                            Dim ServiceObject = FindIndexCore.FindServiceIndexFromGUID(CLng(MyCommand(2)))

                            If Not IsNothing(ServiceObject) Then

                                ' Int truncates the numeric value of the code, so "3" selects
                                ' StartCost. Codes 0 to 12 each map to one property, and each
                                ' value string relies on implicit conversion to the property's
                                ' type.
                                Select Case Int(MyCommand(3))
                                    Case 0
                                        ServiceObject.Name = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 1
                                        ServiceObject.IsVisible = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 2
                                        ServiceObject.Comment = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 3
                                        ' The decimal separator in the incoming text is swapped
                                        ' before conversion, so a value written with the other
                                        ' separator still converts to a number.
                                        ServiceObject.StartCost = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 4
                                        ServiceObject.PaySize = MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 5
                                        ServiceObject.PayTime = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 6
                                        ServiceObject.PayAfterDay2 = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 7
                                        ServiceObject.DayOrMonth2 = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 8
                                        ServiceObject.PeriodLen = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 9
                                        ServiceObject.PartFee = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 10
                                        ServiceObject.AutoRecalculate = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 11
                                        ServiceObject.PayIfClientStoped = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                    Case 12
                                        ServiceObject.ServiceFeeDate = MyCommand(4)
                                        SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})


                                    ' An unknown code sends WAITER_BAD. Execution still falls
                                    ' through to the flag and save below, so the unchanged service
                                    ' is saved again.
                                    Case Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})

                                End Select

                                ' After any matched code, a WAITER reply has already been sent
                                ' before this flag is set and the save is queued.
                                NeedToResend_Cashiers = True
                                SaveServiceToDB(ServiceObject)
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Service not found!"})
                            End If


                        Else
                            ' A cashier without ProcessServices is refused with a formatted
                            ' message built from Strings(1125) and the cashier's login.
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Marks the service for resending and queues its save to the database.
        ''' </summary>
        Private Sub SaveServiceToDB(Service As Settings.CustomServiceInfo)
            ' Both flags are set even when the service is not found in ClientServices below.
            NeedToResend_Services = True
            Service.NeedToSync = True

            Dim ResultList = New List(Of String)

            Dim ExecParams = New List(Of Object)
            Dim ExecCmds = New List(Of Integer)

            ' The lookup is by reference, so only the instance held in ClientServices matches. If
            ' it is absent (ind = -1), no SQL is queued. In Service_ADD_SERVICE the instance was
            ' just added or placed at its index, so it is found.
            Dim ind As Integer = MyParams.ClientServices.IndexOf(Service)
            If ind > -1 Then
                ' MakeServiceString works from the list index, while MakeServiceString2 works from
                ' the object. Their output accumulates in ResultList and is queued as one
                ' space-joined statement.
                NW.MakeServiceString(ind, ExecParams, ExecCmds, ResultList, True)
                NW.MakeServiceString2(Service, ResultList, False)
                If ResultList.Count > 0 Then AddToSQLStack(Join(ResultList.ToArray, " "), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
            End If
        End Sub

    End Module

End Namespace
