Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Speed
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Speed))
        Me.zg_Rx = New ZedGraph.ZedGraphControl()
        Me.UsrList2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.УдалитьИзОтчётаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.GjgjkybnmfkfycToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ChoiseTime = New System.Windows.Forms.Button()
        Me.Mday = New System.Windows.Forms.RadioButton()
        Me.Mhour = New System.Windows.Forms.RadioButton()
        Me.Mnow = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.zg_Tx = New ZedGraph.ZedGraphControl()
        Me.ChoiseBox = New System.Windows.Forms.GroupBox()
        Me.ChoisePanel = New System.Windows.Forms.Panel()
        Me.Mzoom = New System.Windows.Forms.HScrollBar()
        Me.ProgressBox = New System.Windows.Forms.GroupBox()
        Me.LoadPanel = New System.Windows.Forms.Panel()
        Me.WaitLBL = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ShowTx = New System.Windows.Forms.CheckBox()
        Me.ShowRx = New System.Windows.Forms.CheckBox()
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.RemoveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ChoiseBox.SuspendLayout()
        Me.ChoisePanel.SuspendLayout()
        Me.ProgressBox.SuspendLayout()
        Me.LoadPanel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'zg_Rx
        '
        Me.zg_Rx.AllowDrop = True
        Me.zg_Rx.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg_Rx.IsEnableHPan = False
        Me.zg_Rx.IsEnableHZoom = False
        Me.zg_Rx.IsEnableVPan = False
        Me.zg_Rx.IsEnableVZoom = False
        Me.zg_Rx.IsPrintFillPage = False
        Me.zg_Rx.IsShowCopyMessage = False
        resources.ApplyResources(Me.zg_Rx, "zg_Rx")
        Me.zg_Rx.Name = "zg_Rx"
        Me.zg_Rx.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg_Rx.ScrollGrace = 0.0R
        Me.zg_Rx.ScrollMaxX = 0.0R
        Me.zg_Rx.ScrollMaxY = 0.0R
        Me.zg_Rx.ScrollMaxY2 = 0.0R
        Me.zg_Rx.ScrollMinX = 0.0R
        Me.zg_Rx.ScrollMinY = 0.0R
        Me.zg_Rx.ScrollMinY2 = 0.0R
        Me.ToolTip1.SetToolTip(Me.zg_Rx, resources.GetString("zg_Rx.ToolTip"))
        '
        'UsrList2
        '
        Me.UsrList2.AllowDrop = True
        resources.ApplyResources(Me.UsrList2, "UsrList2")
        Me.UsrList2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UsrList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.UsrList2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.UsrList2.FullRowSelect = True
        Me.UsrList2.GridLines = True
        Me.UsrList2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.UsrList2.Name = "UsrList2"
        Me.UsrList2.ShowGroups = False
        Me.UsrList2.SmallImageList = Me.SmallImageList
        Me.UsrList2.UseCompatibleStateImageBehavior = False
        Me.UsrList2.View = System.Windows.Forms.View.Details
        Me.UsrList2.VirtualMode = True
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.УдалитьИзОтчётаToolStripMenuItem, Me.ToolStripMenuItem1, Me.GjgjkybnmfkfycToolStripMenuItem, Me.РедактироватьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'УдалитьИзОтчётаToolStripMenuItem
        '
        Me.УдалитьИзОтчётаToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИзОтчётаToolStripMenuItem.Name = "УдалитьИзОтчётаToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИзОтчётаToolStripMenuItem, "УдалитьИзОтчётаToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'GjgjkybnmfkfycToolStripMenuItem
        '
        resources.ApplyResources(Me.GjgjkybnmfkfycToolStripMenuItem, "GjgjkybnmfkfycToolStripMenuItem")
        Me.GjgjkybnmfkfycToolStripMenuItem.Image = My.Resources.Resources.emblem_money
        Me.GjgjkybnmfkfycToolStripMenuItem.Name = "GjgjkybnmfkfycToolStripMenuItem"
        '
        'РедактироватьToolStripMenuItem
        '
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "People.ico")
        Me.SmallImageList.Images.SetKeyName(1, "PeopleBW.ico")
        Me.SmallImageList.Images.SetKeyName(2, "PeopleStoped.ico")
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'ChoiseTime
        '
        Me.ChoiseTime.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ChoiseTime, "ChoiseTime")
        Me.ChoiseTime.Image = My.Resources.Resources.calendar_month_left
        Me.ChoiseTime.Name = "ChoiseTime"
        Me.ToolTip1.SetToolTip(Me.ChoiseTime, resources.GetString("ChoiseTime.ToolTip"))
        Me.ChoiseTime.UseVisualStyleBackColor = True
        '
        'Mday
        '
        resources.ApplyResources(Me.Mday, "Mday")
        Me.Mday.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mday.Name = "Mday"
        Me.Mday.TabStop = True
        Me.ToolTip1.SetToolTip(Me.Mday, resources.GetString("Mday.ToolTip"))
        Me.Mday.UseVisualStyleBackColor = True
        '
        'Mhour
        '
        resources.ApplyResources(Me.Mhour, "Mhour")
        Me.Mhour.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mhour.Name = "Mhour"
        Me.Mhour.TabStop = True
        Me.ToolTip1.SetToolTip(Me.Mhour, resources.GetString("Mhour.ToolTip"))
        Me.Mhour.UseVisualStyleBackColor = True
        '
        'Mnow
        '
        resources.ApplyResources(Me.Mnow, "Mnow")
        Me.Mnow.Checked = True
        Me.Mnow.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Mnow.Name = "Mnow"
        Me.Mnow.TabStop = True
        Me.ToolTip1.SetToolTip(Me.Mnow, resources.GetString("Mnow.ToolTip"))
        Me.Mnow.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Image = My.Resources.Resources.mail_delete
        resources.ApplyResources(Me.CloseButton, "CloseButton")
        Me.CloseButton.Name = "CloseButton"
        Me.ToolTip1.SetToolTip(Me.CloseButton, resources.GetString("CloseButton.ToolTip"))
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'zg_Tx
        '
        Me.zg_Tx.AllowDrop = True
        Me.zg_Tx.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg_Tx.IsEnableHPan = False
        Me.zg_Tx.IsEnableHZoom = False
        Me.zg_Tx.IsEnableVPan = False
        Me.zg_Tx.IsEnableVZoom = False
        Me.zg_Tx.IsPrintFillPage = False
        Me.zg_Tx.IsShowCopyMessage = False
        resources.ApplyResources(Me.zg_Tx, "zg_Tx")
        Me.zg_Tx.Name = "zg_Tx"
        Me.zg_Tx.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg_Tx.ScrollGrace = 0.0R
        Me.zg_Tx.ScrollMaxX = 0.0R
        Me.zg_Tx.ScrollMaxY = 0.0R
        Me.zg_Tx.ScrollMaxY2 = 0.0R
        Me.zg_Tx.ScrollMinX = 0.0R
        Me.zg_Tx.ScrollMinY = 0.0R
        Me.zg_Tx.ScrollMinY2 = 0.0R
        Me.ToolTip1.SetToolTip(Me.zg_Tx, resources.GetString("zg_Tx.ToolTip"))
        '
        'ChoiseBox
        '
        resources.ApplyResources(Me.ChoiseBox, "ChoiseBox")
        Me.ChoiseBox.Controls.Add(Me.ChoisePanel)
        Me.ChoiseBox.Name = "ChoiseBox"
        Me.ChoiseBox.TabStop = False
        '
        'ChoisePanel
        '
        Me.ChoisePanel.Controls.Add(Me.ChoiseTime)
        Me.ChoisePanel.Controls.Add(Me.Mzoom)
        Me.ChoisePanel.Controls.Add(Me.Mday)
        Me.ChoisePanel.Controls.Add(Me.Mhour)
        Me.ChoisePanel.Controls.Add(Me.Mnow)
        resources.ApplyResources(Me.ChoisePanel, "ChoisePanel")
        Me.ChoisePanel.Name = "ChoisePanel"
        '
        'Mzoom
        '
        Me.Mzoom.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Mzoom, "Mzoom")
        Me.Mzoom.LargeChange = 1
        Me.Mzoom.Maximum = 24
        Me.Mzoom.Name = "Mzoom"
        Me.Mzoom.Value = 1
        '
        'ProgressBox
        '
        resources.ApplyResources(Me.ProgressBox, "ProgressBox")
        Me.ProgressBox.Controls.Add(Me.LoadPanel)
        Me.ProgressBox.Name = "ProgressBox"
        Me.ProgressBox.TabStop = False
        '
        'LoadPanel
        '
        Me.LoadPanel.Controls.Add(Me.Button1)
        Me.LoadPanel.Controls.Add(Me.WaitLBL)
        resources.ApplyResources(Me.LoadPanel, "LoadPanel")
        Me.LoadPanel.Name = "LoadPanel"
        '
        'WaitLBL
        '
        resources.ApplyResources(Me.WaitLBL, "WaitLBL")
        Me.WaitLBL.Name = "WaitLBL"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ShowTx)
        Me.GroupBox1.Controls.Add(Me.ShowRx)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'ShowTx
        '
        resources.ApplyResources(Me.ShowTx, "ShowTx")
        Me.ShowTx.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowTx.Name = "ShowTx"
        Me.ShowTx.UseVisualStyleBackColor = True
        '
        'ShowRx
        '
        resources.ApplyResources(Me.ShowRx, "ShowRx")
        Me.ShowRx.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowRx.Name = "ShowRx"
        Me.ShowRx.UseVisualStyleBackColor = True
        '
        'ButtonForCaptionTool
        '
        resources.ApplyResources(Me.ButtonForCaptionTool, "ButtonForCaptionTool")
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.ButtonForCaptionTool.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'RemoveTimer
        '
        Me.RemoveTimer.Enabled = True
        Me.RemoveTimer.Interval = 10
        '
        'Speed
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.Controls.Add(Me.ProgressBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.zg_Tx)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ChoiseBox)
        Me.Controls.Add(Me.UsrList2)
        Me.Controls.Add(Me.zg_Rx)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "Speed"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ChoiseBox.ResumeLayout(False)
        Me.ChoisePanel.ResumeLayout(False)
        Me.ChoisePanel.PerformLayout()
        Me.ProgressBox.ResumeLayout(False)
        Me.LoadPanel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UsrList2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ChoiseBox As System.Windows.Forms.GroupBox
    Friend WithEvents Mzoom As System.Windows.Forms.HScrollBar
    Friend WithEvents Mday As System.Windows.Forms.RadioButton
    Friend WithEvents Mhour As System.Windows.Forms.RadioButton
    Friend WithEvents Mnow As System.Windows.Forms.RadioButton
    Friend WithEvents ChoiseTime As System.Windows.Forms.Button
    Friend WithEvents ProgressBox As System.Windows.Forms.GroupBox
    Friend WithEvents WaitLBL As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents УдалитьИзОтчётаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents zg_Rx As ZedGraph.ZedGraphControl
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LoadPanel As System.Windows.Forms.Panel
    Friend WithEvents ChoisePanel As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ShowTx As System.Windows.Forms.CheckBox
    Friend WithEvents ShowRx As System.Windows.Forms.CheckBox
    Friend WithEvents zg_Tx As ZedGraph.ZedGraphControl
    Friend WithEvents RemoveTimer As System.Windows.Forms.Timer
    Friend WithEvents GjgjkybnmfkfycToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonForCaptionTool As System.Windows.Forms.Button
End Class
End Namespace
