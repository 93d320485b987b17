' Two endless worker loops keep their own database connections alive and sync application state
' with the database. Go2 waits for the DB_To_Money_initialized2 flag, then repeatedly extracts
' user states, exports work parameters at an interval scaled by user count, and on every eighth
' pass drains `refresh_system_db` through ReadDBobj. Go0 waits for both init flags, does one-time
' cleanup and schema checks, then polls `refresh_db` in a window lasting DBsyncTime minutes,
' reloading kassa data when asked or every five minutes. Both stamp LastDBactivity at nearly every
' step. Setting Reconnect or Reconnect2 makes the matching loop drop its connection and call
' ClearCashe.
Imports System.Collections.Generic
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Namespace ZentaLia
Partial Class DBExport

    Private LastExportUsers As DateTime = Now.AddSeconds(-30)
    Private LastReadWeb As DateTime = Now.AddSeconds(-30)
    Private LastExportTraffic As DateTime = Now.AddSeconds(-30)
    Private LastCMDactivity As DateTime = Nothing

    Friend CloseDBConnection As Boolean
    Friend CloseDBConnection2 As Boolean


    ''' <summary>
    ''' Go0 reads Reconnect and Go2 reads Reconnect2; each loop resets its own flag after dropping
    ''' its connection.
    ''' </summary>
    Friend Property Reconnect As Boolean = False
    Friend Reconnect2 As Boolean = False

    Friend Property IgnoreTime As Boolean = False
    ''' <summary>
    ''' Go0 clears this only after the workparams cleanup has run on a connected link, so the
    ''' cleanup is retried on later passes until it succeeds once.
    ''' </summary>
    Dim FirstTickInDB As Boolean = True


    Friend NeedRefreshObj As Boolean = False
    Friend UpdatedDB As Boolean = False
    Friend LastNeedSQL As Date = Now
    Private LastExportTodayTraffic As Date = Now

    Friend Sub Go2()

        ' Waiting here keeps LastDBactivity fresh every 10 ms until initialization completes.
        Do
            LastDBactivity = Now
            Thread.Sleep(10)
        Loop Until MyParams.DB_To_Money_initialized2

        Dim mySQL As SQL = Nothing
        NullTarif.NeedToSync = True
        NullGroup.NeedToSync = True
        NullConnection.NeedToSync = True
        ' Starting at Now means the first ExportWorkparams2 waits a full interval.
        Dim LastRecInDB As Date = Now
        ' Counts passes from 0: passes one to seven raise it to 7, and the eighth reads the
        ' refresh table and resets it. So the table is read once per eight passes.
        Dim FldsCount As Integer = 0
        Dim DLs As Generic.List(Of Object())


        Do
            Try
                Do
                    If IsNothing(mySQL) OrElse Not mySQL.isConnected Then
                        If Not IsNothing(mySQL) Then
                            mySQL = Nothing
                        End If
                        mySQL = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                    End If

                    LastDBactivity = Now
                    ' This leaves only the inner Do. The outer loop then sleeps 111 ms and comes
                    ' back, so a stopped thread idles rather than ending.
                    If GlobalStopDB Then Exit Do

                    Do While GlobalFirstRun
                        Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    ExtractUserStates(mySQL, IgnoreTime)

                    Try
                        ' Sets the export interval to DBsyncTime times this multiplier in seconds.
                        ' For example, DBsyncTime 3 gives 30 s up to 40,000 users and 60 s at
                        ' 50,000. Above 99,999 users it falls back to 10, giving 30 s.
                        Dim MinDBSync As Integer = 10
                        If UsersArray.Count > 40000 And UsersArray.Count <= 70000 Then
                            MinDBSync = 20
                        ElseIf UsersArray.Count > 70000 And UsersArray.Count <= 99999 Then
                            MinDBSync = 30
                        End If

                        Dim delta As Integer = (Now - LastRecInDB).TotalSeconds
                        If MyParams.DBsyncTime * MinDBSync < delta Then
                            NW.ExportWorkparams2(mySQL)
                            LastRecInDB = Now
                        End If

                        If FldsCount >= 7 Then
                            ' Column 0 is the refresh id and column 1 the object id. Each row is
                            ' deleted only after ReadDBobj returns. If ReadDBobj throws, the catch
                            ' skips the FldsCount reset, so the remaining rows are read again on
                            ' the next pass.
                            DLs = mySQL.ReadSQLQuery("SELECT * FROM `refresh_system_db`;", False)
                            If Not IsNothing(DLs) AndAlso DLs.Count > 0 Then
                                For i = 0 To DLs.Count - 1
                                    Dim ID As Long = DLs(i)(0)
                                    Dim objID As Long = DLs(i)(1)
                                    ReadDBobj(ID, objID, mySQL)
                                    mySQL.ReadSQLQuery("DELETE FROM `refresh_system_db` WHERE `do_refresh` = " & CStr(ID) & ";", False)
                                Next
                                LastDBactivity = Now
                            End If
                            FldsCount = 0
                        Else
                            FldsCount += 1
                        End If

                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try

                    ' The inner Do loops straight back only after a reconnect request. Clearing
                    ' mySQL makes the next iteration build a fresh connection.
                    If Not Reconnect2 Then Exit Do
                    Reconnect2 = False
                    mySQL = Nothing
                    ClearCashe()

                Loop

                Thread.Sleep(111)
                LastDBactivity = Now

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try
        Loop
    End Sub

    Friend Sub Go0()

        Dim LastRecInDB As Date = Now
        Dim LastExpFlds As Date = Now
        ' Both initialization flags must be true before any database work starts.
        Do
            LastDBactivity = Now
            Thread.Sleep(10)
        Loop While Not MyParams.DB_To_Money_initialized2 Or Not MyParams.Initialized

        Dim DLs As List(Of Object()) = Nothing
        Dim mySQL As SQL = Nothing
        Do
            If IsNothing(mySQL) OrElse Not mySQL.isConnected Then
                If Not IsNothing(mySQL) Then
                    mySQL = Nothing
                End If
                mySQL = New SQL("", False, False, False, True, False, False, False, True, False, 0)
            End If
            Try
' Target of the GoTo jumps below. After a Reconnect, mySQL is Nothing here, so the pass skips to
' the sleep and the outer loop rebuilds the connection.
Recon:
                LastDBactivity = Now
                If Not GlobalStopDB Then
                    Do While GlobalFirstRun
                        Thread.Sleep(111)
                        LastDBactivity = Now
                    Loop

                    If Not IsNothing(mySQL) Then
                        If FirstTickInDB Then
                            If mySQL.isConnected Then
                                LastDBactivity = Now
                                mySQL.ExecuteSQL("DELETE FROM workparams WHERE param_value LIKE '<b>%'", False)
                                FirstTickInDB = False
                            End If
                        End If
                        LastDBactivity = Now
                        ReadKassa(mySQL, False)

                        LastDBactivity = Now
                        ' The inner loop runs until DBsyncTime minutes have passed since
                        ' LastRecInDB. LastRecInDB is then reset, and the next pass calls
                        ' ReadKassa(mySQL, False) again before reopening the window.
                        Do While MyParams.DBsyncTime > (Now - LastRecInDB).TotalMinutes
                            LastDBactivity = Now
                            If Reconnect Then
                                mySQL = Nothing
                                Reconnect = False
                                ClearCashe()
                                GoTo Recon
                            End If

                            ' Waits 7.777 s and restarts from Recon, which calls ReadKassa again.
                            ' The connection itself is rebuilt only at the top of the outer loop.
                            If Not mySQL.isConnected Then
                                Thread.Sleep(7777)
                                LastDBactivity = Now
                                GoTo Recon
                            End If

                            LastDBconnectionTime = Now
                            If Not IsNothing(DLs) Then
                                DLs.Clear()
                                DLs = Nothing
                            End If

                            ' A missing DB_VER row leaves dbver at 144 and keeps CheckDBVer set,
                            ' so the check repeats on the next iteration. Any version below 300
                            ' triggers LocalUpdateDB.
                            If CheckDBVer Then
                                Dim t As List(Of Object()) = mySQL.ReadSQLQuery("SELECT * FROM workparams WHERE param_name='DB_VER'", False)
                                Dim dbver As Integer = 144
                                If Not IsNothing(t) Then
                                    If t.Count > 0 Then
                                        dbver = t(0)(1)
                                        If 300 > dbver Then
                                            LocalUpdateDB(mySQL)
                                        End If
                                        CheckDBVer = False
                                    End If
                                End If

                                Try
                                    ' When `moneytime` is still int, it is widened to bigint and
                                    ' small values are multiplied by 1000. For example,
                                    ' 1,600,000,000 becomes 1,600,000,000,000. The 99999999999
                                    ' bound keeps values that are already scaled from being
                                    ' multiplied again.
                                    Dim sc As String = mySQL.ReadSQLQuery("SHOW CREATE TABLE `moneys`", False)(0)(1).ToString.Replace("  ", " ")
                                    If sc.Contains("`moneytime` int") Then
                                        mySQL.ExecuteSQL("ALTER TABLE `moneys` MODIFY COLUMN `moneytime` bigint(13) UNSIGNED NOT NULL DEFAULT 0 AFTER `user_name`;", False)
                                        mySQL.ExecuteSQL("UPDATE `moneys` SET `moneytime` = `moneytime` * 1000 WHERE `moneytime` < 99999999999;", False)
                                    End If
                                Catch ex As Exception
                                    ErrorToLog(ex, "", False, False, False)
                                End Try

                                ProcessSerachTagsTable(mySQL, True)
                            End If

                            ' After more than 5 minutes the `refresh_db` check is skipped and a
                            ' full reload is forced. Otherwise the reload happens only when
                            ' `refresh_db` has rows.
                            Dim AddMinut As Double = (Now - LastExpFlds).TotalMinutes
                            If AddMinut > 5 Then
                            Else
                                DLs = Nothing
                                DLs = mySQL.ReadSQLQuery("SELECT * FROM `refresh_db`;", False)
                                If Not IsNothing(DLs) Then
                                    If DLs.Count <= 0 Then
                                        GoTo ContNo
                                    End If
                                Else
                                    GoTo ContNo
                                End If
                            End If

                            LastExpFlds = Now
                            ' All pending refresh rows are removed before reloading. Rows inserted
                            ' after this delete trigger another reload on a later pass.
                            DLs = mySQL.ReadSQLQuery("DELETE FROM `refresh_db`;", False)
                            DLs.Clear()
                            LastDBactivity = Now
                            ReadKassa(mySQL, MyParams.LicenseChehecked)

                            LastDBactivity = Now
ContNo:

                            ' Adds the `main` and `pos` columns, then rewrites every configured
                            ' field through UpdateFields.
                            If NeedCheckFields Then
                                NeedCheckFields = False
                                mySQL.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `main` tinyint NOT NULL AFTER `data_array`;", False)
                                mySQL.ExecuteSQL("ALTER TABLE `fields` ADD COLUMN `pos` int(5) NOT NULL AFTER `main`;", False)
                                For Each fld In MyParams.FieldsList
                                    UpdateFields(mySQL, fld, 1, True)
                                Next
                            End If


                            LastDBactivity = Now
                            LastDBactivity = Now
                            ' Pauses 777 ms per iteration, or 3,885 ms in SLOW_DB_MODE.
                            Thread.Sleep(777 * If(SLOW_DB_MODE, 5, 1))
                            ' WriteWEBConfig runs once each time this flag is raised.
                            If NoFirstExportConfigToSQL Then
                                NoFirstExportConfigToSQL = False
                                WriteWEBConfig()
                            End If
                        Loop
                        LastRecInDB = Now
                    End If
                End If

                Thread.Sleep(111)
                LastDBactivity = Now

            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
            ' Releases the query result at the end of every outer pass, even after an error.
            Try
                DLs = Nothing
            Catch ex As Exception
                ErrorToLog(ex, "", False, False, False)
            End Try
        Loop

    End Sub

End Class
End Namespace
