Namespace ZentaLia
Partial Class AddUsr
    Inherits System.Windows.Forms.Form

    'ПРИМЕЧАНИЕ: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddUsr))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LoginText = New System.Windows.Forms.TextBox()
        Me.PassText = New System.Windows.Forms.TextBox()
        Me.IpText = New System.Windows.Forms.TextBox()
        Me.IP_CommentContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.КомментарифйДляШЗToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.СкопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ВставитьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataText1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DataText2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OnOff = New System.Windows.Forms.CheckBox()
        Me.TxText = New System.Windows.Forms.TextBox()
        Me.RxText = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.UserFrame = New System.Windows.Forms.GroupBox()
        Me.MacText = New System.Windows.Forms.TextBox()
        Me.AddIP = New System.Windows.Forms.Button()
        Me.TrafInspIndicator = New System.Windows.Forms.Label()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.ReadMac = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.PersButton = New System.Windows.Forms.Button()
        Me.Interfaces = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.DialIn_ = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ManyUsersLimsPanel = New System.Windows.Forms.Panel()
        Me.ManyUsersLims = New System.Windows.Forms.Button()
        Me.LimitsPanel = New System.Windows.Forms.Panel()
        Me.PersSPD = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.ClearPersSPD = New System.Windows.Forms.Label()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.GroupsBOX = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.ManyUsersDatesPanel = New System.Windows.Forms.Panel()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.LimitsPanel3 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LimitsPanel2 = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.DatesPanel = New System.Windows.Forms.Panel()
        Me.AddMonth0 = New System.Windows.Forms.Button()
        Me.AddMonth = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BurstTime = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.BurstProz = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.TarifsBOX = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PriorityBOX = New System.Windows.Forms.ComboBox()
        Me.UsrLbl = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimeCheck = New System.Windows.Forms.CheckBox()
        Me.ManyUsersTimeLims = New System.Windows.Forms.Button()
        Me.ContractPreffix = New System.Windows.Forms.TextBox()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.MobTel = New System.Windows.Forms.TextBox()
        Me.SMSto = New System.Windows.Forms.Button()
        Me.RefContract = New System.Windows.Forms.Button()
        Me.REK = New System.Windows.Forms.TextBox()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.InformText = New System.Windows.Forms.TextBox()
        Me.InformText2 = New System.Windows.Forms.TextBox()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.FIO = New System.Windows.Forms.TextBox()
        Me.FIO1 = New System.Windows.Forms.TextBox()
        Me.FIO2 = New System.Windows.Forms.TextBox()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.FilesAndObjects = New System.Windows.Forms.Button()
        Me.Company = New System.Windows.Forms.TextBox()
        Me.TimeContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ДобавитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.УдалитьИнтервалToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ОграниченияСкоростиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TimeGroup = New System.Windows.Forms.GroupBox()
        Me.GroupsTimeLimitsPanel = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ManyUsersTimeLimsPanel = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.СоздатьНесколькоПользователейToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DialInGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PassportNumber = New System.Windows.Forms.TextBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.PassportSeria = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.PassportCode = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.PassportDate = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.BornIn = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.ICQ = New System.Windows.Forms.TextBox()
        Me.BornDate = New System.Windows.Forms.TextBox()
        Me.Prim4Text = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Prim3Text = New System.Windows.Forms.TextBox()
        Me.Prim2Text = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Skype = New System.Windows.Forms.TextBox()
        Me.ADR2 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.HomeTel = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.ADR = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.DOG = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.PassportVidan = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.PrimText = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.INN = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.RS = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Bank = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.KPP = New System.Windows.Forms.TextBox()
        Me.OGRN = New System.Windows.Forms.TextBox()
        Me.BIK = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.KS = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Principal = New System.Windows.Forms.TextBox()
        Me.PersonalGroup = New System.Windows.Forms.GroupBox()
        Me.PersonalCheck = New System.Windows.Forms.CheckBox()
        Me.IP_CommentContext.SuspendLayout()
        Me.UserFrame.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ManyUsersLimsPanel.SuspendLayout()
        Me.LimitsPanel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ManyUsersDatesPanel.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.LimitsPanel3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.LimitsPanel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.DatesPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TimeContext.SuspendLayout()
        Me.TimeGroup.SuspendLayout()
        Me.GroupsTimeLimitsPanel.SuspendLayout()
        Me.ManyUsersTimeLimsPanel.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.DialInGroupBox.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PersonalGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'NameText
        '
        Me.NameText.AcceptsTab = True
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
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
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'LoginText
        '
        Me.LoginText.AcceptsTab = True
        Me.LoginText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LoginText, "LoginText")
        Me.LoginText.Name = "LoginText"
        Me.ToolTip1.SetToolTip(Me.LoginText, resources.GetString("LoginText.ToolTip"))
        '
        'PassText
        '
        Me.PassText.AcceptsTab = True
        Me.PassText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PassText, "PassText")
        Me.PassText.Name = "PassText"
        Me.ToolTip1.SetToolTip(Me.PassText, resources.GetString("PassText.ToolTip"))
        '
        'IpText
        '
        Me.IpText.AcceptsTab = True
        Me.IpText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.IpText.ContextMenuStrip = Me.IP_CommentContext
        resources.ApplyResources(Me.IpText, "IpText")
        Me.IpText.Name = "IpText"
        Me.ToolTip1.SetToolTip(Me.IpText, resources.GetString("IpText.ToolTip"))
        '
        'IP_CommentContext
        '
        Me.IP_CommentContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.КомментарифйДляШЗToolStripMenuItem, Me.ToolStripMenuItem2, Me.СкопироватьToolStripMenuItem, Me.ВставитьToolStripMenuItem})
        Me.IP_CommentContext.Name = "IP_CommentContext"
        resources.ApplyResources(Me.IP_CommentContext, "IP_CommentContext")
        '
        'КомментарифйДляШЗToolStripMenuItem
        '
        Me.КомментарифйДляШЗToolStripMenuItem.Image = My.Resources.Resources.comment_4875
        Me.КомментарифйДляШЗToolStripMenuItem.Name = "КомментарифйДляШЗToolStripMenuItem"
        resources.ApplyResources(Me.КомментарифйДляШЗToolStripMenuItem, "КомментарифйДляШЗToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'СкопироватьToolStripMenuItem
        '
        Me.СкопироватьToolStripMenuItem.Image = My.Resources.Resources.copy_3678
        Me.СкопироватьToolStripMenuItem.Name = "СкопироватьToolStripMenuItem"
        resources.ApplyResources(Me.СкопироватьToolStripMenuItem, "СкопироватьToolStripMenuItem")
        '
        'ВставитьToolStripMenuItem
        '
        Me.ВставитьToolStripMenuItem.Image = My.Resources.Resources.editpaste
        Me.ВставитьToolStripMenuItem.Name = "ВставитьToolStripMenuItem"
        resources.ApplyResources(Me.ВставитьToolStripMenuItem, "ВставитьToolStripMenuItem")
        '
        'DataText1
        '
        Me.DataText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.DataText1, "DataText1")
        Me.DataText1.Name = "DataText1"
        Me.ToolTip1.SetToolTip(Me.DataText1, resources.GetString("DataText1.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'DataText2
        '
        Me.DataText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.DataText2, "DataText2")
        Me.DataText2.Name = "DataText2"
        Me.ToolTip1.SetToolTip(Me.DataText2, resources.GetString("DataText2.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'OnOff
        '
        resources.ApplyResources(Me.OnOff, "OnOff")
        Me.OnOff.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OnOff.Name = "OnOff"
        Me.ToolTip1.SetToolTip(Me.OnOff, resources.GetString("OnOff.ToolTip"))
        Me.OnOff.UseVisualStyleBackColor = True
        '
        'TxText
        '
        Me.TxText.AcceptsTab = True
        Me.TxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.TxText, "TxText")
        Me.TxText.Name = "TxText"
        Me.ToolTip1.SetToolTip(Me.TxText, resources.GetString("TxText.ToolTip"))
        '
        'RxText
        '
        Me.RxText.AcceptsTab = True
        Me.RxText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.RxText, "RxText")
        Me.RxText.Name = "RxText"
        Me.ToolTip1.SetToolTip(Me.RxText, resources.GetString("RxText.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'UserFrame
        '
        Me.UserFrame.Controls.Add(Me.PassText)
        Me.UserFrame.Controls.Add(Me.MacText)
        Me.UserFrame.Controls.Add(Me.AddIP)
        Me.UserFrame.Controls.Add(Me.TrafInspIndicator)
        Me.UserFrame.Controls.Add(Me.Button11)
        Me.UserFrame.Controls.Add(Me.Button10)
        Me.UserFrame.Controls.Add(Me.Button9)
        Me.UserFrame.Controls.Add(Me.Button8)
        Me.UserFrame.Controls.Add(Me.ReadMac)
        Me.UserFrame.Controls.Add(Me.Label9)
        Me.UserFrame.Controls.Add(Me.NameText)
        Me.UserFrame.Controls.Add(Me.Label1)
        Me.UserFrame.Controls.Add(Me.Label2)
        Me.UserFrame.Controls.Add(Me.Label3)
        Me.UserFrame.Controls.Add(Me.Label4)
        Me.UserFrame.Controls.Add(Me.LoginText)
        Me.UserFrame.Controls.Add(Me.IpText)
        resources.ApplyResources(Me.UserFrame, "UserFrame")
        Me.UserFrame.Name = "UserFrame"
        Me.UserFrame.TabStop = False
        '
        'MacText
        '
        Me.MacText.BackColor = System.Drawing.SystemColors.Window
        Me.MacText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MacText.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.MacText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.MacText, "MacText")
        Me.MacText.Name = "MacText"
        Me.ToolTip1.SetToolTip(Me.MacText, resources.GetString("MacText.ToolTip"))
        '
        'AddIP
        '
        Me.AddIP.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.AddIP, "AddIP")
        Me.AddIP.Name = "AddIP"
        Me.ToolTip1.SetToolTip(Me.AddIP, resources.GetString("AddIP.ToolTip"))
        Me.AddIP.UseVisualStyleBackColor = True
        '
        'TrafInspIndicator
        '
        resources.ApplyResources(Me.TrafInspIndicator, "TrafInspIndicator")
        Me.TrafInspIndicator.ForeColor = System.Drawing.Color.DarkGray
        Me.TrafInspIndicator.Name = "TrafInspIndicator"
        Me.ToolTip1.SetToolTip(Me.TrafInspIndicator, resources.GetString("TrafInspIndicator.ToolTip"))
        '
        'Button11
        '
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button11.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.Name = "Button11"
        Me.ToolTip1.SetToolTip(Me.Button11, resources.GetString("Button11.ToolTip"))
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.Name = "Button10"
        Me.ToolTip1.SetToolTip(Me.Button10, resources.GetString("Button10.ToolTip"))
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'ReadMac
        '
        Me.ReadMac.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadMac.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.ReadMac, "ReadMac")
        Me.ReadMac.Name = "ReadMac"
        Me.ToolTip1.SetToolTip(Me.ReadMac, resources.GetString("ReadMac.ToolTip"))
        Me.ReadMac.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Name = "Label9"
        Me.Label9.UseCompatibleTextRendering = True
        '
        'PersButton
        '
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'Interfaces
        '
        Me.Interfaces.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Interfaces.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Interfaces.FormattingEnabled = True
        resources.ApplyResources(Me.Interfaces, "Interfaces")
        Me.Interfaces.Name = "Interfaces"
        Me.ToolTip1.SetToolTip(Me.Interfaces, resources.GetString("Interfaces.ToolTip"))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'DialIn_
        '
        Me.DialIn_.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DialIn_.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DialIn_.FormattingEnabled = True
        Me.DialIn_.Items.AddRange(New Object() {resources.GetString("DialIn_.Items"), resources.GetString("DialIn_.Items1"), resources.GetString("DialIn_.Items2"), resources.GetString("DialIn_.Items3"), resources.GetString("DialIn_.Items4"), resources.GetString("DialIn_.Items5"), resources.GetString("DialIn_.Items6"), resources.GetString("DialIn_.Items7"), resources.GetString("DialIn_.Items8")})
        resources.ApplyResources(Me.DialIn_, "DialIn_")
        Me.DialIn_.Name = "DialIn_"
        Me.ToolTip1.SetToolTip(Me.DialIn_, resources.GetString("DialIn_.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ManyUsersLimsPanel)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel)
        Me.GroupBox2.Controls.Add(Me.ClearPersSPD)
        Me.GroupBox2.Controls.Add(Me.Button14)
        Me.GroupBox2.Controls.Add(Me.GroupsBOX)
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.ManyUsersDatesPanel)
        Me.GroupBox2.Controls.Add(Me.Panel4)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel3)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.LimitsPanel2)
        Me.GroupBox2.Controls.Add(Me.DatesPanel)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.BurstTime)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.BurstProz)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.GroupsManagerStart)
        Me.GroupBox2.Controls.Add(Me.TarifsBOX)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Button4)
        Me.GroupBox2.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'ManyUsersLimsPanel
        '
        resources.ApplyResources(Me.ManyUsersLimsPanel, "ManyUsersLimsPanel")
        Me.ManyUsersLimsPanel.Controls.Add(Me.ManyUsersLims)
        Me.ManyUsersLimsPanel.Name = "ManyUsersLimsPanel"
        '
        'ManyUsersLims
        '
        Me.ManyUsersLims.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ManyUsersLims.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.ManyUsersLims, "ManyUsersLims")
        Me.ManyUsersLims.Name = "ManyUsersLims"
        Me.ToolTip1.SetToolTip(Me.ManyUsersLims, resources.GetString("ManyUsersLims.ToolTip"))
        Me.ManyUsersLims.UseVisualStyleBackColor = True
        '
        'LimitsPanel
        '
        Me.LimitsPanel.Controls.Add(Me.PersSPD)
        Me.LimitsPanel.Controls.Add(Me.Label17)
        Me.LimitsPanel.Controls.Add(Me.Panel2)
        resources.ApplyResources(Me.LimitsPanel, "LimitsPanel")
        Me.LimitsPanel.Name = "LimitsPanel"
        '
        'PersSPD
        '
        Me.PersSPD.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PersSPD, "PersSPD")
        Me.PersSPD.ForeColor = System.Drawing.Color.Blue
        Me.PersSPD.Name = "PersSPD"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button17)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Button17
        '
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button17.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.Name = "Button17"
        Me.ToolTip1.SetToolTip(Me.Button17, resources.GetString("Button17.ToolTip"))
        Me.Button17.UseVisualStyleBackColor = True
        '
        'ClearPersSPD
        '
        resources.ApplyResources(Me.ClearPersSPD, "ClearPersSPD")
        Me.ClearPersSPD.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearPersSPD.ForeColor = System.Drawing.Color.Blue
        Me.ClearPersSPD.Name = "ClearPersSPD"
        Me.ToolTip1.SetToolTip(Me.ClearPersSPD, resources.GetString("ClearPersSPD.ToolTip"))
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.ToolTip1.SetToolTip(Me.Button14, resources.GetString("Button14.ToolTip"))
        Me.Button14.UseVisualStyleBackColor = True
        '
        'GroupsBOX
        '
        Me.GroupsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsBOX.DropDownHeight = 550
        Me.GroupsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupsBOX.DropDownWidth = 310
        Me.GroupsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.GroupsBOX, "GroupsBOX")
        Me.GroupsBOX.Name = "GroupsBOX"
        Me.ToolTip1.SetToolTip(Me.GroupsBOX, resources.GetString("GroupsBOX.ToolTip"))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'ManyUsersDatesPanel
        '
        resources.ApplyResources(Me.ManyUsersDatesPanel, "ManyUsersDatesPanel")
        Me.ManyUsersDatesPanel.Controls.Add(Me.Button15)
        Me.ManyUsersDatesPanel.Name = "ManyUsersDatesPanel"
        '
        'Button15
        '
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.Name = "Button15"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.RxText)
        Me.Panel4.Controls.Add(Me.TxText)
        Me.Panel4.Controls.Add(Me.Button5)
        Me.Panel4.Controls.Add(Me.Button6)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.ToolTip1.SetToolTip(Me.Button5, resources.GetString("Button5.ToolTip"))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Name = "Button6"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'LimitsPanel3
        '
        resources.ApplyResources(Me.LimitsPanel3, "LimitsPanel3")
        Me.LimitsPanel3.Controls.Add(Me.Label19)
        Me.LimitsPanel3.Controls.Add(Me.Panel5)
        Me.LimitsPanel3.Name = "LimitsPanel3"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Button18)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'Button18
        '
        Me.Button18.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button18.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.Name = "Button18"
        Me.ToolTip1.SetToolTip(Me.Button18, resources.GetString("Button18.ToolTip"))
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'LimitsPanel2
        '
        resources.ApplyResources(Me.LimitsPanel2, "LimitsPanel2")
        Me.LimitsPanel2.Controls.Add(Me.Label18)
        Me.LimitsPanel2.Controls.Add(Me.Panel3)
        Me.LimitsPanel2.Name = "LimitsPanel2"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Button16)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Button16
        '
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button16.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.Name = "Button16"
        Me.ToolTip1.SetToolTip(Me.Button16, resources.GetString("Button16.ToolTip"))
        Me.Button16.UseVisualStyleBackColor = True
        '
        'DatesPanel
        '
        Me.DatesPanel.Controls.Add(Me.AddMonth0)
        Me.DatesPanel.Controls.Add(Me.AddMonth)
        Me.DatesPanel.Controls.Add(Me.Button13)
        Me.DatesPanel.Controls.Add(Me.Button12)
        Me.DatesPanel.Controls.Add(Me.DataText1)
        Me.DatesPanel.Controls.Add(Me.DataText2)
        resources.ApplyResources(Me.DatesPanel, "DatesPanel")
        Me.DatesPanel.Name = "DatesPanel"
        '
        'AddMonth0
        '
        resources.ApplyResources(Me.AddMonth0, "AddMonth0")
        Me.AddMonth0.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddMonth0.Name = "AddMonth0"
        Me.ToolTip1.SetToolTip(Me.AddMonth0, resources.GetString("AddMonth0.ToolTip"))
        Me.AddMonth0.UseVisualStyleBackColor = True
        '
        'AddMonth
        '
        resources.ApplyResources(Me.AddMonth, "AddMonth")
        Me.AddMonth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddMonth.Name = "AddMonth"
        Me.ToolTip1.SetToolTip(Me.AddMonth, resources.GetString("AddMonth.ToolTip"))
        Me.AddMonth.UseVisualStyleBackColor = True
        '
        'Button13
        '
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button13.Image = My.Resources.Resources.refresh_16
        Me.Button13.Name = "Button13"
        Me.ToolTip1.SetToolTip(Me.Button13, resources.GetString("Button13.ToolTip"))
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button12
        '
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button12.Image = My.Resources.Resources.refresh_16
        Me.Button12.Name = "Button12"
        Me.ToolTip1.SetToolTip(Me.Button12, resources.GetString("Button12.ToolTip"))
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'BurstTime
        '
        Me.BurstTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstTime, "BurstTime")
        Me.BurstTime.Name = "BurstTime"
        Me.ToolTip1.SetToolTip(Me.BurstTime, resources.GetString("BurstTime.ToolTip"))
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'BurstProz
        '
        Me.BurstProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.BurstProz, "BurstProz")
        Me.BurstProz.Name = "BurstProz"
        Me.ToolTip1.SetToolTip(Me.BurstProz, resources.GetString("BurstProz.ToolTip"))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'GroupsManagerStart
        '
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'TarifsBOX
        '
        Me.TarifsBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TarifsBOX.DropDownHeight = 550
        Me.TarifsBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TarifsBOX.DropDownWidth = 310
        Me.TarifsBOX.FormattingEnabled = True
        resources.ApplyResources(Me.TarifsBOX, "TarifsBOX")
        Me.TarifsBOX.Name = "TarifsBOX"
        Me.ToolTip1.SetToolTip(Me.TarifsBOX, resources.GetString("TarifsBOX.ToolTip"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PriorityBOX)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'PriorityBOX
        '
        Me.PriorityBOX.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PriorityBOX.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PriorityBOX.FormattingEnabled = True
        Me.PriorityBOX.Items.AddRange(New Object() {resources.GetString("PriorityBOX.Items"), resources.GetString("PriorityBOX.Items1"), resources.GetString("PriorityBOX.Items2"), resources.GetString("PriorityBOX.Items3"), resources.GetString("PriorityBOX.Items4"), resources.GetString("PriorityBOX.Items5"), resources.GetString("PriorityBOX.Items6"), resources.GetString("PriorityBOX.Items7")})
        resources.ApplyResources(Me.PriorityBOX, "PriorityBOX")
        Me.PriorityBOX.Name = "PriorityBOX"
        Me.ToolTip1.SetToolTip(Me.PriorityBOX, resources.GetString("PriorityBOX.ToolTip"))
        '
        'UsrLbl
        '
        resources.ApplyResources(Me.UsrLbl, "UsrLbl")
        Me.UsrLbl.ForeColor = System.Drawing.Color.Green
        Me.UsrLbl.Name = "UsrLbl"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2500
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'TimeCheck
        '
        resources.ApplyResources(Me.TimeCheck, "TimeCheck")
        Me.TimeCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimeCheck.Name = "TimeCheck"
        Me.ToolTip1.SetToolTip(Me.TimeCheck, resources.GetString("TimeCheck.ToolTip"))
        Me.TimeCheck.UseVisualStyleBackColor = True
        '
        'ManyUsersTimeLims
        '
        Me.ManyUsersTimeLims.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ManyUsersTimeLims.Image = My.Resources.Resources.mapset_edit_8245
        resources.ApplyResources(Me.ManyUsersTimeLims, "ManyUsersTimeLims")
        Me.ManyUsersTimeLims.Name = "ManyUsersTimeLims"
        Me.ToolTip1.SetToolTip(Me.ManyUsersTimeLims, resources.GetString("ManyUsersTimeLims.ToolTip"))
        Me.ManyUsersTimeLims.UseVisualStyleBackColor = True
        '
        'ContractPreffix
        '
        Me.ContractPreffix.BackColor = System.Drawing.Color.LightGray
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContractPreffix.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.Name = "ContractPreffix"
        Me.ContractPreffix.ReadOnly = True
        Me.ContractPreffix.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip"))
        '
        'Button19
        '
        Me.Button19.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button19.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.Button19, "Button19")
        Me.Button19.Name = "Button19"
        Me.ToolTip1.SetToolTip(Me.Button19, resources.GetString("Button19.ToolTip"))
        Me.Button19.UseVisualStyleBackColor = True
        '
        'MobTel
        '
        Me.MobTel.AcceptsTab = True
        Me.MobTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.MobTel, "MobTel")
        Me.MobTel.Name = "MobTel"
        Me.ToolTip1.SetToolTip(Me.MobTel, resources.GetString("MobTel.ToolTip"))
        '
        'SMSto
        '
        Me.SMSto.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SMSto.Image = My.Resources.Resources.message_edit
        resources.ApplyResources(Me.SMSto, "SMSto")
        Me.SMSto.Name = "SMSto"
        Me.ToolTip1.SetToolTip(Me.SMSto, resources.GetString("SMSto.ToolTip"))
        Me.SMSto.UseVisualStyleBackColor = True
        '
        'RefContract
        '
        Me.RefContract.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefContract.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.RefContract, "RefContract")
        Me.RefContract.Name = "RefContract"
        Me.ToolTip1.SetToolTip(Me.RefContract, resources.GetString("RefContract.ToolTip"))
        Me.RefContract.UseVisualStyleBackColor = True
        '
        'REK
        '
        Me.REK.BackColor = System.Drawing.Color.White
        Me.REK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.REK.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.REK, "REK")
        Me.REK.Name = "REK"
        Me.ToolTip1.SetToolTip(Me.REK, resources.GetString("REK.ToolTip"))
        '
        'Button20
        '
        Me.Button20.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button20, "Button20")
        Me.Button20.Name = "Button20"
        Me.ToolTip1.SetToolTip(Me.Button20, resources.GetString("Button20.ToolTip"))
        Me.Button20.UseVisualStyleBackColor = True
        '
        'InformText
        '
        Me.InformText.BackColor = System.Drawing.Color.White
        Me.InformText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InformText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.InformText, "InformText")
        Me.InformText.Name = "InformText"
        Me.ToolTip1.SetToolTip(Me.InformText, resources.GetString("InformText.ToolTip"))
        '
        'InformText2
        '
        Me.InformText2.BackColor = System.Drawing.Color.White
        Me.InformText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InformText2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.InformText2, "InformText2")
        Me.InformText2.Name = "InformText2"
        Me.ToolTip1.SetToolTip(Me.InformText2, resources.GetString("InformText2.ToolTip"))
        '
        'Button22
        '
        Me.Button22.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button22.Image = My.Resources.Resources.fff_camera
        resources.ApplyResources(Me.Button22, "Button22")
        Me.Button22.Name = "Button22"
        Me.ToolTip1.SetToolTip(Me.Button22, resources.GetString("Button22.ToolTip"))
        Me.Button22.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button23.Image = My.Resources.Resources.fff_camera
        resources.ApplyResources(Me.Button23, "Button23")
        Me.Button23.Name = "Button23"
        Me.ToolTip1.SetToolTip(Me.Button23, resources.GetString("Button23.ToolTip"))
        Me.Button23.UseVisualStyleBackColor = True
        '
        'FIO
        '
        Me.FIO.BackColor = System.Drawing.Color.White
        Me.FIO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO, "FIO")
        Me.FIO.Name = "FIO"
        Me.ToolTip1.SetToolTip(Me.FIO, resources.GetString("FIO.ToolTip"))
        '
        'FIO1
        '
        Me.FIO1.BackColor = System.Drawing.Color.White
        Me.FIO1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO1.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO1, "FIO1")
        Me.FIO1.Name = "FIO1"
        Me.ToolTip1.SetToolTip(Me.FIO1, resources.GetString("FIO1.ToolTip"))
        '
        'FIO2
        '
        Me.FIO2.BackColor = System.Drawing.Color.White
        Me.FIO2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FIO2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.FIO2, "FIO2")
        Me.FIO2.Name = "FIO2"
        Me.ToolTip1.SetToolTip(Me.FIO2, resources.GetString("FIO2.ToolTip"))
        '
        'Button21
        '
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button21.Image = My.Resources.Resources.calendar_month_left
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.Name = "Button21"
        Me.ToolTip1.SetToolTip(Me.Button21, resources.GetString("Button21.ToolTip"))
        Me.Button21.UseVisualStyleBackColor = True
        '
        'FilesAndObjects
        '
        Me.FilesAndObjects.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FilesAndObjects.Image = My.Resources.Resources.page_attach_3432
        resources.ApplyResources(Me.FilesAndObjects, "FilesAndObjects")
        Me.FilesAndObjects.Name = "FilesAndObjects"
        Me.FilesAndObjects.UseVisualStyleBackColor = True
        '
        'Company
        '
        Me.Company.BackColor = System.Drawing.Color.White
        Me.Company.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Company.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Company, "Company")
        Me.Company.Name = "Company"
        '
        'TimeContext
        '
        Me.TimeContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДобавитьИнтервалToolStripMenuItem, Me.УдалитьИнтервалToolStripMenuItem, Me.ToolStripMenuItem1, Me.ОграниченияСкоростиToolStripMenuItem})
        Me.TimeContext.Name = "TimeContext"
        resources.ApplyResources(Me.TimeContext, "TimeContext")
        '
        'ДобавитьИнтервалToolStripMenuItem
        '
        Me.ДобавитьИнтервалToolStripMenuItem.Image = My.Resources.Resources.edit_add
        Me.ДобавитьИнтервалToolStripMenuItem.Name = "ДобавитьИнтервалToolStripMenuItem"
        resources.ApplyResources(Me.ДобавитьИнтервалToolStripMenuItem, "ДобавитьИнтервалToolStripMenuItem")
        '
        'УдалитьИнтервалToolStripMenuItem
        '
        Me.УдалитьИнтервалToolStripMenuItem.Image = My.Resources.Resources.edit_remove
        Me.УдалитьИнтервалToolStripMenuItem.Name = "УдалитьИнтервалToolStripMenuItem"
        resources.ApplyResources(Me.УдалитьИнтервалToolStripMenuItem, "УдалитьИнтервалToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ОграниченияСкоростиToolStripMenuItem
        '
        resources.ApplyResources(Me.ОграниченияСкоростиToolStripMenuItem, "ОграниченияСкоростиToolStripMenuItem")
        Me.ОграниченияСкоростиToolStripMenuItem.Image = My.Resources.Resources.edit_9
        Me.ОграниченияСкоростиToolStripMenuItem.Name = "ОграниченияСкоростиToolStripMenuItem"
        '
        'TimeList
        '
        Me.TimeList.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.TimeList.BackColor = System.Drawing.Color.White
        Me.TimeList.CausesValidation = False
        Me.TimeList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader4})
        Me.TimeList.ContextMenuStrip = Me.TimeContext
        resources.ApplyResources(Me.TimeList, "TimeList")
        Me.TimeList.ForeColor = System.Drawing.Color.Black
        Me.TimeList.FullRowSelect = True
        Me.TimeList.GridLines = True
        Me.TimeList.HideSelection = False
        Me.TimeList.Name = "TimeList"
        Me.TimeList.ShowGroups = False
        Me.TimeList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.TimeList.UseCompatibleStateImageBehavior = False
        Me.TimeList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'TimeGroup
        '
        Me.TimeGroup.Controls.Add(Me.GroupsTimeLimitsPanel)
        Me.TimeGroup.Controls.Add(Me.ManyUsersTimeLimsPanel)
        Me.TimeGroup.Controls.Add(Me.ToolStrip1)
        Me.TimeGroup.Controls.Add(Me.TimeList)
        resources.ApplyResources(Me.TimeGroup, "TimeGroup")
        Me.TimeGroup.Name = "TimeGroup"
        Me.TimeGroup.TabStop = False
        '
        'GroupsTimeLimitsPanel
        '
        resources.ApplyResources(Me.GroupsTimeLimitsPanel, "GroupsTimeLimitsPanel")
        Me.GroupsTimeLimitsPanel.Controls.Add(Me.Label20)
        Me.GroupsTimeLimitsPanel.Name = "GroupsTimeLimitsPanel"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'ManyUsersTimeLimsPanel
        '
        Me.ManyUsersTimeLimsPanel.Controls.Add(Me.ManyUsersTimeLims)
        resources.ApplyResources(Me.ManyUsersTimeLimsPanel, "ManyUsersTimeLimsPanel")
        Me.ManyUsersTimeLimsPanel.Name = "ManyUsersTimeLimsPanel"
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton2, "ToolStripButton2")
        Me.ToolStripButton2.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.Image = My.Resources.Resources.arrow_up
        Me.Button7.Name = "Button7"
        Me.Button7.TabStop = False
        Me.Button7.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.СоздатьНесколькоПользователейToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'СоздатьНесколькоПользователейToolStripMenuItem
        '
        resources.ApplyResources(Me.СоздатьНесколькоПользователейToolStripMenuItem, "СоздатьНесколькоПользователейToolStripMenuItem")
        Me.СоздатьНесколькоПользователейToolStripMenuItem.Name = "СоздатьНесколькоПользователейToolStripMenuItem"
        '
        'DialInGroupBox
        '
        Me.DialInGroupBox.Controls.Add(Me.DialIn_)
        Me.DialInGroupBox.Controls.Add(Me.Label15)
        Me.DialInGroupBox.Controls.Add(Me.Interfaces)
        Me.DialInGroupBox.Controls.Add(Me.Label16)
        resources.ApplyResources(Me.DialInGroupBox, "DialInGroupBox")
        Me.DialInGroupBox.Name = "DialInGroupBox"
        Me.DialInGroupBox.TabStop = False
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label29.Name = "Label29"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PassportNumber)
        Me.TabPage1.Controls.Add(Me.Label53)
        Me.TabPage1.Controls.Add(Me.PassportSeria)
        Me.TabPage1.Controls.Add(Me.Label52)
        Me.TabPage1.Controls.Add(Me.PassportCode)
        Me.TabPage1.Controls.Add(Me.Label51)
        Me.TabPage1.Controls.Add(Me.Button21)
        Me.TabPage1.Controls.Add(Me.PassportDate)
        Me.TabPage1.Controls.Add(Me.Label50)
        Me.TabPage1.Controls.Add(Me.FIO2)
        Me.TabPage1.Controls.Add(Me.FIO1)
        Me.TabPage1.Controls.Add(Me.Button23)
        Me.TabPage1.Controls.Add(Me.Button22)
        Me.TabPage1.Controls.Add(Me.InformText2)
        Me.TabPage1.Controls.Add(Me.Label48)
        Me.TabPage1.Controls.Add(Me.InformText)
        Me.TabPage1.Controls.Add(Me.Label47)
        Me.TabPage1.Controls.Add(Me.BornIn)
        Me.TabPage1.Controls.Add(Me.Label33)
        Me.TabPage1.Controls.Add(Me.Button20)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.ICQ)
        Me.TabPage1.Controls.Add(Me.BornDate)
        Me.TabPage1.Controls.Add(Me.Prim4Text)
        Me.TabPage1.Controls.Add(Me.Button19)
        Me.TabPage1.Controls.Add(Me.Label46)
        Me.TabPage1.Controls.Add(Me.Prim3Text)
        Me.TabPage1.Controls.Add(Me.Prim2Text)
        Me.TabPage1.Controls.Add(Me.Panel6)
        Me.TabPage1.Controls.Add(Me.ContractPreffix)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.Skype)
        Me.TabPage1.Controls.Add(Me.ADR2)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.MobTel)
        Me.TabPage1.Controls.Add(Me.HomeTel)
        Me.TabPage1.Controls.Add(Me.Label24)
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.ADR)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.SMSto)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.FIO)
        Me.TabPage1.Controls.Add(Me.DOG)
        Me.TabPage1.Controls.Add(Me.RefContract)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.PassportVidan)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.REK)
        Me.TabPage1.Controls.Add(Me.Label34)
        Me.TabPage1.Controls.Add(Me.Label35)
        Me.TabPage1.Controls.Add(Me.Label36)
        Me.TabPage1.Controls.Add(Me.Label37)
        Me.TabPage1.Controls.Add(Me.PrimText)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PassportNumber
        '
        Me.PassportNumber.BackColor = System.Drawing.Color.White
        Me.PassportNumber.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportNumber.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportNumber, "PassportNumber")
        Me.PassportNumber.Name = "PassportNumber"
        '
        'Label53
        '
        resources.ApplyResources(Me.Label53, "Label53")
        Me.Label53.Name = "Label53"
        Me.Label53.UseCompatibleTextRendering = True
        '
        'PassportSeria
        '
        Me.PassportSeria.BackColor = System.Drawing.Color.White
        Me.PassportSeria.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportSeria.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportSeria, "PassportSeria")
        Me.PassportSeria.Name = "PassportSeria"
        '
        'Label52
        '
        resources.ApplyResources(Me.Label52, "Label52")
        Me.Label52.Name = "Label52"
        Me.Label52.UseCompatibleTextRendering = True
        '
        'PassportCode
        '
        Me.PassportCode.BackColor = System.Drawing.Color.White
        Me.PassportCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportCode.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportCode, "PassportCode")
        Me.PassportCode.Name = "PassportCode"
        '
        'Label51
        '
        resources.ApplyResources(Me.Label51, "Label51")
        Me.Label51.Name = "Label51"
        Me.Label51.UseCompatibleTextRendering = True
        '
        'PassportDate
        '
        Me.PassportDate.BackColor = System.Drawing.Color.White
        Me.PassportDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportDate.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportDate, "PassportDate")
        Me.PassportDate.Name = "PassportDate"
        '
        'Label50
        '
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Name = "Label50"
        Me.Label50.UseCompatibleTextRendering = True
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        Me.Label48.UseCompatibleTextRendering = True
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        Me.Label47.UseCompatibleTextRendering = True
        '
        'BornIn
        '
        Me.BornIn.BackColor = System.Drawing.Color.White
        Me.BornIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BornIn.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BornIn, "BornIn")
        Me.BornIn.Name = "BornIn"
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        Me.Label33.UseCompatibleTextRendering = True
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        Me.Label30.UseCompatibleTextRendering = True
        '
        'ICQ
        '
        Me.ICQ.BackColor = System.Drawing.Color.White
        Me.ICQ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ICQ.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ICQ, "ICQ")
        Me.ICQ.Name = "ICQ"
        '
        'BornDate
        '
        Me.BornDate.BackColor = System.Drawing.Color.White
        Me.BornDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BornDate.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BornDate, "BornDate")
        Me.BornDate.Name = "BornDate"
        '
        'Prim4Text
        '
        Me.Prim4Text.BackColor = System.Drawing.Color.White
        Me.Prim4Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim4Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim4Text, "Prim4Text")
        Me.Prim4Text.Name = "Prim4Text"
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        Me.Label46.UseCompatibleTextRendering = True
        '
        'Prim3Text
        '
        Me.Prim3Text.BackColor = System.Drawing.Color.White
        Me.Prim3Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim3Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim3Text, "Prim3Text")
        Me.Prim3Text.Name = "Prim3Text"
        '
        'Prim2Text
        '
        Me.Prim2Text.BackColor = System.Drawing.Color.White
        Me.Prim2Text.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Prim2Text.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Prim2Text, "Prim2Text")
        Me.Prim2Text.Name = "Prim2Text"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.Label22.UseCompatibleTextRendering = True
        '
        'Skype
        '
        Me.Skype.BackColor = System.Drawing.Color.White
        Me.Skype.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Skype.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Skype, "Skype")
        Me.Skype.Name = "Skype"
        '
        'ADR2
        '
        Me.ADR2.BackColor = System.Drawing.Color.White
        Me.ADR2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ADR2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ADR2, "ADR2")
        Me.ADR2.Name = "ADR2"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        '
        'HomeTel
        '
        Me.HomeTel.AcceptsTab = True
        Me.HomeTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.HomeTel, "HomeTel")
        Me.HomeTel.Name = "HomeTel"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        Me.Label24.UseCompatibleTextRendering = True
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'ADR
        '
        Me.ADR.BackColor = System.Drawing.Color.White
        Me.ADR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ADR.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ADR, "ADR")
        Me.ADR.Name = "ADR"
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        Me.Label26.UseCompatibleTextRendering = True
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        Me.Label27.UseCompatibleTextRendering = True
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.Label28.UseCompatibleTextRendering = True
        '
        'DOG
        '
        Me.DOG.BackColor = System.Drawing.Color.White
        Me.DOG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DOG.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.DOG, "DOG")
        Me.DOG.Name = "DOG"
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        Me.Label31.UseCompatibleTextRendering = True
        '
        'PassportVidan
        '
        Me.PassportVidan.BackColor = System.Drawing.Color.White
        Me.PassportVidan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PassportVidan.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PassportVidan, "PassportVidan")
        Me.PassportVidan.Name = "PassportVidan"
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        Me.Label32.UseCompatibleTextRendering = True
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        Me.Label34.UseCompatibleTextRendering = True
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        Me.Label35.UseCompatibleTextRendering = True
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        Me.Label36.UseCompatibleTextRendering = True
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        Me.Label37.UseCompatibleTextRendering = True
        '
        'PrimText
        '
        Me.PrimText.BackColor = System.Drawing.Color.White
        Me.PrimText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PrimText.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PrimText, "PrimText")
        Me.PrimText.Name = "PrimText"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Company)
        Me.TabPage2.Controls.Add(Me.Label49)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.Label45)
        Me.TabPage2.Controls.Add(Me.Principal)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        Me.Label49.UseCompatibleTextRendering = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.INN)
        Me.GroupBox1.Controls.Add(Me.Label38)
        Me.GroupBox1.Controls.Add(Me.RS)
        Me.GroupBox1.Controls.Add(Me.Label39)
        Me.GroupBox1.Controls.Add(Me.Label40)
        Me.GroupBox1.Controls.Add(Me.Bank)
        Me.GroupBox1.Controls.Add(Me.Label41)
        Me.GroupBox1.Controls.Add(Me.Label42)
        Me.GroupBox1.Controls.Add(Me.KPP)
        Me.GroupBox1.Controls.Add(Me.OGRN)
        Me.GroupBox1.Controls.Add(Me.BIK)
        Me.GroupBox1.Controls.Add(Me.Label43)
        Me.GroupBox1.Controls.Add(Me.KS)
        Me.GroupBox1.Controls.Add(Me.Label44)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'INN
        '
        Me.INN.BackColor = System.Drawing.Color.White
        Me.INN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.INN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.INN, "INN")
        Me.INN.Name = "INN"
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        Me.Label38.UseCompatibleTextRendering = True
        '
        'RS
        '
        Me.RS.BackColor = System.Drawing.Color.White
        Me.RS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RS.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.RS, "RS")
        Me.RS.Name = "RS"
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        Me.Label39.UseCompatibleTextRendering = True
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        Me.Label40.UseCompatibleTextRendering = True
        '
        'Bank
        '
        Me.Bank.BackColor = System.Drawing.Color.White
        Me.Bank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Bank.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Bank, "Bank")
        Me.Bank.Name = "Bank"
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.Label41.UseCompatibleTextRendering = True
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        Me.Label42.UseCompatibleTextRendering = True
        '
        'KPP
        '
        Me.KPP.BackColor = System.Drawing.Color.White
        Me.KPP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KPP.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.KPP, "KPP")
        Me.KPP.Name = "KPP"
        '
        'OGRN
        '
        Me.OGRN.BackColor = System.Drawing.Color.White
        Me.OGRN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OGRN.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.OGRN, "OGRN")
        Me.OGRN.Name = "OGRN"
        '
        'BIK
        '
        Me.BIK.BackColor = System.Drawing.Color.White
        Me.BIK.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BIK.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.BIK, "BIK")
        Me.BIK.Name = "BIK"
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        Me.Label43.UseCompatibleTextRendering = True
        '
        'KS
        '
        Me.KS.BackColor = System.Drawing.Color.White
        Me.KS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KS.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.KS, "KS")
        Me.KS.Name = "KS"
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        Me.Label44.UseCompatibleTextRendering = True
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        Me.Label45.UseCompatibleTextRendering = True
        '
        'Principal
        '
        Me.Principal.BackColor = System.Drawing.Color.White
        Me.Principal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Principal.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.Principal, "Principal")
        Me.Principal.Name = "Principal"
        '
        'PersonalGroup
        '
        Me.PersonalGroup.Controls.Add(Me.FilesAndObjects)
        Me.PersonalGroup.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.PersonalGroup, "PersonalGroup")
        Me.PersonalGroup.Name = "PersonalGroup"
        Me.PersonalGroup.TabStop = False
        '
        'PersonalCheck
        '
        resources.ApplyResources(Me.PersonalCheck, "PersonalCheck")
        Me.PersonalCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersonalCheck.Name = "PersonalCheck"
        Me.PersonalCheck.UseVisualStyleBackColor = True
        '
        'AddUsr
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.PersonalCheck)
        Me.Controls.Add(Me.PersonalGroup)
        Me.Controls.Add(Me.UserFrame)
        Me.Controls.Add(Me.DialInGroupBox)
        Me.Controls.Add(Me.TimeCheck)
        Me.Controls.Add(Me.PersButton)
        Me.Controls.Add(Me.TimeGroup)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.OnOff)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.UsrLbl)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddUsr"
        Me.IP_CommentContext.ResumeLayout(False)
        Me.UserFrame.ResumeLayout(False)
        Me.UserFrame.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ManyUsersLimsPanel.ResumeLayout(False)
        Me.LimitsPanel.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ManyUsersDatesPanel.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.LimitsPanel3.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.LimitsPanel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.DatesPanel.ResumeLayout(False)
        Me.DatesPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.TimeContext.ResumeLayout(False)
        Me.TimeGroup.ResumeLayout(False)
        Me.GroupsTimeLimitsPanel.ResumeLayout(False)
        Me.ManyUsersTimeLimsPanel.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.DialInGroupBox.ResumeLayout(False)
        Me.DialInGroupBox.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PersonalGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
