' A settings dialog for the flow-statistics feature. Choosing a mode shows matching help text, and
' the numeric boxes are checked on each keystroke and on each text change. A test button copies
' the separate database fields into myParams and opens a trial connection. Confirming closes the
' background flow writer's connection, flags it to reread tables and clears the cached table list
' before returning OK, while Cancel only returns Cancel. The form is disabled on activation while
' Locked is set, and a timer handler treats Ctrl+Enter in the foreground window as a confirm.
Namespace ZentaLia
Class NetFlowConfig
    Private Sub NetStatMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetStatMode.SelectedIndexChanged
        ' Indexes 0 to 2 pick the consecutive translated help strings 644 to 646. Any other index,
        ' such as -1 when nothing is selected, leaves the help text unchanged.
        Select Case NetStatMode.SelectedIndex
            Case 0
                NetHelp.Text = Strings(644)
            Case 1
                NetHelp.Text = Strings(645)
            Case 2
                NetHelp.Text = Strings(646)
        End Select
    End Sub

    Private Sub CleanStatTime_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000, 0)
    End Sub

    Private Sub UseNetFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Friend Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' On Error Resume Next lets the dialog still close with OK even if one of these steps
        ' fails, for example when the writer or its connection is Nothing.
        On Error Resume Next
        BG_Worker.FlowWriterObj.SQLobj.con.Close()
        ' Setting RereadTables and emptying FlowTables together means the table list is built
        ' again on the writer's side rather than reused from before the dialog.
        BG_Worker.FlowWriterObj.RereadTables = True
        myParams.FlowTables.Clear()
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(Strings(648), MsgBoxStyle.Information)
    End Sub

    Private Sub NetFlowConfig_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' This runs on every activation, so the form becomes usable again once Locked is cleared
        ' and the window is reactivated.
        Me.Enabled = Not Locked
    End Sub

    Private Sub NetFlowConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' The handler acts only when this form is the foreground window, so Ctrl+Enter pressed in
        ' another window does not confirm this dialog.
        If Not (GetForegroundWindow() = Me.Handle) Then Exit Sub
        If (GlobalCtrlDown And GlobalEnterDown) Then
            ' Clearing GlobalEnterDown before confirming keeps one key press from triggering the
            ' confirm again on the next tick.
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub

    Private Sub UseOhterMySQL_NetFlow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseOhterMySQL_NetFlow.CheckedChanged
        OtherMySQLGroup.Enabled = UseOhterMySQL_NetFlow.Checked

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        On Error Resume Next
        myParams.MySQLSrv_NetFlow = MySQLSrv_NetFlow.Text
        myParams.MySQL_DB_Name_NetFlow = MySQL_DB_Name_NetFlow.Text
        ' Non-numeric port text falls back to 3306; for example "abc" gives 3306, while "3307"
        ' gives 3307.
        myParams.MySQL_Port_NetFlow = If(IsNumeric(MySQL_Port_NetFlow.Text), CInt(MySQL_Port_NetFlow.Text), 3306)
        myParams.MySQL_Login_NetFlow = MySQL_Login_NetFlow.Text
        myParams.MySQL_Pass_NetFlow = MySQL_Pass_NetFlow.Text
        Dim tmp As String
        Dim tmpSQL As New SQL("", False, True, False, False, False, True, False)
        tmp = tmpSQL.SQL_Status
        ' A status string longer than four characters is treated as an error message and shown in
        ' place of any connection result. This check runs before isConnected is read.
        If tmp.Length > 4 Then
            MsgBox(tmp, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If tmpSQL.isConnected Then
            MsgBox(Strings(18), MsgBoxStyle.Information)
            ' The trial connection is closed here only on success; a failed attempt just reports
            ' the message.
            tmpSQL.ConnectionClose()
        Else
            MsgBox(Strings(611), MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub NetHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetHelp.Click

    End Sub

    Private Sub MySQL_Port_NetFlow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MySQL_Port_NetFlow.KeyPress
        CheckMyInt(sender, e)

    End Sub

    Private Sub MySQL_Port_NetFlow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MySQL_Port_NetFlow.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub CleanStatTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CleanStatTime.KeyPress
        CheckMyInt(sender, e)

    End Sub

    Private Sub CleanStatTime_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CleanStatTime.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub FlowCollectorTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FlowCollectorTime.KeyPress
        CheckMyInt(sender, e)

    End Sub

    Private Sub FlowCollectorTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlowCollectorTime.TextChanged
        CheckInt(sender, False, 9, 1)
    End Sub

End Class
End Namespace
