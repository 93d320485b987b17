' Builds one MySQL upsert statement that mirrors a user's account, personal, billing, traffic and
' custom-field data into the `search_tags` table, and adds it to a caller-supplied list instead of
' running it. Custom fields from MyParams.FieldsList are first turned into three matching
' fragments: column names, quoted values and `col = VALUES(col)` update clauses. Fixed user
' properties are then escaped or converted to numeric text and joined with those fragments into
' one INSERT ... ON DUPLICATE KEY UPDATE command. A hash of the finished text is compared with the
' value kept on the user's ActiveState, so an unchanged row is not queued again unless the caller
' forces it.
Imports System.IO
Imports System.Text
Imports System.Web
Imports ZentaLia.FindIndexCore
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Text.RegularExpressions
Imports ZentaLia.Core_Base
Namespace ZentaLia
Partial Class NewWeb
    <STAThread()>
    Public Sub MakeUserString2(Usr As User, ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)
        Try
            ' Nothing is queued while ExitInitialized is set.
            If ExitInitialized Then Exit Sub
            ' Date.MaxValue marks a user who has not been removed; a user with any other
            ' RemovedDate gets no statement.
            If Usr.Billing.RemovedDate <> Date.MaxValue Then Exit Sub

            ' The three builders must stay in step: the nth column name, the nth value and the nth
            ' update clause all belong to the same custom field.
            Dim SQL_Fields, SQL_FieldsData, SQL_FieldsDataUpdate As New System.Text.StringBuilder
            ' Holds the GUID of every field handled so far, including the current one, which is
            ' added before the user's field is looked up.
            Dim FieldsGUIDs As New List(Of Long)
            If MyParams.FieldsList.Count > 0 Then
                ' Each fragment starts with ", " so it can follow the fixed columns directly; an
                ' empty FieldsList leaves all three fragments empty.
                SQL_Fields.Append(", ")
                SQL_FieldsData.Append(", ")
                SQL_FieldsDataUpdate.Append(", ")
                ' Fields are walked from the last to the first, so the custom columns appear in
                ' the statement in reverse list order.
                For i = MyParams.FieldsList.Count - 1 To 0 Step -1
                    Dim SField As Settings.Fields = MyParams.FieldsList(i)
                    ' The column name is appended for every configured field, so every path below
                    ' must also append exactly one value and one update clause.
                    SQL_Fields.Append("`field_" & SField.GUID & "`, ")

                    FieldsGUIDs.Add(SField.GUID)

                    ' When the user has no entry for this field, the Else branch below writes an
                    ' empty string for it.
                    Dim UserField = FindFieldInUser(Usr, SField.GUID)
                    If Not IsNothing(UserField) Then

                        Dim FieldAdded As Boolean = False
                        Dim FieldName As String = ""
                        Try
                            ' The found field's GUID must be among the GUIDs collected so far
                            ' before any value is written for it.
                            If Not (FieldsGUIDs.IndexOf(UserField.FieldGUID) >= 0) Then Continue For

                            FieldName = "field_" & UserField.FieldGUID
                            Select Case UserField.FieldType
                                ' Text-like types are escaped and stored as quoted strings,
                                ' unchanged apart from escaping.
                                Case FieldTypeInfo.TextValue, FieldTypeInfo.ListValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                                    Dim CurFieldStringValue As String = EscapeString(UserField.FieldValue)
                                    SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                    SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    FieldAdded = True
                                Case FieldTypeInfo.NumValue
                                    ' A decimal comma becomes a dot, so "12,5" is stored as '12.5'
                                    ' whatever the current culture.
                                    Dim CurFieldStringValue As String = EscapeString(UserField.FieldValue).Replace(",", ".")
                                    SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                    SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    FieldAdded = True
                                Case FieldTypeInfo.File
                                    ' Only an array with at least two elements yields a value, its
                                    ' first element. A single-element array or a non-array leaves
                                    ' FieldAdded False and gets the empty-string fallback.
                                    If IsArray(UserField.FieldValue) Then
                                        If UserField.FieldValue.Length > 1 Then
                                            Dim CurFieldStringValue As String = EscapeString(UserField.FieldValue(0))
                                            SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                            SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                            FieldAdded = True
                                        End If
                                    End If
                                Case FieldTypeInfo.DateValue
                                    ' Anything IsDate rejects falls through to the empty-string
                                    ' fallback.
                                    If IsDate(UserField.FieldValue) Then
                                        Dim CurDateTime As Date = UserField.FieldValue
                                        ' The custom format copies the T literally, giving
                                        ' ISO-style text with no time zone.
                                        Dim CurFieldStringValue As String = CurDateTime.ToString("yyyy-MM-ddTHH:mm:ss")
                                        SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                        FieldAdded = True
                                    End If
                                Case FieldTypeInfo.FlagValue
                                    Dim CurFieldStringValue As String = EscapeString(UserField.FieldValue)
                                    SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                    SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    FieldAdded = True
                                Case FieldTypeInfo.Stock
                                    ' Up to three elements are joined with "**", and numeric ones
                                    ' have commas turned into dots. For example {10, 3, "box",
                                    ' "extra"} becomes "10**3**box", because the loop stops once
                                    ' iCountStock passes 2.
                                    If IsArray(UserField.FieldValue) Then
                                        Dim CurFieldStringValue As String = ""
                                        Dim iCountStock As Integer = 0
                                        For Each MyElem In UserField.FieldValue
                                            If iCountStock > 2 Then Exit For
                                            CurFieldStringValue &= If(IsNumeric(MyElem), MyElem.ToString.Replace(",", "."), MyElem) & "**"
                                            iCountStock += 1
                                        Next
                                        ' Removes the "**" left after the last element; text of
                                        ' length 2 or less, such as an empty result, is kept as
                                        ' is.
                                        If CurFieldStringValue.Length > 2 Then CurFieldStringValue = CurFieldStringValue.Substring(0, CurFieldStringValue.Length - 2)
                                        CurFieldStringValue = EscapeString(CurFieldStringValue)
                                        SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                        FieldAdded = True
                                    Else
                                        ' A non-array stock value is stored as an empty string,
                                        ' and the update clause sets the column to '' directly
                                        ' rather than through VALUES().
                                        SQL_FieldsData.Append("'', ")
                                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = '', ")
                                        FieldAdded = True
                                    End If
                                Case FieldTypeInfo.Speed
                                    ' Stored as "CurRx / CurTx" from the field's SpeedField, or as
                                    ' an empty string when SpeedField is Nothing.
                                    Dim CurFieldStringValue As String = ""
                                    If Not IsNothing(UserField.SpeedField) Then
                                        CurFieldStringValue = UserField.SpeedField.CurRx & " / " & UserField.SpeedField.CurTx
                                    End If
                                    CurFieldStringValue = EscapeString(CurFieldStringValue)
                                    SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                    SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    FieldAdded = True
                                Case Else
                                    ' For any other type, an array contributes its first element
                                    ' and a scalar contributes itself; an empty array throws here
                                    ' and ends in the fallback.
                                    If IsArray(UserField.FieldValue) Then
                                        Dim CurFieldStringValue As String = UserField.FieldValue(0)
                                        CurFieldStringValue = EscapeString(CurFieldStringValue)
                                        SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    Else
                                        Dim CurFieldStringValue As String = UserField.FieldValue
                                        CurFieldStringValue = EscapeString(CurFieldStringValue)
                                        SQL_FieldsData.Append("'" & CurFieldStringValue & "', ")
                                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = VALUES(`" & FieldName & "`), ")
                                    End If
                                    FieldAdded = True
                            End Select

                        Catch ex As Exception
                            ' A failure while converting one field is logged and does not stop the
                            ' statement; FieldAdded stays False, so the fallback keeps the value
                            ' count equal to the column count.
                            ErrorToLog(ex, "", True, False, False)
                        End Try
                        ' Writes an empty value and sets the column to '' whenever no branch
                        ' produced a value for this field.
                        If Not FieldAdded Then
                            SQL_FieldsData.Append("'', ")
                            SQL_FieldsDataUpdate.Append("`" & FieldName & "` = '', ")
                        End If
                    Else
                        ' The field is configured but absent on the user, so the column is cleared
                        ' to an empty string.
                        Dim FieldName As String = "field_" & SField.GUID
                        SQL_FieldsData.Append("'', ")
                        SQL_FieldsDataUpdate.Append("`" & FieldName & "` = '', ")
                    End If
                Next
            End If

            Dim AutorizeLOGIN = New System.Text.StringBuilder
            Dim AutorizeIP = New System.Text.StringBuilder
            Dim AutorizeMAC = New System.Text.StringBuilder
            ' Builds parallel ";"-separated lists from every IP/MAC entry. No entries leave all
            ' three lists empty.
            For i = 0 To Usr.Autorize.IP_MAC.Count - 1
                Dim CurIPMAC As Settings.IP_MAC_Info = Usr.Autorize.IP_MAC(i)
                ' The first entry's login comes from the user's own Autorize.Login; later entries
                ' use their AdditionalCrendential login. Two entries give "mainlogin;extralogin;".
                If i = 0 Then
                    AutorizeLOGIN.Append(Usr.Autorize.Login & ";")
                Else
                    AutorizeLOGIN.Append(CurIPMAC.AdditionalCrendential.Login & ";")
                End If
                AutorizeIP.Append(CurIPMAC.IP & ";")
                AutorizeMAC.Append(CurIPMAC.MAC & ";")
            Next
            ' Traffic counters are divided by Kbit_Size squared. If Kbit_Size were 1024, the
            ' divisor would be 1048576, so a counter of 5242880 would be stored as 5.
            Dim MultiplyScale As Long = MyParams.Kbit_Size * MyParams.Kbit_Size
            Dim UserClient = EscapeString(Usr.Autorize.Client)
            ' Unlike the IP and MAC lists below, the login list keeps its trailing ";".
            Dim UserLogin = EscapeString(AutorizeLOGIN.ToString)
            Dim PersonalInfoFIO = EscapeString(Usr.PersonalInfo.FIO2)
            Dim PersonalInfoMail = EscapeString(Usr.PersonalInfo.Mail)
            Dim PersonalInfoMobileTel = EscapeString(Usr.PersonalInfo.MobileTel)
            Dim PersonalInfoTarif = EscapeString(Usr.Billing.Tarif.Name)
            Dim PersonalInfoGroup = EscapeString(Usr.Billing.Group.Name)
            ' The trailing ";" is trimmed here, so two entries give "ip1;ip2".
            Dim LoginIP = EscapeString(AutorizeIP.ToString.TrimEnd(";"c))
            Dim LoginMAC = EscapeString(AutorizeMAC.ToString.TrimEnd(";"c))
            Dim ContractNumber = EscapeString(Usr.PersonalInfo.Contract)
            Dim Address = EscapeString(Usr.PersonalInfo.Address)
            Dim Address2 = EscapeString(Usr.PersonalInfo.Address2)
            Dim Comments = EscapeString(Usr.PersonalInfo.Comments)
            Dim Comments2 = EscapeString(Usr.PersonalInfo.Comments2)
            Dim Comments3 = EscapeString(Usr.PersonalInfo.Comments3)
            Dim Comments4 = EscapeString(Usr.PersonalInfo.Comments4)
            Dim Company = EscapeString(Usr.PersonalInfo.Company)
            Dim HomeTel = EscapeString(Usr.PersonalInfo.HomeTel)
            Dim Principal = EscapeString(Usr.PersonalInfo.Principal)
            Dim LegalAddress = EscapeString(Usr.PersonalInfo.LegalAddress)
            Dim MailingAddress = EscapeString(Usr.PersonalInfo.MailingAddress)
            Dim BillingAddress = EscapeString(Usr.PersonalInfo.BillingAddress)
            Dim LS = EscapeString(Usr.PersonalInfo.LS)
            Dim RS = EscapeString(Usr.PersonalInfo.RS)
            Dim INN = EscapeString(Usr.PersonalInfo.INN)
            ' Each date column is stored as a number, produced by DateToUNIXtime and passed
            ' through CheckCorrerctUNIXTIME before being written unquoted.
            Dim StartDate = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Autorize.StartDate))
            Dim StopDate = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Autorize.StopDate))
            Dim ActivityTime = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.ActiveState.LastActiveTime))
            Dim LastCashAdd = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Billing.LastCashAdd))
            Dim CreationTime = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.Billing.CreationDate))
            ' Rounded to two decimals, and any decimal comma from the current culture becomes a
            ' dot so MySQL reads it as a number.
            Dim CurDayTraffic = Math.Round(Usr.DayTrafLimits.CurDayTraffic / MultiplyScale, 2).ToString.Replace(",", ".")
            Dim CurDayTrafficOut = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / MultiplyScale, 2).ToString.Replace(",", ".")
            Dim CurMonthTraffic = Math.Round(Usr.MonthTrafLimits.CurMonthTraffic / MultiplyScale, 2).ToString.Replace(",", ".")
            Dim CurMonthTrafficOut = Math.Round(Usr.MonthTrafLimits.CurMonthTrafficOut / MultiplyScale, 2).ToString.Replace(",", ".")
            Dim CurTraffic = Math.Round(Usr.Billing.Traffic / MultiplyScale, 2).ToString.Replace(",", ".")
            Dim CurTrafficOut = Math.Round(Usr.Billing.TrafficOut / MultiplyScale, 2).ToString.Replace(",", ".")
            ' Money values go through TrimDigit (5 for fee and credit, 2 below) and get the same
            ' comma-to-dot change before being written unquoted.
            Dim PersonalFee = TrimDigit(Usr.Billing.PersonalFee, 5).ToString.Replace(",", ".")
            Dim PersonalCredit = TrimDigit(Usr.Billing.PersonalCredit, 5).ToString.Replace(",", ".")
            ' Written as an unquoted integer into `on_promise_payment`.
            Dim PromisePay As Integer = Int(IsPromisedPay(Usr, 0L, False, False))
            Dim Money = TrimDigit(Usr.Billing.Money, 2).ToString.Replace(",", ".")
            Dim DaysToStop2 = CheckCorrerctUNIXTIME(DateToUNIXtime(Usr.ActiveState.DaysToStop2))
            ' The account name is empty when there is no MoneyAccountObj; the numeric MoneyAccount
            ' is written separately into `money_account_guid`.
            Dim MoneyAccountName = If(Not IsNothing(Usr.Billing.MoneyAccountObj), EscapeString(Usr.Billing.MoneyAccountObj.Name), "")
            Dim RecomendPay = TrimDigit(Usr.Billing.RecomendedPay, 2).ToString.Replace(",", ".")

            ' Removes the trailing ", " from each fragment. TrimEnd drops the space first, then
            ' every trailing comma.
            Dim SQL_Fields2 = SQL_Fields.ToString.TrimEnd().TrimEnd(New Char() {","c})
            Dim SQL_FieldsData2 = SQL_FieldsData.ToString.TrimEnd().TrimEnd(New Char() {","c})
            Dim SQL_FieldsDataUpdate2 = SQL_FieldsDataUpdate.ToString.TrimEnd().TrimEnd(New Char() {","c})

            ' The column list, the VALUES list and the UPDATE list are matched by position and by
            ' name. Adding or moving a column means changing all three, and the custom-field
            ' fragments are appended last in each. Text values are quoted after escaping, while
            ' numbers, GUIDs and UNIX times go in unquoted; `personal_fee_day` is quoted as text.
            Dim SQLCommand As String = "INSERT INTO `search_tags` (`shortguid`, `client`, `login`, `fio`, `email`, `tel`, `tariff`, `group`, `ip`, `mac`, `contract`, `address`, `address2`, `comment`, `comment2`, `comment3`, `comment4`, `company`, `principal`, `legal_address`, `mailing_address`, `billing_address`, `ls`, `rs`, `inn`, `state`, `online`, `traffic_day_rx`, `traffic_day_tx`, `traffic_month_rx`, `traffic_month_tx`, `traffic_rx`, `traffic_tx`, `date1`, `date2`, `speed_rx`, `speed_tx`, `limits_rx`, `limits_tx`, `activity_time`, `replanish_time`, `creation_time`, `personal_fee`, `personal_credit`, `days_to_stop`, `block_reason`, `on_promise_payment`, `pesonal_credit_algorithm`, `pesonal_fee_algorithm`, `tarif_guid`, `group_guid`, `balance`, `days_to_stop2`, `money_account_guid`, `money_account_name`, `recommended_pay`, `hometel`, `personal_fee_day`" & SQL_Fields2 & ") VALUES (" & Usr.Autorize.ShortGUID.ToString & ", '" & UserClient & "', '" & UserLogin & "', '" & PersonalInfoFIO & "', '" & PersonalInfoMail & "', '" & PersonalInfoMobileTel & "', '" & PersonalInfoTarif & "', '" & PersonalInfoGroup & "', '" & LoginIP & "', '" & LoginMAC & "', '" & ContractNumber & "', '" & Address & "', '" & Address2 & "', '" & Comments & "', '" & Comments2 & "', '" & Comments3 & "', '" & Comments4 & "', '" & Company & "', '" & Principal & "', '" & LegalAddress & "', '" & MailingAddress & "', '" & BillingAddress & "', '" & LS & "', '" & RS & "', '" & INN & "', " & Int(Usr.Billing.StatusON).ToString & ", " & Int(Usr.Billing.Connected).ToString & ", " & CurDayTraffic.ToString & ", " & CurDayTrafficOut.ToString & ", " & CurMonthTraffic.ToString & ", " & CurMonthTrafficOut.ToString & ", " & CurTraffic.ToString & ", " & CurTrafficOut.ToString & ", " & StartDate.ToString & ", " & StopDate.ToString & ", " & Usr.ActiveState.CurRx.ToString & ", " & Usr.ActiveState.CurTx.ToString & ", " & Usr.Billing.SetRx.ToString & ", " & Usr.Billing.SetTx.ToString & ", " & ActivityTime.ToString & ", " & LastCashAdd.ToString & ", " & CreationTime.ToString & ", " & PersonalFee & ", " & PersonalCredit & ", " & Usr.ActiveState.DaysToStop3.ToString & ", " & CInt(Usr.Billing.BlockReason).ToString & ", " & PromisePay.ToString & ", " & CInt(Usr.Billing.PersonalCreditAlgoritm).ToString & ", " & CInt(Usr.Billing.PersonalFeeAlgoritm).ToString & ", " & Usr.Billing.Tarif.GUID.ToString & ", " & Usr.Billing.Group.GUID.ToString & ", " & Money & ", " & DaysToStop2.ToString & "," & Usr.Billing.MoneyAccount & ",'" & MoneyAccountName & "'," & RecomendPay & ",'" & HomeTel & "','" & Usr.Billing.PersonalFeeDayOfMonth & "'" & SQL_FieldsData2 & ") ON DUPLICATE KEY UPDATE `shortguid` = VALUES(`shortguid`), `client` = VALUES(`client`), `login` = VALUES(`login`), `fio` = VALUES(`fio`), `email` = VALUES(`email`), `tel` = VALUES(`tel`), `tariff` = VALUES(`tariff`), `group` = VALUES(`group`), `ip` = VALUES(`ip`), `mac` = VALUES(`mac`), `contract` = VALUES(`contract`), `address` = VALUES(`address`), `address2` = VALUES(`address2`), `comment` = VALUES(`comment`), `comment2` = VALUES(`comment2`), `comment3` = VALUES(`comment3`), `comment4` = VALUES(`comment4`), `company` = VALUES(`company`), `principal` = VALUES(`principal`), `legal_address` = VALUES(`legal_address`), `mailing_address` = VALUES(`mailing_address`), `billing_address` = VALUES(`billing_address`), `ls` = VALUES(`ls`), `rs` = VALUES(`rs`), `inn` = VALUES(`inn`), `state` = VALUES(`state`), `online` = VALUES(`online`), `traffic_day_rx` = VALUES(`traffic_day_rx`), `traffic_day_tx` = VALUES(`traffic_day_tx`), `traffic_month_rx` = VALUES(`traffic_month_rx`), `traffic_month_tx` = VALUES(`traffic_month_tx`), `traffic_rx` = VALUES(`traffic_rx`), `traffic_tx` = VALUES(`traffic_tx`), `date1` = VALUES(`date1`), `date2` = VALUES(`date2`), `speed_rx` = VALUES(`speed_rx`), `speed_tx` = VALUES(`speed_tx`), `limits_rx` = VALUES(`limits_rx`), `limits_tx` = VALUES(`limits_tx`), `activity_time` = VALUES(`activity_time`), `replanish_time` = VALUES(`replanish_time`), `creation_time` = VALUES(`creation_time`), `personal_fee` = VALUES(`personal_fee`), `personal_credit` = VALUES(`personal_credit`), `days_to_stop` = VALUES(`days_to_stop`), `block_reason` = VALUES(`block_reason`), `on_promise_payment` = VALUES(`on_promise_payment`), `pesonal_credit_algorithm` = VALUES(`pesonal_credit_algorithm`), `pesonal_fee_algorithm` = VALUES(`pesonal_fee_algorithm`), `tarif_guid` = VALUES(`tarif_guid`), `group_guid` = VALUES(`group_guid`), `balance` = VALUES(`balance`), `days_to_stop2` = VALUES(`days_to_stop2`),`money_account_guid` = VALUES(`money_account_guid`), `money_account_name` = VALUES(`money_account_name`), `recommended_pay` = VALUES(`recommended_pay`),`hometel` = VALUES(`hometel`),`personal_fee_day` = VALUES(`personal_fee_day`)" & SQL_FieldsDataUpdate2 & ";"
            ' The hash of the whole statement text stands in for the row's content, so any change
            ' to any value changes what is compared below.
            Dim SQLCommand_HASH As Integer = SQLCommand.GetHashCode
            ' The statement is skipped only when the hash equals the stored _SQL_users_Data2 and
            ' Forced is False. This method reads that stored value but never writes it.
            If Usr.ActiveState._SQL_users_Data2 = SQLCommand_HASH Then
                If Not Forced Then Exit Sub
            End If
            ' The statement is only queued here; running it is left to whoever drains SQL_A.
            SQL_A.Add(SQLCommand)
        Catch ex As Exception
            ' Any failure outside the per-field conversion is logged, and no statement is added
            ' for this user.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
