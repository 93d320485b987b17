Namespace ZentaLia
Partial Module ServiceBG_Core

    Friend Sub Service_GET_SMS_STACK_ITEM2(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                    Dim LSTMP As New System.Text.StringBuilder
                    LSTMP.Append("<SMS_STACK_Items>")
                    Dim MyIndex As Long = MyCommand(2)
                    For Each item In MyParams.SMS_Stack
                        If IsNothing(item.Usr) = False AndAlso item.Usr.Autorize.ShortGUID = MyIndex Then
                            LSTMP.Append(SLC3.Get_SMS_STACK_XMLstring(item))
                        End If
                    Next
                    LSTMP.Append("</SMS_STACK_Items>")
                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", {LSTMP.ToString})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), LSTMP.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_GET_SMS_STACK_ITEM(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                    Dim LSTMP As New System.Text.StringBuilder
                    LSTMP.Append("<SMS_STACK_Items>")
                    Dim UTMP As User = FindUSRindex2(MyCommand(2))
                    If IsNothing(UTMP) Then MyCommand(2) = MyCommand(2).Trim

                    For Each item In MyParams.SMS_Stack
                        If IsNothing(UTMP) = False And IsNothing(item.Usr) = False Then
                            If UTMP.Autorize.ShortGUID = item.Usr.Autorize.ShortGUID Then
                                LSTMP.Append(SLC3.Get_SMS_STACK_XMLstring(item))
                            End If
                        Else 'DUAL!
                            Dim itemTel As String = item.Tel
                            If IsNothing(item.Usr) = False Then itemTel = item.Usr.PersonalInfo.MobileTel.Trim
                            If MyCommand(2) = itemTel Then
                                LSTMP.Append(SLC3.Get_SMS_STACK_XMLstring(item))
                            End If
                        End If

                    Next
                    LSTMP.Append("</SMS_STACK_Items>")
                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", {LSTMP.ToString})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), LSTMP.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub


    Friend Sub Service_GET_SMS_STACK(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                    Dim LSTMP As New System.Text.StringBuilder
                    LSTMP.Append("<SMS_STACK_Items>")
                    For Each item In MyParams.SMS_Stack
                        LSTMP.Append(SLC3.Get_SMS_STACK_XMLstring(item))
                    Next
                    LSTMP.Append("</SMS_STACK_Items>")
                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                        SBG.Send(ConnectedTerminal, "SMS_STACK_LIST", {LSTMP.ToString})
                        If MyCommand.Length > 1 Then SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1)}) 'Not long message need comLine sync action!
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), LSTMP.ToString})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_REMOVE_SMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                    If MyCommand.Length > 1 Then
                        If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            For i = 1 To MyCommand.Length - 1
                                Dim ind As Integer = -1
                                ind = FindSMSinStackFromGUID(MyCommand(i))
                                If ind > -1 Then MyParams.SMS_Stack.RemoveAt(ind)
                            Next
                        Else 'Always single. Return boolean!
                            Dim ind As Integer = -1
                            ind = FindSMSinStackFromGUID(MyCommand(2))
                            If ind > -1 Then
                                MyParams.SMS_Stack.RemoveAt(ind)
                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), True.ToString})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "SMS not found!"})
                            End If
                        End If
                    End If
                Else
                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_EDIT_SMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                    Dim ind As Integer = -1
                    ind = FindSMSinStackFromGUID(MyCommand(2))
                    If ind > -1 Then
                        Dim smsitem As Settings.SMS_SEND_INFO = MyParams.SMS_Stack(ind)
                        Select Case CInt(MyCommand(3))
                            Case 0
                                smsitem.Text = MyCommand(4)
                            Case 1
                                smsitem.Usr = FindUSRindex2(MyCommand(4))
                                smsitem.Tel = MyCommand(4)
                            Case 2
                                smsitem.SendTime = DateFromBinary(MyCommand(4))
                            Case 3
                                smsitem.Forced = MyCommand(4)
                            Case 4
                                smsitem.Tel = MyCommand(4)
                            Case 5
                                smsitem.OnlyToMessangers = MyCommand(4)
                        End Select
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.Get_SMS_STACK_XMLstring(smsitem)})
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "SMS not found!"})
                    End If
                Else
                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_ADD_SMS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                Dim CanAdd As Boolean = False
                If MyCommand.Length > 3 AndAlso MyCommand(3) = True Then
                    'This Add and Save by Waiter_Bg
                    CanAdd = True
                Else
                    If IsNothing(CIND) = False Then
                        If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                            If MyCommand.Length > 1 Then CanAdd = True
                        End If
                    End If
                End If
                If CanAdd Then
                    Dim xtmpME As New Xml.XmlDocument
                    xtmpME.LoadXml(MyCommand(2))
                    Dim TMP As Settings.SMS_SEND_INFO = SLC2.Get_SMS_STACK_FromXML(xtmpME.FirstChild)
                    If IsNothing(TMP) = False Then
                        Dim ind As Integer = -1
                        ind = FindSMSinStackFromGUID(TMP.GUID)
                        If ind < 0 Then
                            MyParams.SMS_Stack.Add(TMP)
                        Else
                            MyParams.SMS_Stack(ind) = TMP
                        End If
                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1)})
                    End If
                End If
            Else
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.SendSMSorEmail) = True Then
                        Dim TMPU As User
                        If MyCommand(7) = False Then
                            TMPU = FindUSRindex2(MyCommand(2))
                        Else
                            TMPU = FindUSRindexFromShortGUID(MyCommand(2), 0)
                        End If
                        If IsNothing(TMPU) = False Or IsNumeric(MyCommand(2).Trim.TrimStart("+"c)) Then
                            If MyParams.Activation.NoProblem = True Then
                                If MyCommand(6) = True Then 'Translit!
                                    MyCommand(3) = Translit(MyCommand(3))
                                End If
                                If Int(MyCommand(4)) = 0 Then MyCommand(4) = DateToBinary(Now)

                                Dim TMP As New Settings.SMS_SEND_INFO(0, MyCommand(3), TMPU, -1, If(IsNothing(TMPU), MyCommand(2), ""), True, DateFromBinary(MyCommand(4)), MyCommand(5), -1, MyCommand(8), False, False)
                                MyParams.SMS_Stack.Add(TMP)

                                SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), SLC3.Get_SMS_STACK_XMLstring(TMP)})
                            Else
                                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Activate MikroBILL to use SMS functions."})
                            End If
                        Else
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found or bad mobile number!"})
                        End If
                    Else
                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_REMOVE_SMS_CARD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    If MyCommand.Length > 1 Then
                        For i = 1 To MyCommand.Length - 1
                            Dim tmp As SMSCardsInfo = FindSMSCardIndexFromGUID(MyCommand(i))
                            If IsNothing(tmp) = False Then
                                WriteActionLog(InitiatorAction.SMScardRemove, InitiatorType.Cashier, CIND.GUID, tmp.GUID, 0, tmp.Name)
                                MyParams.SMSCards.Remove(tmp)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub
    Friend Sub Service_ADD_SMS_CARD(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) Then
                    Dim testwaiter = New Waiter_BG(ConnectedTerminal, MyCommand, Nothing)
                    Dim t_testwaiter As New Threading.Thread(AddressOf testwaiter.Go)
                    t_testwaiter.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_GET_SMS_CARDS(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            Dim slst As New Text.StringBuilder
            slst.Append("<SMSCards>")
            For Each item In MyParams.SMSCards
                slst.Append(SLC3.GetSMScardXMLstring(item))
            Next
            slst.Append("</SMSCards>")
            SBG.Send(ConnectedTerminal, "SMS_CARDS_LIST", {slst.ToString})
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_REMOVE_DENY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If IsNothing(CIND) = False Then
                    If CIND.CheckPermission(CashierPermission.ProcessFirewall) = True Then
                        For i = 1 To MyCommand.Length - 1
                            Dim index As Integer = -1
                            index = FindDenyIndex(MyCommand(i))
                            If index > -1 Then
                                WriteActionLog(InitiatorAction.FirewallRuleRemove, InitiatorType.Cashier, CIND.GUID, MyParams.DenyList(index).GUID, 0, MyParams.DenyList(index).Name)
                                MyParams.DenyList.RemoveAt(index)
                            End If
                        Next
                        For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                            Dim MT As MikroTikObjects = MyParams.MTikObjects(i)
                            If IsNothing(MT.MT_Sync) Then MT.MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MT)}
                            If MT.MT_Sync.SyncStarted = False Then
                                If MT.MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyFirewallFilters) < 0 Then MT.MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                MT.NeedToSync = True
                            End If
                        Next
                    End If
                    NeedToResend_Denys = True
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_ADD_DENY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessFirewall) = True Then
                    If MyCommand.Length > 1 Then

                        Dim xtmpME As New Xml.XmlDocument
                        xtmpME.LoadXml(MyCommand(1))

                        Dim TMPDeny As Settings.DenyListInfo = SLC2.GetDenyFromXML(xtmpME.FirstChild, False, 999)
                        If IsNothing(TMPDeny) = False Then
                            Dim ind As Integer = -1
                            ind = FindDenyIndex(TMPDeny.GUID)
                            If ind < 0 Then
                                WriteActionLog(InitiatorAction.FirewallRuleAdd, InitiatorType.Cashier, CIND.GUID, TMPDeny.GUID, 0, TMPDeny.Name)
                                MyParams.DenyList.Add(TMPDeny)
                            Else
                                WriteActionLog(InitiatorAction.FirewallRuleEdit, InitiatorType.Cashier, CIND.GUID, TMPDeny.GUID, 0, TMPDeny.Name)
                                MyParams.DenyList(ind) = TMPDeny
                            End If
                            For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                                With MyParams.MTikObjects(i)
                                    If IsNothing(.MT_Sync) Then .MT_Sync = New SyncStates With {.Back_MT_Controller = New MT_Controller(MyParams.MTikObjects(i))}
                                    If .MT_Sync.SyncStarted = False Then
                                        If .MT_Sync.OnlyActionList.IndexOf(SyncStates.SyncActions.OnlyFirewallFilters) < 0 Then .MT_Sync.OnlyActionList.Add(SyncStates.SyncActions.OnlyFirewallFilters)
                                        .NeedToSync = True
                                    End If
                                End With
                            Next
                            NeedToResend_Denys = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_GET_LAN_LIST(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.ProcessLanLists) Then
                    Dim dhcpLAN = New Waiter_BG(ConnectedTerminal, MyCommand)
                    Dim t_dhcpLAN As New Threading.Thread(AddressOf dhcpLAN.Go)
                    t_dhcpLAN.Start()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    Friend Sub Service_SET_MIKROTIK_FOR_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    MyParams.TikForActivation = MyCommand(1)
                    NeedToUpdate_Params = True
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

    Friend Sub Service_UNSET_MIKROTIK_FOR_ACTIVATION(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If IsNothing(CIND) = False Then
                If CIND.CheckPermission(CashierPermission.Administration) = True Then
                    MyParams.TikForActivation = 0
                    NeedToUpdate_Params = True
                    CheckFlowThreads()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, , True)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
        End Try
    End Sub

End Module
End Namespace
