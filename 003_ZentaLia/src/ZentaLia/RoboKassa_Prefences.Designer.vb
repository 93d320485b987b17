Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RoboKassa_Prefences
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
        Me.Login = New System.Windows.Forms.TextBox()
        Me.Password = New System.Windows.Forms.TextBox()
        Me.Password2 = New System.Windows.Forms.TextBox()
        Me.OnlinePayComm = New System.Windows.Forms.TextBox()
        Me.OnlinePayComm2 = New System.Windows.Forms.TextBox()
        Me.UseIPFilter = New System.Windows.Forms.CheckBox()
        Me.Ya_ProviderComission = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Login
        '
        Me.Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Login.Location = New System.Drawing.Point(12, 12)
        Me.Login.Name = "Login"
        Me.Login.Size = New System.Drawing.Size(236, 20)
        Me.Login.TabIndex = 0
        '
        'Password
        '
        Me.Password.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Password.Location = New System.Drawing.Point(12, 38)
        Me.Password.Name = "Password"
        Me.Password.Size = New System.Drawing.Size(236, 20)
        Me.Password.TabIndex = 1
        '
        'Password2
        '
        Me.Password2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Password2.Location = New System.Drawing.Point(12, 64)
        Me.Password2.Name = "Password2"
        Me.Password2.Size = New System.Drawing.Size(236, 20)
        Me.Password2.TabIndex = 2
        '
        'OnlinePayComm
        '
        Me.OnlinePayComm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnlinePayComm.Location = New System.Drawing.Point(12, 90)
        Me.OnlinePayComm.Name = "OnlinePayComm"
        Me.OnlinePayComm.Size = New System.Drawing.Size(236, 20)
        Me.OnlinePayComm.TabIndex = 3
        '
        'OnlinePayComm2
        '
        Me.OnlinePayComm2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnlinePayComm2.Location = New System.Drawing.Point(12, 116)
        Me.OnlinePayComm2.Name = "OnlinePayComm2"
        Me.OnlinePayComm2.Size = New System.Drawing.Size(236, 20)
        Me.OnlinePayComm2.TabIndex = 4
        '
        'UseIPFilter
        '
        Me.UseIPFilter.AutoSize = True
        Me.UseIPFilter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseIPFilter.Location = New System.Drawing.Point(12, 142)
        Me.UseIPFilter.Name = "UseIPFilter"
        Me.UseIPFilter.Size = New System.Drawing.Size(15, 14)
        Me.UseIPFilter.TabIndex = 5
        Me.UseIPFilter.UseVisualStyleBackColor = True
        '
        'Ya_ProviderComission
        '
        Me.Ya_ProviderComission.AutoSize = True
        Me.Ya_ProviderComission.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Ya_ProviderComission.Location = New System.Drawing.Point(12, 166)
        Me.Ya_ProviderComission.Name = "Ya_ProviderComission"
        Me.Ya_ProviderComission.Size = New System.Drawing.Size(15, 14)
        Me.Ya_ProviderComission.TabIndex = 6
        Me.Ya_ProviderComission.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(142, 196)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(50, 28)
        Me.Button1.TabIndex = 7
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(198, 196)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(50, 28)
        Me.Button2.TabIndex = 8
        Me.Button2.UseVisualStyleBackColor = True
        '
        'RoboKassa_Prefences
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(260, 236)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Ya_ProviderComission)
        Me.Controls.Add(Me.UseIPFilter)
        Me.Controls.Add(Me.OnlinePayComm2)
        Me.Controls.Add(Me.OnlinePayComm)
        Me.Controls.Add(Me.Password2)
        Me.Controls.Add(Me.Password)
        Me.Controls.Add(Me.Login)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RoboKassa_Prefences"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Login As System.Windows.Forms.TextBox
    Friend WithEvents Password As System.Windows.Forms.TextBox
    Friend WithEvents Password2 As System.Windows.Forms.TextBox
    Friend WithEvents OnlinePayComm As System.Windows.Forms.TextBox
    Friend WithEvents OnlinePayComm2 As System.Windows.Forms.TextBox
    Friend WithEvents UseIPFilter As System.Windows.Forms.CheckBox
    Friend WithEvents Ya_ProviderComission As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
