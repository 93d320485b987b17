Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoBackup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BackupTime = New System.Windows.Forms.DateTimePicker()
        Me.BackUPsaveTime = New System.Windows.Forms.NumericUpDown()
        Me.BackUpName = New System.Windows.Forms.TextBox()
        Me.UseDBBackup = New System.Windows.Forms.CheckBox()
        Me.UseObjectsDBbackup = New System.Windows.Forms.CheckBox()
        Me.BackupToEmail = New System.Windows.Forms.CheckBox()
        Me.BackupToFolder = New System.Windows.Forms.CheckBox()
        Me.BackupFolderPath = New System.Windows.Forms.TextBox()
        Me.Backup_FTP = New System.Windows.Forms.CheckBox()
        Me.Backup_FTP_Path = New System.Windows.Forms.TextBox()
        Me.Backup_FTP_Login = New System.Windows.Forms.TextBox()
        Me.Backup_FTP_Pass = New System.Windows.Forms.TextBox()
        Me.Backup_FTP_PassiveMode = New System.Windows.Forms.CheckBox()
        Me.FTP_BackupUseSFTP = New System.Windows.Forms.CheckBox()
        Me.FTP_BackupSFTPpath = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'BackupTime
        '
        Me.BackupTime.CustomFormat = "HH:mm"
        Me.BackupTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.BackupTime.Location = New System.Drawing.Point(12, 12)
        Me.BackupTime.ShowUpDown = True
        Me.BackupTime.Size = New System.Drawing.Size(80, 20)
        Me.BackupTime.TabIndex = 0
        Me.BackupTime.Name = "BackupTime"
        '
        'BackUPsaveTime
        '
        Me.BackUPsaveTime.Location = New System.Drawing.Point(168, 12)
        Me.BackUPsaveTime.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.BackUPsaveTime.Size = New System.Drawing.Size(80, 20)
        Me.BackUPsaveTime.TabIndex = 1
        Me.BackUPsaveTime.Name = "BackUPsaveTime"
        '
        'BackUpName
        '
        Me.BackUpName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BackUpName.Location = New System.Drawing.Point(12, 38)
        Me.BackUpName.Size = New System.Drawing.Size(236, 20)
        Me.BackUpName.TabIndex = 2
        Me.BackUpName.Name = "BackUpName"
        '
        'UseDBBackup
        '
        Me.UseDBBackup.AutoSize = True
        Me.UseDBBackup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseDBBackup.Location = New System.Drawing.Point(12, 64)
        Me.UseDBBackup.Size = New System.Drawing.Size(15, 14)
        Me.UseDBBackup.TabIndex = 3
        Me.UseDBBackup.UseVisualStyleBackColor = True
        Me.UseDBBackup.Name = "UseDBBackup"
        '
        'UseObjectsDBbackup
        '
        Me.UseObjectsDBbackup.AutoSize = True
        Me.UseObjectsDBbackup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseObjectsDBbackup.Location = New System.Drawing.Point(12, 86)
        Me.UseObjectsDBbackup.Size = New System.Drawing.Size(15, 14)
        Me.UseObjectsDBbackup.TabIndex = 4
        Me.UseObjectsDBbackup.UseVisualStyleBackColor = True
        Me.UseObjectsDBbackup.Name = "UseObjectsDBbackup"
        '
        'BackupToEmail
        '
        Me.BackupToEmail.AutoSize = True
        Me.BackupToEmail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BackupToEmail.Location = New System.Drawing.Point(12, 108)
        Me.BackupToEmail.Size = New System.Drawing.Size(15, 14)
        Me.BackupToEmail.TabIndex = 5
        Me.BackupToEmail.UseVisualStyleBackColor = True
        Me.BackupToEmail.Name = "BackupToEmail"
        '
        'BackupToFolder
        '
        Me.BackupToFolder.AutoSize = True
        Me.BackupToFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BackupToFolder.Location = New System.Drawing.Point(12, 130)
        Me.BackupToFolder.Size = New System.Drawing.Size(15, 14)
        Me.BackupToFolder.TabIndex = 6
        Me.BackupToFolder.UseVisualStyleBackColor = True
        Me.BackupToFolder.Name = "BackupToFolder"
        '
        'BackupFolderPath
        '
        Me.BackupFolderPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BackupFolderPath.Location = New System.Drawing.Point(33, 127)
        Me.BackupFolderPath.Size = New System.Drawing.Size(215, 20)
        Me.BackupFolderPath.TabIndex = 7
        Me.BackupFolderPath.Name = "BackupFolderPath"
        '
        'Backup_FTP
        '
        Me.Backup_FTP.AutoSize = True
        Me.Backup_FTP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Backup_FTP.Location = New System.Drawing.Point(12, 156)
        Me.Backup_FTP.Size = New System.Drawing.Size(15, 14)
        Me.Backup_FTP.TabIndex = 8
        Me.Backup_FTP.UseVisualStyleBackColor = True
        Me.Backup_FTP.Name = "Backup_FTP"
        '
        'Backup_FTP_Path
        '
        Me.Backup_FTP_Path.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Backup_FTP_Path.Location = New System.Drawing.Point(33, 153)
        Me.Backup_FTP_Path.Size = New System.Drawing.Size(215, 20)
        Me.Backup_FTP_Path.TabIndex = 9
        Me.Backup_FTP_Path.Name = "Backup_FTP_Path"
        '
        'Backup_FTP_Login
        '
        Me.Backup_FTP_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Backup_FTP_Login.Location = New System.Drawing.Point(33, 182)
        Me.Backup_FTP_Login.Size = New System.Drawing.Size(105, 20)
        Me.Backup_FTP_Login.TabIndex = 10
        Me.Backup_FTP_Login.Name = "Backup_FTP_Login"
        '
        'Backup_FTP_Pass
        '
        Me.Backup_FTP_Pass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Backup_FTP_Pass.Location = New System.Drawing.Point(143, 182)
        Me.Backup_FTP_Pass.Size = New System.Drawing.Size(105, 20)
        Me.Backup_FTP_Pass.TabIndex = 11
        Me.Backup_FTP_Pass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Backup_FTP_Pass.Name = "Backup_FTP_Pass"
        '
        'Backup_FTP_PassiveMode
        '
        Me.Backup_FTP_PassiveMode.AutoSize = True
        Me.Backup_FTP_PassiveMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Backup_FTP_PassiveMode.Location = New System.Drawing.Point(33, 208)
        Me.Backup_FTP_PassiveMode.Size = New System.Drawing.Size(15, 14)
        Me.Backup_FTP_PassiveMode.TabIndex = 12
        Me.Backup_FTP_PassiveMode.UseVisualStyleBackColor = True
        Me.Backup_FTP_PassiveMode.Name = "Backup_FTP_PassiveMode"
        '
        'FTP_BackupUseSFTP
        '
        Me.FTP_BackupUseSFTP.AutoSize = True
        Me.FTP_BackupUseSFTP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FTP_BackupUseSFTP.Location = New System.Drawing.Point(33, 230)
        Me.FTP_BackupUseSFTP.Size = New System.Drawing.Size(15, 14)
        Me.FTP_BackupUseSFTP.TabIndex = 13
        Me.FTP_BackupUseSFTP.UseVisualStyleBackColor = True
        Me.FTP_BackupUseSFTP.Name = "FTP_BackupUseSFTP"
        '
        'FTP_BackupSFTPpath
        '
        Me.FTP_BackupSFTPpath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FTP_BackupSFTPpath.Location = New System.Drawing.Point(54, 227)
        Me.FTP_BackupSFTPpath.Size = New System.Drawing.Size(194, 20)
        Me.FTP_BackupSFTPpath.TabIndex = 14
        Me.FTP_BackupSFTPpath.Name = "FTP_BackupSFTPpath"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(142, 260)
        Me.Button1.Size = New System.Drawing.Size(50, 28)
        Me.Button1.TabIndex = 15
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(198, 260)
        Me.Button2.Size = New System.Drawing.Size(50, 28)
        Me.Button2.TabIndex = 16
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Name = "Button2"
        '
        'AutoBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(260, 300)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.FTP_BackupSFTPpath)
        Me.Controls.Add(Me.FTP_BackupUseSFTP)
        Me.Controls.Add(Me.Backup_FTP_PassiveMode)
        Me.Controls.Add(Me.Backup_FTP_Pass)
        Me.Controls.Add(Me.Backup_FTP_Login)
        Me.Controls.Add(Me.Backup_FTP_Path)
        Me.Controls.Add(Me.Backup_FTP)
        Me.Controls.Add(Me.BackupFolderPath)
        Me.Controls.Add(Me.BackupToFolder)
        Me.Controls.Add(Me.BackupToEmail)
        Me.Controls.Add(Me.UseObjectsDBbackup)
        Me.Controls.Add(Me.UseDBBackup)
        Me.Controls.Add(Me.BackUpName)
        Me.Controls.Add(Me.BackUPsaveTime)
        Me.Controls.Add(Me.BackupTime)
        Me.Name = "AutoBackup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BackupTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents BackUPsaveTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents BackUpName As System.Windows.Forms.TextBox
    Friend WithEvents UseDBBackup As System.Windows.Forms.CheckBox
    Friend WithEvents UseObjectsDBbackup As System.Windows.Forms.CheckBox
    Friend WithEvents BackupToEmail As System.Windows.Forms.CheckBox
    Friend WithEvents BackupToFolder As System.Windows.Forms.CheckBox
    Friend WithEvents BackupFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Backup_FTP As System.Windows.Forms.CheckBox
    Friend WithEvents Backup_FTP_Path As System.Windows.Forms.TextBox
    Friend WithEvents Backup_FTP_Login As System.Windows.Forms.TextBox
    Friend WithEvents Backup_FTP_Pass As System.Windows.Forms.TextBox
    Friend WithEvents Backup_FTP_PassiveMode As System.Windows.Forms.CheckBox
    Friend WithEvents FTP_BackupUseSFTP As System.Windows.Forms.CheckBox
    Friend WithEvents FTP_BackupSFTPpath As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
