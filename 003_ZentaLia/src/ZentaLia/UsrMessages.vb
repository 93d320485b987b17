Imports System.Net.Mail
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.ServiceModel.Configuration
Imports System.Drawing.Printing
Imports Ionic.Zlib
Imports Ionic.Zip
Imports TheCodeKing.ActiveButtons.Controls
Imports ZentaLia.SQL
Imports ZentaLia.Main

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UsrMessages
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on an explicit Dispose. On the finalizer path, where
            ' disposing is False, other managed objects may already be finalized and must not be
            ' touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This call sits in Finally so the base form still releases its window handle and
            ' child controls even when disposing the components container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Boolean fields start as False, so every flag declared here begins cleared until code sets
    ''' it.
    ''' </summary>
    Private CtrlDown As Boolean
    Private TicketsList As List(Of Settings.Ticket_DB)
    'List of CT for applying filters 
    'Time for applying 2nd filter 
    'Filter tickets by assigned user
    'Col for MsgsList sorting 
    'This var needs in order not to skip tickets while first filtering 
    Friend AllTime As Boolean

    'Needs for connectivity to SQL server by thread
    Friend SQLobj1 As SQL
    Friend SQLobj2 As SQL


    Private NeedSelectFilter As Boolean


    Friend FilterState As Integer = 0
    Private TicketsLayoutList As New List(Of Integer)

    Private FilterTime As Date = Date.MaxValue
    Friend UsersFilter As New List(Of Long)
    Private ColSort As Integer = 1
    Private DirectionSort As Integer = 1
    Private FirstFilter As Boolean = False
    Public BreakCreation As Boolean = False
    Friend WithEvents FilterTimer As New Timer

    Friend NowClosing As Boolean = False
    Public Usr As New Generic.List(Of Integer)
    Public AllClients As Boolean = True


    Friend ShowAllTickets As Boolean
    Friend InitializedColumns As Boolean

End Class
End Namespace
