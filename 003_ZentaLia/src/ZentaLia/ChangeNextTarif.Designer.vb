Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangeNextTarif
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChangeNextTarif))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Tarifs = New System.Windows.Forms.ComboBox()
        Me.ChangeTarifPay = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SetDate = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DateText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Tarifs
        '
        Me.Tarifs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Tarifs.DropDownHeight = 550
        Me.Tarifs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Tarifs.DropDownWidth = 310
        Me.Tarifs.FormattingEnabled = True
        resources.ApplyResources(Me.Tarifs, "Tarifs")
        Me.Tarifs.Name = "Tarifs"
        '
        'ChangeTarifPay
        '
        resources.ApplyResources(Me.ChangeTarifPay, "ChangeTarifPay")
        Me.ChangeTarifPay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangeTarifPay.Name = "ChangeTarifPay"
        Me.ToolTip1.SetToolTip(Me.ChangeTarifPay, resources.GetString("ChangeTarifPay.ToolTip"))
        Me.ChangeTarifPay.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'SetDate
        '
        Me.SetDate.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.SetDate, "SetDate")
        Me.SetDate.Name = "SetDate"
        Me.ToolTip1.SetToolTip(Me.SetDate, resources.GetString("SetDate.ToolTip"))
        Me.SetDate.UseVisualStyleBackColor = True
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
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'DateText
        '
        Me.DateText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.DateText, "DateText")
        Me.DateText.Name = "DateText"
        '
        'ChangeNextTarif
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.SetDate)
        Me.Controls.Add(Me.DateText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.ChangeTarifPay)
        Me.Controls.Add(Me.Tarifs)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChangeNextTarif"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Tarifs As System.Windows.Forms.ComboBox
    Friend WithEvents ChangeTarifPay As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DateText As System.Windows.Forms.TextBox
    Friend WithEvents SetDate As System.Windows.Forms.Button
End Class
End Namespace
