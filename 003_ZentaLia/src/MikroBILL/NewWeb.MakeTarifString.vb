' Turns tariff and cashier settings into MySQL upsert statements and sends the cashier rows to the
' database in batches. MakeTarifString builds one value array per tariff and compares it with the
' tariff's stored snapshot. Only when the array differs, or when forced, it appends the tariff
' index, the array and an INSERT … ON DUPLICATE KEY UPDATE statement to three caller-owned lists
' that stay at matching positions. ExportCashiers2 fills the same three kinds of lists through
' MakeCashierString. It then runs the statements in batches bounded by count and text length, and
' copies each row's array into its snapshot once its batch succeeds.
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices
Imports System.Drawing.Imaging
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Namespace ZentaLia
Partial Class NewWeb

    ''' <summary>
    ''' Queues at most one upsert for the tariff at TIND. Nothing is added when the freshly built
    ''' array equals the tariff's snapshot, unless Forced is set. This method never writes the
    ''' snapshot back, so an unchanged snapshot makes the same row count as changed on every later
    ''' call.
    ''' </summary>
    Public Sub MakeTarifString(TIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)

        Try
            ' When shutdown has begun, nothing is queued and the lists are left untouched.
            If ExitInitialized Then Exit Sub
            Dim ST As Date = Now

            Dim CTarif As Settings.TarifInfo = MyParams.Tarifs(TIND)


            Dim TarifsToChange As New Text.StringBuilder

            ' The list of tariffs a user may switch to is built one of two ways, depending on
            ' whether TarifsToChange contains the value 12211221122112. Entries are separated by
            ' "||". A tariff with a positive ChangeTarifCost gets "*-*  (" label " - " cost
            ' currency ")" appended to its name.
            If CTarif.TarifsToChange.IndexOf(12211221122112) < 0 Then
                For I = 0 To MyParams.Tarifs.Count - 1
                    If MyParams.Tarifs(I).Archive = False Then
                        If CTarif.TarifsToChange.IndexOf(MyParams.Tarifs(I).GUID) > -1 Then
                            ' Only non-archived tariffs whose GUID appears in this tariff's
                            ' TarifsToChange are listed, in MyParams.Tarifs order.
                            TarifsToChange.Append(MyParams.Tarifs(I).Name + If(MyParams.Tarifs(I).ChangeTarifCost > 0, "*-*  (" + Strings_WEB(881) + " - " + CStr(MyParams.Tarifs(I).ChangeTarifCost) + " " + MyParams.CurrencyName + ")", "") + "||")
                        End If
                    End If
                Next
                ' The current tariff is always added last and has no trailing "||", unlike every
                ' entry from the other branch.
                TarifsToChange.Append(CTarif.Name + If(CTarif.ChangeTarifCost > 0, "*-*  (" + Strings_WEB(881) + " - " + CStr(CTarif.ChangeTarifCost) + " " + MyParams.CurrencyName + ")", ""))
            Else
                For I = 0 To MyParams.Tarifs.Count - 1
                    ' In this branch every non-archived tariff is listed. Archived ones are listed
                    ' too, but only if their GUID is in TarifsToChange.
                    If MyParams.Tarifs(I).Archive = False OrElse CTarif.TarifsToChange.IndexOf(MyParams.Tarifs(I).GUID) > -1 Then
                        TarifsToChange.Append(MyParams.Tarifs(I).Name + If(MyParams.Tarifs(I).ChangeTarifCost > 0, "*-*  (" + Strings_WEB(881) + " - " + CStr(MyParams.Tarifs(I).ChangeTarifCost) + " " + MyParams.CurrencyName + ")", "") + "||")
                    End If
                Next
            End If

            Dim CTurbo As Settings.TurboInfo = CTarif.Turbo

            Dim CTurboCost As String = CStr(CTarif.ChangeTarifCost)
            Dim TvalueX As String
            ' For turbo type 0, TurboProzRx is a percentage turned into a multiplier, so 50 gives
            ' 50/100+1 = 1.5. Any other type shows TurboProzRx itself, rounded to one decimal.
            If CTurbo.TurboType = 0 Then
                TvalueX = String.Format(Strings_WEB(883), Math.Round(CTurbo.TurboProzRx / 100 + 1, 1, MidpointRounding.AwayFromZero))
            Else
                TvalueX = String.Format(Strings_WEB(981), Math.Round(CTurbo.TurboProzRx, 1, MidpointRounding.AwayFromZero))
            End If
            Dim TLen As String = CStr(CTurbo.TurboLen) + " " + Strings_WEB(882)
            Dim TPause As String = ""
            ' A zero pause stays an empty string rather than "0" plus the unit.
            If CTurbo.TurboPause <> 0 Then
                TPause = CStr(CTurbo.TurboPause) + " " + Strings_WEB(882)
            End If
            Dim TCost As String = CStr(CTurbo.TurboCost) + " " + EscapeString(MyParams.CurrencyName)
            Dim TDayCost As String = CStr(CTarif.DayCost) + " " + EscapeString(MyParams.CurrencyName)
            Dim TPortCost As String = CStr(CTarif.PortPay) + " " + EscapeString(MyParams.CurrencyName)

            ' When MySQL is not used, the description is cut to its first 254 characters before
            ' escaping. Line breaks are removed after escaping.
            Dim TDescr As String = EscapeString(If(MyParams.UseMySQL = True, CTarif.TarifDescr, Mid(CTarif.TarifDescr, 1, 254))).Replace(NewLineConst, "")
            Dim TLinkedPool As Integer = If(TIND > -1, FindIndexCore.FindTikIndex(CTarif.LinkedToTik, -1, True), -1)
            Dim PoolUseList As New StringBuilder
            Dim PoolUseList2 As New StringBuilder
            Dim Lastpool_ind As Integer = 0
            Lastpool_ind = UsersArray.Count

            ' The flag is true when UsersArray holds more than 200 entries, and it is passed to
            ' each GetFirstFreeIP call.
            Dim LimitMikrotikBase As Boolean = Lastpool_ind > 200
            Dim LastUsed As Integer = 0
            Dim LastUsed2 As Integer = 0
            ' Ten calls per pool, for indexes 0 to 9, produce up to ten comma-separated addresses.
            ' Each pool reuses its own LastUsed variable across its calls.
            For I = 0 To 9
                PoolUseList.Append(GetFirstFreeIP(True, CTarif.LinkedPoolGUID, I, Nothing, Nothing, Nothing, Nothing, LimitMikrotikBase, LastUsed) + ",")
                PoolUseList2.Append(GetFirstFreeIP(True, CTarif.LinkedPoolGUID2, I, Nothing, Nothing, Nothing, Nothing, LimitMikrotikBase, LastUsed2) + ",")
            Next

            ' TrimEnd removes every trailing comma, so empty results at the end of the list vanish
            ' entirely. For example, "a,,," becomes "a".
            Dim TFirstFree As String = PoolUseList.ToString.TrimEnd(","c)
            Dim TFirstFree2 As String = PoolUseList2.ToString.TrimEnd(","c)
            PoolUseList.Length = 0
            PoolUseList = Nothing
            PoolUseList2.Length = 0
            PoolUseList2 = Nothing

            With CTarif
                ' The 34 elements, indexes 0 to 33, follow the column order of the INSERT below.
                ' Number-like values have "," replaced by "." so a comma decimal separator becomes
                ' a dot. Information is Base64-encoded through Enc, and it becomes empty when it
                ' is blank after trimming.
                Dim TCurTarif() As Object = {EscapeString(.Name), TvalueX.Replace(",", "."),
                                             CTurbo.TurboType, TLen.Replace(",", "."), TPause, TCost.Replace(",", "."), .TurboEnabled,
                                             .DelayedFee.DelayedFeeAddMoney.ToString.Replace(",", "."),
                                             .DelayedFee.DelayedFeeAddDays, .DelayedFeeEnabled,
                                             .DelayedFee.DelayedFeeLen.ToString.Replace(",", "."), EscapeString(TarifsToChange.ToString).Replace(NewLineConst, ""),
                                             .ChangeTarifCost.ToString.Replace(",", "."), TDescr, .GUID, TDayCost.Replace(",", "."),
                                             TPortCost.Replace(",", "."),
                                             TFirstFree, TFirstFree2,
                                             .Reserving.ReservingCost.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator), .Reserving.MaxReservingDays, .Reserving.MinReservingDays, .DefInterface,
                                             Int(.Reserving.StartAtFeeDate),
                                             If(.Information.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(.Information)), ""),
                                             TIND, Int(.Reserving.CanSetStartDate),
                                             Math.Round(.Reserving.PaySize, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."), Int(.UseFriendlyAccess),
                                             .FriendlyAccess.FriendlyPeriod.ToString.Replace(",", "."),
                                             .FriendlyAccess.FriendlyMaxStartCount,
                                             EscapeString(.FriendlyAccess.Comment),
                                             Int(.FriendlyAccess.FriendlyInformer),
                                             EscapeString(.FriendlyAccess.Name)}

                Dim LastTime As Single = CSng((Now - ST).TotalSeconds)

                ' A missing snapshot or Forced skips the comparison, and the row is always queued.
                If IsNothing(.SQL_tarifs_list_Data) Or Forced Then
                Else
                    For I = 0 To TCurTarif.Length - 1
                        ' The loop leaves at the first differing element. It returns without
                        ' queuing only when every element up to the last one matched.
                        If .SQL_tarifs_list_Data(I) <> TCurTarif(I) Then Exit For
                        If I = TCurTarif.Length - 1 Then
                            Exit Sub
                        End If
                    Next
                End If

                ' The index, the value array and the statement are added together, so position N
                ' in UI, SQL_O and SQL_A always describes the same tariff.
                UI.Add(TIND)
                SQL_O.Add(TCurTarif)
                ' Every value is quoted except index 32. On a key conflict, each listed column is
                ' overwritten with the new value, so the same statement works for both new and
                ' existing tariffs.
                SQL_A.Add(
                    "INSERT INTO `tarifs` (`tarif_name`, `turbo_value`, `turbo_type`, `turbo_len`, `turbo_pause`, " &
                    "`turbo_cost`, `turbo_enabled`, `promisepay_addmoney`, `promisepay_adddays`, " &
                    "`promisepay_enabled`,`promisepay_len`, `followingtarifs`, `changetarifcost`, `tarifdescr`, " &
                    "`tarif_guid`, `user_pay`, `port_pay`, `first_free_ip`, `first_free_ip2`, `reserving_cost`, `reserving_max_days`," &
                    "`reserving_min_days`, `usr_interface`, `reserving_start_at_fee_date`, `information`, " &
                    "`display_index`, `reserving_can_set_date`, `reserving_cost2`, `use_temporary_access`, `temporary_access_length`," &
                    "`temporary_access_count_limit`, `temporary_access_description`, `temporary_access_informer`, " &
                    "`temporary_access_name`) " &
                    "VALUES ('" & TCurTarif(0) & "', '" & TCurTarif(1) & "', '" & TCurTarif(2) & "', '" & TCurTarif(3) & "', '" &
                    TCurTarif(4) & "', '" & TCurTarif(5) & "', '" & TCurTarif(6) & "', '" & TCurTarif(7) & "', '" & TCurTarif(8) & "', '" &
                    TCurTarif(9) & "', '" & TCurTarif(10) & "', '" & TCurTarif(11) & "', '" & TCurTarif(12) & "', '" & TCurTarif(13) & "', '" &
                    TCurTarif(14) & "', '" & TCurTarif(15) & "', '" & TCurTarif(16) & "', '" & TCurTarif(17) & "', '" & TCurTarif(18) & "', '" &
                    TCurTarif(19) & "', '" & TCurTarif(20) & "', '" & TCurTarif(21) & "', '" & TCurTarif(22) & "', '" & TCurTarif(23) & "','" &
                    TCurTarif(24) & "','" & TCurTarif(25) & "', '" & TCurTarif(26) & "', '" & TCurTarif(27) & "', '" & TCurTarif(28) & "', '" &
                    TCurTarif(29) & "', '" & TCurTarif(30) & "', '" & TCurTarif(31) & "', " & TCurTarif(32) & ", '" & TCurTarif(33) & "')" &
                    "ON DUPLICATE KEY UPDATE " &
                    "`tarif_name` = VALUES(`tarif_name`), " &
                    "`turbo_value` = VALUES(`turbo_value`), " &
                    "`turbo_type` = VALUES(`turbo_type`), " &
                    "`turbo_len` = VALUES(`turbo_len`), " &
                    "`turbo_pause` = VALUES(`turbo_pause`), " &
                    "`turbo_cost` = VALUES(`turbo_cost`), " &
                    "`turbo_enabled` = VALUES(`turbo_enabled`), " &
                    "`promisepay_addmoney` = VALUES(`promisepay_addmoney`), " &
                    "`promisepay_adddays` = VALUES(`promisepay_adddays`), " &
                    "`promisepay_enabled` = VALUES(`promisepay_enabled`), " &
                    "`promisepay_len` = VALUES(`promisepay_len`), " &
                    "`followingtarifs` = VALUES(`followingtarifs`), " &
                    "`changetarifcost` = VALUES(`changetarifcost`), " &
                    "`tarifdescr` = VALUES(`tarifdescr`), " &
                    "`tarif_guid` = VALUES(`tarif_guid`), " &
                    "`user_pay` = VALUES(`user_pay`), " &
                    "`port_pay` = VALUES(`port_pay`), " &
                    "`first_free_ip` = VALUES(`first_free_ip`), " &
                    "`first_free_ip2` = VALUES(`first_free_ip2`), " &
                    "`reserving_cost` = VALUES(`reserving_cost`), " &
                    "`reserving_max_days` = VALUES(`reserving_max_days`), " &
                    "`reserving_min_days` = VALUES(`reserving_min_days`), " &
                    "`usr_interface` = VALUES(`usr_interface`), " &
                    "`reserving_start_at_fee_date` = VALUES(`reserving_start_at_fee_date`), " &
                    "`information` = VALUES(`information`), " &
                    "`display_index` = VALUES(`display_index`), " &
                    "`reserving_can_set_date` = VALUES(`reserving_can_set_date`), " &
                    "`reserving_cost2` = VALUES(`reserving_cost2`)," &
                    "`use_temporary_access` = VALUES(`use_temporary_access`)," &
                    "`temporary_access_length` = VALUES(`temporary_access_length`), " &
                    "`temporary_access_count_limit` = VALUES(`temporary_access_count_limit`)," &
                    "`temporary_access_description` = VALUES(`temporary_access_description`)," &
                    "`temporary_access_informer` = VALUES(`temporary_access_informer`)," &
                    "`temporary_access_name` = VALUES(`temporary_access_name`);")

            End With

        Catch ex As Exception
            ' Any exception is logged and swallowed, and the tariff gets no entry in this call.
            ErrorToLog(ex, "", False, False, False)
        End Try


    End Sub

    ''' <summary>
    ''' Exports changed cashiers over an open connection. Nothing happens when SQLobj is not
    ''' connected, apart from updating LastDBactivity.
    ''' </summary>
    Public Sub ExportCashiers2(SQLobj As SQL)

        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected Then Exit Sub
            ' The status is cleared so that the later check reads only what this export's
            ' ExecuteSQL calls set.
            SQLobj.SQL_Status = ""

            Dim SQL_A As New List(Of String)
            Dim SQL_O As New List(Of Object)
            Dim UI As New List(Of Integer)

            ' CNDHR is true on the first call in a new clock hour. It is passed to
            ' MakeCashierString as its last argument.
            Dim CNDHR As Boolean = Now.Hour <> PrevCashiersHour
            PrevCashiersHour = Now.Hour

            ' Cashiers are visited from the last index to the first, so queued statements appear
            ' in reverse list order.
            For I = MyParams.CashiersList.Count - 1 To 0 Step -1
                MakeCashierString(I, SQL_O, UI, SQL_A, CNDHR)
            Next

            If SQL_A.Count > 0 Then
                Dim SQL_Q As New StringBuilder
                Dim StartI As Integer = 0
                ' Integer division sets the count limit. For example, a MAX_QUERY_SIZE of 30 gives
                ' 10, and since the inner loop runs from 0 to ROWCOUNT inclusive, a batch holds up
                ' to 11 statements.
                Dim ROWCOUNT As Integer = MyParams.MAX_QUERY_SIZE \ 3

                For I = 0 To SQL_A.Count - 1

                    Dim F_I As Integer = 0
                    ' F_I always ends as the index of the last statement appended, or as
                    ' SQL_A.Count when the list ran out.
                    For F_L = 0 To ROWCOUNT
                        F_I = I + F_L
                        If F_I >= SQL_A.Count Then I = F_I : Exit For

                        SQL_Q.Append(SQL_A(F_I) + NewLineConst)

                        ' The length check runs after appending, so a batch can exceed
                        ' MAX_QUERY_LEN by its final statement. A batch always contains at least
                        ' one statement.
                        If SQL_Q.Length >= MyParams.MAX_QUERY_LEN Then
                            Exit For
                        End If
                    Next

                    ' All statements of the batch, separated by NewLineConst, go to the server in
                    ' a single call.
                    SQLobj.ExecuteSQL(SQL_Q.ToString, False)
                    SQL_Q.Length = 0

                    ' The outer For adds one after this assignment, so the next batch starts right
                    ' after the last statement sent, with no overlap or gap.
                    I = F_I
                    If SQLobj.SQL_Status = "ОК" Then
                        ' The snapshot is stored only after ExecuteSQL reports success, so rows
                        ' from a failed batch still differ from their snapshot and are rebuilt on
                        ' the next run. The range covers every statement of this batch, up to
                        ' and including the last one sent.
                        For F_L = StartI To Math.Min(I, SQL_A.Count - 1)
                            MyParams.CashiersList(UI(F_L)).SQL_cashiers_list_Data = SQL_O(F_L)
                        Next
                    End If
                    ' StartI moves past this batch whether or not it succeeded, so a failed
                    ' batch's rows are not marked as exported.
                    StartI = I + 1
                Next

                ' The lists are cleared and released once every batch has run.
                SQL_A.Clear() : SQL_A = Nothing
                SQL_O.Clear() : SQL_O = Nothing
                UI.Clear() : UI = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

End Class

End Namespace
