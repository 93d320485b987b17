Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NetReport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NetReport))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Num1 = New System.Windows.Forms.TextBox()
        Me.Num2 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ResultList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ПерейтиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПередатьВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.РаспознатьХостToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.AutoResolveHosts = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.zg1 = New ZedGraph.ZedGraphControl()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.zg2 = New ZedGraph.ZedGraphControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.zg3 = New ZedGraph.ZedGraphControl()
        Me.CButton = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuStrip2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Num1
        '
        resources.ApplyResources(Me.Num1, "Num1")
        Me.Num1.Name = "Num1"
        '
        'Num2
        '
        resources.ApplyResources(Me.Num2, "Num2")
        Me.Num2.Name = "Num2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ResultList
        '
        resources.ApplyResources(Me.ResultList, "ResultList")
        Me.ResultList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ResultList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader6, Me.ColumnHeader10, Me.ColumnHeader8})
        Me.ResultList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.ResultList.FullRowSelect = True
        Me.ResultList.GridLines = True
        Me.ResultList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ResultList.HideSelection = False
        Me.ResultList.Name = "ResultList"
        Me.ResultList.UseCompatibleStateImageBehavior = False
        Me.ResultList.View = System.Windows.Forms.View.Details
        Me.ResultList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ПерейтиToolStripMenuItem, Me.ToolStripMenuItem2, Me.ПередатьВExcelToolStripMenuItem, Me.ToolStripMenuItem3, Me.ToolStripMenuItem1, Me.РаспознатьХостToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'ПерейтиToolStripMenuItem
        '
        resources.ApplyResources(Me.ПерейтиToolStripMenuItem, "ПерейтиToolStripMenuItem")
        Me.ПерейтиToolStripMenuItem.Image = My.Resources.Resources.package_network_8127
        Me.ПерейтиToolStripMenuItem.Name = "ПерейтиToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ПередатьВExcelToolStripMenuItem
        '
        Me.ПередатьВExcelToolStripMenuItem.Image = My.Resources.Resources.excel_icon
        Me.ПередатьВExcelToolStripMenuItem.Name = "ПередатьВExcelToolStripMenuItem"
        resources.ApplyResources(Me.ПередатьВExcelToolStripMenuItem, "ПередатьВExcelToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.txt_9281
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'РаспознатьХостToolStripMenuItem
        '
        Me.РаспознатьХостToolStripMenuItem.Image = My.Resources.Resources.help
        Me.РаспознатьХостToolStripMenuItem.Name = "РаспознатьХостToolStripMenuItem"
        resources.ApplyResources(Me.РаспознатьХостToolStripMenuItem, "РаспознатьХостToolStripMenuItem")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Num1)
        Me.GroupBox1.Controls.Add(Me.AutoResolveHosts)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Num2)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'AutoResolveHosts
        '
        resources.ApplyResources(Me.AutoResolveHosts, "AutoResolveHosts")
        Me.AutoResolveHosts.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoResolveHosts.Name = "AutoResolveHosts"
        Me.AutoResolveHosts.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'zg1
        '
        resources.ApplyResources(Me.zg1, "zg1")
        Me.zg1.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg1.IsAutoScrollRange = True
        Me.zg1.IsEnableHPan = False
        Me.zg1.IsEnableHZoom = False
        Me.zg1.IsEnableVPan = False
        Me.zg1.IsEnableVZoom = False
        Me.zg1.IsPrintFillPage = False
        Me.zg1.IsPrintKeepAspectRatio = False
        Me.zg1.IsPrintScaleAll = False
        Me.zg1.IsShowCopyMessage = False
        Me.zg1.IsSynchronizeYAxes = True
        Me.zg1.Name = "zg1"
        Me.zg1.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg1.ScrollGrace = 0R
        Me.zg1.ScrollMaxX = 0R
        Me.zg1.ScrollMaxY = 0R
        Me.zg1.ScrollMaxY2 = 0R
        Me.zg1.ScrollMinX = 0R
        Me.zg1.ScrollMinY = 0R
        Me.zg1.ScrollMinY2 = 0R
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.zg1)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.zg2)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'zg2
        '
        resources.ApplyResources(Me.zg2, "zg2")
        Me.zg2.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg2.IsAutoScrollRange = True
        Me.zg2.IsEnableHPan = False
        Me.zg2.IsEnableHZoom = False
        Me.zg2.IsEnableVPan = False
        Me.zg2.IsEnableVZoom = False
        Me.zg2.IsPrintFillPage = False
        Me.zg2.IsPrintKeepAspectRatio = False
        Me.zg2.IsPrintScaleAll = False
        Me.zg2.IsShowCopyMessage = False
        Me.zg2.IsSynchronizeYAxes = True
        Me.zg2.Name = "zg2"
        Me.zg2.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg2.ScrollGrace = 0R
        Me.zg2.ScrollMaxX = 0R
        Me.zg2.ScrollMaxY = 0R
        Me.zg2.ScrollMaxY2 = 0R
        Me.zg2.ScrollMinX = 0R
        Me.zg2.ScrollMinY = 0R
        Me.zg2.ScrollMinY2 = 0R
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.zg3)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'zg3
        '
        resources.ApplyResources(Me.zg3, "zg3")
        Me.zg3.EditButtons = System.Windows.Forms.MouseButtons.Left
        Me.zg3.IsAutoScrollRange = True
        Me.zg3.IsEnableHPan = False
        Me.zg3.IsEnableHZoom = False
        Me.zg3.IsEnableVPan = False
        Me.zg3.IsEnableVZoom = False
        Me.zg3.IsPrintFillPage = False
        Me.zg3.IsPrintKeepAspectRatio = False
        Me.zg3.IsPrintScaleAll = False
        Me.zg3.IsShowCopyMessage = False
        Me.zg3.IsSynchronizeYAxes = True
        Me.zg3.Name = "zg3"
        Me.zg3.PanModifierKeys = System.Windows.Forms.Keys.Shift
        Me.zg3.ScrollGrace = 0R
        Me.zg3.ScrollMaxX = 0R
        Me.zg3.ScrollMaxY = 0R
        Me.zg3.ScrollMaxY2 = 0R
        Me.zg3.ScrollMinX = 0R
        Me.zg3.ScrollMinY = 0R
        Me.zg3.ScrollMinY2 = 0R
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ButtonForCaptionTool
        '
        resources.ApplyResources(Me.ButtonForCaptionTool, "ButtonForCaptionTool")
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.ButtonForCaptionTool.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'ToolTip2
        '
        Me.ToolTip2.AutoPopDelay = 25000
        Me.ToolTip2.InitialDelay = 500
        Me.ToolTip2.ReshowDelay = 100
        '
        'NetReport
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ResultList)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "NetReport"
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Num1 As System.Windows.Forms.TextBox
    Friend WithEvents Num2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ResultList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents РаспознатьХостToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПередатьВExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents zg1 As ZedGraph.ZedGraphControl
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents zg2 As ZedGraph.ZedGraphControl
    Friend WithEvents AutoResolveHosts As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents zg3 As ZedGraph.ZedGraphControl
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents ПерейтиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ButtonForCaptionTool As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
