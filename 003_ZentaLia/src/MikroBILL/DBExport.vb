Namespace ZentaLia
Partial Class DBExport

    Dim LastExportUsers As DateTime = Now.AddSeconds(-30)
    Dim LastReadWeb As DateTime = Now.AddSeconds(-30)
    Dim LastExportTraffic As DateTime = Now.AddSeconds(-30)
    Dim LastCMDactivity As DateTime = Date.MinValue

    Friend CloseDBConnection As Boolean
    Friend CloseDBConnection2 As Boolean

    Friend Property Reconnect As Boolean = False
    Friend Reconnect2 As Boolean = False

    Friend Property IgnoreTime As Boolean = False


    Dim FirstTickInDB As Boolean = True
    Friend NeedRefreshObj As Boolean = False
    Friend PrevRefParams As DateTime = Now

    Friend UpdatedDB As Boolean = False
    Friend LastNeedSQL As DateTime = Now
    Private NeedUpdateWEBtemplatesInDB As Boolean = True

    Dim LastExportTodayTraffic As DateTime = Now

    Friend Sub Go3()
        Dim l_MySQL As SQL = Nothing


        Do
            LastDBactivity = Now
            Threading.Thread.Sleep(10)
        Loop While Not MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5

        NullTarif.NeedToSync = True
        NullGroup.NeedToSync = True
        NullConnection.NeedToSync = True

        Dim CountDelay As Integer = 0
        Dim CountDelay_2 As Integer = 400

        Do
            Try
                Do
                    If IsNothing(l_MySQL) Then
                    Else
                        If l_MySQL.isConnected Then
                        Else
                            l_MySQL = Nothing
                        End If
                    End If
                    If IsNothing(l_MySQL) Then l_MySQL = New SQL("")
                    If l_MySQL.isConnected = False Then Threading.Thread.Sleep(5555)

                    LastDBactivity = Now

                    If GlobalStopDB Then
                        Exit Do
                    End If

                    ' During the first run, exports are held back for up to five minutes after
                    ' start.
                    Do While GlobalFirstRun And (Now - BILLstartTime).TotalMinutes < 5
                        Threading.Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    Try
                        Dim DelayMultiplier As Integer = 10
                        If UsersArray.Count > 40000 And UsersArray.Count <= 70000 Then
                            DelayMultiplier = 20
                        ElseIf UsersArray.Count > 70000 And UsersArray.Count <= 999999 Then
                            DelayMultiplier = 30
                        End If

                        Dim tsRP = CLng((Now - PrevRefParams).TotalSeconds)
                        ' tsRP is in seconds. With DBsyncTime = 10 and 50000 users,
                        ' ExportWorkparams2 runs at most every 200 seconds.
                        If (MyParams.DBsyncTime * DelayMultiplier) < tsRP Then
                            NW.ExportWorkparams2(l_MySQL)
                            PrevRefParams = Now
                        End If

                        ' Reads refresh_system_db on every eighth pass. CountDelay counts 0 to 6
                        ' before the read at 7.
                        If CountDelay >= 7 Then
                            Dim DBrefresh As List(Of Object())
                            DBrefresh = l_MySQL.ReadSQLQuery("SELECT * FROM `refresh_system_db`;")
                            If Not IsNothing(DBrefresh) Then
                                If DBrefresh.Count > 0 Then
                                    For i = 0 To DBrefresh.Count - 1
                                        Dim _tablename As Long = CLng(DBrefresh(i)(0))
                                        Dim _uuid As Long = CLng(DBrefresh(i)(1))
                                        ReadDBobj(_tablename, _uuid, l_MySQL, False)
                                        ' Deletes every row for this table, not only this uuid.
                                        ' The rows already read into DBrefresh are still
                                        ' processed.
                                        l_MySQL.ReadSQLQuery("DELETE FROM `refresh_system_db` WHERE `do_refresh` = " & _tablename & ";")
                                    Next
                                    LastDBactivity = Now
                                End If
                            End If
                            CountDelay = 0
                        Else
                            CountDelay += 1
                        End If


                        Dim RefreshAllObj As Boolean = False
                        ' Starting at 400 makes the first full refresh come on pass 102. After
                        ' that, one comes every 500 passes.
                        If CountDelay_2 > 500 Then
                            CountDelay_2 = 0
                            RefreshAllObj = True
                        End If
                        CountDelay_2 += 1

                        NW.Export_Config(l_MySQL)

                        NW.ExportTarifs2(l_MySQL, RefreshAllObj)
                        NW.ExportGroups2(l_MySQL, RefreshAllObj)

                        NW.ExportConnections2(l_MySQL)
                        NW.ExportServices2(l_MySQL, RefreshAllObj)


                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try
                    ' Reconnect2 is also read and cleared by Go2, so only the thread that sees it
                    ' first reconnects. A reconnect repeats the pass at once; otherwise the pass
                    ' ends with the 111 ms sleep.
                    If Reconnect2 Then
                        Reconnect2 = False
                        l_MySQL = Nothing
                        ClearCashe()
                    Else
                        Exit Do
                    End If

                Loop

                Threading.Thread.Sleep(111)
                LastDBactivity = Now
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try

        Loop
    End Sub


    Friend Sub Go2()
        Dim l_MySQL As SQL = Nothing


        Do
            LastDBactivity = Now
            Threading.Thread.Sleep(10)
        Loop While Not MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5

        NullTarif.NeedToSync = True
        NullGroup.NeedToSync = True
        NullConnection.NeedToSync = True

        Dim PrevDBExportPlanner As DateTime = Now
        Dim CountDelay As Integer = 0
        Dim CountDelay_2 As Integer = 400

        Do
            Try
                Do
                    If IsNothing(l_MySQL) Then
                    Else
                        If l_MySQL.isConnected Then
                        Else
                            l_MySQL = Nothing
                        End If
                    End If
                    If IsNothing(l_MySQL) Then l_MySQL = New SQL("")

                    LastDBactivity = Now

                    If GlobalStopDB Then
                        Exit Do
                    End If

                    Do While GlobalFirstRun And (Now - BILLstartTime).TotalMinutes < 5
                        Threading.Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    If l_MySQL.isConnected = False Then Threading.Thread.Sleep(5555)

                    ' IgnoreTime is passed through to the state extraction. This thread does no
                    ' export of tariffs or settings.
                    ExtractUserStates(l_MySQL, IgnoreTime)
                    If Reconnect2 Then
                        Reconnect2 = False
                        l_MySQL = Nothing
                        ClearCashe()
                    Else
                        Exit Do
                    End If

                Loop

                Threading.Thread.Sleep(111)
                LastDBactivity = Now
            Catch ex As Exception
                ErrorToLog(ex, , True)
            End Try

        Loop
    End Sub

    Sub StartDBUpdate()
        Try
            If CheckDBVer Then
                Dim l_MySQL As SQL = New SQL("")
                If l_MySQL.isConnected Then

                    Dim rezult As List(Of Object())
                    rezult = l_MySQL.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'")
                    Dim DB_VER As Integer = 144
                    If Not IsNothing(rezult) Then
                        If rezult.Count > 0 Then
                            DB_VER = CInt(rezult(0)(1))
                            If DB_VER < 316 Then
                                LocalUpdateDB(l_MySQL)
                            End If
                            CheckDBVer = False
                        Else
                            ' With no DB_VER row, the schema is taken as current and stamped 316
                            ' without running the upgrade.
                            UpdDBver(316, l_MySQL)
                            CheckDBVer = False
                        End If
                    Else
                        ' A failed version query also clears CheckDBVer, so the upgrade is not
                        ' retried.
                        CheckDBVer = False
                    End If

                    Try
                        ' Double spaces are collapsed so the column check matches the table
                        ' definition text.
                        Dim CreateTable As String = l_MySQL.ReadSQLQuery("SHOW CREATE TABLE `moneys`")(0)(1).ToString.Replace("  ", " ")
                        If CreateTable.Contains("`moneytime` int") Then
                            l_MySQL.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;")
                            ' Multiplying only values below 99999999999 keeps rows already in
                            ' milliseconds from being scaled twice. A seconds value such as
                            ' 1700000000 becomes 1700000000000, and a rerun leaves it alone.
                            l_MySQL.ExecuteSQL("UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;")
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ProcessSerachTagsTable(l_MySQL, True)
                Else
                    ' CheckDBVer stays set here, so Go0 retries about every 6.5 seconds until a
                    ' connection succeeds.
                    Threading.Thread.Sleep(5555)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Friend Sub Go0()
        Dim RefreshTime As DateTime = Now
        Dim TimeToReconDB As DateTime = Now

        Do
            LastDBactivity = Now
            Threading.Thread.Sleep(10)
        Loop Until MyParams.Initialized

        Try
            Do
                ' StartDBUpdate catches its own exceptions, so this loop only ends once CheckDBVer
                ' is cleared.
                StartDBUpdate()
                Threading.Thread.Sleep(999)
            Loop Until CheckDBVer = False
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

        Do
            LastDBactivity = Now
            Threading.Thread.Sleep(10)
        Loop While Not MyParams.DB_To_Money_initialized2 And (Now - BILLstartTime).TotalMinutes < 5

        Dim rezult As List(Of Object()) = Nothing
        Dim l_MySQL As SQL = Nothing

        Do
            If IsNothing(l_MySQL) Then
            Else
                If l_MySQL.isConnected Then
                Else
                    l_MySQL = Nothing
                End If
            End If
            If IsNothing(l_MySQL) Then l_MySQL = New SQL("")


            Try
                Do
                    LastDBactivity = Now

                    If GlobalStopDB Then
                        Exit Do
                    End If

                    Do While GlobalFirstRun And (Now - BILLstartTime).TotalMinutes < 5
                        Threading.Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    If IsNothing(l_MySQL) Then
                    Else

                        ' Runs once per process, on the first tick with a live connection. Until
                        ' then the flag stays set and the cleanup is tried again.
                        If FirstTickInDB Then
                            If l_MySQL.isConnected Then
                                LastDBactivity = Now

                                l_MySQL.ExecuteSQL("DELETE FROM `workparams` WHERE `param_value` LIKE '<b>%'")
                                l_MySQL.ExecuteSQL("DELETE FROM `workparams` WHERE `param_value` LIKE '%#/b#%'")

                                l_MySQL.ExecuteSQL("DELETE FROM `workparams` WHERE `param_name` LIKE 'WAITER_%'")
                                FirstTickInDB = False
                            End If
                        End If

                        If l_MySQL.isConnected = True Then
                            If CheckDBVer Then
                                StartDBUpdate()
                            End If
                        End If
                        LastDBactivity = Now

                        'Читаем кассу
                        ReadKassa(l_MySQL)
                        LastDBactivity = Now

                        ' Stays in this loop until DBsyncTime minutes have passed since
                        ' TimeToReconDB. Leaving it resets that timer and reads the cash desk
                        ' again at the top of the pass.
                        While MyParams.DBsyncTime > (Now - TimeToReconDB).TotalMinutes
                            LastDBactivity = Now
                            If Reconnect Then
                                l_MySQL = Nothing
                                Reconnect = False
                                ClearCashe()
                                ' This Continue Do restarts the inner Do, not the While. With
                                ' l_MySQL set to Nothing the body falls through to Exit Do, and
                                ' the outer loop then opens a new connection.
                                Continue Do
                            End If
                            If l_MySQL.isConnected = False Then
                                System.Threading.Thread.Sleep(7777)
                                LastDBactivity = Now
                                ' TimeToReconDB is not reset on this path, so the wait loop is
                                ' re-entered with the same deadline.
                                Continue Do
                            Else
                                LastDBconnectionTime = Now
                                'Читаем обновления объектов таблиц

                                If IsNothing(rezult) = False Then
                                    rezult.Clear()
                                    rezult = Nothing
                                End If

                                Dim NeedRefresh As Boolean = False
                                ' A refresh is forced at least every five minutes. Between those,
                                ' the refresh_db table is polled on each pass, about every 333 ms,
                                ' or 1665 ms in SLOW_DB_MODE.
                                If (Now - RefreshTime).TotalMinutes > 5 Then
                                    NeedRefresh = True
                                Else
                                    rezult = Nothing
                                    rezult = l_MySQL.ReadSQLQuery("SELECT * FROM `refresh_db`;")
                                    If IsNothing(rezult) = False Then
                                        If (rezult.Count > 0) Then
                                            NeedRefresh = True
                                        End If
                                    End If
                                End If

                                If NeedRefresh Then
                                    RefreshTime = Now

                                    rezult = l_MySQL.ReadSQLQuery("DELETE FROM `refresh_db`;")

                                    rezult.Clear()

                                    LastDBactivity = Now
                                    'Читаем кассу
                                    ReadKassa(l_MySQL, MyParams.LicenseChehecked)
                                    LastDBactivity = Now
                                End If
                            End If


                            ' Runs once each time NeedCheckFields is set: the two columns are
                            ' added, then every field in FieldsList is written.
                            If NeedCheckFields Then

                                NeedCheckFields = False

                                l_MySQL.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `main` tinyint NOT NULL AFTER `data_array`;")
                                l_MySQL.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `pos` int(5) NOT NULL AFTER `main`;")

                                For Each field In MyParams.FieldsList
                                    UpdateFields(l_MySQL, field, 1, True)
                                Next
                            End If
                            LastDBactivity = Now


                            LastDBactivity = Now
                            Threading.Thread.Sleep(333 * If(SLOW_DB_MODE, 5, 1))

                            ' Writes the web config once, after the first sync pass.
                            If NoFirstExportConfigToSQL Then
                                NoFirstExportConfigToSQL = False
                                WriteWEBConfig(True)
                            End If
                        End While

                        TimeToReconDB = Now

                    End If


                    Exit Do


                Loop


                Threading.Thread.Sleep(111)
                LastDBactivity = Now
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            Try
                rezult = Nothing
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
        Loop

    End Sub

    ''' <summary>
    ''' Flags only the null tariff and group for sync; the null connection is left as it is.
    ''' </summary>
    Private Sub RefDBoj()
        Try
            NullTarif.NeedToSync = True
            NullGroup.NeedToSync = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Public Function CheckNumber(V As String)
        Try
            ' Returns the normalized string when it is numeric, otherwise 0. With
            ' BadDecimalSeparator "," and GoodDecimalSeparator ".", "12,5" gives "12.5". A null V
            ' is logged and gives 0.
            Return If(IsNumeric(V.Replace(BadDecimalSeparator, GoodDecimalSeparator)) = True, V.Replace(BadDecimalSeparator, GoodDecimalSeparator), 0)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return 0
    End Function

End Class
End Namespace
