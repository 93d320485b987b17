' Builds SQL statements that export per-user daily traffic, per-user and per-connection traffic
' statistics, and group records, then queues them through AddToSQLStack or runs them directly on
' the SQL object. Each Make helper builds a fresh value array, compares it with the snapshot
' cached on the user or group, and adds a statement only when a value differs or no snapshot
' exists. The Export callers loop over the users, connections or groups, batch the statements, and
' write the new arrays back as snapshots. The Make helpers fill three parallel lists (snapshots,
' owners, statements), and the callers read all three at the same index.
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Namespace ZentaLia
Partial Friend Class NewWeb

    Public Sub ExportTrafficOfDay(SQLobj As SQL)
        Try
            LastDBactivity = Now
            Dim SQL_O As List(Of Object) = Nothing
            Dim NeedReExport As Boolean = False
            ' This check comes after LastDBactivity is set, so a disabled export still counts as
            ' database activity.
            If NO_TRAF_OF_DAY = True Then Exit Sub
            ' Runs every ten minutes, or on every call once adding DBsyncTime minutes to now
            ' crosses midnight. For example, with DBsyncTime 15 at 23:50, the sum is 00:05 the
            ' next day, so the day's final totals keep being written until the rollover.
            If (Now - MyParams.LastExportDayTraffic).TotalMinutes > 10 Or (Now.AddMinutes(MyParams.DBsyncTime).Day <> Now.Day) Then
                ' The timestamp is updated before the connection check, so a call made while
                ' disconnected still restarts the ten-minute wait.
                MyParams.LastExportDayTraffic = Now
                If Not SQLobj.isConnected Then Exit Sub

                SQLobj.SQL_Status = ""
                Dim SQL_A_Z As New List(Of String), SQL_O_Z As New List(Of Object), SQL_UI_Z As New List(Of User)
                Dim i As Integer, tmpSTR As StringBuilder
                For i = UsersArray.Count - 1 To 0 Step -1
                    With UsersArray(i)
                        MakeTrafofdayString(UsersArray(i), SQL_O_Z, SQL_UI_Z, SQL_A_Z)
                    End With
                Next
                ' i counts statements in the current chunk, and a full chunk of 100 is queued as
                ' one string. For example, 250 statements are queued as 100, then 100, then the
                ' last 50 at the flush after the loop.
                tmpSTR = New Text.StringBuilder : i = 0
                For z = 0 To SQL_A_Z.Count - 1
                    ' The snapshot is stored before the statement is queued and whatever the queue
                    ' later does with it, so identical values are not rebuilt on the next pass.
                    SQL_UI_Z(z).ActiveState.SQL_trafofday_Data = SQL_O_Z(z)
                    If i < 100 Then
                        tmpSTR.Append(SQL_A_Z(z))
                    Else
                        AddToSQLStack(tmpSTR.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        tmpSTR.Length = 0 : i = 0
                        tmpSTR.Append(SQL_A_Z(z))
                    End If
                    i += 1
                Next
                If tmpSTR.Length > 0 Then AddToSQLStack(tmpSTR.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                tmpSTR.Length = 0 : tmpSTR = Nothing
                SQL_A_Z.Clear() : SQL_A_Z = Nothing
                SQL_O_Z.Clear() : SQL_O_Z = Nothing
                SQL_UI_Z.Clear() : SQL_UI_Z = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeTrafofdayString(Usr As User, ByRef SQL_O As List(Of Object), ByRef UI As List(Of User), ByRef SQL_A As List(Of String))
        Try
            If MyParams.SaveTrafOfDay Then
                ' Dividing by Kbit_Size squared and rounding to two places: with Kbit_Size 1024, a
                ' count of 3,670,016 becomes 3.5. The comma is replaced so cultures that use a
                ' decimal comma still produce a SQL numeric literal.
                Dim CurDayTraffic As String = Math.Round(Decimal.Divide(Usr.DayTrafLimits.CurDayTraffic, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", "."), CurDayTraffic_Out As String = Math.Round(Decimal.Divide(Usr.DayTrafLimits.CurDayTrafficOut, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".")
                LastDBactivity = Now
                ' Only the calendar date of the day start is used, so all exports for one day
                ' share the same UNIX day key.
                Dim CurDay As Date = Usr.DayTrafLimits.CurDayStart.Date

                Dim MyData() As Object = New Object() {
                        Usr.Autorize.ShortGUID, DateToUNIXtime(CurDay), CurDayTraffic, CurDayTraffic_Out}
                ' With no snapshot yet, control falls through to EXPORT. Otherwise, any element
                ' that differs jumps there, and a full match leaves without adding anything.
                If IsNothing(Usr.ActiveState.SQL_trafofday_Data) Then
                Else
                    For z = 0 To MyData.Length - 1
                        ' The elements are compared as Object, so strings are compared with
                        ' strings and the day number with the day number, all taken from the
                        ' previous array.
                        If Usr.ActiveState.SQL_trafofday_Data(z) <> MyData(z) Then GoTo EXPORT
                    Next
                    Exit Sub
                End If
EXPORT:
                UI.Add(Usr)
                SQL_O.Add(MyData)
                ' The row is written only for a positive day timestamp. ON DUPLICATE KEY UPDATE
                ' overwrites traf_in and traf_out of an existing row, so repeated exports within a
                ' day replace the totals instead of adding rows.
                If MyData(1) > 0 Then SQL_A.Add("INSERT INTO `trafofday` (`user_name`, `day`, `traf_in`, `traf_out`) VALUES ('" & MyData(0) & "', '" & MyData(1) & "', '" & MyData(2) & "','" & MyData(3) & "')" & "ON DUPLICATE KEY UPDATE " &
                       "`traf_in` = VALUES(`traf_in`), " &
                       "`traf_out` = VALUES(`traf_out`);")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes per-user rows first, then one row for each connection whose rounded totals changed.
    ''' It runs on every call while SaveSpeeds is set, without the ten-minute throttle used for
    ''' daily traffic.
    ''' </summary>
    Public Sub ExportTrafStat(SQLobj As SQL)
        Try
            LastDBactivity = Now
            Dim SQL_O As List(Of Object) = Nothing

            If MyParams.SaveSpeeds Then
                If Not SQLobj.isConnected Then Exit Sub

                SQLobj.SQL_Status = ""
                Dim SQL_A_Z As New List(Of String), SQL_O_Z As New List(Of Object), SQL_UI_Z As New List(Of User)
                Dim i As Integer, tmpSTR As StringBuilder
                For i = UsersArray.Count - 1 To 0 Step -1
                    With UsersArray(i)
                        MakeTrafStatString(UsersArray(i), SQL_O_Z, SQL_UI_Z, SQL_A_Z)
                    End With
                Next
                ' Uses the same chunking of 100 statements as the daily export.
                tmpSTR = New Text.StringBuilder : i = 0
                For z = 0 To SQL_A_Z.Count - 1
                    SQL_UI_Z(z).ActiveState.SQL_trafstat_Data = SQL_O_Z(z)
                    If i < 100 Then
                        tmpSTR.Append(SQL_A_Z(z))
                    Else
                        AddToSQLStack(tmpSTR.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        tmpSTR.Length = 0 : i = 0
                        tmpSTR.Append(SQL_A_Z(z))
                    End If
                    i += 1
                Next
                If tmpSTR.Length > 0 Then AddToSQLStack(tmpSTR.ToString, False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                tmpSTR.Length = 0 : tmpSTR = Nothing

                ' This call must come before the connection loop because it refills AllTrafIn and
                ' AllTrafOut, which that loop reads.
                CalcMikroTiksTraf()
                ' The list is reused for the connection statements. All user statements were
                ' already queued above.
                SQL_A_Z.Clear()
                Dim tmpSPD As Decimal, tmpSPD_Out As Decimal
                For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Try
                        With MyParams.ConnectParams(i)
                            tmpSPD = Math.Round(Decimal.Divide(.AllTrafIn, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero)
                            tmpSPD_Out = Math.Round(Decimal.Divide(.AllTrafOut, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero)
                            ' PrevAllTrafIn and PrevAllTrafOut hold the rounded values, so a
                            ' connection row is written only when the two-decimal figure changes.
                            If .PrevAllTrafIn <> tmpSPD Or .PrevAllTrafOut <> tmpSPD_Out Then
                                ' The connection GUID is negated into user_name, so a connection
                                ' with GUID 7 is stored as -7 next to the user rows.
                                SQL_A_Z.Add("INSERT INTO `trafstat` (`user_name`, `in_traf`, `out_traf`, `traftime`) VALUES " &
                                                            "(" & (-.GUID) & ",'" & tmpSPD.ToString().Replace(",", ".") & "', '" & tmpSPD_Out.ToString().Replace(",", ".") & "','" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "');")
                                .PrevAllTrafIn = tmpSPD
                                .PrevAllTrafOut = tmpSPD_Out
                            End If
                        End With
                    Catch ex As Exception
                        ' An error on one connection is logged, and the loop continues with the
                        ' remaining connections.
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                For z = 0 To SQL_A_Z.Count - 1
                    ' Each connection statement is queued on its own, without chunking.
                    AddToSQLStack(SQL_A_Z(z), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                Next
                SQL_A_Z.Clear() : SQL_A_Z = Nothing
                SQL_O_Z.Clear() : SQL_O_Z = Nothing
                SQL_UI_Z.Clear() : SQL_UI_Z = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' For each connection, sums Billing.Traffic and TrafficOut over every user for which
    ''' LinkedToTik3 returns True. The work grows with connections times users, and a user linked to
    ''' several connections adds to each of their totals.
    ''' </summary>
    Sub CalcMikroTiksTraf()
        Try
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                With MyParams.ConnectParams(i)
                    ' The totals are declared inside the connection loop, so each connection
                    ' starts from zero.
                    Dim tmpAllTraf As Decimal = 0, tmpAllTrafOut As Decimal = 0
                    For Y = UsersArray.Count - 1 To 0 Step -1
                        With UsersArray(Y)
                            If .Billing.LinkedToTik3(MyParams.ConnectParams(i), False) = True Then
                                tmpAllTraf += .Billing.Traffic
                                tmpAllTrafOut += .Billing.TrafficOut
                            End If
                        End With
                    Next
                    .AllTrafIn = tmpAllTraf
                    .AllTrafOut = tmpAllTrafOut
                End With
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeTrafStatString(Usr As User, ByRef SQL_O As List(Of Object), ByRef UI As List(Of User), ByRef SQL_A As List(Of String))
        Try
            ' Converts with the same Kbit_Size-squared scaling and decimal-point rounding as the
            ' daily traffic.
            Dim CurSpeed As String = Math.Round(Decimal.Divide(Usr.Billing.Traffic, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", "."), CurSpeed_Out As String = Math.Round(Decimal.Divide(Usr.Billing.TrafficOut, (MyParams.Kbit_Size * MyParams.Kbit_Size)), 2, MidpointRounding.AwayFromZero).ToString().Replace(",", ".")
            Dim MyData() As Object = New Object() {
                        Usr.Autorize.ShortGUID, CurSpeed, CurSpeed_Out, Now.ToString("yyyy-MM-dd HH:mm:ss")}
            If IsNothing(Usr.ActiveState.SQL_trafstat_Data) Then
            Else
                ' The loop stops before the last element, the timestamp, which would differ on
                ' every call. A row is therefore written only when the identifier or either speed
                ' changed.
                For z = 0 To MyData.Length - 2
                    If Usr.ActiveState.SQL_trafstat_Data(z) <> MyData(z) Then GoTo EXPORT
                Next
                If Usr.ActiveState.SQL_trafstat_Data(1) <> MyData(1) Or
                    Usr.ActiveState.SQL_trafstat_Data(2) <> MyData(2) Then GoTo EXPORT
                Exit Sub
            End If
EXPORT:
            UI.Add(Usr)
            SQL_O.Add(MyData)
            ' No upsert is used: each change adds a new timestamped row.
            SQL_A.Add("INSERT INTO `trafstat` (`user_name`, `in_traf`, `out_traf`, `traftime`) VALUES " &
                                                      "(" & MyData(0) & ", '" & MyData(1) & "', '" & MyData(2) & "', '" & MyData(3) & "');")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub


    Public Sub ExportConnections2(SQLobj As SQL)
        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected Then Exit Sub

            SQLobj.SQL_Status = ""
            Dim SQL_A As New List(Of String), SQL_O As New List(Of Object), SQL_UI As New List(Of Integer)
            ' Only connections flagged with NeedToSync are exported, and the flag is cleared
            ' before the statement is built.
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                If MyParams.ConnectParams(i).NeedToSync Then
                    MyParams.ConnectParams(i).NeedToSync = False
                    Dim tmpSQL_A As New List(Of String)
                    NW.MakeConnectionString2(MyParams.ConnectParams(i), tmpSQL_A, False)
                    ' Only the last statement produced by MakeConnectionString2 is executed, and
                    ' it runs at once rather than through the stack.
                    If tmpSQL_A.Count > 0 Then SQLobj.ExecuteSQL(tmpSQL_A(tmpSQL_A.Count - 1), False)
                    tmpSQL_A.Clear() : tmpSQL_A = Nothing
                End If
            Next
            If NullConnection.NeedToSync Then
                NullConnection.NeedToSync = False
                Dim tmpSQL_A As New List(Of String)
                ' NullConnection is passed with True, the same way NullGroup is passed in the
                ' group export.
                NW.MakeConnectionString2(NullConnection, tmpSQL_A, True)
                If tmpSQL_A.Count > 0 Then SQLobj.ExecuteSQL(tmpSQL_A(tmpSQL_A.Count - 1), False)
                tmpSQL_A.Clear() : tmpSQL_A = Nothing
            End If
            If SQL_A.Count > 0 Then
                Dim tmpText As New System.Text.StringBuilder
                Dim prevJ As Integer = 0
                Dim NEW_MAX_QU As Integer = MyParams.MAX_QUERY_SIZE \ 3
                For i = 0 To SQL_A.Count - 1
                    Dim newJ As Integer = 0
                    ' Each batch takes up to NEW_MAX_QU + 1 statements starting at i, and stops
                    ' early once the text reaches MAX_QUERY_LEN. Setting i to newJ and then the
                    ' For increment makes the next batch start after the last statement appended.
                    For z = 0 To NEW_MAX_QU
                        newJ = i + z
                        If Not newJ < SQL_A.Count Then
                            i = newJ
                            Exit For
                        Else

                            tmpText.Append(SQL_A(newJ) & NewLineConst)
                            If tmpText.Length >= MyParams.MAX_QUERY_LEN Then
                                Exit For
                            End If
                        End If
                    Next
                    SQLobj.ExecuteSQL(tmpText.ToString(), False)
                    tmpText.Length = 0
                    i = newJ
                    prevJ = i
                Next
            End If
            SQL_A.Clear() : SQL_O.Clear() : SQL_UI.Clear()
            SQL_A = Nothing : SQL_O = Nothing : SQL_UI = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub ExportGroups2(SQLobj As SQL)
        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected Then Exit Sub

            SQLobj.SQL_Status = ""
            Dim SQL_A As New List(Of String), SQL_O As New List(Of Object), SQL_UI As New List(Of Integer)
            For i = MyParams.Groups.Count - 1 To 0 Step -1
                ' Every group is compared and possibly added to the batch, whether or not it is
                ' flagged. Flagged groups are also written at once through MakeGroupString2.
                MakeGroupString(i, SQL_O, SQL_UI, SQL_A, False)
                If MyParams.Groups(i).NeedToSync Then
                    MyParams.Groups(i).NeedToSync = False
                    Dim tmpSQL_A As New List(Of String)
                    NW.MakeGroupString2(MyParams.Groups(i), tmpSQL_A, False)
                    If tmpSQL_A.Count > 0 Then SQLobj.ExecuteSQL(tmpSQL_A(tmpSQL_A.Count - 1), False)
                    tmpSQL_A.Clear() : tmpSQL_A = Nothing
                End If
            Next
            If NullGroup.NeedToSync Then
                NullGroup.NeedToSync = False
                Dim tmpSQL_A As New List(Of String)
                NW.MakeGroupString2(NullGroup, tmpSQL_A, True)
                If tmpSQL_A.Count > 0 Then SQLobj.ExecuteSQL(tmpSQL_A(tmpSQL_A.Count - 1), False)
                tmpSQL_A.Clear() : tmpSQL_A = Nothing
            End If
            If SQL_A.Count > 0 Then
                Dim tmpText As New System.Text.StringBuilder
                Dim prevJ As Integer = 0
                Dim NEW_MAX_QU As Integer = MyParams.MAX_QUERY_SIZE \ 3
                ' With MAX_QUERY_SIZE 30, NEW_MAX_QU is 10, so each batch holds 11 statements. For
                ' 25 statements, the batches are indices 0–10, 11–21 and 22–24, and the last batch
                ' ends when newJ reaches 25.
                For i = 0 To SQL_A.Count - 1
                    Dim newJ As Integer = 0
                    For z = 0 To NEW_MAX_QU
                        newJ = i + z
                        If Not newJ < SQL_A.Count Then
                            i = newJ
                            Exit For
                        Else
                            tmpText.Append(SQL_A(newJ) & NewLineConst)
                        End If
                    Next
                    SQLobj.ExecuteSQL(tmpText.ToString(), False)
                    tmpText.Length = 0
                    i = newJ
                    ' Snapshots are stored only when the status equals this exact literal, so
                    ' groups in a batch with any other status are compared again and re-exported
                    ' on the next pass.
                    If SQLobj.SQL_Status = "ОК" Then
                        ' SQL_UI holds group indices, so a snapshot goes back to the group whose
                        ' statement was at position j. The upper bound is clamped because i can
                        ' equal SQL_A.Count after the last batch.
                        For j = prevJ To Math.Min(i, SQL_A.Count - 1)
                            MyParams.Groups(SQL_UI(j)).SQL_groups_list_Data = SQL_O(j)
                        Next
                    End If
                    ' The next batch starts one past the last index covered, so no snapshot is
                    ' assigned twice.
                    prevJ = i + 1
                Next
            End If
            SQL_A.Clear() : SQL_O.Clear() : SQL_UI.Clear()
            SQL_A = Nothing : SQL_O = Nothing : SQL_UI = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeGroupString(GIND As Integer, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Integer), ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)
        Try
            ' Does nothing while ExitInitialized is set.
            If ExitInitialized Then Exit Sub
            Dim tmpSBLD As New StringBuilder, tmpSBLD2 As New StringBuilder
            Dim tmpFreeIP = "", tmpFreeIP2 = ""
            Dim j As Integer = Nothing, MYCOUNT As Integer = 0 : MYCOUNT = UsersArray.Count

            Dim SpeedUp As Boolean = False
            ' With more than 200 users, GetFirstFreeIP is called in SpeedUp mode.
            SpeedUp = MYCOUNT > 200

            Dim FIC As Integer = 0, FIC2 As Integer = 0
            ' Collects ten candidate addresses (j from 0 to 9) from each of the two linked pools
            ' and joins each set with commas, then trims the trailing comma below.
            For j = 0 To 9
                tmpSBLD.Append(GetFirstFreeIP(True, MyParams.Groups(GIND).LinkedPoolGUID, j, Nothing, Nothing, Nothing, Nothing, SpeedUp, FIC) & ",")
                tmpSBLD2.Append(GetFirstFreeIP(True, MyParams.Groups(GIND).LinkedPoolGUID2, j, Nothing, Nothing, Nothing, Nothing, SpeedUp, FIC) & ",")
            Next
            tmpFreeIP = tmpSBLD.ToString().TrimEnd(New [Char]() {","c})
            tmpFreeIP2 = tmpSBLD2.ToString().TrimEnd(New [Char]() {","c})
            tmpSBLD.Length = 0 : tmpSBLD2.Length = 0
            tmpSBLD = Nothing : tmpSBLD2 = Nothing
            Dim MyData() As Object = New Object() {
                EscapeString(MyParams.Groups(GIND).Name), MyParams.Groups(GIND).GUID, tmpFreeIP, tmpFreeIP2,
                EscapeString(MyParams.Groups(GIND).DefInterface),
                If(MyParams.Groups(GIND).Information.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(MyParams.Groups(GIND).Information)), ""),
                GIND
            }
            ' Forced skips the comparison and always adds the statement.
            If IsNothing(MyParams.Groups(GIND).SQL_groups_list_Data) Or Forced Then
            Else
                For z = 0 To MyData.Length - 1
                    If MyParams.Groups(GIND).SQL_groups_list_Data(z) <> MyData(z) Then GoTo EXPORT
                Next
                Exit Sub
            End If
EXPORT:
            UI.Add(GIND)
            SQL_O.Add(MyData)
            ' The upsert rewrites every column of an existing row with the new values.
            SQL_A.Add("INSERT INTO `groups` (`group_name`, `group_guid`, `first_free_ip`, `first_free_ip2`, `usr_interface`, `information`,`display_index`) VALUES " &
                               "('" & MyData(0) & "', '" & MyData(1) & "', '" & MyData(2) & "', '" & MyData(3) & "', '" & MyData(4) & "','" & MyData(5) & "'," & MyData(6) & ")" &
                " ON DUPLICATE KEY UPDATE " &
                           "`group_name` = VALUES(`group_name`), " &
                           "`group_guid` = VALUES(`group_guid`), " &
                           "`first_free_ip` = VALUES(`first_free_ip`), " &
                           "`first_free_ip2` = VALUES(`first_free_ip2`), " &
                           "`usr_interface` = VALUES(`usr_interface`), " &
                           "`information` = VALUES(`information`), " &
                           "`display_index` = VALUES(`display_index`);")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
