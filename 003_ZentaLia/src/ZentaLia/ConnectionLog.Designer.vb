Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionLog))
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПрошлыйГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.DataText2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.DataText1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.AllClients = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПополнитьБалансToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.УдалитьИзОтчётаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.UsrList2 = New System.Windows.Forms.ListView()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ConnectionList = New System.Windows.Forms.ListView()
        Me.CButton = New System.Windows.Forms.Button()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MyProgress
        '
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        '
        'ЗаПрошлыйГодToolStripMenuItem
        '
        Me.ЗаПрошлыйГодToolStripMenuItem.Name = "ЗаПрошлыйГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаПрошлыйГодToolStripMenuItem, "ЗаПрошлыйГодToolStripMenuItem")
        '
        'ЗаГодToolStripMenuItem
        '
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        '
        'ЗаМесяцToolStripMenuItem
        '
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        '
        'ЗаСуткиToolStripMenuItem
        '
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        '
        'ЗаЧасToolStripMenuItem
        '
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        '
        'SelectTimeInterval
        '
        Me.SelectTimeInterval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПрошлыйГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4_9203
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'DataText2
        '
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'DataText1
        '
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator4, Me.ToolStripButton3, Me.MyProgress})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'AllClients
        '
        resources.ApplyResources(Me.AllClients, "AllClients")
        Me.AllClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AllClients.Name = "AllClients"
        Me.AllClients.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'РедактироватьToolStripMenuItem
        '
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        '
        'ПополнитьБалансToolStripMenuItem
        '
        resources.ApplyResources(Me.ПополнитьБалансToolStripMenuItem, "ПополнитьБалансToolStripMenuItem")
        Me.ПополнитьБалансToolStripMenuItem.Image = My.Resources.Resources.emblem_money
        Me.ПополнитьБалансToolStripMenuItem.Name = "ПополнитьБалансToolStripMenuItem"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        resources.ApplyResources(Me.ToolStripMenuItem4, "ToolStripMenuItem4")
        '
        'УдалитьИзОтчётаToolStripMenuItem
        '
        Me.УдалитьИзОтчётаToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИзОтчётаToolStripMenuItem.Name = "УдалитьИзОтчётаToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИзОтчётаToolStripMenuItem, "УдалитьИзОтчётаToolStripMenuItem")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.УдалитьИзОтчётаToolStripMenuItem, Me.ToolStripMenuItem4, Me.ПополнитьБалансToolStripMenuItem, Me.РедактироватьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'UsrList2
        '
        Me.UsrList2.AllowDrop = True
        resources.ApplyResources(Me.UsrList2, "UsrList2")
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
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, "People.ico")
        Me.SmallImageList.Images.SetKeyName(1, "")
        Me.SmallImageList.Images.SetKeyName(2, "network-wired_6046.png")
        Me.SmallImageList.Images.SetKeyName(3, "network-wired_6046_2.png")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ConnectionList
        '
        Me.ConnectionList.AllowColumnReorder = True
        Me.ConnectionList.AllowDrop = True
        resources.ApplyResources(Me.ConnectionList, "ConnectionList")
        Me.ConnectionList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader3})
        Me.ConnectionList.FullRowSelect = True
        Me.ConnectionList.GridLines = True
        Me.ConnectionList.HideSelection = False
        Me.ConnectionList.Name = "ConnectionList"
        Me.ConnectionList.ShowGroups = False
        Me.ConnectionList.ShowItemToolTips = True
        Me.ConnectionList.SmallImageList = Me.SmallImageList
        Me.ConnectionList.UseCompatibleStateImageBehavior = False
        Me.ConnectionList.View = System.Windows.Forms.View.Details
        Me.ConnectionList.VirtualMode = True
        '
        'CButton
        '
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Name = "CButton"
        Me.CButton.TabStop = False
        Me.CButton.UseVisualStyleBackColor = True
        '
        'ConnectionLog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.AllClients)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UsrList2)
        Me.Controls.Add(Me.ConnectionList)
        Me.Name = "ConnectionLog"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПрошлыйГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаСуткиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectTimeInterval As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Public WithEvents DataText2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Public WithEvents DataText1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AllClients As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПополнитьБалансToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents УдалитьИзОтчётаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Public WithEvents UsrList2 As System.Windows.Forms.ListView
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents ConnectionList As System.Windows.Forms.ListView
    Friend WithEvents CButton As System.Windows.Forms.Button
End Class
End Namespace
