' Designer-generated Windows Forms form class that holds its state in fields: Friend fields can be
' read and set by other code in the same assembly, Private ones only inside this class, and the
' lists are created empty when the form is constructed, except one.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Private CtrlDown As Boolean
    Friend FilterState As Integer = 0
    Private TicketsLayoutList As New List(Of Integer)
    Private ColSort As Integer = 1
    Private DirectionSort As Integer = 1
    ''' <summary>
    ''' Unlike the other lists, this one starts as Nothing and must be assigned before it is read.
    ''' </summary>
    Private TicketsList As List(Of Settings.Ticket_DB)
    ''' <summary>
    ''' Starts at Date.MaxValue, the latest representable DateTime, rather than the zero default.
    ''' </summary>
    Private FilterTime As DateTime = Date.MaxValue
    Friend UsersFilter As New List(Of Long)
    Private FirstFilter As Boolean
    Friend AllTime As Boolean
    Friend TicketTypesDictionary As Dictionary(Of Long, Settings.TicketsTypeInfo)
    Friend TTlock As Object
    Friend SQLobj1 As SQL
    Friend SQLobj2 As SQL
    Friend AddToUserGUID As Long
    Private BreakCreation As Boolean
    Private NeedSelectFilter As Boolean
#Disable Warning IDE0044 ' Добавить модификатор только для чтения
    ''' <summary>
    ''' WithEvents lets methods of this class handle the timer's events through Handles clauses.
    ''' </summary>
    Private WithEvents FilterTimer As New Timer
#Enable Warning IDE0044 ' Добавить модификатор только для чтения
    Friend AddToUser As String
    Friend DstUsr As User
    Friend DstAddress As String
    Friend NowClosing As Boolean
    Public Usr As New List(Of Integer)
    Public AllClients As Boolean = True
    Friend ShowAllTickets As Boolean

    Private MouseClickX, MouseClickY, CurColumnIndex As Integer
    Friend InitializedColumns As Boolean
    Private NowHTDResized As Boolean
End Class
