''' <summary>
''' The stock window's layout (SkladMain.Designer.vb declares its fields): the tool strip with the item
''' buttons, the search box, the type filter and the activation button; the object list of the
''' stock items with its context menu; the bottom strip with the colour legend and the counts.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SkladMain
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton22 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.SearchBOX2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.ActivateProgramBTN_777 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ID_Menu1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ID_Menu0 = New System.Windows.Forms.ToolStripSeparator()
        Me.ПроверитьАктивациюОнлайнToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LansContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.StockList2 = New BrightIdeasSoftware.FastObjectListView()
        Me.OvlNameCol = New BrightIdeasSoftware.OLVColumn()
        Me.OlvColumn2 = New BrightIdeasSoftware.OLVColumn()
        Me.OlvColumn3 = New BrightIdeasSoftware.OLVColumn()
        Me.OlvColumn4 = New BrightIdeasSoftware.OLVColumn()
        Me.OlvColumn5 = New BrightIdeasSoftware.OLVColumn()
        Me.OlvParamsColumn = New BrightIdeasSoftware.OLVColumn()
        Me.OlvColumnLinkedToObj = New BrightIdeasSoftware.OLVColumn()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.BottomInformer = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.Label0 = New System.Windows.Forms.ToolStripLabel()
        Me.InEnabledColor = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.InDisabledColor = New System.Windows.Forms.ToolStripLabel()
        Me.Status2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S3 = New System.Windows.Forms.ToolStripLabel()
        Me.S4 = New System.Windows.Forms.ToolStripLabel()
        Me.S5 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.Status0 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.S0 = New System.Windows.Forms.ToolStripLabel()
        Me.SelectetSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectedLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SelectedSum = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ActivationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.LansContext.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomInformer.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripSeparator8, Me.ToolStripButton22, Me.ToolStripLabel1, Me.SearchBOX2, Me.ToolStripSeparator2, Me.ToolStripDropDownButton1, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.MyProgress, Me.ActivateProgramBTN_777})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = Global.MellaRio.My.Resources.Resources.edit_add
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Enabled = False
        Me.ToolStripButton2.Image = Global.MellaRio.My.Resources.Resources.edit9
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Enabled = False
        Me.ToolStripButton3.Image = Global.MellaRio.My.Resources.Resources.edit_remove
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripButton22.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton22.Enabled = False
        Me.ToolStripButton22.Image = Global.MellaRio.My.Resources.Resources.copy_3678
        Me.ToolStripButton22.Name = "ToolStripButton22"
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.SearchBOX2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBOX2.Name = "SearchBOX2"
        Me.SearchBOX2.Size = New System.Drawing.Size(200, 25)
        Me.SearchBOX2.TextBox.MinimumSize = New System.Drawing.Size(200, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripDropDownButton1.Image = Global.MellaRio.My.Resources.Resources.tag_red_2596
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = Global.MellaRio.My.Resources.Resources.refresh_16
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.MyProgress.Name = "MyProgress"
        Me.ActivateProgramBTN_777.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ActivateProgramBTN_777.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ID_Menu1, Me.ID_Menu0, Me.ПроверитьАктивациюОнлайнToolStripMenuItem})
        Me.ActivateProgramBTN_777.Image = Global.MellaRio.My.Resources.Resources.keys
        Me.ActivateProgramBTN_777.Name = "ActivateProgramBTN_777"
        Me.ActivateProgramBTN_777.Visible = False
        Me.ID_Menu1.Name = "ID_Menu1"
        Me.ID_Menu0.Name = "ID_Menu0"
        Me.ПроверитьАктивациюОнлайнToolStripMenuItem.Name = "ПроверитьАктивациюОнлайнToolStripMenuItem"
        '
        'LansContext
        '
        Me.LansContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8, Me.ToolStripMenuItem2, Me.КопироватьToolStripMenuItem})
        Me.LansContext.Name = "LansContext"
        Me.ToolStripMenuItem6.Image = Global.MellaRio.My.Resources.Resources.edit_add
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem7.Image = Global.MellaRio.My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripMenuItem8.Image = Global.MellaRio.My.Resources.Resources.edit9
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.КопироватьToolStripMenuItem.Image = Global.MellaRio.My.Resources.Resources.copy_3678
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        '
        'StockList2
        '
        Me.OvlNameCol.AspectName = "Name"
        Me.OvlNameCol.Width = 200
        Me.OlvColumn2.AspectName = "Balance"
        Me.OlvColumn2.Width = 80
        Me.OlvColumn3.AspectName = "BaseBalance"
        Me.OlvColumn3.Width = 80
        Me.OlvColumn4.AspectName = "Reserved"
        Me.OlvColumn4.Width = 80
        Me.OlvColumn5.AspectName = "Creator"
        Me.OlvColumn5.Width = 120
        Me.OlvParamsColumn.AspectName = "ParamsData"
        Me.OlvParamsColumn.Width = 160
        Me.OlvColumnLinkedToObj.AspectName = "LinkedToExt"
        Me.OlvColumnLinkedToObj.Width = 200
        Me.StockList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.OvlNameCol, Me.OlvColumn2, Me.OlvColumn3, Me.OlvColumn4, Me.OlvColumn5, Me.OlvParamsColumn, Me.OlvColumnLinkedToObj})
        Me.StockList2.ContextMenuStrip = Me.LansContext
        Me.StockList2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StockList2.HideSelection = False
        Me.StockList2.Name = "StockList2"
        Me.StockList2.SmallImageList = Me.ImageList1
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.StockList2)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Name = "MainPanel"
        '
        'ClearFilter2
        '
        Me.ClearFilter2.Image = Global.MellaRio.My.Resources.Resources.mail_delete
        Me.ClearFilter2.Location = New System.Drawing.Point(310, 5)
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.Size = New System.Drawing.Size(16, 16)
        Me.ClearFilter2.Visible = False
        '
        'BottomInformer
        '
        Me.BottomInformer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomInformer.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.BottomInformer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton5, Me.Label0, Me.InEnabledColor, Me.ToolStripLabel4, Me.InDisabledColor, Me.Status2, Me.S2, Me.ToolStripSeparator6, Me.Status3, Me.S3, Me.S4, Me.S5, Me.ToolStripSeparator11, Me.Status0, Me.S0, Me.SelectetSeparator, Me.SelectedLabel, Me.SelectedSum, Me.ToolStripStatusLabel1})
        Me.BottomInformer.Name = "BottomInformer"
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = Global.MellaRio.My.Resources.Resources.stock_chart_toggle_legend_1943
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.Label0.Name = "Label0"
        Me.InEnabledColor.AutoSize = False
        Me.InEnabledColor.Name = "InEnabledColor"
        Me.InEnabledColor.Size = New System.Drawing.Size(12, 12)
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.InDisabledColor.AutoSize = False
        Me.InDisabledColor.Name = "InDisabledColor"
        Me.InDisabledColor.Size = New System.Drawing.Size(12, 12)
        Me.Status2.Name = "Status2"
        Me.S2.Name = "S2"
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.Status3.Name = "Status3"
        Me.S3.Name = "S3"
        Me.S4.Name = "S4"
        Me.S5.Name = "S5"
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.Status0.Name = "Status0"
        Me.S0.Name = "S0"
        Me.SelectetSeparator.Name = "SelectetSeparator"
        Me.SelectetSeparator.Visible = False
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Visible = False
        Me.SelectedSum.Name = "SelectedSum"
        Me.SelectedSum.Visible = False
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ActivationTimer
        '
        Me.ActivationTimer.Interval = 3333
        '
        'SkladMain
        '
        Me.ClientSize = New System.Drawing.Size(900, 560)
        Me.Controls.Add(Me.ClearFilter2)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.BottomInformer)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "SkladMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.LansContext.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomInformer.ResumeLayout(False)
        Me.BottomInformer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
