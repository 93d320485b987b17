Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AgentConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AgentConfig))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BGimg = New System.Windows.Forms.PictureBox()
        Me.ICOimg = New System.Windows.Forms.PictureBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.IMGPlay = New System.Windows.Forms.PictureBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.IMGStop = New System.Windows.Forms.PictureBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.IMGClose = New System.Windows.Forms.PictureBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.IMGConfig = New System.Windows.Forms.PictureBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.IpText = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ClearObject = New System.Windows.Forms.PictureBox()
        Me.DisableChangeIP = New System.Windows.Forms.CheckBox()
        CType(Me.BGimg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ICOimg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IMGPlay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IMGStop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IMGClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IMGConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'BGimg
        '
        Me.BGimg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BGimg.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.BGimg, "BGimg")
        Me.BGimg.Name = "BGimg"
        Me.BGimg.TabStop = False
        '
        'ICOimg
        '
        Me.ICOimg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ICOimg.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.ICOimg, "ICOimg")
        Me.ICOimg.Name = "ICOimg"
        Me.ICOimg.TabStop = False
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Name = "Label1"
        '
        'IMGPlay
        '
        Me.IMGPlay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IMGPlay.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.IMGPlay, "IMGPlay")
        Me.IMGPlay.Name = "IMGPlay"
        Me.IMGPlay.TabStop = False
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'IMGStop
        '
        Me.IMGStop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IMGStop.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.IMGStop, "IMGStop")
        Me.IMGStop.Name = "IMGStop"
        Me.IMGStop.TabStop = False
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.Gray
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.Gray
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.Gray
        Me.Label5.Name = "Label5"
        '
        'IMGClose
        '
        Me.IMGClose.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IMGClose.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.IMGClose, "IMGClose")
        Me.IMGClose.Name = "IMGClose"
        Me.IMGClose.TabStop = False
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'IMGConfig
        '
        Me.IMGConfig.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IMGConfig.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.IMGConfig, "IMGConfig")
        Me.IMGConfig.Name = "IMGConfig"
        Me.IMGConfig.TabStop = False
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'IpText
        '
        Me.IpText.AcceptsTab = True
        Me.IpText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.IpText, "IpText")
        Me.IpText.Name = "IpText"
        Me.ToolTip1.SetToolTip(Me.IpText, resources.GetString("IpText.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'ClearObject
        '
        Me.ClearObject.BackColor = System.Drawing.Color.Transparent
        Me.ClearObject.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ClearObject, "ClearObject")
        Me.ClearObject.Name = "ClearObject"
        Me.ClearObject.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ClearObject, resources.GetString("ClearObject.ToolTip"))
        '
        'DisableChangeIP
        '
        resources.ApplyResources(Me.DisableChangeIP, "DisableChangeIP")
        Me.DisableChangeIP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DisableChangeIP.Name = "DisableChangeIP"
        Me.DisableChangeIP.UseVisualStyleBackColor = True
        '
        'AgentConfig
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button3
        Me.Controls.Add(Me.ClearObject)
        Me.Controls.Add(Me.DisableChangeIP)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.IpText)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.IMGClose)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.IMGConfig)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.IMGStop)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.IMGPlay)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.ICOimg)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.BGimg)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AgentConfig"
        CType(Me.BGimg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ICOimg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IMGPlay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IMGStop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IMGClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IMGConfig, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents BGimg As System.Windows.Forms.PictureBox
    Friend WithEvents ICOimg As System.Windows.Forms.PictureBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents IMGPlay As System.Windows.Forms.PictureBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents IMGStop As System.Windows.Forms.PictureBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents IMGClose As System.Windows.Forms.PictureBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents IMGConfig As System.Windows.Forms.PictureBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents IpText As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents DisableChangeIP As System.Windows.Forms.CheckBox
    Friend WithEvents ClearObject As System.Windows.Forms.PictureBox
End Class
End Namespace
