' Declares the designer-generated half of the main window's state: the toolbar, tray icon, context
' menus and image lists it owns, plus the plain fields that the form's event handlers read and
' write between events. Most fields are timestamps, flags and cached indexes that one event sets
' and a later one reads. Many lists and arrays start as Nothing until other code creates them. The
' Win32 constants and the three user32 imports let the form query the native list view control,
' read system colors and draw text itself, all through window handles and message numbers rather
' than managed APIs.
Imports Ionic.Zip
Imports Microsoft.Win32
Imports MySqlConnector
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These four lists are declared without New, like the other List and array fields here, so
    ''' they stay Nothing until assigned elsewhere, and any Add or For Each on them needs that
    ''' assignment first.
    ''' </summary>
    Friend MoneysWindows As List(Of MoneyBilling)
    Friend SpeedsWindows As List(Of Speed)
    Friend TicketsWindows As List(Of UsrMessages)
    Friend StocksWindows As List(Of SkladMain)
    ''' <summary>
    ''' Date fields start at Date.MinValue, so a timestamp that was never set compares as older than
    ''' any Now, and an elapsed-time check such as Now - LastMouseMove is huge on first use rather
    ''' than zero.
    ''' </summary>
    Friend LastMouseMove As Date
    Friend NoFill As Boolean
    Public BreakCreation As Boolean
    Friend NeedToHide As Boolean
    Dim LastResetSleepTimer As Date
    Dim CtrlDown As Boolean
    Friend FirstShownInformer As Boolean
    Friend _FilterTime As Date
    Friend RefTicks As Integer
    Dim QuickTriger As Boolean
    Dim LastConfigSaveTime As Date
    Friend ArrowPressed As Boolean
    Dim NoCheckItems As Boolean
    ''' <summary>
    ''' Declared As Object, so its members are resolved at run time by late binding, and a
    ''' misspelled member fails only when that line runs.
    ''' </summary>
    Dim ExcelPrinter As  Object
    ''' <summary>
    ''' The L suffix makes these Long. 61808 is &amp;HF170 and 61760 is &amp;HF140, the
    ''' system-command values carried in the wParam of WM_SYSCOMMAND (&amp;H112), so a message's
    ''' WParam must be widened to Long before it is compared with them.
    ''' </summary>
    Const SC_MONITORPOWER = 61808L
    Const SC_SCREENSAVE = 61760L
    Const WM_SYSCOMMAND = &H112L
    Friend ColSort As Integer
    Friend DirectionSort As Integer
    Dim CurColumnIndex As Integer
    Dim MikroTikVerAlarm As Boolean
    Dim ShowColorLegend As Boolean
    Dim ShownAccessDBAlert As Boolean
    ''' <summary>
    ''' Unlike the list fields, this is created when the form is constructed, so it is usable from
    ''' the first event on.
    ''' </summary>
    Friend FilterData As New Core.FilterInfo
    Friend NoFilter As Boolean
    Friend LactActivityTime As Date
    Friend LastCheckSmotreshla As Date
    Friend UsersIndixes As List(Of Integer)
    Friend UsersIndixes2 As List(Of Integer)
    Friend MultiIPUsers As Boolean
    Friend NowFillList As Boolean
    ''' <summary>
    ''' This list holds Long column indexes, while ColumnsWithRightAligment2 holds Integer ones;
    ''' Contains on this list widens an Integer argument to Long, so either index type finds a
    ''' match.
    ''' </summary>
    Dim ColumnsWithRightAligment As List(Of Long)
    Dim CashiersAllert As Boolean
    Dim BlockFillList As Boolean
    Dim LastNoProblem As Boolean
    Friend IamShown As Date
    Friend ScrolledLVI As ListViewItem
    Dim LastScrollList As Date
    Dim watcher As ListViewScrollWatcher
    Friend LastHorizontalScrolled As Date
    Dim interceptor As ListViewScrollInterceptor
    Dim FirstShownAllUsersList As Integer
    Dim StartedReadToponyms As Boolean
    Friend ForceRefillList As Boolean
    Dim LastMeMovedOrResized As Date
    Dim LastX As Integer
    Dim LastY As Integer
    Dim LastW As Integer
    Dim LastH As Integer
    Dim ClickedToFullViewTime As Date
    Friend LastRefMainList As Date
    Friend NowClearFilter As Boolean
    Friend SearchActionDirection As Integer
    Dim ReadedDops As Boolean
    ''' <summary>
    ''' With no As clause this field is Object, so whatever it holds is late-bound, as with
    ''' ActivationTimerObj.
    ''' </summary>
    Friend Timer1Obj
    Dim FindedOnline As Boolean
    Dim NeededColumns As Long()
    Dim NowRefreshed As Boolean
    Friend FastRefresh As Boolean
    Friend ProcessedDobuleUsers As Boolean
    Friend LastDBconnectionTimeStatus As Boolean
    Friend MB1Down As Boolean
    Dim PrevTikState As Boolean
    Friend ClientColumnPosition As Integer
    Friend ClientColumnPosition2 As Integer
    Dim NeedSaveColumns As Boolean
    Dim LastWidthChanged As Date
    Friend RollItem As Integer
    Friend RollItem2 As Integer
    Friend NeedToReSelect As Boolean
    Friend MouseClickX As Integer
    Friend MouseClickY As Integer
    Friend UsrSelectedIndexs As Integer()
    Dim StartedValidate As Boolean
    ''' <summary>
    ''' Keyed by Long, so a lookup must use the same key value that stored the bitmap, and the
    ''' dictionary must be created before TryGetValue or Add is called.
    ''' </summary>
    Friend iconCache As Dictionary(Of Long, Bitmap)
    Friend AddedToolItems As List(Of ToolStripItem)
    Friend InitializedColumns As Boolean
    Friend NoSaveColumns As Boolean
    Friend NoUpdMemnu As Boolean
    Dim RemovedTopItems As List(Of ToolStripItem)
    Dim RemovedTopItems2 As List(Of ULong)
    Dim NeedSelectFilter As Boolean
    ''' <summary>
    ''' An array field declared without bounds is Nothing until ReDim or an assignment gives it a
    ''' length.
    ''' </summary>
    Dim MemuVisibility() As Boolean
    Dim ErrTiker As Integer
    Dim ActTrigger As Boolean
    Dim LostPaymentTrigger As Boolean
    Dim PrevTopIndex As Integer
    Dim ActivationTimerObj
    Friend NeedToInformNoUpdates As Boolean
    Friend InformAboutPurchaseUpdates As Boolean
    Dim CheckOfflineTikStatus As Integer
    Dim LastCheckProcesses As Date
    Dim MeStarted As Date
    Friend CardsWindows As List(Of CardsFRM)
    Dim PrevText As String
    Friend SearchByToponyms As Long()
    Dim MyInformer As InfoFRM
    Friend UsersSelectedIndexes As List(Of Integer)
    Friend LastRefreshGUID As Long
    Friend LastRefreshTime As Date
    Friend AcceptUsersRefresh As Boolean
    Friend LastScrollTime As Date
    Dim FilterDownTime As Date
    Public NowClosing As Boolean
    Friend NewsVisible As Boolean
    Friend LineLoadVisible As Boolean
    Dim ShowTicketsForSelectedUsers As Boolean
    Dim TicketFilters As Integer
    Dim MySmsSheludel As SMS_Sheduler
    Dim RemovedUF As RemovedClients
    Friend NeedRecheckActivation As Boolean
    Friend DoRecheckActivation As Boolean
    Dim isListViewFocused As Boolean
    Dim FirstColumnIcon As Bitmap
    Dim bgColor_std As Color
    Dim textColor_std As Color
    Dim bgColor_std_focused As Color
    Dim textColor_std_focused As Color
    Dim bgColor_List As Color
    Dim textColor_List As Color
    Dim FirstColumnIsFirst As Boolean
    Dim SmallImageListWidths As Integer()
    ''' <summary>
    ''' These DrawTextW format bits are combined with Or: DT_CENTER Or DT_VCENTER Or DT_SINGLELINE
    ''' is 1 + 4 + 32 = 37, which centers one line both ways, and DT_VCENTER has an effect only
    ''' together with DT_SINGLELINE.
    ''' </summary>
    Const DT_CENTER As UInteger = 1
    Const DT_VCENTER As UInteger = 4
    Const DT_SINGLELINE As UInteger = 32
    ''' <summary>
    ''' The &amp; suffix types the literal as Long 32768 (bit 15), which then converts into the
    ''' UInteger constant; adding it to the 37 above gives 32805, which also cuts overlong text with
    ''' an ellipsis.
    ''' </summary>
    Const DT_END_ELLIPSIS As UInteger = &H8000&
    Friend FontToList As Font
    Dim NeedToCheckArmenian As Boolean
    Dim Hdiff As Integer
    ''' <summary>
    ''' Fonts built from families in this collection depend on it, so it has to stay alive and
    ''' undisposed for as long as FontToList or any such font is in use.
    ''' </summary>
    Dim privateFonts As System.Drawing.Text.PrivateFontCollection
    ''' <summary>
    ''' StringFormat objects held in fields can be reused across many draw calls instead of being
    ''' allocated per cell; they are GDI+ objects that need Dispose once no longer used.
    ''' </summary>
    Private _textFormat As StringFormat
    Private _textFormat2 As StringFormat
    Private _textFormat3 As StringFormat
    Friend ColumnsWithRightAligment2 As List(Of Integer)
    Friend firstColumnIconBounds As Rectangle
    Friend firstColumnLabelBounds As Rectangle
    Dim order() As Integer
    ''' <summary>
    ''' List-view messages are offsets from LVM_FIRST (&amp;H1000), and this one is &amp;H1000 + 59.
    ''' It fills an Integer array with column indexes in display order, so after column 2 of three
    ''' is dragged to the front, the array reads {2, 0, 1}.
    ''' </summary>
    Const LVM_GETCOLUMNORDERARRAY As Integer = &H103B

    ''' <summary>
    ''' Returns the handle of the header control, which is needed because the column headers live in
    ''' a separate child window.
    ''' </summary>
    Const LVM_GETHEADER As Integer = &H101F

    ''' <summary>
    ''' Takes a RECT in lParam whose top field carries the one-based subitem index on input and
    ''' whose left field carries the portion flag.
    ''' </summary>
    Const LVM_GETSUBITEMRECT As Integer = &H1038

    Const LVM_GETITEMRECT As Integer = &H100E

    Const LVM_GETVIEWRECT As Integer = &H1022

    ''' <summary>
    ''' The W variant measures a Unicode string, in pixels, using the control's current font.
    ''' </summary>
    Const LVM_GETSTRINGWIDTHW As Integer = &H1057

    ''' <summary>
    ''' Offset 0 from LVM_FIRST; the result is a COLORREF with red in the low byte, as with
    ''' GetSysColor.
    ''' </summary>
    Const LVM_GETBKCOLOR As Integer = &H1000

    ''' <summary>
    ''' Writes the item's position into a POINT passed by reference, which matches the SendMessage
    ''' overload below.
    ''' </summary>
    Const LVM_GETITEMPOSITION As Integer = &H1010

    ''' <summary>
    ''' The lParam is a mask of the state bits wanted, and the result has only those bits set.
    ''' </summary>
    Const LVM_GETITEMSTATE As Integer = &H102C

    Const LVM_GETCOLUMNWIDTH As Integer = &H101D

    Const LVM_GETCOLUMN As Integer = &H1019

    Const LVM_GETTILEVIEWINFO As Integer = &H10A3

    Const LVM_GETEXTENDEDLISTVIEWSTYLE As Integer = &H1037

    ''' <summary>
    ''' This is a style bit, not a message: it is tested as (style And LVS_EX_GRIDLINES) &lt;&gt; 0
    ''' against the result of LVM_GETEXTENDEDLISTVIEWSTYLE.
    ''' </summary>
    Const LVS_EX_GRIDLINES As Integer = &H1

    Const LVM_GETITEMCOUNT As Integer = &H1004

    ''' <summary>
    ''' Writes the current scroll offset into a POINT, with X as the horizontal and Y as the
    ''' vertical offset, so it fits the Point overload of SendMessage.
    ''' </summary>
    Const LVM_GETSCROLLPOS As Integer = &H1024


    ''' <summary>
    ''' WithEvents lets Handles clauses in the form bind to these controls; assigning a different
    ''' object to one of these fields moves its handlers to the new object.
    ''' </summary>
    Friend WithEvents AddClientMenu As ToolStripMenuItem
    Friend WithEvents EditClientMenu As ToolStripMenuItem
    Friend WithEvents RemoveClientMenu As ToolStripMenuItem
    Friend WithEvents RefTimer As Timer
    Friend WithEvents NotifyIcon1 As NotifyIcon
    Friend WithEvents MainMenu As ContextMenuStrip
    Friend WithEvents ПоказатьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ВыходToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents НастройкиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SmallImageList As ImageList
    Friend WithEvents ToolStripSeparator1_777 As ToolStripSeparator
    Friend WithEvents Filter_777 As ToolStripTextBox
    Friend WithEvents ToolStripDropDownButton1_777 As ToolStripDropDownButton
    Friend WithEvents СкрыватьОстановленныхToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents СкрыватьНеавторизToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents СкрыватьнеактивныхToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents ВидСпискаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ПодробныйToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КраткийToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КраткийМелкийToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КраткийМелкий2ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3_777 As ToolStripSeparator
    Friend WithEvents ToolStripSplitButton1_777 As ToolStripSplitButton
    Friend WithEvents ГруппыToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents IPДиапазоныToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SMSкартыToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents ToolStripButton1_777 As ToolStripButton
    Friend WithEvents BigImageList As ImageList
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents NetActivity As ToolStripMenuItem
    Friend WithEvents StartBTN As ToolStripButton
    Friend WithEvents MoneyBTN As ToolStripButton
    ''' <summary>
    ''' Holds the non-control components created with the form so that they can be disposed together
    ''' with it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ВозвратитьСБлокирующегоТарифаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WEB_ALLERT As ToolStripLabel
    Friend WithEvents ChangeInformationMenu As ToolStripMenuItem
    Friend WithEvents Информация1ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Информация2ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КассирыToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ДополнительноToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents BadHostError As ToolStripButton
    Friend WithEvents PrintTemplateMenu As ToolStripMenuItem
    Friend WithEvents НастройкиToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripSeparator
    Friend WithEvents SaveCFG_Error_Label As ToolStripButton
    Friend WithEvents SaveWEB_Error As ToolStripButton
    Friend WithEvents ToolStripMenuItem12 As ToolStripSeparator
    Friend WithEvents ПеречитатьMikrotikToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem41 As ToolStripSeparator
    Friend WithEvents ДиагностикаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ConnectStatus2 As ToolStripDropDownButton
    Friend WithEvents Комментарий4ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem29 As ToolStripSeparator
    Friend WithEvents ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЛогПополненийЧерезSMSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЛогПополненийЧерезEmailToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem42 As ToolStripSeparator
    Friend WithEvents ОбъеденитьКлиентовToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents РазъеденитьАккаунтыКлиентовToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SortTrafMenu2 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem44 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem45 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem46 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem48 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem49 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem50 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem51 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem52 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem54 As ToolStripMenuItem
    Friend WithEvents УстановитьБонусныйТрафикToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ДругоеToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КонвертироватьМастераВКлиентаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents СделатьКлиентаМастеромToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem47 As ToolStripSeparator
    Friend WithEvents ИзменитьДатуСозданияКлиентаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КорпоративныеSIMMegaFonToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem81 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem82 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem83 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem84 As ToolStripMenuItem
    Friend WithEvents ОтчётПоСреднейВыручкеToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem86 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem85 As ToolStripMenuItem
    Friend WithEvents ИзменитьИдентификаторMicroimpulsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ChatAImenu As ToolStripMenuItem
    Friend WithEvents ChatAImenuTop As ToolStripButton
    Friend WithEvents ЛогОтправленныхСообщенийToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem87 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem88 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem89 As ToolStripSeparator
    Friend WithEvents НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ИзменитьПредыдущийТарифToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ОтчётОПодключенияхToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' Returns a system color as a COLORREF integer, with red in the low byte and blue in the
    ''' third, so ColorTranslator.FromWin32 converts it to a Color.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetSysColor")>
    Private Shared Function GetSysColor(ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Passes the string as UTF-16 and takes the DT_ flags above in uFormat. An nCount of -1 draws
    ''' up to the terminating null, and the return value is the height of the drawn text.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="DrawTextW", CharSet:=CharSet.Unicode)>
    Private Shared Function DrawTextW(ByVal hdc As IntPtr, ByVal lpString As String, ByVal nCount As Integer, ByRef lpRect As Rectangle, ByVal uFormat As UInteger) As Integer
    End Function

    ''' <summary>
    ''' This overload marshals lParam as a reference to a Point (two Integers), which fits messages
    ''' that write a POINT back, such as LVM_GETITEMPOSITION and LVM_GETSCROLLPOS. SetLastError lets
    ''' Marshal.GetLastWin32Error report a failure after the call.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", SetLastError:=True)>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByRef lParam As Point) As Integer
    End Function
End Class
