' Sets up the SQL object, reacts to database errors, keeps the shared list of flow tables and
' closes the connection. The constructor copies its options into fields and then calls New2; in
' test mode it returns before doing either. For the main database, ProcessError runs the
' schema-creation statements once on a missing-table error. On a NullReferenceException it reopens
' con from the last good server index. ProcessFlowTables refreshes MyParams.FlowTables from SHOW
' TABLES at most hourly unless forced. ConnectionClose marks the object closed and disposes con.
Imports System.Threading
Imports MySqlConnector


Namespace ZentaLia
Partial Class SQL
    Friend Sub New(Optional DBPath As String = "", Optional MeBase As Boolean = False, _
                   Optional UseMySql As Boolean = False, Optional NoCheckTables As Boolean = False, Optional Quite_ As Boolean = True, Optional CheckMemUsage As Boolean = False, Optional NetFlowDB As Boolean = False, Optional _IsTest As Boolean = False, Optional _WriteErrors As Boolean = True, Optional UseRADIUS As Boolean = False, Optional ByVal _Timeout As Integer = 0)
        ' Test mode leaves every other field at its default and skips New2.
        If _IsTest Then
            IsTest = True
            Return
        End If

        If NO_SQL_POOLING Or (MyParams.UseMySQLpooling = False) Then
            Pooling = ""
        End If

        Dim err As String = ""

        Quite = Quite_


        _CheckMemUsage = CheckMemUsage

        _NetFlowDB = NetFlowDB

        _UseRADIUS = UseRADIUS

        WriteErrors = _WriteErrors


        Timeout = _Timeout

        ' New2 runs after every option field is assigned, so it can read them.
        New2()
    End Sub


    Public Sub ProcessError(ex As Exception)
        Try
            If IsTest Then Return
            If _NetFlowDB = False Then
                ' The flag is cleared before the rebuild, so the CREATE_DB_Q batch runs only once
                ' while the flag stays False.
                If FirstTableNotExist Then
                    If ex.Message.StartsWith("Table") And ex.Message.Contains("doesn't exist") Then

                        FirstTableNotExist = False
                        Make_Create_DB_Array(True)

                        ' NoWriteErrorsG is forced True while the creation statements run, then
                        ' set back to its saved value.
                        Dim orig_NoWr As Boolean = NoWriteErrorsG
                        NoWriteErrorsG = True

                        For Each itm As String In CREATE_DB_Q
                            ExecuteSQL(itm, True)
                        Next
                        NoWriteErrorsG = orig_NoWr


                    ElseIf ex.Message.StartsWith("Unknown column") Then
                        MyParams.DB_UnknownColumError = True
                    End If
                End If
            End If


            ' A NullReferenceException is treated as a lost connection. A stored server index past
            ' the end of its list wraps to 0: index 3 with three entries becomes 0. A new
            ' connection is then built from the NetFlow or main settings and opened.
            If TypeOf ex Is NullReferenceException Then
                'Connection Error
                If MyParams.MySQLSrv_NetFlow_PrevGoodIPind > MyParams.MySQLSrv_NetFlow_ConnectionArray.Count - 1 Then
                    MyParams.MySQLSrv_NetFlow_PrevGoodIPind = 0
                End If
                If MyParams.MySQLSrv_PrevGoodIPind > MyParams.MySQLSrv_ConnectionArray.Count - 1 Then
                    MyParams.MySQLSrv_PrevGoodIPind = 0
                End If


                Dim StringConnection As String = "server=" & If(_NetFlowDB, MyParams.MySQLSrv_NetFlow_ConnectionArray(MyParams.MySQLSrv_NetFlow_PrevGoodIPind), MyParams.MySQLSrv_ConnectionArray(MyParams.MySQLSrv_PrevGoodIPind)) & ";DATABASE=" & If(_NetFlowDB, MyParams.MySQL_DB_Name_NetFlow, MyParams.MySQL_DB_Name) & ";user=" & If(_NetFlowDB, MyParams.MySQL_Login_NetFlow, MyParams.MySQL_Login) & ";PASSWORD=" & If(_NetFlowDB, MyParams.MySQL_Pass_NetFlow, MyParams.MySQL_Pass) & ";CharacterSet=" & DBCharset & ";Port=" & If(_NetFlowDB, MyParams.MySQL_Port_NetFlow, MyParams.MySQL_Port) & ";default command timeout=" & Timeout
                con = New MySqlConnection(StringConnection)
                con.Open()
            End If

        Catch ex2 As Exception
            ' Errors in this handler, including a failed reopen, are only logged.
            ErrorToLog(ex2, "", True, False, False)
        End Try
    End Sub

    Public Sub ProcessFlowTables(Optional IgnoreTime As Boolean = False)
        Try
            If IsNothing(con) Then Return
            If Not con.State = ConnectionState.Open Then Return


            ' A forced refresh skips both the in-progress check and the hourly limit.
            If IgnoreTime Then GoTo do1

            If NowReadFlowTables Then Return

            ' Continues only when more than 60 minutes have passed or the clock went backwards: a
            ' refresh 30 minutes ago returns here, 61 minutes ago proceeds.
            If Not ((Now - MyParams.LastRefFlowTablesTime).TotalMinutes > 60 Or (Now - MyParams.LastRefFlowTablesTime).TotalSeconds < 0) Then Return

do1:
            NowReadFlowTables = True
            Dim tbls As List(Of Object()) = ReadSQLQuery("SHOW TABLES", False)
            If Not IsNothing(tbls) Then
                ' The refresh time moves only when SHOW TABLES returned a result, so a failed read
                ' is retried on the next call.
                MyParams.LastRefFlowTablesTime = Now
                Dim _FlowTables As New List(Of String)
                Dim parameters As List(Of Object) = New List(Of Object)
                Dim bool_parameters As List(Of Boolean) = New List(Of Boolean)
                Dim CurTableNameFlow As String = "trafflow2_" & Today.ToString("yyyy-MM")
                For i = 0 To tbls.Count - 1
                    If tbls(0).ToString.Length > 0 Then
                        If tbls(i)(0).ToString.Contains("trafflow") Then
                            Try
                                ' Matching names are wrapped in backticks so callers can put them
                                ' straight into queries. The shared list is replaced only after
                                ' the loop ends.
                                _FlowTables.Add("`" & tbls(i)(0) & "`")

                            Catch ex As Exception
                                ErrorToLog(ex, "", True, False, False)
                            End Try

                        End If
                    End If
                Next
                MyParams.FlowTables.Clear()
                MyParams.FlowTables.AddRange(_FlowTables)


            Else
                ' If the read failed but the connection is still open, the list is emptied. If the
                ' connection dropped, the old list is kept.
                If (con.State = ConnectionState.Open) Then
                    MyParams.FlowTables.Clear()
                End If


            End If
            NowReadFlowTables = False


        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    Friend Sub ConnectionClose()
        Try
            ' The flag is set even when there is no connection object.
            ConnectionClosed = True
            If IsNothing(con) = False Then

                ' A failure in Close is swallowed so Dispose still runs.
                Try
                    con.Close()
                Catch ex2 As Exception
                End Try
                con.Dispose()
            End If


        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
