' Declares a Windows Forms form: its toolbar, list views, menus, buttons, timers and image lists
' as WithEvents fields, plus the mutable state its code shares. That state covers sort column and
' direction, filter text and ID lists, two SQL references, drag and mouse positions, and many
' display switches. Every field is an instance field that holds its type's default until assigned:
' Nothing for objects, lists and arrays, False for flags and 0 for numbers. Partial lets these
' declarations merge with any other Partial declaration of the same class into one type.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Private and not WithEvents, so no Handles clause can attach to it. It is typed as the
    ''' interface, so any IContainer implementation can be stored here.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents wires any method whose Handles clause names one of these fields to the control
    ''' currently stored in that field. Assigning a new control moves those handlers, and assigning
    ''' Nothing detaches them. Friend makes these fields reachable from anywhere in the same
    ''' assembly.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BillingList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToExcel As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' From here on, types such as ImageList, Button and GroupBox are written unqualified, so they
    ''' resolve through the imports in effect rather than by full name.
    ''' </summary>
    Friend WithEvents SmallImageList As ImageList
    Friend WithEvents CButton As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents УдалитьИзОтчётаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BreakCalc As ToolStripButton
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents ВExcelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents MyProgress As ToolStripLabel
    Friend WithEvents AllClients As CheckBox
    ''' <summary>
    ''' Declared as an unqualified Timer, so which Timer class this is depends on the imports in
    ''' effect.
    ''' </summary>
    Friend WithEvents HideTimer As Timer
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ПополнитьБалансToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents ПополнитьБалансToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents РедактироватьКлиентаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ButtonForCaptionTool As Button
    Friend WithEvents ДобавитьПлатёжToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents DataText1 As ToolStripTextBox
    Friend WithEvents DataText2 As ToolStripTextBox
    Friend WithEvents SelectTimeInterval As ToolStripSplitButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ЗаСуткиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаПрошлыйГодToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Button1 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents KassirContext As ContextMenuStrip
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents UsrList2 As ListView
    Friend WithEvents Button5 As Button
    Friend WithEvents Button6 As Button
    Friend WithEvents ToolStripButton5 As ToolStripButton
    Friend WithEvents ToolStripMenuItem8 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As ToolStripSeparator
    Friend WithEvents ЛегендаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КопироватьВБуферToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents РедактироватьАктуальныйБалансToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearFilter2 As PictureBox
    Friend WithEvents SearchBOX As ToolStripTextBox
    Friend WithEvents SelectColumnBTN As Button
    Friend WithEvents ColumnsMenu As ContextMenuStrip
    Friend WithEvents ColumnHeader7 As ColumnHeader
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Friend WithEvents РаспечататьКвитанциюToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripSeparator
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents ПерейтиКАбонентамToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Friend WithEvents MainPanel As Panel
    Friend WithEvents ToolStripButton3 As ToolStripButton
    Friend WithEvents PlanedPaymentsTop As ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents AllCashAcc As CheckBox
    Friend WithEvents ПечататьЧекToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As ToolStripSeparator
    Friend WithEvents БизнесРуToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InitproruToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КИТОнлайнToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem14 As ToolStripMenuItem
    Friend WithEvents MyDATAToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents МодульКассаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveTimer As Timer

    ''' <summary>
    ''' Elements are typed only as Object, so their members can be reached only after a cast or
    ''' through late binding. The field is Nothing until a list is created.
    ''' </summary>
    Private _ClientsList As List(Of Object)
    'Проверка на то что всё ещё живё
    Public NowClosing As Boolean
    Private UsrsFilter As String
    Private GroupByClients As Boolean
    ''' <summary>
    ''' Friend lets other types in the assembly read or replace this list, while the list declared
    ''' after it stays Private to the form.
    ''' </summary>
    Friend MoneyBillingItems As List(Of ListViewItem)
    Private MoneyBillingItems2 As List(Of ListViewItem)
    ''' <summary>
    ''' Array of 64-bit integers that is Nothing until allocated, so reading Length or any element
    ''' before allocation throws NullReferenceException.
    ''' </summary>
    Friend MoneyBillingIndixies As Long()
    ''' <summary>
    ''' Both sort fields start at 0 for every new form.
    ''' </summary>
    Friend ColSort As Integer
    Friend DirectionSort As Integer

    ''' <summary>
    ''' Public, so any code holding the form can swap or clear these four ID lists. Each list is
    ''' Nothing until assigned.
    ''' </summary>
    Public KassirsList As List(Of Long)
    Public TarifsList As List(Of Long)
    Public GroupsList As List(Of Long)
    Public ServicesList As List(Of Long)

    Private CtrlDown As Boolean
    Friend ShortTime As Boolean
    ''' <summary>
    ''' Two separate references of the same type, each Nothing until set.
    ''' </summary>
    Friend SQLobj As SQL
    Friend SQLobj2 As SQL
    Private BaseStart As Integer
    Friend ShowSmotreshka As Boolean

    Private _FiltersSQL As String
    ''' <summary>
    ''' Boolean array that is Nothing until sized. Once sized, every element starts False.
    ''' </summary>
    Friend ProcessedDoubles() As Boolean
    Friend FullProcessedInitiator As Boolean
    Private Ret As List(Of Settings.Money_DB)
    ''' <summary>
    ''' Two Single fields are declared on one line, as are the two Integer fields for the click
    ''' position below.
    ''' </summary>
    Private DragStartedX As Single, DragStartedY As Single
    Private DragOverList As Boolean
    Private Btn1Down As Boolean
    Private SavedCursor As Icon
    Private MouseClickX As Integer, MouseClickY As Integer
    Private OnlyReplenishment As Boolean
    Friend ShowTurbo As Boolean
    Friend ShowPromisedPay As Boolean
    Friend ShowChangeTarif As Boolean
    Friend ShowServices As Boolean
    Friend OnlyServices As List(Of Long)
    ''' <summary>
    ''' A List of Byte keeps every entry within 0 to 255.
    ''' </summary>
    Friend PluginsInFilter As List(Of Byte)
    Friend HideAbonPlat As Boolean
    Private Planned As Boolean
    Friend HidePortPlat As Boolean
    Friend FromMikroBILL As Boolean
    Friend FastRefill As Boolean
    Public BreakCreation As Boolean
    ''' <summary>
    ''' Врем применения фильтра контекстного
    ''' </summary>
    Dim FilterTime As Date

    Private CurFindedPos As Integer
    ''' <summary>
    ''' Although it is declared among the plain state fields, it is still WithEvents, so Handles
    ''' clauses can attach to it like the controls above.
    ''' </summary>
    Friend WithEvents FilterTimer As Timer
    Friend CurColumnIndex As Integer
    Friend InitializedColumns As Boolean
    ''' <summary>
    ''' Const makes this a compile-time value shared by all instances. As a Char it is exactly one
    ''' tab character, so each concatenation adds one tab.
    ''' </summary>
    Private Const My_TAB As Char = Microsoft.VisualBasic.ControlChars.Tab
    Friend Background As Boolean
    ''' <summary>
    ''' Private and False on every new form until code sets it.
    ''' </summary>
    Private FiscalizeEnabled As Boolean
End Class
