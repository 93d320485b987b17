' Declares the Windows Forms fields of the partial form class ADD_Tarif, which are the panels,
' combo boxes, check boxes, text boxes, list view, tool strip items and context menus the form
' works with, plus a few plain state fields. Most control fields are Friend WithEvents, so other
' code in the assembly can reach them and handlers can bind to them with Handles clauses. The
' DesignerGenerated attribute marks the class for the Windows Forms designer. Nothing in these
' declarations creates a control, so each field is Nothing until it is assigned.
Imports MySql.Data.MySqlClient
Imports System.Threading
Imports ZentaLia.Libraries.MTRadius

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Partial Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Standard designer container for non-visual components. Being Private, only this class can
    ''' fill or dispose it, and it stays Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents turns each such field into a property. Assigning a new control unhooks every
    ''' Handles-bound handler from the old instance and hooks it to the new one. Assigning Nothing
    ''' leaves those handlers attached to no control, so they stop firing.
    ''' </summary>
    Friend WithEvents TikPanel As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents PoolCombo2 As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A CheckBox exposes its state through Checked, and CheckedChanged fires only when that value
    ''' actually changes, not when it is set to the value it already has.
    ''' </summary>
    Friend WithEvents GetoutAfterPeriod As System.Windows.Forms.CheckBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents DefInterface As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A TextBox holds only text. Any code that treats this value as a number must parse it and
    ''' decide what to do with input that does not convert.
    ''' </summary>
    Friend WithEvents FreeTraf As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents BlockedSpeed As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents BlockWithoutAgent As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A ListView shows column headers only in Details view, and only for ColumnHeader objects
    ''' added to its Columns collection.
    ''' </summary>
    Friend WithEvents IPsList As System.Windows.Forms.ListView
    ''' <summary>
    ''' Declaring a ColumnHeader field does not attach it to any list. It appears only once it is
    ''' added to some ListView's Columns.
    ''' </summary>
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' A ContextMenuStrip opens only when it is assigned to a control's ContextMenuStrip property
    ''' or shown explicitly in code. Its items raise Click independently of the strip itself.
    ''' </summary>
    Friend WithEvents IPContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A separator only draws a dividing line and raises no Click event a handler could rely on.
    ''' </summary>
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
    Friend WithEvents TarifFeeDate As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents DatePanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' Windows Forms clears the other auto-check radio buttons that share the same parent container
    ''' when one is checked. Which buttons exclude each other therefore depends on the container
    ''' each one is added to, not on its name.
    ''' </summary>
    Friend WithEvents RadioButton8 As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents UseTelnet As System.Windows.Forms.CheckBox
    Friend WithEvents TelnetBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents OffCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents OnCommands As System.Windows.Forms.TextBox
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents PersButton As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList As System.Windows.Forms.ComboBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents DefaultBallancePanel As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These two options exclude each other only if both end up in the same parent container. If
    ''' both are placed directly in the group box declared above, choosing one unchecks the other.
    ''' </summary>
    Friend WithEvents DefaultBallanceOption2 As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultBallanceOption1 As System.Windows.Forms.RadioButton
    Friend WithEvents DelayedFeeOnlyNegative As System.Windows.Forms.CheckBox
    Friend WithEvents CreditPanel As System.Windows.Forms.Panel
    Friend WithEvents CreditsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents TurboPanel As System.Windows.Forms.Panel
    Friend WithEvents GroupsManagerStart As System.Windows.Forms.Button
    Friend WithEvents TurbosBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents AlwaysFullPay As System.Windows.Forms.CheckBox
    Friend WithEvents AutoPanel As System.Windows.Forms.Panel
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    ''' <summary>
    ''' Visual Basic accepts Unicode letters in identifiers. This name and the next must be written
    ''' exactly as declared in any Handles clause or reference to them.
    ''' </summary>
    Friend WithEvents ВыбратьВсеТарифыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents СнятьВыделениеToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ComboBox reports SelectedIndex -1 and SelectedItem Nothing until an item is chosen or set
    ''' in code. Readers of these boxes must handle the case where no item is selected.
    ''' </summary>
    Friend WithEvents TurboType As System.Windows.Forms.ComboBox
    Friend WithEvents AccessWhenBlockedType As System.Windows.Forms.ComboBox
    Friend WithEvents CreditSpeedType As System.Windows.Forms.ComboBox
    Friend WithEvents UseEmail As System.Windows.Forms.CheckBox
    Friend WithEvents PeriodPanel As System.Windows.Forms.Panel
    Friend WithEvents DayOrMonth2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents ReservingOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents MaxReservingDays As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents MinReservingDays As System.Windows.Forms.TextBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents ReservingCost As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents TurboOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents DelayedFeeOnOff As System.Windows.Forms.CheckBox
    Friend WithEvents ReservingPanel As System.Windows.Forms.Panel
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents ReservingBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label65 As System.Windows.Forms.Label
    ''' <summary>
    ''' A plain CheckBox toggles between Checked and unchecked. The Indeterminate state appears only
    ''' when ThreeState is turned on.
    ''' </summary>
    Friend WithEvents ReservingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents PayWithSubscriptionFee As System.Windows.Forms.CheckBox
    Friend WithEvents FeeTime As System.Windows.Forms.TextBox
    Friend WithEvents UseTarifFeeTime As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The value arrives as text like the other text boxes, so converting it to a percentage or
    ''' number is left to the code that reads it.
    ''' </summary>
    Friend WithEvents TurboProzTx As System.Windows.Forms.TextBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents ScriptBox As System.Windows.Forms.GroupBox
    Friend WithEvents UseScript As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptsList2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents AddScript2 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents ChangeTarifPanel As System.Windows.Forms.Panel
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents MinTrafficSize As System.Windows.Forms.TextBox
    Friend WithEvents MinTrafPanel As System.Windows.Forms.Panel
    Friend WithEvents SpeedPanel As System.Windows.Forms.Panel
    Friend WithEvents Label73 As System.Windows.Forms.Label
    ''' <summary>
    ''' The selected entry comes back as an Object through SelectedItem, or as Text. Comparisons
    ''' against it must use the same type or string form the items were added with.
    ''' </summary>
    Friend WithEvents SQkind As System.Windows.Forms.ComboBox
    Friend WithEvents OutInterface2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents BlockIfNoMoneyToPay As System.Windows.Forms.CheckBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PriorityPanel As System.Windows.Forms.Panel
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents Label76 As System.Windows.Forms.Label
    ''' <summary>
    ''' This field is an ordinary TextBox. Whether users can edit it depends on its ReadOnly and
    ''' Enabled settings, not on its name.
    ''' </summary>
    Friend WithEvents Information As System.Windows.Forms.TextBox

    ''' <summary>
    ''' A class-level Dim is Private, so only this class can read or set this reference. It stays
    ''' Nothing until something assigns a ListView to it.
    ''' </summary>
    Dim _BackLink As ListView

    ''' <summary>
    ''' Starts as False until set.
    ''' </summary>
    Dim _GroupOnBallance As Boolean
    ''' <summary>
    ''' Declared without New, so it is Nothing until a list is assigned. Code that enumerates or
    ''' adds to it must create it first. List(Of String) keeps insertion order and does not reject
    ''' duplicate entries.
    ''' </summary>
    Dim _LinkedGroups As List(Of String)

    ''' <summary>
    ''' Starts as False until set.
    ''' </summary>
    Friend UseTimePay As Boolean

    ''' <summary>
    ''' Private, so only this class can change it. As a Long it holds 0 until something assigns it.
    ''' </summary>
    Private _ParentTarifGUID As Long

    ''' <summary>
    ''' Public members of a Friend class are still reachable only from inside this assembly. The two
    ''' Long fields start at 0 and UseFakeLimits starts as False until set.
    ''' </summary>
    Public FakeTopRx As Long
    Public FakeTopTx As Long

    ''' <summary>
    ''' This is a separate field from components above, because the trailing underscore makes it a
    ''' distinct name even though Visual Basic ignores case. Filling or disposing one has no effect
    ''' on the other.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer
End Class
End Namespace
