Namespace ZentaLia
''' <summary>
''' The automatic backup settings: the daily time, what goes into the backup and where it is sent
''' (mail, a folder, FTP or SFTP), and how long backups are kept. The boxes are named after the
''' settings they edit; OK writes them back to MyParams.
''' </summary>
Friend Class AutoBackup

    Private Sub AutoBackup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With MyParams
                ' Only the time of day counts (SaveCFG_BG compares hour and minute).
                BackupTime.Value = Today.Add(.BackupTime.TimeOfDay)
                BackUPsaveTime.Value = Math.Max(BackUPsaveTime.Minimum, Math.Min(BackUPsaveTime.Maximum, .BackUPsaveTime))
                BackUpName.Text = .BackUpName
                UseDBBackup.Checked = .UseDBBackup
                UseObjectsDBbackup.Checked = .UseObjectsDBbackup
                BackupToEmail.Checked = .BackupToEmail
                BackupToFolder.Checked = .BackupToFolder
                BackupFolderPath.Text = .BackupFolderPath
                Backup_FTP.Checked = .Backup_FTP
                Backup_FTP_Path.Text = .Backup_FTP_Path
                Backup_FTP_Login.Text = .Backup_FTP_Login
                Backup_FTP_Pass.Text = .Backup_FTP_Pass
                Backup_FTP_PassiveMode.Checked = .Backup_FTP_PassiveMode
                FTP_BackupUseSFTP.Checked = .FTP_BackupUseSFTP
                FTP_BackupSFTPpath.Text = .FTP_BackupSFTPpath
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            With MyParams
                .BackupTime = BackupTime.Value
                .BackUPsaveTime = CInt(BackUPsaveTime.Value)
                .BackUpName = BackUpName.Text
                .UseDBBackup = UseDBBackup.Checked
                .UseObjectsDBbackup = UseObjectsDBbackup.Checked
                .BackupToEmail = BackupToEmail.Checked
                .BackupToFolder = BackupToFolder.Checked
                .BackupFolderPath = BackupFolderPath.Text
                .Backup_FTP = Backup_FTP.Checked
                .Backup_FTP_Path = Backup_FTP_Path.Text
                .Backup_FTP_Login = Backup_FTP_Login.Text
                .Backup_FTP_Pass = Backup_FTP_Pass.Text
                .Backup_FTP_PassiveMode = Backup_FTP_PassiveMode.Checked
                .FTP_BackupUseSFTP = FTP_BackupUseSFTP.Checked
                .FTP_BackupSFTPpath = FTP_BackupSFTPpath.Text
            End With
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BackupToFolder_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackupToFolder.CheckedChanged, Backup_FTP.CheckedChanged, FTP_BackupUseSFTP.CheckedChanged
        BackupFolderPath.Enabled = BackupToFolder.Checked
        Backup_FTP_Path.Enabled = Backup_FTP.Checked
        Backup_FTP_Login.Enabled = Backup_FTP.Checked
        Backup_FTP_Pass.Enabled = Backup_FTP.Checked
        Backup_FTP_PassiveMode.Enabled = Backup_FTP.Checked
        FTP_BackupUseSFTP.Enabled = Backup_FTP.Checked
        FTP_BackupSFTPpath.Enabled = Backup_FTP.Checked And FTP_BackupUseSFTP.Checked
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub AutoBackup_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
