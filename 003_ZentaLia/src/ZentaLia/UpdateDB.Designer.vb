Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateDB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateDB))
        Me.StartVer = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.UpdInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'StartVer
        '
        Me.StartVer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StartVer.DropDownHeight = 180
        Me.StartVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartVer.FormattingEnabled = True
        resources.ApplyResources(Me.StartVer, "StartVer")
        Me.StartVer.Items.AddRange(New Object() {resources.GetString("StartVer.Items"), resources.GetString("StartVer.Items1"), resources.GetString("StartVer.Items2"), resources.GetString("StartVer.Items3"), resources.GetString("StartVer.Items4"), resources.GetString("StartVer.Items5"), resources.GetString("StartVer.Items6"), resources.GetString("StartVer.Items7"), resources.GetString("StartVer.Items8"), resources.GetString("StartVer.Items9"), resources.GetString("StartVer.Items10"), resources.GetString("StartVer.Items11"), resources.GetString("StartVer.Items12"), resources.GetString("StartVer.Items13"), resources.GetString("StartVer.Items14"), resources.GetString("StartVer.Items15"), resources.GetString("StartVer.Items16"), resources.GetString("StartVer.Items17"), resources.GetString("StartVer.Items18"), resources.GetString("StartVer.Items19"), resources.GetString("StartVer.Items20"), resources.GetString("StartVer.Items21"), resources.GetString("StartVer.Items22"), resources.GetString("StartVer.Items23"), resources.GetString("StartVer.Items24"), resources.GetString("StartVer.Items25"), resources.GetString("StartVer.Items26"), resources.GetString("StartVer.Items27"), resources.GetString("StartVer.Items28"), resources.GetString("StartVer.Items29"), resources.GetString("StartVer.Items30")})
        Me.StartVer.Name = "StartVer"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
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
        'ProgressBar1
        '
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'UpdInfo
        '
        resources.ApplyResources(Me.UpdInfo, "UpdInfo")
        Me.UpdInfo.Name = "UpdInfo"
        '
        'UpdateDB
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.UpdInfo)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.StartVer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateDB"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StartVer As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents UpdInfo As System.Windows.Forms.Label
End Class
End Namespace
