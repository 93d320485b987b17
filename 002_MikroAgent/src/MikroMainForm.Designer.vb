<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroMainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroMainForm))
        Me.SpdL = New System.Windows.Forms.Label()
        Me.CloseBTN = New System.Windows.Forms.PictureBox()
        Me.ConnectBTN = New System.Windows.Forms.PictureBox()
        Me.ConfigBTN = New System.Windows.Forms.PictureBox()
        Me.BalText = New System.Windows.Forms.Label()
        Me.Menu1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СкрытьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЛичныйКабинетToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TurboBTN = New System.Windows.Forms.ToolStripMenuItem()
        Me.PromisePayBTN = New System.Windows.Forms.ToolStripMenuItem()
        Me.СлужбаПоддержкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПолученныеСообщенияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.НастройкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ВыходToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MyTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BallanceVal = New System.Windows.Forms.Label()
        Me.SrvInfoLBL = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.FirstStartTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DisableKeyTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.CloseBTN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectBTN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConfigBTN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Menu1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SpdL
        '
        Me.SpdL.AutoEllipsis = True
        Me.SpdL.BackColor = System.Drawing.Color.Transparent
        Me.SpdL.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.SpdL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.SpdL.Location = New System.Drawing.Point(30, 127)
        Me.SpdL.Name = "SpdL"
        Me.SpdL.Size = New System.Drawing.Size(255, 14)
        Me.SpdL.TabIndex = 11
        Me.SpdL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.SpdL.Visible = False
        '
        'CloseBTN
        '
        Me.CloseBTN.BackColor = System.Drawing.Color.Transparent
        Me.CloseBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CloseBTN.Image = My.Resources.Resources.Close2
        Me.CloseBTN.Location = New System.Drawing.Point(167, 6)
        Me.CloseBTN.Name = "CloseBTN"
        Me.CloseBTN.Size = New System.Drawing.Size(16, 16)
        Me.CloseBTN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.CloseBTN.TabIndex = 14
        Me.CloseBTN.TabStop = False
        Me.CloseBTN.Tag = "1"
        '
        'ConnectBTN
        '
        Me.ConnectBTN.BackColor = System.Drawing.Color.Transparent
        Me.ConnectBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ConnectBTN.Image = My.Resources.Resources.Stop4
        Me.ConnectBTN.Location = New System.Drawing.Point(103, 41)
        Me.ConnectBTN.Name = "ConnectBTN"
        Me.ConnectBTN.Size = New System.Drawing.Size(24, 24)
        Me.ConnectBTN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ConnectBTN.TabIndex = 12
        Me.ConnectBTN.TabStop = False
        Me.ConnectBTN.Tag = "0"
        '
        'ConfigBTN
        '
        Me.ConfigBTN.BackColor = System.Drawing.Color.Transparent
        Me.ConfigBTN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ConfigBTN.Image = My.Resources.Resources.configure3
        Me.ConfigBTN.Location = New System.Drawing.Point(133, 41)
        Me.ConfigBTN.Name = "ConfigBTN"
        Me.ConfigBTN.Size = New System.Drawing.Size(24, 24)
        Me.ConfigBTN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.ConfigBTN.TabIndex = 13
        Me.ConfigBTN.TabStop = False
        Me.ConfigBTN.Tag = "0"
        '
        'BalText
        '
        Me.BalText.AutoSize = True
        Me.BalText.BackColor = System.Drawing.Color.Transparent
        Me.BalText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BalText.Font = New System.Drawing.Font("Comic Sans MS", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BalText.ForeColor = System.Drawing.Color.Gray
        Me.BalText.Location = New System.Drawing.Point(28, 93)
        Me.BalText.Name = "BalText"
        Me.BalText.Size = New System.Drawing.Size(0, 27)
        Me.BalText.TabIndex = 15
        Me.BalText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Menu1
        '
        Me.Menu1.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.Menu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СкрытьToolStripMenuItem, Me.ToolStripMenuItem1, Me.ЛичныйКабинетToolStripMenuItem, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.TurboBTN, Me.PromisePayBTN, Me.СлужбаПоддержкиToolStripMenuItem, Me.ПолученныеСообщенияToolStripMenuItem, Me.НастройкаToolStripMenuItem, Me.ToolStripMenuItem2, Me.ВыходToolStripMenuItem})
        Me.Menu1.Name = "Menu1"
        Me.Menu1.Size = New System.Drawing.Size(187, 236)
        '
        'СкрытьToolStripMenuItem
        '
        Me.СкрытьToolStripMenuItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.СкрытьToolStripMenuItem.Image = CType(resources.GetObject("СкрытьToolStripMenuItem.Image"), System.Drawing.Image)
        Me.СкрытьToolStripMenuItem.Name = "СкрытьToolStripMenuItem"
        Me.СкрытьToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.СкрытьToolStripMenuItem.Text = "Скрыть"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(183, 6)
        '
        'ЛичныйКабинетToolStripMenuItem
        '
        Me.ЛичныйКабинетToolStripMenuItem.Image = CType(resources.GetObject("ЛичныйКабинетToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ЛичныйКабинетToolStripMenuItem.Name = "ЛичныйКабинетToolStripMenuItem"
        Me.ЛичныйКабинетToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ЛичныйКабинетToolStripMenuItem.Text = "Личный кабинет"
        Me.ЛичныйКабинетToolStripMenuItem.Visible = False
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = CType(resources.GetObject("ToolStripMenuItem3.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem3.Text = "Активировать карту"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Image = CType(resources.GetObject("ToolStripMenuItem4.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem4.Text = "Мои даты"
        '
        'TurboBTN
        '
        Me.TurboBTN.Image = My.Resources.Resources.spdbut641
        Me.TurboBTN.Name = "TurboBTN"
        Me.TurboBTN.Size = New System.Drawing.Size(186, 22)
        Me.TurboBTN.Text = "Ускорение"
        Me.TurboBTN.Visible = False
        '
        'PromisePayBTN
        '
        Me.PromisePayBTN.Image = My.Resources.Resources.coins
        Me.PromisePayBTN.Name = "PromisePayBTN"
        Me.PromisePayBTN.Size = New System.Drawing.Size(186, 22)
        Me.PromisePayBTN.Text = "Обещанный платёж"
        Me.PromisePayBTN.Visible = False
        '
        'СлужбаПоддержкиToolStripMenuItem
        '
        Me.СлужбаПоддержкиToolStripMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(193, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.СлужбаПоддержкиToolStripMenuItem.Image = CType(resources.GetObject("СлужбаПоддержкиToolStripMenuItem.Image"), System.Drawing.Image)
        Me.СлужбаПоддержкиToolStripMenuItem.Name = "СлужбаПоддержкиToolStripMenuItem"
        Me.СлужбаПоддержкиToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.СлужбаПоддержкиToolStripMenuItem.Text = "Служба поддержки"
        '
        'ПолученныеСообщенияToolStripMenuItem
        '
        Me.ПолученныеСообщенияToolStripMenuItem.Image = My.Resources.Resources.message_edit
        Me.ПолученныеСообщенияToolStripMenuItem.Name = "ПолученныеСообщенияToolStripMenuItem"
        Me.ПолученныеСообщенияToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ПолученныеСообщенияToolStripMenuItem.Text = "Мои сообщения"
        '
        'НастройкаToolStripMenuItem
        '
        Me.НастройкаToolStripMenuItem.Image = My.Resources.Resources.configure3
        Me.НастройкаToolStripMenuItem.Name = "НастройкаToolStripMenuItem"
        Me.НастройкаToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.НастройкаToolStripMenuItem.Text = "Настройки"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(183, 6)
        '
        'ВыходToolStripMenuItem
        '
        Me.ВыходToolStripMenuItem.Image = My.Resources.Resources.Close2
        Me.ВыходToolStripMenuItem.Name = "ВыходToolStripMenuItem"
        Me.ВыходToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ВыходToolStripMenuItem.Text = "Выход"
        '
        'MyIcon
        '
        Me.MyIcon.ContextMenuStrip = Me.Menu1
        Me.MyIcon.Text = "MikroAgent"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label1.Location = New System.Drawing.Point(4, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 16)
        Me.Label1.TabIndex = 17
        Me.Label1.Tag = "1"
        '
        'MyTimer
        '
        Me.MyTimer.Enabled = True
        Me.MyTimer.Interval = 333
        '
        'BallanceVal
        '
        Me.BallanceVal.BackColor = System.Drawing.Color.Transparent
        Me.BallanceVal.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BallanceVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.BallanceVal.Location = New System.Drawing.Point(15, 41)
        Me.BallanceVal.Name = "BallanceVal"
        Me.BallanceVal.Size = New System.Drawing.Size(92, 23)
        Me.BallanceVal.TabIndex = 18
        Me.BallanceVal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.BallanceVal.Visible = False
        '
        'SrvInfoLBL
        '
        Me.SrvInfoLBL.BackColor = System.Drawing.Color.Transparent
        Me.SrvInfoLBL.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.SrvInfoLBL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(96, Byte), Integer), CType(CType(193, Byte), Integer))
        Me.SrvInfoLBL.Location = New System.Drawing.Point(18, 73)
        Me.SrvInfoLBL.Name = "SrvInfoLBL"
        Me.SrvInfoLBL.Size = New System.Drawing.Size(149, 13)
        Me.SrvInfoLBL.TabIndex = 19
        Me.SrvInfoLBL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 333
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(169, 43)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'FirstStartTimer
        '
        Me.FirstStartTimer.Interval = 1
        '
        'DisableKeyTimer
        '
        Me.DisableKeyTimer.Interval = 1111
        '
        'MikroMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.Resources.BG2
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(188, 89)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.SrvInfoLBL)
        Me.Controls.Add(Me.BalText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CloseBTN)
        Me.Controls.Add(Me.ConnectBTN)
        Me.Controls.Add(Me.ConfigBTN)
        Me.Controls.Add(Me.SpdL)
        Me.Controls.Add(Me.BallanceVal)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MikroMainForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MikroAgent"
        Me.TransparencyKey = System.Drawing.Color.White
        CType(Me.CloseBTN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectBTN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConfigBTN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Menu1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SpdL As System.Windows.Forms.Label
    Friend WithEvents CloseBTN As System.Windows.Forms.PictureBox
    Friend WithEvents ConnectBTN As System.Windows.Forms.PictureBox
    Friend WithEvents ConfigBTN As System.Windows.Forms.PictureBox
    Friend WithEvents BalText As System.Windows.Forms.Label
    Friend WithEvents Menu1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents СкрытьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents НастройкаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ВыходToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents BallanceVal As System.Windows.Forms.Label
    Friend WithEvents SrvInfoLBL As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TurboBTN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PromisePayBTN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СлужбаПоддержкиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirstStartTimer As System.Windows.Forms.Timer
    Friend WithEvents DisableKeyTimer As System.Windows.Forms.Timer
    Friend WithEvents ЛичныйКабинетToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПолученныеСообщенияToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
