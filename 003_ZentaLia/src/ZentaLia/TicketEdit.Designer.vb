Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TicketEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TicketEdit))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FilesAndObjects = New System.Windows.Forms.Button()
        Me.TicketText = New System.Windows.Forms.TextBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.AddMaster = New System.Windows.Forms.Button()
        Me.Master = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Theme = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ManyUsersPanel = New System.Windows.Forms.Panel()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button8 = New System.Windows.Forms.Button()
        Me.SMS_BTN = New System.Windows.Forms.Button()
        Me.ClientsBOX = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Comment2 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ManyUsersPanel2 = New System.Windows.Forms.Panel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Address = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Contract = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DropTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DropTimer2 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.ManyUsersPanel.SuspendLayout()
        Me.ManyUsersPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.FilesAndObjects)
        Me.GroupBox1.Controls.Add(Me.TicketText)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'FilesAndObjects
        '
        resources.ApplyResources(Me.FilesAndObjects, "FilesAndObjects")
        Me.FilesAndObjects.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FilesAndObjects.Image = Global.My.Resources.Resources.page_attach_3432
        Me.FilesAndObjects.Name = "FilesAndObjects"
        Me.ToolTip1.SetToolTip(Me.FilesAndObjects, resources.GetString("FilesAndObjects.ToolTip"))
        Me.FilesAndObjects.UseVisualStyleBackColor = True
        '
        'TicketText
        '
        resources.ApplyResources(Me.TicketText, "TicketText")
        Me.TicketText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TicketText.Name = "TicketText"
        Me.TicketText.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TicketText, resources.GetString("TicketText.ToolTip"))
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
        Me.OKButton.Image = Global.My.Resources.Resources.good_mark_3198
        Me.OKButton.Name = "OKButton"
        Me.ToolTip1.SetToolTip(Me.OKButton, resources.GetString("OKButton.ToolTip"))
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Comment
        '
        resources.ApplyResources(Me.Comment, "Comment")
        Me.Comment.Name = "Comment"
        Me.ToolTip1.SetToolTip(Me.Comment, resources.GetString("Comment.ToolTip"))
        '
        'AddMaster
        '
        resources.ApplyResources(Me.AddMaster, "AddMaster")
        Me.AddMaster.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddMaster.Name = "AddMaster"
        Me.AddMaster.TabStop = False
        Me.ToolTip1.SetToolTip(Me.AddMaster, resources.GetString("AddMaster.ToolTip"))
        Me.AddMaster.UseVisualStyleBackColor = True
        '
        'Master
        '
        resources.ApplyResources(Me.Master, "Master")
        Me.Master.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Master.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Master.FormattingEnabled = True
        Me.Master.Items.AddRange(New Object() {resources.GetString("Master.Items"), resources.GetString("Master.Items1"), resources.GetString("Master.Items2")})
        Me.Master.Name = "Master"
        Me.ToolTip1.SetToolTip(Me.Master, resources.GetString("Master.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Theme
        '
        resources.ApplyResources(Me.Theme, "Theme")
        Me.Theme.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Theme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Theme.FormattingEnabled = True
        Me.Theme.Items.AddRange(New Object() {resources.GetString("Theme.Items"), resources.GetString("Theme.Items1"), resources.GetString("Theme.Items2")})
        Me.Theme.Name = "Theme"
        Me.ToolTip1.SetToolTip(Me.Theme, resources.GetString("Theme.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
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
        Me.Button15.Image = Global.My.Resources.Resources.mapset_edit_8245
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button8
        '
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = Global.My.Resources.Resources.refresh_16
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'SMS_BTN
        '
        resources.ApplyResources(Me.SMS_BTN, "SMS_BTN")
        Me.SMS_BTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_BTN.Image = Global.My.Resources.Resources.message_edit
        Me.SMS_BTN.Name = "SMS_BTN"
        Me.ToolTip1.SetToolTip(Me.SMS_BTN, resources.GetString("SMS_BTN.ToolTip"))
        Me.SMS_BTN.UseVisualStyleBackColor = True
        '
        'ClientsBOX
        '
        resources.ApplyResources(Me.ClientsBOX, "ClientsBOX")
        Me.ClientsBOX.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ClientsBOX.CausesValidation = False
        Me.ClientsBOX.Cursor = System.Windows.Forms.Cursors.Default
        Me.ClientsBOX.DropDownHeight = 300
        Me.ClientsBOX.Name = "ClientsBOX"
        Me.ClientsBOX.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ClientsBOX, resources.GetString("ClientsBOX.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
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
        'ManyUsersPanel2
        '
        resources.ApplyResources(Me.ManyUsersPanel2, "ManyUsersPanel2")
        Me.ManyUsersPanel2.Controls.Add(Me.Button2)
        Me.ManyUsersPanel2.Name = "ManyUsersPanel2"
        Me.ToolTip1.SetToolTip(Me.ManyUsersPanel2, resources.GetString("ManyUsersPanel2.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = Global.My.Resources.Resources.mapset_edit_8245
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Address
        '
        Me.Address.AcceptsTab = True
        resources.ApplyResources(Me.Address, "Address")
        Me.Address.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Address.Name = "Address"
        Me.ToolTip1.SetToolTip(Me.Address, resources.GetString("Address.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Contract
        '
        Me.Contract.AcceptsTab = True
        resources.ApplyResources(Me.Contract, "Contract")
        Me.Contract.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Contract.Name = "Contract"
        Me.Contract.ReadOnly = True
        Me.ToolTip1.SetToolTip(Me.Contract, resources.GetString("Contract.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'DropTimer
        '
        Me.DropTimer.Interval = 1
        '
        'DropTimer2
        '
        Me.DropTimer2.Enabled = True
        Me.DropTimer2.Interval = 1
        '
        'TicketEdit
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.SMS_BTN)
        Me.Controls.Add(Me.Contract)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Address)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ManyUsersPanel2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ClientsBOX)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ManyUsersPanel)
        Me.Controls.Add(Me.Comment)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.AddMaster)
        Me.Controls.Add(Me.Master)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Theme)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Comment2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "TicketEdit"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ManyUsersPanel.ResumeLayout(False)
        Me.ManyUsersPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Comment As System.Windows.Forms.TextBox
    Friend WithEvents AddMaster As System.Windows.Forms.Button
    Friend WithEvents Master As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Theme As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ManyUsersPanel As System.Windows.Forms.Panel
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents TicketText As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ClientsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Comment2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ManyUsersPanel2 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents DropTimer As System.Windows.Forms.Timer
    Friend WithEvents Address As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents DropTimer2 As System.Windows.Forms.Timer
    Friend WithEvents Contract As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents SMS_BTN As System.Windows.Forms.Button
    Friend WithEvents FilesAndObjects As System.Windows.Forms.Button
End Class
End Namespace
