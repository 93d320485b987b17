Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CardUsersConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CardUsersConfig))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FromClient = New System.Windows.Forms.RadioButton()
        Me.FromPool = New System.Windows.Forms.RadioButton()
        Me.DialIn_ = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupsBOX = New System.Windows.Forms.ComboBox()
        Me.TarifsBOX = New System.Windows.Forms.ComboBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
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
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.FromClient)
        Me.GroupBox1.Controls.Add(Me.FromPool)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'FromClient
        '
        resources.ApplyResources(Me.FromClient, "FromClient")
        Me.FromClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FromClient.Name = "FromClient"
        Me.FromClient.UseVisualStyleBackColor = True
        '
        'FromPool
        '
        resources.ApplyResources(Me.FromPool, "FromPool")
        Me.FromPool.Checked = True
        Me.FromPool.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FromPool.Name = "FromPool"
        Me.FromPool.TabStop = True
        Me.FromPool.UseVisualStyleBackColor = True
        '
        'DialIn_
        '
        Me.DialIn_.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DialIn_.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialIn_.FormattingEnabled = True
        Me.DialIn_.Items.AddRange(New Object() {resources.GetString("DialIn_.Items"), resources.GetString("DialIn_.Items1"), resources.GetString("DialIn_.Items2"), resources.GetString("DialIn_.Items3"), resources.GetString("DialIn_.Items4"), resources.GetString("DialIn_.Items5"), resources.GetString("DialIn_.Items6"), resources.GetString("DialIn_.Items7"), resources.GetString("DialIn_.Items8")})
        resources.ApplyResources(Me.DialIn_, "DialIn_")
        Me.DialIn_.Name = "DialIn_"
        Me.ToolTip1.SetToolTip(Me.DialIn_, resources.GetString("DialIn_.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'GroupsBOX
        '
        Me.GroupsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsBOX.DropDownHeight = 550
        Me.GroupsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupsBOX.DropDownWidth = 310
        Me.GroupsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.GroupsBOX, "GroupsBOX")
        Me.GroupsBOX.Name = "GroupsBOX"
        Me.ToolTip1.SetToolTip(Me.GroupsBOX, resources.GetString("GroupsBOX.ToolTip"))
        '
        'TarifsBOX
        '
        Me.TarifsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TarifsBOX.DropDownHeight = 550
        Me.TarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TarifsBOX.DropDownWidth = 310
        Me.TarifsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.TarifsBOX, "TarifsBOX")
        Me.TarifsBOX.Name = "TarifsBOX"
        Me.ToolTip1.SetToolTip(Me.TarifsBOX, resources.GetString("TarifsBOX.ToolTip"))
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'CardUsersConfig
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.GroupsManagerStart)
        Me.Controls.Add(Me.GroupsBOX)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.TarifsBOX)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.DialIn_)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CardUsersConfig"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FromClient As System.Windows.Forms.RadioButton
    Friend WithEvents FromPool As System.Windows.Forms.RadioButton
    Friend WithEvents DialIn_ As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TarifsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents GroupsManagerStart As System.Windows.Forms.Button
End Class
End Namespace
