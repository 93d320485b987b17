Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IPLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IPLog))
        Me.IPList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.UsrList2 = New System.Windows.Forms.ListView
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.УдалитьИзОтчётаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.ПополнитьБалансToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.AllClients = New System.Windows.Forms.CheckBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.DataText1 = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.DataText2 = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ЗаПрошлыйГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel
        Me.CButton = New System.Windows.Forms.Button
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'IPList
        '
        resources.ApplyResources(Me.IPList, "IPList")
        Me.IPList.AllowColumnReorder = True
        Me.IPList.AllowDrop = True
        Me.IPList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader3})
        Me.IPList.FullRowSelect = True
        Me.IPList.GridLines = True
        Me.IPList.HideSelection = False
        Me.IPList.Name = "IPList"
        Me.IPList.ShowGroups = False
        Me.IPList.ShowItemToolTips = True
        Me.IPList.SmallImageList = Me.SmallImageList
        Me.IPList.UseCompatibleStateImageBehavior = False
        Me.IPList.View = System.Windows.Forms.View.Details
        Me.IPList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "People.ico")
        Me.SmallImageList.Images.SetKeyName(1, "")
        Me.SmallImageList.Images.SetKeyName(2, "icon-ipinfo.png")
        '
        'UsrList2
        '
        resources.ApplyResources(Me.UsrList2, "UsrList2")
        Me.UsrList2.AllowDrop = True
        Me.UsrList2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UsrList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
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
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.УдалитьИзОтчётаToolStripMenuItem, Me.ToolStripMenuItem4, Me.ПополнитьБалансToolStripMenuItem, Me.РедактироватьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'УдалитьИзОтчётаToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьИзОтчётаToolStripMenuItem, "УдалитьИзОтчётаToolStripMenuItem")
        Me.УдалитьИзОтчётаToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИзОтчётаToolStripMenuItem.Name = "УдалитьИзОтчётаToolStripMenuItem"
        '
        'ToolStripMenuItem4
        '
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        '
        'ПополнитьБалансToolStripMenuItem
        '
        resources.ApplyResources(Me.ПополнитьБалансToolStripMenuItem, "ПополнитьБалансToolStripMenuItem")
        Me.ПополнитьБалансToolStripMenuItem.Image = My.Resources.Resources.emblem_money
        Me.ПополнитьБалансToolStripMenuItem.Name = "ПополнитьБалансToolStripMenuItem"
        '
        'РедактироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'AllClients
        '
        resources.ApplyResources(Me.AllClients, "AllClients")
        Me.AllClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllClients.Name = "AllClients"
        Me.AllClients.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator4, Me.ToolStripButton3, Me.MyProgress})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        '
        'DataText1
        '
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        '
        'ToolStripButton1
        '
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.calendar_month_left
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripLabel2
        '
        resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        '
        'DataText2
        '
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        '
        'ToolStripButton2
        '
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.calendar_month_left
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripSeparator1
        '
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'SelectTimeInterval
        '
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПрошлыйГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4_9203
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        '
        'ЗаЧасToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        '
        'ЗаСуткиToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        '
        'ЗаМесяцToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        '
        'ЗаГодToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        '
        'ЗаПрошлыйГодToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаПрошлыйГодToolStripMenuItem, "ЗаПрошлыйГодToolStripMenuItem")
        Me.ЗаПрошлыйГодToolStripMenuItem.Name = "ЗаПрошлыйГодToolStripMenuItem"
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        '
        'ToolStripSeparator4
        '
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ToolStripButton3
        '
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Image = My.Resources.Resources.refresh_16
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'MyProgress
        '
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.TabStop = False
        Me.CButton.UseVisualStyleBackColor = True
        '
        'IPLog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.AllClients)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.IPList)
        Me.Controls.Add(Me.UsrList2)
        Me.Name = "IPLog"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents IPList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Public WithEvents UsrList2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents УдалитьИзОтчётаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ПополнитьБалансToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllClients As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Public WithEvents DataText1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Public WithEvents DataText2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectTimeInterval As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаСуткиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПрошлыйГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
End Namespace
