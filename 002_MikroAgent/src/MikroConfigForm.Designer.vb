<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroConfigForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroConfigForm))
        Me.Label20 = New System.Windows.Forms.Label
        Me.Login = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SrvText = New System.Windows.Forms.TextBox
        Me.PassText = New System.Windows.Forms.TextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.FindServer = New System.Windows.Forms.Button
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.OnTopCheck = New System.Windows.Forms.CheckBox
        Me.StartWithWindows = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OnTrayCheck = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Black
        Me.Label20.Location = New System.Drawing.Point(11, 33)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(56, 16)
        Me.Label20.TabIndex = 54
        Me.Label20.Text = "Логин:"
        '
        'Login
        '
        Me.Login.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Login.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Login.ForeColor = System.Drawing.Color.Maroon
        Me.Login.Location = New System.Drawing.Point(84, 33)
        Me.Login.Name = "Login"
        Me.Login.Size = New System.Drawing.Size(124, 20)
        Me.Login.TabIndex = 2
        Me.Login.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(11, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Сервер:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(11, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Пароль:"
        '
        'SrvText
        '
        Me.SrvText.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.SrvText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SrvText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.SrvText.ForeColor = System.Drawing.Color.Maroon
        Me.SrvText.Location = New System.Drawing.Point(84, 6)
        Me.SrvText.Name = "SrvText"
        Me.SrvText.Size = New System.Drawing.Size(97, 20)
        Me.SrvText.TabIndex = 0
        Me.SrvText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.SrvText, "IP биллинга")
        '
        'PassText
        '
        Me.PassText.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.PassText.ForeColor = System.Drawing.Color.Maroon
        Me.PassText.Location = New System.Drawing.Point(84, 59)
        Me.PassText.Name = "PassText"
        Me.PassText.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PassText.Size = New System.Drawing.Size(124, 20)
        Me.PassText.TabIndex = 3
        Me.PassText.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(200, 135)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(76, 26)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Отмена"
        Me.Button2.UseCompatibleTextRendering = True
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(110, 135)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(76, 26)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "ОК"
        Me.Button1.UseCompatibleTextRendering = True
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(-9, 57)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(128, 128)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(54, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(222, 110)
        Me.TabControl1.TabIndex = 6
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.FindServer)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.SrvText)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Login)
        Me.TabPage1.Controls.Add(Me.PassText)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TabPage1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(214, 84)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Подключение"
        '
        'FindServer
        '
        Me.FindServer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FindServer.Image = My.Resources.Resources.magnify_5879
        Me.FindServer.Location = New System.Drawing.Point(184, 4)
        Me.FindServer.Name = "FindServer"
        Me.FindServer.Size = New System.Drawing.Size(24, 23)
        Me.FindServer.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.FindServer, "Поиск сервера")
        Me.FindServer.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.OnTrayCheck)
        Me.TabPage2.Controls.Add(Me.OnTopCheck)
        Me.TabPage2.Controls.Add(Me.StartWithWindows)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(214, 84)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Вид"
        '
        'OnTopCheck
        '
        Me.OnTopCheck.AutoSize = True
        Me.OnTopCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnTopCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.OnTopCheck.Location = New System.Drawing.Point(11, 32)
        Me.OnTopCheck.Name = "OnTopCheck"
        Me.OnTopCheck.Size = New System.Drawing.Size(157, 20)
        Me.OnTopCheck.TabIndex = 1
        Me.OnTopCheck.Text = "Поверх всех окон"
        Me.OnTopCheck.UseVisualStyleBackColor = True
        '
        'StartWithWindows
        '
        Me.StartWithWindows.AutoSize = True
        Me.StartWithWindows.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartWithWindows.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.StartWithWindows.Location = New System.Drawing.Point(11, 6)
        Me.StartWithWindows.Name = "StartWithWindows"
        Me.StartWithWindows.Size = New System.Drawing.Size(158, 20)
        Me.StartWithWindows.TabIndex = 0
        Me.StartWithWindows.Text = "Запуск с Windows"
        Me.StartWithWindows.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'OnTrayCheck
        '
        Me.OnTrayCheck.AutoSize = True
        Me.OnTrayCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnTrayCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.OnTrayCheck.Location = New System.Drawing.Point(11, 58)
        Me.OnTrayCheck.Name = "OnTrayCheck"
        Me.OnTrayCheck.Size = New System.Drawing.Size(206, 20)
        Me.OnTrayCheck.TabIndex = 2
        Me.OnTrayCheck.Text = "Запускаться свёрнутым"
        Me.OnTrayCheck.UseVisualStyleBackColor = True
        '
        'MikroConfigForm
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(163, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(287, 172)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MikroConfigForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройка"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Login As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SrvText As System.Windows.Forms.TextBox
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents OnTopCheck As System.Windows.Forms.CheckBox
    Friend WithEvents StartWithWindows As System.Windows.Forms.CheckBox
    Friend WithEvents FindServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OnTrayCheck As System.Windows.Forms.CheckBox
End Class
