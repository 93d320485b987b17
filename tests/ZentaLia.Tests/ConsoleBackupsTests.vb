Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' Backups from the console's settings window (other options): the automatic backup set to a
''' folder, made by the configuration saver's next pass, and the clients restored from it
''' (RestoreForm, RestoreChoise).
''' </summary>
<Collection("Core state")>
Public Class ConsoleBackupsTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "backups-n-" & Now.Ticks)
    Private ReadOnly PrevConfPath As String = Core.ConfPath

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Core.SLC2 = New SaveLoadCore2
        Core.SLC3 = New SaveLoadCore3
        Directory.CreateDirectory(Path.Combine(Dir, "Backup"))
        Directory.CreateDirectory(Path.Combine(Dir, "copies"))
        Core.ConfPath = Dir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Core.ConfPath = PrevConfPath
        Try : Directory.Delete(Dir, True) : Catch : End Try
    End Sub

    <Fact>
    Public Sub BackupToAFolderAndItsClientsRestored()
        Dim U As New User
        U.Autorize.Login = "backup24"
        U.PersonalInfo.Contract = "2401"
        Core.UsersArray.Add(U)
        BackUp()

        ' The client is lost, then restored from the backup.
        Core.UsersArray.Clear()
        Dim Asked As String = Restore(True, False, False)
        Assert.StartsWith("Strings(651)", Asked)
        Assert.True(PumpUntil(Function() Core.UsersArray.Exists(Function(X) X.Autorize.Login = "backup24"), 20), "the client was not restored")
    End Sub

    ''' <summary>
    ''' The configuration saver's pass writes the whole SMS queue: both of two queued SMS are in the
    ''' saved configuration.
    ''' </summary>
    <Fact>
    Public Sub BothQueuedSmsAreInTheSavedConfiguration()
        For Each Msg In {"Pay 1", "Pay 2"}
            Core.MyParams.SMS_Stack.Add(New Settings.SMS_SEND_INFO(0, Msg, Nothing, 0, "+79990000001", True, Now.AddHours(1), False, -1, False))
        Next
        Dim Saver As New SaveCFG_BG With {.ExtFile = Path.Combine(Dir, "saved.xml")}
        Saver.GO()
        Dim Saved As String = File.ReadAllText(Path.Combine(Dir, "saved.xml"))
        Assert.Contains("Text=""Pay 1""", Saved)
        Assert.Contains("Text=""Pay 2""", Saved)
    End Sub

    ''' <summary>
    ''' The automatic backup set to the folder "copies" in the settings window (other options),
    ''' then made by the configuration saver's next pass (of the started server).
    ''' </summary>
    Private Sub BackUp()
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of MikroBILL_OtherParams)(Sub() Press(F.Button21),
                                                            Sub(W)
                                                                Dialog(Of AutoBackup)(Sub() W.Button18.PerformClick(),
                                                                                      Sub(A)
                                                                                          A.BackupTime.Value = Today
                                                                                          A.BackupToFolder.Checked = True
                                                                                          A.BackupFolderPath.Text = Path.Combine(Dir, "copies")
                                                                                          A.Button1.PerformClick()
                                                                                      End Sub)
                                                                W.Button1.PerformClick()
                                                            End Sub)
                       End Sub)
        Assert.True(Core.MyParams.BackupToFolder)

        ' The configuration saver's next pass (of the started server): the day's backup is due.
        Core.SaveCFGcore = New SaveCFG_BG
        Core.MyParams.Initialized = True
        Core.SaveCFGcore.GO()
        Dim ZipName As String = Today.ToString("dd.MM.yyyy") & ".zip"
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(Dir, "copies", ZipName)), 30), "no backup in the folder")
        Assert.True(File.Exists(Path.Combine(Dir, "Backup", ZipName)))
    End Sub

    ''' <summary>
    ''' Today's backup restored from the settings window (other options) with the parts checked;
    ''' returns the question asked before (answered Yes).
    ''' </summary>
    Private Shared Function Restore(Clients As Boolean, DB As Boolean, Config As Boolean) As String
        Dim Asked As String = Nothing
        OnWindowThread(Sub()
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of MikroBILL_OtherParams)(Sub() Press(F.Button21),
                                                            Sub(W)
                                                                Dialog(Of RestoreForm)(Sub() W.Button6.PerformClick(),
                                                                                       Sub(R)
                                                                                           Dim Item = R.BackupsList.Items.Cast(Of ListViewItem).First(Function(I) I.Text = Today.ToString("dd.MM.yyyy"))
                                                                                           Item.Selected = True
                                                                                           Dialog(Of RestoreChoise)(Sub() R.RestoreButton.PerformClick(),
                                                                                                                    Sub(C)
                                                                                                                        C.RestoreClients.Checked = Clients
                                                                                                                        C.RestoreDB.Checked = DB
                                                                                                                        C.RestoreConfig.Checked = Config
                                                                                                                        Asked = MessageShown(Sub() C.Button1.PerformClick(), DialogResult.Yes)
                                                                                                                    End Sub)
                                                                                       End Sub)
                                                                W.Button2.PerformClick()
                                                            End Sub)
                       End Sub)
        Return Asked
    End Function

    ''' <summary>
    ''' A client restored with the clients, the database and the configuration (all three parts)
    ''' is written into the new `users_list` at once, and the saves go on in the
    ''' configuration file, not in the backup's file the restore read.
    ''' </summary>
    <Fact>
    Public Sub RestoredClientsAreInUsersListAndTheSavesGoOn()
        With Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing"
        End With
        Core.CheckMySQLSchema(Core.GetNewSQLConnection())
        Dim U As New User
        U.Autorize.Login = "restore24"
        Core.UsersArray.Add(U)
        BackUp()
        Core.UsersArray.Clear()
        Try
            Restore(True, True, True)
            Assert.True(PumpUntil(Function() Core.UsersArray.Exists(Function(X) X.Autorize.Login = "restore24"), 20), "the client was not restored")
            ' In the new users_list at once, before the saver's next pass.
            Assert.True(PumpUntil(Function() LocalConsoleJobsTests.Column("SELECT `shortguid` FROM `users_list`").Contains(CStr(U.Autorize.ShortGUID)), 20), "the restored client is not in users_list")
            ' The saver's next two passes: the day's backup again (the restored configuration has
            ' none made), then the clients to the database.
            Core.SaveCFGcore.GO()
            Core.SaveCFGcore.GO()
            Assert.Equal(Core.PreparePath(Dir & "\MikroBILL.xml"), Core.MyParams.ConfFile)
            Assert.Contains(CStr(U.Autorize.ShortGUID), LocalConsoleJobsTests.Column("SELECT `shortguid` FROM `users_list`"))
        Finally
            RestartTests.StopServer()
        End Try
    End Sub

    ''' <summary>
    ''' The database part of a backup archive (a table's dump) restored from the restore window:
    ''' the dump's row is in its table again.
    ''' </summary>
    <Fact>
    Public Sub DatabaseRestoredFromTheBackup()
        With Core.MyParams
            .MySQLSrv = "127.0.0.1" : .MySQL_Port = 3306 : .MySQL_DB_Name = "billing" : .MySQL_Login = "billing" : .MySQL_Pass = "billing" : .UseMySQL = True
        End With
        Dim Db = Core.GetNewSQLConnection()
        Core.CheckMySQLSchema(Db)
        Db.ExecuteSQL("DELETE FROM `sms_templates`;", False)
        Using Z As New Ionic.Zip.ZipFile
            Z.AddEntry("sms_templates_1.1.2026.sql", "# MikroBILL v.1.0.0" & vbLf &
                       "CREATE TABLE `sms_templates` (`id` int UNSIGNED NOT NULL AUTO_INCREMENT, `sms_text` mediumtext NOT NULL, PRIMARY KEY (`id`));" & vbLf &
                       "INSERT INTO `sms_templates` SET `id` = 1, `sms_text` = 'restore24';")
            Z.Save(Path.Combine(Dir, "Backup", Today.ToString("dd.MM.yyyy") & ".zip"))
        End Using
        Try
            Restore(False, True, False)
            Assert.Contains("restore24", LocalConsoleJobsTests.Column("SELECT `sms_text` FROM `sms_templates`"))
        Finally
            RestartTests.StopServer()
        End Try
    End Sub

End Class
