Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TelnetsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TelnetsForm))
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TelnetsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TelnetsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьКарточкуToolStripMenuItem = CType(New System.Windows.Forms.ToolStripMenuItem(), System.Windows.Forms.ToolStripMenuItem)
        Me.УдалитьКарточкуToolStripMenuItem = CType(New System.Windows.Forms.ToolStripMenuItem(), System.Windows.Forms.ToolStripMenuItem)
        Me.ToolStripMenuItem2 = CType(New System.Windows.Forms.ToolStripSeparator(), System.Windows.Forms.ToolStripSeparator)
        Me.ИзменитьToolStripMenuItem = CType(New System.Windows.Forms.ToolStripMenuItem(), System.Windows.Forms.ToolStripMenuItem)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = CType(New System.Windows.Forms.ToolStripButton(), System.Windows.Forms.ToolStripButton)
        Me.ToolStripButton3 = CType(New System.Windows.Forms.ToolStripButton(), System.Windows.Forms.ToolStripButton)
        Me.ToolStripButton2 = CType(New System.Windows.Forms.ToolStripButton(), System.Windows.Forms.ToolStripButton)
        Me.TelnetsContext.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'TelnetsList
        '
        resources.ApplyResources(Me.TelnetsList, "TelnetsList")
        Me.TelnetsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TelnetsList.BackColor = System.Drawing.Color.White
        Me.TelnetsList.CheckBoxes = True
        Me.TelnetsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.TelnetsList.ContextMenuStrip = Me.TelnetsContext
        Me.TelnetsList.FullRowSelect = True
        Me.TelnetsList.GridLines = True
        Me.TelnetsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TelnetsList.HideSelection = False
        Me.TelnetsList.Name = "TelnetsList"
        Me.TelnetsList.ShowGroups = False
        Me.TelnetsList.SmallImageList = Me.ImageList1
        Me.TelnetsList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.TelnetsList.TabStop = False
        Me.TelnetsList.UseCompatibleStateImageBehavior = False
        Me.TelnetsList.View = System.Windows.Forms.View.Details
        Me.TelnetsList.VirtualMode = True
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'TelnetsContext
        '
        resources.ApplyResources(Me.TelnetsContext, "TelnetsContext")
        Me.TelnetsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьКарточкуToolStripMenuItem, Me.УдалитьКарточкуToolStripMenuItem, Me.ToolStripMenuItem2, Me.ИзменитьToolStripMenuItem})
        Me.TelnetsContext.Name = "CardsContext"
        '
        'ДобавитьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.ДобавитьКарточкуToolStripMenuItem, "ДобавитьКарточкуToolStripMenuItem")
        Me.ДобавитьКарточкуToolStripMenuItem.Name = "ДобавитьКарточкуToolStripMenuItem"
        '
        'УдалитьКарточкуToolStripMenuItem
        '
        resources.ApplyResources(Me.УдалитьКарточкуToolStripMenuItem, "УдалитьКарточкуToolStripMenuItem")
        Me.УдалитьКарточкуToolStripMenuItem.Name = "УдалитьКарточкуToolStripMenuItem"
        '
        'ToolStripMenuItem2
        '
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'ИзменитьToolStripMenuItem
        '
        resources.ApplyResources(Me.ИзменитьToolStripMenuItem, "ИзменитьToolStripMenuItem")
        Me.ИзменитьToolStripMenuItem.Name = "ИзменитьToolStripMenuItem"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "itunes2aqua_6976.png")
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton3, Me.ToolStripButton2})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripButton1
        '
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton3
        '
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'ToolStripButton2
        '
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'TelnetsForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.TelnetsList)
        Me.Controls.Add(Me.ToolStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TelnetsForm"
        Me.TelnetsContext.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents TelnetsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TelnetsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ДобавитьКарточкуToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УдалитьКарточкуToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ИзменитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
End Class
End Namespace
