Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailPayLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailPayLog))
        Me.EmailsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ДобавитьПлатёжToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПрошлыйГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ВсеКартыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SuccessfullyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnsuccessfullyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.MyProgress = New System.Windows.Forms.ToolStripLabel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'EmailsList
        '
        Me.EmailsList.AllowColumnReorder = True
        Me.EmailsList.AllowDrop = True
        resources.ApplyResources(Me.EmailsList, "EmailsList")
        Me.EmailsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader3})
        Me.EmailsList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.EmailsList.FullRowSelect = True
        Me.EmailsList.GridLines = True
        Me.EmailsList.HideSelection = False
        Me.EmailsList.Name = "EmailsList"
        Me.EmailsList.ShowGroups = False
        Me.EmailsList.ShowItemToolTips = True
        Me.EmailsList.SmallImageList = Me.ImageList1
        Me.EmailsList.UseCompatibleStateImageBehavior = False
        Me.EmailsList.View = System.Windows.Forms.View.Details
        Me.EmailsList.VirtualMode = True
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
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem9, Me.ДобавитьПлатёжToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        '
        'ДобавитьПлатёжToolStripMenuItem
        '
        Me.ДобавитьПлатёжToolStripMenuItem.Image = My.Resources.Resources.refresh_16
        Me.ДобавитьПлатёжToolStripMenuItem.Name = "ДобавитьПлатёжToolStripMenuItem"
        resources.ApplyResources(Me.ДобавитьПлатёжToolStripMenuItem, "ДобавитьПлатёжToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "email_8859.png")
        Me.ImageList1.Images.SetKeyName(1, "email_error_9853.png")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.ToolStripSeparator1, Me.SelectTimeInterval, Me.ToolStripSeparator4, Me.ToolStripSplitButton1, Me.ToolStripSeparator2, Me.ToolStripButton3, Me.MyProgress})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        '
        'DataText1
        '
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        resources.ApplyResources(Me.ToolStripLabel2, "ToolStripLabel2")
        '
        'DataText2
        '
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'SelectTimeInterval
        '
        Me.SelectTimeInterval.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПрошлыйГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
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
        'ЗаПрошлыйГодToolStripMenuItem
        '
        Me.ЗаПрошлыйГодToolStripMenuItem.Name = "ЗаПрошлыйГодToolStripMenuItem"
        resources.ApplyResources(Me.ЗаПрошлыйГодToolStripMenuItem, "ЗаПрошлыйГодToolStripMenuItem")
        '
        'ЗаВсёВремяToolStripMenuItem
        '
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        resources.ApplyResources(Me.ЗаВсёВремяToolStripMenuItem, "ЗаВсёВремяToolStripMenuItem")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВсеКартыToolStripMenuItem, Me.ToolStripMenuItem1, Me.SuccessfullyToolStripMenuItem, Me.UnsuccessfullyToolStripMenuItem})
        resources.ApplyResources(Me.ToolStripSplitButton1, "ToolStripSplitButton1")
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        '
        'ВсеКартыToolStripMenuItem
        '
        Me.ВсеКартыToolStripMenuItem.Checked = True
        Me.ВсеКартыToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ВсеКартыToolStripMenuItem, "ВсеКартыToolStripMenuItem")
        Me.ВсеКартыToolStripMenuItem.Name = "ВсеКартыToolStripMenuItem"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'SuccessfullyToolStripMenuItem
        '
        Me.SuccessfullyToolStripMenuItem.Name = "SuccessfullyToolStripMenuItem"
        resources.ApplyResources(Me.SuccessfullyToolStripMenuItem, "SuccessfullyToolStripMenuItem")
        '
        'UnsuccessfullyToolStripMenuItem
        '
        Me.UnsuccessfullyToolStripMenuItem.Name = "UnsuccessfullyToolStripMenuItem"
        resources.ApplyResources(Me.UnsuccessfullyToolStripMenuItem, "UnsuccessfullyToolStripMenuItem")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'MyProgress
        '
        Me.MyProgress.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyProgress.Name = "MyProgress"
        resources.ApplyResources(Me.MyProgress, "MyProgress")
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.TabStop = False
        Me.Button1.UseVisualStyleBackColor = True
        '
        'EmailPayLog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button1
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.EmailsList)
        Me.Name = "EmailPayLog"
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents EmailsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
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
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ДобавитьПлатёжToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ВсеКартыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SuccessfullyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnsuccessfullyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
End Namespace
