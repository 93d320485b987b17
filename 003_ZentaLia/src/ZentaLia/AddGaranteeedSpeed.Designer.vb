Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddGaranteeedSpeed
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddGaranteeedSpeed))
        Me.PersonalGuarantieedType = New System.Windows.Forms.ComboBox()
        Me.PersonalGuarantieedSpeed = New System.Windows.Forms.TextBox()
        Me.UsePersonalGuarantieedSpeed = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PersonalGuarantieedType
        '
        Me.PersonalGuarantieedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersonalGuarantieedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PersonalGuarantieedType.FormattingEnabled = True
        Me.PersonalGuarantieedType.Items.AddRange(New Object() {resources.GetString("PersonalGuarantieedType.Items"), resources.GetString("PersonalGuarantieedType.Items1")})
        resources.ApplyResources(Me.PersonalGuarantieedType, "PersonalGuarantieedType")
        Me.PersonalGuarantieedType.Name = "PersonalGuarantieedType"
        '
        'PersonalGuarantieedSpeed
        '
        Me.PersonalGuarantieedSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PersonalGuarantieedSpeed, "PersonalGuarantieedSpeed")
        Me.PersonalGuarantieedSpeed.Name = "PersonalGuarantieedSpeed"
        '
        'UsePersonalGuarantieedSpeed
        '
        resources.ApplyResources(Me.UsePersonalGuarantieedSpeed, "UsePersonalGuarantieedSpeed")
        Me.UsePersonalGuarantieedSpeed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UsePersonalGuarantieedSpeed.Name = "UsePersonalGuarantieedSpeed"
        Me.UsePersonalGuarantieedSpeed.UseVisualStyleBackColor = True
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
        'AddGaranteeedSpeed
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PersonalGuarantieedType)
        Me.Controls.Add(Me.PersonalGuarantieedSpeed)
        Me.Controls.Add(Me.UsePersonalGuarantieedSpeed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddGaranteeedSpeed"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PersonalGuarantieedType As System.Windows.Forms.ComboBox
    Friend WithEvents PersonalGuarantieedSpeed As System.Windows.Forms.TextBox
    Friend WithEvents UsePersonalGuarantieedSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
End Namespace
