' Stores the given schema version as the DB_VER entry in workparams and sets UpdatedDB after a
' successful write; any failure is logged, not raised.
Imports System.Collections.Concurrent
Imports System.Drawing
Imports EldaTor.Core_Base
Imports EldaTor.Export
Imports EldaTor.SSHclient
Imports MySqlConnector
Imports ServiceReferenceNetBill


Namespace ZentaLia
Partial Class DBExport


#Region "Open_DB"
    Friend UpdatedDB As Boolean


    Private Sub UpdDBver(DB_VER As Integer, SqlObj As SQL)
        Try
            ' On a duplicate key, MySQL overwrites the existing row's value instead of failing the
            ' insert.
            SqlObj.ExecuteSQL("INSERT INTO `workparams` (`param_name`, `param_value`) VALUES ('DB_VER', '" & DB_VER & "') ON DUPLICATE KEY UPDATE `param_name` = 'DB_VER', `param_value` = '" & DB_VER & "';", False)
            ' Skipped when ExecuteSQL throws, so the flag stays unchanged.
            UpdatedDB = True
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
