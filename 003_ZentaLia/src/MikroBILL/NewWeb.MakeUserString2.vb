' Turns one billing user into SQL text for the `search_tags` table and queues a statement into the
' caller's list only when the generated text differs from what was last queued for that user. The
' profile columns and the configured custom `field_<GUID>` columns go into a full INSERT … ON
' DUPLICATE KEY UPDATE. The fast-changing columns (IP, online flag, traffic, speeds, activity
' time) go into a smaller UPDATE. Hash codes of each generated string are kept on
' `Usr.ActiveState` between calls as change markers. A label-based loop decides which statements
' to emit, using a `Cont` flag and a -1 sentinel so the upsert is built at most once per call.
Imports Newtonsoft.Json
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Namespace ZentaLia
Partial Class NewWeb
    ''' <summary>
    ''' Appends zero, one or two statements to `SQL_A`. `Forced` skips the first change check on the
    ''' profile text and always builds the upsert. The upsert is still queued only if its text
    ''' differs from the last queued one.
    ''' </summary>
    <STAThread()>
    Public Sub MakeUserString2(Usr As User, ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)

        ' Any exception is logged and ends the call. Nothing has been added to `SQL_A` until the
        ' building steps are finished, so a failure queues nothing.
        Try

            ' A user whose `RemovedDate` is anything other than `Date.MaxValue` counts as removed
            ' and never produces SQL. The same early exit happens once `ExitInitialized` is set.
            If ExitInitialized Or Usr.Billing.RemovedDate <> Date.MaxValue Then Exit Sub

            ' Four fragments are built in step, one entry per configured field in the same order.
            ' They hold column names for the INSERT, values for the INSERT, ON DUPLICATE KEY
            ' assignments, and plain `col = 'value'` assignments that are only hashed as part of
            ' the profile UPDATE text.
            Dim FieldsNames As New System.Text.StringBuilder
            Dim FieldsValues As New System.Text.StringBuilder
            Dim FieldsUpdate As New System.Text.StringBuilder
            Dim FieldsUpdateClear As New System.Text.StringBuilder
            ' Records each GUID whose column name has been emitted, so a field returned by the
            ' lookup can be checked against the columns already listed.
            Dim AddedGUID As New List(Of Long)

            'добавим поля перечисленные в настройках. 
            'Они должны совпадать в таблице search_tags
            'имя полей в этой таблице 'field_' + ID поля в настройках
            If MyParams.FieldsList.Count > 0 Then
                ' Each fragment starts with ", " so it can be glued straight after the last fixed
                ' column or value. When no entry is added, the trimming further down reduces ", "
                ' to an empty string.
                FieldsNames.Append(", ")
                FieldsValues.Append(", ")
                FieldsUpdate.Append(", ")
                FieldsUpdateClear.Append(", ")
                ' Walks the settings list from last to first. All four fragments use this same
                ' order, which keeps the Nth name aligned with the Nth value and update.
                For i = MyParams.FieldsList.Count - 1 To 0 Step -1
                    Dim FieldVal As String = ""
                    Dim MyField = MyParams.FieldsList(i)
                    ' The column name is emitted before the user is searched. A configured field
                    ' therefore always gets a column, and a value is supplied for it either from
                    ' the user or as ''.
                    FieldsNames.Append("`field_" & MyField.GUID & "`, ")
                    AddedGUID.Add(MyField.GUID)
                    ' Returns Nothing when this user has no value for the configured field. That
                    ' case is handled in the Else branch, which writes an empty string.
                    Dim EAddFld = FindIndexCore.FindFieldInUser(Usr, MyField.GUID)
                    If Not IsNothing(EAddFld) Then
                        Dim TTT As Boolean = False
                        Dim FieldName As String = ""
                        Try
                            ' Checks that the returned field's GUID is among the columns already
                            ' named. On a miss, `Continue For` skips the rest of this iteration,
                            ' including the value and the clear entry.
                            If AddedGUID.IndexOf(EAddFld.FieldGUID) < 0 Then Continue For
                            FieldName = "field_" & EAddFld.FieldGUID
                            Select Case EAddFld.FieldType
                                ' Text-like types are escaped and quoted as they are. On a
                                ' repeated key, their column takes the new row's value through
                                ' VALUES().
                                Case FieldTypeInfo.TextValue, FieldTypeInfo.ListValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                                    Dim T1 As String = EscapeString(EAddFld.FieldValue)
                                    FieldVal = T1
                                    FieldsValues.Append("'" & T1 & "', ")
                                    FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    TTT = True
                                Case FieldTypeInfo.NumValue
                                    ' The value is still sent quoted, but a decimal comma is
                                    ' swapped for a dot, so "12,5" is written as '12.5'.
                                    Dim T1 As String = EscapeString(EAddFld.FieldValue).Replace(",", ".")
                                    FieldVal = T1
                                    FieldsValues.Append("'" & T1 & "', ")
                                    FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    TTT = True
                                Case FieldTypeInfo.File
                                    ' A file value is used only when it is an array with more than
                                    ' one element, and only element 0 is stored. A single-element
                                    ' array or a scalar leaves `TTT` False, so '' is written.
                                    If IsArray(EAddFld.FieldValue) Then
                                        If EAddFld.FieldValue.Length > 1 Then
                                            Dim T1 As String = EscapeString(EAddFld.FieldValue(0))
                                            FieldVal = T1
                                            FieldsValues.Append("'" & T1 & "', ")
                                            FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                            TTT = True
                                        End If
                                    End If
                                Case FieldTypeInfo.DateValue
                                    If IsDate(EAddFld.FieldValue) Then
                                        Dim TDate As Date = EAddFld.FieldValue
                                        ' Dates go out as text in the sortable form
                                        ' year-month-day, a literal T, then hours:minutes:seconds.
                                        ' A value that fails `IsDate` falls through to the
                                        ' empty-string handling.
                                        Dim T1 As String = TDate.ToString("yyyy-MM-ddTHH:mm:ss")
                                        FieldVal = T1
                                        FieldsValues.Append("'" & T1 & "', ")
                                        FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                        TTT = True
                                    End If
                                Case FieldTypeInfo.FlagValue
                                    ' The flag is converted with `CStr` first, so whatever Boolean
                                    ' or numeric text it holds is stored as a quoted string.
                                    Dim T1 As String = EscapeString(CStr(EAddFld.FieldValue))
                                    FieldVal = T1
                                    FieldsValues.Append("'" & T1 & "', ")
                                    FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    TTT = True
                                Case FieldTypeInfo.Stock
                                    If IsArray(EAddFld.FieldValue) Then
                                        Dim TT As String = ""
                                        Dim ii As Integer = 0
                                        For Each v In EAddFld.FieldValue
                                            ' Only the first three elements are joined, because
                                            ' the loop exits when the counter passes 2.
                                            If ii > 2 Then Exit For
                                            ' Numeric parts get a dot decimal separator, and every
                                            ' part is followed by "**". For example, {3, "pcs",
                                            ' 10} becomes "3**pcs**10**" before the trim below.
                                            TT &= If(IsNumeric(v), v.ToString.Replace(",", "."), v) & "**"
                                            ii += 1
                                        Next
                                        ' Removes the trailing "**" separator. An empty array
                                        ' gives "", which is too short to trim and is stored as
                                        ' ''.
                                        If TT.Length > 2 Then TT = TT.Substring(0, TT.Length - 2)
                                        TT = EscapeString(TT)
                                        FieldVal = TT
                                        FieldsValues.Append("'" & TT & "', ")
                                        FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                        TTT = True
                                    Else
                                        ' A stock value that is not an array is cleared both in
                                        ' the inserted row and in the update of an existing row.
                                        FieldsValues.Append("'', ")
                                        FieldsUpdate.Append("`" & FieldName & "` = '', ")
                                        TTT = True
                                    End If
                                Case FieldTypeInfo.Speed
                                    Dim TT As String = ""
                                    ' Stored as "<rx> / <tx>" from the field's own speed object,
                                    ' or as '' when that object is Nothing.
                                    If Not IsNothing(EAddFld.SpeedField) Then TT = EAddFld.SpeedField.CurRx & " / " & EAddFld.SpeedField.CurTx
                                    TT = EscapeString(TT)
                                    FieldVal = TT
                                    FieldsValues.Append("'" & TT & "', ")
                                    FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    TTT = True
                                Case Else
                                    ' Any other type stores element 0 when the value is an array,
                                    ' or the value itself otherwise, escaped and quoted.
                                    If IsArray(EAddFld.FieldValue) Then
                                        Dim T1 As String = EAddFld.FieldValue(0)
                                        T1 = EscapeString(T1)
                                        FieldVal = T1
                                        FieldsValues.Append("'" & T1 & "', ")
                                        FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    Else
                                        Dim T1 As String = EAddFld.FieldValue
                                        T1 = EscapeString(T1)
                                        FieldVal = T1
                                        FieldsValues.Append("'" & T1 & "', ")
                                        FieldsUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    End If
                                    TTT = True
                            End Select
                        Catch ex As Exception
                            ' A failure while reading one field is logged and only affects that
                            ' field. `TTT` stays False, so the block below still writes '' and
                            ' keeps the column and value counts equal.
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' `TTT` is False either when the type's condition was not met (for
                        ' example, a file array that is too short) or when an exception occurred.
                        ' In both cases '' is written.
                        If Not TTT Then
                            FieldsValues.Append("'', ")
                            FieldsUpdate.Append("`" & FieldName & "` = '', ")
                        End If
                        ' This entry records the user's actual value, or "" when none was
                        ' produced. It goes only into the profile UPDATE text, so changing a
                        ' custom field value changes that text's hash.
                        FieldsUpdateClear.Append("`field_" & MyField.GUID & "` = '" & FieldVal & "',")
                    Else
                        ' The user lacks this field, so the new row gets '' and an existing row's
                        ' column is blanked. No entry is added to the clear fragment.
                        Dim FieldName As String = "field_" & MyField.GUID
                        FieldsValues.Append("'', ")
                        FieldsUpdate.Append("`" & FieldName & "` = '', ")
                    End If
                Next
            End If

            Dim Logins As New System.Text.StringBuilder
            Dim IPs As New System.Text.StringBuilder
            Dim MACs As New System.Text.StringBuilder

            ' Each IP/MAC pair contributes one entry to each of the three lists. Entries are
            ' ";"-terminated, so with two pairs Logins becomes "main;extra;".
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                Dim imac = Usr.Autorize.IP_MAC(i)
                If i = 0 Then
                    'запишем в строку Login первой пары IP/MAC основной логин 
                    'а для всех остальных - дополнительный 
                    Logins.Append(Usr.Autorize.Login & ";")
                Else
                    ' Pairs after the first carry their own additional credential, and that login
                    ' is used instead of the main one.
                    Logins.Append(imac.AdditionalCrendential.Login & ";")
                End If
                IPs.Append(imac.IP & ";")
                MACs.Append(imac.MAC & ";")
            Next

            ' The divisor for the traffic counters is `Kbit_Size` squared. With a setting of 1024
            ' it is 1048576, so 5242880 counted units become 5.
            Dim MbS As Long = MyParams.Kbit_Size * MyParams.Kbit_Size

            ' Every text value is passed through `EscapeString` once here and then placed between
            ' single quotes in both statements.
            Dim StrClient As String = EscapeString(Usr.Autorize.Client)
            Dim StrLogin As String = EscapeString(Logins.ToString)
            Dim StrFIO As String = EscapeString(Usr.PersonalInfo.FIO2)
            Dim StrMail As String = EscapeString(Usr.PersonalInfo.Mail)
            Dim StrMobTel As String = EscapeString(Usr.PersonalInfo.MobileTel)
            Dim StrTarif As String = EscapeString(Usr.Billing.Tarif.Name)
            Dim StrGroup As String = EscapeString(Usr.Billing.Group.Name)
            ' Trailing ";" is stripped from IPs and MACs but not from the login list, so
            ' "ipA;ipB;" is stored as "ipA;ipB".
            Dim StrIPs As String = EscapeString(IPs.ToString.TrimEnd(";"))
            Dim StrMACs As String = EscapeString(MACs.ToString.TrimEnd(";"))
            Dim StrContract As String = EscapeString(Usr.PersonalInfo.Contract)
            Dim StrAddress As String = EscapeString(Usr.PersonalInfo.Address)
            Dim StrAddress2 As String = EscapeString(Usr.PersonalInfo.Address2)
            Dim StrComments As String = EscapeString(Usr.PersonalInfo.Comments)
            Dim StrComments2 As String = EscapeString(Usr.PersonalInfo.Comments2)
            Dim StrComments3 As String = EscapeString(Usr.PersonalInfo.Comments3)
            Dim StrComments4 As String = EscapeString(Usr.PersonalInfo.Comments4)
            Dim StrCompany As String = EscapeString(Usr.PersonalInfo.Company)
            Dim StrHometel As String = EscapeString(Usr.PersonalInfo.HomeTel)
            Dim StrPrincipal As String = EscapeString(Usr.PersonalInfo.Principal)
            Dim StrLegalAddress As String = EscapeString(Usr.PersonalInfo.LegalAddress)
            Dim StrMailingAddress As String = EscapeString(Usr.PersonalInfo.MailingAddress)
            Dim StrBillingAddress As String = EscapeString(Usr.PersonalInfo.BillingAddress)
            Dim StrLS As String = EscapeString(Usr.PersonalInfo.LS)
            Dim StrRS As String = EscapeString(Usr.PersonalInfo.RS)
            Dim StrINN As String = EscapeString(Usr.PersonalInfo.INN)

            ' Dates are stored as integer Unix times after passing through the project's range
            ' check. Both statements then hold plain numbers in these columns.
            Dim NumDate1 As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Autorize.StartDate))
            Dim NumDate2 As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Autorize.StopDate))
            Dim NumActiveTime As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.ActiveState.LastActiveTime))
            Dim NumReplanishTime As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Billing.LastCashAdd))
            Dim NumCreationTime As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Billing.CreationDate))

            ' Rounded to two decimals and given a dot separator so the number is a valid SQL
            ' literal under any culture. With a divisor of 1048576, 3670016 becomes "3.5".
            Dim StrTDOne As String = Math.Round(Usr.DayTrafLimits.CurDayTraffic / MbS, 2).ToString.Replace(",", ".")
            Dim StrTDTwo As String = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / MbS, 2).ToString.Replace(",", ".")
            Dim StrTMOne As String = Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / MbS, 2).ToString.Replace(",", ".")
            Dim StrTMTwo As String = Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / MbS, 2).ToString.Replace(",", ".")
            Dim StrTOne As String = Math.Round(Usr.Billing.Traffic / MbS, 2).ToString.Replace(",", ".")
            Dim StrTTwo As String = Math.Round(Usr.Billing.TrafficOut / MbS, 2).ToString.Replace(",", ".")
            ' Money values are cut to two decimals by `TrimDigit` and written with a dot
            ' separator, unquoted.
            Dim StrPersonalFee As String = TrimDigit(Usr.Billing.PersonalFee, 2).ToString.Replace(",", ".")
            Dim StrPersonalCredit As String = TrimDigit(Usr.Billing.PersonalCredit, 2).ToString.Replace(",", ".")
            Dim PromisedPay As Integer = Int(IsPromisedPay(Usr, 0, False, False))
            Dim StrBalance As String = TrimDigit(Usr.Billing.Money, 2).ToString.Replace(",", ".")
            Dim NumDaysToStop2 As Integer = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.ActiveState.DaysToStop2))
            ' With no money account object the name column is written as an empty string.
            Dim MoneyAccountName = If(Not IsNothing(Usr.Billing.MoneyAccountObj), EscapeString(Usr.Billing.MoneyAccountObj.Name), "")
            Dim RecomendedPay = TrimDigit(Usr.Billing.RecomendedPay, 2).ToString.Replace(",", ".")

            ' A "+" in the text, as in exponent notation such as "1E+16", makes the code fall back
            ' to `Math.Round` of the raw credit.
            If StrPersonalCredit.Contains("+") Then StrPersonalCredit = Math.Round(Usr.Billing.PersonalCredit, 2)
            ' Texts longer than 15 characters are cut to their first 14, and then any trailing
            ' zeros are dropped.
            If StrPersonalCredit.Length > 15 Then StrPersonalCredit = Mid(StrPersonalCredit, 1, 14).TrimEnd("0")

            ' `TrimEnd` removes the final space, then the comma. ", `field_5`, `field_3`, "
            ' becomes ", `field_5`, `field_3`", and a bare ", " becomes "".
            Dim StrNamesAdd As String = FieldsNames.ToString.TrimEnd.TrimEnd(",")
            Dim StrValuesAdd As String = FieldsValues.ToString.TrimEnd.TrimEnd(",")
            Dim StrFieldsUpdateAdd As String = FieldsUpdate.ToString.TrimEnd.TrimEnd(",")
            Dim StrFieldsUpdateClear As String = FieldsUpdateClear.ToString.TrimEnd.TrimEnd(",")

            ' A forced call jumps straight to the upsert. The profile hash has not been computed
            ' at this point, so `_base_user_clear2` still holds its default of zero.
            If Forced Then GoTo 7
            ' Set to True once the upsert has been built. Later jumps back to labels 4 and 6 then
            ' cannot build it a second time in the same call.
            Dim Cont As Boolean = False
4:
            ' This UPDATE is never queued. Its text, including the custom-field clear entries, is
            ' only hashed to detect a change in the user's profile data.
            Dim UpBase_Full As String = "UPDATE `search_tags` SET " &
                    "`client` = '" & StrClient & "', " &
                    "`login` = '" & StrLogin & "', " &
                    "`fio` = '" & StrFIO & "', " &
                    "`email` = '" & StrMail & "', " &
                    "`tel` = '" & StrMobTel & "', " &
                    "`tariff` = '" & StrTarif & "', " &
                    "`group` = '" & StrGroup & "', " &
                    "`mac` = '" & StrMACs & "', " &
                    "`contract` = '" & StrContract & "', " &
                    "`address` = '" & StrAddress & "', " &
                    "`address2` = '" & StrAddress2 & "', " &
                    "`comment` = '" & StrComments & "', " &
                    "`comment2` = '" & StrComments2 & "', " &
                    "`comment3` = '" & StrComments3 & "', " &
                    "`comment4` = '" & StrComments4 & "', " &
                    "`company` = '" & StrCompany & "', " &
                    "`principal` = '" & StrPrincipal & "', " &
                    "`legal_address` = '" & StrLegalAddress & "', " &
                    "`mailing_address` = '" & StrMailingAddress & "', " &
                    "`billing_address` = '" & StrBillingAddress & "', " &
                    "`ls` = '" & StrLS & "', " &
                    "`rs` = '" & StrRS & "', " &
                    "`inn` = '" & StrINN & "', " &
                    "`state` = " & Int(Usr.Billing.StatusON).ToString & ", " &
                    "`date1` = " & NumDate1.ToString & ", " &
                    "`date2` = " & NumDate2.ToString & ", " &
                    "`limits_rx` = " & Usr.Billing.SetRx.ToString & ", " &
                    "`limits_tx` = " & Usr.Billing.SetTx.ToString & ", " &
                    "`replanish_time` = " & NumReplanishTime.ToString & ", " &
                    "`creation_time` = " & NumCreationTime.ToString & ", " &
                    "`personal_fee` = " & StrPersonalFee & ", " &
                    "`personal_credit` = " & StrPersonalCredit & ", " &
                    "`days_to_stop` = " & Usr.ActiveState.DaysToStop3.ToString & ", " &
                    "`block_reason` = " & CInt(Usr.Billing.BlockReason).ToString & ", " &
                    "`on_promise_payment` = " & PromisedPay.ToString & ", " &
                    "`pesonal_credit_algorithm` = " & CInt(Usr.Billing.PersonalCreditAlgoritm).ToString & ", " &
                    "`pesonal_fee_algorithm` = " & CInt(Usr.Billing.PersonalFeeAlgoritm).ToString & ", " &
                    "`tarif_guid` = " & Usr.Billing.Tarif.GUID.ToString & ", " &
                    "`group_guid` = " & Usr.Billing.Group.GUID.ToString & ", " &
                    "`balance` = " & StrBalance & ", " &
                    "`days_to_stop2` = " & NumDaysToStop2.ToString & "," &
                    "`money_account_guid` = " & Usr.Billing.MoneyAccount & ", " &
                    "`money_account_name` = '" & MoneyAccountName & "', " &
                    "`recommended_pay` = " & RecomendedPay & "," &
                    "`hometel` = '" & StrHometel & "'," &
                    "`personal_fee_day` = " & Usr.Billing.PersonalFeeDayOfMonth &
                    StrFieldsUpdateClear &
                    " WHERE `shortguid` = " & Usr.Autorize.ShortGUID.ToString & ";"

            Dim _base_user_clear2 As Integer = UpBase_Full.GetHashCode
            ' A different hash means some profile column or custom value changed, so control goes
            ' to the full upsert instead of the smaller UPDATE.
            If Usr.ActiveState._SQL_users_Data2_Clear <> _base_user_clear2 Then GoTo 6
5:
            ' Holds only the columns that change while the user is connected. Queuing just this
            ' statement avoids resending the whole row when only traffic or status moved.
            Dim UpBase_Active As String = "UPDATE `search_tags` SET " &
                    "`ip` = '" & StrIPs & "', " &
                    "`online` = " & Int(Usr.Billing.Connected).ToString & ", " &
                    "`traffic_day_rx` = " & StrTDOne.ToString & ", " &
                    "`traffic_day_tx` = " & StrTDTwo.ToString & ", " &
                    "`traffic_month_rx` = " & StrTMOne.ToString & ", " &
                    "`traffic_month_tx` = " & StrTMTwo.ToString & ", " &
                    "`traffic_rx` = " & StrTOne.ToString & ", " &
                    "`traffic_tx` = " & StrTTwo.ToString & ", " &
                    "`speed_rx` = " & Usr.ActiveState.CurRx.ToString & ", " &
                    "`speed_tx` = " & Usr.ActiveState.CurTx.ToString & ", " &
                    "`activity_time` = " & NumActiveTime.ToString &
                    " WHERE `shortguid` = " & Usr.Autorize.ShortGUID.ToString & ";"
            Dim _base_user_active2 As Integer = UpBase_Active.GetHashCode
            If Usr.ActiveState._SQL_users_Data2_Active <> _base_user_active2 Then
                ' A stored value of -1 means the upsert was just built in this call and already
                ' carries these columns, so the separate UPDATE is not queued.
                If Usr.ActiveState._SQL_users_Data2_Active <> -1 Then
                    Usr.ActiveState._SQL_users_Data2_Active = _base_user_active2
                    ' Remembering the hash before queuing means an unchanged state on the next
                    ' call adds nothing.
                    SQL_A.Add(UpBase_Active)
                Else
                    ' After the upsert, only the active hash is recorded. Control then goes back
                    ' to label 4 so the profile hash is rebuilt and compared once more before
                    ' leaving.
                    Usr.ActiveState._SQL_users_Data2_Active = _base_user_active2
                    GoTo 4
                End If
            End If
            ' Reached when the active text is unchanged, or after the active UPDATE has been
            ' queued. Either way, the call ends without building the upsert.
            GoTo 8
6:
7:
            ' Stores the profile hash from label 4. On a forced first pass this value is still
            ' zero, and the later pass back through label 4 differs and returns here with the real
            ' hash.
            Usr.ActiveState._SQL_users_Data2_Clear = _base_user_clear2
            ' The second arrival here in one call, after `Cont` was set, only needs the hash
            ' update above, so the method ends without rebuilding the upsert.
            If Cont Then Exit Sub
            ' Inserts the whole row keyed by `shortguid`, or updates every column when the key
            ' exists. The column list, the VALUES list and the update list must stay in the same
            ' order, with the custom-field fragments appended last in each.
            Dim UpdateBase_Clear As String = "INSERT INTO `search_tags` (`shortguid`, " &
                    "`client`, " &
                    "`login`, " &
                    "`fio`, " &
                    "`email`, " &
                    "`tel`, " &
                    "`tariff`, " &
                    "`group`, " &
                    "`ip`, " &
                    "`mac`, " &
                    "`contract`, " &
                    "`address`, " &
                    "`address2`, " &
                    "`comment`, " &
                    "`comment2`, " &
                    "`comment3`, " &
                    "`comment4`, " &
                    "`company`, " &
                    "`principal`, " &
                    "`legal_address`, " &
                    "`mailing_address`, " &
                    "`billing_address`, " &
                    "`ls`, " &
                    "`rs`, " &
                    "`inn`, " &
                    "`state`, " &
                    "`online`, " &
                    "`traffic_day_rx`, " &
                    "`traffic_day_tx`, " &
                    "`traffic_month_rx`, " &
                    "`traffic_month_tx`, " &
                    "`traffic_rx`, " &
                    "`traffic_tx`, " &
                    "`date1`, " &
                    "`date2`, " &
                    "`speed_rx`, " &
                    "`speed_tx`, " &
                    "`limits_rx`, " &
                    "`limits_tx`, " &
                    "`activity_time`, " &
                    "`replanish_time`, " &
                    "`creation_time`, " &
                    "`personal_fee`, " &
                    "`personal_credit`, " &
                    "`days_to_stop`, " &
                    "`block_reason`, " &
                    "`on_promise_payment`, " &
                    "`pesonal_credit_algorithm`, " &
                    "`pesonal_fee_algorithm`, " &
                    "`tarif_guid`, " &
                    "`group_guid`, " &
                    "`balance`, " &
                    "`days_to_stop2`, " &
                    "`money_account_guid`, " &
                    "`money_account_name`, " &
                    "`recommended_pay`, " &
                    "`hometel`, " &
                    "`personal_fee_day`" &
                    StrNamesAdd & ") VALUES (" &
                        Usr.Autorize.ShortGUID.ToString & ", '" &
                        StrClient & "', '" &
                        StrLogin & "', '" &
                        StrFIO & "', '" &
                        StrMail & "', '" &
                        StrMobTel & "', '" &
                        StrTarif & "', '" &
                        StrGroup & "', '" &
                        StrIPs & "', '" &
                        StrMACs & "', '" &
                        StrContract & "', '" &
                        StrAddress & "', '" &
                        StrAddress2 & "', '" &
                        StrComments & "', '" &
                        StrComments2 & "', '" &
                        StrComments3 & "', '" &
                        StrComments4 & "', '" &
                        StrCompany & "', '" &
                        StrPrincipal & "', '" &
                        StrLegalAddress & "', '" &
                        StrMailingAddress & "', '" &
                        StrBillingAddress & "', '" &
                        StrLS & "', '" &
                        StrRS & "', '" &
                        StrINN & "', " &
                        Int(Usr.Billing.StatusON).ToString & ", " &
                        Int(Usr.Billing.Connected).ToString & ", " &
                        StrTDOne.ToString & ", " &
                        StrTDTwo.ToString & ", " &
                        StrTMOne.ToString & ", " &
                        StrTMTwo.ToString & ", " &
                        StrTOne.ToString & ", " &
                        StrTTwo.ToString & ", " &
                        NumDate1.ToString & ", " &
                        NumDate2.ToString & ", " &
                        Usr.ActiveState.CurRx.ToString & ", " &
                        Usr.ActiveState.CurTx.ToString & ", " &
                        Usr.Billing.SetRx.ToString & ", " &
                        Usr.Billing.SetTx.ToString & ", " &
                        NumActiveTime.ToString & ", " &
                        NumReplanishTime.ToString & ", " &
                        NumCreationTime.ToString & ", " &
                        StrPersonalFee & ", " &
                        StrPersonalCredit & ", " &
                        Usr.ActiveState.DaysToStop3.ToString & ", " &
                        CInt(Usr.Billing.BlockReason).ToString & ", " &
                        PromisedPay.ToString & ", " &
                        CInt(Usr.Billing.PersonalCreditAlgoritm).ToString & ", " &
                        CInt(Usr.Billing.PersonalFeeAlgoritm).ToString & ", " &
                        Usr.Billing.Tarif.GUID.ToString & ", " &
                        Usr.Billing.Group.GUID.ToString & ", " &
                        StrBalance & ", " &
                        NumDaysToStop2.ToString & "," &
                        Usr.Billing.MoneyAccount & ",'" &
                        MoneyAccountName & "'," &
                        RecomendedPay & ",'" &
                        StrHometel & "','" &
                        Usr.Billing.PersonalFeeDayOfMonth & "'" &
                        StrValuesAdd & ") " &
                    "ON DUPLICATE KEY UPDATE " &
                        "`shortguid` = VALUES(`shortguid`), " &
                        "`client` = VALUES(`client`), " &
                        "`login` = VALUES(`login`), " &
                        "`fio` = VALUES(`fio`), " &
                        "`email` = VALUES(`email`), " &
                        "`tel` = VALUES(`tel`), " &
                        "`tariff` = VALUES(`tariff`), " &
                        "`group` = VALUES(`group`), " &
                        "`ip` = VALUES(`ip`), " &
                        "`mac` = VALUES(`mac`), " &
                        "`contract` = VALUES(`contract`), " &
                        "`address` = VALUES(`address`), " &
                        "`address2` = VALUES(`address2`), " &
                        "`comment` = VALUES(`comment`), " &
                        "`comment2` = VALUES(`comment2`), " &
                        "`comment3` = VALUES(`comment3`), " &
                        "`comment4` = VALUES(`comment4`), " &
                        "`company` = VALUES(`company`), " &
                        "`principal` = VALUES(`principal`), " &
                        "`legal_address` = VALUES(`legal_address`), " &
                        "`mailing_address` = VALUES(`mailing_address`), " &
                        "`billing_address` = VALUES(`billing_address`), " &
                        "`ls` = VALUES(`ls`), " &
                        "`rs` = VALUES(`rs`), " &
                        "`inn` = VALUES(`inn`), " &
                        "`state` = VALUES(`state`), " &
                        "`online` = VALUES(`online`), " &
                        "`traffic_day_rx` = VALUES(`traffic_day_rx`), " &
                        "`traffic_day_tx` = VALUES(`traffic_day_tx`), " &
                        "`traffic_month_rx` = VALUES(`traffic_month_rx`), " &
                        "`traffic_month_tx` = VALUES(`traffic_month_tx`), " &
                        "`traffic_rx` = VALUES(`traffic_rx`), " &
                        "`traffic_tx` = VALUES(`traffic_tx`), " &
                        "`date1` = VALUES(`date1`), " &
                        "`date2` = VALUES(`date2`), " &
                        "`speed_rx` = VALUES(`speed_rx`), " &
                        "`speed_tx` = VALUES(`speed_tx`), " &
                        "`limits_rx` = VALUES(`limits_rx`), " &
                        "`limits_tx` = VALUES(`limits_tx`), " &
                        "`activity_time` = VALUES(`activity_time`), " &
                        "`replanish_time` = VALUES(`replanish_time`), " &
                        "`creation_time` = VALUES(`creation_time`), " &
                        "`personal_fee` = VALUES(`personal_fee`), " &
                        "`personal_credit` = VALUES(`personal_credit`), " &
                        "`days_to_stop` = VALUES(`days_to_stop`), " &
                        "`block_reason` = VALUES(`block_reason`), " &
                        "`on_promise_payment` = VALUES(`on_promise_payment`), " &
                        "`pesonal_credit_algorithm` = VALUES(`pesonal_credit_algorithm`), " &
                        "`pesonal_fee_algorithm` = VALUES(`pesonal_fee_algorithm`), " &
                        "`tarif_guid` = VALUES(`tarif_guid`), " &
                        "`group_guid` = VALUES(`group_guid`), " &
                        "`balance` = VALUES(`balance`), " &
                        "`days_to_stop2` = VALUES(`days_to_stop2`)," &
                        "`money_account_guid` = VALUES(`money_account_guid`), " &
                        "`money_account_name` = VALUES(`money_account_name`), " &
                        "`recommended_pay` = VALUES(`recommended_pay`)," &
                        "`hometel` = VALUES(`hometel`)," &
                        "`personal_fee_day` = VALUES(`personal_fee_day`)" &
                        StrFieldsUpdateAdd & ";"

            ' This hash is compared with the last queued upsert for this user, so even a forced
            ' call queues nothing when the row text is identical.
            Dim _base_user_full2 As Integer = UpdateBase_Clear.GetHashCode
            ' The -1 sentinel tells label 5 that the active columns were just included here, so it
            ' records their hash instead of queuing the smaller UPDATE.
            Usr.ActiveState._SQL_users_Data2_Active = -1
            If Usr.ActiveState._SQL_users_Data2_Full <> _base_user_full2 Then
                Usr.ActiveState._SQL_users_Data2_Full = _base_user_full2
                SQL_A.Add(UpdateBase_Clear)
            End If
            ' From this point, any return to label 6 or 7 only updates the stored profile hash and
            ' then leaves.
            Cont = True
            ' Label 5 then records the active hash and goes back to label 4. That second pass ends
            ' at the exit check above or at label 8 once both hashes match.
            GoTo 5
8:
        Catch ex As Exception
            ' Logs the failure and ends the call. Hash fields already set on `Usr.ActiveState`
            ' before the error keep their new values.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
