Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectTarif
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectTarif))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TarifsBOX = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.DialIn_ = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupsBOX = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SMS_Registr_LoginEqTel = New System.Windows.Forms.CheckBox()
        Me.TemplateText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TarifsBOX
        '
        Me.TarifsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TarifsBOX.DropDownHeight = 550
        Me.TarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TarifsBOX.DropDownWidth = 310
        Me.TarifsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.TarifsBOX, "TarifsBOX")
        Me.TarifsBOX.Name = "TarifsBOX"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'DialIn_
        '
        Me.DialIn_.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DialIn_.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialIn_.FormattingEnabled = True
        Me.DialIn_.Items.AddRange(New Object() {resources.GetString("DialIn_.Items"), resources.GetString("DialIn_.Items1"), resources.GetString("DialIn_.Items2"), resources.GetString("DialIn_.Items3"), resources.GetString("DialIn_.Items4"), resources.GetString("DialIn_.Items5"), resources.GetString("DialIn_.Items6"), resources.GetString("DialIn_.Items7"), resources.GetString("DialIn_.Items8")})
        resources.ApplyResources(Me.DialIn_, "DialIn_")
        Me.DialIn_.Name = "DialIn_"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'GroupsBOX
        '
        Me.GroupsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsBOX.DropDownHeight = 550
        Me.GroupsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupsBOX.DropDownWidth = 310
        Me.GroupsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.GroupsBOX, "GroupsBOX")
        Me.GroupsBOX.Name = "GroupsBOX"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'SMS_Registr_LoginEqTel
        '
        resources.ApplyResources(Me.SMS_Registr_LoginEqTel, "SMS_Registr_LoginEqTel")
        Me.SMS_Registr_LoginEqTel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMS_Registr_LoginEqTel.Name = "SMS_Registr_LoginEqTel"
        Me.SMS_Registr_LoginEqTel.UseVisualStyleBackColor = True
        '
        'TemplateText
        '
        resources.ApplyResources(Me.TemplateText, "TemplateText")
        Me.TemplateText.Name = "TemplateText"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'SelectTarif
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.TemplateText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SMS_Registr_LoginEqTel)
        Me.Controls.Add(Me.GroupsBOX)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DialIn_)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TarifsBOX)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectTarif"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TarifsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents DialIn_ As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents GroupsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SMS_Registr_LoginEqTel As System.Windows.Forms.CheckBox
    Friend WithEvents TemplateText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
