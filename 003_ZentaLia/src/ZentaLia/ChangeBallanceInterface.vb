' A modal Windows Forms dialog collects a WAN flag, two numeric fields, a gateway IP and a list of
' time intervals. OK and Cancel set DialogResult and close the form, so the caller of ShowDialog
' knows whether to read the controls. A 10 ms timer polls the shared GlobalCtrlDown and
' GlobalEnterDown flags, so Ctrl+Enter presses OK while this window is in the foreground. The
' toolbar buttons, context menu items, double-click and list keys all go through the same three
' toolbar handlers for adding, editing and removing intervals.
Namespace ZentaLia
Public Class ChangeBallanceInterface

    ''' <summary>
    ''' DialogResult must be set before Close so that ShowDialog returns OK rather than Cancel.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Panel1_EnabledChanged copies this state to GroupBox1, so one checkbox controls both
    ''' containers.
    ''' </summary>
    Private Sub OnOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IsWAN.CheckedChanged
        'изменение значений да/нет
        Panel1.Enabled = Me.IsWAN.Checked
    End Sub

    Private Sub ChangeBallanceInterface_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The shared Locked flag is read each time the form is activated, and the whole form is
        ' disabled while it is set.
        Me.Enabled = Not Locked
        Timer2.Enabled = True
    End Sub

    Private Sub ChangeBallanceInterface_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer2.Enabled = False
    End Sub

    Private Sub ChangeBallanceInterface_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' GlobalEnterDown is cleared before polling starts, so an Enter pressed before the dialog
        ' opened cannot confirm it at once.
        Timer2.Interval = 10
        GlobalEnterDown = False
        Timer2.Enabled = True
    End Sub
    Friend WithEvents Timer2 As New Timer
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        ' A tick can still arrive while the form is being torn down, so a disposed form does
        ' nothing.
        If Me.IsDisposed = True Then Exit Sub
        ' The foreground check stops Ctrl+Enter typed in another window from confirming this
        ' dialog. The flag is cleared before the click, so one key press gives only one OK.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown = True And GlobalEnterDown = True Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
    Sub New()

        ' Данный вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавить все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Private Sub InterfaceTopRx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles InterfaceTopRx.KeyPress
        ' Characters are filtered as they are typed, and then the whole text is checked again with
        ' CheckInt. InterfaceTopTx below uses the same pair of checks.
        CheckMyInt(sender, e)
    End Sub

    Private Sub InterfaceTopRx_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InterfaceTopRx.TextChanged
        CheckInt(sender, False, 100000000, 0)
    End Sub


    Private Sub InterfaceTopTx_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles InterfaceTopTx.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub InterfaceTopTx_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InterfaceTopTx.TextChanged
        CheckInt(sender, False, 100000000, 0)
    End Sub


    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        AddTimeSpan(Me.TimeList, False)
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        EditTimeSpan(Me.TimeList, False)
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        ' The loop runs backwards because each Remove shrinks SelectedItems. With three selected
        ' items, a forward loop would remove index 0, then index 1 of the shrunk list, and would
        ' skip one item.
        For n As Integer = Me.TimeList.SelectedItems.Count - 1 To 0 Step -1
            Me.TimeList.SelectedItems.Item(n).Remove()
        Next
    End Sub

    Private Sub TimeCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.CheckedChanged
        Me.TimeList.Enabled = Me.TimeCheck.Checked
        Me.ToolStrip1.Enabled = Me.TimeCheck.Checked
    End Sub

    Private Sub TimeCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.Click
        ' This handler uses Click rather than CheckedChanged, so only a user's tick with an empty
        ' list opens the add dialog straight away.
        If TimeCheck.Checked = True And TimeList.Items.Count = 0 Then
            ToolStripButton1_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TimeList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeList.DoubleClick
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub TimeList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TimeList.KeyDown
        ' Enter or Space edits, Insert adds and Delete removes, the same as the toolbar buttons.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
            ToolStripButton2_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Insert Then
            ToolStripButton1_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Delete Then
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TimeList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles TimeList.SelectedIndexChanged
        ' Editing and deleting need at least one selected row.
        ToolStripButton2.Enabled = TimeList.SelectedIndices.Count > 0
        ToolStripButton3.Enabled = TimeList.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' The context menu items reuse the toolbar handlers, so all routes behave the same.
    ''' </summary>
    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub Panel1_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.EnabledChanged
        Me.GroupBox1.Enabled = Me.Panel1.Enabled
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GatewayIP.KeyPress
        ' The gateway box gets the same two-step check: a per-key filter, then a whole-text check
        ' with CheckIP.
        CheckMyIP(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatewayIP.TextChanged
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub GatewayOption3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GatewayOption3.CheckedChanged
        ' The gateway address can be typed only while the third gateway option is selected.
        Me.GatewayIP.Enabled = Me.GatewayOption3.Checked
    End Sub
End Class
End Namespace
