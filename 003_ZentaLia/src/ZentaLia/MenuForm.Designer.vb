Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MenuForm))
        Me.MenuList = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.HideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ConfigureFilter = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SearchText = New System.Windows.Forms.TextBox()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.ConfigureFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SearchPanel.SuspendLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuList
        '
        resources.ApplyResources(Me.MenuList, "MenuList")
        Me.MenuList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.MenuList.AutoArrange = False
        Me.MenuList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MenuList.CausesValidation = False
        Me.MenuList.CheckBoxes = True
        Me.MenuList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9})
        Me.MenuList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MenuList.FullRowSelect = True
        Me.MenuList.GridLines = True
        Me.MenuList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.MenuList.MultiSelect = False
        Me.MenuList.Name = "MenuList"
        Me.MenuList.ShowGroups = False
        Me.MenuList.SmallImageList = Me.ImageList1
        Me.ToolTip1.SetToolTip(Me.MenuList, resources.GetString("MenuList.ToolTip"))
        Me.MenuList.UseCompatibleStateImageBehavior = False
        Me.MenuList.View = System.Windows.Forms.View.Details
        Me.MenuList.VirtualMode = True
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "people_6109_small.png")
        Me.ImageList1.Images.SetKeyName(1, "money_dollar_2598.png")
        Me.ImageList1.Images.SetKeyName(2, "MyIcoBW_.ico")
        Me.ImageList1.Images.SetKeyName(3, "credit_card_9004.png")
        Me.ImageList1.Images.SetKeyName(4, "LiqPay.png")
        Me.ImageList1.Images.SetKeyName(5, "payeer.png")
        Me.ImageList1.Images.SetKeyName(6, "ico_comepay.png")
        Me.ImageList1.Images.SetKeyName(7, "onpay.png")
        Me.ImageList1.Images.SetKeyName(8, "ManyPeoples.png")
        Me.ImageList1.Images.SetKeyName(9, "stock_group-cells_9150.png")
        Me.ImageList1.Images.SetKeyName(10, "services_1086.png")
        Me.ImageList1.Images.SetKeyName(11, "utilities-file-archiver_1561_small.png")
        Me.ImageList1.Images.SetKeyName(12, "personal.png")
        Me.ImageList1.Images.SetKeyName(13, "modem_6164.png")
        Me.ImageList1.Images.SetKeyName(14, "clock_stop_6340.png")
        Me.ImageList1.Images.SetKeyName(15, "coins_add_2646.png")
        Me.ImageList1.Images.SetKeyName(16, "24_1127.png")
        Me.ImageList1.Images.SetKeyName(17, "agt_family_6412.png")
        Me.ImageList1.Images.SetKeyName(18, "agt_family_6412_.png")
        Me.ImageList1.Images.SetKeyName(19, "promisepaybut64.png")
        Me.ImageList1.Images.SetKeyName(20, "spdbut64.png")
        Me.ImageList1.Images.SetKeyName(21, "top_8130.png")
        Me.ImageList1.Images.SetKeyName(22, "qiwi.ico")
        Me.ImageList1.Images.SetKeyName(23, "payplug.ico")
        Me.ImageList1.Images.SetKeyName(24, "StopedUserSmall.png")
        Me.ImageList1.Images.SetKeyName(25, "connect.png")
        Me.ImageList1.Images.SetKeyName(26, "yandex.png")
        Me.ImageList1.Images.SetKeyName(27, "krasplat.png")
        Me.ImageList1.Images.SetKeyName(28, "24nonstop.ico")
        Me.ImageList1.Images.SetKeyName(29, "services_1086.png")
        Me.ImageList1.Images.SetKeyName(30, "Citypay.ico")
        Me.ImageList1.Images.SetKeyName(31, "citypaySU.png")
        Me.ImageList1.Images.SetKeyName(32, "clock4_9203_money.png")
        Me.ImageList1.Images.SetKeyName(33, "easypay.png")
        Me.ImageList1.Images.SetKeyName(34, "city_pay.com.ua.png")
        Me.ImageList1.Images.SetKeyName(35, "privat24.png")
        Me.ImageList1.Images.SetKeyName(36, "telcell.png")
        Me.ImageList1.Images.SetKeyName(37, "tarifbw.png")
        Me.ImageList1.Images.SetKeyName(38, "groupbw.png")
        Me.ImageList1.Images.SetKeyName(39, "mail_forward.png")
        Me.ImageList1.Images.SetKeyName(40, "ROBO.png")
        Me.ImageList1.Images.SetKeyName(41, "all.png")
        Me.ImageList1.Images.SetKeyName(42, "mobile_1404.png")
        Me.ImageList1.Images.SetKeyName(43, "email_error_9853.png")
        Me.ImageList1.Images.SetKeyName(44, "smotreshka.tv.png")
        Me.ImageList1.Images.SetKeyName(45, "osmp.png")
        Me.ImageList1.Images.SetKeyName(46, "tinkoff.ico")
        '
        'HideTimer
        '
        Me.HideTimer.Enabled = True
        Me.HideTimer.Interval = 10
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Name = "Label12"
        Me.ToolTip1.SetToolTip(Me.Label12, resources.GetString("Label12.ToolTip"))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'ConfigureFilter
        '
        resources.ApplyResources(Me.ConfigureFilter, "ConfigureFilter")
        Me.ConfigureFilter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ConfigureFilter.Name = "ConfigureFilter"
        Me.ConfigureFilter.TabStop = False
        Me.ConfigureFilter.Tag = "0"
        Me.ToolTip1.SetToolTip(Me.ConfigureFilter, resources.GetString("ConfigureFilter.ToolTip"))
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Name = "Panel1"
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Name = "Panel2"
        Me.ToolTip1.SetToolTip(Me.Panel2, resources.GetString("Panel2.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'SearchText
        '
        resources.ApplyResources(Me.SearchText, "SearchText")
        Me.SearchText.Name = "SearchText"
        Me.ToolTip1.SetToolTip(Me.SearchText, resources.GetString("SearchText.ToolTip"))
        '
        'SearchPanel
        '
        resources.ApplyResources(Me.SearchPanel, "SearchPanel")
        Me.SearchPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SearchPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SearchPanel.Controls.Add(Me.ClearFilter2)
        Me.SearchPanel.Controls.Add(Me.SearchText)
        Me.SearchPanel.Controls.Add(Me.Label3)
        Me.SearchPanel.Name = "SearchPanel"
        Me.ToolTip1.SetToolTip(Me.SearchPanel, resources.GetString("SearchPanel.ToolTip"))
        '
        'ClearFilter2
        '
        resources.ApplyResources(Me.ClearFilter2, "ClearFilter2")
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Image = My.Resources.Resources.mail_delete
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ClearFilter2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ClearFilter2, resources.GetString("ClearFilter2.ToolTip"))
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Name = "Button1"
        Me.Button1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'MenuForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.Button1
        Me.ControlBox = False
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ConfigureFilter)
        Me.Controls.Add(Me.MenuList)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.Panel2)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MenuForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Tag = " "
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        CType(Me.ConfigureFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        CType(Me.ClearFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents MenuList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SearchText As System.Windows.Forms.TextBox
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents ConfigureFilter As System.Windows.Forms.PictureBox
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
End Namespace
