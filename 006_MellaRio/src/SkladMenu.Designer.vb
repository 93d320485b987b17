<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SkladMenu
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
        Me.StockList = New System.Windows.Forms.ListView()
        Me.QuantityPanel = New System.Windows.Forms.Panel()
        Me.QLabel1 = New System.Windows.Forms.Label()
        Me.QLabel2 = New System.Windows.Forms.Label()
        Me.QuantityText = New System.Windows.Forms.TextBox()
        Me.ButtonsPanel = New System.Windows.Forms.Panel()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CButton = New System.Windows.Forms.Button()
        Me.QuantityPanel.SuspendLayout()
        Me.ButtonsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'StockList
        '
        Me.StockList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StockList.FullRowSelect = True
        Me.StockList.HideSelection = False
        Me.StockList.MultiSelect = False
        Me.StockList.Name = "StockList"
        Me.StockList.UseCompatibleStateImageBehavior = False
        Me.StockList.View = System.Windows.Forms.View.Details
        '
        'QuantityPanel
        '
        Me.QuantityPanel.Controls.Add(Me.QLabel1)
        Me.QuantityPanel.Controls.Add(Me.QLabel2)
        Me.QuantityPanel.Controls.Add(Me.QuantityText)
        Me.QuantityPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.QuantityPanel.Name = "QuantityPanel"
        Me.QuantityPanel.Size = New System.Drawing.Size(300, 30)
        Me.QuantityPanel.Visible = False
        '
        'QLabel1
        '
        Me.QLabel1.AutoSize = True
        Me.QLabel1.Location = New System.Drawing.Point(6, 8)
        Me.QLabel1.Name = "QLabel1"
        '
        'QLabel2
        '
        Me.QLabel2.AutoSize = True
        Me.QLabel2.Location = New System.Drawing.Point(90, 8)
        Me.QLabel2.Name = "QLabel2"
        '
        'QuantityText
        '
        Me.QuantityText.Location = New System.Drawing.Point(170, 5)
        Me.QuantityText.Name = "QuantityText"
        Me.QuantityText.Size = New System.Drawing.Size(90, 20)
        '
        'ButtonsPanel
        '
        Me.ButtonsPanel.Controls.Add(Me.OKButton)
        Me.ButtonsPanel.Controls.Add(Me.CButton)
        Me.ButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonsPanel.Name = "ButtonsPanel"
        Me.ButtonsPanel.Size = New System.Drawing.Size(300, 34)
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(138, 5)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 24)
        Me.OKButton.Text = "OK"
        '
        'CButton
        '
        Me.CButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Location = New System.Drawing.Point(219, 5)
        Me.CButton.Name = "CButton"
        Me.CButton.Size = New System.Drawing.Size(75, 24)
        '
        'SkladMenu
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.ClientSize = New System.Drawing.Size(300, 300)
        Me.Controls.Add(Me.StockList)
        Me.Controls.Add(Me.QuantityPanel)
        Me.Controls.Add(Me.ButtonsPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "SkladMenu"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.QuantityPanel.ResumeLayout(False)
        Me.QuantityPanel.PerformLayout()
        Me.ButtonsPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents StockList As System.Windows.Forms.ListView
    Friend WithEvents QuantityPanel As System.Windows.Forms.Panel
    Friend WithEvents QLabel1 As System.Windows.Forms.Label
    Friend WithEvents QLabel2 As System.Windows.Forms.Label
    Friend WithEvents QuantityText As System.Windows.Forms.TextBox
    Friend WithEvents ButtonsPanel As System.Windows.Forms.Panel
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
