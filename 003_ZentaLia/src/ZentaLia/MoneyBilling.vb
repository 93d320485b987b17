' Declares the Windows Forms designer half of the MoneyBilling form: the toolbar, list columns,
' context menus, timer and image lists it holds, plus its disposal logic. It also declares two
' entry points into dwmapi.dll for desktop composition, and the per-form state fields that the
' rest of the class shares. Importing System.IO.File, a class rather than a namespace, lets this
' class call File's shared members without qualification, and InteropServices supplies DllImport.
Imports System.IO.File
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports TheCodeKing.ActiveButtons.Controls

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally guarantees the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone. The container can be Nothing if the form created no components that need
            ' one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs on every path, so the form's own window resources are released exactly once per
            ' Dispose call.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls are WithEvents fields, so Handles clauses bind to whatever control is currently
    ''' assigned; assigning a new control to a field moves those handlers to it. Friend lets other
    ''' code in the assembly reach them directly.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents CButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents УдалитьИзОтчётаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ВExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MyProgress As System.Windows.Forms.ToolStripLabel
    Friend WithEvents AllClients As System.Windows.Forms.CheckBox
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ПополнитьБалансToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ПополнитьБалансToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьКлиентаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonForCaptionTool As System.Windows.Forms.Button
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ДобавитьПлатёжToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowCards As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowLiqPay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowPayeer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowComepay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowOnpay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents SelectTimeInterval As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ЗаСуткиToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаМесяцToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаВсёВремяToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаЧасToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ЗаПрошлыйГодToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents СкрытьАбонплатуToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ЛегендаToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents КопироватьВБуферToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РедактироватьАктуальныйБалансToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearFilter2 As System.Windows.Forms.PictureBox
    Friend WithEvents ColumnsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BreakCalc As System.Windows.Forms.ToolStripButton
    Friend WithEvents SearchBOX As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents РаспечататьКвитанциюToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' The body is empty because DllImport routes the call to the native function. The Integer
    ''' result is the HRESULT, and the answer comes back through the ByRef Boolean, which is
    ''' marshalled as a 4-byte Win32 BOOL. SetLastError lets callers read Marshal.GetLastWin32Error
    ''' afterwards. dwmapi.dll exists only on Windows Vista and later, so on older systems the call
    ''' throws DllNotFoundException.
    ''' </summary>
    <DllImport("dwmapi.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Integer

    End Function
    ''' <summary>
    ''' EntryPoint binds the native DwmEnableComposition to a differently named managed method. The
    ''' action argument takes the DWM_EC_DISABLECOMPOSITION or DWM_EC_ENABLECOMPOSITION values, and
    ''' the UInt32 result is the HRESULT. Being Protected Shared, only this form and classes derived
    ''' from it can call it.
    ''' </summary>
    <DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")> _
    Protected Shared Function Win32DwmEnableComposition(ByVal uCompositionAction As UInt32) As UInt32

    End Function

    ''' <summary>
    ''' Dim at class level makes the array Private. It stays Nothing until something assigns it, so
    ''' reading its length first would throw.
    ''' </summary>
    Dim MoneyBillingIndixies() As Long
    Private CtrlDown As Boolean
    ''' <summary>
    ''' Both names share the single As clause, so each is typed SQL and starts as Nothing.
    ''' </summary>
    Friend SQLobj, SQLobj2 As SQL

    ''' <summary>
    ''' Typed as Icon, so it starts as Nothing until assigned.
    ''' </summary>
    Dim SavedCursor As Icon   ' Положение курсора Down

    ''' <summary>
    ''' Rectangle is a structure, so this starts as Rectangle.Empty (all zero), not Nothing.
    ''' </summary>
    Private _buttPosition As Rectangle
    ''' <summary>
    ''' Both library references start as Nothing and must be assigned before any member is used.
    ''' </summary>
    Private MenuButtons As IActiveMenu
    Private HeaderButton As ActiveButton

    ''' <summary>
    ''' One As clause types both as Boolean, and both start False.
    ''' </summary>
    Dim ShowPrivat24, ShowTelCell As Boolean

    Friend FromMikroBILL As Boolean
    ''' <summary>
    ''' Public, unlike the Friend flags around it, so code outside the assembly can also set it; it
    ''' starts False.
    ''' </summary>
    Public BreakCreation As Boolean     ' Отменять ли создание отчёта
    Friend InitializedColumns As Boolean

    ''' <summary>
    ''' A compile-time Char constant, so uses of it are replaced by the tab character itself.
    ''' </summary>
    Private Const My_TAB As Char = ControlChars.Tab

End Class
End Namespace
