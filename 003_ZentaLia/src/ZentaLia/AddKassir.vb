' Shows a dialog for entering a login, name and phone, ticking rows in two parallel permission
' lists, and checking allowed tariffs and groups. When the form loads, FillTarifs builds the
' tariff and group checklists from MyParams and pre-checks rows found in SelectedGroups, so the
' caller must fill that list before showing the form. Each group row's Tag holds its GUID, or a
' restored "group**tariff**tariff" entry that Button3 splits to pre-check tariffs in a
' SelectTarifs window. OK is refused while the login is empty. Timer1 polls every 10 ms and
' accepts on Ctrl+Enter only while this window is in the foreground.
Namespace ZentaLia
Friend Class AddKassir

    ''' <summary>
    ''' Entries are either a bare GUID, matched whole against tariff GUIDs and the two null rows, or
    ''' "groupGUID**tariffGUID**…", whose first piece picks the group row.
    ''' </summary>
    Friend SelectedGroups As New List(Of String)

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Under Mono the setter runs the closing check itself and, refused, puts None back: a Close
        ' then would close the window as cancelled.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AddKassir_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Timer1 is restarted on every activation because FormClosed stops it.
        Me.Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub AddKassir_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Sub AddKassir_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Timer1 is created by this class in its field initializer rather than in the designer, so
        ' it is disposed here.
        Timer1.Dispose()
    End Sub

    Private Sub AddKassir_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The check applies only to an OK result, so Cancel still closes the form when the login
        ' is empty; e.Cancel keeps the form open, with focus in the empty field.
        If ChaiserLogin.Text.Length = 0 And Me.DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings(248), MsgBoxStyle.Exclamation)
            ChaiserLogin.Focus()
            e.Cancel = True
        End If
    End Sub

    Private Sub AddKassir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        FillTarifs()
        Timer1.Interval = 10
        ' Clears an Enter press left over from the previous window, so the first tick does not
        ' accept the form straight away.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Rows appear in a fixed order: active tariffs, then the null-tariff row, then at most one
    ''' archived tariff; in the other list, all groups, then the null-group row.
    ''' GroupsList_SelectedIndexChanged relies on the null-group row being last.
    ''' </summary>
    Public Sub FillTarifs()
        ' Any failing statement, such as a CDbl on a non-numeric prefix, is skipped and filling
        ' continues, so the lists may come out partial without any message.
        On Error Resume Next
        EnableDoubleBuffer(TarifsList)
        TarifsList.BeginUpdate()
        TarifsList.Items.Clear()
        EnableDoubleBuffer(GroupsList)
        GroupsList.BeginUpdate()
        GroupsList.Items.Clear()
        Dim ListItem As ListViewItem = Nothing
        For Each TarifItem As TarifInfo In MyParams.Tarifs
            Dim NewListItem As New ListViewItem(TarifItem.Name)
            NewListItem.Tag = TarifItem.GUID
            NewListItem.ImageIndex = 0
            ' IndexOf needs an exact entry, so a tariff GUID stored only inside a "group**…" entry
            ' does not check the tariff row.
            If SelectedGroups.IndexOf(TarifItem.GUID) > -1 Then
                NewListItem.Checked = True
            End If
            If Not TarifItem.Archive Then
                TarifsList.Items.Add(NewListItem)
            Else
                ' ListItem holds only the latest archived tariff, because each later one replaces
                ' it. That one row is added at the end in bold gray.
                ListItem = NewListItem
            End If
        Next
        Dim NewListItem1 As New ListViewItem(Strings(1099))
        NewListItem1.Tag = NullTarif.GUID
        NewListItem1.ImageIndex = 3
        If SelectedGroups.IndexOf(NullTarif.GUID) > -1 Then
            NewListItem1.Checked = True
        End If
        NewListItem1.BackColor = Color.LightGray
        TarifsList.Items.Add(NewListItem1)
        For Each GroupItem As GroupInfo In MyParams.Groups
            Dim NewListItem As New ListViewItem(GroupItem.Name)
            NewListItem.Tag = GroupItem.GUID
            NewListItem.ImageIndex = 2
            ' Example: the entry "12345678901**5**7" splits to "12345678901". That piece is longer
            ' than 10 characters, so CDbl gives 12345678901. If that equals the group's GUID, the
            ' row is checked and keeps the whole entry as its Tag, so Button3 can later read
            ' tariffs 5 and 7 from it.
            For i As Integer = 0 To SelectedGroups.Count - 1
                Dim NewGroupID As String = ""
                NewGroupID = Split(SelectedGroups(i), "**")(0)
                If NewGroupID.Length > 10 Then
                    If CDbl(NewGroupID) = GroupItem.GUID Then
                        NewListItem.Tag = SelectedGroups(i)
                        NewListItem.Checked = True
                        Exit For
                    End If
                End If
            Next
            GroupsList.Items.Add(NewListItem)
        Next
        NewListItem1 = New ListViewItem(Strings(1100))
        NewListItem1.Tag = NullGroup.GUID
        NewListItem1.ImageIndex = 4
        If SelectedGroups.IndexOf(NullGroup.GUID) > -1 Then
            NewListItem1.Checked = True
        End If
        NewListItem1.BackColor = Color.LightGray
        GroupsList.Items.Add(NewListItem1)
        If Not IsNothing(ListItem) Then
            ListItem.BackColor = Color.LightGray
            ListItem.Font = New Font(ListItem.Font, FontStyle.Bold)
            ListItem.ImageIndex = 1
            TarifsList.Items.Add(ListItem)
        End If
        TarifsList.EndUpdate()
        GroupsList.EndUpdate()
    End Sub

    Private Sub PermissionsList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PermissionsList.Click

    End Sub

    Private Sub PermissionsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PermissionsList.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Right Then
            PermissionsList2.Focus()
            ' Both lists are read by the same index, so moving right selects the row at the same
            ' position. With nothing selected, SelectedIndices(0) fails and the error is skipped.
            PermissionsList2.Items(PermissionsList.SelectedIndices(0)).Selected = True
            PermissionsList2.Items(PermissionsList.SelectedIndices(0)).Focused = True
        End If
    End Sub

    Private Sub PermissionsList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PermissionsList.MouseClick
        If e.Button = MouseButtons.Left Then
            Try
                ' Only clicks more than 18 pixels from the left edge toggle the row under the
                ' pointer, so a click on the row text flips its check.
                If e.X > 18 Then
                    Dim ListItem As ListViewItem = PermissionsList.GetItemAt(e.X, e.Y)
                    If Not IsNothing(ListItem) Then
                        PermissionsList.Items(ListItem.Index).Checked = Not PermissionsList.Items(ListItem.Index).Checked
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End If
    End Sub

    Private Sub PermissionsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PermissionsList.SelectedIndexChanged

    End Sub

    Private Sub PermissionsList2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PermissionsList2.Click

    End Sub

    Private Sub PermissionsList2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PermissionsList2.KeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Left Then
            PermissionsList.Focus()
            PermissionsList.Items(PermissionsList2.SelectedIndices(0)).Selected = True
            PermissionsList.Items(PermissionsList2.SelectedIndices(0)).Focused = True
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error Resume Next
        ' Exactly one group must be selected, because the picker edits the tariffs of a single
        ' group.
        If GroupsList.SelectedIndices.Count <> 1 Then
            MsgBox(Strings(249), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The picker is shown without blocking, placed against this form's right edge and 100
        ' pixels lower, and is given a reference to this form.
        Dim SelectTarifs As New SelectTarifs
        SelectTarifs.BackLink = Me
        SelectTarifs.TarifsList.Columns.Item(0).Text = Strings(250) & GroupsList.SelectedItems(0).Text
        SelectTarifs.Location = New Point(Me.Left + Me.Width, Me.Top + 100)
        ' Show runs the picker's Load first, so the check marks below are applied to whatever rows
        ' it has by then.
        SelectTarifs.Show()
        SelectTarifs.TarifsList.Focus()
        SelectTarifs.TarifsList.Items(0).Selected = True
        ' Example: Tag "G**5**7" gives {"G","5","7"}. The loop starts at k = 1, so only tariff
        ' GUIDs 5 and 7 are compared with each row's tariff, which is looked up by its text.
        Dim TempArr() As String = Split(GroupsList.SelectedItems(0).Tag, "**")
        For i As Integer = 0 To SelectTarifs.TarifsList.Items.Count - 1
            Dim ServResult As TarifInfo = FindIndexCore.FindTarifIndex(SelectTarifs.TarifsList.Items(i).Text, False, Nothing)
            If Not IsNothing(ServResult) Then
                For k As Integer = 1 To TempArr.Length - 1
                    If CStr(ServResult.GUID) = TempArr(k) Then
                        SelectTarifs.TarifsList.Items(i).Checked = True
                    End If
                Next
            End If
        Next
    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub


    Private Sub GroupsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupsList.DoubleClick
        If GroupsList.SelectedIndices.Count > 0 Then
            ' Double-click flips the check on the first selected row and then opens the tariff
            ' picker for it. With several rows selected, Button3_Click shows its warning instead.
            GroupsList.SelectedItems(0).Checked = Not GroupsList.SelectedItems(0).Checked
            Button3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub GroupsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsList.SelectedIndexChanged
        On Error Resume Next
        If GroupsList.SelectedIndices.Count > 0 Then
            ' The button is enabled only if the last selected index is not the final row, which
            ' FillTarifs always makes the null group. Example: with five groups plus the null row,
            ' selecting index 5 disables it.
            If GroupsList.SelectedIndices(GroupsList.SelectedIndices.Count - 1) <> GroupsList.Items.Count - 1 Then
                Button3.Enabled = True
                Exit Sub
            End If
        End If
        Button3.Enabled = False
    End Sub

    Private Sub ContextMenuStrip2_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening

    End Sub

    Private Sub ОтметитьВсёГруппыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтметитьВсёГруппыToolStripMenuItem.Click
        For i As Integer = 0 To GroupsList.Items.Count - 1
            GroupsList.Items(i).Checked = True
        Next
    End Sub

    Private Sub СнятьВыделениеToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СнятьВыделениеToolStripMenuItem.Click
        For i As Integer = 0 To GroupsList.Items.Count - 1
            GroupsList.Items(i).Checked = False
        Next
    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        For i As Integer = 0 To TarifsList.Items.Count - 1
            TarifsList.Items(i).Checked = True
        Next
    End Sub

    Private Sub СнятьВыделениеToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СнятьВыделениеToolStripMenuItem1.Click
        For i As Integer = 0 To TarifsList.Items.Count - 1
            TarifsList.Items(i).Checked = False
        Next
    End Sub

    ''' <summary>
    ''' Checks every row in both permission lists. The next handler clears them the same way.
    ''' </summary>
    Private Sub ВыбратьВсеРазрешенияToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыбратьВсеРазрешенияToolStripMenuItem.Click
        For i As Integer = 0 To PermissionsList2.Items.Count - 1
            PermissionsList2.Items(i).Checked = True
        Next
        For i As Integer = 0 To PermissionsList.Items.Count - 1
            PermissionsList.Items(i).Checked = True
        Next
    End Sub

    Private Sub СнятьВсеОтметкиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СнятьВсеОтметкиToolStripMenuItem.Click
        For i As Integer = 0 To PermissionsList2.Items.Count - 1
            PermissionsList2.Items(i).Checked = False
        Next
        For i As Integer = 0 To PermissionsList.Items.Count - 1
            PermissionsList.Items(i).Checked = False
        Next
    End Sub

    Sub New()
        Call SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()
    End Sub


    Private Sub ChaiserFIO_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChaiserFIO.TextChanged

    End Sub

    Private Sub ChaiserLogin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChaiserLogin.TextChanged

    End Sub

    ''' <summary>
    ''' Declared WithEvents with New, so the Handles clause below works without any designer setup.
    ''' </summary>
    Friend WithEvents Timer1 As New Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' A tick already queued when the form is disposed can still arrive, so it stops here.
        If IsDisposed Then Exit Sub
        ' The Ctrl and Enter flags are global, so the form acts only when its own window is in the
        ' foreground.
        If GetForegroundWindow() = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before accepting, so one Enter press triggers Button1_Click
                ' only once even though the timer keeps ticking.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CashierTel.KeyPress
        ' Every key press in CashierTel is passed to CheckMyTel with the same event args, so the
        ' phone rules live there.
        CheckMyTel(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CashierTel.TextChanged

    End Sub

    Private Sub MikroRemoteCashier_CheckedChanged(sender As Object, e As EventArgs) Handles MikroRemoteCashier.CheckedChanged
        ' Only text colours change, and check states are left alone. Checked shows all rows in
        ' black. Unchecked greys all rows, then restores black on PermissionsList rows 1–8, 10, 11
        ' and 13. Rows 0, 9, 12 and any row after 13, plus all of PermissionsList2, stay grey.
        If MikroRemoteCashier.Checked Then
            For i As Integer = 0 To PermissionsList.Items.Count - 1
                PermissionsList.Items(i).ForeColor = Color.Black
            Next
            For i As Integer = 0 To PermissionsList2.Items.Count - 1
                PermissionsList2.Items(i).ForeColor = Color.Black
            Next
        Else
            For i As Integer = 0 To PermissionsList.Items.Count - 1
                PermissionsList.Items(i).ForeColor = Color.DarkGray
            Next
            For i As Integer = 0 To PermissionsList2.Items.Count - 1
                PermissionsList2.Items(i).ForeColor = Color.DarkGray
            Next
            ' This assumes PermissionsList has at least 14 rows. There is no error handler here,
            ' so a shorter list raises an exception.
            PermissionsList.Items(1).ForeColor = Color.Black
            PermissionsList.Items(2).ForeColor = Color.Black
            PermissionsList.Items(3).ForeColor = Color.Black
            PermissionsList.Items(4).ForeColor = Color.Black
            PermissionsList.Items(5).ForeColor = Color.Black
            PermissionsList.Items(6).ForeColor = Color.Black
            PermissionsList.Items(7).ForeColor = Color.Black
            PermissionsList.Items(8).ForeColor = Color.Black
            PermissionsList.Items(10).ForeColor = Color.Black
            PermissionsList.Items(11).ForeColor = Color.Black
            PermissionsList.Items(13).ForeColor = Color.Black
        End If
    End Sub

    Private Sub AddKassir_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        EnableDoubleBuffer(PermissionsList)
        EnableDoubleBuffer(PermissionsList2)
        ' Applies the colouring for the checkbox's state at startup, once the form is visible.
        MikroRemoteCashier_CheckedChanged(Me, Nothing)
    End Sub

    Private Sub PermissionsList2_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PermissionsList2.MouseClick
        If e.Button = MouseButtons.Left Then
            Try
                ' Same rule as PermissionsList_MouseClick: a click more than 18 pixels from the
                ' left edge toggles the row under the pointer.
                If e.X > 18 Then
                    Dim ListItem As ListViewItem = PermissionsList2.GetItemAt(e.X, e.Y)
                    If Not IsNothing(ListItem) Then
                        PermissionsList2.Items(ListItem.Index).Checked = Not PermissionsList2.Items(ListItem.Index).Checked
                    End If
                End If
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try
        End If
    End Sub

    Private Sub PermissionsList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PermissionsList2.SelectedIndexChanged

    End Sub
End Class
End Namespace
