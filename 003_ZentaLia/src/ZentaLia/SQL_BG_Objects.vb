' Runs batches of SQL statements, either to execute them or to read their results, over a
' connection the caller supplies or over one the object opens and closes itself. The
' single-statement constructors take an existing SQL object. The list constructors instead set
' NeedToCloseConnection, so each run method first builds a fresh SQL connection and closes it
' afterwards. Callers poll ReadDone, then take the results from ReadedData, or from the typed flow
' lists in SQL_BG_FLOW.
Namespace ZentaLia
    Class SQL_BG
        ''' <summary>
        ''' Gets one entry per statement in SQL_A, in the same order, so entry i holds the result of
        ''' SQL_A(i).
        ''' </summary>
        Friend ReadedData As New List(Of Object)
        Friend SQLobj As SQL
        Friend ReadDone As Boolean
        Friend Yell As Boolean
        Friend Forced As Boolean = False
        Friend SQL_A As New List(Of String)
        Friend Name As String = ""
        Friend NoTransaction As Boolean = False
        ''' <summary>
        ''' Set only by the list constructor; it tells every run method to open its own connection
        ''' and close it when done.
        ''' </summary>
        Private NeedToCloseConnection As Boolean
        Sub New(ByVal SQLobj_ As SQL, ByVal SQL_ As String)
            Me.SQLobj = SQLobj_
            SQL_A.Add(SQL_)
        End Sub
        ''' <summary>
        ''' Opens its own connection when run, and closes it again afterwards.
        ''' </summary>
        Sub New(ByVal SQL_A_ As List(Of String))
            SQL_A.AddRange(SQL_A_)
            NeedToCloseConnection = True
        End Sub
        Friend Sub ProcessSQL()
            ' On Error Resume Next lets the loop continue past a statement that fails, so later
            ' statements still run.
            On Error Resume Next
            If NeedToCloseConnection Then
                SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            End If
            ' Nothing runs when the connection failed or is not connected, and no message is shown
            ' on this path.
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                For Each SQL_ As String In SQL_A
                    SQLobj.ExecuteSQL(SQL_)
                Next
                If NeedToCloseConnection Then
                    SQLobj.ConnectionClose()
                End If
            End If
        End Sub
        Friend Sub ReadSQL()
            On Error Resume Next
            If NeedToCloseConnection Then
                SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            End If
            SQLobj._CheckMemUsage = True
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim StartReadingSQL As Date = Now
                For Each SQL_ As String In SQL_A
                    ReadedData.Add(SQLobj.ReadSQLQuery(SQL_))
                Next
                ' ReadDone is set on the success path and the failed-connection path, so a poller
                ' waiting on it is released either way; on failure ReadedData stays empty.
                ReadDone = True
                ' A read named "SQL_Clean_NetFlow" also stamps the last flow-clean time and clears
                ' NowCleanFlow.
                If Name = "SQL_Clean_NetFlow" Then
                    MyParams.LastFlowClean = Now
                    NowCleanFlow = False
                End If
                If NeedToCloseConnection Then
                    SQLobj.ConnectionClose()
                End If
                If SQLobj.MemoryWarning Then
                    MsgBox(Strings(902), MsgBoxStyle.Information)
                End If
            Else
                ReadDone = True
                ' Yell decides whether a failed connection is reported to the user with a message
                ' box.
                If Yell Then
                    MsgBox(Strings(440), MsgBoxStyle.Exclamation)
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Same two-constructor pattern as SQL_BG, but reads only into typed flow lists: ReadSQL fills
    ''' ReadedData and ReadSQL2 fills ReadedData2.
    ''' </summary>
    Class SQL_BG_FLOW
        Public ReadedData As List(Of FlowStruct)
        Public ReadedData2 As List(Of FlowStruct2)
        Private SQLobj As SQL
        Friend ReadDone As Boolean
        Friend SQL_A As New List(Of String)
        Private NeedToCloseConnection As Boolean
        Sub New(ByVal SQLobj_ As SQL, ByVal SQL_ As String)
            Me.SQLobj = SQLobj_
            SQL_A.Add(SQL_)
        End Sub
        Sub New(ByVal SQL_A_ As List(Of String))
            SQL_A.AddRange(SQL_A_)
            NeedToCloseConnection = True
        End Sub
        Friend Sub ReadSQL()
            On Error Resume Next
            If NeedToCloseConnection Then
                SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            End If
            SQLobj._CheckMemUsage = True
            ' Unlike SQL_BG.ReadSQL, ReadDone stays False here when the connection fails, so a
            ' poller must not rely on it alone.
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                ' Only SQL_A(0) is read; any further statements given to the list constructor are
                ' not used.
                ReadedData = SQLobj.ReadSQLFlow(SQL_A(0))
                ReadDone = True
                If NeedToCloseConnection Then
                    SQLobj.ConnectionClose()
                End If
                If SQLobj.MemoryWarning Then
                    MsgBox(Strings(902), MsgBoxStyle.Information)
                End If
            End If
        End Sub
        Friend Sub ReadSQL2()
            On Error Resume Next
            If NeedToCloseConnection Then
                SQLobj = New SQL("", False, MyParams.UseMySQL, , , True, , )
            End If
            SQLobj._CheckMemUsage = True
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                ReadedData2 = SQLobj.ReadSQLFlow2(SQL_A(0))
                ReadDone = True
                If NeedToCloseConnection Then
                    SQLobj.ConnectionClose()
                End If
                If SQLobj.MemoryWarning Then
                    MsgBox(Strings(902), MsgBoxStyle.Information)
                End If
            End If
        End Sub
    End Class
End Namespace
