Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Smotreshka_Prefences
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Smotreshka_Prefences))
        Me.TV_URL = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Prefix = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Smotreshka_By_Client = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SmotreshkaLoginOption1 = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SmotreshkaLoginOption4 = New System.Windows.Forms.RadioButton()
        Me.SmotreshkaLoginOption3 = New System.Windows.Forms.RadioButton()
        Me.SmotreshkaLoginOption2 = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SmotreshkaNeedFIO = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TV_URL
        '
        resources.ApplyResources(Me.TV_URL, "TV_URL")
        Me.TV_URL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TV_URL.Name = "TV_URL"
        Me.ToolTip1.SetToolTip(Me.TV_URL, resources.GetString("TV_URL.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        Me.ToolTip1.IsBalloon = True
        '
        'Prefix
        '
        resources.ApplyResources(Me.Prefix, "Prefix")
        Me.Prefix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prefix.Name = "Prefix"
        Me.ToolTip1.SetToolTip(Me.Prefix, resources.GetString("Prefix.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.checkedbox
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Smotreshka_By_Client
        '
        resources.ApplyResources(Me.Smotreshka_By_Client, "Smotreshka_By_Client")
        Me.Smotreshka_By_Client.Checked = True
        Me.Smotreshka_By_Client.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Smotreshka_By_Client.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Smotreshka_By_Client.Name = "Smotreshka_By_Client"
        Me.ToolTip1.SetToolTip(Me.Smotreshka_By_Client, resources.GetString("Smotreshka_By_Client.ToolTip"))
        Me.Smotreshka_By_Client.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'SmotreshkaLoginOption1
        '
        resources.ApplyResources(Me.SmotreshkaLoginOption1, "SmotreshkaLoginOption1")
        Me.SmotreshkaLoginOption1.Checked = True
        Me.SmotreshkaLoginOption1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmotreshkaLoginOption1.Name = "SmotreshkaLoginOption1"
        Me.SmotreshkaLoginOption1.TabStop = True
        Me.ToolTip1.SetToolTip(Me.SmotreshkaLoginOption1, resources.GetString("SmotreshkaLoginOption1.ToolTip"))
        Me.SmotreshkaLoginOption1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.SmotreshkaLoginOption4)
        Me.GroupBox1.Controls.Add(Me.SmotreshkaLoginOption3)
        Me.GroupBox1.Controls.Add(Me.SmotreshkaLoginOption2)
        Me.GroupBox1.Controls.Add(Me.SmotreshkaLoginOption1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'SmotreshkaLoginOption4
        '
        resources.ApplyResources(Me.SmotreshkaLoginOption4, "SmotreshkaLoginOption4")
        Me.SmotreshkaLoginOption4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmotreshkaLoginOption4.Name = "SmotreshkaLoginOption4"
        Me.SmotreshkaLoginOption4.TabStop = True
        Me.ToolTip1.SetToolTip(Me.SmotreshkaLoginOption4, resources.GetString("SmotreshkaLoginOption4.ToolTip"))
        Me.SmotreshkaLoginOption4.UseVisualStyleBackColor = True
        '
        'SmotreshkaLoginOption3
        '
        resources.ApplyResources(Me.SmotreshkaLoginOption3, "SmotreshkaLoginOption3")
        Me.SmotreshkaLoginOption3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmotreshkaLoginOption3.Name = "SmotreshkaLoginOption3"
        Me.SmotreshkaLoginOption3.TabStop = True
        Me.ToolTip1.SetToolTip(Me.SmotreshkaLoginOption3, resources.GetString("SmotreshkaLoginOption3.ToolTip"))
        Me.SmotreshkaLoginOption3.UseVisualStyleBackColor = True
        '
        'SmotreshkaLoginOption2
        '
        resources.ApplyResources(Me.SmotreshkaLoginOption2, "SmotreshkaLoginOption2")
        Me.SmotreshkaLoginOption2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmotreshkaLoginOption2.Name = "SmotreshkaLoginOption2"
        Me.SmotreshkaLoginOption2.TabStop = True
        Me.ToolTip1.SetToolTip(Me.SmotreshkaLoginOption2, resources.GetString("SmotreshkaLoginOption2.ToolTip"))
        Me.SmotreshkaLoginOption2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TextBox1, resources.GetString("TextBox1.ToolTip"))
        '
        'SmotreshkaNeedFIO
        '
        resources.ApplyResources(Me.SmotreshkaNeedFIO, "SmotreshkaNeedFIO")
        Me.SmotreshkaNeedFIO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SmotreshkaNeedFIO.Name = "SmotreshkaNeedFIO"
        Me.ToolTip1.SetToolTip(Me.SmotreshkaNeedFIO, resources.GetString("SmotreshkaNeedFIO.ToolTip"))
        Me.SmotreshkaNeedFIO.UseVisualStyleBackColor = True
        '
        'Smotreshka_Prefences
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.SmotreshkaNeedFIO)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Prefix)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Smotreshka_By_Client)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TV_URL)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Smotreshka_Prefences"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TV_URL As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Smotreshka_By_Client As System.Windows.Forms.CheckBox
    Friend WithEvents Prefix As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SmotreshkaLoginOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SmotreshkaLoginOption3 As System.Windows.Forms.RadioButton
    Friend WithEvents SmotreshkaLoginOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents SmotreshkaLoginOption4 As System.Windows.Forms.RadioButton
    Friend WithEvents SmotreshkaNeedFIO As System.Windows.Forms.CheckBox
End Class
End Namespace
