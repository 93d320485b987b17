Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SMS_To_Master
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SMS_To_Master))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FIO = New System.Windows.Forms.CheckBox()
        Me.Email = New System.Windows.Forms.CheckBox()
        Me.Contract = New System.Windows.Forms.CheckBox()
        Me.MobTel = New System.Windows.Forms.CheckBox()
        Me.HomeTel = New System.Windows.Forms.CheckBox()
        Me.Address2 = New System.Windows.Forms.CheckBox()
        Me.Address = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.MastersSMStranslit = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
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
        Me.GroupBox1.Controls.Add(Me.FIO)
        Me.GroupBox1.Controls.Add(Me.Email)
        Me.GroupBox1.Controls.Add(Me.Contract)
        Me.GroupBox1.Controls.Add(Me.MobTel)
        Me.GroupBox1.Controls.Add(Me.HomeTel)
        Me.GroupBox1.Controls.Add(Me.Address2)
        Me.GroupBox1.Controls.Add(Me.Address)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'FIO
        '
        resources.ApplyResources(Me.FIO, "FIO")
        Me.FIO.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FIO.Name = "FIO"
        Me.FIO.UseVisualStyleBackColor = True
        '
        'Email
        '
        resources.ApplyResources(Me.Email, "Email")
        Me.Email.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Email.Name = "Email"
        Me.Email.UseVisualStyleBackColor = True
        '
        'Contract
        '
        resources.ApplyResources(Me.Contract, "Contract")
        Me.Contract.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Contract.Name = "Contract"
        Me.Contract.UseVisualStyleBackColor = True
        '
        'MobTel
        '
        resources.ApplyResources(Me.MobTel, "MobTel")
        Me.MobTel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MobTel.Name = "MobTel"
        Me.MobTel.UseVisualStyleBackColor = True
        '
        'HomeTel
        '
        resources.ApplyResources(Me.HomeTel, "HomeTel")
        Me.HomeTel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HomeTel.Name = "HomeTel"
        Me.HomeTel.UseVisualStyleBackColor = True
        '
        'Address2
        '
        resources.ApplyResources(Me.Address2, "Address2")
        Me.Address2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address2.Name = "Address2"
        Me.Address2.UseVisualStyleBackColor = True
        '
        'Address
        '
        resources.ApplyResources(Me.Address, "Address")
        Me.Address.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address.Name = "Address"
        Me.Address.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.MastersSMStranslit)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'MastersSMStranslit
        '
        resources.ApplyResources(Me.MastersSMStranslit, "MastersSMStranslit")
        Me.MastersSMStranslit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MastersSMStranslit.Name = "MastersSMStranslit"
        Me.MastersSMStranslit.UseVisualStyleBackColor = True
        '
        'SMS_To_Master
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SMS_To_Master"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MobTel As System.Windows.Forms.CheckBox
    Friend WithEvents HomeTel As System.Windows.Forms.CheckBox
    Friend WithEvents Address2 As System.Windows.Forms.CheckBox
    Friend WithEvents Address As System.Windows.Forms.CheckBox
    Friend WithEvents FIO As System.Windows.Forms.CheckBox
    Friend WithEvents Email As System.Windows.Forms.CheckBox
    Friend WithEvents Contract As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents MastersSMStranslit As System.Windows.Forms.CheckBox
End Class
End Namespace
