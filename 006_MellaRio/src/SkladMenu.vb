''' <summary>
''' The stock picker of a client's stock field. The caller sets the columns, the stock type and the
''' item the field holds, shows the window and waits while it is visible; OK leaves the chosen row in
''' SelArr and, for a type that is not countable, the quantity in SavedCount.
''' </summary>
Partial Friend Class SkladMenu
    Inherits Form

    Friend StockType As Settings.StockTypeInfo
    Friend ChangedFields As List(Of ChangedFieldInfo)
    ''' <summary>
    ''' The ShortGUID of the client the field belongs to.
    ''' </summary>
    Friend ParentObj As Long
    ''' <summary>
    ''' The GUID of the stock item the field holds now, and for a type that is not countable the
    ''' quantity it holds (PrevCount).
    ''' </summary>
    Friend ItemID As Long
    Friend PrevCount As Decimal
    Friend SelectedItem As Settings.StockItemInfo
    Friend ParentFiledGUID As Long
    Friend PrevWidth As Integer
    Friend PrevHeight As Integer
    Friend PrevLeft As Integer
    Friend PrevTop As Integer
    ''' <summary>
    ''' The list indexes chosen with OK.
    ''' </summary>
    Friend SelArr As Integer()
    Friend SavedCount As Decimal

    Private Sub SkladMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            EnableDoubleBuffer(StockList)
            Me.Icon = My.Resources.NewICON
            QLabel1.Text = Strings(1574) & ":"
            FillStock()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' One row per stock item of StockType that has something left, and the item the field holds
    ''' now: its header, for a type that is not countable its balance, then the value of each of the
    ''' type's fields. The row's Tag is the item.
    ''' </summary>
    Private Sub FillStock()
        StockList.BeginUpdate()
        StockList.Items.Clear()
        For Each Item As Settings.StockItemInfo In MyParams.StockItems
            If IsNothing(Item.StockType) OrElse Item.StockType.GUID <> StockType.GUID Then Continue For
            If Item.Balance <= 0 And Item.GUID <> ItemID Then Continue For
            Dim Row As New ListViewItem(GetStockFieldHeader(Item))
            If Not StockType.Countable Then Row.SubItems.Add(CStr(Item.Balance))
            For Each fld As Settings.Fields In StockType.Fields
                Dim FV As User.PersonalInfo2.FieldsAndValues = Item.Fields.FindFieldInList(fld.GUID)
                Dim Value As String = ""
                If Not IsNothing(FV) Then Value = If(IsArray(FV.FieldValue), CStr(FV.FieldValue(0)), CStr(FV.FieldValue))
                Row.SubItems.Add(Value)
            Next
            Row.Tag = Item
            StockList.Items.Add(Row)
            If Item.GUID = ItemID Then Row.Selected = True
        Next
        StockList.EndUpdate()
        If StockList.SelectedIndices.Count > 0 Then StockList.EnsureVisible(StockList.SelectedIndices(0))
    End Sub

    ''' <summary>
    ''' Shows the quantity line: the balance of the chosen item and the quantity to take, which
    ''' starts at the quantity the field holds.
    ''' </summary>
    Friend Sub ShowQuantity()
        QuantityPanel.Visible = True
        If QuantityText.Text.Length = 0 Then QuantityText.Text = CStr(PrevCount)
    End Sub

    ''' <summary>
    ''' The quantity is good when it is a number above zero and no more than the item's balance
    ''' plus what the field already holds of that item.
    ''' </summary>
    Friend Sub QuantityText_TextChanged(sender As Object, e As EventArgs) Handles QuantityText.TextChanged
        Try
            QuantityText.ForeColor = If(QuantityOK(), Good_Data_Color, Bad_Data_Color)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Function QuantityOK() As Boolean
        Dim Q As String = QuantityText.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
        If Not IsNumeric(Q) OrElse CDec(Q) <= 0 Then Return False
        If IsNothing(SelectedItem) Then Return False
        Return CDec(Q) <= SelectedItem.Balance + If(SelectedItem.GUID = ItemID, PrevCount, 0)
    End Function

    Private Sub StockList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StockList.SelectedIndexChanged
        Try
            If StockList.SelectedIndices.Count = 0 Then Exit Sub
            SelectedItem = StockList.SelectedItems(0).Tag
            If Not StockType.Countable Then
                QLabel2.Text = SelectedItem.Balance
                ShowQuantity()
                QuantityText_TextChanged(QuantityText, Nothing)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub StockList_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles StockList.MouseDoubleClick
        OKButton_Click(Me, Nothing)
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            If StockList.SelectedIndices.Count = 0 Then Exit Sub
            If Not StockType.Countable Then
                If Not QuantityOK() Then
                    QuantityText.Focus()
                    Exit Sub
                End If
                SavedCount = CDec(QuantityText.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator))
            End If
            ReDim SelArr(StockList.SelectedIndices.Count - 1)
            StockList.SelectedIndices.CopyTo(SelArr, 0)
            DialogResult = DialogResult.OK
            ' The caller waits while the window is visible, so it is hidden, not closed.
            Visible = False
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Visible = False
    End Sub

    Private Sub SkladMenu_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing with the window's button ends the wait as a cancel.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            DialogResult = DialogResult.Cancel
            Visible = False
        End If
    End Sub

End Class
