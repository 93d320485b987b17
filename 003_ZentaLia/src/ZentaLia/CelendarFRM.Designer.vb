Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CelendarFRM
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
    Public components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CelendarFRM))
        Me.HideButton = New System.Windows.Forms.Button()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HH = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MM = New System.Windows.Forms.ComboBox()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TimePanel = New System.Windows.Forms.Panel()
        Me.TimePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HideButton
        '
        Me.HideButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.HideButton, "HideButton")
        Me.HideButton.Name = "HideButton"
        Me.HideButton.UseVisualStyleBackColor = True
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.MonthCalendar1, "MonthCalendar1")
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.ShowTodayCircle = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'HH
        '
        Me.HH.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HH.FormattingEnabled = True
        Me.HH.Items.AddRange(New Object() {resources.GetString("HH.Items"), resources.GetString("HH.Items1"), resources.GetString("HH.Items2"), resources.GetString("HH.Items3"), resources.GetString("HH.Items4"), resources.GetString("HH.Items5"), resources.GetString("HH.Items6"), resources.GetString("HH.Items7"), resources.GetString("HH.Items8"), resources.GetString("HH.Items9"), resources.GetString("HH.Items10"), resources.GetString("HH.Items11"), resources.GetString("HH.Items12"), resources.GetString("HH.Items13"), resources.GetString("HH.Items14"), resources.GetString("HH.Items15"), resources.GetString("HH.Items16"), resources.GetString("HH.Items17"), resources.GetString("HH.Items18"), resources.GetString("HH.Items19"), resources.GetString("HH.Items20"), resources.GetString("HH.Items21"), resources.GetString("HH.Items22"), resources.GetString("HH.Items23")})
        resources.ApplyResources(Me.HH, "HH")
        Me.HH.Name = "HH"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'MM
        '
        Me.MM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MM.FormattingEnabled = True
        Me.MM.Items.AddRange(New Object() {resources.GetString("MM.Items"), resources.GetString("MM.Items1"), resources.GetString("MM.Items2"), resources.GetString("MM.Items3"), resources.GetString("MM.Items4"), resources.GetString("MM.Items5"), resources.GetString("MM.Items6"), resources.GetString("MM.Items7"), resources.GetString("MM.Items8"), resources.GetString("MM.Items9"), resources.GetString("MM.Items10"), resources.GetString("MM.Items11")})
        resources.ApplyResources(Me.MM, "MM")
        Me.MM.Name = "MM"
        '
        'OKButton
        '
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Image = My.Resources.Resources.stock_calc_accept
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'TimePanel
        '
        Me.TimePanel.Controls.Add(Me.OKButton)
        Me.TimePanel.Controls.Add(Me.MM)
        Me.TimePanel.Controls.Add(Me.HH)
        Me.TimePanel.Controls.Add(Me.Label2)
        Me.TimePanel.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.TimePanel, "TimePanel")
        Me.TimePanel.Name = "TimePanel"
        '
        'CelendarFRM
        '
        Me.AcceptButton = Me.OKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CancelButton = Me.HideButton
        Me.Controls.Add(Me.TimePanel)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.Controls.Add(Me.HideButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "CelendarFRM"
        Me.TimePanel.ResumeLayout(False)
        Me.TimePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HideButton As System.Windows.Forms.Button
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HH As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MM As System.Windows.Forms.ComboBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents TimePanel As System.Windows.Forms.Panel

End Class
End Namespace
