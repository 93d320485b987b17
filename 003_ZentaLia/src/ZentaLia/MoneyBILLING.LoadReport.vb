' Builds a money-transaction report in BillingList when ToolStripButton3 is clicked. The handler
' reads the date range, the client selection, the tariff and group lists and many category flags
' from the form. It turns them into one SELECT on the `moneys` table and pages through the result
' 100000 rows at a time. Each kept row becomes a ListViewItem in MoneyBillingItems, and its amount
' is added to running totals chosen by moneytype, actionid and actionsubid. Summary lines built
' from those totals go into MoneyBillingItems2, and the steps after the Try block size the virtual
' list from both collections and restore the button, cursor and timer. SQLobj is reused between
' clicks, and the cashier and payment-plugin lists are indexed by the positions they had when the
' run started.
Imports MySql.Data.MySqlClient
Imports System.ServiceModel
Imports Ionic.Zip
Imports System.IO.Compression
Imports System.Text

Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Click handler that runs the whole report; the event arguments are not read, and every input
    ''' comes from form controls, fields such as ClientsList, KassirsList, TarifsList and
    ''' GroupsList, and the saved date ranges in MyParams. An Exit Sub inside the Try leaves the
    ''' method at once, so the closing steps after End Try do not run on those paths.
    ''' </summary>
    Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        ' An exception thrown while either list is being built is logged by the Catch below.
        ' Control then falls through to the closing steps, so the list shows whatever rows and
        ' summary lines were collected before the failure.
        Try
            '############ Create list of all financial plugins #######
            Dim FinMod As New List(Of Core.Plugin)
            ' Payment plugins are kept in their PluginsList order. That position is reused as the
            ' index into PluginsSumm and PluginsFilter and as the offset added to BaseStart for
            ' the row icon, so all three are tied to the same ordering.
            For Each plug As Core.Plugin In Core.PluginsList
                If plug.PluginType = Core.Plugin.PluginTypes.PayPlugin Then
                    FinMod.Add(plug)
                End If
            Next

            ' VB array bounds are inclusive, so PluginsSumm gets FinMod.Count + 1 slots, and the
            ' report reads slots 0 to FinMod.Count - 1. With no payment plugins the array still
            ' has one slot, which no loop below visits.
            Dim PluginsSumm(FinMod.Count) As Single
            Dim CashiersCount As Integer = 0
            ' CashiersSumm gets one slot per cashier: with three cashiers the upper bound is 2,
            ' giving slots 0 to 2. With an empty cashier list the bound stays 0, and that single
            ' slot is never filled because CashiersGUID is empty and no lookup can find an index.
            If Core.MyParams.CashiersList.Count > 0 Then
                CashiersCount = Core.MyParams.CashiersList.Count - 1
            End If

            ' Per-cashier totals are Decimal while the other totals are Single, so each Single
            ' amount is widened when it is added to a cashier slot.
            Dim CashiersSumm(CashiersCount) As Decimal
            Dim CashiersGUID As New List(Of Long)
            Dim CashiersLogin As New List(Of String)
            Dim ded As Integer = 0

            ' CashiersLogin and CashiersGUID are filled in CashiersList order. An index found in
            ' CashiersGUID during the row loop therefore also selects the matching login and
            ' CashiersSumm slot when the cashier lines are printed.
            For ded = 0 To Core.MyParams.CashiersList.Count - 1
                CashiersLogin.Add(Core.MyParams.CashiersList.Item(ded).CashierLogin)
                CashiersGUID.Add(Core.MyParams.CashiersList.Item(ded).GUID)
            Next

            ' The search box is hidden, ProcessFilterButtons runs and HideTimer stops before the
            ' busy check below, so these happen even when the handler then returns early.
            SearchBOX.Visible = False
            ProcessFilterButtons()
            HideTimer.Enabled = False
            ' ToolStripButton3 stays disabled from the next lines until the closing steps
            ' re-enable it. This check therefore returns at once if the handler is entered again
            ' during a run, for instance through one of the DoEvents calls further down.
            If ToolStripButton3.Enabled = False Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ToolStripButton3.Enabled = False
            ' DoEvents lets the wait cursor and the disabled button paint before the slow
            ' connection and query work starts.
            Application.DoEvents()
            ' SQLobj is reused across runs. A new connection is opened through
            ' Core.GetNewSQLConnection only when none exists or the current one reports it is not
            ' connected. If the new one is still not connected, the button and cursor are
            ' restored, a message is shown and the handler returns with the lists untouched.
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
                SQLobj = Core.GetNewSQLConnection(False, MyProgress)
                If Not SQLobj.isConnected Then
                    ToolStripButton3.Enabled = True
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
            ' Both item collections and the virtual size are cleared before the query starts, so
            ' rows from the previous run are not drawn while the new ones load.
            BillingList.BeginUpdate()
            MoneyBillingItems.Clear()
            MoneyBillingItems2.Clear()
            BillingList.VirtualListSize = 0
            ' A full collection right after clearing frees the previous run's ListViewItems before
            ' a new, possibly large, batch is allocated.
            GC.Collect(GC.MaxGeneration)

            Dim TimeBegin As Date
            Dim WasError As Boolean = False

            ' Running totals for the summary lines. Each kept transaction adds its cash amount to
            ' one or more of them, chosen by moneytype, actionid and actionsubid in the Select
            ' Case inside the row loop. The summary section then rounds and prints them.
            Dim SumPerevod As Single = 0
            Dim SumClient As Single = 0
            Dim SumService As Single = 0
            Dim SumPayment As Single = 0
            Dim SumPlategKviDovMoney As Single = 0
            Dim SumVozvratServicNomoney As Single = 0
            Dim SumRefill As Single = 0
            Dim SumDeleted As Single = 0
            Dim SumNalog As Single = 0
            Dim SumPlatezController As Single = 0
            Dim SumChangeTarif As Single = 0
            Dim SumPeriodCalc As Single = 0
            Dim SumMainAccount As Single = 0
            Dim SumServic As Single = 0

            ' These totals collect actionid 3 rows split by actionsubid. All of them except
            ' SumWellMoney are added together again into SumKrOborot after the loop.
            Dim SumAdmin As Single = 0
            Dim SumRealPayment As Single = 0
            Dim SumCredit As Single = 0
            Dim SumReturn As Single = 0
            Dim SumNeivest As Single = 0
            Dim SumKomanda As Single = 0
            Dim SumKassir As Single = 0
            Dim SumInternet As Single = 0
            Dim SumSMS As Single = 0
            Dim SumSmsPay As Single = 0
            Dim SumDopFunction As Single = 0
            Dim SumCard As Single = 0
            Dim SumStatic As Single = 0
            Dim SumTV As Single = 0
            Dim SumLan As Single = 0
            Dim SumHotSpot As Single = 0
            Dim SumIpTv As Single = 0
            Dim SumVoip As Single = 0
            Dim SumWell As Single = 0
            Dim SumWellMoney As Single = 0
            Dim SumTurbo As Single = 0

            ' SumCredit2 collects actionid 14 rows and is the only Double among the totals.
            Dim SumCredit2 As Double = 0

            ' The query runs unless no client is selected and the all-clients box is unchecked. In
            ' that case every total stays zero and only the summary lines that are added
            ' unconditionally appear, all showing zero.
            If Not (ClientsList.Count = 0 And AllClients.Checked = False) Then
                MoneyBillingItems.Clear()
                BillingList.VirtualListSize = 0
                NowClosing = False

                TimeBegin = Now
                Dim RequestTime As New System.Text.StringBuilder

                '###############################################################################################
                ' Проверяем есть ли по указанным клиентам транзакции
                '###############################################################################################
                Dim RangeStartD As Date
                ' All-clients mode and multi-client selections share one saved date pair (the 2_1
                ' and 2_2 settings), while a single client uses the 1_1 and 1_2 pair. Each kind of
                ' view therefore keeps its own default range.
                If AllClients.Checked Or ClientsList.Count > 1 Then
                    RangeStartD = MyParams.MoneyStatDefDataRange2_1
                Else
                    RangeStartD = MyParams.MoneyStatDefDataRange1_1
                End If

                Dim RangeStoptD As Date = Today.AddDays(1)

                ' The fallback start is the first day of the previous month. AddDays(1 - Day)
                ' moves to the 1st of the current month and AddMonths(-1) steps back one month, so
                ' on the 15th of a month the result is the 1st of the month before.
                Dim RangeStartF As Date = Today.AddDays(1 - Today.Day).AddMonths(-1)

                ' A saved start whose year is 1970 is treated as not set, so the fallback stays.
                ' Any other saved date becomes the start.
                If RangeStartD.Year <> 1970 Then
                    RangeStartF = RangeStartD
                End If

                ' A date typed in DataText1 wins over both defaults and is written back to the
                ' saved setting for the current mode. Text that IsDate rejects leaves the start
                ' unchanged and saves nothing.
                If IsDate(DataText1.Text) Then
                    RangeStartF = DataText1.Text
                    If AllClients.Checked Or ClientsList.Count > 1 Then
                        MyParams.MoneyStatDefDataRange2_1 = RangeStartF
                    Else
                        MyParams.MoneyStatDefDataRange1_1 = RangeStartF
                    End If
                End If

                ' The stop bound defaults to midnight tomorrow, and the query keeps moneytime
                ' below the stop, so with no typed end date all of today's records are included. A
                ' typed end date with no time part is used as is, so records on that day itself
                ' fall outside the range and only records up to the end of the previous day are
                ' kept.
                Dim RangeStopF As Date = Today.AddDays(1)
                If IsDate(DataText2.Text) Then
                    RangeStopF = DataText2.Text
                    If AllClients.Checked Or ClientsList.Count > 1 Then
                        MyParams.MoneyStatDefDataRange2_2 = RangeStopF
                    Else
                        MyParams.MoneyStatDefDataRange1_2 = RangeStopF
                    End If
                End If

                ' Reversed bounds are swapped so the start is always the earlier one, and the
                ' saved pair for the current mode is swapped as well. The saved swap exchanges the
                ' values held in MyParams, which can differ from the local ones when only one text
                ' box held a date.
                If RangeStartF > RangeStopF Then
                    Dim tmpD As Date = RangeStartF
                    RangeStartF = RangeStopF
                    RangeStopF = tmpD
                    If AllClients.Checked Or ClientsList.Count > 1 Then
                        tmpD = MyParams.MoneyStatDefDataRange2_1
                        MyParams.MoneyStatDefDataRange2_1 = MyParams.MoneyStatDefDataRange2_2
                        MyParams.MoneyStatDefDataRange2_2 = tmpD
                    Else
                        tmpD = MyParams.MoneyStatDefDataRange1_1
                        MyParams.MoneyStatDefDataRange1_1 = MyParams.MoneyStatDefDataRange1_2
                        MyParams.MoneyStatDefDataRange1_2 = tmpD
                    End If
                End If

                ' ClientShortGuid and ClientIndex are parallel lists: position k holds a client's
                ' ShortGUID and that client's index in Core.UsersArray. Rows are later matched by
                ' ShortGUID, and the index gives the client object used for the client column and
                ' the tariff and group checks. Selected clients that IndexOf cannot find in
                ' UsersArray are dropped.
                Dim ClientShortGuid As New List(Of Long)
                Dim ClientIndex As New List(Of Long)
                For i As Integer = 0 To ClientsList.Count - 1
                    Dim tmpind As Integer = -1
                    tmpind = Core.UsersArray.IndexOf(ClientsList(i))
                    If tmpind > -1 Then
                        ClientShortGuid.Add(Core.UsersArray(tmpind).Autorize.ShortGUID)
                        ClientIndex.Add(tmpind)
                    End If
                    ' DoEvents every 100 clients keeps the form responsive when the selection is
                    ' large.
                    If i Mod 100 = 0 Then Application.DoEvents()
                Next
                ' In all-clients mode every user is appended after any selected ones. A client can
                ' then appear twice, but IndexOf returns the first entry, which points to the same
                ' user.
                If AllClients.Checked Then
                    For i As Integer = 0 To Core.UsersArray.Count - 1
                        ClientShortGuid.Add(Core.UsersArray(i).Autorize.ShortGUID)
                        ClientIndex.Add(i)
                    Next
                End If

                Dim TotalQuery As New Text.StringBuilder
                Dim OrWas As Boolean = False
                Dim ClientGUIDSQL As New Text.StringBuilder

                ' The user_name restriction is put into the SQL only for a partial selection of
                ' fewer than 256 clients. Each ShortGUID adds "user_name=N or ", and the Mid call
                ' in the query cuts the last four characters " or ". For example, 17 and 42 become
                ' "( user_name=17 or user_name=42) and ". With 256 or more clients, or in
                ' all-clients mode, the query returns every user's rows in the range and the
                ' ClientShortGuid lookup in the row loop does the filtering.
                If Not AllClients.Checked Then
                    If ClientShortGuid.Count < 256 Then
                        For j As Integer = 0 To ClientShortGuid.Count - 1
                            ClientGUIDSQL.Append("user_name=" & ClientShortGuid.Item(j) & " or ")
                        Next
                    End If
                End If

                ' The column order of this SELECT fixes the row indexes used in the loop: 0
                ' user_name, 1 moneytime, 2 cash, 3 cash_name, 4 value1, 5 actball, 6
                ' client_login, 7 uid, 8 actionid, 9 actionsubid, 10 corrected, 11 basevalue, 12
                ' actionsubsubid, 13 moneytype. The time window is half-open: moneytime from the
                ' start value up to but not including the stop value, both converted by
                ' Core.DateToUNIXtime2.
                TotalQuery.Append("SELECT `user_name`, `moneytime`, `cash`, `cash_name`, `value1`, `actball`, `client_login`, `uid`, `actionid`, `actionsubid`, `corrected`, `basevalue`, `actionsubsubid`, `moneytype` FROM `moneys` WHERE " & If(ClientGUIDSQL.ToString.Length > 0, "( " & Mid(ClientGUIDSQL.ToString, 1, ClientGUIDSQL.ToString.Length - 4) & ") and ", "") & " (`moneytime` >=" & Core.DateToUNIXtime2(RangeStartF) & " and " & "`moneytime` < " & Core.DateToUNIXtime2(RangeStopF) & ") ")

                ' ActionFilter collects the category conditions that are joined to the query with
                ' AND. orWs records whether a condition has already been written, so the next one
                ' gets an " or " prefix. ActionFilterB records that the payment-provider group was
                ' opened, which later suppresses the actionid 10 to 12 clause.
                Dim ActionFilter As New Text.StringBuilder
                Dim ActionFilterB As Boolean = False
                ' When any payment-provider flag is on, the filter opens a group that keeps
                ' actionid 3 rows whose actionsubid is one of the chosen providers. The provider
                ' clauses below go inside this group, and the ") " appended after the plugin loop
                ' closes it. With only ShowPayeer and ShowComepay set, the group reads "
                ' (`actionid` = 3) and ( (`actionsubid` = '1') or  (`actionsubid` = '2')) ".
                If ShowLiqPay.Checked Or ShowPayeer.Checked Or ShowComepay.Checked Or ShowOnpay.Checked _
                    Or ShowQIWI Or ShowPayplug Or ShowYandex Or ShowKrasplat _
                    Or ShowNonStop Or ShowCitypay Or ShowCitypaySU Or ShowEasyPayUA Or ShowCity24 Or ShowTelCell _
                    Or ShowPrivat24 Or ShowEmail Or ShowRoboKassa Or ShowSMS Or ShowOSMP Or ShowSmotreshka Then
                    ActionFilter.Append(" (`actionid` = 3) and (")
                    OrWas = True
                    ActionFilterB = True
                End If

                Dim orWs As Boolean = False
                ' Each provider flag adds one fixed actionsubid value, written as a quoted string
                ' literal, and joins it to the previous clause with " or " once orWs is set.
                If ShowLiqPay.Checked Then
                    ActionFilter.Append(" (`actionsubid` = '0')")
                    orWs = True
                    OrWas = True
                End If
                If ShowPayeer.Checked Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '1')")
                    orWs = True
                End If
                If ShowComepay.Checked Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '2')")
                    orWs = True
                End If
                If ShowOnpay.Checked Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '3')")
                    orWs = True
                End If
                If ShowQIWI Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '4')")
                    orWs = True
                End If
                If ShowPayplug Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '5')")
                    orWs = True
                End If
                If ShowYandex Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '6')")
                    orWs = True
                End If
                If ShowTinkoff Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '20')")
                    orWs = True
                End If
                If ShowKrasplat Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '7')")
                    orWs = True
                End If
                If ShowNonStop Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '8')")
                    orWs = True
                End If
                If ShowCitypay Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '9')")
                    orWs = True
                End If
                If ShowCitypaySU Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '10')")
                    orWs = True
                End If
                If ShowEasyPayUA Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '11')")
                    orWs = True
                End If
                If ShowCity24 Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '12')")
                    orWs = True
                End If
                If ShowTelCell Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '13')")
                    orWs = True
                End If
                If ShowPrivat24 Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '14')")
                    orWs = True
                End If
                If ShowEmail Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '15')")
                    orWs = True
                End If
                If ShowRoboKassa Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '16')")
                    orWs = True
                End If
                If ShowSMS Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '17')")
                    orWs = True
                End If
                If ShowOSMP Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '19')")
                    orWs = True
                End If
                If ShowSmotreshka Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '18')")
                    orWs = True
                End If

                ' Plugin providers are added after the built-in ones. PluginsFilter(i) selects by
                ' FinMod position, and the plugin's ID becomes the actionsubid value. The row loop
                ' compares the same ID to credit PluginsSumm.
                For i As Integer = 0 To FinMod.Count - 1
                    If PluginsFilter(i) Then
                        ActionFilter.Append((If(orWs, " or ", "")) & " (`actionsubid` = '" & FinMod.Item(i).ID & "')")
                        orWs = True
                    End If
                Next
                ' OrWas closes the provider group opened above. Everything appended after this
                ' point is OR'd with the group as a whole rather than placed inside it.
                If OrWas Then
                    ActionFilter.Append(") ")
                End If

                ' The next categories are further OR alternatives at the top level of
                ' ActionFilter. They are actionid 13 here, actionid 10 to 12 when that menu item
                ' is checked and no provider group exists, 2 for cards, 12, 14, 15 and 18 for
                ' services, and 25 for planned entries.
                If ShowChangeTarif Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionid` = '13')")
                    orWs = True
                End If

                If СкрытьАбонплатуToolStripMenuItem.Checked And Not ActionFilterB Then
                    ActionFilter.Append((If(orWs, " or ", "")) & " (`actionid` = 10 or `actionid` = 11 or `actionid` = 12)")
                    orWs = True
                End If

                If ShowCards.Checked Then
                    ActionFilter.Append((If(orWs, " or ", "")) & "(`actionid` = 2)")
                    orWs = True
                End If

                If ShowServices Then
                    ActionFilter.Append((If(orWs, " or ", "")) & "(`actionid` = 12) or (`actionid` = 14) or (`actionid` = 15) or (`actionid` = 18)")
                    orWs = True
                End If

                If Planned Then
                    ActionFilter.Append((If(orWs, " or ", "")) & "(`actionid` = 25)")
                    orWs = True
                End If

                ' Cashier filter: each entry in KassirsList gives an actionid 1 clause with that
                ' entry as actionsubid. The loop writes all but the last entry with a trailing "
                ' or ", and the last one closes the parenthesis, adding actionid 0 when
                ' FromMikroBILL is set. Two entries a and b give "((`actionid` = 1 and
                ' `actionsubid` = 'a') or (`actionid` = 1 and `actionsubid` = 'b')) ". With no
                ' cashier entries, FromMikroBILL on its own adds the actionid 0 clause.
                If KassirsList.Count > 0 Then
                    ActionFilter.Append((If(orWs, " or ", "") & "("))
                    For i As Integer = 0 To KassirsList.Count - 2
                        ActionFilter.Append("(`actionid` = 1 and `actionsubid` = '" & KassirsList.Item(i) & "') or ")
                    Next
                    ActionFilter.Append("(`actionid` = 1 and `actionsubid` = '" & KassirsList.Item(KassirsList.Count - 1) & "')" & If(FromMikroBILL, " or (`actionid` = 0) ", "") & ") ")
                    orWs = True
                ElseIf FromMikroBILL Then
                    ActionFilter.Append((If(orWs, " or ", "") & "(`actionid` = 0) "))
                    orWs = True
                End If

                ' ShowTurbo adds actionid 14 and ShowPromisedPay adds 8, 15 and 16. The
                ' promised-pay clause does not set orWs, so when it is the only condition the
                ' replenishment rule below is applied in the row loop rather than in SQL.
                If ShowTurbo Then
                    ActionFilter.Append((If(orWs, " or ", "")))
                    ActionFilter.Append("(`actionid` = '14') ")
                    orWs = True
                End If

                If ShowPromisedPay Then
                    ActionFilter.Append((If(orWs, " or ", "")))
                    ActionFilter.Append("(`actionid` = '8' or `actionid` = '15' or `actionid` = '16') ")
                End If

                ' When at least one other condition has been written, OnlyReplenishment adds cash
                ' > 0 as one more OR alternative in SQL. When none has, nothing goes into SQL, and
                ' the row loop instead drops negative amounts and a fixed set of actionids.
                If OnlyReplenishment Then
                    If orWs Then
                        ActionFilter.Append(" or (`cash`>0)")
                    End If
                End If

                ' An empty filter leaves only the client and time conditions, so every action type
                ' in the range is returned.
                If ActionFilter.Length > 0 Then
                    TotalQuery.Append(" and ")
                    TotalQuery.Append("(" & ActionFilter.ToString & ")")
                End If

                BillingList.BeginUpdate()

                ' The progress control and BreakCalc are shown while pages load and are hidden
                ' again once the summary lines are built.
                BreakCalc.Visible = True
                MyProgress.Visible = True
                Application.DoEvents()

                Dim TmpTime As Date = Now

                ' ofsetForNetCats is the LIMIT offset used for paging. Each page asks for at most
                ' 100000 rows ordered by uid, so each page continues where the previous one ended
                ' as long as the table does not change during the run.
                Dim ofsetForNetCats As Integer = 0

                Do
                    ' Core.WaitBGsql runs the page query through an SQL_BG wrapper around SQLobj,
                    ' with this form and MyProgress passed in. It returns the rows as object
                    ' arrays, and the code below treats Nothing as a page with no rows.
                    Dim MyTransaction As List(Of Object()) = Core.WaitBGsql(New SQL_BG(SQLobj, TotalQuery.ToString & " ORDER BY `uid` LIMIT " & ofsetForNetCats & ", " & (100000).ToString), False, Me, MyProgress)
                    ofsetForNetCats += 100000

                    If (Not IsNothing(MyTransaction)) Then
                        ' Core.RemoveDoubleMoneyRecords is applied only to pages of fewer than
                        ' 9999 rows; larger pages are used as returned.
                        If MyTransaction.Count < 9999 Then
                            Core.RemoveDoubleMoneyRecords(MyTransaction, False)
                        End If
                        Dim ClientOfs As Date = Now
                        For i As Long = 0 To MyTransaction.Count - 1
                            ' GUID_ is the row's uid (column 7) as text and is later stored on the
                            ' client sub-item's Tag. SUMM is the cash amount (column 2) converted
                            ' to Single and is what every total below adds.
                            Dim GUID_ As String = MyTransaction.Item(i)(7)
                            Dim SUMM As Single = MyTransaction.Item(i)(2)
                            Dim SkipRecord As Boolean = False

                            ' Row-loop replenishment rule, used only when no SQL category
                            ' condition was written: negative amounts are skipped, and so are
                            ' non-negative rows whose actionid is 5, 7, 8, 20, 21 or 23.
                            If OnlyReplenishment And Not orWs Then
                                If SUMM < 0 Then
                                    SkipRecord = True
                                Else
                                    Select Case MyTransaction.Item(i)(8)
                                        Case 5, 7, 8, 20, 21, 23
                                            SkipRecord = True
                                    End Select
                                End If
                            End If

                            If Not SkipRecord Then
                                ' Rows of users outside the selection are dropped here. This is
                                ' the only client filter when the SQL had no user_name clause.
                                ' IndexOf on the ShortGUID list is a linear search for each row.
                                Dim UsrInd As Integer = ClientShortGuid.IndexOf(MyTransaction.Item(i)(0))
                                If UsrInd > -1 Then
                                    Dim ClInd As Integer = ClientIndex.Item(UsrInd)
                                    If ClInd > -1 Then
                                        ' Tariff and group filter: when TarifsList and GroupsList
                                        ' are both empty, every row passes. Otherwise the client's
                                        ' tariff GUID must be in TarifsList or its group GUID in
                                        ' GroupsList, so entries in the two lists widen the
                                        ' selection rather than narrowing it.
                                        If Not ((TarifsList.Count > 0) Or (GroupsList.Count > 0)) _
                                            OrElse TarifsList.IndexOf(UsersArray.Item(ClInd).Billing.Tarif.GUID) >= 0 _
                                            OrElse GroupsList.IndexOf(UsersArray.Item(ClInd).Billing.Group.GUID) >= 0 Then

                                            ' The first column shows the record time converted
                                            ' back from moneytime by Core.DateFromUNIXtime2.
                                            Dim MyItem As New ListViewItem(Core.DateFromUNIXtime2(MyTransaction.Item(i)(1)))
                                            Dim CashiersComment As String = ""
                                            Dim RecordAvtor As String = "-"
                                            Dim ShortGuid As Long = 0

                                            ' The author id is taken from actionsubsubid when it
                                            ' is numeric and shorter than 16 characters, otherwise
                                            ' from actionsubid under the same test, otherwise it
                                            ' stays 0 and the author Select below gives it the
                                            ' case 0 label. The length limit keeps the value
                                            ' within Long range, because 15 digits are far below
                                            ' Long.MaxValue.
                                            If IsNumeric(MyTransaction.Item(i)(12)) And MyTransaction.Item(i)(12).ToString.Length < 16 Then
                                                ShortGuid = MyTransaction.Item(i)(12)
                                            ElseIf IsNumeric(MyTransaction.Item(i)(9)) And MyTransaction.Item(i)(9).ToString.Length < 16 Then
                                                ShortGuid = MyTransaction.Item(i)(9)
                                            End If

                                            ' moneytype 1 rows go to SumRefill for actionid 0,
                                            ' SumPayment for actionid 1 and SumAdmin for any other
                                            ' actionid, all with icon 1. Rows with any other
                                            ' moneytype start at icon 0 and are sorted by actionid
                                            ' below.
                                            Select Case MyTransaction.Item(i)(13)
                                                Case 1
                                                    Select Case MyTransaction.Item(i)(8)
                                                        Case 0
                                                            SumRefill += SUMM
                                                        Case 1
                                                            SumPayment += SUMM
                                                        Case Else
                                                            SumAdmin += SUMM
                                                    End Select
                                                    MyItem.ImageIndex = 1
                                                Case Else
                                                    MyItem.ImageIndex = 0
                                                    Select Case MyTransaction.Item(i)(8)
                                                        ' actionid 8 and 16 add to SumService, 15 adds to
                                                        ' SumDeleted and 14 to SumCredit2. Both 15 and 14
                                                        ' also add to SumVozvratServicNomoney, as 12 and 18
                                                        ' do below, so one row can feed two totals.
                                                        Case 8
                                                            SumService += SUMM
                                                            MyItem.ImageIndex = 17
                                                        Case 16
                                                            SumService += SUMM
                                                            MyItem.ImageIndex = 17
                                                        Case 15
                                                            SumDeleted += SUMM
                                                            SumVozvratServicNomoney += SUMM
                                                            MyItem.ImageIndex = 17
                                                        Case 14
                                                            SumCredit2 += SUMM
                                                            SumVozvratServicNomoney += SUMM
                                                            MyItem.ImageIndex = 16
                                                        ' actionid 0 rows go to SumPerevod. actionid 1 rows
                                                        ' go to SumClient and, when actionsubid passes
                                                        ' CheckNumeric and matches a cashier GUID, also to
                                                        ' that cashier's CashiersSumm slot. A row whose
                                                        ' actionsubid matches no cashier still counts in
                                                        ' SumClient, so the per-cashier lines printed later
                                                        ' can add up to less than SumClient.
                                                        Case 0
                                                            SumPerevod += SUMM
                                                            MyItem.ImageIndex = 9
                                                            CashiersComment = ""
                                                        Case 1
                                                            If CheckNumeric(MyTransaction.Item(i)(9)) Then
                                                                Dim ind = CashiersGUID.IndexOf(MyTransaction.Item(i)(9))
                                                                If ind > -1 Then
                                                                    CashiersSumm(ind) = CashiersSumm(ind) + SUMM
                                                                End If
                                                            End If
                                                            SumClient += SUMM
                                                            CashiersComment = ""
                                                            MyItem.ImageIndex = 15
                                                        ' actionid 10, 11 and 12 all add to SumNalog and
                                                        ' differ only in icon; 12 also adds to
                                                        ' SumVozvratServicNomoney.
                                                        Case 10
                                                            SumNalog += SUMM
                                                            MyItem.ImageIndex = 4
                                                        Case 11
                                                            MyItem.ImageIndex = 5
                                                            SumNalog += SUMM
                                                        Case 12
                                                            SumNalog += SUMM
                                                            SumVozvratServicNomoney += SUMM
                                                            MyItem.ImageIndex = 18
                                                        ' actionid 3 rows are split by actionsubid into the
                                                        ' provider totals, each with its own icon. An empty
                                                        ' actionsubid skips both this split and the plugin
                                                        ' match. A value outside 0 to 20 changes no fixed
                                                        ' total and keeps icon 0 unless a plugin matches.
                                                        Case 3
                                                            If MyTransaction.Item(i)(9).ToString.Length > 0 Then
                                                                Select Case MyTransaction.Item(i)(9)
                                                                    Case 0
                                                                        SumRealPayment += SUMM
                                                                        MyItem.ImageIndex = 10
                                                                    Case 1
                                                                        SumCredit += SUMM
                                                                        MyItem.ImageIndex = 11
                                                                    Case 2
                                                                        SumNeivest += SUMM
                                                                        MyItem.ImageIndex = 12
                                                                    Case 3
                                                                        SumReturn += SUMM
                                                                        MyItem.ImageIndex = 13
                                                                    Case 4
                                                                        SumKomanda += SUMM
                                                                        MyItem.ImageIndex = 14
                                                                    Case 5
                                                                        SumPlatezController += SUMM
                                                                        MyItem.ImageIndex = 20
                                                                    Case 6
                                                                        SumIpTv += SUMM
                                                                        MyItem.ImageIndex = 21
                                                                    Case 7
                                                                        SumVoip += SUMM
                                                                        MyItem.ImageIndex = 22
                                                                    Case 8
                                                                        SumInternet += SUMM
                                                                        MyItem.ImageIndex = 23
                                                                    Case 9
                                                                        SumSMS += SUMM
                                                                        MyItem.ImageIndex = 24
                                                                    Case 10
                                                                        SumStatic += SUMM
                                                                        MyItem.ImageIndex = 25
                                                                    Case 11
                                                                        SumLan += SUMM
                                                                        MyItem.ImageIndex = 26
                                                                    Case 12
                                                                        SumTV += SUMM
                                                                        MyItem.ImageIndex = 27
                                                                    Case 13
                                                                        SumHotSpot += SUMM
                                                                        MyItem.ImageIndex = 29
                                                                    Case 14
                                                                        SumTurbo += SUMM
                                                                        MyItem.ImageIndex = 28
                                                                    Case 15
                                                                        SumCard += SUMM
                                                                        MyItem.ImageIndex = 30
                                                                    Case 16
                                                                        SumDopFunction += SUMM
                                                                        MyItem.ImageIndex = 31
                                                                    Case 17
                                                                        SumSmsPay += SUMM
                                                                        MyItem.ImageIndex = 32
                                                                    Case 18
                                                                        SumWellMoney += SUMM
                                                                        MyItem.ImageIndex = 33
                                                                    Case 19
                                                                        SumWell += SUMM
                                                                        MyItem.ImageIndex = 34
                                                                    Case 20
                                                                        SumKassir += SUMM
                                                                        MyItem.ImageIndex = 35
                                                                End Select

                                                                ' For an actionid 3 row with a non-empty
                                                                ' actionsubid, a plugin whose ID equals that value
                                                                ' gets the amount in its PluginsSumm slot and in
                                                                ' SumChangeTarif, and the icon becomes BaseStart
                                                                ' plus the plugin's FinMod position. If the value
                                                                ' also matched one of the fixed cases above, the
                                                                ' amount is counted in both totals and the plugin
                                                                ' icon replaces the fixed one.
                                                                Dim cou_ As Integer = 0
                                                                For Each item In FinMod
                                                                    If item.ID = MyTransaction.Item(i)(9) Then
                                                                        PluginsSumm(cou_) += SUMM
                                                                        SumChangeTarif += SUMM
                                                                        MyItem.ImageIndex = BaseStart + cou_
                                                                    End If
                                                                    cou_ += 1
                                                                Next

                                                            End If
                                                        ' actionid 20, 21, 23, 5 and 17 are listed but add
                                                        ' to no total and keep icon 0; 13 and 7 only set an
                                                        ' icon.
                                                        Case 20, 21, 23, 5, 17
                                                        Case 13
                                                            MyItem.ImageIndex = 7
                                                        Case 7
                                                            MyItem.ImageIndex = 19
                                                        ' For moneytype other than 1: actionid 18 adds to
                                                        ' SumPlategKviDovMoney and SumVozvratServicNomoney,
                                                        ' 19 to SumServic, 25 to SumPeriodCalc and 2 to
                                                        ' SumMainAccount. Any actionid not listed falls into
                                                        ' SumPlategKviDovMoney.
                                                        Case 18
                                                            SumPlategKviDovMoney += SUMM
                                                            SumVozvratServicNomoney += SUMM
                                                            MyItem.ImageIndex = 6
                                                        Case 19
                                                            SumServic += SUMM
                                                        Case 25
                                                            SumPeriodCalc += SUMM
                                                            MyItem.ImageIndex = 17
                                                        Case 2
                                                            SumMainAccount += SUMM
                                                        Case Else
                                                            SumPlategKviDovMoney += SUMM
                                                    End Select
                                            End Select

                                            ' Author ids -2 to 2 are shown as fixed labels, taken
                                            ' from Strings except for 0, which gets a literal
                                            ' name. Any other id leaves RecordAvtor as "-".
                                            Select Case ShortGuid
                                                Case -2
                                                    RecordAvtor = Strings(1032)
                                                Case -1
                                                    RecordAvtor = Strings(350)
                                                Case 0
                                                    RecordAvtor = "MikroBILL"
                                                Case 1
                                                    RecordAvtor = Strings(1219)
                                                Case 2
                                                    RecordAvtor = Strings(1122)
                                            End Select

                                            ' The author sub-item's Tag carries a pair for code
                                            ' that reads the list later. The first element is 0
                                            ' for actionid 1, 2 for actionid 0 and -1 otherwise,
                                            ' and the second is the raw actionsubid. When the
                                            ' author id exceeds 1000, the Tag is replaced by a
                                            ' Long array {0, id}, so readers can find either an
                                            ' Object array or a Long array.
                                            Dim CashGUIDitem As New ListViewItem.ListViewSubItem(MyItem, RecordAvtor)
                                            If MyTransaction.Item(i)(8) = 1 Then
                                                CashGUIDitem.Tag = New Object() {0, MyTransaction.Item(i)(9)}
                                            ElseIf MyTransaction.Item(i)(8) = 0 Then
                                                CashGUIDitem.Tag = New Object() {2, MyTransaction.Item(i)(9)}
                                            Else
                                                CashGUIDitem.Tag = New Object() {-1, MyTransaction.Item(i)(9)}
                                            End If
                                            If ShortGuid > 1000 Then
                                                CashGUIDitem.Tag = New Long() {0, ShortGuid}
                                            End If

                                            ' Sub-items are added in column order: 1 client name
                                            ' from UsersArray, 2 amount (prefixed by
                                            ' CashiersComment, which is empty on every path here),
                                            ' 3 cash_name, 4 value1, 5 actball and 6 the author.
                                            ' MyItem.Tag marks the row as coming from the moneys
                                            ' table.
                                            MyItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(MyItem, UsersArray.Item(ClInd).Autorize.Client), New ListViewItem.ListViewSubItem(MyItem, CashiersComment & SUMM), New ListViewItem.ListViewSubItem(MyItem, MyTransaction.Item(i)(3)), New ListViewItem.ListViewSubItem(MyItem, MyTransaction.Item(i)(4)), New ListViewItem.ListViewSubItem(MyItem, MyTransaction.Item(i)(5)), CashGUIDitem})
                                            MyItem.SubItems.Item(1).Tag = GUID_
                                            MyItem.Tag = "moneys"

                                            ' corrected (column 10) is compared as text: "1" tints
                                            ' the row light yellow and "2" misty rose, and any
                                            ' other value keeps the default background.
                                            Select Case MyTransaction.Item(i)(10)
                                                Case "1"
                                                    MyItem.BackColor = Color.LightYellow
                                                Case "2"
                                                    MyItem.BackColor = Color.MistyRose
                                            End Select

                                            ' Hidden data for the row is kept in sub-item Tags,
                                            ' with the first column as index 0. Sub-item 1 holds
                                            ' the uid, 2 corrected, 3 basevalue, 4 actionid and 5
                                            ' the client object from UsersArray.
                                            MyItem.SubItems(2).Tag = MyTransaction.Item(i)(10)
                                            MyItem.SubItems(3).Tag = MyTransaction.Item(i)(11)
                                            MyItem.SubItems(4).Tag = MyTransaction.Item(i)(8)
                                            MyItem.SubItems(5).Tag = UsersArray.Item(ClInd)

                                            ' A row reaches this point only after passing every
                                            ' filter, and its amount was added to the totals
                                            ' inside the same block. The totals therefore cover
                                            ' exactly the rows placed in MoneyBillingItems.
                                            MoneyBillingItems.Add(MyItem)

                                        End If
                                    End If
                                End If
                            End If
                            ' Each processed row is set to Nothing in the page list so its array
                            ' can be reclaimed while the rest of the page is still being read.
                            ' DoEvents every 100 rows keeps the form responsive during the loop.
                            If i Mod 100 = 0 Then Application.DoEvents()
                            MyTransaction.Item(i) = Nothing
                        Next
                    End If
                    ' A page shorter than 100000 rows, or a query returning Nothing, ends the
                    ' paging. A page of exactly 100000 rows triggers one more request, so 200000
                    ' matching rows take three queries, the last one returning no rows.
                    If IsNothing(MyTransaction) OrElse MyTransaction.Count <> 100000 Then Exit Do
                    MyTransaction = Nothing
                Loop

                ' Double buffering is requested for BillingList, and any exception from that call
                ' is swallowed so it cannot abort the report.
                Try
                    EnableDoubleBuffer(BillingList)
                Catch ex As Exception

                End Try

                ' WasError takes SQLobj.ConnectionError after all pages are read. The warning for
                ' it is shown only after the summary lines are built.
                WasError = SQLobj.ConnectionError
            End If

            ' Summary lines go into MoneyBillingItems2, separate from the transaction rows,
            ' starting with a separator and a bold heading with icon 2. Each summary line added
            ' below carries its label as item text, its value in the next column and five empty
            ' sub-items, the same column count as a transaction row.
            Dim TotalItem As New ListViewItem("----------")
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)

            TotalItem = New ListViewItem(Strings(424))
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)
            MoneyBillingItems2(MoneyBillingItems2.Count - 1).Font = New Font("Microsoft Sans Serif", 10, FontStyle.Bold)
            MoneyBillingItems2(MoneyBillingItems2.Count - 1).ImageIndex = 2

            Dim SumKrOborot As Single = 0

            ' SumKrOborot combines every actionid 3 provider total except SumWellMoney; the plugin
            ' totals and SumChangeTarif are not part of it.
            SumKrOborot = SumRealPayment + SumCredit + SumNeivest + SumReturn + SumKomanda + SumPlatezController + SumIpTv + SumVoip + SumInternet + SumSMS + SumStatic + SumLan + SumTV + SumTurbo + SumHotSpot + SumCard + SumDopFunction + SumSmsPay + SumWell + SumKassir

            ' Поступило денег
            TotalItem = New ListViewItem(Strings(425))
            ' Income line: SumPerevod + SumClient + SumMainAccount + SumKrOborot, rounded to two
            ' decimals with midpoints away from zero. This line is added even when the sum is
            ' zero.
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPerevod + SumClient + SumMainAccount + SumKrOborot, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)

            ' Пришло на главный счет, кредит
            If Math.Round(SumMainAccount, 1, MidpointRounding.AwayFromZero) <> 0 Then
                ' This line and the conditional lines after it are shown only when their total
                ' rounds to a non-zero value at one decimal, so amounts whose absolute value is
                ' below 0.05 are hidden: 0.04 rounds to 0.0 and is skipped, while 0.06 rounds to
                ' 0.1 and is shown. Three or six leading spaces set the indent level of a line.
                TotalItem = New ListViewItem("   " & Core.Strings(1129))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumMainAccount, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' Внесено наличных (не клиентом)
            If Math.Round(SumClient + SumPerevod, 1, MidpointRounding.AwayFromZero) <> 0 Then
                ' Cash line: SumClient + SumPerevod. It is followed by an indented SumPerevod line
                ' and by one line per cashier with a non-zero slot.
                TotalItem = New ListViewItem("   " & Strings(426))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumClient + SumPerevod, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)

                If Math.Round(SumPerevod, 1, MidpointRounding.AwayFromZero) <> 0 Then
                    TotalItem = New ListViewItem("      " & Strings(320) & ":") ' "Приход платежей клиентами:")
                    TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPerevod, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                    MoneyBillingItems2.Add(TotalItem)
                End If
                ' Cashier lines walk CashiersList positions, which match CashiersSumm and
                ' CashiersLogin because all three were built from that list at the start. A slot
                ' is listed when it is not exactly zero rather than after rounding, and it is
                ' labelled with that cashier's login.
                If Math.Round(SumClient, 1, MidpointRounding.AwayFromZero) <> 0 Then
                    For i As Integer = 0 To Core.MyParams.CashiersList.Count - 1
                        If CashiersSumm(i) <> 0 Then
                            TotalItem = New ListViewItem("      " & CashiersLogin(i) & ":")
                            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(CashiersSumm(i), 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                            MoneyBillingItems2.Add(TotalItem)
                        End If
                    Next
                End If
            End If

            ' SumKrOborot is shown as its own line, followed by its provider parts indented six
            ' spaces, one line for each part that rounds to non-zero.
            If Math.Round(SumKrOborot, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("   " & Strings(1130))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumKrOborot, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' Пришло на счет доверительного платежа
            If Math.Round(SumRealPayment, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(427))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumRealPayment, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumCredit, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(428))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumCredit, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumReturn, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(429))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumReturn, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumNeivest, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(430))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumNeivest, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumPlatezController, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1018))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPlatezController, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumKomanda, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(997))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumKomanda, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumWell, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1261))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumWell, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumIpTv, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1084))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumIpTv, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumKassir, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1271))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumKassir, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumVoip, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1085))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumVoip, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumInternet, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1116))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumInternet, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumSMS, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1131))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumSMS, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumStatic, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1139))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumStatic, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumLan, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1155))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumLan, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumTV, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1158))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumTV, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumHotSpot, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1159))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumHotSpot, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumDopFunction, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1187))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumDopFunction, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            ' tmp is the first space-separated word of Strings(1160). It prefixes the SMS line and
            ' each plugin line, while the SumTurbo line below uses the full string.
            Dim tmp As String = Split(Strings(1160), " ")(0)
            If Math.Round(SumCard, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1182))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumCard, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumSmsPay, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & tmp & " SMS")
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumSmsPay, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumTurbo, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1160))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumTurbo, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' One line for each payment plugin whose total rounds to non-zero, in FinMod order,
            ' labelled with tmp and the plugin's Name.
            For i As Integer = 0 To FinMod.Count - 1
                If Math.Round(PluginsSumm(i), 1, MidpointRounding.AwayFromZero) <> 0 Then
                    TotalItem = New ListViewItem("      " & tmp & " " & FinMod.Item(i).Name)
                    TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(PluginsSumm(i), 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                    MoneyBillingItems2.Add(TotalItem)
                End If
            Next

            ' SumWellMoney gets its own line even though it is left out of SumKrOborot.
            If Math.Round(SumWellMoney, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1243) & ".TV:")
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumWellMoney, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' SumPeriodCalc holds the actionid 25 rows.
            If Math.Round(SumPeriodCalc, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("      " & Strings(1146))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPeriodCalc, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' SumPlategKviDovMoney collects actionid 18 and every actionid that no case lists, for
            ' rows whose moneytype is not 1.
            If Math.Round(SumPlategKviDovMoney, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem(Strings(431) & ":")
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPlategKviDovMoney, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' Отправлено на счет клиента

            TotalItem = New ListViewItem(Strings(432))
            ' Outgoing line: SumRefill + SumPayment from moneytype 1 rows, added even when zero.
            ' It is followed by SumPayment as an indented line and by SumAdmin, SumService,
            ' SumDeleted and SumCredit2 as unindented lines when they are non-zero.
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumRefill + SumPayment, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)

            If Math.Round(SumPayment, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("   " & Strings(433))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumPayment, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumAdmin, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem(Strings(431))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumAdmin, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumService, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem(Strings(435))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumService, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumDeleted, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem(Strings(436))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumDeleted, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            If Math.Round(SumCredit2, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem(Strings(437))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, Math.Round(SumCredit2, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If
            ' The SumServic and SumNalog lines are added even when zero and show the negated
            ' total, so a total of -25.5 appears as 25.5.
            TotalItem = New ListViewItem(Strings(438))
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, -Math.Round(SumServic, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)

            TotalItem = New ListViewItem(Strings(439))
            TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, -Math.Round(SumNalog, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
            MoneyBillingItems2.Add(TotalItem)

            ' SumVozvratServicNomoney is also shown negated and indented, and only when it rounds
            ' to non-zero.
            If Math.Round(SumVozvratServicNomoney, 1, MidpointRounding.AwayFromZero) <> 0 Then
                TotalItem = New ListViewItem("   " & Strings(1198))
                TotalItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(TotalItem, -Math.Round(SumVozvratServicNomoney, 2, MidpointRounding.AwayFromZero)), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, ""), New ListViewItem.ListViewSubItem(TotalItem, "")})
                MoneyBillingItems2.Add(TotalItem)
            End If

            ' On this path MyProgress is hidden here, and the closing steps make it visible again
            ' to show the row count.
            MyProgress.Visible = False
            BreakCalc.Visible = False

            ' The connection warning comes after all summary lines are in place, so the collected
            ' rows are kept even when it appears.
            If WasError Then
                MsgBox(Strings(440), MsgBoxStyle.Exclamation)
            End If

            ' TimeBegin is assigned only when the query branch ran; otherwise it keeps the default
            ' Date value.
            Dim TimeSpanOfLoading As TimeSpan = Now - TimeBegin
            Dim MicroSecondsLoad As Single = TimeSpanOfLoading.TotalSeconds

        Catch ex As Exception
            ' Exceptions are passed to ErrorToLog. After that the closing steps still fill and
            ' size the list from whatever had been collected.
            ErrorToLog(ex, "", False, True)
        End Try

        ' Closing steps, reached after normal completion or a logged exception but not after an
        ' Exit Sub inside the Try. FillList runs before the virtual size is set.
        FillList()

        ' The virtual row count is the sum of both collections: 1200 transactions and 25 summary
        ' lines give 1225.
        BillingList.VirtualListSize = MoneyBillingItems.Count + MoneyBillingItems2.Count
        ' The status text formats Strings(421) with the transaction count only; summary lines are
        ' not counted.
        MyProgress.Text = String.Format(Strings(421), MoneyBillingItems.Count)
        BillingList.EndUpdate()
        ' Re-enabling ToolStripButton3 releases the busy check near the top, and HideTimer starts
        ' again.
        ToolStripButton3.Enabled = True
        Me.Cursor = Cursors.Default
        MyProgress.Visible = True
        HideTimer.Enabled = True

        ' MoneyBilling_Resize is called directly with this form as sender and no event arguments,
        ' so the layout is redone after the list has changed.
        MoneyBilling_Resize(Me, Nothing)
        BillingList.EndUpdate()
        BillingList.EndUpdate()

        ' Double buffering is requested once more at the end, again ignoring any exception from
        ' the call.
        Try
            EnableDoubleBuffer(BillingList)
        Catch ex As Exception
        End Try

    End Sub
End Class
End Namespace
