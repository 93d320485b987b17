' Adds, edits and removes client services for a cashier command and keeps several stores in step:
' the ClientServices list, each user's billing entries, the TV-provider ID bases, the queued SQL
' and the per-MTikObjects sync flags. Both public handlers take a command array from a connected
' terminal and check the ProcessServices permission. They then branch on whether the terminal is
' an API_Engine connection, which gets WAITER or WAITER_BAD replies carrying MyCommand(1) as their
' first element, while other terminals get no reply. Database changes are only queued through
' AddToSQLStack. Removal and the XML add path then refresh tariffs and groups, raise
' NeedToResend_Services and flag every MTikObjects entry to resync, and removal calls
' RemoveTVBaseItems for each service it deletes.
Imports System.Xml

Namespace ZentaLia
Partial Module ServiceBG_Core


    ''' <summary>
    ''' Deletes services. From a non-API terminal every element after the first is a service GUID,
    ''' and each one found is removed. From an API_Engine terminal MyCommand(2) is the single GUID
    ''' and MyCommand(1) is echoed back in the reply. Each removal logs the action, queues a DELETE,
    ''' drops the service from ClientServices and from users' CurServices, and clears its TV base
    ''' records.
    ''' </summary>
    Friend Sub Service_REMOVE_SERVICE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            ' A command with a single element does nothing and sends no reply, even to API
            ' terminals.
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            ' A GUID that matches no service is skipped silently; a repeated GUID
                            ' finds nothing the second time because the first pass already removed
                            ' the service.
                            For i As Integer = 1 To MyCommand.Length - 1
                                Dim SL = FindServiceIndexFromGUID(MyCommand(i))
                                If Not IsNothing(SL) Then
                                    WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SL.GUID, 0, SL.Name, "", "")
                                    ' The row is not deleted here: the statement is queued, with
                                    ' the GUID concatenated unquoted.
                                    AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & SL.GUID & ";" & NewLineConst)
                                    MyParams.ClientServices.Remove(SL)
                                    ' Each user loses at most the one entry
                                    ' FindServiceHandlerFromGUID returns; walking backwards keeps
                                    ' indexes valid.
                                    For p As Integer = UsersArray.Count - 1 To 0 Step -1
                                        Dim curUser As User = UsersArray(p)
                                        Dim CS = FindServiceHandlerFromGUID(curUser, SL.GUID)
                                        If Not IsNothing(CS) Then curUser.Billing.CurServices.Remove(CS)
                                    Next

                                    RemoveTVBaseItems(SL)
                                End If
                            Next
                        Else
                            ' API path: only MyCommand(2) is looked up, and the outcome is
                            ' reported to the caller.
                            Dim SL = FindServiceIndexFromGUID(MyCommand(2))
                            If Not IsNothing(SL) Then
                                WriteActionLog(InitiatorAction.ServiceRemove, InitiatorType.Cashier, CIND.GUID, SL.GUID, 0, SL.Name, "", "")
                                AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & SL.GUID & ";" & NewLineConst)
                                MyParams.ClientServices.Remove(SL)
                                For ii As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim curUser As User = UsersArray(ii)
                                    Dim CS = FindServiceHandlerFromGUID(curUser, SL.GUID)
                                    If Not IsNothing(CS) Then curUser.Billing.CurServices.Remove(CS)
                                Next
                                RemoveTVBaseItems(SL)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Service not found!"})
                            End If
                        End If

                        ' These refreshes and the resync flags below run after either branch, even
                        ' when no GUID matched a service.
                        UpdTarifsInDB2()
                        UpdGroupsInDB2()

                        NeedToResend_Services = True

                        ' Each entry gets a sync state created on demand, OnlyAdrList is added at
                        ' most once thanks to the IndexOf guard, and NeedToSync requests the sync.
                        For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim mtObj = MyParams.MTikObjects(i)
                            If IsNothing(mtObj.MT_Sync) Then mtObj.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(mtObj)}
                            If Not IsNothing(mtObj.MT_Sync) Then
                                If mtObj.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then mtObj.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                mtObj.NeedToSync = True
                            End If
                        Next

                        NeedToResend_Services = True
                    Else
                        ' Without permission only API terminals are told, with the Strings(1125)
                        ' text formatted with the cashier login; other terminals get nothing.
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception is logged, and API callers also receive the message and stack trace.
            ' Changes made before the failure are not undone.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Drops the TV-provider base records of a removed service.
    ''' </summary>
    Private Sub RemoveTVBaseItems(SL As Settings.CustomServiceInfo)
        ' Records are matched on the service GUID text minus its first six characters, compared as
        ' strings with the record ID: GUID 1234560042 gives "0042", so only an ID whose text is
        ' exactly "0042" matches. A GUID text shorter than six characters makes Substring throw.
        ' Types other than the five listed, Megogo included, leave every base untouched.
        If SL.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV Then
            ' Iterating backwards keeps indexes valid during removal, and every matching record is
            ' dropped, not only the first.
            For ii As Integer = MyParams.ProstoBase.Count - 1 To 0 Step -1
                Dim item As Settings.TrinitYBaseInfo = MyParams.ProstoBase(ii)
                If item.ID.ToString = SL.GUID.ToString.Substring(6) Then
                    MyParams.ProstoBase.Remove(item)
                End If
            Next
        ElseIf SL.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
            For ii As Integer = MyParams.TrinitYBase.Count - 1 To 0 Step -1
                Dim item As Settings.TrinitYBaseInfo = MyParams.TrinitYBase(ii)
                If item.ID.ToString = SL.GUID.ToString.Substring(6) Then
                    MyParams.TrinitYBase.Remove(item)
                End If
            Next
        ElseIf SL.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
            For ii As Integer = MyParams.SweetYBase.Count - 1 To 0 Step -1
                Dim item As Settings.TrinitYBaseInfo = MyParams.SweetYBase(ii)
                If item.ID.ToString = SL.GUID.ToString.Substring(6) Then
                    MyParams.SweetYBase.Remove(item)
                End If
            Next
        ElseIf SL.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL Then
            For ii As Integer = MyParams.IPTVPORTAL_Base.Count - 1 To 0 Step -1
                Dim item As Settings.TrinitYBaseInfo = MyParams.IPTVPORTAL_Base(ii)
                If item.ID.ToString = SL.GUID.ToString.Substring(6) Then
                    MyParams.IPTVPORTAL_Base.Remove(item)
                End If
            Next
        ElseIf SL.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Wink Then
            For ii As Integer = MyParams.Wink_Base.Count - 1 To 0 Step -1
                Dim item As Settings.TrinitYBaseInfo = MyParams.Wink_Base(ii)
                If item.ID.ToString = SL.GUID.ToString.Substring(6) Then
                    MyParams.Wink_Base.Remove(item)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates or updates a service. Non-API terminals send the whole service as XML in
    ''' MyCommand(1). API terminals send a type code in MyCommand(2) and a name in MyCommand(3), and
    ''' can only create new, mostly empty entries.
    ''' </summary>
    Friend Sub Service_ADD_SERVICE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            Dim XDoc As New XmlDocument
                            ' LoadXml throws on malformed text, which lands in the Catch; for this
                            ' non-API branch the failure is only logged.
                            XDoc.LoadXml(MyCommand(1))
                            Dim CSI As Settings.CustomServiceInfo = SLC2.GetServiceFromXML(XDoc.FirstChild, False, 999)
                            Dim NewGUID As Boolean = False
                            Dim NewGUIDValue As Long = 0


                            ' If no service could be read from the XML, the command ends with no
                            ' change and no reply.
                            If Not IsNothing(CSI) Then
                                Dim SL_IND As Integer = -1
                                SL_IND = FindServiceIndexFromGUID2(CSI.GUID)

                                ' A GUID not yet in ClientServices means the service is appended.
                                ' Otherwise the existing slot is overwritten, and a GUID change
                                ' may also be requested.
                                If SL_IND < 0 Then
                                    WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.Cashier, CIND.GUID, CSI.GUID, 0, CSI.Name, "", "")
                                    MyParams.ClientServices.Add(CSI)
                                Else
                                    WriteActionLog(InitiatorAction.ServiceEdit, InitiatorType.Cashier, CIND.GUID, CSI.GUID, 0, CSI.Name, "", "")
                                    ' NewGUID carries a requested renumbering, where "0" or the
                                    ' current GUID mean none. The value is taken, and it is
                                    ' cleared on the object before the object is stored.
                                    If CSI.NewGUID <> "0" Then
                                        If CSI.NewGUID <> CSI.GUID.ToString Then
                                            NewGUID = True
                                            NewGUIDValue = CSI.NewGUID
                                            CSI.NewGUID = 0

                                            If CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Megogo Then
                                                ' For Megogo, MegogoBase records whose ID equals
                                                ' Tag2 are repointed to Tag and Tag2 is emptied; the
                                                ' new GUID itself is not used for this type.
                                                If CSI.Tag2.Length > 0 Then 'Megogo ID
                                                    For ii As Integer = MyParams.MegogoBase.Count - 1 To 0 Step -1
                                                        Dim item As Settings.TrinitYBaseInfo = MyParams.MegogoBase(ii)
                                                        If item.ID = CSI.Tag2 Then
                                                            item.ID = CSI.Tag
                                                        End If
                                                    Next
                                                    CSI.Tag2 = ""
                                                End If
                                            ElseIf CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.ProstoTV Then
                                                ' Other TV types key their records by the GUID text
                                                ' after six characters, parsed to Long. Old GUID
                                                ' 1234560042 gives 42 and new GUID 7654320099 gives
                                                ' 99, so records with ID "42" become "99". Parsing
                                                ' drops leading zeros before the comparison.
                                                Dim tmpL1 As Long = CSI.GUID.ToString.Substring(6)
                                                Dim tmpL2 As Long = NewGUIDValue.ToString.Substring(6)
                                                For ii As Integer = MyParams.ProstoBase.Count - 1 To 0 Step -1
                                                    Dim item As Settings.TrinitYBaseInfo = MyParams.ProstoBase(ii)
                                                    If item.ID = tmpL1.ToString Then item.ID = tmpL2
                                                Next
                                            ElseIf CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.TrinitY Then
                                                Dim tmpL1 As Long = CSI.GUID.ToString.Substring(6)
                                                Dim tmpL2 As Long = NewGUIDValue.ToString.Substring(6)
                                                For ii As Integer = MyParams.TrinitYBase.Count - 1 To 0 Step -1
                                                    Dim item As Settings.TrinitYBaseInfo = MyParams.TrinitYBase(ii)
                                                    If item.ID = tmpL1.ToString Then item.ID = tmpL2
                                                Next
                                            ElseIf CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.SweetTV Then
                                                Dim tmpL1 As Long = CSI.GUID.ToString.Substring(6)
                                                Dim tmpL2 As Long = NewGUIDValue.ToString.Substring(6)
                                                For ii As Integer = MyParams.SweetYBase.Count - 1 To 0 Step -1
                                                    Dim item As Settings.TrinitYBaseInfo = MyParams.SweetYBase(ii)
                                                    If item.ID = tmpL1.ToString Then item.ID = tmpL2
                                                Next
                                            ElseIf CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.IPTVPORTAL Then
                                                Dim tmpL1 As Long = CSI.GUID.ToString.Substring(6)
                                                Dim tmpL2 As Long = NewGUIDValue.ToString.Substring(6)
                                                For ii As Integer = MyParams.IPTVPORTAL_Base.Count - 1 To 0 Step -1
                                                    Dim item As Settings.TrinitYBaseInfo = MyParams.IPTVPORTAL_Base(ii)
                                                    If item.ID = tmpL1.ToString Then item.ID = tmpL2
                                                Next
                                            ElseIf CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.Wink Then
                                                Dim tmpL1 As Long = CSI.GUID.ToString.Substring(6)
                                                Dim tmpL2 As Long = NewGUIDValue.ToString.Substring(6)
                                                For ii As Integer = MyParams.Wink_Base.Count - 1 To 0 Step -1
                                                    Dim item As Settings.TrinitYBaseInfo = MyParams.Wink_Base(ii)
                                                    If item.ID = tmpL1.ToString Then item.ID = tmpL2
                                                Next
                                            End If
                                        End If
                                    End If

                                    ' The slot is replaced before the GUID swap further down, so
                                    ' Trigger_ServiceEdited and the user loop still see the old
                                    ' GUID.
                                    MyParams.ClientServices.Item(SL_IND) = CSI
                                    Trigger_ServiceEdited(CSI)
                                End If

                                UpdTarifsInDB2()
                                UpdGroupsInDB2()

                                NeedToResend_Services = True

                                ' Same resync flagging as removal. FriendlyAccess services also
                                ' queue OnlyFirewallFilters, which is added without the duplicate
                                ' check used for OnlyAdrList.
                                For i As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim mtObj = MyParams.MTikObjects(i)
                                    If IsNothing(mtObj.MT_Sync) Then mtObj.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(mtObj)}
                                    If Not IsNothing(mtObj.MT_Sync) Then
                                        If mtObj.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then mtObj.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                        If CSI.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then mtObj.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                        mtObj.NeedToSync = True
                                    End If
                                Next

                                ' Users are matched on the old GUID, which is why CSI.GUID is only
                                ' replaced after this loop finishes.
                                For i As Integer = UsersArray.Count - 1 To 0 Step -1
                                    Dim curUser As User = UsersArray(i)
                                    ' Each user's negative and positive balance day lists are
                                    ' copied into fresh lists before they are handed to
                                    ' CheckServiceFeeExist.
                                    Dim temp21 As New List(Of Date) : Dim temp22 As New List(Of Date)
                                    temp21.AddRange(curUser.Billing.DaysInLastMonthWithNegativeBallance2)
                                    temp22.AddRange(curUser.Billing.DaysInLastMonthWithPositiveBallance2)

                                    For ii As Integer = curUser.Billing.CurServices.Count - 1 To 0 Step -1
                                        Dim cS As CurServiceInfo = curUser.Billing.CurServices(ii)
                                        If Not IsNothing(cS) Then
                                            If cS.DstGUID = CSI.GUID Then
                                                ' The check runs once per matching entry, so a user
                                                ' holding the service twice is checked twice.
                                                BG_Fee.CheckServiceFeeExist(curUser, CSI, temp21, temp22)
                                                If NewGUID Then cS.DstGUID = NewGUIDValue
                                            End If
                                        End If
                                    Next

                                    If NewGUID Then
                                        ' On renumbering, scheduled payments that point at the old
                                        ' GUID are repointed too.
                                        For ii As Integer = curUser.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                            Dim selfConnectService As User.BillingInfo.ScheduledPayingInfo = curUser.Billing.ScheduledPaying(ii)
                                            If Not IsNothing(selfConnectService) Then
                                                If selfConnectService.DstGUID = CSI.GUID Then
                                                    selfConnectService.DstGUID = NewGUIDValue
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                                ' The old row is queued for deletion first; the statements built
                                ' below read the object after its GUID has changed.
                                If NewGUID Then
                                    AddToSQLStack("DELETE FROM `services` WHERE `guid` = " & CSI.GUID & ";" & NewLineConst)
                                    CSI.GUID = NewGUIDValue
                                End If

                                NeedToResend_Services = True

                                Dim SQLFields As New List(Of String)
                                Dim RadIndexes As New List(Of Object)
                                Dim IndexTypes As New List(Of Integer)
                                ' IndexOf locates the object just stored, either appended or
                                ' placed at SL_IND, so NW.MakeServiceString gets the position of
                                ' this service.
                                Dim InsertPos = MyParams.ClientServices.IndexOf(CSI)
                                If InsertPos > -1 Then
                                    NW.MakeServiceString(InsertPos, RadIndexes, IndexTypes, SQLFields, True)

                                    If SQLFields.Count > 0 Then
                                        ' The returned fragments are joined with spaces into one
                                        ' queued entry; if none came back, nothing is queued.
                                        AddToSQLStack(Join(SQLFields.ToArray, " "))
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' API callers lacking permission get no reply from this branch.
                        If CIND.CheckPermission(CashierPermission.ProcessServices) Then
                            ' MyCommand(2) is a string compared with numeric cases through
                            ' implicit conversion. Codes not listed do nothing and send no reply,
                            ' and a non-numeric code throws and is reported through the Catch.
                            Select Case MyCommand(2)
                                ' These codes create a CustomServiceInfo with GUID 0 and the code
                                ' as its ServiceType; a name that FindServiceIndex already finds
                                ' is refused.
                                Case 0, 1, 2, 10, 11, 12, 13, 14, 15, 16, 17
                                    Dim TmpX = FindServiceIndex(MyCommand(3))
                                    If IsNothing(TmpX) Then
                                        TmpX = New Settings.CustomServiceInfo
                                        TmpX.Name = MyCommand(3)
                                        TmpX.GUID = 0
                                        TmpX.ServiceType = MyCommand(2)
                                        WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, TmpX.GUID, 0, TmpX.Name, "", "")
                                        MyParams.ClientServices.Add(TmpX)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                    End If
                                ' Codes 3, 4 and 5 add to the Turbos, Reservings and DelayedPays
                                ' lists instead, each refusing a name already present. Unlike the
                                ' XML path, none of these cases queues SQL or flags a resync.
                                Case 3
                                    Dim TmpX = FindTurboFromName(MyCommand(3))
                                    If IsNothing(TmpX) Then
                                        TmpX = New Settings.TurboInfo
                                        TmpX.Name = MyCommand(3)
                                        WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, TmpX.GUID, 0, TmpX.Name, "", "")
                                        MyParams.Turbos.Add(TmpX)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                    End If
                                Case 4
                                    Dim TmpX = FindReservationFromName(MyCommand(3))
                                    If IsNothing(TmpX) Then
                                        TmpX = New Settings.ReservingInfo
                                        TmpX.Name = MyCommand(3)
                                        WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, TmpX.GUID, 0, TmpX.Name, "", "")
                                        MyParams.Reservings.Add(TmpX)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                    End If
                                Case 5
                                    Dim TmpX = FindDelayedPayFromName(MyCommand(3))
                                    If IsNothing(TmpX) Then
                                        TmpX = New Settings.DelayedFeeInfo
                                        TmpX.Name = MyCommand(3)
                                        WriteActionLog(InitiatorAction.ServiceAdd, InitiatorType.CashierAPI, CIND.GUID, TmpX.GUID, 0, TmpX.Name, "", "")
                                        MyParams.DelayedPays.Add(TmpX)
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True})
                                    Else
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format("Service with name '{0}' already exist!", MyCommand(3))})
                                    End If
                            End Select
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Handled the same way as in removal: non-API terminals, including those sending bad
            ' XML, only get a log entry.
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
End Module
End Namespace
