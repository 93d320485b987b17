' Builds the SQL that mirrors one subscriber's state into the MySQL `stat` table and collects it
' in SQL_A. MakeUserString first normalizes the mobile number in place, then gathers billing,
' traffic, service, payment-gateway and personal data into two long "||"-delimited strings. The
' field positions in those strings are the contract with whatever reads the columns. The first
' string goes to `otherinfo` and the second to `pinfo`, and both are passed through EscapeString
' before being spliced into statement text. Hash codes kept in Usr.ActiveState decide whether a
' full upsert, a short UPDATE of the fast-changing columns, or nothing is queued, so repeated
' calls for an unchanged user add no statements.
Imports System.Math
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml.XPath
Imports MySqlConnector
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Renci.SshNet
Imports DateAndTime = Microsoft.VisualBasic.DateAndTime
Imports System.Web.HttpUtility
Imports System.Net.Http.HttpMethod
Imports System.ServiceModel
Imports Newtonsoft.Json.Serialization
Imports Renci
Imports System.Runtime.InteropServices

Namespace ZentaLia
Partial Class NewWeb
    <STAThread()>
    Public Sub MakeUserString(Usr As User, ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)
        Try
            ' Removed users get no refresh at all, and the stored hashes in ActiveState keep their
            ' previous values.
            If Usr.Billing.IsRemoved Then Exit Sub
            ' Once ExitInitialized is set the method returns before touching the user, so nothing
            ' is queued.
            If ExitInitialized Then Exit Sub
            ' The normalized number is written back into Usr.PersonalInfo. The prefix rules below
            ' therefore act on PrepareMobTel's output, and every change outlives this call.
            Usr.PersonalInfo.MobileTel = PrepareMobTel(Usr.PersonalInfo.MobileTel)

            ' Prefix stripping runs before prefix adding, so one prefix can be swapped for
            ' another. With RemovePrefix "0" and AddPrefix "38", "0501234567" becomes "501234567"
            ' here and "38501234567" in the next block.
            If MyParams.SMS_Tel_RemovePrefix.Length > 0 Then
                Usr.PersonalInfo.MobileTel = Usr.PersonalInfo.MobileTel.Trim
                If Usr.PersonalInfo.MobileTel.Length > 0 Then
                    If Usr.PersonalInfo.MobileTel.StartsWith(MyParams.SMS_Tel_RemovePrefix) Then
                        ' Mid is 1-based, so starting at prefix length + 1 keeps everything after
                        ' the prefix.
                        Usr.PersonalInfo.MobileTel = Mid(Usr.PersonalInfo.MobileTel, MyParams.SMS_Tel_RemovePrefix.Length + 1)
                    End If
                End If
            End If
            If MyParams.SMS_Tel_AddPrefix.Length > 0 Then
                Usr.PersonalInfo.MobileTel = Usr.PersonalInfo.MobileTel.Trim
                If Usr.PersonalInfo.MobileTel.Length > 0 Then
                    ' The StartsWith check keeps repeated calls from stacking the prefix. An empty
                    ' number stays empty because of the length test above.
                    If Not Usr.PersonalInfo.MobileTel.StartsWith(MyParams.SMS_Tel_AddPrefix) Then
                        Usr.PersonalInfo.MobileTel = MyParams.SMS_Tel_AddPrefix & Usr.PersonalInfo.MobileTel
                    End If
                End If
            End If


            ' Called before any state is read, so whatever it updates on Usr for the current
            ' moment is what the strings below report.
            ProcessStopDate(Usr, Now)

            ' GetTurboAndPromisePay returns a positional array. This first call, with False as the
            ' second argument, supplies the turbo/promise flags written to the `stat` columns, the
            ' prices and times in the first info string, IsVIP, WebSiteAutorize (stored as
            ' can_reserving) and, at element 15, a flag written near the friendly-access fields.
            Dim PromiseTime = GetTurboAndPromisePay(Usr, False, False, False)
            Dim TurboIsEnabled As Boolean = PromiseTime(0)

            Dim PromisePayIsEnabled As Boolean = PromiseTime(1)
            Dim TurboPromiseIsAllowed As Boolean = PromiseTime(2)
            Dim PromiseIsAllowed As Boolean = PromiseTime(3)
            Dim PromiseLen As Integer = PromiseTime(4)
            Dim IsVIP As Boolean = PromiseTime(5)
            ' Element 6 becomes a Date only when IsDate accepts it; anything else becomes
            ' Date.MinValue instead of making CDate throw.
            Dim PromiseWorkTo As Date = CDate(If(IsDate(PromiseTime(6)), PromiseTime(6), CObj(Date.MinValue)))
            Dim TurboPrice As String = PromiseTime(8)
            Dim TurboTime As String = PromiseTime(9)
            Dim PromisePrice As String = PromiseTime(10)
            Dim PromiseTime2 As String = PromiseTime(11)
            Dim WebSiteAutorize As Boolean = CBool(PromiseTime(12))

            ' Second call with True as the second argument. Its elements 2, 3 and 12 feed the
            ' three flags written after SmotreshkaPass.
            Dim PromiseTime1 = GetTurboAndPromisePay(Usr, True, False, False)
            Dim TurboIsEnabled1 As Boolean = PromiseTime1(0)

            Dim PromisePayIsEnabled1 As Boolean = PromiseTime1(1)
            Dim TurboPromiseIsAllowed1 As Boolean = PromiseTime1(2)
            Dim PromiseIsAllowed1 As Boolean = PromiseTime1(3)
            Dim PromiseLen1 As Integer = PromiseTime1(4)
            Dim IsVIP1 As Boolean = PromiseTime1(5)
            Dim PromiseWorkTo1 As Date = CDate(If(IsDate(PromiseTime1(6)), PromiseTime1(6), CObj(Date.MinValue)))
            Dim TurboPrice1 As String = PromiseTime1(8)
            Dim TurboTime1 As String = PromiseTime1(9)
            Dim PromisePrice1 As String = PromiseTime1(10)
            Dim PromiseTime3 As String = PromiseTime1(11)
            Dim WebSiteAutorize1 As Boolean = CBool(PromiseTime1(12))

            Dim NextTarifName As String = ""
            ' An unknown NextTarif GUID leaves the name empty, and that empty text is what lands
            ' in the `nexttarif` column.
            Dim NextTarifIndex As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(Usr.Billing.NextTarif)
            If Not IsNothing(NextTarifIndex) Then NextTarifName = NextTarifIndex.Name

            Dim NextTarifDateStr As String = "-"
            ' Comparisons bind tighter than And, and And between a Boolean and a Long is bitwise.
            ' The parenthesized part therefore yields the minute count when the date is within
            ' 9999 days, and 0 otherwise. The whole test means "within 9999 days and more than 3
            ' minutes ahead". A change date 2 minutes away, in the past, or far off leaves "-".
            If (Math.Abs((Usr.Billing.NextTarifChangeDate - Now).TotalDays) < 9999 And CLng((Usr.Billing.NextTarifChangeDate - Now).TotalMinutes)) > 3 Then
                ' The implicit Date-to-String conversion uses the current culture's format.
                NextTarifDateStr = Usr.Billing.NextTarifChangeDate
            End If
            Dim TempCurServicesList As New StringBuilder

            For Each CurServ In Usr.Billing.CurServices
                Dim CurNextFeeDate As String = ""
                ' Both candidate dates start at Date.MinValue, which the comparison further down
                ' treats as not found.
                Dim NextServiceFeeDate As Date = Date.MinValue
                Dim NextTariffFeeDate As Date = Date.MinValue
                Dim ServiceDst As Settings.CustomServiceInfo = CurServ.DstService
                Dim ServiceDstID As Long = 0
                If Not IsNothing(ServiceDst) Then
                    ' GetoutAfterPeriod is used as a day count. A zero or negative value gives the
                    ' service no date of its own.
                    If ServiceDst.GetoutAfterPeriod > 0 Then
                        Dim ServicePeriodInDays As Single = CLng((Now - CurServ.StartDate).TotalDays) \ ServiceDst.GetoutAfterPeriod
                        ' Computes the days remaining in the service's current period. A 30-day
                        ' period with the last fee 10 days ago gives 20, so the next date is
                        ' LastFeeDate + 30. An overdue period gives no date.
                        ServicePeriodInDays = ServiceDst.GetoutAfterPeriod - (Now - CurServ.LastFeeDate).TotalDays
                        If ServicePeriodInDays > 0 Then
                            Try
                                ' Periods above 9999 days are skipped so that AddDays cannot run
                                ' past Date.MaxValue. The Try still logs if the addition fails.
                                If ServiceDst.GetoutAfterPeriod <= 9999 Then
                                    NextServiceFeeDate = CDate(CurServ.LastFeeDate).AddDays(ServiceDst.GetoutAfterPeriod)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex, "", False, False, False)
                            End Try
                        End If
                    End If
                    ' Only services with DisableAfterPeriod and PlanedState equal to "False" get a
                    ' fee date from BG_Fee. BG_Fee receives new lists filled from the user's
                    ' negative- and positive-balance day records.
                    If ServiceDst.DisableAfterPeriod And CurServ.PlanedState = "False" Then
                        Dim DaysInLastMonthWithNegativeBallance As New List(Of DateTime)
                        Dim DaysInLastMonthWithPositiveBallance As New List(Of DateTime)
                        DaysInLastMonthWithNegativeBallance.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                        DaysInLastMonthWithPositiveBallance.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                        NextTariffFeeDate = BG_Fee.GetNextServiceFeeDateFromDate(Usr, ServiceDst, CurServ.LastFeeDate,
                                                                                 DaysInLastMonthWithNegativeBallance,
                                                                                 DaysInLastMonthWithPositiveBallance,
                                                                                 False, Nothing)
                    End If
                    ' RootService goes into the entry; services without a DstService keep 0.
                    ServiceDstID = ServiceDst.RootService
                End If
                ' For a Date, Nothing is Date.MinValue, so this asks whether neither date was
                ' found. In that case the entry carries "0".
                If NextServiceFeeDate = Nothing And NextTariffFeeDate = Nothing Then
                    CurNextFeeDate = 0
                Else
                    ' Otherwise the later of the two dates wins, formatted as dd.MM.yyyy HH:mm,
                    ' and equal dates take the tariff date. With only one date found, the other is
                    ' MinValue and loses.
                    If (NextServiceFeeDate - NextTariffFeeDate).TotalSeconds > 0 Then
                        CurNextFeeDate = NextServiceFeeDate.ToString("dd.MM.yyyy HH:mm")
                    Else
                        CurNextFeeDate = NextTariffFeeDate.ToString("dd.MM.yyyy HH:mm")
                    End If
                End If
                ' An empty planned state is replaced with "0" on the service object itself, so the
                ' stored value changes, not just the text.
                If CurServ.PlanedState.Length = 0 Then CurServ.PlanedState = 0
                TempCurServicesList.Append(CurServ.DstGUID.ToString & "|" & CurNextFeeDate & "|" & If(CurServ.PlanedState.Length = 0, " ", CurServ.PlanedState) & "|" & ServiceDstID & "|" & CInt(CurServ.PersonalFeeAlgoritm) & "|" & Math.Round(CurServ.PersonalFee, 2) & "/*")
            Next
            Dim BalanceString As New StringBuilder
            Dim PaySizeString As New StringBuilder
            Dim TraffCommentString As New StringBuilder
            Dim TraffCallerIDString As New StringBuilder
            Dim IPisWhiteString As New StringBuilder

            '-----Получение строки MAC / Real IP / PPP IP адресов
            Dim i As Integer
            Dim MacStr As New StringBuilder
            Dim RealIPstr As New StringBuilder
            Dim PPP_IP_str As New StringBuilder
            Dim GUIDstr As New StringBuilder
            ' RealIPstr starts with a separator, so the `usrip` text keeps a leading ";" once
            ' entries exist. With no IP_MAC entries, the trim below reduces it to empty.
            RealIPstr.Append(";")

            ' All these lists are built in step over Usr.Autorize.IP_MAC, so position n in each
            ' list refers to the same device entry.
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                RealIPstr.Append(Usr.Autorize.IP_MAC(i).RealIP & ";")
                ' PPP addresses are reported only while the user is connected. Otherwise each slot
                ' is empty, but its separator keeps positions aligned.
                PPP_IP_str.Append((If(Usr.Billing.Connected, Usr.Autorize.IP_MAC(i).PPP_IP, "")) & ";")
                MacStr.Append(Usr.Autorize.IP_MAC(i).MAC & ";")
                ' Despite their names, BalanceString and PaySizeString hold logins and passwords.
                ' Entry 0 uses the account's main credentials, and later entries use their
                ' AdditionalCrendential.
                BalanceString.Append((If(i = 0, Usr.Autorize.Login, Usr.Autorize.IP_MAC(i).AdditionalCrendential.Login)) & ";")
                PaySizeString.Append((If(i = 0, Usr.Autorize.Pass, Usr.Autorize.IP_MAC(i).AdditionalCrendential.Pass)) & ";")
                ' Semicolons inside comments and caller IDs become colons so they cannot split the
                ' list.
                TraffCommentString.Append(Usr.Autorize.IP_MAC(i).Comment.Replace(";", ":") & ";")
                TraffCallerIDString.Append(Usr.Autorize.IP_MAC(i).CallerID.Replace(";", ":") & ";")
                IPisWhiteString.Append(Int(Usr.Autorize.IP_MAC(i).IsWhiteIP) & ";")
                GUIDstr.Append(Usr.Autorize.IP_MAC(i).GUID & ";")
            Next
            ' PromiseDaysMinus is ActiveState.DaysToStop3. It is written as a field and also
            ' drives the stop-date derivation further down.
            Dim PromiseDaysMinus As Integer = 0
            PromiseDaysMinus = Usr.ActiveState.DaysToStop3
            ' Only the MAC, real-IP and PPP lists lose their trailing separator; two MACs give
            ' "A;B". The login, password, comment, caller-ID, white-IP and GUID lists keep theirs.
            If MacStr.Length > 0 Then MacStr.Length -= 1
            If RealIPstr.Length > 0 Then RealIPstr.Length -= 1
            If PPP_IP_str.Length > 0 Then PPP_IP_str.Length -= 1

            ' First info string: fields joined by "||" in a fixed order. Readers find values by
            ' position, so adding, removing or reordering any Append shifts every later field.
            Dim PinfoStr As New StringBuilder
            PinfoStr.Append(Usr.PersonalInfo.Contract)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Passport)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Address)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.MobileTel)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Mail)
            PinfoStr.Append("||")
            ' The authorization type text is "HotSpot", the dial-in profile name, or "IP + MAC".
            ' It is written twice below and later mapped to a display name.
            Dim AutorizeTypeStr As String = If(Usr.Autorize.HotSpot, "HotSpot", If(Usr.Autorize.DialIn, Usr.Autorize.DialInName, "IP + MAC"))
            PinfoStr.Append(AutorizeTypeStr)
            PinfoStr.Append("||")
            PinfoStr.Append(MacStr.ToString)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.ActiveState.WebAutorized)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Autorize.Client)
            PinfoStr.Append("||")
            ' Pipes in the comment become "l" so user text cannot create an extra "||" break.
            ' Comments2, Comments3 and Comments4 get the same treatment.
            PinfoStr.Append(Usr.PersonalInfo.Comments.Replace("|", "l"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.AutoPromisePay.ToString.ToLower)
            PinfoStr.Append("||")
            PinfoStr.Append(TurboPrice)
            PinfoStr.Append("||")
            ' Appending the StringBuilder writes its current text. The same builder is cleared
            ' later and reused for the unavailable-services list.
            PinfoStr.Append(TempCurServicesList)
            PinfoStr.Append("||")
            PinfoStr.Append(TurboTime)
            PinfoStr.Append("||")
            PinfoStr.Append(PromisePrice)
            PinfoStr.Append("||")
            Dim User_Index = Usr.Ind
            PinfoStr.Append(CStr(User_Index))
            PinfoStr.Append("||")
            ' Credit is written negated and rounded half away from zero, so a credit of 100
            ' appears as -100.
            PinfoStr.Append(CStr(-Math.Round(Usr.Billing.MyCredit, 2, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")
            PinfoStr.Append(CStr(Usr.MonthTrafLimits.CurMonthStart))
            PinfoStr.Append("||")
            ' Traffic counters are divided by Kbit_Size squared and rounded to whole units before
            ' grouping.
            Dim CurTrafStr As String = Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            ' Digit grouping: a space is inserted at i, then i -= 2 plus Step -1 moves three
            ' places left. "1234567" becomes "1234 567" at i=4, then "1 234 567" at i=1. Strings
            ' of three digits or fewer never enter the loop.
            For i = CurTrafStr.Length - 3 To 1 Step -1
                CurTrafStr = CurTrafStr.Insert(i, " ")
                i -= 2
            Next
            Dim CurTrafOutStr As String = Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            For i = CurTrafOutStr.Length - 3 To 1 Step -1
                CurTrafOutStr = CurTrafOutStr.Insert(i, " ")
                i -= 2
            Next
            ' Incoming and outgoing totals share one field as "in / out", followed by the
            ' Strings_WEB unit label.
            PinfoStr.Append((CurTrafStr & " / " & CurTrafOutStr) & " " & Strings_WEB(540))
            PinfoStr.Append("||")
            ' Date2 is written here as its raw text; a parsed yyyy-MM-dd form follows further
            ' down.
            PinfoStr.Append(Usr.Autorize.Date2)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.PersonalFee)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.Connected)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.ActiveState.TIClientGUID)
            PinfoStr.Append("||")
            PinfoStr.Append(AutorizeTypeStr)
            PinfoStr.Append("||")
            ' Day count of the current calendar month, used when the tariff price is divided by
            ' days.
            Dim MothDays As Integer = System.DateTime.DaysInMonth(Today.Year, Today.Month)
            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                ' Divided tariffs show a per-day price: PortPay 300 in a 30-day month gives 10.
                ' Other payment types write PortPay itself, rounded to two places.
                PinfoStr.Append((Math.Round(CType(Usr.Billing.Tarif.PortPay / MothDays, Single), 2, MidpointRounding.AwayFromZero)))
            Else
                PinfoStr.Append((Math.Round(CType(Usr.Billing.Tarif.PortPay, Single), 2, MidpointRounding.AwayFromZero)))
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Comments2.Replace("|", "l"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Comments3.Replace("|", "l"))
            PinfoStr.Append("||")
            ' The credit and fee algorithms go out as their enum numbers.
            PinfoStr.Append(CInt(Usr.Billing.PersonalCreditAlgoritm))
            PinfoStr.Append("||")
            PinfoStr.Append(CInt(Usr.Billing.PersonalFeeAlgoritm))
            PinfoStr.Append("||")
            Dim DelayedSumm As Single = 0
            Dim DelayedPayIndex As Settings.DelayedFeeInfo = Nothing
            Dim PaidAtThisMoney As Boolean = False

            ' DelayedPayIndex is set only when a promised pay is active and its GUID resolves;
            ' otherwise it stays Nothing. Later, that choice decides both the stop-date adjustment
            ' and the promised-pay line in the services HTML.
            If IsPromisedPay(Usr, 0, False, False) Then
                DelayedPayIndex = FindIndexCore.FindDelayedPayFromGUID(Usr.Billing.DelayedFeeGUID)
                If Not IsNothing(DelayedPayIndex) Then
                    ' The delayed fee cost is added only for delayed pays with FastReturn_NoFee
                    ' set.
                    DelayedSumm = If(DelayedPayIndex.FastReturn_NoFee, DelayedPayIndex.DelayedFeeCost, 0)
                End If
            End If

            ' The field is the previous delayed pay size plus that cost, rounded to two places.
            PinfoStr.Append(Math.Round(Usr.Billing.DelayedPayPrevSize + DelayedSumm, 2, MidpointRounding.AwayFromZero))
            Dim ShowMinLimits As Boolean = False
            If Not Usr.Billing.Tarif.HideTrafficLimits Then
                ' The minimum-limit flag is raised when any of the four month/day Rx/Tx minimum
                ' limits is set, unless the tariff hides traffic limits.
                If Usr.MonthTrafLimits.MinimumLimitRx Or Usr.MonthTrafLimits.MinimumLimitTx Or Usr.DayTrafLimits.MinimumLimitRx Or Usr.DayTrafLimits.MinimumLimitTx Then ShowMinLimits = True
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Int(ShowMinLimits))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(PromiseDaysMinus))
            PinfoStr.Append("||")
            Dim GroupLiqpayGUID As Long = 0
            ' Only a named group contributes its LinkedLiqpay GUID. The GUID is written only if
            ' FindLiqpayFromGUID returns an index above -1; otherwise the field is "-1".
            If Usr.Billing.Group.Name.Length > 0 Then GroupLiqpayGUID = Usr.Billing.Group.LinkedLiqpay
            Dim LiqPayIndex = FindIndexCore.FindLiqpayFromGUID(GroupLiqpayGUID)
            PinfoStr.Append(If(LiqPayIndex > -1, GroupLiqpayGUID, "-1"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Comments4.Replace("|", "l"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.PersonalCredit)
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.StatusON))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Skype)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Autorize.InterfaseName)
            PinfoStr.Append("||")
            Dim CurDayTraffStr As String = Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            For i = CurDayTraffStr.Length - 3 To 1 Step -1
                CurDayTraffStr = CurDayTraffStr.Insert(i, " ")
                i -= 2
            Next
            Dim CurDayTraffOutStr As String = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            For i = CurDayTraffOutStr.Length - 3 To 1 Step -1
                CurDayTraffOutStr = CurDayTraffOutStr.Insert(i, " ")
                i -= 2
            Next
            PinfoStr.Append((CurDayTraffStr & " / " & CurDayTraffOutStr) & " " & Strings_WEB(540))

            PinfoStr.Append("||")


            Dim TotalTrafStr As String = Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            For i = TotalTrafStr.Length - 3 To 1 Step -1
                TotalTrafStr = TotalTrafStr.Insert(i, " ")
                i -= 2
            Next
            Dim TotalTrafOutStr As String = Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
            For i = TotalTrafOutStr.Length - 3 To 1 Step -1
                TotalTrafOutStr = TotalTrafOutStr.Insert(i, " ")
                i -= 2
            Next
            PinfoStr.Append((TotalTrafStr & " / " & TotalTrafOutStr) & " " & Strings_WEB(540))

            PinfoStr.Append("||")


            ' The user's own day and month maxima are the starting values.
            Dim MaxDayTModerated As Double = CDbl(Usr.DayTrafLimits.MaxDayTraffic)
            Dim MaxMonthTModerated As Double = CDbl(Usr.MonthTrafLimits.MaxMonthTraffic)

            If Not Usr.Billing.UsePersonalSpeed And Usr.Billing.Tarif.Name.Length > 0 Then
                ' Unless the user has personal speed settings and the tariff has a name, the
                ' maxima come from the tariff plus the bonus traffic divided by Kbit_Size squared.
                ' Either failing condition keeps the user's own limits.
                MaxDayTModerated = CDbl(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic) + Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)
                MaxMonthTModerated = CDbl(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic) + Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)
            End If
            PinfoStr.Append(Math.Round(MaxDayTModerated, 2, MidpointRounding.AwayFromZero) & " " & Strings_WEB(540))

            PinfoStr.Append("||")
            PinfoStr.Append(Math.Round(MaxMonthTModerated, 2, MidpointRounding.AwayFromZero) & " " & Strings_WEB(540))
            PinfoStr.Append("||")
            Dim USRdate1 As String = ""
            Dim USRdate2 As String = ""
            Dim USRdate1DataTime As Date = Date.MinValue
            Dim USRdate2DataTime As Date = Date.MaxValue
            ' Date1 and Date2 are accepted only when longer than seven characters and parseable.
            ' Otherwise the text fields stay empty, and the Date values keep MinValue and
            ' MaxValue, which then reach the Unix-time fields below.
            If Usr.Autorize.Date1.Length > 7 Then
                If IsDate(Usr.Autorize.Date1) Then
                    USRdate1DataTime = Usr.Autorize.Date1
                    USRdate1 = USRdate1DataTime.ToString("yyyy-MM-dd")
                End If
            End If
            If Usr.Autorize.Date2.Length > 7 Then
                If IsDate(Usr.Autorize.Date2) Then
                    USRdate2DataTime = Usr.Autorize.Date2
                    ' Any year whose text contains "999", such as 1999, 2999 or 9999, is replaced
                    ' by Date.MaxValue, so it prints as 9999-12-31.
                    If USRdate2DataTime.Year.ToString.Contains(999) Then USRdate2DataTime = Date.MaxValue
                    USRdate2 = USRdate2DataTime.ToString("yyyy-MM-dd")
                End If
            End If
            PinfoStr.Append(USRdate1)
            PinfoStr.Append("||")
            PinfoStr.Append(USRdate2)

            PinfoStr.Append("||")

            ' The payment type decides two fields: the fee itself and a Strings_WEB text formatted
            ' with amount and currency. The last branch leaves the second field empty, so the
            ' field count is the same for every tariff.
            If Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                Dim FeeSumm1 As Single = 0
                ' The fee is the sum of the two parts GetPersonalFeeSize returns, evaluated at Now
                ' and passed through TrimDigit with 2.
                Dim FeeSumm2 = GetPersonalFeeSize(Usr, Nothing, Now, False)
                FeeSumm1 = TrimDigit(FeeSumm2(0) + FeeSumm2(1), 2)
                PinfoStr.Append(Math.Round(FeeSumm1, 2, MidpointRounding.AwayFromZero))
                PinfoStr.Append("||")
                FeeSumm2 = GetPersonalFeeSize(Usr, Nothing, Now, False)
                FeeSumm1 = TrimDigit(FeeSumm2(0) + FeeSumm2(1), 2)
                PinfoStr.Append(String.Format(Strings_WEB(1150), FeeSumm1 & " " & MyParams.CurrencyName))
            ElseIf Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Then

                Dim MonthFee As Single = 0
                Dim FeeSumm2 = GetPersonalFeeSize(Usr, Nothing, Nothing, False)
                ' For everyday tariffs the first field is per day, and the text field scales it to
                ' the month: 3.50 per day in a 31-day month gives 108.5.
                MonthFee = FeeSumm2(0) + FeeSumm2(1)
                PinfoStr.Append(Math.Round(TrimDigit(MonthFee, 2), 2, MidpointRounding.AwayFromZero))
                PinfoStr.Append("||")
                MonthFee = TrimDigit(MonthFee * DateTime.DaysInMonth(Today.Year, Today.Month), 2)
                PinfoStr.Append(String.Format(Strings_WEB(1150), MonthFee & " " & MyParams.CurrencyName))
            Else
                Dim FeeSumm1 As Single = 0
                Dim FeeSumm2 = GetPersonalFeeSize(Usr, Nothing, Nothing, False)
                FeeSumm1 = TrimDigit(FeeSumm2(0) + FeeSumm2(1), 2)
                PinfoStr.Append(Math.Round(FeeSumm1, 2, MidpointRounding.AwayFromZero))
                PinfoStr.Append("||")
            End If

            PinfoStr.Append("||")
            ' Unix timestamps follow for last activity, last cash add, creation date and the two
            ' parsed authorization dates.
            PinfoStr.Append(Core_Base.DateToUNIXtime(Usr.ActiveState.LastActiveTime))
            PinfoStr.Append("||")
            PinfoStr.Append(Core_Base.DateToUNIXtime(Usr.Billing.LastCashAdd))
            PinfoStr.Append("||")
            PinfoStr.Append(Core_Base.DateToUNIXtime(Usr.Billing.CreationDate))
            PinfoStr.Append("||")
            PinfoStr.Append(Core_Base.DateToUNIXtime(USRdate1DataTime))
            PinfoStr.Append("||")
            PinfoStr.Append(Core_Base.DateToUNIXtime(USRdate2DataTime))
            PinfoStr.Append("||")
            ' Plain rounded traffic numbers, without grouping or unit, sit alongside the formatted
            ' text fields above.
            PinfoStr.Append(CStr(Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")
            PinfoStr.Append(CStr(Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")
            PinfoStr.Append(CStr(Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")
            PinfoStr.Append(CStr(Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")
            ' With BlockIfNoMoneyToPay, a day's cost and the port price are subtracted from the
            ' credit: credit 50, DayCost 5 and PortPay 300 give -255. Without it, the figure is
            ' the credit alone.
            Dim RecomededPay As Single = Usr.Billing.MyCredit
            If Usr.Billing.Tarif.BlockIfNoMoneyToPay Then RecomededPay = -Usr.Billing.Tarif.DayCost - Usr.Billing.Tarif.PortPay + Usr.Billing.MyCredit

            PinfoStr.Append(CStr(Math.Round(RecomededPay, 2, MidpointRounding.AwayFromZero)))
            PinfoStr.Append("||")

            ' Next tariff fee date from now. It is reused for the recommended-pay window, the
            ' scheduled-pay totals, the stop-date flag and a text field.
            Dim NextTarifDate As Date = BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now)
            Dim NextCashSumm As Single = GetNextCash(Usr)
            ' Replace turns a decimal comma from the current culture into a point for this field.
            PinfoStr.Append(Math.Round(NextCashSumm, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            PinfoStr.Append("||")
            PinfoStr.Append(Core_Base.DateToUNIXtime(Usr.Billing.CreationDate))
            PinfoStr.Append("||")
            Dim NextCashSumm3 As Single = GetNextCash3(Usr)
            PinfoStr.Append(NextCashSumm3)

            '-----------------InternetEnabled-------------------
            PinfoStr.Append("||")
            ' The Enabled flag of the authorization follows, then the credit rounded but not
            ' negated.
            PinfoStr.Append(Int(Usr.Autorize.Enabled))
            PinfoStr.Append("||")
            PinfoStr.Append(Math.Round(Usr.Billing.MyCredit, 2, MidpointRounding.AwayFromZero))

            PinfoStr.Append("||")
            Dim StrRxLim As String
            ' Daily limit text uses the tariff limit plus bonus when the tariff has one and does
            ' not hide limits. Failing that, it uses the user's own limit plus bonus, and
            ' otherwise it is empty. A hidden tariff limit therefore still lets a positive
            ' personal limit through.
            If Math.Round(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic, 0, MidpointRounding.AwayFromZero) > 0 And Not Usr.Billing.Tarif.HideTrafficLimits Then
                StrRxLim = Math.Round(CDbl(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic) + Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
                For i = StrRxLim.Length - 3 To 1 Step -1
                    StrRxLim = StrRxLim.Insert(i, " ")
                    i -= 2
                Next
                PinfoStr.Append(StrRxLim & " " & Strings_WEB(540))
            ElseIf Math.Round(Usr.DayTrafLimits.MaxDayTraffic, 0, MidpointRounding.AwayFromZero) > 0 Then
                StrRxLim = Math.Round(CDbl(Usr.DayTrafLimits.MaxDayTraffic) + Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
                For i = StrRxLim.Length - 3 To 1 Step -1
                    StrRxLim = StrRxLim.Insert(i, " ")
                    i -= 2
                Next
                PinfoStr.Append(StrRxLim & " " & Strings_WEB(540))
            Else
                PinfoStr.Append("")
            End If

            PinfoStr.Append("||")
            ' The monthly limit text follows the same rule, using the month limits and month
            ' bonus.
            If Math.Round(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic, 0, MidpointRounding.AwayFromZero) > 0 And Not Usr.Billing.Tarif.HideTrafficLimits Then
                StrRxLim = Math.Round(CDbl(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic) + Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
                For i = StrRxLim.Length - 3 To 1 Step -1
                    StrRxLim = StrRxLim.Insert(i, " ")
                    i -= 2
                Next
                PinfoStr.Append(StrRxLim & " " & Strings_WEB(540))
            ElseIf Math.Round(Usr.MonthTrafLimits.MaxMonthTraffic, 0, MidpointRounding.AwayFromZero) > 0 Then
                StrRxLim = Math.Round(CDbl(Usr.MonthTrafLimits.MaxMonthTraffic) + Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero)
                For i = StrRxLim.Length - 3 To 1 Step -1
                    StrRxLim = StrRxLim.Insert(i, " ")
                    i -= 2
                Next
                PinfoStr.Append(StrRxLim & " " & Strings_WEB(540))
            Else
                PinfoStr.Append("")
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Autorize.DialIn))
            PinfoStr.Append("||")
            ' Amount from GetRecomededPayFromDate up to the next tariff fee date, written with a
            ' point decimal.
            Dim PersonalPay As Single = GetRecomededPayFromDate(Usr, BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now), True, True, False, False, False, False, False)
            PinfoStr.Append(Math.Round(PersonalPay, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            PinfoStr.Append("||")

            Dim OTVenabled As Boolean = False
            Dim ServicesSumm As Single = 0
            ' Sums personal fees of connected services that have a DstService, and records whether
            ' any of them is of type OmegaTV.
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim CurSI = Usr.Billing.CurServices(i)
                Dim ServDST = CurSI.DstService
                If Not IsNothing(ServDST) Then
                    ServicesSumm += GetPersonalServiceFeeSize(Usr, ServDST, CurSI, Nothing)
                    If CurSI.DstService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.OmegaTV Then OTVenabled = True
                End If
            Next
            PinfoStr.Append(Math.Round(ServicesSumm, 2, MidpointRounding.AwayFromZero))
            PinfoStr.Append("||")
            Dim Linked2TikIP As String = ""
            Dim ConnectParam2 As Settings.Connection = Nothing
            Dim SelectedConnectIndex As Integer = -1
            ' The loop walks down from the last connection and overwrites on every match, so the
            ' lowest-index linked connection ends up selected. With no match, the IP stays empty,
            ' ConnectParam2 stays Nothing and the index stays -1.
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If Usr.Billing.LinkedToTik2(i, False) Then
                    Linked2TikIP = MyParams.ConnectParams(i).HotSpotIP
                    ConnectParam2 = MyParams.ConnectParams(i)
                    SelectedConnectIndex = i
                End If
            Next
            PinfoStr.Append(Linked2TikIP)
            PinfoStr.Append("||")
            '--------------------Отложенка-------------
            Dim DelayedFeeLenInfo As Integer = 0
            Dim DelayedFeeCost As Single = 0
            Dim DelayedFeeAddMoney As Single = 0
            Dim OnlyOneInMonth As Integer = 0
            Dim PayLargerThan As Integer = 0
            Dim FastReturn_NoFee As Integer = 0
            Dim FastReturn_NoFee_Size As Integer = 0
            With Usr.Billing.Tarif.DelayedFee
                ' DelayedFeeLen2 is added with AddMinutes further down, so dividing by 1440 gives
                ' days. Assigning to Integer rounds, turning 4320 minutes into 3.
                DelayedFeeLenInfo = .DelayedFeeLen2(Usr, Usr.Billing.StatusON, True) / 1440

                DelayedFeeCost = .DelayedFeeCost
                ' With CashFromDays, the offered amount comes from GetAutoPromisePaySum; otherwise
                ' it is the configured DelayedFeeAddMoney. Both are rounded to two places.
                DelayedFeeAddMoney = Math.Round(If(.CashFromDays, GetAutoPromisePaySum(Usr, 0, False, 0, Usr.Billing.BlockedWithNoMoney), .DelayedFeeAddMoney), 2, MidpointRounding.AwayFromZero)
                OnlyOneInMonth = CInt(Int(.DelayedFeeOnlyOneInMonth))
                ' PayLargerThan is always written as 1. FastReturn_NoFee carries the IfPayLarger
                ' setting, and FastReturn_NoFee_Size stays 0 unless FastReturn_NoFee is on.
                PayLargerThan = 1
                FastReturn_NoFee = CInt(Int(.IfPayLarger))
                FastReturn_NoFee_Size = CInt(If(.FastReturn_NoFee, Int(.FastReturn_NoFee_Size), 0))
            End With
            ' The seven delayed-fee values go out in this order: length in days, cost, offered
            ' money, once-a-month flag, PayLargerThan, IfPayLarger value, size.
            PinfoStr.Append(DelayedFeeLenInfo)
            PinfoStr.Append("||")
            PinfoStr.Append(DelayedFeeCost)
            PinfoStr.Append("||")
            PinfoStr.Append(DelayedFeeAddMoney)
            PinfoStr.Append("||")
            PinfoStr.Append(OnlyOneInMonth)
            PinfoStr.Append("||")
            PinfoStr.Append(PayLargerThan)
            PinfoStr.Append("||")
            PinfoStr.Append(FastReturn_NoFee)
            PinfoStr.Append("||")
            PinfoStr.Append(FastReturn_NoFee_Size)
            PinfoStr.Append("||")
            '--------
            Dim RecPay As Single = 0
            Dim MoneyAccObj As Settings.MoneyAccountInfo = Usr.Billing.MoneyAccountObj
            ' Money-account users get the account's recommendation when
            ' FullPayRecomendationOnMoneyAcc is on. Everyone else gets GetRecomendedPay.
            If Not IsNothing(MoneyAccObj) And MyParams.FullPayRecomendationOnMoneyAcc Then
                RecPay = MoneyAccObj.RecomendedPay
            Else
                RecPay = GetRecomendedPay(Usr)
            End If

            ' A zero recommendation is recomputed from scheduled payments due by the next fee
            ' date.
            If RecPay = 0 Then
                Dim DateForCheck As Date = NextTarifDate
                ' The check date is capped: a fee date 20 days away is replaced by today + 7 days
                ' + FeeDivSecs seconds, while one 3 days away is kept.
                If (DateForCheck - Now).TotalDays > 7 Then DateForCheck = Today.AddDays(7).AddSeconds(Usr.Billing.FeeDivSecs)
                Dim ScheduledPayings As Single = 0
                For Each Elem In Usr.Billing.ScheduledPaying
                    If Not IsNothing(Elem) Then
                        ' Payments dated at or before the check date count, whatever their sign.
                        If (Elem.PayDate - DateForCheck).TotalSeconds <= 0 Then
                            ScheduledPayings += Elem.PaySize
                        End If
                    End If
                Next
                ' The balance, plus credit when RocomendedSummWithCredit is set, less 0.01, is
                ' added. A negative total becomes the recommendation. With Money 20, no credit and
                ' one scheduled -50, the total is -50 + 19.99 = -30.01, so RecPay is 30.01. A zero
                ' balance with nothing scheduled gives 0.01.
                ScheduledPayings += Math.Round(Usr.Billing.Money + If(MyParams.RocomendedSummWithCredit, Usr.Billing.MyCredit, 0) - 0.01, 2, MidpointRounding.AwayFromZero)

                If ScheduledPayings < 0 Then
                    RecPay = Math.Round(Math.Abs(ScheduledPayings), 2, MidpointRounding.AwayFromZero)
                End If
            End If

            PinfoStr.Append(RecPay.ToString.Replace(",", "."))
            PinfoStr.Append("||")
            Dim ReservingDate As Date = Date.MinValue
            ' The earliest reservation end is ReservationStart plus MinReservingDays. Without a
            ' reserving, or with a MaxValue start, it stays MinValue and is written in the
            ' culture's default date format.
            If Not IsNothing(Usr.Billing.Reserving) Then
                Try
                    If Usr.Billing.ReservationStart <> Date.MaxValue Then ReservingDate = CDate(Usr.Billing.ReservationStart).AddDays(Usr.Billing.Reserving.MinReservingDays)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
            PinfoStr.Append(ReservingDate)
            PinfoStr.Append("||")
            Dim GroupYandex As Long
            ' The default is the first configured Yandex entry. A named group replaces it with its
            ' LinkedYandex, even when that is 0.
            If MyParams.Yandexes.Count > 0 Then GroupYandex = MyParams.Yandexes(0).GUID
            If Usr.Billing.Group.Name.Length > 0 Then GroupYandex = Usr.Billing.Group.LinkedYandex
            PinfoStr.Append(GroupYandex)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.StartMeAt1St)
            Dim hotspot2 = AutorizeTypeStr
            ' Maps lowercase dial-in profile names to display forms. "HotSpot", "IP + MAC" and any
            ' other name pass through unchanged.
            Select Case AutorizeTypeStr
                Case "any"
                    hotspot2 = "PPP Any"
                Case "async"
                    hotspot2 = "Async"
                Case "l2tp"
                    hotspot2 = "L2TP"
                Case "ovpn"
                    hotspot2 = "OVPN"
                Case "pppoe"
                    hotspot2 = "PPPoE"
                Case "pptp"
                    hotspot2 = "PPTP"
                Case "sstp"
                    hotspot2 = "SSTP"
            End Select
            PinfoStr.Append("||")
            PinfoStr.Append(hotspot2)
            PinfoStr.Append("||")

            ' Flag for whether the next tariff fee date and DaysToStop2 differ by more than one
            ' minute.
            PinfoStr.Append(Int(Math.Abs((NextTarifDate - Usr.ActiveState.DaysToStop2).TotalMinutes) > 1))

            PinfoStr.Append("||")
            ' Balance left after paying the recommended amount, with a point decimal.
            PinfoStr.Append(Math.Round(Usr.Billing.Money - RecPay, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.SmotreshkaLogin)
            PinfoStr.Append("||")
            ' DaysToStop2FromDB1 starts at today and is then derived step by step below.
            Dim DaysToStop2FromDB1 As Date = Today
            Try
                ' Counts of 9999 days or more map to Date.MaxValue. Otherwise the date is today
                ' plus the days, shifted by FeeDivSecs seconds.
                DaysToStop2FromDB1 = If(PromiseDaysMinus >= 9999, Date.MaxValue, Today.AddDays(PromiseDaysMinus).AddSeconds(Usr.Billing.FeeDivSecs))
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            If Usr.Autorize.Date2.Length > 0 Then
                If IsDate(Usr.Autorize.Date2) Then
                    Dim NowTemp As Date = CDate(Usr.Autorize.Date2)

                    ' A valid Date2 earlier than that date takes its place.
                    If DaysToStop2FromDB1 > NowTemp Then DaysToStop2FromDB1 = NowTemp
                End If
            End If

            Try
                If Not IsNothing(DelayedPayIndex) Then
                    ' If the active delayed pay ends earlier and the balance without it cannot
                    ' cover the credit, the delayed pay's end becomes the date. With Money 10,
                    ' previous size 30, no cost and credit 50, the check is -20 <= -50, which
                    ' fails, so nothing changes.
                    If Usr.Billing.DelayedPayPrevStart.AddMinutes(DelayedPayIndex.DelayedFeeLen2(Usr, False, False)) < DaysToStop2FromDB1 Then
                        If Usr.Billing.Money - Usr.Billing.DelayedPayPrevSize + DelayedSumm <= -Usr.Billing.MyCredit Then
                            DaysToStop2FromDB1 = Usr.Billing.DelayedPayPrevStart.AddMinutes(DelayedPayIndex.DelayedFeeLen2(Usr, False, False))

                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' The field holds ActiveState.DaysToStop2 as a Unix time.
            PinfoStr.Append(Core_Base.DateToUNIXtime(Usr.ActiveState.DaysToStop2))

            PinfoStr.Append("||")
            ' The services builder is emptied and reused for client services the user has not
            ' connected, each tagged with a code after "|".
            TempCurServicesList.Length = 0
            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim ServInd As Settings.CustomServiceInfo = MyParams.ClientServices(i)
                '--Добавление недоступных услуг в моем аккаунте
                '--Если услуга подключена, то.....
                For Each CurServ In Usr.Billing.CurServices
                    ' A connected service is skipped entirely by jumping to the label at the end
                    ' of the loop.
                    If CurServ.DstGUID = ServInd.GUID Then GoTo NextClientService
                Next
                '--Если пользователю уже единожды была включена услуга, то ....
                If ServInd.OneStartPerClinet Then
                    ' One-start services that were already activated once are tagged 0, and the
                    ' affordability check is skipped for them.
                    If Usr.Billing.EarlyActivatedServices.IndexOf(ServInd.GUID) > -1 Then
                        TempCurServicesList.Append(ServInd.GUID & "|0/*")
                        Continue For
                    End If
                End If

                If ServInd.PayTime = Settings.PayTimeInfo.PreFee Then
                    Dim DopPay As Single = 0
                    Dim IsFeeable As Boolean = False
                    ' For PreFee services with no positive FeeAfterNpays,
                    ' GetServicePayOnEnableSumm fills DopPay, which is added to the start cost
                    ' below.
                    If ServInd.FeeAfterNpays <= 0 Then GetServicePayOnEnableSumm(ServInd, Usr, DopPay, IsFeeable)
                    ' Balance plus credit not exceeding the start cost tags the service 1, and
                    ' equality counts: Money 40, credit 10 and StartCost 50 give 50 <= 50, so tag
                    ' 1. Services above that threshold get no entry.
                    If Usr.Billing.Money + Usr.Billing.MyCredit <= ServInd.StartCost + DopPay Then
                        TempCurServicesList.Append(ServInd.GUID & "|1/*")
                    Else
                    End If
                Else
                    If Usr.Billing.Money + Usr.Billing.MyCredit <= ServInd.StartCost Then
                        TempCurServicesList.Append(ServInd.GUID & "|1/*")
                    Else
                    End If
                End If
NextClientService:
            Next

            '-----------------------  ДЛЯ ТАРИФОВ БЕЗ ДРУЖЕСКОГО ДОСТУПА.


            If Not Usr.Billing.Tarif.UseFriendlyAccess Then

                ' When the tariff lacks friendly access, every FriendlyAccess client service is
                ' tagged 2, possibly in addition to an earlier tag for the same GUID.
                For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                    Dim ClientService As Settings.CustomServiceInfo = MyParams.ClientServices(i)
                    If ClientService.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                        TempCurServicesList.Append(ClientService.GUID & "|2/*")
                    End If
                Next


            End If

            PinfoStr.Append(TempCurServicesList)
            '----------------------------------------------
            PinfoStr.Append("||")
            If MyParams.NoAccessWithoutPassport Then
                ' With NoAccessWithoutPassport, the flag is 1 when FIO2 is shorter than 5
                ' characters or PassportVidan is shorter than 3. Every other case writes 0.
                If Usr.PersonalInfo.FIO2.Length < 5 Or Usr.PersonalInfo.PassportVidan.Length < 3 Then
                    PinfoStr.Append(1)
                Else
                    PinfoStr.Append(0)
                End If
            Else
                PinfoStr.Append(0)
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Int(IsVIP))
            PinfoStr.Append("||")
            Dim DaysAndMoneySpended As New StringBuilder
            ' Each device gets six traffic figures, divided by Kbit_Size squared to two places:
            ' day in/out, month in/out, total in/out. Devices and values share the ";" separator,
            ' so a reader takes them in groups of six.
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                If i > 0 Then DaysAndMoneySpended.Append(";")
                DaysAndMoneySpended.Append(Math.Round(Usr.Autorize.IP_MAC(i).CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC(i).CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC(i).CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC(i).CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC(i).Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC(i).TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero))
            Next
            ' Commas from decimal formatting are turned into points inside the builder before it
            ' is appended.
            PinfoStr.Append(DaysAndMoneySpended.Replace(",", "."))
            PinfoStr.Append("||")
            DaysAndMoneySpended.Clear()
            DaysAndMoneySpended = Nothing
            Try
                ' Recommended pay plus the configured percentage commission: 100 at 2 gives 102.
                ' Any exception leaves this field empty while the separators still follow.
                Dim OnlinePayComiss As String = RecPay * (1 + MyParams.OnlinePayComm_Privat24 / 100)
                PinfoStr.Append(OnlinePayComiss.Replace(",", "."))
            Catch ex As Exception
            End Try
            PinfoStr.Append("||")
            Dim OnlyOneRecPay As Single = 0
            If Not IsNothing(MoneyAccObj) And MyParams.FullPayRecomendationOnMoneyAcc Then
                OnlyOneRecPay = MoneyAccObj.RecomendedPay
            Else
                ' Otherwise the one-off recommendation is computed up to tomorrow.
                OnlyOneRecPay = GetRecomededPayFromDate(Usr, Now.AddDays(1), False, True, False, False, False, True, False)
                ' For stopped users on tariffs with AfterBlockMonthPaymentNeeded and divided,
                ' everyday or selected-day pricing, the figure is raised to at least
                ' Billing.RecomendedPay.
                If Not Usr.Billing.StatusON And Usr.Billing.Tarif.AfterBlockMonthPaymentNeeded And (Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.DevideByDaysAtMonth Or Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.Everyday Or Usr.Billing.Tarif.DayOrMonthCost = Settings.TarifInfo.TariffPaymentType.AtSelectedDay) Then
                    If OnlyOneRecPay < Usr.Billing.RecomendedPay Then OnlyOneRecPay = Usr.Billing.RecomendedPay
                End If
                Dim BlockTarif As Settings.TarifInfo = FindIndexCore.FindBlockTarifFromUser(Usr)
                If Not IsNothing(BlockTarif) Then
                    ' When the current tariff is the user's block tariff, Billing.RecomendedPay
                    ' replaces the figure outright.
                    If Usr.Billing.Tarif.GUID = BlockTarif.GUID Then
                        OnlyOneRecPay = Usr.Billing.RecomendedPay
                    End If
                End If
            End If

            ' Fee as of now from the two parts of GetPersonalFeeSize, passed through TrimDigit
            ' with 2.
            Dim FeeSumm3 = GetPersonalFeeSize(Usr, Nothing, Now, False)
            Dim FeeSumm4 As Single = TrimDigit(FeeSumm3(0) + FeeSumm3(1), 2)
            PinfoStr.Append(Math.Round(OnlyOneRecPay, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            PinfoStr.Append("||")
            PinfoStr.Append(Math.Round(FeeSumm4, 2, MidpointRounding.AwayFromZero))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.SmotreshkaPass)
            '------------
            PinfoStr.Append("||")
            PinfoStr.Append(Int(TurboPromiseIsAllowed1))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(PromiseIsAllowed1))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(WebSiteAutorize1))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.BlockedWithNoMoney))
            PinfoStr.Append("||")
            PinfoStr.Append(CInt(Usr.Billing.BlockReason))

            'TV SECTION
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.OmegaTVactivationCode)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.OmegaTVUserID)
            PinfoStr.Append("||")
            PinfoStr.Append(Int(OTVenabled))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.UsePersonalSpeed))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.TopRx))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.TopTx))
            PinfoStr.Append("||")
            '--------------Получение кодов доступа к связанной точке ХотСпот 2
            Dim ConnectedHotSpotUserID As String = ""
            ' Hotspot user ID for the connection chosen in the linked-connection loop; empty when
            ' none was linked.
            If Not IsNothing(ConnectParam2) Then ConnectedHotSpotUserID = Usr.ActiveState.GetHotSpotUserID(ConnectParam2.GUID)
            PinfoStr.Append(ConnectedHotSpotUserID)
            PinfoStr.Append("||")
            '--------------Активный Mikrotik2 линкованный аккаунт
            PinfoStr.Append(SelectedConnectIndex)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.TV24hUserID)
            PinfoStr.Append("||")
            Dim UserTarifChangeDate As Date = New Date(1970, 1, 1)
            ' A change time is shown only if its year is at most 2100 and it has not yet passed.
            ' Otherwise the 1970-01-01 default is converted.
            If Usr.Billing.ReservationChangeTime.Year <= 2100 Then
                If (Now - Usr.Billing.ReservationChangeTime).TotalSeconds <= 0 Then UserTarifChangeDate = Usr.Billing.ReservationChangeTime
            End If
            PinfoStr.Append(Core_Base.DateToUNIXtime(UserTarifChangeDate))
            PinfoStr.Append("||")
            ' Previous tariff name, then the names of the current tariff's reserving, turbo and
            ' delayed-fee options, each empty when the option is Nothing.
            PinfoStr.Append(Usr.Billing.PrevTarif.Name)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.OmegaTVplaylistURL)
            PinfoStr.Append("||")
            PinfoStr.Append(If(Not IsNothing(Usr.Billing.Tarif.Reserving), Usr.Billing.Tarif.Reserving.Name, ""))
            PinfoStr.Append("||")
            PinfoStr.Append(If(Not IsNothing(Usr.Billing.Tarif.Turbo), Usr.Billing.Tarif.Turbo.Name, ""))
            PinfoStr.Append("||")
            PinfoStr.Append(If(Not IsNothing(Usr.Billing.Tarif.DelayedFee), Usr.Billing.Tarif.DelayedFee.Name, ""))
            PinfoStr.Append("||")
            PinfoStr.Append(NextTarifDate.ToString.Replace(" 00:00", ""))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.ProstoTV_UserID)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.ProstoTV_UserPassword)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.MegogoLogin)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.MegogoPassword)
            Dim DeviceIndex As Integer = 1
            Dim ProstoTVstringBulder As New StringBuilder
            ' Device numbers run on across playlists and login pairs, so the first login after two
            ' playlists is device 3.
            For Each CurrItem In Usr.Billing.ProstoPlaylist
                ProstoTVstringBulder.Append("<br><table><tr><td style='min-width:130px;'><b>Device №" & DeviceIndex & "<br>PlayList: </b><a href='" & CurrItem.URL & "'>Download</a><br></td> <td><button type='button' name='go2' class='m3red' onclick='Confirm(this,""Реквизиты будут удалены в течении минуты!<br>Перезагрузите страницу!"", true);GetHTTP(""api.php?action=REMOVE_PROSTO_PLAYLIST&value=" & CurrItem.ID & """);setTimeout(""location.href=location.href;"",9999);'>Delete</button></td></tr></table>")
                DeviceIndex += 1
            Next
            For Each CurrItem In Usr.Billing.ProstoUsers
                ProstoTVstringBulder.Append("<br><table><tr><td style='min-width:130px;'><b>Device №" & DeviceIndex & "<br>Login: </b>" & CurrItem.Login & "<br><b>Password: </b>" & CurrItem.Password & "</td> <td><button type='button' name='go2' class='m3red' onclick='Confirm(this,""Реквизиты будут удалены в течении минуты!<br>Перезагрузите страницу!"", true);GetHTTP(""api.php?action=REMOVE_PROSTO_CREDENTIALS&value=" & CurrItem.ID & """);setTimeout(""location.href=location.href;"",9999);'>Delete</button></td></tr></table>")
                DeviceIndex += 1
            Next
            ' The hidden prosto_limit input is 1 once playlists and login pairs together number
            ' five or more, otherwise 0.
            If Usr.Billing.ProstoPlaylist.Count + Usr.Billing.ProstoUsers.Count >= 5 Then
                ProstoTVstringBulder.Append("<input type=""hidden"" name=""prosto_limit"" value=""1"" />")
            Else
                ProstoTVstringBulder.Append("<input type=""hidden"" name=""prosto_limit"" value=""0"" />")
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(ProstoTVstringBulder)
            ProstoTVstringBulder.Clear()
            PinfoStr.Append("||")
            Dim GroupPayment As Long = 0
            ' Each linked gateway GUID is written only when FindPaymentByGUID finds it. A missing
            ' link (0) or an unknown GUID writes "-1", and the same pattern repeats for each
            ' provider below.
            If Usr.Billing.Group.LinkedPayeer > 0 Then GroupPayment = Usr.Billing.Group.LinkedPayeer
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedOnpay > 0 Then GroupPayment = Usr.Billing.Group.LinkedOnpay
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedVivaWallet > 0 Then GroupPayment = Usr.Billing.Group.LinkedVivaWallet
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedYaKassa > 0 Then GroupPayment = Usr.Billing.Group.LinkedYaKassa
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedSberbank > 0 Then GroupPayment = Usr.Billing.Group.LinkedSberbank
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedTinkoff > 0 Then GroupPayment = Usr.Billing.Group.LinkedTinkoff
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            Dim LinkedQiwiBox As String = ""
            ' A LinkedQiwiBOX value shorter than 10 characters is treated as absent and written
            ' empty.
            If Usr.Billing.Group.LinkedQiwiBOX.Length >= 10 Then LinkedQiwiBox = Usr.Billing.Group.LinkedQiwiBOX
            PinfoStr.Append(LinkedQiwiBox)
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedPayPlug > 0 Then GroupPayment = Usr.Billing.Group.LinkedPayPlug
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedROBOKASSA > 0 Then GroupPayment = Usr.Billing.Group.LinkedROBOKASSA
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            Dim LinkedPSWD As String = ""
            ' The Telegram password comes from the group's parent card when that card resolves and
            ' has a non-empty password. Otherwise it comes from the first SMS card of type
            ' TelegramBot, and failing both it is empty.
            If Usr.Billing.Group.ParentTelegramCard > 0 Then
                Dim TelegramCard = FindIndexCore.FindSMSCardIndex2(Usr.Billing.Group.ParentTelegramCard)
                If Not IsNothing(TelegramCard) Then LinkedPSWD = TelegramCard.Password
            End If
            If LinkedPSWD.Length = 0 Then
                For i = 0 To MyParams.SMSCards.Count - 1
                    Dim CurrentCard = MyParams.SMSCards(i)
                    If CurrentCard.CardType = Core_Base.SMScard.TelegramBot Then
                        LinkedPSWD = CurrentCard.Password
                        Exit For
                    End If
                Next
            End If
            PinfoStr.Append(LinkedPSWD)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.SetRx)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.SetTx)
            PinfoStr.Append("||")
            GroupPayment = 0
            If Usr.Billing.Group.LinkedProdamus > 0 Then GroupPayment = Usr.Billing.Group.LinkedProdamus
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayment)), GroupPayment, "-1"))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.SendToTelegram))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.DenyWEBaccess))

            Dim UseAccidentMode1 As Boolean = False
            If MyParams.UseAccidentMode Then
                ' When AccidentLinkedGUIDs contains the value 12211221122112, the flag is set for
                ' every user without checking connections. Otherwise it is set only for users
                ' linked to a connection whose GUID is listed.
                If MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1 Then
                    UseAccidentMode1 = True
                Else
                    For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        If Usr.Billing.LinkedToTik2(i, False) Then
                            If MyParams.AccidentLinkedGUIDs.IndexOf(MyParams.ConnectParams(i).GUID) > -1 Then
                                UseAccidentMode1 = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Int(UseAccidentMode1))

            Dim FriendlyAccessEnabled As Boolean = Core_Base.IsFriendlyAccess(Usr)
            PinfoStr.Append("||")
            PinfoStr.Append(Int(FriendlyAccessEnabled))
            PinfoStr.Append("||")
            ' Element 15 of the first GetTurboAndPromisePay result, written as a flag.
            PinfoStr.Append(Int(CBool(PromiseTime(15))))
            Dim TillNextFriendlyAccess As Long = 0
            If FriendlyAccessEnabled Then
                Try
                    ' Seconds until FriendlyAccessLastStarted plus FriendlyAccessPrevPeriod
                    ' minutes: started 10 minutes ago with a 30-minute period gives 1200. Past
                    ' times are clamped to 0, and the value stays 0 when friendly access is off.
                    TillNextFriendlyAccess = CLng(((Usr.Billing.FriendlyAccessLastStarted.AddMinutes(Usr.Billing.FriendlyAccessPrevPeriod)) - Now).TotalSeconds)
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
                If TillNextFriendlyAccess < 0 Then TillNextFriendlyAccess = 0
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(TillNextFriendlyAccess)
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.ReLoginPAPhotspot))

            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.IPTVPORTAL_UserLogin)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.IPTVPORTAL_UserPassword)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.BurstProz)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.BurstTime)

            PinfoStr.Append("||")
            ' The per-device login, password, comment and white-IP lists follow, each keeping its
            ' trailing ";".
            PinfoStr.Append(BalanceString)
            PinfoStr.Append("||")
            PinfoStr.Append(PaySizeString)
            PinfoStr.Append("||")
            PinfoStr.Append(TraffCommentString)
            PinfoStr.Append("||")
            PinfoStr.Append(IPisWhiteString)
            PinfoStr.Append("||")
            ' Planned disable dates are written as yyyy-MM-dd only when the matching plane-disable
            ' flag is set.
            PinfoStr.Append(If(Usr.Billing.PersonalFeePlaneDisable, Usr.Billing.PersonalFeeDisableTime.ToString("yyyy-MM-dd"), ""))
            PinfoStr.Append("||")
            PinfoStr.Append(If(Usr.Billing.PersonalCreditPlaneDisable, Usr.Billing.PersonalCreditDisableTime.ToString("yyyy-MM-dd"), ""))
            PinfoStr.Append("||")
            PinfoStr.Append(GUIDstr)

            Dim UserWithOferta As Boolean = True
            ' The oferta rule applies when the tariff GUID, the group GUID or the value
            ' 12211221122112 is listed. In that case the flag mirrors OfertaAccepted; otherwise it
            ' stays set.
            If MyParams.NoInternetWithoutOfertaObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1 Or MyParams.NoInternetWithoutOfertaObjects.IndexOf(Usr.Billing.Group.GUID) > -1 Or MyParams.NoInternetWithoutOfertaObjects.IndexOf(12211221122112) > -1 Then
                UserWithOferta = Usr.Billing.OfertaAccepted
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(Int(UserWithOferta))

            PinfoStr.Append("||")
            Dim GroupClickUzID As Long = 0
            If Usr.Billing.Group.LinkedClickUZ > 0 Then GroupClickUzID = Usr.Billing.Group.LinkedClickUZ
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupClickUzID)), GroupClickUzID, "-1"))

            PinfoStr.Append("||")
            Dim GroupiPayUAid As Long = 0
            If Usr.Billing.Group.LinkediPayUA > 0 Then GroupiPayUAid = Usr.Billing.Group.LinkediPayUA
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupiPayUAid)), GroupiPayUAid, "-1"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.MoneyAccount)


            Dim LeftTillBlockDate As String = ""
            Try
                If Usr.Billing.StatusON = False Then
                    If Usr.Billing.Tarif.PayIfstopedDays > 0 And Usr.Billing.Tarif.PayIfStoped Then
                        If Usr.Billing.StopedDate <> Nothing Then
                            ' Stopped users on tariffs with PayIfStoped and a positive
                            ' PayIfstopedDays get StopedDate plus those days, with the midnight
                            ' time text removed. A user stopped on the 10th with 5 days gets the
                            ' 15th.
                            LeftTillBlockDate = Usr.Billing.StopedDate.Date.AddDays(Usr.Billing.Tarif.PayIfstopedDays).ToString.Replace("00:00:00", "").Replace("0:00:00", "")
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            PinfoStr.Append("||")
            PinfoStr.Append(LeftTillBlockDate)
            PinfoStr.Append("||")
            ' VAT is written with a point decimal.
            PinfoStr.Append(Usr.PersonalInfo.VAT.ToString.Replace(",", "."))
            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.PersonalInfo.UseBaseVAT))

            PinfoStr.Append("||")
            PinfoStr.Append(TraffCallerIDString)

            Dim GroupPayMe As Long = 0
            If Usr.Billing.Group.LinkedPayMe > 0 Then GroupPayMe = Usr.Billing.Group.LinkedPayMe

            PinfoStr.Append("||")
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayMe)), GroupPayMe, "-1"))
            PinfoStr.Append("||")
            ' Creation date with the midnight time text removed.
            PinfoStr.Append(Usr.Billing.CreationDate.Date.ToString.Replace("00:00:00", "").Replace("0:00:00", ""))
            PinfoStr.Append("||")
            Dim GroupLiqpayGUID2 As Long = 0
            If Usr.Billing.Group.Name.Length > 0 Then GroupLiqpayGUID2 = Usr.Billing.Group.LinkedPayHUB
            Dim LiqPayIndex2 = FindIndexCore.FindLiqpayFromGUID(GroupLiqpayGUID2)
            ' LinkedPayHUB goes through the same Liqpay lookup as LinkedLiqpay, again only for a
            ' named group.
            PinfoStr.Append(If(LiqPayIndex2 > -1, GroupLiqpayGUID2, "-1"))

            If Not IsNothing(Usr.Billing.Tarif.DelayedFee) And Usr.Billing.Tarif.DelayedFeeEnabled Then
                ' Comparing DayOrMonthCost with 2 uses the enum's numeric value. Values below 2
                ' use a month/year match, and the rest use a period check.
                If Usr.Billing.Tarif.DayOrMonthCost < 2 Then

                    ' The reference month comes from Now moved back FeeDivSecs seconds when
                    ' PayTime is non-zero, or moved forward FeeDivSecs2 otherwise. The delayed pay
                    ' counts as paid when RealDelayedPayPrevStart falls in that month and year.
                    Dim DelayedFeeLastMonth As Integer = If(Usr.Billing.Tarif.PayTime <> 0, Now.AddSeconds(-Usr.Billing.FeeDivSecs), Now.AddSeconds(Usr.Billing.FeeDivSecs2)).Month
                    Dim DelayedFeeLastYear As Integer = If(Usr.Billing.Tarif.PayTime <> 0, Now.AddSeconds(-Usr.Billing.FeeDivSecs), Now.AddSeconds(Usr.Billing.FeeDivSecs2)).Year

                    PaidAtThisMoney = CBool(Usr.Billing.RealDelayedPayPrevStart.Month = DelayedFeeLastMonth And Usr.Billing.RealDelayedPayPrevStart.Year = DelayedFeeLastYear)

                Else
                    If Usr.Billing.DelayedPayPrevStart <> Date.MaxValue Then
                        Dim NowMonth As Date = Now.AddMonths(-1)
                        Dim DaysInMonth_ As Integer = DateTime.DaysInMonth(NowMonth.Year, NowMonth.Month)
                        ' Otherwise it counts as paid when it started at or after FeeTime and
                        ' FeeTime lies less than the previous month's day count ago. In March that
                        ' bound is February's 28 or 29 days.
                        PaidAtThisMoney = Usr.Billing.RealDelayedPayPrevStart >= Usr.Billing.FeeTime And (Now - Usr.Billing.FeeTime).TotalDays < DaysInMonth_
                    End If
                End If
            End If

            PinfoStr.Append("||")
            PinfoStr.Append(Int(PaidAtThisMoney))

            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.UserWithoutAutoWebEnter))

            PinfoStr.Append("||")
            ' Set when either the group's or the user's OnlySMS flag is set.
            PinfoStr.Append(Int(Usr.Billing.Group.OnlySMS Or Usr.Billing.OnlySMS))

            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.Wink_UserName)

            PinfoStr.Append("||")
            ' Flag for a user whose MoneyAccountObj is Nothing.
            PinfoStr.Append(Int(IsNothing(Usr.Billing.MoneyAccountObj)))

            PinfoStr.Append("||")
            Dim GroupModulbank As Long = -1
            ' These gateways start from -1 rather than 0 before the lookup, and an unknown GUID
            ' still writes "-1".
            If Usr.Billing.Group.LinkedModulbank > 0 Then GroupModulbank = Usr.Billing.Group.LinkedModulbank
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupModulbank)), GroupModulbank, "-1"))

            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.Locked))

            PinfoStr.Append("||")
            Dim GroupPSB As Long = -1
            If Usr.Billing.Group.LinkedPSB > 0 Then GroupPSB = Usr.Billing.Group.LinkedPSB
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPSB)), GroupPSB, "-1"))

            PinfoStr.Append("||")
            Dim GroupLinkedAlphabank As Long = -1
            If Usr.Billing.Group.LinkedAlphabank > 0 Then GroupLinkedAlphabank = Usr.Billing.Group.LinkedAlphabank
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupLinkedAlphabank)), GroupLinkedAlphabank, "-1"))

            PinfoStr.Append("||")
            PinfoStr.Append(Int(Usr.Billing.NoTickets))

            '--------------------------Бесплатные попытки старт---------------------------------------------------------------------
            Dim EnabledFriendlyAccess_Disabled As Integer = 0
            Dim FriendlyAccessService As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(Usr.Billing.Tarif.LinkedFriendlyAccess)
            If Not IsNothing(FriendlyAccessService) Then
                ' With a linked friendly-access service, the flag starts at 1. It drops to 0 once
                ' the starts logged since LastFeeWriteOff2 reach FriendlyMaxStartCount, so a
                ' maximum of 3 with three logged starts gives 0. No linked service also gives 0.
                EnabledFriendlyAccess_Disabled = 1
                Dim StartsPerMonth As Integer = 0
                Dim LastFeeDateLocal As Date = Usr.Billing.LastFeeWriteOff2
                For Each LogDate In Usr.Billing.FriendlyAccessStartLog
                    If (LogDate - LastFeeDateLocal).TotalSeconds >= 0 Then StartsPerMonth += 1
                Next

                If StartsPerMonth >= FriendlyAccessService.FriendlyMaxStartCount Then EnabledFriendlyAccess_Disabled = 0
            End If
            PinfoStr.Append("||")
            PinfoStr.Append(EnabledFriendlyAccess_Disabled)
            '----------------------------------Бесплатные попытки КОНЕЦ--------------------------------------------------------

            PinfoStr.Append("||")
            Dim GroupPayanyway As Long = -1
            If Usr.Billing.Group.LinkedPayAnyWay > 0 Then GroupPayanyway = Usr.Billing.Group.LinkedPayAnyWay
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayanyway)), GroupPayanyway, "-1"))

            PinfoStr.Append("||")

            Dim GroupPayKeeper As Long = -1
            If Usr.Billing.Group.LinkedPayKeeper > 0 Then GroupPayKeeper = Usr.Billing.Group.LinkedPayKeeper
            PinfoStr.Append(If(Not IsNothing(FindIndexCore.FindPaymentByGUID(GroupPayKeeper)), GroupPayKeeper, "-1"))

            ' The first string is escaped and becomes the `otherinfo` column. A new builder then
            ' collects the second string, which becomes `pinfo`.
            Dim pinfo As String = EscapeString(PinfoStr.ToString)
            PinfoStr = New StringBuilder
            ' The second string starts with contact data, and its field order is again what
            ' readers rely on.
            PinfoStr.Append(Usr.PersonalInfo.MobileTel)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Mail)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.ICQ)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.FIO2)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Address)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Contract)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Address2)
            PinfoStr.Append("||")
            ' Writes the literal "checked" when UseSMS is set, otherwise an empty field.
            PinfoStr.Append(If(Usr.Billing.UseSMS, "checked", ""))
            PinfoStr.Append("||")
            ' Inform texts go out as Base64 of Enc's bytes, so the field text contains no quotes
            ' or pipes. Whitespace-only text is written empty.
            PinfoStr.Append(If(Usr.PersonalInfo.Inform.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(Usr.PersonalInfo.Inform)), ""))
            PinfoStr.Append("||")
            PinfoStr.Append(If(Usr.PersonalInfo.Inform2.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(Usr.PersonalInfo.Inform2)), ""))

            Dim ServicesPinfoStr As New StringBuilder

            ' HTML list of connected services, from the last index to the first, each closed by
            ' "<br>".
            For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim EGG = Usr.Billing.CurServices(i)
                Dim EGG_SRV = EGG.DstService

                If Not IsNothing(EGG_SRV) Then
                    ' Services with BlockedWithNoMoney2 get a grey note from Strings_WEB with its
                    ' " '{0}' " placeholder cut out instead of being formatted.
                    ServicesPinfoStr.Append("<li>" & EGG_SRV.Name & If(EGG.BlockedWithNoMoney2, "<font style = 'font-size : 11px;' color = 'darkgray'>  (" & Strings_WEB(1441).Replace(" '{0}' ", " ") & ")</font>", " "))
                    If EGG_SRV.PaySize > 0 Then
                        Dim AdditionalService As String = ""
                        If Not EGG_SRV.PayTime = Settings.PayTimeInfo.PreFee Then
                            Dim DaysInCurMonth As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)

                            If (Today - EGG.StartDate).TotalDays < DaysInCurMonth Then
                                Dim AK As Single = 1
                                If EGG_SRV.PayAfterDay2 = Settings.CustomServiceInfo.ServicePaymentType.AtSelectedDay Then
                                    If DaysInCurMonth - (CDate(EGG.LastFeeDate).Date - EGG.StartDate.Date).TotalDays > 0 Then
                                        '------------Получение даты следующего списания по МКС
                                        Dim ServiceNextFeeDate As Date
                                        Try
                                            If EGG_SRV.ServiceFeeDate < Today.Day Then
                                                ServiceNextFeeDate = Today.AddDays(-Today.Day + EGG_SRV.ServiceFeeDate).AddMonths(1)
                                            Else
                                                ServiceNextFeeDate = Today.AddDays(EGG_SRV.ServiceFeeDate - Today.Day)
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                        AK = CType((ServiceNextFeeDate - CDate(EGG.LastFeeDate).Date).TotalDays / DaysInCurMonth, Single)
                                    End If
                                End If
                            End If

                        End If

                        If AdditionalService.Length > 0 Then AdditionalService = " + " & AdditionalService

                        ' The price note is the user's personal service fee to two places with the
                        ' currency name. It is added only when the service's PaySize is positive.
                        ServicesPinfoStr.Append("<font style = 'font-size : 11px;' color = 'darkgray'> (" & Strings_WEB(499) & ": " & Math.Round(GetPersonalServiceFeeSize(Usr, EGG_SRV, Usr.Billing.CurServices(i), Nothing), 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName & AdditionalService & " )</font>")
                    End If
                    ServicesPinfoStr.Append("<br>")
                End If
            Next
            If IsTurbo(Usr, 0) Then
                Dim tuurboIndex As Settings.TurboInfo = FindIndexCore.FindTurboFromGUID(Usr.Billing.TurboGUID)
                If Not IsNothing(tuurboIndex) Then
                    Try
                        ' Turbo end time is TurboStartIn plus TurboLen minutes, shown after a
                        ' Strings_WEB label.
                        Dim NowTTurbo As Date = CDate(Usr.Billing.TurboStartIn).AddMinutes(tuurboIndex.TurboLen)

                        ServicesPinfoStr.Append("<li>" & tuurboIndex.Name & " (" & Strings_WEB(793) & ": " & CDate(NowTTurbo) & " )<br>")
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                End If
            End If
            If Not IsNothing(DelayedPayIndex) Then
                Try
                    Dim NowP As Date = Usr.Billing.DelayedPayStartIn
                    ' Promised-pay end time is DelayedPayStartIn plus DelayedFeeLen2 minutes.
                    ' DelayedPayIndex is set only when IsPromisedPay held earlier.
                    ServicesPinfoStr.Append("<li>" & DelayedPayIndex.Name & " (" & Strings_WEB(793) & ": " & NowP.AddMinutes(DelayedPayIndex.DelayedFeeLen2(Usr, False, False)) & " )<br>")
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False, False)
                End Try
            End If
            If IsReserving(Usr, 0) Then
                ' With no pending state change, the end shown is ReservationChangeTime, or
                ' ReservationStart plus MinReservingDays while the minimum period has not elapsed.
                If Usr.Billing.ReservationNextState = 0 Then
                    Dim ReservingEndDate As Date = Usr.Billing.ReservationChangeTime
                    If (Now - Usr.Billing.ReservationStart).TotalDays < Usr.Billing.Reserving.MinReservingDays Then
                        Try
                            ReservingEndDate = CDate(Usr.Billing.ReservationStart).AddDays(Usr.Billing.Reserving.MinReservingDays)
                        Catch ex As Exception
                            ErrorToLog(ex, "", False, False, False)
                        End Try
                    End If
                    ServicesPinfoStr.Append("<li>" & Usr.Billing.Reserving.Name & " (" & Strings_WEB(793) & ": " & CDate(ReservingEndDate) & " )<br>")
                Else
                    ServicesPinfoStr.Append("<li>" & Usr.Billing.Reserving.Name & "<br>")
                End If
            Else
                ' When the user is not reserving but ReservationNextState is 1, the planned
                ' reserving comes from NextReservationGUID, falling back to the tariff's own. It
                ' is listed only if the tariff has ReservingEnabled.
                If Usr.Billing.ReservationNextState = 1 Then
                    Dim TmpRes As Settings.ReservingInfo = FindIndexCore.FindReservationFromGUID(Usr.Billing.NextReservationGUID)
                    If IsNothing(TmpRes) Then TmpRes = Usr.Billing.Tarif.Reserving
                    If Not IsNothing(TmpRes) And Usr.Billing.Tarif.ReservingEnabled Then
                        ServicesPinfoStr.Append("<li>" & TmpRes.Name & " (" & Strings_WEB(817) & ": " & CDate(Usr.Billing.ReservationChangeTime) & " )<br>")
                    End If
                End If
            End If
            Dim NextTariffFeeDate2 As Date = NextTarifDate
            Try
                If Usr.Billing.Tarif.DayOrMonthCost < 2 Then
                    NextTariffFeeDate2 = NextTarifDate.AddMonths(1)
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' ByScheduledPay_ totals the scheduled amounts listed below. Scheduled_tariff_need_day
            ' stays -1 unless a tariff system payment is found.
            Dim ByScheduledPay_ As Single = 0
            Dim Scheduled_tariff_need_day As Integer = -1

            For Each ScheduledPayInfo In Usr.Billing.ScheduledPaying
                If Not IsNothing(ScheduledPayInfo) Then
                    If Not ScheduledPayInfo.IsSystemPayment Then
                        Dim ByScheduledPay As Single = 0
                        ' Non-system scheduled payments count up to the next fee date. Daily ones
                        ' add PaySize times whole days, so 2.0 daily over 5.7 days gives 10.
                        ' Monthly ones add PaySize if due by then, and one-off ones always add
                        ' PaySize.
                        Select Case ScheduledPayInfo.PeriodType
                            Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                ByScheduledPay = ScheduledPayInfo.PaySize * Int((NextTarifDate - ScheduledPayInfo.PayDate).TotalDays)
                            Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                If ScheduledPayInfo.PayDate <= NextTarifDate Then
                                    ByScheduledPay = ScheduledPayInfo.PaySize
                                End If
                            Case User.BillingInfo.ScheduledPayingPeriod.Once
                                ByScheduledPay = ScheduledPayInfo.PaySize
                        End Select
                        If ByScheduledPay <> 0 Then
                            ByScheduledPay_ += ByScheduledPay
                            Dim CommentString As String = ""
                            If ScheduledPayInfo.Comment.Trim.Length > 0 Then CommentString = " (" & ScheduledPayInfo.Comment & ")"
                            Dim SummSchedulePayOperation As String = Math.Round(ScheduledPayInfo.PaySize, 2, MidpointRounding.AwayFromZero)
                            ' The listed amount is the single PaySize, with "+" before positive
                            ' values; negatives keep their own minus. For daily payments the total
                            ' above covers all days, while the line shows one.
                            If ScheduledPayInfo.PaySize > 0 Then SummSchedulePayOperation = "+" & SummSchedulePayOperation
                            ServicesPinfoStr.Append("<li>" & Strings_WEB(1146) & " " & ScheduledPayInfo.PayDate & CommentString & ": " & SummSchedulePayOperation & " " & MyParams.CurrencyName & "<br>")
                        End If
                    Else
                        ' System payments with action 0 raised by the tariff record their day of
                        ' month. The last such payment wins.
                        If ScheduledPayInfo.SystemPayAction = 0 AndAlso ScheduledPayInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                            Scheduled_tariff_need_day = ScheduledPayInfo.PayDate.Day
                        End If
                    End If
                End If
            Next

            PinfoStr.Append("||")
            PinfoStr.Append(ServicesPinfoStr)

            '-------------Договор
            Dim ContractString As String = Usr.PersonalInfo.ContractWithoutPreffix

            ' Contract number without its prefix, followed by the prefix itself.
            PinfoStr.Append("||")
            PinfoStr.Append(ContractString)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.MyContractPreffix)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Address2ScanID)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportScanID)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.BornIn)
            PinfoStr.Append("||")
            ' Birth and passport dates use the fixed yyyy-MM-dd pattern rather than the culture's
            ' default.
            PinfoStr.Append(Usr.PersonalInfo.BornDate.ToString("yyyy-MM-dd"))

            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.SecondName)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Name)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.ThirdName)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportDate.ToString("yyyy-MM-dd"))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportCode)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportSeria)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportNumber)
            PinfoStr.Append("||")
            ' List of attached files as built by GetFilesStr and encoded by GenerateBASE64_2.
            PinfoStr.Append(GenerateBASE64_2(GetFilesStr(Usr.PersonalInfo.UserFiles)))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.PassportVidan)
            PinfoStr.Append("||")

            ' Total of the scheduled amounts gathered above, with a point decimal.
            PinfoStr.Append((Math.Round(ByScheduledPay_, 2, MidpointRounding.AwayFromZero)).ToString.Replace(",", "."))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.Billing.AdrCoords)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Company)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Principal)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.LegalAddress)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.MailingAddress)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.BillingAddress)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.LS)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.RS)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.INN)

            PinfoStr.Append("||")
            ' AddressComponents must hold at least seven entries, since indexes 0 to 6 are written
            ' in order.
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(0))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(1))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(2))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(3))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(4))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(5))
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.AddressComponents(6))

            ServicesPinfoStr.Length = 0
            ' Custom fields are written last first, each as GUID**type**value closed by "/\". The
            ' builder left over from the services HTML is emptied and reused for them.
            For i = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim CurrentField = Usr.PersonalInfo.Fields(i)

                Select Case CurrentField.FieldType
                    Case Core_Base.FieldTypeInfo.TextValue, Core_Base.FieldTypeInfo.ListValue, Core_Base.FieldTypeInfo.GPS_Coords, Core_Base.FieldTypeInfo.IP_Address, Core_Base.FieldTypeInfo.MAC_Address
                        ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & EscapeString(CurrentField.FieldValue) & "/\")
                    Case Core_Base.FieldTypeInfo.NumValue, Core_Base.FieldTypeInfo.File
                        Dim NumString As String = "****"
                        If IsArray(CurrentField.FieldValue) Then
                            ' Num and File values that are arrays write their first two elements
                            ' as "a**b". Arrays of one element or none write "****", and scalars
                            ' write their own text.
                            If CurrentField.FieldValue.Length > 1 Then
                                NumString = CStr(CurrentField.FieldValue(0) & "**" & CurrentField.FieldValue(1))
                            End If
                        Else
                            NumString = CStr(CurrentField.FieldValue)
                        End If
                        ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & NumString & "/\")
                    Case Core_Base.FieldTypeInfo.DateValue
                        ' Dates that do not parse are left out completely, so the list can hold
                        ' fewer entries than Fields.
                        If IsDate(CurrentField.FieldValue) Then
                            ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & CDate(CurrentField.FieldValue).ToString("yyyy-MM-ddTHH:mm:ss") & "/\")
                        End If
                    Case Core_Base.FieldTypeInfo.FlagValue
                        ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & CurrentField.FieldValue & "/\")
                    Case Core_Base.FieldTypeInfo.Traffic
                        ' Traffic fields use elements 4 and 5 of the value array, divided by
                        ' Kbit_Size squared to one place.
                        ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & Math.Round(CurrentField.FieldValue(4) / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1) & "**" & Math.Round(CurrentField.FieldValue(5) / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1) & "/\")
                    Case Core_Base.FieldTypeInfo.Speed
                        Dim SpeedLimits As String = ""
                        If Not IsNothing(CurrentField.SpeedField) Then SpeedLimits = CurrentField.SpeedField.CurRx & "**" & CurrentField.SpeedField.CurTx
                        ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & SpeedLimits & "/\")
                    Case Core_Base.FieldTypeInfo.Master
                        ' Master values are written only as arrays of two or more elements,
                        ' escaped after joining. Other shapes are omitted.
                        If IsArray(CurrentField.FieldValue) Then
                            If CurrentField.FieldValue.length > 1 Then
                                Dim StrMasterQuery As String = ""
                                StrMasterQuery = EscapeString(CurrentField.FieldValue(0) & "**" & CurrentField.FieldValue(1))
                                ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & StrMasterQuery & "/\")
                            End If
                        End If
                    Case Core_Base.FieldTypeInfo.Stock
                        If IsArray(CurrentField.FieldValue) Then
                            Dim StockValStr As String = ""
                            Dim LimitInd As Integer = 0
                            For Each StockValue In CurrentField.FieldValue
                                ' At most the first three stock values are used: numbers get a
                                ' point decimal and text is escaped, then the trailing "**" is
                                ' trimmed. {5, "box", 2.5, "x"} gives "5**box**2.5".
                                If LimitInd > 2 Then Exit For
                                StockValStr &= If(IsNumeric(StockValue), StockValue.ToString.Replace(",", "."), Core_Base.EscapeString(StockValue)) & "**"
                                LimitInd += 1
                            Next
                            If StockValStr.Length > 2 Then StockValStr = StockValStr.Substring(0, StockValStr.Length - 2)
                            ServicesPinfoStr.Append(CurrentField.FieldGUID & "**" & CurrentField.FieldType & "**" & StockValStr & "/\")
                        End If
                End Select
            Next
            PinfoStr.Append("||")
            PinfoStr.Append(ServicesPinfoStr)
            PinfoStr.Append("||")
            ' Enabled-services text as returned by Usr.Billing.GetEnabledServices.
            PinfoStr.Append(Usr.Billing.GetEnabledServices())

            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.Bank)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.KS)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.KPP)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.BIK)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.OGRN)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.ContactPerson)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.HomeTel)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.ZIP_CODE)

            PinfoStr.Append("||")
            ' Day of month of the tariff system payment, or -1.
            PinfoStr.Append(Scheduled_tariff_need_day)
            PinfoStr.Append("||")
            PinfoStr.Append(Usr.PersonalInfo.ShortAddress)
            ' The second string is escaped for the `pinfo` column.
            Dim moreinfo As String = EscapeString(PinfoStr.ToString)
            PinfoStr = Nothing
            TempCurServicesList = Nothing

            ' Raw counters, neither divided nor rounded, for the day and month traffic columns.
            Dim MonthTrafficStr As String = CStr(Usr.MonthTrafLimits.CurMonthTraffic) & " / " & CStr(Usr.MonthTrafLimits.CurMonthTrafficOut)
            Dim DayTrafficStr As String = CStr(Usr.DayTrafLimits.CurDayTraffic) & " / " & CStr(Usr.DayTrafLimits.CurDayTrafficOut)
            Dim PaySize As String = Math.Round(Usr.ActiveState.CurPaySize, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
            ' CInt(True) is -1 in VB, so Abs turns the comparison into 1 or 0.
            Dim reserving_int As Integer = Abs(CInt(Usr.Billing.ReservingParentGUID > 9999))
            ' Status text is one Strings entry for an active user on a non-archived tariff and
            ' another for every other case.
            Dim TarifStatusStr As String = If(Usr.Billing.StatusON And Not Usr.Billing.Tarif.Archive, Core_Base.Strings(864), Core_Base.Strings(372))
            ' The paytime column holds the next tariff fee date in the culture's default format,
            ' computed again from Now.
            Dim PayTimeStr As String = CStr(BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now))
            Dim MoneyStr As String = Math.Round(Usr.Billing.Money, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName
            Dim TrafficDotStr As String = Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & " / " & Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & Core_Base.Strings(104)

            Dim CurrentSpeedStr As String = ""
            Dim CurrentSpeedLimits As String = ""
            ' Zero speeds and limits show as "-". Tariffs with UseFakeLimits show
            ' FakeTopRx/FakeTopTx instead of SetRx/SetTx.
            Dim CurRxStr As String = If(Usr.ActiveState.CurRx = 0, "-", CStr(Usr.ActiveState.CurRx))
            Dim CurTxStr As String = If(Usr.ActiveState.CurTx = 0, "-", CStr(Usr.ActiveState.CurTx))
            Dim LimitRxStr As String = If(Usr.Billing.SetRx = 0, "-", CStr(Usr.Billing.SetRx))
            Dim LimitTxStr As String = If(Usr.Billing.SetTx = 0, "-", CStr(Usr.Billing.SetTx))
            If Usr.Billing.Tarif.UseFakeLimits Then
                LimitRxStr = If(Usr.Billing.Tarif.FakeTopRx = 0, "-", CStr(Usr.Billing.Tarif.FakeTopRx))
                LimitTxStr = If(Usr.Billing.Tarif.FakeTopTx = 0, "-", CStr(Usr.Billing.Tarif.FakeTopTx))
            End If

            ' When both values are numeric and both exceed Kbit_Size, each is divided by Kbit_Size
            ' to one place with the Strings_WEB(863) unit, and an exact "1000" shows as "-". Any
            ' other case, including a "-" on either side, jumps to line1 and keeps the raw values
            ' with the Strings_WEB(541) unit. With Kbit_Size 1024, 10240/5120 gives "10 / 5".
            If IsNumeric(LimitRxStr) And IsNumeric(LimitTxStr) Then
                If CDbl(LimitRxStr) > MyParams.Kbit_Size And CDbl(LimitTxStr) > MyParams.Kbit_Size Then
                    LimitRxStr = Math.Round(CDbl(LimitRxStr) / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero)
                    LimitTxStr = Math.Round(CDbl(LimitTxStr) / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero)
                    If LimitRxStr = "1000" Then LimitRxStr = "-"
                    If LimitTxStr = "1000" Then LimitTxStr = "-"
                    CurrentSpeedLimits = LimitRxStr & " / " & LimitTxStr & " " & Strings_WEB(863)
                Else
                    GoTo line1
                End If
            Else
line1:
                CurrentSpeedLimits = LimitRxStr & " / " & LimitTxStr & " " & Strings_WEB(541)
            End If

            ' Current speeds follow the same conversion, without the "1000" rule.
            If IsNumeric(CurRxStr) And IsNumeric(CurTxStr) Then
                If CDbl(CurRxStr) > MyParams.Kbit_Size And CDbl(CurTxStr) > MyParams.Kbit_Size Then
                    CurRxStr = Math.Round(CDbl(CurRxStr) / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero)
                    CurTxStr = Math.Round(CDbl(CurTxStr) / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero)
                    CurrentSpeedStr = CurRxStr & " / " & CurTxStr & " " & Strings_WEB(863)
                Else
                    GoTo line2
                End If
            Else
line2:
                CurrentSpeedStr = CurRxStr & " / " & CurTxStr & " " & Strings_WEB(541)
            End If

            Dim DaysToStopDate As Date
            Try
                If Usr.ActiveState.DaysToStop3 < 9999 Then
                    DaysToStopDate = Today.AddDays(Usr.ActiveState.DaysToStop3)
                Else
                    DaysToStopDate = Today.AddDays(9999)
                End If

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            Dim DaysToStop2FromDB As String = ""
            Try
                ' Stop date text is DaysToStop2 with the midnight time removed, left empty when
                ' DaysToStop3 is 9999 or more.
                DaysToStop2FromDB = If(Usr.ActiveState.DaysToStop3 < 9999, Usr.ActiveState.DaysToStop2.ToString, "").Replace("00:00:00", "").Replace("0:00:00", "")
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try

            ' Text values spliced into quoted SQL literals below pass through EscapeString first.
            Dim Login As String = EscapeString((Usr.Autorize.Login))
            Dim Pass As String = EscapeString((Usr.Autorize.Pass))
            Dim FIO As String = EscapeString(Usr.PersonalInfo.FIO2)
            Dim TarifName As String = EscapeString(Usr.Billing.Tarif.Name)
            ' Balance text from GetDBusrBal followed by the escaped currency name.
            Dim BallanceString As String = GetDBusrBal(Usr) & " " & EscapeString(MyParams.CurrencyName)
            Dim TrafStr As String = EscapeString(Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero) & " / " & Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero) & Strings_WEB(104))

            Dim d1 As String = EscapeString(Usr.Autorize.Date1)
            Dim d2 As String = EscapeString(Usr.Autorize.Date2)
            DaysToStop2FromDB = EscapeString(DaysToStop2FromDB)
            CurrentSpeedStr = EscapeString(CurrentSpeedStr)
            CurrentSpeedLimits = EscapeString(CurrentSpeedLimits)
            TarifStatusStr = EscapeString(TarifStatusStr)
            Dim UsrIPStr As String = EscapeString(RealIPstr.ToString)
            Dim UsrPPPIPStr As String = EscapeString(PPP_IP_str.ToString)
            Dim contract As String = EscapeString(Usr.PersonalInfo.Contract)
            Dim client_name2 As String = EscapeString(Usr.Autorize.Client)
            Dim archstatus As Integer = CInt(Int(Usr.Billing.Tarif.Archive))
            Dim GroupName As String = EscapeString(Usr.Billing.Group.Name)
            Dim UseWebAutorize As Integer = CInt(Int(Usr.Billing.Group.PersonalWebAuth))
            Dim CanReservingInt As Integer = CInt(Int(WebSiteAutorize))

            ' DaysToPay is spliced unquoted into the static UPDATE text and quoted into the
            ' upsert, like PaySize.
            Dim DaysToPay As String = Usr.ActiveState.DaysToPay
            Dim reserving_int_next As Integer = 0
            ' Only next states -1, 0 and 1 are kept; anything else is stored as 0.
            If Usr.Billing.ReservationNextState >= -1 And Usr.Billing.ReservationNextState <= 1 Then reserving_int_next = Usr.Billing.ReservationNextState
            Dim NextTarifNameSql As String = EscapeString(NextTarifName)

            ' Change detection: Usr.ActiveState keeps the last hash of the static UPDATE
            ' (_SQL_users_Data_Clear), of the active UPDATE (_SQL_users_Data_Active) and of the
            ' full upsert (_SQL_users_Data_Full). A statement whose hash equals the stored one is
            ' not queued.
            Dim Same_Str_code2 As Integer
            Dim FullDataSaved As Boolean = False
            ' Forced skips the static comparison. Same_Str_code2 is still 0 here, so continueCode
            ' first stores 0, and the real hash is recorded on a later pass through labeledStart.
            If Forced Then GoTo continueCode
labeledStart:
            ' The static columns are only hashed, never queued. When any of them changes, the full
            ' upsert carries them instead.
            Dim QueryLine As String = "UPDATE `stat` SET `user_name` = '" & Login & "', `user_pswd` = '" & Pass & "', `FIO` = '" & FIO & "', `tarif` = '" & TarifName &
                                      "', `ballance` = '" & BallanceString & "', `data1` = '" & d1 & "', `data2` = '" & d2 & "', `state` = '" & TarifStatusStr &
                                      "', `turbo` = '" & PromisePayIsEnabled & "', `turboenabled` = '" & TurboIsEnabled & "', `turboisallowed` = '" & PromiseIsAllowed & "', `promisepay` = '" & IsVIP & "', `promisepayenabled` = '" &
                                      TurboPromiseIsAllowed & "', `spdlim` ='" & CurrentSpeedLimits & "', `usrip` = '" & UsrIPStr & "', `tarifends` = '" & NextTarifDateStr & "', `nexttarif` = '" & NextTarifNameSql & "', `stopdate` = '" & DaysToStop2FromDB & "', `contract` = '" & contract & "', `client_name2` = '" & client_name2 & "', `tarif_guid` = '" & CStr(Usr.Billing.Tarif.GUID) &
                                      "', `isarchived` = " & archstatus & ", `group_guid` = '" & CStr(Usr.Billing.Group.GUID) & "', `group_name` = '" & GroupName & "', `daystopay` = " & DaysToPay & ", `paysize` = " & PaySize & ", `reserving` = " & reserving_int & ", `reservingnext` = " & reserving_int_next &
                                      ", `paytime` = '" & PayTimeStr & "', `webauth` = " & UseWebAutorize & ", `can_reserving` = " & CanReservingInt & ", `shortguid2`= " & CStr(Usr.Autorize.ShortGUID2) & " WHERE `shortguid` = " & CStr(Usr.Autorize.ShortGUID) & ";"

            Same_Str_code2 = QueryLine.GetHashCode
            ' A changed static hash sends control to the upsert path.
            If Usr.ActiveState._SQL_users_Data_Clear <> Same_Str_code2 Then GoTo continueCode

labeledStart3:
            ' The active UPDATE carries the fast-changing columns; moreinfo fills `pinfo` and
            ' pinfo fills `otherinfo`.
            Dim Same_Str_code As String = "UPDATE `stat` SET `traffic` = '" & TrafStr & "', `curspd` = '" & CurrentSpeedStr & "', `pinfo` = '" & moreinfo & "', `otherinfo` = '" & pinfo & "', `todaytraffic` = '" & DayTrafficStr & "', `monthtraffic` = '" & MonthTrafficStr & "', `usrpppip` = '" & UsrPPPIPStr & "' WHERE `shortguid` = " & CStr(Usr.Autorize.ShortGUID) & ";"

            Dim Same_Str_code4 As Integer = Same_Str_code.GetHashCode
            ' An unchanged active hash means there is nothing to queue.
            If Usr.ActiveState._SQL_users_Data_Active = Same_Str_code4 Then
            Else
                ' Normal case: remember the new hash and queue this UPDATE. Right after an upsert,
                ' _SQL_users_Data_Active is -1. The hash is then stored without queuing, since the
                ' upsert already wrote these columns, and control returns to labeledStart to
                ' record the static hash.
                If Usr.ActiveState._SQL_users_Data_Active <> -1 Then
                    Usr.ActiveState._SQL_users_Data_Active = Same_Str_code4
                    SQL_A.Add(Same_Str_code)
                Else
                    Usr.ActiveState._SQL_users_Data_Active = Same_Str_code4
                    GoTo labeledStart
                End If
            End If
            ' Trace for a static change: labeledStart goes to continueCode, which queues the
            ' upsert if its hash changed. labeledStart3 then stores the active hash, labeledStart
            ' finds the static hash equal, and labeledStart3 finds the active hash equal. Control
            ' ends here.
            GoTo endCode

continueCode:
            ' Stores the static hash before building the upsert. On the Forced path, control
            ' reaches this point a second time with FullDataSaved set and leaves after storing the
            ' real hash.
            Usr.ActiveState._SQL_users_Data_Clear = Same_Str_code2
            If FullDataSaved Then Exit Sub

            ' Values are listed in the same order as the column list of the upsert, so the two
            ' must change together.
            Dim SavedString2WithEmpty() As String = {Login, Pass, FIO, TarifName, BallanceString, TrafStr, d1, d2, TarifStatusStr, CStr(PromisePayIsEnabled), CStr(TurboIsEnabled), CStr(PromiseIsAllowed), CStr(IsVIP), CStr(TurboPromiseIsAllowed), CurrentSpeedStr, CurrentSpeedLimits, UsrIPStr, moreinfo, NextTarifDateStr, NextTarifNameSql, pinfo, DaysToStop2FromDB, contract, CStr(Usr.Autorize.ShortGUID), client_name2, CStr(Usr.Billing.Tarif.GUID), CStr(archstatus), CStr(Usr.Billing.Group.GUID), DayTrafficStr, MonthTrafficStr, GroupName, DaysToPay, PaySize, CStr(reserving_int), CStr(reserving_int_next), PayTimeStr, CStr(UseWebAutorize), CStr(CanReservingInt), UsrPPPIPStr, CStr(Usr.Autorize.ShortGUID2)}

            ' MySQL upsert that inserts the row or, on a duplicate key, overwrites every listed
            ' column with the new values.
            Dim SavedString As String = "INSERT INTO `stat` (`user_name`,`user_pswd`,`FIO`,`tarif`,`ballance`,`traffic`,`data1`,`data2`,`state`,`turbo`,`turboenabled`,`turboisallowed`,`promisepay`,`promisepayenabled`,`curspd`,`spdlim`,`usrip`,`pinfo`,`tarifends`,`nexttarif`,`otherinfo`,`stopdate`,`contract`,`shortguid`,`client_name2`,`tarif_guid`,`isarchived`,`group_guid`,`todaytraffic`,`monthtraffic`,`group_name`, `daystopay`, `paysize`, `reserving`, `reservingnext`, `paytime`, `webauth`, `can_reserving`, `usrpppip`, `shortguid2`) " &
                "VALUES ('" & SavedString2WithEmpty(0) & "', '" & SavedString2WithEmpty(1) & "', '" & SavedString2WithEmpty(2) & "', '" & SavedString2WithEmpty(3) & "', '" & SavedString2WithEmpty(4) & "', '" & SavedString2WithEmpty(5) & "', '" & SavedString2WithEmpty(6) & "', '" & SavedString2WithEmpty(7) & "', '" & SavedString2WithEmpty(8) & "' , '" & SavedString2WithEmpty(9) & "', '" & SavedString2WithEmpty(10) & "', '" & SavedString2WithEmpty(11) & "', '" & SavedString2WithEmpty(12) & "', '" & SavedString2WithEmpty(13) & "', '" & SavedString2WithEmpty(14) & "', '" & SavedString2WithEmpty(15) & "', '" & SavedString2WithEmpty(16) & "', '" & SavedString2WithEmpty(17) & "', '" & SavedString2WithEmpty(18) &
                "', '" & SavedString2WithEmpty(19) & "', '" & SavedString2WithEmpty(20) & "', '" & SavedString2WithEmpty(21) & "', '" & SavedString2WithEmpty(22) & "', '" & SavedString2WithEmpty(23) & "', '" & SavedString2WithEmpty(24) & "', '" & SavedString2WithEmpty(25) & "', '" & SavedString2WithEmpty(26) & "', '" & SavedString2WithEmpty(27) & "', '" & SavedString2WithEmpty(28) & "', '" & SavedString2WithEmpty(29) & "', '" & SavedString2WithEmpty(30) & "', '" & SavedString2WithEmpty(31) & "', '" & SavedString2WithEmpty(32) & "', '" & SavedString2WithEmpty(33) & "', '" & SavedString2WithEmpty(34) & "', '" & SavedString2WithEmpty(35) & "','" & SavedString2WithEmpty(36) & "','" & SavedString2WithEmpty(37) & "', '" & SavedString2WithEmpty(38) & "','" & SavedString2WithEmpty(39) & "')ON DUPLICATE KEY UPDATE `user_name` = VALUES(`user_name`), `user_pswd` = VALUES(`user_pswd`), `FIO` = VALUES(`FIO`), `tarif` = VALUES(`tarif`), `ballance` = VALUES(`ballance`), `traffic` = VALUES(`traffic`), `data1` = VALUES(`data1`), `data2` = VALUES(`data2`), `state` = VALUES(`state`), `turbo` = VALUES(`turbo`), `turboenabled` = VALUES(`turboenabled`), `turboisallowed` = VALUES(`turboisallowed`), `promisepay` = VALUES(`promisepay`), `promisepayenabled` = VALUES(`promisepayenabled`), `curspd` = VALUES(`curspd`), `spdlim` = VALUES(`spdlim`), `usrip` = VALUES(`usrip`), `pinfo` = VALUES(`pinfo`), `tarifends` = VALUES(`tarifends`), `nexttarif` = VALUES(`nexttarif`), `otherinfo` = VALUES(`otherinfo`), `stopdate` = VALUES(`stopdate`), `contract` = VALUES(`contract`), `shortguid` = VALUES(`shortguid`), `client_name2` = VALUES(`client_name2`), `tarif_guid` = VALUES(`tarif_guid`), `isarchived` = VALUES(`isarchived`), `group_guid` = VALUES(`group_guid`), `todaytraffic` = VALUES(`todaytraffic`), `monthtraffic` = VALUES(`monthtraffic`), `group_name` = VALUES(`group_name`), `daystopay` = VALUES(`daystopay`), `paysize` = VALUES(`paysize`), `reserving` = VALUES(`reserving`), `reservingnext` = VALUES(`reservingnext`), `paytime` = VALUES(`paytime`), `webauth` = VALUES(`webauth`), `can_reserving` = VALUES(`can_reserving`), `usrpppip` = VALUES(`usrpppip`), `shortguid2`= VALUES(`shortguid2`);"
            Dim SavedStringCode As Integer = SavedString.GetHashCode
            ' -1 marks that the active columns were just written by the upsert, so the next pass
            ' through labeledStart3 records their hash without queuing an UPDATE.
            Usr.ActiveState._SQL_users_Data_Active = -1
            ' The upsert is queued only when its text hash differs from the last one stored.
            If Usr.ActiveState._SQL_users_Data_Full = SavedStringCode Then
            Else
                Usr.ActiveState._SQL_users_Data_Full = SavedStringCode
                SQL_A.Add(SavedString)
            End If
            FullDataSaved = True
            ' Jumps back so the active and static hashes get recorded.
            GoTo labeledStart3
endCode:
        Catch ex As Exception
            ' Any exception is logged and the call ends. Statements already added to SQL_A stay
            ' there.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
