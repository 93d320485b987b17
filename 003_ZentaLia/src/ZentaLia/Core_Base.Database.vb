Imports System.Threading

Partial Module Core

#Region "Database: flags and state"
    ''' <summary>Clients are kept in the database (users_list) besides the XML file: the saves write them there, and the read takes them from there when the file holds none (NO_XML_TO_DB turns that off).</summary>
    Friend XML_TO_DB As Boolean = True
    ''' <summary>Clients are never read from the database, only from the XML file.</summary>
    Friend NO_XML_TO_DB As Boolean
    ''' <summary>Balances are not synchronised with the database.</summary>
    Friend NO_SYNC_BALLANCE As Boolean
    ''' <summary>MySQL connection pooling is off whatever the setting says.</summary>
    Friend NO_SQL_POOLING As Boolean
    ''' <summary>The second database pass of the background loop is off.</summary>
    Friend NO_DB2 As Boolean
    ''' <summary>The console wizard of the first start has finished.</summary>
    Friend FirstStartEnded As Boolean
    ''' <summary>On this run every client is written to the database in full on each save.</summary>
    Friend OnThisRunFullWriteToDB As Boolean
    ''' <summary>The next save writes every client to the database in full.</summary>
    Friend FullWriteDBusers As Boolean
    Friend SlowScriptMode As Boolean
    ''' <summary>Time of the last forced backup of the clients; Date.MinValue when none.</summary>
    Friend ForcedUsersBackUpDate As Date = Date.MinValue
    ''' <summary>The custom fields' columns must be checked against the database.</summary>
    Friend NeedCheckFields As Boolean
    ''' <summary>The database settings changed: the wait for a connection starts again at once.</summary>
    Friend ReCheckDBconnection As Boolean
    ''' <summary>The schema version the shipped tables and the upgrade steps end at.</summary>
    Friend Const DB_LATEST_VER As Integer = 300

    Friend SVC_Connector_Thread As Thread
    Friend SVC_Connector_Thread2 As Thread
    Friend RADIUS_Thread As Thread
    Friend RADIUS_BG As RADIUS_BG_Class
#End Region

#Region "Database: schema"
    ''' <summary>The CREATE TABLE statement of one table from CREATE_DB_Q; "" when it has none.</summary>
    Private Function TableCreateQuery(TableName As String) As String
        Make_Create_DB_Array()
        If IsNothing(CREATE_DB_Q) Then Return ""
        For Each Q As String In CREATE_DB_Q
            If Q.StartsWith("CREATE TABLE IF NOT EXISTS `" & TableName & "`") Then Return Q
        Next
        Return ""
    End Function

    Friend Function UsersTableCreateQuery() As String
        Return TableCreateQuery("users_list")
    End Function

    Friend Function StatTableCreateQuery() As String
        Return TableCreateQuery("stat")
    End Function

    Friend Function MoneyTableCreateQuery() As String
        Return TableCreateQuery("moneys")
    End Function
#End Region

#Region "Database: tariffs, groups, balances"
    ''' <summary>
    ''' Writes the tariffs to the database (`tarifs`) through the web writer's export.
    ''' </summary>
    Friend Sub UpdTarifsInDB2()
        Try
            If IsNothing(NW) Then NW = New NewWeb()
            Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If SQLobj.isConnected Then NW.ExportTarifs2(SQLobj, True)
            SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the groups to the database (`groups`) through the web writer's export.
    ''' </summary>
    Friend Sub UpdGroupsInDB2()
        Try
            If IsNothing(NW) Then NW = New NewWeb()
            Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If SQLobj.isConnected Then NW.ExportGroups2(SQLobj)
            SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The client's balance as the database keeps it: rounded to 2 places, with a dot, e.g.
    ''' "12.50".
    ''' </summary>
    Friend Function GetDBusrBal(usr As User) As String
        Return Math.Round(CDec(usr.Billing.Money), 2, MidpointRounding.AwayFromZero).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
    End Function
#End Region

#Region "Console and language"
    ''' <summary>
    ''' Shows the current value and a prompt, and reads a line from the console. An empty line
    ''' keeps the current value.
    ''' </summary>
    Friend Function ReadInputWithDefault(CurrentValue As String, Prompt As String) As String
        Console.Write(Prompt)
        If Not String.IsNullOrEmpty(CurrentValue) Then Console.Write("[" & CurrentValue & "] ")
        Dim Line As String = Console.ReadLine()
        If String.IsNullOrEmpty(Line) OrElse Line.Trim.Length = 0 Then Return CurrentValue
        Return Line.Trim
    End Function

#End Region

#Region "Database: custom fields"
    ''' <summary>
    ''' Writes custom fields to `fields` (id, name, type, the choices joined with "||", shown on
    ''' the web page, position in the list): the one given, or all of MyParams.FieldsList when
    ''' Fld is Nothing, then adds their columns to `search_tags` (ProcessSerachTagsTable). With no
    ''' connection given, one is opened and closed again. Mode 1 (the only one used) writes.
    ''' </summary>
    Friend Sub UpdateFields(SQLobj As SQL, Fld As Settings.Fields, Mode As Integer, NoWriteErrors As Boolean)
        Try
            Dim OwnConnection As Boolean = IsNothing(SQLobj)
            If OwnConnection Then SQLobj = New SQL("", False, False, False, True, False, False, False, True, False, 0)
            If Not SQLobj.isConnected Then Return
            Dim ToWrite As New List(Of Settings.Fields)
            If IsNothing(Fld) Then ToWrite.AddRange(MyParams.FieldsList) Else ToWrite.Add(Fld)
            For Each F As Settings.Fields In ToWrite
                SQLobj.ExecuteSQLparams("INSERT INTO `fields` (`id`, `field_name`, `field_type`, `data_array`, `main`, `pos`) VALUES (@p0, @p1, @p2, @p3, 1, @p4) ON DUPLICATE KEY UPDATE `field_name` = @p1, `field_type` = @p2, `data_array` = @p3, `pos` = @p4;",
                                        NoWriteErrors, F.GUID, F.FieldName, CInt(F.FieldType), Join(F.ParentArray, "||"), Math.Max(MyParams.FieldsList.IndexOf(F), 0))
            Next
            ProcessSerachTagsTable(SQLobj, NoWriteErrors)
            If OwnConnection Then SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds to `search_tags` the column `field_<GUID>` of each custom field that it lacks, typed as
    ''' the upgrade step types those columns.
    ''' </summary>
    Friend Sub ProcessSerachTagsTable(SQLobj As SQL, NoWriteErrors As Boolean)
        Try
            Dim Cols As List(Of Object()) = SQLobj.ReadSQLQuery("SHOW COLUMNS FROM `search_tags`;", NoWriteErrors)
            If IsNothing(Cols) Then Return
            Dim Existing As New List(Of String)
            For Each Row As Object() In Cols
                Existing.Add(CStr(Row(0)))
            Next
            For Each F As Settings.Fields In MyParams.FieldsList
                Dim ColName As String = "field_" & F.GUID
                If Existing.IndexOf(ColName) < 0 Then
                    SQLobj.ExecuteSQL("ALTER TABLE `search_tags` ADD COLUMN `" & ColName & "` mediumtext CHARACTER SET utf8 COLLATE utf8_general_ci NOT NULL DEFAULT '';", NoWriteErrors)
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

#Region "Config file and restarts"
    ''' <summary>
    ''' The config file: ConfName in the config folder, else MikroBILL.xml there. A file a restore
    ''' or an import was read from (SLC.Global_Conf) is not it: the saves after them go on here.
    ''' </summary>
    Friend Function GetConfigName() As String
        If Not String.IsNullOrEmpty(ConfName) Then Return PreparePath(ConfPath & "\" & ConfName)
        Return PreparePath(ConfPath & "\MikroBILL.xml")
    End Function

    ''' <summary>
    ''' Waits until no other save runs, then saves on this thread (to ExtFile when given). An exit
    ''' after the save is asked for through ExitAfterSave, as SaveCFG_BG reads it.
    ''' </summary>
    Friend Sub WaitSaveCFG(ForceUpd As Boolean, ExitAfterSave_ As Boolean, RestartAfterSave As Boolean, StopServiceAfterExit As Boolean, ExtFile As String)
        Do While NowSaving
            Thread.Sleep(100)
        Loop
        If ExtFile.Length = 0 And ExitAfterSave_ Then ExitAfterSave = True
        Dim TR As New SaveCFG_BG With {.ExtFile = ExtFile}
        TR.GO()
    End Sub

    ''' <summary>
    ''' Deletes the files in the Backup folder of the config folder that are older than
    ''' MyParams.BackupsLifetime days; with no lifetime set nothing is deleted.
    ''' </summary>
    Friend Sub RemoveOldBackups()
        Try
            If MyParams.BackupsLifetime <= 0 Then Return
            Dim Dir As String = PreparePath(ConfPath & "\Backup\")
            If Not IO.Directory.Exists(Dir) Then Return
            For Each F As String In IO.Directory.GetFiles(Dir)
                If (Now - IO.File.GetLastWriteTime(F)).TotalDays > MyParams.BackupsLifetime Then IO.File.Delete(F)
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>Starts the program again with the same command line and ends this instance.</summary>
    Friend Sub RestartMe()
        Try
            Dim Args As String() = Environment.GetCommandLineArgs()
            Process.Start(Args(0), String.Join(" ", Args, 1, Args.Length - 1))
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        StopMikroBILL(True)
    End Sub

    ''' <summary>Has the server's listeners for consoles and the API started again.</summary>
    Friend Sub RestartMikroREMOTEserver()
        If Not IsNothing(SVCc) Then SLC.InitServicePort(False)
    End Sub
#End Region

#Region "Database: creating the tables"
    ''' <summary>
    ''' Runs every statement of CREATE_DB_Q (the shipped schema, recording its version) on the
    ''' connection given, or on one opened with the other arguments as the SQL constructor takes
    ''' them and closed again.
    ''' </summary>
    Friend Sub CreateDB(DBPath As String, MeBase As Boolean, UseMySql As Boolean, NoCheckTables As Boolean, SQLobj As SQL, Quite As Boolean, CheckMemUsage As Boolean, NetFlowDB As Boolean)
        Try
            Dim OwnConnection As Boolean = IsNothing(SQLobj)
            If OwnConnection Then SQLobj = New SQL(DBPath, MeBase, UseMySql, NoCheckTables, Quite, CheckMemUsage, NetFlowDB)
            If SQLobj.isConnected Then
                Make_Create_DB_Array()
                For Each Q As String In CREATE_DB_Q
                    SQLobj.ExecuteSQL(Q, True)
                Next
            End If
            If OwnConnection Then SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the tables of the shipped schema that the database lacks (its CREATE TABLE IF NOT
    ''' EXISTS statements only, so a recorded schema version stays as it is), then closes the
    ''' connection.
    ''' </summary>
    Friend Sub CheckMySQLSchema(SQLobj As SQL)
        Try
            Make_Create_DB_Array()
            For Each Q As String In CREATE_DB_Q
                If Q.StartsWith("CREATE TABLE IF NOT EXISTS") Then SQLobj.ExecuteSQL(Q, True)
            Next
            SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

#Region "Cashiers"
    ''' <summary>
    ''' Puts the standard buttons on a cashier's tool panel: the list a cashier gets when the
    ''' config names none (SaveLoadCore2.GetCashierFromXML).
    ''' </summary>
    Friend Sub AddStandartTools(Cashier As Settings.CashierInfo)
        For Each ItemName As String In {"ЗапуститьАбонентаToolStripMenuItem", "ОстановитьАбонентаToolStripMenuItem", "AddCashMenu", "РазъединитьToolStripMenuItem",
                                        "PaymentsMenu", "PlanedPayments", "NetActivity", "КартыОплатыToolStripMenuItem", "SpeedGraph", "TicketsMenu", "SendMailMenu",
                                        "SendSMSmenu", "NewsMenu", "SpeedGraph", "CopyClinetInfo", "ClientsOnMap"}
            Cashier.ToolPanel.Add(GetInt64HashCode(ItemName))
        Next
    End Sub
#End Region

#Region "Money accounts and names"
    ''' <summary>Writes a money account's id and name to `money_accounts`.</summary>
    Friend Sub UpdateMoneyAccountInDB(MoneyAccount As Settings.MoneyAccountInfo)
        Try
            Dim SQLobj As New SQL("", False, False, False, True, False, False, False, True, False, 0)
            SQLobj.ExecuteSQLparams("INSERT INTO `money_accounts` (`id`, `name`) VALUES (@p0, @p1) ON DUPLICATE KEY UPDATE `name` = @p1;", False, MoneyAccount.GUID, MoneyAccount.Name)
            SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Splits a full name kept in one field into {last name, first name, patronymic}: the first
    ''' word, the second, and the rest. Missing parts are "".
    ''' </summary>
    Friend Function ParseFIO(FIO As String) As String()
        Dim Parts As String() = If(FIO, "").Split({" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
        Dim Ret As String() = {"", "", ""}
        For i As Integer = 0 To Parts.Length - 1
            Ret(i) = Parts(i).Trim
        Next
        Return Ret
    End Function
#End Region

#Region "Database: clients (users_list)"
    Private UsersDB As SQL
    Private ReadOnly UsersDBLock As New Object
    ''' <summary>What was last written for each client (by ShortGUID), so unchanged clients are skipped.</summary>
    Private ReadOnly UsersDBHash As New Dictionary(Of Long, Integer)

    ''' <summary>
    ''' Writes a client to `users_list`: the strings the config file keeps for it (Autorize,
    ''' Billing, DayTrafLimits, MonthTrafLimits, PersonalInfo, TimeBillingData, as
    ''' SaveLoadCore.GetUSRString2 writes them) and user_type 1, or 0 for a removed client. Unless
    ''' Full is set, a client whose strings did not change since its last write is skipped. The
    ''' statement runs at once with its values as parameters, so SQLtext gets nothing to add to
    ''' the caller's batch.
    ''' </summary>
    Friend Sub UpdateUserInDB(U As User, Full As Boolean, ByRef SQLtext As String, Exiting As Boolean, Immediately As Boolean)
        Try
            Dim SW As New IO.StringWriter
            Using XW As New Xml.XmlTextWriter(SW)
                SLC.GetUSRString2(U, XW, True, False, False)
            End Using
            Dim Doc As New Xml.XmlDocument
            Doc.LoadXml(SW.ToString)
            Dim Item As Xml.XmlElement = Doc.DocumentElement
            Dim Values As Object() = {U.Autorize.ShortGUID, If(U.Billing.RemovedDate = Date.MaxValue, 1, 0),
                                      Item.GetAttribute("Autorize"), Item.GetAttribute("Billing"), Item.GetAttribute("DayTrafLimits"),
                                      Item.GetAttribute("MonthTrafLimits"), Item.GetAttribute("PersonalInfo"), Item.GetAttribute("TimeBillingData")}
            Dim Hash As Integer = String.Join(Chr(1), Values).GetHashCode
            SyncLock UsersDBLock
                If Not Full AndAlso UsersDBHash.ContainsKey(U.Autorize.ShortGUID) AndAlso UsersDBHash(U.Autorize.ShortGUID) = Hash Then Return
                If IsNothing(UsersDB) OrElse Not UsersDB.isConnected Then UsersDB = New SQL("", False, False, False, True, False, False, False, True, False, 0)
                UsersDB.ExecuteSQLparams("REPLACE INTO `users_list` (`shortguid`, `user_type`, `autorize`, `billing`, `day_traf_limits`, `month_traf_limits`, `personal_info`, `time_billing_data`) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7);", False, Values)
                If UsersDB.SQL_Status.Length < 5 Then UsersDBHash(U.Autorize.ShortGUID) = Hash
            End SyncLock
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the clients from `users_list`: user_type 1 into UsersArray, the others into
    ''' RemovedUsers, built from their strings as the config file's clients are
    ''' (SaveLoadCore.CreateUserFromString). Count is the number of rows the caller counted.
    ''' </summary>
    Friend Sub GetDBUsers(SQLobj As SQL, Count As Integer, CfgVer As Integer)
        Try
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `shortguid`, `user_type`, `autorize`, `billing`, `day_traf_limits`, `month_traf_limits`, `personal_info`, `time_billing_data` FROM `users_list`;", False)
            If IsNothing(Rows) Then Return
            For Each Row As Object() In Rows
                Try
                    Dim S(7) As String
                    For i As Integer = 2 To 7
                        S(i) = If(IsDBNull(Row(i)), "", CStr(Row(i)))
                    Next
                    Dim Active As Boolean = CInt(Row(1)) = 1
                    Dim NewUSR As User = SLC.CreateUserFromString(S(2), S(3), S(5), S(4), S(6), S(7), CStr(Ver), Not Active, CfgVer)
                    If IsNothing(NewUSR) Then Continue For
                    If Active Then
                        NewUSR.Billing.RemovedDate = Date.MaxValue
                        UsersArray.Add(NewUSR)
                    Else
                        RemovedUsers.Add(NewUSR)
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", True, False, False)
                End Try
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", True, False, False)
        End Try
    End Sub
#End Region

End Module
