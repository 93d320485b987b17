Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AddKassir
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddKassir))
        Me.ChaiserLogin = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.ChaiserPassword = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Comment = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.API_EngineCashier = New System.Windows.Forms.CheckBox()
        Me.MikroRemoteCashier = New System.Windows.Forms.CheckBox()
        Me.CashierTel = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CashierEmail = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PermissionsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеРазрешенияToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВсеОтметкиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PermissionsList2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GroupsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ОтметитьВсёГруппыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВыделениеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ChaiserFIO = New System.Windows.Forms.TextBox()
        Me.TarifsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ВыбратьВсеТарифыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.СнятьВыделениеToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ChaiserLogin
        '
        resources.ApplyResources(Me.ChaiserLogin, "ChaiserLogin")
        Me.ChaiserLogin.BackColor = System.Drawing.Color.White
        Me.ChaiserLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChaiserLogin.ForeColor = System.Drawing.Color.Black
        Me.ChaiserLogin.Name = "ChaiserLogin"
        Me.ToolTip1.SetToolTip(Me.ChaiserLogin, resources.GetString("ChaiserLogin.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.ToolTip1.SetToolTip(Me.Label21, resources.GetString("Label21.ToolTip"))
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.ToolTip1.SetToolTip(Me.Label22, resources.GetString("Label22.ToolTip"))
        '
        'ChaiserPassword
        '
        resources.ApplyResources(Me.ChaiserPassword, "ChaiserPassword")
        Me.ChaiserPassword.BackColor = System.Drawing.Color.White
        Me.ChaiserPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChaiserPassword.ForeColor = System.Drawing.Color.Black
        Me.ChaiserPassword.Name = "ChaiserPassword"
        Me.ToolTip1.SetToolTip(Me.ChaiserPassword, resources.GetString("ChaiserPassword.ToolTip"))
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.ChaiserPassword)
        Me.GroupBox1.Controls.Add(Me.Comment)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.API_EngineCashier)
        Me.GroupBox1.Controls.Add(Me.MikroRemoteCashier)
        Me.GroupBox1.Controls.Add(Me.CashierTel)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.CashierEmail)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Controls.Add(Me.Panel3)
        Me.GroupBox1.Controls.Add(Me.GroupsList)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.ChaiserFIO)
        Me.GroupBox1.Controls.Add(Me.TarifsList)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ChaiserLogin)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'Comment
        '
        resources.ApplyResources(Me.Comment, "Comment")
        Me.Comment.BackColor = System.Drawing.Color.White
        Me.Comment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Comment.ForeColor = System.Drawing.Color.Black
        Me.Comment.Name = "Comment"
        Me.ToolTip1.SetToolTip(Me.Comment, resources.GetString("Comment.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'API_EngineCashier
        '
        resources.ApplyResources(Me.API_EngineCashier, "API_EngineCashier")
        Me.API_EngineCashier.Cursor = System.Windows.Forms.Cursors.Hand
        Me.API_EngineCashier.Name = "API_EngineCashier"
        Me.ToolTip1.SetToolTip(Me.API_EngineCashier, resources.GetString("API_EngineCashier.ToolTip"))
        Me.API_EngineCashier.UseVisualStyleBackColor = True
        '
        'MikroRemoteCashier
        '
        resources.ApplyResources(Me.MikroRemoteCashier, "MikroRemoteCashier")
        Me.MikroRemoteCashier.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MikroRemoteCashier.Name = "MikroRemoteCashier"
        Me.ToolTip1.SetToolTip(Me.MikroRemoteCashier, resources.GetString("MikroRemoteCashier.ToolTip"))
        Me.MikroRemoteCashier.UseVisualStyleBackColor = True
        '
        'CashierTel
        '
        resources.ApplyResources(Me.CashierTel, "CashierTel")
        Me.CashierTel.BackColor = System.Drawing.Color.White
        Me.CashierTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CashierTel.ForeColor = System.Drawing.Color.Black
        Me.CashierTel.Name = "CashierTel"
        Me.ToolTip1.SetToolTip(Me.CashierTel, resources.GetString("CashierTel.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'CashierEmail
        '
        resources.ApplyResources(Me.CashierEmail, "CashierEmail")
        Me.CashierEmail.BackColor = System.Drawing.Color.White
        Me.CashierEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CashierEmail.ForeColor = System.Drawing.Color.Black
        Me.CashierEmail.Name = "CashierEmail"
        Me.ToolTip1.SetToolTip(Me.CashierEmail, resources.GetString("CashierEmail.ToolTip"))
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = Global.My.Resources.Resources.move_task_down_8021
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Panel1)
        Me.Panel3.Controls.Add(Me.Panel2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.TabStop = True
        Me.ToolTip1.SetToolTip(Me.Panel3, resources.GetString("Panel3.ToolTip"))
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.PermissionsList)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'PermissionsList
        '
        resources.ApplyResources(Me.PermissionsList, "PermissionsList")
        Me.PermissionsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.PermissionsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.PermissionsList.BackColor = System.Drawing.Color.White
        Me.PermissionsList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PermissionsList.CheckBoxes = True
        Me.PermissionsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.PermissionsList.ContextMenuStrip = Me.ContextMenuStrip3
        Me.PermissionsList.FullRowSelect = True
        Me.PermissionsList.GridLines = True
        Me.PermissionsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.PermissionsList.HideSelection = False
        Me.PermissionsList.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("PermissionsList.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items4"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items5"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items6"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items7"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items8"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items9"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items10"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items11"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items12"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList.Items13"), System.Windows.Forms.ListViewItem)})
        Me.PermissionsList.MultiSelect = False
        Me.PermissionsList.Name = "PermissionsList"
        Me.PermissionsList.ShowGroups = False
        Me.ToolTip1.SetToolTip(Me.PermissionsList, resources.GetString("PermissionsList.ToolTip"))
        Me.PermissionsList.UseCompatibleStateImageBehavior = False
        Me.PermissionsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ContextMenuStrip3
        '
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеРазрешенияToolStripMenuItem, Me.СнятьВсеОтметкиToolStripMenuItem})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip3, resources.GetString("ContextMenuStrip3.ToolTip"))
        '
        'ВыбратьВсеРазрешенияToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыбратьВсеРазрешенияToolStripMenuItem, "ВыбратьВсеРазрешенияToolStripMenuItem")
        Me.ВыбратьВсеРазрешенияToolStripMenuItem.Image = Global.My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеРазрешенияToolStripMenuItem.Name = "ВыбратьВсеРазрешенияToolStripMenuItem"
        '
        'СнятьВсеОтметкиToolStripMenuItem
        '
        resources.ApplyResources(Me.СнятьВсеОтметкиToolStripMenuItem, "СнятьВсеОтметкиToolStripMenuItem")
        Me.СнятьВсеОтметкиToolStripMenuItem.Image = Global.My.Resources.Resources.tick_circle_frame_9744_4
        Me.СнятьВсеОтметкиToolStripMenuItem.Name = "СнятьВсеОтметкиToolStripMenuItem"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Controls.Add(Me.PermissionsList2)
        Me.Panel2.Name = "Panel2"
        Me.ToolTip1.SetToolTip(Me.Panel2, resources.GetString("Panel2.ToolTip"))
        '
        'PermissionsList2
        '
        resources.ApplyResources(Me.PermissionsList2, "PermissionsList2")
        Me.PermissionsList2.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.PermissionsList2.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.PermissionsList2.BackColor = System.Drawing.Color.White
        Me.PermissionsList2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PermissionsList2.CheckBoxes = True
        Me.PermissionsList2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4})
        Me.PermissionsList2.ContextMenuStrip = Me.ContextMenuStrip3
        Me.PermissionsList2.FullRowSelect = True
        Me.PermissionsList2.GridLines = True
        Me.PermissionsList2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.PermissionsList2.HideSelection = False
        Me.PermissionsList2.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("PermissionsList2.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items4"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items5"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items6"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items7"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items8"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items9"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items10"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items11"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("PermissionsList2.Items12"), System.Windows.Forms.ListViewItem)})
        Me.PermissionsList2.MultiSelect = False
        Me.PermissionsList2.Name = "PermissionsList2"
        Me.PermissionsList2.ShowGroups = False
        Me.ToolTip1.SetToolTip(Me.PermissionsList2, resources.GetString("PermissionsList2.ToolTip"))
        Me.PermissionsList2.UseCompatibleStateImageBehavior = False
        Me.PermissionsList2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'GroupsList
        '
        resources.ApplyResources(Me.GroupsList, "GroupsList")
        Me.GroupsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.GroupsList.BackColor = System.Drawing.Color.White
        Me.GroupsList.CheckBoxes = True
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3})
        Me.GroupsList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.GroupsList.FullRowSelect = True
        Me.GroupsList.GridLines = True
        Me.GroupsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.GroupsList.HideSelection = False
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.ShowGroups = False
        Me.GroupsList.SmallImageList = Me.ImageList1
        Me.ToolTip1.SetToolTip(Me.GroupsList, resources.GetString("GroupsList.ToolTip"))
        Me.GroupsList.UseCompatibleStateImageBehavior = False
        Me.GroupsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ContextMenuStrip2
        '
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ОтметитьВсёГруппыToolStripMenuItem, Me.СнятьВыделениеToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip2, resources.GetString("ContextMenuStrip2.ToolTip"))
        '
        'ОтметитьВсёГруппыToolStripMenuItem
        '
        resources.ApplyResources(Me.ОтметитьВсёГруппыToolStripMenuItem, "ОтметитьВсёГруппыToolStripMenuItem")
        Me.ОтметитьВсёГруппыToolStripMenuItem.Image = Global.My.Resources.Resources.tick_circle_frame_9744
        Me.ОтметитьВсёГруппыToolStripMenuItem.Name = "ОтметитьВсёГруппыToolStripMenuItem"
        '
        'СнятьВыделениеToolStripMenuItem
        '
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem, "СнятьВыделениеToolStripMenuItem")
        Me.СнятьВыделениеToolStripMenuItem.Image = Global.My.Resources.Resources.tick_circle_frame_9744_4
        Me.СнятьВыделениеToolStripMenuItem.Name = "СнятьВыделениеToolStripMenuItem"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ManyPeoples.ico")
        Me.ImageList1.Images.SetKeyName(1, "utilities-file-archiver_1561_small.png")
        Me.ImageList1.Images.SetKeyName(2, "stock_group-cells_9150.png")
        Me.ImageList1.Images.SetKeyName(3, "ManyPeoples_transparent.png")
        Me.ImageList1.Images.SetKeyName(4, "stock_group-cells_9150_transparent.png")
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'ChaiserFIO
        '
        resources.ApplyResources(Me.ChaiserFIO, "ChaiserFIO")
        Me.ChaiserFIO.BackColor = System.Drawing.Color.White
        Me.ChaiserFIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChaiserFIO.ForeColor = System.Drawing.Color.Black
        Me.ChaiserFIO.Name = "ChaiserFIO"
        Me.ToolTip1.SetToolTip(Me.ChaiserFIO, resources.GetString("ChaiserFIO.ToolTip"))
        '
        'TarifsList
        '
        resources.ApplyResources(Me.TarifsList, "TarifsList")
        Me.TarifsList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TarifsList.BackColor = System.Drawing.Color.White
        Me.TarifsList.CheckBoxes = True
        Me.TarifsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.TarifsList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TarifsList.FullRowSelect = True
        Me.TarifsList.GridLines = True
        Me.TarifsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.TarifsList.HideSelection = False
        Me.TarifsList.Name = "TarifsList"
        Me.TarifsList.ShowGroups = False
        Me.TarifsList.SmallImageList = Me.ImageList1
        Me.ToolTip1.SetToolTip(Me.TarifsList, resources.GetString("TarifsList.ToolTip"))
        Me.TarifsList.UseCompatibleStateImageBehavior = False
        Me.TarifsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВыбратьВсеТарифыToolStripMenuItem, Me.СнятьВыделениеToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ToolTip1.SetToolTip(Me.ContextMenuStrip1, resources.GetString("ContextMenuStrip1.ToolTip"))
        '
        'ВыбратьВсеТарифыToolStripMenuItem
        '
        resources.ApplyResources(Me.ВыбратьВсеТарифыToolStripMenuItem, "ВыбратьВсеТарифыToolStripMenuItem")
        Me.ВыбратьВсеТарифыToolStripMenuItem.Image = Global.My.Resources.Resources.tick_circle_frame_9744
        Me.ВыбратьВсеТарифыToolStripMenuItem.Name = "ВыбратьВсеТарифыToolStripMenuItem"
        '
        'СнятьВыделениеToolStripMenuItem1
        '
        resources.ApplyResources(Me.СнятьВыделениеToolStripMenuItem1, "СнятьВыделениеToolStripMenuItem1")
        Me.СнятьВыделениеToolStripMenuItem1.Image = Global.My.Resources.Resources.tick_circle_frame_9744_4
        Me.СнятьВыделениеToolStripMenuItem1.Name = "СнятьВыделениеToolStripMenuItem1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'AddKassir
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.OnOff)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddKassir"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChaiserLogin As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ChaiserPassword As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TarifsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PermissionsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChaiserFIO As System.Windows.Forms.TextBox
    Friend WithEvents GroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PermissionsList2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ОтметитьВсёГруппыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеРазрешенияToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВсеОтметкиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CashierTel As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CashierEmail As System.Windows.Forms.TextBox
    Friend WithEvents MikroRemoteCashier As System.Windows.Forms.CheckBox
    Friend WithEvents API_EngineCashier As System.Windows.Forms.CheckBox
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents Comment As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
End Namespace
