' Sends tariff data to the database through the given SQL object and logs any error instead of
' throwing it. It first rebuilds the shared user manager profile list from all connection
' parameters. It then walks the non-archived tariffs, letting MakeTarifString fill the parallel
' Queries, SQLdata and TarifIDs lists, and runs one statement at once for each tariff flagged
' NeedToSync. Finally the collected queries are sent in batches, and each successful batch copies
' its SQLdata entries onto the matching tariffs.
Namespace ZentaLia
Partial Friend Class NewWeb


    Sub ExportTarifs2(SQLobj As SQL)
        Try
            LastDBactivity = Now
            ' Nothing is built or changed when there is no connection.
            If Not SQLobj.isConnected Then Exit Sub

            SQLobj.SQL_Status = ""


            Dim Queries As New List(Of String)
            Dim SQLdata As New List(Of Object)
            Dim TarifIDs As New List(Of Integer)


            Dim StartTime As Date

            Dim elapsedSec As Single

            Try

                MyParams.UserManagerProfiles.Clear()

                ' An empty entry always comes first; the IndexOf check adds each connection
                ' profile only once.
                MyParams.UserManagerProfiles.Add("")

                For a1 = MyParams.ConnectParams.Count - 1 To 0 Step -1
                    For a2 = MyParams.ConnectParams(a1).UserManagerProfiles.Count - 1 To 0 Step -1
                        If MyParams.UserManagerProfiles.IndexOf(MyParams.ConnectParams(a1).UserManagerProfiles(a2)) < 0 Then MyParams.UserManagerProfiles.Add(MyParams.ConnectParams(a1).UserManagerProfiles(a2))
                    Next
                Next

            Catch ex As Exception
                ErrorToLog(ex, "", True, False, False)
            End Try

            StartTime = Now

            For tar = MyParams.Tarifs.Count - 1 To 0 Step -1


                If Not MyParams.Tarifs(tar).Archive Then


                    MakeTarifString(tar, SQLdata, TarifIDs, Queries, False)

                    If MyParams.Tarifs(tar).NeedToSync Then

                        MyParams.Tarifs(tar).NeedToSync = False

                        Dim sqlLines As New List(Of String)
                        NW.MakeTarifString2(MyParams.Tarifs(tar), sqlLines, False)
                        ' Only the last generated line is executed.
                        If sqlLines.Count > 0 Then SQLobj.ExecuteSQL(sqlLines(sqlLines.Count - 1), False)
                        sqlLines.Clear()
                        sqlLines = Nothing

                    End If

                End If

            Next

            elapsedSec = (Now - StartTime).TotalSeconds

            If NullTarif.NeedToSync Then
                NullTarif.NeedToSync = False


                Dim sqlLines As New List(Of String)
                NW.MakeTarifString2(NullTarif, sqlLines, True)

                If sqlLines.Count > 0 Then SQLobj.ExecuteSQL(sqlLines(sqlLines.Count - 1), False)
                sqlLines.Clear()
                sqlLines = Nothing

            End If


            If Queries.Count > 0 Then

                Dim sb As New Text.StringBuilder

                Dim fromidx As Int32 = 0

                ' The inner loop runs cntr + 1 times, so MAX_QUERY_SIZE 30 gives cntr 10 and up to
                ' 11 queries per batch.
                Dim cntr As Int32 = MyParams.MAX_QUERY_SIZE \ 3

                For i = 0 To Queries.Count - 1

                    Dim j As Int32 = 0

                    For j1 = 0 To cntr

                        j = i + j1

                        If j >= Queries.Count Then
                            ' Setting i to Queries.Count ends the outer loop after this final,
                            ' shorter batch.
                            i = j
                            Exit For
                        End If

                        sb.Append(Queries(j) & NewLineConst)

                    Next

                    SQLobj.ExecuteSQL(sb.ToString, False)

                    sb.Length = 0

                    ' The loop's Next moves i past the last query already sent.
                    i = j

                    If SQLobj.SQL_Status = "ОК" Then
                        ' Math.Min limits q to valid indexes, because i can equal Queries.Count
                        ' after the last batch.
                        For q = fromidx To Math.Min(i, Queries.Count - 1)
                            MyParams.Tarifs(TarifIDs(q)).SQL_tarifs_list_Data = SQLdata(q)
                        Next
                    End If

                    fromidx = i + 1

                Next

            End If

            Queries.Clear()
            Queries = Nothing

            SQLdata.Clear()
            SQLdata = Nothing

            TarifIDs.Clear()
            TarifIDs = Nothing


        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try

    End Sub


End Class
End Namespace
