Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigBallance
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigBallance))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BallanceList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РедиктироватьИнтерфейсToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.UseOutBalance = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckAliveOnBallance = New System.Windows.Forms.CheckBox()
        Me.SelectObjectsButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PingHosts = New System.Windows.Forms.TextBox()
        Me.MaxPing = New System.Windows.Forms.TextBox()
        Me.CheckWANPanel = New System.Windows.Forms.GroupBox()
        Me.PingPacketSize = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.CheckWANPanel.SuspendLayout()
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
        'BallanceList
        '
        Me.BallanceList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.BallanceList, "BallanceList")
        Me.BallanceList.BackColor = System.Drawing.Color.White
        Me.BallanceList.CausesValidation = False
        Me.BallanceList.CheckBoxes = True
        Me.BallanceList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader2})
        Me.BallanceList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.BallanceList.ForeColor = System.Drawing.Color.Black
        Me.BallanceList.FullRowSelect = True
        Me.BallanceList.GridLines = True
        Me.BallanceList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.BallanceList.HideSelection = False
        Me.BallanceList.MultiSelect = False
        Me.BallanceList.Name = "BallanceList"
        Me.BallanceList.ShowGroups = False
        Me.BallanceList.SmallImageList = Me.ImageList1
        Me.BallanceList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.BallanceList.UseCompatibleStateImageBehavior = False
        Me.BallanceList.View = System.Windows.Forms.View.Details
        Me.BallanceList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РедиктироватьИнтерфейсToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'РедиктироватьИнтерфейсToolStripMenuItem
        '
        Me.РедиктироватьИнтерфейсToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедиктироватьИнтерфейсToolStripMenuItem.Name = "РедиктироватьИнтерфейсToolStripMenuItem"
        resources.ApplyResources(Me.РедиктироватьИнтерфейсToolStripMenuItem, "РедиктироватьИнтерфейсToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "network-wired_6046.png")
        '
        'UseOutBalance
        '
        resources.ApplyResources(Me.UseOutBalance, "UseOutBalance")
        Me.UseOutBalance.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseOutBalance.Name = "UseOutBalance"
        Me.UseOutBalance.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Name = "Label2"
        '
        'CheckAliveOnBallance
        '
        resources.ApplyResources(Me.CheckAliveOnBallance, "CheckAliveOnBallance")
        Me.CheckAliveOnBallance.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckAliveOnBallance.Name = "CheckAliveOnBallance"
        Me.CheckAliveOnBallance.UseVisualStyleBackColor = True
        '
        'SelectObjectsButton
        '
        Me.SelectObjectsButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.SelectObjectsButton, "SelectObjectsButton")
        Me.SelectObjectsButton.Image = My.Resources.Resources.ManyPeoples
        Me.SelectObjectsButton.Name = "SelectObjectsButton"
        Me.SelectObjectsButton.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        resources.ApplyResources(Me.InfoLabel, "InfoLabel")
        Me.InfoLabel.Name = "InfoLabel"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'PingHosts
        '
        resources.ApplyResources(Me.PingHosts, "PingHosts")
        Me.PingHosts.Name = "PingHosts"
        Me.ToolTip1.SetToolTip(Me.PingHosts, resources.GetString("PingHosts.ToolTip"))
        '
        'MaxPing
        '
        resources.ApplyResources(Me.MaxPing, "MaxPing")
        Me.MaxPing.Name = "MaxPing"
        '
        'CheckWANPanel
        '
        Me.CheckWANPanel.Controls.Add(Me.PingPacketSize)
        Me.CheckWANPanel.Controls.Add(Me.Label7)
        Me.CheckWANPanel.Controls.Add(Me.Label8)
        Me.CheckWANPanel.Controls.Add(Me.MaxPing)
        Me.CheckWANPanel.Controls.Add(Me.Label6)
        Me.CheckWANPanel.Controls.Add(Me.Label5)
        Me.CheckWANPanel.Controls.Add(Me.PingHosts)
        Me.CheckWANPanel.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.CheckWANPanel, "CheckWANPanel")
        Me.CheckWANPanel.Name = "CheckWANPanel"
        Me.CheckWANPanel.TabStop = False
        '
        'PingPacketSize
        '
        resources.ApplyResources(Me.PingPacketSize, "PingPacketSize")
        Me.PingPacketSize.Name = "PingPacketSize"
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
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'ConfigBallance
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.SelectObjectsButton)
        Me.Controls.Add(Me.CheckWANPanel)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.CheckAliveOnBallance)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BallanceList)
        Me.Controls.Add(Me.UseOutBalance)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigBallance"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.CheckWANPanel.ResumeLayout(False)
        Me.CheckWANPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents BallanceList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UseOutBalance As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents CheckAliveOnBallance As System.Windows.Forms.CheckBox
    Friend WithEvents SelectObjectsButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents РедиктироватьИнтерфейсToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CheckWANPanel As System.Windows.Forms.GroupBox
    Friend WithEvents MaxPing As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PingHosts As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PingPacketSize As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
End Namespace
