' The database schema the program ships (its `sql` folder), which the server and the remote
' console (006_MellaRio links this file) create when a table is missing (SQL.ProcessError).
Partial Module Core

    ''' <summary>
    ''' Fills CREATE_DB_Q with the statements of the schema files shipped in the program's `sql`
    ''' folder (base_tables.sql, then tables_from_code.sql): one statement per item, comments
    ''' left out. The files are read once; Reload reads them again.
    ''' </summary>
    Friend Sub Make_Create_DB_Array(Optional Reload As Boolean = False)
        Try
            If Not Reload AndAlso Not IsNothing(CREATE_DB_Q) AndAlso CREATE_DB_Q.Length > 0 Then Return
            Dim Q As New List(Of String)
            For Each FileName As String In {"base_tables.sql", "tables_from_code.sql"}
                Dim FilePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", FileName)
                If Not IO.File.Exists(FilePath) Then
                    WriteToLog("Schema file not found: " & FilePath)
                    Continue For
                End If
                Dim Statement As New Text.StringBuilder
                For Each Line As String In IO.File.ReadAllLines(FilePath, Text.Encoding.UTF8)
                    If Line.TrimStart.StartsWith("--") Or Line.Trim.Length = 0 Then Continue For
                    Statement.AppendLine(Line)
                    If Line.TrimEnd.EndsWith(";") Then
                        Q.Add(Statement.ToString.Trim)
                        Statement.Clear()
                    End If
                Next
            Next
            CREATE_DB_Q = Q.ToArray
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Module
