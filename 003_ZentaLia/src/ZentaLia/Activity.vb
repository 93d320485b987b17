' Partial Windows Forms class that declares the controls and per-window state of an activity view,
' plus one menu handler that passes a host-resolve request to ResolveSelectedFlows. Fields come in
' matching sets: two time-interval split buttons with mirrored menu items, paired Rx/Tx graph
' controls, two SQL objects, three index arrays, and three sort column/direction pairs. Every
' field except the constant belongs to the instance, so two open Activity windows never share
' lists, filters or sort state.
Imports System.Data.SqlClient
Imports TheCodeKing.ActiveButtons.Controls
Imports System.Windows.Forms.ToolTip
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.DockStyle
Imports ZedGraph

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Activity
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ShowTx As System.Windows.Forms.CheckBox
    Friend WithEvents ShowRx As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents БалансToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectTimeInterval As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ЗаСуткиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Menu items whose names end in 2 mirror the first SelectTimeInterval set one for one, giving
    ''' the second split button the same interval choices.
    ''' </summary>
    Friend WithEvents SelectTimeInterval2 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ЗаСуткиToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗавсёвремяToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton13 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton14 As System.Windows.Forms.ToolStripButton
    Friend WithEvents КопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents КопироватьToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton15 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton16 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents WhoisToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WhoisToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents Period As ToolStripDropDownButton
    Friend WithEvents ДеньToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents МесяцToolStripMenuItem As ToolStripMenuItem

    ''' <summary>
    ''' These four graph controls are declared without WithEvents, so no Handles clause can bind to
    ''' them and any event wiring has to use AddHandler.
    ''' </summary>
    Friend Zg1_Rx As ZedGraphControl
    Friend Zg1_Tx As ZedGraphControl
    Friend Zg2_Rx As ZedGraphControl
    Friend Zg2_Tx As ZedGraphControl

    'TX ГРАФИК (отдаём в инет)
    Public myPane As GraphPane
    '********************************************************************
    'Приватные переменные, которые невозможно сделать глобальными, иначе
    'при открытии 2ух форм, данные из 1ой перетрут 2ую !
    'переменные для хранения списков
    ''' <summary>
    ''' FlowDATA and FlowDATA2 are Public but belong to the instance, so each open Activity form
    ''' keeps its own flow lists, as the note above requires. Both are Nothing until a list is
    ''' assigned.
    ''' </summary>
    Public FlowDATA As List(Of Core.FlowStruct2)
    ''' <summary>
    ''' FastDATA has no initializer and stays Nothing until assigned, unlike ActivityDATA and
    ''' FlowDATA2, which are created with the form.
    ''' </summary>
    Friend FastDATA As List(Of Object)
    '--------------------------------------------
    Public BreakCreation As Boolean
    ''' <summary>
    ''' The three index arrays are declared without bounds, so each is Nothing until it is ReDim'd
    ''' or assigned, and its length must not be read before that.
    ''' </summary>
    Private FlowIndixes() As Long    'массив индексов
    Private FastIndixes() As Long    'массив индексов
    Private ActivityIndixes() As Long 'массив индексов
    Public AllClients As Boolean     'Разрешить всем клиентам!!!
    Private StopAll As Boolean
    ''' <summary>
    ''' The NowResolving flags are private per instance and start False, so a resolve running in one
    ''' window does not block another.
    ''' </summary>
    Private NowResolving As Boolean
    Private NowResolving2 As Boolean
    Private NowResolving3 As Boolean

    Friend UseYesFilter As Boolean
    Friend UseNoFilter As Boolean
    Public NowClosing As Boolean
    ''' <summary>
    ''' The value is a Long constant of 9,999,999 and is implicitly Shared, so it is the same for
    ''' every Activity window.
    ''' </summary>
    Private Const MAX_FILTERED_RECORDS As Long = 9999999L
    '**************************************************

    Friend SQLObj As SQL

    '***********************************************
    '*   Таймер для сворачивания <> разворачивания *

    Private CtrlDown As Boolean


    ''' <summary>
    ''' MyTimer is separate from Timer1 and Timer2 and lacks WithEvents, so its Tick can only be
    ''' handled through AddHandler.
    ''' </summary>
    Private MyTimer As System.Windows.Forms.Timer
    Private Processing3 As Boolean
    'ВТОРАЯ ВКЛАДКА
    Friend SQLObj2 As SQL
    Friend MyDate_1 As Date
    Friend MyDate_2 As Date
    Private MemAlert As Boolean

    Friend _Text As String = ""
    Friend ActivityDATA As New List(Of Object)
    Public FlowDATA2 As New List(Of FlowStruct2)
#Region "Declerations"
    Private CancelResolve As Boolean = False
    Private Processing As Boolean = False
    Private Processing2 As Boolean = False

    ''' <summary>
    ''' Each list view gets its own sort column and direction pair. The second pair starts on column
    ''' index 2 while the others start on 0, and all three directions start at 1.
    ''' </summary>
    Private ColSort As Integer = 0
    Private DirectionSort As Integer = 1
    Private ColSort2 As Integer = 2
    Private DirectionSort2 As Integer = 1
    Private ColSort3 As Integer = 0
    Private DirectionSort3 As Integer = 1

#End Region

    ''' <summary>
    ''' The include and exclude string lists are created empty for each form. They sit beside the
    ''' UseYesFilter and UseNoFilter flags, which start False.
    ''' </summary>
    Friend FilterListYes As New List(Of String)
    Friend FilterListNo As New List(Of String)

    Private MyFiltersList As New FilterList

    Private Filter As New ActivityFilterInfo

    ''' <summary>
    ''' MoreLessTriger starts at 1 rather than the Integer default of 0.
    ''' </summary>
    Private MoreLessTriger As Integer = 1

    ''' <summary>
    ''' FirstFilter starts True, unlike the other Boolean flags, which take the default False.
    ''' </summary>
    Friend FirstFilter As Boolean = True
    ''' <summary>
    ''' The auto-implemented property has a New initializer, so each form instance gets its own
    ''' empty Usr list and never returns Nothing at first read.
    ''' </summary>
    Public Property Usr As New List(Of String)

    ''' <summary>
    ''' The handler ignores sender and e and only delegates, so the resolve work for the selected
    ''' flows lives entirely in ResolveSelectedFlows.
    ''' </summary>
    Private Sub РаспознатьХостToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РаспознатьХостToolStripMenuItem.Click
        ResolveSelectedFlows()
    End Sub
End Class
End Namespace
