Imports System.Text

Namespace ZentaLia
Partial Friend Class NewWeb

    Public Sub ExportTrafficOfDay(SQLobj As SQL)
        Try
            If OUT_OF_MEMORY_ERROR Then Exit Sub
            LastDBactivity = Now
            Dim TrafofdayData As List(Of Object) = Nothing
            Dim NeedExportTrafofday As Boolean = False
            If NO_TRAF_OF_DAY Then Exit Sub
            ' Export when more than 10 minutes have passed, or when DBsyncTime minutes from now
            ' falls on another day, so the day's last figures are written before midnight. At
            ' 23:55 with DBsyncTime 10, now plus 10 minutes is the next day, so it exports even if
            ' the last export was 2 minutes ago.
            Dim MinuteSinceLastExport As Boolean = (Now - MyParams.LastExportDayTraffic).TotalMinutes > 10
            If (MinuteSinceLastExport Or (Now.AddMinutes(MyParams.DBsyncTime).Day <> Now.Day)) Then
                ' The timestamp is set before the connection check, so a disconnected attempt
                ' still waits the full interval before trying again.
                MyParams.LastExportDayTraffic = Now
                If Not SQLobj.isConnected() Then Exit Sub
                SQLobj.SQL_Status = ""
                Dim SQLarr As New List(Of String)
                Dim SQL_Obj_arr As New List(Of Object)
                Dim User_Arr As New List(Of User)
                For I As Int32 = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray(I)
                    MakeTrafofdayString(Usr, SQL_Obj_arr, User_Arr, SQLarr)
                Next

                Dim sb As New Text.StringBuilder
                Dim Ecnt As Int32 = 0
                For I = 0 To SQLarr.Count - 1
                    ' Statements are queued in groups of 100 per AddToSQLStack call. For example,
                    ' 250 statements go out as 100, 100 and 50.
                    If Ecnt >= 100 Then
                        AddToSQLStack(sb.ToString(), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        sb.Length = 0
                        Ecnt = 0
                    End If
                    sb.Append(SQLarr(I))
                    Ecnt += 1
                Next
                If sb.Length > 0 Then
                    AddToSQLStack(sb.ToString(), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
                sb.Length = 0 : sb = Nothing
                SQLarr.Clear() : SQLarr = Nothing
                SQL_Obj_arr.Clear() : SQL_Obj_arr = Nothing
                User_Arr.Clear() : User_Arr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub MakeTrafofdayString(Usr As User, ByRef SQL_O As List(Of Object), ByRef UI As List(Of User), ByRef SQL_A As List(Of String))
        Try
            If MyParams.SaveTrafOfDay Then
                ' The counter is divided by Kbit_Size squared and rounded to 2 places. With
                ' Kbit_Size 1024, 5,242,880 gives 5.00.
                Dim CurDayTrafIn As Decimal = Math.Round(Usr.DayTrafLimits.CurDayTraffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                Dim CurDayTrafOut As Decimal = Math.Round(Usr.DayTrafLimits.CurDayTrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                LastDBactivity = Now
                Dim Day As Date = Usr.DayTrafLimits.CurDayStart.Date
                Dim NData() As Decimal = {Usr.Autorize.ShortGUID, DateToUNIXtime(Day), CurDayTrafIn, CurDayTrafOut}
                If (IsNothing(Usr.ActiveState.SQL_trafofday_Data)) Then
                Else
                    ' Index 0, the ShortGUID, is not compared, so only a change of day or traffic
                    ' produces a new row. With no cached array yet, the row is always added.
                    For I As Int32 = 1 To NData.Length - 1
                        If Usr.ActiveState.SQL_trafofday_Data(I) <> NData(I) Then GoTo AddNeeded
                    Next
                    Exit Sub
                End If
AddNeeded:
                ' The cache is replaced before the statement is queued, so the same values are not
                ' sent again on later passes.
                Usr.ActiveState.SQL_trafofday_Data = NData
                UI.Add(Usr)
                SQL_O.Add(NData)
                ' A day at or before the Unix epoch is cached but produces no statement. Commas
                ' become dots so decimal-comma cultures still give valid SQL numbers. A row that
                ' hits an existing unique key is updated in place.
                If NData(1) > 0 Then SQL_A.Add("INSERT INTO `trafofday` (`user_name`,`day`,`traf_in`,`traf_out`) VALUES (" & NData(0) & "," & NData(1) & "," & NData(2).ToString.Replace(",", ".") & "," & NData(3).ToString.Replace(",", ".") & ")ON DUPLICATE KEY UPDATE `day`=VALUES(`day`),`traf_in`=VALUES(`traf_in`),`traf_out`=VALUES(`traf_out`);")

            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub ExportTrafStat(SQLobj As SQL)
        Try
            If OUT_OF_MEMORY_ERROR Then Exit Sub
            LastDBactivity = Now
            Dim TrafStatData As List(Of Object) = Nothing
            If MyParams.SaveSpeeds Then
                If Not SQLobj.isConnected() Then Exit Sub
                SQLobj.SQL_Status = ""
                Dim SQLarr As New List(Of String)
                Dim SQL_Obj_arr As New List(Of Object)
                Dim User_Arr As New List(Of User)
                For I As Int32 = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray(I)
                    MakeTrafStatString(Usr, SQL_Obj_arr, User_Arr, SQLarr)
                Next

                Dim sb As New Text.StringBuilder
                Dim Ecnt As Int32 = 0
                For I = 0 To SQLarr.Count - 1
                    ' This indexing relies on MakeTrafStatString always adding to all three lists
                    ' together, which keeps them the same length and order.
                    User_Arr(I).ActiveState.SQL_trafstat_Data = SQL_Obj_arr(I)
                    If Ecnt >= 100 Then
                        AddToSQLStack(sb.ToString(), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                        sb.Length = 0
                        Ecnt = 0
                    End If
                    sb.Append(SQLarr(I))
                    Ecnt += 1
                Next
                If sb.Length > 0 Then
                    AddToSQLStack(sb.ToString(), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                End If
                sb.Length = 0 : sb = Nothing

                ' Connection totals are recomputed here so the comparison below sees the latest
                ' subscriber figures.
                CalcMikroTiksTraf()
                SQLarr.Clear()
                For I As Int32 = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    Try
                        Dim Conn As Settings.Connection = MyParams.ConnectParams(I)
                        Dim ConnTraffIn As Decimal = Math.Round(Conn.AllTrafIn / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        Dim ConnTraffOut As Decimal = Math.Round(Conn.AllTrafOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero)
                        ' A connection row is written only when a rounded total changed. The Prev
                        ' values are updated right after the row is built.
                        If ((Conn.PrevAllTrafIn <> ConnTraffIn) Or (Conn.PrevAllTrafOut <> ConnTraffOut)) Then
                            ' Connection rows are stored under the negated connection GUID in
                            ' user_name.
                            SQLarr.Add("INSERT INTO `trafstat` (`user_name`, `in_traf`, `out_traf`, `traftime`) VALUES (" & -Conn.GUID & ",'" &
                                    ConnTraffIn.ToString.Replace(",", ".") & "', '" &
                                    ConnTraffOut.ToString.Replace(",", ".") & "','" &
                                    Now.ToString("yyyy-MM-dd HH:mm:ss") & "');")
                            Conn.PrevAllTrafIn = ConnTraffIn
                            Conn.PrevAllTrafOut = ConnTraffOut
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", False, False, False)
                    End Try
                Next
                ' Connection rows are queued one statement per call, not in groups of 100.
                For I = 0 To SQLarr.Count - 1
                    AddToSQLStack(SQLarr(I), False, "-1", Settings.PaymentTypeID.BusinessRU, Nothing, False)
                Next

                SQLarr.Clear() : SQLarr = Nothing
                SQL_Obj_arr.Clear() : SQL_Obj_arr = Nothing
                User_Arr.Clear() : User_Arr = Nothing
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub CalcMikroTiksTraf()
        Try
            For I = MyParams.ConnectParams.Count - 1 To 0 Step -1
                Dim Conn As Settings.Connection = MyParams.ConnectParams(I)
                Dim NewTraf As Decimal = 0
                Dim NewTrafOut As Decimal = 0
                For J = UsersArray.Count - 1 To 0 Step -1
                    Dim Usr As User = UsersArray(J)
                    ' A subscriber counts toward every connection for which LinkedToTik3 returns
                    ' true.
                    If Usr.Billing.LinkedToTik3(Conn, False) Then
                        NewTraf += Usr.Billing.Traffic
                        NewTrafOut += Usr.Billing.TrafficOut
                    End If
                Next
                ' Totals are overwritten on each call, not accumulated.
                Conn.AllTrafIn = NewTraf
                Conn.AllTrafOut = NewTrafOut
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeTrafStatString(Usr As User, ByRef SQL_O As List(Of Object), ByRef UI As List(Of User), ByRef SQL_A As List(Of String))
        Try
            Dim CurSpeedIn As String = Math.Round(Usr.Billing.Traffic / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
            Dim CurSpeedOut As String = Math.Round(Usr.Billing.TrafficOut / (MyParams.Kbit_Size * MyParams.Kbit_Size), 2, MidpointRounding.AwayFromZero).ToString.Replace(",", ".")
            ' Speeds are stored as formatted strings, so the cache comparison below is a string
            ' comparison. This method never writes the cache; ExportTrafStat does.
            Dim NData() As Object = {Usr.Autorize.ShortGUID, CurSpeedIn, CurSpeedOut, Now.ToString("yyyy-MM-dd HH:mm:ss")}
            If (IsNothing(Usr.ActiveState.SQL_trafstat_Data)) Then
            Else
                ' The last index holds the current timestamp, which differs on every call, so it
                ' is left out of the comparison.
                For I As Int32 = 0 To NData.Length - 2
                    If Usr.ActiveState.SQL_trafstat_Data(I) <> NData(I) Then GoTo AddNeeded
                Next
                If (Usr.ActiveState.SQL_trafstat_Data(1) <> NData(1) Or Usr.ActiveState.SQL_trafstat_Data(2) <> NData(2)) Then GoTo AddNeeded
                Exit Sub
            End If
AddNeeded:

            UI.Add(Usr)
            SQL_O.Add(NData)
            SQL_A.Add("INSERT INTO `trafstat` (`user_name`, `in_traf`, `out_traf`, `traftime`) VALUES (" & NData(0) & ", '" &
                        NData(1) & "', '" &
                        NData(2) & "', '" &
                        NData(3) & "');")
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub ExportConnections2(SQLobj As SQL)
        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected() Then Exit Sub
            SQLobj.SQL_Status = ""
            Dim SQLarr As New List(Of String)
            Dim SQL_Obj_arr As New List(Of Object)
            Dim UI_arr As New List(Of Int32)
            For I = MyParams.ConnectParams.Count - 1 To 0 Step -1
                ' The flag is cleared before the statement runs; a failed execution does not set
                ' it again here.
                If (MyParams.ConnectParams(I).NeedToSync) Then
                    MyParams.ConnectParams(I).NeedToSync = False
                    Dim TMP_Arr As New List(Of String)
                    NW.MakeConnectionString2(MyParams.ConnectParams(I), TMP_Arr, False)
                    If TMP_Arr.Count > 0 Then
                        ' Only the last statement in TMP_Arr is executed.
                        SQLobj.ExecuteSQL(TMP_Arr(TMP_Arr.Count - 1), False)
                    End If
                    TMP_Arr.Clear() : TMP_Arr = Nothing
                End If
            Next
            If NullConnection.NeedToSync Then
                NullConnection.NeedToSync = False
                Dim TMP_Arr As New List(Of String)
                NW.MakeConnectionString2(NullConnection, TMP_Arr, True)
                If TMP_Arr.Count > 0 Then
                    SQLobj.ExecuteSQL(TMP_Arr(TMP_Arr.Count - 1), False)
                End If
                TMP_Arr.Clear() : TMP_Arr = Nothing
            End If

            If SQLarr.Count > 0 Then
                Dim SB As New Text.StringBuilder
                Dim prevX As Int32 = 0
                ' Each batch takes up to Xcnt + 1 statements, because t runs from 0 to Xcnt
                ' inclusive. It ends early once the text reaches MAX_QUERY_LEN. For example,
                ' MAX_QUERY_SIZE 300 gives up to 101 statements per batch.
                Dim Xcnt As Int32 = MyParams.MAX_QUERY_SIZE \ 3
                For X = 0 To SQLarr.Count - 1
                    Dim y As Int32 = 0
                    For t = 0 To Xcnt
                        y = X + t
                        If y >= SQLarr.Count Then
                            X = y
                            Exit For
                        End If
                        SB.Append(SQLarr(y) & NewLineConst)
                        If SB.Length >= MyParams.MAX_QUERY_LEN Then Exit For
                    Next
                    SQLobj.ExecuteSQL(SB.ToString(), False)
                    SB.Length = 0
                    ' Setting X to the last appended index makes the next batch start just after
                    ' it.
                    X = y
                    prevX = X
                Next
            End If
            SQLarr.Clear() : SQLarr = Nothing
            SQL_Obj_arr.Clear() : SQL_Obj_arr = Nothing
            UI_arr.Clear() : UI_arr = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Public Sub ExportGroups2(SQLobj As SQL, Forced As Boolean)
        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected() Then Exit Sub
            SQLobj.SQL_Status = ""
            Dim SQLarr As New List(Of String)
            Dim SQL_Obj_arr As New List(Of Object)
            Dim UI_arr As New List(Of Int32)
            For I = MyParams.Groups.Count - 1 To 0 Step -1
                ' A forced export still goes through MakeGroupString's cache comparison, because
                ' Forced is passed as False there. Unchanged groups are therefore skipped.
                If Forced Then MakeGroupString(I, SQL_Obj_arr, UI_arr, SQLarr, False)
                If (MyParams.Groups(I).NeedToSync) Then
                    MyParams.Groups(I).NeedToSync = False
                    Dim TMP_Arr As New List(Of String)
                    NW.MakeGroupString2(MyParams.Groups(I), TMP_Arr, False)
                    If TMP_Arr.Count > 0 Then
                        SQLobj.ExecuteSQL(TMP_Arr(TMP_Arr.Count - 1), False)
                    End If
                    TMP_Arr.Clear() : TMP_Arr = Nothing
                End If
            Next
            If NullGroup.NeedToSync Then
                NullGroup.NeedToSync = False
                Dim TMP_Arr As New List(Of String)
                NW.MakeGroupString2(NullGroup, TMP_Arr, True)
                If TMP_Arr.Count > 0 Then
                    SQLobj.ExecuteSQL(TMP_Arr(TMP_Arr.Count - 1), False)
                End If
                TMP_Arr.Clear() : TMP_Arr = Nothing
            End If
            If SQLarr.Count > 0 Then
                Dim SB As New Text.StringBuilder
                Dim prevX As Int32 = 0
                Dim Xcnt As Int32 = MyParams.MAX_QUERY_SIZE \ 3
                For X = 0 To SQLarr.Count - 1
                    Dim y As Int32 = 0
                    ' Unlike the connection export, group batches have no MAX_QUERY_LEN cutoff.
                    For t = 0 To Xcnt
                        y = X + t
                        If y >= SQLarr.Count Then
                            X = y
                            Exit For
                        End If
                        SB.Append(SQLarr(y) & NewLineConst)
                    Next
                    SQLobj.ExecuteSQL(SB.ToString(), False)
                    SB.Length = 0
                    X = y
                    ' Cached group data is stored only when SQL_Status equals the expected status
                    ' text. After a failed batch those groups differ from the cache and are sent
                    ' again next time.
                    If SQLobj.SQL_Status = "ОК" Then
                        For I = prevX To X - 1
                            MyParams.Groups(UI_arr(I)).SQL_groups_list_Data = SQL_Obj_arr(I)
                        Next
                    End If
                    prevX = X
                Next
            End If

            SQLarr.Clear() : SQLarr = Nothing
            SQL_Obj_arr.Clear() : SQL_Obj_arr = Nothing
            UI_arr.Clear() : UI_arr = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Public Sub MakeGroupString(GIND As Int32, ByRef SQL_O As List(Of Object), ByRef UI As List(Of Int32), ByRef SQL_A As List(Of String), Optional Forced As Boolean = False)
        Try
            If ExitInitialized Then Exit Sub
            Dim IPSB As New StringBuilder
            Dim IP2SB As New StringBuilder
            Dim IPline As String = ""
            Dim IP2line As String = ""
            Dim cnt As Int32 = 0
            cnt = UsersArray.Count
            ' with_null becomes true only when there are more than 200 subscribers.
            Dim with_null As Boolean = cnt > 200
            Dim FirstIPfound As Int32 = 0
            ' Ten candidate addresses are collected from each of the two pools and joined with
            ' commas, with no trailing comma.
            For T = 0 To 9
                IPSB.Append(GetFirstFreeIP(True, MyParams.Groups(GIND).LinkedPoolGUID, T, Nothing, Nothing, Nothing, Nothing, with_null, FirstIPfound) & ",")
                IP2SB.Append(GetFirstFreeIP(True, MyParams.Groups(GIND).LinkedPoolGUID2, T, Nothing, Nothing, Nothing, Nothing, with_null, FirstIPfound) & ",")
            Next
            IPline = IPSB.ToString.TrimEnd(","c)
            IP2line = IP2SB.ToString.TrimEnd(","c)
            IPSB.Length = 0 : IP2SB.Length = 0
            IPSB = Nothing : IP2SB = Nothing
            ' The array layout is name, GUID, pool list 1, pool list 2, interface, information and
            ' index. Information is Base64 of its UTF-8 bytes, or empty when it is only
            ' whitespace. Enc must be assigned before this runs. The group's list index is written
            ' as display_index.
            Dim NData() As Object = {EscapeString(MyParams.Groups(GIND).Name), MyParams.Groups(GIND).GUID, IPline, IP2line, EscapeString(MyParams.Groups(GIND).DefInterface), If(MyParams.Groups(GIND).Information.Trim.Length > 0, GenerateBASE64_FromBytearray(Enc.GetBytes(MyParams.Groups(GIND).Information)), ""), GIND}
            ' With no cached array, or when Forced is True, the row is always added.
            If (IsNothing(MyParams.Groups(GIND).SQL_groups_list_Data)) Or (Forced) Then
            Else
                For I As Int32 = 0 To NData.Length - 1
                    If MyParams.Groups(GIND).SQL_groups_list_Data(I) <> NData(I) Then GoTo AddNeeded
                Next
                Exit Sub
            End If
AddNeeded:
            UI.Add(GIND)
            SQL_O.Add(NData)
            ' On a duplicate key every column is overwritten with the new values.
            SQL_A.Add("INSERT INTO `groups` (`group_name`, `group_guid`, `first_free_ip`, `first_free_ip2`, `usr_interface`, `information`,`display_index`) VALUES ('" & NData(0) & "', '" &
                       NData(1) & "', '" &
                       NData(2) & "', '" &
                       NData(3) & "', '" &
                       NData(4) & "','" &
                        NData(5) & "'," &
                       NData(6) & ")" &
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
