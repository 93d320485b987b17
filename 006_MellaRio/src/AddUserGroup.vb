' Declares the controls of a Windows Forms dialog as WithEvents fields, then a few plain fields
' for the dialog's working state: a parent identifier, lists of IP ranges, linked identifiers,
' RADIUS attribute entries and master identifiers, plus flags and a private string. Most inputs
' come as a Label next to a TextBox, ComboBox or CheckBox, and a long run of Linked combo boxes
' each comes with a Button and a Label. Every field starts at its type's default. Lists and object
' fields are Nothing and flags are False until some code assigns them.
Imports System.Runtime.InteropServices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AddUserGroup
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because of WithEvents, methods can bind to these controls with Handles clauses. Assigning a
    ''' different control to one of these fields moves those handlers to the new instance, and
    ''' setting it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents Label49 As Label
    Friend WithEvents PoolCombo2 As ComboBox
    Friend WithEvents Label41 As Label
    Friend WithEvents PoolCombo As ComboBox
    Friend WithEvents Label15 As Label
    Friend WithEvents DefInterface As ComboBox
    ''' <summary>
    ''' Friend access lets any code in the same assembly reach these controls, not only the form's
    ''' own methods.
    ''' </summary>
    Friend WithEvents CButton As Button
    Friend WithEvents OkButtonMain As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents NameText As TextBox
    ''' <summary>
    ''' A ToolTip is a component rather than a control, so it never sits in a Controls collection
    ''' and has no place in the form's layout.
    ''' </summary>
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents AutoAdd As CheckBox
    Friend WithEvents BlockWithoutAgent As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents AutoAddPanel As Panel
    Friend WithEvents AddOnlyOnCreate As CheckBox
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents ToolStripButton5 As ToolStripButton
    Friend WithEvents ToolStripButton6 As ToolStripButton
    ''' <summary>
    ''' A ListView shows ColumnHeader objects only once they are added to its Columns collection.
    ''' Declaring ColumnHeader1 and ColumnHeader2 here does not attach them by itself.
    ''' </summary>
    Friend WithEvents IPsList As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    ''' <summary>
    ''' A ContextMenuStrip appears only when it is assigned to a control's ContextMenuStrip property
    ''' or shown explicitly. The menu item and separator fields that follow are separate objects
    ''' until they are added to its Items.
    ''' </summary>
    Friend WithEvents IPContext As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem9 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents ContractPreffix As TextBox
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents PPPprofile As ComboBox
    Friend WithEvents PersButton As Button
    Friend WithEvents NoWriteGetwayCheck As CheckBox
    Friend WithEvents InputTrafWithOutput As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents PPPprofile2 As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents ChangePortStatus As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents DHCP_Servers As ComboBox
    Friend WithEvents GetUsersFirstMAC As CheckBox
    Friend WithEvents TelnetBox As GroupBox
    Friend WithEvents Label37 As Label
    Friend WithEvents OffCommands As TextBox
    Friend WithEvents Label43 As Label
    Friend WithEvents OnCommands As TextBox
    Friend WithEvents Label55 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents TelnetConnectionsList As ComboBox
    Friend WithEvents Label56 As Label
    Friend WithEvents Label57 As Label
    Friend WithEvents UseTelnet As CheckBox
    Friend WithEvents GroupBox10 As GroupBox
    Friend WithEvents AbsoluteSpeed As CheckBox
    Friend WithEvents TotalSpeed As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TotalSpeedProz As TextBox
    Friend WithEvents AbsoluteSpeedProz As TextBox
    Friend WithEvents AbsoluteSpeedType As ComboBox
    Friend WithEvents PersonalWebAuth As CheckBox
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents ScriptBox As GroupBox
    Friend WithEvents ScriptsList2 As ComboBox
    Friend WithEvents Label68 As Label
    Friend WithEvents AddScript2 As Button
    Friend WithEvents ScriptsList1 As ComboBox
    Friend WithEvents Label67 As Label
    Friend WithEvents UseScript As CheckBox
    Friend WithEvents Label36 As Label
    ''' <summary>
    ''' Each TabPage must be in a TabControl's TabPages collection to be shown, and TabControl1 and
    ''' TabControl2 are independent tab sets.
    ''' </summary>
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents Label8 As Label
    Friend WithEvents LinkedLiqpay As ComboBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents OutInterface2 As ComboBox
    Friend WithEvents UseInterfaceSpeedLimit As CheckBox
    Friend WithEvents InfineteAdrList As CheckBox
    Friend WithEvents WriteToACL As CheckBox
    Friend WithEvents Label76 As Label
    Friend WithEvents Information As TextBox
    Friend WithEvents DownPanel As Panel
    Friend WithEvents Label28 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LinkedYandex As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TotalQueueType As ComboBox
    Friend WithEvents UseClientID As CheckBox
    Friend WithEvents SyncToUserManager As CheckBox
    Friend WithEvents UserManagerCustomer As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Button4 As Button
    Friend WithEvents GroupsManagerStart As Button
    Friend WithEvents GroupBox11 As GroupBox
    Friend WithEvents SpeedPanel As Panel
    Friend WithEvents TxText As TextBox
    Friend WithEvents RxText As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TimeList As ListView
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents TimeContext As ContextMenuStrip
    ''' <summary>
    ''' Cyrillic identifiers are valid Visual Basic names. Renaming one of these fields means
    ''' updating every Handles clause and reference that uses the old name, because WithEvents
    ''' binding goes through the field name.
    ''' </summary>
    Friend WithEvents ДобавитьИнтервалToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents УдалитьИнтервалToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ОграниченияСкоростиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TimeCheck As CheckBox
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripButton2 As ToolStripButton
    Friend WithEvents ToolStripButton3 As ToolStripButton
    Friend WithEvents ColumnHeader7 As ColumnHeader
    Friend WithEvents LimitsOnOFF As CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button6 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents TabPanel1 As Panel
    Friend WithEvents TabPanel2 As Panel
    Friend WithEvents TabPanel3 As Panel
    Friend WithEvents TabPanel5 As Panel
    Friend WithEvents Label12 As Label
    Friend WithEvents ParentSMSCard As ComboBox
    Friend WithEvents NoDHCPandARPForPPP As CheckBox
    Friend WithEvents MainPanel As Panel
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents TabPanel4 As Panel
    Friend WithEvents Button7 As Button
    Friend WithEvents LinkedPayeer As ComboBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Button8 As Button
    Friend WithEvents LinkedOnpay As ComboBox
    Friend WithEvents Label14 As Label
    Friend WithEvents Button9 As Button
    Friend WithEvents LinkedVivaWallet As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Button10 As Button
    Friend WithEvents LinkedYaKassa As ComboBox
    Friend WithEvents Label17 As Label
    Friend WithEvents Button11 As Button
    Friend WithEvents LinkedSberbank As ComboBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Button12 As Button
    Friend WithEvents LinkedTinkoff As ComboBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    ''' <summary>
    ''' LinkedQiwiBOX is a TextBox, while every other Linked control declared here is a ComboBox. It
    ''' therefore takes typed text rather than a choice from a list, and its value is read from
    ''' Text, not from a selected item.
    ''' </summary>
    Friend WithEvents LinkedQiwiBOX As TextBox
    Friend WithEvents Button13 As Button
    Friend WithEvents LinkedPayPlug As ComboBox
    Friend WithEvents Label21 As Label
    Friend WithEvents Button14 As Button
    Friend WithEvents LinkedROBOKASSA As ComboBox
    Friend WithEvents Label22 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents ParentTelegramCard As ComboBox
    Friend WithEvents Button15 As Button
    Friend WithEvents LinkedProdamus As ComboBox
    Friend WithEvents Label24 As Label
    Friend WithEvents SetInterfaceIP As CheckBox
    Friend WithEvents Button24 As Button
    Friend WithEvents LinkedRNKB As ComboBox
    Friend WithEvents Label40 As Label
    Friend WithEvents Button25 As Button
    Friend WithEvents LinkedPSB As ComboBox
    Friend WithEvents Label42 As Label
    Friend WithEvents Button26 As Button
    Friend WithEvents LinkedAlphabank As ComboBox
    Friend WithEvents Label44 As Label
    Friend WithEvents Button27 As Button
    Friend WithEvents LinkedPayAnyway As ComboBox
    Friend WithEvents Label45 As Label
    Friend WithEvents Button28 As Button
    Friend WithEvents LinkedPayKeeper As ComboBox
    Friend WithEvents Label46 As Label
    ''' <summary>
    ''' A LinkLabel adds a LinkClicked event to an ordinary label. PoolLabel, PoolLabel2,
    ''' OutInterface2Label, DefInterfaceLabel and DHCP_ServersLabel are the only LinkLabel fields
    ''' here, and their names match the PoolCombo, PoolCombo2, OutInterface2, DefInterface and
    ''' DHCP_Servers inputs.
    ''' </summary>
    Friend WithEvents PoolLabel2 As LinkLabel
    Friend WithEvents PoolLabel As LinkLabel
    Friend WithEvents OutInterface2Label As LinkLabel
    Friend WithEvents DefInterfaceLabel As LinkLabel
    Friend WithEvents DHCP_ServersLabel As LinkLabel
    Friend WithEvents TabControl2 As TabControl
    Friend WithEvents TabPage7 As TabPage
    Friend WithEvents TabPage8 As TabPage
    Friend WithEvents PayPanel As Panel
    Friend WithEvents ReceiptPanel As Panel
    Friend WithEvents Button29 As Button
    Friend WithEvents LinkedKITterminalFA As ComboBox
    Friend WithEvents Label47 As Label
    Friend WithEvents CustomGateway As TextBox
    Friend WithEvents UseCustomGateway As CheckBox
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents Button30 As Button
    Friend WithEvents LinkedGreeceGov As ComboBox
    Friend WithEvents Label48 As Label
    Friend WithEvents Button31 As Button
    Friend WithEvents LinkedSelfWork As ComboBox
    Friend WithEvents Label50 As Label
    Friend WithEvents Button32 As Button
    Friend WithEvents LinkedCryptoCloud As ComboBox
    Friend WithEvents Label51 As Label
    Friend WithEvents Button33 As Button
    Friend WithEvents LinkedPrivat24 As ComboBox
    Friend WithEvents Label52 As Label
    Friend WithEvents Button34 As Button
    Friend WithEvents LinkedOzon As ComboBox
    Friend WithEvents Label53 As Label
    Friend WithEvents Button35 As Button
    Friend WithEvents LinkedModulKassa As ComboBox
    Friend WithEvents Label54 As Label
    Friend WithEvents Label58 As Label
    Friend WithEvents ParentMaxCard As ComboBox

    ''' <summary>
    ''' CtrlDown is an instance Boolean that starts False, so each open dialog keeps its own value
    ''' rather than sharing one.
    ''' </summary>
    Friend CtrlDown As Boolean
    ''' <summary>
    ''' ParentGUID is a Long, so any read before assignment sees 0.
    ''' </summary>
    Friend ParentGUID As Long
    ''' <summary>
    ''' These fields are declared without New, so MyIPRanges, LinkedCashiers and LinkedTIKs stay
    ''' Nothing until assigned. Calling Add, Count or For Each on one of them before that raises a
    ''' NullReferenceException.
    ''' </summary>
    Friend MyIPRanges As List(Of IPRange)
    Friend LinkedCashiers As List(Of Long)
    Friend LinkedTIKs As List(Of Long)


    ''' <summary>
    ''' NowClosing is the only Public field here. The class itself is Friend, though, so the field
    ''' is still reachable only within the assembly, the same as the Friend fields.
    ''' </summary>
    Public NowClosing As Boolean


    ''' <summary>
    ''' RADIUS_Attributes and MastersGUIDs are declared without New like the lists above, so they
    ''' are Nothing until assigned. The element type is the RADIUS_Attribute_Info type nested in
    ''' Settings.
    ''' </summary>
    Friend RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)
    Friend MastersGUIDs As List(Of Long)

    Friend DL As DayPrior
    Friend ML As MonthLims
    ''' <summary>
    ''' NoTariffString is Private, so only this class can read or set it. Like any String field it
    ''' starts as Nothing until it is assigned.
    ''' </summary>
    Private NoTariffString As String


End Class
