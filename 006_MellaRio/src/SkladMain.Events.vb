Partial Friend Class SkladMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The filter's lists start empty (three search forms: as typed, and with the keyboard layout
    ''' switched each way); the stock is read from the database and shown.
    ''' </summary>
    Private Sub SkladMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            ReDim UseLike(2)
            FilterStrings = New String() {"", "", ""}
            FilterStrings2 = New List(Of String)
            UseLike2 = New List(Of Boolean)
            FilterGUIDs = New List(Of Long)
            SearchBOX2.Text = Strings(127)
            PrevText = SearchBOX2.Text
            ActivationTimer_Tick(Me, Nothing)
            ActivationTimer.Enabled = True
            ToolStripButton4_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Sub SkladMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        NowClosing = True
        ActivationTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Adds an item of the stock type chosen in the type picker (a virtual list of the types whose
    ''' names hold its search text, the first one selected): a new item of that type goes through
    ''' the item window as a copy does, and is written as a new row.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        Try
            If Not CheckPermission(CashierPermission.ProcessStock) Then Exit Sub
            Dim Picker As New SkladTypeMenu
            Dim Shown As New List(Of Settings.StockTypeInfo)
            Dim Fill = Sub()
                           Dim Q As String = Picker.SearchText.Text.Trim.ToUpper
                           Shown = MyParams.StockTypes.FindAll(Function(T) Q.Length = 0 OrElse T.Name.ToUpper.Contains(Q))
                           Picker.StockList.SelectedIndices.Clear()
                           Picker.StockList.VirtualListSize = Shown.Count
                           If Shown.Count > 0 Then Picker.StockList.SelectedIndices.Add(0)
                           Picker.StockList.Invalidate()
                       End Sub
            AddHandler Picker.StockList.RetrieveVirtualItem, Sub(s As Object, a As RetrieveVirtualItemEventArgs) a.Item = New ListViewItem(Shown(a.ItemIndex).Name) With {.Tag = Shown(a.ItemIndex)}
            AddHandler Picker.SearchText.TextChanged, Sub(s As Object, a As EventArgs) Fill()
            ' Filled again once shown: a selection made before the list has its handle is lost.
            AddHandler Picker.Shown, Sub(s As Object, a As EventArgs) Fill()
            Fill()
            If Picker.ShowDialog(Me) = DialogResult.OK AndAlso Picker.StockList.SelectedIndices.Count > 0 Then
                Dim T As Settings.StockTypeInfo = Shown(Picker.StockList.SelectedIndices(0))
                EditItem({New Settings.StockItemInfo(0, T, Now, MyCashier.GUID, 1, 1, New List(Of User.PersonalInfo2.FieldsAndValues), New List(Of Settings.StockItemInfo.LinkedInfo), 0)}, True)
            End If
            Picker.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        If Not CheckPermission(CashierPermission.ProcessStock) Then Exit Sub
        ProcessEdit(False)
    End Sub

    ''' <summary>
    ''' Removes the selected items from the stock table, then has the server and this list read the
    ''' stock again.
    ''' </summary>
    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Try
            If StockList2.SelectedIndices.Count = 0 Then Exit Sub
            If Not CheckPermission(CashierPermission.ProcessStock) Then Exit Sub
            If Not GetYesOrNo(Strings(193)) Then Exit Sub
            If CheckDB(SQLobj, NowClosing) Then
                For Each Itm As ListViewItem In StockList2.SelectedItems
                    Dim Item As Settings.StockItemInfo = CType(Itm, BrightIdeasSoftware.OLVListItem).RowObject
                    SQLobj.ExecuteSQLparams("DELETE FROM `stock` WHERE `id` = @p0;", False, Item.GUID)
                    MyParams.StockItems.Remove(Item)
                Next
                SVC_Connector.CMD_Stack.Add("REFRESH_STOCK")
                ToolStripButton4_Click(Me, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the colour legend of the bottom strip.
    ''' </summary>
    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        Dim Show As Boolean = Not Label0.Visible
        Label0.Visible = Show
        InEnabledColor.Visible = Show
        ToolStripLabel4.Visible = Show
        InDisabledColor.Visible = Show
    End Sub

    ''' <summary>
    ''' The type filter: one checked entry per stock type; the list shows the items of the checked
    ''' types (all when none is checked).
    ''' </summary>
    Private Sub ToolStripDropDownButton1_Click(sender As Object, e As EventArgs) Handles ToolStripDropDownButton1.Click
        Try
            ToolStripDropDownButton1.DropDownItems.Clear()
            For Each T As Settings.StockTypeInfo In MyParams.StockTypes
                Dim Itm As New ToolStripMenuItem(T.Name) With {.Tag = T.GUID, .CheckOnClick = True, .Checked = FilterGUIDs.Contains(T.GUID)}
                AddHandler Itm.CheckedChanged, Sub(s As Object, a As EventArgs)
                                                   If s.Checked Then FilterGUIDs.Add(s.Tag) Else FilterGUIDs.Remove(s.Tag)
                                                   FillList()
                                               End Sub
                ToolStripDropDownButton1.DropDownItems.Add(Itm)
            Next
            ToolStripDropDownButton1.ShowDropDown()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Private Sub ToolStripMenuItem6_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem6.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem7_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem7.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Adding is always offered; removing, editing and copying need a selected item.
    ''' </summary>
    Private Sub LansContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles LansContext.Opening
        Dim Sel As Boolean = StockList2.SelectedIndices.Count > 0
        ToolStripMenuItem7.Enabled = Sel
        ToolStripMenuItem8.Enabled = Sel
        КопироватьToolStripMenuItem.Enabled = Sel
    End Sub

    Private Sub StockList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StockList2.SelectedIndexChanged
        Dim Count As Integer = StockList2.SelectedIndices.Count
        ToolStripButton2.Enabled = Count > 0
        ToolStripButton3.Enabled = Count > 0
        ToolStripButton22.Enabled = Count > 0
        SelectedSum.Text = Count
        SelectetSeparator.Visible = Count > 1
        SelectedLabel.Visible = Count > 1
        SelectedSum.Visible = Count > 1
    End Sub

    Private Sub StockList2_KeyDown(sender As Object, e As KeyEventArgs) Handles StockList2.KeyDown
        If e.KeyCode = Keys.Enter Then ToolStripButton2_Click(Me, Nothing)
        If e.KeyCode = Keys.Insert Then ToolStripButton1_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every item of the list.
    ''' </summary>
    Private Sub StockList2_KeyUp(sender As Object, e As KeyEventArgs) Handles StockList2.KeyUp
        If e.KeyCode = Keys.A And e.Control Then
            StockList2.BeginUpdate()
            For Each Itm As ListViewItem In StockList2.Items
                Itm.Selected = True
            Next
            StockList2.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' A letter typed in the list goes on in the search box.
    ''' </summary>
    Private Sub StockList2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles StockList2.KeyPress
        If Char.IsControl(e.KeyChar) Then Exit Sub
        If SearchBOX2.Text = Strings(127) Then SearchBOX2.Text = ""
        SearchBOX2.Focus()
        SearchBOX2.Text &= e.KeyChar
        SearchBOX2.SelectionStart = SearchBOX2.Text.Length
        e.Handled = True
    End Sub

    Private Sub StockList2_MouseMove(sender As Object, e As MouseEventArgs) Handles StockList2.MouseMove
        ClearFilter2.Visible = False
    End Sub

    ''' <summary>
    ''' The list was filtered again: the counts of the bottom strip follow the items shown.
    ''' </summary>
    Private Sub StockList2_Filter(sender As Object, e As BrightIdeasSoftware.FilterEventArgs) Handles StockList2.Filter
        Filtered = e.FilteredObjects
        Calculate()
    End Sub

    Private Sub SearchBOX2_Click(sender As Object, e As EventArgs) Handles SearchBOX2.Click
        SearchBOX2.SelectAll()
    End Sub

    ''' <summary>
    ''' The activation button shows while the program is not activated.
    ''' </summary>
    Private Sub ActivationTimer_Tick(sender As Object, e As EventArgs) Handles ActivationTimer.Tick
        ActivateProgramBTN_777.Visible = Not MyParams.Activation.NoProblem
    End Sub

    Private Sub ID_Menu1_Click(sender As Object, e As EventArgs) Handles ID_Menu1.Click
        StartActivation(0)
    End Sub

    ''' <summary>
    ''' Asks the server to check the licence again; it sends the activation state back.
    ''' </summary>
    Private Sub ПроверитьАктивациюОнлайнToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПроверитьАктивациюОнлайнToolStripMenuItem.Click
        SVC_Connector.CMD_Stack.Add("RECHECK_ACTIVATION" & Chr(1) & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
    End Sub

End Class
