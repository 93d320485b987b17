Imports MySqlConnector


Namespace ZentaLia
Partial Class SQL

    ''' <summary>
    ''' Set by a read when, with _CheckMemUsage, the free physical memory fell to 512 MB or below;
    ''' the read then stops and returns the rows it already has.
    ''' </summary>
    Friend MemoryWarning As Boolean = False

    ''' <summary>
    ''' Opens the connection: the main database, the NetFlow one (_NetFlowDB) or the RADIUS one
    ''' (_UseRADIUS). The servers of the list are tried from the last good one on; the first that
    ''' opens becomes the last good one. When none opens, ConnectionError is set and SQL_Status
    ''' holds the last error.
    ''' </summary>
    Friend Sub New2()
        Dim Servers As List(Of String)
        Dim StartInd As Integer
        Dim DB_Name As String, Login As String, Pass As String, Port As Integer
        If _NetFlowDB Then
            Servers = MyParams.MySQLSrv_NetFlow_ConnectionArray
            StartInd = MyParams.MySQLSrv_NetFlow_PrevGoodIPind
            DB_Name = MyParams.MySQL_DB_Name_NetFlow
            Login = MyParams.MySQL_Login_NetFlow
            Pass = MyParams.MySQL_Pass_NetFlow
            Port = MyParams.MySQL_Port_NetFlow
        ElseIf _UseRADIUS Then
            Servers = MyParams.MySQLSrv_RADIUS_ConnectionArray
            StartInd = MyParams.MySQLSrv_RADIUS_PrevGoodIPind
            DB_Name = MyParams.MySQL_DB_Name_RADIUS
            Login = MyParams.MySQL_Login_RADIUS
            Pass = MyParams.MySQL_Pass_RADIUS
            Port = MyParams.MySQL_Port_RADIUS
        Else
            Servers = MyParams.MySQLSrv_ConnectionArray
            StartInd = MyParams.MySQLSrv_PrevGoodIPind
            DB_Name = MyParams.MySQL_DB_Name
            Login = MyParams.MySQL_Login
            Pass = MyParams.MySQL_Pass
            Port = MyParams.MySQL_Port
        End If

        ConnectionError = True
        If IsNothing(Servers) OrElse Servers.Count = 0 Then
            SQL_Status = "Bad SQL connection!"
            Return
        End If
        If StartInd < 0 Or StartInd > Servers.Count - 1 Then StartInd = 0

        For n As Integer = 0 To Servers.Count - 1
            Dim Ind As Integer = (StartInd + n) Mod Servers.Count
            Try
                StringConnectToBDMySQL = "server=" & Servers(Ind).Trim & ";DATABASE=" & DB_Name & ";user=" & Login & ";PASSWORD=" & Pass & ";CharacterSet=" & DBCharset & ";Port=" & Port & ";default command timeout=" & Timeout & ";" & Pooling
                con = New MySqlConnection(StringConnectToBDMySQL)
                con.Open()

                If _NetFlowDB Then
                    MyParams.MySQLSrv_NetFlow_PrevGoodIPind = Ind
                ElseIf _UseRADIUS Then
                    MyParams.MySQLSrv_RADIUS_PrevGoodIPind = Ind
                Else
                    MyParams.MySQLSrv_PrevGoodIPind = Ind
                End If
                ConnectionError = False
                ConnectionClosed = False
                SQL_Status = "ОК"
                Return
            Catch ex As Exception
                SQL_Status = ex.Message
            End Try
        Next
        If WriteErrors And Not Quite Then WriteToLog(SQL_Status)
    End Sub

    ''' <summary>
    ''' Opens the connection again when it is missing or closed. Returns False when it is not open
    ''' afterwards.
    ''' </summary>
    Private Function CheckConnection() As Boolean
        Try
            If IsNothing(con) OrElse con.State = ConnectionState.Closed Then New2()
            If IsNothing(con) OrElse con.State <> ConnectionState.Open Then
                SQL_Status = "Bad SQL connection!"
                Return False
            End If
            Return True
        Catch ex As Exception
            SQL_Status = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the error of a statement to the log unless errors are off for this call, for the
    ''' whole program (NoWriteErrorsG) or for this connection (WriteErrors).
    ''' </summary>
    Private Sub SQLerror(ex As Exception, SQLtext As String, NoWriteErrors As Boolean)
        SQL_Status = ex.Message
        If Not NoWriteErrors And Not NoWriteErrorsG And WriteErrors Then
            ErrorToLog(ex, SQLtext, True, False, False)
        End If
        ProcessError(ex)
    End Sub

    ''' <summary>
    ''' Runs a statement that returns no rows. Never throws. The outcome is left in SQL_Status (ОК,
    ''' Bad SQL connection! or the error text) and in LastInsertID, which stays -1 when no id was
    ''' read.
    ''' </summary>
    Friend Sub ExecuteSQL(SQLtext As String, Optional NoWriteErrors As Boolean = False)
        LastInsertID = -1
        If Not CheckConnection() Then Return
        Try
            Using command As New MySqlCommand(SQLtext, con)
                If Timeout > 0 Then command.CommandTimeout = Timeout
                command.ExecuteNonQuery()
                LastInsertID = command.LastInsertedId
            End Using
            SQL_Status = "ОК"
        Catch ex As Exception
            SQLerror(ex, SQLtext, NoWriteErrors)
        End Try
    End Sub

    ''' <summary>
    ''' ExecuteSQL for a statement whose values are given apart: @p0, @p1, … in the text stand for
    ''' Values(0), Values(1), ….
    ''' </summary>
    Friend Sub ExecuteSQLparams(SQLtext As String, NoWriteErrors As Boolean, ParamArray Values() As Object)
        LastInsertID = -1
        If Not CheckConnection() Then Return
        Try
            Using command As New MySqlCommand(SQLtext, con)
                If Timeout > 0 Then command.CommandTimeout = Timeout
                For i As Integer = 0 To Values.Length - 1
                    command.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                command.ExecuteNonQuery()
                LastInsertID = command.LastInsertedId
            End Using
            SQL_Status = "ОК"
        Catch ex As Exception
            SQLerror(ex, SQLtext, NoWriteErrors)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a statement and returns its rows, each as the array of its column values (DBNull where
    ''' a value is NULL). A statement without rows gives an empty list; a failure gives Nothing.
    ''' </summary>
    Friend Function ReadSQLQuery(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of Object())
        Return ReadSQLQueryParams(SQLtext, NoWriteErrors)
    End Function

    ''' <summary>
    ''' ReadSQLQuery for a statement whose values are given apart: @p0, @p1, … in the text stand for
    ''' Values(0), Values(1), ….
    ''' </summary>
    Friend Function ReadSQLQueryParams(SQLtext As String, NoWriteErrors As Boolean, ParamArray Values() As Object) As List(Of Object())
        Dim Rows As New List(Of Object())
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader)
                                                                 Dim Vals(Rd.FieldCount - 1) As Object
                                                                 Rd.GetValues(Vals)
                                                                 Rows.Add(Vals)
                                                             End Sub, Values)
        Return If(Ok, Rows, Nothing)
    End Function

    ''' <summary>
    ''' Reads rows of `moneys` in the column order user_name, moneytime (milliseconds since
    ''' 1970), actionid, actionsubid, actball, uid, actionsubsubid. A failure gives Nothing.
    ''' </summary>
    Friend Function ReadMoneyQuery(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of Settings.Money_DB)
        Dim Rows As New List(Of Settings.Money_DB)
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader)
                                                                 Rows.Add(New Settings.Money_DB(DBValue(Rd(0), 0L), DateFromUNIXtime2(DBValue(Rd(1), 0L)), DBValue(Rd(2), 0L), CStr(DBValue(Rd(3), "")), CSng(Val(CStr(DBValue(Rd(4), "0")).Replace(",", "."))), DBValue(Rd(5), 0L), CStr(DBValue(Rd(6), ""))))
                                                             End Sub)
        Return If(Ok, Rows, Nothing)
    End Function

    ''' <summary>
    ''' Reads rows of `unknown_payments` in the column order id, moneytime (UNIX seconds, as its
    ''' writers put it), cash, pay_type, comment. A failure gives Nothing.
    ''' </summary>
    Friend Function ReadUnknownMoneyQuery(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of Settings.UnknownMoney_DB)
        Dim Rows As New List(Of Settings.UnknownMoney_DB)
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader)
                                                                 Rows.Add(New Settings.UnknownMoney_DB(CLng(DBValue(Rd(0), 0L)), DateFromUNIXtime(CLng(DBValue(Rd(1), 0L))), CDec(DBValue(Rd(2), 0D)), CInt(DBValue(Rd(3), 0)), CStr(DBValue(Rd(4), ""))))
                                                             End Sub)
        Return If(Ok, Rows, Nothing)
    End Function

    ''' <summary>
    ''' Reads flow rows (the columns of a trafflow2_ table in their order). A failure gives
    ''' Nothing.
    ''' </summary>
    Friend Function ReadSQLFlow(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of FlowStruct)
        Dim Rows As New List(Of FlowStruct)
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader) Rows.Add(FillFlow(New FlowStruct, Rd)))
        Return If(Ok, Rows, Nothing)
    End Function

    Friend Function ReadSQLFlow2(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of FlowStruct2)
        Dim Rows As New List(Of FlowStruct2)
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader) Rows.Add(FillFlow(New FlowStruct2, Rd)))
        Return If(Ok, Rows, Nothing)
    End Function

    Private Shared Function FillFlow(Of T As FlowStruct)(F As T, Rd As MySqlDataReader) As T
        F.UsrGuid = CInt(DBValue(Rd(0), 0))
        F.ActionDate = CLng(DBValue(Rd(1), 0L))
        F.IP = CInt(DBValue(Rd(2), 0))
        F.Port = CShort(DBValue(Rd(3), 0S))
        F.ProtoAndDirection = CByte(DBValue(Rd(4), 0))
        F.TrafSize = CLng(DBValue(Rd(5), 0L))
        If Rd.FieldCount > 6 Then F.AccIndex = CInt(DBValue(Rd(6), 0))
        If Rd.FieldCount > 7 Then F.Host = CStr(DBValue(Rd(7), ""))
        Return F
    End Function

    Private Shared Function DBValue(V As Object, Def As Object) As Object
        If IsNothing(V) OrElse IsDBNull(V) Then Return Def
        Return V
    End Function

    ''' <summary>
    ''' Runs a query (with the values of its @p0, @p1, … when given) and hands each row to
    ''' AddRow. With _CheckMemUsage the free physical memory is checked every 10000 rows
    ''' (MemoryWarning). Returns False when the query failed.
    ''' </summary>
    Private Function ReadRows(SQLtext As String, NoWriteErrors As Boolean, AddRow As Action(Of MySqlDataReader), Optional Values() As Object = Nothing) As Boolean
        If Not CheckConnection() Then Return False
        Try
            Using command As New MySqlCommand(SQLtext, con)
                If Timeout > 0 Then command.CommandTimeout = Timeout
                If Not IsNothing(Values) Then
                    For i As Integer = 0 To Values.Length - 1
                        command.Parameters.AddWithValue("@p" & i, Values(i))
                    Next
                End If
                Using Rd As MySqlDataReader = command.ExecuteReader()
                    Dim n As Integer = 0
                    While Rd.Read()
                        AddRow(Rd)
                        n += 1
                        If _CheckMemUsage AndAlso n Mod 10000 = 0 Then
                            Dim FreeMem As Single = If(IsWin, Core_Win.GetWinFreeMem(), Core_Unix.GetUnixFreeMem())
                            If FreeMem <= 512 And FreeMem > 1 Then
                                MemoryWarning = True
                                Exit While
                            End If
                        End If
                    End While
                End Using
            End Using
            SQL_Status = "ОК"
            Return True
        Catch ex As Exception
            SQLerror(ex, SQLtext, NoWriteErrors)
            Return False
        End Try
    End Function

End Class
End Namespace
