' Declares the fields of a Windows Forms form. Some fields refer to its menus, tool strips, list
' views, image lists, panels and labels. The rest hold plain state such as flags, timestamps,
' lists, arrays, timers and drawing objects. No declaration has an initializer, so until other
' code assigns them, references, arrays and Strings are Nothing, Booleans are False and Dates hold
' the default Date value. The DesignerGenerated attribute marks the class as maintained by the
' Windows Forms designer, and events of the WithEvents fields can be bound through Handles
' clauses, while the others need AddHandler.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Typed as the IContainer interface and not declared WithEvents, it stays Nothing until an
    ''' instance is assigned to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Assigning a new object to a WithEvents field detaches any Handles-bound handlers from the
    ''' previous object and attaches them to the new one, so replacing a control through one of
    ''' these fields keeps its handlers wired.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem9 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Friend WithEvents DenyImageList As ImageList
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripButton2 As ToolStripButton
    Friend WithEvents ToolStripButton3 As ToolStripButton
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents ToolStripButton5 As ToolStripButton
    Friend WithEvents ToolStripButton6 As ToolStripButton
    Friend WithEvents ToolStrip3 As ToolStrip
    Friend WithEvents ToolStripButton7 As ToolStripButton
    Friend WithEvents ToolStripButton8 As ToolStripButton
    Friend WithEvents ToolStripButton9 As ToolStripButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents ToolStrip4 As ToolStrip
    Friend WithEvents ToolStripButton10 As ToolStripButton
    Friend WithEvents ToolStripButton11 As ToolStripButton
    Friend WithEvents ToolStripButton12 As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripButton13 As ToolStripButton
    Friend WithEvents CardsList As ListView
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents ScriptsContext As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem14 As ToolStripMenuItem
    Friend WithEvents ImageList4 As ImageList
    Friend WithEvents ScriptsList As ListView
    Friend WithEvents ColumnHeader10 As ColumnHeader
    Friend WithEvents ColumnHeader11 As ColumnHeader
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents FirewallPanel As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStripButton22 As ToolStripButton
    Friend WithEvents ToolStripButton25 As ToolStripButton
    Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
    ''' <summary>
    ''' The Cyrillic-named fields are ordinary identifiers, since VB allows Unicode letters in
    ''' names, and every reference or Handles clause must use the exact spelling.
    ''' </summary>
    Friend WithEvents СделатьКартойПоУмолчаниюToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Despite its MenuItem name this field is typed ToolStripSeparator, so it has no Checked or
    ''' DropDownItems members and a cast to ToolStripMenuItem fails. The same holds for
    ''' ToolStripMenuItem16, 28, 99, 23, 30 and 32.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem15 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem16 As ToolStripSeparator
    Friend WithEvents ЗадействоватьСкриптToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ОтключитьСкриптToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ВыполнитьСкпритToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Button3 As Button
    Friend WithEvents ToolStrip6 As ToolStrip
    Friend WithEvents ToolStripButton38 As ToolStripButton
    Friend WithEvents ToolStripButton39 As ToolStripButton
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents ToolStripButton14 As ToolStripButton
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents ToolStrip7 As ToolStrip
    Friend WithEvents ToolStripButton15 As ToolStripButton
    Friend WithEvents ToolStripButton32 As ToolStripButton
    Friend WithEvents ToolStripButton33 As ToolStripButton
    Friend WithEvents GroupsList As ListView
    Friend WithEvents ColumnHeader13 As ColumnHeader
    Friend WithEvents ColumnHeader14 As ColumnHeader
    Friend WithEvents GroupsContext As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem17 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem19 As ToolStripMenuItem
    Friend WithEvents ImageList5 As ImageList
    Friend WithEvents TabPage6 As TabPage
    Friend WithEvents ToolStrip8 As ToolStrip
    Friend WithEvents ToolStripButton20 As ToolStripButton
    Friend WithEvents ToolStripButton21 As ToolStripButton
    Friend WithEvents ToolStripButton23 As ToolStripButton
    Friend WithEvents ServicesList As ListView
    Friend WithEvents ColumnHeader15 As ColumnHeader
    Friend WithEvents ColumnHeader16 As ColumnHeader
    Friend WithEvents ServicesContext As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem20 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem22 As ToolStripMenuItem
    Friend WithEvents ImageList6 As ImageList
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents ToolStripButton16 As ToolStripButton
    Friend WithEvents ClientsSeparator As ToolStripSeparator
    Friend WithEvents HideLabel As Label
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents InfoLabel As Label
    Friend WithEvents ColumnHeader17 As ColumnHeader
    Friend WithEvents ColumnHeader23 As ColumnHeader
    Friend WithEvents ColumnHeader24 As ColumnHeader
    Friend WithEvents ColumnHeader25 As ColumnHeader
    Friend WithEvents ToolStripMenuItem28 As ToolStripSeparator
    Friend WithEvents ПерсональнаяАбонПлатаToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem99 As ToolStripSeparator
    ''' <summary>
    ''' ClearFilter1 to 3 are PictureBoxes while SearchBOX1 to 3 are ToolStripTextBoxes. A
    ''' PictureBox is a Control rather than a ToolStripItem, so it cannot sit directly in a
    ''' ToolStrip's Items collection.
    ''' </summary>
    Friend WithEvents ClearFilter2 As PictureBox
    Friend WithEvents SearchBOX2 As ToolStripTextBox
    Friend WithEvents ClearFilter1 As PictureBox
    Friend WithEvents SearchBOX1 As ToolStripTextBox
    Friend WithEvents ClearFilter3 As PictureBox
    Friend WithEvents ToolStrip10 As ToolStrip
    Friend WithEvents ToolStripButton40 As ToolStripButton
    Friend WithEvents ToolStripButton41 As ToolStripButton
    Friend WithEvents ToolStripButton42 As ToolStripButton
    Friend WithEvents ToolStripSeparator23 As ToolStripSeparator
    Friend WithEvents ToolStripButton43 As ToolStripButton
    Friend WithEvents SearchBOX3 As ToolStripTextBox
    Friend WithEvents ClientsLabel As ToolStripLabel
    Friend WithEvents ClientsLabel2 As ToolStripLabel
    Friend WithEvents MainPanel As Panel
    Friend WithEvents ColumnHeader26 As ColumnHeader
    Friend WithEvents ЗапланированноеОтключениеToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnHeader27 As ColumnHeader
    Friend WithEvents ToolStripSeparator24 As ToolStripSeparator
    Friend WithEvents ToolStripButton44 As ToolStripButton
    Friend WithEvents ToolStripSeparator25 As ToolStripSeparator
    Friend WithEvents ToolStripButton45 As ToolStripButton
    Friend WithEvents ToolStripButton46 As ToolStripButton
    Friend WithEvents ToolStripSeparator26 As ToolStripSeparator
    Friend WithEvents InfoPanel As Panel
    Friend WithEvents InfoLabel2 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ColumnHeader28 As ColumnHeader
    Friend WithEvents ResetPrePayment As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem23 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem29 As ToolStripMenuItem
    Friend WithEvents ToolStripButton29 As ToolStripButton
    Friend WithEvents ToolStripSeparator27 As ToolStripSeparator
    Friend WithEvents ToolStripButton48 As ToolStripButton
    Friend WithEvents ИзменитьКоличествоToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem30 As ToolStripSeparator
    Friend WithEvents ColumnHeader29 As ColumnHeader
    Friend WithEvents ОтменитьЗапланированноеToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem31 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem32 As ToolStripSeparator
    ''' <summary>
    ''' From here the fields are mostly plain state rather than controls, and apart from Timer1 none
    ''' is declared WithEvents.
    ''' </summary>
    Friend FirstCardsShown As Boolean
    Friend CtrlDown As Boolean
    Friend BackLink As Core.GRP_BG_info
    Friend NowBlockedWindow As Boolean
    Friend OpenAfeterShow As Boolean
    ''' <summary>
    ''' In VB.NET a single As clause applies to every name in the list, so all three of these are
    ''' Strings, not just the last.
    ''' </summary>
    Friend SelectAfeterShow, SelectAfeterShow2, SelectAfeterShow3 As String
    ''' <summary>
    ''' Public on a member of a Friend class still limits access to the assembly, because the
    ''' enclosing type cannot be reached from outside it.
    ''' </summary>
    Public UsrsList As System.Collections.Generic.List(Of User)
    ''' <summary>
    ''' Declared without bounds, these Boolean arrays are Nothing until ReDim or an assignment gives
    ''' them storage, and indexing them earlier throws NullReferenceException.
    ''' </summary>
    Friend GlobalServicesState() As Boolean
    Friend GlobalServicesColor() As Boolean
    Friend GlobalDrawedCheckBoxes() As Boolean
    Friend RetServiceMessage As System.Collections.Generic.List(Of String)
    Friend RetToMeCommand As System.Collections.Generic.List(Of ServiceConnector.CMD_Stack_info)
    Public NowClosing As Boolean
    ''' <summary>
    ''' Dim at class level makes these fields Private. The shared As clause makes all three Integer
    ''' arrays, each Nothing until sized.
    ''' </summary>
    Dim GroupsLayoutList(), TarifsLayoutList(), ServicesLayoutList() As Integer
    Friend ForceServiceMessage As Boolean
    Friend NotHided As Boolean
    ''' <summary>
    ''' In an Object array each element may hold any type, so every read needs a conversion or late
    ''' binding before the value can be used as something specific.
    ''' </summary>
    Dim _TurboAndPromisePay() As Object
    Dim NowCheckedServices As System.Collections.Generic.List(Of Long)
    Friend MyGroups As System.Collections.Generic.List(Of Settings.GroupInfo)
    Friend MyTariffs As System.Collections.Generic.List(Of Settings.TarifInfo)
    Friend MyGroupsLVI As System.Collections.Generic.List(Of System.Windows.Forms.ListViewItem)
    Friend MyTarifsLVI As System.Collections.Generic.List(Of System.Windows.Forms.ListViewItem)
    Friend MyServices As System.Collections.Generic.List(Of Object)
    Dim ServicesInited As Boolean
    Dim FirstClickToService As Boolean
    Dim ConnectedServices As System.Collections.Generic.List(Of Long)
    Private FirstOpen As Boolean
    Friend NeedDoubleBuffer As Boolean
    ''' <summary>
    ''' Timer1 is WithEvents, so its events can be bound with Handles. aTimer and MyTimer below are
    ''' not, so any Tick handler for them must be attached with AddHandler.
    ''' </summary>
    Friend WithEvents Timer1 As Timer
    ''' <summary>
    ''' Date fields start at the earliest representable Date, so any elapsed-time comparison made
    ''' before the first assignment sees a very large gap.
    ''' </summary>
    Friend LastRefCards As Date
    Dim LansListA As System.Collections.Generic.List(Of System.Windows.Forms.ListViewItem)
    Friend IconsLoaded As Boolean
    Friend LastTikLoaded As Date
    Dim aTimer As System.Windows.Forms.Timer
    Friend FilterTime As Date
    Friend Connections As System.Collections.Generic.List(Of Settings.Connection)
    Dim NoSelectList As Boolean
    Friend MoveObjects As System.Collections.Generic.List(Of String)
    Dim NowResizing As Boolean
    ''' <summary>
    ''' SolidBrush and StringFormat implement IDisposable and wrap GDI+ handles. These declarations
    ''' create no instances, so each field is Nothing until assigned.
    ''' </summary>
    Dim txtbrsh As SolidBrush
    Dim sf As StringFormat
    Dim BrushHighlight As SolidBrush
    Dim RGB_Brush As SolidBrush
    ''' <summary>
    ''' Like the other unsized arrays, SVC_TMP and both UsersOnServices arrays are Nothing until
    ''' given storage, and once sized the Integer elements start at zero.
    ''' </summary>
    Friend SVC_TMP() As Boolean
    Friend UsersOnServices() As Integer
    Friend UsersOnServices2() As Integer
    Dim CloseHalt As Boolean
    ''' <summary>
    ''' These are Private like the other Dim fields, and all three names share the String type
    ''' through the single As clause.
    ''' </summary>
    Dim PrevText2, PrevText1, PrevText3 As String
    Dim FirstInited As Boolean
    Dim MyTimer As Windows.Forms.Timer
End Class
