<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TicketEdit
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
        Me.ClientsLabel = New System.Windows.Forms.Label()
        Me.ClientsBOX = New System.Windows.Forms.ComboBox()
        Me.Contract = New System.Windows.Forms.TextBox()
        Me.ThemeLabel = New System.Windows.Forms.Label()
        Me.Theme = New System.Windows.Forms.ComboBox()
        Me.MasterLabel = New System.Windows.Forms.Label()
        Me.Master = New System.Windows.Forms.ComboBox()
        Me.AddressLabel = New System.Windows.Forms.Label()
        Me.Address = New System.Windows.Forms.TextBox()
        Me.TicketHistory = New System.Windows.Forms.TextBox()
        Me.TextLabel = New System.Windows.Forms.Label()
        Me.TicketText = New System.Windows.Forms.TextBox()
        Me.CommentLabel = New System.Windows.Forms.Label()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.ManyUsersPanel = New System.Windows.Forms.Panel()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Comment2Label = New System.Windows.Forms.Label()
        Me.Comment2 = New System.Windows.Forms.TextBox()
        Me.ManyUsersPanel2 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.AlertTime = New System.Windows.Forms.CheckBox()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.HH = New System.Windows.Forms.TextBox()
        Me.MM = New System.Windows.Forms.TextBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.FilesAndObjects = New System.Windows.Forms.Button()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.ManyUsersPanel.SuspendLayout()
        Me.ManyUsersPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ClientsLabel
        '
        Me.ClientsLabel.AutoSize = True
        Me.ClientsLabel.Location = New System.Drawing.Point(10, 11)
        Me.ClientsLabel.Name = "ClientsLabel"
        '
        'ClientsBOX
        '
        Me.ClientsBOX.Location = New System.Drawing.Point(120, 8)
        Me.ClientsBOX.Name = "ClientsBOX"
        Me.ClientsBOX.Width = 250
        '
        'Contract
        '
        Me.Contract.Location = New System.Drawing.Point(380, 8)
        Me.Contract.Name = "Contract"
        Me.Contract.Width = 170
        Me.Contract.ReadOnly = True
        '
        'ThemeLabel
        '
        Me.ThemeLabel.AutoSize = True
        Me.ThemeLabel.Location = New System.Drawing.Point(10, 39)
        Me.ThemeLabel.Name = "ThemeLabel"
        '
        'Theme
        '
        Me.Theme.Location = New System.Drawing.Point(120, 36)
        Me.Theme.Name = "Theme"
        Me.Theme.Width = 250
        '
        'MasterLabel
        '
        Me.MasterLabel.AutoSize = True
        Me.MasterLabel.Location = New System.Drawing.Point(10, 67)
        Me.MasterLabel.Name = "MasterLabel"
        '
        'Master
        '
        Me.Master.Location = New System.Drawing.Point(120, 64)
        Me.Master.Name = "Master"
        Me.Master.Width = 250
        '
        'AddressLabel
        '
        Me.AddressLabel.AutoSize = True
        Me.AddressLabel.Location = New System.Drawing.Point(10, 95)
        Me.AddressLabel.Name = "AddressLabel"
        '
        'Address
        '
        Me.Address.Location = New System.Drawing.Point(120, 92)
        Me.Address.Name = "Address"
        Me.Address.Width = 430
        '
        'TicketHistory
        '
        Me.TicketHistory.Location = New System.Drawing.Point(10, 120)
        Me.TicketHistory.Name = "TicketHistory"
        Me.TicketHistory.Size = New System.Drawing.Size(540, 120)
        Me.TicketHistory.Multiline = True
        Me.TicketHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'TextLabel
        '
        Me.TextLabel.AutoSize = True
        Me.TextLabel.Location = New System.Drawing.Point(10, 246)
        Me.TextLabel.Name = "TextLabel"
        '
        'TicketText
        '
        Me.TicketText.Location = New System.Drawing.Point(10, 262)
        Me.TicketText.Name = "TicketText"
        Me.TicketText.Size = New System.Drawing.Size(540, 70)
        Me.TicketText.Multiline = True
        Me.TicketText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'CommentLabel
        '
        Me.CommentLabel.AutoSize = True
        Me.CommentLabel.Location = New System.Drawing.Point(10, 341)
        Me.CommentLabel.Name = "CommentLabel"
        '
        'Comment
        '
        Me.Comment.Location = New System.Drawing.Point(120, 338)
        Me.Comment.Name = "Comment"
        Me.Comment.Width = 430
        '
        'ManyUsersPanel
        '
        Me.ManyUsersPanel.Location = New System.Drawing.Point(120, 338)
        Me.ManyUsersPanel.Name = "ManyUsersPanel"
        Me.ManyUsersPanel.Size = New System.Drawing.Size(430, 20)
        Me.ManyUsersPanel.Controls.Add(Me.Button15)
        '
        'Button15
        '
        Me.Button15.Name = "Button15"
        Me.Button15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button15.Text = "..."
        '
        'Comment2Label
        '
        Me.Comment2Label.AutoSize = True
        Me.Comment2Label.Location = New System.Drawing.Point(10, 367)
        Me.Comment2Label.Name = "Comment2Label"
        '
        'Comment2
        '
        Me.Comment2.Location = New System.Drawing.Point(120, 364)
        Me.Comment2.Name = "Comment2"
        Me.Comment2.Width = 430
        '
        'ManyUsersPanel2
        '
        Me.ManyUsersPanel2.Location = New System.Drawing.Point(120, 364)
        Me.ManyUsersPanel2.Name = "ManyUsersPanel2"
        Me.ManyUsersPanel2.Size = New System.Drawing.Size(430, 20)
        Me.ManyUsersPanel2.Controls.Add(Me.Button2)
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button2.Text = "..."
        '
        'AlertTime
        '
        Me.AlertTime.AutoSize = True
        Me.AlertTime.Location = New System.Drawing.Point(10, 392)
        Me.AlertTime.Name = "AlertTime"
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Location = New System.Drawing.Point(120, 392)
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.MaxSelectionCount = 1
        '
        'HH
        '
        Me.HH.Location = New System.Drawing.Point(320, 392)
        Me.HH.Name = "HH"
        Me.HH.Width = 30
        '
        'MM
        '
        Me.MM.Location = New System.Drawing.Point(356, 392)
        Me.MM.Name = "MM"
        Me.MM.Width = 30
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(10, 566)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(170, 28)
        Me.OKButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FilesAndObjects
        '
        Me.FilesAndObjects.Location = New System.Drawing.Point(190, 566)
        Me.FilesAndObjects.Name = "FilesAndObjects"
        Me.FilesAndObjects.Size = New System.Drawing.Size(130, 28)
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(380, 566)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(80, 28)
        Me.SaveButton.Text = "OK"
        '
        'CButton
        '
        Me.CButton.Location = New System.Drawing.Point(470, 566)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(80, 28)
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'TicketEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(560, 604)
        Me.Controls.Add(Me.ManyUsersPanel)
        Me.Controls.Add(Me.ManyUsersPanel2)
        Me.Controls.Add(Me.ClientsLabel)
        Me.Controls.Add(Me.ClientsBOX)
        Me.Controls.Add(Me.Contract)
        Me.Controls.Add(Me.ThemeLabel)
        Me.Controls.Add(Me.Theme)
        Me.Controls.Add(Me.MasterLabel)
        Me.Controls.Add(Me.Master)
        Me.Controls.Add(Me.AddressLabel)
        Me.Controls.Add(Me.Address)
        Me.Controls.Add(Me.TicketHistory)
        Me.Controls.Add(Me.TextLabel)
        Me.Controls.Add(Me.TicketText)
        Me.Controls.Add(Me.CommentLabel)
        Me.Controls.Add(Me.Comment)
        Me.Controls.Add(Me.Comment2Label)
        Me.Controls.Add(Me.Comment2)
        Me.Controls.Add(Me.AlertTime)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.Controls.Add(Me.HH)
        Me.Controls.Add(Me.MM)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.FilesAndObjects)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.CButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TicketEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ManyUsersPanel.ResumeLayout(False)
        Me.ManyUsersPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ClientsLabel As System.Windows.Forms.Label
    Friend WithEvents ClientsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Contract As System.Windows.Forms.TextBox
    Friend WithEvents ThemeLabel As System.Windows.Forms.Label
    Friend WithEvents Theme As System.Windows.Forms.ComboBox
    Friend WithEvents MasterLabel As System.Windows.Forms.Label
    Friend WithEvents Master As System.Windows.Forms.ComboBox
    Friend WithEvents AddressLabel As System.Windows.Forms.Label
    Friend WithEvents Address As System.Windows.Forms.TextBox
    Friend WithEvents TicketHistory As System.Windows.Forms.TextBox
    Friend WithEvents TextLabel As System.Windows.Forms.Label
    Friend WithEvents TicketText As System.Windows.Forms.TextBox
    Friend WithEvents CommentLabel As System.Windows.Forms.Label
    Friend WithEvents Comment As System.Windows.Forms.TextBox
    Friend WithEvents ManyUsersPanel As System.Windows.Forms.Panel
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Comment2Label As System.Windows.Forms.Label
    Friend WithEvents Comment2 As System.Windows.Forms.TextBox
    Friend WithEvents ManyUsersPanel2 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents AlertTime As System.Windows.Forms.CheckBox
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents HH As System.Windows.Forms.TextBox
    Friend WithEvents MM As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents FilesAndObjects As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
