' A column-picker dialog for tab- or character-separated text export or import: the user ticks and
' orders columns and picks a separator. On Shown, the saved "*"-joined column IDs for the current
' mode are turned into ColumnsData, and every other column is appended unticked. ColumnsList is a
' virtual ListView that draws straight from ColumnsData, so the mouse, drag and menu handlers edit
' ColumnsData and then refresh the list. OK joins the ticked IDs in list order and writes them,
' with the separator and options, back to MyParams.
Imports System.Text
Namespace ZentaLia
Class TXTDataExportParams
    ''' <summary>
    ''' Holds the columns in display order with their tick state. Row N of ColumnsList shows
    ''' ColumnsData(N), and the OK handler reads the IDs from it in that order.
    ''' </summary>
    Friend ColumnsData As New List(Of ColumnsAndPositions)
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        ' Each ticked ID is followed by "*", so ticked IDs 3 and 7 give "3*7*". The Trim below
        ' turns this into "3*7", and no ticks give an empty string.
        Dim CPStr As New StringBuilder
        For B As Integer = 0 To ColumnsData.Count - 1 Step 1
            If ColumnsData(B).Checked Then
                CPStr.Append(CStr(ColumnsData.Item(B).ColumnID) & "*")
            End If
        Next
        ' NoDisableClient False means export mode and True means import mode; each mode keeps its
        ' own column string and separator.
        If NoDisableClient = False Then
            MyParams.ColumnsToExport = CPStr.ToString.Trim("*")
            MyParams.ExportDataSerarationChar = TabChar.Text
        Else
            MyParams.ColumnsToImport = CPStr.ToString.Trim("*")
            MyParams.ImportDataSerarationChar = TabChar.Text
            ' The balance option is stored only in import mode, since export mode hides
            ' BallanceBox.
            If BallanceOption2.Checked = True Then
                MyParams.BallanceImportType = True
            Else
                MyParams.BallanceImportType = False
            End If
        End If
        MyParams.NewClientsOnTXTImport = Me.NewClientsOnTXTImport.Checked
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' False means export mode and True means import mode. The caller must set it before the form
    ''' is shown, because Shown reads it.
    ''' </summary>
    Friend NoDisableClient As Boolean = False
    Private Sub TXTDataExportParams_BackgroundImageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BackgroundImageChanged
        ' The form stays disabled while Locked is set.
        Me.Enabled = Not Locked
    End Sub

    Private Sub TXTDataExportParams_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Any statement that fails is skipped, so a bad saved value leaves the list partly built
        ' instead of stopping the dialog.
        On Error Resume Next
        If NoDisableClient = False Then
            Me.Height = 583
            BallanceBox.Visible = False
            NewClientsOnTXTImport.Visible = False
        End If
        TabChar.Text = If(NoDisableClient, MyParams.ImportDataSerarationChar, MyParams.ExportDataSerarationChar)
        If MyParams.BallanceImportType = True Then
            BallanceOption2.Checked = True
        Else
            BallanceOption1.Checked = True
        End If
        ' Non-numeric entries and IDs that FindColIndexFromTag cannot resolve are dropped. The
        ' rest keep their saved order and are ticked.
        Dim CPStr() As String = Microsoft.VisualBasic.Split(If(NoDisableClient = False, MyParams.ColumnsToExport, MyParams.ColumnsToImport), "*")
        Dim AddIndex As Integer
        Dim IsIDAddition As Boolean = False
        AddIndex = 0
        For Each Item As String In CPStr
            If IsNumeric(Item) Then
                Dim IndexID As Integer = -1
                IndexID = FindIndexCore.FindColIndexFromTag(CByte(Item))
                If (IndexID > -1) Then
                    If Item = 7 Or Item = 21 Then
                        IsIDAddition = True
                    End If
                    ColumnsData.Add(New ColumnsAndPositions(CByte(Item), CByte(AddIndex), MyParams.Columns(IndexID).Text, True))
                    AddIndex = AddIndex + 1
                End If
            End If
        Next
        ' If neither column 7 nor column 21 was in the saved list, column 7 is added ticked. This
        ' keeps at least one of them selected, which the MouseDown check relies on.
        If IsIDAddition = False Then
            Dim Indexx As Integer = -1
            Indexx = FindIndexCore.FindColIndexFromTag(7)
            If (Indexx > -1) Then
                ColumnsData.Add(New ColumnsAndPositions(CByte(7), CByte(AddIndex), MyParams.Columns(Indexx).Text, True))
                AddIndex = AddIndex + 1
            End If
        End If
        ' Every column not yet in ColumnsData is appended unticked, so all columns can be picked.
        For Each Item As ColumnInfo In MyParams.Columns
            For B As Integer = 0 To ColumnsData.Count - 1 Step 1
                If ColumnsData(B).ColumnID = Item.ColumnID Then GoTo NextItem
            Next

            ColumnsData.Add(New ColumnsAndPositions(Item.ColumnID, CByte(AddIndex), Item.Text, False))
NextItem:
        Next
        EnableDoubleBuffer(Me.ColumnsList)
        ' The list shows one row per entry in MyParams.Columns. RetrieveVirtualItem covers any
        ' index with no ColumnsData entry.
        Me.ColumnsList.VirtualListSize = MyParams.Columns.Count
    End Sub
    ''' <summary>
    ''' One list row: a column's ID, the position it got when loaded, its display text and its tick
    ''' state.
    ''' </summary>
    Friend Class ColumnsAndPositions
        Friend ColumnID, ColumnPosition As Byte
        Friend Name As String = ""
        Friend Checked As Boolean = False
        Public Sub New(ByVal _ColumnID As Byte, ByVal _ColumnPosition As Byte, ByVal _Name As String, ByVal _Checked As Boolean)
            Me.ColumnID = _ColumnID
            Me.ColumnPosition = _ColumnPosition
            Me.Name = _Name
            Me.Checked = _Checked
        End Sub
    End Class

    Private Sub TXTDataExportParams_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

    End Sub

    Private Sub ColumnsList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ColumnsList.DragDrop
        On Error Resume Next
        Dim cLvi As ListViewItem
        ' This is the same object that ItemDrag put in, so inserting it and removing the old slot
        ' moves it rather than copying it.
        Dim MyCIP As ColumnsAndPositions = DirectCast(e.Data.GetData("ColumnsAndPositions"), ColumnsAndPositions)
        Dim rect As New Rectangle()
        GetWindowRect(ColumnsList.Handle, rect)

        ' Turns the screen cursor position into coordinates relative to the list's window
        ' rectangle, which is what GetItemAt expects.
        Dim x As Single = MousePosition.X - rect.X
        Dim y As Single = MousePosition.Y - rect.Y

        cLvi = ColumnsList.GetItemAt(x, y)

        If Not IsNothing(cLvi) Then
            Dim SI As Integer
            Dim AddItem As Integer
            Dim RemoveItem As Integer
            SI = ColumnsList.SelectedIndices(0)
            AddItem = 0
            RemoveItem = 0
            ' The insert happens before the remove, so each index is shifted to allow for the
            ' other. Dragging from 1 onto 3 inserts at 4 and removes 1, leaving the item at 3.
            ' Dragging from 3 onto 1 inserts at 1 and removes 4, leaving it at 1.
            If cLvi.Index > SI Then AddItem = 1
            If cLvi.Index < SI Then RemoveItem = 1
            ColumnsData.Insert(cLvi.Index() + AddItem, MyCIP)
            ColumnsData.RemoveAt(SI + RemoveItem)
            ColumnsList.SelectedIndices.Clear()
            ColumnsList.SelectedIndices.Add(cLvi.Index)
            ColumnsList.Refresh()
        End If
    End Sub

    Private Sub ColumnsList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ColumnsList.DragEnter
        ' Only drags that carry the "ColumnsAndPositions" format started by ItemDrag are accepted.
        If e.Data.GetDataPresent("ColumnsAndPositions") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ColumnsList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ColumnsList.ItemDrag
        If sender.SelectedIndices.Count = 0 Then
            Exit Sub
        End If
        Dim ColPos As ColumnsAndPositions = ColumnsData(sender.SelectedIndices(0))
        sender.DoDragDrop(New DataObject("ColumnsAndPositions", ColPos), DragDropEffects.Copy)
    End Sub

    Private Sub ColumnsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ColumnsList.MouseDown
        On Error Resume Next
        Dim cLvi As ListViewItem = Nothing
        Dim rect As New Rectangle()
        GetWindowRect(ColumnsList.Handle, rect)
        Dim x As Single = MousePosition.X - rect.X
        Dim y As Single = MousePosition.Y - rect.Y
        cLvi = ColumnsList.GetItemAt(x, y)
        If Not IsNothing(cLvi) Then
            ' Only clicks in the leftmost area of a row, where the check box is, toggle the tick.
            If x < 22 Then
                ColumnsData(cLvi.Index).Checked = Not ColumnsData(cLvi.Index).Checked
                Dim NeedRefresh As Boolean = False
                If (cLvi.Tag <> 7) And (cLvi.Tag <> 21) Then
                    NeedRefresh = True
                Else
                    ' The tick is already toggled at this point, and reading Items re-fetches rows
                    ' from ColumnsData. If no column 7 or 21 is still ticked, the toggle is undone
                    ' and a warning is shown.
                    Dim CheckedCalls As Integer = 0
                    For Z As Integer = 0 To ColumnsList.Items.Count - 1 Step 1
                        Dim li As ListViewItem = ColumnsList.Items(Z)
                        If ((li.Tag = 7) Or (li.Tag = 21)) And (li.Checked) Then
                            CheckedCalls = CheckedCalls + 1
                        End If
                    Next
                    If CheckedCalls > 0 Then
                        NeedRefresh = True
                    Else
                        ColumnsData(cLvi.Index).Checked = Not ColumnsData(cLvi.Index).Checked
                    End If
                End If
                If NeedRefresh Then
                    ColumnsList.Refresh()
                Else
                    MsgBox(Core.Strings(1137), MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub ColumnsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles ColumnsList.RetrieveVirtualItem
        Try
            Dim LI As New ListViewItem(ColumnsData(e.ItemIndex).Name)
            ' Setting Checked to True first and then to the stored value makes sure the row gets a
            ' tick state.
            LI.Checked = True
            LI.Checked = ColumnsData(e.ItemIndex).Checked
            LI.Tag = ColumnsData(e.ItemIndex).ColumnID
            e.Item = LI
        Catch ex As Exception
            ' If the index has no ColumnsData entry, RetGoodItem supplies the row instead, so the
            ' virtual list still gets an item.
            e.Item = RetGoodItem(ColumnsList)
        End Try
    End Sub

    Private Sub TemplatesList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ColumnsList.SelectedIndexChanged

    End Sub

    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        For B As Integer = 0 To ColumnsData.Count - 1 Step 1
            ' Ticks every column.
            ColumnsData(B).Checked = True
        Next

        ColumnsList.Refresh()
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItem2.Click
        For B As Integer = 0 To ColumnsData.Count - 1 Step 1
            ' Unticks everything except ticked columns with ID 7 or 21, which keeps the required
            ' ID column.
            ColumnsData(B).Checked = ColumnsData(B).Checked AndAlso (ColumnsData(B).ColumnID = 7 OrElse ColumnsData(B).ColumnID = 21)
        Next

        ColumnsList.Refresh()
    End Sub

    Private Sub TabChar_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabChar.TextChanged
        ' Keeps the tab checkbox in step with the separator, whether it was typed or loaded.
        IsTab.Checked = TabChar.Text = vbTab
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IsTab.CheckedChanged
        TabChar.Enabled = Not IsTab.Checked
        ' Setting the text to a tab runs TextChanged again. IsTab is already checked, so no
        ' further event fires.
        If IsTab.Checked Then TabChar.Text = vbTab

    End Sub

    Private Sub IsTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IsTab.Click
        ' Unticking the tab option moves focus to the separator box with its text selected, ready
        ' for a new separator.
        If Not IsTab.Checked Then
            Me.TabChar.SelectAll()
            Me.TabChar.Focus()
        End If
    End Sub
End Class
End Namespace
