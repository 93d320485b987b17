Namespace ZentaLia
Partial Module ServiceBG_Core
    Friend Sub Waiter_SEND_MAIL(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            Dim Mail As New Mail("", MyCommand(2), Nothing)
            Mail.Subject = MyCommand(3)
            Mail.Yell = False
            Mail.ToAdr = MyCommand(6)
            If MyCommand.Length > 9 Then
                Mail.DeleteAttachAfterSend = True
                Dim Dir As String = PreparePath(IO.Path.GetTempPath & "\" & IO.Path.GetFileName(MyCommand(7))).Replace("\\", "\").Replace("//", "/")
                Core_Base.UnpackFile(8, MyCommand, Dir)
                If IO.File.Exists(Dir) Then
                    Mail.AttachFile.Add(Dir)
                End If
            End If
            Dim ids() As String = MyCommand(1).Split(","c)
            For Each i In ids
                If IsNumeric(i) Then
                    Dim User = FindUSRindexFromShortGUID(CLng(i), 0, Nothing, -1)
                    If IsNothing(User) = False Then
                        Mail.HTML_File = MyCommand(4)
                        If Mail.HTML_File = "-1" Then
                            Mail.HTML_File = ""
                        Else
                            If IsNumeric(Mail.HTML_File) Then
                                Dim WEBtem = FindWEBTemplateByID(CLng(Mail.HTML_File))
                                If IsNothing(WEBtem) = False Then
                                    Mail.HTML_File = WEBtem.FileName
                                Else
                                    Mail.HTML_File = ""
                                End If
                            End If
                        End If
                        Mail.ToAdr = MyCommand(6)
                        Mail.IsHTML = CBool(MyCommand(5))
                        Mail.User = User
                        Mail.SendMail()
                        Mail.ToAdr = ""
                    End If
                End If
            Next
            If Mail.ToAdr.Length > 0 Then Mail.SendMail()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Friend Sub Waiter_STOP_DELAYED_FEE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.PromisePayment) = True Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim tmpUserGUID As Long = CLng(MyCommand(2))
                            Dim User = FindUSRindexFromShortGUID(tmpUserGUID, 0, Nothing, -1)
                            If IsNothing(User) = False Then
                                StopPromisePay(User, CBool(MyCommand(3)), True, Cashier.GUID, InitiatorType.Cashier, False)
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), False, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown client!", False, Nothing, Nothing)
                            End If
                        Else
                            For i = 2 To MyCommand.Length - 1
                                Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If IsNothing(User) = False Then StopPromisePay(User, CBool(MyCommand(1)), True, Cashier.GUID, InitiatorType.Cashier, False)
                            Next
                        End If
                        BG_Fee.PrevProcessFee = Nothing
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), Cashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

    Friend Sub Waiter_RESET_DELAYED_FEE_COUNTER(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.PromisePayment) = True Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim tmpUserGUID As Long = CLng(MyCommand(2))
                            Dim User = FindUSRindexFromShortGUID(tmpUserGUID, 0, Nothing, -1)
                            If IsNothing(User) = False Then
                                User.Billing.RealDelayedPayPrevStart = Nothing
                                WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), False, Nothing, Nothing)
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Unknown client!", False, Nothing, Nothing)
                            End If
                        Else
                            For i = 1 To MyCommand.Length - 1
                                Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If IsNothing(User) = False Then
                                    User.Billing.RealDelayedPayPrevStart = Nothing
                                End If
                            Next
                        End If
                        BG_Fee.PrevProcessFee = Nothing
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), Cashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

    Friend Sub Waiter_START_DELAYED_FEE(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.PromisePayment) = True Then
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(2)), 0, Nothing, -1)
                            If IsNothing(User) = False Then
                                If IsPromisedPay(User, 0, False, False) = False Then
                                    Dim DelayedFeeGUID As Long = 0
                                    If MyCommand(3).Length > 4 Then
                                        Dim DelayedFee = FindDelayedPayFromGUID(CLng(MyCommand(3)))
                                        If IsNothing(DelayedFee) Then
                                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Promised payment service not found!", False, Nothing, Nothing)
                                            Exit Sub
                                        Else
                                            DelayedFeeGUID = DelayedFee.GUID
                                        End If
                                    End If
                                    WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & StartPromisePay(User, "*", True, DelayedFeeGUID, False, False, Cashier.GUID, InitiatorType.CashierAPI, 0.0F, False), False, Nothing, Nothing)
                                Else
                                    WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client is already using the promised payment or temporary access!", False, Nothing, Nothing)
                                End If
                            Else
                                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & "Client not found!", False, Nothing, Nothing)
                            End If
                        Else
                            Dim DelayedFee = FindDelayedPayFromGUID(CLng(MyCommand(1)))
                            Dim DelayedFeeGUID As Long = 0
                            If IsNothing(DelayedFee) = False Then DelayedFeeGUID = DelayedFee.GUID
                            For i = 2 To MyCommand.Length - 1
                                Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                If IsNothing(User) = False Then StartPromisePay(User, "*", True, DelayedFeeGUID, False, False, Cashier.GUID, InitiatorType.Cashier, 0.0F, False)
                            Next
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), Cashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

    Friend Sub Waiter_DIVIDE_USERS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.CreateClient) = True And Cashier.CheckPermission(CashierPermission.EditClient) = True Then
                        For i = 1 To MyCommand.Length - 1
                            Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                            If IsNothing(User) = False Then
                                preClientEditedNetIdent_Trigger(User)
                                Dim Money As Single = TrimDigit(User.Billing.Money / User.Autorize.IP_MAC.Count, 2)
                                For j = User.Autorize.IP_MAC.Count - 1 To 1 Step -1
                                    Dim crendential = User.Autorize.IP_MAC.Item(j)
                                    crendential.Dispose(0, False, False, True)
                                    User.Autorize.IP_MAC.Remove(crendential)
                                    Dim NewUser As New User(False)
                                    Dim FirstLogin() As String = GetFirstLogin(i - 1, Nothing)
                                    If crendential.AdditionalCrendential.Login.Length > 0 Then
                                        NewUser.Autorize.Client = crendential.AdditionalCrendential.Login
                                        NewUser.Autorize.Login = crendential.AdditionalCrendential.Login
                                    Else
                                        NewUser.Autorize.Client = FirstLogin(0)
                                        NewUser.Autorize.Login = FirstLogin(1)
                                    End If
                                    NewUser.PersonalInfo.Contract = FirstLogin(2)
                                    NewUser.PersonalInfo.Comments = User.Autorize.Client
                                    If NewUser.Autorize.Login.Length = 0 Then
                                        NewUser.Autorize.Client = GetRandomString(MyParams.LoginLenght, MyParams.CharsToLogin)
                                        NewUser.Autorize.Login = NewUser.Autorize.Client
                                    End If
                                    crendential.Parent = NewUser
                                    NewUser.Autorize.IP_MAC.Item(0) = crendential
                                    InitUser(NewUser, True, False, ConnectedTerminal)
                                    Dim USR_Count As Integer = 0
                                    USR_Count = Core_Base.UsersArray.Count
                                    If MyParams.Activation.USR_LIM <= USR_Count Then
                                        WBG.Send(ConnectedTerminal, "ALERT_BAD" & ChrW(1) & Strings(99) & " " & MyParams.Activation.USR_LIM & " " & Strings(100), False, Nothing, Nothing)
                                        Core_Base.WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Waiter), Cashier.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                                        MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, True, False, False}))
                                        Exit Sub
                                    Else
                                        Core_Base.WriteActionLog(InitiatorAction.ClientAdded, If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Waiter), Cashier.GUID, NewUser.Autorize.ShortGUID, 0, NewUser.Autorize.Client, "", "")
                                        MyParams.TriggerActions.Add(New TriggerActionInfo(NewUser, TriggerAction.Edited, {False, True, False, False}))
                                    End If
                                    CheckLoginPrefix(NewUser)
                                    Dim AddedUser = CleanUserAndAdd(NewUser, False)
                                    If AddedUser Then
                                        If Math.Round(Money, 2, MidpointRounding.AwayFromZero) >= 0.01 Then
                                            AddCash(NewUser, Money, False, False, String.Format(Strings(1485), User.Autorize.Login), Nothing, Cashier, False, -1, False, Settings.FiscalizeStateInfo.NoFiscalize, Nothing)
                                            AddCash(User, -Money, False, False, String.Format(Strings(1485), NewUser.Autorize.Login), Nothing, Cashier, False, -1, False, Settings.FiscalizeStateInfo.NoFiscalize, Nothing)
                                        End If
                                    End If
                                Next
                                UpdateUserInREMOTE(User, Nothing, -1)
                                Core_Base.WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Waiter), Cashier.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                                MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, False, False, False}))
                                User.Billing.NeedToUpdateRecomendations = True
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

    Friend Sub Waiter_COMBINE_USERS(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.RemoveClients) = True And Cashier.CheckPermission(CashierPermission.EditClient) = True Then
                        Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(1)), 0, Nothing, -1)
                        If IsNothing(User) = False Then
                            If User.Autorize.HotSpot = False Then
                                For i = 2 To MyCommand.Length - 1
                                    Dim CurUser = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                    If IsNothing(CurUser) = False Then
                                        If CurUser.Autorize.HotSpot = False Then
                                            preClientEditedNetIdent_Trigger(CurUser)
                                            For j = CurUser.Autorize.IP_MAC.Count - 1 To 0 Step -1
                                                Dim crendential = CurUser.Autorize.IP_MAC.Item(j)
                                                If crendential.Comment.Length > 0 Then
                                                    crendential.Comment &= " (" & CurUser.Autorize.Client & ")"
                                                Else
                                                    crendential.Comment = CurUser.Autorize.Client
                                                End If
                                                crendential.Dispose(0, False, False, True)
                                                CurUser.Autorize.IP_MAC.Remove(crendential)
                                                crendential.Parent = User
                                                If j = 0 Then
                                                    crendential.AdditionalCrendential.Login = CurUser.Autorize.Login
                                                    crendential.AdditionalCrendential.Pass = CurUser.Autorize.Pass
                                                End If
                                                Dim AddedUser = CleanCrendentialAndAdd(crendential)
                                                If AddedUser Then
                                                    User.Autorize.IP_MAC.Add(crendential)
                                                    crendential.RefreshAddressLists(False, False, False, False)
                                                End If
                                            Next
                                            If CurUser.Autorize.DialIn Then
                                                User.Autorize.DialIn = True
                                                User.Autorize.DialInName = "any"
                                            End If
                                            AddCash(User, CurUser.Billing.Money, False, False, String.Format(Strings(1484), CurUser.Autorize.Login), Nothing, Cashier, False, -1, False, Settings.FiscalizeStateInfo.NoFiscalize, Nothing)
                                            Core_Base.WriteActionLog(InitiatorAction.ClientRemove, If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Waiter), Cashier.GUID, CurUser.Autorize.ShortGUID, 0, CurUser.Autorize.Client, "", "")
                                            MyParams.TriggerActions.Add(New TriggerActionInfo(CurUser, TriggerAction.Removed, {True, True, True}))
                                        End If
                                    End If
                                Next
                            End If
                            Core_Base.WriteActionLog(InitiatorAction.ClientEdited, If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, InitiatorType.API, InitiatorType.Waiter), Cashier.GUID, User.Autorize.ShortGUID, 0, User.Autorize.Client, "", "")
                            MyParams.TriggerActions.Add(New TriggerActionInfo(User, TriggerAction.Edited, {False, False, False, False}))
                            User.Billing.NeedToUpdateRecomendations = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

    Friend Sub Waiter_USERS_SET_CASH_DIFF(ByVal ConnectedTerminal As ConnectedTerminalInfo, ByVal WBG As Waiter_BG, ByVal MyCommand() As String)
        Try
            If MyCommand.Length > 1 Then
                Dim Cashier = ConnectedTerminal.ParentCashier
                If IsNothing(Cashier) = False Then
                    If Cashier.CheckPermission(CashierPermission.EditMoneyStat) Then
                        Dim IsWaiterChecked As Boolean = False
                        If IsNumeric(MyCommand(1)) Then
                            IsWaiterChecked = CheckWaiter(CLng(MyCommand(1)), Cashier)
                        End If
                        If IsWaiterChecked Then
                            Dim CashAmount As Single = CSng(MyCommand(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), False, Nothing, Nothing)
                            If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                For i = 3 To MyCommand.Length - 1
                                    Dim User = FindUSRindexFromShortGUID(CLng(MyCommand(i)), 0, Nothing, -1)
                                    If IsNothing(User) = False Then
                                        User.Billing.NoUpdateInRemote = True
                                        Try
                                            SVC_States_Thread_Obj.LastSendUsersStates = Now.AddSeconds(30)
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                        SetCash(User, User.Billing.Money + CashAmount, False, Cashier, "")
                                        User.Billing.NoUpdateInRemote = False
                                    End If
                                Next
                            End If
                        Else
                            WBG.Send(ConnectedTerminal, "WAITER" & ChrW(1) & MyCommand(1) & ChrW(1) & CStr(True), False, Nothing, Nothing)
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & String.Format(Strings(1125), Cashier.CashierLogin), False, Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                WBG.Send(ConnectedTerminal, "WAITER_BAD" & ChrW(1) & MyCommand(1) & ChrW(1) & ex.Message & NewLineConst & ex.StackTrace, False, Nothing, Nothing)
            End If
        End Try
    End Sub

End Module
End Namespace
