' Declares the controls and the state fields of a Windows Forms form class, marked with the
' attribute the Visual Basic form designer uses. The controls are declared WithEvents so the
' class's event handlers can attach to them through Handles clauses. The plain fields hold the
' state the class's methods share: flags, timestamps, counters, untyped value slots, and lists
' that some code reads by one shared index. Each field holds its type's default until code assigns
' it: False for Boolean, 0 for numbers, DateTime.MinValue for dates, and Nothing for strings,
' arrays, lists and other objects.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because each control field is WithEvents, assigning a different control to it detaches the
    ''' Handles-bound handlers from the old instance and attaches them to the new one, so replacing
    ''' a control at run time keeps its handlers working.
    ''' </summary>
    Friend WithEvents ShowAddFields As CheckBox
    Friend WithEvents OkButtonMain As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents NameText As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LoginText As TextBox
    Friend WithEvents PassText As TextBox
    Friend WithEvents IpText As TextBox
    Friend WithEvents DataText1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents DataText2 As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents OnOff As CheckBox
    Friend WithEvents TxText As TextBox
    Friend WithEvents RxText As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents UserFrame As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Button5 As Button
    Friend WithEvents UsrLbl As Label
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Label9 As Label
    Friend WithEvents MacText As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Button6 As Button
    Friend WithEvents GroupsManagerStart As Button
    Friend WithEvents TarifsBOX As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents PriorityBOX As ComboBox
    Friend WithEvents TimeContext As ContextMenuStrip
    Friend WithEvents ДобавитьИнтервалToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents УдалитьИнтервалToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ОграниченияСкоростиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader8 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents TimeGroup As GroupBox
    Friend WithEvents TimeList As ListView
    Friend WithEvents Label14 As Label
    Friend WithEvents BurstTime As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents BurstProz As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Button8 As Button
    Friend WithEvents Button10 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents Button13 As Button
    Friend WithEvents Button12 As Button
    ''' <summary>
    ''' The container the designer pattern uses for non-control components, such as timers,
    ''' tooltips, image lists and context menus; it is Private and stays Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Button7 As Button
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents СоздатьНесколькоПользователейToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DialIn_ As ComboBox
    Friend WithEvents Label15 As Label
    Friend WithEvents DialInGroupBox As GroupBox
    Friend WithEvents TrafInspIndicator As Label
    Friend WithEvents DatesPanel As Panel
    Friend WithEvents AddMonth As Button
    Friend WithEvents Interfaces As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents AddIP As Button
    Friend WithEvents Label29 As Label
    Friend WithEvents ManyUsersDatesPanel As Panel
    Friend WithEvents Button15 As Button
    Friend WithEvents ManyUsersTimeLimsPanel As Panel
    Friend WithEvents ManyUsersTimeLims As Button
    Friend WithEvents LimitsPanel As Panel
    Friend WithEvents Label17 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Button17 As Button
    Friend WithEvents LimitsPanel3 As Panel
    Friend WithEvents Label19 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Button18 As Button
    Friend WithEvents LimitsPanel2 As Panel
    Friend WithEvents Label18 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Button16 As Button
    Friend WithEvents ManyUsersLimsPanel As Panel
    Friend WithEvents ManyUsersLims As Button
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripButton2 As ToolStripButton
    Friend WithEvents ToolStripButton3 As ToolStripButton
    Friend WithEvents GroupsTimeLimitsPanel As Panel
    Friend WithEvents Label20 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Button14 As Button
    Friend WithEvents GroupsBOX As ComboBox
    Friend WithEvents MainPanel As Panel
    Friend WithEvents FlagValue As CheckBox
    Friend WithEvents DropdownValueBox As ComboBox
    Friend WithEvents ContextMenuStrip3 As ContextMenuStrip
    Friend WithEvents УдалитьФайлToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents ОткрытьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents СкачатьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents FieldsImageList As ImageList
    Friend WithEvents Button1 As Button
    Friend WithEvents Label60 As Label
    Friend WithEvents ContactPerson As TextBox
    Friend WithEvents ContextMenuStrip4 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem7 As ToolStripMenuItem
    Friend WithEvents ReadMac As Button
    Friend WithEvents Button9 As Button
    Friend WithEvents ToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents Button25 As Button
    Friend WithEvents MoneyAccountsBOX As ComboBox
    Friend WithEvents Label61 As Label
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents FieldsList2 As ListView
    Friend WithEvents ColumnHeader7 As ColumnHeader
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents SetFieldDate2 As Button
    Friend WithEvents FieldValueBox2 As TextBox
    Friend WithEvents StockContext As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem8 As ToolStripMenuItem
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents ToolStripButton11 As ToolStripButton
    Friend WithEvents FieldsImageList2 As ImageList
    Friend WithEvents ToolStripButton5 As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem9 As ToolStripSeparator
    Friend WithEvents ЛогВыданныхКлиентуIPToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VAT As TextBox
    Friend WithEvents Label62 As Label
    Friend WithEvents UseBaseVAT As CheckBox
    Friend WithEvents Label63 As Label
    Friend WithEvents CallerID As TextBox
    Friend WithEvents Label64 As Label
    Friend WithEvents CallerIDPanel As Panel
    Friend WithEvents Label65 As Label
    Friend WithEvents Panel9 As Panel
    Friend WithEvents ServicesList As ListView
    Friend WithEvents ColumnHeader20 As ColumnHeader
    Friend WithEvents ColumnHeader21 As ColumnHeader
    Friend WithEvents ImageList6 As ImageList
    Friend WithEvents Locked As CheckBox
    Friend WithEvents Timer2 As Timer
    Friend WithEvents TabPage7 As TabPage
    Friend WithEvents ToolStrip4 As ToolStrip
    Friend WithEvents ToolStripButton15 As ToolStripButton
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents MyProgress As ToolStripLabel
    Friend WithEvents ConnectionList As ListView
    Friend WithEvents ColumnHeader22 As ColumnHeader
    Friend WithEvents ColumnHeader24 As ColumnHeader
    Friend WithEvents ColumnHeader25 As ColumnHeader
    Friend WithEvents SmallImageList As ImageList
    Friend WithEvents LogsAlert As ToolStripLabel
    Friend WithEvents SearchBOX As ToolStripTextBox
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ClearFilter2 As PictureBox
    Friend WithEvents TabPage9 As TabPage
    Friend WithEvents ToolStrip5 As ToolStrip
    Friend WithEvents ToolStripButton7 As ToolStripButton
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage10 As TabPage
    Friend WithEvents SMSlist As ListView
    Friend WithEvents ColumnHeader23 As ColumnHeader
    Friend WithEvents ColumnHeader27 As ColumnHeader
    Friend WithEvents ColumnHeader28 As ColumnHeader
    Friend WithEvents ColumnHeader29 As ColumnHeader
    Friend WithEvents TabPage11 As TabPage
    Friend WithEvents EmailList As ListView
    Friend WithEvents ColumnHeader30 As ColumnHeader
    Friend WithEvents ColumnHeader32 As ColumnHeader
    Friend WithEvents ColumnHeader33 As ColumnHeader
    Friend WithEvents ColumnHeader34 As ColumnHeader
    Friend WithEvents TabPage12 As TabPage
    Friend WithEvents TgList As ListView
    Friend WithEvents ColumnHeader35 As ColumnHeader
    Friend WithEvents ColumnHeader37 As ColumnHeader
    Friend WithEvents TabPage13 As TabPage
    Friend WithEvents AgentList As ListView
    Friend WithEvents ColumnHeader38 As ColumnHeader
    Friend WithEvents ColumnHeader40 As ColumnHeader
    Friend WithEvents TabPage14 As TabPage
    Friend WithEvents PushsList As ListView
    Friend WithEvents ColumnHeader26 As ColumnHeader
    Friend WithEvents ColumnHeader36 As ColumnHeader
    Friend WithEvents ColumnHeader39 As ColumnHeader
    Friend WithEvents OnlineStatus As Label
    Friend WithEvents Timer3 As Timer
    Friend WithEvents OnlinePanel As Panel
    Friend WithEvents MAX As TextBox
    Friend WithEvents Label59 As Label
    Friend WithEvents Button24 As Button
    Friend WithEvents Button27 As Button

    Friend ML As MonthLims
    Friend DL As DayPrior
    ''' <summary>
    ''' Public members of a Friend class can only be reached from inside the same assembly, so this
    ''' flag and the other Public ones are in practice assembly-wide, not truly public.
    ''' </summary>
    Public BreakCreation As Boolean
    Friend CreatingMany As Boolean

    ''' <summary>
    ''' The constructor gives it an empty list; the edit mode puts the clients edited in it.
    ''' </summary>
    Friend Property SelectedUsers() As List(Of User)

    Private ChangedSpeed As Boolean
    ''' <summary>
    ''' The constructor creates these lists. They are independent lists, and nothing here
    ''' keeps their lengths equal. Code that reads them, or the lists below, by one shared index
    ''' must add and remove entries in all of them together.
    ''' </summary>
    Friend AddintionalIP, AddintionalMAC, AddintionalComments, AddintionalLogins, AddintionalPasss As List(Of String)
    Friend AddintionalCreationDate, AddintionalLastactivityDate As List(Of DateTime)
    ''' <summary>
    ''' Holds 64-bit values, so IDs stored here must fit Long; Integer values widen into it without
    ''' loss.
    ''' </summary>
    Friend AdditionalGUIDs As List(Of Long)
    Friend AdditionalIsWhiteIPs As List(Of Boolean)
    Friend AdditionalIsCallerIDs As List(Of String)
    ''' <summary>
    ''' Plain integers with no bounds check here, so any code that uses them as indexes into the
    ''' lists above must keep them inside those lists' current length.
    ''' </summary>
    Friend Acc_Indixes As List(Of Integer)
    Friend IP_Comment As String
    Public NowClosing As Boolean
    ''' <summary>
    ''' A class-level Dim is Private, and one As clause covers every name before it, so both names
    ''' are Private Booleans starting at False; the same holds for the other multi-name Dim lines
    ''' below.
    ''' </summary>
    Dim NoSave, CtrlDown As Boolean
    ''' <summary>
    ''' Elements are typed Object, so readers must cast each one back to its real type, and a wrong
    ''' cast throws at run time, not at compile time.
    ''' </summary>
    Friend ItemsForFree As List(Of Object)
    Friend NewUserObj As User
    ''' <summary>
    ''' Starts at 0 until assigned, so 0 cannot tell an unset value from a stored 0.
    ''' </summary>
    Private _GUIDforNewUser As Long
    Friend BreakAction As Boolean
    Dim SLC3 As SaveLoadCore3
    Friend NumOfLogin As Integer
    ''' <summary>
    ''' Color is a structure, so this field is never Nothing; until assigned it equals Color.Empty,
    ''' whose IsEmpty is True.
    ''' </summary>
    Friend BadColor As Color
    ''' <summary>
    ''' Until assigned this is DateTime.MinValue, so subtracting it from the current time gives a
    ''' span of many centuries, and any elapsed-time check made before it is set will see a huge
    ''' interval.
    ''' </summary>
    Dim OpenedTime As DateTime
    Friend RedFields As List(Of Long)
    Public ManyUsers As Boolean
    Friend PrevContract As Long
    Friend ChangedFields As List(Of Long)
    ''' <summary>
    ''' Kept apart from the ID list above; nothing in these declarations ties the two together, so
    ''' code that records a change in one must update the other itself.
    ''' </summary>
    Friend ChangedFields2 As List(Of ChangedFieldInfo)
    ''' <summary>
    ''' This auto-property defaults to False.
    ''' </summary>
    Friend Property PersSpeedEnabed() As Boolean
    Friend NoCkeckCorrection As Boolean

    Private ManualIPChanged As Boolean

    Friend MakeFixedMac As Boolean
    Friend FirstOpenedPI As Boolean
    ''' <summary>
    ''' All three are Strings that start as Nothing, not as an empty string; calling a method such
    ''' as Length on one before assignment throws NullReferenceException.
    ''' </summary>
    Dim NextLogin, NextName, PrevGroup As String
    Friend IPIndex As Integer
    Public NoChangeIP As Boolean
    ''' <summary>
    ''' A private auto-property that starts as Nothing; with Visual Basic's = operator on strings,
    ''' Nothing compares equal to "", so a first comparison against an empty interface name is True.
    ''' </summary>
    Private Property PrevInterface As String
    Dim WanInterfaceChanged, DefInterfaceChanged As Boolean
    Friend IgnoreVisible As Boolean
    Dim LastManipulate As DateTime
    ''' <summary>
    ''' Both lists share the element type User.PersonalInfo2.FieldsAndValues, but they are separate
    ''' instances once created, and each must be created before use.
    ''' </summary>
    Friend Fields, Fields2 As List(Of User.PersonalInfo2.FieldsAndValues)
    Friend MyFieldsList, MyFieldsList2 As List(Of Settings.Fields)
    Dim AddedFields As Boolean
    Private FieldTypeNames As List(Of String)
    Friend FieldsLayoutList As List(Of Long)
    Private AF As AddField
    ''' <summary>
    ''' Both start at 0, so any column or direction code that reads them before assignment sees
    ''' column 0 and direction 0.
    ''' </summary>
    Dim ColSort, DirectionSort As Integer
    ''' <summary>
    ''' The array itself is Nothing until created, so reading Length or any element before that
    ''' throws NullReferenceException.
    ''' </summary>
    Dim ConnectionIndixes() As Integer
    Friend FirstStockEyeProcessed As Boolean
    Friend SQLobj As SQL
    Friend MyNewTimer As Timer
    Friend ADR_LBL_Etalon, RecentlyEditedLabelBaseText As String
    Dim FullShown As Boolean
    Dim AddressArray() As String
    Dim Stage As Integer
    Dim NoProcessFocus As Boolean
    ''' <summary>
    ''' An array of lists needs two steps: creating the array leaves every element Nothing, and each
    ''' list must then be created before Add is called on it.
    ''' </summary>
    Friend AddressComponents() As List(Of String)
    Dim ContractN As Integer
    Friend CurField As String
    Friend LastField As Settings.Fields
    Friend NowFieldEdit As Boolean
    Friend AllMasrers As List(Of Settings.MasterInfo)
    Friend LastShownField As DateTime
    Friend TextInFieldValueBoxSize As Integer
    Friend CanceledEdit As Boolean
    Friend NoPressTab As Boolean
    Friend LastSaveTime As DateTime
    Friend NowSetFile As Boolean
    Friend Crp As Crypto
    Friend GD As GetingData
    Friend Wait As Boolean
    Friend WaitValue As String
    Friend WaitValue2 As Object
    ''' <summary>
    ''' A Decimal starts at 0D, unlike its two neighbours, which start as Nothing; together the
    ''' three slots hold a string, an untyped object and an exact decimal amount.
    ''' </summary>
    Friend WaitValue3 As Decimal
    Friend FieldIPind As Integer
    Friend LastType As Settings.StockTypeInfo
    Dim RecentlyEditedCounter As Integer
    Dim PrevFirstField As Integer
    Dim PrevFirstField2 As Integer
    Dim FindedREcently As Boolean
    Friend LocalIgnoreRecentlyEditedUser As Long
    Friend ParentMoneyAcc As Long
    Friend DeletedStockFields As List(Of Long)
    ''' <summary>
    ''' Declare binds this to the Win32 keybd_event function in user32.dll, which puts a synthesized
    ''' key event into the system input stream; bVk is the virtual-key code and dwFlags selects
    ''' options such as key-up.
    ''' </summary>
    Private Declare Sub keybd_event Lib "user32.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As UInt32, ByVal dwExtraInfo As Int32)
    Friend Loadedtickets As Boolean
    Dim MyGRPfrm As GRPForm
    Dim LocalSMSstat As SMSstat
    Dim InitServicesLock As Object
    ''' <summary>
    ''' Indexing with a key that is absent throws KeyNotFoundException, so lookups of ticket type
    ''' IDs that may be missing need TryGetValue or ContainsKey.
    ''' </summary>
    Friend TicketTypesDictionary As Dictionary(Of Long, Settings.TicketsTypeInfo)
    Friend TTlock As Object
    ''' <summary>
    ''' Each entry is an untyped Object array, so the meaning of each position depends on the code
    ''' that fills it, and readers must cast every element.
    ''' </summary>
    Friend Tickets As List(Of Object())
    Dim SB5 As MainForm.StartBG5
    Friend UseLoyalRecalc As Boolean
    Dim NoTariffString As String
    Dim RenderTV24fix As Boolean
    Friend LockedChanged As Boolean
    ''' <summary>
    ''' Same untyped shape as the ticket list: a list of Object arrays whose element positions and
    ''' types the filling code fixes.
    ''' </summary>
    Dim Connection_Ret As List(Of Object())
    ''' <summary>
    ''' Not declared WithEvents, so, like the other plain Timer field above, it cannot be bound with
    ''' Handles; handlers must be attached with AddHandler, and the timer must be created before
    ''' that.
    ''' </summary>
    Dim aTimer As Timer
    Friend FilterTime As DateTime
    Dim PrevText As String
    Public OnOffChanged As Boolean
    Friend LastUpdateUptime As DateTime
    ''' <summary>
    ''' An Integer starting at 0 until assigned.
    ''' </summary>
    Dim PassFromID As Integer

End Class
