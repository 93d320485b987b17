Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DayPrior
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
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents MinRx As System.Windows.Forms.TextBox
    Friend WithEvents MinTx As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents RxText As System.Windows.Forms.TextBox
    Friend WithEvents TxText As System.Windows.Forms.TextBox
    Friend WithEvents DayLimText As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend components_ As System.ComponentModel.IContainer
    Friend WithEvents PriorityText As System.Windows.Forms.ComboBox
    Friend WithEvents MinPriority As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BlockOnZero As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DayPrior))
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.MinRx = New System.Windows.Forms.TextBox()
        Me.MinTx = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.DayLimText = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.BlockOnZero = New System.Windows.Forms.CheckBox()
        Me.PriorityText = New System.Windows.Forms.ComboBox()
        Me.MinPriority = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        Me.ToolTip1.SetToolTip(Me.Label13, resources.GetString("Label13.ToolTip"))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        Me.ToolTip1.SetToolTip(Me.Label14, resources.GetString("Label14.ToolTip"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.ToolTip1.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'MinRx
        '
        resources.ApplyResources(Me.MinRx, "MinRx")
        Me.MinRx.BackColor = System.Drawing.Color.White
        Me.MinRx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinRx.ForeColor = System.Drawing.Color.Black
        Me.MinRx.Name = "MinRx"
        Me.ToolTip1.SetToolTip(Me.MinRx, resources.GetString("MinRx.ToolTip"))
        '
        'MinTx
        '
        resources.ApplyResources(Me.MinTx, "MinTx")
        Me.MinTx.BackColor = System.Drawing.Color.White
        Me.MinTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MinTx.ForeColor = System.Drawing.Color.Black
        Me.MinTx.Name = "MinTx"
        Me.ToolTip1.SetToolTip(Me.MinTx, resources.GetString("MinTx.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'RxText
        '
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.BackColor = System.Drawing.Color.White
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RxText.ForeColor = System.Drawing.Color.Black
        Me.RxText.Name = "RxText"
        Me.ToolTip1.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'TxText
        '
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.BackColor = System.Drawing.Color.White
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxText.ForeColor = System.Drawing.Color.Black
        Me.TxText.Name = "TxText"
        Me.ToolTip1.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'DayLimText
        '
        resources.ApplyResources(Me.DayLimText, "DayLimText")
        Me.DayLimText.BackColor = System.Drawing.Color.White
        Me.DayLimText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DayLimText.ForeColor = System.Drawing.Color.Black
        Me.DayLimText.Name = "DayLimText"
        Me.ToolTip1.SetToolTip(Me.DayLimText, resources.GetString("DayLimText.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'BlockOnZero
        '
        resources.ApplyResources(Me.BlockOnZero, "BlockOnZero")
        Me.BlockOnZero.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockOnZero.Name = "BlockOnZero"
        Me.ToolTip1.SetToolTip(Me.BlockOnZero, resources.GetString("BlockOnZero.ToolTip"))
        Me.BlockOnZero.UseVisualStyleBackColor = True
        '
        'PriorityText
        '
        resources.ApplyResources(Me.PriorityText, "PriorityText")
        Me.PriorityText.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityText.FormattingEnabled = True
        Me.PriorityText.Items.AddRange(New Object() {resources.GetString("PriorityText.Items"), resources.GetString("PriorityText.Items1"), resources.GetString("PriorityText.Items2"), resources.GetString("PriorityText.Items3"), resources.GetString("PriorityText.Items4"), resources.GetString("PriorityText.Items5"), resources.GetString("PriorityText.Items6"), resources.GetString("PriorityText.Items7"), resources.GetString("PriorityText.Items8")})
        Me.PriorityText.Name = "PriorityText"
        Me.ToolTip1.SetToolTip(Me.PriorityText, resources.GetString("PriorityText.ToolTip"))
        '
        'MinPriority
        '
        resources.ApplyResources(Me.MinPriority, "MinPriority")
        Me.MinPriority.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MinPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MinPriority.FormattingEnabled = True
        Me.MinPriority.Items.AddRange(New Object() {resources.GetString("MinPriority.Items"), resources.GetString("MinPriority.Items1"), resources.GetString("MinPriority.Items2"), resources.GetString("MinPriority.Items3"), resources.GetString("MinPriority.Items4"), resources.GetString("MinPriority.Items5"), resources.GetString("MinPriority.Items6"), resources.GetString("MinPriority.Items7")})
        Me.MinPriority.Name = "MinPriority"
        Me.ToolTip1.SetToolTip(Me.MinPriority, resources.GetString("MinPriority.ToolTip"))
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.BlockOnZero)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.MinPriority)
        Me.Panel1.Controls.Add(Me.TxText)
        Me.Panel1.Controls.Add(Me.PriorityText)
        Me.Panel1.Controls.Add(Me.RxText)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.MinTx)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.MinRx)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'DayPrior
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.DayLimText)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "DayPrior"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
