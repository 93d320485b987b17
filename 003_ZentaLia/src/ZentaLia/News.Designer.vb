Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class News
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(News))
        Me.NewsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.НоваяКарточкаToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкрытьНовостьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ПоказатьНовостьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.Date1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.Date2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПредыдущийГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.SearchBox = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.CButton = New System.Windows.Forms.Button()
        Me.FilterTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NewsList
        '
        Me.NewsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        resources.ApplyResources(Me.NewsList, "NewsList")
        Me.NewsList.AutoArrange = False
        Me.NewsList.BackColor = System.Drawing.Color.White
        Me.NewsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader1, Me.ColumnHeader2})
        Me.NewsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NewsList.FullRowSelect = True
        Me.NewsList.GridLines = True
        Me.NewsList.HideSelection = False
        Me.NewsList.Name = "NewsList"
        Me.NewsList.ShowGroups = False
        Me.NewsList.TabStop = False
        Me.NewsList.UseCompatibleStateImageBehavior = False
        Me.NewsList.View = System.Windows.Forms.View.Details
        Me.NewsList.VirtualMode = True
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Tag = "ActivationDate"
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Tag = "Header"
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "PlaneText"
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.НоваяКарточкаToolStripMenuItem, Me.РедактироватьToolStripMenuItem, Me.УдалитьToolStripMenuItem, Me.ToolStripMenuItem1, Me.СкрытьНовостьToolStripMenuItem, Me.ПоказатьНовостьToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'НоваяКарточкаToolStripMenuItem
        '
        Me.НоваяКарточкаToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.НоваяКарточкаToolStripMenuItem.Name = "НоваяКарточкаToolStripMenuItem"
        resources.ApplyResources(Me.НоваяКарточкаToolStripMenuItem, "НоваяКарточкаToolStripMenuItem")
        '
        'РедактироватьToolStripMenuItem
        '
        resources.ApplyResources(Me.РедактироватьToolStripMenuItem, "РедактироватьToolStripMenuItem")
        Me.РедактироватьToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        '
        'УдалитьToolStripMenuItem
        '
        Me.УдалитьToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьToolStripMenuItem.Name = "УдалитьToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьToolStripMenuItem, "УдалитьToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'СкрытьНовостьToolStripMenuItem
        '
        resources.ApplyResources(Me.СкрытьНовостьToolStripMenuItem, "СкрытьНовостьToolStripMenuItem")
        Me.СкрытьНовостьToolStripMenuItem.Image = My.Resources.Resources.stock_slide_showhide
        Me.СкрытьНовостьToolStripMenuItem.Name = "СкрытьНовостьToolStripMenuItem"
        '
        'ПоказатьНовостьToolStripMenuItem
        '
        resources.ApplyResources(Me.ПоказатьНовостьToolStripMenuItem, "ПоказатьНовостьToolStripMenuItem")
        Me.ПоказатьНовостьToolStripMenuItem.Image = My.Resources.Resources.checkedbox2
        Me.ПоказатьНовостьToolStripMenuItem.Name = "ПоказатьНовостьToolStripMenuItem"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel5, Me.Date1, Me.ToolStripButton10, Me.ToolStripLabel4, Me.Date2, Me.ToolStripButton11, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator5, Me.ToolStripButton5, Me.SearchBox, Me.ToolStripSeparator2, Me.ToolStripSplitButton1, Me.ToolStripSeparator3, Me.ToolStripButton1, Me.MyProgress, Me.ToolStripButton2})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        resources.ApplyResources(Me.ToolStripLabel5, "ToolStripLabel5")
        '
        'Date1
        '
        resources.ApplyResources(Me.Date1, "Date1")
        Me.Date1.Name = "Date1"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton10, "ToolStripButton10")
        Me.ToolStripButton10.Name = "ToolStripButton10"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        resources.ApplyResources(Me.ToolStripLabel4, "ToolStripLabel4")
        '
        'Date2
        '
        resources.ApplyResources(Me.Date2, "Date2")
        Me.Date2.Name = "Date2"
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton11, "ToolStripButton11")
        Me.ToolStripButton11.Name = "ToolStripButton11"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'SelectTimeInterval
        '
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПредыдущийГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval.Image = My.Resources.Resources.clock4_9203
        resources.ApplyResources(Me.SelectTimeInterval, "SelectTimeInterval")
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        '
        'ЗаЧасToolStripMenuItem
        '
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        resources.ApplyResources(Me.ЗаЧасToolStripMenuItem, "ЗаЧасToolStripMenuItem")
        '
        'ЗаСуткиToolStripMenuItem
        '
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        resources.ApplyResources(Me.ЗаСуткиToolStripMenuItem, "ЗаСуткиToolStripMenuItem")
        '
        'ЗаМесяцToolStripMenuItem
        '
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        resources.ApplyResources(Me.ЗаМесяцToolStripMenuItem, "ЗаМесяцToolStripMenuItem")
        '
        'ЗаГодToolStripMenuItem
        '
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаГодToolStripMenuItem, "ЗаГодToolStripMenuItem")
        '
        'ЗаПредыдущийГодToolStripMenuItem
        '
        Me.ЗаПредыдущийГодToolStripMenuItem.Name = "ЗаПредыдущийГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаПредыдущийГодToolStripMenuItem, "ЗаПредыдущийГодToolStripMenuItem")
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'SearchBox
        '
        Me.SearchBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.SearchBox, "SearchBox")
        Me.SearchBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchBox.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SearchBox.Name = "SearchBox"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.Image = My.Resources.Resources.stock_chart_toggle_legend_1943
        resources.ApplyResources(Me.ToolStripSplitButton1, "ToolStripSplitButton1")
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'MyProgress
        '
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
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
        'FilterTimer
        '
        Me.FilterTimer.Enabled = True
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'News
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.ClearFilter2)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.NewsList)
        Me.Name = "News"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NewsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Date1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Date2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectTimeInterval As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаСуткиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents SearchBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents НоваяКарточкаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УдалитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FilterTimer As System.Windows.Forms.Timer
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents СкрытьНовостьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ПоказатьНовостьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
End Class
End Namespace
