Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MikroBILL_Controlled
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MikroBILL_Controlled))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.UseSimpleQueues = New System.Windows.Forms.CheckBox()
        Me.OtherQueues = New System.Windows.Forms.CheckBox()
        Me.ProcessPPP = New System.Windows.Forms.CheckBox()
        Me.NATCheck = New System.Windows.Forms.CheckBox()
        Me.ProcessRoutes = New System.Windows.Forms.CheckBox()
        Me.ProcessMangle = New System.Windows.Forms.CheckBox()
        Me.PoolsInMikroTik = New System.Windows.Forms.CheckBox()
        Me.CreatePPPserv = New System.Windows.Forms.CheckBox()
        Me.OtherMangle = New System.Windows.Forms.CheckBox()
        Me.ProcessPPP2 = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Tarifs_Credit = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Tarifs_OFF = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_OFFClients = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_DelayedFee = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Turbo = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Services = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Groups = New System.Windows.Forms.CheckBox()
        Me.Address_Lists_CreateFor_Tarifs = New System.Windows.Forms.CheckBox()
        Me.NoWriteGetwayCheck = New System.Windows.Forms.CheckBox()
        Me.ReadARPLiIst = New System.Windows.Forms.CheckBox()
        Me.ReadDHCP = New System.Windows.Forms.CheckBox()
        Me.FirewallCheck = New System.Windows.Forms.CheckBox()
        Me.SimpleQueueOnline = New System.Windows.Forms.CheckBox()
        Me.OthreNAT = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.AlwaysDynamicAdrLists = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.OtherFirewall = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.RemoveArchivePPP = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ProcessUserManager = New System.Windows.Forms.CheckBox()
        Me.ReadHotspot = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = My.Resources.Resources.stock_calc_cancel
        Me.Button2.Name = "Button2"
        Me.ToolTip1.SetToolTip(Me.Button2, resources.GetString("Button2.ToolTip"))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = My.Resources.Resources.stock_calc_accept
        Me.Button1.Name = "Button1"
        Me.ToolTip1.SetToolTip(Me.Button1, resources.GetString("Button1.ToolTip"))
        Me.Button1.UseVisualStyleBackColor = True
        '
        'UseSimpleQueues
        '
        resources.ApplyResources(Me.UseSimpleQueues, "UseSimpleQueues")
        Me.UseSimpleQueues.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UseSimpleQueues.Name = "UseSimpleQueues"
        Me.ToolTip1.SetToolTip(Me.UseSimpleQueues, resources.GetString("UseSimpleQueues.ToolTip"))
        Me.UseSimpleQueues.UseVisualStyleBackColor = True
        '
        'OtherQueues
        '
        resources.ApplyResources(Me.OtherQueues, "OtherQueues")
        Me.OtherQueues.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OtherQueues.Name = "OtherQueues"
        Me.ToolTip1.SetToolTip(Me.OtherQueues, resources.GetString("OtherQueues.ToolTip"))
        Me.OtherQueues.UseVisualStyleBackColor = True
        '
        'ProcessPPP
        '
        resources.ApplyResources(Me.ProcessPPP, "ProcessPPP")
        Me.ProcessPPP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProcessPPP.Name = "ProcessPPP"
        Me.ToolTip1.SetToolTip(Me.ProcessPPP, resources.GetString("ProcessPPP.ToolTip"))
        Me.ProcessPPP.UseVisualStyleBackColor = True
        '
        'NATCheck
        '
        resources.ApplyResources(Me.NATCheck, "NATCheck")
        Me.NATCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NATCheck.Name = "NATCheck"
        Me.ToolTip1.SetToolTip(Me.NATCheck, resources.GetString("NATCheck.ToolTip"))
        Me.NATCheck.UseVisualStyleBackColor = True
        '
        'ProcessRoutes
        '
        resources.ApplyResources(Me.ProcessRoutes, "ProcessRoutes")
        Me.ProcessRoutes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProcessRoutes.Name = "ProcessRoutes"
        Me.ToolTip1.SetToolTip(Me.ProcessRoutes, resources.GetString("ProcessRoutes.ToolTip"))
        Me.ProcessRoutes.UseVisualStyleBackColor = True
        '
        'ProcessMangle
        '
        resources.ApplyResources(Me.ProcessMangle, "ProcessMangle")
        Me.ProcessMangle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProcessMangle.Name = "ProcessMangle"
        Me.ToolTip1.SetToolTip(Me.ProcessMangle, resources.GetString("ProcessMangle.ToolTip"))
        Me.ProcessMangle.UseVisualStyleBackColor = True
        '
        'PoolsInMikroTik
        '
        resources.ApplyResources(Me.PoolsInMikroTik, "PoolsInMikroTik")
        Me.PoolsInMikroTik.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PoolsInMikroTik.Name = "PoolsInMikroTik"
        Me.ToolTip1.SetToolTip(Me.PoolsInMikroTik, resources.GetString("PoolsInMikroTik.ToolTip"))
        Me.PoolsInMikroTik.UseVisualStyleBackColor = True
        '
        'CreatePPPserv
        '
        resources.ApplyResources(Me.CreatePPPserv, "CreatePPPserv")
        Me.CreatePPPserv.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreatePPPserv.Name = "CreatePPPserv"
        Me.ToolTip1.SetToolTip(Me.CreatePPPserv, resources.GetString("CreatePPPserv.ToolTip"))
        Me.CreatePPPserv.UseVisualStyleBackColor = True
        '
        'OtherMangle
        '
        resources.ApplyResources(Me.OtherMangle, "OtherMangle")
        Me.OtherMangle.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OtherMangle.Name = "OtherMangle"
        Me.ToolTip1.SetToolTip(Me.OtherMangle, resources.GetString("OtherMangle.ToolTip"))
        Me.OtherMangle.UseVisualStyleBackColor = True
        '
        'ProcessPPP2
        '
        resources.ApplyResources(Me.ProcessPPP2, "ProcessPPP2")
        Me.ProcessPPP2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProcessPPP2.Name = "ProcessPPP2"
        Me.ToolTip1.SetToolTip(Me.ProcessPPP2, resources.GetString("ProcessPPP2.ToolTip"))
        Me.ProcessPPP2.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Tarifs_Credit
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Tarifs_Credit, "Address_Lists_CreateFor_Tarifs_Credit")
        Me.Address_Lists_CreateFor_Tarifs_Credit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Tarifs_Credit.Name = "Address_Lists_CreateFor_Tarifs_Credit"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Tarifs_Credit, resources.GetString("Address_Lists_CreateFor_Tarifs_Credit.ToolTip"))
        Me.Address_Lists_CreateFor_Tarifs_Credit.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Tarifs_OFF
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Tarifs_OFF, "Address_Lists_CreateFor_Tarifs_OFF")
        Me.Address_Lists_CreateFor_Tarifs_OFF.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Tarifs_OFF.Name = "Address_Lists_CreateFor_Tarifs_OFF"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Tarifs_OFF, resources.GetString("Address_Lists_CreateFor_Tarifs_OFF.ToolTip"))
        Me.Address_Lists_CreateFor_Tarifs_OFF.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_OFFClients
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_OFFClients, "Address_Lists_CreateFor_OFFClients")
        Me.Address_Lists_CreateFor_OFFClients.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_OFFClients.Name = "Address_Lists_CreateFor_OFFClients"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_OFFClients, resources.GetString("Address_Lists_CreateFor_OFFClients.ToolTip"))
        Me.Address_Lists_CreateFor_OFFClients.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_DelayedFee
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_DelayedFee, "Address_Lists_CreateFor_DelayedFee")
        Me.Address_Lists_CreateFor_DelayedFee.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_DelayedFee.Name = "Address_Lists_CreateFor_DelayedFee"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_DelayedFee, resources.GetString("Address_Lists_CreateFor_DelayedFee.ToolTip"))
        Me.Address_Lists_CreateFor_DelayedFee.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Turbo
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Turbo, "Address_Lists_CreateFor_Turbo")
        Me.Address_Lists_CreateFor_Turbo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Turbo.Name = "Address_Lists_CreateFor_Turbo"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Turbo, resources.GetString("Address_Lists_CreateFor_Turbo.ToolTip"))
        Me.Address_Lists_CreateFor_Turbo.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Services
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Services, "Address_Lists_CreateFor_Services")
        Me.Address_Lists_CreateFor_Services.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Services.Name = "Address_Lists_CreateFor_Services"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Services, resources.GetString("Address_Lists_CreateFor_Services.ToolTip"))
        Me.Address_Lists_CreateFor_Services.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Groups
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Groups, "Address_Lists_CreateFor_Groups")
        Me.Address_Lists_CreateFor_Groups.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Groups.Name = "Address_Lists_CreateFor_Groups"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Groups, resources.GetString("Address_Lists_CreateFor_Groups.ToolTip"))
        Me.Address_Lists_CreateFor_Groups.UseVisualStyleBackColor = True
        '
        'Address_Lists_CreateFor_Tarifs
        '
        resources.ApplyResources(Me.Address_Lists_CreateFor_Tarifs, "Address_Lists_CreateFor_Tarifs")
        Me.Address_Lists_CreateFor_Tarifs.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Address_Lists_CreateFor_Tarifs.Name = "Address_Lists_CreateFor_Tarifs"
        Me.ToolTip1.SetToolTip(Me.Address_Lists_CreateFor_Tarifs, resources.GetString("Address_Lists_CreateFor_Tarifs.ToolTip"))
        Me.Address_Lists_CreateFor_Tarifs.UseVisualStyleBackColor = True
        '
        'NoWriteGetwayCheck
        '
        resources.ApplyResources(Me.NoWriteGetwayCheck, "NoWriteGetwayCheck")
        Me.NoWriteGetwayCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NoWriteGetwayCheck.Name = "NoWriteGetwayCheck"
        Me.ToolTip1.SetToolTip(Me.NoWriteGetwayCheck, resources.GetString("NoWriteGetwayCheck.ToolTip"))
        Me.NoWriteGetwayCheck.UseVisualStyleBackColor = True
        '
        'ReadARPLiIst
        '
        resources.ApplyResources(Me.ReadARPLiIst, "ReadARPLiIst")
        Me.ReadARPLiIst.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadARPLiIst.Name = "ReadARPLiIst"
        Me.ToolTip1.SetToolTip(Me.ReadARPLiIst, resources.GetString("ReadARPLiIst.ToolTip"))
        Me.ReadARPLiIst.UseVisualStyleBackColor = True
        '
        'ReadDHCP
        '
        resources.ApplyResources(Me.ReadDHCP, "ReadDHCP")
        Me.ReadDHCP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadDHCP.Name = "ReadDHCP"
        Me.ToolTip1.SetToolTip(Me.ReadDHCP, resources.GetString("ReadDHCP.ToolTip"))
        Me.ReadDHCP.UseVisualStyleBackColor = True
        '
        'FirewallCheck
        '
        resources.ApplyResources(Me.FirewallCheck, "FirewallCheck")
        Me.FirewallCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.FirewallCheck.Name = "FirewallCheck"
        Me.ToolTip1.SetToolTip(Me.FirewallCheck, resources.GetString("FirewallCheck.ToolTip"))
        Me.FirewallCheck.UseVisualStyleBackColor = True
        '
        'SimpleQueueOnline
        '
        resources.ApplyResources(Me.SimpleQueueOnline, "SimpleQueueOnline")
        Me.SimpleQueueOnline.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleQueueOnline.Name = "SimpleQueueOnline"
        Me.ToolTip1.SetToolTip(Me.SimpleQueueOnline, resources.GetString("SimpleQueueOnline.ToolTip"))
        Me.SimpleQueueOnline.UseVisualStyleBackColor = True
        '
        'OthreNAT
        '
        resources.ApplyResources(Me.OthreNAT, "OthreNAT")
        Me.OthreNAT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OthreNAT.Name = "OthreNAT"
        Me.ToolTip1.SetToolTip(Me.OthreNAT, resources.GetString("OthreNAT.ToolTip"))
        Me.OthreNAT.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 25000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        '
        'AlwaysDynamicAdrLists
        '
        resources.ApplyResources(Me.AlwaysDynamicAdrLists, "AlwaysDynamicAdrLists")
        Me.AlwaysDynamicAdrLists.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AlwaysDynamicAdrLists.Name = "AlwaysDynamicAdrLists"
        Me.ToolTip1.SetToolTip(Me.AlwaysDynamicAdrLists, resources.GetString("AlwaysDynamicAdrLists.ToolTip"))
        Me.AlwaysDynamicAdrLists.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.ToolTip1.SetToolTip(Me.TabControl1, resources.GetString("TabControl1.ToolTip"))
        '
        'TabPage2
        '
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Controls.Add(Me.OtherFirewall)
        Me.TabPage2.Controls.Add(Me.FirewallCheck)
        Me.TabPage2.Controls.Add(Me.ProcessMangle)
        Me.TabPage2.Controls.Add(Me.OthreNAT)
        Me.TabPage2.Controls.Add(Me.NATCheck)
        Me.TabPage2.Controls.Add(Me.OtherMangle)
        Me.TabPage2.Name = "TabPage2"
        Me.ToolTip1.SetToolTip(Me.TabPage2, resources.GetString("TabPage2.ToolTip"))
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'OtherFirewall
        '
        resources.ApplyResources(Me.OtherFirewall, "OtherFirewall")
        Me.OtherFirewall.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OtherFirewall.Name = "OtherFirewall"
        Me.ToolTip1.SetToolTip(Me.OtherFirewall, resources.GetString("OtherFirewall.ToolTip"))
        Me.OtherFirewall.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Controls.Add(Me.RemoveArchivePPP)
        Me.TabPage3.Controls.Add(Me.CreatePPPserv)
        Me.TabPage3.Controls.Add(Me.ProcessPPP)
        Me.TabPage3.Controls.Add(Me.NoWriteGetwayCheck)
        Me.TabPage3.Controls.Add(Me.ProcessPPP2)
        Me.TabPage3.Name = "TabPage3"
        Me.ToolTip1.SetToolTip(Me.TabPage3, resources.GetString("TabPage3.ToolTip"))
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'RemoveArchivePPP
        '
        resources.ApplyResources(Me.RemoveArchivePPP, "RemoveArchivePPP")
        Me.RemoveArchivePPP.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RemoveArchivePPP.Name = "RemoveArchivePPP"
        Me.ToolTip1.SetToolTip(Me.RemoveArchivePPP, resources.GetString("RemoveArchivePPP.ToolTip"))
        Me.RemoveArchivePPP.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Controls.Add(Me.UseSimpleQueues)
        Me.TabPage4.Controls.Add(Me.OtherQueues)
        Me.TabPage4.Controls.Add(Me.SimpleQueueOnline)
        Me.TabPage4.Name = "TabPage4"
        Me.ToolTip1.SetToolTip(Me.TabPage4, resources.GetString("TabPage4.ToolTip"))
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Controls.Add(Me.AlwaysDynamicAdrLists)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Name = "TabPage1"
        Me.ToolTip1.SetToolTip(Me.TabPage1, resources.GetString("TabPage1.ToolTip"))
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Tarifs_Credit)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_OFFClients)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Tarifs)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Tarifs_OFF)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Services)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Groups)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_Turbo)
        Me.GroupBox1.Controls.Add(Me.Address_Lists_CreateFor_DelayedFee)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupBox1, resources.GetString("GroupBox1.ToolTip"))
        '
        'TabPage5
        '
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Controls.Add(Me.ProcessUserManager)
        Me.TabPage5.Controls.Add(Me.ReadHotspot)
        Me.TabPage5.Controls.Add(Me.ProcessRoutes)
        Me.TabPage5.Controls.Add(Me.ReadDHCP)
        Me.TabPage5.Controls.Add(Me.PoolsInMikroTik)
        Me.TabPage5.Controls.Add(Me.ReadARPLiIst)
        Me.TabPage5.Name = "TabPage5"
        Me.ToolTip1.SetToolTip(Me.TabPage5, resources.GetString("TabPage5.ToolTip"))
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ProcessUserManager
        '
        resources.ApplyResources(Me.ProcessUserManager, "ProcessUserManager")
        Me.ProcessUserManager.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProcessUserManager.Name = "ProcessUserManager"
        Me.ToolTip1.SetToolTip(Me.ProcessUserManager, resources.GetString("ProcessUserManager.ToolTip"))
        Me.ProcessUserManager.UseVisualStyleBackColor = True
        '
        'ReadHotspot
        '
        resources.ApplyResources(Me.ReadHotspot, "ReadHotspot")
        Me.ReadHotspot.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ReadHotspot.Name = "ReadHotspot"
        Me.ToolTip1.SetToolTip(Me.ReadHotspot, resources.GetString("ReadHotspot.ToolTip"))
        Me.ReadHotspot.UseVisualStyleBackColor = True
        '
        'MikroBILL_Controlled
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "MikroBILL_Controlled"
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents UseSimpleQueues As System.Windows.Forms.CheckBox
    Friend WithEvents OtherQueues As System.Windows.Forms.CheckBox
    Friend WithEvents ProcessPPP As System.Windows.Forms.CheckBox
    Friend WithEvents NATCheck As System.Windows.Forms.CheckBox
    Friend WithEvents OthreNAT As System.Windows.Forms.CheckBox
    Friend WithEvents SimpleQueueOnline As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FirewallCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReadDHCP As System.Windows.Forms.CheckBox
    Friend WithEvents ReadARPLiIst As System.Windows.Forms.CheckBox
    Friend WithEvents NoWriteGetwayCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_DelayedFee As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Turbo As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Services As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Groups As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Tarifs As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_OFFClients As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Tarifs_Credit As System.Windows.Forms.CheckBox
    Friend WithEvents Address_Lists_CreateFor_Tarifs_OFF As System.Windows.Forms.CheckBox
    Friend WithEvents ProcessPPP2 As System.Windows.Forms.CheckBox
    Friend WithEvents OtherMangle As System.Windows.Forms.CheckBox
    Friend WithEvents CreatePPPserv As System.Windows.Forms.CheckBox
    Friend WithEvents PoolsInMikroTik As System.Windows.Forms.CheckBox
    Friend WithEvents ProcessMangle As System.Windows.Forms.CheckBox
    Friend WithEvents ProcessRoutes As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents OtherFirewall As System.Windows.Forms.CheckBox
    Friend WithEvents AlwaysDynamicAdrLists As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ReadHotspot As System.Windows.Forms.CheckBox
    Friend WithEvents RemoveArchivePPP As System.Windows.Forms.CheckBox
    Friend WithEvents ProcessUserManager As System.Windows.Forms.CheckBox
End Class
End Namespace
