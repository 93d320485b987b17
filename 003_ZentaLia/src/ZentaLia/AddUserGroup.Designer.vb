Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddUserGroup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddUserGroup))
        Me.Label49 = New System.Windows.Forms.Label()
        Me.PoolCombo2 = New System.Windows.Forms.ComboBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.PoolCombo = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.DefInterface = New System.Windows.Forms.ComboBox()
        Me.CButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AddOnlyOnCreate = New System.Windows.Forms.CheckBox()
        Me.ContractPreffix = New System.Windows.Forms.TextBox()
        Me.PersButton = New System.Windows.Forms.Button()
        Me.NoWriteGetwayCheck = New System.Windows.Forms.CheckBox()
        Me.InputTrafWithOutput = New System.Windows.Forms.CheckBox()
        Me.ChangePortStatus = New System.Windows.Forms.CheckBox()
        Me.DHCP_Servers = New System.Windows.Forms.ComboBox()
        Me.GetUsersFirstMAC = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.AbsoluteSpeed = New System.Windows.Forms.CheckBox()
        Me.TotalSpeed = New System.Windows.Forms.CheckBox()
        Me.TotalSpeedProz = New System.Windows.Forms.TextBox()
        Me.AbsoluteSpeedProz = New System.Windows.Forms.TextBox()
        Me.LinkedLiqpay = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GroupsManagerStart = New System.Windows.Forms.Button()
        Me.OutInterface2 = New System.Windows.Forms.ComboBox()
        Me.InfineteAdrList = New System.Windows.Forms.CheckBox()
        Me.Information = New System.Windows.Forms.TextBox()
        Me.LinkedYandex = New System.Windows.Forms.ComboBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.UserManagerCustomer = New System.Windows.Forms.ComboBox()
        Me.SQkind = New System.Windows.Forms.ComboBox()
        Me.PersonalWebAuth = New System.Windows.Forms.CheckBox()
        Me.PPPprofile = New System.Windows.Forms.ComboBox()
        Me.PPPprofile2 = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.AutoAddPanel = New System.Windows.Forms.Panel()
        Me.DownPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.IPsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.IPContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoAdd = New System.Windows.Forms.CheckBox()
        Me.BlockWithoutAgent = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UseEmail = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SyncToUserManager = New System.Windows.Forms.CheckBox()
        Me.UseClientID = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TotalQueueType = New System.Windows.Forms.ComboBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.WriteToACL = New System.Windows.Forms.CheckBox()
        Me.UseInterfaceSpeedLimit = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TelnetBox = New System.Windows.Forms.GroupBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.OffCommands = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.OnCommands = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.TelnetConnectionsList = New System.Windows.Forms.ComboBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.UseTelnet = New System.Windows.Forms.CheckBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.AbsoluteSpeedType = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ScriptBox = New System.Windows.Forms.GroupBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.ScriptsList2 = New System.Windows.Forms.ComboBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.AddScript2 = New System.Windows.Forms.Button()
        Me.ScriptsList1 = New System.Windows.Forms.ComboBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.UseScript = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox2.SuspendLayout()
        Me.AutoAddPanel.SuspendLayout()
        Me.DownPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.IPContext.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TelnetBox.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.ScriptBox.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        Me.ToolTip1.SetToolTip(Me.Label49, resources.GetString("Label49.ToolTip"))
        '
        'PoolCombo2
        '
        resources.ApplyResources(Me.PoolCombo2, "PoolCombo2")
        Me.PoolCombo2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo2.FormattingEnabled = True
        Me.PoolCombo2.Name = "PoolCombo2"
        Me.ToolTip1.SetToolTip(Me.PoolCombo2, resources.GetString("PoolCombo2.ToolTip"))
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.ToolTip1.SetToolTip(Me.Label41, resources.GetString("Label41.ToolTip"))
        '
        'PoolCombo
        '
        resources.ApplyResources(Me.PoolCombo, "PoolCombo")
        Me.PoolCombo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PoolCombo.FormattingEnabled = True
        Me.PoolCombo.Name = "PoolCombo"
        Me.ToolTip1.SetToolTip(Me.PoolCombo, resources.GetString("PoolCombo.ToolTip"))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.ToolTip1.SetToolTip(Me.Label15, resources.GetString("Label15.ToolTip"))
        '
        'DefInterface
        '
        resources.ApplyResources(Me.DefInterface, "DefInterface")
        Me.DefInterface.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefInterface.FormattingEnabled = True
        Me.DefInterface.Name = "DefInterface"
        Me.ToolTip1.SetToolTip(Me.DefInterface, resources.GetString("DefInterface.ToolTip"))
        '
        'CButton
        '
        resources.ApplyResources(Me.CButton, "CButton")
        Me.CButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CButton.Name = "CButton"
        Me.ToolTip1.SetToolTip(Me.CButton, resources.GetString("CButton.ToolTip"))
        Me.CButton.UseVisualStyleBackColor = True
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKButton.Name = "OKButton"
        Me.ToolTip1.SetToolTip(Me.OKButton, resources.GetString("OKButton.ToolTip"))
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.ToolTip1.SetToolTip(Me.Label1, resources.GetString("Label1.ToolTip"))
        '
        'NameText
        '
        resources.ApplyResources(Me.NameText, "NameText")
        Me.NameText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NameText.Name = "NameText"
        Me.ToolTip1.SetToolTip(Me.NameText, resources.GetString("NameText.ToolTip"))
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'AddOnlyOnCreate
        '
        resources.ApplyResources(Me.AddOnlyOnCreate, "AddOnlyOnCreate")
        Me.AddOnlyOnCreate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddOnlyOnCreate.Name = "AddOnlyOnCreate"
        Me.ToolTip1.SetToolTip(Me.AddOnlyOnCreate, resources.GetString("AddOnlyOnCreate.ToolTip"))
        Me.AddOnlyOnCreate.UseVisualStyleBackColor = True
        '
        'ContractPreffix
        '
        resources.ApplyResources(Me.ContractPreffix, "ContractPreffix")
        Me.ContractPreffix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContractPreffix.Name = "ContractPreffix"
        Me.ToolTip1.SetToolTip(Me.ContractPreffix, resources.GetString("ContractPreffix.ToolTip"))
        '
        'PersButton
        '
        resources.ApplyResources(Me.PersButton, "PersButton")
        Me.PersButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersButton.Name = "PersButton"
        Me.ToolTip1.SetToolTip(Me.PersButton, resources.GetString("PersButton.ToolTip"))
        Me.PersButton.UseVisualStyleBackColor = True
        '
        'NoWriteGetwayCheck
        '
        resources.ApplyResources(Me.NoWriteGetwayCheck, "NoWriteGetwayCheck")
        Me.NoWriteGetwayCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoWriteGetwayCheck.Name = "NoWriteGetwayCheck"
        Me.ToolTip1.SetToolTip(Me.NoWriteGetwayCheck, resources.GetString("NoWriteGetwayCheck.ToolTip"))
        Me.NoWriteGetwayCheck.UseVisualStyleBackColor = True
        '
        'InputTrafWithOutput
        '
        resources.ApplyResources(Me.InputTrafWithOutput, "InputTrafWithOutput")
        Me.InputTrafWithOutput.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InputTrafWithOutput.Name = "InputTrafWithOutput"
        Me.ToolTip1.SetToolTip(Me.InputTrafWithOutput, resources.GetString("InputTrafWithOutput.ToolTip"))
        Me.InputTrafWithOutput.UseVisualStyleBackColor = True
        '
        'ChangePortStatus
        '
        resources.ApplyResources(Me.ChangePortStatus, "ChangePortStatus")
        Me.ChangePortStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChangePortStatus.Name = "ChangePortStatus"
        Me.ToolTip1.SetToolTip(Me.ChangePortStatus, resources.GetString("ChangePortStatus.ToolTip"))
        Me.ChangePortStatus.UseVisualStyleBackColor = True
        '
        'DHCP_Servers
        '
        resources.ApplyResources(Me.DHCP_Servers, "DHCP_Servers")
        Me.DHCP_Servers.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DHCP_Servers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DHCP_Servers.FormattingEnabled = True
        Me.DHCP_Servers.Name = "DHCP_Servers"
        Me.ToolTip1.SetToolTip(Me.DHCP_Servers, resources.GetString("DHCP_Servers.ToolTip"))
        '
        'GetUsersFirstMAC
        '
        resources.ApplyResources(Me.GetUsersFirstMAC, "GetUsersFirstMAC")
        Me.GetUsersFirstMAC.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GetUsersFirstMAC.Name = "GetUsersFirstMAC"
        Me.ToolTip1.SetToolTip(Me.GetUsersFirstMAC, resources.GetString("GetUsersFirstMAC.ToolTip"))
        Me.GetUsersFirstMAC.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'AbsoluteSpeed
        '
        resources.ApplyResources(Me.AbsoluteSpeed, "AbsoluteSpeed")
        Me.AbsoluteSpeed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AbsoluteSpeed.Name = "AbsoluteSpeed"
        Me.ToolTip1.SetToolTip(Me.AbsoluteSpeed, resources.GetString("AbsoluteSpeed.ToolTip"))
        Me.AbsoluteSpeed.UseVisualStyleBackColor = True
        '
        'TotalSpeed
        '
        resources.ApplyResources(Me.TotalSpeed, "TotalSpeed")
        Me.TotalSpeed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TotalSpeed.Name = "TotalSpeed"
        Me.ToolTip1.SetToolTip(Me.TotalSpeed, resources.GetString("TotalSpeed.ToolTip"))
        Me.TotalSpeed.UseVisualStyleBackColor = True
        '
        'TotalSpeedProz
        '
        resources.ApplyResources(Me.TotalSpeedProz, "TotalSpeedProz")
        Me.TotalSpeedProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TotalSpeedProz.Name = "TotalSpeedProz"
        Me.ToolTip1.SetToolTip(Me.TotalSpeedProz, resources.GetString("TotalSpeedProz.ToolTip"))
        '
        'AbsoluteSpeedProz
        '
        resources.ApplyResources(Me.AbsoluteSpeedProz, "AbsoluteSpeedProz")
        Me.AbsoluteSpeedProz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AbsoluteSpeedProz.Name = "AbsoluteSpeedProz"
        Me.ToolTip1.SetToolTip(Me.AbsoluteSpeedProz, resources.GetString("AbsoluteSpeedProz.ToolTip"))
        '
        'LinkedLiqpay
        '
        resources.ApplyResources(Me.LinkedLiqpay, "LinkedLiqpay")
        Me.LinkedLiqpay.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedLiqpay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LinkedLiqpay.FormattingEnabled = True
        Me.LinkedLiqpay.Name = "LinkedLiqpay"
        Me.ToolTip1.SetToolTip(Me.LinkedLiqpay, resources.GetString("LinkedLiqpay.ToolTip"))
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.Image = My.Resources.Resources.people_6109_small
        Me.Button3.Name = "Button3"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GroupsManagerStart
        '
        resources.ApplyResources(Me.GroupsManagerStart, "GroupsManagerStart")
        Me.GroupsManagerStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GroupsManagerStart.Name = "GroupsManagerStart"
        Me.ToolTip1.SetToolTip(Me.GroupsManagerStart, resources.GetString("GroupsManagerStart.ToolTip"))
        Me.GroupsManagerStart.UseVisualStyleBackColor = True
        '
        'OutInterface2
        '
        resources.ApplyResources(Me.OutInterface2, "OutInterface2")
        Me.OutInterface2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OutInterface2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.OutInterface2.FormattingEnabled = True
        Me.OutInterface2.Name = "OutInterface2"
        Me.ToolTip1.SetToolTip(Me.OutInterface2, resources.GetString("OutInterface2.ToolTip"))
        '
        'InfineteAdrList
        '
        resources.ApplyResources(Me.InfineteAdrList, "InfineteAdrList")
        Me.InfineteAdrList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.InfineteAdrList.Name = "InfineteAdrList"
        Me.ToolTip1.SetToolTip(Me.InfineteAdrList, resources.GetString("InfineteAdrList.ToolTip"))
        Me.InfineteAdrList.UseVisualStyleBackColor = True
        '
        'Information
        '
        Me.Information.AcceptsTab = True
        resources.ApplyResources(Me.Information, "Information")
        Me.Information.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Information.Name = "Information"
        Me.ToolTip1.SetToolTip(Me.Information, resources.GetString("Information.ToolTip"))
        '
        'LinkedYandex
        '
        resources.ApplyResources(Me.LinkedYandex, "LinkedYandex")
        Me.LinkedYandex.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkedYandex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LinkedYandex.FormattingEnabled = True
        Me.LinkedYandex.Name = "LinkedYandex"
        Me.ToolTip1.SetToolTip(Me.LinkedYandex, resources.GetString("LinkedYandex.ToolTip"))
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.Name = "Button4"
        Me.ToolTip1.SetToolTip(Me.Button4, resources.GetString("Button4.ToolTip"))
        Me.Button4.UseVisualStyleBackColor = True
        '
        'UserManagerCustomer
        '
        resources.ApplyResources(Me.UserManagerCustomer, "UserManagerCustomer")
        Me.UserManagerCustomer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserManagerCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UserManagerCustomer.FormattingEnabled = True
        Me.UserManagerCustomer.Name = "UserManagerCustomer"
        Me.ToolTip1.SetToolTip(Me.UserManagerCustomer, resources.GetString("UserManagerCustomer.ToolTip"))
        '
        'SQkind
        '
        resources.ApplyResources(Me.SQkind, "SQkind")
        Me.SQkind.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SQkind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SQkind.FormattingEnabled = True
        Me.SQkind.Items.AddRange(New Object() {resources.GetString("SQkind.Items"), resources.GetString("SQkind.Items1"), resources.GetString("SQkind.Items2"), resources.GetString("SQkind.Items3")})
        Me.SQkind.Name = "SQkind"
        Me.ToolTip1.SetToolTip(Me.SQkind, resources.GetString("SQkind.ToolTip"))
        '
        'PersonalWebAuth
        '
        resources.ApplyResources(Me.PersonalWebAuth, "PersonalWebAuth")
        Me.PersonalWebAuth.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PersonalWebAuth.Name = "PersonalWebAuth"
        Me.ToolTip1.SetToolTip(Me.PersonalWebAuth, resources.GetString("PersonalWebAuth.ToolTip"))
        Me.PersonalWebAuth.UseVisualStyleBackColor = True
        '
        'PPPprofile
        '
        resources.ApplyResources(Me.PPPprofile, "PPPprofile")
        Me.PPPprofile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile.FormattingEnabled = True
        Me.PPPprofile.Name = "PPPprofile"
        Me.ToolTip1.SetToolTip(Me.PPPprofile, resources.GetString("PPPprofile.ToolTip"))
        '
        'PPPprofile2
        '
        resources.ApplyResources(Me.PPPprofile2, "PPPprofile2")
        Me.PPPprofile2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PPPprofile2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PPPprofile2.FormattingEnabled = True
        Me.PPPprofile2.Name = "PPPprofile2"
        Me.ToolTip1.SetToolTip(Me.PPPprofile2, resources.GetString("PPPprofile2.ToolTip"))
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.AutoAddPanel)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox2, resources.GetString("GroupBox2.ToolTip"))
        '
        'AutoAddPanel
        '
        resources.ApplyResources(Me.AutoAddPanel, "AutoAddPanel")
        Me.AutoAddPanel.Controls.Add(Me.DownPanel)
        Me.AutoAddPanel.Controls.Add(Me.ToolStrip2)
        Me.AutoAddPanel.Controls.Add(Me.IPsList)
        Me.AutoAddPanel.Controls.Add(Me.AddOnlyOnCreate)
        Me.AutoAddPanel.Name = "AutoAddPanel"
        Me.ToolTip1.SetToolTip(Me.AutoAddPanel, resources.GetString("AutoAddPanel.ToolTip"))
        '
        'DownPanel
        '
        resources.ApplyResources(Me.DownPanel, "DownPanel")
        Me.DownPanel.BackColor = System.Drawing.Color.White
        Me.DownPanel.Controls.Add(Me.PictureBox1)
        Me.DownPanel.Controls.Add(Me.Label28)
        Me.DownPanel.Name = "DownPanel"
        Me.ToolTip1.SetToolTip(Me.DownPanel, resources.GetString("DownPanel.ToolTip"))
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Image = My.Resources.Resources.information
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox1, resources.GetString("PictureBox1.ToolTip"))
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.ToolTip1.SetToolTip(Me.Label28, resources.GetString("Label28.ToolTip"))
        '
        'ToolStrip2
        '
        resources.ApplyResources(Me.ToolStrip2, "ToolStrip2")
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripButton5, Me.ToolStripButton6})
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolTip1.SetToolTip(Me.ToolStrip2, resources.GetString("ToolStrip2.ToolTip"))
        '
        'ToolStripButton4
        '
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.edit_add
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'ToolStripButton5
        '
        resources.ApplyResources(Me.ToolStripButton5, "ToolStripButton5")
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = My.Resources.Resources.edit_9
        Me.ToolStripButton5.Name = "ToolStripButton5"
        '
        'ToolStripButton6
        '
        resources.ApplyResources(Me.ToolStripButton6, "ToolStripButton6")
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton6.Name = "ToolStripButton6"
        '
        'IPsList
        '
        resources.ApplyResources(Me.IPsList, "IPsList")
        Me.IPsList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.IPsList.AutoArrange = False
        Me.IPsList.CausesValidation = False
        Me.IPsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.IPsList.ContextMenuStrip = Me.IPContext
        Me.IPsList.FullRowSelect = True
        Me.IPsList.GridLines = True
        Me.IPsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.IPsList.HideSelection = False
        Me.IPsList.Name = "IPsList"
        Me.IPsList.ShowGroups = False
        Me.IPsList.ShowItemToolTips = True
        Me.ToolTip1.SetToolTip(Me.IPsList, resources.GetString("IPsList.ToolTip"))
        Me.IPsList.UseCompatibleStateImageBehavior = False
        Me.IPsList.View = System.Windows.Forms.View.Details
        Me.IPsList.VirtualMode = True
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'IPContext
        '
        resources.ApplyResources(Me.IPContext, "IPContext")
        Me.IPContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripSeparator3, Me.ToolStripMenuItem11})
        Me.IPContext.Name = "CardsContext"
        Me.ToolTip1.SetToolTip(Me.IPContext, resources.GetString("IPContext.ToolTip"))
        '
        'ToolStripMenuItem9
        '
        resources.ApplyResources(Me.ToolStripMenuItem9, "ToolStripMenuItem9")
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'ToolStripMenuItem10
        '
        resources.ApplyResources(Me.ToolStripMenuItem10, "ToolStripMenuItem10")
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'ToolStripSeparator3
        '
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ToolStripMenuItem11
        '
        resources.ApplyResources(Me.ToolStripMenuItem11, "ToolStripMenuItem11")
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        '
        'AutoAdd
        '
        resources.ApplyResources(Me.AutoAdd, "AutoAdd")
        Me.AutoAdd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AutoAdd.Name = "AutoAdd"
        Me.ToolTip1.SetToolTip(Me.AutoAdd, resources.GetString("AutoAdd.ToolTip"))
        Me.AutoAdd.UseVisualStyleBackColor = True
        '
        'BlockWithoutAgent
        '
        resources.ApplyResources(Me.BlockWithoutAgent, "BlockWithoutAgent")
        Me.BlockWithoutAgent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BlockWithoutAgent.Name = "BlockWithoutAgent"
        Me.ToolTip1.SetToolTip(Me.BlockWithoutAgent, resources.GetString("BlockWithoutAgent.ToolTip"))
        Me.BlockWithoutAgent.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.BlockWithoutAgent)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'GroupBox3
        '
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Controls.Add(Me.PersButton)
        Me.GroupBox3.Controls.Add(Me.PoolCombo)
        Me.GroupBox3.Controls.Add(Me.Label41)
        Me.GroupBox3.Controls.Add(Me.PoolCombo2)
        Me.GroupBox3.Controls.Add(Me.Label49)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox3, resources.GetString("GroupBox3.ToolTip"))
        '
        'GroupBox4
        '
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Controls.Add(Me.InfineteAdrList)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.OutInterface2)
        Me.GroupBox4.Controls.Add(Me.DefInterface)
        Me.GroupBox4.Controls.Add(Me.Label15)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox4, resources.GetString("GroupBox4.ToolTip"))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.ToolTip1.SetToolTip(Me.Label2, resources.GetString("Label2.ToolTip"))
        '
        'UseEmail
        '
        resources.ApplyResources(Me.UseEmail, "UseEmail")
        Me.UseEmail.Checked = True
        Me.UseEmail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UseEmail.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseEmail.Name = "UseEmail"
        Me.ToolTip1.SetToolTip(Me.UseEmail, resources.GetString("UseEmail.ToolTip"))
        Me.UseEmail.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Controls.Add(Me.ContractPreffix)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox7, resources.GetString("GroupBox7.ToolTip"))
        '
        'GroupBox8
        '
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Controls.Add(Me.Label5)
        Me.GroupBox8.Controls.Add(Me.PPPprofile2)
        Me.GroupBox8.Controls.Add(Me.Label3)
        Me.GroupBox8.Controls.Add(Me.PPPprofile)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox8, resources.GetString("GroupBox8.ToolTip"))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'GroupBox9
        '
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.Controls.Add(Me.UserManagerCustomer)
        Me.GroupBox9.Controls.Add(Me.Label11)
        Me.GroupBox9.Controls.Add(Me.SyncToUserManager)
        Me.GroupBox9.Controls.Add(Me.UseClientID)
        Me.GroupBox9.Controls.Add(Me.Label10)
        Me.GroupBox9.Controls.Add(Me.TotalQueueType)
        Me.GroupBox9.Controls.Add(Me.GroupBox6)
        Me.GroupBox9.Controls.Add(Me.Label76)
        Me.GroupBox9.Controls.Add(Me.Information)
        Me.GroupBox9.Controls.Add(Me.WriteToACL)
        Me.GroupBox9.Controls.Add(Me.UseInterfaceSpeedLimit)
        Me.GroupBox9.Controls.Add(Me.Label9)
        Me.GroupBox9.Controls.Add(Me.SQkind)
        Me.GroupBox9.Controls.Add(Me.PersonalWebAuth)
        Me.GroupBox9.Controls.Add(Me.GetUsersFirstMAC)
        Me.GroupBox9.Controls.Add(Me.Label6)
        Me.GroupBox9.Controls.Add(Me.DHCP_Servers)
        Me.GroupBox9.Controls.Add(Me.ChangePortStatus)
        Me.GroupBox9.Controls.Add(Me.NoWriteGetwayCheck)
        Me.GroupBox9.Controls.Add(Me.InputTrafWithOutput)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox9, resources.GetString("GroupBox9.ToolTip"))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.ToolTip1.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        'SyncToUserManager
        '
        resources.ApplyResources(Me.SyncToUserManager, "SyncToUserManager")
        Me.SyncToUserManager.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SyncToUserManager.Name = "SyncToUserManager"
        Me.ToolTip1.SetToolTip(Me.SyncToUserManager, resources.GetString("SyncToUserManager.ToolTip"))
        Me.SyncToUserManager.UseVisualStyleBackColor = True
        '
        'UseClientID
        '
        resources.ApplyResources(Me.UseClientID, "UseClientID")
        Me.UseClientID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseClientID.Name = "UseClientID"
        Me.ToolTip1.SetToolTip(Me.UseClientID, resources.GetString("UseClientID.ToolTip"))
        Me.UseClientID.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.ToolTip1.SetToolTip(Me.Label10, resources.GetString("Label10.ToolTip"))
        '
        'TotalQueueType
        '
        resources.ApplyResources(Me.TotalQueueType, "TotalQueueType")
        Me.TotalQueueType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TotalQueueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TotalQueueType.FormattingEnabled = True
        Me.TotalQueueType.Items.AddRange(New Object() {resources.GetString("TotalQueueType.Items"), resources.GetString("TotalQueueType.Items1"), resources.GetString("TotalQueueType.Items2"), resources.GetString("TotalQueueType.Items3"), resources.GetString("TotalQueueType.Items4"), resources.GetString("TotalQueueType.Items5"), resources.GetString("TotalQueueType.Items6")})
        Me.TotalQueueType.Name = "TotalQueueType"
        Me.ToolTip1.SetToolTip(Me.TotalQueueType, resources.GetString("TotalQueueType.ToolTip"))
        '
        'GroupBox6
        '
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Controls.Add(Me.Button4)
        Me.GroupBox6.Controls.Add(Me.LinkedYandex)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.GroupsManagerStart)
        Me.GroupBox6.Controls.Add(Me.LinkedLiqpay)
        Me.GroupBox6.Controls.Add(Me.Label8)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox6, resources.GetString("GroupBox6.ToolTip"))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ToolTip1.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Label76
        '
        resources.ApplyResources(Me.Label76, "Label76")
        Me.Label76.Name = "Label76"
        Me.ToolTip1.SetToolTip(Me.Label76, resources.GetString("Label76.ToolTip"))
        '
        'WriteToACL
        '
        resources.ApplyResources(Me.WriteToACL, "WriteToACL")
        Me.WriteToACL.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WriteToACL.Name = "WriteToACL"
        Me.ToolTip1.SetToolTip(Me.WriteToACL, resources.GetString("WriteToACL.ToolTip"))
        Me.WriteToACL.UseVisualStyleBackColor = True
        '
        'UseInterfaceSpeedLimit
        '
        resources.ApplyResources(Me.UseInterfaceSpeedLimit, "UseInterfaceSpeedLimit")
        Me.UseInterfaceSpeedLimit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseInterfaceSpeedLimit.Name = "UseInterfaceSpeedLimit"
        Me.ToolTip1.SetToolTip(Me.UseInterfaceSpeedLimit, resources.GetString("UseInterfaceSpeedLimit.ToolTip"))
        Me.UseInterfaceSpeedLimit.UseVisualStyleBackColor = True
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.ToolTip1.SetToolTip(Me.Label9, resources.GetString("Label9.ToolTip"))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'TelnetBox
        '
        resources.ApplyResources(Me.TelnetBox, "TelnetBox")
        Me.TelnetBox.Controls.Add(Me.Label37)
        Me.TelnetBox.Controls.Add(Me.OffCommands)
        Me.TelnetBox.Controls.Add(Me.Label43)
        Me.TelnetBox.Controls.Add(Me.OnCommands)
        Me.TelnetBox.Controls.Add(Me.Label55)
        Me.TelnetBox.Controls.Add(Me.Button1)
        Me.TelnetBox.Controls.Add(Me.TelnetConnectionsList)
        Me.TelnetBox.Controls.Add(Me.Label56)
        Me.TelnetBox.Controls.Add(Me.Label57)
        Me.TelnetBox.Name = "TelnetBox"
        Me.TelnetBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.TelnetBox, resources.GetString("TelnetBox.ToolTip"))
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label37.ForeColor = System.Drawing.Color.Blue
        Me.Label37.Name = "Label37"
        Me.ToolTip1.SetToolTip(Me.Label37, resources.GetString("Label37.ToolTip"))
        '
        'OffCommands
        '
        resources.ApplyResources(Me.OffCommands, "OffCommands")
        Me.OffCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OffCommands.Name = "OffCommands"
        Me.ToolTip1.SetToolTip(Me.OffCommands, resources.GetString("OffCommands.ToolTip"))
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        Me.ToolTip1.SetToolTip(Me.Label43, resources.GetString("Label43.ToolTip"))
        '
        'OnCommands
        '
        resources.ApplyResources(Me.OnCommands, "OnCommands")
        Me.OnCommands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OnCommands.Name = "OnCommands"
        Me.ToolTip1.SetToolTip(Me.OnCommands, resources.GetString("OnCommands.ToolTip"))
        '
        'Label55
        '
        resources.ApplyResources(Me.Label55, "Label55")
        Me.Label55.Name = "Label55"
        Me.ToolTip1.SetToolTip(Me.Label55, resources.GetString("Label55.ToolTip"))
        '
        'TelnetConnectionsList
        '
        resources.ApplyResources(Me.TelnetConnectionsList, "TelnetConnectionsList")
        Me.TelnetConnectionsList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TelnetConnectionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TelnetConnectionsList.FormattingEnabled = True
        Me.TelnetConnectionsList.Items.AddRange(New Object() {resources.GetString("TelnetConnectionsList.Items"), resources.GetString("TelnetConnectionsList.Items1")})
        Me.TelnetConnectionsList.Name = "TelnetConnectionsList"
        Me.ToolTip1.SetToolTip(Me.TelnetConnectionsList, resources.GetString("TelnetConnectionsList.ToolTip"))
        '
        'Label56
        '
        resources.ApplyResources(Me.Label56, "Label56")
        Me.Label56.Name = "Label56"
        Me.ToolTip1.SetToolTip(Me.Label56, resources.GetString("Label56.ToolTip"))
        '
        'Label57
        '
        resources.ApplyResources(Me.Label57, "Label57")
        Me.Label57.Name = "Label57"
        Me.ToolTip1.SetToolTip(Me.Label57, resources.GetString("Label57.ToolTip"))
        '
        'UseTelnet
        '
        resources.ApplyResources(Me.UseTelnet, "UseTelnet")
        Me.UseTelnet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseTelnet.Name = "UseTelnet"
        Me.ToolTip1.SetToolTip(Me.UseTelnet, resources.GetString("UseTelnet.ToolTip"))
        Me.UseTelnet.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeedType)
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeedProz)
        Me.GroupBox10.Controls.Add(Me.Label7)
        Me.GroupBox10.Controls.Add(Me.TotalSpeedProz)
        Me.GroupBox10.Controls.Add(Me.TotalSpeed)
        Me.GroupBox10.Controls.Add(Me.AbsoluteSpeed)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox10, resources.GetString("GroupBox10.ToolTip"))
        '
        'AbsoluteSpeedType
        '
        resources.ApplyResources(Me.AbsoluteSpeedType, "AbsoluteSpeedType")
        Me.AbsoluteSpeedType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AbsoluteSpeedType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AbsoluteSpeedType.FormattingEnabled = True
        Me.AbsoluteSpeedType.Items.AddRange(New Object() {resources.GetString("AbsoluteSpeedType.Items"), resources.GetString("AbsoluteSpeedType.Items1")})
        Me.AbsoluteSpeedType.Name = "AbsoluteSpeedType"
        Me.ToolTip1.SetToolTip(Me.AbsoluteSpeedType, resources.GetString("AbsoluteSpeedType.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.ToolTip1.SetToolTip(Me.Label7, resources.GetString("Label7.ToolTip"))
        '
        'ScriptBox
        '
        resources.ApplyResources(Me.ScriptBox, "ScriptBox")
        Me.ScriptBox.Controls.Add(Me.Label36)
        Me.ScriptBox.Controls.Add(Me.ScriptsList2)
        Me.ScriptBox.Controls.Add(Me.Label68)
        Me.ScriptBox.Controls.Add(Me.AddScript2)
        Me.ScriptBox.Controls.Add(Me.ScriptsList1)
        Me.ScriptBox.Controls.Add(Me.Label67)
        Me.ScriptBox.Name = "ScriptBox"
        Me.ScriptBox.TabStop = False
        Me.ToolTip1.SetToolTip(Me.ScriptBox, resources.GetString("ScriptBox.ToolTip"))
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        Me.ToolTip1.SetToolTip(Me.Label36, resources.GetString("Label36.ToolTip"))
        '
        'ScriptsList2
        '
        resources.ApplyResources(Me.ScriptsList2, "ScriptsList2")
        Me.ScriptsList2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList2.FormattingEnabled = True
        Me.ScriptsList2.Name = "ScriptsList2"
        Me.ToolTip1.SetToolTip(Me.ScriptsList2, resources.GetString("ScriptsList2.ToolTip"))
        '
        'Label68
        '
        resources.ApplyResources(Me.Label68, "Label68")
        Me.Label68.Name = "Label68"
        Me.ToolTip1.SetToolTip(Me.Label68, resources.GetString("Label68.ToolTip"))
        '
        'AddScript2
        '
        resources.ApplyResources(Me.AddScript2, "AddScript2")
        Me.AddScript2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddScript2.Name = "AddScript2"
        Me.ToolTip1.SetToolTip(Me.AddScript2, resources.GetString("AddScript2.ToolTip"))
        Me.AddScript2.UseVisualStyleBackColor = True
        '
        'ScriptsList1
        '
        resources.ApplyResources(Me.ScriptsList1, "ScriptsList1")
        Me.ScriptsList1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ScriptsList1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ScriptsList1.FormattingEnabled = True
        Me.ScriptsList1.Name = "ScriptsList1"
        Me.ToolTip1.SetToolTip(Me.ScriptsList1, resources.GetString("ScriptsList1.ToolTip"))
        '
        'Label67
        '
        resources.ApplyResources(Me.Label67, "Label67")
        Me.Label67.Name = "Label67"
        Me.ToolTip1.SetToolTip(Me.Label67, resources.GetString("Label67.ToolTip"))
        '
        'UseScript
        '
        resources.ApplyResources(Me.UseScript, "UseScript")
        Me.UseScript.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseScript.Name = "UseScript"
        Me.ToolTip1.SetToolTip(Me.UseScript, resources.GetString("UseScript.ToolTip"))
        Me.UseScript.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.ToolTip1.SetToolTip(Me.TabControl1, resources.GetString("TabControl1.ToolTip"))
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox10)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.NameText)
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Controls.Add(Me.GroupBox8)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Name = "TabPage1"
        Me.ToolTip1.SetToolTip(Me.TabPage1, resources.GetString("TabPage1.ToolTip"))
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Controls.Add(Me.Button3)
        Me.GroupBox5.Controls.Add(Me.Button2)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox5, resources.GetString("GroupBox5.ToolTip"))
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.AutoAdd)
        Me.TabPage2.Controls.Add(Me.UseScript)
        Me.TabPage2.Controls.Add(Me.UseTelnet)
        Me.TabPage2.Controls.Add(Me.ScriptBox)
        Me.TabPage2.Controls.Add(Me.TelnetBox)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Name = "TabPage2"
        Me.ToolTip1.SetToolTip(Me.TabPage2, resources.GetString("TabPage2.ToolTip"))
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.GroupBox9)
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.Controls.Add(Me.UseEmail)
        Me.TabPage3.Name = "TabPage3"
        Me.ToolTip1.SetToolTip(Me.TabPage3, resources.GetString("TabPage3.ToolTip"))
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "modem1_2801.png")
        '
        'AddUserGroup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CButton
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CButton)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddUserGroup"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.GroupBox2.ResumeLayout(False)
        Me.AutoAddPanel.ResumeLayout(False)
        Me.AutoAddPanel.PerformLayout()
        Me.DownPanel.ResumeLayout(False)
        Me.DownPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.IPContext.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.TelnetBox.ResumeLayout(False)
        Me.TelnetBox.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.ScriptBox.ResumeLayout(False)
        Me.ScriptBox.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents PoolCombo2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents PoolCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents DefInterface As System.Windows.Forms.ComboBox
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents AutoAdd As System.Windows.Forms.CheckBox
    Friend WithEvents BlockWithoutAgent As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents AutoAddPanel As System.Windows.Forms.Panel
    Friend WithEvents AddOnlyOnCreate As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Public WithEvents IPsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents IPContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents ContractPreffix As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents PPPprofile As System.Windows.Forms.ComboBox
    Friend WithEvents PersButton As System.Windows.Forms.Button
    Friend WithEvents NoWriteGetwayCheck As System.Windows.Forms.CheckBox
    Friend WithEvents InputTrafWithOutput As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PPPprofile2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents ChangePortStatus As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DHCP_Servers As System.Windows.Forms.ComboBox
    Friend WithEvents GetUsersFirstMAC As System.Windows.Forms.CheckBox
    Friend WithEvents TelnetBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents OffCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents OnCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList As System.Windows.Forms.ComboBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents UseTelnet As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents AbsoluteSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents TotalSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TotalSpeedProz As System.Windows.Forms.TextBox
    Friend WithEvents AbsoluteSpeedProz As System.Windows.Forms.TextBox
    Friend WithEvents UseEmail As System.Windows.Forms.CheckBox
    Friend WithEvents AbsoluteSpeedType As System.Windows.Forms.ComboBox
    Friend WithEvents PersonalWebAuth As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ScriptBox As System.Windows.Forms.GroupBox
    Friend WithEvents ScriptsList2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents AddScript2 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents UseScript As System.Windows.Forms.CheckBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As Label
    Friend WithEvents LinkedLiqpay As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents SQkind As ComboBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents GroupsManagerStart As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents OutInterface2 As ComboBox
    Friend WithEvents UseInterfaceSpeedLimit As CheckBox
    Friend WithEvents InfineteAdrList As CheckBox
    Friend WithEvents WriteToACL As CheckBox
    Friend WithEvents Label76 As Label
    Friend WithEvents Information As TextBox
    Friend WithEvents DownPanel As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label28 As Label
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents Button4 As Button
    Friend WithEvents LinkedYandex As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TotalQueueType As ComboBox
    Friend WithEvents UseClientID As CheckBox
    Friend WithEvents SyncToUserManager As CheckBox
    Friend WithEvents UserManagerCustomer As ComboBox
    Friend WithEvents Label11 As Label
End Class
End Namespace
