' Keeps the billing database and in-memory billing data in step. Go3 is a never-ending worker
' loop: it waits for startup, then repeatedly opens or reuses a connection, applies refresh
' requests queued in the database, and pushes parameters, config, tariffs, groups, connections and
' services out through NW. PrevRefParams and the shared LastDBactivity timestamp pace and report
' that loop. StartDBUpdate runs a one-off schema upgrade gated by CheckDBVer, which it clears once
' the version has been checked.
Namespace ZentaLia
Partial Class DBExport


    ''' <summary>
    ''' Time of the last ExportWorkparams2 call, compared against DBsyncTime times a user-count
    ''' multiplier.
    ''' </summary>
    Friend PrevRefParams As DateTime = Now

    Private NeedUpdateWEBtemplatesInDB As Boolean = True

    Friend Sub Go3()
        Dim l_MySQL As SQL = Nothing


        ' Polls every 10 ms, refreshing LastDBactivity so the thread still looks alive while it
        ' waits on the loop condition.
        Do
            LastDBactivity = Now
            Threading.Thread.Sleep(10)
        Loop While Not MyParams.DB_To_Money_initialized2 Or (Now - BILLstartTime).TotalMinutes > 5

        ' Flags the null placeholder objects so the first export passes write them.
        NullTarif.NeedToSync = True
        NullGroup.NeedToSync = True
        NullConnection.NeedToSync = True

        Dim CountDelay As Integer = 0
        ' Starting at 400 rather than 0 makes the first full refresh come on the 102nd pass; after
        ' that it comes every 501 passes.
        Dim CountDelay_2 As Integer = 400

        Do
            Try
                Do
                    ' A connection that has dropped is thrown away and rebuilt. If the new one
                    ' still fails, the pass waits 5555 ms before trying the exports.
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
                        ' Leaves only the inner loop; the outer loop sleeps and goes round again.
                        Exit Do
                    End If

                    Do While GlobalFirstRun And (Now - BILLstartTime).TotalMinutes < 5
                        Threading.Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    Try
                        Dim DelayMultiplier As Integer = 10
                        ' Large user lists stretch the parameter export interval. For example,
                        ' DBsyncTime 60 with 50000 users gives 60*20 = 1200 s between exports.
                        If UsersArray.Count > 40000 And UsersArray.Count <= 70000 Then
                            DelayMultiplier = 20
                        ElseIf UsersArray.Count > 70000 And UsersArray.Count <= 999999 Then
                            DelayMultiplier = 30
                        End If

                        Dim tsRP = CLng((Now - PrevRefParams).TotalSeconds)
                        If (MyParams.DBsyncTime * DelayMultiplier) < tsRP Then
                            NW.ExportWorkparams2(l_MySQL)
                            PrevRefParams = Now
                        End If

                        ' CountDelay counts 0..7, so queued refresh requests are read on every
                        ' eighth pass.
                        If CountDelay >= 7 Then
                            Dim DBrefresh As List(Of Object())
                            DBrefresh = l_MySQL.ReadSQLQuery("SELECT * FROM `refresh_system_db`;")
                            If Not IsNothing(DBrefresh) Then
                                If DBrefresh.Count > 0 Then
                                    For i = 0 To DBrefresh.Count - 1
                                        ' Column 0 is the table code and column 1 the object id.
                                        ' After reloading, rows are deleted by table code.
                                        Dim _tablename As Long = CLng(DBrefresh(i)(0))
                                        Dim _uuid As Long = CLng(DBrefresh(i)(1))
                                        ReadDBobj(_tablename, _uuid, l_MySQL)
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
                    ' Reconnect2 forces another pass at once on a fresh connection with the cache
                    ' cleared; otherwise the inner loop runs one pass only.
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
            ' CheckDBVer stays set when the connection fails, so a later call retries after the
            ' 5555 ms pause.
            If CheckDBVer Then
                Dim l_MySQL As SQL = New SQL("")
                If l_MySQL.isConnected Then

                    Dim rezult As List(Of Object())
                    rezult = l_MySQL.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'")
                    Dim DB_VER As Integer = 144
                    If Not IsNothing(rezult) Then
                        If rezult.Count > 0 Then
                            DB_VER = CInt(rezult(0)(1))
                            ' An existing DB_VER below 316 triggers LocalUpdateDB. A query with no
                            ' row records version 316 directly. A null result just clears the
                            ' flag.
                            If DB_VER < 316 Then
                                LocalUpdateDB(l_MySQL)
                            End If
                            CheckDBVer = False
                        Else
                            UpdDBver(316, l_MySQL)
                            CheckDBVer = False
                        End If
                    Else
                        CheckDBVer = False
                    End If

                    Try
                        ' Double spaces are collapsed so the "`moneytime` int" match holds however
                        ' the DDL is spaced.
                        Dim CreateTable As String = l_MySQL.ReadSQLQuery("SHOW CREATE TABLE `moneys`")(0)(1).ToString.Replace("  ", " ")
                        If CreateTable.Contains("`moneytime` int") Then
                            l_MySQL.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;")
                            ' Values are scaled by 1000, e.g. 1500000000 becomes 1500000000000.
                            ' The bound leaves values that are already that large untouched.
                            l_MySQL.ExecuteSQL("UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;")
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex)
                    End Try

                    ProcessSerachTagsTable(l_MySQL, True)
                Else
                    Threading.Thread.Sleep(5555)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

End Class
End Namespace
