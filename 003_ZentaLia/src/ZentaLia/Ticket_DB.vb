Namespace ZentaLia
Partial Class Settings
    ''' <summary>
    ''' A ticket as the tickets window reads it: the values of the first 15 columns of `tickets`
    ''' (id, user_name, tickettime, tickettext, ticketstatus, tickettype, ticketcomment,
    ''' ticketmaster, ticketreaded, user_login, ticketcreator, ticketcomment2, closedate,
    ''' working_address, filename), by their index, then the free slots the window keeps its own
    ''' values in (each "" until it sets them). The indexer is Public: the window's rows read it
    ''' late-bound, which sees public members only.
    ''' </summary>
    Friend Class Ticket_DB
        Private ReadOnly Values() As Object
        Friend Sub New(Row() As Object, FreeColumns As Integer)
            ReDim Values(14 + FreeColumns)
            Array.Copy(Row, Values, Math.Min(15, Row.Length))
            For i As Integer = 15 To Values.Length - 1
                Values(i) = ""
            Next
        End Sub
        Default Public Property Item(Index As Integer) As Object
            Get
                Return Values(Index)
            End Get
            Set(value As Object)
                Values(Index) = value
            End Set
        End Property
    End Class
End Class

Partial Class SQL
    ''' <summary>
    ''' Reads rows of `tickets` as the tickets window keeps them, with NFreeColumns free slots each
    ''' when AddFreeColumn is set. A failure gives Nothing.
    ''' </summary>
    Friend Function ReadTicketsQuery(SQLtext As String) As List(Of Settings.Ticket_DB)
        Dim Rows As List(Of Object()) = ReadSQLQuery(SQLtext)
        If IsNothing(Rows) Then Return Nothing
        Return Rows.ConvertAll(Function(R) New Settings.Ticket_DB(R, If(AddFreeColumn, NFreeColumns, 0)))
    End Function
End Class
End Namespace
