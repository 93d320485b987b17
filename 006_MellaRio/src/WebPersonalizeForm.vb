' Declares the controls and a few state fields of a Windows Forms dialog, organised as a four-page
' tab control with four panels, two list views each paired with a tool strip and a context menu,
' an HTTPS group box, and assorted labels, buttons, check boxes, text boxes, combo boxes and
' picture boxes. Every control field is declared WithEvents, so any handler bound to it with a
' Handles clause follows whichever instance is currently assigned. The Boolean, Integer and list
' fields after the controls carry form state but take no initial values here.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WebPersonalizeForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new instance to a WithEvents field detaches Handles-bound handlers from the old
    ''' object and attaches them to the new one, and assigning Nothing detaches them entirely.
    ''' </summary>
    Friend WithEvents LogonImg As System.Windows.Forms.PictureBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ClearObject As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    ''' <summary>
    ''' ToolTip is a Component rather than a Control, so it never appears in a Controls collection
    ''' and attaches its text to other controls from outside them.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents OkButtonMain As System.Windows.Forms.Button
    Friend WithEvents StyleFile As System.Windows.Forms.Label
    Friend WithEvents TemplateDef As System.Windows.Forms.Label
    Friend WithEvents TemplateClear As System.Windows.Forms.Label
    Friend WithEvents StaticPages As System.Windows.Forms.Label
    Friend WithEvents OtherPath As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so a Tick handler can touch the
    ''' controls above without marshalling.
    ''' </summary>
    Friend WithEvents SelTimer As System.Windows.Forms.Timer
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents PortalName As System.Windows.Forms.TextBox
    Friend WithEvents UseWebPersonalize As System.Windows.Forms.CheckBox
    Friend WithEvents favicon As System.Windows.Forms.PictureBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents WEB_Basement As System.Windows.Forms.TextBox
    Friend WithEvents UserCanChangeWEBlanguage As System.Windows.Forms.CheckBox
    Friend WithEvents WEB_Language As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents HTTP_Back As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Column headers such as ColumnHeader10 and ColumnHeader11 are only visible when the ListView
    ''' is in Details view.
    ''' </summary>
    Friend WithEvents ContactsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStrip9 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton35 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton36 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton37 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContactsContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem17 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem18 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem19 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' TabControl1 owns the four TabPage fields, which appear in the order they were added to its
    ''' TabPages collection.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuList As System.Windows.Forms.ListView
    Friend WithEvents MenuContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPanel0 As System.Windows.Forms.Panel
    Friend WithEvents TabPanel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPanel2 As System.Windows.Forms.Panel
    Friend WithEvents TabPanel3 As System.Windows.Forms.Panel
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' An ImageList hands out images by index or key, so reordering its images shifts every
    ''' index-based reference to them.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Unqualified type names such as Panel and Button resolve only because System.Windows.Forms is
    ''' imported at project or file level, and removing that import breaks these declarations.
    ''' </summary>
    Friend WithEvents MainPanel As Panel
    Friend WithEvents CrtButton As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents KeyAndCrt As Label
    Friend WithEvents KeyButton As Button
    Friend WithEvents ChainButton As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents DefWEBPageID As ComboBox
    Friend WithEvents CustomDefWEBpagePanel As Panel
    Friend WithEvents CustomDefWEBpage As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents HTTPS_Box As GroupBox
    Friend WithEvents HTTPS_CertType As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents ChoseManualSertPanel As Panel
    Friend WithEvents ViewHostPanel As Panel
    Friend WithEvents Label12 As Label
    Friend WithEvents DomainLabel As Label
    Friend WithEvents WinACME_Install_Button As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label11 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ChatraButton As Button
    Friend WithEvents ToolStripButton4 As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Button1 As Button
    Friend WithEvents RefHTTPS As Button
    Friend WithEvents ShowTrafChart As CheckBox
    Friend WithEvents Use_WEB_IP_Filter As CheckBox
    Friend WithEvents NoWEBindex As CheckBox
    Friend WithEvents Button7 As Button
    Friend WithEvents MoveToHTTPS As CheckBox
    Friend WithEvents FullOnlineInWEBkassa As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label13 As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Label79 As Label
    Friend WithEvents ServiceDateFormat As TextBox
    Friend WithEvents Label14 As Label
    ''' <summary>
    ''' A LinkLabel raises LinkClicked when its link area is clicked, separately from the ordinary
    ''' Click event.
    ''' </summary>
    Friend WithEvents TariffLabel As LinkLabel
    Friend WithEvents ShowUserAddressInWEB As CheckBox

    ''' <summary>
    ''' NowClosing is Public, so code outside the assembly can read and set it, while the fields
    ''' below are limited to Friend or Private access.
    ''' </summary>
    Public NowClosing As Boolean
    Friend NoHide As Boolean
    ''' <summary>
    ''' Boolean fields default to False, so NowClosing, NoHide, NowLoading, UsePHPeval, Cancel and
    ''' ChangedURL all start False until assigned.
    ''' </summary>
    Friend NowLoading As Boolean
    ''' <summary>
    ''' The list has no initializer and stays Nothing until assigned, so calling Add or iterating it
    ''' before assignment throws a NullReferenceException.
    ''' </summary>
    Friend WEB_White_Addresses As List(Of String)
    Friend UsePHPeval As Boolean
    Private Cancel As Boolean
    ''' <summary>
    ''' PrevHTTPS defaults to 0 until code stores a value in it.
    ''' </summary>
    Private PrevHTTPS As Integer
    Private ChangedURL As Boolean

End Class
