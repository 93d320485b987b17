Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateCards
    Inherits System.Windows.Forms.Form

    'Форма переопределяет метод Dispose для очистки списка компонентов.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateCards))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CardsN = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LoginLen = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PassLen = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ParN = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Series = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.MaxCardNum = New System.Windows.Forms.TextBox()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CashNameCombo = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ToTarif = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PrintAfterCreate = New System.Windows.Forms.CheckBox()
        Me.ToGroup = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'CardsN
        '
        Me.CardsN.BackColor = System.Drawing.SystemColors.Window
        Me.CardsN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CardsN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CardsN, "CardsN")
        Me.CardsN.Name = "CardsN"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'LoginLen
        '
        Me.LoginLen.BackColor = System.Drawing.SystemColors.Window
        Me.LoginLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LoginLen.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.LoginLen, "LoginLen")
        Me.LoginLen.Name = "LoginLen"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'PassLen
        '
        Me.PassLen.BackColor = System.Drawing.SystemColors.Window
        Me.PassLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassLen.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassLen, "PassLen")
        Me.PassLen.Name = "PassLen"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseCompatibleTextRendering = True
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Name = "Button1"
        Me.Button1.UseCompatibleTextRendering = True
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'ParN
        '
        Me.ParN.BackColor = System.Drawing.SystemColors.Window
        Me.ParN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ParN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ParN, "ParN")
        Me.ParN.Name = "ParN"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LoginLen)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.PassLen)
        Me.GroupBox1.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Series)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.MaxCardNum)
        Me.GroupBox2.Controls.Add(Me.OnOff)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.CashNameCombo)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.ParN)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.CardsN)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Series
        '
        Me.Series.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Series.ForeColor = System.Drawing.Color.Black
        Me.Series.FormattingEnabled = True
        resources.ApplyResources(Me.Series, "Series")
        Me.Series.Name = "Series"
        Me.ToolTip2.SetToolTip(Me.Series, resources.GetString("Series.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'MaxCardNum
        '
        Me.MaxCardNum.BackColor = System.Drawing.SystemColors.Window
        Me.MaxCardNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaxCardNum.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MaxCardNum, "MaxCardNum")
        Me.MaxCardNum.Name = "MaxCardNum"
        Me.ToolTip2.SetToolTip(Me.MaxCardNum, resources.GetString("MaxCardNum.ToolTip"))
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Checked = True
        Me.OnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip2.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'CashNameCombo
        '
        Me.CashNameCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CashNameCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CashNameCombo.ForeColor = System.Drawing.Color.Black
        Me.CashNameCombo.FormattingEnabled = True
        Me.CashNameCombo.Items.AddRange(New Object() {resources.GetString("CashNameCombo.Items"), resources.GetString("CashNameCombo.Items1"), resources.GetString("CashNameCombo.Items2")})
        resources.ApplyResources(Me.CashNameCombo, "CashNameCombo")
        Me.CashNameCombo.Name = "CashNameCombo"
        Me.ToolTip2.SetToolTip(Me.CashNameCombo, resources.GetString("CashNameCombo.ToolTip"))
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ToGroup)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.ToTarif)
        Me.GroupBox3.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'ToTarif
        '
        Me.ToTarif.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToTarif.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToTarif.FormattingEnabled = True
        resources.ApplyResources(Me.ToTarif, "ToTarif")
        Me.ToTarif.Name = "ToTarif"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'ToolTip2
        '
        Me.ToolTip2.AutoPopDelay = 250000
        Me.ToolTip2.InitialDelay = 500
        Me.ToolTip2.IsBalloon = True
        Me.ToolTip2.ReshowDelay = 100
        '
        'PrintAfterCreate
        '
        resources.ApplyResources(Me.PrintAfterCreate, "PrintAfterCreate")
        Me.PrintAfterCreate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PrintAfterCreate.Name = "PrintAfterCreate"
        Me.ToolTip2.SetToolTip(Me.PrintAfterCreate, resources.GetString("PrintAfterCreate.ToolTip"))
        Me.PrintAfterCreate.UseVisualStyleBackColor = True
        '
        'ToGroup
        '
        Me.ToGroup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToGroup.FormattingEnabled = True
        resources.ApplyResources(Me.ToGroup, "ToGroup")
        Me.ToGroup.Name = "ToGroup"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'CreateCards
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CancelButton = Me.Button2
        Me.ControlBox = False
        Me.Controls.Add(Me.PrintAfterCreate)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreateCards"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CardsN As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LoginLen As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PassLen As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ParN As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CashNameCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ToTarif As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents PrintAfterCreate As System.Windows.Forms.CheckBox
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents MaxCardNum As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Series As System.Windows.Forms.ComboBox
    Friend WithEvents ToGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
End Namespace
