Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_SET_CASHIER_DATA(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try

            If MyCommand.Length > 1 And ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessCashiers) Then
                        Dim CashierForEdit = FindCashierIndexFromGUID(CLng(MyCommand(2)))
                        If Not IsNothing(CashierForEdit) Then
                            Select Case Int(MyCommand(3))

                                Case 0 'Модификация ИМЕНИ/ФИО оператора
                                    CashierForEdit.CashierFIO = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 1 'Модификация ЛОГИНА для входа Оператора
                                    For i = Core_Base.MyParams.CashiersList.Count - 1 To 0 Step -1
                                        Dim CashierInfo As Settings.CashierInfo = Core_Base.MyParams.CashiersList(i)
                                        If CashierInfo.GUID = CashierForEdit.GUID Then Continue For
                                        If MyCommand(4) = CashierInfo.CashierLogin Then
                                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Cashier with login '{MyCommand(4)}' already exist!"})
                                            Exit Try
                                        End If
                                    Next
                                    CashierForEdit.CashierLogin = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 2 'Модификация ПАРОЛЯ для входа Оператора
                                    CashierForEdit.CashierPassword = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 3 'Модификация ТЕЛЕФОНА Оператора
                                    CashierForEdit.CashierTel = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 4 'Модификация ТЕЛЕФОНА Оператора
                                    CashierForEdit.CashierTel = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 5 'Модификация СТАТУСА доступности Оператора
                                    CashierForEdit.Enabled = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 6 'Модификация ДОСТУПА ДО MIKROREMOTE
                                    CashierForEdit.UseMikroREMOTE = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 7 'Модификация доступа до API_ENGINE
                                    CashierForEdit.UseAPI_Engine = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 8 'Модификация Комментария для Оператора
                                    CashierForEdit.Comment = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 9 'Модификация ДОСТУПА ДО PHP_API
                                    CashierForEdit.UsePHP_API = CBool(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 10 'Модификация ДАТЫ доступности Оператора
                                    CashierForEdit.AvailableFrom = CStr(MyCommand(4))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 11 'Модификация ГРУПП доступности Тарифов для Оператора
                                    For i = CashierForEdit.CashierGroups.Count - 1 To 0 Step -1
                                        Dim TarifID As Int64 = 0
                                        If IsNumeric(CashierForEdit.CashierGroups(i)) Then
                                            TarifID = CLng(CashierForEdit.CashierGroups(i))
                                        Else
                                            TarifID = DirectCast(Split(CashierForEdit.CashierGroups(i), "**"), String()).First()
                                        End If

                                        Dim Tarif2Del = FindTarifIndexFromGUID(TarifID)
                                        If Not IsNothing(Tarif2Del) Then CashierForEdit.CashierGroups.RemoveAt(i)
                                    Next
                                    For Each NewTarif_ID In CStr(MyCommand(4)).Split("~"c)
                                        If Not IsNumeric(NewTarif_ID) Then Continue For
                                        If (NewTarif_ID > 1000) Then
                                            If CashierForEdit.CashierGroups.IndexOf(NewTarif_ID) < 0 Then CashierForEdit.CashierGroups.Add(NewTarif_ID)
                                        End If
                                    Next
                                    CashierForEdit.ProcessCashierGroups()
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 12 'Модификация УЗЛОВ доступности Оператора
                                    For i = CashierForEdit.CashierGroups.Count - 1 To 0 Step -1
                                        Dim GroupID As Int64 = 0
                                        If IsNumeric(CashierForEdit.CashierGroups(i)) Then
                                            GroupID = CLng(CashierForEdit.CashierGroups(i))
                                        Else
                                            GroupID = DirectCast(Split(CashierForEdit.CashierGroups(i), "**"), String()).First()
                                        End If

                                        Dim Group2Del = FindGroupIndexFromGUID(GroupID)
                                        If Not IsNothing(Group2Del) Then CashierForEdit.CashierGroups.RemoveAt(i)
                                    Next
                                    For Each NewGroup In CStr(MyCommand(4)).Split("~"c)
                                        Dim SB As New System.Text.StringBuilder
                                        Dim MM = NewGroup.Split("*")
                                        For j = 0 To MM.Length - 1
                                            If Not IsNumeric(MM(j)) Then Continue For
                                            SB.Append(MM(j) & "**")
                                        Next
                                        If SB.Length > 0 Then CashierForEdit.CashierGroups.Add(SB.ToString.TrimEnd("*"c))
                                        SB.Length = 0
                                        SB = Nothing
                                    Next
                                    CashierForEdit.ProcessCashierGroups()
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case 13 'Модификация Доступа к команде API_Engine
                                    CashierForEdit.Access(CInt(MyCommand(4)), CInt(MyCommand(5))) = CBool(MyCommand(6))
                                    SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})

                                Case Else
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), "Unknown parameter!"})
                            End Select
                            Core_Base.NeedToResend_Cashiers = True
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Cashier not found!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If

        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_ADD_GROUP(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand As String(), CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(CashierPermission.ProcessGroups) Then


                        Dim ModifiedARP As Boolean = False
                        Dim ModifiedMax As Boolean = False
                        Dim ModifiedDHCP As Boolean = False
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then 'PHP Processing
                            Dim doc As New Xml.XmlDocument
                            doc.LoadXml(MyCommand(1))
                            Dim Modified(2) As Boolean
                            Dim NewGroup As Settings.GroupInfo = SLC2.GetGroupFromXML(doc.FirstChild, False, 999, Modified)
                            ModifiedARP = Modified(0)
                            ModifiedMax = Modified(1)
                            ModifiedDHCP = Modified(2)
                            If Not IsNothing(NewGroup) Then
                                Dim FoundedGroup = FindGroupIndexFromGUID(NewGroup.GUID)
                                If IsNothing(FoundedGroup) Then 'Add Group
                                    CIND.CashierGroups.Add(CStr(NewGroup.GUID))
                                    CIND.ProcessCashierGroups()
                                    WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.Cashier, CIND.GUID, NewGroup.GUID, , NewGroup.Name)
                                    MyParams.Groups.Add(NewGroup)
                                    NewGroup.NeedToSync = True
                                    Dim SB As New List(Of String)
                                    Dim IDCL2 As New List(Of Object)
                                    Dim indexes2 As New List(Of Integer)
                                    NW.MakeGroupString(MyParams.Groups.Count - 1, IDCL2, indexes2, SB, True)
                                    NW.MakeGroupString2(NewGroup, SB, False)

                                    Try
                                        If SB.Count > 0 Then AddToSQLStack(SB(0))
                                        If SB.Count > 1 Then AddToSQLStack(SB(1))
                                    Catch ex As Exception
                                        ErrorToLog(ex)
                                    End Try
                                Else
                                    WriteActionLog(InitiatorAction.GroupEdit, InitiatorType.Cashier, CIND.GUID, NewGroup.GUID, , NewGroup.Name)
                                    Dim indexInLST = FindGroupIndexFromGUID2(FoundedGroup.GUID)
                                    If indexInLST > -1 Then
                                        NewGroup.NeedToSync = True
                                        Dim SB As New List(Of String)
                                        Dim IDCL2 As New List(Of Object)
                                        Dim indexes2 As New List(Of Integer)
                                        NW.MakeGroupString(indexInLST, IDCL2, indexes2, SB, True)
                                        NW.MakeGroupString2(NewGroup, SB, False)
                                        Try
                                            If SB.Count > 0 Then AddToSQLStack(SB(0))
                                            If SB.Count > 1 Then AddToSQLStack(SB(1))
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                        If ModifiedARP Or ModifiedMax Or ModifiedDHCP Then
                                            For i = 0 To Core_Base.UsersArray.Count - 1
                                                Dim b As User = Core_Base.UsersArray(i)
                                                If b.Billing.Group.GUID = NewGroup.GUID Then
                                                    Core_Base.ClearUserInRADIUS(b)
                                                    For j = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                                        Try
                                                            Dim MT = MyParams.MTikObjects(j)
                                                            For k = b.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                                Dim var As Settings.IP_MAC_Info = b.Autorize.IP_MAC(k)
                                                                If ModifiedARP Then
                                                                    var.CheckARPrecordID(MT)
                                                                    var.CheckDHCPrecordID(MT)
                                                                End If
                                                                If ModifiedMax Then
                                                                    If k = 0 Then
                                                                        If NewGroup.SyncToUserManager Then
                                                                            Dim userman = var.GetUserManagerID(MT.MyConnection.GUID)
                                                                            If userman.Length > 0 Then
                                                                                Dim DA = New DelayedAction2(Nothing, b.Autorize.IP_MAC(0), DelayedAction2.DelayedActionID.UserManager, Nothing, DelayedAction2.ActionType.Change)
                                                                                AddToActionStack(DA, MT)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                If ModifiedDHCP Then
                                                                    Dim dhcp = var.GetDHCPrecordID(MT.MyConnection.GUID)
                                                                    If dhcp.Length > 0 Then
                                                                        Dim DA = New DelayedAction2(Nothing, b.Autorize.IP_MAC(k), DelayedAction2.DelayedActionID.DHCPrecordID, Nothing, DelayedAction2.ActionType.Change)
                                                                        AddToActionStack(DA, MT)
                                                                    End If
                                                                End If
                                                            Next
                                                        Catch ex As Exception
                                                            ErrorToLog(ex, , True)
                                                        End Try
                                                    Next
                                                    Core_Base.InsertUserToRADIUS(b)
                                                    b.Billing.NeedToUpdateRecomendations = True
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                                Core_Base.NeedToResend_Groups = True

                                For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                    Dim MT = MyParams.MTikObjects(i)
                                    If IsNothing(MT.MT_Sync) Then MT.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MT)}
                                    If Not IsNothing(MT.MT_Sync) Then
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyQueueTree) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyQueueTree)
                                        If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyAdrList) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyAdrList)
                                        MT.NeedToSync = True
                                    End If
                                Next
                            End If
                        Else
                            Dim FoundedGroup = FindGroupIndex(MyCommand(2))
                            If IsNothing(FoundedGroup) Then
                                FoundedGroup = New Settings.GroupInfo(MyCommand(2), GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                                WriteActionLog(InitiatorAction.GroupAdd, InitiatorType.CashierAPI, CIND.GUID, FoundedGroup.GUID, , FoundedGroup.Name)
                                CIND.LinkedObjects.Add(FoundedGroup.GUID)
                                MyParams.Groups.Add(FoundedGroup)
                                SBG.SendPermissions(ConnectedTerminal)
                                SBG.Send(ConnectedTerminal, "WAITER", New String() {MyCommand(1), True})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), $"Group with name '{MyCommand(2)}' already exist!"})
                            End If
                        End If
                        Core_Base.NeedToResend_Groups = True

                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), String.Format(Core_Base.Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", New String() {MyCommand(1), ex.Message & Core_Base.NewLineConst & ex.StackTrace})
        End Try
    End Sub


End Module
End Namespace
