' Runs two maintenance jobs that compare the billing database with the in-memory users and
' settings. Diagnose starts DiagnoseBG on a background thread. DiagnoseBG runs at most once per
' interval, and the interval grows with the user count. It queues DELETE statements for rows in
' system_objects, stat, search_tags, tarifs, groups, services and cashiers that have no in-memory
' match, and hands them to AddToSQLStack. ExportUsers2 builds per-user statements in two passes,
' sends them in size-limited batches on the caller's connection, and replays a failed batch one
' statement at a time. Both refresh LastDBactivity inside their loops and send exceptions to
' ErrorToLog instead of rethrowing.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web

Namespace ZentaLia
Partial Class NewWeb

    Friend UsersToUpdate As New List(Of User)
    Friend UsersToCreate As New List(Of User)
    ''' <summary>
    ''' Created with False, so this encoder writes no byte-order mark.
    ''' </summary>
    Dim Enc As New UTF8Encoding(False)
    ''' <summary>
    ''' Each row holds a parameter name, an empty string slot and a third value of 0 or -1. Rows of
    ''' a two-dimensional array are reached by position, so inserting or reordering rows shifts
    ''' every later position.
    ''' </summary>
    Friend WorkparamsArray(,) = {{"FIRST_FREE_IP", "", 0}, {"FIRST_FREE_CONTRACT", "", 0}, {"SEND_MONEY_PRICE", "", -1},
        {"LAST_TICK_TIME", "", 0}, {"MIKROTIKS_CRYPTO", "", 0}, {"CRYPTO_KEY_2", "", 0}, {"SEND_MONEY_COMMISSION", "", -1},
        {"FIRST_FREE_LOGINS", "", 0}, {"SEND_MONEY_PRICE2", "", -1}, {"SEND_MONEY_COMMISSION2", "", -1},
        {"ONLINE_ROUTERS", "", 0}}

    Dim LastUpdateTickTime As DateTime = DateTime.MinValue

#Region "Diagnose"
    ''' <summary>
    ''' The SQLobj argument is not passed on, because DiagnoseBG opens its own connection. This
    ''' returns as soon as the thread starts, so only a failure to create or start the thread is
    ''' logged here.
    ''' </summary>
    Public Sub Diagnose(SQLobj As SQL)
        Try
            Dim DiagnoseThread As New System.Threading.Thread(AddressOf DiagnoseBG)
            ' Lowest priority lets the table scans yield to other threads of the process.
            DiagnoseThread.Priority = Threading.ThreadPriority.Lowest
            DiagnoseThread.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub DiagnoseBG()
        Try
            ' The background pass uses a separate SQL object, so it never shares the caller's
            ' connection. The constructor flags are used as they stand.
            Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            ' Returning here leaves LastDiagnoseDB untouched, so the next call tries the whole
            ' pass again.
            If Not SQLobj.isConnected Then Exit Sub
            LastDBactivity = Now
            ' Examples: 10000 users keep 12 hours and 50000 users give 48. A count of 99999 is
            ' caught by the 48-hour branch first, so 72 hours applies only from 100000 users up.
            Dim RepeatHours As Integer = 12
            If UsersArray.Count > 10000 And UsersArray.Count < 30000 Then
                RepeatHours = 24
            ElseIf UsersArray.Count >= 30000 And UsersArray.Count < 100000 Then
                RepeatHours = 48
            ElseIf UsersArray.Count >= 99999 Then
                RepeatHours = 72
            End If
            ' A stored time in the future is replaced with DateTime.MinValue. Now minus MinValue
            ' is then larger than any RepeatHours, so the pass runs at once.
            If (MyParams.LastDiagnoseDB - Now).TotalSeconds > 0 Then
                MyParams.LastDiagnoseDB = DateTime.MinValue
            End If
            ' The pass runs when more than RepeatHours have passed since the last one, or when the
            ' stored time is ahead of the clock.
            If (Now - MyParams.LastDiagnoseDB).TotalHours > RepeatHours Or (Now - MyParams.LastDiagnoseDB).TotalSeconds < 0 Then
                ' Deletes are only collected here and are handed on after every table has been
                ' scanned. If any Exit Sub below fires, all collected deletes are dropped and the
                ' timestamp stays old.
                Dim QueryDeleteMissedTarifsGroupsConnections As New List(Of String)
                If Not SQLobj.isConnected Then Exit Sub
                ' When MULTI_BILL_DB is set, no table is checked. The timestamp is still updated,
                ' so the next attempt is again RepeatHours away.
                If Not MULTI_BILL_DB Then
                    Dim SystemObjects = SQLobj.ReadSQLQuery("SELECT `id`, `object_type` FROM `system_objects`;", False)
                    If Not SQLobj.isConnected Then Exit Sub
                    If Not IsNothing(SystemObjects) Then
                        For I As Integer = 0 To SystemObjects.Count - 1
                            ' object_type 0 is checked against tariffs, 1 against groups and 2
                            ' against connections; rows of any other type are left alone. The null
                            ' object of each kind is never deleted.
                            Select Case SystemObjects(I)(1)
                                Case 0
                                    If SystemObjects(I)(0) <> NullTarif.GUID Then
                                        Dim TarifInfo As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(SystemObjects(I)(0))
                                        If IsNothing(TarifInfo) Then
                                            ' A tariff id equal to the GUID of the last entry in
                                            ' MyParams.Tarifs is kept even when the lookup finds
                                            ' nothing.
                                            If SystemObjects(I)(0) <> MyParams.Tarifs(MyParams.Tarifs.Count - 1).GUID Then
                                                QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `system_objects` WHERE `id` = '" & SystemObjects(I)(0) & "';")
                                            End If
                                        End If
                                    End If
                                Case 1
                                    If SystemObjects(I)(0) <> NullGroup.GUID Then
                                        Dim GroupInfo As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(SystemObjects(I)(0))
                                        If IsNothing(GroupInfo) Then
                                            QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `system_objects` WHERE `id` = '" & SystemObjects(I)(0) & "';")
                                        End If
                                    End If
                                Case 2
                                    If SystemObjects(I)(0) <> NullConnection.GUID Then
                                        Dim ConnectionInfo As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(SystemObjects(I)(0))
                                        If IsNothing(ConnectionInfo) Then
                                            QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `system_objects` WHERE `id` = '" & SystemObjects(I)(0) & "';")
                                        End If
                                    End If
                            End Select
                        Next
                    End If

                    Dim stat = SQLobj.ReadSQLQuery("SELECT `shortguid` FROM stat;", False)
                    Dim startTime As DateTime = Now
                    Dim UIDS As New List(Of Long)
                    ' Only membership matters, so filling the list in reverse order has no effect
                    ' on the checks below.
                    For J As Integer = Core_Base.UsersArray.Count - 1 To 0 Step -1
                        UIDS.Add(Core_Base.UsersArray(J).Autorize.ShortGUID)
                    Next

                    If Not IsNothing(stat) Then
                        Dim StackToDeleteOLD As New List(Of String)
                        For I As Integer = 0 To stat.Count - 1
                            LastDBactivity = Now
                            ' IndexOf scans the whole UIDS list for each row, so the time grows
                            ' with stat rows times users.
                            If UIDS.IndexOf(stat(I)(0)) < 0 Then
                                StackToDeleteOLD.Add(stat(I)(0))
                                ' Orphaned ids are joined unquoted into IN lists of at most 100.
                                ' For example, 250 orphans give three statements holding 100, 100
                                ' and 50 ids.
                                If StackToDeleteOLD.Count >= 100 Then
                                    QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `stat` WHERE `shortguid` IN (" & Join(StackToDeleteOLD.ToArray, ",") & ");")
                                    StackToDeleteOLD.Clear()
                                End If
                            End If
                        Next

                        If StackToDeleteOLD.Count > 0 Then
                            QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `stat` WHERE `shortguid` IN (" & Join(StackToDeleteOLD.ToArray, ",") & ");")
                            StackToDeleteOLD.Clear()
                        End If
                    End If
                    Dim tt As Single = (Now - startTime).TotalSeconds

                    ' search_tags is pruned with the same ShortGUID membership test and the same
                    ' batches of 100.
                    Dim search_tags = SQLobj.ReadSQLQuery("SELECT `shortguid` FROM `search_tags`;", False)
                    If Not IsNothing(search_tags) Then
                        Dim StackToDeleteOLD As New List(Of String)
                        For I As Integer = 0 To search_tags.Count - 1
                            LastDBactivity = Now
                            If UIDS.IndexOf(search_tags(I)(0)) < 0 Then
                                StackToDeleteOLD.Add(search_tags(I)(0))
                                If StackToDeleteOLD.Count >= 100 Then
                                    QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `search_tags` WHERE `shortguid` IN (" & Join(StackToDeleteOLD.ToArray, ",") & ");")
                                    StackToDeleteOLD.Clear()
                                End If
                            End If
                        Next

                        If StackToDeleteOLD.Count > 0 Then
                            QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `search_tags` WHERE `shortguid` IN (" & Join(StackToDeleteOLD.ToArray, ",") & ");")
                            StackToDeleteOLD.Clear()
                        End If
                    End If

                    Dim tarifs = SQLobj.ReadSQLQuery("SELECT * FROM `tarifs`", False)
                    If Not SQLobj.isConnected Then Exit Sub
                    If Not IsNothing(tarifs) Then
                        For I As Integer = 0 To tarifs.Count - 1
                            ' Column 13 holds the value that the delete matches against
                            ' tarif_guid. Rows where it is not numeric are skipped, not deleted.
                            If IsNumeric(tarifs(I)(13)) Then
                                Dim Tarif As Settings.TarifInfo = FindIndexCore.FindTarifIndexFromGUID(tarifs(I)(13))
                                If IsNothing(Tarif) Then
                                    QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `tarifs` WHERE `tarif_guid` = '" & tarifs(I)(13) & "';")
                                End If
                            End If
                        Next
                    End If

                    Dim groups = SQLobj.ReadSQLQuery("SELECT * FROM `groups`", False)
                    If Not SQLobj.isConnected Then Exit Sub
                    If Not IsNothing(groups) Then
                        For I As Integer = 0 To groups.Count - 1
                            ' Column 1 is matched against group_guid; non-numeric values are
                            ' skipped.
                            If IsNumeric(groups(I)(1)) Then
                                Dim Group As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(groups(I)(1))
                                If IsNothing(Group) Then
                                    QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `groups` WHERE `group_guid` = '" & groups(I)(1) & "';")
                                End If
                            End If
                        Next
                    End If

                    Dim services = SQLobj.ReadSQLQuery("SELECT * FROM `services`", False)
                    If Not SQLobj.isConnected Then Exit Sub
                    If Not IsNothing(services) Then
                        For I As Integer = 0 To services.Count - 1
                            ' Column 1 is matched against the services guid column; non-numeric
                            ' values are skipped.
                            If IsNumeric(services(I)(1)) Then
                                Dim Service As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(services(I)(1))
                                If IsNothing(Service) Then
                                    QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `services` WHERE `guid` = '" & services(I)(1) & "';")
                                End If
                            End If
                        Next
                    End If

                    Dim cashiers = SQLobj.ReadSQLQuery("SELECT * FROM `cashiers`", False)
                    If Not SQLobj.isConnected Then Exit Sub
                    If Not IsNothing(cashiers) Then
                        For I As Integer = 0 To cashiers.Count - 1
                            ' Unlike the tables above, cashier ids in column 0 are looked up
                            ' without a numeric check.
                            Dim Cashier As Settings.CashierInfo = FindIndexCore.FindCashierIndexFromGUID(cashiers(I)(0))
                            If IsNothing(Cashier) Then
                                QueryDeleteMissedTarifsGroupsConnections.Add("DELETE FROM `cashiers` WHERE `guid` = '" & cashiers(I)(0) & "';")
                            End If
                        Next
                    End If
                    If Not IsNothing(cashiers) Then cashiers.Clear()
                    cashiers = Nothing
                End If

                For Z As Integer = 0 To QueryDeleteMissedTarifsGroupsConnections.Count - 1
                    ' Each collected statement goes through AddToSQLStack with the same fixed
                    ' arguments, so the rows are removed there and not on this connection.
                    AddToSQLStack(QueryDeleteMissedTarifsGroupsConnections(Z), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                Next

                QueryDeleteMissedTarifsGroupsConnections.Clear()
                QueryDeleteMissedTarifsGroupsConnections = Nothing

                ' Reached only when no early exit fired; the interval check above measures from
                ' this moment.
                MyParams.LastDiagnoseDB = Now
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
#End Region

#Region "Export"

    <STAThread>
    Public Sub ExportUsers2(SQLobj As SQL)
        Try

            ' Export is skipped without a connection or once ExitInitialized is set. SQL_Status is
            ' cleared so the checks below see only this run's results.
            If Not SQLobj.isConnected Or ExitInitialized Then Exit Sub
            SQLobj.SQL_Status = ""
            Dim SQLquery As New List(Of String)
            Dim SQLParameters As New List(Of Object)
            Dim ExporteUsersObjList As New List(Of User)
            Dim IndexData As New List(Of Integer)

            ' Users whose payments are being processed are skipped. MakeUserString appends to the
            ' lists in step, so index J of SQLquery pairs with ExporteUsersObjList(J) and
            ' IndexData(J), as the marking below relies on.
            For I As Integer = UsersArray.Count - 1 To 0 Step -1
                If Not UsersArray(I).Billing.NowProcessPayments Then
                    LastDBactivity = Now
                    Dim User As User = UsersArray(I)
                    MakeUserString(User, SQLParameters, ExporteUsersObjList, SQLquery, IndexData, False)
                End If
            Next
            If SQLquery.Count > 0 Then
                Dim SB As New StringBuilder()
                Dim TrueI As Integer = 0
                Dim BatchCount As Integer = MyParams.MAX_QUERY_SIZE
                For I As Integer = 0 To SQLquery.Count - 1
                    Dim REAL_I As Integer = 0
                    Dim S As Integer = I
                    ' J runs to BatchCount inclusive, so one batch holds up to MAX_QUERY_SIZE + 1
                    ' statements. The statement that brings the length to MAX_QUERY_LEN is still
                    ' included before the loop exits.
                    For J As Integer = 0 To BatchCount
                        REAL_I = I + J
                        If REAL_I >= SQLquery.Count Then
                            I = REAL_I
                            Exit For
                        End If

                        SB.Append(SQLquery(REAL_I) & NewLineConst)
                        If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next
                    SQLobj.ExecuteSQL(SB.ToString, False)
                    SB.Length = 0
                    ' Success means the batch text matched the status string; each user in the
                    ' batch then gets its IndexData value.
                    If SQLobj.SQL_Status = "ОК" Then
                        ' REAL_I can equal the count when the batch ran off the end, so Min keeps
                        ' the index inside the lists.
                        For J As Integer = TrueI To Math.Min(REAL_I, SQLquery.Count - 1)
                            ExporteUsersObjList(J).ActiveState._SQL_users_Data = IndexData(J)
                        Next
                    Else  '# Error read SQL by one!
                        ' The retry walks BatchCount + 1 statements from S, even if the length
                        ' limit cut the batch shorter. Only statements that succeed mark their
                        ' user, and the outer loop resumes after the last statement retried.
                        For J As Integer = 0 To BatchCount
                            REAL_I = S + J
                            If REAL_I >= SQLquery.Count Then
                                I = REAL_I
                                Exit For
                            End If
                            SQLobj.ExecuteSQL(SQLquery(REAL_I), False)
                            If SQLobj.SQL_Status = "ОК" Then
                                ExporteUsersObjList(REAL_I).ActiveState._SQL_users_Data = IndexData(REAL_I)
                            End If
                        Next
                    End If
                    I = REAL_I
                    TrueI = I + 1
                Next
                SB.Length = 0
                SB = Nothing
            End If
            SQLquery.Clear()
            SQLParameters.Clear()
            ExporteUsersObjList.Clear()

            ' The second pass builds only statement text with MakeUserString2, so no user state is
            ' marked for it.
            For I As Integer = UsersArray.Count - 1 To 0 Step -1
                LastDBactivity = Now
                Dim User As User = UsersArray(I)
                If Not User.Billing.NowProcessPayments Then
                    MakeUserString2(User, SQLquery, False)
                End If
            Next
            If SQLquery.Count > 0 Then
                Dim SB As New StringBuilder()
                Dim TrueI As Integer = 0
                Dim BatchCount As Integer = MyParams.MAX_QUERY_SIZE
                For I As Integer = 0 To SQLquery.Count - 1
                    Dim REAL_I As Integer = 0
                    Dim S As Integer = I
                    For J As Integer = 0 To BatchCount
                        REAL_I = I + J
                        If REAL_I >= SQLquery.Count Then
                            I = REAL_I
                            Exit For
                        End If

                        SB.Append(SQLquery(REAL_I) & NewLineConst)
                        ' Here the limit test is strictly greater, so a batch stops only once its
                        ' length exceeds MAX_QUERY_LEN.
                        If SB.Length > MyParams.MAX_QUERY_LEN Then Exit For
                    Next
                    SQLobj.ExecuteSQL(SB.ToString, False)
                    SB.Length = 0
                    I = REAL_I
                    If SQLobj.SQL_Status = "ОК" Then
                    Else  '# Error read SQL by one!
                        ' The retry covers S to I, the statements sent in the failed batch. An
                        ' index that reached the count is stopped by the check below.
                        For J As Integer = 0 To I - S
                            REAL_I = S + J
                            If REAL_I >= SQLquery.Count Then
                                I = REAL_I
                                Exit For
                            End If
                            SQLobj.ExecuteSQL(SQLquery(REAL_I), False)
                        Next
                    End If
                    TrueI = I
                Next
                SB.Length = 0
                SB = Nothing
            End If
            ' The lists are emptied before they are released, so the User references collected
            ' above are dropped as well.
            SQLquery.Clear()
            SQLParameters.Clear()
            ExporteUsersObjList.Clear()

            SQLquery = Nothing
            SQLParameters = Nothing
            SQLParameters = Nothing

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
