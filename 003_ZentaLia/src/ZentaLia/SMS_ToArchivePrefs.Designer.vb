Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SMS_ToArchivePrefs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SMS_ToArchivePrefs))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SMS_ToArchiveText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SMS_FromArchiveText = New System.Windows.Forms.TextBox()
        Me.FRMHelpButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'SMS_ToArchiveText
        '
        resources.ApplyResources(Me.SMS_ToArchiveText, "SMS_ToArchiveText")
        Me.SMS_ToArchiveText.Name = "SMS_ToArchiveText"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'SMS_FromArchiveText
        '
        resources.ApplyResources(Me.SMS_FromArchiveText, "SMS_FromArchiveText")
        Me.SMS_FromArchiveText.Name = "SMS_FromArchiveText"
        '
        'FRMHelpButton
        '
        Me.FRMHelpButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FRMHelpButton.DialogResult = System.Windows.Forms.DialogResult.None
        resources.ApplyResources(Me.FRMHelpButton, "FRMHelpButton")
        Me.FRMHelpButton.Image = My.Resources.Resources.mail_forward
        Me.FRMHelpButton.Name = "FRMHelpButton"
        Me.FRMHelpButton.UseVisualStyleBackColor = True
        '
        'SMS_ToArchivePrefs
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.FRMHelpButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SMS_FromArchiveText)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SMS_ToArchiveText)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SMS_ToArchivePrefs"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents SMS_ToArchiveText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SMS_FromArchiveText As System.Windows.Forms.TextBox
    Friend WithEvents FRMHelpButton As System.Windows.Forms.Button
End Class
End Namespace
