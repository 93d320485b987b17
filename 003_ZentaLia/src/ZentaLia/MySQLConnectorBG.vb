' Keeps the flags for a database connection, and Go builds an SQL object with them into Ret. A
' failure is logged, and Ret keeps its earlier value.
Namespace ZentaLia
Class MySQLConnectorBG
    Friend IsNetFlowDB As Boolean
    Friend WriteErrors As Boolean = False
    Friend Ret As SQL
    Public Sub New(IsNetFlowDB_ As Boolean, WriteErrors_ As Boolean)
        IsNetFlowDB = IsNetFlowDB_
        WriteErrors = WriteErrors_
    End Sub
    Friend Sub Go()
        Try
            Ret = New SQL("", False, True, False, True, False, IsNetFlowDB, False, WriteErrors, False, 0)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub
End Class
End Namespace
