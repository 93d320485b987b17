Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddTelnet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddTelnet))
        Me.CommentText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PortText = New System.Windows.Forms.TextBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.IPText = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button3 = New System.Windows.Forms.Button()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CommentText
        '
        Me.CommentText.BackColor = System.Drawing.Color.White
        Me.CommentText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CommentText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CommentText, "CommentText")
        Me.CommentText.Name = "CommentText"
        Me.CommentText.Tag = " "
        Me.ToolTip1.SetToolTip(Me.CommentText, resources.GetString("CommentText.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'PortText
        '
        Me.PortText.BackColor = System.Drawing.Color.White
        Me.PortText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PortText, "PortText")
        Me.PortText.Name = "PortText"
        Me.PortText.Tag = " "
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        '
        'PassText
        '
        Me.PassText.BackColor = System.Drawing.Color.White
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.Name = "PassText"
        Me.PassText.Tag = " "
        '
        'IPText
        '
        Me.IPText.BackColor = System.Drawing.Color.White
        Me.IPText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IPText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.IPText, "IPText")
        Me.IPText.Name = "IPText"
        Me.IPText.Tag = " "
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        '
        'LoginText
        '
        Me.LoginText.BackColor = System.Drawing.Color.White
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LoginText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.Name = "LoginText"
        Me.LoginText.Tag = " "
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Image = My.Resources.Resources.stock_calc_cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = My.Resources.Resources.stock_calc_accept
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.checkedbox2
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'NameText
        '
        Me.NameText.BackColor = System.Drawing.Color.White
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        Me.NameText.Tag = " "
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'AddTelnet
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OnOff)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CommentText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PortText)
        Me.Controls.Add(Me.Label49)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.PassText)
        Me.Controls.Add(Me.IPText)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.Label40)
        Me.Controls.Add(Me.LoginText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddTelnet"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CommentText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PortText As System.Windows.Forms.TextBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents PassText As System.Windows.Forms.TextBox
    Friend WithEvents IPText As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents LoginText As System.Windows.Forms.TextBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
