Imports MySqlConnector

Namespace ZentaLia
' The console's part of the database class (SQL, 003_ZentaLia/src/ZentaLia/SQL.Queries.vb): the stock
' reader and the background reader (SQL_BG) that uses the connection.
Partial Class SQL

    ''' <summary>
    ''' The window a background read (SQL_BG) works for.
    ''' </summary>
    Friend BackLink As Object = Nothing

    ''' <summary>
    ''' Reads rows of `stock` in the column order id, parent, creator, data, create_date,
    ''' linked_to, balance, base_balance, reserved. A failure gives Nothing.
    ''' </summary>
    Friend Function ReadStockQuery(SQLtext As String, Optional NoWriteErrors As Boolean = False) As List(Of Settings.Stock_DB)
        Dim Rows As New List(Of Settings.Stock_DB)
        Dim Ok As Boolean = ReadRows(SQLtext, NoWriteErrors, Sub(Rd As MySqlDataReader)
                                                                 Rows.Add(New Settings.Stock_DB(CLng(DBValue(Rd(0), 0L)), CLng(DBValue(Rd(1), 0L)), CLng(DBValue(Rd(2), 0L)), CStr(DBValue(Rd(3), "")), CLng(DBValue(Rd(4), 0L)), CStr(DBValue(Rd(5), "")), CDec(DBValue(Rd(6), 0D)), CDec(DBValue(Rd(7), 0D)), CDec(DBValue(Rd(8), 0D))))
                                                             End Sub)
        Return If(Ok, Rows, Nothing)
    End Function

End Class
End Namespace
