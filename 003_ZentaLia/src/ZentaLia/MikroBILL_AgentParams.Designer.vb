Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroBILL_AgentParams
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroBILL_AgentParams))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.AgentGroup = New System.Windows.Forms.GroupBox()
        Me.AgentNoChangeIP = New System.Windows.Forms.CheckBox()
        Me.AgentCreatePPP = New System.Windows.Forms.CheckBox()
        Me.ShowBallanceDays = New System.Windows.Forms.CheckBox()
        Me.AgentWithoutCrendentials = New System.Windows.Forms.CheckBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.BlockedAgentCanConnectPPP = New System.Windows.Forms.CheckBox()
        Me.AgentCheck = New System.Windows.Forms.CheckBox()
        Me.BlockWithoutAgent = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.AgentGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.AgentGroup)
        Me.GroupBox1.Controls.Add(Me.AgentCheck)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'AgentGroup
        '
        resources.ApplyResources(Me.AgentGroup, "AgentGroup")
        Me.AgentGroup.Controls.Add(Me.AgentNoChangeIP)
        Me.AgentGroup.Controls.Add(Me.AgentCreatePPP)
        Me.AgentGroup.Controls.Add(Me.ShowBallanceDays)
        Me.AgentGroup.Controls.Add(Me.AgentWithoutCrendentials)
        Me.AgentGroup.Controls.Add(Me.Button3)
        Me.AgentGroup.Controls.Add(Me.BlockedAgentCanConnectPPP)
        Me.AgentGroup.Name = "AgentGroup"
        Me.AgentGroup.TabStop = False
        Me.ToolTip1.SetToolTip(Me.AgentGroup, resources.GetString("AgentGroup.ToolTip"))
        '
        'AgentNoChangeIP
        '
        resources.ApplyResources(Me.AgentNoChangeIP, "AgentNoChangeIP")
        Me.AgentNoChangeIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AgentNoChangeIP.Name = "AgentNoChangeIP"
        Me.ToolTip1.SetToolTip(Me.AgentNoChangeIP, resources.GetString("AgentNoChangeIP.ToolTip"))
        Me.AgentNoChangeIP.UseVisualStyleBackColor = True
        '
        'AgentCreatePPP
        '
        resources.ApplyResources(Me.AgentCreatePPP, "AgentCreatePPP")
        Me.AgentCreatePPP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AgentCreatePPP.Name = "AgentCreatePPP"
        Me.ToolTip1.SetToolTip(Me.AgentCreatePPP, resources.GetString("AgentCreatePPP.ToolTip"))
        Me.AgentCreatePPP.UseVisualStyleBackColor = True
        '
        'ShowBallanceDays
        '
        resources.ApplyResources(Me.ShowBallanceDays, "ShowBallanceDays")
        Me.ShowBallanceDays.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowBallanceDays.Name = "ShowBallanceDays"
        Me.ToolTip1.SetToolTip(Me.ShowBallanceDays, resources.GetString("ShowBallanceDays.ToolTip"))
        Me.ShowBallanceDays.UseVisualStyleBackColor = True
        '
        'AgentWithoutCrendentials
        '
        resources.ApplyResources(Me.AgentWithoutCrendentials, "AgentWithoutCrendentials")
        Me.AgentWithoutCrendentials.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AgentWithoutCrendentials.Name = "AgentWithoutCrendentials"
        Me.ToolTip1.SetToolTip(Me.AgentWithoutCrendentials, resources.GetString("AgentWithoutCrendentials.ToolTip"))
        Me.AgentWithoutCrendentials.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = Global.My.Resources.Resources.photo_add_4286
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'BlockedAgentCanConnectPPP
        '
        resources.ApplyResources(Me.BlockedAgentCanConnectPPP, "BlockedAgentCanConnectPPP")
        Me.BlockedAgentCanConnectPPP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockedAgentCanConnectPPP.Name = "BlockedAgentCanConnectPPP"
        Me.ToolTip1.SetToolTip(Me.BlockedAgentCanConnectPPP, resources.GetString("BlockedAgentCanConnectPPP.ToolTip"))
        Me.BlockedAgentCanConnectPPP.UseVisualStyleBackColor = True
        '
        'AgentCheck
        '
        resources.ApplyResources(Me.AgentCheck, "AgentCheck")
        Me.AgentCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AgentCheck.Name = "AgentCheck"
        Me.ToolTip1.SetToolTip(Me.AgentCheck, resources.GetString("AgentCheck.ToolTip"))
        Me.AgentCheck.UseVisualStyleBackColor = True
        '
        'BlockWithoutAgent
        '
        resources.ApplyResources(Me.BlockWithoutAgent, "BlockWithoutAgent")
        Me.BlockWithoutAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithoutAgent.Name = "BlockWithoutAgent"
        Me.ToolTip1.SetToolTip(Me.BlockWithoutAgent, resources.GetString("BlockWithoutAgent.ToolTip"))
        Me.BlockWithoutAgent.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'MikroBILL_AgentParams
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BlockWithoutAgent)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MikroBILL_AgentParams"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.AgentGroup.ResumeLayout(False)
        Me.AgentGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents AgentNoChangeIP As System.Windows.Forms.CheckBox
    Friend WithEvents BlockWithoutAgent As System.Windows.Forms.CheckBox
    Friend WithEvents AgentCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ShowBallanceDays As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents BlockedAgentCanConnectPPP As System.Windows.Forms.CheckBox
    Friend WithEvents AgentWithoutCrendentials As System.Windows.Forms.CheckBox
    Friend WithEvents AgentCreatePPP As System.Windows.Forms.CheckBox
    Friend WithEvents AgentGroup As System.Windows.Forms.GroupBox
End Class
End Namespace
