' Moves the dates of users' tariff-driven scheduled payments by a number of days, at a cashier's
' request. The command holds the day count in element 1 and short user IDs from element 2 on. Each
' user is checked against the cashier's linked tariffs or groups, or against the administration
' rule for users with both the null tariff and the null group. Every matching system tariff
' payment is logged, moved, repriced through BG_Fee.ProcessNewFee and then pushed to the web copy
' of the user.
Namespace ZentaLia
Partial Module ServiceBG_Core

#Region "API Parts"

    Friend Sub Service_MOVE_FEE_DATE(ConnectedTerminal As Settings.ConnectedTerminalInfo, SBG As ServiceBG, MyCommand() As String, CIND As Settings.CashierInfo)
        Try
            If Not IsNothing(CIND) Then
                If CIND.CheckPermission(Core_Base.CashierPermission.EditMoneyStat) Then
                    ' Days is a Single, so AddDays takes fractions and negatives, e.g. -1.5 moves
                    ' a date 36 hours earlier; a non-numeric value throws here and nothing is
                    ' changed.
                    Dim Days As Single = CSng(MyCommand(1))
                    For i As Integer = 2 To MyCommand.Length - 1
                        ' A non-numeric ID throws into the outer Catch, leaving users already
                        ' handled changed and skipping the rest.
                        Dim U As User = FindIndexCore.FindUSRindexFromShortGUID(CLng(MyCommand(i)))
                        If Not IsNothing(U) Then
                            If CIND.LinkedObjects.IndexOf(U.Billing.Tarif.GUID) > -1 Or CIND.LinkedObjects.IndexOf(U.Billing.Group.GUID) > -1 Or (CIND.CheckPermission(Core_Base.CashierPermission.Administration) And U.Billing.Tarif.GUID = Core_Base.NullTarif.GUID And U.Billing.Group.GUID = Core_Base.NullGroup.GUID) Then
                                For ScheduledPayingIND = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                    Dim CurrentScheduledPaying As User.BillingInfo.ScheduledPayingInfo = U.Billing.ScheduledPaying(ScheduledPayingIND)
                                    If Not IsNothing(CurrentScheduledPaying) Then
                                        If CurrentScheduledPaying.IsSystemPayment AndAlso CurrentScheduledPaying.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                            ' The log entry is written before the date moves, so
                                            ' it records the payment as it was.
                                            WriteActionLog(Core_Base.InitiatorAction.ClientScheduledPaymentEdit, Core_Base.InitiatorType.Cashier, CIND.GUID, U.Autorize.ShortGUID, CurrentScheduledPaying.GUID, CurrentScheduledPaying.Comment, "", "")

                                            CurrentScheduledPaying.PayDate = CurrentScheduledPaying.PayDate.AddDays(Days)

                                            ' Copies let ProcessNewFee work on its own lists
                                            ' without touching the user's balance-day lists.
                                            Dim tmpDaysInLastMonthWithNegativeBallance2 As New List(Of Date)
                                            Dim tmpDaysInLastMonthWithPositiveBallance2 As New List(Of Date)
                                            tmpDaysInLastMonthWithNegativeBallance2.AddRange(U.Billing.DaysInLastMonthWithNegativeBallance2)
                                            tmpDaysInLastMonthWithPositiveBallance2.AddRange(U.Billing.DaysInLastMonthWithPositiveBallance2)
                                            CurrentScheduledPaying.PlannedPaySize = BG_Fee.ProcessNewFee(CurrentScheduledPaying, tmpDaysInLastMonthWithNegativeBallance2, tmpDaysInLastMonthWithPositiveBallance2)
                                            If CurrentScheduledPaying.IsSystemPayment Then
                                                CurrentScheduledPaying.Changed = True
                                            End If
                                            Try
                                                ' A blocked prepaid user whose charge date moved
                                                ' earlier, with MinusOnPrevPay set, is queued for an
                                                ' unblock check.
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
            ' Errors are only logged, never rethrown to the caller.
            Core_Base.ErrorToLog(ex,,)
        End Try
    End Sub
#End Region

End Module
End Namespace
