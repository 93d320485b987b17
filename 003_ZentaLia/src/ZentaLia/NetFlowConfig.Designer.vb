Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetFlowConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NetFlowConfig))
        Me.UseOhterMySQL_NetFlow = New System.Windows.Forms.CheckBox()
        Me.OtherMySQLGroup = New System.Windows.Forms.GroupBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.MySQLSrv_NetFlow = New System.Windows.Forms.TextBox()
        Me.MySQL_Port_NetFlow = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.MySQL_Login_NetFlow = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.MySQL_Pass_NetFlow = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MySQL_DB_Name_NetFlow = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CleanStatTime = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NetHelp = New System.Windows.Forms.Label()
        Me.NetStatMode = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowCollectorTime = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.OtherMySQLGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'UseOhterMySQL_NetFlow
        '
        resources.ApplyResources(Me.UseOhterMySQL_NetFlow, "UseOhterMySQL_NetFlow")
        Me.UseOhterMySQL_NetFlow.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseOhterMySQL_NetFlow.Name = "UseOhterMySQL_NetFlow"
        Me.UseOhterMySQL_NetFlow.UseVisualStyleBackColor = True
        '
        'OtherMySQLGroup
        '
        Me.OtherMySQLGroup.Controls.Add(Me.Button4)
        Me.OtherMySQLGroup.Controls.Add(Me.MySQLSrv_NetFlow)
        Me.OtherMySQLGroup.Controls.Add(Me.MySQL_Port_NetFlow)
        Me.OtherMySQLGroup.Controls.Add(Me.Label10)
        Me.OtherMySQLGroup.Controls.Add(Me.MySQL_Login_NetFlow)
        Me.OtherMySQLGroup.Controls.Add(Me.Label16)
        Me.OtherMySQLGroup.Controls.Add(Me.MySQL_Pass_NetFlow)
        Me.OtherMySQLGroup.Controls.Add(Me.Label5)
        Me.OtherMySQLGroup.Controls.Add(Me.MySQL_DB_Name_NetFlow)
        Me.OtherMySQLGroup.Controls.Add(Me.Label6)
        Me.OtherMySQLGroup.Controls.Add(Me.Label7)
        resources.ApplyResources(Me.OtherMySQLGroup, "OtherMySQLGroup")
        Me.OtherMySQLGroup.Name = "OtherMySQLGroup"
        Me.OtherMySQLGroup.TabStop = False
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'MySQLSrv_NetFlow
        '
        Me.MySQLSrv_NetFlow.BackColor = System.Drawing.Color.White
        Me.MySQLSrv_NetFlow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQLSrv_NetFlow.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQLSrv_NetFlow.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQLSrv_NetFlow, "MySQLSrv_NetFlow")
        Me.MySQLSrv_NetFlow.Name = "MySQLSrv_NetFlow"
        Me.MySQLSrv_NetFlow.TabStop = False
        Me.ToolTip1.SetToolTip(Me.MySQLSrv_NetFlow, resources.GetString("MySQLSrv_NetFlow.ToolTip"))
        '
        'MySQL_Port_NetFlow
        '
        resources.ApplyResources(Me.MySQL_Port_NetFlow, "MySQL_Port_NetFlow")
        Me.MySQL_Port_NetFlow.BackColor = System.Drawing.Color.White
        Me.MySQL_Port_NetFlow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Port_NetFlow.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.MySQL_Port_NetFlow.ForeColor = System.Drawing.Color.Black
        Me.MySQL_Port_NetFlow.Name = "MySQL_Port_NetFlow"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'MySQL_Login_NetFlow
        '
        Me.MySQL_Login_NetFlow.BackColor = System.Drawing.Color.White
        Me.MySQL_Login_NetFlow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Login_NetFlow.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Login_NetFlow, "MySQL_Login_NetFlow")
        Me.MySQL_Login_NetFlow.Name = "MySQL_Login_NetFlow"
        Me.ToolTip1.SetToolTip(Me.MySQL_Login_NetFlow, resources.GetString("MySQL_Login_NetFlow.ToolTip"))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'MySQL_Pass_NetFlow
        '
        Me.MySQL_Pass_NetFlow.BackColor = System.Drawing.Color.White
        Me.MySQL_Pass_NetFlow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_Pass_NetFlow.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_Pass_NetFlow, "MySQL_Pass_NetFlow")
        Me.MySQL_Pass_NetFlow.Name = "MySQL_Pass_NetFlow"
        Me.ToolTip1.SetToolTip(Me.MySQL_Pass_NetFlow, resources.GetString("MySQL_Pass_NetFlow.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'MySQL_DB_Name_NetFlow
        '
        Me.MySQL_DB_Name_NetFlow.BackColor = System.Drawing.Color.White
        Me.MySQL_DB_Name_NetFlow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MySQL_DB_Name_NetFlow.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MySQL_DB_Name_NetFlow, "MySQL_DB_Name_NetFlow")
        Me.MySQL_DB_Name_NetFlow.Name = "MySQL_DB_Name_NetFlow"
        Me.ToolTip1.SetToolTip(Me.MySQL_DB_Name_NetFlow, resources.GetString("MySQL_DB_Name_NetFlow.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'CleanStatTime
        '
        Me.CleanStatTime.AcceptsTab = True
        Me.CleanStatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.CleanStatTime, "CleanStatTime")
        Me.CleanStatTime.Name = "CleanStatTime"
        Me.ToolTip1.SetToolTip(Me.CleanStatTime, resources.GetString("CleanStatTime.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'NetHelp
        '
        resources.ApplyResources(Me.NetHelp, "NetHelp")
        Me.NetHelp.Name = "NetHelp"
        '
        'NetStatMode
        '
        Me.NetStatMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NetStatMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NetStatMode.FormattingEnabled = True
        Me.NetStatMode.Items.AddRange(New Object() {resources.GetString("NetStatMode.Items"), resources.GetString("NetStatMode.Items1"), resources.GetString("NetStatMode.Items2")})
        resources.ApplyResources(Me.NetStatMode, "NetStatMode")
        Me.NetStatMode.Name = "NetStatMode"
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
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'FlowCollectorTime
        '
        Me.FlowCollectorTime.AcceptsTab = True
        Me.FlowCollectorTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.FlowCollectorTime, "FlowCollectorTime")
        Me.FlowCollectorTime.Name = "FlowCollectorTime"
        Me.ToolTip1.SetToolTip(Me.FlowCollectorTime, resources.GetString("FlowCollectorTime.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'NetFlowConfig
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.FlowCollectorTime)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.UseOhterMySQL_NetFlow)
        Me.Controls.Add(Me.OtherMySQLGroup)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.CleanStatTime)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.NetStatMode)
        Me.Controls.Add(Me.NetHelp)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "NetFlowConfig"
        Me.OtherMySQLGroup.ResumeLayout(False)
        Me.OtherMySQLGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NetStatMode As System.Windows.Forms.ComboBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents NetHelp As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CleanStatTime As System.Windows.Forms.TextBox
    Friend WithEvents OtherMySQLGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents MySQLSrv_NetFlow As System.Windows.Forms.TextBox
    Friend WithEvents MySQL_Port_NetFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents MySQL_Login_NetFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents MySQL_Pass_NetFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MySQL_DB_Name_NetFlow As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents UseOhterMySQL_NetFlow As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents FlowCollectorTime As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
End Namespace
