' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity

    ''' <summary>
    ''' The tip of the window's header button, which the code of both consoles shows.
    ''' </summary>
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ActivityList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ЗакрытьСоединениеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Status0 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ВклРаспознаваниеИмёнToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.HideBTN = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.DataText2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.StatusLabel = New System.Windows.Forms.ToolStripLabel()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.РаспознатьХостToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusLabel10 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FilterButton = New System.Windows.Forms.ToolStripButton()
        Me.FilterBar = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.IPText = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.PortText = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.ProtocolText = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.SizeText = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel()
        Me.MoreLess = New System.Windows.Forms.ToolStripDropDownButton()
        Me.БольшеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.МеньшеToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel8 = New System.Windows.Forms.ToolStripLabel()
        Me.HostText = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClearFilter1 = New System.Windows.Forms.PictureBox()
        Me.ClearFilter4 = New System.Windows.Forms.PictureBox()
        Me.ClearFilter3 = New System.Windows.Forms.PictureBox()
        Me.ClearFilter2 = New System.Windows.Forms.PictureBox()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.Top10 = New System.Windows.Forms.ToolStripButton()
        Me.ПередатьВExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader()
        Me.РаспознатьХостToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.WaitPanel = New System.Windows.Forms.Panel()
        Me.WaitLBL = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ПерейтиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.LanListFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ФильтроватьРезультатыToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowList = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader()
        Me.ButtonForCaptionTool = New System.Windows.Forms.Button()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.FastList = New System.Windows.Forms.ListView()
        Me.ColumnHeader14 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader15 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader18 = New System.Windows.Forms.ColumnHeader()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel9 = New System.Windows.Forms.ToolStripLabel()
        Me.MyDate1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel10 = New System.Windows.Forms.ToolStripLabel()
        Me.MyDate2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel11 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel12 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.StatusLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.SmallImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnHeader16 = New System.Windows.Forms.ColumnHeader()
        Me.ShowTx = New System.Windows.Forms.CheckBox()
        Me.ShowRx = New System.Windows.Forms.CheckBox()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.БалансToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.РедактироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаСуткиToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаВсёВремяToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectTimeInterval2 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ЗаСуткиToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаМесяцToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаГодToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗавсёвремяToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаЧасToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаЧасToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПредыдущийГодToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ЗаПредыдущийГодToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.КопироватьToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.КопироватьToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnHeader17 = New System.Windows.Forms.ColumnHeader()
#If Mikrotik Then
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
#End If
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ColumnHeader19 = New System.Windows.Forms.ColumnHeader()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton16 = New System.Windows.Forms.ToolStripButton()
        Me.ColumnHeader20 = New System.Windows.Forms.ColumnHeader()
        Me.WhoisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WhoisToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Period = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ДеньToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.МесяцToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
#If Not Mikrotik Then
        ' The remote console's window holds its tabs in a panel; its other controls (a column, three
        ' menu items) no code of the window uses, and their place is not known.
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.ColumnHeader21 = New System.Windows.Forms.ColumnHeader()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.MainPanel.Name = "MainPanel"
        Me.ColumnHeader21.Name = "ColumnHeader21"
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Controls.Add(Me.TabControl1)
#End If
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.WaitPanel.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.FilterBar.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.SuspendLayout()
        Me.ActivityList.Name = "ActivityList"
        Me.ColumnHeader1.Name = "ColumnHeader1"
        Me.ColumnHeader2.Name = "ColumnHeader2"
        Me.ColumnHeader3.Name = "ColumnHeader3"
        Me.ColumnHeader4.Name = "ColumnHeader4"
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ЗакрытьСоединениеToolStripMenuItem.Name = "ЗакрытьСоединениеToolStripMenuItem"
        Me.Status0.Name = "Status0"
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ВклРаспознаваниеИмёнToolStripMenuItem.Name = "ВклРаспознаваниеИмёнToolStripMenuItem"
        Me.ColumnHeader5.Name = "ColumnHeader5"
        Me.HideBTN.Name = "HideBTN"
        Me.TabControl1.Name = "TabControl1"
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage2.Name = "TabPage2"
        Me.ColumnHeader6.Name = "ColumnHeader6"
        Me.ColumnHeader7.Name = "ColumnHeader7"
        Me.ColumnHeader8.Name = "ColumnHeader8"
        Me.ColumnHeader9.Name = "ColumnHeader9"
        Me.ColumnHeader10.Name = "ColumnHeader10"
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.DataText1.Name = "DataText1"
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.DataText2.Name = "DataText2"
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToExcel.Name = "ToExcel"
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel1.Name = "StatusLabel1"
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.РаспознатьХостToolStripMenuItem.Name = "РаспознатьХостToolStripMenuItem"
        Me.StatusLabel10.Name = "StatusLabel10"
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.FilterButton.Name = "FilterButton"
        Me.FilterBar.Name = "FilterBar"
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.IPText.Name = "IPText"
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.PortText.Name = "PortText"
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ProtocolText.Name = "ProtocolText"
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.SizeText.Name = "SizeText"
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.MoreLess.Name = "MoreLess"
        Me.БольшеToolStripMenuItem.Name = "БольшеToolStripMenuItem"
        Me.МеньшеToolStripMenuItem.Name = "МеньшеToolStripMenuItem"
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripLabel8.Name = "ToolStripLabel8"
        Me.HostText.Name = "HostText"
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ClearFilter1.Name = "ClearFilter1"
        Me.ClearFilter4.Name = "ClearFilter4"
        Me.ClearFilter3.Name = "ClearFilter3"
        Me.ClearFilter2.Name = "ClearFilter2"
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.Top10.Name = "Top10"
        Me.ПередатьВExcelToolStripMenuItem.Name = "ПередатьВExcelToolStripMenuItem"
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ColumnHeader11.Name = "ColumnHeader11"
        Me.ColumnHeader12.Name = "ColumnHeader12"
        Me.РаспознатьХостToolStripMenuItem1.Name = "РаспознатьХостToolStripMenuItem1"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.WaitPanel.Name = "WaitPanel"
        Me.WaitLBL.Name = "WaitLBL"
        Me.Label1.Name = "Label1"
        Me.ПерейтиToolStripMenuItem.Name = "ПерейтиToolStripMenuItem"
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.LanListFilter.Name = "LanListFilter"
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ФильтроватьРезультатыToolStripMenuItem.Name = "ФильтроватьРезультатыToolStripMenuItem"
        Me.FlowList.Name = "FlowList"
        Me.ColumnHeader13.Name = "ColumnHeader13"
        Me.ButtonForCaptionTool.Name = "ButtonForCaptionTool"
        Me.TabPage3.Name = "TabPage3"
        Me.FastList.Name = "FastList"
        Me.ColumnHeader14.Name = "ColumnHeader14"
        Me.ColumnHeader15.Name = "ColumnHeader15"
        Me.ColumnHeader18.Name = "ColumnHeader18"
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripLabel9.Name = "ToolStripLabel9"
        Me.MyDate1.Name = "MyDate1"
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripLabel10.Name = "ToolStripLabel10"
        Me.MyDate2.Name = "MyDate2"
        Me.ToolStripButton10.Name = "ToolStripButton10"
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripButton11.Name = "ToolStripButton11"
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripButton12.Name = "ToolStripButton12"
        Me.ToolStripLabel11.Name = "ToolStripLabel11"
        Me.ToolStripLabel12.Name = "ToolStripLabel12"
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.TabControl2.Name = "TabControl2"
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage6.Name = "TabPage6"
        Me.StatusLabel3.Name = "StatusLabel3"
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ColumnHeader16.Name = "ColumnHeader16"
        Me.ShowTx.Name = "ShowTx"
        Me.ShowRx.Name = "ShowRx"
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.БалансToolStripMenuItem1.Name = "БалансToolStripMenuItem1"
        Me.РедактироватьToolStripMenuItem.Name = "РедактироватьToolStripMenuItem"
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.SelectTimeInterval.Name = "SelectTimeInterval"
        Me.ЗаСуткиToolStripMenuItem.Name = "ЗаСуткиToolStripMenuItem"
        Me.ЗаМесяцToolStripMenuItem.Name = "ЗаМесяцToolStripMenuItem"
        Me.ЗаГодToolStripMenuItem.Name = "ЗаГодToolStripMenuItem"
        Me.ЗаВсёВремяToolStripMenuItem.Name = "ЗаВсёВремяToolStripMenuItem"
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.SelectTimeInterval2.Name = "SelectTimeInterval2"
        Me.ЗаСуткиToolStripMenuItem2.Name = "ЗаСуткиToolStripMenuItem2"
        Me.ЗаМесяцToolStripMenuItem2.Name = "ЗаМесяцToolStripMenuItem2"
        Me.ЗаГодToolStripMenuItem2.Name = "ЗаГодToolStripMenuItem2"
        Me.ЗавсёвремяToolStripMenuItem2.Name = "ЗавсёвремяToolStripMenuItem2"
        Me.ЗаЧасToolStripMenuItem.Name = "ЗаЧасToolStripMenuItem"
        Me.ЗаЧасToolStripMenuItem2.Name = "ЗаЧасToolStripMenuItem2"
        Me.ЗаПредыдущийГодToolStripMenuItem.Name = "ЗаПредыдущийГодToolStripMenuItem"
        Me.ЗаПредыдущийГодToolStripMenuItem1.Name = "ЗаПредыдущийГодToolStripMenuItem1"
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripButton13.Name = "ToolStripButton13"
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripButton14.Name = "ToolStripButton14"
        Me.КопироватьToolStripMenuItem.Name = "КопироватьToolStripMenuItem"
        Me.КопироватьToolStripMenuItem1.Name = "КопироватьToolStripMenuItem1"
        Me.ColumnHeader17.Name = "ColumnHeader17"
        Me.ColumnHeader19.Name = "ColumnHeader19"
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripButton15.Name = "ToolStripButton15"
        Me.ToolStripButton16.Name = "ToolStripButton16"
        Me.ColumnHeader20.Name = "ColumnHeader20"
        Me.WhoisToolStripMenuItem.Name = "WhoisToolStripMenuItem"
        Me.WhoisToolStripMenuItem1.Name = "WhoisToolStripMenuItem1"
        Me.Period.Name = "Period"
        Me.ДеньToolStripMenuItem.Name = "ДеньToolStripMenuItem"
        Me.МесяцToolStripMenuItem.Name = "МесяцToolStripMenuItem"
        Me.ActivityList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.ActivityList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActivityList.FullRowSelect = True
        Me.ActivityList.HideSelection = False
        Me.ActivityList.View = System.Windows.Forms.View.Details
        Me.ActivityList.VirtualMode = True
        Me.ActivityList.AllowDrop = True
        Me.FlowList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader16, Me.ColumnHeader17, Me.ColumnHeader19})
        Me.FlowList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowList.FullRowSelect = True
        Me.FlowList.HideSelection = False
        Me.FlowList.View = System.Windows.Forms.View.Details
        Me.FlowList.VirtualMode = True
        Me.FlowList.AllowDrop = True
        Me.FastList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader18, Me.ColumnHeader20})
        Me.FastList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FastList.FullRowSelect = True
        Me.FastList.HideSelection = False
        Me.FastList.View = System.Windows.Forms.View.Details
        Me.FastList.VirtualMode = True
        Me.FastList.AllowDrop = True
        Me.FlowList.AllowColumnReorder = True
        Me.ActivityList.ContextMenuStrip = Me.ContextMenuStrip1
        Me.FlowList.ContextMenuStrip = Me.ContextMenuStrip2
        Me.FastList.ContextMenuStrip = Me.ContextMenuStrip3
        Me.ActivityList.SmallImageList = Me.SmallImageList2
        Me.FlowList.SmallImageList = Me.SmallImageList
        Me.FastList.SmallImageList = Me.SmallImageList2
        Me.FastList.Dock = System.Windows.Forms.DockStyle.Top
        Me.FastList.Height = 200
        Me.SmallImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.SmallImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.SmallImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.SmallImageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ВклРаспознаваниеИмёнToolStripMenuItem})
        Me.MoreLess.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.БольшеToolStripMenuItem, Me.МеньшеToolStripMenuItem})
        Me.SelectTimeInterval.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem, Me.ЗаСуткиToolStripMenuItem, Me.ЗаМесяцToolStripMenuItem, Me.ЗаГодToolStripMenuItem, Me.ЗаПредыдущийГодToolStripMenuItem, Me.ЗаВсёВремяToolStripMenuItem})
        Me.SelectTimeInterval2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗаЧасToolStripMenuItem2, Me.ЗаСуткиToolStripMenuItem2, Me.ЗаМесяцToolStripMenuItem2, Me.ЗаГодToolStripMenuItem2, Me.ЗаПредыдущийГодToolStripMenuItem1, Me.ЗавсёвремяToolStripMenuItem2})
        Me.Period.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ДеньToolStripMenuItem, Me.МесяцToolStripMenuItem})
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ЗакрытьСоединениеToolStripMenuItem, Me.ToolStripMenuItem1, Me.РаспознатьХостToolStripMenuItem1, Me.WhoisToolStripMenuItem1, Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11})
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.РаспознатьХостToolStripMenuItem, Me.WhoisToolStripMenuItem, Me.ToolStripMenuItem2, Me.ПерейтиToolStripMenuItem, Me.РедактироватьToolStripMenuItem, Me.БалансToolStripMenuItem1, Me.ToolStripMenuItem3, Me.ФильтроватьРезультатыToolStripMenuItem, Me.КопироватьToolStripMenuItem1, Me.ToolStripMenuItem5, Me.ПередатьВExcelToolStripMenuItem, Me.ToolStripMenuItem12})
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.КопироватьToolStripMenuItem, Me.ToolStripMenuItem13})
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton6, Me.ToolStripSeparator3, Me.ToolStripDropDownButton1, Me.ToolStripSeparator9, Me.ToolStripButton7})
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.DataText1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.DataText2, Me.ToolStripButton2, Me.SelectTimeInterval, Me.ToolStripSeparator1, Me.ToolStripButton3, Me.ToolStripSeparator2, Me.FilterButton, Me.LanListFilter, Me.ToolStripSeparator12, Me.Top10, Me.ToExcel, Me.ToolStripButton13, Me.ToolStripButton5, Me.ToolStripButton4, Me.ToolStripSeparator11, Me.ToolStripButton15, Me.ToolStripButton16, Me.ToolStripSeparator19})
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.FilterBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.IPText, Me.ToolStripSeparator4, Me.ToolStripLabel4, Me.PortText, Me.ToolStripSeparator5, Me.ToolStripLabel5, Me.ProtocolText, Me.ToolStripSeparator6, Me.ToolStripLabel6, Me.MoreLess, Me.SizeText, Me.ToolStripLabel7, Me.ToolStripSeparator7, Me.ToolStripLabel8, Me.HostText, Me.ToolStripSeparator8})
        Me.FilterBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton8, Me.ToolStripSeparator13, Me.ToolStripLabel9, Me.MyDate1, Me.ToolStripButton9, Me.ToolStripLabel10, Me.MyDate2, Me.ToolStripButton10, Me.SelectTimeInterval2, Me.Period, Me.ToolStripSeparator14, Me.ToolStripButton11, Me.ToolStripSeparator15, Me.ToolStripButton12, Me.ToolStripButton14, Me.ToolStripSeparator16})
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Status0, Me.ToolStripSeparator10, Me.StatusLabel, Me.StatusLabel1, Me.StatusLabel10, Me.StatusLabel3, Me.ToolStripLabel11, Me.ToolStripLabel12, Me.ToolStripSeparator17, Me.ToolStripSeparator18})
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip3.AllowDrop = True
        Me.DataText1.AutoSize = False
        Me.DataText1.Size = New System.Drawing.Size(100, 25)
        Me.DataText1.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.DataText2.AutoSize = False
        Me.DataText2.Size = New System.Drawing.Size(100, 25)
        Me.DataText2.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.IPText.AutoSize = False
        Me.IPText.Size = New System.Drawing.Size(100, 25)
        Me.IPText.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.PortText.AutoSize = False
        Me.PortText.Size = New System.Drawing.Size(100, 25)
        Me.PortText.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.SizeText.AutoSize = False
        Me.SizeText.Size = New System.Drawing.Size(100, 25)
        Me.SizeText.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.HostText.AutoSize = False
        Me.HostText.Size = New System.Drawing.Size(100, 25)
        Me.HostText.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.MyDate1.AutoSize = False
        Me.MyDate1.Size = New System.Drawing.Size(100, 25)
        Me.MyDate1.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.MyDate2.AutoSize = False
        Me.MyDate2.Size = New System.Drawing.Size(100, 25)
        Me.MyDate2.TextBox.MinimumSize = New System.Drawing.Size(100, 0)
        Me.ProtocolText.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ProtocolText.Items.AddRange(New Object() {"-", "ICMP", "IGMP", "GGP", "IP-ENCAP", "ST", "TCP", "EGP", "PUP", "UDP", "HMP", "XNS-IDP", "RDP", "ISO-TP4", "XTP", "DDP", "IDPR-CMTP", "GRE", "IPSEC-ESP", "IPSEC-AH", "RSPF", "VMTP", "OSPF", "IPIP", "ENCAP", "IPX-IN-IP", "VRRP", "SM"})
        Me.ToolStripButton6.AllowDrop = True
        Me.ToolStripButton7.AllowDrop = True
        Me.ToolStripButton3.AllowDrop = True
        Me.ToolStripButton11.AllowDrop = True
        Me.ClearFilter1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter1.Size = New System.Drawing.Size(16, 16)
        Me.ClearFilter1.Visible = False
        Me.ClearFilter2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter2.Size = New System.Drawing.Size(16, 16)
        Me.ClearFilter2.Visible = False
        Me.ClearFilter3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter3.Size = New System.Drawing.Size(16, 16)
        Me.ClearFilter3.Visible = False
        Me.ClearFilter4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClearFilter4.Size = New System.Drawing.Size(16, 16)
        Me.ClearFilter4.Visible = False
        Me.WaitLBL.AutoSize = True
        Me.WaitLBL.Location = New System.Drawing.Point(12, 12)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 40)
        Me.WaitPanel.Controls.Add(Me.WaitLBL)
        Me.WaitPanel.Controls.Add(Me.Label1)
        Me.WaitPanel.Size = New System.Drawing.Size(300, 80)
        Me.WaitPanel.Location = New System.Drawing.Point(250, 200)
        Me.WaitPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.WaitPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.WaitPanel.Visible = False
        Me.ShowRx.AutoSize = True
        Me.ShowRx.Checked = True
        Me.ShowRx.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowRx.Location = New System.Drawing.Point(640, 3)
        Me.ShowTx.AutoSize = True
        Me.ShowTx.Checked = True
        Me.ShowTx.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowTx.Location = New System.Drawing.Point(700, 3)
        Me.HideBTN.Size = New System.Drawing.Size(24, 24)
        Me.HideBTN.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HideBTN.Location = New System.Drawing.Point(770, 520)
        Me.ButtonForCaptionTool.Size = New System.Drawing.Size(1, 1)
        Me.ButtonForCaptionTool.Location = New System.Drawing.Point(0, 0)
        Me.ButtonForCaptionTool.TabStop = False
        Me.TabPage1.Controls.Add(Me.ActivityList)
        Me.TabPage1.Controls.Add(Me.ToolStrip3)
        Me.TabPage2.Controls.Add(Me.FlowList)
        Me.TabPage2.Controls.Add(Me.ClearFilter1)
        Me.TabPage2.Controls.Add(Me.ClearFilter2)
        Me.TabPage2.Controls.Add(Me.ClearFilter3)
        Me.TabPage2.Controls.Add(Me.ClearFilter4)
        Me.TabPage2.Controls.Add(Me.FilterBar)
        Me.TabPage2.Controls.Add(Me.ToolStrip2)
        Me.TabPage5.AllowDrop = True
        Me.TabPage6.AllowDrop = True
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPage3.Controls.Add(Me.ShowRx)
        Me.TabPage3.Controls.Add(Me.ShowTx)
        Me.TabPage3.Controls.Add(Me.TabControl2)
        Me.TabPage3.Controls.Add(Me.FastList)
        Me.TabPage3.Controls.Add(Me.ToolStrip4)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
#If Mikrotik Then
        Me.Timer1.Interval = 1000
#End If
        Me.Timer2.Interval = 1000
        Me.ClientSize = New System.Drawing.Size(800, 550)
        Me.Controls.Add(Me.ButtonForCaptionTool)
        Me.Controls.Add(Me.HideBTN)
        Me.Controls.Add(Me.WaitPanel)
#If Mikrotik Then
        Me.Controls.Add(Me.TabControl1)
#Else
        Me.Controls.Add(Me.MainPanel)
#End If
        Me.Controls.Add(Me.ToolStrip1)
        Me.KeyPreview = True
        Me.Name = "Activity"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip3.PerformLayout()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.FilterBar.ResumeLayout(False)
        Me.FilterBar.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.WaitPanel.ResumeLayout(False)
        Me.WaitPanel.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabControl2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabControl1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
