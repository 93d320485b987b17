' Schema and data migration steps for the application database, run through an SQL connection
' object supplied by the caller. Each UpdateFrom method checks the connection first (UpdateFrom146
' does so only on MySQL) and, when it is down, changes nothing and queues an alert on the parent's
' command stack. Statements are varied by MyParams.UseMySQL, most often to decide whether TEXT
' columns get a (255) length. UpdateFrom144 also rewrites stored user references from login text
' to each user's ShortGUID, and UpdTickets and UpdTickets2 turn ticket creator and master text
' into numeric GUIDs before retyping those columns. Every method catches and logs its own
' exceptions, so an exception ends only the rest of that method and never reaches the caller.
Imports ZentaLia.Settings.ConnectedTerminalInfo

Namespace ZentaLia
Partial Friend Class UpdateDBWorker
    ''' <summary>
    ''' Adds new ticket and stat columns, creates the groups table with its free-IP columns, and
    ''' normalises decimal separators in moneys.
    ''' </summary>
    Private Sub UpdateFrom152(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                ' With no connection the alert text is string 664 joined to the connection's
                ' status text by a new line, so the user sees why nothing was migrated.
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                ' On MySQL the column is plain TEXT; otherwise the suffix gives TEXT(255), e.g.
                ' ALTER TABLE tickets ADD `ticketcomment2` TEXT(255).
                SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `ticketcomment2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `closedate` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `isarchived` INT", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_guid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `todaytraffic` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `monthtraffic` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `daystopay` INT", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `paysize` FLOAT", False)
                ' The groups table is created with only its name and GUID columns; the two free-IP
                ' columns are added by the ALTERs that follow.
                SQLobj.ExecuteSQL("CREATE TABLE groups (`group_name` TEXT" & If(MyParams.UseMySQL, "", "(255)") & ", `group_guid` TEXT" & If(MyParams.UseMySQL, "", "(255)") & ")", False)
                SQLobj.ExecuteSQL("ALTER TABLE groups ADD `first_free_ip` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE groups ADD `first_free_ip2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                ' Replaces every comma in actball with a dot, e.g. a stored '12,50' becomes
                ' '12.50'.
                SQLobj.ExecuteSQL("UPDATE moneys SET moneys.actball = REPLACE(moneys.actball,',','.');", False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the cashier column to allstat, a guid column to actions and the isarchived flag to
    ''' stat; UpdateFrom152 issues the same isarchived ADD again.
    ''' </summary>
    Private Sub UpdateFrom151(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("ALTER TABLE allstat ADD `cashier` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE actions ADD `guid` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD `isarchived` INT", False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub UpdateFrom150(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                ' Adds the ticketcreator text column that UpdTickets later converts to a cashier
                ' GUID.
                SQLobj.ExecuteSQL("ALTER TABLE tickets ADD `ticketcreator` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD `first_free_ip` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
                SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD `first_free_ip2` TEXT" & If(MyParams.UseMySQL, "", "(255)"), False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Creates the tickets table and an index on the user name; ticketguid is VARCHAR(50) NOT NULL
    ''' UNIQUE, so each ticket GUID can be stored only once.
    ''' </summary>
    Private Sub UpdateFrom148(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                SQLobj.ExecuteSQL("CREATE TABLE tickets (`user_name` TEXT(255), `tickettime` datetime, `tickettext` TEXT" & If(MyParams.UseMySQL, "", "(255)") & " , `ticketstatus` TEXT(255), `tickettype` TEXT(255), `ticketcomment` TEXT(255), `ticketmaster` TEXT(255), `ticketguid` VARCHAR(50) NOT NULL UNIQUE, `ticketreaded` TEXT(255), `ticketn` INT, `user_login` TEXT(255));", False)
                ' The index covers only a 20-character prefix of user_name, which MySQL requires
                ' when indexing a TEXT column.
                SQLobj.ExecuteSQL("CREATE INDEX ind ON tickets (user_name(20));", False)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only on MySQL; on other engines the method does nothing, not even the connection check
    ''' or alert.
    ''' </summary>
    Private Sub UpdateFrom146(SQLobj As SQL)
        Try
            If MyParams.UseMySQL Then
                If Not SQLobj.isConnected Then
                    Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                    If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
                Else
                    ' Retypes both traffic counters to DECIMAL(20), twenty digits with no
                    ' fractional part, keeping the column names unchanged.
                    SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE in_traf in_traf DECIMAL(20)", False)
                    SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE out_traf out_traf DECIMAL(20)", False)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub UpdateFrom145(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                If MyParams.UseMySQL Then
                    ' The '[MainLoad]' marker is rewritten to '0' first, so user_name holds only
                    ' numeric text when the column is retyped to BIGINT.
                    SQLobj.ExecuteSQL("UPDATE trafstat SET user_name='0' WHERE user_name='[MainLoad]'", False)
                    WinDoEvents()
                    SQLobj.ExecuteSQL("ALTER TABLE trafstat CHANGE user_name user_name BIGINT", False)
                    WinDoEvents()
                Else
                    SQLobj.ExecuteSQL("UPDATE trafstat SET user_name='0' WHERE user_name='[MainLoad]'", False)
                    WinDoEvents()
                    ' The non-MySQL engine uses ALTER COLUMN and FLOAT where MySQL uses CHANGE and
                    ' BIGINT; the marker rewrite is the same in both branches.
                    SQLobj.ExecuteSQL("ALTER TABLE trafstat ALTER COLUMN user_name FLOAT", False)
                    WinDoEvents()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    Private Sub UpdateFrom144(SQLobj As SQL)
        Try
            If Not SQLobj.isConnected Then
                Dim cmd As New ActionCommand(Strings(664) & NewLineConst & SQLobj.SQL_Status, ActionCommand.ActionTypeInfo.Alert, -1L)
                If Not IsNothing(cmd) Then Parent.CMD_Stack.Add(cmd)
            Else
                ' On the non-MySQL engine each column is dropped and then added again, so it
                ' returns empty as TEXT(255); on MySQL only the ADD is issued.
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN stopdate", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD stopdate TEXT(255)", False)
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN contract", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD contract TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN shortguid", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD shortguid TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN client_name2", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD client_name2 TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE stat DROP COLUMN tarif_guid", False)
                SQLobj.ExecuteSQL("ALTER TABLE stat ADD tarif_guid TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN tarif_guid", False)
                SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD tarif_guid TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN user_pay", False)
                SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD user_pay TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE tarifs DROP COLUMN port_pay", False)
                SQLobj.ExecuteSQL("ALTER TABLE tarifs ADD port_pay TEXT(255)", False)
                WinDoEvents()
                ' The moneys rows are read before actball and client_login are dropped and
                ' re-added, so the loop below works from a snapshot taken before those columns are
                ' reset.
                Dim moneysTEMP As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM moneys", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE moneys DROP COLUMN actball", False)
                SQLobj.ExecuteSQL("ALTER TABLE moneys ADD actball TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE moneys DROP COLUMN client_login", False)
                SQLobj.ExecuteSQL("ALTER TABLE moneys ADD client_login TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE moneyofday DROP COLUMN client_login", False)
                SQLobj.ExecuteSQL("ALTER TABLE moneyofday ADD client_login TEXT(255)", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE cards DROP COLUMN cardpar2", False)
                SQLobj.ExecuteSQL("ALTER TABLE cards ADD cardpar2 TEXT(255)", False)
                WinDoEvents()
                ' onoffline and trafstat are dropped and recreated with a numeric user_name
                ' (BIGINT on MySQL, FLOAT elsewhere) to hold ShortGUIDs; their rows are refilled
                ' from TrafStat.mdb below, not from this database.
                SQLobj.ExecuteSQL("DROP TABLE onoffline;", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("CREATE TABLE onoffline (`user_name` " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", `actiontime` DATETIME, `value1` INT, `user_login` TEXT);", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("DROP TABLE trafstat;", False)
                WinDoEvents()
                SQLobj.ExecuteSQL("CREATE TABLE trafstat (user_name " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", in_traf " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", out_traf " & If(MyParams.UseMySQL, "BIGINT", "FLOAT") & ", traftime DATETIME, user_login TEXT);", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE addcash DROP COLUMN comment", False)
                SQLobj.ExecuteSQL("ALTER TABLE addcash ADD comment TEXT", False)
                WinDoEvents()
                If Not MyParams.UseMySQL Then SQLobj.ExecuteSQL("ALTER TABLE addcash DROP COLUMN actiondate", False)
                SQLobj.ExecuteSQL("ALTER TABLE addcash ADD actiondate DATETIME", False)
                WinDoEvents()
                ' The two engines differ here only by the ASC keyword in the index definition.
                If MyParams.UseMySQL Then
                    SQLobj.ExecuteSQL("CREATE INDEX ind8 ON onoffline (user_name);", False)
                    SQLobj.ExecuteSQL("CREATE INDEX ind9 ON trafstat (user_name);", False)
                Else
                    SQLobj.ExecuteSQL("CREATE INDEX ind8 ON onoffline (user_name ASC);", False)
                    SQLobj.ExecuteSQL("CREATE INDEX ind9 ON trafstat (user_name ASC);", False)
                End If
                Dim moneysofdayTEMP As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT * FROM moneyofday", False)
                ' A second connection opens TrafStat.mdb under ConfPath; the onoffline and
                ' trafstat history that is re-inserted comes from this file.
                Dim _sql As New SQL(PreparePath(ConfPath & "\TrafStat.mdb"), False, False, False, True, False, False, False, True, False, 0)
                Dim onoffLineTEMP As List(Of Object()) = _sql.ReadSQLQuery("SELECT * FROM onoffline", False)
                Dim trafstatTEMP As List(Of Object()) = _sql.ReadSQLQuery("SELECT * FROM trafstat", False)
                ' A Nothing result from any of the four reads is replaced by an empty list, so its
                ' loop runs zero times instead of throwing.
                If IsNothing(moneysTEMP) Then moneysTEMP = New List(Of Object())
                If IsNothing(moneysofdayTEMP) Then moneysofdayTEMP = New List(Of Object())
                If IsNothing(onoffLineTEMP) Then onoffLineTEMP = New List(Of Object())
                If IsNothing(trafstatTEMP) Then trafstatTEMP = New List(Of Object())

                ' Column 0 of each row is the stored user reference passed to FindUSRindex2; rows
                ' whose user is not found are left as they are.
                For i As Integer = 0 To moneysTEMP.Count - 1 Step 1
                    ' i Mod 10 = 0 calls WinDoEvents on rows 0, 10, 20 and so on, once per ten
                    ' rows processed.
                    If i Mod 10 = 0 Then WinDoEvents()
                    Dim usr As User = FindUSRindex2(moneysTEMP(i)(0), Nothing, False)
                    If Not IsNothing(usr) Then
                        Dim DT As String = ""
                        ' A DateTime value is formatted as yyyy-MM-dd HH:mm:ss to match moneytime;
                        ' a value that is not a date is replaced by the current time in the WHERE
                        ' clause.
                        If IsDate(moneysTEMP(i)(1)) Then
                            DT = CDate(moneysTEMP(i)(1)).ToString("yyyy-MM-dd HH:mm:ss")
                        Else
                            DT = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Rows are matched by login and timestamp; user_name then receives the
                        ' ShortGUID and client_login the login, with EscapeString applied only to
                        ' the login text.
                        SQLobj.ExecuteSQL("UPDATE moneys SET user_name='" & usr.Autorize.ShortGUID & "', client_login = '" & EscapeString(usr.Autorize.Login) & "' WHERE user_name='" & EscapeString(usr.Autorize.Login) & "' and moneytime='" & DT & "'", False)
                    End If
                Next i

                For i As Integer = 0 To moneysofdayTEMP.Count - 1 Step 1
                    If i Mod 10 = 0 Then WinDoEvents()
                    Dim usr As User = FindUSRindex2(moneysofdayTEMP(i)(0), Nothing, False)
                    If Not IsNothing(usr) Then
                        Dim DT As String = ""
                        If IsDate(moneysofdayTEMP(i)(1)) Then
                            DT = CDate(moneysofdayTEMP(i)(1)).ToString("yyyy-MM-dd HH:mm:ss")
                        Else
                            DT = Now.ToString("yyyy-MM-dd HH:mm:ss")
                        End If
                        ' Same conversion as the moneys pass, but the timestamp is compared
                        ' against the day column instead of moneytime.
                        SQLobj.ExecuteSQL("UPDATE moneyofday SET user_name='" & usr.Autorize.ShortGUID & "', client_login = '" & EscapeString(usr.Autorize.Login) & "' WHERE user_name='" & EscapeString(usr.Autorize.Login) & "' and day='" & DT & "'", False)
                    End If
                Next i

                For i As Integer = 0 To onoffLineTEMP.Count - 1 Step 1
                    If i Mod 10 = 0 Then WinDoEvents()
                    Dim usr As User = FindUSRindex2(onoffLineTEMP(i)(0), Nothing, False)
                    If Not IsNothing(usr) Then
                        ' The ShortGUID is written unquoted into the numeric user_name column;
                        ' CDate is applied without an IsDate check, so a time that cannot be
                        ' converted throws and the Catch skips all remaining rows and the trafstat
                        ' pass.
                        SQLobj.ExecuteSQL("INSERT onoffline VALUES (" & usr.Autorize.ShortGUID & ", '" & CDate(onoffLineTEMP(i)(1)).ToString("yyyy-MM-dd HH:mm:ss") & "','" & CStr(onoffLineTEMP(i)(2)) & "','" & EscapeString(usr.Autorize.Login) & "' );", False)
                    End If
                Next i

                For i As Integer = 0 To trafstatTEMP.Count - 1 Step 1
                    If i Mod 10 = 0 Then WinDoEvents()
                    Dim usr As User = FindUSRindex2(trafstatTEMP(i)(0), Nothing, False)
                    If Not IsNothing(usr) Then
                        ' Traffic values from columns 1 and 2 are concatenated unquoted as their
                        ' CStr text, followed by the formatted time from column 3 and the escaped
                        ' login, matching the five columns of the recreated trafstat.
                        SQLobj.ExecuteSQL("INSERT trafstat VALUES (" & usr.Autorize.ShortGUID & "," & CStr(trafstatTEMP(i)(1)) & "," & CStr(trafstatTEMP(i)(2)) & ", '" & CDate(trafstatTEMP(i)(3)).ToString("yyyy-MM-dd HH:mm:ss") & "','" & EscapeString(usr.Autorize.Login) & "' );", False)
                    End If
                Next i
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces each non-empty ticketmaster text with the matching master's GUID, or 0 when
    ''' FindMasterIndex2 returns Nothing, and then retypes the column as a non-null bigint.
    ''' </summary>
    Friend Sub UpdTickets2(ByVal SQLobj As SQL)
        Try
            ' Only rows with text in ticketmaster are resolved here; NULL and empty values are
            ' handled after the loop. A Nothing result makes the For Each throw, and the Catch
            ' then skips the retype.
            Dim ticketstemp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `id`, `ticketmaster` FROM `tickets` WHERE LENGTH(`ticketmaster`) > 0;", False)
            For Each row As Object() In ticketstemp
                Dim _muser As Settings.MasterInfo = FindMasterIndex2(row(1))
                If Not IsNothing(_muser) Then
                    SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = " & _muser.GUID & " WHERE `id` = " & row(0) & ";", False)
                Else
                    SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = 0 WHERE `id` = " & row(0) & ";", False)
                End If
            Next
            ' Empty and NULL values are set to 0 before the MODIFY, because the new bigint NOT NULL
            ' column accepts no empty text.
            SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketmaster` = 0 WHERE `ticketmaster` IS NULL OR LENGTH(`ticketmaster`) = 0;", False)
            ' MODIFY COLUMN with AFTER is MySQL syntax; besides changing the type it moves
            ' ticketmaster to follow ticketcomment.
            SQLobj.ExecuteSQL("ALTER TABLE `tickets` MODIFY COLUMN `ticketmaster` bigint(18) NOT NULL DEFAULT 0 AFTER `ticketcomment`;", False)
        Catch ex As Exception
            ' Unlike the UpdateFrom methods, errors here are logged with the second flag set to
            ' True.
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves each ticketcreator value to a cashier GUID, trying login first, then name, then,
    ''' when the text is numeric, the GUID; e.g. '42' that matches no login or name is looked up as
    ''' GUID 42, and an unresolved value becomes 0.
    ''' </summary>
    Friend Sub UpdTickets(ByVal SQLobj As SQL)
        Try
            ' Unlike UpdateFrom144, a Nothing result is not replaced with an empty list, so
            ' reading Count throws and the Catch logs it without retyping the column.
            Dim ticketstemp As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `ticketcreator`, `id` FROM `tickets`;", False)
            For i As Integer = 0 To ticketstemp.Count - 1 Step 1
                Dim _cashier As Settings.CashierInfo = FindCashierIndexFromLogin(ticketstemp(i)(0))
                If IsNothing(_cashier) Then
                    _cashier = FindCashierIndexFromName(ticketstemp(i)(0))
                    If IsNothing(_cashier) Then
                        If IsNumeric(ticketstemp(i)(0)) Then
                            _cashier = FindCashierIndexFromGUID(CLng(ticketstemp(i)(0)))
                        End If
                    End If
                End If
                ' Every row is written, including unresolved ones, so after the loop each
                ' ticketcreator holds a number.
                SQLobj.ExecuteSQL("UPDATE `tickets` SET `ticketcreator` = " & If(IsNothing(_cashier), "0", _cashier.GUID) & " WHERE `id` = " & ticketstemp(i)(1), False)
            Next i
            ' The column becomes UNSIGNED NOT NULL with no default, which needs every existing
            ' value to be a non-negative number; the loop above writes a GUID or 0 into each row
            ' first.
            SQLobj.ExecuteSQL("ALTER TABLE `tickets` MODIFY COLUMN `ticketcreator` bigint(18) UNSIGNED NOT NULL AFTER `user_login`;", False)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

End Class
End Namespace
