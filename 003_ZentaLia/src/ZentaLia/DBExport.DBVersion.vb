' Stores the integer version as DB_VER in the workparams table, inserting the row or overwriting
' an existing one, then sets UpdatedDB.
Imports ZentaLia.Core_Base

Namespace ZentaLia
Partial Friend Class DBExport

    Private Sub UpdDBver(DB_VER As Integer, SqlObj As SQL)
        Try
            SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & CStr(DB_VER) & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & CStr(DB_VER) & "';", False)
            UpdatedDB = True
        Catch ex As Exception
            ' A failed statement is logged rather than rethrown, so UpdatedDB keeps its previous
            ' value.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
End Class
End Namespace
