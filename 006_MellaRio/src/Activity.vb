' Declares the state of the Activity form: toolbar, menu, tab and list controls, four ZedGraph
' controls split into Rx and Tx pairs, the data lists behind the views, sort and filter settings,
' two SQL handles and a set of Boolean flags. Most controls are WithEvents so that Handles clauses
' in the class can bind to their events; the four graph controls are not. Fields without an
' initializer start at their .NET defaults, so lists built with New begin empty while FastDATA,
' both SQL handles and myPane stay Nothing until assigned. The one event handler here forwards a
' menu click to ResolveSelectedFlows.
Imports System.Math
Imports MellaRio.Core
Imports ZedGraph

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Activity
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The IContainer is only declared here; nothing in this part assigns it, so it is Nothing
    ''' until set.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents MyDate1 As ToolStripTextBox
    Friend WithEvents ToolStripButton9 As ToolStripButton
    Friend WithEvents ToolStripLabel10 As ToolStripLabel
    Friend WithEvents MyDate2 As ToolStripTextBox
    Friend WithEvents ToolStripButton10 As ToolStripButton
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents ToolStripButton11 As ToolStripButton
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    Friend WithEvents ToolStripButton12 As ToolStripButton
    Friend WithEvents ToolStripLabel11 As ToolStripLabel
    Friend WithEvents ToolStripLabel12 As ToolStripLabel
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Friend WithEvents TabControl2 As TabControl
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents TabPage6 As TabPage
    Friend WithEvents StatusLabel3 As ToolStripLabel
    Friend WithEvents SmallImageList2 As ImageList
    ''' <summary>
    ''' The four graph controls lack WithEvents, so no Handles clause can attach to them; any graph
    ''' event needs AddHandler instead.
    ''' </summary>
    Friend Zg1_Rx As ZedGraph.ZedGraphControl
    Friend Zg1_Tx As ZedGraph.ZedGraphControl
    Friend Zg2_Rx As ZedGraph.ZedGraphControl
    Friend Zg2_Tx As ZedGraph.ZedGraphControl
    Friend WithEvents ContextMenuStrip3 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem4 As ToolStripMenuItem
    Friend WithEvents ColumnHeader16 As ColumnHeader
    Friend WithEvents ShowTx As CheckBox
    Friend WithEvents ShowRx As CheckBox
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents БалансToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As ToolStripSeparator
    Friend WithEvents SelectTimeInterval As ToolStripSplitButton
    Friend WithEvents ЗаСуткиToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As ToolStripSeparator
    Friend WithEvents SelectTimeInterval2 As ToolStripSplitButton
    Friend WithEvents ЗаСуткиToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ЗавсёвремяToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ЗаПредыдущийГодToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Friend WithEvents ToolStripButton13 As ToolStripButton
    Friend WithEvents ToolStripMenuItem13 As ToolStripMenuItem
    Friend WithEvents ToolStripButton14 As ToolStripButton
    Friend WithEvents КопироватьToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents КопироватьToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ColumnHeader17 As ColumnHeader
    Friend WithEvents Timer2 As Timer
    Friend WithEvents ColumnHeader19 As ColumnHeader
    Friend WithEvents ToolStripSeparator19 As ToolStripSeparator
    Friend WithEvents ToolStripButton15 As ToolStripButton
    Friend WithEvents ToolStripButton16 As ToolStripButton
    Friend WithEvents ColumnHeader20 As ColumnHeader
    Friend WithEvents WhoisToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WhoisToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents Period As ToolStripDropDownButton
    Friend WithEvents ДеньToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents МесяцToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnHeader21 As ColumnHeader
    Friend WithEvents Label2 As Label
    Friend WithEvents MainPanel As Panel
    Friend WithEvents ToolStripSeparator20 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem14 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem15 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem16 As ToolStripMenuItem

    ''' <summary>
    ''' Public and without an initializer, so it is Nothing until a pane is assigned; read it only
    ''' after that.
    ''' </summary>
    Public myPane As ZedGraph.GraphPane
    Friend _Text As String = ""
    ''' <summary>
    ''' Created empty at construction, so callers can add to it or count it without a Nothing check.
    ''' </summary>
    Friend ActivityDATA As New List(Of Object)
    ''' <summary>
    ''' FlowDATA holds the flow rows read from the database (Nothing until the first read),
    ''' FlowDATA2 the rows the filter lets through, which the flow list shows.
    ''' </summary>
    Public FlowDATA As List(Of FlowStruct2), FlowDATA2 As New List(Of FlowStruct2)
    ''' <summary>
    ''' Unlike ActivityDATA, this list is not created here and is Nothing until assigned.
    ''' </summary>
    Friend FastDATA As List(Of Object)
    ''' <summary>
    ''' The clients (short GUIDs as text) to query when AllClients is False.
    ''' </summary>
    Public Property Usr As New List(Of String)
    ''' <summary>
    ''' Declared with Dim at class level, so these flags are Private and all start False.
    ''' </summary>
    Dim CancelResolve, Processing, Processing2 As Boolean
    ''' <summary>
    ''' Public and False by default, so other code can set it to signal the form.
    ''' </summary>
    Public BreakCreation As Boolean
    ''' <summary>
    ''' Each sort column starts at 0 (the connection list's at 2) and each direction at 1. The
    ''' Int64 index arrays stay Nothing until filled, so check them before use.
    ''' </summary>
    Dim ColSort As Int32, DirectionSort As Int32 = 1, FlowIndixes() As Int64, FastIndixes() As Int64, ColSort2 As Int32 = 2, DirectionSort2 As Int32 = 1, ColSort3 As Int32, DirectionSort3 As Int32 = 1, ActivityIndixes() As Int64
    ''' <summary>
    ''' Starts False, so the Usr list decides which clients are queried until this is set True.
    ''' </summary>
    Public AllClients As Boolean
    ''' <summary>
    ''' Private flags that all start False.
    ''' </summary>
    Dim StopAll As Boolean, NowResolving, NowResolving2, NowResolving3 As Boolean
    ''' <summary>
    ''' FilterListYes and FilterListNo are both List(Of String), created empty.
    ''' UseYesFilter and UseNoFilter are the Booleans beside them.
    ''' </summary>
    Friend FilterListYes As New List(Of String), FilterListNo As New List(Of String), UseYesFilter, UseNoFilter As Boolean
    Public NowClosing As Boolean
    ''' <summary>
    ''' Both filter holders are created with the form, so they exist before any filter is applied.
    ''' </summary>
    Private MyFiltersList As New FilterList
    Dim Filter As New ActivityFilterInfo
    ''' <summary>
    ''' The only flag here that starts True; every other Boolean field starts False.
    ''' </summary>
    Friend FirstFilter As Boolean = True
    ''' <summary>
    ''' Both totals start at 0.0 as Double defaults.
    ''' </summary>
    Friend FastTotalRx, FastTotalTx As Double
    ''' <summary>
    ''' Nothing until an SQL object is assigned, as is SQLObj2 below.
    ''' </summary>
    Friend SQLObj As SQL
    Dim HostResolved As Boolean
    Dim CtrlDown, ReadedLans As Boolean
    ''' <summary>
    ''' Starts at 1 rather than the Int32 default of 0.
    ''' </summary>
    Dim MoreLessTriger As Int32 = 1
    ''' <summary>
    ''' Unlike Timer2, this timer is not WithEvents, so its Tick can only be wired with AddHandler.
    ''' </summary>
    Dim MyTimer As Timer
    Dim Processing3 As Boolean
    Friend SQLObj2 As SQL
    ''' <summary>
    ''' Both dates start at Date's default value until assigned.
    ''' </summary>
    Friend MyDate_1, MyDate_2 As Date
    Dim MemAlert As Boolean

    ''' <summary>
    ''' The sender and event arguments are ignored; the click only triggers ResolveSelectedFlows
    ''' with no arguments.
    ''' </summary>
    Private Sub РаспознатьХостToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РаспознатьХостToolStripMenuItem.Click
        ResolveSelectedFlows()
    End Sub
End Class
