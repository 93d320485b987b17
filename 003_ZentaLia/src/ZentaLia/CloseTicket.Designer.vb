Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CloseTicket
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CloseTicket))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FilesAndObjects = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.SMSgroup = New System.Windows.Forms.GroupBox()
        Me.SMStext = New System.Windows.Forms.TextBox()
        Me.CommentBox = New System.Windows.Forms.GroupBox()
        Me.ManyUsersPanel2 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ManyUsersPanel = New System.Windows.Forms.Panel()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Comment2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TelPanel = New System.Windows.Forms.Panel()
        Me.MobTel = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Agent_Trigger = New System.Windows.Forms.CheckBox()
        Me.Mail_Trigger = New System.Windows.Forms.CheckBox()
        Me.SMS_Trigger = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SMSgroup.SuspendLayout()
        Me.CommentBox.SuspendLayout()
        Me.ManyUsersPanel2.SuspendLayout()
        Me.ManyUsersPanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TelPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.ToolTip1.SetToolTip(Me.CButton, resources.GetString("CButton.ToolTip"))
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.ToolTip1.SetToolTip(Me.OKButton, resources.GetString("OKButton.ToolTip"))
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox1.Name = "CheckBox1"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, resources.GetString("CheckBox1.ToolTip"))
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.FilesAndObjects)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'FilesAndObjects
        '
        resources.ApplyResources(Me.FilesAndObjects, "FilesAndObjects")
        Me.FilesAndObjects.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FilesAndObjects.Image = My.Resources.Resources.page_attach_3432
        Me.FilesAndObjects.Name = "FilesAndObjects"
        Me.ToolTip1.SetToolTip(Me.FilesAndObjects, resources.GetString("FilesAndObjects.ToolTip"))
        Me.FilesAndObjects.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox2.Name = "CheckBox2"
        Me.ToolTip1.SetToolTip(Me.CheckBox2, resources.GetString("CheckBox2.ToolTip"))
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'SMSgroup
        '
        resources.ApplyResources(Me.SMSgroup, "SMSgroup")
        Me.SMSgroup.Controls.Add(Me.SMStext)
        Me.SMSgroup.Name = "SMSgroup"
        Me.SMSgroup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.SMSgroup, resources.GetString("SMSgroup.ToolTip"))
        '
        'SMStext
        '
        resources.ApplyResources(Me.SMStext, "SMStext")
        Me.SMStext.Name = "SMStext"
        Me.ToolTip1.SetToolTip(Me.SMStext, resources.GetString("SMStext.ToolTip"))
        '
        'CommentBox
        '
        resources.ApplyResources(Me.CommentBox, "CommentBox")
        Me.CommentBox.Controls.Add(Me.ManyUsersPanel2)
        Me.CommentBox.Controls.Add(Me.ManyUsersPanel)
        Me.CommentBox.Controls.Add(Me.Label2)
        Me.CommentBox.Controls.Add(Me.Comment2)
        Me.CommentBox.Controls.Add(Me.Label5)
        Me.CommentBox.Controls.Add(Me.Comment)
        Me.CommentBox.Name = "CommentBox"
        Me.CommentBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.CommentBox, resources.GetString("CommentBox.ToolTip"))
        '
        'ManyUsersPanel2
        '
        resources.ApplyResources(Me.ManyUsersPanel2, "ManyUsersPanel2")
        Me.ManyUsersPanel2.Controls.Add(Me.Button1)
        Me.ManyUsersPanel2.Name = "ManyUsersPanel2"
        Me.ToolTip1.SetToolTip(Me.ManyUsersPanel2, resources.GetString("ManyUsersPanel2.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.mapset_edit_8245
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ManyUsersPanel
        '
        resources.ApplyResources(Me.ManyUsersPanel, "ManyUsersPanel")
        Me.ManyUsersPanel.Controls.Add(Me.Button15)
        Me.ManyUsersPanel.Name = "ManyUsersPanel"
        Me.ToolTip1.SetToolTip(Me.ManyUsersPanel, resources.GetString("ManyUsersPanel.ToolTip"))
        '
        'Button15
        '
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.Image = My.Resources.Resources.mapset_edit_8245
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'Comment2
        '
        resources.ApplyResources(Me.Comment2, "Comment2")
        Me.Comment2.Name = "Comment2"
        Me.ToolTip1.SetToolTip(Me.Comment2, resources.GetString("Comment2.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Comment
        '
        resources.ApplyResources(Me.Comment, "Comment")
        Me.Comment.Name = "Comment"
        Me.ToolTip1.SetToolTip(Me.Comment, resources.GetString("Comment.ToolTip"))
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.TelPanel)
        Me.GroupBox2.Controls.Add(Me.Agent_Trigger)
        Me.GroupBox2.Controls.Add(Me.Mail_Trigger)
        Me.GroupBox2.Controls.Add(Me.SMS_Trigger)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'TelPanel
        '
        resources.ApplyResources(Me.TelPanel, "TelPanel")
        Me.TelPanel.Controls.Add(Me.MobTel)
        Me.TelPanel.Controls.Add(Me.Label3)
        Me.TelPanel.Name = "TelPanel"
        Me.ToolTip1.SetToolTip(Me.TelPanel, resources.GetString("TelPanel.ToolTip"))
        '
        'MobTel
        '
        Me.MobTel.AcceptsTab = True
        resources.ApplyResources(Me.MobTel, "MobTel")
        Me.MobTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MobTel.Name = "MobTel"
        Me.ToolTip1.SetToolTip(Me.MobTel, resources.GetString("MobTel.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Agent_Trigger
        '
        resources.ApplyResources(Me.Agent_Trigger, "Agent_Trigger")
        Me.Agent_Trigger.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Agent_Trigger.Name = "Agent_Trigger"
        Me.ToolTip1.SetToolTip(Me.Agent_Trigger, resources.GetString("Agent_Trigger.ToolTip"))
        Me.Agent_Trigger.UseVisualStyleBackColor = True
        '
        'Mail_Trigger
        '
        resources.ApplyResources(Me.Mail_Trigger, "Mail_Trigger")
        Me.Mail_Trigger.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mail_Trigger.Name = "Mail_Trigger"
        Me.ToolTip1.SetToolTip(Me.Mail_Trigger, resources.GetString("Mail_Trigger.ToolTip"))
        Me.Mail_Trigger.UseVisualStyleBackColor = True
        '
        'SMS_Trigger
        '
        resources.ApplyResources(Me.SMS_Trigger, "SMS_Trigger")
        Me.SMS_Trigger.Checked = True
        Me.SMS_Trigger.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SMS_Trigger.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_Trigger.Name = "SMS_Trigger"
        Me.ToolTip1.SetToolTip(Me.SMS_Trigger, resources.GetString("SMS_Trigger.ToolTip"))
        Me.SMS_Trigger.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'CloseTicket
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.CommentBox)
        Me.Controls.Add(Me.SMSgroup)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "CloseTicket"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox1.ResumeLayout(False)
        Me.SMSgroup.ResumeLayout(False)
        Me.SMSgroup.PerformLayout()
        Me.CommentBox.ResumeLayout(False)
        Me.CommentBox.PerformLayout()
        Me.ManyUsersPanel2.ResumeLayout(False)
        Me.ManyUsersPanel.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TelPanel.ResumeLayout(False)
        Me.TelPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents SMSgroup As System.Windows.Forms.GroupBox
    Friend WithEvents SMStext As System.Windows.Forms.TextBox
    Friend WithEvents CommentBox As System.Windows.Forms.GroupBox
    Friend WithEvents Comment As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Agent_Trigger As System.Windows.Forms.CheckBox
    Friend WithEvents Mail_Trigger As System.Windows.Forms.CheckBox
    Friend WithEvents SMS_Trigger As System.Windows.Forms.CheckBox
    Friend WithEvents ManyUsersPanel As System.Windows.Forms.Panel
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Comment2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ManyUsersPanel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents MobTel As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TelPanel As System.Windows.Forms.Panel
    Friend WithEvents FilesAndObjects As System.Windows.Forms.Button
End Class
End Namespace
