' Declares a Windows Forms form's controls along with the state it keeps between events: ID lists,
' paired service ID lists, per-language text arrays, two Boolean grids, three bitmap and graphics
' pairs, and a set of flags and counters. Each field of a Windows Forms type is Friend WithEvents,
' so Handles clauses in this class can attach to it and other code in the assembly can reach it
' directly. None of the other state has an initializer here. Lists, arrays, strings and object
' references therefore start as Nothing, and numbers and flags start at zero or False. Controls
' raise events as soon as their values are set, so whatever fills the form has to assign or size
' this state before the first handler reads it.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls. Assigning another instance moves
    ''' those handlers to it, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OkButtonMain As System.Windows.Forms.Button
    Friend WithEvents UsrLbl As System.Windows.Forms.Label
    ''' <summary>
    ''' TextBox.Text is an empty string, not Nothing, when the box is blank, so Len or .Length on it
    ''' does not throw. Converting that text with CDec, CLng or CInt does throw InvalidCastException
    ''' for blank or non-numeric input.
    ''' </summary>
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' Visual Basic conversion functions read numbers in the current culture. CDec("1,5") gives 1.5
    ''' where the comma is the decimal separator and 15 where it is a group separator, so the same
    ''' typed text can give different amounts on different machines.
    ''' </summary>
    Friend WithEvents TrafCost As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly, without Invoke.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DayCost As System.Windows.Forms.TextBox
    ''' <summary>
    ''' While no entry is chosen, ComboBox.SelectedIndex is -1 and SelectedItem is Nothing, so
    ''' reading Items(SelectedIndex) in that state throws ArgumentOutOfRangeException.
    ''' </summary>
    Friend WithEvents DayOrMonth As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Container.Dispose disposes every component placed in the container, so components added here
    ''' share its lifetime.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' One ToolTip serves many controls. SetToolTip stores one text per control, and GetToolTip
    ''' returns an empty string for a control that has none.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CreditText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL0 As System.Windows.Forms.Label
    Friend WithEvents PayOptions As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL3 As System.Windows.Forms.Label
    ''' <summary>
    ''' Decimal has no binary rounding, so 0.1 + 0.2 is exactly 0.3 as Decimal but not as Double.
    ''' Text read with CDbl instead of CDec can therefore pick up small errors in amounts.
    ''' </summary>
    Friend WithEvents StartBal As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL1 As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' CheckedChanged fires whenever Checked changes, including assignments made in code. A handler
    ''' therefore runs while stored values are being loaded into the form, not only on user clicks.
    ''' </summary>
    Friend WithEvents TurboEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents CreditProz As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents PayIfstoped As System.Windows.Forms.CheckBox
    Friend WithEvents DelayedFeeEnable As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' SelectedItems is empty when nothing is selected, so SelectedItems(0) throws
    ''' ArgumentOutOfRangeException unless Count is checked first.
    ''' </summary>
    Friend WithEvents TimeList As System.Windows.Forms.ListView
    ''' <summary>
    ''' In a ListView the item's own text is SubItems(0), so the column at position n reads from
    ''' SubItems(n). Asking for a subitem index that was never added throws rather than returning
    ''' empty text.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TimeCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TxText As System.Windows.Forms.TextBox
    Friend WithEvents RxText As System.Windows.Forms.TextBox
    Friend WithEvents LimitsBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents LimitsOnOFF As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ContextMenuStrip.SourceControl returns the control whose right-click opened the menu, so one
    ''' menu's handlers can tell which control they act on.
    ''' </summary>
    Friend WithEvents TimeContext As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Visual Basic identifiers may contain any Unicode letters, so these Cyrillic names compile as
    ''' they are and must be referenced with exactly this spelling.
    ''' </summary>
    Friend WithEvents ДобавитьИнтервалToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УдалитьИнтервалToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator only draws a divider and cannot be selected or clicked by the user.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ОграниченияСкоростиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents BurstTime As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents BurstProz As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents PriorityBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL2 As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents AutoAddClients As System.Windows.Forms.CheckBox
    Friend WithEvents CallerID As System.Windows.Forms.CheckBox
    Friend WithEvents CallerIdPanel As System.Windows.Forms.Panel
    Friend WithEvents CallerIDMode As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents UsersCount As System.Windows.Forms.Label
    Friend WithEvents TrafCostOut As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    ''' <summary>
    ''' ToolStrip items are ToolStripItem objects, not Controls. They live in ToolStrip1.Items, and
    ''' a search that walks Controls collections never reaches them.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents ChangeTarifCost As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Control.Visible reads False for any control on a tab page that is not currently shown, even
    ''' if its own Visible was set to True, because Visible also reflects the control's parents.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' With AutoCheck on, RadioButtons exclude each other only within one parent container. Buttons
    ''' placed in separate panels or group boxes each keep their own checked button.
    ''' </summary>
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents GroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' ImageList stores its images resized to ImageSize, which is 16 by 16 pixels by default. Items
    ''' refer to those images by index or key, and an ImageIndex of -1 shows no image.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ChangeTarifTerms2 As System.Windows.Forms.TextBox
    Friend WithEvents CurrLBL As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TarifDescr As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents PoolCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PayTime As System.Windows.Forms.ComboBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL5 As System.Windows.Forms.Label
    Friend WithEvents PortPay As System.Windows.Forms.TextBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents PartPay As System.Windows.Forms.CheckBox
    Friend WithEvents ResetTrafficAfterSetTarif As System.Windows.Forms.CheckBox
    Friend WithEvents ContractPreffix As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    ''' <summary>
    ''' Setting Enabled to False on a Panel greys out every child inside it. While the parent is
    ''' disabled, each child also reports Enabled as False, whatever its own setting.
    ''' </summary>
    Friend WithEvents TikPanel As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents PoolCombo2 As System.Windows.Forms.ComboBox
    Friend WithEvents GetoutAfterPeriod As System.Windows.Forms.CheckBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents DefInterface As System.Windows.Forms.ComboBox
    Friend WithEvents FreeTraf As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents BlockedSpeed As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents BlockWithoutAgent As System.Windows.Forms.CheckBox
    Friend WithEvents IPsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents IPContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PPPprofile As System.Windows.Forms.ComboBox
    Friend WithEvents NoWriteGetwayCheck As System.Windows.Forms.CheckBox
    Friend WithEvents InputTrafWithOutput As System.Windows.Forms.CheckBox
    Friend WithEvents PPPprofile2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents AfterChangeTarifUseRecalculate As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox

    Friend WithEvents RefreshIP As System.Windows.Forms.CheckBox
    Friend WithEvents SelectCashiers As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    ''' <summary>
    ''' CDate and Date.Parse read dates in the order the current culture uses. For example, "03/04"
    ''' means 3 April under day-first settings and 4 March under month-first ones, with the year
    ''' taken as the current one.
    ''' </summary>
    Friend WithEvents TarifFeeDate As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents DatePanel As System.Windows.Forms.Panel
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents UseTelnet As System.Windows.Forms.CheckBox
    Friend WithEvents TelnetBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    ''' <summary>
    ''' If Multiline is on, the Lines property splits Text at line breaks into a string array. A
    ''' trailing newline adds a final empty element, so "a" followed by CR LF gives two lines, "a"
    ''' and "".
    ''' </summary>
    Friend WithEvents OffCommands As System.Windows.Forms.TextBox
    Friend WithEvents OnCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents PersButton As System.Windows.Forms.Button
    ''' <summary>
    ''' In the default DropDown style a ComboBox accepts typed text, so Text can hold a value that
    ''' matches no item while SelectedIndex is -1. Only the DropDownList style limits the value to
    ''' Items.
    ''' </summary>
    Friend WithEvents TelnetConnectionsList As System.Windows.Forms.ComboBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents DefaultBallancePanel As System.Windows.Forms.GroupBox
    Friend WithEvents DefaultBallanceOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultBallanceOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents CreditPanel As System.Windows.Forms.Panel
    Friend WithEvents CreditsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents TurboPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupsManagerStart As System.Windows.Forms.Button
    Friend WithEvents TurbosBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents AlwaysFullPay As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccessWhenBlockedType As System.Windows.Forms.ComboBox
    Friend WithEvents CreditSpeedType As System.Windows.Forms.ComboBox
    Friend WithEvents PeriodPanel As System.Windows.Forms.Panel
    Friend WithEvents DayOrMonth2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents ReservingPanel As System.Windows.Forms.Panel
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ReservingBOX As System.Windows.Forms.ComboBox
    Friend WithEvents ReservingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents FeeTime As System.Windows.Forms.TextBox
    Friend WithEvents ScriptBox As System.Windows.Forms.GroupBox
    Friend WithEvents UseScript As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptsList2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents AddScript2 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents Label72 As System.Windows.Forms.Label
    ''' <summary>
    ''' CInt rounds halves to even, so CInt("10.5") gives 10 and CInt("11.5") gives 12.
    ''' Integer.TryParse rejects both strings instead.
    ''' </summary>
    Friend WithEvents MinTrafficSize As System.Windows.Forms.TextBox
    Friend WithEvents MinTrafPanel As System.Windows.Forms.Panel
    Friend WithEvents SpeedPanel As System.Windows.Forms.Panel
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents SQkind As System.Windows.Forms.ComboBox
    Friend WithEvents OutInterface2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents PriorityPanel As System.Windows.Forms.Panel
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents Information As System.Windows.Forms.TextBox
    Friend WithEvents CorrectBallanceOnPrePayment As System.Windows.Forms.CheckBox
    Friend WithEvents PlanedStartAtFirstSize As System.Windows.Forms.TextBox
    Friend WithEvents PlanedStartAtFirst As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' TabControl raises SelectedIndexChanged when code sets SelectedIndex or SelectedTab as well
    ''' as when the user clicks a tab.
    ''' </summary>
    Friend WithEvents AutomatizationTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage12 As System.Windows.Forms.TabPage
    Friend WithEvents DHCPImportPanel As System.Windows.Forms.Panel
    Friend WithEvents AdditionalServicesPanel As System.Windows.Forms.Panel
    Friend WithEvents ChangeTariffPanel As System.Windows.Forms.Panel
    Friend WithEvents OtherPanel As System.Windows.Forms.Panel
    Friend WithEvents ScriptsPanel As System.Windows.Forms.Panel
    Friend WithEvents ServicesPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' Adding many ListView items one at a time repaints after each addition. Wrapping the
    ''' additions in BeginUpdate and EndUpdate makes the list draw once.
    ''' </summary>
    Friend WithEvents ServicesList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ВыбратьУслугуToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УдалитьИзСпискаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents Label99 As System.Windows.Forms.Label
    Friend WithEvents FeeAfterNpays As System.Windows.Forms.TextBox
    Friend WithEvents PartPayAfterBlock As System.Windows.Forms.CheckBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents FriendlyBOX As System.Windows.Forms.ComboBox
    Friend WithEvents InfoLabel2 As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents AfterEndTarifUseRecalculate As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage13 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage14 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl3 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage15 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage16 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A PictureBox shows the Bitmap held in its Image property. Drawing into that bitmap
    ''' afterwards does not repaint the box, so the change appears only after Invalidate or Refresh.
    ''' </summary>
    Friend WithEvents TimeGrid As System.Windows.Forms.PictureBox
    Friend WithEvents TimeGrid2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TimeGrid3 As System.Windows.Forms.PictureBox
    Friend WithEvents InfoPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents NoPayAtTheEnd As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A LinkLabel raises LinkClicked only for clicks on its link area, while Click fires for a
    ''' click anywhere on the label.
    ''' </summary>
    Friend WithEvents PoolLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents PoolLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents DefInterfaceLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents OutInterface2Label As System.Windows.Forms.LinkLabel
    Friend WithEvents LanguageContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents РусскийToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglishToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УкраїнськаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ҚазақToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ΕλληνικήToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RomânăToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ՀայոցToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A ToolStripMenuItem flips its own Checked on each click only when CheckOnClick is True.
    ''' Otherwise Checked changes only when code sets it.
    ''' </summary>
    Friend WithEvents AllLanguagesOneText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LanguageButton As System.Windows.Forms.Button
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents NameLNG_FRM As System.Windows.Forms.TextBox
    Friend WithEvents LanguageButton2 As System.Windows.Forms.Button
    Friend WithEvents OzbekToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents BlockDelaySize As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Unless ThreeState is on, a CheckBox has two states. With ThreeState on, the Indeterminate
    ''' state still reads Checked as True, and only CheckState tells the three apart.
    ''' </summary>
    Friend WithEvents UseBlockDelay As System.Windows.Forms.CheckBox
    Friend WithEvents UseCustomGateway As System.Windows.Forms.CheckBox
    Friend WithEvents CustomGateway As System.Windows.Forms.TextBox
    Friend WithEvents TabPage17 As System.Windows.Forms.TabPage
    Friend WithEvents UseAutoNextTariff As System.Windows.Forms.CheckBox
    Friend WithEvents NextTariffAfter As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents NextTariffLabel As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' ComboBox items are Objects shown through ToString or DisplayMember, so SelectedItem has to
    ''' be cast back to the type that was added.
    ''' </summary>
    Friend WithEvents NextTarifsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents AutoTariffPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents OnlyFullPayments As System.Windows.Forms.CheckBox
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader

    ''' <summary>
    ''' These are auto-implemented properties. The List properties stay Nothing until assigned, so a
    ''' caller that skips assignment leaves them Nothing, not empty.
    ''' </summary>
    Friend Property BackLink As ListView
    Friend Property GroupOnBallance As Boolean
    Friend Property LinkedGroups As List(Of String)
    ''' <summary>
    ''' List(Of T) allows duplicates, so adding the same ID twice keeps both entries. Remove deletes
    ''' only the first match, and Contains scans the whole list.
    ''' </summary>
    Friend Property LinkedCashiers As List(Of Long)
    ''' <summary>
    ''' These List fields are Nothing until assigned. Code that iterates them or calls Add before
    ''' assignment throws NullReferenceException.
    ''' </summary>
    Friend EnterTariffServicesListGUIDs As List(Of Long)
    ''' <summary>
    ''' Assigning one list of a pair leaves its partner untouched. Assigning the same List object to
    ''' both makes them one shared list, so an Add through either name shows in both.
    ''' </summary>
    Friend EnterTariffServicesListGUIDs2 As List(Of Long)

    Friend LeaveTariffServicesListGUIDs As List(Of Long)
    Friend LeaveTariffServicesListGUIDs2 As List(Of Long)


    Friend ClientStartServicesListGUIDs As List(Of Long)
    Friend ClientStartServicesListGUIDs2 As List(Of Long)

    Friend ClientStopServicesListGUIDs As List(Of Long)
    Friend ClientStopServicesListGUIDs2 As List(Of Long)


    ''' <summary>
    ''' This field is also Nothing until assigned, like the service lists above.
    ''' </summary>
    Friend RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)
    ''' <summary>
    ''' UseTimePay is a plain field, so setting it raises no event and runs no code. It reads False
    ''' until it is assigned.
    ''' </summary>
    Friend UseTimePay As Boolean
    Friend Property MyGroup As String
    ''' <summary>
    ''' A field that defaults to 0 looks the same whether 0 was stored in it or it was never set.
    ''' </summary>
    Friend ParentTarifGUID As Long

    ''' <summary>
    ''' Public here gives no wider reach than Friend, because the enclosing class is Friend. These
    ''' fields default to 0 and False.
    ''' </summary>
    Public FakeTopRx As Long
    Public FakeTopTx As Long
    Public UseFakeLimits As Boolean
    Public HideTrafficLimits As Boolean


    ''' <summary>
    ''' Both arrays have a fixed rank of 2 but no bounds, so they are Nothing until ReDim sizes
    ''' them. ReDim Preserve can only resize the last dimension. For example, ReDim Preserve
    ''' Access(6, 47) after ReDim Access(6, 23) is allowed, but changing the first bound throws.
    ''' </summary>
    Friend Access(,) As Boolean
    ''' <summary>
    ''' Access and Useds are separate arrays, so a ReDim on one leaves the other at its old size or
    ''' Nothing. Indexing both with the same bounds works only if both were sized alike.
    ''' </summary>
    Friend Useds(,) As Boolean

    Friend MyIPRanges As List(Of IPRange)
    ''' <summary>
    ''' Dim at class level declares a Private field, visible only inside this form.
    ''' </summary>
    Dim ML As MonthLims
    Dim DL As DayPrior

    ''' <summary>
    ''' Decimal fields start at 0, so the first comparison against them sees zero, not a previous
    ''' value.
    ''' </summary>
    Dim LastMaxDayTraffic As Decimal
    Dim LastMaxMonthTraffic As Decimal
    ''' <summary>
    ''' Int32 tops out at 2,147,483,647. With Visual Basic's default integer overflow checks,
    ''' incrementing past that throws OverflowException instead of wrapping.
    ''' </summary>
    Dim Iter As Int32
    Friend LinkedTiks As List(Of Long)

    ''' <summary>
    ''' NoShowTikSelect reads False until it is set, so a branch that tests it takes its False path
    ''' by default.
    ''' </summary>
    Friend NoShowTikSelect As Boolean
    Dim CurAction As Boolean
    Dim PrevMB1 As Boolean

    ''' <summary>
    ''' Bitmap and Graphics hold GDI+ handles and implement IDisposable. Before reassigning one of
    ''' these fields, dispose the old object. A Graphics taken from Graphics.FromImage must be
    ''' disposed before, or together with, its image.
    ''' </summary>
    Dim bm As Bitmap
    Dim graph As Graphics
    Dim bm2 As Bitmap
    Dim graph2 As Graphics
    Dim bm3 As Bitmap
    Dim graph3 As Graphics

    ''' <summary>
    ''' Both start at 0. Integer division (\) by a zero value throws DivideByZeroException, while /
    ''' returns Double infinity, so they must be set before any layout math uses them.
    ''' </summary>
    Dim BLOCK_SIZE As Int32
    Dim Text_WIDTH As Int32
    ''' <summary>
    ''' Font also implements IDisposable, so replacing it without Dispose holds its handle until
    ''' finalization.
    ''' </summary>
    Dim F As Font
    Dim ContextOpenedFrom As Int32
    ''' <summary>
    ''' Single keeps about 7 significant digits. For example, 16,777,217 is stored as 16,777,216, so
    ''' exact equality tests on derived lengths can fail.
    ''' </summary>
    Friend Periodlen As Single
    ''' <summary>
    ''' Control.ModifierKeys reports the live state of Ctrl, Shift and Alt. A stored flag reflects
    ''' only the key events this form received, and a KeyUp that happens while another window has
    ''' focus never reaches it.
    ''' </summary>
    Dim CtrlDown As Boolean
    ''' <summary>
    ''' A Date field starts at Date.MinValue, not at the current time. Any elapsed-time check
    ''' against it reads as a very long interval until it is first set.
    ''' </summary>
    Dim LastDatesChanged As Date

    ''' <summary>
    ''' String fields start as Nothing. In Visual Basic, Nothing = "" evaluates True, but calling
    ''' .Length or other members on Nothing throws.
    ''' </summary>
    Dim NoTariffString As String
    ''' <summary>
    ''' These arrays are Nothing until sized. Visual Basic bounds are inclusive, so ReDim NameLNG(7)
    ''' gives 8 elements, indexed 0 to 7.
    ''' </summary>
    Friend NameLNG() As String
    ''' <summary>
    ''' ReDim fills a String array with Nothing elements, so after TarifDescrLNG is sized each index
    ''' still holds no text until it is assigned.
    ''' </summary>
    Friend TarifDescrLNG() As String


    Friend CurLanguage As User.BillingInfo.UserWEBlanguageInfo


    ''' <summary>
    ''' Int64 is the same type as Long, so this field and ParentTarifGUID share the range and the
    ''' default of 0.
    ''' </summary>
    Friend optNextTariff As Int64

End Class
