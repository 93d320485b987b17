Imports System.Text.RegularExpressions
Imports System.Text

Namespace ZentaLia
Partial Class NewWeb

    Friend UsersToUpdate As New List(Of User)
    Friend UsersToCreate As New List(Of User)
    Friend FirstUsersExported As Boolean = False

    Private Enc As New UTF8Encoding(False)

    Friend lastArchiveUsersProcessed As Date = Date.MinValue

    Private PrevCashiersHour As Integer = -1
    Friend NeedToUpdateServicesAndPools As Boolean = False
    Friend WorkparamsArray(,) = New Object(,) {{"FIRST_FREE_IP", "", 0},
                                               {"FIRST_FREE_CONTRACT", "", 0},
                                               {"SEND_MONEY_PRICE", "", -1},
                                               {"LAST_TICK_TIME", "", 0},
                                               {"MIKROTIKS_CRYPTO", "", 0},
                                               {"CRYPTO_KEY_2", "", 0},
                                               {"SEND_MONEY_COMMISSION", "", -1},
                                               {"FIRST_FREE_LOGINS", "", 0},
                                               {"SEND_MONEY_PRICE2", "", -1},
                                               {"SEND_MONEY_COMMISSION2", "", -1},
                                               {"ONLINE_ROUTERS", "", 0}}

    Private LastUpdateTickTime As Date = Date.MinValue

    Public Sub ExportWorkparams2(ByVal SQLobj As SQL)
        Try

            LastDBactivity = Now
            If SQLobj.isConnected = False Then Exit Sub
            SQLobj.SQL_Status = ""

            Dim SQL_A As New List(Of String)
            Dim SQL_O As New List(Of Object)

            Dim dtSt As Date
            Dim dsMC As Single

            dtSt = Now
            For PI As Integer = 0 To WorkparamsArray.GetLength(0) - 1
                MakeWorkparamsString(PI, SQL_O, SQL_A)
            Next
            dsMC = (Now - dtSt).TotalSeconds

            If SQL_A.Count > 0 Then

                Dim SB As New StringBuilder

                Dim prevUIPos As Integer = 0

                ' A batch takes up to ITPQ + 1 statements, for example MAX_QUERY_SIZE 30 gives
                ' ITPQ 10 and at most 11 statements. It also closes early once the text reaches
                ' MAX_QUERY_LEN, and the statement that crossed the limit stays in that batch.
                Dim ITPQ As Integer = MyParams.MAX_QUERY_SIZE \ 3

                For I As Integer = 0 To SQL_A.Count - 1 Step 1

                    Dim workpos As Integer = 0

                    For CI As Integer = 0 To ITPQ

                        workpos = I + CI
                        If workpos >= SQL_A.Count Then
                            I = workpos
                            Exit For
                        End If

                        SB.Append(SQL_A(workpos) & NewLineConst)
                        If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For

                    Next

                    SQLobj.ExecuteSQL(SB.ToString, False)
                    SB.Length = 0

                    I = workpos
                    ' The mirror of sent values is written only after a successful batch, so rows
                    ' from a failed batch still differ next pass and are queued again.
                    If SQLobj.SQL_Status = "ОК" Then
                        For IU = prevUIPos To I - 1
                            MyParams.SQL_workparams_Data(IU) = SQL_O(IU)
                        Next
                    End If

                    prevUIPos = I

                Next

                SQL_A.Clear()
                SQL_A = Nothing

                SQL_O.Clear()
                SQL_O = Nothing

            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub

    Private Function NeedUpdWorkparams(ByVal PIND As Integer) As Boolean
        Try

            ' Column 2 holds the hash of the last value sent, so a row is queued only when its
            ' hash changes. String hashes are randomized per process in .NET, so after a restart
            ' the first pass almost always resends every row.
            Dim GKH As Integer = WorkparamsArray(PIND, 1).GetHashCode
            Dim DIFF As Boolean = GKH <> WorkparamsArray(PIND, 2)
            WorkparamsArray(PIND, 2) = GKH
            Return DIFF

        Catch ex As Exception
            ErrorToLog(ex)
            ' On failure the row is treated as changed, so it is sent rather than silently
            ' skipped.
            Return True
        End Try
    End Function

    Friend Sub MakeWorkparamsString(ByVal PIND As Integer, ByRef SQL_O As List(Of Object), ByRef SQL_A As List(Of String))
        Try

            Dim NeedUpd As Boolean = False

            Select Case PIND
                Case 0
                    Dim usersCount As Integer = 0
                    usersCount = UsersArray.Count
                    ' Above 3000 users GetFirstFreeIP is called with FullCalculation set.
                    Dim FullCalculation As Boolean = usersCount > 3000
                    Dim SB As New StringBuilder
                    Dim dtSt As Date
                    Dim dsMC As Single
                    dtSt = Now
                    For I As Integer = 0 To 9
                        SB.Append(GetFirstFreeIP(True, 0, I, Nothing, Nothing, Nothing, Nothing, FullCalculation, -1) & ",")
                    Next
                    dsMC = (Now - dtSt).TotalSeconds
                    ' Ten values joined by commas; TrimEnd drops the trailing one.
                    WorkparamsArray(PIND, 1) = SB.ToString.TrimEnd(",")
                    NeedUpd = NeedUpdWorkparams(PIND)
                    SB.Length = 0
                    SB = Nothing

                Case 1
                    If UpdateFirstFree = True Then
                        Dim dtSt As Date
                        Dim dsMC As Single
                        dtSt = Now
                        WorkparamsArray(PIND, 1) = GetFirstLogin(0, Nothing)(2)
                        dsMC = (Now - dtSt).TotalSeconds
                        NeedUpd = NeedUpdWorkparams(PIND)
                    End If

                Case 2
                    ' The culture may format decimals with a comma; the portal gets a dot, so 12,5
                    ' becomes 12.5.
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyPrice.ToString.Replace(",", ".")
                    NeedUpd = NeedUpdWorkparams(PIND)

                Case 3
                    ' A stored time in the future means the clock moved back. Resetting it to
                    ' Date.MinValue makes the 90-second check fire at once instead of stalling
                    ' until the clock catches up.
                    If (LastUpdateTickTime - Now).TotalSeconds > 0 Then
                        LastUpdateTickTime = Nothing
                    End If
                    If (Now - LastUpdateTickTime).TotalSeconds > 90 Then
                        LastUpdateTickTime = Now
                        ' The tick time is sent every 90 seconds whether or not it changed, as
                        ' whole seconds since BaseDate in UTC.
                        WorkparamsArray(PIND, 1) = CStr(CLng((Date.UtcNow - BaseDate).TotalSeconds))
                        NeedUpd = True
                    End If
                ' Index 4 never sets a value or NeedUpd, so MIKROTIKS_CRYPTO is never queued.
                Case 4

                Case 5
                    WorkparamsArray(PIND, 1) = MyParams.DB_IV
                    NeedUpd = NeedUpdWorkparams(PIND)

                Case 6
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyCommission.ToString.Replace(",", ".")
                    NeedUpd = NeedUpdWorkparams(PIND)

                ' Cases 1 and 7 share the UpdateFirstFree flag and only case 7 clears it. The
                ' caller walks indexes upward, so case 1 sees the flag before case 7 resets it;
                ' reordering the rows would stop case 1 from running.
                Case 7
                    If UpdateFirstFree = True Then
                        UpdateFirstFree = False
                        Dim SBLogins As New StringBuilder
                        Dim ExistsLogins As New List(Of String)
                        Dim ItemsCount As Integer = 9
                        ' The loop runs from 0 to ItemsCount, so it yields 10 logins up to 40000
                        ' users, 7 up to 70000, 5 up to 999999, and 10 again above that.
                        If UsersArray.Count > 40000 And UsersArray.Count <= 70000 Then
                            ItemsCount = 6
                        ElseIf UsersArray.Count > 70000 And UsersArray.Count <= 999999 Then
                            ItemsCount = 4
                        End If
                        For I As Integer = 0 To ItemsCount
                            ' The logins picked so far are passed to each later call.
                            Dim nextLogin As String = GetFirstLogin(I, ExistsLogins)(1)
                            ExistsLogins.Add(nextLogin)
                            SBLogins.Append(nextLogin & "||")
                        Next
                        WorkparamsArray(PIND, 1) = SBLogins.ToString.TrimEnd("|")
                        NeedUpd = NeedUpdWorkparams(PIND)
                        SBLogins.Length = 0
                        SBLogins = Nothing
                    End If

                Case 8
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyPrice2.ToString.Replace(",", ".")
                    NeedUpd = NeedUpdWorkparams(PIND)

                Case 9
                    WorkparamsArray(PIND, 1) = MyParams.SendMoneyCommission2.ToString.Replace(",", ".")
                    NeedUpd = NeedUpdWorkparams(PIND)

                Case 10
                    Dim SBMTiksList As New StringBuilder
                    For I As Integer = MyParams.MTikObjects.Count - 1 To 0 Step -1
                        Dim loggedMTik As MikroTikObjects = MyParams.MTikObjects(I)
                        ' Each GUID is followed by "|", including the last one.
                        If loggedMTik.MTik.LogedIn = True Then SBMTiksList.Append(loggedMTik.MTik.ParentGUID & "|")
                    Next
                    WorkparamsArray(PIND, 1) = SBMTiksList.ToString
                    NeedUpd = NeedUpdWorkparams(PIND)
            End Select

            ' The escaped name and value are built for every index, even when nothing is queued.
            Dim TAD As Object() = New Object(1) {EscapeString(WorkparamsArray(PIND, 0)),
                                                 EscapeString(WorkparamsArray(PIND, 1))}

            If NeedUpd = True Then
                SQL_O.Add(TAD)
                ' An existing row with the same key is overwritten with the new value.
                SQL_A.Add("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('" & TAD(0) & "', '" & TAD(1) & "')" &
                " ON DUPLICATE KEY UPDATE " &
                "`param_name` = VALUES(`param_name`), " &
                "`param_value` = VALUES(`param_value`);")
            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub ExportAllstat2(ByVal SQLobj As SQL)
        Try

            ' After an out-of-memory error the summaries are not rebuilt at all.
            If OUT_OF_MEMORY_ERROR = True Then Exit Sub

            ' The activity time is refreshed even when the export stops for lack of a connection.
            LastDBactivity = Now
            If SQLobj.isConnected = False Then Exit Sub
            SQLobj.SQL_Status = ""

            Dim SQL_A As New List(Of String)
            Dim SQL_O As New List(Of Object)
            ' UI, SQL_O and SQL_A are filled together, so position n in each refers to the same
            ' cashier and statement.
            Dim UI As New List(Of Integer)

            For GI As Integer = MyParams.CashiersList.Count - 1 To 0 Step -1
                MakeAllstatString(GI, SQL_O, UI, SQL_A)
            Next

            If SQL_A.Count > 0 Then

                Dim SB As New StringBuilder

                Dim prevUIPos As Integer = 0
                Dim ITPQ As Integer = MyParams.MAX_QUERY_SIZE \ 3

                For I As Integer = 0 To SQL_A.Count - 1 Step 1

                    Dim workpos As Integer = 0

                    For CI As Integer = 0 To ITPQ

                        workpos = I + CI
                        If workpos >= SQL_A.Count Then
                            I = workpos
                            Exit For
                        End If

                        SB.Append(SQL_A(workpos) & NewLineConst)
                        If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For

                    Next

                    SQLobj.ExecuteSQL(SB.ToString, False)
                    SB.Length = 0

                    I = workpos
                    If SQLobj.SQL_Status = "ОК" Then
                        For IU = prevUIPos To I - 1
                            ' UI maps the statement position back to the cashier whose mirror is
                            ' updated.
                            MyParams.CashiersList(UI(IU)).SQL_allstat_list_Data = SQL_O(IU)
                        Next
                    End If

                    prevUIPos = I

                Next

                SQL_A.Clear()
                SQL_A = Nothing
                SQL_O.Clear()
                SQL_O = Nothing
                UI.Clear()
                UI = Nothing

            End If

        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Sub MakeAllstatString(ByVal GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String))
        Try

            Dim MormalTraffic As Decimal = 0, MormalTrafficOut As Decimal = 0
            Dim RX As Long = 0, TX As Long = 0

            Dim SetRX As Long = 0, SetTX As Long = 0

            Dim ClientsOnline As Long = 0, ClientsOffline As Long = 0, AllClPeount As Long = 0

            Dim CurBalance As Decimal = 0, SpentMoney As Decimal = 0, CurDebt As Decimal = 0

            Dim ClCounter As Integer = 0
            Dim ClCounterHollyArchive As Integer = 0

            Dim curCashierGroups As New List(Of Long)

            Dim CI As Settings.CashierInfo = MyParams.CashiersList(GIND)
            For CGI As Integer = 0 To CI.CashierGroups.Count - 1
                ' Only numeric entries are used, and the part before "**" is taken as the group
                ' id.
                If IsNumeric(CI.CashierGroups(CGI)) Then
                    curCashierGroups.Add(CLng(Split(CI.CashierGroups(CGI), "**")(0)))
                End If
            Next
            For UIndex As Integer = UsersArray.Count - 1 To 0 Step -1

                Dim CU As User = UsersArray(UIndex)

                ' Users with MasterGUID above zero are left out of every total.
                If CU.Billing.MasterGUID > 0 Then Continue For

                Dim PassOk As Boolean = True
                ' A user counts when their tariff or group is linked to the cashier. An
                ' administrator also counts users whose tariff and group names are both empty.
                If CI.LinkedObjects.IndexOf(CU.Billing.Tarif.GUID) < 0 Then
                    If CI.LinkedObjects.IndexOf(CU.Billing.Group.GUID) < 0 Then
                        If CI.CheckPermission(CashierPermission.Administration) = True Then
                            If CU.Billing.Tarif.Name.Length = 0 And
                                CU.Billing.Group.Name.Length = 0 Then GoTo OkWithForAdmin
                        End If
                        PassOk = False
                    End If
                End If
                If PassOk = False Then Continue For

OkWithForAdmin:

                ClCounter += 1

                MormalTraffic += CU.Billing.Traffic
                MormalTrafficOut += CU.Billing.TrafficOut

                RX += CU.ActiveState.CurRx
                TX += CU.ActiveState.CurTx

                ' Line load counts connected users that are on, or all connected users when
                ' FullOnlineInWEBkassa is set.
                If CU.Billing.Connected = True And (CU.Billing.StatusON = True Or MyParams.FullOnlineInWEBkassa = True) Then
                    SetRX += CU.Billing.SetRx
                    SetTX += CU.Billing.SetTx
                    AllClPeount += 1
                End If

                If CU.Billing.StatusON = True Then
                    ClientsOnline += 1
                Else
                    ClientsOffline += 1
                    ' Archived-tariff users still count as offline and are shown as a separate
                    ' number in brackets.
                    If CU.Billing.Tarif.Archive = True Then ClCounterHollyArchive += 1
                End If

                ' Archived tariffs are left out of spent money, balance and debt.
                If CU.Billing.Tarif.Archive = False Then
                    SpentMoney += CU.Billing.SpentMoney
                    ' A zero balance falls on the debt side and adds nothing. Debt is shown
                    ' negated with two decimals, while balance and spent use one.
                    If CU.Billing.Money <= 0 Then
                        CurDebt += CU.Billing.Money
                    Else
                        CurBalance += CU.Billing.Money
                    End If
                End If

            Next

            ' Math.Round here uses banker's rounding, so 62.5% shows as 62%. With SetRX 750 and
            ' MaxLineRX 1000 it shows 75%, and a zero maximum shows "-".
            Dim cSPRX As String = If(MaxLineRX > 0, CStr(Math.Round(CDbl(SetRX) / CDbl(MaxLineRX) * 100)) & "%", "-")
            Dim LinLoadStr As String = cSPRX & "  /  " & If(MaxLineTX > 0, CStr(Math.Round(CDbl(SetTX) / CDbl(MaxLineTX) * 100)) & "%", "-")

            ' Traffic is divided by Kbit_Size squared, so 3670016 with Kbit_Size 1024 shows 3.5.
            Dim TAD As Object() = New Object() {
                Math.Round(MormalTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1,
                            MidpointRounding.AwayFromZero) & "  /  " &
                            Math.Round(MormalTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 1,
                                MidpointRounding.AwayFromZero) & " " & Strings_WEB(540),
                CStr(RX) & "  /  " & CStr(TX),
                LinLoadStr,
                CStr(AllClPeount) & "   " & Strings_WEB(884) & "  " & CStr(If(MyParams.FullOnlineInWEBkassa = True,
                                                                                     UsersArray.Count, ClientsOnline)),
                CStr(ClientsOnline) & "   " & Strings_WEB(884) & "  " & CStr(ClCounter),
                CStr(ClientsOffline) & If(ClCounterHollyArchive > 0, " (" & Strings(801).ToLower &
                                                                     " - " & CStr(ClCounterHollyArchive) & ")", "") & "  " &
                                      Strings_WEB(884) & "  " & CStr(ClCounter),
                CStr(Math.Round(CurBalance, 1, MidpointRounding.AwayFromZero)) & " " & MyParams.CurrencyName.Replace("'", "\'"),
                CStr(Math.Round(SpentMoney, 1, MidpointRounding.AwayFromZero)) & " " & MyParams.CurrencyName.Replace("'", "\'"),
                CStr(Math.Round(-CurDebt, 2, MidpointRounding.AwayFromZero)) & " " & EscapeString(MyParams.CurrencyName),
                EscapeString(CI.CashierLogin)
            }

            ' The row is skipped only when every field equals the last sent value. A cashier with
            ' no mirror yet is always sent.
            If IsNothing(CI.SQL_allstat_list_Data) = False Then
                For I As Integer = 0 To TAD.Length - 1
                    If CI.SQL_allstat_list_Data(I) <> TAD(I) Then GoTo SK1
                Next
                Exit Sub
            End If

SK1:
            UI.Add(GIND)
            SQL_O.Add(TAD)
            SQL_A.Add("INSERT INTO `allstat` " & "(" &
                      "`trafic`, " &
                      "`speed`, " &
                      "`lineload`, " &
                      "`conline`, " &
                      "`onclients`, " &
                      "`offclients`, " &
                      "`balance`, " &
                      "`spent`, " &
                      "`debt`, " &
                      "`cashier`" &
                      ") VALUES ('" &
                      TAD(0) & "', '" &
                      TAD(1) & "', '" &
                      TAD(2) & "', '" &
                      TAD(3) & "', '" &
                      TAD(4) & "', '" &
                      TAD(5) & "', '" &
                      TAD(6) & "', '" &
                      TAD(7) & "', '" &
                      TAD(8) & "', '" &
                      TAD(9) & "')" &
                      " ON DUPLICATE KEY UPDATE " &
                      "`trafic` = VALUES(`trafic`), " &
                      "`speed` = VALUES(`speed`), " &
                      "`lineload` = VALUES(`lineload`), " &
                      "`conline` = VALUES(`conline`), " &
                      "`onclients` = VALUES(`onclients`), " &
                      "`offclients` = VALUES(`offclients`), " &
                      "`balance` = VALUES(`balance`), " &
                      "`spent` = VALUES(`spent`), " &
                      "`debt` = VALUES(`debt`), " &
                      "`cashier` = VALUES(`cashier`);")


        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class

Class OnlyAPI
    Private Const SW_HIDE = 0
    Private Const SW_SHOW = 5

    Declare Function GetConsoleWindow Lib "kernel32" Alias "GetConsoleWindow" () As IntPtr
    Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Int32) As Boolean

    Friend Sub HideConsole()
        Try
            Dim ConsoleWindow As IntPtr = GetConsoleWindow()
            ' With no console window attached the handle is zero and nothing is shown or hidden.
            If ConsoleWindow <> IntPtr.Zero Then ShowWindow(ConsoleWindow, SW_HIDE)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class

End Namespace
