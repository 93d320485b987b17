' Declares the fields of a Windows Forms dialog class, which inherits Form and carries the
' DesignerGenerated attribute. Most of the fields are WithEvents references to controls: buttons,
' text boxes, combo boxes, check boxes, radio buttons, labels, panels, group boxes, a month
' calendar, a tooltip and a language context menu. A method in the class that names one of these
' fields in a Handles clause receives that control's events, and assigning a new control to the
' field moves the handler to it. The declarations end with plain Friend and Private state (lists,
' arrays, numbers, flags and a TextBox reference) that the form's methods share. The Imports line
' brings the MySqlConnector namespace into scope for the whole class.
Imports MySqlConnector

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'Обязательно для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field from here to the end of the WithEvents block is only a reference. It
    ''' stays Nothing until it is assigned, so reading a property such as Text before then throws
    ''' NullReferenceException. Being Friend, each one can also be reached from any code in the same
    ''' assembly.
    ''' </summary>
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents OkButtonMain As System.Windows.Forms.Button
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' Despite its name, TypeText is a ComboBox, not a TextBox. Its choice is read through members
    ''' such as SelectedIndex or Text, and a change raises SelectedIndexChanged to any handler bound
    ''' with Handles.
    ''' </summary>
    Friend WithEvents TypeText As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' TurboPanel, DelayedPayPanel, ServicePanel, EmailPanel, AdsPanel and the other Panel fields
    ''' are containers. Hiding one with Visible = False also hides every control placed inside it,
    ''' although those controls keep their own values.
    ''' </summary>
    Friend WithEvents TurboPanel As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TurboPause As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents CurrencyLBL4 As System.Windows.Forms.Label
    Friend WithEvents TurboCost As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TurboProz As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TurboLen As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents DelayedPayPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' A CheckBox field like this one raises CheckedChanged whenever Checked flips, including when
    ''' code sets it. A handler that changes other controls in response can therefore run during
    ''' initialisation as well as on user clicks.
    ''' </summary>
    Friend WithEvents DelayedFeeOnlyOnInMonth As System.Windows.Forms.CheckBox
    Friend WithEvents CurrencuName As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents DelayedFeeCost As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CurrencuName2 As System.Windows.Forms.Label
    Friend WithEvents DelayedFeeAddDays As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents DelayedFeeAddMoney As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents DelayedFeeLen As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A single ToolTip component can supply hover text for many controls. The text is attached per
    ''' control through SetToolTip, not through a property on each control.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CashFromDays As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' TurboType is a second ComboBox in the same group as TypeText. As with every ComboBox here,
    ''' SelectedIndex is -1 while nothing is chosen, so code indexing a list with it must handle
    ''' that case.
    ''' </summary>
    Friend WithEvents TurboType As System.Windows.Forms.ComboBox
    Friend WithEvents ServicePanel As System.Windows.Forms.Panel
    Friend WithEvents CurrencuName6 As System.Windows.Forms.Label
    Friend WithEvents TelnetBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OffCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents OnCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' Button fields raise Click. Buttons with generic numbered names such as Button1 to Button15
    ''' can only be told apart by the handlers wired to them.
    ''' </summary>
    Friend WithEvents PersButton As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    ''' <summary>
    ''' UseTelnet and the numbered UseTelnet3, UseTelnet4 and UseTelnet5 are separate CheckBox
    ''' instances, each with its own Checked state. Setting one has no effect on the others unless a
    ''' handler copies the value across.
    ''' </summary>
    Friend WithEvents UseTelnet As System.Windows.Forms.CheckBox
    Friend WithEvents StartCost As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents ChangeServiceTerms As System.Windows.Forms.TextBox
    Friend WithEvents OnOff As System.Windows.Forms.CheckBox
    Friend WithEvents PayAfterDay As System.Windows.Forms.ComboBox
    Friend WithEvents CurrencuName5 As System.Windows.Forms.Label
    Friend WithEvents ServiceFeeDate As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents DayOrMonth0 As System.Windows.Forms.ComboBox
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents ServiceFeeDate0 As System.Windows.Forms.TextBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents EmailPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents DayOrMonth3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents ServiceFeeDate3 As System.Windows.Forms.TextBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents EmailInformPayAfterDay As System.Windows.Forms.ComboBox
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents EmailInformStartCost As System.Windows.Forms.TextBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents EmailTarifs3 As System.Windows.Forms.Button
    Friend WithEvents EmailInformOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents EmailInformCost As System.Windows.Forms.TextBox
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents EmailConfig As System.Windows.Forms.Button
    Friend WithEvents Comment3 As System.Windows.Forms.TextBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Comment4 As System.Windows.Forms.TextBox
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents PartFee As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' RootService is a ComboBox, while RootService2 below is a LinkLabel. A LinkLabel raises
    ''' LinkClicked for clicks on its link area rather than relying on Click alone.
    ''' </summary>
    Friend WithEvents RootService As System.Windows.Forms.ComboBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents StartIfBlocked As System.Windows.Forms.CheckBox
    Friend WithEvents AutoEndIfClientStoped As System.Windows.Forms.CheckBox
    Friend WithEvents PayIfClientStoped As System.Windows.Forms.CheckBox
    Friend WithEvents RootService2 As System.Windows.Forms.LinkLabel
    Friend WithEvents TelnetBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label82 As System.Windows.Forms.Label
    Friend WithEvents OffCommands4 As System.Windows.Forms.TextBox
    Friend WithEvents Label83 As System.Windows.Forms.Label
    Friend WithEvents OnCommands4 As System.Windows.Forms.TextBox
    Friend WithEvents Label84 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList4 As System.Windows.Forms.ComboBox
    Friend WithEvents Label85 As System.Windows.Forms.Label
    Friend WithEvents UseTelnet4 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' UseScript3, UseScript4 and UseScript5 sit beside the ScriptBox group boxes of the same
    ''' suffix. Setting Enabled = False on a GroupBox disables every control inside it.
    ''' </summary>
    Friend WithEvents UseScript4 As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents ScriptsList4_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label88 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList4_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label89 As System.Windows.Forms.Label
    Friend WithEvents TelnetBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents OffCommands3 As System.Windows.Forms.TextBox
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents OnCommands3 As System.Windows.Forms.TextBox
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label77 As System.Windows.Forms.Label
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents UseTelnet3 As System.Windows.Forms.CheckBox
    Friend WithEvents UseScript3 As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ScriptsList3_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label80 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList3_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label81 As System.Windows.Forms.Label
    Friend WithEvents TelnetBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label90 As System.Windows.Forms.Label
    Friend WithEvents OffCommands5 As System.Windows.Forms.TextBox
    Friend WithEvents Label91 As System.Windows.Forms.Label
    Friend WithEvents OnCommands5 As System.Windows.Forms.TextBox
    Friend WithEvents Label92 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label93 As System.Windows.Forms.Label
    Friend WithEvents Label94 As System.Windows.Forms.Label
    Friend WithEvents UseTelnet5 As System.Windows.Forms.CheckBox
    Friend WithEvents UseScript5 As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents ScriptsList5_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label96 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList5_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label97 As System.Windows.Forms.Label
    Friend WithEvents Label98 As System.Windows.Forms.Label
    Friend WithEvents Label99 As System.Windows.Forms.Label
    Friend WithEvents FeeAfterNpays As System.Windows.Forms.TextBox
    Friend WithEvents OnetimePaymentType As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents GetoutAfterPeriod2 As System.Windows.Forms.TextBox
    Friend WithEvents Label100 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents SelectDatePanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' MonthCalendar1 is the only date picker declared here. Its chosen date comes from
    ''' SelectionStart, and changes to the selection raise DateChanged and DateSelected.
    ''' </summary>
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    ''' <summary>
    ''' MM and HH are two plain ComboBox fields placed next to MonthCalendar1 in the declaration
    ''' order.
    ''' </summary>
    Friend WithEvents MM As System.Windows.Forms.ComboBox
    Friend WithEvents HH As System.Windows.Forms.ComboBox
    Friend WithEvents Label101 As System.Windows.Forms.Label
    Friend WithEvents Label102 As System.Windows.Forms.Label
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents Label104 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label95 As System.Windows.Forms.Label
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents Label86 As System.Windows.Forms.Label
    Friend WithEvents Label87 As System.Windows.Forms.Label
    Friend WithEvents Label106 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents PayTime As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents PayTime2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents PayTime3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents PayTime4 As System.Windows.Forms.ComboBox
    Friend WithEvents AutoRecalculate As System.Windows.Forms.CheckBox
    Friend WithEvents AutoRecalculate3 As System.Windows.Forms.CheckBox
    Friend WithEvents PartFee3 As System.Windows.Forms.CheckBox
    Friend WithEvents AutoRecalculate2 As System.Windows.Forms.CheckBox
    Friend WithEvents PartFee2 As System.Windows.Forms.CheckBox
    Friend WithEvents UseCreditLimit As System.Windows.Forms.CheckBox
    Friend WithEvents AfterDisablePrintToLog As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents OneStartPerClinet As System.Windows.Forms.CheckBox
    Friend WithEvents PayIfClientStoped2 As System.Windows.Forms.CheckBox
    Friend WithEvents PayIfClientStoped3 As System.Windows.Forms.CheckBox
    Friend WithEvents TV_Panel As System.Windows.Forms.Panel
    Friend WithEvents NewGUID As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents PoolsBox As System.Windows.Forms.GroupBox
    Friend WithEvents PoolCombo2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PoolCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents UsePools As System.Windows.Forms.CheckBox
    Friend WithEvents PoolsBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents PoolCombo2_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents PoolCombo2_0 As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents UsePools2 As System.Windows.Forms.CheckBox
    Friend WithEvents CurrLBL3 As System.Windows.Forms.Label
    Friend WithEvents PaySize2 As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' ReservOption1, ReservOption2 and ReservOption3 are RadioButtons. When they share the same
    ''' parent container, checking one unchecks the others, and each change raises CheckedChanged on
    ''' both the button that gained and the one that lost the check.
    ''' </summary>
    Friend WithEvents ReservOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents ReservOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents ReservOption3 As System.Windows.Forms.RadioButton
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents DisableAfterPeriod As System.Windows.Forms.CheckBox
    Friend WithEvents MaxStartsPerYear5 As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents CurrencuName8 As System.Windows.Forms.Label
    Friend WithEvents StopCost As System.Windows.Forms.TextBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents SMSInformStopCost As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents EmailInformStopCost As System.Windows.Forms.TextBox
    Friend WithEvents Label107 As System.Windows.Forms.Label
    Friend WithEvents AddressList As System.Windows.Forms.CheckBox
    Friend WithEvents SMS_AddressList As System.Windows.Forms.CheckBox
    Friend WithEvents Email_AddressList As System.Windows.Forms.CheckBox
    Friend WithEvents BlockWithClient As System.Windows.Forms.CheckBox
    Friend WithEvents CanOnlyDisable As System.Windows.Forms.CheckBox
    Friend WithEvents SMS_CanOnlyDisable As System.Windows.Forms.CheckBox
    Friend WithEvents Email_CanOnlyDisable As System.Windows.Forms.CheckBox
    Friend WithEvents DisableIfNoMoney As System.Windows.Forms.CheckBox
    Friend WithEvents SMS_DisableIfNoMoney As System.Windows.Forms.CheckBox
    Friend WithEvents Email_DisableIfNoMoney As System.Windows.Forms.CheckBox
    Friend WithEvents FriendlyAccessPanel As System.Windows.Forms.Panel
    Friend WithEvents Comment6 As System.Windows.Forms.TextBox
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents FriendlyAccessOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents CreditSpeedType As System.Windows.Forms.ComboBox
    Friend WithEvents FriendlySpeedProz As System.Windows.Forms.TextBox
    Friend WithEvents Label132 As System.Windows.Forms.Label
    Friend WithEvents Label133 As System.Windows.Forms.Label
    Friend WithEvents FriendlyList As System.Windows.Forms.ComboBox
    Friend WithEvents FriendlyAccessLength As System.Windows.Forms.TextBox
    Friend WithEvents Label120 As System.Windows.Forms.Label
    Friend WithEvents FriendlyAccessMaxStartCount As System.Windows.Forms.TextBox
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents UseFriendlyInformer As System.Windows.Forms.CheckBox
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel2 As System.Windows.Forms.Label
    Friend WithEvents InfoLabel3 As System.Windows.Forms.Label
    Friend WithEvents Label123 As System.Windows.Forms.Label
    Friend WithEvents Label124 As System.Windows.Forms.Label
    Friend WithEvents SMSInformCost2 As System.Windows.Forms.TextBox
    Friend WithEvents DelayedFeeLenAsTariffFee As System.Windows.Forms.CheckBox
    Friend WithEvents SetInterfaceIP As System.Windows.Forms.CheckBox
    Friend WithEvents SMSafterStop As System.Windows.Forms.CheckBox
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents SMSafterStopMessageGateway As System.Windows.Forms.ComboBox
    Friend WithEvents Label125 As System.Windows.Forms.Label
    Friend WithEvents Label119 As System.Windows.Forms.Label
    Friend WithEvents AdsCost As System.Windows.Forms.TextBox
    Friend WithEvents AdsOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents Label118 As System.Windows.Forms.Label
    Friend WithEvents AdsStartCost As System.Windows.Forms.TextBox
    Friend WithEvents Label117 As System.Windows.Forms.Label
    Friend WithEvents PayAfterDay5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label116 As System.Windows.Forms.Label
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents DayOrMonth5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label115 As System.Windows.Forms.Label
    Friend WithEvents Label114 As System.Windows.Forms.Label
    Friend WithEvents Comment5 As System.Windows.Forms.TextBox
    Friend WithEvents Label113 As System.Windows.Forms.Label
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents ServiceFeeDate5 As System.Windows.Forms.TextBox
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents PayTime5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents PartFee5 As System.Windows.Forms.CheckBox
    Friend WithEvents AutoRecalculate5 As System.Windows.Forms.CheckBox
    Friend WithEvents PayIfClientStoped5 As System.Windows.Forms.CheckBox
    Friend WithEvents Label109 As System.Windows.Forms.Label
    Friend WithEvents AdsStopCost As System.Windows.Forms.TextBox
    Friend WithEvents Label108 As System.Windows.Forms.Label
    Friend WithEvents Ads_CanOnlyDisable As System.Windows.Forms.CheckBox
    Friend WithEvents AdsTarifs4 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Ads_DisableIfNoMoney As System.Windows.Forms.CheckBox
    Friend WithEvents SMSafterStop6 As System.Windows.Forms.CheckBox
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents AdsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label127 As System.Windows.Forms.Label
    ''' <summary>
    ''' NameLNG_FRM is a TextBox whose Text is a single string. It is a different member from the
    ''' NameLNG array declared further down.
    ''' </summary>
    Friend WithEvents NameLNG_FRM As System.Windows.Forms.TextBox
    Friend WithEvents LanguageButton As System.Windows.Forms.Button
    ''' <summary>
    ''' A ContextMenuStrip appears only when shown, either attached through a control's
    ''' ContextMenuStrip property or opened in code with Show. Its items raise Click on their own.
    ''' </summary>
    Friend WithEvents LanguageContext As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' The ToolStripMenuItem fields from here through OzbekToolStripMenuItem use their names
    ''' exactly as spelled, including Cyrillic, Greek and Armenian letters. Visual Basic accepts
    ''' Unicode letters in identifiers, so Handles clauses must reference these same spellings.
    ''' </summary>
    Friend WithEvents РусскийToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglishToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents УкраїнськаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ҚазақToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ΕλληνικήToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RomânăToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ՀայոցToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripSeparator only draws a dividing line between menu items and raises no click that
    ''' selects anything. AllLanguagesOneText after it is a normal item whose Checked state can be
    ''' toggled.
    ''' </summary>
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AllLanguagesOneText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PaySizeFromTrafficPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents PaySizeFromTrafficSize As System.Windows.Forms.TextBox
    Friend WithEvents Label139 As System.Windows.Forms.Label
    Friend WithEvents Label128 As System.Windows.Forms.Label
    Friend WithEvents PaySizeFromTrafficStep As System.Windows.Forms.TextBox
    Friend WithEvents Label129 As System.Windows.Forms.Label
    Friend WithEvents Label130 As System.Windows.Forms.Label
    Friend WithEvents Label140 As System.Windows.Forms.Label
    Friend WithEvents PaySizeFromTrafficMin As System.Windows.Forms.TextBox
    Friend WithEvents Label141 As System.Windows.Forms.Label
    Friend WithEvents Label142 As System.Windows.Forms.Label
    Friend WithEvents PaySizeFromTrafficMax As System.Windows.Forms.TextBox
    Friend WithEvents Label143 As System.Windows.Forms.Label
    Friend WithEvents PaySizeFromTrafficType As System.Windows.Forms.ComboBox
    Friend WithEvents Label144 As System.Windows.Forms.Label
    Friend WithEvents Label145 As System.Windows.Forms.Label
    Friend WithEvents PaySizeFromTrafficField As System.Windows.Forms.ComboBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents OzbekToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseAddBonusTraffic As System.Windows.Forms.CheckBox
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label131 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents AddBonusTrafficRx As System.Windows.Forms.TextBox
    Friend WithEvents Label135 As System.Windows.Forms.Label

    ''' <summary>
    ''' LinkedGUIDs, LinkedToTiks and ServicesToDisable are declared without New, so each is Nothing
    ''' until a list is assigned. Calling Add or Count on one before that throws
    ''' NullReferenceException.
    ''' </summary>
    Friend LinkedGUIDs As List(Of Long)
    Friend LinkedToTiks As List(Of Long)
    Friend ServicesToDisable As List(Of Long)
    ''' <summary>
    ''' TrafFields holds Settings.Fields values. It is a reference field and starts as Nothing, like
    ''' the other lists.
    ''' </summary>
    Friend TrafFields As List(Of Settings.Fields)
    ''' <summary>
    ''' A class-level Dim is Private, so PrevPayAfterDay is visible only inside this class. It
    ''' starts at 0 until assigned.
    ''' </summary>
    Dim PrevPayAfterDay As Integer
    ''' <summary>
    ''' PeriodLen and PayIfDays are Single, which keeps about seven significant digits. For example,
    ''' 1234567.8 is stored as 1234568, so exact equality tests on derived values can fail.
    ''' </summary>
    Friend PeriodLen As Single
    Friend PayIfDays As Single
    ''' <summary>
    ''' MyRootService2 is a separate Friend list of Long values, also Nothing until assigned.
    ''' </summary>
    Friend MyRootService2 As List(Of Long)
    ''' <summary>
    ''' TVidNumeric starts as False until some code sets it.
    ''' </summary>
    Friend TVidNumeric As Boolean
    ''' <summary>
    ''' SMStext, NameLNG and CommentLNG are declared as arrays with no size, so each is Nothing
    ''' until an array is assigned or ReDim runs. Indexing one before that throws
    ''' NullReferenceException, and indexing past its upper bound throws IndexOutOfRangeException.
    ''' </summary>
    Friend SMStext() As String
    Friend NameLNG() As String
    Friend CommentLNG() As String
    ''' <summary>
    ''' GetCurrCommentControl is an ordinary TextBox reference, not WithEvents, so no Handles clause
    ''' can bind to events raised through it. It can point at any TextBox, including one of the
    ''' Comment fields above.
    ''' </summary>
    Friend GetCurrCommentControl As System.Windows.Forms.TextBox
    ''' <summary>
    ''' CurLanguage has the type User.BillingInfo.UserWEBlanguageInfo and starts at that type's
    ''' default value until assigned.
    ''' </summary>
    Friend CurLanguage As User.BillingInfo.UserWEBlanguageInfo
    ''' <summary>
    ''' RADIUS_Attributes is a list of Settings.RADIUS_Attribute_Info values and is Nothing until
    ''' assigned.
    ''' </summary>
    Friend RADIUS_Attributes As List(Of Settings.RADIUS_Attribute_Info)
    ''' <summary>
    ''' CtrlDown is Private and starts as False. It keeps its value between events until code resets
    ''' it.
    ''' </summary>
    Private CtrlDown As Boolean
End Class
