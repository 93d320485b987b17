<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Prihod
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
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.DstLink = New System.Windows.Forms.LinkLabel()
        Me.TopPanel2 = New System.Windows.Forms.Panel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Pcount = New System.Windows.Forms.TextBox()
        Me.MeasureLabel = New System.Windows.Forms.Label()
        Me.TopPanel3 = New System.Windows.Forms.Panel()
        Me.Reserved = New System.Windows.Forms.CheckBox()
        Me.ReservedText = New System.Windows.Forms.TextBox()
        Me.ManyItemsPanel = New System.Windows.Forms.Panel()
        Me.ManyItemsLabel = New System.Windows.Forms.Label()
        Me.PrefPanel = New System.Windows.Forms.Panel()
        Me.FieldsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ValueBox = New System.Windows.Forms.TextBox()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.TopPanel.SuspendLayout()
        Me.TopPanel2.SuspendLayout()
        Me.TopPanel3.SuspendLayout()
        Me.ManyItemsPanel.SuspendLayout()
        Me.PrefPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.Controls.Add(Me.DstLink)
        Me.TopPanel.Location = New System.Drawing.Point(6, 6)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(388, 30)
        '
        'DstLink
        '
        Me.DstLink.AutoSize = True
        Me.DstLink.Location = New System.Drawing.Point(4, 8)
        Me.DstLink.Name = "DstLink"
        '
        'TopPanel2
        '
        Me.TopPanel2.Controls.Add(Me.Label46)
        Me.TopPanel2.Controls.Add(Me.Pcount)
        Me.TopPanel2.Controls.Add(Me.MeasureLabel)
        Me.TopPanel2.Location = New System.Drawing.Point(6, 38)
        Me.TopPanel2.Name = "TopPanel2"
        Me.TopPanel2.Size = New System.Drawing.Size(388, 30)
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(4, 8)
        Me.Label46.Name = "Label46"
        '
        'Pcount
        '
        Me.Pcount.Location = New System.Drawing.Point(150, 5)
        Me.Pcount.Name = "Pcount"
        Me.Pcount.Size = New System.Drawing.Size(110, 20)
        '
        'MeasureLabel
        '
        Me.MeasureLabel.AutoSize = True
        Me.MeasureLabel.Location = New System.Drawing.Point(266, 8)
        Me.MeasureLabel.Name = "MeasureLabel"
        '
        'TopPanel3
        '
        Me.TopPanel3.Controls.Add(Me.Reserved)
        Me.TopPanel3.Controls.Add(Me.ReservedText)
        Me.TopPanel3.Location = New System.Drawing.Point(6, 70)
        Me.TopPanel3.Name = "TopPanel3"
        Me.TopPanel3.Size = New System.Drawing.Size(388, 30)
        '
        'Reserved
        '
        Me.Reserved.AutoSize = True
        Me.Reserved.Location = New System.Drawing.Point(4, 7)
        Me.Reserved.Name = "Reserved"
        '
        'ReservedText
        '
        Me.ReservedText.Location = New System.Drawing.Point(150, 5)
        Me.ReservedText.Name = "ReservedText"
        Me.ReservedText.Size = New System.Drawing.Size(110, 20)
        '
        'ManyItemsPanel
        '
        Me.ManyItemsPanel.Controls.Add(Me.ManyItemsLabel)
        Me.ManyItemsPanel.Location = New System.Drawing.Point(6, 6)
        Me.ManyItemsPanel.Name = "ManyItemsPanel"
        Me.ManyItemsPanel.Size = New System.Drawing.Size(388, 30)
        Me.ManyItemsPanel.Visible = False
        '
        'ManyItemsLabel
        '
        Me.ManyItemsLabel.AutoSize = True
        Me.ManyItemsLabel.Location = New System.Drawing.Point(4, 8)
        Me.ManyItemsLabel.Name = "ManyItemsLabel"
        '
        'PrefPanel
        '
        Me.PrefPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrefPanel.Controls.Add(Me.FieldsList)
        Me.PrefPanel.Controls.Add(Me.ValueBox)
        Me.PrefPanel.Location = New System.Drawing.Point(6, 103)
        Me.PrefPanel.Name = "PrefPanel"
        Me.PrefPanel.Size = New System.Drawing.Size(388, 250)
        '
        'FieldsList
        '
        Me.FieldsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.FieldsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FieldsList.FullRowSelect = True
        Me.FieldsList.HideSelection = False
        Me.FieldsList.MultiSelect = False
        Me.FieldsList.Name = "FieldsList"
        Me.FieldsList.UseCompatibleStateImageBehavior = False
        Me.FieldsList.View = System.Windows.Forms.View.Details
        Me.FieldsList.VirtualMode = True
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 160
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 200
        '
        'ValueBox
        '
        Me.ValueBox.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ValueBox.Enabled = False
        Me.ValueBox.Name = "ValueBox"
        '
        'OkButtonMain
        '
        Me.OkButtonMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButtonMain.Location = New System.Drawing.Point(208, 362)
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.Size = New System.Drawing.Size(100, 26)
        Me.OkButtonMain.Text = "OK"
        '
        'CButton
        '
        Me.CButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(314, 362)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(80, 26)
        '
        'Prihod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(400, 396)
        Me.Controls.Add(Me.ManyItemsPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.TopPanel2)
        Me.Controls.Add(Me.TopPanel3)
        Me.Controls.Add(Me.PrefPanel)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.CButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Prihod"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        Me.TopPanel2.ResumeLayout(False)
        Me.TopPanel2.PerformLayout()
        Me.TopPanel3.ResumeLayout(False)
        Me.TopPanel3.PerformLayout()
        Me.ManyItemsPanel.ResumeLayout(False)
        Me.ManyItemsPanel.PerformLayout()
        Me.PrefPanel.ResumeLayout(False)
        Me.PrefPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents DstLink As System.Windows.Forms.LinkLabel
    Friend WithEvents TopPanel2 As System.Windows.Forms.Panel
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Pcount As System.Windows.Forms.TextBox
    Friend WithEvents MeasureLabel As System.Windows.Forms.Label
    Friend WithEvents TopPanel3 As System.Windows.Forms.Panel
    Friend WithEvents Reserved As System.Windows.Forms.CheckBox
    Friend WithEvents ReservedText As System.Windows.Forms.TextBox
    Friend WithEvents ManyItemsPanel As System.Windows.Forms.Panel
    Friend WithEvents ManyItemsLabel As System.Windows.Forms.Label
    Friend WithEvents PrefPanel As System.Windows.Forms.Panel
    Friend WithEvents FieldsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButtonMain As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
