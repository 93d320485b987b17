' Script-callable functions that change subscriber money balances, extend paid-through dates, and
' read or set traffic counters and limits. Each function takes the script's raw argument strings.
' It trims spaces and double quotes, swaps the decimal separator, then resolves a login to a User
' with FindUSRindex2, or with FindRemovedUSRindex2 when the script runs from the removal trigger.
' The money and day functions change the in-memory User and queue a row for the moneys table
' through AddToSQLStack. The traffic setters hand the values to SetUserTraffic. The money
' functions answer True or False as bare text; the traffic readers answer a number wrapped in
' double quotes and fall back to "0".
Namespace ZentaLia
Partial Module ApiCore

    ''' <summary>
    ''' Replaces the balance of every listed user with one amount rather than adding to it. Params
    ''' are amount, comment, then one or more logins. The result is the text of a Boolean, so each
    ''' early "Return False" reaches the caller as the string False.
    ''' </summary>
    Friend Function API_SetMoney(ByVal Params As String(), ByVal ScriptGUID As String) As String
        Dim noerror As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 2 Then 'maxbil.AddUserMoney (money, comment, username)
                ' The amount is cleaned in place so that IsNumeric and the Single conversion below
                ' see a single decimal-separator form.
                Params(0) = Params(0).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                Dim money As Single = If(IsNumeric(Params(0)), Params(0), 0)
                ' A zero or non-numeric amount ends the call before any user is touched, so a
                ' balance cannot be set to zero through this function.
                If money = 0 Then
                    Return False
                End If
                ' An empty comment falls back to a text from the Strings table. This comment is
                ' escaped only when it goes into the SQL, so LastChangeMoneyComment keeps it
                ' unescaped.
                Dim comment As String = Params(1).Trim(""""c).Trim()
                If comment.Length = 0 Then
                    comment = Strings(167)
                End If
                ' Every argument from the third onward is treated as a login. noerror turns True
                ' as soon as one login resolves, so "50, '', a, b" with only b known still returns
                ' True.
                For i As Integer = 2 To Params.Length - 1
                    Dim usr As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Dim MoneySTR As String = ""
                        ' Rounding uses AwayFromZero, so 10.125 becomes 10.13. The comma is then
                        ' replaced so the SQL always gets a dot whatever the current culture.
                        MoneySTR = Math.Round(CDec(money), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".")
                        SendMoneyOfDay(usr)
                        ' The row is queued before the balance is overwritten, so actball records
                        ' the balance the user had before this call. actionid is 20 here, against
                        ' 6 in the add functions.
                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & MoneySTR & "','" & EscapeString(MyParams.CurrencyName) & "','" & EscapeString(comment) & "','" & Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',20, '1', 0, '" & MoneySTR & "','" & EscapeString(ScriptGUID) & "',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        usr.Billing.LastChangeMoneyComment = comment
                        ' The stored balance is the rounded new amount itself; any previous
                        ' balance is discarded.
                        usr.Billing.Money = Math.Round(CDec(money), 2, MidpointRounding.AwayFromZero)
                        usr.Billing.LastCashAdd = Now
                        noerror = True
                    End If
                Next
                Return CStr(noerror)
            Else
                Return False
            End If
        Else : Return False : End If
    End Function

    ''' <summary>
    ''' Adds an amount to a single user's balance. Params are amount, comment, login, then
    ''' optionally an SMS flag and a fiscal flag. Unlike the other functions here, it catches
    ''' exceptions, logs them, and returns False.
    ''' </summary>
    Friend Function API_AddMoney(ByVal Params As String(), ByVal ScriptGUID As String) As String
        Dim noerror As Boolean
        Try
            If IsNothing(Params) = False Then
                If Params.Length > 2 Then 'maxbill.AddMoney (money, comment, userslist, fiscal)
                    Params(0) = Params(0).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    Dim money As Single = If(IsNumeric(Params(0)), Params(0), 0)
                    If money = 0 Then
                        Return False
                    End If
                    ' Here the comment is escaped once at this point. The same escaped text is
                    ' both stored in LastChangeMoneyComment and placed directly into the SQL
                    ' below.
                    Dim comment As String = EscapeString(Params(1).Trim(" "c).Trim(""""c).Trim())
                    If comment.Length = 0 Then
                        comment = EscapeString(Strings(168))
                    End If
                    ' Only Params(2) is used as a login, so extra logins are ignored, unlike in
                    ' API_SetMoney.
                    Dim usr As User = FindUSRindex2(Params(2).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        ' For a user on a promised payment, the raw Single amount is added to
                        ' PayedAfterDelayedFee before the balance changes.
                        If IsPromisedPay(usr, 0L, False, False) Then
                            usr.Billing.PayedAfterDelayedFee += money
                        End If
                        Dim MoneySTR As String = ""
                        MoneySTR = Math.Round(money, 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".")
                        SendMoneyOfDay(usr)
                        ' The optional fourth argument is parsed with Boolean.TryParse. That
                        ' accepts true or false in any case but fails on a value still wrapped in
                        ' quotes, and then the flag is left as it was. A parsed True clears
                        ' NoSendSMSAfterChangeBallance, and a parsed False sets it.
                        If Params.Length > 3 Then
                            Dim SMSN As Boolean
                            If Boolean.TryParse(Params(3), SMSN) Then
                                usr.Billing.NoSendSMSAfterChangeBallance = Not SMSN
                            End If
                        End If
                        usr.Billing.LastChangeMoneyComment = comment
                        ' The new balance is old plus amount, rounded to two places away from
                        ' zero. For example, 100.005 plus 20 gives 120.01.
                        usr.Billing.Money = Math.Round(usr.Billing.Money + money, 2, MidpointRounding.AwayFromZero)
                        ' The SMS flag is reset right after the balance assignment, so a flag
                        ' passed in this call does not carry over to later balance changes.
                        usr.Billing.NoSendSMSAfterChangeBallance = False
                        ' This row is queued after the balance update, so actball holds the new
                        ' balance. That is the reverse of API_SetMoney.
                        AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & MoneySTR & "','" & EscapeString(MyParams.CurrencyName) & "','" & comment & "','" & Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',6, '', 0, '" & MoneySTR & "','" & EscapeString(ScriptGUID) & "',0);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        ' The optional fifth argument triggers fiscalisation of the added amount
                        ' only when it parses as True. Absent or unparseable values skip it.
                        If Params.Length > 4 Then
                            Dim fisc As Boolean
                            If Boolean.TryParse(Params(4), fisc) Then
                                If fisc Then
                                    IFcanFiscalze(True, CDec(money), usr)
                                End If
                            End If
                        End If
                        usr.Billing.LastCashAdd = Now
                        noerror = True
                    End If
                    ' Reached only when the login was looked up; it returns False as text if the
                    ' user was not found.
                    Return CStr(noerror)
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Pushes users' Date2 forward by a number of days, which may be fractional, and logs the
    ''' change as a money row with moneytype 1. Params(0) is the day count, and Params(1) is read as
    ''' the comment.
    ''' </summary>
    Friend Function API_AddDays(ByVal Params As String(), ByVal ScriptGUID As String) As String
        Dim noerror As Boolean
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbil.AddDaysToAccount (days, comment, user)
                Dim comment As String = EscapeString(Params(1).Trim(""""c))
                If comment.Length = 0 Then
                    comment = EscapeString(Strings(169))
                End If
                Params(0) = Params(0).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                Dim dbltemp As Long
                Dim MoneySTR As String
                For i As Integer = 1 To Params.Length - 1
                    Dim usr As User = FindUSRindex2(Params(i).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    ' The extension starts from now unless the user's current Date2 is still in
                    ' the future. So with Date2 five days ahead, adding 10 gives 15 days from now,
                    ' while an expired Date2 gives now plus 10.
                    Dim DATE2date As DateTime = Now
                    If IsNothing(usr) = False Then
                        If IsDate(usr.Autorize.Date2) Then
                            Dim tempdate2tocheck As DateTime = usr.Autorize.Date2
                            ' Year 9999 is treated as Date.MaxValue before comparing with now.
                            If tempdate2tocheck.Year.ToString.Contains(999) Then
                                tempdate2tocheck = Date.MaxValue
                            End If
                            If (tempdate2tocheck - Now).TotalSeconds > 0 Then
                                DATE2date = tempdate2tocheck
                            End If
                        End If
                        ' A non-numeric day count leaves Date2 untouched, but the user still
                        ' counts as found for the True result.
                        If IsNumeric(Params(0)) Then
                            DATE2date = DATE2date.AddDays(CDbl(Params(0)))
                            usr.Autorize.Date2 = DATE2date
                            ' The new Date2 is sent to the remote side before the record is
                            ' written.
                            UpdateUserInREMOTE(usr, Nothing, -1)
                            MoneySTR = ""
                            MoneySTR = Math.Round(CDec(Params(0).Replace(BadDecimalSeparator, GoodDecimalSeparator)), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
                            If IsDate(usr.Autorize.Date2) Then
                                ' ProcessStopDate runs before DaysToStop2 is read, so the
                                ' days-left figure reflects the new Date2.
                                ProcessStopDate(usr, Now)
                                ' Whole days from today to DaysToStop2, clamped at zero, go into
                                ' actball instead of a money balance. For example, a stop date
                                ' eight days away stores 8.
                                dbltemp = CLng((usr.ActiveState.DaysToStop2 - Today).TotalDays)
                                If dbltemp < 0 = True Then dbltemp = 0
                                SendMoneyOfDay(usr)
                                ' The day count is written as both cash and basevalue, and a
                                ' Strings entry is used in place of the currency name.
                                AddToSQLStack("INSERT INTO `moneys` (`user_name`,`moneytime`,`cash`,`cash_name`,`value1`,`actball`,`client_login`,`actionid`,`actionsubid`,`corrected`,`basevalue`,`actionsubsubid`,`moneytype`) VALUES ('" & EscapeString(usr.Autorize.MoneyAccountOrShortGUID) & "','" & DateToUNIXtime2(Now) & "', '" & MoneySTR & "','" & EscapeString(Strings(382)) & "','" & EscapeString(comment) & "','" & dbltemp.ToString.Replace(",", ".") & "','" & EscapeString(usr.Autorize.ShortGUID) & "',6, '', 0, '" & MoneySTR & "','" & EscapeString(ScriptGUID) & "',1);", True, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                            End If
                        End If
                        noerror = True
                    End If
                Next
                Return CStr(noerror)
            Else
                Return False
            End If
        Else : Return False : End If
    End Function

    ''' <summary>
    ''' Returns a user's Traffic counter divided by Kbit_Size squared, rounded to two places and
    ''' wrapped in quotes. With Kbit_Size 1000, a counter of 2,500,000 gives "2.5".
    ''' </summary>
    Friend Function API_GetTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserTrafIn/Out (UserLogin)
                ' Scripts fired by the user-removal trigger look the login up among removed users,
                ' because the user is no longer in the active list.
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        ' Math.Round(Decimal, 2) uses banker's rounding here, unlike the
                        ' AwayFromZero rounding in the money functions. Dividing by Kbit_Size
                        ' squared before rounding keeps the figure small.
                        Return """" & Math.Round(CDec(usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        ' An unknown login yields "0", the same as an empty or missing argument
                        ' list, so a caller cannot tell a missing user from zero traffic.
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Follows the same lookup and removed-user branch as API_GetTraffic and reads the same
    ''' Billing.Traffic counter.
    ''' </summary>
    Friend Function API_GetTrafficOut(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserTrafOut (UserLogin)
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Returns the current day's CurDayTraffic counter, scaled by Kbit_Size squared and rounded to
    ''' two places, quoted.
    ''' </summary>
    Friend Function API_GetDayTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserDayTrafIn (UserLogin)
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Reports the maximum daily traffic. It takes the tariff's limit when the tariff has
    ''' LimitsOnOFF set, and otherwise the user's own DayTrafLimits.
    ''' </summary>
    Friend Function API_GetDayTrafficLimit(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserDayTraffic (UserLogin)
                ' Starts at "0", so an unknown login still produces a numeric answer.
                Dim res As String = "0"
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        ' The tariff setting decides which limit object is read; the user's own
                        ' limit is used only when the tariff's limits are off.
                        If usr.Billing.Tarif.LimitsOnOFF Then
                            res = """" & usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic & """"
                        Else
                            res = """" & usr.DayTrafLimits.MaxDayTraffic & """"
                        End If
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        If usr.Billing.Tarif.LimitsOnOFF Then
                            res = """" & usr.Billing.Tarif.DayTrafLimits.MaxDayTraffic & """"
                        Else
                            res = """" & usr.DayTrafLimits.MaxDayTraffic & """"
                        End If
                    End If
                End If
                Return """" & res & """"
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Reports the maximum monthly traffic. It chooses between the tariff and the user's own limit
    ''' exactly as the daily version does.
    ''' </summary>
    Friend Function API_GetMonthTrafficLimit(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserMonthTraffic (UserLogin)
                Dim res As String = "0"
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        ' The tariff's MonthTrafLimits take precedence whenever LimitsOnOFF is set
                        ' on the tariff.
                        If usr.Billing.Tarif.LimitsOnOFF Then
                            res = """" & usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic & """"
                        Else
                            res = """" & usr.MonthTrafLimits.MaxMonthTraffic & """"
                        End If
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        If usr.Billing.Tarif.LimitsOnOFF Then
                            res = """" & usr.Billing.Tarif.MonthTrafLimits.MaxMonthTraffic & """"
                        Else
                            res = """" & usr.MonthTrafLimits.MaxMonthTraffic & """"
                        End If
                    End If
                End If
                Return """" & res & """"
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Returns the day's outgoing counter, CurDayTrafficOut, with the same scaling, rounding and
    ''' removed-user handling as the incoming day reader.
    ''' </summary>
    Friend Function API_GetDayTrafficOut(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserDayTrafOut (UserLogin)
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Returns the month's incoming counter, CurMonthTraffic, scaled by Kbit_Size squared and
    ''' rounded to two places, quoted.
    ''' </summary>
    Friend Function API_GetMonthTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserMonthTrafIn (UserLogin)
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.MonthTrafLimits.CurMonthTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Returns the month's outgoing counter, CurMonthTrafficOut, scaled and quoted like the other
    ''' readers.
    ''' </summary>
    Friend Function API_GetMonthTrafficOut(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.GetUserMonthTrafOut (UserLogin)
                If SE.FromRemoveUserTrigger = False Then
                    Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                Else
                    Dim usr As User = FindRemovedUSRindex2(Params(0).Trim(" "c).Trim(""""c), -1)
                    If IsNothing(usr) = False Then
                        Return """" & Math.Round(CDec(usr.MonthTrafLimits.CurMonthTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2) & """"
                    Else
                        Return """0"""
                    End If
                End If
            Else
                Return """0"""
            End If
        Else : Return """0""" : End If
    End Function

    ''' <summary>
    ''' Sets a user's traffic counters from script arguments login, rx, tx. Both values must pass
    ''' IsNumeric after cleaning, or nothing changes.
    ''' </summary>
    Friend Function API_SetTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.SetTrafIn (UserLogin,Value)
                Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                ' The non-short-circuit And evaluates all three conditions, so Params(1) and
                ' Params(2) are read even when the user lookup returns Nothing.
                If IsNothing(usr) = False And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
                    Dim rx As Single = Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    Dim tx As Single = Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    ' rx and tx go in the fifth and sixth value slots with -1 in the other four.
                    ' The call is recorded with the Script initiator and this engine's GUID.
                    SetUserTraffic(usr, -1, -1, -1, -1, rx, tx, InitiatorType.Script, SE.GUID, Nothing)
                End If
            Else
                Return """False"""
            End If
        End If
        Return """False"""
    End Function

    ''' <summary>
    ''' Same argument handling as API_SetTraffic, but rx and tx are passed in the first two value
    ''' slots of SetUserTraffic instead.
    ''' </summary>
    Friend Function API_SetDayTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then 'maxbill.SetDayTrafIn (UserLogin,Value)
                Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(usr) = False And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
                    Dim rx As Single = Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    Dim tx As Single = Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)
                    SetUserTraffic(usr, rx, tx, -1, -1, -1, -1, InitiatorType.Script, SE.GUID, Nothing)
                End If
            Else
                Return """False"""
            End If
        End If
        Return """False"""
    End Function

    ''' <summary>
    ''' Adds bonus daily traffic to a user. Arguments are login, rx bonus and tx bonus, and both
    ''' bonus values must be numeric.
    ''' </summary>
    Friend Function API_AddBonusDayTraffic(ByVal Params As String(), ByVal SE As ScriptEngine) As String
        If IsNothing(Params) = False Then
            If Params.Length > 0 Then
                Dim usr As User = FindUSRindex2(Params(0).Trim(" "c).Trim(""""c), Nothing, False, -1, False)
                If IsNothing(usr) = False And IsNumeric(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) And IsNumeric(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator)) Then
                    ' The bonus values are added to any bonus already granted rather than
                    ' replacing it, so two calls of 100 leave 200.
                    usr.DayTrafLimits.BonusDayTrafRx += CSng(Params(1).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    usr.DayTrafLimits.BonusDayTrafTx += CSng(Params(2).Trim(" "c).Trim(""""c).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                    ' These two flags mark the user for limit and speed recalculation after the
                    ' bonus changes.
                    usr.Billing.NeedToReSetLimits = True
                    usr.Billing.NeedToUpdateSpeedLimits = True
                    ' The log entry records the new bonus totals as "rx / tx", not the increments
                    ' just added.
                    WriteActionLog(InitiatorAction.ClientSetBonusTraffic, InitiatorType.Script, SE.GUID, usr.Autorize.ShortGUID, 0, usr.Autorize.Client, usr.DayTrafLimits.BonusDayTrafRx & " / " & usr.DayTrafLimits.BonusDayTrafTx, "")
                    ' The updated user is pushed to the remote side only after the flags are set
                    ' and the action is logged.
                    UpdateUserInREMOTE(usr, Nothing, -1)
                End If
            Else
                Return """False"""
            End If
        End If
        Return """False"""
    End Function

End Module
End Namespace
