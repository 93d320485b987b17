' Runs lists of SQL statements and queries through an SQL object and collects query results into
' lists that callers read once ReadDone is set. Each class has two constructors: one takes an
' existing SQL object whose connection it leaves open, and the other takes only the statements, so
' each run opens a fresh SQL object and closes it afterward. The SQL_BG read methods all follow
' the same order: prepare the connection, check it, run each statement in SQL_A in order, set
' ReadDone, then close and report a memory warning. Exceptions are caught and logged instead of
' being passed to the caller.
Imports System.Windows.Forms

Class SQL_BG
    ''' <summary>
    ''' Passed to the SQL object before each read. ProcessSQL does not pass it.
    ''' </summary>
    Friend BackLink As Object = Nothing
    ''' <summary>
    ''' Holds one entry per query, in SQL_A order, with whatever ReadSQLQuery returned, Nothing
    ''' included.
    ''' </summary>
    Friend ReadedData As New List(Of Object)
    Friend ReadedData_Stock As New List(Of Settings.Stock_DB)
    Friend ReadedData_Money As New List(Of Settings.Money_DB)
    Friend ReadedData_UnknownMoney As New List(Of Settings.UnknownMoney_DB)
    Friend SQLobj As SQL

    ''' <summary>
    ''' Set by every read method on success, on a failed connection or on an exception. ProcessSQL
    ''' leaves it unchanged and no method here resets it, so an object reused for a second read
    ''' reports done at once.
    ''' </summary>
    Friend ReadDone As Boolean
    ''' <summary>
    ''' When True, a failed connection in a read method shows a message. Exceptions are only logged.
    ''' </summary>
    Friend Yell As Boolean
    Friend Forced As Boolean = False
    Friend SQL_A As New List(Of String)
    ''' <summary>
    ''' Only ReadSQL checks it: the value SQL_Clean_NetFlow also records the clean-up time.
    ''' </summary>
    Friend Name As String = ""
    Friend NoTransaction As Boolean = False
    ''' <summary>
    ''' True only after the list constructor. The class then owns its connection, replacing it on
    ''' each run and closing it afterward.
    ''' </summary>
    Private NeedToCloseConnection As Boolean
    ''' <summary>
    ''' Uses a caller's SQL object, whose connection is neither replaced nor closed here. If SQLobj_
    ''' is Nothing, ProcessSQL does nothing and the read methods fall into their exception handler.
    ''' </summary>
    Public Sub New(SQLobj_ As SQL, SQL_ As String, Optional BackLink_ As Object = Nothing)
        SQLobj = SQLobj_
        SQL_A.Add(SQL_)
        BackLink = BackLink_
    End Sub

    ''' <summary>
    ''' Starts with no SQL object; each run creates one.
    ''' </summary>
    Public Sub New(SQL_A_ As List(Of String))
        SQL_A.AddRange(SQL_A_)
        NeedToCloseConnection = True
    End Sub

    ''' <summary>
    ''' After a read that threw: its own connection is closed, and ReadDone ends the wait of the
    ''' window that polls it.
    ''' </summary>
    Private Sub EndFailedRead()
        ' Only an owned connection is closed, so a caller's SQL object stays open. Errors from the
        ' close are discarded so that ReadDone is always reached.
        If NeedToCloseConnection AndAlso Not IsNothing(SQLobj) Then
            Try
                SQLobj.ConnectionClose()
            Catch ex As Exception

            End Try
        End If
        ReadDone = True
    End Sub

    ''' <summary>
    ''' Executes every statement in SQL_A in order without reading results. If one throws, the rest
    ''' are skipped, and an owned connection stays open until the next run closes it.
    ''' </summary>
    Friend Sub ProcessSQL()
        Try
            If NeedToCloseConnection Then
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                ' These are the same constructor arguments used in every other method, so all runs
                ' connect the same way.
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If
            If Not IsNothing(SQLobj) Then
                ' A failed connection is skipped silently here, unlike in the read methods, which
                ' can show a message through Yell.
                If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                    For Each SQL_ In SQL_A
                        SQLobj.ExecuteSQL(SQL_, False)
                    Next
                    If NeedToCloseConnection Then SQLobj.ConnectionClose()
                End If
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try

    End Sub
    Friend Sub ReadSQL()
        Try
            If NeedToCloseConnection Then
                'create new SQLobj
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If
            SQLobj._CheckMemUsage = True
            SQLobj.BackLink = BackLink
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim dt As DateTime = Now
                For Each SQL_ In SQL_A
                    ' Add, not AddRange: with two queries ReadedData gets two entries even if a
                    ' query returns Nothing.
                    ReadedData.Add(SQLobj.ReadSQLQuery(SQL_, False))
                Next
                ' ReadDone is set on both branches so that callers polling it can stop waiting. An
                ' exception thrown before this point sets it in the handler.
                ReadDone = True
                ' The clean-up time is recorded only after all queries returned without an
                ' exception.
                If Name = "SQL_Clean_NetFlow" Then
                    Core.MyParams.LastFlowClean = Now
                    Core.NowCleanFlow = False
                End If
                ' ReadDone is already True here, so a poller may act before the connection is
                ' closed and the warning is shown.
                If NeedToCloseConnection Then SQLobj.ConnectionClose()
                If SQLobj.MemoryWarning Then Core.GetYesOrNo(Core.Strings(902), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            Else
                ReadDone = True
                If Yell Then Core.GetYesOrNo(Core.Strings(440), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
            EndFailedRead()
        End Try
    End Sub
    Friend Sub ReadSQL_Stock()
        Try
            If NeedToCloseConnection Then
                'create new SQLobj
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If
            SQLobj._CheckMemUsage = True
            SQLobj.BackLink = BackLink
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim dt As DateTime = Now
                For Each SQL_ In SQL_A
                    Dim rd = SQLobj.ReadStockQuery(SQL_, False)
                    ' Nothing results are skipped, and rows from all queries land in one list.
                    ' Queries returning 3 and 2 rows give 5 items, with no marker of which query
                    ' each came from.
                    If Not IsNothing(rd) Then ReadedData_Stock.AddRange(rd)
                Next
                ReadDone = True
                If NeedToCloseConnection Then SQLobj.ConnectionClose()
                If SQLobj.MemoryWarning Then Core.GetYesOrNo(Core.Strings(902), "", MsgBoxStyle.Information, 3, False, DialogResult.OK)
            Else
                ReadDone = True
                If Yell Then Core.GetYesOrNo(Core.Strings(440), "", MsgBoxStyle.Information, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
            EndFailedRead()
        End Try

    End Sub
    Friend Sub ReadSQL_Money()
        Try
            If NeedToCloseConnection Then
                'create new SQLobj
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If

            ' A Nothing SQLobj throws here, and the handler then sets ReadDone.
            SQLobj.BackLink = BackLink
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim dt As DateTime = Now
                For Each SQL_ In SQL_A
                    Dim rd = SQLobj.ReadMoneyQuery(SQL_, False)
                    ' Merges rows the same way as ReadSQL_Stock.
                    If Not IsNothing(rd) Then ReadedData_Money.AddRange(rd)
                Next
                ReadDone = True
                If NeedToCloseConnection Then SQLobj.ConnectionClose()
                If SQLobj.MemoryWarning Then Core.GetYesOrNo(Core.Strings(902), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            Else
                ReadDone = True
                If Yell Then Core.GetYesOrNo(Core.Strings(440), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
            EndFailedRead()
        End Try
    End Sub

    Friend Sub ReadSQL_UnknownMoney()
        Try
            If NeedToCloseConnection Then
                'create new SQLobj
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If
            SQLobj._CheckMemUsage = True
            SQLobj.BackLink = BackLink
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                Dim dt As DateTime = Now
                For Each SQL_ In SQL_A
                    Dim rd = SQLobj.ReadUnknownMoneyQuery(SQL_, False)
                    ' Merges rows the same way as ReadSQL_Stock.
                    If Not IsNothing(rd) Then ReadedData_UnknownMoney.AddRange(rd)
                Next
                ReadDone = True
                If NeedToCloseConnection Then SQLobj.ConnectionClose()
                If SQLobj.MemoryWarning Then Core.GetYesOrNo(Core.Strings(902), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            Else
                ReadDone = True
                If Yell Then Core.GetYesOrNo(Core.Strings(440), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
            EndFailedRead()
        End Try
    End Sub

End Class

''' <summary>
''' Reads flow rows with ReadSQLFlow2 into an array. Unlike SQL_BG, it sets ReadDone once after the
''' Try, whether the read worked, failed to connect or threw.
''' </summary>
Friend Class SQL_BG_FLOW
    ''' <summary>
    ''' Stays Nothing if the connection fails, and becomes Nothing when ReadSQLFlow2 returns
    ''' Nothing, through the ?. operator.
    ''' </summary>
    Public ReadedData2 As Core.FlowStruct2()
    Private SQLobj As SQL
    Friend ReadDone As Boolean
    Friend SQL_A As New List(Of String)
    Private NeedToCloseConnection As Boolean
    Public Sub New(SQLobj_ As SQL, SQL_ As String)
        SQLobj = SQLobj_
        SQL_A.Add(SQL_)
    End Sub
    Public Sub New(SQL_A_ As List(Of String))
        SQL_A.AddRange(SQL_A_)
        NeedToCloseConnection = True
    End Sub
    Friend Sub ReadSQL2()
        Try
            If NeedToCloseConnection Then
                'create new SQLobj
                Try
                    If Not IsNothing(SQLobj) Then
                        SQLobj.ConnectionClose()
                        SQLobj = Nothing
                    End If
                Catch ex As Exception

                End Try
                SQLobj = New SQL("", False, Core.MyParams.UseMySQL, False, True, True, False, False, True, False, False)
            End If
            SQLobj._CheckMemUsage = True
            If Not SQLobj.ConnectionError And SQLobj.isConnected Then
                ' Only the first statement in SQL_A is read. An empty list makes SQL_A(0) throw;
                ' the exception is logged and ReadDone is still set.
                ReadedData2 = SQLobj.ReadSQLFlow2(SQL_A(0))?.ToArray
                If NeedToCloseConnection Then SQLobj.ConnectionClose()
                If SQLobj.MemoryWarning Then Core.GetYesOrNo(Core.Strings(902), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, False)
        End Try
        ReadDone = True
    End Sub
End Class
