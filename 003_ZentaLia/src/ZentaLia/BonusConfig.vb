' Edits the pay bonus list held in MyParams.PayBonuses, which appears in a virtual ListView whose
' rows are built on demand by RetrieveVirtualItem. The add, edit and delete actions can be reached
' from menu items, toolbar buttons, a double-click or Enter. Each of these changes PayBonuses,
' then calls RecalculateBonuses to re-sort by PaySize, and then sets SVCc.NeeedToResend_Bonuses.
' VirtualListSize must track PayBonuses.Count, so add and delete reset it after changing the list.
' A 10 ms timer polls the shared GlobalCtrlDown and GlobalEnterDown flags so that Ctrl+Enter
' confirms the dialog while it is the foreground window.
Imports ZentaLia.Settings
Namespace ZentaLia
Public Class BonusConfig
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub BonusConfig_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form stays disabled while the shared Locked flag is set. GlobalEnterDown is cleared
        ' before the timer restarts so an Enter press left over from another window cannot fire OK
        ' at once.
        Me.Enabled = Not Locked
        If Not Timer1.Enabled Then
            GlobalEnterDown = False
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub BonusConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stopping the timer on close keeps Tick from calling OKButton_Click on a closed form.
        Timer1.Stop()
    End Sub

    Private Sub BonusConfig_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub BonusConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' With On Error Resume Next, a failing step is skipped and the remaining setup still runs.
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
        With BonusList.Columns.Item(0)
            ' Appends the currency name to the first column header, so a header "Pay" becomes
            ' "Pay, " followed by CurrencyName.
            .Text = .Text + ", " + MyParams.CurrencyName
        End With
        BonusList.VirtualListSize = MyParams.PayBonuses.Count

        Dim SLC3 = New SaveLoadCore3
        SLC3 = Nothing
    End Sub


    Private Sub ДобавитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьКарточкуToolStripMenuItem.Click

        Try
            Dim abon = New AddBonus()
            abon.Text = Strings(557)
            If abon.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Non-numeric input in either field drops the new bonus without a message. The
                ' check comes before BeginUpdate, so no update is left open.
                If (Not IsNumeric(abon.BonusPaySize.Text)) Or (Not IsNumeric(abon.BonusSize.Text)) Then Exit Sub
                BonusList.BeginUpdate()
                ' The new bonus has 0 as its third value, FromPaySize for both type fields and an
                ' empty list of Long.
                Dim NewInfo As Settings.BonusInfo = New Settings.BonusInfo(CSng(abon.BonusPaySize.Text), CSng(abon.BonusSize.Text), 0, Settings.BonusInfo.BonusTypeInfo.FromPaySize, Settings.BonusInfo.BonusTypeInfo.FromPaySize, New List(Of Long))
                If Not IsNothing(NewInfo) Then
                    MyParams.PayBonuses.Add(NewInfo)
                End If

                ' Re-sorting places the new entry in PaySize order instead of at the end.
                RecalculateBonuses()

                BonusList.VirtualListSize = MyParams.PayBonuses.Count
                BonusList.EndUpdate()
                ' SVCc may be Nothing, and then there is nothing to notify.
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Bonuses = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sorts PayBonuses in ascending PaySize by sorting (index, PaySize) pairs and then rebuilding
    ''' the list in that order. For example, PaySizes 500, 100, 300 sort to ids 1, 2, 0, which gives
    ''' 100, 300, 500. With an empty list both arrays have zero length and the list stays empty.
    ''' Array.Sort is not stable, so bonuses with equal PaySize may change places.
    ''' </summary>
    Friend Sub RecalculateBonuses()
        Dim sort_arr(MyParams.PayBonuses.Count - 1) As SortArr
        For i = 0 To MyParams.PayBonuses.Count - 1
            sort_arr(i) = New SortArr()
            sort_arr(i).id = i
            sort_arr(i).val_int = MyParams.PayBonuses.Item(i).PaySize
        Next
        Array.Sort(sort_arr, Function(x As SortArr, y As SortArr) Decimal.Compare(x.val_int, y.val_int))

        Dim new_arr(MyParams.PayBonuses.Count - 1) As BonusInfo
        For i = 0 To new_arr.Length - 1
            new_arr(i) = MyParams.PayBonuses.Item(CInt(sort_arr(i).id))
        Next


        MyParams.PayBonuses.Clear()
        MyParams.PayBonuses.AddRange(new_arr)
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub УдалитьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьКарточкуToolStripMenuItem.Click
        Try
            If BonusList.SelectedIndices.Count = 0 Then Exit Sub
            If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                ' The array has one slot more than the selection count. CopyTo fills it from index
                ' 0, and the extra slot is never read.
                Dim selected_ints(BonusList.SelectedIndices.Count) As Integer
                BonusList.SelectedIndices.CopyTo(selected_ints, 0)
                BonusList.BeginUpdate()


                ' Removal goes from the last selected index to the first, so, with the indices
                ' ascending, earlier removals do not shift the ones still to come. For example,
                ' with rows 1 and 3 selected, row 3 is removed first and then row 1.
                For i = BonusList.SelectedIndices.Count - 1 To 0 Step -1
                    MyParams.PayBonuses.RemoveAt(selected_ints(i))

                Next
                RecalculateBonuses()
                ' The list has shrunk, so VirtualListSize must shrink too, or RetrieveVirtualItem
                ' would be asked for rows that no longer exist.
                BonusList.VirtualListSize = MyParams.PayBonuses.Count

                BonusList.EndUpdate()
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Bonuses = True

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try


    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        УдалитьКарточкуToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click

        Try
            If BonusList.SelectedIndices.Count = 0 Then Exit Sub
            Dim abon = New AddBonus()
            abon.Text = Strings(558)
            ' Only the first selected row is edited; any other selected rows are ignored.
            abon.BonusPaySize.Text = CStr(MyParams.PayBonuses.Item(BonusList.SelectedIndices.Item(0)).PaySize)
            abon.BonusSize.Text = CStr(MyParams.PayBonuses.Item(BonusList.SelectedIndices.Item(0)).BonusSize)
            If abon.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' If CSng fails on non-numeric text, it throws before BeginUpdate, and the Catch
                ' logs the error.
                Dim NewPaySize As Single = CSng(abon.BonusPaySize.Text)
                Dim NewBonusSize As Single = CSng(abon.BonusSize.Text)
                BonusList.BeginUpdate()
                MyParams.PayBonuses.Item(BonusList.SelectedIndices.Item(0)).PaySize = NewPaySize
                MyParams.PayBonuses.Item(BonusList.SelectedIndices.Item(0)).BonusSize = NewBonusSize
                ' A changed PaySize can move the edited bonus to another position, while the
                ' ListView selection stays at the old row index.
                RecalculateBonuses()
                BonusList.EndUpdate()
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Bonuses = True
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try


    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub BonusList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BonusList.DoubleClick
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub BonusList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BonusList.KeyDown
        ' Enter alone opens the edit dialog. Ctrl+Enter is handled separately by Timer1_Tick,
        ' which confirms the form.
        If e.KeyCode = Keys.Enter Then ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub BonusList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles BonusList.RetrieveVirtualItem
        Try
            ' When asked for an index past the end, this shrinks VirtualListSize. The Item access
            ' below then throws, and the Catch supplies RetGoodItem.
            If MyParams.PayBonuses.Count <= e.ItemIndex Then BonusList.VirtualListSize = MyParams.PayBonuses.Count
            ' The row text is PaySize and its single subitem is BonusSize.
            Dim LI As ListViewItem = New ListViewItem(CStr(MyParams.PayBonuses.Item(e.ItemIndex).PaySize))
            Dim LSI As ListViewItem.ListViewSubItem = New ListViewItem.ListViewSubItem(LI, CStr(MyParams.PayBonuses.Item(e.ItemIndex).BonusSize))
            LI.SubItems.Add(LSI)
            e.Item = LI
        Catch ex As Exception
            e.Item = RetGoodItem(BonusList)
        End Try
    End Sub

    Private Sub BonusList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BonusList.SelectedIndexChanged
        ' Edit and delete, both the buttons and the menu items, are available only while at least
        ' one row is selected.
        ToolStripButton3.Enabled = BonusList.SelectedIndices.Count > 0
        ToolStripButton2.Enabled = BonusList.SelectedIndices.Count > 0
        УдалитьКарточкуToolStripMenuItem.Enabled = BonusList.SelectedIndices.Count > 0
        ИзменитьToolStripMenuItem.Enabled = BonusList.SelectedIndices.Count > 0
    End Sub

    Public Sub New()
        ' SLC.ReadTranslation(Me) runs before InitializeComponent creates the controls.
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        ' Добавьте все инструкции инициализации после вызова InitializeComponent().
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    ''' <summary>
    ''' This polls every 10 ms because Load sets that interval.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' The check acts only while this form is the foreground window. GlobalEnterDown is cleared
        ' before OK fires so that one key press cannot confirm twice on later ticks.
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub BonusConfig_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' BonusList gets double buffering once the form is shown, and any failure is ignored
            ' so the dialog still works.
            EnableDoubleBuffer(BonusList)
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
