' Restores a saved backup from a small dialog after the user confirms. The confirm handler grows
' the form to reveal a progress panel and moves the live users_list and stat tables aside under
' timestamped names before recreating them. It then unpacks the chosen archive, or a day archive
' found from the file name, into its own folder. Last, it passes the clients file to the owning
' RestoreForm and replays each SQL dump in batches that end on a statement boundary. The shared
' Locked, GlobalStopDB and FullWriteDBusers flags tie the dialog to the rest of the program while
' it runs.
Imports Ionic.Zip
Imports System.Text

Namespace ZentaLia
Friend Class RestoreChoise
    ''' <summary>
    ''' Owning form; its StartRestore receives the clients XML path and the restore-config flag.
    ''' </summary>
    Friend BackLink As RestoreForm
    ''' <summary>
    ''' Backup path without extension, set by the caller before the dialog is confirmed; the click
    ''' handler appends ".xml" to it and may replace it with the archive's XML entry.
    ''' </summary>
    Friend RestoreName As String = ""
    ''' <summary>
    ''' Names of .sql entries as stored in the archive, relative to the backup folder.
    ''' </summary>
    Friend DB_Files As New List(Of String)
    ''' <summary>
    ''' Despite its name this becomes True once any listed SQL dump exists on disk.
    ''' </summary>
    Private NoSQLBackupsFound As Boolean = False
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' With On Error Resume Next, any failing step, such as a bad date part or a missing table
        ' to rename, is skipped and the restore carries on.
        On Error Resume Next

        If MsgBox(Strings(651), MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        Button1.Enabled = False
        Button2.Enabled = False
        GroupBox1.Enabled = False
        Panel1.Top = 186
        Panel1.Visible = True
        Me.Height -= 5
        ' Starting from the 194 set on load, the height steps from 189 by 5 and stops at 264 after
        ' 15 steps, lifting the panel from 186 to 111.
        Do
            System.Threading.Thread.Sleep(5)
            Me.Height += 5
            Panel1.Top -= 5
            Application.DoEvents()
        Loop While Me.Height <= 194 + 68
        Dim ErrorInRestore As Boolean = False
        Dim Passwd As String = ""
        Dim Login As String = ""
        Dim DBName As String = ""
        Dim Server As String = ""
        Dim Port As String = ""
        Passwd = MyParams.MySQL_Pass
        Login = MyParams.MySQL_Login
        DBName = MyParams.MySQL_DB_Name
        Server = MyParams.MySQLSrv
        Port = MyParams.MySQL_Port
        ' The five connection values were saved just above; if this connector does not open, they
        ' are written back, so the next connector starts from the values held before this attempt.
        Dim SQLConnector As New SQL("", False, MyParams.UseMySQL, False, True, False, False, False)
        If SQLConnector.con.State <> ConnectionState.Open Then
            MyParams.MySQL_Pass = Passwd
            MyParams.MySQL_Login = Login
            MyParams.MySQL_DB_Name = DBName
            MyParams.MySQLSrv = Server
            MyParams.MySQL_Port = Port
        End If
        SQLConnector = Nothing
        SQLConnector = New SQL("", False, MyParams.UseMySQL, False, True, False, False, False)
        ' Renaming rather than dropping keeps the old rows in a table suffixed with day, month,
        ' year, hour, minute and second.
        SQLConnector.ExecuteSQL("RENAME TABLE `users_list` TO `users_list_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
        SQLConnector.ExecuteSQL(UsersTableCreateQuery, False)
        ' The new users_list is empty: the next save writes every client into it.
        FullWriteDBusers = True
        SQLConnector.ExecuteSQL("RENAME TABLE `stat` TO `stat_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
        SQLConnector.ExecuteSQL(StatTableCreateQuery, False)
        Dim File_Name As String = RestoreName & ".zip"
        Dim DelimetedRestoreName As String = ""
        Dim RestorePathOnly As String = ""
        Dim RestorePosition As Integer
        ' For "C:\bk\set", RestorePathOnly is "C:\bk\" and DelimetedRestoreName is "set" (the
        ' system's separator: "/tmp/bk/set" gives "/tmp/bk/"). Without one, the path is empty and
        ' the name is the whole string.
        RestorePosition = InStrRev(RestoreName, PathDelemiter)
        DelimetedRestoreName = Mid(RestoreName, RestorePosition + 1, RestoreName.Length - RestorePosition)
        RestorePathOnly = Mid(RestoreName, 1, RestorePosition)
        ' Default clients file; an XML entry found in the archive replaces it, and with several
        ' XML entries the last one wins.
        RestoreName = RestoreName & ".xml"
        Dim OldBackup As Boolean = False
        DB_Files.Clear()
        ' Entries are extracted next to the archive, the same folder later read through
        ' RestorePathOnly when RestoreName is a full path.
        If IO.File.Exists(File_Name) Then
            KillTMPinPath(IO.Path.GetDirectoryName(File_Name))
            Dim ZipRestoreFile As ZipFile = New ZipFile(File_Name)
            For Each ZipItem As ZipEntry In ZipRestoreFile
                ' Entries whose resolved path leaves the extraction folder are neither listed nor
                ' extracted.
                If Not EntryStaysInFolder(IO.Path.GetDirectoryName(File_Name), ZipItem.FileName) Then Continue For
                Select Case IO.Path.GetExtension(ZipItem.FileName).ToLower()
                    Case ".sql"
                        DB_Files.Add(ZipItem.FileName)
                    Case ".xml"
                        RestoreName = RestorePathOnly & ZipItem.FileName
                    Case Else : 'skip
                End Select
                ZipItem.Extract(IO.Path.GetDirectoryName(File_Name), ExtractExistingFileAction.OverwriteSilently)
            Next
            ZipRestoreFile.Dispose()
            ZipRestoreFile = Nothing
        Else
            ' ERROR, cannot read file
            OldBackup = True
        End If
        For Each DBbackup In DB_Files
            ' True as soon as one listed dump exists; it stays False when no archive was found,
            ' since the list is then empty.
            NoSQLBackupsFound = NoSQLBackupsFound Or IO.File.Exists(RestorePathOnly & DBbackup)
        Next
        ' The fallback runs only when the named archive is missing.
        If Not NoSQLBackupsFound And OldBackup Then
            ' пробуем найти старые данные в новом формате
            Dim DateS As String() = Split(Split(IO.Path.GetFileName(File_Name), "_")(0), ".")
            Dim RestoreDate As DateTime = DateTime.MinValue
            If DateS.Length = 3 Then
                ' нормальный бэкап
                RestoreDate = New DateTime(CInt(DateS(2)), CInt(DateS(1)), CInt(DateS(0)))
                Dim OldMonthArchieve As String = ""
                OldMonthArchieve = IO.Path.GetDirectoryName(File_Name)
                ' The day archive name uses unpadded numbers, so a day part of "05" is looked up
                ' as "5".
                OldMonthArchieve &= "\" & RestoreDate.Day & "." & RestoreDate.Month & "." & RestoreDate.Year & ".zip"
                If IO.File.Exists(OldMonthArchieve) Then
                    Dim MonthZip As ZipFile = New ZipFile(OldMonthArchieve)
                    For Each MonthItem As ZipEntry In MonthZip
                        If EntryStaysInFolder(IO.Path.GetDirectoryName(File_Name), MonthItem.FileName) Then
                            MonthItem.Extract(IO.Path.GetDirectoryName(File_Name), ExtractExistingFileAction.OverwriteSilently)
                            If IO.Path.GetExtension(MonthItem.FileName).ToLower() = ".sql" Then DB_Files.Add(MonthItem.FileName)
                        End If
                    Next
                    MonthZip.Dispose()
                    MonthZip = Nothing
                    DelimetedRestoreName = RestoreDate.Day & "." & RestoreDate.Month & "." & RestoreDate.Year
                End If
            End If
        End If

        If RestoreClients.Checked Then
            StatusLBL.Text = Strings(1092)
            Dim RestoreClientsXML As String = RestoreName
            If Not IO.File.Exists(RestoreClientsXML) Then
                ' When the expected XML is absent, a fixed file name in the backup folder is used
                ' instead.
                RestoreClientsXML = RestorePathOnly & "MikroBILL.xml"
            End If
            BackLink.StartRestore(RestoreClientsXML, RestoreConfig.Checked)
            MyParams.DB_To_Money_initialized = True
            ' Brings this dialog back to the front after the clients restore.
            AppActivate(Me.Text)
        End If
        If RestoreDB.Checked Then
            StatusLBL.Text = Strings(1093)
            If Not SQLConnector.isConnected Then
                MsgBox(Strings(770) & vbCrLf & Strings(1120), MsgBoxStyle.Exclamation)
                ' The jump skips re-enabling the buttons and the result message but still clears
                ' the flags and closes the dialog with OK.
                GoTo JustSkipUNStater
                'Дальше только быстрая очитка после неудачи
            End If
            GlobalStopDB = True
            ' These values glue the version digits together: version 3.5.12 gives the text "3512"
            ' and the integer 3512.
            Dim ReleaseVersion As Integer = CInt("" & My.Application.Info.Version.Major & _
                                                 My.Application.Info.Version.Minor & _
                                                 My.Application.Info.Version.Build)
            Dim min_db_version As Integer = CInt("" & My.Application.Info.Version.Major & _
                                                 My.Application.Info.Version.Minor & _
                                                 My.Application.Info.Version.Build)
            Dim min_db_version_string As String = "" & My.Application.Info.Version.Major & _
                                                 "." & My.Application.Info.Version.Minor & _
                                                 "." & My.Application.Info.Version.Build
            For Each EntryName As String In DB_Files
                Dim Item As String = RestorePathOnly & EntryName
                If Not IO.File.Exists(Item) Then Continue For
                Dim DB2Restore As New List(Of String)
                DB2Restore.AddRange(IO.File.ReadAllLines(Item, System.Text.Encoding.UTF8))
                ProgressBar1.Maximum = DB2Restore.Count
                ProgressBar1.Value = 0
                Application.DoEvents()
                If DB2Restore.Count > 1 Then ' минимум одна строка мусора и одна строка запросов
                    If DB2Restore(0).StartsWith("# MikroBILL v.") Then
                        ' The header prefix is 14 characters, so Mid from 15 takes the version
                        ' text; its dots are stripped and it is compared the same way as the
                        ' application version.
                        Dim temp_db_version As Integer = CInt(Mid(DB2Restore(0), 15).Replace(".", ""))
                        If temp_db_version < min_db_version Then
                            min_db_version = temp_db_version
                            min_db_version_string = (Mid(DB2Restore(0), 15))
                        End If
                    End If
                    ' The test runs on the whole lower-cased path, so a folder name can also
                    ' match; the dump is copied into the Backup folder and the live table is
                    ' renamed before the dump recreates it.
                    If Item.ToLower.Contains("cards") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_cards_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `cards` TO `cards_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    If Item.ToLower.Contains("moneys") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_moneys_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `moneys` TO `moneys_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    If Item.ToLower.Contains("tickets") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_tickets_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `tickets` TO `tickets_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    If Item.ToLower.Contains("sms_templates") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_sms_templates_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `sms_templates` TO `sms_templates_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    If Item.ToLower.Contains("liqpay_params") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_liqpay_params_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `liqpay_params` TO `liqpay_params_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    If Item.ToLower.Contains("yandex_params") Then
                        FileCopy(Item, ConfPath & "\Backup\" & Today.Day & "." & Today.Month & "." & Today.Year & "_yandex_params_before_restore_" & _
                                                        "_" & Now.Hour & "-" & Now.Minute & ".sql")
                        SQLConnector.ExecuteSQL("RENAME TABLE `yandex_params` TO `yandex_params_old_" & Now.ToString("dd-MM-yyyy_HH-mm-ss") & "`;", False)
                    End If
                    ' Each batch takes IncrCount + 1 lines; with MAX_QUERY_SIZE 3000 that is 201
                    ' lines, from i to i + 200.
                    Dim IncrCount As Integer = MyParams.MAX_QUERY_SIZE \ 15
                    Dim SB As New StringBuilder
                    Dim CurPos As Integer = 0
                    For i = 0 To DB2Restore.Count - 1
                        Dim curPos2 As Integer = 0
                        For ii = 0 To IncrCount
                            curPos2 = i + ii
                            ' Reaching the end sets i to the line count, so once the last batch
                            ' has run the For loop ends.
                            If curPos2 >= DB2Restore.Count Then
                                i = curPos2
                                GoTo ExecSQL
                            End If
                            ' Lines beginning with "#" are header or comment lines and are not
                            ' sent.
                            If Not DB2Restore(curPos2).StartsWith("#") Then
                                SB.Append(DB2Restore(curPos2) & vbCrLf)
                            End If
                        Next
                        ' Lines are added until one ends with ";", so a statement is never split
                        ' across two batches.
                        Do While Not DB2Restore(curPos2).Trim.EndsWith(";")
                            curPos2 += 1
                            If curPos2 >= DB2Restore.Count Then
                                i = curPos2
                                GoTo ExecSQL
                            End If
                            If Not DB2Restore(curPos2).StartsWith("#") Then
                                SB.Append(DB2Restore(curPos2) & vbCrLf)
                            End If
                        Loop

ExecSQL:
                        SQLConnector.SQL_Status = ""
                        SQLConnector.ExecuteSQL(SB.ToString, False)
                        ' SQL_Status is cleared before each batch; any status longer than five
                        ' characters marks the whole restore as failed, but later batches still
                        ' run.
                        If SQLConnector.SQL_Status.Length > 5 Then ErrorInRestore = True
                        SB.Length = 0
                        i = curPos2
                        CurPos = i
                        StatusLBL.Text = String.Format(Strings(666), CurPos, ProgressBar1.Maximum)
                        ProgressBar1.Value = CurPos
                        System.Windows.Forms.Application.DoEvents()
                    Next
                End If
            Next
            ' The stat table is emptied after the dumps are loaded; the caches are cleared and the
            ' flags make the next save write every user and the database version get checked
            ' again.
            SQLConnector.ExecuteSQL("DELETE FROM `stat`;", False)
            ClearCashe()
            FullWriteDBusers = True
            CheckDBVer = True
        End If

        Button1.Enabled = True
        Button2.Enabled = True

        If ErrorInRestore Then
            MsgBox(Strings(1096), MsgBoxStyle.Exclamation)
        Else
            MsgBox(Strings(652), MsgBoxStyle.Information)
        End If


JustSkipUNStater:
        MainFRM.LactActivityTime = Now
        ' Releasing Locked lets the Activated handler enable the dialog again, and GlobalStopDB
        ' returns to False on every path that reaches this point.
        Locked = False
        GlobalStopDB = False

        If RestoreConfig.Checked Then
            RestartMikroREMOTEserver()
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Resolves the entry against the folder and returns True only when the result stays inside it,
    ''' so "../x.sql" gives False.
    ''' </summary>
    Private Shared Function EntryStaysInFolder(ByVal folder As String, ByVal entryName As String) As Boolean
        Try
            ' An empty folder stands for the current directory.
            If String.IsNullOrEmpty(folder) Then folder = "."
            Dim basePath As String = IO.Path.GetFullPath(folder)
            ' The trailing separator stops a sibling such as "C:\bk2\" from matching the base
            ' "C:\bk".
            If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then basePath &= IO.Path.DirectorySeparatorChar
            Dim targetPath As String = IO.Path.GetFullPath(IO.Path.Combine(basePath, entryName))
            Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RestoreChoise_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The dialog stays disabled while the shared Locked flag is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub RestoreChoise_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        StatusLBL.Text = Strings(1095)
        ' Collapsed height; the confirm handler grows the form from this value to show the
        ' progress panel.
        Me.Height = 194

    End Sub

    Private Sub RestoreDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreDB.CheckedChanged
    End Sub

    Private Sub RestoreDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreDB.Click
    End Sub
End Class
End Namespace
