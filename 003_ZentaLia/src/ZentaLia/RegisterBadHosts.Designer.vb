Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegisterBadHosts
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegisterBadHosts))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NewBadHostsWithoutIPs = New System.Windows.Forms.CheckBox()
        Me.NewBadHostsWithoutDomains = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.BadHostsComment = New System.Windows.Forms.TextBox()
        Me.AutoBadHostsGroup = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PEM_FilePath = New System.Windows.Forms.TextBox()
        Me.SelectDBFolder = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.SSLPath = New System.Windows.Forms.TextBox()
        Me.BadHost_Email = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BadHost_OGRN = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BadHost_INN = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BadHost_Operator = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AutoBadHosts = New System.Windows.Forms.RadioButton()
        Me.ManualBadHosts = New System.Windows.Forms.RadioButton()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ImportBadHostsRegistry = New System.Windows.Forms.CheckBox()
        Me.ImportRegistryPanel = New System.Windows.Forms.GroupBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.AutoBadHostsGroup.SuspendLayout()
        Me.ImportRegistryPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.NewBadHostsWithoutIPs)
        Me.GroupBox1.Controls.Add(Me.NewBadHostsWithoutDomains)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.BadHostsComment)
        Me.GroupBox1.Controls.Add(Me.AutoBadHostsGroup)
        Me.GroupBox1.Controls.Add(Me.AutoBadHosts)
        Me.GroupBox1.Controls.Add(Me.ManualBadHosts)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'NewBadHostsWithoutIPs
        '
        resources.ApplyResources(Me.NewBadHostsWithoutIPs, "NewBadHostsWithoutIPs")
        Me.NewBadHostsWithoutIPs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NewBadHostsWithoutIPs.Name = "NewBadHostsWithoutIPs"
        Me.NewBadHostsWithoutIPs.UseVisualStyleBackColor = True
        '
        'NewBadHostsWithoutDomains
        '
        resources.ApplyResources(Me.NewBadHostsWithoutDomains, "NewBadHostsWithoutDomains")
        Me.NewBadHostsWithoutDomains.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NewBadHostsWithoutDomains.Name = "NewBadHostsWithoutDomains"
        Me.NewBadHostsWithoutDomains.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Name = "Label7"
        Me.Label7.Tag = "http://hostslist.example/blacklist/"
        '
        'BadHostsComment
        '
        resources.ApplyResources(Me.BadHostsComment, "BadHostsComment")
        Me.BadHostsComment.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.BadHostsComment.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BadHostsComment.Name = "BadHostsComment"
        Me.BadHostsComment.ReadOnly = True
        '
        'AutoBadHostsGroup
        '
        Me.AutoBadHostsGroup.Controls.Add(Me.Label6)
        Me.AutoBadHostsGroup.Controls.Add(Me.TextBox1)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label12)
        Me.AutoBadHostsGroup.Controls.Add(Me.TextBox2)
        Me.AutoBadHostsGroup.Controls.Add(Me.Button4)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label5)
        Me.AutoBadHostsGroup.Controls.Add(Me.PEM_FilePath)
        Me.AutoBadHostsGroup.Controls.Add(Me.SelectDBFolder)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label10)
        Me.AutoBadHostsGroup.Controls.Add(Me.SSLPath)
        Me.AutoBadHostsGroup.Controls.Add(Me.BadHost_Email)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label4)
        Me.AutoBadHostsGroup.Controls.Add(Me.BadHost_OGRN)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label3)
        Me.AutoBadHostsGroup.Controls.Add(Me.BadHost_INN)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label2)
        Me.AutoBadHostsGroup.Controls.Add(Me.BadHost_Operator)
        Me.AutoBadHostsGroup.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.AutoBadHostsGroup, "AutoBadHostsGroup")
        Me.AutoBadHostsGroup.Name = "AutoBadHostsGroup"
        Me.AutoBadHostsGroup.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Name = "Label6"
        Me.Label6.Tag = ""
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Name = "Label12"
        Me.Label12.Tag = "https://web.archive.org/web/20150817114244/http://hostslist.example/blacklist/"
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Image = My.Resources.Resources.folder_open
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'PEM_FilePath
        '
        Me.PEM_FilePath.BackColor = System.Drawing.Color.LightGray
        Me.PEM_FilePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PEM_FilePath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.PEM_FilePath.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PEM_FilePath, "PEM_FilePath")
        Me.PEM_FilePath.Name = "PEM_FilePath"
        Me.PEM_FilePath.ReadOnly = True
        Me.PEM_FilePath.TabStop = False
        '
        'SelectDBFolder
        '
        Me.SelectDBFolder.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SelectDBFolder, "SelectDBFolder")
        Me.SelectDBFolder.Image = My.Resources.Resources.folder_open
        Me.SelectDBFolder.Name = "SelectDBFolder"
        Me.SelectDBFolder.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'SSLPath
        '
        Me.SSLPath.BackColor = System.Drawing.Color.LightGray
        Me.SSLPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SSLPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SSLPath.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.SSLPath, "SSLPath")
        Me.SSLPath.Name = "SSLPath"
        Me.SSLPath.ReadOnly = True
        Me.SSLPath.TabStop = False
        '
        'BadHost_Email
        '
        Me.BadHost_Email.AcceptsTab = True
        Me.BadHost_Email.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BadHost_Email, "BadHost_Email")
        Me.BadHost_Email.Name = "BadHost_Email"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'BadHost_OGRN
        '
        Me.BadHost_OGRN.AcceptsTab = True
        Me.BadHost_OGRN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BadHost_OGRN, "BadHost_OGRN")
        Me.BadHost_OGRN.Name = "BadHost_OGRN"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'BadHost_INN
        '
        Me.BadHost_INN.AcceptsTab = True
        Me.BadHost_INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BadHost_INN, "BadHost_INN")
        Me.BadHost_INN.Name = "BadHost_INN"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'BadHost_Operator
        '
        Me.BadHost_Operator.AcceptsTab = True
        Me.BadHost_Operator.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BadHost_Operator, "BadHost_Operator")
        Me.BadHost_Operator.Name = "BadHost_Operator"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'AutoBadHosts
        '
        Me.AutoBadHosts.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AutoBadHosts, "AutoBadHosts")
        Me.AutoBadHosts.Name = "AutoBadHosts"
        Me.AutoBadHosts.TabStop = True
        Me.AutoBadHosts.UseVisualStyleBackColor = True
        '
        'ManualBadHosts
        '
        resources.ApplyResources(Me.ManualBadHosts, "ManualBadHosts")
        Me.ManualBadHosts.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ManualBadHosts.Name = "ManualBadHosts"
        Me.ManualBadHosts.TabStop = True
        Me.ManualBadHosts.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.refresh_16
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Name = "Button1"
        Me.Button1.TabStop = False
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ImportBadHostsRegistry
        '
        resources.ApplyResources(Me.ImportBadHostsRegistry, "ImportBadHostsRegistry")
        Me.ImportBadHostsRegistry.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ImportBadHostsRegistry.Name = "ImportBadHostsRegistry"
        Me.ImportBadHostsRegistry.UseVisualStyleBackColor = True
        '
        'ImportRegistryPanel
        '
        Me.ImportRegistryPanel.Controls.Add(Me.CheckBox2)
        Me.ImportRegistryPanel.Controls.Add(Me.CheckBox1)
        resources.ApplyResources(Me.ImportRegistryPanel, "ImportRegistryPanel")
        Me.ImportRegistryPanel.Name = "ImportRegistryPanel"
        Me.ImportRegistryPanel.TabStop = False
        '
        'CheckBox2
        '
        resources.ApplyResources(Me.CheckBox2, "CheckBox2")
        Me.CheckBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox2.Name = "CheckBox2"
        Me.ToolTip1.SetToolTip(Me.CheckBox2, resources.GetString("CheckBox2.ToolTip"))
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckBox1.Name = "CheckBox1"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, resources.GetString("CheckBox1.ToolTip"))
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'RegisterBadHosts
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.ImportBadHostsRegistry)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ImportRegistryPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegisterBadHosts"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.AutoBadHostsGroup.ResumeLayout(False)
        Me.AutoBadHostsGroup.PerformLayout()
        Me.ImportRegistryPanel.ResumeLayout(False)
        Me.ImportRegistryPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents BadHostsComment As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ImportBadHostsRegistry As System.Windows.Forms.CheckBox
    Friend WithEvents ImportRegistryPanel As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents AutoBadHosts As System.Windows.Forms.RadioButton
    Friend WithEvents ManualBadHosts As System.Windows.Forms.RadioButton
    Friend WithEvents AutoBadHostsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BadHost_Email As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BadHost_OGRN As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BadHost_INN As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BadHost_Operator As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SelectDBFolder As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents SSLPath As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PEM_FilePath As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NewBadHostsWithoutDomains As System.Windows.Forms.CheckBox
    Friend WithEvents NewBadHostsWithoutIPs As System.Windows.Forms.CheckBox
End Class
End Namespace
