' Drains the table `addcash2`. Each row is deleted first, checked against a rolling list of
' processed uids, then matched to a client by the short GUID in column 0. Rows with no matching
' client are written to `unknown_payments`. For a known client, a nonzero amount in column 1 is
' credited along with optional bonuses, receipts and a daily limit on provider payments. Column 2
' either buys days at the tariff day cost (an "M" prefix) or moves the client's end date directly.
' Balance changes are queued as `moneys` inserts through Core_Base.AddToSQLStack, and ReadKassa2
' runs afterwards unless the method returned early.
Imports System.Data.OleDb
Imports System.Management
Imports System.Text.RegularExpressions
Imports OpenPop.Common.Logging
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports Renci.SshNet
Imports MySql.Data.MySqlClient
Imports Ionic.Zip
Imports ZentaLia.Core_Base
Imports ZentaLia.Settings
Imports Newtonsoft.Json
Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Class DBExport

    ''' <summary>
    ''' Processes every row currently in `addcash2` on the given connection. Unless IgnoreTime is
    ''' True, a call returns early in two cases: when fewer than MyParams.DBsyncTime minutes have
    ''' passed since the last read, or, in service mode, within 75 seconds of
    ''' Core_Base.BILLstartTime. On those early returns, and when SQLobj is not connected,
    ''' ReadKassa2 is not called. Otherwise ReadKassa2 runs after the loop, even when the loop ended
    ''' in a caught exception.
    ''' </summary>
    Public Sub ReadKassa(SQLobj As SQL, Optional IgnoreTime As Boolean = False)
        Try
            If Not IgnoreTime Then
                ' A LastReadWeb later than the current time skips both throttles, so the read goes
                ' ahead and LastReadWeb is reset to now below.
                If (LastReadWeb - DateTime.Now).TotalSeconds > 0 Then
                Else
                    ' Example: with DBsyncTime 2 and the last read 90 seconds ago, 1.5 minutes is
                    ' below 2, so the call returns without touching the table.
                    If (DateTime.Now - LastReadWeb).TotalMinutes < MyParams.DBsyncTime Then
                        Exit Sub
                    End If
                    ' A start time in the future is cleared to Nothing, which for a Date is its
                    ' minimum value. The elapsed time in the next check then becomes very large
                    ' and that check cannot block.
                    If (DateTime.Now - Core_Base.BILLstartTime).TotalSeconds < 0 Then
                        Core_Base.BILLstartTime = Nothing
                    End If
                    ' In service mode the table is left alone for the first 75 seconds after
                    ' BILLstartTime.
                    If (DateTime.Now - Core_Base.BILLstartTime).TotalSeconds < 75 And MyParams.ServiceMode Then Exit Sub
                End If
            End If
            ' Stamped before the connection test, so a failed connection still waits a full
            ' DBsyncTime interval before the next attempt, unless IgnoreTime is set.
            LastReadWeb = Now
            Dim st As String = ""
            If SQLobj.isConnected = False Then
                WriteToLog(Core_Base.Strings(822), False)
                Exit Sub
            End If
            ' Every column of every pending row is read. The code below uses column 0 as the
            ' client short GUID, 1 as the money amount, 2 as the days value, 3 as the comment, 5
            ' as the row uid and 6 as the day fee text.
            st = "SELECT * FROM `addcash2`;"
            Dim x1 As List(Of Object()) = SQLobj.ReadSQLQuery(st, False)
            LastDBactivity = Date.Now
            Dim lastUID As String = ""
            If Not IsNothing(x1) Then
                Dim currentUSER As User = Nothing
                For u As Integer = 0 To x1.Count - 1
                    ' Captured before any conversion. It is later appended in parentheses to the
                    ' internal comment of the money and days records.
                    Dim DayFeeBefore As String = CStr(x1(u)(6))
                    lastUID = x1(u)(5)
                    LastDBactivity = Date.Now
                    SQLobj.SQL_Status = ""
                    ' The row is deleted before it is processed. If processing fails later in this
                    ' iteration, the row is gone, so it cannot be credited a second time on the
                    ' next read.
                    SQLobj.ExecuteSQL("DELETE FROM `addcash2` WHERE `uid` = '" & Core_Base.EscapeString(lastUID) & "';", False)
                    ' A status longer than five characters counts as a failed delete and stops the
                    ' whole loop. That row and every row after it stay in the table for the next
                    ' call.
                    If SQLobj.SQL_Status.Length > 5 Then Exit For
                    ' MoneyGUIDs remembers processed uids across calls, so a row that shows up
                    ' again is skipped after its delete. Once the count passes 512 the oldest
                    ' entry is dropped before the new one is added, which keeps the list at 513
                    ' entries at most.
                    If MyParams.MoneyGUIDs.IndexOf(lastUID) > -1 Then Continue For
                    If MyParams.MoneyGUIDs.Count > 512 Then MyParams.MoneyGUIDs.RemoveAt(0)
                    MyParams.MoneyGUIDs.Add(lastUID)
                    currentUSER = Nothing
                    Dim CacheCheck As Integer = -1
                    ' Column 0 is converted to Long and resolved to a client. Nothing means no
                    ' client has that short GUID, and the payment is then recorded as unknown.
                    currentUSER = FindIndexCore.FindUSRindexFromShortGUID(CLng(x1(u)(0)), 0, Nothing, CacheCheck)
                    Dim isFeature As Boolean
                    Dim UserComment As String = x1(u)(3).ToString
                    If IsNothing(currentUSER) Then
                        Dim paysystem As String = ""
                        '-----------Неизвестная машина-----------------------
                        Dim paymentcomment1 As String = ""
                        ' Column 1 is rewritten in place as a Single after the decimal separator
                        ' is swapped, so CSng can parse it under the configured separator.
                        x1(u)(1) = CSng(x1(u)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        Dim paymentsumm2 As Single = CSng(x1(u)(1))
                        GetPaymentIDandFinalAmount(UserComment, paymentsumm2, paymentcomment1, paysystem, DayFeeBefore)
                        ' The unknown payment stores the amount with a dot decimal,
                        ' paymentcomment1 in `pay_type`, and the raw client identifier from column
                        ' 0 in `comment`. It goes through the SQL stack rather than through
                        ' SQLobj.
                        Core_Base.AddToSQLStack("INSERT INTO `unknown_payments`(`moneytime`,`cash`,`pay_type`,`comment`)  " &
                                                "VALUES ('" & DateToUNIXtime(Date.Now) & "', " & paymentsumm2.ToString.Replace(",", ".") & ", '" & Core_Base.EscapeString(paymentcomment1) & "', '" & Core_Base.EscapeString(CStr(x1(u)(0))) & "');")
                    Else
                        ' Billing.Parent is pointed back at this client before any of the billing
                        ' calls below.
                        currentUSER.Billing.Parent = currentUSER
                        ' A row with an empty uid has already been deleted and its empty uid
                        ' recorded in MoneyGUIDs, but it credits nothing.
                        If lastUID.Length = 0 Then Continue For
                        Dim TariffDayCost As Single = 0
                        Dim SmsText As String = " "
                        Dim dontSendSMS As Boolean = False
                        ' The comment is a set of segments separated by "||". Segment 4 equal to
                        ' "1" turns a numeric days value into an "M" value, which routes it to the
                        ' pay-for-days branch. Segment 5 is read with CBool when it is "true",
                        ' "false" or a number, so "true" or any nonzero number suppresses the
                        ' balance-change SMS. Example: "x||a||b||c||1||1" with column 2 "5" gives
                        ' "M5" and dontSendSMS True.
                        Dim SplittedParams As String() = Split(UserComment, "||")
                        If Not IsNothing(SplittedParams) Then
                            If SplittedParams.Length > 4 Then
                                If IsNumeric(x1(u)(2)) Then
                                    If SplittedParams(4) = "1" Then
                                        x1(u)(2) = "M" & x1(u)(2)
                                    End If
                                End If
                            End If
                            If SplittedParams.Length > 5 Then
                                If SplittedParams(5).ToLower = "true" Or SplittedParams(5).ToLower = "false" Or IsNumeric(SplittedParams(5)) Then
                                    If CBool(SplittedParams(5)) Then
                                        dontSendSMS = True
                                    End If
                                End If
                            End If
                        End If
                        ' Only the first character decides. A Latin "M" or Cyrillic "М" marks the
                        ' days value as days to be bought with money, priced by the client's day
                        ' cost from GetDayCost.
                        SmsText = Left(x1(u)(2).ToString.Trim(" ").ToUpper, 1)
                        If SmsText = "M" Or SmsText = "М" Then
                            '----------Платеж за дни-------------------------------
                            isFeature = True
                            TariffDayCost = Core_Base.GetDayCost(currentUSER, False, True)
                        End If
                        ' From here on UserComment holds only the first "||" segment. The
                        ' provider, "chaiser" and "card" checks below therefore never see the flag
                        ' segments.
                        Dim ConsoleText As String() = Split(UserComment, "||")
                        Dim CutDaysTill1970 As Boolean = False
                        Dim WithDrawAfterFlip As Boolean = False
                        UserComment = ConsoleText(0)
                        x1(u)(1) = x1(u)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        x1(u)(2) = x1(u)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        ' The money branch needs column 1 to be numeric and nonzero. A zero or
                        ' non-numeric amount goes straight on to the days handling after
                        ' nextpayment.
                        If IsNumeric(x1(u)(1)) Then
                            x1(u)(1) = x1(u)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            If x1(u)(1) <> 0 Then
                                ' pay_komis becomes the `actionid` column of the moneys record: 99
                                ' for positive amounts and 98 otherwise. It is later overridden
                                ' with 3 for provider payments, 1 for cashier payments and 2 for
                                ' card payments. CLng rounds, so an amount of 0.4 rounds to 0 and
                                ' keeps 98.
                                Dim pay_komis As Integer = 98
                                If CLng(x1(u)(1)) > 0 Then pay_komis = 99
                                Dim paymentsumm As Single = 0
                                Dim paymentcomment As String = ""
                                ' Cashier-entered payments are refused while
                                ' BillParams.EnableKassa is False. The row is already deleted and
                                ' its uid recorded, so it is not read again.
                                If UserComment.Contains("chaiser") And MyParams.BillParams.EnableKassa = False Then
                                    WriteToLog(Core_Base.Strings(823), False)
                                    Continue For
                                End If
                                x1(u)(1) = CSng(x1(u)(1).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                                Dim UserCommentUpper As String = UserComment.ToString.ToUpper
                                Dim internalcomment As String = ""
                                Dim isPayPeer As Boolean = False
                                paymentsumm = x1(u)(1)
                                ' Provider tags are matched against the upper-cased first segment,
                                ' some anywhere in it and some only as a prefix. A match marks the
                                ' payment as an online one (isPayPeer, actionid 3), keeps the
                                ' comment as internalcomment, and passes the comment, paymentsumm,
                                ' paymentcomment and internalcomment to GetPaymentIDandFinalAmount
                                ' before the record is built.
                                If UserCommentUpper.Contains("VISA / MASTERCARD") Or
                                UserCommentUpper.Contains("LIQPAY") Or
                                UserCommentUpper.Contains("PAYEER") Or
                                UserCommentUpper.Contains("COMEPAY") Or
                                UserCommentUpper.Contains("ONPAY") Or
                                UserCommentUpper.Contains("QIWI") Or
                                UserCommentUpper.Contains("PAYPLUG") Or
                                UserCommentUpper.Contains("YANDEX") Or
                                UserCommentUpper.Contains("KRASPLAT") Or
                                UserCommentUpper.Contains("24NONSTOP") Or
                                UserCommentUpper.Contains("CITYPAY") Or
                                UserCommentUpper.Contains("CTPAYSU") Or
                                UserCommentUpper.Contains("EASYPAY") Or
                                UserCommentUpper.Contains("CITY24") Or
                                UserCommentUpper.Contains("TELCELL") Or
                                UserCommentUpper.Contains("ROBOKASSA") Or
                                UserCommentUpper.Contains("PRIVAT24") Or
                                UserCommentUpper.Contains("OSMP") Or
                                UserCommentUpper.StartsWith("TINKOFF") Or
                                UserCommentUpper.StartsWith("HAYPOST") Or
                                UserCommentUpper.Contains("EASYAMPAY") Or
                                UserCommentUpper.StartsWith("KASPI") Or
                                UserCommentUpper.StartsWith("KASSERVICE") Or
                                UserCommentUpper.StartsWith("YAKASSA") Or
                                UserCommentUpper.StartsWith("SBERBANK") Or
                                UserCommentUpper.Contains("VIVAWALLET") Or
                                UserCommentUpper.Contains("CKASSA") Or
                                UserCommentUpper.StartsWith("GOSBANK.SU") Or
                                UserCommentUpper.StartsWith("SBRF_OSM") Or
                                UserCommentUpper.Contains("KASSA24") Or
                                UserCommentUpper.Contains("PRODAMUS") Or
                                UserCommentUpper.Contains("GLOBAL24") Or
                                UserCommentUpper.Contains("LUGAPAY") Or
                                UserCommentUpper.Contains("MOBIDRAM") Or
                                UserCommentUpper.Contains("CLICKUZ") Or
                                UserCommentUpper.Contains("IPAYUA") Or
                                UserCommentUpper.Contains("2CLICK") Or
                                UserCommentUpper.Contains("PAYME") Or
                                UserCommentUpper.Contains("PAYHUB") Or
                                UserCommentUpper.StartsWith("PAYBERRY") Or
                                UserCommentUpper.Contains("GOROD74") Or
                                UserCommentUpper.Contains("MODULBANK") Or
                                UserCommentUpper.Contains("SISTEMA") Or
                                UserCommentUpper.StartsWith("ID=") Then
                                    '----Получение суммы платежа и комментария к нему---
                                    internalcomment = UserComment
                                    pay_komis = 3
                                    isPayPeer = True
                                    GetPaymentIDandFinalAmount(
                                        UserComment, paymentsumm, paymentcomment, internalcomment, DayFeeBefore)
                                    '---------------------------------------------
                                End If
                                Dim accessme As New List(Of BonusAddInfo)
                                ' Bonuses are worked out only when they are enabled and
                                ' configured, and only when the raw comment in column 3 has no
                                ' "chaiser". Cashier-entered payments therefore never earn one.
                                ' Results go into accessme and are credited after the main
                                ' payment.
                                If MyParams.UsePayBonus And MyParams.PayBonuses.Count > 0 And Not x1(u)(3).Contains("chaiser") Then
                                    '---------Начисление бонуса на счет---------------------
                                    Dim PersonalFee As Decimal() = Core_Base.GetPersonalFeeSize(currentUSER)
                                    ' TariffFee starts as the tariff's day cost. It is then
                                    ' replaced by the rounded sum of the first two personal fee
                                    ' values; if that lookup throws, the tariff value is kept.
                                    Dim TariffFee As Single = currentUSER.Billing.Tarif.DayCost
                                    Try
                                        TariffFee = Math.Round(PersonalFee(0) + PersonalFee(1), 2, MidpointRounding.AwayFromZero)
                                    Catch

                                    End Try
                                    Dim arrbonus As New List(Of BonusInfo)
                                    Try
                                        ' A bonus is taken when its LinkedGUIDs contains the first
                                        ' constant, the client's tariff GUID or the client's group
                                        ' GUID. A bonus listing the constant therefore applies
                                        ' regardless of tariff and group. An exception stops the
                                        ' scan but keeps the bonuses added so far.
                                        For b As Integer = 0 To MyParams.PayBonuses.Count - 1
                                            Dim eachbonus = MyParams.PayBonuses(b)
                                            If eachbonus.LinkedGUIDs.IndexOf(12211221122112L) > -1 Or eachbonus.LinkedGUIDs.IndexOf(currentUSER.Billing.Tarif.GUID) > -1 Or
                                                eachbonus.LinkedGUIDs.IndexOf(currentUSER.Billing.Group.GUID) > -1 Then
                                                arrbonus.Add(CType(eachbonus.Clone, BonusInfo))
                                            End If
                                        Next
                                    Catch xcv As Exception

                                    End Try

                                    ' Each bonus gets a threshold and a size. Fixed types copy
                                    ' PaySize and BonusSize unchanged. Example of the percent
                                    ' types: PaySize 50 with TariffFee 10 gives CurPaySize 5, and
                                    ' BonusSize 10 on a payment of 300 gives CurBonusSize 30.
                                    For b As Integer = 0 To arrbonus.Count - 1
                                        Select Case arrbonus(b).BonusType
                                            Case BonusInfo.BonusTypeInfo.FromPaySize
                                                arrbonus(b).CurPaySize = arrbonus(b).PaySize
                                            Case BonusInfo.BonusTypeInfo.FromPercent
                                                arrbonus(b).CurPaySize = TariffFee * (arrbonus(b).PaySize / 100)
                                            Case Else
                                        End Select
                                        Select Case arrbonus(b).BonusSizeType
                                            Case BonusInfo.BonusTypeInfo.FromPaySize
                                                arrbonus(b).CurBonusSize = arrbonus(b).BonusSize
                                            Case BonusInfo.BonusTypeInfo.FromPercent
                                                arrbonus(b).CurBonusSize = paymentsumm * (arrbonus(b).BonusSize / 100)
                                            Case Else
                                        End Select
                                    Next

                                    ' Sorting index/threshold pairs yields sortedBonuses in
                                    ' ascending CurPaySize order without sorting the BonusInfo
                                    ' list itself.
                                    Dim sarray(arrbonus.Count - 1) As SortArr
                                    For b As Integer = 0 To arrbonus.Count - 1
                                        sarray(b) = New SortArr
                                        sarray(b).id = b
                                        sarray(b).val_int = arrbonus(b).CurPaySize
                                    Next
                                    Array.Sort(sarray, Function(a As SortArr, b As SortArr) a.val_int.CompareTo(b.val_int))

                                    Dim sortedBonuses As New List(Of BonusInfo)
                                    For b As Integer = 0 To arrbonus.Count - 1
                                        sortedBonuses.Add(arrbonus(sarray(b).id))
                                    Next
                                    ' A zero-size sentinel with a very large threshold is appended
                                    ' so the last real bonus still has an upper bound in the
                                    ' pairwise test below. The loop starts at Count - 2, so the
                                    ' sentinel itself is never granted.
                                    sortedBonuses.Add(New BonusInfo(0, 0, 0, BonusInfo.BonusTypeInfo.FromPaySize, BonusInfo.BonusTypeInfo.FromPaySize, New List(Of Long)) With {.CurPaySize = 100000000000.0F})

                                    ' Walks the thresholds from highest to lowest. Without
                                    ' ManyBonuses, only the first bonus whose threshold <= payment
                                    ' <= next threshold is granted. With ManyBonuses, every bonus
                                    ' whose threshold the payment reaches is granted. Example with
                                    ' thresholds 100 and 500 and a payment of 600: single mode
                                    ' grants only the 500 tier, while ManyBonuses grants both. A
                                    ' payment of exactly 500 matches the 500 tier first.
                                    For b As Integer = sortedBonuses.Count - 2 To 0 Step -1

                                        If (paymentsumm >= sortedBonuses(b).CurPaySize And paymentsumm <= sortedBonuses(b + 1).CurPaySize And Not MyParams.ManyBonuses) _
                                            Or (MyParams.ManyBonuses And paymentsumm >= sortedBonuses(b).CurPaySize) Then

                                            Dim curBonusSize As Single = 0
                                            Dim curBonusText As String = ""
                                            curBonusSize = sortedBonuses(b).CurBonusSize
                                            Select Case sortedBonuses(b).BonusType
                                                Case BonusInfo.BonusTypeInfo.FromPaySize
                                                    ' The bonus text shows the threshold setting
                                                    ' (PaySize), either as currency or as a percent, not
                                                    ' the bonus amount.
                                                    curBonusText = CStr(Math.Round(sortedBonuses(b).PaySize, 2, MidpointRounding.AwayFromZero)) & " " & MyParams.CurrencyName
                                                Case BonusInfo.BonusTypeInfo.FromPercent
                                                    curBonusText = CStr(Math.Round(sortedBonuses(b).PaySize, 2, MidpointRounding.AwayFromZero)) & "%"
                                                Case Else

                                            End Select

                                            accessme.Add(New BonusAddInfo(curBonusSize, curBonusText))
                                            If Not MyParams.ManyBonuses Then Exit For
                                        End If
                                    Next

                                End If

                                '---------------БЛОКИРОВКА ПЛАТЕЖНОЙ КАРТЫ--------------
                                If isPayPeer Then
                                    ' Provider payments are rounded to cents. While
                                    ' NoProblemPayEngine is off, they go through the shared daily
                                    ' counter below.
                                    paymentsumm = Math.Round(paymentsumm, 2, MidpointRounding.AwayFromZero)
                                    If Not MyParams.Activation.NoProblemPayEngine Then
                                        ' And and AndAlso share one precedence level, so this is a
                                        ' single conjunction. It holds only when the comment has
                                        ' none of the negated tags but does contain the final,
                                        ' un-negated tag. That case does nothing; every other
                                        ' provider payment, including "ID=" ones, goes through the
                                        ' daily count.
                                        If Not UserCommentUpper.Contains("VISA / MASTERCARD") And
                                            Not UserCommentUpper.Contains("LIQPAY") And
                                            Not UserCommentUpper.Contains("PAYEER") And
                                            Not UserCommentUpper.Contains("COMEPAY") And
                                            Not UserCommentUpper.Contains("ONPAY") And
                                            Not UserCommentUpper.Contains("PAYPLUG") And
                                            Not UserCommentUpper.Contains("YANDEX") And
                                            Not UserCommentUpper.Contains("KRASPLAT") And
                                            Not UserCommentUpper.Contains("24NONSTOP") And
                                            Not UserCommentUpper.Contains("CITYPAY") And
                                            Not UserCommentUpper.Contains("CTPAYSU") And
                                            Not UserCommentUpper.Contains("EASYPAY") And
                                            Not UserCommentUpper.Contains("EASYAMPAY") And
                                            Not UserCommentUpper.Contains("CITY24") And
                                            Not UserCommentUpper.Contains("TELCELL") And
                                            Not UserCommentUpper.Contains("ROBOKASSA") And
                                            Not UserCommentUpper.Contains("TINKOFF") And
                                            Not UserCommentUpper.Contains("HAYPOST") And
                                            Not UserCommentUpper.Contains("OSMP") And
                                            Not UserCommentUpper.Contains("KASSERVICE") And
                                            Not UserCommentUpper.Contains("YAKASSA") And
                                            Not UserCommentUpper.Contains("SBERBANK") And
                                            Not UserCommentUpper.Contains("KASPI") And
                                            Not UserCommentUpper.Contains("VIVAWALLET") And
                                            Not UserCommentUpper.Contains("CKASSA") And
                                            Not UserCommentUpper.Contains("GOSBANK.SU") And
                                            Not UserCommentUpper.Contains("SBRF_OSM") And
                                            Not UserCommentUpper.Contains("KASSA24") And
                                            Not UserCommentUpper.Contains("PRODAMUS") And
                                            Not UserCommentUpper.Contains("GLOBAL24") And
                                            Not UserCommentUpper.Contains("LUGAPAY") And
                                            Not UserCommentUpper.Contains("MOBIDRAM") And
                                            Not UserCommentUpper.Contains("CLICKUZ") And
                                            Not UserCommentUpper.Contains("IPAYUA") And
                                            Not UserCommentUpper.Contains("2CLICK") And
                                            Not UserCommentUpper.Contains("PAYME") And
                                            Not UserCommentUpper.Contains("PAYHUB") And
                                            Not UserCommentUpper.Contains("PAYBERRY") And
                                            Not UserCommentUpper.Contains("GOROD74") And
                                            Not UserCommentUpper.Contains("MODULBANK") AndAlso
                                            UserCommentUpper.Contains("QIWI") Then
                                        Else
                                            '-----------Ограничения на ежедневные повторяющиеся платежи с одного счета-----------
                                            If (Date.Today - LastPayDay.Date).TotalSeconds = 0 Then
                                            Else
                                                ' LastPayDay and TodayPayCount are fields kept
                                                ' across calls and shared by all clients. The
                                                ' counter restarts when the calendar day changes.
                                                ' Example: the first three provider payments of a
                                                ' day pass, and the fourth and later ones are held
                                                ' back.
                                                LastPayDay = Date.Today
                                                TodayPayCount = 0
                                            End If
                                            TodayPayCount += 1
                                            If TodayPayCount > 3 Then
                                                ' The amount logged and sent in the alert is the raw
                                                ' column 1 value, not the paymentsumm used for
                                                ' crediting.
                                                Dim paymentsumm2 As Single = Math.Round(x1(u)(1), 2, MidpointRounding.AwayFromZero)

                                                WriteToLog("Online payment module Not activated! Payment of " & paymentsumm2 & " " & MyParams.CurrencyName & " for client '" & currentUSER.Autorize.Client & "' can not be automatic processed!", False)
                                                Try
                                                    If Not IsNothing(SVCc) Then
                                                        ' An ALERT_PAY command is queued on each connected
                                                        ' terminal whose cashier has Administration or
                                                        ' ChangeBallance permission and is linked to the
                                                        ' client's tariff or group. Its fields are joined by
                                                        ' Chr(1): tag, binary time, client, amount. Errors
                                                        ' here are logged and do not cancel the skip.
                                                        For i As Integer = SVCc.ConnectedTerminals.Count - 1 To 0 Step -1
                                                            Dim curUser As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(SVCc.ConnectedTerminals(i).ParentCashierGUID)
                                                            If Not IsNothing(curUser) Then
                                                                If curUser.CheckPermission(CashierPermission.Administration) Or
                                                                    curUser.CheckPermission(CashierPermission.ChangeBallance) Then
                                                                    If curUser.LinkedObjects.IndexOf(currentUSER.Billing.Tarif.GUID) >= 0 Or
                                                                        curUser.LinkedObjects.IndexOf(currentUSER.Billing.Group.GUID) >= 0 Then
                                                                        Dim newcmd As New ConnectedTerminalInfo.ActionCommand("ALERT_PAY" & Chr(1) & DateToBinary(DateTime.Now) &
                                                                            Chr(1) & CStr(currentUSER.Autorize.Client) &
                                                                            Chr(1) & paymentsumm2, ConnectedTerminalInfo.ActionCommand.ActionTypeInfo.Alert, -1)
                                                                        If Not IsNothing(newcmd) Then SVCc.ConnectedTerminals(i).CMD_Stack.Add(newcmd)
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                Catch ex As Exception
                                                    Core_Base.ErrorToLog(ex, "")
                                                End Try
                                                If MyParams.ServiceMode Then
                                                    WriteToLog(Core_Base.Strings(824) & " " & currentUSER.Autorize.Client & " " & x1(u)(1) & " " & MyParams.CurrencyName, False)
                                                    WriteToLog(Core_Base.Strings(1017), False)
                                                End If
                                                ' Jumps past crediting, bonuses and receipts. The
                                                ' row is already deleted and its uid recorded, so
                                                ' this payment is not credited automatically,
                                                ' although the days handling and UpdateUserInWEB
                                                ' still run.
                                                GoTo nextpayment
                                            End If
                                        End If
                                    End If
                                End If '------------------------------------------------------------
                                '-----------------Внесение записи в кассира------------------
                                Dim CashierInfo As CashierInfo = Nothing
                                ' Cashier comments carry the cashier login after "=". The login is
                                ' resolved to a cashier whose GUID becomes paymentcomment, the
                                ' `actionsubid` of the record. Flag segments 1, 2 and 5 must equal
                                ' lowercase "true" to set WithDrawAfterFlip, CutDaysTill1970 and
                                ' SMS suppression.
                                If UserComment.Contains("chaiser") Then
                                    internalcomment = Core_Base.Strings(1474)
                                    pay_komis = 1
                                    Dim UserCommentSPL As String() = UserComment.Split("=")
                                    If UserCommentSPL.Length > 1 Then
                                        CashierInfo = FindIndexCore.FindCashierIndexFromLogin(UserCommentSPL(1))
                                        If Not IsNothing(CashierInfo) Then
                                            paymentcomment = CashierInfo.GUID
                                        End If
                                    End If
                                    If ConsoleText.Length > 2 Then
                                        If ConsoleText(1) = "true" Then
                                            WithDrawAfterFlip = True
                                        End If
                                        If ConsoleText(2) = "true" Then
                                            CutDaysTill1970 = True
                                        End If
                                        If ConsoleText.Length > 5 AndAlso ConsoleText(5) = "true" Then
                                            dontSendSMS = True
                                        End If
                                    End If
                                End If
                                '----------------------------------------------------------------
                                If DayFeeBefore.Length > 0 Then
                                    If internalcomment.Length > 0 Then
                                        internalcomment = internalcomment & " (" & DayFeeBefore & ")"
                                    Else
                                        internalcomment = DayFeeBefore
                                    End If
                                End If
                                ' This check runs after the DayFeeBefore step and overwrites
                                ' internalcomment. The text after "№" becomes paymentcomment.
                                If UserComment.Contains("card") Then
                                    internalcomment = UserComment.Replace("card", Core_Base.Strings(826) & " ")
                                    isPayPeer = True
                                    pay_komis = 2
                                    Dim UserCommentArray As String() = UserComment.Split("№")
                                    If UserCommentArray.Length > 1 Then
                                        paymentcomment = UserCommentArray(1)
                                    End If
                                End If
                                '-------------------------------------------------------
                                Dim cashforadd As String = ""
                                cashforadd = paymentsumm.ToString.Replace(",", ".")
                                ' With CutDaysTill1970 set and the client switched off, Date1 is
                                ' moved to the next tariff fee date counted from now, before the
                                ' money is added.
                                If CutDaysTill1970 And currentUSER.Billing.StatusON = False Then
                                    currentUSER.Autorize.Date1 = CStr(Core_Base.BG_Fee.GetNextTariffFeeDateFromDate(currentUSER, currentUSER.Billing.Tarif, Date.Now))
                                End If

                                ' SendMoneyOfDay is called before each balance change in this
                                ' method, and a second time on the withdrawal path.
                                Call Core_Base.SendMoneyOfDay(currentUSER)

                                ' WithDrawAfterFlip zeroes the balance first and records the
                                ' removed amount as a negative moneys row with actionid 21.
                                ' Example: a balance of 120.4 gives a row of -120.4 and a balance
                                ' of 0, and the payment below then starts from 0. SMS is
                                ' suppressed only around that assignment.
                                If WithDrawAfterFlip Then
                                    Call Core_Base.SendMoneyOfDay(currentUSER)
                                    Call WaitNewCash(currentUSER)
                                    Dim TempSumm As Single = Math.Round(-currentUSER.Billing.Money, 2, MidpointRounding.AwayFromZero)
                                    currentUSER.Billing.NoSendSMSAfterChangeBallance = True
                                    currentUSER.Billing.Money = 0
                                    currentUSER.Billing.NoSendSMSAfterChangeBallance = False
                                    Dim cashforadd2 As String = ""
                                    cashforadd2 = TempSumm.ToString.Replace(",", ".")
                                    Core_Base.AddToSQLStack("" & "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                              "VALUES ('" & currentUSER.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(DateTime.Now) & "', '" & cashforadd2 & "','" & Core_Base.EscapeString(MyParams.CurrencyName) & "','" & Core_Base.EscapeString(Core_Base.Strings(323)) & "','0','" & Core_Base.EscapeString(currentUSER.Autorize.ShortGUID) & "',21, '', 0, '0','',0);", True)
                                End If

                                ' When a cashier is found, the receipt lookup uses type 41, while
                                ' paymentcomment keeps the cashier GUID for the actionsubid
                                ' column of the moneys record below.
                                Try
                                    ' pay_type_number is the numeric value of pay_type_source.
                                    ' Anything non-numeric leaves PaymentTypeID.Unknown, and the
                                    ' receipt step runs only when the value is above -1.
                                    If MyParams.UseBusinessRU Then
                                        Dim pay_type_source As String = paymentcomment
                                        If Not IsNothing(CashierInfo) Then
                                            pay_type_source = CStr(41)
                                        End If

                                        Dim pay_type_number As PaymentTypeID = PaymentTypeID.Unknown
                                        If IsNumeric(pay_type_source) Then pay_type_number = CType(pay_type_source, PaymentTypeID)
                                        If pay_type_number > -1 Then
                                            ' The group's linked payment config is tried first. If
                                            ' its '*'-separated BusinessRUpaymentSystems list
                                            ' contains 41, a receipt is made and the global scan
                                            ' is skipped. Otherwise MyParams.Payments is scanned
                                            ' from the end, and the first BusinessRU config
                                            ' listing pay_type_number makes the receipt. The last
                                            ' argument is False for cashier-type and card
                                            ' payments.
                                            Dim curTariff = FindIndexCore.FindPaymentByGUID(currentUSER.Billing.Group.LinkedBusinessRU)
                                            If Not IsNothing(curTariff) Then
                                                Try
                                                    Dim AM As New List(Of String)
                                                    AM.AddRange(curTariff.Params("BusinessRUpaymentSystems").ToString.Split("*"))
                                                    If AM.IndexOf(CStr(41)) > -1 Then
                                                        CreateBusinessRUreceipt(currentUSER, curTariff, paymentsumm, CashierInfo, pay_type_number <> PaymentTypeID.Cashier And pay_komis <> 2)
                                                        GoTo exitbusinessru
                                                    End If
                                                Catch ex As Exception
                                                    Core_Base.ErrorToLog(ex)
                                                End Try

                                            End If
                                            For cpay As Integer = MyParams.Payments.Count - 1 To 0 Step -1

                                                Dim cPayment As PaymentTypeInfo = MyParams.Payments(cpay)
                                                If cPayment.PaymentType = PaymentTypeID.BusinessRU Then
                                                    Dim AM As New List(Of PaymentTypeID)
                                                    Dim asm As String() = cPayment.Params("BusinessRUpaymentSystems").ToString.Split("*")
                                                    For Each izm As String In asm
                                                        If IsNumeric(izm) Then AM.Add(CType(izm, PaymentTypeID))
                                                    Next
                                                    If AM.IndexOf(pay_type_number) > -1 Then
                                                        CreateBusinessRUreceipt(currentUSER, cPayment, paymentsumm, CashierInfo, pay_type_number <> PaymentTypeID.Cashier And pay_komis <> 2)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
' An error during receipt creation is logged, and the payment is still credited below.
exitbusinessru:
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex)
                                End Try
                                Try
                                    ' Uses the same selection as the UseBusinessRU block, with
                                    ' LinkedInitPRO, InitPROpaymentSystems and
                                    ' CreateInitPROreceipt instead. Both kinds of receipt can be
                                    ' made for one payment.
                                    If MyParams.UseInitPRO Then
                                        Dim pay_type_source As String = paymentcomment
                                        If Not IsNothing(CashierInfo) Then
                                            pay_type_source = CStr(41)
                                        End If

                                        Dim pay_type_number As PaymentTypeID = PaymentTypeID.Unknown
                                        If IsNumeric(pay_type_source) Then pay_type_number = CType(pay_type_source, PaymentTypeID)
                                        If pay_type_number > -1 Then
                                            Dim curTariff = FindIndexCore.FindPaymentByGUID(currentUSER.Billing.Group.LinkedInitPRO)
                                            If Not IsNothing(curTariff) Then
                                                Try
                                                    Dim AM As New List(Of String)
                                                    AM.AddRange(curTariff.Params("InitPROpaymentSystems").ToString.Split("*"))
                                                    If AM.IndexOf(CStr(41)) > -1 Then
                                                        CreateInitPROreceipt(currentUSER, curTariff, paymentsumm, CashierInfo, pay_type_number <> PaymentTypeID.Cashier And pay_komis <> 2)
                                                        GoTo exitInitPRO
                                                    End If
                                                Catch ex As Exception
                                                    Core_Base.ErrorToLog(ex)
                                                End Try

                                            End If
                                            For cpay As Integer = MyParams.Payments.Count - 1 To 0 Step -1

                                                Dim cPayment As PaymentTypeInfo = MyParams.Payments(cpay)
                                                If cPayment.PaymentType = PaymentTypeID.InitPRO Then
                                                    Dim AM As New List(Of PaymentTypeID)
                                                    Dim asm As String() = cPayment.Params("InitPROpaymentSystems").ToString.Split("*")
                                                    For Each izm As String In asm
                                                        If IsNumeric(izm) Then AM.Add(CType(izm, PaymentTypeID))
                                                    Next
                                                    If AM.IndexOf(pay_type_number) > -1 Then
                                                        CreateInitPROreceipt(currentUSER, cPayment, paymentsumm, CashierInfo, pay_type_number <> PaymentTypeID.Cashier And pay_komis <> 2)
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
exitInitPRO:
                                Catch ex As Exception
                                    Core_Base.ErrorToLog(ex)
                                End Try

                                Call Core_Base.SendMoneyOfDay(currentUSER)
                                Call Core_Base.WaitNewCash(currentUSER)
                                ' For a promised payment, the amount also counts toward
                                ' PayedAfterDelayedFee.
                                If IsPromisedPay(currentUSER) Then currentUSER.Billing.PayedAfterDelayedFee = currentUSER.Billing.PayedAfterDelayedFee + paymentsumm
                                ' dontSendSMS stays in effect through the bonus credits and is
                                ' cleared after the bonus loop.
                                currentUSER.Billing.NoSendSMSAfterChangeBallance = dontSendSMS
                                ' CBM adds the payment in Decimal and rounds to cents; for
                                ' example, 10.2 + 5.35 gives 15.55. The moneys row carries CBM as
                                ' `actball`, pay_komis as `actionid`, paymentcomment as
                                ' `actionsubid` and a ReceiptObjectInfo with the same time and
                                ' amount. Money is assigned only after the row is queued.
                                Dim CBM As Single = Math.Round(CDec(currentUSER.Billing.Money) + CDec(paymentsumm), 2, MidpointRounding.AwayFromZero)
                                Dim receiptTime As DateTime = Date.Now

                                Core_Base.AddToSQLStack("" & "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`)" &
                                                         " VALUES ('" & currentUSER.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(receiptTime) & "', '" & cashforadd & "','" & Core_Base.EscapeString(MyParams.CurrencyName) & "','" & Core_Base.EscapeString(internalcomment) & "','" & Math.Round(CDec(CBM), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" &
                                                         Core_Base.EscapeString(currentUSER.Autorize.ShortGUID) & "'," & pay_komis & ", '" & Core_Base.EscapeString(paymentcomment) & "', 0, '" & cashforadd & "', '', 0);", True, "-1", PaymentTypeID.BusinessRU, New ReceiptObjectInfo(currentUSER, receiptTime, paymentsumm, internalcomment, currentUSER.PersonalInfo.MyVAT))
                                currentUSER.Billing.Money = CBM

                                ' Each collected bonus of at least 0.01 gets its own moneys row
                                ' with actionid 7, its own running balance and a
                                ' LastChangeMoneyComment. It also counts toward
                                ' PayMoneysAfterDelayedFee and, for promised payments, toward
                                ' PayedAfterDelayedFee.
                                For Each barr In accessme
                                    Dim bonussumm As Single = barr.BonusAdd
                                    Dim bonuscomment As String = barr.BonusVal
                                    Dim cashforadd4 As String = ""
                                    cashforadd4 = bonussumm.ToString.Replace(",", ".")
                                    If bonussumm >= 0.01 Then
                                        Core_Base.SendMoneyOfDay(currentUSER)
                                        Call Core_Base.WaitNewCash(currentUSER)
                                        If Core_Base.IsPromisedPay(currentUSER) Then currentUSER.Billing.PayedAfterDelayedFee = currentUSER.Billing.PayedAfterDelayedFee + bonussumm
                                        CBM = Math.Round(CDec(currentUSER.Billing.Money) + CDec(bonussumm), 2, MidpointRounding.AwayFromZero)
                                        Core_Base.AddToSQLStack("" & "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                                                       "VALUES ('" & currentUSER.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Date.Now) & "', '" & cashforadd4 & "','" & Core_Base.EscapeString(MyParams.CurrencyName) & "','" & Core_Base.EscapeString(Core_Base.Strings(809)) & " " & bonuscomment & ")','" & CBM.ToString.Replace(",", ".") & "','" &
                                                                          Core_Base.EscapeString(currentUSER.Autorize.ShortGUID) & "',7, '" & bonuscomment.Replace(",", ".") & "', 0, '" & cashforadd4 & "', '', 0);", True)
                                        currentUSER.Billing.LastChangeMoneyComment = Core_Base.Strings(809) & " " & bonuscomment & ")"

                                        currentUSER.Billing.Money = Math.Round(CDec(currentUSER.Billing.Money) + CDec(bonussumm), 2, MidpointRounding.AwayFromZero)
                                        currentUSER.Billing.PayMoneysAfterDelayedFee += bonussumm
                                    End If
                                Next
                                currentUSER.Billing.NoSendSMSAfterChangeBallance = False
                                currentUSER.Billing.LastCashAdd = Date.Now

                                ' The payment itself counts toward PayMoneysAfterDelayedFee, which
                                ' the days branch compares with the delayed fee money threshold.
                                currentUSER.Billing.PayMoneysAfterDelayedFee += paymentsumm

                                ' With SyncToTI on and TISyncDirection False, the new absolute
                                ' balance is pushed through TISetCash under the client's index in
                                ' UsersArray.
                                If MyParams.BillParams.SyncToTI Then
                                    If MyParams.BillParams.TISyncDirection = False Then
                                        Dim TIR As Object = Nothing
                                        If Core_Base.BG_TI.ConnectToTI(TIR) Then
                                            Call TISetCash(TIR, Core_Base.UsersArray.IndexOf(currentUSER), currentUSER.Billing.Money)
                                        End If
                                    End If
                                End If
                            End If
' Reached after the money branch, after a zero or non-numeric amount, or from the daily-limit
' jump.
nextpayment:
                        End If
                        ' The "M" prefix (Latin or Cyrillic) is stripped and the day count is
                        ' multiplied by the day cost. Example: "M3" with a day cost of 12.5
                        ' credits 37.5. A result of 0 or less falls through to the plain days
                        ' branch with the now numeric value.
                        If isFeature Then
                            x1(u)(2) = x1(u)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            x1(u)(2) = x1(u)(2).ToUpper
                            x1(u)(2) = x1(u)(2).ToUpper.Replace("M", "").Replace("М", "")
                            Dim daysID As Single = 0
                            If IsNumeric(x1(u)(2)) Then daysID = CSng(Math.Round(CDec(x1(u)(2) * TariffDayCost), 2, MidpointRounding.AwayFromZero))
                            If daysID > 0 Then
                                Call Core_Base.SendMoneyOfDay(currentUSER)
                                Call Core_Base.WaitNewCash(currentUSER)
                                currentUSER.Billing.NoSendSMSAfterChangeBallance = dontSendSMS
                                Dim CBM2 As Single = Math.Round(CDec(currentUSER.Billing.Money) + CDec(daysID), 2, MidpointRounding.AwayFromZero)
                                currentUSER.Billing.NoSendSMSAfterChangeBallance = False
                                currentUSER.Billing.LastCashAdd = Date.Now

                                ' The record uses actionid 99, or 1 for cashier entries, with the
                                ' cashier GUID as `actionsubid`. `cash_name` holds the currency
                                ' plus the day count, and `actionsubsubid` holds the day count.
                                Dim internalcomment As String = ""
                                Dim pay_type_string As String = CStr(99)
                                Dim pay_komis As String = ""
                                If UserComment.Contains("chaiser") Then
                                    internalcomment = Core_Base.Strings(825)
                                    pay_type_string = CStr(1)
                                    Dim UserCommentSPL As String() = UserComment.Split("=")
                                    If UserCommentSPL.Length > 1 Then
                                        internalcomment = internalcomment & " '" & UserCommentSPL(1) & "'"
                                        Dim CashierInfo As CashierInfo = FindIndexCore.FindCashierIndexFromLogin(UserCommentSPL(1))
                                        If Not IsNothing(CashierInfo) Then
                                            pay_komis = CashierInfo.GUID
                                        End If
                                    End If
                                End If
                                If UserComment = "card" Then
                                    internalcomment = Core_Base.Strings(826)
                                    Dim UserCommentArray As String() = UserComment.Split("№")
                                    If UserCommentArray.Length > 1 Then
                                        pay_komis = UserCommentArray(1)
                                    End If
                                Else
                                    If DayFeeBefore.Length > 0 Then
                                        internalcomment = internalcomment & " (" & DayFeeBefore & ")"
                                    End If
                                End If
                                Dim cashforadd2 As String = ""
                                cashforadd2 = Math.Round(CDec(daysID), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")

                                ' ProcessStopDate runs before the row is queued and before the
                                ' balance is assigned.
                                Core_Base.ProcessStopDate(currentUSER, Date.Now)
                                Core_Base.AddToSQLStack("" & "INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) " &
                                                        "VALUES ('" & currentUSER.Autorize.MoneyAccountOrShortGUID & "','" & DateToUNIXtime2(Date.Now) & "', '" & cashforadd2 & "','" & Core_Base.EscapeString(MyParams.CurrencyName) & " (" & Core_Base.EscapeString(CStr(x1(u)(2))) & " " & Core_Base.EscapeString(Core_Base.Strings(322)) & ")','" & Core_Base.EscapeString(internalcomment) & "','" & CBM2.ToString.Replace(",", ".") & "','" &
                                                        Core_Base.EscapeString(currentUSER.Autorize.ShortGUID) & "'," & pay_type_string & ", '" & Core_Base.EscapeString(pay_komis) & "', 0, '" & cashforadd2 & "', '" & Core_Base.EscapeString(CStr(x1(u)(2))) & "', 0);", True)
                                currentUSER.Billing.LastChangeMoneyComment = internalcomment
                                currentUSER.Billing.Money = CBM2
                                ' Skips the plain days branch, which would otherwise also move
                                ' Date2 by the same, now numeric, day count.
                                GoTo nextrecord
                            End If
                        End If

                        ' Plain days: a nonzero numeric value moves the client's end date Date2.
                        ' Cashier entries are ignored while BillParams.EnableKassa is False.
                        If IsNumeric(x1(u)(2)) Then
                            x1(u)(2) = x1(u)(2).ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                            If x1(u)(2) <> 0 Then
                                If UserComment.Contains("chaiser") And MyParams.BillParams.EnableKassa = False Then
                                Else
                                    ' A year containing "999", such as 9999, marks an end date
                                    ' that is never moved. An end date already in the past is
                                    ' reset to now first, so adding 30 days to an expired client
                                    ' gives now plus 30 days. A Date2 that is not a date is only
                                    ' logged.
                                    If IsDate(currentUSER.Autorize.Date2) Then
                                        Dim ntime As DateTime = CDate(currentUSER.Autorize.Date2)
                                        If ntime.Year.ToString.Contains(999) Then ntime = DateTime.MaxValue
                                        If (Date.Now - ntime).TotalDays > 0 Then currentUSER.Autorize.Date2 = CStr(Date.Now) : ntime = Date.Now
                                        ' An addition of at least 0.01 days re-arms all balance
                                        ' and day reminder SMS flags.
                                        If CSng(x1(u)(2)) >= 0.01 Then
                                            currentUSER.Billing.SMSFirstSend_ByDays = False
                                            currentUSER.Billing.SMSSecondSend_ByDays = False
                                            currentUSER.Billing.SMSFirstSend_ByMoney = False
                                            currentUSER.Billing.SMSSecondSend_ByMoney = False
                                            currentUSER.Billing.NoSendSMMore = False
                                            currentUSER.Billing.LastSMSWillBeSended = Nothing
                                        End If

                                        Dim internalcomment As String = ""
                                        Dim pay_type_string As String = ""
                                        Dim pay_komis As String = ""
                                        Dim pay_komis2 As String() = UserComment.Split("=")
                                        Dim chaisername As Long = 0
                                        If UserComment.Contains("chaiser") Then
                                            internalcomment = Core_Base.Strings(825)
                                            pay_type_string = CStr(1)
                                            If pay_komis2.Length > 1 Then
                                                internalcomment = internalcomment & " '" & pay_komis2(1) & "'"
                                                Dim CashierInfo As CashierInfo = FindIndexCore.FindCashierIndexFromLogin(pay_komis2(1))
                                                If Not IsNothing(CashierInfo) Then
                                                    pay_komis = CashierInfo.GUID
                                                    chaisername = CashierInfo.GUID
                                                End If
                                            End If
                                        End If
                                        ' Negative values shorten the end date through AddDays.
                                        ' LastDaysAddInitiator records the cashier GUID, or 0 for
                                        ' non-cashier sources.
                                        If ntime <> DateTime.MaxValue Then
                                            currentUSER.Autorize.LastDaysAddInitiator = chaisername
                                            currentUSER.Autorize.Date2 = CStr(ntime.AddDays(x1(u)(2)))
                                        End If
                                        ' PayDaysAfterDelayedFee accumulates every added day,
                                        ' whether or not Date2 was changed.
                                        currentUSER.Billing.PayDaysAfterDelayedFee = currentUSER.Billing.PayDaysAfterDelayedFee + CSng(x1(u)(2))
                                        currentUSER.Billing.NoSendSMMore = False

                                        If UserComment = "card" Then
                                            internalcomment = Core_Base.Strings(826)
                                            pay_type_string = CStr(2)
                                            Dim UserCommentArray As String() = UserComment.Split("№")
                                            If UserCommentArray.Length > 1 Then
                                                pay_komis = UserCommentArray(1)
                                            End If
                                        Else
                                            If x1(u)(6).Length > 0 Then
                                                internalcomment = internalcomment & " (" & x1(u)(6) & ")"
                                            End If
                                        End If


                                        pay_komis = pay_komis.Replace("""", "").Replace("'", "")

                                        If currentUSER.Billing.Tarif.Name.Length > 0 Then
                                            Dim delayedFee As DelayedFeeInfo = currentUSER.Billing.Tarif.DelayedFee
                                            ' The delayed fee state is cleared only when the
                                            ' tariff defines DelayedFeeAddDays and both the day
                                            ' and money totals reach their thresholds. ntime, the
                                            ' end date before this addition, must also still be in
                                            ' the future.
                                            If delayedFee.DelayedFeeAddDays > 0 And currentUSER.Billing.PayDaysAfterDelayedFee >= delayedFee.DelayedFeeAddDays And
                                                CSng(currentUSER.Billing.PayMoneysAfterDelayedFee) >= delayedFee.DelayedFeeAddMoney Then
                                                If (ntime - Date.Now).TotalSeconds > 0 Then
                                                    currentUSER.Billing.DelayedPayStartIn = Nothing
                                                    currentUSER.Billing.PayDaysAfterDelayedFee = 0
                                                End If
                                            End If
                                        End If
                                    Else
                                        WriteToLog(Core_Base.Strings(827) & "(" & currentUSER.Autorize.Client & ")", False)
                                    End If

                                    ' With SyncToTI on and TISyncDirection False, the day count,
                                    ' rounded by CInt, is sent through TIAddDays under the
                                    ' client's index in UsersArray.
                                    If MyParams.BillParams.SyncToTI Then
                                        If MyParams.BillParams.TISyncDirection = False Then
                                            Dim TIR As Object = Nothing
                                            If Core_Base.BG_TI.ConnectToTI(TIR) Then
                                                Call TIAddDays(TIR, Core_Base.UsersArray.IndexOf(currentUSER), CInt(x1(u)(2)))
                                            End If
                                        End If
                                    End If
                                    If x1(u)(2) > 0 Then currentUSER.Billing.NoSendSMMore = False
                                End If
                            End If
                        End If
' Each known-client row not skipped by Continue For ends here and is passed to UpdateUserInWEB,
' including payments held back by the daily limit.
nextrecord:
                        Call Core_Base.UpdateUserInWEB(currentUSER)
                    End If
                Next
            End If

        Catch ex As Exception
            ' An exception abandons the rest of this batch. Rows deleted so far stay deleted, and
            ' rows not yet reached remain in the table for the next call.
            Core_Base.ErrorToLog(ex, "", True)
        End Try

        ' Reached after a normal finish or a caught exception, but not after the early Exit Sub
        ' returns.
        Call ReadKassa2(SQLobj)


    End Sub


End Class
End Namespace
