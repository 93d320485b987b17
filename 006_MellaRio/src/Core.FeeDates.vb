' Works out when a user's tariff and service fees next fall due, and how much money the user must
' add to cover them; it also holds helpers for comparing values, finding the local IP, waiting for
' service replies and keeping a ShortGUID-sorted user list. GetNextCash and GetNextCash2 call
' GetRecomededPayFromDate, which copies the user's scheduled payments and replays them in date
' order through GetLastScheduledPay. It moves each copy forward with GetNextTariffFeeDateFromDate
' or GetNextServiceFeeDateFromDate. When a copy is flagged Changed, its amount is refreshed
' through CheckTariffFeeExist or CheckServiceFeeExist, which also prune duplicate entries from the
' user's real list while holding a lock on it. Fee dates are calendar days shifted by
' Usr.Billing.FeeDivSecs seconds, and InitUsersForSearch builds MyParams.UsersGUIDs in ShortGUID
' order for the insert and remove helpers.
Imports System.Threading
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.IO
Imports ZedGraph
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports Microsoft.Win32
Imports Ionic.Zip
Imports MySqlConnector
Imports System.Windows.Forms.Design
Imports System.Data.Common
Imports MessagingToolkit.QRCode.Codec
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports MikroTikRouterOsAPI.Net
Imports MellaRio.CurServiceInfo

Partial Module Core

    ''' <summary>
    ''' Returns the first usable address of the first adapter that has a non-IPv6 gateway, and falls
    ''' back to the host's DNS entry. Returns an empty string if nothing qualifies or an exception
    ''' is logged before any address is found.
    ''' </summary>
    Friend Function GetMyFirstIP() As String
        Dim MyIP As String = ""
        Try
            Dim ClientAdapters() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces
            For Each netAdapter As NetworkInterface In ClientAdapters
                Dim ipProps = netAdapter.GetIPProperties
                ' Adapters with no physical address or that are down are skipped. Or is not
                ' short-circuit, so both checks always run.
                If netAdapter.GetPhysicalAddress.ToString = "" Or netAdapter.OperationalStatus = OperationalStatus.Down Then
                    Continue For
                End If
                Dim MyGate = ""
                Dim MyMask = ""
                Dim MyIPs As New List(Of String)
                Dim MyMAC = ""
                Dim AdapterName = ""
                Dim AdapterDesc = ""
                AdapterName = netAdapter.Name
                For i As Integer = 0 To ipProps.UnicastAddresses.Count - 1
                    ' Only addresses whose ToString text is longer than six characters are
                    ' collected; no filter on address family is applied here.
                    If ipProps.UnicastAddresses(i).ToString.Length > 6 Then
                        MyIPs.Add(ipProps.UnicastAddresses(i).Address.ToString)
                    End If
                Next
                If ipProps.UnicastAddresses.Count > 0 Then
                    ' The mask and the fields above are filled in but play no part in choosing the
                    ' result.
                    MyMask = ipProps.UnicastAddresses(0).IPv4Mask.ToString
                End If
                If ipProps.GatewayAddresses.Count > 0 Then
                    MyGate = ipProps.GatewayAddresses(0).Address.ToString
                End If
                ' An adapter is only chosen if its first gateway looks like an IPv4 address,
                ' meaning longer than six characters with no "::". Within it, the first collected
                ' address without "::" wins.
                If MyGate.Length > 6 And Not MyGate.Contains("::") Then
                    If MyIPs.Count > 0 Then
                        For inner As Integer = 0 To MyIPs.Count - 1
                            If Not MyIPs(inner).Contains("::") Then
                                MyIP = MyIPs(inner)
                                ' GoTo leaves both loops at once, so later adapters are never
                                ' looked at after a match.
                                GoTo GoutFromNets
                            End If
                        Next
                    End If
                End If
            Next
GoutFromNets:
            ' Fallback: the first DNS address of the local host name that has no "::" and is
            ' non-empty.
            If MyIP.Length = 0 Then
                Dim strHostName As String = Dns.GetHostName
                Dim iphostentry As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(strHostName)
                For Each ipheal As System.Net.IPAddress In iphostentry.AddressList
                    If Not ipheal.ToString.Contains("::") And ipheal.ToString.Length > 0 Then
                        MyIP = ipheal.ToString
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are only logged; whatever MyIP held at that point is still returned.
            ErrorToLog(ex, "", False, False)
        End Try
        Return MyIP
    End Function

    Friend Function CompareDate(a As DateTime, b As DateTime) As Integer
        Return DateTime.Compare(a, b)
    End Function

    ''' <summary>
    ''' CDec throws for NaN, infinity or values outside the Decimal range. Decimal comparison avoids
    ''' treating doubles that differ only past Decimal precision as different.
    ''' </summary>
    Friend Function CompareDecimal(a As Double, b As Double) As Integer
        Dim c As Decimal = CDec(a)
        Dim d As Decimal = CDec(b)
        Return Decimal.Compare(c, d)
    End Function

    Friend Function CompareDecimal3(a As Int64, b As Int64) As Integer
        Dim c As Decimal = a
        Dim d As Decimal = b
        Return Decimal.Compare(c, d)
    End Function

    ''' <summary>
    ''' Ignores case and uses culture-aware String.Compare, so Nothing sorts before any string.
    ''' </summary>
    Friend Function CompareString(a As String, b As String) As Integer
        Return String.Compare(a, b, True)
    End Function



    ''' <summary>
    ''' Balance left after setting aside the recommended payment for the default horizon, rounded to
    ''' two places away from zero. For example, Money 20 with a recommended pay of 5.01 gives 14.99.
    ''' </summary>
    Public Function GetNextCash2(Usr As User) As Single
        Return Math.Round(Usr.Billing.Money - GetNextCash(Usr, 0, False, False), 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Recommended top-up needed to stay solvent up to the next tariff fee date. Unless
    ''' AlwaysGetPaySize is True, the horizon is capped at today plus seven days plus FeeDivSecs, so
    ''' a monthly tariff due in three weeks is only simulated one week ahead.
    ''' </summary>
    Public Function GetNextCash(Usr As User, Optional ByRef ServPay As Single = 0, Optional ByVal FullProcess As Boolean = False, Optional ByVal AlwaysGetPaySize As Boolean = False) As Decimal
        Dim NextFeeDate As Date = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now)
        Dim NowDate2 As Date = Today
        NowDate2 = NowDate2.AddDays(7)
        Dim XZ As DateTime = NowDate2.AddSeconds(Usr.Billing.FeeDivSecs)
        If AlwaysGetPaySize = False Then
            ' A positive difference means the tariff date lies beyond the seven-day cap, so the
            ' cap replaces it.
            If (NextFeeDate - XZ).TotalSeconds > 0 Then
                NextFeeDate = XZ
            End If
        End If
        Return GetRecomededPayFromDate(Usr, NextFeeDate)
    End Function

    ''' <summary>
    ''' Despite the name, returns the entry with the earliest PayDate, or Nothing for an empty list
    ''' or on error. Scanning backwards with a strict comparison means ties go to the entry with the
    ''' highest index.
    ''' </summary>
    Friend Function GetLastScheduledPay(PaySorter As List(Of User.BillingInfo.ScheduledPayingInfo))
        Try
            Dim MINdate As DateTime = DateTime.MaxValue
            Dim NeedPayment As User.BillingInfo.ScheduledPayingInfo = Nothing
            For i As Integer = PaySorter.Count - 1 To 0 Step -1
                If (MINdate - PaySorter(i).PayDate).TotalSeconds > 0 Then
                    MINdate = PaySorter(i).PayDate
                    NeedPayment = PaySorter(i)
                End If
            Next
            Return NeedPayment
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Next due moment for a service fee, based on the service's payment type. Types not handled
    ''' below, and exceptions, fall through to tomorrow plus FeeDivSecs.
    ''' </summary>
    Friend Function GetNextServiceFeeDateFromDate(Usr As User, MyService As Settings.CustomServiceInfo, LastFeeDate As DateTime) As DateTime
        Try
            ' The time is dropped before the MinValue test; MinValue keeps its value through
            ' .Date, so an unset date still becomes Now, and Now keeps its time of day.
            LastFeeDate = LastFeeDate.Date
            If LastFeeDate = DateTime.MinValue Then
                LastFeeDate = Now
            End If
            ' Unlike the tariff version, this measures how long ago LastFeeDate was. Less than
            ' FeeDivSecs seconds ago means the fee stays on the same day; otherwise it moves to
            ' the next day.
            Dim SecToMoneyFee As Integer = CInt((Now - LastFeeDate).TotalSeconds)
            Dim AddMDays As Integer = If(SecToMoneyFee < Usr.Billing.FeeDivSecs, 0, 1)
            Select Case MyService.PayAfterDay2
                Case Settings.CustomServiceInfo.ServicePaymentType.Everyday, Settings.CustomServiceInfo.ServicePaymentType.DevideByDaysAtMonth
                    ' Daily types: the chosen day plus the offset. With FeeDivSecs 3600 and a
                    ' LastFeeDate two days old, this gives the next day at 01:00.
                    Return LastFeeDate.AddDays(AddMDays).AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay
                    Dim FeeDate As Integer = MyService.ServiceFeeDate
                    Dim UsrFeeDate As Date = Usr.Billing.FeeDate
                    Dim CurrentDayEqualsFeeDay As Boolean = UsrFeeDate.Day = FeeDate
                    ' Stays in the current month only if the fee day is still ahead and the user's
                    ' stored FeeDate is not already on that day; otherwise the following month is
                    ' used.
                    Dim ChangeFeeMonth = If(LastFeeDate.Day < FeeDate And Not CurrentDayEqualsFeeDay, LastFeeDate, LastFeeDate.AddMonths(1))
                    ' Clamps the fee day to the month's length, so fee day 31 in a 30-day month
                    ' becomes the 30th.
                    If FeeDate > DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month) Then
                        FeeDate = DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month)
                    End If
                    ' Rewinds to the first of the month and then adds FeeDate-1 days. For example,
                    ' fee day 15 in a month chosen from the 10th gives the 15th, plus the offset.
                    Dim NewDate As Date = ChangeFeeMonth.AddDays(-ChangeFeeMonth.Day + 1)
                    NewDate = NewDate.AddDays(FeeDate - 1)
                    Return NewDate.AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.CustomServiceInfo.ServicePaymentType.FromCreationDate
                    ' Same month-selection rule as AtSelectedDay, but the fee day is the day of
                    ' the user's CreationDate.
                    Dim FeeDate As Integer = Usr.Billing.CreationDate.Day
                    Dim UsrFeeDate As Date = Usr.Billing.FeeDate
                    Dim CurrentDayEqualsFeeDay As Boolean = UsrFeeDate.Day = FeeDate
                    Dim ChangeFeeMonth = If(LastFeeDate.Day < FeeDate And Not CurrentDayEqualsFeeDay, LastFeeDate, LastFeeDate.AddMonths(1))
                    If FeeDate > DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month) Then
                        FeeDate = DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month)
                    End If
                    Dim NewDate As Date = ChangeFeeMonth.AddDays(-ChangeFeeMonth.Day + 1)
                    NewDate = NewDate.AddDays(FeeDate - 1)
                    Return NewDate.AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.CustomServiceInfo.ServicePaymentType.Everymonth
                    ' With a FreeLen period the service repeats every PeriodLen days; otherwise it
                    ' repeats one calendar month after LastFeeDate.
                    Return (If(MyService.DayOrMonth2 = Settings.CustomServiceInfo.ServicePaymentPerion.FreeLen, LastFeeDate.AddDays(MyService.PeriodLen), LastFeeDate.AddMonths(1))).AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.CustomServiceInfo.ServicePaymentType.WithFee
                    ' Services billed together with the fee follow the tariff's schedule.
                    Return GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, LastFeeDate)
                Case Settings.CustomServiceInfo.ServicePaymentType.OneTime
                    ' One-time services end GetoutAfterPeriod days after LastFeeDate, or else at
                    ' the fixed ShutdownTime, which gets no FeeDivSecs offset.
                    If MyService.OnetimePaymentType = Settings.CustomServiceInfo.ServiceOneTimePaymentType.AfterNdays Then
                        Return LastFeeDate.AddDays(MyService.GetoutAfterPeriod).AddSeconds(Usr.Billing.FeeDivSecs)
                    Else
                        Return MyService.ShutdownTime
                    End If
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function

    ''' <summary>
    ''' Returns a two-slot array: slot 0 holds the tariff ProcessFee entry and slot 1 the tariff
    ''' PortPay entry. A slot stays Nothing if no such entry exists.
    ''' </summary>
    Friend Function CheckTariffFeeExist(Usr As User) As User.BillingInfo.ScheduledPayingInfo()
        Dim Results(1) As User.BillingInfo.ScheduledPayingInfo
        Try
            ' Locks the user's real list because duplicates are removed from it, not from a copy.
            SyncLock Usr.Billing.ScheduledPaying
                Dim FirstPay As Boolean = False
                Dim ScndPay As Boolean = False
                For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CP As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    If Not IsNothing(CP) Then
                        If CP.IsSystemPayment = True Then
                            If CP.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                Select Case CP.SystemPayAction
                                    Case User.BillingInfo.ScheduledPayingServiceAction.ProcessFee
                                        ' Scanning from the end, the entry with the highest index
                                        ' is kept; every other ProcessFee entry for the tariff is
                                        ' deleted. PortPay below follows the same rule.
                                        If FirstPay = False Then
                                            Results(0) = CP
                                            FirstPay = True
                                        Else
                                            Usr.Billing.ScheduledPaying.Remove(CP)
                                        End If
                                    Case User.BillingInfo.ScheduledPayingServiceAction.PortPay
                                        If ScndPay = False Then
                                            Results(1) = CP
                                            ScndPay = True
                                        Else
                                            Usr.Billing.ScheduledPaying.Remove(CP)
                                        End If
                                End Select
                            End If
                        End If
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Results
    End Function

    ''' <summary>
    ''' Finds the system payment scheduled for service SVC by matching DstGUID, keeps the
    ''' highest-index one and removes any other duplicates from the user's list. Returns Nothing if
    ''' none exist.
    ''' </summary>
    Friend Function CheckServiceFeeExist(Usr As User, SVC As Settings.CustomServiceInfo) As User.BillingInfo.ScheduledPayingInfo
        Dim Result As User.BillingInfo.ScheduledPayingInfo = Nothing
        Try
            SyncLock Usr.Billing.ScheduledPaying
                Dim FirstPay As Boolean = False
                For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                    Dim CP As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                    If Not IsNothing(CP) Then
                        If CP.IsSystemPayment = True Then
                            If CP.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                If CP.DstGUID = SVC.GUID Then
                                    If FirstPay = False Then
                                        Result = CP
                                        FirstPay = True
                                    Else
                                        Usr.Billing.ScheduledPaying.Remove(CP)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Simulates the user's scheduled payments up to EndDate on copies and returns how much must be
    ''' added so the running balance is not negative. For example, Money 10, credit 0 and one tariff
    ''' payment of -15 due before EndDate, whose next date falls after EndDate, ends at -5 and
    ''' returns 5.01.
    ''' </summary>
    Friend Function GetRecomededPayFromDate(Usr As User, EndDate As DateTime) As Decimal
        Try
            Dim MServ As Integer = 0
            Dim NowDate As DateTime = Today
            ' The credit limit counts as available money in the starting balance.
            Dim PreMoney As Decimal = Usr.Billing.Money + Usr.Billing.MyCredit
            ' DstGUIDs of current services that are blocked for lack of money; used to pull their
            ' prepaid fees forward.
            Dim BlockedServices As New List(Of Long)
            For iii As Integer = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim CS As CurServiceInfo = Usr.Billing.CurServices(iii)
                If CS.BlockedWithNoMoney Then
                    BlockedServices.Add(CS.DstGUID)
                End If
            Next
            Dim MySortedPay As New List(Of User.BillingInfo.ScheduledPayingInfo)
            For i As Integer = Usr.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                Dim CP As User.BillingInfo.ScheduledPayingInfo = Usr.Billing.ScheduledPaying(i)
                If Not IsNothing(CP) Then
                    If CP.PaySize <> 0 Then
                        ' Works on clones so that moving dates and amounts during the simulation
                        ' leaves the stored schedule untouched. Entries with a zero PaySize are
                        ' left out.
                        Dim NewPay As User.BillingInfo.ScheduledPayingInfo = CP.Clone
                        If NewPay.IsSystemPayment Then
                            If NewPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                ' The service definition is kept in Tag; it is later used to
                                ' compute the service's next date and to refresh its amount.
                                NewPay.Tag = FindIndexCore.FindServiceIndexFromGUID(NewPay.DstGUID)
                                ' A prepaid service that is already blocked is treated as due
                                ' right now, because it has to be paid before it can resume.
                                If CType(NewPay.Tag, Settings.CustomServiceInfo).PayTime = Settings.PayTimeInfo.PreFee Then
                                    If BlockedServices.IndexOf(NewPay.DstGUID) > -1 Then
                                        NewPay.PayDate = Now
                                    End If
                                End If
                            ElseIf NewPay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                ' The same rule applies to the tariff: prepaid and blocked means
                                ' due now.
                                If Usr.Billing.BlockedWithNoMoney And Usr.Billing.Tarif.PayTime = Settings.PayTimeInfo.PreFee Then
                                    If Usr.Billing.BlockedWithNoMoney Then
                                        NewPay.PayDate = Now
                                    End If
                                End If
                            End If
                        End If
                        MySortedPay.Add(NewPay)
                    End If
                End If
            Next
            Dim iCnt As Integer = 0
            ' NowDate stays fixed, so in practice the loop ends when the earliest payment falls
            ' after EndDate, the list empties or 9999 steps are reached.
            Do While (NowDate - EndDate).TotalDays < 0 And iCnt < 9999
                If MySortedPay.Count = 0 Then Return 0
                Dim MinDatePay As User.BillingInfo.ScheduledPayingInfo = GetLastScheduledPay(MySortedPay)
                If Not IsNothing(MinDatePay) Then
                    ' Each payment due on or before EndDate has its PaySize added to the balance,
                    ' then its copy is moved to its next date.
                    If (EndDate - MinDatePay.PayDate).TotalSeconds >= 0 Then
                        PreMoney += MinDatePay.PaySize
                        If MinDatePay.IsSystemPayment Then
                            If MinDatePay.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                MinDatePay.PayDate = GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, MinDatePay.PayDate)
                                ' Changed marks a copy whose amount must be re-read from the live
                                ' schedule. Looking it up also removes duplicates there.
                                If MinDatePay.Changed Then
                                    If MinDatePay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                        Dim NP As User.BillingInfo.ScheduledPayingInfo = CheckTariffFeeExist(Usr)(0)
                                        MinDatePay.PaySize = NP.PaySize
                                    ElseIf MinDatePay.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                        Dim NP As User.BillingInfo.ScheduledPayingInfo = CheckTariffFeeExist(Usr)(1)
                                        MinDatePay.PaySize = NP.PaySize
                                    End If
                                    MinDatePay.Changed = False
                                End If
                            Else
                                If Not IsNothing(MinDatePay.Tag) Then
                                    MinDatePay.PayDate = GetNextServiceFeeDateFromDate(Usr, MinDatePay.Tag, MinDatePay.PayDate)
                                    If MinDatePay.Changed Then
                                        Dim FND2 As User.BillingInfo.ScheduledPayingInfo = CheckServiceFeeExist(Usr, MinDatePay.Tag)
                                        If Not IsNothing(FND2) Then
                                            MinDatePay.PaySize = FND2.PaySize
                                            MinDatePay.Changed = False
                                        End If
                                    End If
                                Else
                                    ' A service payment whose definition was not found is dropped
                                    ' after being counted once.
                                    MySortedPay.Remove(MinDatePay)
                                End If
                            End If
                        Else
                            ' User-made payments repeat daily or monthly, or are counted once and
                            ' dropped.
                            Select Case MinDatePay.PeriodType
                                Case User.BillingInfo.ScheduledPayingInfo.PeriodTypes.Everyday
                                    MinDatePay.PayDate = MinDatePay.PayDate.AddDays(1)
                                Case User.BillingInfo.ScheduledPayingInfo.PeriodTypes.Everymonth
                                    MinDatePay.PayDate = MinDatePay.PayDate.AddMonths(1)
                                Case User.BillingInfo.ScheduledPayingInfo.PeriodTypes.OneTime
                                    MySortedPay.Remove(MinDatePay)
                            End Select
                        End If
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                iCnt += 1
            Loop
            If PreMoney < 0 Then
                ' The extra 0.01 makes the suggested sum leave the balance slightly above zero.
                Return -PreMoney + 0.01
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Next due moment for a tariff fee. Types not handled below, and exceptions, give tomorrow
    ''' plus FeeDivSecs.
    ''' </summary>
    Friend Function GetNextTariffFeeDateFromDate(Usr As User, MyTariff As Settings.TarifInfo, LastFeeDate As DateTime) As DateTime
        Try
            If LastFeeDate = DateTime.MinValue Then
                LastFeeDate = Now
            End If
            ' Seconds between LastFeeDate and that day's fee moment, which is midnight plus
            ' FeeDivSecs. A negative value means today's fee moment has not yet passed.
            Dim SecToMoneyFee As Integer = CInt((LastFeeDate - LastFeeDate.Date.AddSeconds(Usr.Billing.FeeDivSecs)).TotalSeconds)
            LastFeeDate = LastFeeDate.Date
            Dim AddMDays As Integer = If(SecToMoneyFee < 0, 0, 1)
            Select Case MyTariff.DayOrMonthCost
                Case Settings.TarifInfo.TariffPaymentType.Everyday, Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth
                    ' With FeeDivSecs 3600, a LastFeeDate at 00:30 gives 01:00 the same day, and
                    ' one at 05:00 gives 01:00 the next day.
                    Return LastFeeDate.AddDays(AddMDays).AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.TarifInfo.TariffPaymentType.AtSelectedDay
                    Dim FeeDate As Integer = MyTariff.TarifFeeDate
                    Dim CurrentDayEqualsFeeDay As Boolean = Usr.Billing.FeeDate.Day = FeeDate
                    ' Stays in this month only if the tariff's fee day is still ahead and the
                    ' user's FeeDate is not already on that day; otherwise it moves to next month,
                    ' then clamps and rebuilds the date as in the service version.
                    Dim ChangeFeeMonth = If(LastFeeDate.Day < FeeDate And Not CurrentDayEqualsFeeDay, LastFeeDate, LastFeeDate.AddMonths(1))
                    If FeeDate > DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month) Then
                        FeeDate = DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month)
                    End If
                    Dim NewDate As Date = ChangeFeeMonth.AddDays(-ChangeFeeMonth.Day + 1)
                    NewDate = NewDate.AddDays(FeeDate - 1)
                    Return NewDate.AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.TarifInfo.TariffPaymentType.FromCreationDate
                    Dim FeeDate As Integer = Usr.Billing.CreationDate.Day
                    Dim UsrFeeDate As Date = Usr.Billing.FeeDate
                    Dim CurrentDayEqualsFeeDay As Boolean = UsrFeeDate.Day = FeeDate
                    Dim ChangeFeeMonth = If(LastFeeDate.Day < FeeDate And Not CurrentDayEqualsFeeDay, LastFeeDate, LastFeeDate.AddMonths(1))
                    If FeeDate > DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month) Then
                        FeeDate = DateTime.DaysInMonth(ChangeFeeMonth.Year, ChangeFeeMonth.Month)
                    End If
                    Dim NewDate As Date = ChangeFeeMonth.AddDays(-ChangeFeeMonth.Day + 1)
                    NewDate = NewDate.AddDays(FeeDate - 1)
                    Return NewDate.AddSeconds(Usr.Billing.FeeDivSecs)
                Case Settings.TarifInfo.TariffPaymentType.Everymonth
                    ' FreeLen tariffs repeat every PeriodLen days; others repeat one calendar
                    ' month after the day of LastFeeDate.
                    Return (If(MyTariff.DayOrMonth2 = Settings.TarifInfo.TariffPaymentPerion.FreeLen, LastFeeDate.AddDays(MyTariff.PeriodLen), LastFeeDate.AddMonths(1))).AddSeconds(Usr.Billing.FeeDivSecs)
            End Select
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Today.AddDays(1).AddSeconds(Usr.Billing.FeeDivSecs)
    End Function

    ''' <summary>
    ''' Polls the service connector every millisecond for the waiter with this GUID, for up to
    ''' WaitTime seconds. Returns Nothing on timeout, when the GUID is in RecentlyRemovedWaiters, or
    ''' on error.
    ''' </summary>
    Friend Function GetWaiter(GUID As Long, Optional RemoveAfterRead As Boolean = True, Optional WithDoEvents As Boolean = True, Optional WaitTime As Integer = 40, Optional ByRef NowClosing As Boolean = False) As ServiceConnector.WaiterInfo
        Try
            Dim NowDate As DateTime = Now
            ' The loop runs only while NowClosing is False, and it is cleared here at the start of
            ' each call.
            NowClosing = False
            Do While Not NowClosing
                Thread.Sleep(1)
                If WithDoEvents Then
                    ' Pumps the message loop so a UI thread stays responsive while it waits.
                    Application.DoEvents()
                End If
                If Not IsNothing(SVC_Connector) Then
                    SyncLock SVC_Connector.RecentlyRemovedWaiters
                        ' A GUID listed as recently removed is consumed here, so a later wait on
                        ' the same GUID does not end early.
                        If (SVC_Connector.RecentlyRemovedWaiters.IndexOf(GUID) > -1) Then
                            SVC_Connector.RecentlyRemovedWaiters.Remove(GUID)
                            Return Nothing
                        End If
                    End SyncLock
                    SyncLock SVC_Connector.Waiters
                        For i As Integer = SVC_Connector.Waiters.Count - 1 To 0 Step -1
                            Dim Wait As ServiceConnector.WaiterInfo = SVC_Connector.Waiters(i)
                            If Wait.GUID = GUID Then
                                ' With RemoveAfterRead False, the waiter stays in the list and can
                                ' be read again.
                                If RemoveAfterRead = True Then
                                    SVC_Connector.Waiters.Remove(Wait)
                                End If
                                Return Wait
                            End If
                        Next
                    End SyncLock
                End If
                ' The timeout check uses the start time taken on entry, so the wait is measured
                ' from when the call began.
                If ((Now - NowDate).TotalSeconds >= WaitTime) Then Return Nothing
            Loop
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds MyParams.UsersGUIDs as a snapshot of all users in ascending ShortGUID order. Users
    ''' added later must go through InitNewSearchUser to keep that order.
    ''' </summary>
    Friend Sub InitUsersForSearch()
        Try
            Dim gU As New List(Of User)
            SyncLock UsersArray
                ' Copies the users under the lock so sorting can run without holding UsersArray.
                gU.AddRange(UsersArray)
            End SyncLock
            Dim ToSort(gU.Count - 1) As SortArr
            For i As Integer = 0 To gU.Count - 1
                ToSort(i) = New SortArr
                ToSort(i).id = i
                ToSort(i).val_int3 = gU(i).Autorize.ShortGUID
            Next
            ' Sorts index and key pairs instead of the users themselves. Array.Sort is not stable,
            ' so users with equal ShortGUIDs may come out in any order.
            Array.Sort(ToSort, Function(a As SortArr, b As SortArr) Decimal.Compare(a.val_int3, b.val_int3))
            SyncLock MyParams.UsersGUIDs
                MyParams.UsersGUIDs.Clear()
                For i As Integer = 0 To ToSort.Length - 1
                    MyParams.UsersGUIDs.Add(gU(ToSort(i).id))
                Next
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only when the list is kept sorted, and only if the lookup finds no user with this ShortGUID,
    ''' inserts the user at the position the lookup reports, keeping the list free of repeats.
    ''' </summary>
    Friend Sub InitNewSearchUser(DstUsr As User)
        Try
            If MyParams.SortedUsersGUIDs Then
                Dim MyPosition As Integer = -1
                SyncLock MyParams.UsersGUIDs
                    ' The lookup runs inside the same lock as the insert, so the reported position
                    ' cannot shift before it is used.
                    Dim T As User = FindIndexCore.FastFindUSRindexFromShortGUID(DstUsr.Autorize.ShortGUID, MyPosition, True)
                    If IsNothing(T) Then
                        MyParams.UsersGUIDs.Insert(MyPosition, DstUsr)
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' When the list is sorted and the lookup finds the user, removes the entry just before the
    ''' position the lookup reports.
    ''' </summary>
    Friend Sub DeInitDeletedSearchUser(DstUsr As User)
        Try
            If MyParams.SortedUsersGUIDs Then
                Dim MyPosition As Integer = -1
                SyncLock MyParams.UsersGUIDs
                    Dim T As User = FindIndexCore.FastFindUSRindexFromShortGUID(DstUsr.Autorize.ShortGUID, MyPosition, True)
                    If Not IsNothing(T) Then
                        MyParams.UsersGUIDs.RemoveAt(MyPosition - 1)
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

End Module
