Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TimeAndSpeed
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TimeAndSpeed))
        Me.HideButton = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PriorityBOX = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PrimText = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TimeGrid = New System.Windows.Forms.PictureBox()
        Me.Kbox = New System.Windows.Forms.Panel()
        Me.Ktext = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CurrencuLBL1 = New System.Windows.Forms.Label()
        Me.CurrencuLBL2 = New System.Windows.Forms.Label()
        CType(Me.TimeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Kbox.SuspendLayout()
        Me.SuspendLayout()
        '
        'HideButton
        '
        Me.HideButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.HideButton, "HideButton")
        Me.HideButton.Name = "HideButton"
        Me.HideButton.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseCompatibleTextRendering = True
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseCompatibleTextRendering = True
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PriorityBOX
        '
        Me.PriorityBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityBOX.FormattingEnabled = True
        Me.PriorityBOX.Items.AddRange(New Object() {resources.GetString("PriorityBOX.Items"), resources.GetString("PriorityBOX.Items1"), resources.GetString("PriorityBOX.Items2"), resources.GetString("PriorityBOX.Items3"), resources.GetString("PriorityBOX.Items4"), resources.GetString("PriorityBOX.Items5"), resources.GetString("PriorityBOX.Items6"), resources.GetString("PriorityBOX.Items7")})
        resources.ApplyResources(Me.PriorityBOX, "PriorityBOX")
        Me.PriorityBOX.Name = "PriorityBOX"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'PrimText
        '
        Me.PrimText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PrimText, "PrimText")
        Me.PrimText.Name = "PrimText"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TimeGrid
        '
        Me.TimeGrid.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.TimeGrid, "TimeGrid")
        Me.TimeGrid.Name = "TimeGrid"
        Me.TimeGrid.TabStop = False
        '
        'Kbox
        '
        Me.Kbox.Controls.Add(Me.Ktext)
        resources.ApplyResources(Me.Kbox, "Kbox")
        Me.Kbox.Name = "Kbox"
        '
        'Ktext
        '
        Me.Ktext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Ktext, "Ktext")
        Me.Ktext.Name = "Ktext"
        Me.ToolTip1.SetToolTip(Me.Ktext, resources.GetString("Ktext.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'CurrencuLBL1
        '
        resources.ApplyResources(Me.CurrencuLBL1, "CurrencuLBL1")
        Me.CurrencuLBL1.Name = "CurrencuLBL1"
        '
        'CurrencuLBL2
        '
        resources.ApplyResources(Me.CurrencuLBL2, "CurrencuLBL2")
        Me.CurrencuLBL2.Name = "CurrencuLBL2"
        '
        'TimeAndSpeed
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.TxText)
        Me.Controls.Add(Me.CurrencuLBL2)
        Me.Controls.Add(Me.CurrencuLBL1)
        Me.Controls.Add(Me.Kbox)
        Me.Controls.Add(Me.TimeGrid)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PriorityBOX)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.PrimText)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.RxText)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.HideButton)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TimeAndSpeed"
        CType(Me.TimeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Kbox.ResumeLayout(False)
        Me.Kbox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HideButton As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PriorityBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PrimText As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxText As System.Windows.Forms.TextBox
    Friend WithEvents RxText As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimeGrid As System.Windows.Forms.PictureBox
    Friend WithEvents Kbox As System.Windows.Forms.Panel
    Friend WithEvents Ktext As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CurrencuLBL1 As System.Windows.Forms.Label
    Friend WithEvents CurrencuLBL2 As System.Windows.Forms.Label
End Class
End Namespace
