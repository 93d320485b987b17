' Lists stock items in an ObjectListView, narrows them by a search query and status flags, shows
' per-status counts, and edits or copies selected items through a Prihod dialog. Typing in the
' search box calls FillList, which turns the query into up to three distinct patterns, hands a
' StockFilter built on the form to StockList2, snapshots the filtered rows into Filtered and then
' calls Calculate to fill the status labels. Editing goes ProcessEdit, then EditItem, then the
' dialog, then an UPDATE (edit) or INSERT (copy) on the `stock` table through SQLobj. Each
' confirmed edit ends by queuing commands on SVC_Connector.CMD_Stack and rerunning the
' ToolStripButton4 handler. Strings(127) is the hint text that fills the box while it is empty and
' unfocused, and every search handler treats it as "no query".
Partial Friend Class SkladMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed to CheckDB before EditItem opens its dialog.
    ''' </summary>
    Public NowClosing As Boolean
    Private SQLobj As SQL
    ''' <summary>
    ''' Rows that passed the last FillList; Calculate counts these rather than the whole list.
    ''' </summary>
    Private Filtered As System.Collections.IEnumerable

    ''' <summary>
    ''' FillList writes indices 0 to 2 of UseLike and FilterStrings (raw query, then one converted
    ''' copy for each direction of the replacer pairs), so both need at least three slots.
    ''' </summary>
    Public UseLike() As Boolean
    ''' <summary>
    ''' Parallel to FilterStrings2: entry k says whether FilterStrings2(k) passed the Like pattern
    ''' check.
    ''' </summary>
    Public UseLike2 As List(Of Boolean)

    Public FilterStrings() As String
    ''' <summary>
    ''' Distinct, non-empty entries of FilterStrings, rebuilt on every FillList.
    ''' </summary>
    Public FilterStrings2 As List(Of String)
    Friend UseTextFilter As Boolean
    Private FilterTime As DateTime
    Private PrevText As String
    Public NoFilter As Boolean
    ''' <summary>
    ''' Each of these flags on its own is enough to turn list filtering on in FillList.
    ''' </summary>
    Public FilterFree, FilterInWork, FilterOutOfStock, FilterReserved As Boolean
    ''' <summary>
    ''' The GUID list switches filtering on only while NoFilter is False.
    ''' </summary>
    Public FilterGUIDs As List(Of Long)

    ''' <summary>
    ''' S4 shows Z3 and S5 shows Z4 from Calculate.
    ''' </summary>
    Friend WithEvents S4 As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' Shown only while the box holds a real query (see SearchBOX2_MouseMove).
    ''' </summary>
    Friend WithEvents ClearFilter2 As PictureBox
    Friend WithEvents S5 As ToolStripLabel

    Friend Sub FillList()
        Try
            ' The hint text counts as an empty query.
            UseTextFilter = SearchBOX2.Text <> Strings(127) And SearchBOX2.Text.Length > 0
            If UseTextFilter Then
                FilterStrings(0) = SearchBOX2.Text.ToUpper
                Dim RusEng() As String = ReplacerArray
                ' The full stop goes first and the last pair ("/.") is left out, so the "." made
                ' from "Ю" stays a full stop.
                FilterStrings(1) = FilterStrings(0).Replace(".", "/")
                For i = 0 To RusEng.Length - 2
                    FilterStrings(1) = FilterStrings(1).Replace(RusEng(i)(1), RusEng(i)(0))
                Next
                ' FilterStrings(2) uses every pair, including the last one, and maps element 0 to
                ' element 1, the opposite direction from FilterStrings(1).
                FilterStrings(2) = FilterStrings(0)
                For i = 0 To RusEng.Length - 1
                    FilterStrings(2) = FilterStrings(2).Replace(RusEng(i)(0), RusEng(i)(1))
                Next
                ' Wrapping in "*" gives a contains-pattern. The throwaway Like call throws on a
                ' malformed pattern, such as "*[A*" from a query of "[A"; the flag is then False
                ' and the string stays unwrapped.
                Try
                    Dim Tr As String = "*" & FilterStrings(0) & "*"
                    Dim g As Boolean = "a" Like Tr
                    UseLike(0) = True
                    FilterStrings(0) = Tr
                Catch ex As Exception
                    UseLike(0) = False
                End Try
                Try
                    Dim Tr As String = "*" & FilterStrings(1) & "*"
                    Dim g As Boolean = "a" Like Tr
                    UseLike(1) = True
                    FilterStrings(1) = Tr
                Catch ex As Exception
                    UseLike(1) = False
                End Try
                Try
                    Dim Tr As String = "*" & FilterStrings(2) & "*"
                    Dim g As Boolean = "a" Like Tr
                    UseLike(2) = True
                    FilterStrings(2) = Tr
                Catch ex As Exception
                    UseLike(2) = False
                End Try
            End If
            ' Keeps each distinct pattern once, together with its flag. For the query "123" all
            ' three conversions give "*123*", so only one entry remains.
            FilterStrings2.Clear()
            UseLike2.Clear()
            For i = 0 To FilterStrings.Length - 1
                If FilterStrings2.IndexOf(FilterStrings(i)) < 0 And FilterStrings(i).Length > 0 Then
                    FilterStrings2.Add(FilterStrings(i))
                    UseLike2.Add(UseLike(i))
                End If
            Next
            StockList2.ModelFilter = New StockFilter(Me)
            ' With no criterion active, filtering is switched off and every row shows.
            StockList2.UseFiltering = (FilterGUIDs.Count > 0 And Not NoFilter) Or UseTextFilter Or FilterFree Or FilterInWork Or FilterOutOfStock Or FilterReserved
            ' Taken after the new filter is installed so that Calculate sees the current rows.
            Filtered = StockList2.FilteredObjects
            Calculate()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub

    Public Sub Calculate()
        Try
            Dim Z1, Z2, Z3 As Integer
            Z1 = 0
            Z2 = 0
            Z3 = 0
            Dim Z4 As Integer = 0
            ' A reservation counts only when it rounds (five places) to at least 0.00001; zero,
            ' negative or tiny values count as none.
            For Each curStockItemInfo As Settings.StockItemInfo In Filtered
                If Not IsNothing(curStockItemInfo) Then
                    ' Z1 holds untouched items. Every other item adds to Z2, and Z4 counts those
                    ' with a reservation. Z3 counts reserved items outside the partly-used branch:
                    ' base 10, balance 10, reserved 2 falls to the third branch (Z2, Z3, Z4),
                    ' while balance 4 with the same reservation takes the second (Z2, Z4).
                    If curStockItemInfo.Balance = curStockItemInfo.BaseBalance And Math.Round(curStockItemInfo.Reserved, 5) < 0.00001 Then
                        Z1 += 1
                    ElseIf curStockItemInfo.Balance < curStockItemInfo.BaseBalance And curStockItemInfo.Balance > 0 And Math.Round(curStockItemInfo.Reserved, 5) >= 0.00001 Then
                        Z2 += 1 : Z4 += 1
                    ElseIf Math.Round(curStockItemInfo.Reserved, 5) >= 0.00001 Then
                        Z2 += 1 : Z3 += 1 : Z4 += 1
                    Else
                        Z2 += 1
                    End If
                End If
            Next
            ' S0 shows the list's row count, not a count taken from Filtered.
            S2.Text = Z1 : S3.Text = Z2 : S4.Text = Z3 : S0.Text = StockList2.Items.Count : S5.Text = Z4
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Private Sub ToolStripButton22_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton22.Click
        Try
            ' Without the ProcessStock permission nothing happens. With it, the button opens the
            ' editor in copy mode.
            If Not CheckPermission(CashierPermission.ProcessStock) Then Exit Sub
            ProcessEdit(True)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Friend Sub EditItem(ByVal CurStockItems() As Settings.StockItemInfo, ByVal CopyObject As Boolean)
        Try
            If IsNothing(CurStockItems) Then Exit Sub
            ' The dialog is filled from the first item only. The reference is taken before the
            ' optional clone, so the form works on the original object.
            Dim CurStockItem As Settings.StockItemInfo = CurStockItems(0)
            If CopyObject Then CurStockItems(0) = CurStockItems(0).Clone
            ' The dialog opens only when CheckDB returns True.
            If CheckDB(SQLobj, NowClosing) Then
                Dim F As New Prihod

                F.Tag = 1
                F.Text = If(CopyObject, Strings(1569), Strings(1550))
                F.TopPanel.Visible = False
                F.CurStockItem = CurStockItem
                F.Pcount.Text = CurStockItem.Balance
                F.Reserved.Checked = Math.Round(CurStockItem.Reserved, 5) >= 0.00001
                F.ReservedSize = CurStockItem.Reserved

                If CopyObject Then F.OkButtonMain.Text = "     " & Strings(1570)

                ' Countable types hide TopPanel2 and move TopPanel3 into TopPanel's place.
                ' PrefPanel is placed below the visible panels, or at the top when copying, and
                ' its height is adjusted to fit.
                If CurStockItem.StockType.Countable Then
                    F.TopPanel2.Visible = False
                    F.TopPanel3.Location = F.TopPanel.Location
                    If Not CopyObject Then
                        F.PrefPanel.Top = F.TopPanel3.Top + F.TopPanel3.Height + 3
                        F.PrefPanel.Height += (F.TopPanel.Height - 3)
                    Else
                        F.PrefPanel.Top = F.TopPanel.Top
                        F.PrefPanel.Height = F.Height - 93
                    End If
                Else
                    If Not CopyObject Then
                        F.TopPanel2.Location = F.TopPanel.Location
                        F.TopPanel3.Top = F.TopPanel2.Top + F.TopPanel2.Height
                        F.PrefPanel.Top = F.TopPanel3.Top + F.TopPanel3.Height + 3
                    Else
                        F.TopPanel2.Location = F.TopPanel.Location
                        F.PrefPanel.Top = F.TopPanel.Top + F.TopPanel2.Height + 3
                        F.PrefPanel.Height = F.Height - F.TopPanel2.Height - 93
                        F.TopPanel2.Visible = True
                    End If
                End If

                F.DstLink.Tag = CurStockItem

                If Not CopyObject Then F.Label46.Text = Strings(399) & ":"
                F.GetCap()
                F.TopPanel3.Visible = Not CopyObject
                ' Fills FieldsMain with clones of the type's field definitions, in the type's
                ' order, and FieldsAndValues with clones of each item value whose FieldGUID
                ' matches. Values for fields no longer on the type are dropped.
                For j = 0 To CurStockItem.StockType.Fields.Count - 1
                    F.FieldsMain.Add(CurStockItem.StockType.Fields.Item(j).Clone)
                    For u = 0 To CurStockItem.Fields.Count - 1
                        If CurStockItem.StockType.Fields.Item(j).GUID = CurStockItem.Fields.Item(u).FieldGUID Then
                            F.FieldsAndValues.Add(CurStockItem.Fields.Item(u).Clone)
                        End If
                    Next
                Next
                ' The virtual list must know its row count to draw the field rows.
                F.FieldsList.VirtualListSize = F.FieldsMain.Count

                F.DstType = CurStockItem.StockType.Name

                ' With several items the three top panels are replaced by ManyItemsPanel, and the
                ' type name is added to the title only for a single item.
                If CurStockItems.Length > 1 Then
                    F.TopPanel.Visible = False
                    F.TopPanel2.Visible = False
                    F.TopPanel3.Visible = False
                    F.ManyItemsPanel.Location = F.TopPanel.Location
                    F.ManyItemsPanel.Visible = True
                End If

                If CurStockItems.Length < 2 Then F.Text &= " - " & CurStockItems(0).StockType.Name


                If F.ShowDialog = Windows.Forms.DialogResult.OK Then
                    For i = 0 To CurStockItems.Length - 1
                        If CopyObject Then CurStockItems(i) = CurStockItems(i).Clone
                        Dim CurStockType As Settings.StockTypeInfo = CurStockItems(i).StockType
                        If Not IsNothing(CurStockType) Then
                            Dim ReservedA As Single = 0
                            ' The reservation is used only when the box is checked, and it is
                            ' capped at the base balance: entering 8 against a base of 5 stores 5.
                            If F.Reserved.Checked Then ReservedA = F.ReservedSize
                            If ReservedA > CurStockItems(i).BaseBalance Then ReservedA = CurStockItems(i).BaseBalance

                            ' Only fields the dialog marks as changed are applied. Each one is
                            ' copied from the dialog's list, and a field the item lacks is
                            ' appended with both values.
                            For Each Guid As Long In F.FieldsChanged
                                Dim FNV1 As User.PersonalInfo2.FieldsAndValues = F.FieldsAndValues.FindFieldInList(Guid)
                                Dim FNV2 As User.PersonalInfo2.FieldsAndValues = CurStockItems(i).Fields.FindFieldInList(Guid)
                                If IsNothing(FNV2) Then
                                    CurStockItems(i).Fields.Add(New User.PersonalInfo2.FieldsAndValues(Guid, FNV1.FieldValue, FNV1.FieldType))
                                    CurStockItems(i).Fields(CurStockItems(i).Fields.Count - 1).FieldValue2 = FNV1.FieldValue2
                                Else
                                    FNV2.FieldValue = FNV1.FieldValue
                                    FNV2.FieldValue2 = FNV1.FieldValue2
                                End If
                            Next

                            Dim Lnkd As New List(Of Settings.StockItemInfo.LinkedInfo)

                            ' Countable types always store a balance of 1. Otherwise the entered
                            ' amount is parsed after the decimal separator is normalised.
                            Dim Balance As Decimal = If(CurStockType.Countable, 1, CDec(F.Pcount.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)))
                            Dim StItemInfo As New Settings.StockItemInfo(CurStockItems(i).GUID, CurStockType, Now, MyCashier.GUID, Balance, CurStockItems(i).BaseBalance, F.FieldsAndValues, Lnkd, ReservedA)
                            ' BC is the old balance minus the entered amount.
                            Dim BC As Decimal = CurStockItems(i).Balance - CDec(F.Pcount.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
                            If Not IsNothing(StItemInfo) Then
                                Dim j As String = GetJsonForStockItem(StItemInfo)

                                If Not CopyObject Then

                                    ' Backslashes are escaped before quotes so the added escape
                                    ' characters are not doubled. The UPDATE subtracts BC from
                                    ' both balances, keeping the used amount: with base 10,
                                    ' balance 7 and 9 entered, BC = -2, giving base 12 and adding
                                    ' 2 to `balance`. ToString.Replace turns decimal commas into
                                    ' dots for the SQL literals.
                                    SQLobj.ExecuteSQL(String.Format("UPDATE `stock` SET `data` = '{0}', `base_balance`={1}, `balance`=`balance`-{3}, `reserved`={4} WHERE `id`={2};", j.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'"), (StItemInfo.BaseBalance - BC).ToString.Replace(",", "."), CurStockItems(i).GUID, BC.ToString.Replace(",", "."), StItemInfo.Reserved.ToString.Replace(",", ".")), False)

                                    ' The in-memory fields are replaced by the saved record's
                                    ' fields.
                                    CurStockItems(i).Fields.Clear()
                                    CurStockItems(i).Fields.AddRange(StItemInfo.Fields)

                                    ' For each user the item is linked to, queues a
                                    ' SET_FIELD_VALUE command whose parts are separated by Chr(1).
                                    ' Its value is "header||item GUID||linked count", and it
                                    ' targets the record's first field, so at least one field is
                                    ' assumed.
                                    For Each Lnk As Settings.StockItemInfo.LinkedInfo In CurStockItems(i).LinkedTo
                                        If Lnk.LinkedToType = Settings.StockItemInfo.LinketToTypeInfo.User Then
                                            Dim U As User = FindIndexCore.FindUSRindexFromShortGUID(Lnk.LinkedTo, -1)
                                            If Not IsNothing(U) Then
                                                Dim ID As String = GetStockFieldHeader(StItemInfo)
                                                Dim SQLval As Object = New Object() {ID, CurStockItems(i).GUID, Lnk.Count}
                                                Dim NewFV As New System.Text.StringBuilder

                                                For z As Integer = 0 To SQLval.Length - 1
                                                    If z > 0 Then NewFV.Append("||")
                                                    NewFV.Append(SQLval(z))
                                                Next

                                                SVC_Connector.CMD_Stack.Add("SET_FIELD_VALUE" & Chr(1) & U.Autorize.ShortGUID & Chr(1) & StItemInfo.Fields.Item(0).FieldGUID & Chr(1) & NewFV.ToString & Chr(1) & StItemInfo.Fields.Item(0).FieldType)
                                            End If
                                        End If
                                    Next
                                    CurStockItems(i).Balance = Balance
                                Else

                                    ' A copy starts with balance and base_balance both equal to
                                    ' the entered amount and an empty `linked_to`.
                                    SQLobj.ExecuteSQL(String.Format("INSERT INTO `stock` (`parent`,`data`,`create_date`,`creator`,`linked_to`,`balance`,`base_balance`, `reserved`) VALUES ({0},'{1}',{2},{3},'{4}',{5},{6},{7})", CurStockType.GUID, j.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'"), DateToUNIXtime(StItemInfo.AddedDate), MyCashier.GUID, "", Balance.ToString.Replace(",", "."), Balance.ToString.Replace(",", "."), ReservedA.ToString.Replace(",", ".")), False)
                                    ' A status shorter than five characters is the success case
                                    ' here. Only then does the new row get its database id and
                                    ' join MyParams.StockItems.
                                    If SQLobj.SQL_Status.Length < 5 Then
                                        StItemInfo.GUID = SQLobj.LastInsertID
                                        MyParams.StockItems.Add(StItemInfo)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' Queued once after all items are saved, then the form reruns its
                    ' ToolStripButton4 handler.
                    SVC_Connector.CMD_Stack.Add("REFRESH_STOCK")

                    ToolStripButton4_Click(Me, Nothing)
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    Public Sub ProcessEdit(CopyObject As Boolean)
        Try
            If StockList2.SelectedIndices.Count = 0 Then Exit Sub

            ' The selected indices are copied out first. Rows are collected in index order, so the
            ' lowest selected row becomes the dialog's template in EditItem.
            Dim SelI(StockList2.SelectedIndices.Count - 1) As Integer
            StockList2.SelectedIndices.CopyTo(SelI, 0)
            Dim s As New List(Of Settings.StockItemInfo)
            For Each k In SelI
                Dim l As System.Windows.Forms.ListViewItem = StockList2.Items(k)
                Dim p As Settings.StockItemInfo = CType(l, BrightIdeasSoftware.OLVListItem).RowObject
                s.Add(p)
            Next
            EditItem(s.ToArray, CopyObject)

        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same path as ToolStripButton22, permission check included.
    ''' </summary>
    Private Sub КопироватьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles КопироватьToolStripMenuItem.Click
        Try
            ToolStripButton22_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
    ''' <summary>
    ''' One handler paints both colour swatches, filling the whole control with the enabled or
    ''' disabled user colour.
    ''' </summary>
    Private Sub NoInStock_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles InDisabledColor.Paint, InEnabledColor.Paint
        Try
            e.Graphics.FillRectangle(New SolidBrush(If(sender Is InEnabledColor, Enabled_User_color, Disabled_User_color)), New Rectangle(0, 0, sender.size.width, sender.size.height))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchBOX2_GotFocus(sender As Object, e As System.EventArgs) Handles SearchBOX2.GotFocus
        Try
            ' Strips every occurrence of the hint and puts the caret at the end. Going from hint
            ' to empty is ignored by TextChanged, so focusing does not refilter.
            If SearchBOX2.Text.StartsWith(Strings(127)) = True Or SearchBOX2.Text.EndsWith(Strings(127)) = True Then
                sender.forecolor = Color.Black
                SearchBOX2.Text = SearchBOX2.Text.Replace(Strings(127), "")
                SearchBOX2.SelectionStart = SearchBOX2.Text.Length
            Else
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchBOX2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SearchBOX2.KeyDown
        Try
            SearchBOX2.ForeColor = Color.Black
            ' Enter refilters at once, Down moves to and selects the first row, and Escape clears
            ' the box, which refilters through TextChanged.
            If e.KeyCode = Keys.Enter Then
                FillList()
            Else
                If e.KeyCode = Keys.Down Then
                    If StockList2.Items.Count > 0 Then
                        StockList2.Focus()
                        StockList2.Items(0).Focused = True
                        StockList2.Items(0).Selected = True
                    End If
                End If
                If e.KeyCode = Keys.Escape Then SearchBOX2.Text = ""
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchBOX2_LostFocus(sender As Object, e As System.EventArgs) Handles SearchBOX2.LostFocus
        Try
            ' Putting the hint back raises TextChanged, which skips it because the text equals the
            ' hint.
            If sender.text.ToString.length = 0 Then
                sender.text = Strings(127)
                sender.forecolor = Color.FromKnownColor(KnownColor.ControlDarkDark)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SearchBOX2_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SearchBOX2.MouseMove
        Try
            ClearFilter2.Visible = False
            If SearchBOX2.Text.Length > 0 And sender.text <> Strings(127) Then
                ClearFilter2.Visible = True
            Else
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub SearchBOX2_TextChanged(sender As Object, e As System.EventArgs) Handles SearchBOX2.TextChanged
        Try
            ' Skips the hint itself and the hint-to-empty change made on focus. PrevText keeps the
            ' previous text for this check.
            If SearchBOX2.Text <> Strings(127) And Not (PrevText = Strings(127) And SearchBOX2.Text = "") Then
                FilterTime = Now
                FillList()
            End If
            PrevText = SearchBOX2.Text
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ClearFilter2_Click(sender As Object, e As EventArgs) Handles ClearFilter2.Click
        Try
            ' When the box is already empty, setting "" raises no TextChanged, so FillList is
            ' called directly.
            SearchBOX2.Text = ""
            FillList()
        Catch ex As Exception
            ErrorToLog(ex, "", True, False)
        End Try
    End Sub
End Class
