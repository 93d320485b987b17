' Holds the designer-generated declarations of a Windows Forms form: one field per tool strip,
' button, separator, list view with its column headers, context menu, image list, tab page, group
' box, label and panel, plus a few plain state fields and the Dispose override. The control fields
' are declared WithEvents, so handlers elsewhere in the class can bind to them through Handles
' clauses. Teardown runs in a fixed order: the components container is released first, then the
' base Form disposes its window handle and child controls. The Imports line lets types from
' ZentaLia.Core be named without qualification.
Imports ZentaLia.Core

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This is the container Dispose releases, and Dispose checks it for Nothing before use.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each control field is Friend and WithEvents, so any code in the assembly can reach it. A
    ''' Handles clause on a method of this class binds to its events, and that binding follows
    ''' whatever object is later assigned to the field. Until a field is assigned it holds Nothing,
    ''' so touching that control before then throws a NullReferenceException.
    ''' </summary>
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton12 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton13 As System.Windows.Forms.ToolStripButton
    Friend WithEvents CardsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A ContextMenuStrip opens only when it is assigned to a control's ContextMenuStrip property
    ''' or shown explicitly. Declaring the field does not attach it to anything.
    ''' </summary>
    Friend WithEvents ScriptsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' An ImageList serves images by index or key, and a list view using it looks each icon up by
    ''' the item's ImageIndex or ImageKey. Reordering the images therefore changes which icon an
    ''' item shows when it is looked up by index.
    ''' </summary>
    Friend WithEvents ImageList4 As System.Windows.Forms.ImageList
    Friend WithEvents ScriptsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FirewallPanel As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStripButton22 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton25 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Identifiers written in Cyrillic are ordinary Visual Basic names. Renaming one means renaming
    ''' every Handles clause and reference that uses it, because event binding goes by the exact
    ''' field name.
    ''' </summary>
    Friend WithEvents СделатьКартойПоУмолчаниюToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Despite its name, this field is a ToolStripSeparator, not a menu item, so it has no Checked
    ''' or ShortcutKeys members and only draws a dividing line. The same holds for
    ''' ToolStripMenuItem16, ToolStripMenuItem23 and ToolStripMenuItem24.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ЗадействоватьСкриптToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ОтключитьСкриптToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ВыполнитьСкпритToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton29 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolStrip6 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton38 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton39 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton14 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' A TabPage appears only after it is added to a TabControl's TabPages collection. Declaring
    ''' the field creates nothing on screen.
    ''' </summary>
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip7 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton15 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton32 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton33 As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem17 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList5 As System.Windows.Forms.ImageList
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip8 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton20 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton21 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton23 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ServicesList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ServicesContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageList6 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton16 As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' ClientsSeparator is a tool strip separator, and the ClientsLabel fields are ToolStripLabels.
    ''' A ToolStripLabel cannot take focus, so it only displays text and does not accept input.
    ''' </summary>
    Friend WithEvents ClientsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClientsLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents HideLabel As System.Windows.Forms.Label
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ClientsLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader18 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip5 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton17 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton18 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton19 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton30 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton26 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton27 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton28 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ПримерыСкриптовToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ОписаниеОператоровToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton24 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripMenuItem24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents СброситьСчётчикЗапусковToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClientsLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ClientsLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton31 As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' Nothing in the code shown here assigns this field, so it stays Nothing until other code sets
    ''' it, and anything reading it must allow for that case.
    ''' </summary>
    Friend BackLink As GRP_BG_info

    ''' <summary>
    ''' A Boolean field starts as False, and nothing shown here changes it, so it reads False until
    ''' some other member sets it.
    ''' </summary>
    Friend NeedDoubleBuffer As Boolean

#Region " Обновление таймеров при закрытом окне "

    ''' <summary>
    ''' This override disposes only components, never components_. Anything placed in components_ is
    ''' not released by the Dispose shown here.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer

#End Region

    ''' <summary>
    ''' Because it is Private, only members of this class, across all its partial files, can read or
    ''' change it. Like any Boolean field it starts as False.
    ''' </summary>
    Private CloseHalt As Boolean

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Form.Dispose(), and closing a form that was shown non-modally, both reach this override
        ' with disposing set to True. The DebuggerNonUserCode attribute makes the debugger step
        ' over this method when only user code is being debugged.
        Try
            ' disposing is False when the runtime finalizer calls this, and other managed objects
            ' may already be finalized by then. So the container is touched only on an explicit
            ' Dispose, and only when it was actually created.
            If disposing AndAlso components IsNot Nothing Then
                ' IContainer.Dispose releases each component that was added to the container.
                ' Items outside the Controls tree, such as image lists or context menu strips, are
                ' freed here only if they were added to it, while child controls are released by
                ' the base call instead.
                components.Dispose()
            End If
        Finally
            ' The base call sits in Finally so the form still releases its window handle and child
            ' controls even if disposing a component throws. Without it, one failing component
            ' would leave the form half disposed.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
