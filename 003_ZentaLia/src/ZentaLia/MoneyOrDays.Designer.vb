Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MoneyOrDays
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MoneyOrDays))
        Me.HideButton = New System.Windows.Forms.Button()
        Me.MoneyBox = New System.Windows.Forms.CheckBox()
        Me.DayBox = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DaysConfigPanel = New System.Windows.Forms.Panel()
        Me.DaysToMoney = New System.Windows.Forms.RadioButton()
        Me.DaysToDays = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MoneyPanel = New System.Windows.Forms.Panel()
        Me.NoSendSMS = New System.Windows.Forms.CheckBox()
        Me.DefCommentButton = New System.Windows.Forms.Button()
        Me.PrintReceiptCheck = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CommentText = New System.Windows.Forms.TextBox()
        Me.AddBall = New System.Windows.Forms.TextBox()
        Me.EndOfMonth = New System.Windows.Forms.Button()
        Me.StartOn1st = New System.Windows.Forms.CheckBox()
        Me.ZeroBallance = New System.Windows.Forms.CheckBox()
        Me.CurrencyLBL = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BalVal = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.AddComment = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ЧислоДнейДоКонцаМесяцаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackPanel = New System.Windows.Forms.Panel()
        Me.GroupBox1.SuspendLayout()
        Me.DaysConfigPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.MoneyPanel.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.BackPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HideButton
        '
        Me.HideButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.HideButton, "HideButton")
        Me.HideButton.Name = "HideButton"
        Me.HideButton.UseVisualStyleBackColor = True
        '
        'MoneyBox
        '
        resources.ApplyResources(Me.MoneyBox, "MoneyBox")
        Me.MoneyBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MoneyBox.Image = My.Resources.Resources.emblem_money
        Me.MoneyBox.Name = "MoneyBox"
        Me.MoneyBox.UseVisualStyleBackColor = True
        '
        'DayBox
        '
        resources.ApplyResources(Me.DayBox, "DayBox")
        Me.DayBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DayBox.Image = My.Resources.Resources.date_small
        Me.DayBox.Name = "DayBox"
        Me.DayBox.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.CausesValidation = False
        Me.GroupBox1.Controls.Add(Me.DaysConfigPanel)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'DaysConfigPanel
        '
        Me.DaysConfigPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DaysConfigPanel.Controls.Add(Me.DaysToMoney)
        Me.DaysConfigPanel.Controls.Add(Me.DaysToDays)
        resources.ApplyResources(Me.DaysConfigPanel, "DaysConfigPanel")
        Me.DaysConfigPanel.Name = "DaysConfigPanel"
        '
        'DaysToMoney
        '
        resources.ApplyResources(Me.DaysToMoney, "DaysToMoney")
        Me.DaysToMoney.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DaysToMoney.Name = "DaysToMoney"
        Me.DaysToMoney.TabStop = True
        Me.ToolTip1.SetToolTip(Me.DaysToMoney, resources.GetString("DaysToMoney.ToolTip"))
        Me.DaysToMoney.UseVisualStyleBackColor = True
        '
        'DaysToDays
        '
        resources.ApplyResources(Me.DaysToDays, "DaysToDays")
        Me.DaysToDays.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DaysToDays.Name = "DaysToDays"
        Me.DaysToDays.TabStop = True
        Me.ToolTip1.SetToolTip(Me.DaysToDays, resources.GetString("DaysToDays.ToolTip"))
        Me.DaysToDays.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.MoneyPanel)
        Me.Panel1.Name = "Panel1"
        '
        'MoneyPanel
        '
        resources.ApplyResources(Me.MoneyPanel, "MoneyPanel")
        Me.MoneyPanel.Controls.Add(Me.NoSendSMS)
        Me.MoneyPanel.Controls.Add(Me.DefCommentButton)
        Me.MoneyPanel.Controls.Add(Me.PrintReceiptCheck)
        Me.MoneyPanel.Controls.Add(Me.Label3)
        Me.MoneyPanel.Controls.Add(Me.CommentText)
        Me.MoneyPanel.Controls.Add(Me.AddBall)
        Me.MoneyPanel.Controls.Add(Me.EndOfMonth)
        Me.MoneyPanel.Controls.Add(Me.StartOn1st)
        Me.MoneyPanel.Controls.Add(Me.ZeroBallance)
        Me.MoneyPanel.Controls.Add(Me.CurrencyLBL)
        Me.MoneyPanel.Controls.Add(Me.Label1)
        Me.MoneyPanel.Controls.Add(Me.BalVal)
        Me.MoneyPanel.Controls.Add(Me.Label2)
        Me.MoneyPanel.Name = "MoneyPanel"
        '
        'NoSendSMS
        '
        resources.ApplyResources(Me.NoSendSMS, "NoSendSMS")
        Me.NoSendSMS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoSendSMS.Name = "NoSendSMS"
        Me.NoSendSMS.UseVisualStyleBackColor = True
        '
        'DefCommentButton
        '
        Me.DefCommentButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DefCommentButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.DefCommentButton, "DefCommentButton")
        Me.DefCommentButton.Name = "DefCommentButton"
        Me.DefCommentButton.UseVisualStyleBackColor = False
        '
        'PrintReceiptCheck
        '
        resources.ApplyResources(Me.PrintReceiptCheck, "PrintReceiptCheck")
        Me.PrintReceiptCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PrintReceiptCheck.Name = "PrintReceiptCheck"
        Me.PrintReceiptCheck.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'CommentText
        '
        Me.CommentText.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CommentText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CommentText, "CommentText")
        Me.CommentText.Name = "CommentText"
        '
        'AddBall
        '
        Me.AddBall.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.AddBall.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.AddBall, "AddBall")
        Me.AddBall.Name = "AddBall"
        '
        'EndOfMonth
        '
        Me.EndOfMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EndOfMonth.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.EndOfMonth, "EndOfMonth")
        Me.EndOfMonth.Image = My.Resources.Resources.arrow_up
        Me.EndOfMonth.Name = "EndOfMonth"
        Me.ToolTip1.SetToolTip(Me.EndOfMonth, resources.GetString("EndOfMonth.ToolTip"))
        Me.EndOfMonth.UseVisualStyleBackColor = True
        '
        'StartOn1st
        '
        resources.ApplyResources(Me.StartOn1st, "StartOn1st")
        Me.StartOn1st.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartOn1st.Name = "StartOn1st"
        Me.ToolTip1.SetToolTip(Me.StartOn1st, resources.GetString("StartOn1st.ToolTip"))
        Me.StartOn1st.UseVisualStyleBackColor = True
        '
        'ZeroBallance
        '
        resources.ApplyResources(Me.ZeroBallance, "ZeroBallance")
        Me.ZeroBallance.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ZeroBallance.Name = "ZeroBallance"
        Me.ToolTip1.SetToolTip(Me.ZeroBallance, resources.GetString("ZeroBallance.ToolTip"))
        Me.ZeroBallance.UseVisualStyleBackColor = True
        '
        'CurrencyLBL
        '
        resources.ApplyResources(Me.CurrencyLBL, "CurrencyLBL")
        Me.CurrencyLBL.Name = "CurrencyLBL"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'BalVal
        '
        resources.ApplyResources(Me.BalVal, "BalVal")
        Me.BalVal.Name = "BalVal"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'AddComment
        '
        Me.AddComment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddComment.FlatAppearance.BorderSize = 0
        resources.ApplyResources(Me.AddComment, "AddComment")
        Me.AddComment.Image = My.Resources.Resources.comment_rect_9217
        Me.AddComment.Name = "AddComment"
        Me.ToolTip1.SetToolTip(Me.AddComment, resources.GetString("AddComment.ToolTip"))
        Me.AddComment.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЧислоДнейДоКонцаМесяцаToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'ЧислоДнейДоКонцаМесяцаToolStripMenuItem
        '
        Me.ЧислоДнейДоКонцаМесяцаToolStripMenuItem.Image = My.Resources.Resources.date_small
        Me.ЧислоДнейДоКонцаМесяцаToolStripMenuItem.Name = "ЧислоДнейДоКонцаМесяцаToolStripMenuItem"
        resources.ApplyResources(Me.ЧислоДнейДоКонцаМесяцаToolStripMenuItem, "ЧислоДнейДоКонцаМесяцаToolStripMenuItem")
        '
        'BackPanel
        '
        resources.ApplyResources(Me.BackPanel, "BackPanel")
        Me.BackPanel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.BackPanel.Controls.Add(Me.Button1)
        Me.BackPanel.Controls.Add(Me.Button2)
        Me.BackPanel.Name = "BackPanel"
        '
        'MoneyOrDays
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.HideButton
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AddComment)
        Me.Controls.Add(Me.DayBox)
        Me.Controls.Add(Me.MoneyBox)
        Me.Controls.Add(Me.HideButton)
        Me.Controls.Add(Me.BackPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "MoneyOrDays"
        Me.GroupBox1.ResumeLayout(False)
        Me.DaysConfigPanel.ResumeLayout(False)
        Me.DaysConfigPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.MoneyPanel.ResumeLayout(False)
        Me.MoneyPanel.PerformLayout()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.BackPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HideButton As System.Windows.Forms.Button
    Friend WithEvents MoneyBox As System.Windows.Forms.CheckBox
    Friend WithEvents DayBox As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AddBall As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents BalVal As System.Windows.Forms.Label
    Friend WithEvents DaysConfigPanel As System.Windows.Forms.Panel
    Friend WithEvents DaysToMoney As System.Windows.Forms.RadioButton
    Friend WithEvents DaysToDays As System.Windows.Forms.RadioButton
    Friend WithEvents MoneyPanel As System.Windows.Forms.Panel
    Friend WithEvents CurrencyLBL As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents AddComment As System.Windows.Forms.Button
    Friend WithEvents ZeroBallance As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents StartOn1st As System.Windows.Forms.CheckBox
    Friend WithEvents EndOfMonth As System.Windows.Forms.Button
    Friend WithEvents PrintReceiptCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CommentText As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ЧислоДнейДоКонцаМесяцаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DefCommentButton As System.Windows.Forms.Button
    Friend WithEvents BackPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents NoSendSMS As System.Windows.Forms.CheckBox
End Class
End Namespace
