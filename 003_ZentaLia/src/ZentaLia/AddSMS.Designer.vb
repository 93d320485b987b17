Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddSMS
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
        Me.ClientsBOX = New System.Windows.Forms.ComboBox()
        Me.ManyUsersPanel = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MessageTextBox = New System.Windows.Forms.TextBox()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.HH = New System.Windows.Forms.ComboBox()
        Me.MM = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ManyUsersPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ClientsBOX
        '
        Me.ClientsBOX.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ClientsBOX.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.ClientsBOX.FormattingEnabled = True
        Me.ClientsBOX.Location = New System.Drawing.Point(12, 12)
        Me.ClientsBOX.Size = New System.Drawing.Size(412, 21)
        Me.ClientsBOX.TabIndex = 0
        Me.ClientsBOX.Name = "ClientsBOX"
        '
        'ManyUsersPanel
        '
        Me.ManyUsersPanel.Controls.Add(Me.Label5)
        Me.ManyUsersPanel.Location = New System.Drawing.Point(12, 39)
        Me.ManyUsersPanel.Size = New System.Drawing.Size(412, 20)
        Me.ManyUsersPanel.TabIndex = 1
        Me.ManyUsersPanel.Visible = False
        Me.ManyUsersPanel.Name = "ManyUsersPanel"
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Size = New System.Drawing.Size(412, 20)
        Me.Label5.TabIndex = 0
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label5.Name = "Label5"
        '
        'MessageTextBox
        '
        Me.MessageTextBox.AcceptsReturn = True
        Me.MessageTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MessageTextBox.Location = New System.Drawing.Point(12, 65)
        Me.MessageTextBox.Multiline = True
        Me.MessageTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.MessageTextBox.Size = New System.Drawing.Size(412, 162)
        Me.MessageTextBox.TabIndex = 2
        Me.MessageTextBox.Name = "MessageTextBox"
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MonthCalendar1.Location = New System.Drawing.Point(12, 236)
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.ShowTodayCircle = False
        Me.MonthCalendar1.TabIndex = 3
        Me.MonthCalendar1.Name = "MonthCalendar1"
        '
        'HH
        '
        Me.HH.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HH.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HH.FormattingEnabled = True
        Me.HH.Items.AddRange(New Object() {"00", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23"})
        Me.HH.Location = New System.Drawing.Point(260, 236)
        Me.HH.Size = New System.Drawing.Size(50, 21)
        Me.HH.TabIndex = 4
        Me.HH.Name = "HH"
        '
        'MM
        '
        Me.MM.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MM.FormattingEnabled = True
        Me.MM.Items.AddRange(New Object() {"00", "05", "10", "15", "20", "25", "30", "35", "40", "45", "50", "55"})
        Me.MM.Location = New System.Drawing.Point(316, 236)
        Me.MM.Size = New System.Drawing.Size(50, 21)
        Me.MM.TabIndex = 5
        Me.MM.Name = "MM"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(318, 370)
        Me.Button1.Size = New System.Drawing.Size(50, 28)
        Me.Button1.TabIndex = 6
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Name = "Button1"
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(374, 370)
        Me.Button2.Size = New System.Drawing.Size(50, 28)
        Me.Button2.TabIndex = 7
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Name = "Button2"
        '
        'AddSMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(436, 410)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MM)
        Me.Controls.Add(Me.HH)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.Controls.Add(Me.MessageTextBox)
        Me.Controls.Add(Me.ManyUsersPanel)
        Me.Controls.Add(Me.ClientsBOX)
        Me.Name = "AddSMS"
        Me.ManyUsersPanel.ResumeLayout(False)
        Me.ManyUsersPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ClientsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents ManyUsersPanel As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MessageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents HH As System.Windows.Forms.ComboBox
    Friend WithEvents MM As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
End Namespace
