' Turns one subscriber into a queued upsert for the `stat` table. The user object is first updated
' in place: the mobile number is normalized and the stop state is processed. Turbo and
' promised-payment flags, services, addresses, traffic, fees, payment links and personal data are
' then read, and most of them are packed into two '||'-delimited payloads whose fields are
' identified only by position. Both payloads go, among forty positional values, into an INSERT ...
' ON DUPLICATE KEY UPDATE statement. Nothing runs here: the user, the values, the statement and
' its hash go to four caller lists, but only when the hash changed or the call is forced.
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Class NewWeb

    ''' <summary>
    ''' Each of UI, SQL_O, SQL_Hash and SQL_A receives one entry, in that order, when the statement
    ''' is new or Forced is True, so one index in the four lists always refers to the same user. The
    ''' lists are passed ByRef, but only their contents change. Usr itself is changed before
    ''' anything is serialized: its phone number, the planned state of its services and whatever
    ''' ProcessStopDate touches.
    ''' </summary>
    <STAThread>
    Public Sub MakeUserString(Usr As User, ByRef SQL_O As List(Of Object), ByRef UI As List(Of User), ByRef SQL_A As List(Of String), ByRef SQL_Hash As List(Of Integer), Optional ByVal Forced As Boolean = False)
        ' The four Adds are the last statements, so any exception raised while building leaves the
        ' lists unchanged. This includes a failed conversion of a positional array entry or a
        ' short AddressComponents list. The user is logged and skipped.
        Try
            ' Removed subscribers, and calls made while ExitInitialized is set, return before
            ' anything is built, so no row is queued for them.
            If Usr.Billing.IsRemoved = True Then Exit Sub
            If ExitInitialized Then Exit Sub

            ' The cleaned number is written back to the user object. Later reads, and both
            ' payloads, which each contain the phone, therefore see the same value. PrepareMobTel
            ' runs first, and the prefix rules below work on its output.
            Usr.PersonalInfo.MobileTel = PrepareMobTel(Usr.PersonalInfo.MobileTel)
            ' Prefix removal runs before prefix addition. With a remove prefix of '8' and an add
            ' prefix of '+7', '8123' becomes '123' and then '+7123'. In the opposite order,
            ' '+78123' would result, and the removal would no longer match.
            If MyParams.SMS_Tel_RemovePrefix.Length > 0 Then
                Usr.PersonalInfo.MobileTel = Usr.PersonalInfo.MobileTel.Trim
                If Usr.PersonalInfo.MobileTel.Length > 0 Then
                    If Usr.PersonalInfo.MobileTel.StartsWith(MyParams.SMS_Tel_RemovePrefix) Then
                        ' Mid counts from 1, so starting at prefix length + 1 drops exactly the
                        ' prefix. With prefix '00' and number '00123', Mid(number, 3) gives '123'.
                        Usr.PersonalInfo.MobileTel = Mid(Usr.PersonalInfo.MobileTel, MyParams.SMS_Tel_RemovePrefix.Length + 1)
                    End If
                End If
            End If
            If MyParams.SMS_Tel_AddPrefix.Length > 0 Then
                Usr.PersonalInfo.MobileTel = Usr.PersonalInfo.MobileTel.Trim
                If Usr.PersonalInfo.MobileTel.Length > 0 Then
                    ' The StartsWith check stops the prefix from being added twice. This matters
                    ' because the number is stored back on the user and this method can run again
                    ' for the same user.
                    If Not Usr.PersonalInfo.MobileTel.StartsWith(MyParams.SMS_Tel_AddPrefix) Then
                        Usr.PersonalInfo.MobileTel = MyParams.SMS_Tel_AddPrefix & Usr.PersonalInfo.MobileTel
                    End If
                End If
            End If

            ' Runs with the current time before any billing value is read, so whatever it updates
            ' on Usr is what gets serialized below.
            ProcessStopDate(Usr, Now)

            Dim _TurboAndPromisePay As String()
            Dim promiseEnabled As Boolean
            Dim turboIsOnline As Boolean
            Dim promiseIsAllowed As Boolean
            Dim turboIsAllowed As Boolean
            Dim turboPeriodSize As Integer
            Dim turboPeriodPassed As Boolean
            Dim turboPeriodEndDate As DateTime = Nothing
            Dim changerStr = ""
            Dim resetCashSpeedSt = ""
            Dim speedStr = ""
            Dim curSpeedStr = ""
            Dim showTurbo As Boolean
            ' GetTurboAndPromisePay returns a positional string array. Indices 0 to 6 and 8 to 12
            ' are read here and index 15 near the end of the first payload. CBool, CInt and CDate
            ' throw on text they cannot convert, which the outer Catch turns into a skipped user.
            _TurboAndPromisePay = GetTurboAndPromisePay(Usr)
            turboIsOnline = CBool(_TurboAndPromisePay(0))
            promiseIsAllowed = CBool(_TurboAndPromisePay(1))
            turboIsAllowed = CBool(_TurboAndPromisePay(2))
            showTurbo = CBool(_TurboAndPromisePay(3))
            turboPeriodSize = CInt(_TurboAndPromisePay(4))
            turboPeriodPassed = CBool(_TurboAndPromisePay(5))
            ' An entry that IsDate rejects becomes Date.MinValue instead of making CDate throw.
            ' CObj gives both If branches the type Object.
            turboPeriodEndDate = CDate(If(IsDate(_TurboAndPromisePay(6)), _TurboAndPromisePay(6), CObj(Date.MinValue)))
            changerStr = _TurboAndPromisePay(8)
            resetCashSpeedSt = _TurboAndPromisePay(9)
            speedStr = _TurboAndPromisePay(10)
            curSpeedStr = _TurboAndPromisePay(11)
            promiseEnabled = CBool(_TurboAndPromisePay(12))

            ' The call with True returns an array of the same layout, read at the same indices. Of
            ' these values, turboIsAllowedNext, showTurboNext and promiseEnabled2 are written into
            ' the first payload.
            Dim _TurboAndPromisePayNext As String() = GetTurboAndPromisePay(Usr, True)
            Dim turboIsOnlineNext As Boolean
            Dim promiseIsAllowedNext As Boolean
            Dim turboIsAllowedNext As Boolean
            Dim showTurboNext As Boolean
            turboIsOnlineNext = CBool(_TurboAndPromisePayNext(0))
            promiseIsAllowedNext = CBool(_TurboAndPromisePayNext(1))
            turboIsAllowedNext = CBool(_TurboAndPromisePayNext(2))
            showTurboNext = CBool(_TurboAndPromisePayNext(3))
            Dim turboPeriodSizeNext As Integer
            Dim turboPeriodPassedNext As Boolean
            Dim turboPeriodEndDateNext As DateTime = Nothing
            Dim changerString2 = ""
            Dim resetCashSpeedString2 = ""
            Dim speedString2 = ""
            Dim curSpeedString2 = ""
            Dim promiseEnabled2 As Boolean
            turboPeriodSizeNext = CInt(_TurboAndPromisePayNext(4))
            turboPeriodPassedNext = CBool(_TurboAndPromisePayNext(5))
            turboPeriodEndDateNext = CDate(If(IsDate(_TurboAndPromisePayNext(6)), _TurboAndPromisePayNext(6), CObj(Date.MinValue)))
            changerString2 = _TurboAndPromisePayNext(8)
            resetCashSpeedString2 = _TurboAndPromisePayNext(9)
            speedString2 = _TurboAndPromisePayNext(10)
            curSpeedString2 = _TurboAndPromisePayNext(11)
            promiseEnabled2 = CBool(_TurboAndPromisePayNext(12))

            Dim tarifOfObjectStr As String = ""
            ' Name of the tariff referenced by NextTarif. It stays empty when the lookup returns
            ' Nothing, and it ends up in the nexttarif column.
            Dim tarifInfo1 As TarifInfo = FindTarifIndexFromGUID(Usr.Billing.NextTarif)
            If Not IsNothing(tarifInfo1) Then tarifOfObjectStr = tarifInfo1.Name

            ' '-' is the text sent in the tarifends column when the condition below does not pick
            ' the change date.
            Dim tariifEndDateHtmlStr As String = "-"
            If (Math.Abs((Usr.Billing.NextTarifChangeDate - Now).TotalDays) < 9999 And (Usr.Billing.NextTarifChangeDate - Now).TotalMinutes) > 3 Then
                ' The Date is turned into text with the current culture's default format.
                tariifEndDateHtmlStr = Usr.Billing.NextTarifChangeDate
            End If

            Dim CurServicesStr As New Text.StringBuilder
            For Each CurServiceInfo As CurServiceInfo In Usr.Billing.CurServices
                Dim NextFeeDate As String = ""
                Dim FirstValidPayDate As Date = Nothing
                Dim NextPayDate As Date = Nothing
                Dim DstService As CustomServiceInfo = CurServiceInfo.DstService
                Dim parentSevice As Long = 0
                If Not IsNothing(DstService) Then

                    ' For services with a removal period, FirstValidPayDate becomes LastFeeDate
                    ' plus that period, but only while the period has not run out. Example: a
                    ' period of 30 with the last fee 10 days ago gives DaysToRemove 20 and a date
                    ' 20 days ahead. A last fee 35 days ago gives -5, and the date stays Nothing.
                    If DstService.GetoutAfterPeriod > 0 Then
                        Dim daysPassed As Single = (Now - CurServiceInfo.StartDate).TotalDays \ DstService.GetoutAfterPeriod
                        Dim DaysToRemove As Single = CSng(DstService.GetoutAfterPeriod - (Now - CurServiceInfo.LastFeeDate).TotalDays)
                        If DaysToRemove > 0 Then
                            Try
                                ' A period above 9999 is skipped, and a failing AddDays, for
                                ' example one past Date.MaxValue, is logged. Either way the date
                                ' stays Nothing.
                                If DstService.GetoutAfterPeriod <= 9999 Then
                                    FirstValidPayDate = CurServiceInfo.LastFeeDate.AddDays(DstService.GetoutAfterPeriod)
                                End If
                            Catch ex As Exception
                                ErrorToLog(ex)
                            End Try
                        End If
                    End If

                    ' A fee date is computed only for services that disable after a period and
                    ' whose PlanedState is the text 'False'. The user's day lists are copied into
                    ' new List instances before they are passed on, so the callee does not receive
                    ' the user's own collections.
                    If DstService.DisableAfterPeriod And CurServiceInfo.PlanedState = "False" Then
                        Dim DaysInLastMonthWithNegativeBallance As New List(Of Date)
                        Dim DaysInLastMonthWithPositiveBallance As New List(Of Date)
                        DaysInLastMonthWithNegativeBallance.AddRange(Usr.Billing.DaysInLastMonthWithNegativeBallance2)
                        DaysInLastMonthWithPositiveBallance.AddRange(Usr.Billing.DaysInLastMonthWithPositiveBallance2)
                        NextPayDate = BG_Fee.GetNextServiceFeeDateFromDate(Usr, DstService, CurServiceInfo.LastFeeDate, DaysInLastMonthWithNegativeBallance, DaysInLastMonthWithPositiveBallance, False)

                    End If
                    parentSevice = DstService.RootService
                End If
                ' A Date set to Nothing equals Date.MinValue. When neither date was set, the field
                ' becomes the integer 0, stored as '0'. Otherwise the later date is formatted.
                ' Example: a removal date 10 days ahead and a pay date 3 days ahead give a
                ' positive difference, so the removal date wins. When only NextPayDate is set, the
                ' difference is negative and NextPayDate is used.
                If FirstValidPayDate = Nothing And NextPayDate = Nothing Then
                    NextFeeDate = 0
                Else
                    If (FirstValidPayDate - NextPayDate).TotalSeconds > 0 Then
                        NextFeeDate = FirstValidPayDate.ToString("dd.MM.yyyy HH:mm")
                    Else
                        NextFeeDate = NextPayDate.ToString("dd.MM.yyyy HH:mm")
                    End If
                End If

                ' An empty planned state is set to 0, stored as '0', on the service object itself.
                ' The change therefore stays after this call, and the Append below always takes
                ' the PlanedState branch.
                If CurServiceInfo.PlanedState.Length = 0 Then
                    CurServiceInfo.PlanedState = 0
                End If
                ' The fee algorithm is written as its integer value. The personal fee is rounded
                ' to two places with banker's rounding, because this Math.Round call gives no
                ' MidpointRounding.
                CurServicesStr.Append(CurServiceInfo.DstGUID.ToString & "|" & NextFeeDate & "|" & If(CurServiceInfo.PlanedState.Length = 0, " ", CurServiceInfo.PlanedState) & "|" & parentSevice & "|" & CInt(CurServiceInfo.PersonalFeeAlgoritm) & "|" & Math.Round(CurServiceInfo.PersonalFee, 2) & "/*")
            Next

            ' One builder per attribute of an IP_MAC entry. Each builder gets one ';'-terminated
            ' value per entry, so position k in every list refers to the same entry.
            Dim curLogin As New Text.StringBuilder
            Dim curPass As New Text.StringBuilder
            Dim curIPstr As New Text.StringBuilder
            Dim curPPP_IPstr As New Text.StringBuilder
            Dim curMACstr As New Text.StringBuilder
            Dim curComment As New Text.StringBuilder
            Dim curCallerID As New Text.StringBuilder
            Dim IsWhiteIP As New Text.StringBuilder
            Dim curGUid As New Text.StringBuilder

            ' The IP list starts with an extra ';'. After the trailing separator is trimmed, two
            ' entries give ';a;b', and no entries give an empty string.
            curIPstr.Append(";")
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                curIPstr.Append(Usr.Autorize.IP_MAC.Item(i).RealIP & ";")
                ' The PPP address is written only while the user is connected. Otherwise the slot
                ' is empty but its ';' stays, so the positions still line up with the other lists.
                curPPP_IPstr.Append(If(Usr.Billing.Connected, Usr.Autorize.IP_MAC.Item(i).PPP_IP, "") & ";")
                curMACstr.Append(Usr.Autorize.IP_MAC.Item(i).MAC & ";")
                ' Entry 0 uses the account's main login and password. Every further entry uses its
                ' own additional credentials.
                curLogin.Append(If(i = 0, Usr.Autorize.Login, Usr.Autorize.IP_MAC.Item(i).AdditionalCrendential.Login) & ";")
                curPass.Append(If(i = 0, Usr.Autorize.Pass, Usr.Autorize.IP_MAC.Item(i).AdditionalCrendential.Pass) & ";")
                ' A ';' inside a comment or caller ID becomes ':', so the separator count of these
                ' lists stays equal to the entry count.
                curComment.Append(Usr.Autorize.IP_MAC.Item(i).Comment.Replace(";", ":") & ";")
                curCallerID.Append(Usr.Autorize.IP_MAC.Item(i).CallerID.Replace(";", ":") & ";")
                IsWhiteIP.Append(Int(Usr.Autorize.IP_MAC.Item(i).IsWhiteIP) & ";")
                curGUid.Append(Usr.Autorize.IP_MAC.Item(i).GUID & ";")
            Next
            ' Days until the stop. A value of 9999 or more is treated further down as no stop
            ' date.
            Dim ToDisconnect = 0
            ToDisconnect = Usr.ActiveState.DaysToStop3

            ' Only the MAC, IP and PPP lists lose their final ';'. The login, password, comment,
            ' caller ID, white-IP and GUID lists keep it, so readers of those fields see a
            ' trailing separator.
            If curMACstr.Length > 0 Then curMACstr.Length -= 1 'remove last ";"
            If curIPstr.Length > 0 Then curIPstr.Length -= 1 'remove last ";"
            If curPPP_IPstr.Length > 0 Then curPPP_IPstr.Length -= 1 'remove last ";"

            ' First payload. Fields are separated by '||' and read by position, so a new field
            ' belongs at the end, or every later position shifts for the reader.
            Dim strr As New Text.StringBuilder

            strr.Append(Usr.PersonalInfo.Contract)
            strr.Append("||")
            strr.Append(Usr.PersonalInfo.Passport)
            strr.Append("||")
            strr.Append(Usr.PersonalInfo.Address)
            strr.Append("||")
            strr.Append(Usr.PersonalInfo.MobileTel)
            strr.Append("||")
            strr.Append(Usr.PersonalInfo.Mail)
            strr.Append("||")
            ' Connection type label. HotSpot wins over dial-in, dial-in shows its configured name,
            ' and anything else is 'IP + MAC'. The same text is written again later, and further
            ' down it is mapped to a display label.
            Dim typeStr As String = If(Usr.Autorize.HotSpot, "HotSpot", If(Usr.Autorize.DialIn, Usr.Autorize.DialInName, "IP + MAC"))
            strr.Append(typeStr)
            strr.Append("||")
            strr.Append(curMACstr.ToString)
            strr.Append("||")
            strr.Append(Usr.ActiveState.WebAutorized)
            strr.Append("||")
            strr.Append(Usr.Autorize.Client)
            strr.Append("||")
            ' A '|' in free-text comments becomes 'l', so a comment cannot create a false '||'
            ' boundary. The same is done for Comments2, Comments3 and Comments4.
            strr.Append(Usr.PersonalInfo.Comments.Replace("|", "l"))
            strr.Append("||")
            ' Boolean.ToString gives 'True' or 'False', which is lowered to 'true' or 'false'.
            strr.Append(Usr.Billing.AutoPromisePay.ToString.ToLower)
            strr.Append("||")
            strr.Append(changerStr)
            strr.Append("||")
            strr.Append(CurServicesStr)
            strr.Append("||")
            strr.Append(resetCashSpeedSt)
            strr.Append("||")
            strr.Append(speedStr)
            strr.Append("||")
            Dim index As Integer = CInt(Usr.Ind)
            strr.Append(CStr(index))
            strr.Append("||")
            ' The credit is written negated and rounded away from zero: a credit of 100 appears as
            ' -100.
            strr.Append(-Math.Round(Usr.Billing.MyCredit, 2, MidpointRounding.AwayFromZero))
            strr.Append("||")
            strr.Append(CStr(Usr.MonthTrafLimits.CurMonthStart))
            strr.Append("||")

            ' Traffic is divided by Kbit_Size squared, rounded to a whole number and grouped in
            ' threes from the right. The loop starts three characters from the end. The body
            ' subtracts 2 and Next subtracts 1, so each pass moves 3 left: '1234567' becomes '1234
            ' 567' and then '1 234 567'. A value of three or fewer digits starts below 1 and stays
            ' unchanged.
            Dim total_traf_in As String = Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_in.Length - 3 To 1 Step -1
                total_traf_in = total_traf_in.Insert(i, " ")
                i -= 2
            Next
            Dim total_traf_out As String = Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_out.Length - 3 To 1 Step -1
                total_traf_out = total_traf_out.Insert(i, " ")
                i -= 2
            Next
            ' Incoming and outgoing month totals, joined with ' / ' and followed by the localized
            ' unit label Strings_WEB(540).
            strr.Append(total_traf_in & " / " & total_traf_out & " " & Strings_WEB(540))
            strr.Append("||")
            strr.Append(Usr.Autorize.Date2)
            strr.Append("||")
            strr.Append(Usr.Billing.PersonalFee)
            strr.Append("||")
            strr.Append(Usr.Billing.Connected)
            strr.Append("||")
            strr.Append(Usr.ActiveState.TIClientGUID)
            strr.Append("||")
            ' Second copy of the connection type text; readers address each copy by its own
            ' position.
            strr.Append(typeStr)
            strr.Append("||")

            ' For tariffs that split the monthly price over days, the port charge is shown per day
            ' of the current month. A charge of 300 in a 30-day month gives 10.
            Dim nowMonthDays As Integer = DateTime.DaysInMonth(Today.Year, Today.Month)
            If Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                strr.Append(Math.Round(Usr.Billing.Tarif.PortPay / nowMonthDays, 2, MidpointRounding.AwayFromZero))
            Else
                strr.Append(Math.Round(Usr.Billing.Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
            End If

            strr.Append("||")

            strr.Append(Usr.PersonalInfo.Comments2.Replace("|", "l"))
            strr.Append("||")

            strr.Append(Usr.PersonalInfo.Comments3.Replace("|", "l"))
            strr.Append("||")

            ' Both algorithm settings are written as their integer enum values.
            strr.Append(CInt(Usr.Billing.PersonalCreditAlgoritm))
            strr.Append("||")

            strr.Append(CInt(Usr.Billing.PersonalFeeAlgoritm))
            strr.Append("||")

            Dim DelayedPayPrevSumm As Single = 0
            Dim delayedPayInfo As DelayedFeeInfo = Nothing
            Dim delayedIsActive As Boolean = False
            ' delayedPayInfo stays Nothing unless a promised payment is active. The stop-date
            ' adjustment and the services list further down test it before use.
            If IsPromisedPay(Usr) Then
                delayedPayInfo = FindDelayedPayFromGUID(Usr.Billing.DelayedFeeGUID)

                'If fast return => money not for next pay time => delayedPayFast = 0
                If Not IsNothing(delayedPayInfo) Then DelayedPayPrevSumm = CSng(If(delayedPayInfo.FastReturn_NoFee, delayedPayInfo.DelayedFeeCost, 0))
            End If
            ' The earlier promised-payment size, plus the active promised payment's cost when that
            ' one has fast return without fee. Example: a size of 50 and a cost of 20 with fast
            ' return gives 70. Without fast return, 50 is written.
            strr.Append(Math.Round(Usr.Billing.DelayedPayPrevSize + DelayedPayPrevSumm, 2, MidpointRounding.AwayFromZero))

            ' The flag is set only when the tariff shows traffic limits and at least one month or
            ' day minimum-limit flag is raised.
            Dim liPromiseNeeded As Boolean = False
            If Not Usr.Billing.Tarif.HideTrafficLimits Then
                If Usr.MonthTrafLimits.MinimumLimitRx Or Usr.MonthTrafLimits.MinimumLimitTx Or Usr.DayTrafLimits.MinimumLimitRx Or Usr.DayTrafLimits.MinimumLimitTx Then
                    liPromiseNeeded = True
                End If
            End If
            strr.Append("||")
            strr.Append(Int(liPromiseNeeded))
            strr.Append("||")
            strr.Append(Int(ToDisconnect))
            strr.Append("||")

            ' The linked ID is taken from the group only when the group has a name; otherwise it
            ' stays 0. It is written only when FindLiqpayFromGUID finds it (an index above -1).
            ' Otherwise '-1' is written.
            Dim linkedLiqpay As Long
            If Usr.Billing.Group.Name.Length > 0 Then linkedLiqpay = Usr.Billing.Group.LinkedLiqpay
            strr.Append(If(FindLiqpayFromGUID(linkedLiqpay) > -1, linkedLiqpay, "-1"))
            strr.Append("||")

            strr.Append(Usr.PersonalInfo.Comments4.Replace("|", "l"))
            strr.Append("||")
            strr.Append(Usr.Billing.PersonalCredit)
            strr.Append("||")
            strr.Append(Int(Usr.Billing.StatusON))
            strr.Append("||")
            strr.Append(Usr.PersonalInfo.Skype)
            strr.Append("||")

            strr.Append(Usr.Autorize.InterfaseName)
            strr.Append("||")

            ' Same grouping into threes as the month totals, here for the day counters and below
            ' for the lifetime Billing counters.
            Dim total_traf_in2 As String = Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_in2.Length - 3 To 1 Step -1
                total_traf_in2 = total_traf_in2.Insert(i, " ")
                i -= 2
            Next

            Dim total_traf_out2 As String = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_out2.Length - 3 To 1 Step -1
                total_traf_out2 = total_traf_out2.Insert(i, " ")
                i -= 2
            Next

            strr.Append(total_traf_in2 & " / " & total_traf_out2 & " " & Strings_WEB(540))
            strr.Append("||")


            Dim total_traf_in3 As String = Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_in3.Length - 3 To 1 Step -1
                total_traf_in3 = total_traf_in3.Insert(i, " ")
                i -= 2
            Next

            Dim total_traf_out3 As String = Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero).ToString
            For i = total_traf_out3.Length - 3 To 1 Step -1
                total_traf_out3 = total_traf_out3.Insert(i, " ")
                i -= 2
            Next

            strr.Append(total_traf_in3 & " / " & total_traf_out3 & " " & Strings_WEB(540))
            strr.Append("||")

            ' The displayed day and month limits start from the user's own values. When the user
            ' has no personal speed and has a named tariff, the tariff limits are used instead,
            ' plus bonus traffic scaled by Kbit_Size squared.
            Dim speedDayRx As Double = Convert.ToDouble(Usr.DayTrafLimits.MaxDayTraffic)
            Dim speedMonthRx As Double = Convert.ToDouble(Usr.MonthTrafLimits.MaxMonthTraffic)

            If Not Usr.Billing.UsePersonalSpeed And Usr.Billing.Tarif.Name.Length > 0 Then
                speedDayRx = Convert.ToDouble(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic) + (Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size))
                speedMonthRx = Convert.ToDouble(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic) + (Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size))
            End If

            ' Rounded to two places away from zero, with the same unit label as the traffic
            ' totals.
            strr.Append(Math.Round(speedDayRx, 2, MidpointRounding.AwayFromZero) & " " & Strings_WEB(540))
            strr.Append("||")
            strr.Append(Math.Round(speedMonthRx, 2, MidpointRounding.AwayFromZero) & " " & Strings_WEB(540))
            strr.Append("||")

            Dim str1 = ""
            Dim str2 = ""
            Dim date1 As Date = Nothing
            Dim date2 As Date = Date.MaxValue

            ' A date text under 8 characters, or one IsDate rejects, leaves the string empty,
            ' date1 at MinValue and date2 at MaxValue. These defaults then feed the UNIX time
            ' fields below.
            If Usr.Autorize.Date1.Length > 7 Then
                If IsDate(Usr.Autorize.Date1) Then
                    date1 = CType(Usr.Autorize.Date1, Date)
                    str1 = date1.ToString("yyyy-MM-dd")
                End If
            End If
            If Usr.Autorize.Date2.Length > 7 Then
                If IsDate(Usr.Autorize.Date2) Then
                    date2 = CType(Usr.Autorize.Date2, Date)
                    ' A year whose digits contain '999', such as 2999 or 9999, is replaced with
                    ' Date.MaxValue before formatting.
                    If date2.Year.ToString.Contains(999) Then date2 = Date.MaxValue
                    str2 = date2.ToString("yyyy-MM-dd")
                End If
            End If

            strr.Append(str1)
            strr.Append("||")

            strr.Append(str2)
            strr.Append("||")

            ' Estimated monthly charge, appended much later. For per-day tariffs the daily fee is
            ' multiplied by the days of the current month, and for other tariffs the fee itself is
            ' used. A daily 10 in a 31-day month gives 310.
            Dim plan_payment As Single = 0

            ' Only this branch writes a localized next-fee note after the fee field, and only when
            ' day cost plus port charge is not zero. The other branch leaves that position empty.
            ' Both end with '||', and the extra '||' below closes the note position, so the later
            ' field positions match in both cases.
            If Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Then
                Dim tmp1 As Single = 0
                ' The first two elements of the returned Decimal array are added to form the
                ' per-period fee. This branch passes Now explicitly, and the other relies on the
                ' callee's default.
                Dim res9 As Decimal() = GetPersonalFeeSize(Usr, Nothing, Now)
                tmp1 = res9(0) + res9(1)
                plan_payment = tmp1 * DateTime.DaysInMonth(Today.Year, Today.Month)
                strr.Append(Math.Round(tmp1, 2, MidpointRounding.AwayFromZero))
                strr.Append("||")
                Dim nextFeeCost As Single
                nextFeeCost = CSng(Math.Round(Usr.Billing.Tarif.DayCost + Usr.Billing.Tarif.PortPay, 2, MidpointRounding.AwayFromZero))
                If Not nextFeeCost = 0 Then
                    strr.Append(String.Format(Strings_WEB(1150), nextFeeCost & " " & MyParams.CurrencyName))
                End If
            Else
                Dim tmp1 As Single = 0
                Dim res9 As Decimal() = GetPersonalFeeSize(Usr, Nothing)
                tmp1 = res9(0) + res9(1)

                If Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everyday Then
                    plan_payment = tmp1 * DateTime.DaysInMonth(Today.Year, Today.Month)
                Else
                    plan_payment = tmp1
                End If
                strr.Append(Math.Round(tmp1, 2, MidpointRounding.AwayFromZero))
                strr.Append("||")
            End If

            strr.Append("||")

            ' Last activity, last cash addition and creation time, followed by the two
            ' authorization dates, all as UNIX times. The dates use the MinValue and MaxValue
            ' defaults when their text was unusable.
            strr.Append(DateToUNIXtime(Usr.ActiveState.LastActiveTime))
            strr.Append("||")
            strr.Append(DateToUNIXtime(Usr.Billing.LastCashAdd))
            strr.Append("||")
            strr.Append(DateToUNIXtime(Usr.Billing.CreationDate))
            strr.Append("||")
            strr.Append(DateToUNIXtime(date1))
            strr.Append("||")
            strr.Append(DateToUNIXtime(date2))
            strr.Append("||")

            ' The same day and month counters again as plain whole numbers without spacing, so a
            ' reader can compute with them instead of parsing the display text.
            strr.Append(Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero))
            strr.Append("||")
            strr.Append(Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero))
            strr.Append("||")
            strr.Append(Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero))
            strr.Append("||")
            strr.Append(Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 0, MidpointRounding.AwayFromZero))
            strr.Append("||")

            ' Lowest allowed balance. By default it is the credit. When the tariff blocks users
            ' without money for the next charge, day cost and port charge are subtracted: a credit
            ' of 100, a day cost of 10 and a port charge of 5 give 85.
            Dim MinBal As Single = Usr.Billing.MyCredit
            If Usr.Billing.Tarif.BlockIfNoMoneyToPay = True Then MinBal = -Usr.Billing.Tarif.DayCost - Usr.Billing.Tarif.PortPay + Usr.Billing.MyCredit
            strr.Append(Math.Round(MinBal, 2, MidpointRounding.AwayFromZero))
            strr.Append("||")

            ' Next tariff fee date. It is reused for the fallback payment window, the stop-date
            ' comparison, the scheduled-payment sums and the displayed tariff end.
            Dim tariffEndDate As Date = BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now)
            Dim nextCash As Single = GetNextCash(Usr)
            ' Commas become dots so the number's text does not depend on the server culture. The
            ' same replacement is used for the other money fields below.
            strr.Append(Math.Round(nextCash, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            strr.Append("||")
            ' The creation time is written a second time, in a later position.
            strr.Append(DateToUNIXtime(Usr.Billing.CreationDate))
            strr.Append("||")

            Dim nextCash3 = GetNextCash3(Usr)
            strr.Append(nextCash3)
            strr.Append("||")

            strr.Append(Int(Usr.Autorize.Enabled))
            strr.Append("||")

            strr.Append(Math.Round(Usr.Billing.MyCredit, 2, MidpointRounding.AwayFromZero))
            strr.Append("||")


            ' Daily limit text. The tariff limit plus bonus is used when it rounds above zero and
            ' is not hidden. Otherwise the user's own limit plus bonus is used when that rounds
            ' above zero. Otherwise the field is empty. A positive but hidden tariff limit also
            ' falls through to the user's limit. The '||' after it is written in every case.
            If Math.Round(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic, 0, MidpointRounding.AwayFromZero) > 0 And Not Usr.Billing.Tarif.HideTrafficLimits Then
                Dim tmpb = Math.Round(Convert.ToDouble(Usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic) + (Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 0, MidpointRounding.AwayFromZero).ToString
                For i = tmpb.Length - 3 To 1 Step -1 : tmpb = tmpb.Insert(i, " ") : i -= 2 : Next
                strr.Append(tmpb & " " & Strings_WEB(540))
            ElseIf Math.Round(Usr.DayTrafLimits.MaxDayTraffic, 0, MidpointRounding.AwayFromZero) > 0 Then
                Dim tmpb = Math.Round(Convert.ToDouble(Usr.DayTrafLimits.MaxDayTraffic) + (Usr.DayTrafLimits.BonusDayTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 0, MidpointRounding.AwayFromZero).ToString
                For i = tmpb.Length - 3 To 1 Step -1 : tmpb = tmpb.Insert(i, " ") : i -= 2 : Next
                strr.Append(tmpb & " " & Strings_WEB(540))
            Else
                strr.Append("")
            End If
            strr.Append("||")

            ' Same three-way choice as the daily limit, for the monthly limit.
            If Math.Round(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic, 0, MidpointRounding.AwayFromZero) > 0 And Not Usr.Billing.Tarif.HideTrafficLimits Then
                Dim tmpb = Math.Round(Convert.ToDouble(Usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic) + (Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 0, MidpointRounding.AwayFromZero).ToString
                For i = tmpb.Length - 3 To 1 Step -1 : tmpb = tmpb.Insert(i, " ") : i -= 2 : Next
                strr.Append(tmpb & " " & Strings_WEB(540))
            ElseIf Math.Round(Usr.MonthTrafLimits.MaxMonthTraffic, 0, MidpointRounding.AwayFromZero) > 0 Then
                Dim tmpb = Math.Round(Convert.ToDouble(Usr.MonthTrafLimits.MaxMonthTraffic) + (Usr.MonthTrafLimits.BonusMonthTrafRx / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 0, MidpointRounding.AwayFromZero).ToString
                For i = tmpb.Length - 3 To 1 Step -1 : tmpb = tmpb.Insert(i, " ") : i -= 2 : Next
                strr.Append(tmpb & " " & Strings_WEB(540))
            Else
                strr.Append("")
            End If
            strr.Append("||")
            strr.Append(Int(Usr.Autorize.DialIn))
            strr.Append("||")

            ' Recommended payment up to the next tariff fee date. The six Boolean flags are passed
            ' by position and are read by the callee.
            Dim recommededPay As Single = GetRecomededPayFromDate(Usr, BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now), True, True, False, False, False, False)

            strr.Append(Math.Round(recommededPay, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            strr.Append("||")
            Dim totalCos1 As Single = 0

            ' Sum of the personal fees of all attached services that still resolve to a service
            ' definition. Entries without DstService add nothing.
            For d = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim curServiceItem As CurServiceInfo = Usr.Billing.CurServices.Item(d)
                Dim CustomService As CustomServiceInfo = curServiceItem.DstService
                If Not IsNothing(CustomService) Then
                    totalCos1 += GetPersonalServiceFeeSize(Usr, CustomService, curServiceItem)
                End If
            Next

            strr.Append(Math.Round(totalCos1, 2, MidpointRounding.AwayFromZero))
            strr.Append("||")

            Dim liqpay_ip = ""
            Dim liq_i As Settings.Connection = Nothing
            Dim PointN As Integer = -1

            ' The loop runs backwards and overwrites on each match. When the user is linked to
            ' several connection points, the one with the lowest index wins. With no link, PointN
            ' stays -1, the address stays empty and liq_i stays Nothing.
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If Usr.Billing.LinkedToTik2(i) Then
                    liqpay_ip = MyParams.ConnectParams.Item(i).HotSpotIP
                    liq_i = MyParams.ConnectParams.Item(i)
                    PointN = i
                End If
            Next

            strr.Append(liqpay_ip)
            strr.Append("||")

            Dim delayedPayLen As Integer = 0
            Dim delayedPayCost As Single = 0
            Dim delayedPayAddCash As Single = 0
            Dim delayedPayOneInMonth As Int32 = 0
            Dim delayedPayWhenFirst As Int32 = 0
            Dim delayedPayIfPayLarger As Int32 = 0
            Dim delayedPayFast As Int32 = 0
            ' Promised-payment terms of the current tariff, written as seven consecutive fields.
            ' The amount added comes from days when CashFromDays is set, and from the fixed
            ' DelayedFeeAddMoney otherwise. The fast-return size is 0 unless FastReturn_NoFee is
            ' set. delayedPayWhenFirst is always 1.
            With Usr.Billing.Tarif.DelayedFee
                delayedPayLen = CInt(.DelayedFeeLen)
                delayedPayCost = .DelayedFeeCost
                delayedPayAddCash = CSng(Math.Round(If(.CashFromDays, GetAutoPromisePaySum(Usr, 0, False, 0, Usr.Billing.BlockedWithNoMoney), .DelayedFeeAddMoney), 2, MidpointRounding.AwayFromZero))
                delayedPayOneInMonth = Int(.DelayedFeeOnlyOneInMonth)
                delayedPayWhenFirst = 1
                delayedPayIfPayLarger = Int(.IfPayLarger)
                delayedPayFast = CInt(If(.FastReturn_NoFee, Int(.FastReturn_NoFee_Size), 0))
            End With

            strr.Append(delayedPayLen)
            strr.Append("||")

            strr.Append(delayedPayCost)
            strr.Append("||")

            strr.Append(delayedPayAddCash)
            strr.Append("||")

            strr.Append(delayedPayOneInMonth)
            strr.Append("||")

            strr.Append(delayedPayWhenFirst)
            strr.Append("||")

            strr.Append(delayedPayIfPayLarger)
            strr.Append("||")

            strr.Append(delayedPayFast)
            strr.Append("||")

            ' When the money account exists and the setting prefers it, the account's
            ' recommendation is used; otherwise GetRecomendedPay is called. The non-short-circuit
            ' And is harmless here, because its second operand does not touch mAcc.
            Dim recPayment As Single = 0
            Dim mAcc = Usr.Billing.MoneyAccountObj
            If Not IsNothing(mAcc) And MyParams.FullPayRecomendationOnMoneyAcc = True Then
                recPayment = mAcc.RecomendedPay
            Else
                recPayment = GetRecomendedPay(Usr)
            End If

            ' Fallback when no recommendation results. Scheduled payments due by the balance date
            ' are added to the balance, plus the credit when configured, minus 0.01, and a
            ' negative total is the amount to pay. Example: a balance of -20, no credit and one
            ' payment of +5 in time give 5 - 20.01 = -15.01, so 15.01 is recommended.
            If recPayment = 0 Then
                Dim balDate As Date = tariffEndDate
                ' The window ends at the tariff end date, but never more than 7 days ahead: after
                ' that it is cut to today plus 7 days plus FeeDivSecs seconds.
                If (balDate - Now).TotalDays > 7 Then
                    balDate = Today.AddDays(7).AddSeconds(Usr.Billing.FeeDivSecs)
                End If
                Dim paysInFuture As Single = 0
                For Each sch In Usr.Billing.ScheduledPaying
                    If Not IsNothing(sch) Then
                        If (sch.PayDate - balDate).TotalSeconds <= 0 Then
                            paysInFuture += sch.PaySize
                        End If
                    End If
                Next
                paysInFuture += Math.Round(Usr.Billing.Money + If(MyParams.RocomendedSummWithCredit, Usr.Billing.MyCredit, 0) - 0.01, 2, MidpointRounding.AwayFromZero)
                If paysInFuture < 0 Then recPayment = CSng(Math.Round(-paysInFuture, 2, MidpointRounding.AwayFromZero))
            End If

            ' recPayment is reused below for the remaining-balance field and for the
            ' commission-adjusted sum.
            strr.Append(recPayment.ToString.Replace(",", "."))
            strr.Append("||")

            ' Reservation end: start plus the minimum reserving days. It stays at MinValue when
            ' there is no reservation, when the start is MaxValue or when AddDays fails. The raw
            ' Date is appended, so its text follows the current culture.
            Dim reservingFinishDate As Date = Date.MinValue
            If Not IsNothing(Usr.Billing.Reserving) Then
                Try
                    If Usr.Billing.ReservationStart <> Date.MaxValue Then
                        reservingFinishDate = Usr.Billing.ReservationStart.AddDays(Usr.Billing.Reserving.MinReservingDays)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If

            strr.Append(reservingFinishDate)
            strr.Append("||")

            ' The default is the first entry of MyParams.Yandexes. A named group overrides it with
            ' its own link, even when that link is 0.
            Dim linkedYandex As Long
            If MyParams.Yandexes.Count > 0 Then linkedYandex = MyParams.Yandexes.Item(0).GUID
            If Usr.Billing.Group.Name.Length > 0 Then linkedYandex = Usr.Billing.Group.LinkedYandex
            strr.Append(linkedYandex)
            strr.Append("||")

            strr.Append(Usr.Billing.StartMeAt1St)
            Dim typeStr1 = typeStr
            ' typeStr is 'HotSpot', 'IP + MAC' or the dial-in name. Only the lowercase dial-in
            ' names listed here get a display label, and any other value is written unchanged.
            Select Case typeStr
                Case "any" : typeStr1 = "PPP Any"
                Case "async" : typeStr1 = "Async"
                Case "l2tp" : typeStr1 = "L2TP"
                Case "ovpn" : typeStr1 = "OVPN"
                Case "pppoe" : typeStr1 = "PPPoE"
                Case "pptp" : typeStr1 = "PPTP"
                Case "sstp" : typeStr1 = "SSTP"
            End Select
            strr.Append("||")
            strr.Append(typeStr1)
            strr.Append("||")

            ' Set when the tariff end date and DaysToStop2 are more than one minute apart.
            Dim liPayIfNeg As Boolean = Math.Abs((tariffEndDate - Usr.ActiveState.DaysToStop2).TotalMinutes) > 1
            strr.Append(Int(liPayIfNeg))
            strr.Append("||")

            ' Balance left after paying the recommendation. A balance of 30 with a recommendation
            ' of 15.01 gives 14.99.
            strr.Append(Math.Round(Usr.Billing.Money - recPayment, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            strr.Append("||")

            strr.Append(Usr.Billing.SmotreshkaLogin)
            strr.Append("||")

            Dim tmpSmDate = Today
            Try
                tmpSmDate = If(ToDisconnect >= 9999, Date.MaxValue, Today.AddDays(ToDisconnect).AddSeconds(Usr.Billing.FeeDivSecs))
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            If Usr.Autorize.Date2.Length > 0 Then
                If IsDate(Usr.Autorize.Date2) Then
                    Dim _usrDate = CType(Usr.Autorize.Date2, Date)
                    If tmpSmDate > _usrDate Then
                        tmpSmDate = _usrDate
                    End If
                End If
            End If

            Try
                If Not IsNothing(delayedPayInfo) Then
                    If Usr.Billing.DelayedPayPrevStart.AddDays(delayedPayInfo.DelayedFeeLen) < tmpSmDate Then
                        If Usr.Billing.Money - Usr.Billing.DelayedPayPrevSize + DelayedPayPrevSumm <= -Usr.Billing.MyCredit Then
                            tmpSmDate = Usr.Billing.DelayedPayPrevStart.AddDays(delayedPayInfo.DelayedFeeLen)
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            ' The stop moment is taken from DaysToStop2 and converted to UNIX time.
            strr.Append(DateToUNIXtime(Usr.ActiveState.DaysToStop2))
            strr.Append("||")

            ' The service builder is emptied and refilled with services the user does not have.
            ' Code 0 marks a one-start service already used, code 1 one that balance plus credit
            ' cannot cover, and code 2 a friendly-access service when the tariff does not allow
            ' it. Affordable, unused services get no record.
            CurServicesStr.Length = 0
            For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                Dim cur_service As CustomServiceInfo = MyParams.ClientServices.Item(i)

                ' Attached services jump to the label at the end of the outer loop body. A
                ' Continue For here would only continue the inner For Each.
                For Each CurServiceInfo As CurServiceInfo In Usr.Billing.CurServices
                    If CurServiceInfo.DstGUID = cur_service.GUID Then
                        GoTo CONTINUE_FOR3
                    End If
                Next

                ' A service marked as one start per client that appears in EarlyActivatedServices
                ' is reported with code 0 and not checked for cost.
                If cur_service.OneStartPerClinet = True Then
                    If Usr.Billing.EarlyActivatedServices.IndexOf(cur_service.GUID) > -1 Then
                        CurServicesStr.Append(cur_service.GUID & "|0/*")
                        Continue For
                    End If
                End If

                ' For pre-paid services the first period's charge, pay2, counts toward the
                ' required amount, but only when no 'after N payments' rule applies; otherwise
                ' pay2 stays 0. Example: a start cost of 10 and pay2 of 20 need more than 30, so a
                ' balance of 15 with a credit of 10, giving 25, writes code 1.
                If cur_service.PayTime = PayTimeInfo.PreFee Then
                    Dim pay2 As Single = 0
                    'Feed AFTER payment
                    Dim StartCostOK As Boolean = False
                    If cur_service.FeeAfterNpays <= 0 Then GetServicePayOnEnableSumm(cur_service, Usr, pay2, StartCostOK)

                    If Usr.Billing.Money + Usr.Billing.MyCredit <= cur_service.StartCost + pay2 Then
                        CurServicesStr.Append(cur_service.GUID & "|1/*")
                    End If
                Else
                    If Usr.Billing.Money + Usr.Billing.MyCredit <= cur_service.StartCost Then
                        CurServicesStr.Append(cur_service.GUID & "|1/*")
                    End If
                End If
CONTINUE_FOR3:
            Next
            ' Friendly-access services are listed with code 2 whenever the current tariff does not
            ' use friendly access, whether or not they got a record above.
            If Not Usr.Billing.Tarif.UseFriendlyAccess Then
                For i = MyParams.ClientServices.Count - 1 To 0 Step -1
                    Dim cur_service As CustomServiceInfo = MyParams.ClientServices.Item(i)
                    If cur_service.ServiceType = CustomServiceInfo.ServiceTypeInfo.FriendlyAccess Then
                        CurServicesStr.Append(cur_service.GUID & "|2/*")
                    End If
                Next
            End If

            strr.Append(CurServicesStr)
            strr.Append("||")
            ' Writes 1 only when the setting requires passport data and either the full name has
            ' fewer than 5 characters or PassportVidan has fewer than 3. Otherwise it writes 0.
            If MyParams.NoAccessWithoutPassport Then
                If Usr.PersonalInfo.FIO2.Length < 5 Or Usr.PersonalInfo.PassportVidan.Length < 3 Then
                    strr.Append(1)
                Else
                    strr.Append(0)
                End If
            Else
                strr.Append(0)
            End If
            strr.Append("||")
            strr.Append(Int(turboPeriodPassed))
            strr.Append("||")

            'PPP Traffic traffIN, traffOut; month traffIN, traffOut; summ traffIn, traffOut
            Dim strTrafficSizesStr = New Text.StringBuilder
            ' Six numbers per IP_MAC entry: day in and out, month in and out, total in and out.
            ' Each is scaled by Kbit_Size squared and rounded to two places. Entries are joined
            ' with ';' as well, so the reader splits into groups of six.
            For i As Integer = 0 To Usr.Autorize.IP_MAC.Count - 1
                If i > 0 Then strTrafficSizesStr.Append(";")
                strTrafficSizesStr.Append(Math.Round(Usr.Autorize.IP_MAC.Item(i).CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC.Item(i).CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC.Item(i).CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC.Item(i).CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC.Item(i).Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero) & ";" & Math.Round(Usr.Autorize.IP_MAC.Item(i).TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero))
            Next
            ' Commas are replaced inside the builder before it is appended, and the builder is
            ' then dropped.
            strr.Append(strTrafficSizesStr.Replace(",", "."))
            strr.Append("||")
            strTrafficSizesStr.Clear() : strTrafficSizesStr = Nothing

            ' Recommended payment plus the configured online commission percentage: 100 with 2
            ' percent gives 102. A failure here is ignored, which leaves the field empty but keeps
            ' its '||'.
            Try
                Dim SummPay As String = recPayment * (1 + MyParams.OnlinePayComm_Privat24 / 100)
                strr.Append(SummPay.Replace(",", "."))
            Catch ex As Exception
            End Try
            strr.Append("||")

            ' Amount to pay by tomorrow. For a blocked user on a per-day tariff that needs a month
            ' payment after a block, the stored RecomendedPay is the minimum. When the current
            ' tariff is the block tariff, the stored value replaces the computed one entirely.
            Dim toPay As Single = 0
            If Not IsNothing(mAcc) And MyParams.FullPayRecomendationOnMoneyAcc = True Then
                toPay = mAcc.RecomendedPay
            Else

                toPay = GetRecomededPayFromDate(Usr, Now.AddDays(1), False, True, False, False, False, True)

                If Usr.Billing.StatusON = False And Usr.Billing.Tarif.AfterBlockMonthPaymentNeeded = True Then
                    If Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.DevideByDaysAtMonth Or Usr.Billing.Tarif.DayOrMonthCost = TarifInfo.TariffPaymentType.Everyday Then
                        If toPay < Usr.Billing.RecomendedPay Then
                            toPay = Usr.Billing.RecomendedPay
                        End If
                    End If
                End If
                Dim BlockTariff As TarifInfo = FindBlockTarifFromUser(Usr)
                If Not IsNothing(BlockTariff) Then
                    If Usr.Billing.Tarif.GUID = BlockTariff.GUID Then
                        toPay = Usr.Billing.RecomendedPay
                    End If
                End If
            End If
            strr.Append(Math.Round(toPay, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))
            strr.Append("||")
            ' The monthly estimate computed earlier is written here, after the amount to pay.
            strr.Append(Math.Round(plan_payment, 2, MidpointRounding.AwayFromZero))
            strr.Append("||")
            strr.Append(Usr.Billing.SmotreshkaPass)
            strr.Append("||")
            ' Flags from the second GetTurboAndPromisePay call, followed by the no-money block
            ' flag and the block reason as its integer value.
            strr.Append(Int(turboIsAllowedNext))
            strr.Append("||")
            strr.Append(Int(showTurboNext))
            strr.Append("||")
            strr.Append(Int(promiseEnabled2))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.BlockedWithNoMoney))
            strr.Append("||")
            strr.Append(CInt(Usr.Billing.BlockReason))
            strr.Append("||")

            strr.Append(Usr.Billing.OmegaTVactivationCode)
            strr.Append("||")
            strr.Append(Usr.Billing.OmegaTVUserID)

            ' Set when any attached service has the service type tested below. The backward loop
            ' stops at the first match.
            Dim OneModeEnabled As Boolean = False
            Try
                For i = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                    Dim curService As CurServiceInfo = Usr.Billing.CurServices.Item(i)
                    If Not IsNothing(curService) Then
                        If Not IsNothing(curService.DstService) Then
                            If curService.DstService.ServiceType = CustomServiceInfo.ServiceTypeInfo.OmegaTV Then
                                OneModeEnabled = True : Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ErrorToLog(ex, "", True)
            End Try


            strr.Append("||")
            strr.Append(Int(OneModeEnabled))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.UsePersonalSpeed))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.TopRx))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.TopTx))
            strr.Append("||")

            ' Uses the connection point picked by the linking loop above. The value is empty when
            ' the user is linked to none.
            Dim HotSpotUserID As String = ""
            If Not IsNothing(liq_i) Then
                HotSpotUserID = Usr.ActiveState.GetHotSpotUserID(liq_i.GUID)
            End If
            strr.Append(HotSpotUserID)
            strr.Append("||")
            strr.Append(PointN)
            strr.Append("||")

            strr.Append(Usr.Billing.TV24hUserID)
            strr.Append("||")
            ' The reservation change time is sent only when it lies in the future and not beyond
            ' year 2100. Otherwise the start of the UNIX epoch is sent.
            Dim reservChangeDate As Date = If(Usr.Billing.ReservationChangeTime.Year > 2100 Or (Now - Usr.Billing.ReservationChangeTime).TotalSeconds > 0, New Date(1970, 1, 1), Usr.Billing.ReservationChangeTime)
            strr.Append(DateToUNIXtime(reservChangeDate))
            strr.Append("||")
            strr.Append(Usr.Billing.PrevTarif.Name)
            strr.Append("||")
            strr.Append(Usr.Billing.OmegaTVplaylistURL)
            strr.Append("||")

            ' Names of the tariff's reservation, turbo and promised-payment definitions. Each is
            ' empty when the tariff has none.
            strr.Append(If(Not IsNothing(Usr.Billing.Tarif.Reserving), Usr.Billing.Tarif.Reserving.Name, ""))
            strr.Append("||")

            strr.Append(If(Not IsNothing(Usr.Billing.Tarif.Turbo), Usr.Billing.Tarif.Turbo.Name, ""))
            strr.Append("||")

            strr.Append(If(Not IsNothing(Usr.Billing.Tarif.DelayedFee), Usr.Billing.Tarif.DelayedFee.Name, ""))
            strr.Append("||")

            strr.Append(tariffEndDate.ToString.Replace(" 00:00", ""))
            strr.Append("||")
            strr.Append(Usr.Billing.ProstoTV_UserID)
            strr.Append("||")
            strr.Append(Usr.Billing.ProstoTV_UserPassword)
            strr.Append("||")
            strr.Append(Usr.Billing.MegogoLogin)
            strr.Append("||")
            strr.Append(Usr.Billing.MegogoPassword)

            ' moneyAcc numbers devices across both lists, from 1: playlists first, then credential
            ' pairs. The hidden prosto_limit input is 1 once the two lists together hold five or
            ' more entries.
            Dim moneyAcc As Integer = 1
            Dim prostoAvL As New Text.StringBuilder
            For Each pl In Usr.Billing.ProstoPlaylist
                prostoAvL.Append("<br><table><tr><td style='min-width:130px;'><b>Device №" & moneyAcc & "<br>PlayList: </b><a href='" & pl.URL & "'>Download</a><br></td> <td><button type='button' name='go2' class='m3red' onclick='Confirm(this,""Реквизиты будут удалены в течении минуты!<br>Перезагрузите страницу!"", true);GetHTTP(""api.php?action=REMOVE_PROSTO_PLAYLIST&value=" & pl.ID & """);setTimeout(""location.href=location.href;"",9999);'>Delete</button></td></tr></table>")
                moneyAcc += 1
            Next
            For Each pl In Usr.Billing.ProstoUsers
                prostoAvL.Append("<br><table><tr><td style='min-width:130px;'><b>Device №" & moneyAcc & "<br>Login: </b>" & pl.Login & "<br><b>Password: </b>" & pl.Password & "</td> <td><button type='button' name='go2' class='m3red' onclick='Confirm(this,""Реквизиты будут удалены в течении минуты!<br>Перезагрузите страницу!"", true);GetHTTP(""api.php?action=REMOVE_PROSTO_CREDENTIALS&value=" & pl.ID & """);setTimeout(""location.href=location.href;"",9999);'>Delete</button></td></tr></table>")
                moneyAcc += 1
            Next
            If Usr.Billing.ProstoPlaylist.Count + Usr.Billing.ProstoUsers.Count >= 5 Then
                prostoAvL.Append("<input type=""hidden"" name=""prosto_limit"" value=""1"" />")
            Else
                prostoAvL.Append("<input type=""hidden"" name=""prosto_limit"" value=""0"" />")
            End If
            strr.Append("||")
            strr.Append(prostoAvL)
            prostoAvL.Clear()
            strr.Append("||")

            ' Each group-linked payment ID below is written only when FindPaymentByGUID finds a
            ' configuration for it; otherwise '-1' is written. A zero or negative link is looked
            ' up as 0.
            Dim linkedPayeerCls As Long
            If Usr.Billing.Group.LinkedPayeer > 0 Then linkedPayeerCls = Usr.Billing.Group.LinkedPayeer

            Dim _Payeer = FindPaymentByGUID(linkedPayeerCls)
            strr.Append(If(Not IsNothing(_Payeer), linkedPayeerCls, "-1"))
            strr.Append("||")

            Dim linkedOnpayCls As Long
            If Usr.Billing.Group.LinkedOnpay > 0 Then linkedOnpayCls = Usr.Billing.Group.LinkedOnpay

            Dim _Onpay = FindPaymentByGUID(linkedOnpayCls)
            strr.Append(If(Not IsNothing(_Onpay), linkedOnpayCls, "-1"))
            strr.Append("||")

            Dim linkedVWCls As Long
            If Usr.Billing.Group.LinkedVivaWallet > 0 Then linkedVWCls = Usr.Billing.Group.LinkedVivaWallet

            Dim _VivaWallet = FindPaymentByGUID(linkedVWCls)
            strr.Append(If(Not IsNothing(_VivaWallet), linkedVWCls, "-1"))
            strr.Append("||")

            Dim linkedYACls As Long
            If Usr.Billing.Group.LinkedYaKassa > 0 Then linkedYACls = Usr.Billing.Group.LinkedYaKassa

            Dim _YaKassa = FindPaymentByGUID(linkedYACls)
            strr.Append(If(Not IsNothing(_YaKassa), linkedYACls, "-1"))
            strr.Append("||")

            Dim linkedSberbankCls As Long
            If Usr.Billing.Group.LinkedSberbank > 0 Then linkedSberbankCls = Usr.Billing.Group.LinkedSberbank

            Dim _Sberbank = FindPaymentByGUID(linkedSberbankCls)
            strr.Append(If(Not IsNothing(_Sberbank), linkedSberbankCls, "-1"))
            strr.Append("||")

            Dim linkedTinkoff As Long
            If Usr.Billing.Group.LinkedTinkoff > 0 Then linkedTinkoff = Usr.Billing.Group.LinkedTinkoff

            Dim _Tinkoff = FindPaymentByGUID(linkedTinkoff)
            strr.Append(If(Not IsNothing(_Tinkoff), linkedTinkoff, "-1"))
            strr.Append("||")
            ' This link is text, and it is used only when it is at least 10 characters long;
            ' otherwise the field is empty.
            Dim linkedQiwiBOX As String = ""
            If Usr.Billing.Group.LinkedQiwiBOX.Length >= 10 Then linkedQiwiBOX = Usr.Billing.Group.LinkedQiwiBOX
            strr.Append(linkedQiwiBOX)
            strr.Append("||")

            Dim linkedPayPlug As Long
            If Usr.Billing.Group.LinkedPayPlug > 0 Then linkedPayPlug = Usr.Billing.Group.LinkedPayPlug

            Dim _PayPlug = FindPaymentByGUID(linkedPayPlug)
            strr.Append(If(Not IsNothing(_PayPlug), linkedPayPlug, "-1"))
            strr.Append("||")

            Dim linkedROBOKASSA As Long
            If Usr.Billing.Group.LinkedROBOKASSA > 0 Then linkedROBOKASSA = Usr.Billing.Group.LinkedROBOKASSA

            Dim _ROBOKASSA = FindPaymentByGUID(linkedROBOKASSA)
            strr.Append(If(Not IsNothing(_ROBOKASSA), linkedROBOKASSA, "-1"))
            strr.Append("||")

            ' Taken from the group's parent card when that card resolves. Otherwise the loop below
            ' takes the Password of the first configured card of the bot type. The field is empty
            ' when there is neither.
            Dim strr1 As String = ""
            If Usr.Billing.Group.ParentTelegramCard > 0 Then

                Dim SMScInf As SMSCardsInfo = FindSMSCardIndex2(Usr.Billing.Group.ParentTelegramCard)
                If Not IsNothing(SMScInf) Then
                    strr1 = SMScInf.Password
                End If
            End If
            If strr1.Length = 0 Then
                Dim SMScInf As SMSCardsInfo
                For i = 0 To MyParams.SMSCards.Count - 1
                    SMScInf = MyParams.SMSCards.Item(i)
                    If SMScInf.CardType = SMScard.TelegramBot Then
                        strr1 = SMScInf.Password : Exit For
                    End If
                Next
            End If
            strr.Append(strr1) 'Telegram BOT
            strr.Append("||")
            ' Hard limits set on the account, in receive and send order.
            strr.Append(Usr.Billing.SetRx) 'Хадлимит rx
            strr.Append("||")
            strr.Append(Usr.Billing.SetTx) 'Хадлимит tx
            strr.Append("||")

            Dim linkedProdamus As Long
            If Usr.Billing.Group.LinkedProdamus > 0 Then linkedProdamus = Usr.Billing.Group.LinkedProdamus

            Dim _Prodamus = FindPaymentByGUID(linkedProdamus)
            strr.Append(If(Not IsNothing(_Prodamus), linkedProdamus, "-1"))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.SendToTelegram))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.DenyWEBaccess))
            Dim isAccident As Boolean = False
            ' The accident flag needs accident mode. It is then set when the list contains the
            ' constant 12211221122112, or when any connection point linked to the user is listed.
            ' The backward loop stops at the first match.
            If MyParams.UseAccidentMode Then
                If MyParams.AccidentLinkedGUIDs.IndexOf(12211221122112) > -1 Then
                    isAccident = True
                Else
                    For j = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        If Usr.Billing.LinkedToTik2(j) Then
                            If MyParams.AccidentLinkedGUIDs.IndexOf(MyParams.ConnectParams.Item(j).GUID) > -1 Then
                                isAccident = True : Exit For
                            End If
                        End If
                    Next
                End If
            End If
            strr.Append("||")
            strr.Append(Int(isAccident))
            Dim isFriendly As Boolean = IsFriendlyAccess(Usr)
            strr.Append("||")
            strr.Append(Int(isFriendly))
            strr.Append("||")
            ' Index 15 of the first GetTurboAndPromisePay array, written as a flag.
            strr.Append(Int(CBool(_TurboAndPromisePay(15))))

            ' Seconds left in the current friendly-access window: start plus the previous period
            ' in minutes, minus now, never below 0. A start 50 minutes ago with a 60-minute period
            ' gives 600.
            Dim FriendlyP As Long = 0
            If isFriendly Then
                Try
                    FriendlyP = CLng((Usr.Billing.FriendlyAccessLastStarted.AddMinutes(Usr.Billing.FriendlyAccessPrevPeriod) - Now).TotalSeconds)
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
                If FriendlyP < 0 Then FriendlyP = 0
            End If
            strr.Append("||")
            strr.Append(FriendlyP)
            strr.Append("||")
            strr.Append(Int(Usr.Billing.ReLoginPAPhotspot))
            strr.Append("||")
            strr.Append(Usr.Billing.IPTVPORTAL_UserLogin)
            strr.Append("||")
            strr.Append(Usr.Billing.IPTVPORTAL_UserPassword)
            strr.Append("||")
            strr.Append(Usr.Billing.BurstProz)
            strr.Append("||")
            strr.Append(Usr.Billing.BurstTime)
            strr.Append("||")
            ' The per-address lists from the start, written as built, each still ending in ';'.
            strr.Append(curLogin)
            strr.Append("||")
            strr.Append(curPass)
            strr.Append("||")
            strr.Append(curComment)
            strr.Append("||")
            strr.Append(IsWhiteIP)
            strr.Append("||")
            ' Planned disable dates of the personal fee and the personal credit, as yyyy-MM-dd.
            ' Each is empty when no disable is planned.
            strr.Append(If(Usr.Billing.PersonalFeePlaneDisable, Usr.Billing.PersonalFeeDisableTime.ToString("yyyy-MM-dd"), ""))
            strr.Append("||")
            strr.Append(If(Usr.Billing.PersonalCreditPlaneDisable, Usr.Billing.PersonalCreditDisableTime.ToString("yyyy-MM-dd"), ""))
            strr.Append("||")
            strr.Append(curGUid)
            strr.Append("||")
            ' Acceptance matters only when the tariff, the group or the constant 12211221122112 is
            ' in NoInternetWithoutOfertaObjects. Otherwise the flag stays set.
            Dim hasOferta As Boolean = True
            If MyParams.NoInternetWithoutOfertaObjects.IndexOf(Usr.Billing.Tarif.GUID) > -1 Or MyParams.NoInternetWithoutOfertaObjects.IndexOf(Usr.Billing.Group.GUID) > -1 Or MyParams.NoInternetWithoutOfertaObjects.IndexOf(12211221122112) > -1 Then
                hasOferta = Usr.Billing.OfertaAccepted
            End If
            strr.Append(Int(hasOferta))
            strr.Append("||")

            Dim linkedClickUZ As Long
            If Usr.Billing.Group.LinkedClickUZ > 0 Then linkedClickUZ = Usr.Billing.Group.LinkedClickUZ

            Dim _ClickUZ = FindPaymentByGUID(linkedClickUZ)
            strr.Append(If(Not IsNothing(_ClickUZ), linkedClickUZ, "-1"))
            strr.Append("||")

            Dim linkediPayUA As Long
            If Usr.Billing.Group.LinkediPayUA > 0 Then linkediPayUA = Usr.Billing.Group.LinkediPayUA

            Dim _iPayUA = FindPaymentByGUID(linkediPayUA)
            strr.Append(If(Not IsNothing(_iPayUA), linkediPayUA, "-1"))
            strr.Append("||")

            strr.Append(Usr.Billing.MoneyAccount)
            ' Filled only for a stopped user whose tariff charges while stopped and has a positive
            ' day count. It is StopedDate plus those days, with the midnight time text stripped.
            Dim NextOfflineDate = ""
            Try
                If Not Usr.Billing.StatusON Then
                    If Usr.Billing.Tarif.PayIfstopedDays > 0 And Usr.Billing.Tarif.PayIfStoped = True Then
                        ' The comparison reads as (StopedDate = Nothing) = False, so it skips an
                        ' unset StopedDate.
                        If Usr.Billing.StopedDate = Nothing = False Then
                            NextOfflineDate = Usr.Billing.StopedDate.Date.AddDays(Usr.Billing.Tarif.PayIfstopedDays).ToString.Replace("00:00:00", "").Replace("0:00:00", "")
                        End If
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            strr.Append("||")
            strr.Append(NextOfflineDate)
            strr.Append("||")
            ' The VAT value is written with a dot as decimal separator, followed by the base-VAT
            ' flag and the caller ID list.
            strr.Append(Usr.PersonalInfo.VAT.ToString.Replace(",", "."))
            strr.Append("||")
            strr.Append(Int(Usr.PersonalInfo.UseBaseVAT))
            strr.Append("||")
            strr.Append(curCallerID)

            Dim linkedPayme As Long
            If Usr.Billing.Group.LinkedPayMe > 0 Then linkedPayme = Usr.Billing.Group.LinkedPayMe

            Dim _Payme = FindPaymentByGUID(linkedPayme)
            strr.Append("||")
            strr.Append(If(Not IsNothing(_Payme), linkedPayme, "-1"))
            strr.Append("||")
            ' Creation day with its midnight text removed. Both replacements are applied so that
            ' two-digit and one-digit hour formats are stripped.
            strr.Append(Usr.Billing.CreationDate.Date.ToString.Replace("00:00:00", "").Replace("0:00:00", ""))
            strr.Append("||")

            ' Same rule as the earlier linked ID: the group must have a name, and
            ' FindLiqpayFromGUID must find the value.
            Dim linkedLiqpayHub As Long
            If Usr.Billing.Group.Name.Length > 0 Then linkedLiqpayHub = Usr.Billing.Group.LinkedPayHUB
            strr.Append(If(FindLiqpayFromGUID(linkedLiqpayHub) > -1, linkedLiqpayHub, "-1"))

            ' The promised payment counts as active only when the tariff has one and has it
            ' enabled. Otherwise delayedIsActive stays False.
            If Not IsNothing(Usr.Billing.Tarif.DelayedFee) And Usr.Billing.Tarif.DelayedFeeEnabled = True Then
                If Usr.Billing.Tarif.DayOrMonthCost < 2 Then
                    ' The billing month is shifted by the fee offset: back by FeeDivSecs for
                    ' PostFee tariffs and forward by FeeDivSecs2 otherwise. The promised payment
                    ' counts as active when its real start falls in that shifted month and year.
                    Dim thisMonth As Integer = If(Usr.Billing.Tarif.PayTime = PayTimeInfo.PostFee, Now.AddSeconds(-Usr.Billing.FeeDivSecs).Month, Now.AddSeconds(Usr.Billing.FeeDivSecs2).Month)
                    Dim thisYear As Integer = If(Usr.Billing.Tarif.PayTime = PayTimeInfo.PostFee, Now.AddSeconds(-Usr.Billing.FeeDivSecs).Year, Now.AddSeconds(Usr.Billing.FeeDivSecs2).Year)
                    delayedIsActive = Usr.Billing.RealDelayedPayPrevStart.Month = thisMonth And Usr.Billing.RealDelayedPayPrevStart.Year = thisYear
                Else
                    ' For other payment types, a start of MaxValue means none. Otherwise the
                    ' payment is active when its real start is at or after FeeTime and fewer days
                    ' than the previous month's length have passed since FeeTime.
                    If Usr.Billing.DelayedPayPrevStart <> Date.MaxValue Then
                        Dim nowtmp = Now.AddMonths(-1)
                        Dim dayinslastmonth = DateTime.DaysInMonth(nowtmp.Year, nowtmp.Month)
                        delayedIsActive = (Usr.Billing.RealDelayedPayPrevStart >= Usr.Billing.FeeTime) And ((Now - Usr.Billing.FeeTime).TotalDays < dayinslastmonth)
                    End If
                End If
            End If
            ' This promised-payment flag is the last field the page reads before the SMS and
            ' money-account flags.
            strr.Append("||") : strr.Append(Int(delayedIsActive))

            strr.Append("||")
            strr.Append(Int(Usr.Billing.UserWithoutAutoWebEnter))
            strr.Append("||")
            strr.Append(Int(Usr.Billing.Group.OnlySMS Or Usr.Billing.OnlySMS))

            strr.Append("||")
            strr.Append(Usr.Billing.Wink_UserName)
            strr.Append("||")
            ' Set when the user has no money account object.
            strr.Append((Int(IsNothing(Usr.Billing.MoneyAccountObj))))
            strr.Append("||")
            Dim linkedModulbank As Long
            If Usr.Billing.Group.LinkedModulbank > 0 Then linkedModulbank = Usr.Billing.Group.LinkedModulbank
            strr.Append(If(Not IsNothing(FindPaymentByGUID(linkedModulbank)), linkedModulbank, "-1"))

            ' The first payload is escaped once as a whole and goes to the otherinfo column. The
            ' builder is then replaced for the second payload, which starts with contact data and
            ' goes to pinfo.
            Dim SQL_First As String = EscapeString(strr.ToString)
            strr = New Text.StringBuilder : strr.Append(Usr.PersonalInfo.MobileTel) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.Mail) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.ICQ) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.FIO2) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.Address) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.Contract) : strr.Append("||")
            strr.Append(Usr.PersonalInfo.Address2) : strr.Append("||")
            ' The value is written directly as the word 'checked' or as empty text.
            strr.Append(If(Usr.Billing.UseSMS = True, "checked", "")) : strr.Append("||")

            ' The inform texts are encoded with Enc and Base64, so their content cannot break the
            ' '||' layout. Whitespace-only text gives an empty field.
            strr.Append(If(Usr.PersonalInfo.Inform.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(Usr.PersonalInfo.Inform)), "")) : strr.Append("||")
            strr.Append(If(Usr.PersonalInfo.Inform2.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(Usr.PersonalInfo.Inform2)), ""))
            Dim tmpstr As New Text.StringBuilder

            ' HTML list of attached services, from the last to the first. Each item gets a grey
            ' note when the service is blocked for lack of money.
            For v = Usr.Billing.CurServices.Count - 1 To 0 Step -1
                Dim curServ As CurServiceInfo = Usr.Billing.CurServices.Item(v)
                Dim serviceInfo As CustomServiceInfo = curServ.DstService
                If Not IsNothing(serviceInfo) Then
                    tmpstr.Append("<li>" & serviceInfo.Name & If(curServ.BlockedWithNoMoney2, "<font style = 'font-size : 11px;' color = 'darkgray'>  (" & Strings_WEB(1441).Replace(" '{0}' ", " ") & ")</font>", " "))
                    If serviceInfo.PaySize > 0 Then
                        Dim feeAfterDays = ""
                        If Not serviceInfo.PayTime = PayTimeInfo.PreFee Then
                            Dim daysInMonth = DateTime.DaysInMonth(Today.Year, Today.Month)
                            If (Today - curServ.StartDate).TotalDays < daysInMonth Then
                                Dim pers As Single = 1
                                Dim nextFeeFromService As Date
                                If serviceInfo.PayAfterDay2 = CustomServiceInfo.ServicePaymentType.AtSelectedDay Then
                                    If daysInMonth - (curServ.LastFeeDate.Date - curServ.StartDate.Date).TotalDays > 0 Then
                                        Try
                                            If serviceInfo.ServiceFeeDate < Today.Day Then
                                                nextFeeFromService = Today.AddDays(-Today.Day + serviceInfo.ServiceFeeDate).AddMonths(1)
                                            Else
                                                nextFeeFromService = Today.AddDays(serviceInfo.ServiceFeeDate - Today.Day)
                                            End If
                                        Catch ex As Exception
                                            ErrorToLog(ex)
                                        End Try
                                        pers = CSng((nextFeeFromService - curServ.LastFeeDate.Date).TotalDays / daysInMonth)
                                    End If
                                End If
                            End If
                        End If
                        If feeAfterDays.Length > 0 Then feeAfterDays = " + " & feeAfterDays
                        ' For priced services, the personal fee is shown rounded to two places
                        ' with the currency name.
                        tmpstr.Append("<font style = 'font-size : 11px;' color = 'darkgray'> (" & Strings_WEB(499) & ": " & Math.Round(GetPersonalServiceFeeSize(Usr, serviceInfo, Usr.Billing.CurServices(v)), 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName & feeAfterDays & " )</font>")
                    End If
                    tmpstr.Append("<br>")
                End If

            Next

            ' An active turbo, promised payment or reservation each adds an item with its end. The
            ' turbo ends at its start plus TurboLen minutes, and the promised payment at its start
            ' plus DelayedFeeLen days. A failure to compute an end is logged and the item is
            ' dropped.
            If IsTurbo(Usr) Then 'АКЦИи
                Dim turboInfo = FindTurboFromGUID(Usr.Billing.TurboGUID)
                If Not IsNothing(turboInfo) Then
                    Try
                        Dim endDate = Usr.Billing.TurboStartIn.AddMinutes(turboInfo.TurboLen)
                        tmpstr.Append("<li>" & turboInfo.Name & " (" & Strings_WEB(793) & ": " & endDate & " )<br>")
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                End If
            End If

            If Not IsNothing(delayedPayInfo) Then
                Try
                    tmpstr.Append("<li>" & delayedPayInfo.Name & " (" & Strings_WEB(793) & ": " & Usr.Billing.DelayedPayStartIn.AddDays(delayedPayInfo.DelayedFeeLen) & " )<br>")
                Catch ex As Exception
                    ErrorToLog(ex)
                End Try
            End If

            ' During a reservation with next state 0, the end shown is start plus the minimum days
            ' while that minimum has not passed, and ReservationChangeTime after it. Without a
            ' reservation, a planned one with next state 1 is listed only when the tariff enables
            ' reservations. It falls back to the tariff's own reservation when the GUID does not
            ' resolve.
            If IsReserving(Usr) Then
                If Usr.Billing.ReservationNextState = 0 Then
                    Dim _ChDate = Usr.Billing.ReservationChangeTime
                    If (Now - Usr.Billing.ReservationStart).TotalDays < Usr.Billing.Reserving.MinReservingDays Then
                        Try
                            _ChDate = Usr.Billing.ReservationStart.AddDays(Usr.Billing.Reserving.MinReservingDays)
                        Catch ex As Exception
                            ErrorToLog(ex)
                        End Try
                    End If
                    tmpstr.Append("<li>" & Usr.Billing.Reserving.Name & " (" & Strings_WEB(793) & ": " & _ChDate & " )<br>")
                Else
                    tmpstr.Append("<li>" & Usr.Billing.Reserving.Name & "<br>")
                End If
            Else
                If Usr.Billing.ReservationNextState = 1 Then
                    Dim reserviingInfo1 As ReservingInfo = FindReservationFromGUID(Usr.Billing.NextReservationGUID)
                    If IsNothing(reserviingInfo1) Then reserviingInfo1 = Usr.Billing.Tarif.Reserving
                    If Not IsNothing(reserviingInfo1) And Usr.Billing.Tarif.ReservingEnabled Then tmpstr.Append("<li>" & reserviingInfo1.Name & " (" & Strings_WEB(817) & ": " & Usr.Billing.ReservationChangeTime & " )<br>")
                End If
            End If
            Dim nextTariffFeeDate As Date = tariffEndDate
            Try
                If Usr.Billing.Tarif.DayOrMonthCost < 2 Then nextTariffFeeDate = tariffEndDate.AddMonths(1)
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            'Shedulled pays
            Dim schedulledPays As Single = 0
            ' Day of the month of the system scheduled payment that processes the tariff fee. The
            ' last one found wins, and the value is -1 when there is none.
            Dim sysTariff As Integer = -1
            For Each sch In Usr.Billing.ScheduledPaying
                If Not IsNothing(sch) Then
                    If Not sch.IsSystemPayment Then
                        Dim c2 As Single = 0
                        ' Scheduled payments up to the tariff end date. A daily one counts once
                        ' per whole day from its date to the end date, a monthly one once when due
                        ' by then, and a one-off one always. Example: 2 per day starting 5.5 days
                        ' before the end gives 2 × 5 = 10.
                        Select Case sch.PeriodType
                            Case User.BillingInfo.ScheduledPayingPeriod.Dayly
                                c2 = sch.PaySize * CSng(Int((tariffEndDate - sch.PayDate).TotalDays))
                            Case User.BillingInfo.ScheduledPayingPeriod.Monthly
                                If Not sch.PayDate > tariffEndDate Then c2 = sch.PaySize
                            Case User.BillingInfo.ScheduledPayingPeriod.Once
                                c2 = sch.PaySize
                        End Select
                        If Not c2 = 0 Then
                            schedulledPays += c2
                            Dim commentStr As String = ""
                            If sch.Comment.Trim.Length > 0 Then commentStr = " (" & sch.Comment & ")"
                            ' The list shows the single payment size with an explicit '+' for
                            ' positive amounts, not the accumulated c2.
                            Dim paySumStr As String = Math.Round(sch.PaySize, 2, MidpointRounding.AwayFromZero)
                            If sch.PaySize > 0 Then paySumStr = "+" & paySumStr
                            tmpstr.Append("<li>" & Strings_WEB(1146) & " " & sch.PayDate & commentStr & ": " & paySumStr & " " & MyParams.CurrencyName & "<br>")
                        End If
                    Else

                        If sch.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                            If sch.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                sysTariff = sch.PayDate.Day
                            End If
                        End If
                    End If
                End If
            Next

            ' The service, promotion, reservation and scheduled-payment list, written as raw HTML
            ' inside the second payload.
            strr.Append("||") : strr.Append(tmpstr)

            Dim tmpstr2 As String = Usr.PersonalInfo.ContractWithoutPreffix
            strr.Append("||") : strr.Append(tmpstr2)
            strr.Append("||") : strr.Append(Usr.Billing.MyContractPreffix)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.Address2ScanID)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportScanID)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.BornIn)
            ' Birth and passport dates use a fixed yyyy-MM-dd format, independent of culture.
            strr.Append("||") : strr.Append(Usr.PersonalInfo.BornDate.ToString("yyyy-MM-dd"))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.SecondName)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.Name)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.ThirdName)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportDate.ToString("yyyy-MM-dd"))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportCode)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportSeria)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportNumber)
            ' The user's file list is Base64-encoded, so its content cannot contain '||'.
            strr.Append("||") : strr.Append(GenerateBASE64_2(GetFilesStr(Usr.PersonalInfo.UserFiles)))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.PassportVidan)
            ' Total of the non-system scheduled payments up to the tariff end, with a dot as
            ' decimal separator.
            strr.Append("||") : strr.Append(Math.Round(schedulledPays, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."))

            strr.Append("||") : strr.Append(Usr.Billing.AdrCoords)

            strr.Append("||") : strr.Append(Usr.PersonalInfo.Company)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.Principal)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.LegalAddress)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.MailingAddress)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.BillingAddress)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.LS)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.RS)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.INN)
            ' AddressComponents must hold at least seven items. With fewer, indexing throws, the outer
            ' Catch logs the error and nothing is queued for this user.
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(0))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(1))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(2))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(3))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(4))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(5))
            strr.Append("||") : strr.Append(Usr.PersonalInfo.AddressComponents(6))

            ' Custom fields are written as 'GUID**type**value' records ending in '/\', from the
            ' last field to the first. The value's format depends on the type, and types not
            ' listed are left out.
            tmpstr.Length = 0
            For n = Usr.PersonalInfo.Fields.Count - 1 To 0 Step -1
                Dim cValue As User.PersonalInfo2.FieldsAndValues = Usr.PersonalInfo.Fields.Item(n)
                Select Case cValue.FieldType
                    ' Text-like values are escaped on their own, because '**' and '/\' are the
                    ' separators of this list.
                    Case FieldTypeInfo.TextValue, FieldTypeInfo.ListValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                        tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & EscapeString(cValue.FieldValue) & "/\")
                    Case FieldTypeInfo.NumValue, FieldTypeInfo.File
                        Dim numStr = "****"
                        ' A numeric or file field holds either an array, of which the first two
                        ' items are joined with '**', or a single value. An array of fewer than
                        ' two items keeps the placeholder '****', two empty values, so the record
                        ' shape does not change.
                        If IsArray(cValue.FieldValue) Then
                            If cValue.FieldValue.Length > 1 Then
                                numStr = cValue.FieldValue(0) & "**" & cValue.FieldValue(1)
                            End If
                        Else
                            numStr = cValue.FieldValue
                        End If
                        tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & numStr & "/\")
                    Case FieldTypeInfo.DateValue
                        ' A date field that IsDate rejects drops the whole record.
                        If IsDate(cValue.FieldValue) Then
                            tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & CType(cValue.FieldValue, Date).ToString("yyyy-MM-ddTHH:mm:ss") & "/\")
                        End If
                    Case FieldTypeInfo.FlagValue
                        tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & cValue.FieldValue & "/\")
                    Case FieldTypeInfo.Traffic
                        ' Traffic fields read elements 4 and 5 of the value array, scaled by
                        ' Kbit_Size squared to one decimal.
                        tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & Math.Round(cValue.FieldValue(4) / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1) & "**" & Math.Round(cValue.FieldValue(5) / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1) & "/\")
                    Case FieldTypeInfo.Speed
                        Dim speedStr1 As String = ""
                        ' A speed field without SpeedField data is written with an empty value.
                        If Not IsNothing(cValue.SpeedField) Then speedStr1 = cValue.SpeedField.CurRx & "**" & cValue.SpeedField.CurTx
                        tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & speedStr1 & "/\")
                    Case FieldTypeInfo.Master
                        ' Master fields are written only when their value is an array of at least
                        ' two items, escaped as a whole after joining.
                        If IsArray(cValue.FieldValue) Then
                            If cValue.FieldValue.length > 1 Then
                                Dim masterStr As String = ""
                                masterStr = EscapeString(cValue.FieldValue(0) & "**" & cValue.FieldValue(1))
                                tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & masterStr & "/\")
                            End If
                        End If
                    ' At most the first three items are written. Numbers get a dot as decimal
                    ' separator and other items are escaped. The trailing '**' is then cut off.
                    Case FieldTypeInfo.Stock
                        If IsArray(cValue.FieldValue) Then
                            Dim stockStr As String = ""
                            Dim i As Integer = 0
                            For Each item In cValue.FieldValue
                                If i > 2 Then Exit For
                                stockStr &= If(IsNumeric(item), item.ToString.Replace(",", "."), EscapeString(item)) & "**"
                                i += 1
                            Next
                            If stockStr.Length > 2 Then stockStr = stockStr.Substring(0, stockStr.Length - 2)
                            tmpstr.Append(cValue.FieldGUID & "**" & CInt(cValue.FieldType) & "**" & stockStr & "/\")
                        End If
                End Select
            Next
            strr.Append("||") : strr.Append(tmpstr)

            ' Enabled services as returned by GetEnabledServices, followed by the bank and contact
            ' details.
            strr.Append("||") : strr.Append(Usr.Billing.GetEnabledServices)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.Bank)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.KS)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.KPP)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.BIK)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.OGRN)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.ContactPerson)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.HomeTel)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.ZIP_CODE)
            ' sysTariff goes in near the end of the second payload, -1 when no system tariff
            ' payment is scheduled.
            strr.Append("||") : strr.Append(sysTariff)
            strr.Append("||") : strr.Append(Usr.PersonalInfo.ShortAddress)
            ' The second payload is escaped as a whole. Both builders are dropped once their text
            ' has been taken.
            Dim SQL_Second As String = EscapeString(strr.ToString)

            strr = Nothing
            CurServicesStr = Nothing

            ' trDay holds the month counters and trMonth the day counters. In the header values
            ' trMonth fills todaytraffic and trDay fills monthtraffic, which matches their
            ' contents.
            Dim trDay As String = Usr.MonthTrafLimits.CurMonthTraffic & " / " & Usr.MonthTrafLimits.CurMonthTrafficOut
            Dim trMonth As String = Usr.DayTrafLimits.CurDayTraffic & " / " & Usr.DayTrafLimits.CurDayTrafficOut
            ' Current pay size, rounded to two places with a dot as decimal separator, sent in the
            ' paysize column.
            Dim nextPayCash As String = Math.Round(Usr.ActiveState.CurPaySize, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

            ' 1 when ReservingParentGUID is above 9999, otherwise 0. CInt(True) is -1, and
            ' Math.Abs turns it into 1.
            Dim croneu As Integer = Math.Abs(CInt(Usr.Billing.ReservingParentGUID > 9999))
            ' An archived tariff shows the second state text even while the status is on.
            Dim activeState As String = If(Usr.Billing.StatusON And Not Usr.Billing.Tarif.Archive, Strings(864), Strings(372))

            ' The same next fee date as tariffEndDate, here converted to text with the current
            ' culture, for the paytime column.
            Dim tariifEndDate As String = BG_Fee.GetNextTariffFeeDateFromDate(Usr, Usr.Billing.Tarif, Now)
            Dim usrCash As String = Math.Round(Usr.Billing.Money, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName
            Dim usrTraf As String = Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & " / " & Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & Strings(104)

            Dim LimitMonth1 = ""
            Dim LimitMonth4 = ""
            ' A zero rate shows as '-'. CObj gives both If branches the type Object before CStr.
            Dim LimitDay2 As String = CStr(If(Usr.ActiveState.CurRx = 0, "-", CObj(Usr.ActiveState.CurRx)))
            Dim LimitMonth2 As String = CStr(If(Usr.ActiveState.CurTx = 0, "-", CObj(Usr.ActiveState.CurTx)))
            Dim LimitDay3 As String = CStr(If(Usr.Billing.SetRx = 0, "-", CObj(Usr.Billing.SetRx)))
            Dim LimitMonth3 As String = CStr(If(Usr.Billing.SetTx = 0, "-", CObj(Usr.Billing.SetTx)))

            ' Tariff fake limits replace the set limits in this display text only; the real SetRx
            ' and SetTx were already written as numbers.
            If Usr.Billing.Tarif.UseFakeLimits Then
                LimitDay3 = CStr(If(Usr.Billing.Tarif.FakeTopRx = 0, "-", CObj(Usr.Billing.Tarif.FakeTopRx)))
                LimitMonth3 = CStr(If(Usr.Billing.Tarif.FakeTopTx = 0, "-", CObj(Usr.Billing.Tarif.FakeTopTx)))
            End If

            ' When both values exceed Kbit_Size, they are divided by it, rounded to one decimal
            ' and given the larger unit label, and a result of exactly '1000' shows as '-'. With
            ' Kbit_Size 1024, 2048 and 4096 become '2 / 4'. Any other case, a '-' or small values,
            ' jumps to the label and keeps the raw values with the smaller unit label.
            If IsNumeric(LimitDay3) And IsNumeric(LimitMonth3) Then
                If LimitDay3 > MyParams.Kbit_Size And LimitMonth3 > MyParams.Kbit_Size Then
                    LimitDay3 = CStr(Math.Round(LimitDay3 / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero))
                    LimitMonth3 = CStr(Math.Round(LimitMonth3 / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero))
                    If LimitDay3 = "1000" Then LimitDay3 = "-"
                    If LimitMonth3 = "1000" Then LimitMonth3 = "-"
                    LimitMonth4 = LimitDay3 & " / " & LimitMonth3 & " " & Strings_WEB(863)
                Else
                    GoTo sdgenr_vss2
                End If
            Else
' Reached both through this Else and through the GoTo above, so both fallbacks share one
' formatting line.
sdgenr_vss2:
                LimitMonth4 = LimitDay3 & " / " & LimitMonth3 & " " & Strings_WEB(541)
            End If
            ' Same scaling rule for the current rates, without the '1000' replacement.
            If IsNumeric(LimitDay2) And IsNumeric(LimitMonth2) Then
                If LimitDay2 > MyParams.Kbit_Size And LimitMonth2 > MyParams.Kbit_Size Then
                    LimitDay2 = CStr(Math.Round(LimitDay2 / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero))
                    LimitMonth2 = CStr(Math.Round(LimitMonth2 / MyParams.Kbit_Size, 1, MidpointRounding.AwayFromZero))
                    LimitMonth1 = LimitDay2 & " / " & LimitMonth2 & " " & Strings_WEB(863)
                Else
                    GoTo sadg21b
                End If
            Else
sadg21b:
                LimitMonth1 = LimitDay2 & " / " & LimitMonth2 & " " & Strings_WEB(541)
            End If

            Try
                Dim da7 As Date
                If Usr.ActiveState.DaysToStop3 < 9999 Then
                    da7 = Today.AddDays(Usr.ActiveState.DaysToStop3)
                Else
                    da7 = Today.AddDays(9999)
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Dim stopDate2 As String = ""
            Try
                ' The stop date is sent only when DaysToStop3 is below 9999, with the midnight
                ' time text stripped.
                stopDate2 = If(Usr.ActiveState.DaysToStop3 < 9999, Usr.ActiveState.DaysToStop2.ToString, "").Replace("00:00:00", "").Replace("0:00:00", "")
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Dim SQL_Header As String

            ' Values for the header statement, matched to the column list only by position: entry
            ' n goes to the nth column, so both lists must change together. Text values are
            ' escaped here, while the two payloads were escaped when they were built. The array
            ' itself is queued in SQL_O.
            Dim SQL_Pre As String() = {EscapeString(Usr.Autorize.Login),
                EscapeString(Usr.Autorize.Pass),
                EscapeString(Usr.PersonalInfo.FIO2),
                EscapeString(Usr.Billing.Tarif.Name),
                GetDBusrBal(Usr) & " " & EscapeString(MyParams.CurrencyName),
                Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString & " / " & Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero).ToString & Strings_WEB(104), 'трафик "IN / OUT Mb"
                EscapeString(Usr.Autorize.Date1),
                EscapeString(Usr.Autorize.Date2),
                EscapeString(activeState),
                promiseIsAllowed,
                turboIsOnline,
                showTurbo,
                turboPeriodPassed,
                turboIsAllowed,
                EscapeString(LimitMonth1),
                EscapeString(LimitMonth4),
                EscapeString(curIPstr.ToString),
                SQL_Second,
                EscapeString(tariifEndDateHtmlStr),
                EscapeString(tarifOfObjectStr),
                SQL_First,
                EscapeString(stopDate2),
                EscapeString(Usr.PersonalInfo.Contract),
                Usr.Autorize.ShortGUID,
                EscapeString(Usr.Autorize.Client),
                Usr.Billing.Tarif.GUID,
                Math.Abs(Int(Usr.Billing.Tarif.Archive)),
                Usr.Billing.Group.GUID,
                trMonth,
                trDay,
                EscapeString(Usr.Billing.Group.Name),
                Usr.ActiveState.DaysToPay,
                nextPayCash,
                croneu,
                Usr.Billing.ReservationNextState,
                EscapeString(tariifEndDate),
                Int(Usr.Billing.Group.PersonalWebAuth),
                Int(promiseEnabled),
                EscapeString(curPPP_IPstr.ToString),
                Usr.Autorize.ShortGUID2}

            ' An upsert: a row with the same unique key gets every listed column replaced. traffic
            ' is set from the literal value rather than VALUES(), which carries the same text.
            SQL_Header = "INSERT INTO `stat` " &
                  "(`user_name`,`user_pswd`,`FIO`,`tarif`,`ballance`,`traffic`,`data1`,`data2`," &
                "`state`,`turbo`,`turboenabled`,`turboisallowed`," &
                "`promisepay`,`promisepayenabled`,`curspd`,`spdlim`,`usrip`,`pinfo`," &
                "`tarifends`,`nexttarif`,`otherinfo`,`stopdate`,`contract`,`shortguid`," &
                "`client_name2`,`tarif_guid`,`isarchived`,`group_guid`,`todaytraffic`,`monthtraffic`," &
                "`group_name`, `daystopay`, `paysize`, `reserving`, `reservingnext`, `paytime`, `webauth`, `can_reserving`, `usrpppip`, `shortguid2`) " &
                "VALUES " &
                "('" & SQL_Pre(0) _
                & "', '" & SQL_Pre(1) _
                & "', '" & SQL_Pre(2) _
                & "', '" & SQL_Pre(3) _
                & "', '" & SQL_Pre(4) _
                & "', '" & SQL_Pre(5) _
                & "', '" & SQL_Pre(6) _
                & "', '" & SQL_Pre(7) _
                & "', '" & SQL_Pre(8) _
                & "' , '" & SQL_Pre(9) _
                & "', '" & SQL_Pre(10) _
                & "', '" & SQL_Pre(11) _
                & "', '" & SQL_Pre(12) _
                & "', '" & SQL_Pre(13) _
                & "', '" & SQL_Pre(14) _
                & "', '" & SQL_Pre(15) _
                & "', '" & SQL_Pre(16) _
                & "', '" & SQL_Pre(17) _
                & "', '" & SQL_Pre(18) _
                & "', '" & SQL_Pre(19) _
                & "', '" & SQL_Pre(20) _
                & "', '" & SQL_Pre(21) _
                & "', '" & SQL_Pre(22) _
                & "', '" & SQL_Pre(23) _
                & "', '" & SQL_Pre(24) _
                & "', '" & SQL_Pre(25) _
                & "', '" & SQL_Pre(26) _
                & "', '" & SQL_Pre(27) _
                & "', '" & SQL_Pre(28) _
                & "', '" & SQL_Pre(29) _
                & "', '" & SQL_Pre(30) _
                & "', '" & SQL_Pre(31) _
                & "', '" & SQL_Pre(32) _
                & "', '" & SQL_Pre(33) _
                & "', '" & SQL_Pre(34) _
                & "', '" & SQL_Pre(35) _
                & "','" & SQL_Pre(36) _
                & "','" & SQL_Pre(37) _
                & "', '" & SQL_Pre(38) _
                & "','" & SQL_Pre(39) _
                & "')" &
                  "ON DUPLICATE KEY UPDATE " &
                  "`user_name` = VALUES(`user_name`), " &
                  "`user_pswd` = VALUES(`user_pswd`), " &
                  "`FIO` = VALUES(`FIO`), " &
                  "`tarif` = VALUES(`tarif`), " &
                  "`ballance` = VALUES(`ballance`), " &
                  "`traffic` = '" & SQL_Pre(5) & "', " &
                  "`data1` = VALUES(`data1`), " &
                  "`data2` = VALUES(`data2`), " &
                  "`state` = VALUES(`state`), " &
                  "`turbo` = VALUES(`turbo`), " &
                  "`turboenabled` = VALUES(`turboenabled`), " &
                  "`turboisallowed` = VALUES(`turboisallowed`), " &
                  "`promisepay` = VALUES(`promisepay`), " &
                  "`promisepayenabled` = VALUES(`promisepayenabled`), " &
                  "`curspd` = VALUES(`curspd`), " &
                  "`spdlim` = VALUES(`spdlim`), " &
                  "`usrip` = VALUES(`usrip`), " &
                  "`pinfo` = VALUES(`pinfo`), " &
                  "`tarifends` = VALUES(`tarifends`), " &
                  "`nexttarif` = VALUES(`nexttarif`), " &
                  "`otherinfo` = VALUES(`otherinfo`), " &
                  "`stopdate` = VALUES(`stopdate`), " &
                  "`contract` = VALUES(`contract`), " &
                  "`shortguid` = VALUES(`shortguid`), " &
                  "`client_name2` = VALUES(`client_name2`), " &
                  "`tarif_guid` = VALUES(`tarif_guid`), " &
                  "`isarchived` = VALUES(`isarchived`), " &
                  "`group_guid` = VALUES(`group_guid`), " &
                  "`todaytraffic` = VALUES(`todaytraffic`), " &
                  "`monthtraffic` = VALUES(`monthtraffic`), " &
                  "`group_name` = VALUES(`group_name`), " &
                  "`daystopay` = VALUES(`daystopay`), " &
                  "`paysize` = VALUES(`paysize`), " &
                  "`reserving` = VALUES(`reserving`), " &
                  "`reservingnext` = VALUES(`reservingnext`), " &
                  "`paytime` = VALUES(`paytime`), " &
                  "`webauth` = VALUES(`webauth`), " &
                  "`can_reserving` = VALUES(`can_reserving`), " &
                  "`usrpppip` = VALUES(`usrpppip`), " &
                  "`shortguid2`= VALUES(`shortguid2`);"

            ' The hash of the whole statement stands for its content. When it equals the value
            ' stored in _SQL_users_Data, nothing is queued unless Forced is set. This method does
            ' not store the new hash; it only queues it in SQL_Hash.
            Dim SQL_Data_Hash As Integer = SQL_Header.GetHashCode
            If Usr.ActiveState._SQL_users_Data <> SQL_Data_Hash Then
                GoTo WEBUI_CONTINUE
            ElseIf Forced Then
                GoTo WEBUI_CONTINUE
            Else
                Exit Sub
            End If
WEBUI_CONTINUE:
            ' The four lists grow together, so one index identifies the user, its values, its
            ' statement and its hash.
            UI.Add(Usr)
            SQL_O.Add(SQL_Pre)
            SQL_Hash.Add(SQL_Data_Hash)
            SQL_A.Add(SQL_Header)

        Catch ex As Exception
            ' Only logs the error. Because the Adds come last, a user that fails while being built
            ' leaves no partial entries in the lists.
            ErrorToLog(ex)
        End Try
    End Sub


End Class
End Namespace
