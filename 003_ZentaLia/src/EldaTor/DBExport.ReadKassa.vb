' Pulls pending money and day top-ups from the `addcash2` table and applies them to users on a
' timer. ReadKassa reads every row, deletes it before acting on it and drops uids already seen. A
' row with no matching user is logged into `unknown_payments`. A matched user can receive money,
' payment-size bonuses, premium day-cost multiples and subscription days. Each balance change is
' queued as a `moneys` insert through AddToSQLStack, can produce fiscal receipts and be mirrored
' through TISetCash or TIAddDays, and every matched row that is not skipped ends with
' UpdateUserInWEB. State carried across calls lives in LastReadWeb, MyParams.MoneyGUIDs,
' LastPayDay and TodayPayCount, and ReadKassa2 runs last unless the method returns early.
Imports EldaTor
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Namespace ZentaLia
Partial Class DBExport
    ''' <summary>
    ''' Runs only when DBsyncTime minutes have passed since LastReadWeb, unless IgnoreTime is True
    ''' or LastReadWeb lies in the future; IgnoreTime also bypasses the startup grace period and the
    ''' license check below. SQLobj must already be connected, otherwise a message is logged and
    ''' nothing is read. An exception inside the loop is logged and ends processing; rows not yet
    ''' reached stay in `addcash2`, because each row is deleted only when its turn comes.
    ''' </summary>
    Public Sub ReadKassa(ByVal SQLobj As SQL,
                         Optional IgnoreTime As Boolean = False)
        Try
            ' IgnoreTime jumps straight to loadnow, so a forced read skips every timing,
            ' service-mode and license gate that follows.
            If IgnoreTime = True Then GoTo loadnow
            ' A LastReadWeb later than Now means the clock moved backwards; reading at once avoids
            ' waiting until the clock catches up again.
            If (LastReadWeb - Now).TotalSeconds > 0 Then GoTo loadnow
            ' Throttle: with a DBsyncTime of 2, a call 90 seconds after the last read returns here
            ' and a call at 121 seconds proceeds.
            If (Now - LastReadWeb).TotalMinutes < MyParams.DBsyncTime Then Exit Sub
            ' A start time in the future is reset to Nothing, i.e. Date.MinValue, so the
            ' difference on the next line becomes very large and the 75-second grace check cannot
            ' hold.
            If (Now - BILLstartTime).TotalSeconds < 0 Then BILLstartTime = Nothing
            ' And binds tighter than Or here: the method exits during the first 75 seconds after
            ' BILLstartTime only in service mode, and exits at any time while LicenseChehecked is
            ' False.
            If (Now - BILLstartTime).TotalSeconds < 75 And MyParams.ServiceMode = True Or MyParams.LicenseChehecked = False Then
                Exit Sub
            End If
loadnow:
            ' Stamped before the connection test, so a failed connection still waits a full sync
            ' interval before the next attempt.
            LastReadWeb = Now
            Dim sqlcmd As String = ""
            If SQLobj.isConnected = False Then
                WriteToLog(Strings(822), False)
                Exit Sub
            End If
            ' All pending rows are read at once. Column positions as used below: 0 the user's
            ' short GUID, 1 the money amount, 2 the days count or an M-prefixed premium
            ' multiplier, 3 the payment text, 5 the row uid and 6 the client comment.
            sqlcmd = "SELECT * FROM `addcash2`;"
            Dim SQL_Data As List(Of Object()) = SQLobj.ReadSQLQuery(sqlcmd,
                                                                    False)
            ' LastDBactivity is refreshed after the read and again for every row.
            LastDBactivity = Now
            Dim guid As String = ""
            Dim usr As User
            ' A Nothing result processes no rows but still falls through to ReadKassa2.
            If IsNothing(SQL_Data) = False Then
                usr = Nothing
                For i = 0 To SQL_Data.Count - 1
                    ' The client comment is kept in its own variable because it is appended to the
                    ' stored description and also passed to GetPaymentIDandFinalAmount.
                    Dim clientcomment As String = SQL_Data(i)(6)
                    guid = SQL_Data(i)(5)
                    LastDBactivity = Now
                    ' SQL_Status is cleared first, so any text left afterwards can only come from
                    ' this DELETE.
                    SQLobj.SQL_Status = ""
                    ' The row is removed before it is applied, so a failure later in the loop
                    ' cannot credit the same row again on the next run; the uid is escaped because
                    ' it comes straight from the table.
                    SQLobj.ExecuteSQL("DELETE FROM `addcash2` WHERE `uid` = '" & EscapeString(guid) & "';", False)
                    ' More than five characters of status text is treated as a failed delete; the
                    ' loop stops, so no row is applied while it might still remain in the table
                    ' and be read again.
                    If SQLobj.SQL_Status.Length > 5 Then
                        Exit For
                    End If
                    ' A uid already present in MoneyGUIDs is skipped, so a row that reappears in
                    ' `addcash2` with the same uid is not credited a second time.
                    If MyParams.MoneyGUIDs.IndexOf(guid) > -1 Then Continue For
                    ' The history is trimmed from the oldest end once it holds more than 4096
                    ' uids, so it stays at 4097 entries and uids older than that window are no
                    ' longer recognised.
                    If MyParams.MoneyGUIDs.Count > 4096 Then MyParams.MoneyGUIDs.RemoveAt(0)
                    MyParams.MoneyGUIDs.Add(guid)
                    usr = Nothing
                    ' Column 0 is matched against users' short GUIDs; no match sends the row to
                    ' `unknown_payments` instead of touching any balance.
                    usr = FindUSRindexFromShortGUID(SQL_Data(i)(0), 0, Nothing, -1)
                    Dim usr_Found As Boolean = False
                    Dim paytext As String = SQL_Data(i)(3).ToString()
                    If IsNothing(usr) Then
                        Dim cashi As String = ""
                        Dim cashf As Single = 0
                        Dim paytype As String = ""
                        ' cashf takes column 1 as read, before the separator normalisation on the
                        ' next line.
                        cashf = SQL_Data(i)(1)
                        SQL_Data(i)(1) = CSng(SQL_Data(i)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        ' paytext, cashf, paytype, cashi and clientcomment are passed together,
                        ' and the amount and pay type written to `unknown_payments` are the values
                        ' these variables hold after the call.
                        GetPaymentIDandFinalAmount(paytext, cashf, paytype, cashi, clientcomment)
                        ' The unmatched short GUID from column 0 goes into the comment column, so
                        ' the payment stays traceable to the ID that failed to match; the amount
                        ' is written with a dot as decimal separator whatever the system locale.
                        AddToSQLStack("INSERT INTO `unknown_payments`(`moneytime`,`cash`,`pay_type`,`comment`) " &
                                      " VALUES ('" & DateToUNIXtime(Now) & "', " & cashf.ToString.Replace(",", ".") & ", '" & EscapeString(paytype) & "', '" & EscapeString(SQL_Data(i)(0).ToString) & "');", False, -1, PaymentTypeID.BusinessRU, Nothing, False)
                    Else
                        ' Sets the billing object's back-reference to its owning user before any
                        ' billing call below uses it.
                        usr.Billing.Parent = usr
                        ' An empty uid is skipped only for known users, and only after its row was
                        ' deleted and its uid added to MoneyGUIDs.
                        If guid.Length = 0 Then
                            Continue For
                        End If
                        Dim BonusAdd As Single = 0
                        Dim BonusVal As String = " "
                        Dim MoneyNoSendSMS As Boolean = False
                        Dim ShowInReceipt As Boolean = True
                        ' The payment text carries optional flags after "||": field 4 equal to "1"
                        ' marks column 2 as a premium multiplier, field 5 true suppresses balance
                        ' SMS, and field 6 false hides the payment from receipts. Example:
                        ' "card||x||x||x||1||false||true" turns a days value of 3 into "M3".
                        Dim items2() As String = Split(paytext, "||")
                        If IsNothing(items2) = False Then
                            If items2.Length > 4 Then
                                ' The M prefix is added only to a plain number, so a value that
                                ' already starts with M is left as it is.
                                If IsNumeric(SQL_Data(i)(2)) Then
                                    If items2(4) = "1" Then
                                        SQL_Data(i)(2) = "M" & SQL_Data(i)(2)
                                    End If
                                End If
                            End If
                            If items2.Length > 5 Then
                                ' The value is checked before CBool, so text such as "yes" is
                                ' ignored instead of throwing; any non-zero number counts as True.
                                If items2(5).ToLower = "true" Or items2(5).ToLower = "false" Or IsNumeric(items2(5)) Then
                                    If CBool(items2(5)) = True Then MoneyNoSendSMS = True
                                End If
                            End If
                            If items2.Length > 6 Then
                                ' Same guard as field 5; only an explicit false or 0 clears
                                ' ShowInReceipt.
                                If items2(6).ToLower = "true" Or items2(6).ToLower = "false" Or IsNumeric(items2(6)) Then
                                    If CBool(items2(6)) = False Then ShowInReceipt = False
                                End If
                            End If
                        End If
                        ' Only the first character after trimming and upper-casing decides premium
                        ' mode; both the Latin M and the Cyrillic М are accepted.
                        BonusVal = Left(SQL_Data(i)(2).ToString.Trim(" ").ToUpper, 1)
                        Dim SendPrem As Boolean
                        If BonusVal = "M" Or BonusVal = "М" Then
                            SendPrem = True
                            ' BonusAdd holds the user's day cost as returned by GetDayCost; the
                            ' premium credit later is the multiplier times this value, e.g. "M3"
                            ' with a day cost of 10 gives 30.
                            BonusAdd = GetDayCost(usr, False, True, False)
                        End If
                        ' Split again so the flag fields at indexes 1, 2, 5 and 6 stay available
                        ' after paytext is cut down to its first field on the next line.
                        Dim items3() As String = Split(paytext, "||")
                        Dim SendChangeActionStatus As Boolean = False
                        Dim ResumeState As Boolean = False
                        paytext = items3(0)
                        ' Columns 1 and 2 are converted from BadDecimalSeparator to
                        ' GoodDecimalSeparator before IsNumeric, so amounts written with the other
                        ' separator still pass the test and the conversions below.
                        SQL_Data(i)(1) = SQL_Data(i)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        SQL_Data(i)(2) = SQL_Data(i)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' The money branch runs only for a numeric, non-zero amount; rows that
                        ' carry only days or a premium multiplier go straight to the code after
                        ' SKIP_PAYMENT.
                        If (IsNumeric(SQL_Data(i)(1))) Then
                            SQL_Data(i)(1) = SQL_Data(i)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            If (SQL_Data(i)(1) <> 0) Then
                                ' 99 is used for a positive amount and 98 otherwise; the value is
                                ' replaced by 3, 1 or 2 below for pay services, cashier payments
                                ' and card payments, and ends up as the actionid of the `moneys`
                                ' record.
                                Dim paytype As Integer = If(CLng(SQL_Data(i)(1)) > 0, 99, 98)
                                Dim cashiGUID As String = ""
                                ' Cashier payments are refused entirely while the cash desk is
                                ' disabled: Continue For also skips the premium, days and
                                ' UpdateUserInWEB steps for this row.
                                If paytext.Contains("chaiser") And MyParams.BillParams.EnableKassa = False Then
                                    WriteToLog(Strings(823), False)
                                    Continue For
                                End If
                                usr_Found = True
                                SQL_Data(i)(1) = CSng(SQL_Data(i)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                Dim paytextupper As String = paytext.ToString.ToUpper
                                Dim billtextinform As String = ""
                                Dim BillAddInform As Boolean = False
                                Dim cashf As Single = 0
                                ' cashf is the amount as a Single after separator normalisation;
                                ' all money arithmetic below works on it.
                                cashf = SQL_Data(i)(1)
                                ' Recognises online payment services by fixed names in the
                                ' upper-cased text, most through Contains and a few only as a
                                ' prefix through StartsWith, such as TINKOFF, KASPI, SBERBANK or
                                ' ID=.
                                Dim IsPayService = paytextupper.Contains("VISA / MASTERCARD") Or paytextupper.Contains("LIQPAY") Or paytextupper.Contains("PAYEER") Or
                                    paytextupper.Contains("COMEPAY") Or paytextupper.Contains("ONPAY") Or paytextupper.Contains("QIWI") Or paytextupper.Contains("PAYPLUG") Or
                                    paytextupper.Contains("YANDEX") Or paytextupper.Contains("KRASPLAT") Or paytextupper.Contains("24NONSTOP") Or paytextupper.Contains("CITYPAY") Or
                                    paytextupper.Contains("CTPAYSU") Or paytextupper.Contains("EASYPAY") Or paytextupper.Contains("CITY24") Or paytextupper.Contains("TELCELL") Or
                                    paytextupper.Contains("ROBOKASSA") Or paytextupper.Contains("PRIVAT24") Or paytextupper.Contains("OSMP") Or paytextupper.StartsWith("TINKOFF") Or
                                    paytextupper.StartsWith("HAYPOST") Or paytextupper.Contains("EASYAMPAY") Or paytextupper.StartsWith("KASPI") Or paytextupper.StartsWith("KASSERVICE") Or
                                    paytextupper.StartsWith("YAKASSA") Or paytextupper.StartsWith("SBERBANK") Or
                                    paytextupper.Contains("VIVAWALLET") Or
                                    paytextupper.Contains("CKASSA") Or
                                    paytextupper.StartsWith("GOSBANK.SU") Or
                                    paytextupper.StartsWith("SBRF_OSM") Or
                                    paytextupper.Contains("KASSA24") Or
                                    paytextupper.Contains("PRODAMUS") Or
                                    paytextupper.Contains("GLOBAL24") Or
                                    paytextupper.Contains("LUGAPAY") Or
                                    paytextupper.Contains("MOBIDRAM") Or
                                    paytextupper.Contains("CLICKUZ") Or
                                    paytextupper.Contains("IPAYUA") Or
                                    paytextupper.Contains("2CLICK") Or
                                    paytextupper.Contains("PAYME") Or
                                    paytextupper.Contains("PAYHUB") Or paytextupper.StartsWith("PAYBERRY") Or
                                    paytextupper.Contains("GOROD74") Or
                                    paytextupper.Contains("MODULBANK") Or
                                    paytextupper.Contains("SISTEMA") Or
                                    paytextupper.Contains("RNKB") Or paytextupper.Contains("PSBANK") Or paytextupper.Contains("ALFABANK") Or
                                    paytextupper.Contains("IDRAM") Or paytextupper.Contains("PAYANYWAY") Or paytextupper.Contains("PAYKEEPER") Or paytextupper.StartsWith("ID=")
                                ' For a pay service the stored description starts as the full
                                ' payment text and paytype becomes 3; cashiGUID and billtextinform
                                ' are passed to GetPaymentIDandFinalAmount, and cashiGUID is later
                                ' read as a numeric payment system ID for receipts.
                                If IsPayService = True Then
                                    billtextinform = paytext
                                    paytype = 3
                                    BillAddInform = True
                                    GetPaymentIDandFinalAmount(paytext, cashf, cashiGUID, billtextinform, clientcomment)
                                End If
                                Dim BonusLst As New List(Of BonusAddInfo)
                                ' Payment-size bonuses are computed only when enabled and
                                ' configured, and never for rows whose raw text mentions
                                ' "chaiser"; the check uses column 3, so it also sees text after
                                ' the first "||".
                                If MyParams.UsePayBonus And MyParams.PayBonuses.Count > 0 And
                                    Not SQL_Data(i)(3).Contains("chaiser") Then
                                    ' FeeVal starts as the tariff day cost and is replaced by the
                                    ' sum of the first two personal fee values, rounded to cents;
                                    ' if that result is Nothing or too short, the exception is
                                    ' swallowed and the day cost stays.
                                    Dim PersonalBonuses = GetPersonalFeeSize(usr, Nothing, Date.MinValue, False, False, False)
                                    Dim FeeVal = usr.Billing.Tarif.DayCost
                                    Try
                                        FeeVal = Math.Round(PersonalBonuses(0) + PersonalBonuses(1), 2, MidpointRounding.AwayFromZero)
                                    Catch ex As Exception
                                    End Try
                                    Dim LstBonuses As New List(Of BonusInfo)
                                    Try
                                        For z = 0 To MyParams.PayBonuses.Count - 1
                                            Dim bonusitem As BonusInfo = MyParams.PayBonuses(z)
                                            ' A bonus applies when its LinkedGUIDs contain the
                                            ' fixed value 12211221122112, the user's tariff GUID
                                            ' or the user's group GUID; each match is added
                                            ' through Clone before its Cur fields are set below.
                                            If bonusitem.LinkedGUIDs.IndexOf(12211221122112) > -1 Or
                                            bonusitem.LinkedGUIDs.IndexOf(usr.Billing.Tarif.GUID) > -1 Or
                                            bonusitem.LinkedGUIDs.IndexOf(usr.Billing.Group.GUID) > -1 Then
                                                LstBonuses.Add(bonusitem.Clone)
                                            End If
                                        Next
                                    Catch ex As Exception
                                    End Try
                                    For z = 0 To LstBonuses.Count - 1
                                        Select Case LstBonuses(z).BonusType
                                            ' CurPaySize is the payment threshold: a fixed
                                            ' PaySize, or a percent of FeeVal. Example: PaySize
                                            ' 100 as a percent with FeeVal 300 gives a threshold
                                            ' of 300.
                                            Case BonusInfo.BonusTypeInfo.FromPaySize
                                                LstBonuses(z).CurPaySize = LstBonuses(z).PaySize
                                            Case BonusInfo.BonusTypeInfo.FromPercent
                                                LstBonuses(z).CurPaySize = FeeVal * (LstBonuses(z).PaySize / 100)
                                        End Select
                                        ' CurBonusSize is the credit: a fixed BonusSize, or a
                                        ' percent of this payment, chosen by BonusSizeType.
                                        ' Example: BonusSize 5 as a percent with cashf 500 gives
                                        ' 25.
                                        Select Case LstBonuses(z).BonusSizeType
                                            Case BonusInfo.BonusTypeInfo.FromPaySize
                                                LstBonuses(z).CurBonusSize = LstBonuses(z).BonusSize
                                            Case BonusInfo.BonusTypeInfo.FromPercent
                                                LstBonuses(z).CurBonusSize = cashf * (LstBonuses(z).BonusSize / 100)
                                        End Select
                                    Next
                                    ' Sorts the bonuses by threshold through id/value pairs, so
                                    ' SortMoneyLst runs from the smallest to the largest
                                    ' threshold.
                                    Dim sortItems(LstBonuses.Count - 1) As SortArr
                                    For z = 0 To LstBonuses.Count - 1
                                        sortItems(z) = New SortArr
                                        sortItems(z).id = z
                                        sortItems(z).val_int = LstBonuses(z).CurPaySize
                                    Next
                                    Array.Sort(sortItems, Function(a As SortArr,
                                                                b As SortArr)
                                                              Return a.val_int.CompareTo(b.val_int)
                                                          End Function)
                                    Dim SortMoneyLst As New List(Of BonusInfo)
                                    For z = 0 To LstBonuses.Count - 1
                                        SortMoneyLst.Add(LstBonuses(sortItems(z).id))
                                    Next
                                    ' A sentinel with a threshold of 100000000000 is appended so
                                    ' the highest real tier has an upper bound at z + 1; its own
                                    ' bonus is never picked because the loop starts at Count - 2.
                                    Dim newBonusItm As New BonusInfo(0, 0, 0, BonusInfo.BonusTypeInfo.FromPaySize, BonusInfo.BonusTypeInfo.FromPaySize, New List(Of Long))
                                    newBonusItm.CurPaySize = 100000000000
                                    SortMoneyLst.Add(newBonusItm)
                                    ' Walks tiers from the highest threshold down. Single mode
                                    ' takes the first tier with threshold <= cashf <= next
                                    ' threshold and stops; ManyBonuses mode takes every tier whose
                                    ' threshold cashf reaches. With thresholds 300 and 1000: cashf
                                    ' 500 gets only the 300 tier; cashf 1200 gets the 1000 tier
                                    ' alone in single mode and both tiers otherwise; cashf exactly
                                    ' 1000 gets the 1000 tier, since higher tiers are tested
                                    ' first.
                                    For z = SortMoneyLst.Count - 2 To 0 Step -1
                                        If (cashf >= SortMoneyLst(z).CurPaySize And cashf <= SortMoneyLst(z + 1).CurPaySize And MyParams.ManyBonuses = False) Or (MyParams.ManyBonuses = True And cashf >= SortMoneyLst(z).CurPaySize) Then
                                            Dim BonusAdd1 As Single = 0
                                            Dim BonusVal1 As String = ""
                                            BonusAdd1 = SortMoneyLst(z).CurBonusSize
                                            ' The label stored with the bonus describes the
                                            ' threshold, chosen by BonusType: PaySize rounded to
                                            ' cents with the currency name, or PaySize with a
                                            ' percent sign.
                                            Select Case SortMoneyLst(z).BonusType
                                                Case BonusInfo.BonusTypeInfo.FromPaySize
                                                    BonusVal1 = Math.Round(SortMoneyLst(z).PaySize, 2, MidpointRounding.AwayFromZero) & " " & MyParams.CurrencyName
                                                Case BonusInfo.BonusTypeInfo.FromPercent
                                                    BonusVal1 = Math.Round(SortMoneyLst(z).PaySize, 2, MidpointRounding.AwayFromZero) & "%"
                                            End Select
                                            BonusLst.Add(New BonusAddInfo(BonusAdd1, BonusVal1))
                                            If MyParams.ManyBonuses = False Then Exit For
                                        End If
                                    Next
                                End If
                                If IsPayService Then
                                    ' Pay-service amounts are rounded to cents before receipts and
                                    ' the balance change; the bonus sizes above were computed from
                                    ' the unrounded amount.
                                    cashf = Math.Round(cashf, 2, MidpointRounding.AwayFromZero)
                                    ' Without the online payment activation, pay-service payments
                                    ' are limited per day.
                                    If MyParams.Activation.NoProblemPayEngine = False Then
                                        ' The Then branch is empty: only a text that contains QIWI
                                        ' and none of the other listed names escapes the daily
                                        ' counter, while every other pay-service text, including
                                        ' one starting with ID=, goes to the Else branch.
                                        If paytextupper.Contains("VISA / MASTERCARD") = False And
                                            paytextupper.Contains("LIQPAY") = False And
                                            paytextupper.Contains("PAYEER") = False And
                                            paytextupper.Contains("COMEPAY") = False And
                                            paytextupper.Contains("ONPAY") = False And paytextupper.Contains("PAYPLUG") = False And
                                            paytextupper.Contains("YANDEX") = False And paytextupper.Contains("KRASPLAT") = False And
                                            paytextupper.Contains("24NONSTOP") = False And paytextupper.Contains("CITYPAY") = False And paytextupper.Contains("CTPAYSU") = False And
                                            paytextupper.Contains("EASYPAY") = False And paytextupper.Contains("EASYAMPAY") = False And paytextupper.Contains("CITY24") = False And
                                            paytextupper.Contains("TELCELL") = False And paytextupper.Contains("ROBOKASSA") = False And paytextupper.Contains("TINKOFF") = False And
                                            paytextupper.Contains("HAYPOST") = False And paytextupper.Contains("OSMP") = False And paytextupper.Contains("KASSERVICE") = False And
                                            paytextupper.Contains("YAKASSA") = False And
                                            paytextupper.Contains("SBERBANK") = False And
                                            paytextupper.Contains("KASPI") = False And
                                            paytextupper.Contains("VIVAWALLET") = False And
                                            paytextupper.Contains("CKASSA") = False And
                                            paytextupper.Contains("GOSBANK.SU") = False And
                                            paytextupper.Contains("SBRF_OSM") = False And
                                            paytextupper.Contains("KASSA24") = False And paytextupper.Contains("PRODAMUS") = False And paytextupper.Contains("GLOBAL24") = False And
                                            paytextupper.Contains("LUGAPAY") = False And paytextupper.Contains("MOBIDRAM") = False And paytextupper.Contains("CLICKUZ") = False And
                                            paytextupper.Contains("IPAYUA") = False And paytextupper.Contains("2CLICK") = False And
                                            paytextupper.Contains("PAYME") = False And
                                            paytextupper.Contains("PAYHUB") = False And paytextupper.Contains("PAYBERRY") = False And
                                            paytextupper.Contains("GOROD74") = False And paytextupper.Contains("MODULBANK") = False And
                                            paytextupper.Contains("IDRAM") = False And paytextupper.Contains("PAYANYWAY") = False And
                                            paytextupper.Contains("SISTEMA") = False And
                                            paytextupper.Contains("RNKB") = False And paytextupper.Contains("PSBANK") = False And paytextupper.Contains("ALFABANK") = False And
                                            paytextupper.Contains("PAYKEEPER") = False AndAlso paytextupper.Contains("QIWI") Then
                                        Else
                                            ' The counter restarts whenever today differs from
                                            ' LastPayDay, so TodayPayCount counts limited payments
                                            ' for the current calendar day only.
                                            If (Today - LastPayDay.Date).TotalSeconds <> 0 Then
                                                LastPayDay = Today
                                                TodayPayCount = 0
                                            End If
                                            TodayPayCount += 1
                                            ' The first three limited payments of a day are
                                            ' applied normally; the fourth and every later one is
                                            ' not credited.
                                            If TodayPayCount > 3 Then
                                                Dim clientname = usr.Autorize.Client
                                                ' The amount shown in the log and in the terminal
                                                ' alert is column 1 rounded to cents, not cashf.
                                                Dim cashiz As Single = Math.Round(SQL_Data(i)(1), 2, MidpointRounding.AwayFromZero)
                                                WriteToLog("Online payment module Not activated! Payment of " & cashiz & " " & MyParams.CurrencyName & " for client '" & usr.Autorize.Client & "' can not be automatic processed!", False)
                                                ' Alerts go to connected terminals whose cashier has
                                                ' Administration or ChangeBallance permission and is
                                                ' linked to the user's tariff or group; an exception
                                                ' here is logged and the payment is still recorded
                                                ' as lost below.
                                                Try
                                                    If IsNothing(SVCc) = False Then
                                                        For z2 = ConnectedTerminals.Count - 1 To 0 Step -1
                                                            Dim cashieritem = FindCashierIndexFromGUID(ConnectedTerminals(z2).ParentCashierGUID)
                                                            If IsNothing(cashieritem) = False Then
                                                                If cashieritem.CheckPermission(CashierPermission.Administration) Or cashieritem.CheckPermission(CashierPermission.ChangeBallance) Then
                                                                    If cashieritem.LinkedObjects.IndexOf(usr.Billing.Tarif.GUID) >= 0 Or cashieritem.LinkedObjects.IndexOf(usr.Billing.Group.GUID) >= 0 Then
                                                                        ' The alert command joins its fields with Chr(1):
                                                                        ' the ALERT_PAY tag, the current time from
                                                                        ' DateToBinary, the client name and the rounded
                                                                        ' amount.
                                                                        Dim NewAction As ConnectedTerminalInfo.ActionCommand = New ConnectedTerminalInfo.ActionCommand("ALERT_PAY" & Chr(1) & DateToBinary(Now) & Chr(1) & usr.Autorize.Client & Chr(1) & cashiz, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1, False)
                                                                        If IsNothing(NewAction) = False Then
                                                                            ConnectedTerminals(z2).CMD_Stack.Add(NewAction)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                Catch ex As Exception
                                                    ErrorToLog(ex, "", False, False, False)
                                                End Try
                                                ' The payment is kept in MyParams.LostPayments with
                                                ' the user's short GUID, payment ID, description and
                                                ' amount, because its `addcash2` row has already
                                                ' been deleted.
                                                MyParams.LostPayments.Add(New PaymentInfo(GetRandomString(8, {0, 1, 2, 3, 4, 5, 6, 7, 8}), usr.Autorize.ShortGUID, cashiGUID, billtextinform, cashiz))
                                                WriteToLog(Strings(824) & " " & usr.Autorize.Client & " " & SQL_Data(i)(1) & " " & MyParams.CurrencyName, False)
                                                WriteToLog(Strings(1017), False)
                                                ' Jumps past the whole money branch, including
                                                ' bonuses, receipts and the balance change; premium
                                                ' and days processing and UpdateUserInWEB still run
                                                ' for this row.
                                                GoTo SKIP_PAYMENT
                                            End If
                                        End If
                                    End If
                                End If
                                Dim cashierquery As CashierInfo = Nothing
                                ' Cashier payments: the text after "=" is the cashier login,
                                ' resolved to the cashier's GUID for the record and for receipts,
                                ' and paytype becomes 1.
                                If paytext.Contains("chaiser") Then
                                    billtextinform = Strings(1474)
                                    paytype = 1
                                    Dim cashiername As String() = paytext.Split("=")
                                    If cashiername.Length > 1 Then
                                        cashierquery = FindCashierIndexFromLogin(cashiername(1))
                                        If IsNothing(cashierquery) = False Then cashiGUID = cashierquery.GUID
                                    End If
                                    ' The flags are read from items3 by fixed index; with three to
                                    ' six fields the missing index raises an exception that is
                                    ' logged, leaving in effect the flags read before it.
                                    If items3.Length > 2 Then
                                        Try
                                            If items3(1) = "true" Then ResumeState = True
                                            If items3(2) = "true" Then SendChangeActionStatus = True
                                            If items3(5) = "true" Then MoneyNoSendSMS = True
                                            If items3(6) = "false" Then ShowInReceipt = False
                                        Catch ex As Exception
                                            ErrorToLog(ex, "", False, False, False)
                                        End Try
                                    End If
                                End If
                                ' The client comment is appended in parentheses, or used alone
                                ' when no description exists yet.
                                If clientcomment.Length > 0 Then
                                    If billtextinform.Length > 0 Then
                                        billtextinform &= " (" & clientcomment & ")"
                                    Else
                                        billtextinform = clientcomment
                                    End If
                                End If
                                ' For card payments the description is rebuilt from the text,
                                ' replacing any comment added above; paytype becomes 2, and the
                                ' part after "№" becomes the reference stored in actionsubid.
                                If paytext.Contains("card") Then
                                    billtextinform = paytext.Replace("card", Strings(826) & " ")
                                    BillAddInform = True
                                    paytype = 2
                                    Dim cardnumber As String() = paytext.Split("№")
                                    If cardnumber.Length > 1 Then cashiGUID = cardnumber(1)
                                End If
                                Dim cashlog As String = ""
                                ' The logged amount always uses a dot as decimal separator, since
                                ' the value goes straight into SQL text.
                                cashlog = cashf.ToString.Replace(",", ".")
                                ' Only for an inactive account: Date1 moves to the next tariff fee
                                ' date computed from now.
                                If SendChangeActionStatus = True And usr.Billing.StatusON = False Then
                                    usr.Autorize.Date1 = CStr(BG_Fee.GetNextTariffFeeDateFromDate(usr, usr.Billing.Tarif, Now, False))
                                End If
                                SendMoneyOfDay(usr)
                                ' ResumeState writes the current balance off to zero before the
                                ' payment is added and records the written-off sum with actionid
                                ' 21. Example: a balance of -150 is stored as a 150 entry and the
                                ' balance becomes 0, so a payment of 200 then leaves 200.
                                If ResumeState = True Then
                                    SendMoneyOfDay(usr)
                                    WaitNewCash(usr)
                                    Dim UserBalance As Single = Math.Round(-usr.Billing.Money, 2, MidpointRounding.AwayFromZero)
                                    ' Balance-change SMS is suppressed only around the reset to
                                    ' zero and re-enabled straight after.
                                    usr.Billing.NoSendSMSAfterChangeBallance = True
                                    usr.Billing.Money = 0
                                    usr.Billing.NoSendSMSAfterChangeBallance = False
                                    Dim cashistr_2 As String = ""
                                    cashistr_2 = UserBalance.ToString.Replace(",", ".")
                                    AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now).ToString & "', '" & cashistr_2 & "','" & MyParams.CurrencyName & "','" & EscapeString(Strings(323)) & "','0','" & EscapeString(usr.Autorize.ShortGUID) & "',21, '', 0, '0','',0);", True, -1, PaymentTypeID.BusinessRU, Nothing, False)
                                End If
                                ' Receipts are produced when the payment should appear in
                                ' receipts, and also whenever no cashier was resolved, so
                                ' ShowInReceipt = False only takes effect for cashier payments.
                                If ShowInReceipt = True Or IsNothing(cashierquery) = True Then
                                    Try
                                        ' The BusinessRU, InitPRO and KITonline blocks share one
                                        ' pattern: choose the payment system ID, try the
                                        ' configuration linked to the user's group, otherwise use
                                        ' the matching configuration with the highest index. Each
                                        ' block has its own Try, so a failure in one leaves the
                                        ' others running.
                                        If (MyParams.UseBusinessRU = True) Then
                                            ' The payment system ID is Cashier when a cashier was
                                            ' found, otherwise the numeric cashiGUID; a
                                            ' non-numeric cashiGUID leaves -1 and no receipt is
                                            ' made.
                                            Dim paysystem As Integer = -1
                                            If IsNothing(cashierquery) = False Then paysystem = PaymentTypeID.Cashier
                                            Dim payment As PaymentTypeID = PaymentTypeID.Unknown
                                            payment = paysystem
                                            If payment < 0 Then
                                                If IsNumeric(cashiGUID) = True Then
                                                    payment = CInt(cashiGUID)
                                                End If
                                            End If
                                            If payment > -1 Then
                                                Dim GroupBusinessRUbase As PaymentTypeInfo = Nothing
                                                ' ищем сперва специальные настройки связки тарифных групп и БД БизнесРу
                                                GroupBusinessRUbase = FindPaymentByGUID(usr.Billing.Group.LinkedBusinessRU)
                                                ' The group-linked configuration is used only when
                                                ' its BusinessRUpaymentSystems list, split on "*",
                                                ' contains the Cashier ID; a receipt made there
                                                ' skips the general search through
                                                ' FOUND_GOOD_PAYMENT.
                                                If IsNothing(GroupBusinessRUbase) = False Then
                                                    Try
                                                        Dim paycards As New List(Of String)
                                                        paycards.AddRange(GroupBusinessRUbase.Params("BusinessRUpaymentSystems").ToString.Split("*"))
                                                        If paycards.IndexOf(PaymentTypeID.Cashier) > -1 Then
                                                            ' The fifth argument is True only for payments that
                                                            ' are neither cashier nor card payments.
                                                            CreateBusinessRUreceipt(usr, GroupBusinessRUbase, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            GoTo FOUND_GOOD_PAYMENT
                                                        End If
                                                    Catch ex As Exception
                                                        ErrorToLog(ex, "", False, False, False)
                                                    End Try
                                                End If
                                                ' иначе ищем обычным поиском
                                                For z0 = MyParams.Payments.Count - 1 To 0 Step -1
                                                    ' Searches from the end of MyParams.Payments and
                                                    ' stops at the first BusinessRU configuration whose
                                                    ' list holds this payment ID; non-numeric list
                                                    ' entries are ignored.
                                                    Dim PaymentDB = MyParams.Payments(z0)
                                                    If PaymentDB.PaymentType = PaymentTypeID.BusinessRU Then
                                                        Dim paycards As New List(Of PaymentTypeID)
                                                        For Each pyitm In PaymentDB.Params("BusinessRUpaymentSystems").ToString.Split("*")
                                                            If IsNumeric(pyitm) Then
                                                                paycards.Add(CInt(pyitm))
                                                            End If
                                                        Next
                                                        If paycards.IndexOf(payment) > -1 Then
                                                            CreateBusinessRUreceipt(usr, PaymentDB, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
FOUND_GOOD_PAYMENT:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                    Try
                                        ' Same selection as the BusinessRU block, using the
                                        ' group's LinkedInitPRO and the InitPROpaymentSystems
                                        ' list.
                                        If (MyParams.UseInitPRO = True) Then
                                            Dim paysystem As Integer = -1
                                            If IsNothing(cashierquery) = False Then paysystem = PaymentTypeID.Cashier
                                            Dim payment As PaymentTypeID = PaymentTypeID.Unknown
                                            payment = paysystem
                                            If payment < 0 Then
                                                If IsNumeric(cashiGUID) = True Then
                                                    payment = CInt(cashiGUID)
                                                End If
                                            End If
                                            If payment > -1 Then
                                                Dim GroupInitPROBase As PaymentTypeInfo = Nothing
                                                ' ищем сперва специальные настройки связки тарифных групп и БД InitPRO
                                                GroupInitPROBase = FindPaymentByGUID(usr.Billing.Group.LinkedInitPRO)
                                                If IsNothing(GroupInitPROBase) = False Then
                                                    Try
                                                        Dim paycards As New List(Of String)
                                                        paycards.AddRange(GroupInitPROBase.Params("InitPROpaymentSystems").ToString.Split("*"))
                                                        If paycards.IndexOf(PaymentTypeID.Cashier) > -1 Then
                                                            CreateInitPROreceipt(usr, GroupInitPROBase, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            GoTo FOUND_GOOD_PAYMENT4
                                                        End If
                                                    Catch ex As Exception
                                                        ErrorToLog(ex, "", False, False, False)
                                                    End Try
                                                End If
                                                ' иначе ищем обычным поиском
                                                For z0 = MyParams.Payments.Count - 1 To 0 Step -1
                                                    Dim PaymentDB = MyParams.Payments(z0)
                                                    If PaymentDB.PaymentType = PaymentTypeID.InitPRO Then
                                                        Dim paycards As New List(Of PaymentTypeID)
                                                        For Each pyitm In PaymentDB.Params("InitPROpaymentSystems").ToString.Split("*")
                                                            If IsNumeric(pyitm) Then
                                                                paycards.Add(CInt(pyitm))
                                                            End If
                                                        Next
                                                        If paycards.IndexOf(payment) > -1 Then
                                                            CreateInitPROreceipt(usr, PaymentDB, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
FOUND_GOOD_PAYMENT4:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                    Try
                                        ' Same selection again, using the group's LinkedKITonline
                                        ' and the KITonlinePaymentSystems list.
                                        If (MyParams.UseKITonline = True) Then
                                            Dim paysystem As Integer = -1
                                            If IsNothing(cashierquery) = False Then paysystem = PaymentTypeID.Cashier
                                            Dim payment As PaymentTypeID = PaymentTypeID.Unknown
                                            payment = paysystem
                                            If payment < 0 Then
                                                If IsNumeric(cashiGUID) = True Then
                                                    payment = CInt(cashiGUID)
                                                End If
                                            End If
                                            If payment > -1 Then
                                                Dim GroupKITonlineBase As PaymentTypeInfo = Nothing
                                                ' ищем сперва специальные настройки связки тарифных групп и БД KITonline
                                                GroupKITonlineBase = FindPaymentByGUID(usr.Billing.Group.LinkedKITonline)
                                                If IsNothing(GroupKITonlineBase) = False Then
                                                    Try
                                                        Dim paycards As New List(Of String)
                                                        paycards.AddRange(GroupKITonlineBase.Params("KITonlinePaymentSystems").ToString.Split("*"))
                                                        If paycards.IndexOf(PaymentTypeID.Cashier) > -1 Then
                                                            CreateKITonlineReceipt(usr, GroupKITonlineBase, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            GoTo FOUND_GOOD_PAYMENT6
                                                        End If
                                                    Catch ex As Exception
                                                        ErrorToLog(ex, "", False, False, False)
                                                    End Try
                                                End If
                                                ' иначе ищем обычным поиском
                                                For z0 = MyParams.Payments.Count - 1 To 0 Step -1
                                                    Dim PaymentDB = MyParams.Payments(z0)
                                                    If PaymentDB.PaymentType = PaymentTypeID.KITonline Then
                                                        Dim paycards As New List(Of PaymentTypeID)
                                                        For Each pyitm In PaymentDB.Params("KITonlinePaymentSystems").ToString.Split("*")
                                                            If IsNumeric(pyitm) Then
                                                                paycards.Add(CInt(pyitm))
                                                            End If
                                                        Next
                                                        If paycards.IndexOf(payment) > -1 Then
                                                            CreateKITonlineReceipt(usr, PaymentDB, cashf, cashierquery, payment <> PaymentTypeID.Cashier And paytype <> 2, False)
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
FOUND_GOOD_PAYMENT6:
                                        End If
                                    Catch ex As Exception
                                        ErrorToLog(ex, "", False, False, False)
                                    End Try
                                End If
                                ' Every balance change in this method is preceded by
                                ' SendMoneyOfDay and WaitNewCash, including each bonus and the
                                ' premium credit below.
                                SendMoneyOfDay(usr)
                                WaitNewCash(usr)
                                ' When IsPromisedPay holds, the payment also counts towards
                                ' PayedAfterDelayedFee.
                                If IsPromisedPay(usr, 0, False, False) Then usr.Billing.PayedAfterDelayedFee += cashf
                                ' MoneyNoSendSMS from field 5 of the payment text governs SMS for
                                ' the payment and all its bonuses, and is reset to False after the
                                ' bonus loop.
                                usr.Billing.NoSendSMSAfterChangeBallance = MoneyNoSendSMS
                                ' The sum is taken in Decimal and rounded away from zero to cents
                                ' to avoid Single drift, e.g. 10.1 + 0.2 gives exactly 10.3 before
                                ' it is stored back as a Single.
                                Dim NewBallance As Single = Math.Round(CDec(usr.Billing.Money) + CDec(cashf), 2, MidpointRounding.AwayFromZero)
                                Dim cashlogtime As Date = Now
                                ' EASYAMPAY as the whole description is stored under the display
                                ' name EasyPay.am.
                                If billtextinform.Trim = "EASYAMPAY" Then
                                    billtextinform = "EasyPay.am"
                                End If
                                ' The `moneys` row stores paytype as actionid, the payment
                                ' reference as actionsubid and the new balance as actball; a
                                ' ReceiptObjectInfo with the same time, amount and description
                                ' travels with the queued insert.
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(cashlogtime) & "', '" & cashlog & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(billtextinform) & "','" & Math.Round(CDec(NewBallance), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "'," & paytype & ", '" & EscapeString(cashiGUID) & "', 0, '" & cashlog & "', '', 0);",
                                                                                                                                                True,
                                                                                                                                                -1,
                                                                                                                                                PaymentTypeID.BusinessRU,
                                                                                                                                                New ReceiptObjectInfo(usr, cashlogtime, cashf, billtextinform, usr.PersonalInfo.MyVAT),
                                                                                                                                                False
                                                                                                                                               )
                                ' The balance is assigned after the record is queued, with the
                                ' same rounded value written into actball.
                                usr.Billing.Money = NewBallance
                                ' Each selected bonus is added as its own `moneys` row with
                                ' actionid 7 and the tier label as actionsubid; bonuses under 0.01
                                ' are skipped.
                                For Each Bonus In BonusLst
                                    Dim BonusAdd1 = Bonus.BonusAdd
                                    Dim BonusVal1 = Bonus.BonusVal
                                    Dim bonusadd2 As String = ""
                                    bonusadd2 = BonusAdd1.ToString.Replace(",", ".")
                                    If BonusAdd1 >= 0.01 Then
                                        SendMoneyOfDay(usr)
                                        WaitNewCash(usr)
                                        If IsPromisedPay(usr, 0, False, False) Then usr.Billing.PayedAfterDelayedFee += BonusAdd1
                                        NewBallance = Math.Round(CDec(usr.Billing.Money) + CDec(BonusAdd1), 2, MidpointRounding.AwayFromZero)
                                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now).ToString & "', '" & bonusadd2 & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(Strings(809)) & " " & EscapeString(BonusVal1) & ")','" & NewBallance.ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',7, '" & EscapeString(BonusVal1.Replace(",", ".")) & "', 0, '" & bonusadd2 & "', '', 0);", True, -1, PaymentTypeID.BusinessRU, Nothing, False)
                                        usr.Billing.LastChangeMoneyComment = Strings(809) & " " & BonusVal1 & ")"
                                        usr.Billing.Money = Math.Round(CDec(usr.Billing.Money) + CDec(BonusAdd1), 2, MidpointRounding.AwayFromZero)
                                        ' Bonus and payment amounts both count into
                                        ' PayMoneysAfterDelayedFee, which the delayed-fee check in
                                        ' the days section compares with DelayedFeeAddMoney.
                                        usr.Billing.PayMoneysAfterDelayedFee += BonusAdd1
                                    End If
                                Next
                                usr.Billing.NoSendSMSAfterChangeBallance = False
                                usr.Billing.LastCashAdd = Now
                                usr.Billing.PayMoneysAfterDelayedFee += cashf
                                ' The new balance is pushed with TISetCash only when SyncToTI is
                                ' on and TISyncDirection is False; the user is addressed by its
                                ' index in UsersArray, and a failed connection skips the push
                                ' without a log entry.
                                If (MyParams.BillParams.SyncToTI = True) Then
                                    If MyParams.BillParams.TISyncDirection = True Then GoTo NO_TI_SEND1
                                    Dim TIo As Object = Nothing
                                    Dim Connected As Boolean = BG_TI.ConnectToTI(TIo, "", "", "")
                                    If Connected = True Then
                                        TISetCash(TIo, UsersArray.IndexOf(usr), usr.Billing.Money)
                                    End If
NO_TI_SEND1:
                                End If
                            End If
SKIP_PAYMENT:
                        End If
                        ' Premium credit runs even when the money branch was skipped or limited:
                        ' all Latin and Cyrillic M letters are stripped from column 2 and the
                        ' remaining number is multiplied by the day cost kept in BonusAdd.
                        If SendPrem = True Then
                            SQL_Data(i)(2) = SQL_Data(i)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            SQL_Data(i)(2) = SQL_Data(i)(2).ToUpper
                            SQL_Data(i)(2) = SQL_Data(i)(2).ToUpper.Replace("M", "").Replace("М", "")
                            Dim BonusCash As Single = 0
                            If IsNumeric(SQL_Data(i)(2)) = True Then
                                ' Example: column 2 "M2.5" with a day cost of 12 gives 30; a value
                                ' that is not numeric after stripping gives 0 and nothing is
                                ' credited.
                                BonusCash = Math.Round(CDec(SQL_Data(i)(2) * BonusAdd), 2, MidpointRounding.AwayFromZero)
                            End If
                            If BonusCash > 0 Then
                                SendMoneyOfDay(usr)
                                WaitNewCash(usr)
                                usr.Billing.NoSendSMSAfterChangeBallance = MoneyNoSendSMS
                                Dim NewBallance As Single = Math.Round(CDec(usr.Billing.Money) + CDec(BonusCash), 2, MidpointRounding.AwayFromZero)
                                usr.Billing.NoSendSMSAfterChangeBallance = False
                                usr.Billing.LastCashAdd = Now
                                Dim billtextinform As String = ""
                                Dim BillAddInform As String = ""
                                Dim cashieridx As String = ""
                                ' For cashier rows the description names the cashier login in
                                ' quotes and the cashier's GUID becomes the reference; actionid is
                                ' then 1.
                                If paytext.Contains("chaiser") Then
                                    billtextinform = Strings(825)
                                    BillAddInform = 1
                                    Dim addnametext As String() = paytext.Split("=")
                                    If addnametext.Length > 1 Then
                                        billtextinform = billtextinform & " '" & addnametext(1) & "'"
                                        Dim cashiernumber = FindCashierIndexFromLogin(addnametext(1))
                                        If IsNothing(cashiernumber) = False Then cashieridx = cashiernumber.GUID
                                    End If
                                End If
                                ' Only an exact "card" text uses the card description; any other
                                ' text gets the client comment appended instead.
                                If paytext = "card" Then
                                    billtextinform = Strings(826)
                                    Dim cardnumber As String() = paytext.Split("№")
                                    If cardnumber.Length > 1 Then cashieridx = cardnumber(1)
                                Else
                                    If clientcomment.Length > 0 Then
                                        billtextinform = billtextinform & " (" & clientcomment & ")"
                                    End If
                                End If
                                Dim cashlog As String = ""
                                cashlog = Math.Round(CDec(BonusCash), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".")
                                ProcessStopDate(usr, Now)
                                Dim DaysLeft As Long = CLng((usr.ActiveState.DaysToStop2 - Date.Today).TotalDays)
                                If DaysLeft < 0 Then DaysLeft = 0
                                ' The premium entry puts the multiplier into the currency column
                                ' text and again into actionsubsubid, with the new balance as
                                ' actball.
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & usr.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Now).ToString & "', '" & cashlog & "','" & EscapeString(MyParams.CurrencyName) & " (" & EscapeString(SQL_Data(i)(2).ToString) & " " & EscapeString(Strings(322)) & ")','" & EscapeString(billtextinform) & "','" & NewBallance.ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "'," & BillAddInform & ", '" & EscapeString(cashieridx) & "', 0, '" & cashlog & "', '" & EscapeString(SQL_Data(i)(2).ToString) & "', 0);", True, -1, PaymentTypeID.BusinessRU, Nothing, False)
                                usr.Billing.LastChangeMoneyComment = billtextinform
                                usr.Billing.Money = NewBallance
                                ' A premium credit jumps straight to UpdateUserInWEB; without this
                                ' jump the stripped multiplier in column 2, now a plain number,
                                ' would also be added as days below.
                                GoTo UPDATE_WEB
                            End If
                        End If
                        ' Days top-up: a numeric, non-zero column 2 extends Date2, a negative
                        ' value shortens it. Cashier rows while the cash desk is disabled fall
                        ' into the empty Then branch and change nothing.
                        If IsNumeric(SQL_Data(i)(2)) Then
                            SQL_Data(i)(2) = SQL_Data(i)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            If (SQL_Data(i)(2) <> 0) Then
                                If paytext.Contains("chaiser") And MyParams.BillParams.EnableKassa = False Then
                                Else
                                    ' A Date2 that is not a date leaves the days unapplied and
                                    ' only logs a message with the client name.
                                    If IsDate(usr.Autorize.Date2) Then
                                        Dim oldBilldate = CDate(usr.Autorize.Date2)
                                        ' A year whose digits include 999, such as 9999, is
                                        ' treated as unlimited and mapped to Date.MaxValue, which
                                        ' later leaves Date2 unchanged.
                                        If oldBilldate.Year.ToString.Contains(999) Then oldBilldate = Date.MaxValue
                                        ' An expired Date2 restarts from now, so days count from
                                        ' today rather than from the lapsed date. Example: Date2
                                        ' five days ago plus 30 days gives now + 30; Date2 ten
                                        ' days ahead plus 30 gives 40 days ahead.
                                        If (Now - oldBilldate).TotalDays > 0 Then
                                            usr.Autorize.Date2 = CStr(Now)
                                            oldBilldate = Now
                                        End If
                                        ' A top-up of at least 0.01 days clears every reminder
                                        ' flag and the pending reminder time.
                                        If CSng(SQL_Data(i)(2)) >= 0.01 Then
                                            usr.Billing.SMSFirstSend_ByDays = False
                                            usr.Billing.SMSSecondSend_ByDays = False
                                            usr.Billing.SMSFirstSend_ByMoney = False
                                            usr.Billing.SMSSecondSend_ByMoney = False
                                            usr.Billing.NoSendSMMore = False
                                            usr.Billing.LastSMSWillBeSended = Nothing
                                        End If
                                        Dim billtextinform As String = ""
                                        Dim BillAddInform As String = ""
                                        Dim cashieridx As String = ""
                                        ' Cashier rows store the cashier's GUID both as the text
                                        ' reference and as LastDaysAddInitiator; other rows leave
                                        ' the initiator at 0.
                                        Dim items4 As String() = paytext.Split("=")
                                        Dim cashieruid As Long = 0
                                        If paytext.Contains("chaiser") Then
                                            billtextinform = Strings(825)
                                            BillAddInform = 1
                                            If items4.Length > 1 Then
                                                billtextinform = billtextinform & " '" & items4(1) & "'"
                                                Dim cashiernumber = FindCashierIndexFromLogin(items4(1))
                                                If IsNothing(cashiernumber) = False Then
                                                    cashieridx = cashiernumber.GUID
                                                    cashieruid = cashiernumber.GUID
                                                End If
                                            End If
                                        End If
                                        ' Unlimited accounts keep their Date2, but the days still
                                        ' count into PayDaysAfterDelayedFee on the next line.
                                        If oldBilldate <> Date.MaxValue Then
                                            usr.Autorize.LastDaysAddInitiator = cashieruid
                                            usr.Autorize.Date2 = CStr(oldBilldate.AddDays(SQL_Data(i)(2)))
                                        End If
                                        ' PayDaysAfterDelayedFee accumulates every top-up,
                                        ' negative ones included, and the delayed-fee check below
                                        ' compares it with DelayedFeeAddDays.
                                        usr.Billing.PayDaysAfterDelayedFee += CSng(SQL_Data(i)(2))
                                        usr.Billing.NoSendSMMore = False
                                        ' An exact "card" text sets actionid 2 with the card
                                        ' description; other rows take the comment straight from
                                        ' column 6.
                                        If paytext = "card" Then
                                            billtextinform = Strings(826)
                                            BillAddInform = 2
                                            Dim cardnumber As String() = paytext.Split("№")
                                            If cardnumber.Length > 1 Then cashieridx = cardnumber(1)
                                        Else
                                            If SQL_Data(i)(6).Length > 0 Then
                                                billtextinform = billtextinform & (" (" & SQL_Data(i)(6) & ")")
                                            End If
                                        End If
                                        cashieridx = cashieridx.Replace(Chr(34), "").Replace("'", "")
                                        Dim paycomment_2 As String = ""
                                        paycomment_2 = SQL_Data(i)(2).ToString.Replace(",", ".")
                                        Dim DaysLeft As Integer = CInt((CDate(usr.Autorize.Date2) - Now).TotalDays)

                                        ' The delayed-fee state clears only when the tariff has a
                                        ' name, DelayedFeeAddDays is positive, both accumulated
                                        ' days and accumulated money reach the tariff thresholds,
                                        ' and the date before this top-up was still in the future.
                                        ' An expired account gets oldBilldate = Now above, so this
                                        ' top-up does not clear it.
                                        If usr.Billing.Tarif.Name.Length > 0 Then
                                            With usr.Billing.Tarif.DelayedFee
                                                If .DelayedFeeAddDays > 0 And
                                            usr.Billing.PayDaysAfterDelayedFee >= .DelayedFeeAddDays And
                                            usr.Billing.PayMoneysAfterDelayedFee >= .DelayedFeeAddMoney Then
                                                    If (oldBilldate - Now).TotalSeconds > 0 Then
                                                        usr.Billing.DelayedPayStartIn = Nothing
                                                        usr.Billing.PayDaysAfterDelayedFee = 0
                                                    End If
                                                End If
                                            End With
                                        End If
                                    Else
                                        WriteToLog(Strings(827) & "(" & usr.Autorize.Client & ")", False)
                                    End If
                                    ' Days are mirrored with TIAddDays under the same direction
                                    ' and connection rules as the balance push above.
                                    If (MyParams.BillParams.SyncToTI = True) Then
                                        If MyParams.BillParams.TISyncDirection = True Then GoTo NO_TI_SEND3
                                        Dim TIo As Object = Nothing
                                        Dim Connected As Boolean = BG_TI.ConnectToTI(TIo, "", "", "")
                                        If Connected = True Then
                                            TIAddDays(TIo, UsersArray.IndexOf(usr), SQL_Data(i)(2))
                                        End If
NO_TI_SEND3:
                                    End If
                                    ' Positive days clear NoSendSMMore, also when the Date2 check
                                    ' above failed.
                                    If SQL_Data(i)(2) > 0 Then usr.Billing.NoSendSMMore = False
                                End If
                            End If
                        End If
' Every known-user row that is not skipped by Continue For reaches this point, including limited
' payments, and the user is sent on through UpdateUserInWEB.
UPDATE_WEB:
                        UpdateUserInWEB(usr)
                    End If
                Next
            End If
        Catch ex As Exception
            ' An error here ends the loop; rows not yet reached stay in `addcash2` for the next
            ' run, while the current row is already deleted.
            ErrorToLog(ex, "", True, False, False)
        End Try
        ' ReadKassa2 runs after both normal completion and a caught exception, but not after any
        ' of the early Exit Sub returns above.
        ReadKassa2(SQLobj)
    End Sub
End Class
End Namespace
