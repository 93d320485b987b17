Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmsPay_Prefences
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmsPay_Prefences))
        Me.OnlinePayComm = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.SmsPaymentKeyWord = New System.Windows.Forms.TextBox()
        Me.SmsPaymentTrustedSenders = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PinCode = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SmsPaymentReadInterval = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PORT = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SmsPaymentDeleteSmsAfterRead = New System.Windows.Forms.CheckBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SmsPaymentLimit = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.MailTemplateGroup = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.SmsParamsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.IPsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.MailTemplateGroup.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.IPsContext.SuspendLayout()
        Me.SuspendLayout()
        '
        'OnlinePayComm
        '
        Me.OnlinePayComm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnlinePayComm, "OnlinePayComm")
        Me.OnlinePayComm.Name = "OnlinePayComm"
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.Image = My.Resources.Resources.log_8363
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.SmsPaymentKeyWord)
        Me.GroupBox2.Controls.Add(Me.SmsPaymentTrustedSenders)
        Me.GroupBox2.Controls.Add(Me.Label10)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'SmsPaymentKeyWord
        '
        Me.SmsPaymentKeyWord.AcceptsTab = True
        Me.SmsPaymentKeyWord.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SmsPaymentKeyWord, "SmsPaymentKeyWord")
        Me.SmsPaymentKeyWord.Name = "SmsPaymentKeyWord"
        '
        'SmsPaymentTrustedSenders
        '
        Me.SmsPaymentTrustedSenders.AcceptsTab = True
        Me.SmsPaymentTrustedSenders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SmsPaymentTrustedSenders, "SmsPaymentTrustedSenders")
        Me.SmsPaymentTrustedSenders.Name = "SmsPaymentTrustedSenders"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PinCode)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.SmsPaymentReadInterval)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.PORT)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.SmsPaymentDeleteSmsAfterRead)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.SmsPaymentLimit)
        Me.GroupBox1.Controls.Add(Me.Label12)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'PinCode
        '
        Me.PinCode.AcceptsTab = True
        Me.PinCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PinCode, "PinCode")
        Me.PinCode.Name = "PinCode"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'SmsPaymentReadInterval
        '
        Me.SmsPaymentReadInterval.AcceptsTab = True
        Me.SmsPaymentReadInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SmsPaymentReadInterval, "SmsPaymentReadInterval")
        Me.SmsPaymentReadInterval.Name = "SmsPaymentReadInterval"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'PORT
        '
        Me.PORT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PORT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PORT.FormattingEnabled = True
        Me.PORT.Items.AddRange(New Object() {resources.GetString("PORT.Items"), resources.GetString("PORT.Items1"), resources.GetString("PORT.Items2"), resources.GetString("PORT.Items3"), resources.GetString("PORT.Items4"), resources.GetString("PORT.Items5"), resources.GetString("PORT.Items6"), resources.GetString("PORT.Items7"), resources.GetString("PORT.Items8"), resources.GetString("PORT.Items9"), resources.GetString("PORT.Items10"), resources.GetString("PORT.Items11"), resources.GetString("PORT.Items12"), resources.GetString("PORT.Items13"), resources.GetString("PORT.Items14"), resources.GetString("PORT.Items15"), resources.GetString("PORT.Items16"), resources.GetString("PORT.Items17"), resources.GetString("PORT.Items18"), resources.GetString("PORT.Items19")})
        resources.ApplyResources(Me.PORT, "PORT")
        Me.PORT.Name = "PORT"
        Me.PORT.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'SmsPaymentDeleteSmsAfterRead
        '
        resources.ApplyResources(Me.SmsPaymentDeleteSmsAfterRead, "SmsPaymentDeleteSmsAfterRead")
        Me.SmsPaymentDeleteSmsAfterRead.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmsPaymentDeleteSmsAfterRead.Name = "SmsPaymentDeleteSmsAfterRead"
        Me.SmsPaymentDeleteSmsAfterRead.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.checkedbox
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'SmsPaymentLimit
        '
        Me.SmsPaymentLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.SmsPaymentLimit, "SmsPaymentLimit")
        Me.SmsPaymentLimit.Name = "SmsPaymentLimit"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'MailTemplateGroup
        '
        Me.MailTemplateGroup.Controls.Add(Me.Label1)
        Me.MailTemplateGroup.Controls.Add(Me.ToolStrip3)
        Me.MailTemplateGroup.Controls.Add(Me.SmsParamsList)
        resources.ApplyResources(Me.MailTemplateGroup, "MailTemplateGroup")
        Me.MailTemplateGroup.Name = "MailTemplateGroup"
        Me.MailTemplateGroup.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ToolStrip3
        '
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton8, Me.ToolStripButton9})
        Me.ToolStrip3.Name = "ToolStrip3"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton9, "ToolStripButton9")
        Me.ToolStripButton9.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton9.Name = "ToolStripButton9"
        '
        'SmsParamsList
        '
        Me.SmsParamsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.SmsParamsList.AllowColumnReorder = True
        resources.ApplyResources(Me.SmsParamsList, "SmsParamsList")
        Me.SmsParamsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader1, Me.ColumnHeader2})
        Me.SmsParamsList.ContextMenuStrip = Me.IPsContext
        Me.SmsParamsList.FullRowSelect = True
        Me.SmsParamsList.GridLines = True
        Me.SmsParamsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.SmsParamsList.HideSelection = False
        Me.SmsParamsList.Name = "SmsParamsList"
        Me.SmsParamsList.ShowItemToolTips = True
        Me.SmsParamsList.UseCompatibleStateImageBehavior = False
        Me.SmsParamsList.View = System.Windows.Forms.View.Details
        Me.SmsParamsList.VirtualMode = True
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
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'IPsContext
        '
        Me.IPsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8})
        Me.IPsContext.Name = "CardsContext"
        resources.ApplyResources(Me.IPsContext, "IPsContext")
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
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'SmsPay_Prefences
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
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SmsPay_Prefences"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MailTemplateGroup.ResumeLayout(False)
        Me.MailTemplateGroup.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.IPsContext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OnlinePayComm As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents SmsPaymentKeyWord As System.Windows.Forms.TextBox
    Friend WithEvents SmsPaymentTrustedSenders As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SmsPaymentDeleteSmsAfterRead As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents SmsPaymentLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents MailTemplateGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Public WithEvents SmsParamsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents PORT As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents SmsPaymentReadInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents IPsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PinCode As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
