Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows24

''' <summary>
''' Backups from the console's settings window (other options): the automatic backup set to a
''' folder, made by the configuration saver's next pass, and the clients restored from it
''' (RestoreForm, RestoreChoise).
''' </summary>
<Collection("Core state")>
Public Class ConsoleBackupsNTests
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

        ' The client is lost, then restored from the backup.
        Core.UsersArray.Clear()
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
                                                                                                                        C.RestoreClients.Checked = True
                                                                                                                        C.RestoreDB.Checked = False
                                                                                                                        C.RestoreConfig.Checked = False
                                                                                                                        Asked = MessageShown(Sub() C.Button1.PerformClick(), DialogResult.Yes)
                                                                                                                    End Sub)
                                                                                       End Sub)
                                                                W.Button2.PerformClick()
                                                            End Sub)
                       End Sub)
        Assert.StartsWith("Strings(651)", Asked)
        Assert.True(PumpUntil(Function() Core.UsersArray.Exists(Function(X) X.Autorize.Login = "backup24"), 20), "the client was not restored")
    End Sub

End Class
