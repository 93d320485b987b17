Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CardsEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CardsEdit))
        Me.CashNameCombo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Par = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToTariff = New System.Windows.Forms.ComboBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ToGroup = New System.Windows.Forms.ComboBox()
        Me.Series = New System.Windows.Forms.ComboBox()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CrendentialsPanel = New System.Windows.Forms.Panel()
        Me.Many = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Many2 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CrendentialsPanel.SuspendLayout()
        Me.Many.SuspendLayout()
        Me.Many2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CashNameCombo
        '
        resources.ApplyResources(Me.CashNameCombo, "CashNameCombo")
        Me.CashNameCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CashNameCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CashNameCombo.ForeColor = System.Drawing.Color.Black
        Me.CashNameCombo.FormattingEnabled = True
        Me.CashNameCombo.Items.AddRange(New Object() {resources.GetString("CashNameCombo.Items"), resources.GetString("CashNameCombo.Items1"), resources.GetString("CashNameCombo.Items2")})
        Me.CashNameCombo.Name = "CashNameCombo"
        Me.ToolTip1.SetToolTip(Me.CashNameCombo, resources.GetString("CashNameCombo.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Par
        '
        resources.ApplyResources(Me.Par, "Par")
        Me.Par.BackColor = System.Drawing.SystemColors.Window
        Me.Par.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Par.ForeColor = System.Drawing.Color.Black
        Me.Par.Name = "Par"
        Me.ToolTip1.SetToolTip(Me.Par, resources.GetString("Par.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseCompatibleTextRendering = True
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseCompatibleTextRendering = True
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'ToTariff
        '
        resources.ApplyResources(Me.ToTariff, "ToTariff")
        Me.ToTariff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToTariff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToTariff.ForeColor = System.Drawing.Color.Black
        Me.ToTariff.FormattingEnabled = True
        Me.ToTariff.Items.AddRange(New Object() {resources.GetString("ToTariff.Items"), resources.GetString("ToTariff.Items1")})
        Me.ToTariff.Name = "ToTariff"
        Me.ToolTip1.SetToolTip(Me.ToTariff, resources.GetString("ToTariff.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Checked = True
        Me.OnOff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ToGroup
        '
        resources.ApplyResources(Me.ToGroup, "ToGroup")
        Me.ToGroup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ToGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToGroup.ForeColor = System.Drawing.Color.Black
        Me.ToGroup.FormattingEnabled = True
        Me.ToGroup.Name = "ToGroup"
        Me.ToolTip1.SetToolTip(Me.ToGroup, resources.GetString("ToGroup.ToolTip"))
        '
        'Series
        '
        resources.ApplyResources(Me.Series, "Series")
        Me.Series.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Series.ForeColor = System.Drawing.Color.Black
        Me.Series.FormattingEnabled = True
        Me.Series.Name = "Series"
        Me.ToolTip1.SetToolTip(Me.Series, resources.GetString("Series.ToolTip"))
        '
        'PassText
        '
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.BackColor = System.Drawing.SystemColors.Window
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassText.ForeColor = System.Drawing.Color.Black
        Me.PassText.Name = "PassText"
        Me.ToolTip1.SetToolTip(Me.PassText, resources.GetString("PassText.ToolTip"))
        '
        'LoginText
        '
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.BackColor = System.Drawing.SystemColors.Window
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LoginText.ForeColor = System.Drawing.Color.Black
        Me.LoginText.Name = "LoginText"
        Me.ToolTip1.SetToolTip(Me.LoginText, resources.GetString("LoginText.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'CrendentialsPanel
        '
        resources.ApplyResources(Me.CrendentialsPanel, "CrendentialsPanel")
        Me.CrendentialsPanel.Controls.Add(Me.Label3)
        Me.CrendentialsPanel.Controls.Add(Me.LoginText)
        Me.CrendentialsPanel.Controls.Add(Me.Label2)
        Me.CrendentialsPanel.Controls.Add(Me.PassText)
        Me.CrendentialsPanel.Name = "CrendentialsPanel"
        Me.ToolTip1.SetToolTip(Me.CrendentialsPanel, resources.GetString("CrendentialsPanel.ToolTip"))
        '
        'Many
        '
        resources.ApplyResources(Me.Many, "Many")
        Me.Many.Controls.Add(Me.Button3)
        Me.Many.Name = "Many"
        Me.ToolTip1.SetToolTip(Me.Many, resources.GetString("Many.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Many2
        '
        resources.ApplyResources(Me.Many2, "Many2")
        Me.Many2.Controls.Add(Me.Button4)
        Me.Many2.Name = "Many2"
        Me.ToolTip1.SetToolTip(Me.Many2, resources.GetString("Many2.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'CardsEdit
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.ToGroup)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Many2)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Series)
        Me.Controls.Add(Me.OnOff)
        Me.Controls.Add(Me.Many)
        Me.Controls.Add(Me.CrendentialsPanel)
        Me.Controls.Add(Me.ToTariff)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.CashNameCombo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Par)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CardsEdit"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.CrendentialsPanel.ResumeLayout(False)
        Me.CrendentialsPanel.PerformLayout()
        Me.Many.ResumeLayout(False)
        Me.Many2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CashNameCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Par As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToTariff As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LoginText As System.Windows.Forms.TextBox
    Friend WithEvents CrendentialsPanel As System.Windows.Forms.Panel
    Friend WithEvents Many As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Series As System.Windows.Forms.ComboBox
    Friend WithEvents Many2 As System.Windows.Forms.Panel
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ToGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

End Class
End Namespace
