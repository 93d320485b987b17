Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddTik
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTik))
        Me.MTSrvPort = New System.Windows.Forms.TextBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.MTSrvPass = New System.Windows.Forms.TextBox()
        Me.MTSrvText = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.MTSrvLogin = New System.Windows.Forms.TextBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TrafficAndSpeedOption2 = New System.Windows.Forms.RadioButton()
        Me.FlowBox = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FlowPort = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OnlyStaticPortNetFlow = New System.Windows.Forms.CheckBox()
        Me.NoCreateNetFlowTarget = New System.Windows.Forms.CheckBox()
        Me.UseNetFlow = New System.Windows.Forms.CheckBox()
        Me.TrafficAndSpeedOption1 = New System.Windows.Forms.RadioButton()
        Me.TrafficAndSpeedOption0 = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupsBOX = New System.Windows.Forms.ComboBox()
        Me.CommentText = New System.Windows.Forms.TextBox()
        Me.UseQueueTree = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.AfterPayGetOutFromBlockTariff = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.TarifsPanel = New System.Windows.Forms.Panel()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.UsePCQforSimpleQueues = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.FlowBox.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TarifsPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MTSrvPort
        '
        Me.MTSrvPort.BackColor = System.Drawing.Color.White
        Me.MTSrvPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTSrvPort.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MTSrvPort, "MTSrvPort")
        Me.MTSrvPort.Name = "MTSrvPort"
        Me.MTSrvPort.Tag = " "
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'MTSrvPass
        '
        Me.MTSrvPass.BackColor = System.Drawing.Color.White
        Me.MTSrvPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTSrvPass.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MTSrvPass, "MTSrvPass")
        Me.MTSrvPass.Name = "MTSrvPass"
        Me.MTSrvPass.Tag = " "
        '
        'MTSrvText
        '
        Me.MTSrvText.BackColor = System.Drawing.Color.White
        Me.MTSrvText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTSrvText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MTSrvText, "MTSrvText")
        Me.MTSrvText.Name = "MTSrvText"
        Me.MTSrvText.Tag = " "
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'MTSrvLogin
        '
        Me.MTSrvLogin.BackColor = System.Drawing.Color.White
        Me.MTSrvLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MTSrvLogin.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MTSrvLogin, "MTSrvLogin")
        Me.MTSrvLogin.Name = "MTSrvLogin"
        Me.MTSrvLogin.Tag = " "
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = My.Resources.Resources.stock_calc_accept
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'TarifsList
        '
        Me.TarifsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.TarifsList, "TarifsList")
        Me.TarifsList.BackColor = System.Drawing.Color.White
        Me.TarifsList.CheckBoxes = True
        Me.TarifsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.TarifsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TarifsList.FullRowSelect = True
        Me.TarifsList.GridLines = True
        Me.TarifsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TarifsList.HideSelection = False
        Me.TarifsList.Name = "TarifsList"
        Me.TarifsList.ShowGroups = False
        Me.TarifsList.SmallImageList = Me.ImageList1
        Me.TarifsList.UseCompatibleStateImageBehavior = False
        Me.TarifsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.ToolStripMenuItem2, Me.ToolStripMenuItem1, Me.СнятьВыделениеToolStripMenuItem1, Me.ToolStripMenuItem3})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'СнятьВыделениеToolStripMenuItem1
        '
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem1, "СнятьВыделениеToolStripMenuItem1")
        Me.СнятьВыделениеToolStripMenuItem1.Name = "СнятьВыделениеToolStripMenuItem1"
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "stock_group-cells_9150.png")
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TrafficAndSpeedOption2)
        Me.GroupBox5.Controls.Add(Me.FlowBox)
        Me.GroupBox5.Controls.Add(Me.TrafficAndSpeedOption1)
        Me.GroupBox5.Controls.Add(Me.TrafficAndSpeedOption0)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'TrafficAndSpeedOption2
        '
        resources.ApplyResources(Me.TrafficAndSpeedOption2, "TrafficAndSpeedOption2")
        Me.TrafficAndSpeedOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TrafficAndSpeedOption2.Name = "TrafficAndSpeedOption2"
        Me.ToolTip1.SetToolTip(Me.TrafficAndSpeedOption2, resources.GetString("TrafficAndSpeedOption2.ToolTip"))
        Me.TrafficAndSpeedOption2.UseVisualStyleBackColor = True
        '
        'FlowBox
        '
        Me.FlowBox.Controls.Add(Me.Panel1)
        Me.FlowBox.Controls.Add(Me.OnlyStaticPortNetFlow)
        Me.FlowBox.Controls.Add(Me.NoCreateNetFlowTarget)
        Me.FlowBox.Controls.Add(Me.UseNetFlow)
        resources.ApplyResources(Me.FlowBox, "FlowBox")
        Me.FlowBox.Name = "FlowBox"
        Me.FlowBox.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.FlowPort)
        Me.Panel1.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'FlowPort
        '
        Me.FlowPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.FlowPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FlowPort.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FlowPort, "FlowPort")
        Me.FlowPort.Name = "FlowPort"
        Me.FlowPort.ReadOnly = True
        Me.FlowPort.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'OnlyStaticPortNetFlow
        '
        resources.ApplyResources(Me.OnlyStaticPortNetFlow, "OnlyStaticPortNetFlow")
        Me.OnlyStaticPortNetFlow.Name = "OnlyStaticPortNetFlow"
        Me.ToolTip1.SetToolTip(Me.OnlyStaticPortNetFlow, resources.GetString("OnlyStaticPortNetFlow.ToolTip"))
        Me.OnlyStaticPortNetFlow.UseVisualStyleBackColor = True
        '
        'NoCreateNetFlowTarget
        '
        resources.ApplyResources(Me.NoCreateNetFlowTarget, "NoCreateNetFlowTarget")
        Me.NoCreateNetFlowTarget.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoCreateNetFlowTarget.Name = "NoCreateNetFlowTarget"
        Me.NoCreateNetFlowTarget.UseVisualStyleBackColor = True
        '
        'UseNetFlow
        '
        resources.ApplyResources(Me.UseNetFlow, "UseNetFlow")
        Me.UseNetFlow.Name = "UseNetFlow"
        Me.UseNetFlow.UseVisualStyleBackColor = True
        '
        'TrafficAndSpeedOption1
        '
        resources.ApplyResources(Me.TrafficAndSpeedOption1, "TrafficAndSpeedOption1")
        Me.TrafficAndSpeedOption1.Checked = True
        Me.TrafficAndSpeedOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TrafficAndSpeedOption1.Name = "TrafficAndSpeedOption1"
        Me.TrafficAndSpeedOption1.TabStop = True
        Me.ToolTip1.SetToolTip(Me.TrafficAndSpeedOption1, resources.GetString("TrafficAndSpeedOption1.ToolTip"))
        Me.TrafficAndSpeedOption1.UseVisualStyleBackColor = True
        '
        'TrafficAndSpeedOption0
        '
        resources.ApplyResources(Me.TrafficAndSpeedOption0, "TrafficAndSpeedOption0")
        Me.TrafficAndSpeedOption0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TrafficAndSpeedOption0.Name = "TrafficAndSpeedOption0"
        Me.TrafficAndSpeedOption0.Tag = "-1"
        Me.ToolTip1.SetToolTip(Me.TrafficAndSpeedOption0, resources.GetString("TrafficAndSpeedOption0.ToolTip"))
        Me.TrafficAndSpeedOption0.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        '
        'GroupsBOX
        '
        Me.GroupsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.GroupsBOX, "GroupsBOX")
        Me.GroupsBOX.Name = "GroupsBOX"
        Me.ToolTip1.SetToolTip(Me.GroupsBOX, resources.GetString("GroupsBOX.ToolTip"))
        '
        'CommentText
        '
        Me.CommentText.BackColor = System.Drawing.Color.White
        Me.CommentText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CommentText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CommentText, "CommentText")
        Me.CommentText.Name = "CommentText"
        Me.CommentText.Tag = " "
        Me.ToolTip1.SetToolTip(Me.CommentText, resources.GetString("CommentText.ToolTip"))
        '
        'UseQueueTree
        '
        resources.ApplyResources(Me.UseQueueTree, "UseQueueTree")
        Me.UseQueueTree.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseQueueTree.Name = "UseQueueTree"
        Me.UseQueueTree.TabStop = True
        Me.ToolTip1.SetToolTip(Me.UseQueueTree, resources.GetString("UseQueueTree.ToolTip"))
        Me.UseQueueTree.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        resources.ApplyResources(Me.RadioButton3, "RadioButton3")
        Me.RadioButton3.Checked = True
        Me.RadioButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Tag = "-1"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.AfterPayGetOutFromBlockTariff)
        Me.GroupBox3.Controls.Add(Me.GroupsBOX)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'AfterPayGetOutFromBlockTariff
        '
        resources.ApplyResources(Me.AfterPayGetOutFromBlockTariff, "AfterPayGetOutFromBlockTariff")
        Me.AfterPayGetOutFromBlockTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AfterPayGetOutFromBlockTariff.Name = "AfterPayGetOutFromBlockTariff"
        Me.AfterPayGetOutFromBlockTariff.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TarifsList)
        Me.GroupBox4.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'TarifsPanel
        '
        Me.TarifsPanel.Controls.Add(Me.GroupBox4)
        resources.ApplyResources(Me.TarifsPanel, "TarifsPanel")
        Me.TarifsPanel.Name = "TarifsPanel"
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.Button9)
        Me.BottomPanel.Controls.Add(Me.GroupBox5)
        Me.BottomPanel.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.BottomPanel, "BottomPanel")
        Me.BottomPanel.Name = "BottomPanel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.UsePCQforSimpleQueues)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.UseQueueTree)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'UsePCQforSimpleQueues
        '
        resources.ApplyResources(Me.UsePCQforSimpleQueues, "UsePCQforSimpleQueues")
        Me.UsePCQforSimpleQueues.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePCQforSimpleQueues.Name = "UsePCQforSimpleQueues"
        Me.UsePCQforSimpleQueues.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Image = My.Resources.Resources.checkedbox2
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'AddTik
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.CommentText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.TarifsPanel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.MTSrvPort)
        Me.Controls.Add(Me.Label49)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.MTSrvPass)
        Me.Controls.Add(Me.MTSrvText)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.Label40)
        Me.Controls.Add(Me.MTSrvLogin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTik"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.FlowBox.ResumeLayout(False)
        Me.FlowBox.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.TarifsPanel.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MTSrvPort As System.Windows.Forms.TextBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents MTSrvPass As System.Windows.Forms.TextBox
    Friend WithEvents MTSrvText As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents MTSrvLogin As System.Windows.Forms.TextBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents TarifsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents TrafficAndSpeedOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents TrafficAndSpeedOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents TrafficAndSpeedOption0 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents TarifsPanel As System.Windows.Forms.Panel
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents CommentText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UseQueueTree As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents UseNetFlow As System.Windows.Forms.CheckBox
    Friend WithEvents NoCreateNetFlowTarget As System.Windows.Forms.CheckBox
    Friend WithEvents FlowBox As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents FlowPort As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AfterPayGetOutFromBlockTariff As System.Windows.Forms.CheckBox
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents UsePCQforSimpleQueues As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents OnlyStaticPortNetFlow As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
