' Builds the cell texts of one list-view row for a subscriber. Each requested column identifier is
' turned into display text drawn from the user's authorization entries, billing record, live state
' and personal data. The texts are then wrapped as ListViewSubItem objects in the order the
' identifiers were given. The OnlyFirst flag narrows the per-connection columns to the first
' IP/MAC entry. The Export flag swaps many dash placeholders for empty strings and switches money
' columns to the second formatter. Identifiers above 999 go through the extra-field lookups, and
' traffic columns leave their figure count in the module field _TrafItemsCount.
Imports System.IO
Imports System.ServiceProcess
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports MellaRio.BillingCore.AdditionalTarifsInfo
Imports MellaRio.Settings
Imports MellaRio.Settings.FieldInfo

Partial Module Core


    ''' <summary>
    ''' Returns one subitem for each element of ColumnsName, in the same order, so duplicate
    ''' identifiers give duplicate cells and an empty array gives an empty result. All texts are
    ''' first gathered in a string list and converted in a second pass. Several branches index
    ''' IP_MAC(0) directly, so they expect the user to have at least one authorization entry.
    ''' </summary>
    Friend Function GetSubitemText(ColumnsName() As Long, U As User, Tarif As Settings.TarifInfo, OnlyFirst As Boolean, Export As Boolean) As ListViewItem.ListViewSubItem()
        ' Holds the cell texts in column order. It is kept outside the Try so that the texts built
        ' before an exception still reach the conversion step below.
        Dim Subitems As New List(Of String)
        Try
            Dim d1 As Date = Now
            ' This changes the user object as well as reading it: detail view is turned off
            ' whenever fewer than two IP/MAC entries exist. The DHCP-option column then joins the
            ' comments of all entries instead of showing only the first entry's comment.
            If U.ActiveState.DetailViewEnabled Then If U.Autorize.IP_MAC.Count < 2 Then U.ActiveState.DetailViewEnabled = False
            ' Divisor that turns raw traffic counters into the shown unit: Kbit_Size squared in MB
            ' mode, cubed otherwise. With a Kbit_Size of 1024 in MB mode the divisor is 1,048,576,
            ' so a counter of 5,242,880 is shown as 5 after rounding to one decimal.
            Dim TrafSizes = If(MyParams.TrafficInMB, MyParams.Kbit_Size * MyParams.Kbit_Size, MyParams.Kbit_Size * MyParams.Kbit_Size * MyParams.Kbit_Size)

            ' Each identifier adds exactly one text in most branches, which keeps cell positions
            ' aligned with the caller's column order.
            For Each I In ColumnsName
                Select Case I
                    Case 0 'Name
                        Subitems.Add(U.Autorize.Client)
                    Case 3 'Group
                        Subitems.Add(U.Billing.Group.Name)
                    Case 1 'Tarif
                        Subitems.Add(U.Billing.Tarif.Name)
                    Case 2 'Prev.T
                        Dim TRf = U.Billing.PrevTarif
                        ' A user with no previous tariff gets a dash instead of a name.
                        Subitems.Add(If(Not IsNothing(TRf), TRf.Name, "-"))
                    Case 4 'Balance
                        Dim SS As String = ""
                        ' Left empty when money statistics are hidden. When a shared money account
                        ' is attached, its balance is shown in place of the user's own balance.
                        ' ProcessMoneyString formats for display and ProcessMoneyString2 formats
                        ' for export.
                        If ShowMoneyStat Then
                            If Not IsNothing(U.Billing.MoneyAccountObj) Then
                                If Not Export Then
                                    SS = ProcessMoneyString(U.Billing.MoneyAccountObj.Money)
                                Else
                                    SS = ProcessMoneyString2(U.Billing.MoneyAccountObj.Money)
                                End If
                            Else
                                If Not Export Then
                                    SS = ProcessMoneyString(U.Billing.Money)
                                Else
                                    SS = ProcessMoneyString2(U.Billing.Money)
                                End If
                            End If
                        End If
                        Subitems.Add(SS)
                    Case 5 'Connected.From
                        ' The default is a dash on screen and an empty string in export. The
                        ' stored text is shown only when it parses as a date whose year is not 1,
                        ' which is the year of an unset Date value.
                        Dim DD1 As String = If(Export, "", "-")
                        If IsDate(U.Autorize.Date1) Then
                            Dim DDate As Date = CDate(U.Autorize.Date1)
                            If DDate.Year <> 1 Then DD1 = U.Autorize.Date1
                        End If
                        Subitems.Add(DD1)
                    Case 6 'Connected.To
                        ' The end date follows the same pattern as the start date, but dates in
                        ' year 9999 or 1999 are also kept behind the placeholder.
                        Dim DD2 = If(Export, "", "-")
                        If IsDate(U.Autorize.Date2) Then
                            Dim DDate As Date
                            DDate = CDate(U.Autorize.Date2)
                            If DDate.Year <> 9999 And DDate.Year <> 1999 Then DD2 = U.Autorize.Date2
                        End If
                        Subitems.Add(DD2)
                    Case 7 'Login
                        Subitems.Add(U.Autorize.Login)
                    Case 8 'Password
                        ' With HidePasswords set, the password is replaced by asterisks of the
                        ' same length, so "abc12" becomes "*****". Otherwise the stored value is
                        ' shown unchanged.
                        Subitems.Add(If(MyParams.HidePasswords, New String("*", U.Autorize.Pass.ToString.Length), U.Autorize.Pass))
                    Case 12 'MAC
                        ' Full mode joins every non-empty MAC with ", ". The trailing separator is
                        ' removed by trimming spaces and then commas. A result of 6 characters or
                        ' fewer falls back to the placeholder, so one entry "AA:BB:CC:DD:EE:FF"
                        ' gives exactly that text.
                        If OnlyFirst = False Then
                            Dim TMP1 As New System.Text.StringBuilder
                            For i2 = 0 To U.Autorize.IP_MAC.Count - 1
                                If U.Autorize.IP_MAC.Item(i2).MAC.Length > 0 Then TMP1.Append(U.Autorize.IP_MAC.Item(i2).MAC & ", ")
                            Next
                            Subitems.Add(If(TMP1.ToString.Length > 6, TMP1.ToString.TrimEnd.TrimEnd(CChar(",")), If(Export, "", "-")))
                        Else
                            ' Single-connection mode reads only the first entry. Its MAC must be
                            ' longer than 6 characters to be shown.
                            Subitems.Add(If(U.Autorize.IP_MAC(0).MAC.Length > 6, U.Autorize.IP_MAC(0).MAC, If(Export, "", "-")))
                        End If
                    Case 9 'TrafCur
                        ' The text has the form "day[ / dayOut]   month[ / monthOut]   total[ /
                        ' totalOut]", and each part appears only when its setting is on. Size1
                        ' counts the numbers written. For example, day and month shown together
                        ' with outgoing traffic give 4.
                        Dim sb1 As New System.Text.StringBuilder
                        Dim Size1 As Integer = 0
                        ' Full mode uses the user's summed counters. Single-connection mode below
                        ' uses the counters of the first IP/MAC entry.
                        If OnlyFirst = False Then
                            If MyParams.ShowDayTraffic Then
                                sb1.Append(Math.Round(U.DayTrafLimits.CurDayTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                Size1 += 1
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.DayTrafLimits.CurDayTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                sb1.Append("   ")
                            End If
                            If MyParams.ShowMonthTraffic Then
                                Size1 += 1
                                sb1.Append(Math.Round(U.MonthTrafLimits.CurMonthTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.MonthTrafLimits.CurMonthTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                sb1.Append("   ")
                            End If
                            If MyParams.ShowAllTraffic Then
                                Size1 += 1
                                sb1.Append(Math.Round(U.Billing.Traffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.Billing.TrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                            End If
                        Else
                            If MyParams.ShowDayTraffic Then
                                sb1.Append(Math.Round(U.Autorize.IP_MAC(0).CurDayTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                Size1 += 1
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.Autorize.IP_MAC(0).CurDayTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                sb1.Append("   ")
                            End If
                            If MyParams.ShowMonthTraffic Then
                                Size1 += 1
                                sb1.Append(Math.Round(U.Autorize.IP_MAC(0).CurMonthTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.Autorize.IP_MAC(0).CurMonthTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                sb1.Append("   ")
                            End If
                            If MyParams.ShowAllTraffic Then
                                Size1 += 1
                                sb1.Append(Math.Round(U.Autorize.IP_MAC(0).Traffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                If MyParams.ShowOutTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(U.Autorize.IP_MAC(0).TrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                            End If
                        End If
                        ' Records how many figures this cell holds. The bonus-traffic column and
                        ' custom traffic fields write the same field, so after the loop it holds
                        ' the count from the last traffic column processed.
                        _TrafItemsCount = Size1
                        Subitems.Add(sb1.ToString)
                    Case 10 'IP
                        Dim sb1 As New System.Text.StringBuilder
                        ' Joins the IP of each entry, skipping empty ones. In OnlyFirst mode the
                        ' loop leaves after index 0.
                        For i2 = 0 To U.Autorize.IP_MAC.Count - 1
                            If OnlyFirst And i2 > 0 Then Exit For
                            If U.Autorize.IP_MAC(i2)._IP.Length > 0 Then sb1.Append(U.Autorize.IP_MAC(i2)._IP & ", ")
                        Next
                        Subitems.Add(If(sb1.Capacity > 6, sb1.ToString.TrimEnd.TrimEnd(CChar(",")), If(Export, "", "-")))
                    Case 11 'PPP IP
                        Dim sb1 As New System.Text.StringBuilder
                        ' PPP addresses are collected only for dial-in users who are currently
                        ' connected. In every other case nothing is appended here.
                        If U.Autorize.DialIn AndAlso U.ActiveState.Connected Then
                            For i2 = 0 To U.Autorize.IP_MAC.Count - 1
                                If OnlyFirst And i2 > 0 Then Exit For
                                If U.Autorize.IP_MAC(i2).PPP_IP.Length > 0 Then sb1.Append(U.Autorize.IP_MAC(i2).PPP_IP & ", ")
                            Next
                        End If
                        Subitems.Add(If(sb1.Capacity > 6, sb1.ToString.TrimEnd.TrimEnd(CChar(",")), If(Export, "", "-")))
                    Case 13 'Speed
                        ' A user who is not connected always gets a dash, whatever the speed
                        ' counters hold.
                        If U.ActiveState.Connected Then
                            If OnlyFirst = False Then
                                Dim CurSpeedIN As Long = 0, CurSpeedOut As Long = 0
                                If MyParams.SpeedInKB Then
                                    CurSpeedIN = U.ActiveState.CurRx 'УБРАЛИ ДЕЛЕНИЕ НА 8
                                    CurSpeedOut = U.ActiveState.CurTx
                                Else
                                    ' Without KB mode, the rate is divided by Kbit_Size and
                                    ' rounded to one decimal, but storing it in a Long drops that
                                    ' decimal through VB's implicit conversion. With a Kbit_Size
                                    ' of 1024, a CurRx of 3584 gives 3.5 and is stored as 4.
                                    CurSpeedIN = Math.Round(U.ActiveState.CurRx / MyParams.Kbit_Size, 1)
                                    CurSpeedOut = Math.Round(U.ActiveState.CurTx / MyParams.Kbit_Size, 1)
                                End If
                                ' The pair is shown when either direction reaches 1 after
                                ' conversion. Only when both are below 1 does the cell show a
                                ' dash.
                                If CurSpeedIN >= 1 Or CurSpeedOut >= 1 Then
                                    Subitems.Add(ProcessMoneyString(CurSpeedIN, True) & " / " & ProcessMoneyString(CurSpeedOut, True))
                                Else
                                    Subitems.Add("-")
                                End If
                            Else
                                ' This is the same speed logic as above, applied only to the first
                                ' connection's own receive and transmit rates.
                                Dim CurSpeedIN As Long = 0, CurSpeedOut As Long = 0
                                If MyParams.SpeedInKB Then
                                    CurSpeedIN = U.Autorize.IP_MAC(0).CurRx
                                    CurSpeedOut = U.Autorize.IP_MAC(0).CurTx
                                Else
                                    CurSpeedIN = Math.Round(U.Autorize.IP_MAC(0).CurRx / MyParams.Kbit_Size, 1)
                                    CurSpeedOut = Math.Round(U.Autorize.IP_MAC(0).CurTx / MyParams.Kbit_Size, 1)
                                End If
                                If CurSpeedIN >= 1 Or CurSpeedOut >= 1 Then
                                    Subitems.Add(ProcessMoneyString(CurSpeedIN, True) & " / " & ProcessMoneyString(CurSpeedOut, True))
                                Else
                                    Subitems.Add("-")
                                End If
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 14 'DayToStop
                        ' A days-to-stop count is shown only for users whose billing status is on.
                        ' Values of 9999 or more are shown as a dash.
                        If U.Billing.StatusON Then
                            Dim V As String = "-"
                            If U.ActiveState.DaysToStop3 < 9999 Then V = U.ActiveState.DaysToStop3
                            Subitems.Add(V)
                        Else
                            Subitems.Add("-")
                        End If
                    Case 15 'Speed limit
                        Dim DLimit As String = ""
                        ' A direction counts as unlimited when its Set value is 0 or its Prev
                        ' value is at least 4290000. When both directions are unlimited the cell
                        ' is a single dash. Otherwise the cell has the form "rx / tx", with a dash
                        ' standing in for an unlimited side.
                        If (U.Billing.SetRx = 0 Or U.Billing.PrevSetRx >= 4290000) And (U.Billing.SetTx = 0 Or U.Billing.PrevSetTx >= 4290000) Then
                            DLimit = "-"
                        Else
                            If U.Billing.SetRx > 0 And U.Billing.PrevSetRx < 4290000 Then
                                ' In KB mode the raw rate is used. Otherwise it is divided by
                                ' Kbit_Size, so a SetRx of 4096 with a Kbit_Size of 1024 gives 4.
                                ' The value goes through ProcessMoneyString only for on-screen
                                ' display.
                                If MyParams.SpeedInKB Then DLimit = U.Billing.SetRx Else DLimit = Math.Round(U.Billing.SetRx / MyParams.Kbit_Size, 1)
                                If Not Export Then DLimit = ProcessMoneyString(CDec(DLimit), True)
                            Else
                                DLimit = "-"
                            End If
                            DLimit &= " / "
                            ' The transmit side uses the same limit test and unit conversion as
                            ' the receive side. Export mode appends the bare number without the
                            ' money formatter.
                            If U.Billing.SetTx > 0 And U.Billing.PrevSetTx < 4290000 Then
                                If Not Export Then
                                    If MyParams.SpeedInKB Then DLimit &= ProcessMoneyString(U.Billing.SetTx, True) Else DLimit &= ProcessMoneyString(Math.Round(U.Billing.SetTx / MyParams.Kbit_Size, 1), True)
                                Else
                                    If MyParams.SpeedInKB Then DLimit &= U.Billing.SetTx Else DLimit &= Math.Round(U.Billing.SetTx / MyParams.Kbit_Size, 1)
                                End If
                            Else
                                DLimit &= " -"
                            End If
                        End If
                        Subitems.Add(DLimit)
                    Case 16 'mobile phone
                        ' Numbers of three characters or fewer are shown as a dash.
                        Subitems.Add(If(U.PersonalInfo.MobileTel.Length > 3, U.PersonalInfo.MobileTel, "-"))
                    Case 17 'FIO
                        ' Personal fields such as name, address and mail are replaced by a dash
                        ' whenever ShowPersonalInfo is off.
                        If ShowPersonalInfo Then
                            Subitems.Add(U.PersonalInfo.FIO2)
                        Else
                            Subitems.Add("-")
                        End If
                    Case 18 'last active
                        If OnlyFirst = False Then
                            ' Comparing with Nothing tests for the default Date value, meaning no
                            ' activity has been recorded. Single-connection mode reads the first
                            ' entry's own time.
                            Subitems.Add(If(U.ActiveState.LastActiveTime <> Nothing, CStr(U.ActiveState.LastActiveTime), If(Export, "", "-")))
                        Else 'подключения
                            Subitems.Add(If(U.Autorize.IP_MAC(0).LastActiveTime <> Nothing, U.Autorize.IP_MAC(0).LastActiveTime, If(Export, "", "-")))
                        End If
                    Case 20 'DayToStop 2
                        If U.Billing.StatusON Then
                            ' When billing is on, a dash is shown if DaysToStop3 is 9999 or more
                            ' while DaysToStop2 is not its default value. In every other case
                            ' DaysToStop2 is printed as it stands.
                            If U.ActiveState.DaysToStop3 >= 9999 And U.ActiveState.DaysToStop2 <> Nothing Then
                                Subitems.Add("-")
                            Else
                                Subitems.Add(CStr(U.ActiveState.DaysToStop2))
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 38 'Stoped from
                        ' The stop date is shown only while billing status 2 is off and the date
                        ' lies less than 9999 days in the past.
                        If (Now - U.Billing.StopedDate).TotalDays < 9999 And U.Billing.StatusON2 = False Then
                            Subitems.Add(CStr(U.Billing.StopedDate))
                        Else
                            Subitems.Add("-")
                        End If
                    Case 34 'Credit
                        If Not Export Then
                            ' For a personal credit algorithm, the rounded amount is shown with a
                            ' leading minus: a percent sign for algorithm 1 and the currency name
                            ' for algorithm 2. Only these two values add text in this branch.
                            If U.Billing.PersonalCreditAlgoritm > 0 Then
                                Dim S1 As String = ProcessMoneyString(Math.Round(U.Billing.PersonalCredit, 2, MidpointRounding.AwayFromZero))
                                If U.Billing.PersonalCreditAlgoritm = 1 Then
                                    Subitems.Add("-" & S1 & " %")
                                ElseIf U.Billing.PersonalCreditAlgoritm = 2 Then
                                    Subitems.Add("-" & S1 & " " & MyParams.CurrencyName)
                                End If
                            Else
                                ' With no personal algorithm, the user's credit is rounded to two
                                ' places, away from zero, and shown negated.
                                Subitems.Add(ProcessMoneyString(-Math.Round(U.Billing.MyCredit, 2, MidpointRounding.AwayFromZero)))
                            End If
                        Else
                            Subitems.Add(-ProcessMoneyString2(U.Billing.MyCredit))
                        End If
                    Case 41 'Credit 2
                        If Not Export Then
                            ' The second credit value is not negated, unlike the first. On screen
                            ' it is rounded to two places, and in export it is passed to
                            ' ProcessMoneyString2 as stored.
                            Subitems.Add(ProcessMoneyString(Math.Round(U.Billing.MyCredit2, 2, MidpointRounding.AwayFromZero)))
                        Else
                            Subitems.Add(ProcessMoneyString2(U.Billing.MyCredit2))
                        End If
                    Case 21 'Contract
                        Subitems.Add(U.PersonalInfo.Contract)
                    Case 22 'Address
                        If ShowPersonalInfo Then
                            ' The short address form is used only on screen. Export always writes
                            ' the full address.
                            If MyParams.ShortAddress And Not Export Then
                                Subitems.Add(U.PersonalInfo.ShortAddress)
                            Else
                                Subitems.Add(U.PersonalInfo.Address)
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 23 'Comments
                        Subitems.Add(U.PersonalInfo.Comments)
                    Case 24 'Inform
                        Subitems.Add(U.PersonalInfo.Comments2)
                    Case 25 'Comments 3
                        Subitems.Add(U.PersonalInfo.Comments3)
                    Case 47 'Comments 4
                        Subitems.Add(U.PersonalInfo.Comments4)
                    Case 26 'Connection
                        ' Archived tariffs show a dash. Otherwise the cell names every configured
                        ' connection the user is linked to, joined with "; ", with the final
                        ' separator trimmed off.
                        If U.Billing.Tarif.Archive Then
                            Subitems.Add("-")
                        Else
                            Dim sb1 As New System.Text.StringBuilder
                            For i2 = 0 To MyParams.ConnectParams.Count - 1
                                If U.Billing.LinkedToTik3(MyParams.ConnectParams.Item(i2)) Then
                                    sb1.Append(MyParams.ConnectParams.Item(i2).ConnectionName & "; ")
                                End If
                            Next
                            Subitems.Add(sb1.ToString.TrimEnd.TrimEnd(CChar(";")))
                        End If
                    Case 27 'Mail
                        If ShowPersonalInfo Then
                            Subitems.Add(U.PersonalInfo.Mail)
                        Else
                            Subitems.Add("-")
                        End If
                    Case 28 'Next Tarif
                        ' A next tariff is shown only when its change date lies within 9999 days
                        ' of now, in either direction, and NextTarif is above 10000. The value is
                        ' then looked up as a tariff GUID. A missing tariff, or one with the same
                        ' name as the current tariff, shows a dash.
                        If Math.Abs((U.Billing.NextTarifChangeDate - Now).TotalDays) < 9999 Then
                            If U.Billing.NextTarif > 10000 Then
                                Dim NT As Settings.TarifInfo = FindTarifIndexFromGUID(U.Billing.NextTarif)
                                Dim NTarif1 = If(Not IsNothing(NT), NT.Name, "-")
                                If NTarif1 = U.Billing.Tarif.Name Then
                                    NTarif1 = "-"
                                End If
                                Subitems.Add(NTarif1)
                            Else
                                Subitems.Add("-")
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 29 'Next Tarif - date
                        ' The change date is hidden when it is more than 9999 days away or already
                        ' in the past.
                        Subitems.Add(If(Math.Abs((U.Billing.NextTarifChangeDate - Now).TotalDays) > 9999 Or U.Billing.NextTarifChangeDate < Now, "-", U.Billing.NextTarifChangeDate))
                    Case 19 'Last cash add
                        ' Comparison with Nothing means an unset date, which is shown as a dash.
                        Subitems.Add(If(U.Billing.LastCashAdd = Nothing, "-", CStr(U.Billing.LastCashAdd)))
                    Case 30 'Created
                        Subitems.Add(If(U.Billing.CreationDate = Nothing, "-", CStr(U.Billing.CreationDate)))
                    Case 31 'Archived on
                        ' The archive date is shown only while the current tariff is archived.
                        Subitems.Add(If(U.Billing.Tarif.Archive, CStr(U.Billing.ArchivedDate), "-"))
                    Case 32 'last on tiks
                        Dim sb1 As String = ""
                        ' The list of activity GUIDs is walked from its end to its start, so names
                        ' appear in reverse of stored order. Entries whose GUID matches no
                        ' connection are skipped.
                        If U.ActiveState.LastActivityTiksGUID.Count > 0 Then
                            For i2 = U.ActiveState.LastActivityTiksGUID.Count - 1 To 0 Step -1
                                Dim GUID = U.ActiveState.LastActivityTiksGUID.Item(i2)
                                Dim xF As Integer = -1
                                Dim TIK As Settings.Connection = FindTikIndexFromGUID2(GUID, xF)
                                If Not IsNothing(TIK) Then
                                    Dim TT = TIK.ConnectionName
                                    If TT.Length = 0 Then
                                        TT = TIK.IP
                                        If TIK.Port <> 8728 Then
                                            TT &= ":" & TIK.Port
                                        End If
                                    End If
                                    sb1 &= TT & ", "
                                End If
                            Next
                        End If
                        Subitems.Add(sb1.TrimEnd.TrimEnd(CChar(",")))
                    Case 33 'Month trafic started
                        Subitems.Add(U.MonthTrafLimits.CurMonthStart)
                    Case 35 'M.Fee
                        ' The fee text is formatted before the branch. Negative fees or algorithms
                        ' below 1 give "0" in export and a dash on screen. Algorithm 1 shows "-x
                        ' %", algorithm 2 shows "x currency" and algorithm 3 shows "-x currency".
                        Dim S1 As String = ProcessMoneyString(Math.Round(U.Billing.PersonalFee, 2, MidpointRounding.AwayFromZero))
                        If U.Billing.PersonalFee < 0 Or U.Billing.PersonalFeeAlgoritm < 1 Then
                            Subitems.Add(If(Export, "0", "-"))
                        ElseIf U.Billing.PersonalFeeAlgoritm = 1 Then '% 
                            Subitems.Add("-" & S1 & " %")
                        ElseIf U.Billing.PersonalFeeAlgoritm = 2 Then '1 - amount of money
                            Subitems.Add(S1 & " " & MyParams.CurrencyName)
                        ElseIf U.Billing.PersonalFeeAlgoritm = 3 Then '1 - amount of money
                            Subitems.Add("-" & S1 & " " & MyParams.CurrencyName)
                        End If
                    Case 36 'M.Fee date
                        Subitems.Add(If(U.Billing.FeeTime = Nothing, "-", CStr(U.Billing.FeeTime)))
                    Case 37 'Interface
                        Subitems.Add(U.Autorize.InterfaseName)
                    Case 39 'Hostname
                        Subitems.Add(If(U.ActiveState.HostName.Length > 0, U.ActiveState.HostName, "-"))
                    Case 40 'Autorization type
                        Dim AutType = ""
                        ' Dial-in users get a label built from the dial-in name, and unknown names
                        ' are shown in upper case. Other users are labelled HotSpot, or by whether
                        ' the first entry has a MAC.
                        If U.Autorize.DialIn Then
                            Select Case U.Autorize.DialInName
                                Case "any" : AutType = "PPP Any"
                                Case "pppoe" : AutType = "PPPoE"
                                Case "async" : AutType = "Async"
                                Case Else : AutType = U.Autorize.DialInName.ToUpper
                            End Select
                        Else
                            If U.Autorize.HotSpot Then
                                AutType = "HotSpot"
                            Else
                                ' A first-entry MAC longer than 8 characters marks the user as
                                ' authorized by IP plus MAC. Anything shorter counts as IP only.
                                If U.Autorize.IP_MAC(0).MAC.Length > 8 Then
                                    AutType = "IP + MAC"
                                Else
                                    AutType = "IP"
                                End If
                            End If
                        End If
                        Subitems.Add(AutType)
                    Case 42 'DHCP-Option
                        ' Detail view, which the check near the top can switch off, shows only the
                        ' first entry's comment. Otherwise every entry's comment is joined with ";
                        ' ", including empty ones.
                        If U.ActiveState.DetailViewEnabled Then
                            Subitems.Add(U.Autorize.IP_MAC(0).Comment)
                        Else
                            Dim sb1 As New System.Text.StringBuilder
                            For i2 = 0 To U.Autorize.IP_MAC.Count - 1
                                sb1.Append(U.Autorize.IP_MAC(i2).Comment & "; ")
                            Next
                            Subitems.Add(sb1.ToString.TrimEnd.TrimEnd(CChar(";")))
                        End If
                    Case 43 'IL - Interface Lan
                        If U.ActiveState.Connected Then
                            Dim LL1 As New List(Of String)
                            ' Lists each destination interface once, in first-seen order.
                            ' Duplicates are dropped by the IndexOf check. Users who are not
                            ' connected get an empty cell rather than a dash.
                            For Each K In U.Billing.LanFromBallance
                                If LL1.IndexOf(K.DstInterface) < 0 Then LL1.Add(K.DstInterface)
                            Next
                            Subitems.Add(Join(LL1.ToArray, ", "))
                        Else
                            Subitems.Add("")
                        End If
                    Case 44 'Active services
                        Dim EnServcs = U.Billing.GetEnabledServices
                        If EnServcs.Length = 0 Then
                            Subitems.Add("-")
                        Else
                            Subitems.Add(EnServcs)
                        End If
                    Case 45 'Turboset
                        ' While turbo mode is active, the cell shows its end time: the turbo start
                        ' plus TurboLen minutes.
                        If IsTurbo(U, 0) Then
                            Subitems.Add(U.Billing.TurboStartIn.AddMinutes(U.Billing.TurboLen))
                        Else
                            Subitems.Add("-")
                        End If
                    Case 46 'Promisd payment
                        ' An active promised payment shows its end, which is the start plus
                        ' DelayedFeeLen days. Otherwise the last recorded end is shown when it is
                        ' set, and a dash when it is not.
                        If IsPromisedPay(U, 0) Then
                            Subitems.Add(U.Billing.DelayedPayStartIn.AddDays(U.Billing.DelayedFeeLen))
                        Else
                            If CDate(U.Billing.LastPromisePayEnded) <> Nothing Then
                                Subitems.Add(U.Billing.LastPromisePayEnded)
                            Else
                                Subitems.Add("-")
                            End If
                        End If
                    Case 48 'Address 2
                        If ShowPersonalInfo Then
                            Subitems.Add(U.PersonalInfo.Address2)
                        Else
                            Subitems.Add("-")
                        End If
                    Case 49 'Uptime
                        Dim sb1 = "-"
                        ' Dial-in users get one uptime per entry, separated by "; ", but only
                        ' while connected. Users who are not connected keep the initial dash.
                        If U.Autorize.DialIn Then
                            If U.ActiveState.Connected Then
                                sb1 = ""
                                For ix = 0 To U.Autorize.IP_MAC.Count - 1
                                    Dim D1a = Now
                                    ' An unset PPP_Uptime (Date.MinValue) keeps an empty slot, so the uptimes line
                                    ' up with the connection entries.
                                    If U.Autorize.IP_MAC(ix).PPP_Uptime <> Date.MinValue Then
                                        sb1 &= UptimeToString(U.Autorize.IP_MAC(ix).PPP_Uptime) & "; "
                                    Else
                                        sb1 &= "; "
                                    End If
                                Next
                            End If
                        Else
                            sb1 = ""
                            If U.ActiveState.Connected Then
                                If U.Billing.LastConnected.Year > 2000 Then
                                    Dim dd1 = Now
                                    ' D is the whole number of days since the last connection, and
                                    ' S is the rest in seconds. For a connection made 1 day, 2
                                    ' hours, 3 minutes and 4 seconds ago, D is 1 and S is 93784 −
                                    ' 86400 = 7384. The result is "1d 02:03:04".
                                    Dim D = CInt(Math.Floor((dd1.ToUniversalTime - U.Billing.LastConnected.ToUniversalTime).TotalDays))
                                    dd1 = Now
                                    Dim S = CInt(Math.Round((dd1.ToUniversalTime - U.Billing.LastConnected.ToUniversalTime).TotalSeconds - (D * 3600 * 24)))
                                    ' An unset Date starts at midnight, so adding S seconds gives
                                    ' a time of day whose hour, minute and second become the clock
                                    ' part. Each part is padded to two digits.
                                    Dim DT2 As Date = Nothing
                                    Dim DT3 = DT2.AddSeconds(S)
                                    Dim h As String = DT3.Hour
                                    If h.Length < 2 Then h = "0" & h
                                    Dim m As String = DT3.Minute
                                    If m.Length < 2 Then m = "0" & m
                                    Dim s2 As String = DT3.Second
                                    If s2.Length < 2 Then s2 = "0" & s2
                                    sb1 &= If(D > 0, D & "d ", "") & h & ":" & m & ":" & s2 & "; "
                                End If
                            End If
                        End If
                        ' Removes the trailing "; " left by the loops above. A non-connected,
                        ' non-dial-in user ends with an empty cell.
                        Subitems.Add(sb1.TrimEnd.TrimEnd(CChar(";")))
                    Case 50 'INF
                        Subitems.Add(U.PersonalInfo.Inform)
                    Case 51 'INF2
                        Subitems.Add(U.PersonalInfo.Inform2)
                    Case 52 'не активные услуги service
                        Dim EnServcs = U.Billing.GetEnabledServicesWithPay
                        If EnServcs.Length = 0 Then
                            Subitems.Add("-")
                        Else
                            Subitems.Add(EnServcs)
                        End If
                    Case 53 'списание с расписания
                        If U.Billing.StatusON Then
                            ' The default is tomorrow at midnight plus FeeDivSecs, so 3600 gives
                            ' 01:00 tomorrow. The loop scans from the end and stops at the first
                            ' tariff fee-processing item it finds, so the highest-indexed matching
                            ' item overrides the default.
                            Dim n = Today.AddDays(1)
                            Dim DT1 = n.AddSeconds(U.Billing.FeeDivSecs)
                            For i2 = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                Dim PInfo = U.Billing.ScheduledPaying.Item(i2)
                                If Not IsNothing(PInfo) Then
                                    If PInfo.IsSystemPayment Then
                                        If PInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                            If PInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                DT1 = PInfo.PayDate
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            Subitems.Add(CStr(DT1))
                        Else
                            Subitems.Add("-")
                        End If
                    Case 54 'Статус
                        ' Status GUIDs of 1000 or below are shown as a dash without a lookup, and
                        ' so are GUIDs that match no status.
                        If U.ActiveState.StatusGUID > 1000 Then
                            Dim SI = FindStatus(U.ActiveState.StatusGUID)
                            If Not IsNothing(SI) Then
                                Subitems.Add(SI.StatusName)
                            Else
                                Subitems.Add("-")
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 55 'ID for sort
                        Subitems.Add(U.NumID)
                    Case 56 'Tarifa i index
                        ' These two columns hold list positions of the user's tariff and group,
                        ' not their names.
                        Subitems.Add(MyParams.Tarifs.IndexOf(U.Billing.Tarif))
                    Case 57 'Group i index
                        Subitems.Add(MyParams.Groups.IndexOf(U.Billing.Group))
                    Case 58 'last feewrotoff2
                        Subitems.Add(If(U.Billing.LastFeeWriteOff2 = Nothing, "-", CStr(U.Billing.LastFeeWriteOff2)))
                    Case 59 'telegram
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Telegram, "-"))
                    Case 60 'whatsapp
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.WhatsApp, "-"))
                    Case 61 'mail
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Mail, "-"))
                    Case 62 'passport
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Passport, "-"))
                    Case 63 'Online_status
                        Subitems.Add(If(U.ActiveState.Connected, "●", "◌"))
                    Case 64 'Remaining time
                        If U.ActiveState.WebAutorized Then
                            ' When the web authorization started after the last activity, the
                            ' remaining time is the timeout in seconds minus the time elapsed
                            ' since it started. For a 30-minute timeout started 10 minutes ago,
                            ' that is 1800 − 600 = 1200 seconds, shown as "00:20:00".
                            Dim DT2 As Long = (U.Billing.WebAuthStarted - U.ActiveState.LastActiveTime2).TotalSeconds
                            If DT2 > 0 Then
                                DT2 = ((MyParams.WebAuthorityTimeout * 60) - (Now - U.Billing.WebAuthStarted).TotalSeconds)
                            Else
                                DT2 = DT2 - (MyParams.WebAuthorityTimeout * 60)
                            End If
                            If DT2 > 0 Then
                                Dim D As Date = Nothing
                                Dim d2 = D.AddSeconds(DT2)
                                ' Whole days are taken out separately, because the time-of-day
                                ' part alone wraps every 86400 seconds. For example, 90000 seconds
                                ' gives "1d 01:00:00".
                                Dim d3 As Integer = Math.Floor(DT2 / 86400)
                                Subitems.Add(If(d3 > 0, d3 & "d ", "") & d2.TimeOfDay.ToString)
                            Else
                                Subitems.Add("-")
                            End If
                        Else
                            Subitems.Add("-")
                        End If
                    Case 65 'TrafCur БОНУСНЫЙ
                        Dim sb1 As New System.Text.StringBuilder
                        Dim Size1 As Integer = 0
                        ' Bonus traffic uses the same layout and the same _TrafItemsCount counting
                        ' as the traffic column, but has its own visibility settings and no total
                        ' part.
                        If MyParams.ShowDayBonusTraffic Then
                            sb1.Append(Math.Round(CDbl(U.DayTrafLimits.BonusDayTrafRx / TrafSizes), 1, MidpointRounding.AwayFromZero))
                            Size1 += 1
                            If MyParams.ShowOutBonusTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(CDbl(U.DayTrafLimits.BonusDayTrafTx / TrafSizes), 1, MidpointRounding.AwayFromZero))
                            sb1.Append("   ")
                        End If
                        If MyParams.ShowMonthBonusTraffic Then
                            Size1 += 1
                            sb1.Append(Math.Round(CDbl(U.MonthTrafLimits.BonusMonthTrafRx / TrafSizes), 1, MidpointRounding.AwayFromZero))
                            If MyParams.ShowOutBonusTraffic Then Size1 += 1 : sb1.Append(" / ") : sb1.Append(Math.Round(CDbl(U.MonthTrafLimits.BonusMonthTrafRx / TrafSizes), 1, MidpointRounding.AwayFromZero))
                            sb1.Append("   ")
                        End If
                        _TrafItemsCount = Size1
                        Subitems.Add(sb1.ToString)
                    Case 66 'Block reason
                        Dim R As String = ""
                        ' Each known block reason is mapped to a localized string from the Strings
                        ' table. A value with no case here is shown as its integer number.
                        Select Case U.Billing.BlockReason
                            Case BillingCore.BlockReasonInfo.NoBlock
                                R = "-"
                            Case BillingCore.BlockReasonInfo.Archived
                                R = Strings(1439) 'Strings(1439)="Архив"
                            Case BillingCore.BlockReasonInfo.Balance
                                R = Strings(1433) 'Strings(1433)="на нуле "
                            Case BillingCore.BlockReasonInfo.BlockTariff
                                R = Strings(1437) 'Strings(1437)="тарифный план запрещает"
                            Case BillingCore.BlockReasonInfo.Dates
                                R = Strings(1435) 'Strings(1435)="дата запрещает"
                            Case BillingCore.BlockReasonInfo.Disabled
                                R = Strings(1436) 'Strings(1436)="запрещён"
                            Case BillingCore.BlockReasonInfo.NoMoneyToFee
                                R = Strings(1434) 'Strings(1434)="нет ср-в"
                            Case BillingCore.BlockReasonInfo.Reserved
                                R = Strings(1438) 'Strings(1438)="зарезервирован"
                            Case BillingCore.BlockReasonInfo.NoMoneyToFeeAndBalance
                                R = Strings(1434) & ", " & Strings(1433)
                            Case BillingCore.BlockReasonInfo.Agent
                                R = Strings(1687) 'Strings(1687)="Агент"
                            Case BillingCore.BlockReasonInfo.NoOferta
                                R = Strings(1688) 'Strings(1688)="Не принята оферта "
                            Case BillingCore.BlockReasonInfo.AfterBlockMonthPaymentNeeded
                                R = Strings(1735) 'Strings(1735)="Абонплата за следующий месяц не оплачена"
                            Case BillingCore.BlockReasonInfo.DayTraffic
                                R = Strings(1763) 'Strings(1763)="превышен дневной лимит"
                            Case BillingCore.BlockReasonInfo.MonthTraffic
                                R = Strings(1764) 'Strings(1764)="превышен месячный лимит"
                            Case BillingCore.BlockReasonInfo.NoTariff
                                R = Strings(1858) 'Strings(1858)="нет тарифа"
                            Case BillingCore.BlockReasonInfo.PassportExpired
                                R = Strings(1867) 'Strings(1867)="просрочен паспорт"
                            Case Else
                                R = CInt(U.Billing.BlockReason)
                        End Select
                        If U.Billing.BlockReason <> BillingCore.BlockReasonInfo.NoBlock Then
                            ' For a delayed block, the days left are BlockDelaySize minus the days
                            ' since the stop, rounded up. A size of 5 with a stop 2.3 days ago
                            ' gives ceiling(2.7) = 3.
                            If IsDelayedBlock(U) Then 'если это отложенная блокировка
                                Dim days1 = CInt(Math.Ceiling(U.Billing.Tarif.BlockDelaySize - (Now - U.Billing.StopedDate).TotalDays))
                                R &= " (" & String.Format(Strings(1826), days1) & ")" 'Strings(1826)="заблокируется через %# дн."
                            End If
                        End If
                        Subitems.Add(R)
                    Case 67 'Рекомендуемый платеж
                        Dim RP1 As String = "-"
                        ' With money statistics visible, the user's recommended payment is shown
                        ' by default. The money account's figure replaces it only when the
                        ' admin-level setting is off, an account exists and the account-level
                        ' setting is on.
                        If ShowMoneyStat Then
                            RP1 = ProcessMoneyString(U.Billing.RecomendedPay)
                            If Not MyParams.FullPayRecomendationOnMoneyAccAdmin Then
                                Dim MONAcc = U.Billing.MoneyAccountObj
                                If Not IsNothing(MONAcc) And MyParams.FullPayRecomendationOnMoneyAcc Then
                                    RP1 = ProcessMoneyString(MONAcc.RecomendedPay)
                                End If
                            End If
                        End If
                        Subitems.Add(RP1)
                    Case 68 '"Списание (тариф)"
                        Dim P1 As String = "-"
                        ' This loop runs to index 0 without leaving early, so the lowest-indexed
                        ' matching tariff fee item supplies the date. Case 53 stops at the
                        ' highest-indexed match instead. Midnight times are removed from the text.
                        For i2 = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim PInfo = U.Billing.ScheduledPaying.Item(i2)
                            If Not IsNothing(PInfo) Then
                                If PInfo.IsSystemPayment Then
                                    If PInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff And
                                    PInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                        Dim PD = PInfo.PayDate
                                        P1 = PD.ToString.Replace("00:00:00", "")
                                    End If
                                End If
                            End If
                        Next
                        Subitems.Add(P1)
                    Case 69 'Smotreshka id
                        Subitems.Add(U.Billing.SmotreshkaUserID)
                    Case 70 'tv24 id
                        ' A negative external service ID means no account and gives an empty cell.
                        Subitems.Add(If(U.Billing.TV24hUserID >= 0, U.Billing.TV24hUserID, ""))
                    Case 71 'OMEGAtv id
                        Subitems.Add(If(U.Billing.OmegaTVUserID >= 0, U.Billing.OmegaTVUserID, ""))
                    Case 72 'trinity id
                        Subitems.Add(If(U.Billing.TrinitY_UserID >= 0, U.Billing.TrinitY_UserID, ""))
                    Case 73 'ФИО для юр лиц 
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Principal, ""))
                    Case 74 'Полное название компании
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Company, ""))
                    Case 75 'Юридический адрес
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.LegalAddress, ""))
                    Case 76 'Банк в котором расчетный счет
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.Bank, ""))
                    Case 77 'Расчетный счет в банке
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.RS, ""))
                    Case 78 'ИНН
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.INN, ""))
                    Case 79 'БИК
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.BIK, ""))
                    Case 80 'кем выдан паспорт
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.PassportVidan, ""))
                    Case 81 'дата выдачи паспорта
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.PassportDate, ""))
                    Case 82 'код подразделения ile Бюро
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.PassportCode, ""))
                    Case 83 'серия паспорта
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.PassportSeria, ""))
                    Case 84 'номер паспорта
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.PassportNumber, ""))
                    Case 85 'дата рождения
                        ' Only the date part of the birth date is kept. The midnight time that
                        ' ToString adds is then removed.
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.BornDate.Date.ToString.Replace("00:00:00", ""), ""))
                    Case 86 'Месторождения
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.BornIn, ""))
                    Case 87 'ProstoTV ID
                        Subitems.Add(U.Billing.ProstoTV_UserID)
                    Case 88 'megogo ID
                        Subitems.Add(U.Billing.MegogoTV_UserID)
                    Case 89 'рассрочка платежа
                        ' The text for the installment column comes entirely from
                        ' GetDelayedFeeBlockReason.
                        Subitems.Add(GetDelayedFeeBlockReason(U.Billing.DelayedFeeBlockReason, U))
                    Case 90 'short id
                        Subitems.Add(U.Autorize.ShortGUID)
                    Case 91 'iptvportal id
                        Subitems.Add(If(U.Billing.IPTVPORTAL_UserID >= 0, U.Billing.IPTVPORTAL_UserID, ""))
                    Case 92 'sweet.tv id
                        Subitems.Add(If(U.Billing.Sweet_UserID >= 0, U.Billing.Sweet_UserID, ""))
                    Case 93 'ОГРН
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.OGRN, ""))
                    Case 94 'л.с.
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.LS, ""))
                    Case 95 'Контрольно-счетная палата
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.KS, ""))
                    Case 96 'КПП
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.KPP, ""))
                    Case 97 'Контактное лицо
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.ContactPerson, ""))
                    Case 98 'Адрес по которому находится офис
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.BillingAddress, ""))
                    Case 99 'Адрес для отчетных документов
                        Subitems.Add(If(ShowPersonalInfo, U.PersonalInfo.MailingAddress, ""))
                    Case 100 'Авторизация разрешена
                        Subitems.Add(Int(U.Autorize.Enabled))
                    Case 101 'Алгоритм расчета кредита
                        Select Case U.Billing.PersonalCreditAlgoritm
                            Case 0 : Subitems.Add(Strings(1680)) '"Как в тарифе"
                            Case 1 : Subitems.Add(Strings(1681)) '"Процент"
                            Case 2 : Subitems.Add(Strings(1682)) '"фиксировано, на момент подключения"
                            Case 3 : Subitems.Add(Strings(1684)) '"фиксировано"
                            Case Else
                                Subitems.Add("")
                        End Select
                    Case 102 'Алгоритм расчета рекомендуемой абонплаты 
                        Select Case U.Billing.PersonalFeeAlgoritm
                            Case 0 : Subitems.Add(Strings(1680)) '"1680","Как в тарифе"
                            Case 1 : Subitems.Add(Strings(1681)) '"1681","Процент"
                            Case 2 : Subitems.Add(Strings(1682)) '"1682","фиксировано, на момент подключения"
                            Case 3 : Subitems.Add(Strings(1684)) '"1684","фиксировано"
                            Case Else
                                Subitems.Add("")
                        End Select
                    Case 103 'Домашний телефон
                        Subitems.Add(If(U.PersonalInfo.HomeTel.Length > 3, U.PersonalInfo.HomeTel, "-"))
                    Case 104 'Денежный счет
                        Subitems.Add(If(Not IsNothing(U.Billing.MoneyAccountObj), U.Billing.MoneyAccountObj.Name, "-"))
                    Case 105 'Caller_ID
                        Dim SBC As New System.Text.StringBuilder
                        For i2 = 0 To U.Autorize.IP_MAC.Count - 1
                            Dim MC1 = U.Autorize.IP_MAC(i2)
                            If MC1.CallerID.Length > 0 Then SBC.Append(MC1.CallerID & ", ")
                        Next
                        ' Joins the non-empty caller IDs with ", ". The last separator is cut by
                        ' shortening the builder by two characters, and no IDs give an empty cell.
                        If SBC.Length > 0 Then SBC.Length -= 2 : Subitems.Add(SBC.ToString) Else Subitems.Add("")
                        SBC.Clear() : SBC = Nothing
                    Case 106 'День абон.платы
                        Subitems.Add(If(U.Billing.PersonalFeeDayOfMonth >= 1, U.Billing.PersonalFeeDayOfMonth, "-"))
                    Case 107 'Всего к списанию от тарифа
                        ' Adds up the planned amounts of the tariff's scheduled items of both the
                        ' fee-processing and the port-payment kind. The sum is shown with two
                        ' digits through TrimDigit.
                        Dim MustBePay = 0.00F
                        For i2 = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                            Dim PInfo = U.Billing.ScheduledPaying.Item(i2)
                            If Not IsNothing(PInfo) Then
                                If PInfo.IsSystemPayment Then
                                    If PInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Tariff Then
                                        If PInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Or
                                            PInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.PortPay Then
                                            MustBePay += PInfo.PlannedPaySize
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        Subitems.Add(TrimDigit(MustBePay, 2))
                    Case 108 'Всего к списанию от доп. услуг
                        Dim MustBePay = 0.00F
                        ' Service charges are summed only for non-archived tariffs, so an archived
                        ' user shows 0.
                        If Not U.Billing.Tarif.Archive Then
                            For i2 = U.Billing.ScheduledPaying.Count - 1 To 0 Step -1
                                Dim PInfo = U.Billing.ScheduledPaying.Item(i2)
                                If Not IsNothing(PInfo) Then
                                    If PInfo.IsSystemPayment Then
                                        If PInfo.SystemPayInitializer = User.BillingInfo.ScheduledPayingServiceInitializer.Service Then
                                            If PInfo.SystemPayAction = User.BillingInfo.ScheduledPayingServiceAction.ProcessFee Then
                                                MustBePay += PInfo.PlannedPaySize
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        Subitems.Add(TrimDigit(MustBePay, 2))
                    Case 109 'SendToTelegram
                        Subitems.Add(Int(U.Billing.SendToTelegram))
                    Case 110 'Side_user_id
                        Subitems.Add(U.Billing.UserSideID)
                    Case 111 'ЗИП_КОД
                        Subitems.Add(U.PersonalInfo.ZIP_CODE)
                    Case 112 'IPTVmedia id
                        Subitems.Add(U.Billing.IPTVmedia_UserID)
                    Case 113 'Accepted oferta
                        If U.Billing.OfertaAccepted Then
                            ' An acceptance without a recorded date is shown as "+".
                            Subitems.Add(If(U.Billing.OfertaAcceptedDate = Nothing, "+", U.Billing.OfertaAcceptedDate))
                        Else
                            Subitems.Add("-")
                        End If
                    Case 114 'WEB language
                        If Export Then
                            ' Export writes the language's numeric value. The screen shows the
                            ' lower-case enum name.
                            Subitems.Add(CInt(U.Billing.UserWEBlanguage))
                        Else
                            Subitems.Add(System.Enum.GetName(GetType(User.BillingInfo.UserWEBlanguageInfo), U.Billing.UserWEBlanguage).ToLower)
                        End If
                    Case 115 'запланирован запуск услуги ScheduledStart
                        Dim sb1 As String = ""
                        'ServiceStartPlanner
                        For i2 = U.Billing.ServiceStartPlanner.Count - 1 To 0 Step -1
                            Dim G1 = U.Billing.ServiceStartPlanner.Item(i2)
                            If G1.StartService Then
                                Dim SSI = G1.SVC
                                If Not IsNothing(SSI) Then
                                    sb1 &= SSI.Name & " (" & G1.InitTime & "), "
                                End If
                            End If
                        Next
                        Subitems.Add(sb1.TrimEnd.TrimEnd(CChar(",")))
                    Case 116 'запланирован отключение услуги
                        Dim sb1 As String = ""
                        For i2 = U.Billing.ServiceStartPlanner.Count - 1 To 0 Step -1
                            Dim G1 = U.Billing.ServiceStartPlanner.Item(i2)
                            If G1.StartService = False Then
                                Dim SSI = G1.SVC
                                If Not IsNothing(SSI) Then
                                    sb1 &= SSI.Name & " (" & G1.InitTime & "), "
                                End If
                            End If
                        Next
                        Subitems.Add(sb1.TrimEnd.TrimEnd(CChar(",")))
                    Case 117 'Moovi id
                        Subitems.Add(U.Billing.Moovi_UserID)
                    Case 118 'Платежный веб сервис
                        Subitems.Add(Int(U.Billing.PWA_User))
                    Case 119 'Last_accounting
                        Subitems.Add(If(U.Billing.LastFeeProcessed = Nothing, "-", U.Billing.LastFeeProcessed))
                    Case 120 'SendToMax
                        Subitems.Add(Int(U.Billing.SendToMax))
                    Case 121 'MAX
                        Subitems.Add(U.PersonalInfo.MAX)
                    Case 122 'DayToStop 0
                        If U.Billing.StatusON Then
                            Dim V As String = "-"
                            If U.ActiveState.DaysToStop0 < 9999 Then V = U.ActiveState.DaysToStop0
                            Subitems.Add(V)
                        Else
                            Subitems.Add("-")
                        End If
                    Case 123 'DayToStop 00
                        If U.Billing.StatusON Then
                            ' This is the same rule as for DaysToStop2, applied to DaysToStop00
                            ' and keyed on DaysToStop0.
                            If U.ActiveState.DaysToStop0 >= 9999 And U.ActiveState.DaysToStop00 <> Nothing Then
                                Subitems.Add("-")
                            Else
                                Subitems.Add(CStr(U.ActiveState.DaysToStop00))
                            End If
                        Else
                            Subitems.Add("-")
                        End If

                    Case Else
                        ' Identifiers above 999 are user-defined fields. A cell is filled only
                        ' when both the field definition and its column entry exist. Smaller
                        ' unknown identifiers get an empty cell.
                        If I > 999 Then
                            Dim F As Integer = -1
                            Dim FLD = FindFields(I, F)
                            Dim C = FindColIndexFromTag2(I)
                            If Not IsNothing(FLD) And Not IsNothing(C) Then
                                Dim V As User.PersonalInfo2.FieldsAndValues = FindFieldInUser(U, I)
                                If Not IsNothing(V) Then
                                    Select Case FLD.FieldType
                                        Case FieldTypeInfo.File, FieldTypeInfo.Stock
                                            ' File and stock fields hold an array whose first
                                            ' element is shown. Any other stored value gives an
                                            ' empty cell.
                                            If IsArray(V.FieldValue) Then Subitems.Add(V.FieldValue(0)) Else Subitems.Add("")
                                        Case FieldTypeInfo.DateValue
                                            If IsDate(V.FieldValue) Then
                                                Dim TD As Date = CDate(V.FieldValue)
                                                ' The default Date is shown as empty. Midnight times
                                                ' are removed in both the two-digit and one-digit
                                                ' hour forms that ToString can produce.
                                                If TD <> Nothing Then Subitems.Add(TD.ToString.Replace("00:00:00", "").Replace("0:00:00", "")) Else Subitems.Add("")
                                            Else
                                                Subitems.Add("")
                                            End If
                                        Case FieldTypeInfo.Traffic
                                            Dim sb As New System.Text.StringBuilder
                                            Dim Size1 As Integer = 0
                                            ' Custom traffic fields take their day, month, total
                                            ' and outgoing visibility from the column's own
                                            ' TrafficObj instead of the global settings. They also
                                            ' write _TrafItemsCount.
                                            Dim TrafInfo = C.TrafficObj
                                            Dim TrafSubitem = V.TrafField
                                            If Not IsNothing(TrafSubitem) Then
                                                If TrafInfo.ShowDayTraffic Then
                                                    sb.Append(Math.Round(TrafSubitem.CurDayTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                    Size1 += 1
                                                    If TrafInfo.ShowOutTraffic Then Size1 += 1 : sb.Append(" / ") : sb.Append(Math.Round(TrafSubitem.CurDayTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                    sb.Append("   ")
                                                End If
                                                If TrafInfo.ShowMonthTraffic Then
                                                    Size1 += 1
                                                    sb.Append(Math.Round(TrafSubitem.CurMonthTraffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                    If TrafInfo.ShowOutTraffic Then Size1 += 1 : sb.Append(" / ") : sb.Append(Math.Round(TrafSubitem.CurMonthTrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                    sb.Append("   ")
                                                End If
                                                If TrafInfo.ShowAllTraffic Then
                                                    Size1 += 1
                                                    sb.Append(Math.Round(TrafSubitem.Traffic / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                    If TrafInfo.ShowOutTraffic Then Size1 += 1 : sb.Append(" / ") : sb.Append(Math.Round(TrafSubitem.TrafficOut / TrafSizes, 1, MidpointRounding.AwayFromZero))
                                                End If
                                            End If
                                            _TrafItemsCount = Size1
                                            Subitems.Add(sb.ToString)
                                        Case FieldTypeInfo.Speed
                                            Dim Subitem = V.SpeedField
                                            If Not IsNothing(Subitem) Then
                                                ' Rates are shown only when one direction is above
                                                ' zero. Conversion uses Kbit_Size unless KB mode is
                                                ' on.
                                                If Subitem.CurRx > 0 Or Subitem.CurTx > 0 Then
                                                    If MyParams.SpeedInKB Then
                                                        Subitems.Add(Subitem.CurRx & " / " & Subitem.CurTx)
                                                    Else
                                                        Subitems.Add(Math.Round(Subitem.CurRx / MyParams.Kbit_Size, 1) & " / " & Math.Round(Subitem.CurTx / MyParams.Kbit_Size, 1))
                                                    End If
                                                Else
                                                    Subitems.Add("")
                                                End If
                                            End If
                                        Case Else
                                            Subitems.Add(V.FieldValue)
                                    End Select
                                Else
                                    ' A user with no stored value gets "0" for flag and numeric
                                    ' fields, so those cells still read as numbers. Other field
                                    ' types get an empty cell.
                                    If FLD.FieldType = FieldTypeInfo.FlagValue Then
                                        Subitems.Add("0")
                                    ElseIf FLD.FieldType = FieldTypeInfo.NumValue Then
                                        Subitems.Add("0")
                                    Else
                                        Subitems.Add("")
                                    End If
                                End If
                            Else
                                Subitems.Add("")
                            End If
                        Else
                            Subitems.Add("")
                        End If
                End Select
            Next
        Catch ex As Exception
            ' Any failure ends the column loop. It is logged, and the row keeps only the texts
            ' built before it, so later columns are missing from the result.
            ErrorToLog(ex)
        End Try

        ' Sized from the collected texts, so an empty list gives a zero-length array rather than
        ' an error.
        Dim R2(Subitems.Count - 1) As ListViewItem.ListViewSubItem
        Try
            For i2 = 0 To Subitems.Count - 1
                R2(i2) = New ListViewItem.ListViewSubItem
                ' Each text becomes a new subitem. A failure here is logged, and the remaining
                ' array slots stay Nothing.
                R2(i2).Text = Subitems.Item(i2)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return R2
    End Function

End Module
