Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailPay_Prefences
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailPay_Prefences))
        Me.MailTemplateGroup = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.EmailParamsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.IPsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.OnlinePayComm = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.EmailPaymentDeleteMailAfterRead = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.EmailPaymentReadInterval = New System.Windows.Forms.TextBox()
        Me.EmailPaymentLimit = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.PresetPanel = New System.Windows.Forms.Panel()
        Me.EmailPaymentPOP3_SSL = New System.Windows.Forms.CheckBox()
        Me.EmailPaymentPOP3_Port = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.EmailPaymentPOP3_Srv = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EmailPaymentPOP3_Pass = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EmailPaymentPOP3_Login = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.EmailPaymentTrustedSenders = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.EmailPaymentKeyWord = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.MailTemplateGroup.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.IPsContext.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PresetPanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MailTemplateGroup
        '
        resources.ApplyResources(Me.MailTemplateGroup, "MailTemplateGroup")
        Me.MailTemplateGroup.Controls.Add(Me.Label1)
        Me.MailTemplateGroup.Controls.Add(Me.ToolStrip3)
        Me.MailTemplateGroup.Controls.Add(Me.EmailParamsList)
        Me.MailTemplateGroup.Name = "MailTemplateGroup"
        Me.MailTemplateGroup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.MailTemplateGroup, resources.GetString("MailTemplateGroup.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'ToolStrip3
        '
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton8, Me.ToolStripButton9})
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolTip1.SetToolTip(Me.ToolStrip3, resources.GetString("ToolStrip3.ToolTip"))
        '
        'ToolStripButton7
        '
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripButton8
        '
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton8.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripButton9
        '
        resources.ApplyResources(Me.ToolStripButton9, "ToolStripButton9")
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton9.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton9.Name = "ToolStripButton9"
        '
        'EmailParamsList
        '
        resources.ApplyResources(Me.EmailParamsList, "EmailParamsList")
        Me.EmailParamsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.EmailParamsList.AllowColumnReorder = True
        Me.EmailParamsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader1, Me.ColumnHeader2})
        Me.EmailParamsList.ContextMenuStrip = Me.IPsContext
        Me.EmailParamsList.FullRowSelect = True
        Me.EmailParamsList.GridLines = True
        Me.EmailParamsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.EmailParamsList.HideSelection = False
        Me.EmailParamsList.Name = "EmailParamsList"
        Me.EmailParamsList.ShowItemToolTips = True
        Me.ToolTip1.SetToolTip(Me.EmailParamsList, resources.GetString("EmailParamsList.ToolTip"))
        Me.EmailParamsList.UseCompatibleStateImageBehavior = False
        Me.EmailParamsList.View = System.Windows.Forms.View.Details
        Me.EmailParamsList.VirtualMode = True
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'IPsContext
        '
        resources.ApplyResources(Me.IPsContext, "IPsContext")
        Me.IPsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8})
        Me.IPsContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.IPsContext, resources.GetString("IPsContext.ToolTip"))
        '
        'ToolStripMenuItem6
        '
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'ToolStripMenuItem7
        '
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.ToolTip1.SetToolTip(Me.Label22, resources.GetString("Label22.ToolTip"))
        '
        'OnlinePayComm
        '
        resources.ApplyResources(Me.OnlinePayComm, "OnlinePayComm")
        Me.OnlinePayComm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnlinePayComm.Name = "OnlinePayComm"
        Me.ToolTip1.SetToolTip(Me.OnlinePayComm, resources.GetString("OnlinePayComm.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.EmailPaymentDeleteMailAfterRead)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.EmailPaymentReadInterval)
        Me.GroupBox1.Controls.Add(Me.EmailPaymentLimit)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Controls.Add(Me.PresetPanel)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.EmailPaymentPOP3_Pass)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.EmailPaymentPOP3_Login)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'EmailPaymentDeleteMailAfterRead
        '
        resources.ApplyResources(Me.EmailPaymentDeleteMailAfterRead, "EmailPaymentDeleteMailAfterRead")
        Me.EmailPaymentDeleteMailAfterRead.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailPaymentDeleteMailAfterRead.Name = "EmailPaymentDeleteMailAfterRead"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentDeleteMailAfterRead, resources.GetString("EmailPaymentDeleteMailAfterRead.ToolTip"))
        Me.EmailPaymentDeleteMailAfterRead.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.checkedbox
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.ToolTip1.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        'EmailPaymentReadInterval
        '
        Me.EmailPaymentReadInterval.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentReadInterval, "EmailPaymentReadInterval")
        Me.EmailPaymentReadInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentReadInterval.Name = "EmailPaymentReadInterval"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentReadInterval, resources.GetString("EmailPaymentReadInterval.ToolTip"))
        '
        'EmailPaymentLimit
        '
        resources.ApplyResources(Me.EmailPaymentLimit, "EmailPaymentLimit")
        Me.EmailPaymentLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentLimit.Name = "EmailPaymentLimit"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentLimit, resources.GetString("EmailPaymentLimit.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'ComboBox1
        '
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {resources.GetString("ComboBox1.Items"), resources.GetString("ComboBox1.Items1"), resources.GetString("ComboBox1.Items2"), resources.GetString("ComboBox1.Items3")})
        Me.ComboBox1.Name = "ComboBox1"
        Me.ToolTip1.SetToolTip(Me.ComboBox1, resources.GetString("ComboBox1.ToolTip"))
        '
        'PresetPanel
        '
        resources.ApplyResources(Me.PresetPanel, "PresetPanel")
        Me.PresetPanel.Controls.Add(Me.EmailPaymentPOP3_SSL)
        Me.PresetPanel.Controls.Add(Me.EmailPaymentPOP3_Port)
        Me.PresetPanel.Controls.Add(Me.Label4)
        Me.PresetPanel.Controls.Add(Me.EmailPaymentPOP3_Srv)
        Me.PresetPanel.Controls.Add(Me.Label3)
        Me.PresetPanel.Name = "PresetPanel"
        Me.ToolTip1.SetToolTip(Me.PresetPanel, resources.GetString("PresetPanel.ToolTip"))
        '
        'EmailPaymentPOP3_SSL
        '
        resources.ApplyResources(Me.EmailPaymentPOP3_SSL, "EmailPaymentPOP3_SSL")
        Me.EmailPaymentPOP3_SSL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailPaymentPOP3_SSL.Name = "EmailPaymentPOP3_SSL"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentPOP3_SSL, resources.GetString("EmailPaymentPOP3_SSL.ToolTip"))
        Me.EmailPaymentPOP3_SSL.UseVisualStyleBackColor = True
        '
        'EmailPaymentPOP3_Port
        '
        Me.EmailPaymentPOP3_Port.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentPOP3_Port, "EmailPaymentPOP3_Port")
        Me.EmailPaymentPOP3_Port.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentPOP3_Port.Name = "EmailPaymentPOP3_Port"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentPOP3_Port, resources.GetString("EmailPaymentPOP3_Port.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'EmailPaymentPOP3_Srv
        '
        Me.EmailPaymentPOP3_Srv.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentPOP3_Srv, "EmailPaymentPOP3_Srv")
        Me.EmailPaymentPOP3_Srv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentPOP3_Srv.Name = "EmailPaymentPOP3_Srv"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentPOP3_Srv, resources.GetString("EmailPaymentPOP3_Srv.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'EmailPaymentPOP3_Pass
        '
        Me.EmailPaymentPOP3_Pass.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentPOP3_Pass, "EmailPaymentPOP3_Pass")
        Me.EmailPaymentPOP3_Pass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentPOP3_Pass.Name = "EmailPaymentPOP3_Pass"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentPOP3_Pass, resources.GetString("EmailPaymentPOP3_Pass.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'EmailPaymentPOP3_Login
        '
        Me.EmailPaymentPOP3_Login.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentPOP3_Login, "EmailPaymentPOP3_Login")
        Me.EmailPaymentPOP3_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentPOP3_Login.Name = "EmailPaymentPOP3_Login"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentPOP3_Login, resources.GetString("EmailPaymentPOP3_Login.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'EmailPaymentTrustedSenders
        '
        Me.EmailPaymentTrustedSenders.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentTrustedSenders, "EmailPaymentTrustedSenders")
        Me.EmailPaymentTrustedSenders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentTrustedSenders.Name = "EmailPaymentTrustedSenders"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentTrustedSenders, resources.GetString("EmailPaymentTrustedSenders.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'EmailPaymentKeyWord
        '
        Me.EmailPaymentKeyWord.AcceptsTab = True
        resources.ApplyResources(Me.EmailPaymentKeyWord, "EmailPaymentKeyWord")
        Me.EmailPaymentKeyWord.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EmailPaymentKeyWord.Name = "EmailPaymentKeyWord"
        Me.ToolTip1.SetToolTip(Me.EmailPaymentKeyWord, resources.GetString("EmailPaymentKeyWord.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.EmailPaymentKeyWord)
        Me.GroupBox2.Controls.Add(Me.EmailPaymentTrustedSenders)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.log_8363
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'MailPay_Prefences
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.OnlinePayComm)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MailTemplateGroup)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MailPay_Prefences"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.MailTemplateGroup.ResumeLayout(False)
        Me.MailTemplateGroup.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.IPsContext.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PresetPanel.ResumeLayout(False)
        Me.PresetPanel.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MailTemplateGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Public WithEvents EmailParamsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents OnlinePayComm As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents IPsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents PresetPanel As System.Windows.Forms.Panel
    Friend WithEvents EmailPaymentPOP3_SSL As System.Windows.Forms.CheckBox
    Friend WithEvents EmailPaymentPOP3_Port As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentPOP3_Srv As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentPOP3_Pass As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentPOP3_Login As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentReadInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentTrustedSenders As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents EmailPaymentKeyWord As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents EmailPaymentDeleteMailAfterRead As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents EmailPaymentLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
End Class
End Namespace
