Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "API Parts"

    Friend Sub Service_MOVE_FEE_DATE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) Then
                    Dim Days As Single = CSng(MyCommand(1))
                    For i As Integer = 2 To MyCommand.Length - 1
                        Dim U As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                        If Not IsNothing(U) Then
                            If CIND.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) > -1 Or CIND.LinkedObjects.IndexOf(U.Billing.Group.GUID) > -1 Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And U.Billing.Tarif.GUID = Core_Base.NullTarif.GUID And U.Billing.Group.GUID = Core_Base.NullGroup.GUID) Then
                                For ScheduledPayingIND = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                    Dim CurrentScheduledPaying As User.BillingInfo.ScheduledPayingInfo = U.Billing.ScheduledPaying(ScheduledPayingIND)
                                    If Not IsNothing(CurrentScheduledPaying) Then
                                        If CurrentScheduledPaying.IsSystemPayment AndAlso CurrentScheduledPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                            WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")

                                            CurrentScheduledPaying.PayDate = CurrentScheduledPaying.PayDate.AddDays(Days)

                                            Dim tmpDaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                            Dim tmpDaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                            tmpDaysInLastMonthWithNegativeBallance2.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                            tmpDaysInLastMonthWithPositiveBallance2.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                            CurrentScheduledPaying.PlannedPaySize = BG_Fee.ProcessNewFee(CurrentScheduledPaying, tmpDaysInLastMonthWithNegativeBallance2, tmpDaysInLastMonthWithPositiveBallance2)
                                            If CurrentScheduledPaying.IsSystemPayment Then
                                                CurrentScheduledPaying.Changed = True
                                            End If
                                            Try
                                                If U.Billing.MinusOnPrevPay And Not U.Billing.StatusON And U.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee And Days < 0 Then
                                                    AddCheckUnblock(U)
                                                End If
                                                BG_Fee.ShortCycle = True
                                            Catch ex As Exception
                                            End Try
                                            UpdateUserInWEB(U)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Core_Base.ErrorToLog(ex,,)
        End Try
    End Sub

    Friend Sub Service_ADD_SCHEDULED_PAY(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If MyCommand.Length > 1 Then
                If Not IsNothing(CIND) Then
                    If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) Then
                        Dim ClientCommand = If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(7) = "0", False)
                        'MyCommand(0) =  "Service_ADD_SCHEDULED_PAY"
                        'MyCommand(1) = User.ShortGUID или Settings.MoneyAccount.GUID
                        'MYCommand(2) = USER -> ScheduledPayingIND.GUID или MoneyAccount -> ScheduledPayin Индекс для редактирования, 0 для добавления новой записи
                        'MYCommand(3) = ScheduledPaying -> PayDate
                        'MYCommand(4) = ScheduledPaying -> PaySize
                        'MYCommand(5) = ScheduledPaying -> Comment
                        'MYCommand(6) = ScheduledPaying -> PeriodType
                        'MYCommand(7) = ScheduledPaying -> Show for client

                        If ClientCommand Then
                            Dim U As User = If(ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(1))), FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(2))))
                            If Not IsNothing(U) Then
                                If CIND.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) > -1 Or CIND.LinkedObjects.IndexOf(U.Billing.Group.GUID) > -1 Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And U.Billing.Tarif.GUID = Core_Base.NullTarif.GUID And U.Billing.Group.GUID = Core_Base.NullGroup.GUID) Then
                                    Dim SPGUID As Integer = CInt(If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(4), MyCommand(2)))
                                    For ScheduledPayingIND = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                        If U.Billing.ScheduledPaying(ScheduledPayingIND).GUID = SPGUID Then

                                            Dim CurrentScheduledPaying As User.BillingInfo.ScheduledPayingInfo = U.Billing.ScheduledPaying(ScheduledPayingIND)
                                            If Not IsNothing(CurrentScheduledPaying) Then
                                                Dim _Changed As Boolean = (Date.Compare(CurrentScheduledPaying.PayDate, DateFromUNIXtime(CLng(MyCommand(3)))) <> 0) Or (CurrentScheduledPaying.PaySize <> CDbl(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))) Or CurrentScheduledPaying.Changed
                                                CurrentScheduledPaying.PayDate = DateFromUNIXtime(CLng(MyCommand(3)))
                                                CurrentScheduledPaying.PaySize = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                CurrentScheduledPaying.Comment = MyCommand(5)
                                                CurrentScheduledPaying.PeriodType = CInt(MyCommand(6))
                                                CurrentScheduledPaying.Changed = _Changed
                                                Try
                                                    If U.Billing.MinusOnPrevPay And Not U.Billing.StatusON And U.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                                        AddCheckUnblock(U)
                                                    End If
                                                    BG_Fee.ShortCycle = True
                                                Catch ex As Exception
                                                End Try
                                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                                    WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                                Else
                                                    WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")
                                                End If
                                            End If

                                            Dim tmpDaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                            Dim tmpDaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                            tmpDaysInLastMonthWithNegativeBallance2.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                            tmpDaysInLastMonthWithPositiveBallance2.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                            CurrentScheduledPaying.PlannedPaySize = BG_Fee.ProcessNewFee(CurrentScheduledPaying, tmpDaysInLastMonthWithNegativeBallance2, tmpDaysInLastMonthWithPositiveBallance2)
                                            Return
                                        End If
                                    Next
                                    If ConnectedTerminal.ConnectionType <> Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        Dim CurrentScheduledPaying = New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(MyCommand(3))), CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), MyCommand(5), U, CInt(SPGUID), CInt(MyCommand(6)))
                                        Dim tmpDaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                        Dim tmpDaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                        tmpDaysInLastMonthWithNegativeBallance2.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                        tmpDaysInLastMonthWithPositiveBallance2.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                        CurrentScheduledPaying.PlannedPaySize = BG_Fee.ProcessNewFee(CurrentScheduledPaying, tmpDaysInLastMonthWithNegativeBallance2, tmpDaysInLastMonthWithPositiveBallance2)

                                        WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentAdd, Core_Base.InitiatorType.Cashier, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")
                                        If Not IsNothing(CurrentScheduledPaying) Then
                                            U.Billing.ScheduledPaying.Add(CurrentScheduledPaying)
                                        End If
                                    Else
                                        Dim CurrentScheduledPaying = New User.BillingInfo.ScheduledPayingInfo(DateFromBinary(CLng(MyCommand(5))), CSng(MyCommand(6).Replace(BadDecimalSeparator, GoodDecimalSeparator)), MyCommand(3), U, CInt(SPGUID), CInt(MyCommand(7)))
                                        Dim tmpDaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                        Dim tmpDaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                        tmpDaysInLastMonthWithNegativeBallance2.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                        tmpDaysInLastMonthWithPositiveBallance2.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                        CurrentScheduledPaying.PlannedPaySize = BG_Fee.ProcessNewFee(CurrentScheduledPaying, tmpDaysInLastMonthWithNegativeBallance2, tmpDaysInLastMonthWithPositiveBallance2)

                                        WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentAdd, Core_Base.InitiatorType.CashierAPI, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")
                                        If Not IsNothing(CurrentScheduledPaying) Then
                                            U.Billing.ScheduledPaying.Add(CurrentScheduledPaying)
                                        End If
                                        SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), CurrentScheduledPaying.GUID})
                                    End If

                                    U.Billing.NeedToUpdateRecomendations = True
                                    UpdateUserInWEB(U)
                                Else
                                    If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                        SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                                    End If
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Client not found!"})
                                End If
                            End If
                        Else
                            Dim MA As Settings.MoneyAccountInfo = If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, FindMoneyAccountFromGUID(CLng(MyCommand(2))), FindMoneyAccountFromGUID(CLng(MyCommand(1))))
                            If Not IsNothing(MA) Then
                                Dim SPGUID As Integer = CInt(If(ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine, MyCommand(4), MyCommand(2)))
                                For ScheduledPayingIND = MA.ScheduledPaying.Count - 1 To 0 Step -1
                                    Dim CurrentScheduledPaying As User.BillingInfo.ScheduledPayingInfo = MA.ScheduledPaying(ScheduledPayingIND)
                                    If Not IsNothing(CurrentScheduledPaying) Then
                                        If MA.ScheduledPaying(ScheduledPayingIND).GUID = SPGUID Then
                                            Dim SPI As User.BillingInfo.ScheduledPayingInfo = CurrentScheduledPaying
                                            If Not IsNothing(SPI) Then
                                                Dim Changed As Boolean = (Date.Compare(SPI.PayDate, DateFromUNIXtime(CLng(MyCommand(3))))) <> 0 Or (SPI.PaySize <> CDbl(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))) Or SPI.Changed
                                                SPI.PayDate = DateFromUNIXtime(CLng(MyCommand(3)))
                                                SPI.PaySize = CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                                SPI.Comment = MyCommand(5)
                                                SPI.PeriodType = CInt(MyCommand(6))
                                                SPI.Changed = Changed

                                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                                    WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.CashierAPI, CIND.GUID, SPGUID, SPI.GUID, SPI.Comment, "", "")
                                                    SBG.Send(ConnectedTerminal, "WAITER", {MyCommand(1), False})
                                                Else
                                                    WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, SPGUID, SPI.GUID, SPI.Comment, "", "")
                                                End If
                                                SPI.PlannedPaySize = SPI.PaySize
                                                NeedToResend_MoneyAccounts = True
                                                Return
                                            End If
                                        End If
                                    End If
                                Next
                                Dim TMPScheduledPaying = New User.BillingInfo.ScheduledPayingInfo(DateFromUNIXtime(CLng(MyCommand(3))), CSng(MyCommand(4).Replace(BadDecimalSeparator, GoodDecimalSeparator)), MyCommand(5), Nothing, SPGUID, CInt(MyCommand(6)))
                                TMPScheduledPaying.PlannedPaySize = TMPScheduledPaying.PaySize
                                WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentAdd, Core_Base.InitiatorType.CashierAPI, CIND.GUID, MA.GUID, TMPScheduledPaying.GUID, TMPScheduledPaying.Comment, "", "")
                                If Not IsNothing(TMPScheduledPaying) Then
                                    MA.ScheduledPaying.Add(TMPScheduledPaying)
                                    NeedToResend_MoneyAccounts = True
                                End If
                            Else
                                If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                                    SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), "Money account not found!"})
                                End If
                            End If
                        End If
                    Else
                        If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                            SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), String.Format(Strings(1125), CIND.CashierLogin)})
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex,,)
            If ConnectedTerminal.ConnectionType = Settings.ConnectedTerminalInfo.ConnectionTypeInfo.API_Engine Then
                SBG.Send(ConnectedTerminal, "WAITER_BAD", {MyCommand(1), ex.Message & NewLineConst & ex.StackTrace})
            End If
        End Try
    End Sub
#End Region

End Module
End Namespace
