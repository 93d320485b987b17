' Keeps a user's list of scheduled system fees in step with their tariff, their reservation and
' their custom services, and works out what share of a full tariff fee is due. The service and
' tariff checks scan Usr.Billing.ScheduledPaying from the end, keep the last matching entry and
' remove earlier duplicates. They then build a fresh entry with AddNextServiceSubscrFee or
' AddNextTariffSubscrFee, and either refresh the kept entry from it or add the fresh one to the
' list. Entries flagged Changed keep their own date and size, and the service and tariff checks do
' not move a fee due within 30 seconds. CheckTariffPartFee returns the fraction of a full tariff
' fee to charge. It uses the tariff's payment type, pay time and part-pay settings, the user's
' block state and their days with balance.
Imports MySql.Data.MySqlClient

Imports OpenPop.Mime
Imports OpenPop.Pop3
Imports OpenPop.Pop3.Exceptions
Imports OpenPop.Common.Logging
Imports System.Net.Sockets
Imports MySql.Data
Imports Newtonsoft.Json.Linq
Imports System.ServiceModel.Channels

Namespace ZentaLia
Partial Class FeeMonitor

    ''' <summary>
    ''' Finds or creates the scheduled system fee for one custom service. With ReturnRealPaySize the
    ''' freshly computed fee is returned and the schedule is not read or changed. Otherwise the
    ''' result is the existing entry refreshed from a fresh one, or the newly added entry. With
    ''' NoAdd it is the existing entry, or Nothing even when a new one was added.
    ''' </summary>
    Friend Function CheckServiceFeeExist(Usr As User, SVC As Settings.CustomServiceInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional NoAdd As Boolean = False, Optional ReturnRealPaySize As Boolean = False, Optional PersonalFeeDate As Date = Nothing, Optional SVC_Handler As CurServiceInfo = Nothing) As User.BillingInfo.ScheduledPayingInfo
        Dim i As Integer
        If PersonalFeeDate = Nothing Then If Not IsNothing(SVC_Handler) Then PersonalFeeDate = SVC_Handler.LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing)) Else PersonalFeeDate = Usr.Billing.FeeTime.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing))

        If ReturnRealPaySize Then
            Return AddNextServiceSubscrFee(Usr, SVC, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, Nothing)
        Else
            Dim FindScheduledPay As User.BillingInfo.ScheduledPayingInfo = Nothing
            Try
                Dim i2 As Boolean = False
                ' Walks backwards so Remove does not shift indices still to be visited. The first
                ' hit is therefore the last matching entry in the list, and every earlier unlocked
                ' service fee for the same GUID is removed. Locked entries are neither kept nor
                ' removed.
                For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CurPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    With CurPay
                        If Not IsNothing(CurPay) Then
                            If .IsSystemPayment And Not .Locked Then
                                If .SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                    If .DstGUID = SVC.GUID Then
                                        If Not i2 Then FindScheduledPay = CurPay : i2 = True Else Usr.Billing.ScheduledPaying.Remove(CurPay)
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next

                ' When this comes back Nothing, nothing is added or refreshed, and the found
                ' entry, if any, is returned as it was.
                Dim AddedPayInfo As User.BillingInfo.ScheduledPayingInfo = AddNextServiceSubscrFee(Usr, SVC, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, Nothing)
                If Not IsNothing(AddedPayInfo) Then

                    If Not NoAdd Then
                        If Not IsNothing(FindScheduledPay) Then
                            Dim CahngeDate As Boolean = False
                            If Not FindScheduledPay.Changed Or CahngeDate Then
                                ' An entry due within 30 seconds, or already overdue, keeps its
                                ' date and size so a fee about to fire is not moved. For example,
                                ' PayDate = Now + 20 s is left as is, while Now + 1 h takes the
                                ' new date and size. Entries with Changed set skip this whatever
                                ' their date.
                                If (FindScheduledPay.PayDate - Now).TotalSeconds >= 30 Then
                                    FindScheduledPay.PayDate = AddedPayInfo.PayDate
                                    FindScheduledPay.PaySize = AddedPayInfo.PaySize
                                    FindScheduledPay.Changed = False
                                End If
                            End If
                            ' Destination, part and previous GUID are refreshed even when the date
                            ' and size were kept.
                            FindScheduledPay.DstGUID = AddedPayInfo.DstGUID
                            FindScheduledPay.Part = AddedPayInfo.Part
                            ' PlannedPaySize is only recomputed once MyParams is initialized;
                            ' until then it keeps the value it had.
                            If MyParams.Initialized Then FindScheduledPay.PlannedPaySize = ProcessNewFee(FindScheduledPay, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                            FindScheduledPay.PrevGUID = AddedPayInfo.PrevGUID
                            Return FindScheduledPay
                        Else
                            If MyParams.Initialized Then AddedPayInfo.PlannedPaySize = ProcessNewFee(AddedPayInfo, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                            Usr.Billing.ScheduledPaying.Add(AddedPayInfo)
                            Return AddedPayInfo
                        End If
                    Else
                        ' With NoAdd an existing entry is left untouched, but a missing one is
                        ' still added. The return value stays the found entry, so this path
                        ' returns Nothing after adding.
                        If IsNothing(FindScheduledPay) Then
                            If Not IsNothing(AddedPayInfo) Then
                                If MyParams.Initialized Then AddedPayInfo.PlannedPaySize = ProcessNewFee(AddedPayInfo, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, False, False)
                                Usr.Billing.ScheduledPaying.Add(AddedPayInfo)
                            End If
                        End If
                    End If


                End If
            Catch ex As Exception
                ' Any failure is logged, and the entry found so far, possibly Nothing, is
                ' returned.
                ErrorToLog(ex, "", False, False, False)
            End Try
            Return FindScheduledPay
        End If
    End Function

    ''' <summary>
    ''' Keeps one scheduled reservation charge for a user who is reserving. Its date follows the
    ''' last tariff fee (standard or port) in the schedule, or one month from now if there is none.
    ''' Its size is the reservation's PaySize, negated and trimmed to two digits. Returns Nothing if
    ''' the user is not reserving or no reservation matches ReservingParentGUID.
    ''' </summary>
    Friend Function CheckReservationFeeExist(Usr As User, Optional NoAdd As Boolean = False) As User.BillingInfo.ScheduledPayingInfo
        Dim i As Integer

        Dim FindScheduledPay As User.BillingInfo.ScheduledPayingInfo = Nothing
        If IsReserving(Usr, 0) Then
            Dim RvI As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(Usr.Billing.ReservingParentGUID)
            If Not IsNothing(RvI) Then
                Dim NextFeeDate As Date = Now.AddMonths(1)
                Dim FindScheduledPayFee As User.BillingInfo.ScheduledPayingInfo = Nothing
                Dim PaySize As Single = RvI.PaySize
                ' Only the date of the last ProcessFee or PortPay entry is taken here, and any
                ' initializer counts, not just tariff ones.
                For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CurPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    With CurPay
                        If Not IsNothing(CurPay) Then
                            If .SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or .SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                FindScheduledPayFee = CurPay
                                NextFeeDate = .PayDate
                                Exit For
                            End If
                        End If
                    End With
                Next
                ' Unlike the service and tariff checks, older reservation entries are not removed;
                ' only the last one is taken.
                For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CurPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    With CurPay
                        If Not IsNothing(CurPay) Then
                            If .SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Reservation Then FindScheduledPay = CurPay : Exit For
                        End If
                    End With
                Next
                ' Per-day tariffs charge a daily share, split by the days in the month of the next
                ' fee. A PaySize of 300 with the next fee in a 30-day month gives 10, stored as
                ' -10.
                If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                    Dim DaysInMonth As Integer = DateTime.DaysInMonth(NextFeeDate.Year, NextFeeDate.Month)
                    PaySize = PaySize / DaysInMonth
                End If
                ' Fee sizes are kept negative, as the amount taken from the balance.
                PaySize = -TrimDigit(PaySize, 2)
                If IsNothing(FindScheduledPay) Then
                    FindScheduledPay = New User.BillingInfo.ScheduledPayingInfo(NextFeeDate, PaySize, Usr, GetRandomString(7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9), User.BillingInfo.ScheduledPayingServiceInitializer.Reservation, RvI.GUID, 0, User.BillingInfo.ScheduledPayingServiceAction.Reservation, False, False, Usr.Billing.PersonalFeeAlgoritm > 0, False, False)
                    ' With NoAdd the new entry is returned but not put into the schedule.
                    If Not NoAdd Then Usr.Billing.ScheduledPaying.Add(FindScheduledPay)
                Else
                    ' An entry marked Changed keeps its date and size; there is no 30-second guard
                    ' on this path.
                    If Not FindScheduledPay.Changed Then
                        FindScheduledPay.PayDate = NextFeeDate
                        FindScheduledPay.PaySize = PaySize
                    End If
                End If

            End If
        End If
        Return FindScheduledPay
    End Function
    ''' <summary>
    ''' Finds or creates the two scheduled tariff fees, returned as a two-element array: index 0 is
    ''' the standard fee (ProcessFee) and index 1 the port fee (PortPay). Either slot may be
    ''' Nothing. While the user's payments are being processed and NoAdd is off, both slots come
    ''' back Nothing and the schedule is not touched.
    ''' </summary>
    Friend Function CheckTariffFeeExist(Usr As User, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), Optional NoAdd As Boolean = False, Optional ReturnRealPaySize As Boolean = False, Optional PersonalFeeDate As Date = Nothing, Optional AddOptions As AddSubscrFeeOptionsInfo() = Nothing, Optional NoLoop As Boolean = False, Optional ForcedChangeDate As Boolean = False, Optional ForceOtherTarifff As Settings.TarifInfo = Nothing, Optional FromUnblock As Boolean = False, Optional FromEnter As Boolean = False) As User.BillingInfo.ScheduledPayingInfo()
        Dim i As Integer
        Dim FindScheduledPay(1) As User.BillingInfo.ScheduledPayingInfo
        If Usr.Billing.NowProcessPayments And Not NoAdd Then Return FindScheduledPay
        Dim MyTariff As Settings.TarifInfo = Usr.Billing.Tarif
        If Not IsNothing(ForceOtherTarifff) Then MyTariff = ForceOtherTarifff
        ' Free-length, every-month tariffs with PeriodLen below 1 keep the exact FeeTime; all
        ' others use its date plus the FeeDivSecs offset. A fee taken before that day's fee time
        ' (on entering a tariff at 02:10 with a fee time of 02:20) belongs to the period that began
        ' at the day before's fee time: the next fee is due at 02:20 that day.
        If PersonalFeeDate = Nothing Then
            If MyTariff.DayOrMonth2 <> Settings.TarifInfo.TariffPaymentPerion.FreeLen Or MyTariff.PeriodLen >= 1 Or MyTariff.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.Everymonth Then PersonalFeeDate = Usr.Billing.FeeTime.Date.AddSeconds(Usr.Billing.FeeDivSecs(Nothing)) Else PersonalFeeDate = Usr.Billing.FeeTime
            If PersonalFeeDate > Usr.Billing.FeeTime And Usr.Billing.FeeTime.Year > 1 And MyTariff.DayOrMonthCost <> Settings.TarifInfo.TariffPaymentType.Everymonth Then PersonalFeeDate = PersonalFeeDate.AddDays(-1)
        End If
        ' AddOptions limits which slots are refreshed or added when NoAdd is off. Fresh fees are
        ' still computed for both kinds, and with NoAdd AddOptions is not consulted.
        If IsNothing(AddOptions) Then AddOptions = New AddSubscrFeeOptionsInfo() {AddSubscrFeeOptionsInfo.StandartFee, AddSubscrFeeOptionsInfo.PortFee}
        If ReturnRealPaySize Then
            ' Returns the freshly computed pair for both fee kinds without reading or changing the
            ' schedule, whatever AddOptions holds.
            Return AddNextTariffSubscrFee(Usr, MyTariff, PersonalFeeDate, New AddSubscrFeeOptionsInfo() {AddSubscrFeeOptionsInfo.StandartFee, AddSubscrFeeOptionsInfo.PortFee}, False, DaysInLastMonthWithNegativeBallance2,
                                           DaysInLastMonthWithPositiveBallance2)
        Else
            Try
                Dim Fee1Findscp As Boolean = False
                Dim Fee2Findscp As Boolean = False
                ' Same backward scan as the service check, but Locked entries count here too. The
                ' last ProcessFee and last PortPay tariff entries are kept, and earlier ones of
                ' each kind are removed. From an unblock, the slots hold what Clone returns rather
                ' than the list entries themselves.
                For i = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CurPay As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    With CurPay
                        If Not IsNothing(CurPay) Then
                            If .IsSystemPayment Then
                                If .SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                    Select Case .SystemPayAction
                                        Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                                            If Not Fee1Findscp Then
                                                If Not FromUnblock Then FindScheduledPay(0) = CurPay Else FindScheduledPay(0) = .Clone
                                                Fee1Findscp = True
                                            Else
                                                Usr.Billing.ScheduledPaying.Remove(CurPay)
                                            End If
                                        Case User.BillingInfo.ScheduledPayingServiceAction.PortPay
                                            If Not Fee2Findscp Then
                                                If Not FromUnblock Then FindScheduledPay(1) = CurPay Else FindScheduledPay(1) = .Clone
                                                Fee2Findscp = True
                                            Else
                                                Usr.Billing.ScheduledPaying.Remove(CurPay)
                                            End If
                                    End Select
                                End If
                            End If
                        End If
                    End With
                Next
                ' When unblocking a per-day tariff on the last day of the month, both slots take
                ' their sizes from GetPersonalFeeSize for now. The sizes are negated and trimmed
                ' to two digits, PlannedPaySize is set equal to PaySize, and the method returns
                ' without computing or adding fresh fees.
                If FromUnblock Then
                    If (MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth AndAlso Now.Day = DateTime.DaysInMonth(Now.Year, Now.Month)) Then
                        Dim PaySize As Decimal() = GetPersonalFeeSize(Usr, MyTariff, Now, True)
                        FindScheduledPay(0).PaySize = -TrimDigit(PaySize(0), 2)
                        FindScheduledPay(0).PlannedPaySize = FindScheduledPay(0).PaySize
                        FindScheduledPay(1).PaySize = -TrimDigit(PaySize(1), 2)
                        FindScheduledPay(1).PlannedPaySize = FindScheduledPay(1).PaySize
                        Return FindScheduledPay
                    End If
                End If
                ' Always asks for both fee kinds; AddOptions only filters what is applied below.
                Dim AddedPayInfo As User.BillingInfo.ScheduledPayingInfo() = AddNextTariffSubscrFee(Usr, MyTariff, PersonalFeeDate, New AddSubscrFeeOptionsInfo() {AddSubscrFeeOptionsInfo.StandartFee, AddSubscrFeeOptionsInfo.PortFee},
                                                                                                    False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2)
                If Not NoAdd Then
                    ' Same merge as for services, with two differences: DstGUID and Part are
                    ' copied before the date check, and ForcedChangeDate overrides the 30-second
                    ' guard. ForcedChangeDate does not override Changed.
                    If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.StandartFee) > -1 Then
                        If Not IsNothing(FindScheduledPay(0)) And Not IsNothing(AddedPayInfo(0)) Then
                            Dim CahngeDate As Boolean = False
                            FindScheduledPay(0).DstGUID = AddedPayInfo(0).DstGUID
                            FindScheduledPay(0).Part = AddedPayInfo(0).Part
                            If Not FindScheduledPay(0).Changed Or CahngeDate Then
                                If (FindScheduledPay(0).PayDate - Now).TotalSeconds >= 30 Or ForcedChangeDate Then
                                    FindScheduledPay(0).PayDate = AddedPayInfo(0).PayDate
                                    FindScheduledPay(0).PaySize = AddedPayInfo(0).PaySize
                                    FindScheduledPay(0).Changed = False
                                End If
                            End If
                            ' NoLoop is passed on to ProcessNewFee here, where the service path
                            ' always passes False in that position.
                            If MyParams.Initialized Then FindScheduledPay(0).PlannedPaySize = ProcessNewFee(FindScheduledPay(0), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                            FindScheduledPay(0).PrevGUID = AddedPayInfo(0).PrevGUID
                        Else
                            ' When no entry was found, or no fresh fee was computed, the fresh
                            ' fee, if any, is added and placed in the result slot.
                            If Not IsNothing(AddedPayInfo(0)) Then
                                If MyParams.Initialized Then AddedPayInfo(0).PlannedPaySize = ProcessNewFee(AddedPayInfo(0), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                                Usr.Billing.ScheduledPaying.Add(AddedPayInfo(0))
                                FindScheduledPay(0) = AddedPayInfo(0)
                            End If
                        End If
                    End If
                    If Array.IndexOf(AddOptions, AddSubscrFeeOptionsInfo.PortFee) > -1 Then
                        ' Port fee slot, merged by the same rules as slot 0.
                        If Not IsNothing(AddedPayInfo(1)) And Not IsNothing(FindScheduledPay(1)) Then
                            Dim CahngeDate As Boolean = False
                            FindScheduledPay(1).DstGUID = AddedPayInfo(1).DstGUID
                            FindScheduledPay(1).Part = AddedPayInfo(1).Part
                            If Not FindScheduledPay(1).Changed Or CahngeDate Then
                                If (FindScheduledPay(1).PayDate - Now).TotalSeconds >= 30 Or ForcedChangeDate Then
                                    FindScheduledPay(1).PayDate = AddedPayInfo(1).PayDate
                                    FindScheduledPay(1).PaySize = AddedPayInfo(1).PaySize
                                    FindScheduledPay(1).Changed = False
                                End If
                            End If
                            If MyParams.Initialized Then FindScheduledPay(1).PlannedPaySize = ProcessNewFee(FindScheduledPay(1), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                            FindScheduledPay(1).PrevGUID = AddedPayInfo(1).PrevGUID
                        Else
                            If Not IsNothing(AddedPayInfo(1)) Then
                                If MyParams.Initialized Then AddedPayInfo(1).PlannedPaySize = ProcessNewFee(AddedPayInfo(1), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                                Usr.Billing.ScheduledPaying.Add(AddedPayInfo(1))
                                FindScheduledPay(1) = AddedPayInfo(1)
                            End If
                        End If
                    End If
                Else
                    ' With NoAdd, existing entries stay as they are and only missing kinds are
                    ' added. The added entries are not put into the returned array, so those slots
                    ' stay Nothing.
                    If IsNothing(FindScheduledPay(0)) Then
                        If Not IsNothing(AddedPayInfo(0)) Then
                            If MyParams.Initialized Then AddedPayInfo(0).PlannedPaySize = ProcessNewFee(AddedPayInfo(0), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                            Usr.Billing.ScheduledPaying.Add(AddedPayInfo(0))
                        End If
                    End If
                    If IsNothing(FindScheduledPay(1)) Then
                        If Not IsNothing(AddedPayInfo(1)) Then
                            If MyParams.Initialized Then AddedPayInfo(1).PlannedPaySize = ProcessNewFee(AddedPayInfo(1), DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, 0, False, False, 0, True, False, 0, False, NoLoop, False)
                            Usr.Billing.ScheduledPaying.Add(AddedPayInfo(1))
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors are logged, and the array is returned with whatever slots were filled
                ' before the failure.
                ErrorToLog(ex, "", True, False, False)
            End Try
            Return FindScheduledPay
        End If
    End Function
    ''' <summary>
    ''' Returns the share of a full tariff fee to charge for CurScheduledPay, where 1 means the full
    ''' fee. 1 is also the result for payment types other than AtSelectedDay, Everymonth and
    ''' FromCreationDate, for paths that fall through, and on any exception. ForDelayedFee shifts
    ''' the counted days by one. The labelled jumps let the post-paid branch fall back into
    ''' day-based proration, and let proration jump to the post-paid threshold check.
    ''' </summary>
    Friend Function CheckTariffPartFee(Usr As User, MyTariff As Settings.TarifInfo, CurScheduledPay As User.BillingInfo.ScheduledPayingInfo, DaysInLastMonthWithNegativeBallance2 As List(Of Date), DaysInLastMonthWithPositiveBallance2 As List(Of Date), OnlyReturnFeeSize As Boolean, Optional ForDelayedFee As Boolean = False) As Single
        Try
            ' Fixed-sum fees, and users switched off on tariffs without part pay after block, get
            ' the full fee. When OnlyReturnFeeSize is set, the checks below still run instead.
            If CurScheduledPay.FixedSumm Or (Not MyTariff.PartPayAfterBlock And Not Usr.Billing.StatusON) Then
                If Not OnlyReturnFeeSize Then Return 1
            End If
            Dim ForcedPartPay As Boolean = False
            Dim PartPayAfterBlockMode As Boolean = MyTariff.PartPay
            Dim PartPayAfterBlock As Boolean = False
            ' Applies to fees from creation on AtSelectedDay or FromCreationDate tariffs without
            ' part pay after block. Any earlier payment on the current tariff means a full fee.
            ' With no payments yet, the fee is full only when the user is blocked for lack of
            ' money, only the size is asked for, and the tariff is AlwaysFullPay.
            If MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                If Not MyTariff.PartPayAfterBlock And CurScheduledPay.FromCreate And (Usr.Billing.PaysCountInCurTariff <> 0 Or (Usr.Billing.BlockedWithNoMoney And Usr.Billing.PaysCountInCurTariff = 0 And OnlyReturnFeeSize)) Then
                    If (MyTariff.AlwaysFullPay And Usr.Billing.PaysCountInCurTariff = 0) Or Usr.Billing.PaysCountInCurTariff <> 0 Then Return 1
                End If
            End If
            If MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay Or MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everymonth Or MyTariff.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.FromCreationDate Then
                ' A user counts as just activated for 60 seconds after StartedDate2; the later
                ' PartBlockMode check uses StartDate and 30 seconds instead.
                Dim JustActivated As Boolean = (Now - Usr.Billing.StartedDate2).TotalSeconds < 60
                ' With AfterBlockMonthPaymentNeeded, a user who is off or just activated and has
                ' paid on this tariff before pays a full month.
                If MyTariff.AfterBlockMonthPaymentNeeded And (Not Usr.Billing.StatusON Or JustActivated) And Usr.Billing.PaysCountInCurTariff > 0 Then Return 1
                ' Part pay after block turns part-pay mode on even when the tariff's PartPay is
                ' off.
                If MyTariff.PartPayAfterBlock And (Not Usr.Billing.StatusON Or JustActivated) Then PartPayAfterBlockMode = True : PartPayAfterBlock = True
                ' VB evaluates And before Or. Proration is chosen when any one of these holds:
                ' part-pay mode with post-paid fees; part-pay mode with prepaid fees when only the
                ' size is asked for; a fee from creation on a tariff that is not AlwaysFullPay; a
                ' fee from entering in part-pay mode; a prepaid Recalculate; or reversed part
                ' logic. Every other case goes to the post-paid branch below.
                If PartPayAfterBlockMode And MyTariff.PayTime = Settings.PayTimeInfo.PostFee Or PartPayAfterBlockMode And (MyTariff.PayTime = Settings.PayTimeInfo.PreFee And OnlyReturnFeeSize) Or CurScheduledPay.FromCreate And Not MyTariff.AlwaysFullPay Or CurScheduledPay.FromEnter And PartPayAfterBlockMode Or
                    (MyTariff.PayTime = Settings.PayTimeInfo.PreFee And CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate) Or CurScheduledPay.RevercePartFeeLogic Then
' Also reached by GoTo from the post-paid branch when the account was created after the last fee
' or nothing has been paid yet.
skipprepartpay:
                    If OnlyReturnFeeSize Then
                        If MyTariff.PayTime = Settings.PayTimeInfo.PreFee And CurScheduledPay.SystemPayAction <> User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                            ' When only the size is asked for, a prepaid fee due within 6 hours
                            ' before or after now is charged in full.
                            If Math.Abs((CurScheduledPay.PayDate - Now).TotalHours) < 6 Then Return 1
                        End If
                    End If

                    Dim DaysWithPositiveBallance As Integer = 0
                    Dim PrevFeeDate As Date = GetPrevTariffFeeDateFromDate(Usr, MyTariff, CurScheduledPay.PayDate, False, False)
                    Dim NextFeeDate As Date = GetNextTariffFeeDateFromDate(Usr, MyTariff, PrevFeeDate)
                    ' Both day counts are integers. DaysToPayInPeriod rounds any part day up, so
                    ' 11.2 days to the next fee gives 12.
                    Dim DaysInPeriod As Integer = (NextFeeDate - PrevFeeDate).TotalDays
                    Dim DaysToPayInPeriod As Integer = Math.Ceiling((NextFeeDate - Now).TotalDays)
                    ' PartBlockMode reads the user's current tariff, not MyTariff.
                    Dim PartBlockMode As Boolean = Usr.Billing.Tarif.PartPayAfterBlock And (Not Usr.Billing.StatusON Or (Now - Usr.Billing.StartDate).TotalSeconds < 30)
                    ' AlwaysFullPay tariffs charge in full while the account is no older than one
                    ' period, unless part pay after block applies.
                    If MyTariff.AlwaysFullPay And (Now - Usr.Billing.CreationDate).TotalDays <= DaysInPeriod And Not PartBlockMode Then Return 1
                    ' For a user blocked for lack of money, a prepaid fee is charged only for the
                    ' days left to the next fee. With a 30-day period and 12 days left, the share
                    ' is 12 / 30 = 0.4. Under AfterNdays this needs PartPayAfterDays to be at
                    ' least the days left. A count of 0 or less gives the full fee.
                    If Usr.Billing.BlockedWithNoMoney And MyTariff.PayTime = Settings.PayTimeInfo.PreFee Then
                        If ((Not MyTariff.AlwaysFullPay Or (MyTariff.AlwaysFullPay And Usr.Billing.PaysCountInCurTariff > 0)) And PartPayAfterBlockMode) _
                            Or (Not MyTariff.AlwaysFullPay And (Usr.Billing.PaysCountInCurTariff = 0 Or (Usr.Billing.Tarif.PartPayAfterBlock And Not Usr.Billing.StatusON))) Then
                            If MyTariff.PartPayType = Settings.TarifInfo.PartPayTypeInfo.Always Or (MyTariff.PartPayType = Settings.TarifInfo.PartPayTypeInfo.AfterNdays And MyTariff.PartPayAfterDays >= DaysToPayInPeriod) _
                                    Or PartPayAfterBlock Then
                                If DaysToPayInPeriod > 0 Then Return DaysToPayInPeriod / DaysInPeriod Else Return 1
                            End If
                        End If
                    End If
                    ' For a Recalculate, the positive-balance day count is reduced by one and
                    ' floored at 0, so 7 becomes 6.
                    If CurScheduledPay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.Recalculate Then
                        DaysWithPositiveBallance = GetDaysWithPositiveBallanceOnTariff(Usr, MyTariff, CurScheduledPay.PayDate, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2, CurScheduledPay)
                        If DaysWithPositiveBallance > 0 Then DaysWithPositiveBallance -= 1
                        If DaysWithPositiveBallance < 0 Then DaysWithPositiveBallance = 0
                    Else
                        ' Other fees take the count from GetDaysWithNegativeBallanceOnTariff into
                        ' the same variable. Under AfterNdays part pay, a fee not from creation
                        ' may have DaysInPeriod minus that count above PartPayAfterDays (30 - 5 =
                        ' 25 > 20). It then jumps to the post-paid check with ForcedPartPay set,
                        ' which ends in a full fee.
                        DaysWithPositiveBallance = GetDaysWithNegativeBallanceOnTariff(Usr, MyTariff, CurScheduledPay.PayDate, False, DaysInLastMonthWithNegativeBallance2, DaysInLastMonthWithPositiveBallance2,
                                                                                       CurScheduledPay.FromCreate, CurScheduledPay, OnlyReturnFeeSize)
                        If MyTariff.PartPayType = Settings.TarifInfo.PartPayTypeInfo.AfterNdays And MyTariff.PartPay Then
                            If DaysInPeriod - DaysWithPositiveBallance > MyTariff.PartPayAfterDays And Not CurScheduledPay.FromCreate Then ForcedPartPay = True : GoTo skipfullpaycheck
                        End If
                    End If
                    ' A single counted day that falls on the previous fee's own date is not
                    ' counted.
                    If DaysWithPositiveBallance = 1 Then If DateTime.Compare(CurScheduledPay.PayDate.Date, PrevFeeDate.Date) = 0 Then DaysWithPositiveBallance = 0
                    ' Capped at the period length so that 1 - days / period does not go below 0.
                    If DaysWithPositiveBallance > DaysInPeriod Then DaysWithPositiveBallance = DaysInPeriod
                    ' Normal logic charges for the days not counted: 6 of 30 days gives 1 - 6/30 =
                    ' 0.8, and a delayed fee counts one day fewer, giving 1 - 5/30. Reversed logic
                    ' charges for the counted days: 6/30 = 0.2, or 7/30 for a delayed fee when the
                    ' count is strictly between 0 and the period.
                    If Not CurScheduledPay.RevercePartFeeLogic Then
                        If ForDelayedFee And DaysWithPositiveBallance > 0 Then DaysWithPositiveBallance -= 1
                        Return 1 - (DaysWithPositiveBallance / DaysInPeriod)
                    Else
                        If ForDelayedFee And DaysWithPositiveBallance > 0 And DaysWithPositiveBallance < DaysInPeriod Then DaysWithPositiveBallance += 1
                        Return DaysWithPositiveBallance / DaysInPeriod
                    End If
                Else
                    ' Post-paid branch: AlwaysFullPay tariffs go straight to the full fee.
                    If MyTariff.AlwaysFullPay Then GoTo skippostpart
skipfullpaycheck:
                    Dim CreateDate As Date = Usr.Billing.CreationDate
                    ' The last fee date is the previous scheduled fee date. It is replaced by the
                    ' last actual write-off when that is more than a second later.
                    Dim LastPayDate As Date = GetPrevTariffFeeDateFromDate(Usr, MyTariff, CurScheduledPay.PayDate, False, False)
                    If (Usr.Billing.LastFeeWriteOff - LastPayDate).TotalSeconds > 1 Then LastPayDate = Usr.Billing.LastFeeWriteOff
                    ' An account created more than 50 seconds after the last fee is prorated by
                    ' the day-based logic above. So is one with no payments on this tariff, or one
                    ' that is off with part pay after block, unless ForcedPartPay is set. Every
                    ' other case falls through to the full fee.
                    If (CreateDate - LastPayDate).TotalSeconds > 50 And Not ForcedPartPay Then
                        GoTo skipprepartpay
                    Else
                        If Usr.Billing.PaysCountInCurTariff = 0 Or (Usr.Billing.Tarif.PartPayAfterBlock And Not Usr.Billing.StatusON) Then
                            If Not ForcedPartPay Then
                                GoTo skipprepartpay
                            End If
                        End If
                    End If
skippostpart:
                End If
            End If
        Catch ex As Exception
            ' On any error the full fee is returned.
            ErrorToLog(ex, "", False, False, False)
        End Try
        Return 1
    End Function
End Class
End Namespace
