Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LiqPayPrefences
    Inherits System.Windows.Forms.Form
#Region "Встроенный Код Windows Form Designer "
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer
    'Примечание. Следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LiqPayPrefences))
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MinPlat = New System.Windows.Forms.TextBox
        Me.OnlinePayComm = New System.Windows.Forms.TextBox
        Me.OnlinePayComm2 = New System.Windows.Forms.TextBox
        Me.LiqpaysList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.LiqpaysContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Curr = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.ToolStrip7 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton32 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton33 = New System.Windows.Forms.ToolStripButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.UseIPFilter = New System.Windows.Forms.CheckBox
        Me.AllowIPGroup = New System.Windows.Forms.GroupBox
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton
        Me.IPsList = New System.Windows.Forms.ListView
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.IPsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem
        Me.LiqpaysContext.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip7.SuspendLayout()
        Me.AllowIPGroup.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.IPsContext.SuspendLayout()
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
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'MinPlat
        '
        Me.MinPlat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.MinPlat, "MinPlat")
        Me.MinPlat.Name = "MinPlat"
        Me.ToolTip1.SetToolTip(Me.MinPlat, resources.GetString("MinPlat.ToolTip"))
        '
        'OnlinePayComm
        '
        Me.OnlinePayComm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnlinePayComm, "OnlinePayComm")
        Me.OnlinePayComm.Name = "OnlinePayComm"
        Me.ToolTip1.SetToolTip(Me.OnlinePayComm, resources.GetString("OnlinePayComm.ToolTip"))
        '
        'OnlinePayComm2
        '
        Me.OnlinePayComm2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.OnlinePayComm2, "OnlinePayComm2")
        Me.OnlinePayComm2.Name = "OnlinePayComm2"
        Me.ToolTip1.SetToolTip(Me.OnlinePayComm2, resources.GetString("OnlinePayComm2.ToolTip"))
        '
        'LiqpaysList
        '
        Me.LiqpaysList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.LiqpaysList.AllowDrop = True
        Me.LiqpaysList.BackColor = System.Drawing.Color.White
        Me.LiqpaysList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.LiqpaysList.ContextMenuStrip = Me.LiqpaysContext
        Me.LiqpaysList.FullRowSelect = True
        Me.LiqpaysList.GridLines = True
        Me.LiqpaysList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LiqpaysList.HideSelection = False
        resources.ApplyResources(Me.LiqpaysList, "LiqpaysList")
        Me.LiqpaysList.MultiSelect = False
        Me.LiqpaysList.Name = "LiqpaysList"
        Me.LiqpaysList.ShowGroups = False
        Me.LiqpaysList.SmallImageList = Me.ImageList1
        Me.LiqpaysList.Sorting = System.Windows.Forms.SortOrder.Descending
        Me.LiqpaysList.TabStop = False
        Me.LiqpaysList.UseCompatibleStateImageBehavior = False
        Me.LiqpaysList.View = System.Windows.Forms.View.Details
        Me.LiqpaysList.VirtualMode = True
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
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'LiqpaysContext
        '
        Me.LiqpaysContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ToolStripSeparator5, Me.ToolStripMenuItem19})
        Me.LiqpaysContext.Name = "CardsContext"
        resources.ApplyResources(Me.LiqpaysContext, "LiqpaysContext")
        '
        'ToolStripMenuItem17
        '
        resources.ApplyResources(Me.ToolStripMenuItem17, "ToolStripMenuItem17")
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        '
        'ToolStripMenuItem18
        '
        resources.ApplyResources(Me.ToolStripMenuItem18, "ToolStripMenuItem18")
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ToolStripMenuItem19
        '
        resources.ApplyResources(Me.ToolStripMenuItem19, "ToolStripMenuItem19")
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "LiqPay.png")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.TabStop = False
        '
        'Curr
        '
        resources.ApplyResources(Me.Curr, "Curr")
        Me.Curr.Name = "Curr"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'ToolStrip7
        '
        resources.ApplyResources(Me.ToolStrip7, "ToolStrip7")
        Me.ToolStrip7.CanOverflow = False
        Me.ToolStrip7.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip7.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton15, Me.ToolStripButton32, Me.ToolStripButton33})
        Me.ToolStrip7.Name = "ToolStrip7"
        '
        'ToolStripButton15
        '
        Me.ToolStripButton15.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton15.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton15, "ToolStripButton15")
        Me.ToolStripButton15.Name = "ToolStripButton15"
        '
        'ToolStripButton32
        '
        Me.ToolStripButton32.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton32, "ToolStripButton32")
        Me.ToolStripButton32.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton32.Name = "ToolStripButton32"
        '
        'ToolStripButton33
        '
        Me.ToolStripButton33.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton33, "ToolStripButton33")
        Me.ToolStripButton33.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton33.Name = "ToolStripButton33"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'UseIPFilter
        '
        resources.ApplyResources(Me.UseIPFilter, "UseIPFilter")
        Me.UseIPFilter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseIPFilter.Name = "UseIPFilter"
        Me.UseIPFilter.UseVisualStyleBackColor = True
        '
        'AllowIPGroup
        '
        Me.AllowIPGroup.Controls.Add(Me.ToolStrip3)
        Me.AllowIPGroup.Controls.Add(Me.IPsList)
        resources.ApplyResources(Me.AllowIPGroup, "AllowIPGroup")
        Me.AllowIPGroup.Name = "AllowIPGroup"
        Me.AllowIPGroup.TabStop = False
        '
        'ToolStrip3
        '
        resources.ApplyResources(Me.ToolStrip3, "ToolStrip3")
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton8, Me.ToolStripButton9})
        Me.ToolStrip3.Name = "ToolStrip3"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton7, "ToolStripButton7")
        Me.ToolStripButton7.Name = "ToolStripButton7"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton8, "ToolStripButton8")
        Me.ToolStripButton8.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton8.Name = "ToolStripButton8"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton9, "ToolStripButton9")
        Me.ToolStripButton9.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton9.Name = "ToolStripButton9"
        '
        'IPsList
        '
        Me.IPsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.IPsList.AllowColumnReorder = True
        resources.ApplyResources(Me.IPsList, "IPsList")
        Me.IPsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9})
        Me.IPsList.ContextMenuStrip = Me.IPsContext
        Me.IPsList.FullRowSelect = True
        Me.IPsList.GridLines = True
        Me.IPsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.IPsList.HideSelection = False
        Me.IPsList.Name = "IPsList"
        Me.IPsList.ShowItemToolTips = True
        Me.IPsList.UseCompatibleStateImageBehavior = False
        Me.IPsList.View = System.Windows.Forms.View.Details
        Me.IPsList.VirtualMode = True
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'IPsContext
        '
        Me.IPsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripSeparator1, Me.ToolStripMenuItem8})
        Me.IPsContext.Name = "CardsContext"
        resources.ApplyResources(Me.IPsContext, "IPsContext")
        '
        'ToolStripMenuItem6
        '
        resources.ApplyResources(Me.ToolStripMenuItem6, "ToolStripMenuItem6")
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        '
        'ToolStripMenuItem7
        '
        resources.ApplyResources(Me.ToolStripMenuItem7, "ToolStripMenuItem7")
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripMenuItem8
        '
        resources.ApplyResources(Me.ToolStripMenuItem8, "ToolStripMenuItem8")
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'LiqPayPrefences
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.UseIPFilter)
        Me.Controls.Add(Me.AllowIPGroup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OnlinePayComm2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ToolStrip7)
        Me.Controls.Add(Me.LiqpaysList)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.OnlinePayComm)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Curr)
        Me.Controls.Add(Me.MinPlat)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LiqPayPrefences"
        Me.LiqpaysContext.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip7.ResumeLayout(False)
        Me.ToolStrip7.PerformLayout()
        Me.AllowIPGroup.ResumeLayout(False)
        Me.AllowIPGroup.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.IPsContext.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Curr As System.Windows.Forms.Label
    Friend WithEvents MinPlat As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents OnlinePayComm As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents LiqpaysList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip7 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton15 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton32 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton33 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LiqpaysContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem17 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OnlinePayComm2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UseIPFilter As System.Windows.Forms.CheckBox
    Friend WithEvents AllowIPGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Public WithEvents IPsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents IPsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
