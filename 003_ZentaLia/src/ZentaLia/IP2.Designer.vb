Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IP2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IP2))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.IpText = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.IpText2 = New System.Windows.Forms.TextBox()
        Me.MacText = New System.Windows.Forms.TextBox()
        Me.ReadMac = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CommentText = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.IPPanel = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CrendentialsPanel = New System.Windows.Forms.Panel()
        Me.IPPanel.SuspendLayout()
        Me.CrendentialsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'IpText
        '
        Me.IpText.AcceptsTab = True
        Me.IpText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.IpText, "IpText")
        Me.IpText.Name = "IpText"
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.Tag = "-1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.TabStop = False
        Me.CButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'IpText2
        '
        Me.IpText2.AcceptsTab = True
        Me.IpText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.IpText2, "IpText2")
        Me.IpText2.Name = "IpText2"
        '
        'MacText
        '
        Me.MacText.BackColor = System.Drawing.SystemColors.Window
        Me.MacText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MacText.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MacText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MacText, "MacText")
        Me.MacText.Name = "MacText"
        '
        'ReadMac
        '
        Me.ReadMac.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadMac.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ReadMac, "ReadMac")
        Me.ReadMac.Name = "ReadMac"
        Me.ToolTip1.SetToolTip(Me.ReadMac, resources.GetString("ReadMac.ToolTip"))
        Me.ReadMac.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Name = "Label9"
        Me.Label9.UseCompatibleTextRendering = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'CommentText
        '
        Me.CommentText.AcceptsTab = True
        Me.CommentText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CommentText, "CommentText")
        Me.CommentText.Name = "CommentText"
        Me.ToolTip1.SetToolTip(Me.CommentText, resources.GetString("CommentText.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'LoginText
        '
        Me.LoginText.AcceptsTab = True
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.Name = "LoginText"
        Me.ToolTip1.SetToolTip(Me.LoginText, resources.GetString("LoginText.ToolTip"))
        '
        'PassText
        '
        Me.PassText.AcceptsTab = True
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.Name = "PassText"
        Me.ToolTip1.SetToolTip(Me.PassText, resources.GetString("PassText.ToolTip"))
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'IPPanel
        '
        Me.IPPanel.Controls.Add(Me.Button2)
        Me.IPPanel.Controls.Add(Me.IpText)
        Me.IPPanel.Controls.Add(Me.Label3)
        Me.IPPanel.Controls.Add(Me.CommentText)
        Me.IPPanel.Controls.Add(Me.MacText)
        Me.IPPanel.Controls.Add(Me.ReadMac)
        Me.IPPanel.Controls.Add(Me.Label9)
        Me.IPPanel.Controls.Add(Me.IpText2)
        Me.IPPanel.Controls.Add(Me.Label1)
        Me.IPPanel.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.IPPanel, "IPPanel")
        Me.IPPanel.Name = "IPPanel"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'CrendentialsPanel
        '
        Me.CrendentialsPanel.Controls.Add(Me.Label5)
        Me.CrendentialsPanel.Controls.Add(Me.LoginText)
        Me.CrendentialsPanel.Controls.Add(Me.PassText)
        Me.CrendentialsPanel.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.CrendentialsPanel, "CrendentialsPanel")
        Me.CrendentialsPanel.Name = "CrendentialsPanel"
        '
        'IP2
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CrendentialsPanel)
        Me.Controls.Add(Me.IPPanel)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "IP2"
        Me.IPPanel.ResumeLayout(False)
        Me.IPPanel.PerformLayout()
        Me.CrendentialsPanel.ResumeLayout(False)
        Me.CrendentialsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents IpText As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents IpText2 As System.Windows.Forms.TextBox
    Friend WithEvents MacText As System.Windows.Forms.TextBox
    Friend WithEvents ReadMac As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CommentText As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents IPPanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoginText As System.Windows.Forms.TextBox
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents CrendentialsPanel As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
