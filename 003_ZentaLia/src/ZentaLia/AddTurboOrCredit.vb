' Declares the designer-created controls of a Windows Forms dialog as WithEvents fields. These are
' combo boxes, labels and buttons for picking scripts, group boxes, text boxes and check boxes for
' telnet and script settings, a fee text box and a timer. Handlers declared with Handles clauses
' attach to whatever control each field holds. A Friend list of Long values sits alongside for
' other code in the assembly.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Ionic.Zip
Imports System.ServiceProcess

Namespace ZentaLia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class AddTurboOrCredit
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend access lets any code in the assembly reach these controls. Assigning a new control to
    ''' a WithEvents field moves its Handles-bound handlers to that control.
    ''' </summary>
    Friend WithEvents ScriptsList4_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label88 As System.Windows.Forms.Label
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList4_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label89 As System.Windows.Forms.Label
    Friend WithEvents TelnetBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label90 As System.Windows.Forms.Label
    Friend WithEvents OffCommands5 As System.Windows.Forms.TextBox
    Friend WithEvents Label91 As System.Windows.Forms.Label
    Friend WithEvents OnCommands5 As System.Windows.Forms.TextBox
    Friend WithEvents Label92 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TelnetConnectionsList5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label93 As System.Windows.Forms.Label
    Friend WithEvents Label94 As System.Windows.Forms.Label
    Friend WithEvents UseTelnet5 As System.Windows.Forms.CheckBox
    Friend WithEvents UseScript5 As System.Windows.Forms.CheckBox
    Friend WithEvents ScriptBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label95 As System.Windows.Forms.Label
    Friend WithEvents ScriptsList5_2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label96 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents ScriptsList5_1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label97 As System.Windows.Forms.Label
    Friend WithEvents Label98 As System.Windows.Forms.Label
    Friend WithEvents Label99 As System.Windows.Forms.Label
    ''' <summary>
    ''' A TextBox holds only text, so any count or amount typed here must be parsed by the code that
    ''' reads it.
    ''' </summary>
    Friend WithEvents FeeAfterNpays As System.Windows.Forms.TextBox

    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler can touch these controls
    ''' directly. It stays idle until it is enabled.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' The root services chosen for a service (its link's menu; the lists window fills it for an
    ''' edit and reads it on OK). It can hold duplicate values.
    ''' </summary>
    Friend MyRootService2 As New List(Of Long)

End Class
End Namespace
