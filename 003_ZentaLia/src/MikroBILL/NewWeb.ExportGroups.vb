' Sends group changes to the database through SQLobj, and does nothing if it is not connected.
' Each group flagged NeedToSync, and then NullGroup, is sent at once as a single statement. When
' Forced, MakeGroupString is called for every group and its output is sent in batches. After each
' batch that reports the checked status, the cached SQL_groups_list_Data of the groups in that
' batch is updated.
Imports System.Text

Namespace ZentaLia
Partial Friend Class NewWeb

    Public Sub ExportGroups2(SQLobj As SQL, Forced As Boolean)
        Try
            LastDBactivity = Now
            If Not SQLobj.isConnected() Then Exit Sub
            SQLobj.SQL_Status = ""
            ' These three lists are read by the same index: a statement, the object to cache for
            ' it, and the index of its group.
            Dim SQLarr As New List(Of String)
            Dim SQL_Obj_arr As New List(Of Object)
            Dim UI_arr As New List(Of Int32)
            For I = MyParams.Groups.Count - 1 To 0 Step -1
                If Forced Then MakeGroupString(I, SQL_Obj_arr, UI_arr, SQLarr, False)
                If (MyParams.Groups(I).NeedToSync) Then
                    ' The flag is cleared before sending, so it stays cleared even if execution
                    ' fails.
                    MyParams.Groups(I).NeedToSync = False
                    Dim TMP_Arr As New List(Of String)
                    NW.MakeGroupString2(MyParams.Groups(I), TMP_Arr, False)
                    If TMP_Arr.Count > 0 Then
                        ' Only the last statement built is executed.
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
                ' Each batch holds up to Xcnt + 1 statements, because t runs from 0 to Xcnt
                ' inclusive; with MAX_QUERY_SIZE 30, Xcnt is 10 and a batch covers 11 statements.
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
                    Next
                    SQLobj.ExecuteSQL(SB.ToString(), False)
                    SB.Length = 0
                    ' With 5 statements and Xcnt 10, y stops at 5 and statements 0 to 4 are sent.
                    ' Math.Min clamps the update range to 0 to 4, prevX becomes 6, and the outer
                    ' loop ends.
                    X = y
                    ' Groups in a batch with any other status keep their previous cached data.
                    If SQLobj.SQL_Status = "ОК" Then
                        For I = prevX To Math.Min(X, SQLarr.Count - 1)
                            MyParams.Groups(UI_arr(I)).SQL_groups_list_Data = SQL_Obj_arr(I)
                        Next
                    End If
                    prevX = X + 1
                Next
            End If

            SQLarr.Clear() : SQLarr = Nothing
            SQL_Obj_arr.Clear() : SQL_Obj_arr = Nothing
            UI_arr.Clear() : UI_arr = Nothing
        Catch ex As Exception
            ' Exceptions are logged here and not rethrown.
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
End Class
End Namespace
