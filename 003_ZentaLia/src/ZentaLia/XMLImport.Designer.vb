Namespace ZentaLia
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class XMLImport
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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XMLImport))
            Me.Button2 = New System.Windows.Forms.Button()
            Me.Button1 = New System.Windows.Forms.Button()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            Me.ConfigImport = New System.Windows.Forms.CheckBox()
            Me.ClientsImport = New System.Windows.Forms.CheckBox()
            Me.GroupsImport = New System.Windows.Forms.CheckBox()
            Me.TarifsImport = New System.Windows.Forms.CheckBox()
            Me.PictureBox1 = New System.Windows.Forms.PictureBox()
            Me.GroupBox1.SuspendLayout()
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'Button2
            '
            resources.ApplyResources(Me.Button2, "Button2")
            Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
            Me.Button2.Name = "Button2"
            Me.Button2.UseVisualStyleBackColor = True
            '
            'Button1
            '
            resources.ApplyResources(Me.Button1, "Button1")
            Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
            Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Button1.Image = My.Resources.Resources.stock_calc_accept
            Me.Button1.Name = "Button1"
            Me.Button1.UseVisualStyleBackColor = True
            '
            'GroupBox1
            '
            resources.ApplyResources(Me.GroupBox1, "GroupBox1")
            Me.GroupBox1.Controls.Add(Me.ConfigImport)
            Me.GroupBox1.Controls.Add(Me.ClientsImport)
            Me.GroupBox1.Controls.Add(Me.GroupsImport)
            Me.GroupBox1.Controls.Add(Me.TarifsImport)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.TabStop = False
            '
            'ConfigImport
            '
            resources.ApplyResources(Me.ConfigImport, "ConfigImport")
            Me.ConfigImport.Checked = True
            Me.ConfigImport.CheckState = System.Windows.Forms.CheckState.Checked
            Me.ConfigImport.Cursor = System.Windows.Forms.Cursors.Hand
            Me.ConfigImport.Name = "ConfigImport"
            Me.ConfigImport.UseVisualStyleBackColor = True
            '
            'ClientsImport
            '
            resources.ApplyResources(Me.ClientsImport, "ClientsImport")
            Me.ClientsImport.Checked = True
            Me.ClientsImport.CheckState = System.Windows.Forms.CheckState.Checked
            Me.ClientsImport.Cursor = System.Windows.Forms.Cursors.Hand
            Me.ClientsImport.Name = "ClientsImport"
            Me.ClientsImport.UseVisualStyleBackColor = True
            '
            'GroupsImport
            '
            resources.ApplyResources(Me.GroupsImport, "GroupsImport")
            Me.GroupsImport.Checked = True
            Me.GroupsImport.CheckState = System.Windows.Forms.CheckState.Checked
            Me.GroupsImport.Cursor = System.Windows.Forms.Cursors.Hand
            Me.GroupsImport.Name = "GroupsImport"
            Me.GroupsImport.UseVisualStyleBackColor = True
            '
            'TarifsImport
            '
            resources.ApplyResources(Me.TarifsImport, "TarifsImport")
            Me.TarifsImport.Checked = True
            Me.TarifsImport.CheckState = System.Windows.Forms.CheckState.Checked
            Me.TarifsImport.Cursor = System.Windows.Forms.Cursors.Hand
            Me.TarifsImport.Name = "TarifsImport"
            Me.TarifsImport.UseVisualStyleBackColor = True
            '
            'PictureBox1
            '
            resources.ApplyResources(Me.PictureBox1, "PictureBox1")
            Me.PictureBox1.Image = My.Resources.Resources.undock_64_9367
            Me.PictureBox1.Name = "PictureBox1"
            Me.PictureBox1.TabStop = False
            '
            'XMLImport
            '
            Me.AcceptButton = Me.Button1
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.Button2
            Me.Controls.Add(Me.Button2)
            Me.Controls.Add(Me.Button1)
            Me.Controls.Add(Me.GroupBox1)
            Me.Controls.Add(Me.PictureBox1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "XMLImport"
            Me.ShowIcon = False
            Me.GroupBox1.ResumeLayout(False)
            Me.GroupBox1.PerformLayout()
            CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Button2 As System.Windows.Forms.Button
        Friend WithEvents Button1 As System.Windows.Forms.Button
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents ClientsImport As System.Windows.Forms.CheckBox
        Friend WithEvents GroupsImport As System.Windows.Forms.CheckBox
        Friend WithEvents TarifsImport As System.Windows.Forms.CheckBox
        Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
        Friend WithEvents ConfigImport As System.Windows.Forms.CheckBox
    End Class
End Namespace
