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
    Private TicketsList As List(Of Object())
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


#Region "ПЕРЕТАСКИВАНИЕ ФОРМЫ"
    ''' <summary>
    ''' dwmapi.dll exists only from Windows Vista on, so on an older system this call throws
    ''' DllNotFoundException when it is made, not when the form loads, and a caller that may run
    ''' there has to catch it. The returned Int32 is an HRESULT where zero means success, and
    ''' pfEnabled is only meaningful in that case.
    ''' </summary>
    <Runtime.InteropServices.DllImport("dwmapi.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Int32
    End Function
    ''' <summary>
    ''' EntryPoint maps this managed name onto the native DwmEnableComposition export. A
    ''' uCompositionAction of 0 turns desktop composition off and 1 turns it on.
    ''' </summary>
    <Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")>
    Shared Protected Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger
    End Function
#End Region

#Region "MENU BUTTONS"
    Private MenuButtons As IActiveMenu
    Private HeaderButton As ActiveButton
#End Region


    Friend ShowAllTickets As Boolean
    Friend InitializedColumns As Boolean

End Class
End Namespace
