Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSMSCard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddSMSCard))
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.UsrLbl = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.POST_Query = New System.Windows.Forms.TextBox()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PassPanel = New System.Windows.Forms.Panel()
        Me.PassText2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.USBPanel = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ModemChannel = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Tiks = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PinCode = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PORT = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CardType = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.POST_PANEL = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.PassPanel.SuspendLayout()
        Me.USBPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.POST_PANEL.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'LoginText
        '
        Me.LoginText.AcceptsTab = True
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LoginText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.LoginText.Name = "LoginText"
        Me.ToolTip1.SetToolTip(Me.LoginText, resources.GetString("LoginText.ToolTip"))
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        Me.ToolTip1.SetToolTip(Me.UsrLbl, resources.GetString("UsrLbl.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'POST_Query
        '
        Me.POST_Query.AcceptsTab = True
        resources.ApplyResources(Me.POST_Query, "POST_Query")
        Me.POST_Query.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.POST_Query.Name = "POST_Query"
        Me.ToolTip1.SetToolTip(Me.POST_Query, resources.GetString("POST_Query.ToolTip"))
        '
        'PassText
        '
        Me.PassText.AcceptsTab = True
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassText.Name = "PassText"
        Me.ToolTip1.SetToolTip(Me.PassText, resources.GetString("PassText.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'PassPanel
        '
        resources.ApplyResources(Me.PassPanel, "PassPanel")
        Me.PassPanel.Controls.Add(Me.PassText)
        Me.PassPanel.Controls.Add(Me.PassText2)
        Me.PassPanel.Controls.Add(Me.Label7)
        Me.PassPanel.Controls.Add(Me.Label2)
        Me.PassPanel.Name = "PassPanel"
        Me.ToolTip1.SetToolTip(Me.PassPanel, resources.GetString("PassPanel.ToolTip"))
        '
        'PassText2
        '
        Me.PassText2.AcceptsTab = True
        resources.ApplyResources(Me.PassText2, "PassText2")
        Me.PassText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassText2.Name = "PassText2"
        Me.ToolTip1.SetToolTip(Me.PassText2, resources.GetString("PassText2.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'USBPanel
        '
        resources.ApplyResources(Me.USBPanel, "USBPanel")
        Me.USBPanel.Controls.Add(Me.Panel1)
        Me.USBPanel.Controls.Add(Me.PinCode)
        Me.USBPanel.Controls.Add(Me.Label10)
        Me.USBPanel.Controls.Add(Me.Label6)
        Me.USBPanel.Controls.Add(Me.PORT)
        Me.USBPanel.Controls.Add(Me.Label4)
        Me.USBPanel.Name = "USBPanel"
        Me.ToolTip1.SetToolTip(Me.USBPanel, resources.GetString("USBPanel.ToolTip"))
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.ModemChannel)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Tiks)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'ModemChannel
        '
        resources.ApplyResources(Me.ModemChannel, "ModemChannel")
        Me.ModemChannel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ModemChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ModemChannel.FormattingEnabled = True
        Me.ModemChannel.Items.AddRange(New Object() {resources.GetString("ModemChannel.Items"), resources.GetString("ModemChannel.Items1"), resources.GetString("ModemChannel.Items2"), resources.GetString("ModemChannel.Items3"), resources.GetString("ModemChannel.Items4"), resources.GetString("ModemChannel.Items5"), resources.GetString("ModemChannel.Items6"), resources.GetString("ModemChannel.Items7"), resources.GetString("ModemChannel.Items8"), resources.GetString("ModemChannel.Items9"), resources.GetString("ModemChannel.Items10")})
        Me.ModemChannel.Name = "ModemChannel"
        Me.ModemChannel.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ModemChannel, resources.GetString("ModemChannel.ToolTip"))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'Tiks
        '
        resources.ApplyResources(Me.Tiks, "Tiks")
        Me.Tiks.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Tiks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Tiks.FormattingEnabled = True
        Me.Tiks.Items.AddRange(New Object() {resources.GetString("Tiks.Items"), resources.GetString("Tiks.Items1"), resources.GetString("Tiks.Items2"), resources.GetString("Tiks.Items3"), resources.GetString("Tiks.Items4"), resources.GetString("Tiks.Items5"), resources.GetString("Tiks.Items6"), resources.GetString("Tiks.Items7")})
        Me.Tiks.Name = "Tiks"
        Me.Tiks.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Tiks, resources.GetString("Tiks.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'PinCode
        '
        Me.PinCode.AcceptsTab = True
        resources.ApplyResources(Me.PinCode, "PinCode")
        Me.PinCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PinCode.Name = "PinCode"
        Me.ToolTip1.SetToolTip(Me.PinCode, resources.GetString("PinCode.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'PORT
        '
        resources.ApplyResources(Me.PORT, "PORT")
        Me.PORT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PORT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PORT.FormattingEnabled = True
        Me.PORT.Items.AddRange(New Object() {resources.GetString("PORT.Items"), resources.GetString("PORT.Items1"), resources.GetString("PORT.Items2"), resources.GetString("PORT.Items3"), resources.GetString("PORT.Items4"), resources.GetString("PORT.Items5"), resources.GetString("PORT.Items6"), resources.GetString("PORT.Items7"), resources.GetString("PORT.Items8"), resources.GetString("PORT.Items9"), resources.GetString("PORT.Items10"), resources.GetString("PORT.Items11"), resources.GetString("PORT.Items12"), resources.GetString("PORT.Items13"), resources.GetString("PORT.Items14"), resources.GetString("PORT.Items15"), resources.GetString("PORT.Items16"), resources.GetString("PORT.Items17"), resources.GetString("PORT.Items18"), resources.GetString("PORT.Items19"), resources.GetString("PORT.Items20"), resources.GetString("PORT.Items21"), resources.GetString("PORT.Items22"), resources.GetString("PORT.Items23"), resources.GetString("PORT.Items24"), resources.GetString("PORT.Items25"), resources.GetString("PORT.Items26"), resources.GetString("PORT.Items27"), resources.GetString("PORT.Items28"), resources.GetString("PORT.Items29"), resources.GetString("PORT.Items30")})
        Me.PORT.Name = "PORT"
        Me.PORT.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PORT, resources.GetString("PORT.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'CardType
        '
        resources.ApplyResources(Me.CardType, "CardType")
        Me.CardType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CardType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CardType.FormattingEnabled = True
        Me.CardType.Items.AddRange(New Object() {resources.GetString("CardType.Items"), resources.GetString("CardType.Items1"), resources.GetString("CardType.Items2"), resources.GetString("CardType.Items3"), resources.GetString("CardType.Items4"), resources.GetString("CardType.Items5"), resources.GetString("CardType.Items6")})
        Me.CardType.Name = "CardType"
        Me.ToolTip1.SetToolTip(Me.CardType, resources.GetString("CardType.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.mail_forward
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'POST_PANEL
        '
        resources.ApplyResources(Me.POST_PANEL, "POST_PANEL")
        Me.POST_PANEL.Controls.Add(Me.POST_Query)
        Me.POST_PANEL.Controls.Add(Me.Label12)
        Me.POST_PANEL.Name = "POST_PANEL"
        Me.ToolTip1.SetToolTip(Me.POST_PANEL, resources.GetString("POST_PANEL.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'Timer1
        '
        Me.Timer1.Interval = 2500
        '
        'AddSMSCard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.USBPanel)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CardType)
        Me.Controls.Add(Me.PassPanel)
        Me.Controls.Add(Me.UsrLbl)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LoginText)
        Me.Controls.Add(Me.POST_PANEL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddSMSCard"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.PassPanel.ResumeLayout(False)
        Me.PassPanel.PerformLayout()
        Me.USBPanel.ResumeLayout(False)
        Me.USBPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.POST_PANEL.ResumeLayout(False)
        Me.POST_PANEL.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LoginText As System.Windows.Forms.TextBox
    Friend WithEvents UsrLbl As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents PassPanel As System.Windows.Forms.Panel
    Friend WithEvents USBPanel As System.Windows.Forms.Panel
    Friend WithEvents PORT As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Tiks As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CardType As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PassText2 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ModemChannel As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PinCode As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents POST_PANEL As System.Windows.Forms.Panel
    Friend WithEvents POST_Query As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
End Class
End Namespace
