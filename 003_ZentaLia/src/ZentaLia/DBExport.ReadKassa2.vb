Namespace ZentaLia
Partial Class DBExport

    ''' <summary>
    ''' Drains the older payment queue `addcash` (the same columns as `addcash2`: client, cash,
    ''' days, activator, actcheck, uid, comment, all kept as text) that ReadKassa runs before
    ''' returning, on the same connection. Each row whose client is a number is moved into
    ''' `addcash2`, where the next ReadKassa pass credits it by the same rules; a row is deleted
    ''' from `addcash` only after its copy was written. A row whose client is no number stays.
    ''' </summary>
    Public Sub ReadKassa2(SQLobj As SQL)
        Try
            If IsNothing(SQLobj) OrElse SQLobj.isConnected = False Then Exit Sub
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `client`, `cash`, `days`, `activator`, `actcheck`, `uid`, `comment` FROM `addcash`;", True)
            If IsNothing(Rows) Then Exit Sub
            LastDBactivity = Date.Now
            For Each Row In Rows
                Dim Client As String = AddCashText(Row(0), "").Trim
                If Not IsNumeric(Client) Then Continue For
                Dim Uid As String = AddCashText(Row(5), "")
                Dim Cash As String = AddCashText(Row(1), "0").Replace(",", ".")
                Dim Days As String = AddCashText(Row(2), "0").Replace(",", ".")
                SQLobj.SQL_Status = ""
                SQLobj.ExecuteSQLparams("INSERT INTO `addcash2` (`client`,`cash`,`days`,`activator`,`actcheck`,`uid`,`comment`,`actiondate`) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7);", False,
                                        CLng(Client), Val(Cash), Val(Days), AddCashText(Row(3), ""), CInt(Val(AddCashText(Row(4), "0"))), Uid, AddCashText(Row(6), ""), Date.Now)
                If SQLobj.SQL_Status.Length > 5 Then Exit For
                SQLobj.ExecuteSQLparams("DELETE FROM `addcash` WHERE `uid` = @p0 AND `client` = @p1;", False, Uid, AddCashText(Row(0), ""))
            Next
        Catch ex As Exception
            Core_Base.ErrorToLog(ex, "", True)
        End Try
    End Sub

    ''' <summary>A column value of `addcash` as text; Def for NULL.</summary>
    Private Shared Function AddCashText(V As Object, Def As String) As String
        If IsNothing(V) OrElse IsDBNull(V) Then Return Def
        Return CStr(V)
    End Function

End Class
End Namespace
