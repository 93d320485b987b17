' Prepares JSON fragments for the web side and MySQL upsert statements for syncing tariffs and
' cashiers. AddParam and GetDropboxSB append escaped key/value pairs to a StringBuilder owned by
' the caller. MakeTarifString flattens one tariff into an object array and compares it with the
' snapshot last stored on that tariff. Only when they differ does it add the index, the array and
' an INSERT ... ON DUPLICATE KEY UPDATE statement to three parallel lists. ExportCashiers2 fills
' the same kind of lists through MakeCashierString and runs the statements in batches. After each
' successful batch it copies the arrays back, so unchanged rows are skipped on the next run.
Imports System.Runtime.Serialization.Formatters.Binary
Imports ZentaLia.FindIndexCore
Imports Newtonsoft.Json
Namespace ZentaLia

    Partial Class NewWeb

#Region "----- Base Stuff -----"

        ''' <summary>
        ''' Appends one "name":value pair. Strings are quoted and escaped and booleans are
        ''' lowercased. Single and Decimal values have commas turned into dots, so a Decimal 12,5
        ''' under a comma culture becomes 12.5. Any other type is appended unquoted through its
        ''' default string conversion. Exceptions are logged and not rethrown.
        ''' </summary>
        Sub AddParam(ByRef SB As Text.StringBuilder, ParamName As String, ParamValue As Object, Optional AddComma As Boolean = True)
            Try

                If TypeOf ParamValue Is String Then
                    ' Backslashes are doubled before the quotes, apostrophes and newlines are
                    ' replaced, so the backslashes added by the later replacements are not doubled
                    ' again.
                    ParamValue = """" & EncodeJSON(ParamValue).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'").Replace(NewLineConst, "\\n") & """"
                ElseIf TypeOf ParamValue Is Boolean Then
                    ParamValue = ParamValue.ToString.ToLower
                ElseIf TypeOf ParamValue Is Single Or TypeOf ParamValue Is Decimal Then
                    ParamValue = ParamValue.ToString.Replace(",", ".")
                End If
                SB.Append("""" & EncodeJSON(ParamName).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """:" & ParamValue & If(AddComma, ",", ""))

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub


        ''' <summary>
        ''' Writes a plain value field plus a companion "&lt;name&gt;OBJ" object whose Option array
        ''' lists text/value pairs. tmpSB is built from Obj only when it is Nothing, so a caller
        ''' that passes the same builder again reuses the option list without re-walking Obj. Obj is
        ''' indexed with UBound, so it must be an array.
        ''' </summary>
        Sub GetDropboxSB(ByRef SB As Text.StringBuilder, Obj As Object, ParamName As String, ParamValue As String, ByRef tmpSB As Text.StringBuilder, Optional AddComma As Boolean = True)
            Try


                If IsNothing(tmpSB) Then
                    tmpSB = New Text.StringBuilder
                    For i As Integer = 0 To UBound(Obj, 1)
                        If TypeOf Obj(i) Is String Then
                            Dim tmpS As String = EncodeJSON(Obj(i)).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'")
                            tmpSB.Append("{""text"":""" & tmpS & """, ""value"":""" & tmpS & """},")
                        ElseIf TypeOf Obj(i) Is MasterInfo Then
                            ' MasterInfo items show FIO2 as text. Their GUID is emitted unquoted,
                            ' unlike the quoted value used for string items.
                            tmpSB.Append("{""text"":""" & EncodeJSON(Obj(i).FIO2).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """, ""value"":" & Obj(i).GUID & "},")
                        Else
                            tmpSB.Append("{""text"":""" & EncodeJSON(Obj(i).Name).Replace("\", "\\").Replace("""", "\\""").Replace("'", "\'") & """, ""value"":" & Obj(i).GUID & "},")
                        End If
                    Next
                End If
                ParamName = EncodeJSON(ParamName).Replace("\", "\\").Replace("""", "\\""")
                SB.Append("""" & ParamName & """:""" & EncodeJSON(ParamValue).Replace("\", "\\").Replace("""", "\\""") & """,")
                ' The trailing comma is trimmed. For example, items "A" and "B" give
                ' {"Option":[{"text":"A", "value":"A"},{"text":"B", "value":"B"}]}.
                SB.Append("""" & ParamName & "OBJ"":{""Option"":[" & tmpSB.ToString.TrimEnd(","c) & "]")
                ' Closes the OBJ object. The final comma is added only when AddComma is set, so
                ' the last field of an object can omit it.
                SB.Append("}" & If(AddComma, ",", ""))


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub
#End Region


#Region "----- Apply Tarifs ----"


        ''' <summary>
        ''' Builds the row for tariff TIND. It appends to SQL_O, UI and SQL_A only when the row
        ''' differs from T.SQL_tarifs_list_Data or Forced is set. The caller is expected to write
        ''' the returned arrays back after a successful write, as ExportCashiers2 does for cashiers.
        ''' </summary>
        Sub MakeTarifString(TIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)
            Try
                ' Leaves all three lists untouched during shutdown.
                If ExitInitialized Then Exit Sub
                Dim tdt1 As Date = Now()
                Dim T As TarifInfo = MyParams.Tarifs(TIND)

                Dim ChangeTo As New Text.StringBuilder
                ' This marker value decides the branch. If it is not in TarifsToChange, only the
                ' listed non-archived tariffs are offered, followed by T itself. If it is present,
                ' every non-archived tariff is offered, plus any archived ones that are listed.
                If T.TarifsToChange.IndexOf(12211221122112L) < 0 Then
                    For i As Integer = 0 To MyParams.Tarifs.Count - 1
                        If Not MyParams.Tarifs(i).Archive Then
                            If T.TarifsToChange.IndexOf(MyParams.Tarifs(i).GUID) > -1 Then
                                ' Entries are separated by "||". A nonzero ChangeTarifCost adds a
                                ' "*-*" marker and the cost with the currency name.
                                ChangeTo.Append(MyParams.Tarifs(i).Name & If(MyParams.Tarifs(i).ChangeTarifCost > 0, "*-*  (" & Strings_WEB(881) & " - " & MyParams.Tarifs(i).ChangeTarifCost & " " & MyParams.CurrencyName & ")", "") & "||")
                            End If
                        End If
                    Next
                    ' The current tariff goes last and has no trailing separator, so the string
                    ' never ends in "||" on this branch.
                    ChangeTo.Append(T.Name & If(T.ChangeTarifCost > 0, "*-*  (" & Strings_WEB(881) & " - " & T.ChangeTarifCost & " " & MyParams.CurrencyName & ")", ""))
                Else
                    For i As Integer = 0 To MyParams.Tarifs.Count - 1
                        ' Archived tariffs appear only when explicitly listed.
                        If Not MyParams.Tarifs(i).Archive OrElse T.TarifsToChange.IndexOf(MyParams.Tarifs(i).GUID) > -1 Then
                            ChangeTo.Append(MyParams.Tarifs(i).Name & If(MyParams.Tarifs(i).ChangeTarifCost > 0, "*-*  (" & Strings_WEB(881) & " - " & MyParams.Tarifs(i).ChangeTarifCost & " " & MyParams.CurrencyName & ")", "") & "||")
                        End If
                    Next
                End If





                Dim T_ As TurboInfo = T.Turbo
                Dim cc As String = T.ChangeTarifCost
                Dim ts As String

                ' For TurboType 0 the percentage becomes a multiplier: TurboProzRx 50 gives
                ' 50/100+1 = 1.5. Other types use the raw value. Both round to one decimal away
                ' from zero, so 1.25 becomes 1.3.
                If T_.TurboType = 0 Then ts = String.Format(Strings_WEB(883), Math.Round(T_.TurboProzRx / 100 + 1, 1, MidpointRounding.AwayFromZero)) Else ts = String.Format(Strings_WEB(981), Math.Round(T_.TurboProzRx, 1, MidpointRounding.AwayFromZero))
                Dim tlen As String = T_.TurboLen & " " & Strings_WEB(882)
                Dim tpause As String = ""
                ' The pause stays an empty string when it is zero.
                If T_.TurboPause <> 0 Then tpause = T_.TurboPause & " " & Strings_WEB(882)

                Dim tcost As String = T_.TurboCost & " " & EscapeString(MyParams.CurrencyName)
                Dim dcost As String = T.DayCost & " " & EscapeString(MyParams.CurrencyName)
                Dim pport As String = T.PortPay & " " & EscapeString(MyParams.CurrencyName)
                ' Without MySQL the description is cut to its first 254 characters. Mid is
                ' 1-based.
                Dim tdescr As String = EscapeString(If(MyParams.UseMySQL, T.TarifDescr, Mid(T.TarifDescr, 1, 254))).Replace(NewLineConst, "")

                Dim TikInd As Integer = If(TIND > -1, FindTikIndex(T.LinkedToTik, -1, True), -1)

                Dim FromPool1 As New Text.StringBuilder
                Dim FromPool2 As New Text.StringBuilder
                Dim iPoolIndex1 As Integer = 0, iPoolIndex2 As Integer = 0
                Dim PoolLen As Integer = 0
                PoolLen = UsersArray.Count
                ' The fast free-IP check is used once there are more than 200 users.
                Dim UseFastCheck As Boolean = PoolLen > 200

                For i As Integer = 0 To 9
                    ' Asks each of the two linked pools for ten free addresses, numbered 0 to 9.
                    ' These form comma-joined lists ff1 and ff2.
                    FromPool1.Append(GetFirstFreeIP(True, T.LinkedPoolGUID, i, Nothing, Nothing, Nothing, Nothing, UseFastCheck, iPoolIndex1) & ",")
                    FromPool2.Append(GetFirstFreeIP(True, T.LinkedPoolGUID2, i, Nothing, Nothing, Nothing, Nothing, UseFastCheck, iPoolIndex2) & ",")
                Next
                Dim ff1 As String = FromPool1.ToString.TrimEnd(","c)
                Dim ff2 As String = FromPool2.ToString.TrimEnd(","c)

                FromPool1.Length = 0 : FromPool1 = Nothing

                FromPool2.Length = 0 : FromPool2 = Nothing

                ' Element positions match the column order of the INSERT, and the snapshot
                ' comparison below is also done by index. A new field must therefore be placed at
                ' the same position in V, in the column list and in the VALUES part. Numeric
                ' values have decimal commas turned into dots so the SQL text parses.
                Dim V() As Object = {EscapeString(T.Name), ts.Replace(",", "."), T_.TurboType, tlen.Replace(",", "."), tpause, tcost.Replace(",", "."), T.TurboEnabled, T.DelayedFee.DelayedFeeAddMoney.ToString.Replace(",", "."),
                    T.DelayedFee.DelayedFeeAddDays, T.DelayedFeeEnabled, T.DelayedFee.DelayedFeeLen.ToString.Replace(",", "."), EscapeString(ChangeTo.ToString).Replace(NewLineConst, ""),
                    T.ChangeTarifCost.ToString.Replace(",", "."), tdescr, T.GUID, dcost.Replace(",", "."), pport.Replace(",", "."), ff1, ff2,
                    T.Reserving.ReservingCost.ToString.Replace(BadDecimalSeparator, GoodDecimalSeparator), T.Reserving.MaxReservingDays, T.Reserving.MinReservingDays, T.DefInterface, Int(T.Reserving.StartAtFeeDate),
                    If(T.Information.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(T.Information)), ""), TIND, Int(T.Reserving.CanSetStartDate), Math.Round(T.Reserving.PaySize, 2, MidpointRounding.AwayFromZero).ToString.Replace(",", "."),
                    Int(T.UseFriendlyAccess), T.FriendlyAccess.FriendlyPeriod.ToString.Replace(",", "."), T.FriendlyAccess.FriendlyMaxStartCount, EscapeString(T.FriendlyAccess.Comment), Int(T.FriendlyAccess.FriendlyInformer), EscapeString(T.FriendlyAccess.Name)}

                Dim tdt As Single = (Now - tdt1).TotalSeconds
                ' With no snapshot, or when forced, the row is always queued. Otherwise each
                ' element is compared, and the first mismatch jumps to cc1. If all match, the sub
                ' exits without adding anything.
                If Not (IsNothing(T.SQL_tarifs_list_Data) Or Forced) Then
                    For i As Integer = 0 To V.Length - 1
                        If T.SQL_tarifs_list_Data(i) <> V(i) Then GoTo cc1
                    Next
                    Exit Sub
                End If
cc1:
                ' All three lists grow together, so the same index links the tariff, its snapshot
                ' and its statement.
                UI.Add(TIND)
                SQL_O.Add(V)

                ' The upsert relies on a unique key in the table. On conflict it overwrites every
                ' column with the new values. V(32) is the only value written without quotes.
                SQL_A.Add("INSERT INTO `tarifs` (`tarif_name`, `turbo_value`, `turbo_type`, `turbo_len`, `turbo_pause`, `turbo_cost`, `turbo_enabled`, `promisepay_addmoney`, `promisepay_adddays`, `promisepay_enabled`," &
                    "`promisepay_len`, `followingtarifs`, `changetarifcost`, `tarifdescr`, `tarif_guid`, `user_pay`, `port_pay`, `first_free_ip`, `first_free_ip2`, `reserving_cost`, `reserving_max_days`," &
                    "`reserving_min_days`, `usr_interface`, `reserving_start_at_fee_date`, `information`, `display_index`, `reserving_can_set_date`, `reserving_cost2`, `use_temporary_access`, `temporary_access_length`," &
                    "`temporary_access_count_limit`, `temporary_access_description`, `temporary_access_informer`, `temporary_access_name`) VALUES ('" & V(0) & "', '" & V(1) & "', '" & V(2) & "', '" & V(3) & "', '" & V(4) & "', '" & V(5) & "', '" & V(6) & "', '" & V(7) & "', '" & V(8) & "', '" & V(9) & "', '" & V(10) & "', '" & V(11) & "', '" & V(12) & "', '" & V(13) & "', '" & V(14) & "', '" & V(15) & "', '" & V(16) & "', '" & V(17) & "', '" & V(18) & "', '" & V(19) & "', '" & V(20) & "', '" & V(21) & "', '" & V(22) & "', '" & V(23) & "','" & V(24) & "','" & V(25) & "', '" & V(26) & "', '" & V(27) & "', '" & V(28) & "', '" & V(29) & "', '" & V(30) & "', '" & V(31) & "', " & V(32) & ", '" & V(33) & "')" &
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


            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub


        ''' <summary>
        ''' Syncs cashiers to the database. Only changed rows are sent, and a cashier's stored
        ''' snapshot is updated only if its batch succeeds.
        ''' </summary>
        Sub ExportCashiers2(SQLobj As SQL)
            Try


                ' The activity time is stamped even when the connection check fails just after.
                LastDBactivity = Now()
                If Not SQLobj.isConnected Then Exit Sub
                SQLobj.SQL_Status = ""
                Dim SQL_A As New List(Of String)
                Dim SQL_O As New List(Of Object)
                Dim UI As New List(Of Integer)
                ' The reverse order does not affect mapping, because UI records each cashier's
                ' real index.
                For i As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                    MakeCashierString(i, SQL_O, UI, SQL_A, False)
                Next


                If SQL_A.Count > 0 Then
                    Dim SB As New Text.StringBuilder
                    Dim iStart As Integer = 0


                    ' Integer division sets how many statements go into one batch. The inner loop
                    ' runs from 0 to this value inclusive, so a batch holds up to
                    ' MAX_BIGLOOP_SIZE+1 statements. It ends early after the statement that brings
                    ' SB to MAX_QUERY_LEN.
                    Dim MAX_BIGLOOP_SIZE As Integer = MyParams.MAX_QUERY_SIZE \ 3
                    'Делаем выборки
                    For iBigLoop As Integer = 0 To SQL_A.Count - 1
                        Dim iStop As Integer = 0
                        For i As Integer = 0 To MAX_BIGLOOP_SIZE
                            iStop = iBigLoop + i
                            ' When the end of the list is reached, iBigLoop jumps past it, so the
                            ' outer loop finishes after this batch.
                            If iStop >= SQL_A.Count Then
                                iBigLoop = iStop : Exit For
                            End If
                            SB.Append(SQL_A(iStop) & NewLineConst)
                            If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                        Next


                        SQLobj.ExecuteSQL(SB.ToString, False)
                        SB.Length = 0
                        ' Setting iBigLoop to iStop lets the outer Next move to the first unsent
                        ' statement. For example, with 5 statements and a batch of 2, the batches
                        ' cover 0–1, 2–3 and then 4. In the last batch iStop reaches 5 and the Min
                        ' below keeps the range at 4.
                        iBigLoop = iStop
                        ' Only the exact status "ОК" counts as success. A failed batch leaves its
                        ' snapshots unchanged, so those rows are sent again on the next run.
                        If SQLobj.SQL_Status = "ОК" Then
                            For iInsert As Integer = iStart To Math.Min(iBigLoop, SQL_A.Count - 1)
                                MyParams.CashiersList(UI(iInsert)).SQL_cashiers_list_Data = SQL_O(iInsert)
                            Next
                        End If


                        ' The next batch's snapshot range starts right after the last statement
                        ' sent.
                        iStart = iBigLoop + 1
                    Next


                    ' The lists are local, so clearing them here only releases memory sooner.
                    SQL_A.Clear() : SQL_A = Nothing
                    SQL_O.Clear() : SQL_O = Nothing
                    UI.Clear() : UI = Nothing
                End If


            Catch ex As Exception
                ' Errors are logged, and any snapshots already copied for earlier batches stay in
                ' place.
                ErrorToLog(ex, "", False, False, False)
            End Try
        End Sub

#End Region


    End Class
End Namespace
