Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddScript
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
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents ScriptBox As System.Windows.Forms.GroupBox
    Friend WithEvents RunScript As System.Windows.Forms.Button
    Friend WithEvents UsrLbl As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents NumbersBox As System.Windows.Forms.PictureBox
    Friend WithEvents ScriptText As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents КопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВставитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВырезатьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BreakScript As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MyHelpButton As System.Windows.Forms.Button
    Friend WithEvents ShedulerScripter As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ОтменитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ПовторитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddScript))
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CButton = New System.Windows.Forms.Button()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.NumbersBox = New System.Windows.Forms.PictureBox()
        Me.ScriptText = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВставитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВырезатьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОтменитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПовторитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShedulerScripter = New System.Windows.Forms.Button()
        Me.RunScript = New System.Windows.Forms.Button()
        Me.UsrLbl = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BreakScript = New System.Windows.Forms.Button()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.MyHelpButton = New System.Windows.Forms.Button()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ScriptBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.NumbersBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'ScriptBox
        '
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Controls.Add(Me.SaveButton)
        Me.ScriptBox.Controls.Add(Me.Button3)
        Me.ScriptBox.Controls.Add(Me.Panel1)
        Me.ScriptBox.Controls.Add(Me.Label4)
        Me.ScriptBox.Controls.Add(Me.NameText)
        Me.ScriptBox.Controls.Add(Me.Label1)
        Me.ScriptBox.Controls.Add(Me.CButton)
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        '
        'SaveButton
        '
        resources.ApplyResources(Me.SaveButton, "SaveButton")
        Me.SaveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SaveButton.Image = My.Resources.Resources.stock_save_4730
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.TabStop = False
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.stock_calc_accept
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.NumbersBox)
        Me.Panel1.Controls.Add(Me.ScriptText)
        Me.Panel1.Name = "Panel1"
        '
        'NumbersBox
        '
        resources.ApplyResources(Me.NumbersBox, "NumbersBox")
        Me.NumbersBox.BackColor = System.Drawing.Color.Silver
        Me.NumbersBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumbersBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NumbersBox.Name = "NumbersBox"
        Me.NumbersBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.NumbersBox, resources.GetString("NumbersBox.ToolTip"))
        '
        'ScriptText
        '
        resources.ApplyResources(Me.ScriptText, "ScriptText")
        Me.ScriptText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ScriptText.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ScriptText.HideSelection = False
        Me.ScriptText.Name = "ScriptText"
        Me.ScriptText.ShortcutsEnabled = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КопироватьToolStripMenuItem, Me.ВставитьToolStripMenuItem, Me.ВырезатьToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОтменитьToolStripMenuItem, Me.ПовторитьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'КопироватьToolStripMenuItem
        '
        Me.КопироватьToolStripMenuItem.Image = My.Resources.Resources.page_2_copy_6168
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        resources.ApplyResources(Me.КопироватьToolStripMenuItem, "КопироватьToolStripMenuItem")
        '
        'ВставитьToolStripMenuItem
        '
        Me.ВставитьToolStripMenuItem.Image = My.Resources.Resources.page_paste_5993
        Me.ВставитьToolStripMenuItem.Name = "ВставитьToolStripMenuItem"
        resources.ApplyResources(Me.ВставитьToolStripMenuItem, "ВставитьToolStripMenuItem")
        '
        'ВырезатьToolStripMenuItem
        '
        Me.ВырезатьToolStripMenuItem.Image = My.Resources.Resources.cut_6573
        Me.ВырезатьToolStripMenuItem.Name = "ВырезатьToolStripMenuItem"
        resources.ApplyResources(Me.ВырезатьToolStripMenuItem, "ВырезатьToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ОтменитьToolStripMenuItem
        '
        Me.ОтменитьToolStripMenuItem.Image = My.Resources.Resources.undo_8551
        Me.ОтменитьToolStripMenuItem.Name = "ОтменитьToolStripMenuItem"
        resources.ApplyResources(Me.ОтменитьToolStripMenuItem, "ОтменитьToolStripMenuItem")
        '
        'ПовторитьToolStripMenuItem
        '
        Me.ПовторитьToolStripMenuItem.Image = My.Resources.Resources.redo_8551
        Me.ПовторитьToolStripMenuItem.Name = "ПовторитьToolStripMenuItem"
        resources.ApplyResources(Me.ПовторитьToolStripMenuItem, "ПовторитьToolStripMenuItem")
        '
        'ShedulerScripter
        '
        resources.ApplyResources(Me.ShedulerScripter, "ShedulerScripter")
        Me.ShedulerScripter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShedulerScripter.Image = My.Resources.Resources.clock_play_2239
        Me.ShedulerScripter.Name = "ShedulerScripter"
        Me.ShedulerScripter.UseVisualStyleBackColor = True
        '
        'RunScript
        '
        resources.ApplyResources(Me.RunScript, "RunScript")
        Me.RunScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RunScript.Image = My.Resources.Resources.script_code_red_5141
        Me.RunScript.Name = "RunScript"
        Me.RunScript.Tag = "0"
        Me.RunScript.UseVisualStyleBackColor = True
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2500
        '
        'BreakScript
        '
        resources.ApplyResources(Me.BreakScript, "BreakScript")
        Me.BreakScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BreakScript.Image = My.Resources.Resources.cancel_3122
        Me.BreakScript.Name = "BreakScript"
        Me.BreakScript.UseVisualStyleBackColor = True
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        Me.Timer2.Interval = 75
        '
        'MyHelpButton
        '
        resources.ApplyResources(Me.MyHelpButton, "MyHelpButton")
        Me.MyHelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MyHelpButton.Image = My.Resources.Resources.help
        Me.MyHelpButton.Name = "MyHelpButton"
        Me.MyHelpButton.UseVisualStyleBackColor = True
        '
        'Timer3
        '
        Me.Timer3.Enabled = True
        Me.Timer3.Interval = 1
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.kbackgammon_engine
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'AddScript
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ShedulerScripter)
        Me.Controls.Add(Me.RunScript)
        Me.Controls.Add(Me.MyHelpButton)
        Me.Controls.Add(Me.BreakScript)
        Me.Controls.Add(Me.UsrLbl)
        Me.Controls.Add(Me.ScriptBox)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddScript"
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.NumbersBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
