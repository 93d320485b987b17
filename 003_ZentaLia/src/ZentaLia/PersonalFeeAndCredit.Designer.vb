Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PersonalFeeAndCredit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PersonalFeeAndCredit))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FromTarif = New System.Windows.Forms.RadioButton()
        Me.Proz = New System.Windows.Forms.RadioButton()
        Me.Absolute = New System.Windows.Forms.RadioButton()
        Me.PersParam = New System.Windows.Forms.Label()
        Me.ValueSize = New System.Windows.Forms.TextBox()
        Me.CurrencuLBL = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DisableDate = New System.Windows.Forms.TextBox()
        Me.SelectDate = New System.Windows.Forms.Button()
        Me.AutoDisable = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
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
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.FromTarif)
        Me.GroupBox1.Controls.Add(Me.Proz)
        Me.GroupBox1.Controls.Add(Me.Absolute)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'FromTarif
        '
        resources.ApplyResources(Me.FromTarif, "FromTarif")
        Me.FromTarif.Checked = True
        Me.FromTarif.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FromTarif.Name = "FromTarif"
        Me.FromTarif.TabStop = True
        Me.FromTarif.UseVisualStyleBackColor = True
        '
        'Proz
        '
        resources.ApplyResources(Me.Proz, "Proz")
        Me.Proz.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Proz.Name = "Proz"
        Me.Proz.UseVisualStyleBackColor = True
        '
        'Absolute
        '
        resources.ApplyResources(Me.Absolute, "Absolute")
        Me.Absolute.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Absolute.Name = "Absolute"
        Me.Absolute.UseVisualStyleBackColor = True
        '
        'PersParam
        '
        resources.ApplyResources(Me.PersParam, "PersParam")
        Me.PersParam.Name = "PersParam"
        '
        'ValueSize
        '
        resources.ApplyResources(Me.ValueSize, "ValueSize")
        Me.ValueSize.Name = "ValueSize"
        '
        'CurrencuLBL
        '
        resources.ApplyResources(Me.CurrencuLBL, "CurrencuLBL")
        Me.CurrencuLBL.Name = "CurrencuLBL"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Name = "Label1"
        '
        'DisableDate
        '
        resources.ApplyResources(Me.DisableDate, "DisableDate")
        Me.DisableDate.Name = "DisableDate"
        '
        'SelectDate
        '
        resources.ApplyResources(Me.SelectDate, "SelectDate")
        Me.SelectDate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SelectDate.Image = My.Resources.Resources.calendar_month_left
        Me.SelectDate.Name = "SelectDate"
        Me.SelectDate.UseVisualStyleBackColor = True
        '
        'AutoDisable
        '
        resources.ApplyResources(Me.AutoDisable, "AutoDisable")
        Me.AutoDisable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoDisable.Name = "AutoDisable"
        Me.AutoDisable.UseVisualStyleBackColor = True
        '
        'PersonalFeeAndCredit
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.DisableDate)
        Me.Controls.Add(Me.AutoDisable)
        Me.Controls.Add(Me.SelectDate)
        Me.Controls.Add(Me.ValueSize)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CurrencuLBL)
        Me.Controls.Add(Me.PersParam)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PersonalFeeAndCredit"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents FromTarif As System.Windows.Forms.RadioButton
    Friend WithEvents Proz As System.Windows.Forms.RadioButton
    Friend WithEvents Absolute As System.Windows.Forms.RadioButton
    Friend WithEvents PersParam As System.Windows.Forms.Label
    Friend WithEvents ValueSize As System.Windows.Forms.TextBox
    Friend WithEvents CurrencuLBL As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DisableDate As System.Windows.Forms.TextBox
    Friend WithEvents SelectDate As System.Windows.Forms.Button
    Friend WithEvents AutoDisable As System.Windows.Forms.CheckBox

End Class
End Namespace
