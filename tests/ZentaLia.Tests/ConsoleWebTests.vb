Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia
Imports ZentaLia.Tests.ConsoleWindows

''' <summary>
''' The web cabinet from the console's settings window: the clients' web authorisation, and the
''' cabinet's config.php written to a local web folder and to one on an FTP server (Debian's
''' vsftpd on 127.0.0.1, anonymous upload).
''' </summary>
<Collection("Core state")>
Public Class ConsoleWebTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "web-m-" & Now.Ticks)
    Private ReadOnly PrevConfPath As String = Core.ConfPath

    Public Sub New()
        Core.CreateParams(False)
        Core.SLC = New SaveLoadCore
        Directory.CreateDirectory(Dir)
        Core.ConfPath = Dir
        ' The plugins the start reads (their PHP lines go to the cabinet's files).
        Core.ReadPlugins()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Core.ConfPath = PrevConfPath
        Try : Directory.Delete(Dir, True) : Catch : End Try
    End Sub

    <Fact>
    Public Sub WebAuthorisationGoesBackThroughOK()
        OnWindowThread(Sub()
                           Core.MyParams.WebAuthorityTimeout = 10
                           Dim F = SettingsWindow(MainWindow())
                           Dialog(Of WebAuthParams)(Sub() Press(F.Button22),
                                                    Sub(W)
                                                        Assert.Equal("10", W.Timeout.Text)
                                                        W.Timeout.Text = "25"
                                                        W.AutoWEBAuth.Checked = True
                                                        W.Button1.PerformClick()
                                                    End Sub)
                       End Sub)
        Assert.Equal(25, CInt(Core.MyParams.WebAuthorityTimeout))
        Assert.True(Core.MyParams.AutoWEBAuth)
    End Sub

    ''' <summary>
    ''' A local web folder set in the settings: closing the cashiers window writes the cabinet's
    ''' config.php there, pointed at the database.
    ''' </summary>
    <Fact>
    Public Sub ConfigIsWrittenToTheLocalWebFolder()
        Dim Web As String = Path.Combine(Dir, "www")
        Directory.CreateDirectory(Web)
        Core.MyParams.MySQL_DB_Name = "billing"
        OnWindowThread(Sub()
                           Dim M = MainWindow()
                           Dim F = SettingsWindow(M)
                           F.WEBPath.Text = Web
                           F.FTP.Checked = False
                           F.Button1.PerformClick()
                           Assert.True(PumpUntil(Function() Not F.Visible))
                           F = SettingsWindow(M)
                           Dialog(Of Kassirs)(Sub() Press(F.Button12), Sub(W) W.Close())
                           Assert.True(PumpUntil(Function() File.Exists(Path.Combine(Web, "config.php")), 30), "no config.php in the web folder")
                       End Sub)
        Assert.Equal(Settings.ConfigPathTypeInfo.Direct, Core.MyParams.ConfigPathType)
        Dim Text As String = File.ReadAllText(Path.Combine(Web, "config.php"))
        Assert.StartsWith("<?php", Text)
        Assert.Contains("billing", Text)
    End Sub

    ''' <summary>
    ''' The FTP box asks the FTP login; the write button uploads config.php to the folder named by
    ''' the FTP address, and says it is done.
    ''' </summary>
    <Fact>
    Public Sub ConfigIsUploadedToTheWebFolderOverFTP()
        Dim Root As String = Path.Combine(Dir, "ftp")
        Directory.CreateDirectory(Path.Combine(Root, "web"))
        Dim Port As Integer = FreePort()
        Dim Conf As String = Path.Combine(Dir, "vsftpd.conf")
        File.WriteAllLines(Conf, {"listen=YES", "listen_address=127.0.0.1", "listen_port=" & Port, "background=NO",
                                  "anonymous_enable=YES", "no_anon_password=YES", "anon_root=" & Root, "write_enable=YES",
                                  "anon_upload_enable=YES", "anon_mkdir_write_enable=YES", "anon_other_write_enable=YES",
                                  "local_enable=NO", "pasv_enable=YES", "pasv_address=127.0.0.1", "seccomp_sandbox=NO",
                                  "secure_chroot_dir=/var/run/vsftpd/empty"})
        Shell("chmod 755 " & Root & " " & Dir, AppWinStyle.Hide, True)
        Shell("chmod 777 " & Path.Combine(Root, "web"), AppWinStyle.Hide, True)
        Dim Ftpd As Process = Process.Start("/usr/sbin/vsftpd", Conf)
        Try
            Threading.Thread.Sleep(500)
            Dim Said As String = Nothing
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               F.WEBPath.Text = "ftp://127.0.0.1:" & Port & "/web"
                               F.FTP.Checked = True
                               Dialog(Of FTP_Crendetial)(Sub() Click(F, "FTP_Click", F.FTP),
                                                         Sub(W)
                                                             W.LoginText.Text = "anonymous"
                                                             W.PassText.Text = "billing@"
                                                             W.Button1.PerformClick()
                                                         End Sub)
                               Said = MessageShown(Sub() Press(F.Button31))
                           End Sub)
            Assert.Equal("anonymous", Core.MyParams.WEB_FTP_Login)
            Assert.Equal(Settings.ConfigPathTypeInfo.FTP, Core.MyParams.ConfigPathType)
            Assert.Equal("Strings(18)", Said)
            Assert.StartsWith("<?php", File.ReadAllText(Path.Combine(Root, "web", "config.php")))
        Finally
            Ftpd.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' An FTP folder whose name also stands in the host ("127" in 127.0.0.1): the upload still
    ''' goes to that host.
    ''' </summary>
    <Fact>
    Public Sub ConfigIsUploadedToAFolderNamedLikePartOfTheHost()
        Dim Root As String = Path.Combine(Dir, "ftp")
        Directory.CreateDirectory(Path.Combine(Root, "127"))
        Dim Port As Integer = FreePort()
        Dim Conf As String = Path.Combine(Dir, "vsftpd.conf")
        File.WriteAllLines(Conf, {"listen=YES", "listen_address=127.0.0.1", "listen_port=" & Port, "background=NO",
                                  "anonymous_enable=YES", "no_anon_password=YES", "anon_root=" & Root, "write_enable=YES",
                                  "anon_upload_enable=YES", "anon_mkdir_write_enable=YES", "anon_other_write_enable=YES",
                                  "local_enable=NO", "pasv_enable=YES", "pasv_address=127.0.0.1", "seccomp_sandbox=NO",
                                  "secure_chroot_dir=/var/run/vsftpd/empty"})
        Shell("chmod 755 " & Root & " " & Dir, AppWinStyle.Hide, True)
        Shell("chmod 777 " & Path.Combine(Root, "127"), AppWinStyle.Hide, True)
        Dim Ftpd As Process = Process.Start("/usr/sbin/vsftpd", Conf)
        Try
            Threading.Thread.Sleep(500)
            OnWindowThread(Sub()
                               Dim F = SettingsWindow(MainWindow())
                               F.WEBPath.Text = "ftp://127.0.0.1:" & Port & "/127"
                               F.FTP.Checked = True
                               Dialog(Of FTP_Crendetial)(Sub() Click(F, "FTP_Click", F.FTP),
                                                         Sub(W)
                                                             W.LoginText.Text = "anonymous"
                                                             W.PassText.Text = "billing@"
                                                             W.Button1.PerformClick()
                                                         End Sub)
                               MessageShown(Sub() Press(F.Button31))
                           End Sub)
            Assert.StartsWith("<?php", File.ReadAllText(Path.Combine(Root, "127", "config.php")))
        Finally
            Ftpd.Kill()
        End Try
    End Sub

    Private Shared Sub Click(F As Form, Handler As String, Sender As Object)
        F.GetType.GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {Sender, EventArgs.Empty})
    End Sub

End Class
