Imports System.IO
Imports System.Reflection
Imports System.Security.Principal

''' <summary>
''' The installer's system work (the WinCore object): runtime check and install, first start,
''' update, service commands.
''' </summary>
Friend Class WinuxCore

    ''' <summary>
    ''' True when "dotnet --info" lists a .NET or Windows Desktop runtime whose version starts with
    ''' Ver ("" = any version). If the check itself fails, the runtime is taken as present.
    ''' </summary>
    Friend Function DetectNetCore(Ver As String) As Boolean
        Try
            Dim Info As New ProcessStartInfo("dotnet", "--info")
            Info.RedirectStandardOutput = True
            Info.UseShellExecute = False
            Info.CreateNoWindow = True
            Dim s As String
            Using Proc As Process = Process.Start(Info)
                s = Proc.StandardOutput.ReadToEnd
            End Using
            Return s.Contains("Microsoft.NETCore.App " & Ver) Or s.Contains("Microsoft.WindowsDesktop.App " & Ver)
        Catch
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens the runtime install dialog; Fast starts the install without a click.
    ''' </summary>
    Friend Sub InstallNet(Quit As Boolean, Optional Fast As Boolean = False, Optional Owner As Object = Nothing)
        Try
            If Not IsIadmin() Then
                GetYesOrNo(Strings(612), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
                End
            End If
            Dim F As New NetInstall
            F.Quit = Quit
            F.AutoStart = Fast
            F.ShowDialog()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the web files the installer needs that are missing from WebDir.
    ''' </summary>
    Friend Sub CheckFilesHelth(WebDir As String)
        Try
            For Each F As String In {"index.php", "version.php"}
                If Not File.Exists(PreparePath(WebDir & "\" & F)) Then WriteToLog("File not found: " & WebDir & "\" & F)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' First start: language, licence agreement (declining ends the program with -1), then the
    ''' same install steps as an update.
    ''' </summary>
    Friend Sub DoFirstStart()
        Try
            Using L As New LNG
                L.ShowDialog()
            End Using
            Using LD As New LicenseDialog
                LD.ShowDialog()
            End Using
            UpdateService(True, True)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the web files when AutoUpdateWEB is set (local folder, FTP or SFTP by
    ''' ConfigPathType), then shows the countdown window, which starts the services again.
    ''' </summary>
    Friend Sub UpdateService(Optional Force As Boolean = False, Optional CloseAfterUpdate As Boolean = True)
        Try
            If MyParams.AutoUpdateWEB And MyParams.WEBFolder.Length > 2 Then
                Using PF As New ProgressForm
                    PF.BILL_DIR = ExecutablePath & "web\"
                    PF.WEB_PATH = MyParams.WEBFolder
                    Select Case MyParams.ConfigPathType
                        Case Settings.ConfigPathTypeInfo.FTP
                            PF.FTP_Login = MyParams.WEB_FTP_Login
                            PF.FTP_Pass = MyParams.WEB_FTP_Pass
                        Case Settings.ConfigPathTypeInfo.SFTP
                            PF.FTP_Login = MyParams.WEB_FTP_Login
                            PF.FTP_Pass = MyParams.WEB_FTP_Pass
                            PF.SFTP_Path = MyParams.SFTP_Path
                    End Select
                    PF.ShowDialog()
                End Using
            End If
            Dim F As New UpdService
            F.CloseAU = CloseAfterUpdate
            F.Timer1.Enabled = True
            F.ShowDialog()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a command line; Wait blocks until it exits (Timeout -1 = no limit).
    ''' </summary>
    Friend Sub WinShell(CMD As String, Optional ByVal Style As AppWinStyle = AppWinStyle.Hide, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1)
        Shell(CMD, Style, Wait, Timeout)
    End Sub

    ''' <summary>
    ''' Apache's installer is not part of this program: an Apache service that exists is
    ''' restarted, otherwise the lack is logged.
    ''' </summary>
    Friend Sub InstallApache(Quit As Boolean, FindedService As Boolean, Optional AutoStart As Object = Nothing)
        Try
            If Not IsIadmin() Then
                GetYesOrNo(Strings(612), "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                Exit Sub
            End If
            If FindedService Then
                WinShell("NET STOP Apache2.2", AppWinStyle.Hide, True, -1)
                WinShell("NET START Apache2.2", AppWinStyle.Hide, True, -1)
            Else
                WriteToLog("Apache service not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' As InstallApache, for MySQL.
    ''' </summary>
    Friend Sub InstallMySLQ(Quit As Boolean, FindedService As Boolean, Optional AutoStart As Object = Nothing)
        Try
            If Not IsIadmin() Then
                GetYesOrNo(Strings(612), "", MsgBoxStyle.Exclamation, -1, False, DialogResult.OK)
                Exit Sub
            End If
            If FindedService Then
                WinShell("NET STOP MySQL", AppWinStyle.Hide, True, -1)
                WinShell("NET START MySQL", AppWinStyle.Hide, True, -1)
            Else
                WriteToLog("MySQL service not found!")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Friend Function FindApacheServer() As Boolean
        On Error Resume Next
        Dim services() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()
        For Each service As System.ServiceProcess.ServiceController In services
            If service.DisplayName.ToUpper().Contains("APACHE2.") Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Function FindMySQLServer() As Boolean
        On Error Resume Next
        Dim services() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()
        For Each service As System.ServiceProcess.ServiceController In services
            If service.DisplayName.ToUpper().Contains("MYSQL") Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Switches on the control's protected DoubleBuffered property.
    ''' </summary>
    Friend Sub EnableDoubleBuffer(Ctrl As Control)
        GetType(Control).GetProperty("DoubleBuffered", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Ctrl, True, Nothing)
    End Sub

    Friend Function IsIadmin() As Boolean
        Try
            Return New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
