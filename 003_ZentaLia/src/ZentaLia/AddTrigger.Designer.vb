Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddTrigger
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
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.TypeText = New System.Windows.Forms.ComboBox()
        Me.UseScript = New System.Windows.Forms.RadioButton()
        Me.UseTelnet = New System.Windows.Forms.RadioButton()
        Me.TrafficPanel = New System.Windows.Forms.Panel()
        Me.EventPanel = New System.Windows.Forms.Panel()
        Me.TriggerEnabled = New System.Windows.Forms.CheckBox()
        Me.TrafficLimit = New System.Windows.Forms.TextBox()
        Me.TrafType = New System.Windows.Forms.ComboBox()
        Me.TrafCalculationType = New System.Windows.Forms.ComboBox()
        Me.ScriptsList = New System.Windows.Forms.ComboBox()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.TelnetCommands = New System.Windows.Forms.TextBox()
        Me.TriggerEnabled2 = New System.Windows.Forms.CheckBox()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.TelnetConnectionsList2 = New System.Windows.Forms.ComboBox()
        Me.TelnetCommands2 = New System.Windows.Forms.TextBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.TrafficPanel.SuspendLayout()
        Me.EventPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameText
        '
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Location = New System.Drawing.Point(12, 12)
        Me.NameText.Name = "NameText"
        Me.NameText.Size = New System.Drawing.Size(336, 20)
        Me.NameText.TabIndex = 0
        '
        'TypeText
        '
        Me.TypeText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeText.FormattingEnabled = True
        Me.TypeText.Location = New System.Drawing.Point(12, 38)
        Me.TypeText.Name = "TypeText"
        Me.TypeText.Size = New System.Drawing.Size(336, 21)
        Me.TypeText.TabIndex = 1
        '
        'UseScript
        '
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Location = New System.Drawing.Point(12, 66)
        Me.UseScript.Name = "UseScript"
        Me.UseScript.Size = New System.Drawing.Size(160, 20)
        Me.UseScript.TabIndex = 2
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'UseTelnet
        '
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Location = New System.Drawing.Point(188, 66)
        Me.UseTelnet.Name = "UseTelnet"
        Me.UseTelnet.Size = New System.Drawing.Size(160, 20)
        Me.UseTelnet.TabIndex = 3
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'TrafficPanel
        '
        Me.TrafficPanel.Location = New System.Drawing.Point(12, 92)
        Me.TrafficPanel.Name = "TrafficPanel"
        Me.TrafficPanel.Size = New System.Drawing.Size(336, 180)
        Me.TrafficPanel.TabIndex = 4
        '
        'EventPanel
        '
        Me.EventPanel.Location = New System.Drawing.Point(12, 92)
        Me.EventPanel.Name = "EventPanel"
        Me.EventPanel.Size = New System.Drawing.Size(336, 180)
        Me.EventPanel.TabIndex = 5
        Me.EventPanel.Visible = False
        '
        'TriggerEnabled
        '
        Me.TriggerEnabled.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TriggerEnabled.Location = New System.Drawing.Point(0, 0)
        Me.TriggerEnabled.Name = "TriggerEnabled"
        Me.TriggerEnabled.Size = New System.Drawing.Size(336, 20)
        Me.TriggerEnabled.TabIndex = 6
        Me.TriggerEnabled.UseVisualStyleBackColor = True
        '
        'TrafficLimit
        '
        Me.TrafficLimit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrafficLimit.Location = New System.Drawing.Point(0, 24)
        Me.TrafficLimit.Name = "TrafficLimit"
        Me.TrafficLimit.Size = New System.Drawing.Size(100, 20)
        Me.TrafficLimit.TabIndex = 7
        '
        'TrafType
        '
        Me.TrafType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TrafType.FormattingEnabled = True
        Me.TrafType.Location = New System.Drawing.Point(106, 24)
        Me.TrafType.Name = "TrafType"
        Me.TrafType.Size = New System.Drawing.Size(110, 21)
        Me.TrafType.TabIndex = 8
        '
        'TrafCalculationType
        '
        Me.TrafCalculationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TrafCalculationType.FormattingEnabled = True
        Me.TrafCalculationType.Location = New System.Drawing.Point(222, 24)
        Me.TrafCalculationType.Name = "TrafCalculationType"
        Me.TrafCalculationType.Size = New System.Drawing.Size(114, 21)
        Me.TrafCalculationType.TabIndex = 9
        '
        'ScriptsList
        '
        Me.ScriptsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList.FormattingEnabled = True
        Me.ScriptsList.Location = New System.Drawing.Point(0, 50)
        Me.ScriptsList.Name = "ScriptsList"
        Me.ScriptsList.Size = New System.Drawing.Size(336, 21)
        Me.ScriptsList.TabIndex = 10
        '
        'TelnetConnectionsList
        '
        Me.TelnetConnectionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList.FormattingEnabled = True
        Me.TelnetConnectionsList.Location = New System.Drawing.Point(0, 76)
        Me.TelnetConnectionsList.Name = "TelnetConnectionsList"
        Me.TelnetConnectionsList.Size = New System.Drawing.Size(336, 21)
        Me.TelnetConnectionsList.TabIndex = 11
        '
        'TelnetCommands
        '
        Me.TelnetCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TelnetCommands.Multiline = True
        Me.TelnetCommands.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TelnetCommands.Location = New System.Drawing.Point(0, 102)
        Me.TelnetCommands.Name = "TelnetCommands"
        Me.TelnetCommands.Size = New System.Drawing.Size(336, 76)
        Me.TelnetCommands.TabIndex = 12
        '
        'TriggerEnabled2
        '
        Me.TriggerEnabled2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TriggerEnabled2.Location = New System.Drawing.Point(0, 0)
        Me.TriggerEnabled2.Name = "TriggerEnabled2"
        Me.TriggerEnabled2.Size = New System.Drawing.Size(336, 20)
        Me.TriggerEnabled2.TabIndex = 13
        Me.TriggerEnabled2.UseVisualStyleBackColor = True
        '
        'ScriptsList2
        '
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = True
        Me.ScriptsList2.Location = New System.Drawing.Point(0, 50)
        Me.ScriptsList2.Name = "ScriptsList2"
        Me.ScriptsList2.Size = New System.Drawing.Size(336, 21)
        Me.ScriptsList2.TabIndex = 14
        '
        'TelnetConnectionsList2
        '
        Me.TelnetConnectionsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList2.FormattingEnabled = True
        Me.TelnetConnectionsList2.Location = New System.Drawing.Point(0, 76)
        Me.TelnetConnectionsList2.Name = "TelnetConnectionsList2"
        Me.TelnetConnectionsList2.Size = New System.Drawing.Size(336, 21)
        Me.TelnetConnectionsList2.TabIndex = 15
        '
        'TelnetCommands2
        '
        Me.TelnetCommands2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TelnetCommands2.Multiline = True
        Me.TelnetCommands2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TelnetCommands2.Location = New System.Drawing.Point(0, 102)
        Me.TelnetCommands2.Name = "TelnetCommands2"
        Me.TelnetCommands2.Size = New System.Drawing.Size(336, 76)
        Me.TelnetCommands2.TabIndex = 16
        '
        'OKButton
        '
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.OKButton.Location = New System.Drawing.Point(242, 280)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(50, 28)
        Me.OKButton.TabIndex = 17
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.CButton.Location = New System.Drawing.Point(298, 280)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(50, 28)
        Me.CButton.TabIndex = 18
        Me.CButton.UseVisualStyleBackColor = True
        Me.TrafficPanel.Controls.Add(Me.TriggerEnabled)
        Me.TrafficPanel.Controls.Add(Me.TrafficLimit)
        Me.TrafficPanel.Controls.Add(Me.TrafType)
        Me.TrafficPanel.Controls.Add(Me.TrafCalculationType)
        Me.TrafficPanel.Controls.Add(Me.ScriptsList)
        Me.TrafficPanel.Controls.Add(Me.TelnetConnectionsList)
        Me.TrafficPanel.Controls.Add(Me.TelnetCommands)
        Me.EventPanel.Controls.Add(Me.TriggerEnabled2)
        Me.EventPanel.Controls.Add(Me.ScriptsList2)
        Me.EventPanel.Controls.Add(Me.TelnetConnectionsList2)
        Me.EventPanel.Controls.Add(Me.TelnetCommands2)
        '
        'AddTrigger
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(360, 320)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.EventPanel)
        Me.Controls.Add(Me.TrafficPanel)
        Me.Controls.Add(Me.UseTelnet)
        Me.Controls.Add(Me.UseScript)
        Me.Controls.Add(Me.TypeText)
        Me.Controls.Add(Me.NameText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTrigger"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TrafficPanel.ResumeLayout(False)
        Me.TrafficPanel.PerformLayout()
        Me.EventPanel.ResumeLayout(False)
        Me.EventPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents TypeText As System.Windows.Forms.ComboBox
    Friend WithEvents UseScript As System.Windows.Forms.RadioButton
    Friend WithEvents UseTelnet As System.Windows.Forms.RadioButton
    Friend WithEvents TrafficPanel As System.Windows.Forms.Panel
    Friend WithEvents EventPanel As System.Windows.Forms.Panel
    Friend WithEvents TriggerEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents TrafficLimit As System.Windows.Forms.TextBox
    Friend WithEvents TrafType As System.Windows.Forms.ComboBox
    Friend WithEvents TrafCalculationType As System.Windows.Forms.ComboBox
    Friend WithEvents ScriptsList As System.Windows.Forms.ComboBox
    Friend WithEvents TelnetConnectionsList As System.Windows.Forms.ComboBox
    Friend WithEvents TelnetCommands As System.Windows.Forms.TextBox
    Friend WithEvents TriggerEnabled2 As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptsList2 As System.Windows.Forms.ComboBox
    Friend WithEvents TelnetConnectionsList2 As System.Windows.Forms.ComboBox
    Friend WithEvents TelnetCommands2 As System.Windows.Forms.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
End Namespace
