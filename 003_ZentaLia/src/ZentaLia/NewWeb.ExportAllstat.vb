' Builds MySQL upsert statements that keep the workparams and allstat tables in step with
' in-memory state, and sends the allstat ones in batches. MakeWorkparamsString and
' MakeAllstatString each compute a current value and append to caller-owned lists only when an
' update is needed. ExportAllstat2 gathers one allstat row per cashier, packs the statements into
' size-limited batches and, after a batch succeeds, copies the sent rows into each cashier's cache
' so the next run skips unchanged cashiers. The parallel lists must stay index-aligned for that
' cache update to reach the right cashier.
Imports System.Web
Imports System.Text
Imports System.Windows.Forms

Namespace ZentaLia
Partial Class NewWeb

    ' Готовим список параметров для заполнения таблицы параметров
    Friend Sub MakeWorkparamsString(ByVal PIND As Integer, ByRef SQL_O As List(Of Object), ByRef SQL_A As List(Of String))
        ' Each case fills column 1 of row PIND in WorkparamsArray and sets NU. Only when NU ends
        ' True are a name/value pair added to SQL_O and an upsert added to SQL_A, so nothing is
        ' queued for case 4 or for an index without a case.
        Try
            Dim NU As Boolean = False
            Select Case PIND
                Case 0 ' LAN_FreeIP
                    Dim IP_Count As Integer = 0
                    IP_Count = UsersArray.Count
                    ' With more than 3000 users the free-IP search runs with FindMiddle set. The
                    ' ten results for slots 0 to 9 are joined by commas, and the trailing comma is
                    ' trimmed.
                    Dim FindMiddle As Boolean = IP_Count > 3000
                    Dim W1 As New StringBuilder
                    Dim dt2 = Now
                    For i = 0 To 9
                        W1.Append(GetFirstFreeIP(True, 0, i, Nothing, Nothing, Nothing, Nothing, FindMiddle, -1) & ",")
                    Next
                    Dim tmstamp = (Now - dt2).TotalSeconds
                    WorkparamsArray(PIND, 1) = W1.ToString.TrimEnd(",")
                    NU = NeedUpdWorkparams(PIND)
                    W1.Length = 0
                    W1 = Nothing
                Case 1 ' FirstLogin
                    ' Runs only while UpdateFirstFree is set. Case 7 clears that flag, so case 1
                    ' must be processed before case 7 in a pass to see it.
                    If UpdateFirstFree Then
                        Dim dt2 = Now
                        WorkparamsArray(PIND, 1) = GetFirstLogin(0, Nothing)(2)
                        Dim tmstamp = (Now - dt2).TotalSeconds
                        NU = NeedUpdWorkparams(PIND)
                    End If
                Case 2 ' PriceMoney
                    ' Replacing the comma with a point keeps a point as the decimal separator
                    ' whatever the culture writes, e.g. 1,5 becomes 1.5. Cases 6, 8 and 9 do the
                    ' same.
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyPrice.ToString.Replace(",", ".")
                    NU = NeedUpdWorkparams(PIND)
                Case 3 ' Timestamp in base tick
                    ' A stored time later than now is reset to Nothing, the minimum date, so the
                    ' 90-second check below passes at once instead of waiting.
                    If (LastUpdateTickTime - Now).TotalSeconds > 0 Then LastUpdateTickTime = Nothing
                    If (Now - LastUpdateTickTime).TotalSeconds > 90 Then
                        LastUpdateTickTime = Now
                        ' Stores whole seconds since BaseDate in UTC and forces NU True, so this
                        ' row is resent at most once per 90 seconds without consulting
                        ' NeedUpdWorkparams.
                        WorkparamsArray(PIND, 1) = CStr(CLng((Date.UtcNow - BaseDate).TotalSeconds))
                        NU = True
                    End If
                Case 4 ' SQL schema
                Case 5 ' IV
                    WorkparamsArray(PIND, 1) = MyParams.DB_IV
                    NU = NeedUpdWorkparams(PIND)
                Case 6 ' CommissionMoney1
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyCommission.ToString.Replace(",", ".")
                    NU = NeedUpdWorkparams(PIND)
                Case 7 ' FirstLogin array
                    If UpdateFirstFree Then
                        UpdateFirstFree = False
                        Dim sb = New StringBuilder
                        Dim F_List As New List(Of String)
                        Dim IterLen As Integer = 9
                        ' Large user lists gather fewer logins. 40001 to 70000 users gives 7,
                        ' 70001 to 99999 gives 5, and any other count, including above 99999,
                        ' gives 10.
                        If UsersArray.Count > 40000 And UsersArray.Count <= 70000 Then
                            IterLen = 6
                        ElseIf UsersArray.Count > 70000 And UsersArray.Count <= 99999 Then
                            IterLen = 4
                        End If
                        For i = 0 To IterLen
                            ' Each call receives the logins already collected in F_List. The
                            ' results are joined by || and the trailing pipes are trimmed.
                            Dim F_login As String = GetFirstLogin(i, F_List)(1)
                            F_List.Add(F_login)
                            sb.Append(F_login & "||")
                        Next
                        WorkparamsArray(PIND, 1) = sb.ToString.TrimEnd("|")
                        NU = NeedUpdWorkparams(PIND)
                        sb.Length = 0
                        sb = Nothing
                    End If
                Case 8 ' PriceMoney2
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyPrice2.ToString.Replace(",", ".")
                    NU = NeedUpdWorkparams(PIND)
                Case 9 ' CommissionMoney2
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyCommission2.ToString.Replace(",", ".")
                    NU = NeedUpdWorkparams(PIND)
                Case 10 ' List of MT objects
                    Dim S As New System.Text.StringBuilder
                    ' Walking from the end, each logged-in object adds its ParentGUID followed by
                    ' a pipe. The trailing pipe is kept, and the value is empty when none are
                    ' logged in.
                    For i = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim obj = MyParams.MTikObjects(i)
                        If obj.MTik.LogedIn Then S.Append(obj.MTik.ParentGUID & "|")
                    Next
                    WorkparamsArray(PIND, 1) = S.ToString
                    NU = NeedUpdWorkparams(PIND)

            End Select
            ' The escaped pair built here is both what SQL_O stores and what goes into the
            ' statement.
            Dim SL As Object() = {EscapeString(WorkparamsArray(PIND, 0)), EscapeString(WorkparamsArray(PIND, 1))}
            If Not NU Then Exit Sub
            SQL_O.Add(SL)
            ' ON DUPLICATE KEY makes a repeated key overwrite the stored value instead of failing
            ' the batch.
            SQL_A.Add("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('" & SL(0) & "', '" & SL(1) & "')" & " ON DUPLICATE KEY UPDATE " & "`param_name` = VALUES(`param_name`), " & "`param_value` = VALUES(`param_value`);")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ' Полное обновление allstat по таблице SQL
    Sub ExportAllstat2(ByVal SQLobj As SQL)
        ' LastDBactivity is stamped before the connection check, so it moves even when nothing is
        ' sent.
        Try
            Dim MAX_L As Integer
            LastDBactivity = Now
            If Not SQLobj.isConnected Then Exit Sub
            SQLobj.SQL_Status = ""
            Dim SQL_A As New List(Of String)
            Dim SQL_O As New List(Of Object)
            Dim U_I As New List(Of Integer)
            ' Готовим буфер запросов
            For i = MyParams.CashiersList.Count - 1 To 0 Step -1
                MakeAllstatString(i, SQL_O, U_I, SQL_A)
            Next

            If SQL_A.Count > 0 Then
                Dim SB As New StringBuilder
                Dim p_start As Integer = 0

                ' Отправляем буфер запросов порционно
                MAX_L = MyParams.MAX_QUERY_SIZE \ 3

                For k = 0 To SQL_A.Count - 1
                    Dim p_end As Integer = 0
                    ' k is moved by hand: after a batch it holds the last appended index, and Next
                    ' steps to the first unsent one. With 25 statements and MAX_L 10, the batches
                    ' are 0-10, 11-21 and 22-24. In the last batch p_end reaches 25, which ends
                    ' the outer loop.
                    For j = 0 To MAX_L
                        p_end = k + j
                        If p_end >= SQL_A.Count Then
                            k = p_end
                            Exit For
                        End If
                        SB.Append(SQL_A(p_end) & NewLineConst)
                        ' The length check follows the append, so a batch can pass MAX_QUERY_LEN
                        ' by its final statement, and each batch holds at least one statement.
                        If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next

                    SQLobj.ExecuteSQL(SB.ToString, False)
                    SB.Length = 0
                    k = p_end

                    ' Caches are updated only on this status, for p_start to k; Math.Min is needed
                    ' because k can equal SQL_A.Count. On failure the old caches stay, so those
                    ' rows differ next time and are resent.
                    If SQLobj.SQL_Status = "ОК" Then
                        For x = p_start To Math.Min(k, SQL_A.Count - 1)
                            MyParams.CashiersList(U_I(x)).SQL_allstat_list_Data = SQL_O(x)
                        Next
                    End If
                    p_start = k + 1
                Next

                SQL_A.Clear()
                SQL_A = Nothing
                SQL_O.Clear()
                SQL_O = Nothing
                U_I.Clear()
                U_I = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sums every user visible to cashier GIND into one ten-field row. GIND, the row and its upsert
    ''' are then appended unless the row equals the cashier's cached SQL_allstat_list_Data.
    ''' </summary>
    Sub MakeAllstatString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String))
        Try
            Dim traff, traffout As Decimal
            Dim rx, tx, i_speed_rx, i_speed_tx As Long
            Dim count_on, count_off, count_total As Long
            Dim count_archived As Integer
            Dim money_plus, money_spent, money_debt As Decimal

            Dim validator As Integer = 0
            Dim CashierInfo = MyParams.CashiersList(GIND)
            Dim GrList As New List(Of Long)
            For i = 0 To CashierInfo.CashierGroups.Count - 1
                If IsNumeric(CashierInfo.CashierGroups(i)) Then GrList.Add(Split(CashierInfo.CashierGroups(i), "**")(0))
            Next
            For i = UsersArray.Count - 1 To 0 Step -1
                Dim USER = UsersArray(i)
                Dim Found As Boolean = True
                ' Users with a positive MasterGUID are skipped entirely.
                If USER.Billing.MasterGUID > 0 Then Continue For
                ' A user counts when the cashier links its tariff or group GUID. An administration
                ' cashier also counts users whose tariff and group names are both empty, jumping
                ' straight to E0.
                If CashierInfo.LinkedObjects.IndexOf(USER.Billing.Tarif.GUID) < 0 Then
                    If CashierInfo.LinkedObjects.IndexOf(USER.Billing.Group.GUID) < 0 Then
                        If CashierInfo.CheckPermission(CashierPermission.Administration) Then
                            If USER.Billing.Tarif.Name.Length = 0 And USER.Billing.Group.Name.Length = 0 Then GoTo E0
                        End If
                        Found = False
                    End If
                End If
                If Not Found Then Continue For
E0:
                ' validator counts the included users and is shown as the total in all three
                ' client-count fields.
                validator += 1
                traff += USER.Billing.Traffic
                traffout += USER.Billing.TrafficOut
                rx += USER.ActiveState.CurRx
                tx += USER.ActiveState.CurTx
                If USER.Billing.Connected And USER.Billing.StatusON Then
                    i_speed_rx += USER.Billing.SetRx
                    i_speed_tx += USER.Billing.SetTx
                    count_on += 1
                End If
                ' count_total counts StatusON users and goes to onclients. count_off counts the
                ' rest, and those among them on an archived tariff are also counted separately.
                If USER.Billing.StatusON Then
                    count_total += 1
                Else
                    count_off += 1
                    If USER.Billing.Tarif.Archive Then count_archived += 1
                End If
                ' Money is summed only for non-archived tariffs. A zero or negative balance goes
                ' to debt, and a positive one goes to money_plus.
                If Not USER.Billing.Tarif.Archive Then
                    money_spent += USER.Billing.SpentMoney
                    If USER.Billing.Money <= 0 Then
                        money_debt += USER.Billing.Money
                    Else
                        money_plus += USER.Billing.Money
                    End If
                End If
            Next
            ' Load is the summed set speeds of connected, enabled users as a rounded percentage of
            ' MaxLineRX or MaxLineTX. A "-" replaces it when the maximum is not positive, so no
            ' division by zero occurs.
            Dim str1 = If(MaxLineRX > 0, Math.Round(i_speed_rx / MaxLineRX * 100) & "%", "-") & "  /  " & If(MaxLineTX > 0, Math.Round(i_speed_tx / MaxLineTX * 100) & "%", "-")
            ' Traffic is divided by Kbit_Size squared and rounded to one decimal, e.g. 1572864
            ' with Kbit_Size 1024 gives 1.5. Debt is negated and rounded away from zero to two
            ' places, so -12.345 becomes 12.35.
            Dim RowBuffer As Object() = {Math.Round(traff / New Decimal(MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero) & "  /  " & Math.Round(traffout / New Decimal(MyParams.Kbit_Size * MyParams.Kbit_Size), 1, MidpointRounding.AwayFromZero) & " " & Strings_WEB(540),
                                         rx & "  /  " & tx,
                                         str1,
                                         count_on & "   " & Strings_WEB(884) & "  " & validator,
                                         count_total & "   " & Strings_WEB(884) & "  " & validator,
                                         count_off & If(count_archived > 0, " (" & Strings(801).ToLower & " - " & count_archived & ")", "") & "  " & Strings_WEB(884) & "  " & validator,
                                         CStr(Math.Round(money_plus, 1, MidpointRounding.AwayFromZero)) & " " & EscapeString(MyParams.CurrencyName),
                                         CStr(Math.Round(money_spent, 1, MidpointRounding.AwayFromZero)) & " " & EscapeString(MyParams.CurrencyName),
                                         Math.Round(-money_debt, 2, MidpointRounding.AwayFromZero) & " " & EscapeString(MyParams.CurrencyName),
                                         EscapeString(CashierInfo.CashierLogin)}

            ' An empty cache always queues the row. Otherwise the sub exits only when all ten
            ' fields match, and the first mismatch falls through.
            If IsNothing(CashierInfo.SQL_allstat_list_Data) Then
                ' Empty OK
            Else
                For i = 0 To RowBuffer.Length - 1
                    If CashierInfo.SQL_allstat_list_Data(i) <> RowBuffer(i) Then Exit For
                    If i = RowBuffer.Length - 1 Then Exit Sub
                Next
            End If

            ' These three appends keep the lists index-aligned, which ExportAllstat2 relies on to
            ' map each sent statement back to its cashier.
            UI.Add(GIND)
            SQL_O.Add(RowBuffer)
            SQL_A.Add("INSERT INTO `allstat` (`trafic`, `speed`, `lineload`, `conline`, `onclients`, `offclients`, `balance`, `spent`, `debt`, `cashier`) VALUES ('" & RowBuffer(0) & "', '" & RowBuffer(1) & "', '" & RowBuffer(2) & "', '" & RowBuffer(3) & "', '" & RowBuffer(4) & "', '" & RowBuffer(5) & "', '" & RowBuffer(6) & "', '" & RowBuffer(7) & "', '" & RowBuffer(8) & "', '" & RowBuffer(9) & "')" & " ON DUPLICATE KEY UPDATE " & "`trafic` = VALUES(`trafic`), " & "`speed` = VALUES(`speed`), " & "`lineload` = VALUES(`lineload`), " & "`conline` = VALUES(`conline`), " & "`onclients` = VALUES(`onclients`), " & "`offclients` = VALUES(`offclients`), " & "`balance` = VALUES(`balance`), " & "`spent` = VALUES(`spent`), " & "`debt` = VALUES(`debt`), " & "`cashier` = VALUES(`cashier`);")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class

End Namespace
