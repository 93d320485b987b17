' Declares the Windows Forms controls and state fields of the partial form class AddUsr, and
' overrides Dispose so the component container is released before the base form cleans up. Every
' control field is declared WithEvents, so a handler anywhere in the class can attach with a
' Handles clause and is rewired whenever the field is reassigned. The other fields are flags,
' counters, strings and lists that start at their type defaults: False, zero, Nothing or
' Date.MinValue. No field here has an initializer, so each list or array must be assigned before
' code reads it.
Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddUsr
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the container throws, so
        ' the window handle is still released.
        Try
            ' When disposing is False the call comes from finalization, and managed objects must
            ' not be touched then. The Nothing check covers a form that never created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Always runs last, after the form's own components, with the same disposing flag the
            ' caller passed.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend makes the control reachable from other code in the same assembly. WithEvents means
    ''' assigning a new instance moves any Handles-bound handlers to it, and assigning Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents BurstProz As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    ''' <summary>
    ''' A context menu is only shown for controls whose ContextMenuStrip property points to it.
    ''' </summary>
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents СоздатьНесколькоПользователейToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DialIn_ As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents DialInGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TrafInspIndicator As System.Windows.Forms.Label
    Friend WithEvents DatesPanel As System.Windows.Forms.Panel
    Friend WithEvents AddMonth As System.Windows.Forms.Button
    Friend WithEvents Interfaces As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents AddIP As System.Windows.Forms.Button
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents ManyUsersDatesPanel As System.Windows.Forms.Panel
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents ManyUsersTimeLimsPanel As System.Windows.Forms.Panel
    Friend WithEvents ManyUsersTimeLims As System.Windows.Forms.Button
    Friend WithEvents LimitsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents LimitsPanel3 As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents LimitsPanel2 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents ManyUsersLimsPanel As System.Windows.Forms.Panel
    Friend WithEvents ManyUsersLims As System.Windows.Forms.Button
    ''' <summary>
    ''' The three ToolStripButton fields that follow only appear on screen once they are added to
    ''' this strip's Items.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupsTimeLimitsPanel As System.Windows.Forms.Panel
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents GroupsBOX As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents IP_CommentContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents КомментарифйДляШЗToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PersSPD As System.Windows.Forms.Label
    Friend WithEvents ClearPersSPD As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents СкопироватьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВставитьToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Holds the two pages declared here, TabPage1 and TabPage2. Controls placed on a page that is
    ''' not selected are still created and keep their values.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ContractPreffix As System.Windows.Forms.TextBox
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Skype As System.Windows.Forms.TextBox
    Friend WithEvents ADR2 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents MobTel As System.Windows.Forms.TextBox
    Friend WithEvents HomeTel As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents ADR As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents SMSto As System.Windows.Forms.Button
    Friend WithEvents Prim3Text As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Prim2Text As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents BornDate As System.Windows.Forms.TextBox
    Friend WithEvents FIO As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents DOG As System.Windows.Forms.TextBox
    Friend WithEvents RefContract As System.Windows.Forms.Button
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents PassportVidan As System.Windows.Forms.TextBox
    Friend WithEvents BornIn As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents REK As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents ICQ As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents PrimText As System.Windows.Forms.TextBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents INN As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents RS As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Bank As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents KPP As System.Windows.Forms.TextBox
    Friend WithEvents OGRN As System.Windows.Forms.TextBox
    Friend WithEvents BIK As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents KS As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Principal As System.Windows.Forms.TextBox
    Friend WithEvents Prim4Text As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents PersonalGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PersonalCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents InformText2 As System.Windows.Forms.TextBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents InformText As System.Windows.Forms.TextBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Company As System.Windows.Forms.TextBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents FilesAndObjects As System.Windows.Forms.Button
    Friend WithEvents AddMonth0 As System.Windows.Forms.Button
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents FIO2 As System.Windows.Forms.TextBox
    Friend WithEvents FIO1 As System.Windows.Forms.TextBox
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents PassportDate As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents PassportNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents PassportSeria As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents PassportCode As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label

    ''' <summary>
    ''' Dim at class level declares a Private field. It stays Nothing until assigned.
    ''' </summary>
    Dim ML As MonthLims
    Dim DL As DayPrior
    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can set it. It starts as False.
    ''' </summary>
    Friend BreakCreation As Boolean 'Блокатор создания пользователя
    Private CreatingMany As Boolean     'создание нескольких пользователей
    ''' <summary>
    ''' Stays Nothing until a list is assigned, so reading Count before that throws.
    ''' </summary>
    Private _SelectedUsers As List(Of User)  'выбранные пользователи
    Private ChangedSpeed As Boolean  'Была ли изменена скорость
    ''' <summary>
    ''' All five lists are declared on one line without New. Each stays Nothing until it is assigned
    ''' separately, and assigning one does not create the others.
    ''' </summary>
    Friend AddintionalIP, AddintionalMAC, AddintionalComments, AddintionalLogins, AddintionalPasss As List(Of String)
    ''' <summary>
    ''' Same as the string lists above: both date lists are Nothing until assigned.
    ''' </summary>
    Friend AddintionalCreationDate, AddintionalLastactivityDate As List(Of Date)
    ''' <summary>
    ''' Holds Long values, so values wider than 32 bits fit without overflow.
    ''' </summary>
    Friend AdditionalGUIDs As List(Of Long)
    ''' <summary>
    ''' Nothing until assigned, like the other lists.
    ''' </summary>
    Friend Acc_Indixes As List(Of Integer)
    ''' <summary>
    ''' Defaults to Nothing rather than an empty string. String.IsNullOrEmpty treats both the same,
    ''' but a direct comparison with Is Nothing does not.
    ''' </summary>
    Friend IP_Comment As String     'комментарий ШЗ

    Private NoSave As Boolean   'блокировщик сохранений
    Friend BreakAction As Boolean  'блокировщик операций в случае неверности данных

    ''' <summary>
    ''' Nothing until an instance is assigned, so any member call before that throws
    ''' NullReferenceException.
    ''' </summary>
    Private SLC3 As SaveLoadCore3

    ''' <summary>
    ''' Starts at 0.
    ''' </summary>
    Private NumOfLogin As Integer

    'Создание нескольких пользователей
    Public ManyUsers As Boolean
    ''' <summary>
    ''' Friend, so other forms in the assembly can read or set it. It defaults to False.
    ''' </summary>
    Friend PersSpeedEnabed As Boolean
    ''' <summary>
    ''' Friend Boolean that defaults to False.
    ''' </summary>
    Friend NoCkeckCorrection As Boolean

    'Смена ИП
    Private ManualIPChanged As Boolean  'изменять ли IP вручную
    Private MakeFixedMac As Boolean             'фиксировать ли МАС-адрес
    Friend FirstOpenedPI As Boolean 'была ли форма уже открыта
    Private PrevGroup As String         'предыдущая группа

    Public IPIndex As Integer   'второй индекс (для нескольких пользователей)

    ''' <summary>
    ''' A separate field from the components container that Dispose above releases.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer

    ''' <summary>
    ''' Public, so any code holding the form can set it. It defaults to False.
    ''' </summary>
    Public NoChangeIP As Boolean
    ''' <summary>
    ''' Defaults to Nothing until a value is stored.
    ''' </summary>
    Friend PrevInterface As String
    ''' <summary>
    ''' Holds Date.MinValue until first set. Subtracting it from Now therefore gives a very large
    ''' span, not zero.
    ''' </summary>
    Private LastManipulate As Date
    ''' <summary>
    ''' WithEvents lets a Tick handler bind with Handles. A Windows Forms timer raises Tick on the
    ''' UI thread, so handlers can touch controls directly.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Starts as False.
    ''' </summary>
    Private CtrlDown As Boolean

    'Автодополнение
    Dim AutoSyntaxFRM As AutoSyntax
    ''' <summary>
    ''' A dynamic array with no size. It is Nothing until assigned or ReDim'd, so reading Length or
    ''' UBound before that fails.
    ''' </summary>
    Dim AddressArray() As String
    ''' <summary>
    ''' Integer that starts at 0.
    ''' </summary>
    Dim Stage As Integer
    ''' <summary>
    ''' Starts as False.
    ''' </summary>
    Dim NoProcessFocus As Boolean
    ''' <summary>
    ''' An array of lists. Both the array itself and, after a ReDim, each element start as Nothing,
    ''' so each list needs its own New before Add is called.
    ''' </summary>
    Dim AddressComponents() As List(Of String)
    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Dim ContractN As Integer

End Class
End Namespace
