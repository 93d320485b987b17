Partial Class WebPersonalizeForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WebPersonalizeForm))
        Me.LogonImg = New System.Windows.Forms.PictureBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ClearObject = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button8 = New System.Windows.Forms.Button()
        Me.PortalName = New System.Windows.Forms.TextBox()
        Me.WEB_Basement = New System.Windows.Forms.TextBox()
        Me.CustomDefWEBpage = New System.Windows.Forms.TextBox()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.RefHTTPS = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.HTTPS_CertType = New System.Windows.Forms.ComboBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.OkButtonMain = New System.Windows.Forms.Button()
        Me.StyleFile = New System.Windows.Forms.Label()
        Me.TemplateDef = New System.Windows.Forms.Label()
        Me.TemplateClear = New System.Windows.Forms.Label()
        Me.StaticPages = New System.Windows.Forms.Label()
        Me.OtherPath = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.UseWebPersonalize = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.favicon = New System.Windows.Forms.PictureBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.UserCanChangeWEBlanguage = New System.Windows.Forms.CheckBox()
        Me.WEB_Language = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.HTTP_Back = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ToolStrip9 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton35 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton36 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton37 = New System.Windows.Forms.ToolStripButton()
        Me.ContactsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContactsContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPanel0 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.HTTPS_Box = New System.Windows.Forms.GroupBox()
        Me.ViewHostPanel = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.WinACME_Install_Button = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ChoseManualSertPanel = New System.Windows.Forms.Panel()
        Me.KeyAndCrt = New System.Windows.Forms.Label()
        Me.KeyButton = New System.Windows.Forms.Button()
        Me.ChainButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CrtButton = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPanel1 = New System.Windows.Forms.Panel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPanel2 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.MenuList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.MenuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPanel3 = New System.Windows.Forms.Panel()
        Me.TariffLabel = New System.Windows.Forms.LinkLabel()
        Me.ServiceDateFormat = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.FullOnlineInWEBkassa = New System.Windows.Forms.CheckBox()
        Me.MoveToHTTPS = New System.Windows.Forms.CheckBox()
        Me.NoWEBindex = New System.Windows.Forms.CheckBox()
        Me.Use_WEB_IP_Filter = New System.Windows.Forms.CheckBox()
        Me.ChatraButton = New System.Windows.Forms.Button()
        Me.ShowTrafChart = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CustomDefWEBpagePanel = New System.Windows.Forms.Panel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DefWEBPageID = New System.Windows.Forms.ComboBox()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.SelTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ShowUserAddressInWEB = New System.Windows.Forms.CheckBox()
        CType(Me.LogonImg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.favicon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip9.SuspendLayout()
        Me.ContactsContext.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPanel0.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.HTTPS_Box.SuspendLayout()
        Me.ViewHostPanel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ChoseManualSertPanel.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPanel1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPanel2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.MenuContext.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPanel3.SuspendLayout()
        Me.CustomDefWEBpagePanel.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LogonImg
        '
        Me.LogonImg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LogonImg.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.LogonImg, "LogonImg")
        Me.LogonImg.Name = "LogonImg"
        Me.LogonImg.TabStop = False
        '
        'Button2
        '
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ClearObject
        '
        Me.ClearObject.BackColor = System.Drawing.Color.Transparent
        Me.ClearObject.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ClearObject, "ClearObject")
        Me.ClearObject.Name = "ClearObject"
        Me.ClearObject.TabStop = False
        '
        'Label3
        '
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.Gray
        Me.Label3.Name = "Label3"
        Me.ToolTip1.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'Button14
        '
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.Name = "Button14"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.Gray
        Me.Label4.Name = "Label4"
        Me.ToolTip1.SetToolTip(Me.Label4, resources.GetString("Label4.ToolTip"))
        '
        'Button4
        '
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.Gray
        Me.Label5.Name = "Label5"
        Me.ToolTip1.SetToolTip(Me.Label5, resources.GetString("Label5.ToolTip"))
        '
        'Button5
        '
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.Gray
        Me.Label6.Name = "Label6"
        Me.ToolTip1.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Button3
        '
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'Button8
        '
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.ToolTip1.SetToolTip(Me.Button8, resources.GetString("Button8.ToolTip"))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'PortalName
        '
        Me.PortalName.BackColor = System.Drawing.Color.White
        Me.PortalName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PortalName.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PortalName, "PortalName")
        Me.PortalName.Name = "PortalName"
        Me.ToolTip1.SetToolTip(Me.PortalName, resources.GetString("PortalName.ToolTip"))
        '
        'WEB_Basement
        '
        Me.WEB_Basement.BackColor = System.Drawing.Color.White
        Me.WEB_Basement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WEB_Basement.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.WEB_Basement.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.WEB_Basement, "WEB_Basement")
        Me.WEB_Basement.Name = "WEB_Basement"
        Me.WEB_Basement.TabStop = False
        Me.ToolTip1.SetToolTip(Me.WEB_Basement, resources.GetString("WEB_Basement.ToolTip"))
        '
        'CustomDefWEBpage
        '
        Me.CustomDefWEBpage.BackColor = System.Drawing.Color.White
        Me.CustomDefWEBpage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CustomDefWEBpage.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.CustomDefWEBpage, "CustomDefWEBpage")
        Me.CustomDefWEBpage.Name = "CustomDefWEBpage"
        Me.ToolTip1.SetToolTip(Me.CustomDefWEBpage, resources.GetString("CustomDefWEBpage.ToolTip"))
        '
        'DomainLabel
        '
        resources.ApplyResources(Me.DomainLabel, "DomainLabel")
        Me.DomainLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DomainLabel.ForeColor = System.Drawing.Color.Green
        Me.DomainLabel.Name = "DomainLabel"
        Me.ToolTip1.SetToolTip(Me.DomainLabel, resources.GetString("DomainLabel.ToolTip"))
        '
        'RefHTTPS
        '
        Me.RefHTTPS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RefHTTPS.Image = My.Resources.Resources.refresh_16
        resources.ApplyResources(Me.RefHTTPS, "RefHTTPS")
        Me.RefHTTPS.Name = "RefHTTPS"
        Me.ToolTip1.SetToolTip(Me.RefHTTPS, resources.GetString("RefHTTPS.ToolTip"))
        Me.RefHTTPS.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.ToolTip1.SetToolTip(Me.Button7, resources.GetString("Button7.ToolTip"))
        Me.Button7.UseVisualStyleBackColor = True
        '
        'HTTPS_CertType
        '
        Me.HTTPS_CertType.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HTTPS_CertType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HTTPS_CertType.FormattingEnabled = True
        Me.HTTPS_CertType.Items.AddRange(New Object() {resources.GetString("HTTPS_CertType.Items"), resources.GetString("HTTPS_CertType.Items1"), resources.GetString("HTTPS_CertType.Items2"), resources.GetString("HTTPS_CertType.Items3"), resources.GetString("HTTPS_CertType.Items4")})
        resources.ApplyResources(Me.HTTPS_CertType, "HTTPS_CertType")
        Me.HTTPS_CertType.Name = "HTTPS_CertType"
        '
        'Button6
        '
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button6.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'OkButtonMain
        '
        resources.ApplyResources(Me.OkButtonMain, "OkButtonMain")
        Me.OkButtonMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OkButtonMain.Image = My.Resources.Resources.stock_calc_accept
        Me.OkButtonMain.Name = "OkButtonMain"
        Me.OkButtonMain.UseVisualStyleBackColor = True
        '
        'StyleFile
        '
        Me.StyleFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StyleFile.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.StyleFile, "StyleFile")
        Me.StyleFile.Name = "StyleFile"
        '
        'TemplateDef
        '
        Me.TemplateDef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TemplateDef.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.TemplateDef, "TemplateDef")
        Me.TemplateDef.Name = "TemplateDef"
        '
        'TemplateClear
        '
        Me.TemplateClear.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TemplateClear.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.TemplateClear, "TemplateClear")
        Me.TemplateClear.Name = "TemplateClear"
        '
        'StaticPages
        '
        Me.StaticPages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StaticPages.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.StaticPages, "StaticPages")
        Me.StaticPages.Name = "StaticPages"
        '
        'OtherPath
        '
        Me.OtherPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OtherPath.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.OtherPath, "OtherPath")
        Me.OtherPath.Name = "OtherPath"
        '
        'Label8
        '
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Name = "Label8"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'UseWebPersonalize
        '
        resources.ApplyResources(Me.UseWebPersonalize, "UseWebPersonalize")
        Me.UseWebPersonalize.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseWebPersonalize.Name = "UseWebPersonalize"
        Me.UseWebPersonalize.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Name = "Label7"
        '
        'Button9
        '
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Gray
        Me.Label2.Name = "Label2"
        '
        'favicon
        '
        Me.favicon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.favicon.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.favicon, "favicon")
        Me.favicon.Name = "favicon"
        Me.favicon.TabStop = False
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'UserCanChangeWEBlanguage
        '
        resources.ApplyResources(Me.UserCanChangeWEBlanguage, "UserCanChangeWEBlanguage")
        Me.UserCanChangeWEBlanguage.Checked = True
        Me.UserCanChangeWEBlanguage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.UserCanChangeWEBlanguage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserCanChangeWEBlanguage.Name = "UserCanChangeWEBlanguage"
        Me.UserCanChangeWEBlanguage.UseVisualStyleBackColor = True
        '
        'WEB_Language
        '
        Me.WEB_Language.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WEB_Language.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WEB_Language.FormattingEnabled = True
        Me.WEB_Language.Items.AddRange(New Object() {resources.GetString("WEB_Language.Items"), resources.GetString("WEB_Language.Items1"), resources.GetString("WEB_Language.Items2"), resources.GetString("WEB_Language.Items3"), resources.GetString("WEB_Language.Items4"), resources.GetString("WEB_Language.Items5")})
        resources.ApplyResources(Me.WEB_Language, "WEB_Language")
        Me.WEB_Language.Name = "WEB_Language"
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        '
        'HTTP_Back
        '
        Me.HTTP_Back.BackColor = System.Drawing.Color.White
        Me.HTTP_Back.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HTTP_Back.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.HTTP_Back, "HTTP_Back")
        Me.HTTP_Back.Name = "HTTP_Back"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'ToolStrip9
        '
        resources.ApplyResources(Me.ToolStrip9, "ToolStrip9")
        Me.ToolStrip9.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip9.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton35, Me.ToolStripButton36, Me.ToolStripButton37})
        Me.ToolStrip9.Name = "ToolStrip9"
        '
        'ToolStripButton35
        '
        Me.ToolStripButton35.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton35.Image = My.Resources.Resources.edit_add
        resources.ApplyResources(Me.ToolStripButton35, "ToolStripButton35")
        Me.ToolStripButton35.Name = "ToolStripButton35"
        '
        'ToolStripButton36
        '
        Me.ToolStripButton36.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton36, "ToolStripButton36")
        Me.ToolStripButton36.Image = My.Resources.Resources.edit9
        Me.ToolStripButton36.Name = "ToolStripButton36"
        '
        'ToolStripButton37
        '
        Me.ToolStripButton37.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton37, "ToolStripButton37")
        Me.ToolStripButton37.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton37.Name = "ToolStripButton37"
        '
        'ContactsList
        '
        Me.ContactsList.AllowDrop = True
        resources.ApplyResources(Me.ContactsList, "ContactsList")
        Me.ContactsList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ContactsList.CausesValidation = False
        Me.ContactsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader11})
        Me.ContactsList.ContextMenuStrip = Me.ContactsContext
        Me.ContactsList.FullRowSelect = True
        Me.ContactsList.GridLines = True
        Me.ContactsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ContactsList.HideSelection = False
        Me.ContactsList.Name = "ContactsList"
        Me.ContactsList.ShowGroups = False
        Me.ContactsList.ShowItemToolTips = True
        Me.ContactsList.UseCompatibleStateImageBehavior = False
        Me.ContactsList.View = System.Windows.Forms.View.Details
        Me.ContactsList.VirtualMode = True
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ContactsContext
        '
        Me.ContactsContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ToolStripSeparator5, Me.ToolStripMenuItem19})
        Me.ContactsContext.Name = "CardsContext"
        resources.ApplyResources(Me.ContactsContext, "ContactsContext")
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        resources.ApplyResources(Me.ToolStripMenuItem17, "ToolStripMenuItem17")
        '
        'ToolStripMenuItem18
        '
        resources.ApplyResources(Me.ToolStripMenuItem18, "ToolStripMenuItem18")
        Me.ToolStripMenuItem18.Image = My.Resources.Resources.edit_remove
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
        Me.ToolStripMenuItem19.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TabPanel0)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPanel0
        '
        Me.TabPanel0.Controls.Add(Me.Panel3)
        Me.TabPanel0.Controls.Add(Me.Panel1)
        Me.TabPanel0.Controls.Add(Me.HTTPS_Box)
        Me.TabPanel0.Controls.Add(Me.UseWebPersonalize)
        resources.ApplyResources(Me.TabPanel0, "TabPanel0")
        Me.TabPanel0.Name = "TabPanel0"
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.Controls.Add(Me.Label79)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.PictureBox2)
        Me.Panel3.Name = "Panel3"
        '
        'Label79
        '
        resources.ApplyResources(Me.Label79, "Label79")
        Me.Label79.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label79.ForeColor = System.Drawing.Color.Blue
        Me.Label79.Name = "Label79"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ClearObject)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.LogonImg)
        Me.Panel1.Controls.Add(Me.Button9)
        Me.Panel1.Controls.Add(Me.favicon)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.OtherPath)
        Me.Panel1.Controls.Add(Me.Button8)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.StaticPages)
        Me.Panel1.Controls.Add(Me.Button14)
        Me.Panel1.Controls.Add(Me.TemplateClear)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.TemplateDef)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.StyleFile)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'HTTPS_Box
        '
        Me.HTTPS_Box.Controls.Add(Me.RefHTTPS)
        Me.HTTPS_Box.Controls.Add(Me.ViewHostPanel)
        Me.HTTPS_Box.Controls.Add(Me.ChoseManualSertPanel)
        Me.HTTPS_Box.Controls.Add(Me.HTTPS_CertType)
        Me.HTTPS_Box.Controls.Add(Me.Label16)
        resources.ApplyResources(Me.HTTPS_Box, "HTTPS_Box")
        Me.HTTPS_Box.Name = "HTTPS_Box"
        Me.HTTPS_Box.TabStop = False
        '
        'ViewHostPanel
        '
        Me.ViewHostPanel.Controls.Add(Me.Panel2)
        Me.ViewHostPanel.Controls.Add(Me.WinACME_Install_Button)
        Me.ViewHostPanel.Controls.Add(Me.DomainLabel)
        Me.ViewHostPanel.Controls.Add(Me.Label12)
        resources.ApplyResources(Me.ViewHostPanel, "ViewHostPanel")
        Me.ViewHostPanel.Name = "ViewHostPanel"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Name = "Panel2"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.information
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'WinACME_Install_Button
        '
        Me.WinACME_Install_Button.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.WinACME_Install_Button, "WinACME_Install_Button")
        Me.WinACME_Install_Button.Image = My.Resources.Resources.down2
        Me.WinACME_Install_Button.Name = "WinACME_Install_Button"
        Me.WinACME_Install_Button.UseVisualStyleBackColor = True
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'ChoseManualSertPanel
        '
        Me.ChoseManualSertPanel.Controls.Add(Me.KeyAndCrt)
        Me.ChoseManualSertPanel.Controls.Add(Me.KeyButton)
        Me.ChoseManualSertPanel.Controls.Add(Me.ChainButton)
        Me.ChoseManualSertPanel.Controls.Add(Me.Label1)
        Me.ChoseManualSertPanel.Controls.Add(Me.CrtButton)
        resources.ApplyResources(Me.ChoseManualSertPanel, "ChoseManualSertPanel")
        Me.ChoseManualSertPanel.Name = "ChoseManualSertPanel"
        '
        'KeyAndCrt
        '
        Me.KeyAndCrt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KeyAndCrt.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.KeyAndCrt, "KeyAndCrt")
        Me.KeyAndCrt.Name = "KeyAndCrt"
        '
        'KeyButton
        '
        Me.KeyButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.KeyButton, "KeyButton")
        Me.KeyButton.Name = "KeyButton"
        Me.KeyButton.UseVisualStyleBackColor = True
        '
        'ChainButton
        '
        Me.ChainButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ChainButton, "ChainButton")
        Me.ChainButton.Name = "ChainButton"
        Me.ChainButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Name = "Label1"
        '
        'CrtButton
        '
        Me.CrtButton.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.CrtButton, "CrtButton")
        Me.CrtButton.Name = "CrtButton"
        Me.CrtButton.UseVisualStyleBackColor = True
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TabPanel1)
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPanel1
        '
        Me.TabPanel1.Controls.Add(Me.ToolStrip9)
        Me.TabPanel1.Controls.Add(Me.ContactsList)
        resources.ApplyResources(Me.TabPanel1, "TabPanel1")
        Me.TabPanel1.Name = "TabPanel1"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TabPanel2)
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPanel2
        '
        Me.TabPanel2.AccessibleRole = System.Windows.Forms.AccessibleRole.Alert
        Me.TabPanel2.Controls.Add(Me.ToolStrip1)
        Me.TabPanel2.Controls.Add(Me.MenuList)
        resources.ApplyResources(Me.TabPanel2, "TabPanel2")
        Me.TabPanel2.Name = "TabPanel2"
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton4, Me.ToolStripSeparator2, Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.configure1
        resources.ApplyResources(Me.ToolStripButton4, "ToolStripButton4")
        Me.ToolStripButton4.Name = "ToolStripButton4"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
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
        Me.ToolStripButton2.Image = My.Resources.Resources.edit9
        Me.ToolStripButton2.Name = "ToolStripButton2"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButton3, "ToolStripButton3")
        Me.ToolStripButton3.Image = My.Resources.Resources.edit_remove
        Me.ToolStripButton3.Name = "ToolStripButton3"
        '
        'MenuList
        '
        Me.MenuList.AllowDrop = True
        resources.ApplyResources(Me.MenuList, "MenuList")
        Me.MenuList.AutoArrange = False
        Me.MenuList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MenuList.CausesValidation = False
        Me.MenuList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.MenuList.ContextMenuStrip = Me.MenuContext
        Me.MenuList.FullRowSelect = True
        Me.MenuList.GridLines = True
        Me.MenuList.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup(""), New System.Windows.Forms.ListViewGroup("")})
        Me.MenuList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.MenuList.HideSelection = False
        Me.MenuList.Name = "MenuList"
        Me.MenuList.ShowGroups = False
        Me.MenuList.ShowItemToolTips = True
        Me.MenuList.SmallImageList = Me.ImageList1
        Me.MenuList.UseCompatibleStateImageBehavior = False
        Me.MenuList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'MenuContext
        '
        Me.MenuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripSeparator1, Me.ToolStripMenuItem3})
        Me.MenuContext.Name = "CardsContext"
        resources.ApplyResources(Me.MenuContext, "MenuContext")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Image = My.Resources.Resources.edit_add
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'ToolStripMenuItem2
        '
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        Me.ToolStripMenuItem2.Image = My.Resources.Resources.edit_remove
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'ToolStripMenuItem3
        '
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        Me.ToolStripMenuItem3.Image = My.Resources.Resources.edit9
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "link__1.png")
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TabPanel3)
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPanel3
        '
        Me.TabPanel3.Controls.Add(Me.ShowUserAddressInWEB)
        Me.TabPanel3.Controls.Add(Me.TariffLabel)
        Me.TabPanel3.Controls.Add(Me.ServiceDateFormat)
        Me.TabPanel3.Controls.Add(Me.Label14)
        Me.TabPanel3.Controls.Add(Me.FullOnlineInWEBkassa)
        Me.TabPanel3.Controls.Add(Me.MoveToHTTPS)
        Me.TabPanel3.Controls.Add(Me.Button7)
        Me.TabPanel3.Controls.Add(Me.NoWEBindex)
        Me.TabPanel3.Controls.Add(Me.Use_WEB_IP_Filter)
        Me.TabPanel3.Controls.Add(Me.ChatraButton)
        Me.TabPanel3.Controls.Add(Me.ShowTrafChart)
        Me.TabPanel3.Controls.Add(Me.Button1)
        Me.TabPanel3.Controls.Add(Me.CustomDefWEBpagePanel)
        Me.TabPanel3.Controls.Add(Me.Label9)
        Me.TabPanel3.Controls.Add(Me.DefWEBPageID)
        Me.TabPanel3.Controls.Add(Me.PortalName)
        Me.TabPanel3.Controls.Add(Me.Label15)
        Me.TabPanel3.Controls.Add(Me.WEB_Basement)
        Me.TabPanel3.Controls.Add(Me.HTTP_Back)
        Me.TabPanel3.Controls.Add(Me.Label21)
        Me.TabPanel3.Controls.Add(Me.Label17)
        Me.TabPanel3.Controls.Add(Me.Label25)
        Me.TabPanel3.Controls.Add(Me.UserCanChangeWEBlanguage)
        Me.TabPanel3.Controls.Add(Me.WEB_Language)
        resources.ApplyResources(Me.TabPanel3, "TabPanel3")
        Me.TabPanel3.Name = "TabPanel3"
        '
        'TariffLabel
        '
        resources.ApplyResources(Me.TariffLabel, "TariffLabel")
        Me.TariffLabel.Name = "TariffLabel"
        Me.TariffLabel.TabStop = True
        '
        'ServiceDateFormat
        '
        Me.ServiceDateFormat.BackColor = System.Drawing.Color.White
        Me.ServiceDateFormat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ServiceDateFormat.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.ServiceDateFormat, "ServiceDateFormat")
        Me.ServiceDateFormat.Name = "ServiceDateFormat"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'FullOnlineInWEBkassa
        '
        resources.ApplyResources(Me.FullOnlineInWEBkassa, "FullOnlineInWEBkassa")
        Me.FullOnlineInWEBkassa.Checked = True
        Me.FullOnlineInWEBkassa.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FullOnlineInWEBkassa.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FullOnlineInWEBkassa.Name = "FullOnlineInWEBkassa"
        Me.FullOnlineInWEBkassa.UseVisualStyleBackColor = True
        '
        'MoveToHTTPS
        '
        resources.ApplyResources(Me.MoveToHTTPS, "MoveToHTTPS")
        Me.MoveToHTTPS.Checked = True
        Me.MoveToHTTPS.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MoveToHTTPS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MoveToHTTPS.Name = "MoveToHTTPS"
        Me.MoveToHTTPS.UseVisualStyleBackColor = True
        '
        'NoWEBindex
        '
        resources.ApplyResources(Me.NoWEBindex, "NoWEBindex")
        Me.NoWEBindex.Checked = True
        Me.NoWEBindex.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NoWEBindex.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoWEBindex.Name = "NoWEBindex"
        Me.NoWEBindex.UseVisualStyleBackColor = True
        '
        'Use_WEB_IP_Filter
        '
        resources.ApplyResources(Me.Use_WEB_IP_Filter, "Use_WEB_IP_Filter")
        Me.Use_WEB_IP_Filter.Checked = True
        Me.Use_WEB_IP_Filter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Use_WEB_IP_Filter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Use_WEB_IP_Filter.Name = "Use_WEB_IP_Filter"
        Me.Use_WEB_IP_Filter.UseVisualStyleBackColor = True
        '
        'ChatraButton
        '
        Me.ChatraButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChatraButton.Image = My.Resources.Resources.chatra_io
        resources.ApplyResources(Me.ChatraButton, "ChatraButton")
        Me.ChatraButton.Name = "ChatraButton"
        Me.ChatraButton.UseVisualStyleBackColor = True
        '
        'ShowTrafChart
        '
        resources.ApplyResources(Me.ShowTrafChart, "ShowTrafChart")
        Me.ShowTrafChart.Checked = True
        Me.ShowTrafChart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowTrafChart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowTrafChart.Name = "ShowTrafChart"
        Me.ShowTrafChart.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.apache
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CustomDefWEBpagePanel
        '
        Me.CustomDefWEBpagePanel.Controls.Add(Me.CustomDefWEBpage)
        Me.CustomDefWEBpagePanel.Controls.Add(Me.Label10)
        resources.ApplyResources(Me.CustomDefWEBpagePanel, "CustomDefWEBpagePanel")
        Me.CustomDefWEBpagePanel.Name = "CustomDefWEBpagePanel"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'DefWEBPageID
        '
        Me.DefWEBPageID.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DefWEBPageID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DefWEBPageID.FormattingEnabled = True
        Me.DefWEBPageID.Items.AddRange(New Object() {resources.GetString("DefWEBPageID.Items"), resources.GetString("DefWEBPageID.Items1"), resources.GetString("DefWEBPageID.Items2"), resources.GetString("DefWEBPageID.Items3"), resources.GetString("DefWEBPageID.Items4"), resources.GetString("DefWEBPageID.Items5"), resources.GetString("DefWEBPageID.Items6")})
        resources.ApplyResources(Me.DefWEBPageID, "DefWEBPageID")
        Me.DefWEBPageID.Name = "DefWEBPageID"
        '
        'MainPanel
        '
        resources.ApplyResources(Me.MainPanel, "MainPanel")
        Me.MainPanel.Controls.Add(Me.TabControl1)
        Me.MainPanel.Name = "MainPanel"
        '
        'SelTimer
        '
        Me.SelTimer.Interval = 50
        '
        'ShowUserAddressInWEB
        '
        resources.ApplyResources(Me.ShowUserAddressInWEB, "ShowUserAddressInWEB")
        Me.ShowUserAddressInWEB.Checked = True
        Me.ShowUserAddressInWEB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowUserAddressInWEB.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ShowUserAddressInWEB.Name = "ShowUserAddressInWEB"
        Me.ShowUserAddressInWEB.UseVisualStyleBackColor = True
        '
        'WebPersonalizeForm
        '
        Me.AcceptButton = Me.OkButtonMain
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.Button6
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.OkButtonMain)
        Me.Controls.Add(Me.MainPanel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WebPersonalizeForm"
        CType(Me.LogonImg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClearObject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.favicon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip9.ResumeLayout(False)
        Me.ToolStrip9.PerformLayout()
        Me.ContactsContext.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPanel0.ResumeLayout(False)
        Me.TabPanel0.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.HTTPS_Box.ResumeLayout(False)
        Me.HTTPS_Box.PerformLayout()
        Me.ViewHostPanel.ResumeLayout(False)
        Me.ViewHostPanel.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ChoseManualSertPanel.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPanel1.ResumeLayout(False)
        Me.TabPanel1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPanel2.ResumeLayout(False)
        Me.TabPanel2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuContext.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPanel3.ResumeLayout(False)
        Me.TabPanel3.PerformLayout()
        Me.CustomDefWEBpagePanel.ResumeLayout(False)
        Me.CustomDefWEBpagePanel.PerformLayout()
        Me.MainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
