' Fills the rows of the virtual MsgsList view from the ticket data and exports the selected rows,
' either to the clipboard or to a new Excel workbook. RetrieveVirtualItem reads TicketsList
' through the TicketsLayoutList index map and looks up each ticket's user in UsersArray. It builds
' sub-items whose texts the copy and export handlers later read back column by column. The Excel
' export drives Excel through late-bound COM and switches the thread culture to Excel's language
' setting while it runs. It buffers rows in a 100-row array, writes them to the sheet in blocks,
' and puts the previous culture back once the export has run.
Imports System.Threading

#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class UsrMessages
    Inherits System.Windows.Forms.Form

    '===========================================================================================
    '=== Очистка фильтра
    '===========================================================================================
    Private Sub MsgsList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MsgsList.MouseMove
        ' Any mouse movement over the list hides the ClearFilter2 control.
        ClearFilter2.Visible = False
    End Sub
    '===========================================================================================
    '=== Отображение таблицы
    '===========================================================================================
    ''' <summary>
    ''' The name of a ticket's type as the tickets table keeps it: 0 to 2 the three own types, a
    ''' custom type by its ID + 2, nothing for an unknown type (-1, a ticket made without one).
    ''' </summary>
    Private Function TicketTypeName(Type As Object) As String
        Dim T As Integer = CInt(Type)
        If T >= 0 AndAlso T < TicketType.Length Then Return TicketType(T)
        ' With three built-in names, type 5 becomes a search for the custom type with ID 3, and -1
        ' becomes a search for ID -3; when nothing matches, an empty name is returned.
        Dim Custom As Settings.TicketsTypeInfo = MyParams.TicketsTypes.Find(Function(X) X.ID = T - 2)
        Return If(IsNothing(Custom), "", Custom.Name)
    End Function

    Private Sub MsgsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles MsgsList.RetrieveVirtualItem
        Try
            ' Rows are requested by display index; TicketsLayoutList maps each display index to a
            ' position in TicketsList. A request past its end sets the virtual size to the row
            ' count and gets a blank item with one sub-item per column.
            If e.ItemIndex >= TicketsLayoutList.Count Then
                ' Shrinks the list to the real row count when the view asks for more rows than the
                ' layout map holds, so that rows which no longer exist stop being requested.
                MsgsList.VirtualListSize = TicketsLayoutList.Count
                Dim lst6 As New ListViewItem("")
                For j = 0 To MsgsList.Columns.Count - 1
                    Dim EmptySubItem As New ListViewItem.ListViewSubItem(lst6, " ")
                    lst6.SubItems.Add(EmptySubItem)
                Next
                e.Item = lst6
                Exit Sub
            End If
            Dim withMethod As Object = TicketsList.Item(TicketsLayoutList(e.ItemIndex))
            ' A ticket whose field 1 is not positive is looked up with -1, which gives UIndex -1
            ' (no user); the user-dependent columns below then fall back to empty text.
            Dim UIndex As Int32 = FindIndexCore.FindUSRindexFromShortGUID3I(If(withMethod(1) > 0, withMethod(1), -1), 0)
            Dim DateTimeToDisplay As ListViewItem = New ListViewItem((withMethod(0).ToString))
            DateTimeToDisplay.ImageIndex = 0
            Dim ClientName As New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(withMethod(2)))
            ' Sub-items 1 and 2 both carry the user UID in their Tag; sub-item 3 keeps the raw
            ' files field, sub-item 6 keeps the unflattened text, sub-item 8 keeps UIndex and
            ' sub-item 9 keeps the user object.
            ClientName.Tag = withMethod(1)       '-- Сохраняем UID пользователя
            DateTimeToDisplay.SubItems.Add(ClientName)

            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, If(UIndex > -1, UsersArray(UIndex).Autorize.Client, ""))
            ClientName.Tag = withMethod(1)
            DateTimeToDisplay.SubItems.Add(ClientName)

            ' Field 4 equal to "0" shows Strings(512), and any other value shows Strings(513).
            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, If(withMethod(4) = "0", Strings(512), Strings(513)))
            ClientName.Tag = withMethod(14)
            DateTimeToDisplay.SubItems.Add(ClientName)

            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(withMethod(7)))
            DateTimeToDisplay.SubItems.Add(ClientName)

            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, TicketTypeName(withMethod(5)))
            DateTimeToDisplay.SubItems.Add(ClientName)

            ' Line breaks are flattened to spaces for display, while the Tag keeps the original
            ' multi-line text.
            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, withMethod(3).ToString.Replace(vbCrLf, " "))
            ClientName.Tag = withMethod(3)
            DateTimeToDisplay.SubItems.Add(ClientName)

            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(withMethod(11)))
            ClientName.Tag = withMethod(6)
            DateTimeToDisplay.SubItems.Add(ClientName)

            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(withMethod(10)))
            DateTimeToDisplay.SubItems.Add(ClientName)

            ' Sets the Tag of the sub-item added just above, before ClientName is reused for the
            ' next column.
            ClientName.Tag = UIndex
            ' A date whose year is below 1000, such as the default 0001-01-01, is shown as an
            ' empty cell.
            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(If(CDate(withMethod(12)).Year >= 1000, withMethod(12), "")))
            DateTimeToDisplay.SubItems.Add(ClientName)
            If UIndex > -1 And UIndex < UsersArray.Count Then
                ClientName.Tag = UsersArray(UIndex)
            End If
            ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, CStr(withMethod(13)))
            ' When the ticket has no address of its own, the user's personal address is shown
            ' instead.
            If withMethod(13).ToString.Length = 0 AndAlso UIndex > -1 Then ClientName.Text = UsersArray(UIndex).PersonalInfo.Address
            DateTimeToDisplay.SubItems.Add(ClientName)
            ' Only a files field longer than 5 characters is Base64-decoded and parsed; shorter
            ' values show "-".
            If withMethod(14).ToString.Length > 5 Then
                Dim FilesArray As New List(Of User.PersonalInfo2.UserFilesInfo)
                Dim Files As New Text.StringBuilder
                Try
                    AddFilesToObj(FilesArray, BASE64ToString(CStr(withMethod(14))))
                    For Each x2 As User.PersonalInfo2.UserFilesInfo In FilesArray
                        Files.Append(x2.FileName & ", ")
                    Next
                Catch ex As Exception
                    Files.Append("-")
                End Try
                ' The names are joined with ", ", and the trailing space and comma are trimmed, so
                ' "a.txt, b.pdf, " becomes "a.txt, b.pdf"; if parsing fails, "-" is appended after
                ' any names already collected.
                ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, Files.ToString.TrimEnd().TrimEnd(New Char() {","c}))
                DateTimeToDisplay.SubItems.Add(ClientName)
                Files.Length = 0
                Files = Nothing
                FilesArray.Clear()
                FilesArray = Nothing
            Else
                ClientName = New ListViewItem.ListViewSubItem(DateTimeToDisplay, "-")
                DateTimeToDisplay.SubItems.Add(ClientName)
            End If

            DateTimeToDisplay.ForeColor = If(withMethod(4) = 1, Color.Green, Color.Black)
            DateTimeToDisplay.Tag = withMethod(0)
            If IsNothing(DateTimeToDisplay.Tag) Then DateTimeToDisplay.Tag = ""   '-- Не забываем заполнить поле UID

            ' A false field 8 draws the row on a light yellow background.
            DateTimeToDisplay.BackColor = If(withMethod(8), Color.Transparent, Color.LightYellow)
            ' Final text colour: field 4 equal to 0 gives green, anything else gives black.
            DateTimeToDisplay.ForeColor = If(withMethod(4) = 0, Color.Green, Color.Black)

            ' Each column from index 11 onward carries a Long in its Tag; these are collected to
            ' ask GetSubitemText for the matching user and tariff values.
            Dim TempItemsList(MsgsList.Columns.Count - 12) As Long
            For j = 11 To MsgsList.Columns.Count - 1
                TempItemsList(j - 11) = MsgsList.Columns(j).Tag
            Next
            e.Item = DateTimeToDisplay
            ' Pads the item with empty sub-items so that every column has one before the extra
            ' columns are filled by index.
            For j = e.Item.SubItems.Count To MsgsList.Columns.Count - 1
                e.Item.SubItems.Add(New ListViewItem.ListViewSubItem(e.Item, ""))
            Next
            If UIndex > -1 AndAlso TempItemsList.Length > 0 Then
                Dim SubItemsList() As ListViewItem.ListViewSubItem = GetSubitemText(TempItemsList, UsersArray(UIndex), UsersArray(UIndex).Billing.Tarif, False, False)
                ' Column j takes the text of entry j-11 of the returned array, so columns from 12
                ' onward are overwritten; they are filled only when the ticket has a user.
                For j = 12 To MsgsList.Columns.Count - 1
                    e.Item.SubItems(j).Text = SubItemsList(j - 11).Text
                Next
            End If

            ' When field 15 of the ticket row still holds a string, it is replaced with the
            ' resolved user index.
            If TypeOf (withMethod(15)) Is String Then withMethod(15) = UIndex

        Catch ex As Exception
            ' On any failure the error is logged and RetGoodItem supplies an item, because the
            ' virtual list needs one for every index it requests.
            ErrorToLog(ex, "", True, False)
            e.Item = RetGoodItem(MsgsList)
        End Try
    End Sub
    '===========================================================================================
    '=== Коммент
    '===========================================================================================
    Private Sub MsgsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MsgsList.SelectedIndexChanged
        ' Changing the selection recomputes through Calculate.
        Calculate()
    End Sub

    Private Sub ToolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

    End Sub

    Private Sub ToolStrip1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles ToolStrip1.Layout

    End Sub
    '===========================================================================================
    '=== Контекстное меню списка - копирование выделенного в буфер
    '===========================================================================================
    Private Sub КопироватьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КопироватьToolStripMenuItem.Click
        ' Any failing statement is skipped and execution continues, so the confirmation message
        ' still appears even if part of the copy fails.
        On Error Resume Next
        System.Windows.Forms.Clipboard.Clear()
        Dim Text As New Text.StringBuilder
        For str_index = 0 To MsgsList.SelectedIndices.Count - 1
            Dim ItemX As ListViewItem = MsgsList.Items(MsgsList.SelectedIndices(str_index))

            For column_index = 0 To MsgsList.Columns.Count - 1

                ' Each selected row becomes one line of "Column: value" pairs, separated by three
                ' spaces.
                Text.Append(MsgsList.Columns(column_index).Text & ": " & ItemX.SubItems(column_index).Text & "   ")
            Next

            Text.AppendLine()
        Next
        System.Windows.Forms.Clipboard.SetText(Text.ToString)
        MsgBox(Strings(133), MsgBoxStyle.Information)
    End Sub
    '===========================================================================================
    '=== Контекстное меню списка - вывод в Excel
    '===========================================================================================
    Private Sub ВExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВExcelToolStripMenuItem.Click
        If MsgsList.SelectedIndices.Count = 0 Then
            MsgBox(Strings(184), MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim AlphArray As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        If MsgBox(Strings(514), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
        Dim CultureNow As Globalization.CultureInfo = Nothing
        Dim ProgrFrm As ProgressForm = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            ProgrFrm = New ProgressForm
            ' The loop below checks BreakCreation after each row; it is cleared here so that a
            ' stop left over from an earlier run does not end this export after its first row.
            BreakCreation = False
            ProgrFrm.ShowMe(Strings(347), Me)
            ProgrFrm.ProgressBar1.Maximum = MsgsList.SelectedIndices.Count
            Dim xlApp
            ' Excel is started late-bound; if it cannot be created, a message is shown and the
            ' cursor and progress form are restored before leaving.
            Try : xlApp = CreateObject("Excel.Application") : Catch ex As Exception
                MsgBox(Strings(348), MsgBoxStyle.Exclamation)
                Me.Cursor = Cursors.Default
                ProgrFrm.Close()
                Exit Sub
            End Try
            Dim ci As System.Globalization.CultureInfo
            Try
                ' The thread culture is switched to the culture built from Excel's language ID,
                ' and the old culture is saved so it can be restored at the end; if this fails, it
                ' is only logged and the export goes on in the current culture.
                Dim CultureCode As Int32 = xlApp.LanguageSettings.LanguageID(2)
                CultureNow = System.Threading.Thread.CurrentThread.CurrentCulture
                ci = New System.Globalization.CultureInfo(CultureCode)
                System.Threading.Thread.CurrentThread.CurrentCulture = ci
            Catch ex As Exception
                ErrorToLog(ex)
            End Try


            xlApp.Visible = False
            xlApp.DisplayAlerts = False
            xlApp.workbooks.add()
            Dim CurrentItemInArray As Int32 = 0
            ' COUNT buffers 100 rows of cells and is written to the sheet in one Range assignment
            ' per block, which avoids writing cell by cell.
            Dim COUNT(99, MsgsList.Columns.Count - 1) As Object, CClmn As Integer, Schetchik As Integer = 1
            Dim DateFormNo As Int32 = xlApp.Application.International(2)
            ' The last column letter is taken from AlphArray by index, so this addressing covers
            ' at most 26 columns (A to Z).
            xlApp.ActiveSheet.Range("A1:" & AlphArray(MsgsList.Columns.Count - 1) & 1).Font.Bold = True
            ' The first eight header cells use fixed captions, and the rest use the list's column
            ' titles.
            COUNT(0, 0) = Strings(515)
            COUNT(0, 1) = Strings(517)
            COUNT(0, 2) = Strings(516)
            COUNT(0, 3) = Strings(518)
            COUNT(0, 4) = Strings(519)
            COUNT(0, 5) = Strings(520)
            COUNT(0, 6) = Strings(521)
            COUNT(0, 7) = Strings(522)
            For k = 8 To MsgsList.Columns.Count - 1
                COUNT(0, k) = MsgsList.Columns(k).Text
            Next
            CurrentItemInArray += 1
            Dim SelectedItem As ListViewItem
            For str_index = 0 To MsgsList.SelectedIndices.Count - 1
                SelectedItem = MsgsList.Items(MsgsList.SelectedIndices(str_index))
                COUNT(CurrentItemInArray, 0) = SelectedItem.SubItems(0).Text
                COUNT(CurrentItemInArray, 1) = SelectedItem.SubItems(1).Text
                COUNT(CurrentItemInArray, 2) = SelectedItem.SubItems(2).Text
                COUNT(CurrentItemInArray, 3) = SelectedItem.SubItems(3).Text
                COUNT(CurrentItemInArray, 4) = SelectedItem.SubItems(4).Text
                COUNT(CurrentItemInArray, 5) = SelectedItem.SubItems(5).Text
                COUNT(CurrentItemInArray, 6) = SelectedItem.SubItems(6).Text
                COUNT(CurrentItemInArray, 7) = SelectedItem.SubItems(7).Text
                For column_index = 8 To MsgsList.Columns.Count - 1
                    COUNT(CurrentItemInArray, column_index) = SelectedItem.SubItems(column_index).Text
                Next
                ' Every 35 rows, pending UI events are processed, which keeps the form responsive
                ' and lets the progress form raise BreakCreation.
                If str_index Mod 35 = 0 Then Application.DoEvents()
                CurrentItemInArray += 1
                ' With 250 rows selected, the header plus 99 rows fill the buffer and go to
                ' A1:..100 (Schetchik becomes 101); the next 100 rows go to A101:..200, and the
                ' last 51 are written after the loop to A201:..251.
                If CurrentItemInArray Mod 100 = 0 Then
                    Try
                        Schetchik += CurrentItemInArray
                        ProgrFrm.ProgressBar1.Value = Math.Min(Schetchik, ProgrFrm.ProgressBar1.Maximum)
                        xlApp.ActiveSheet.Range("A" & Schetchik - CurrentItemInArray & ":" & AlphArray(MsgsList.Columns.Count - 1) & Schetchik - 1).value = COUNT
                        CurrentItemInArray = 0
                    Catch ex As Exception
                        MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                        ' On a write failure the loop stops; the rows still in the buffer are
                        ' attempted once more after the loop.
                        Exit For
                    End Try
                    Application.DoEvents()
                End If
                If BreakCreation Then Exit For
            Next
            Dim LastBatchFailed As Boolean = False
            If CurrentItemInArray > 0 Then
                Try
                    Schetchik += CurrentItemInArray
                    ' The range holds only the buffered row count, so Excel takes just the top
                    ' part of the 100-row array, and rows left over from the previous block are
                    ' not written.
                    xlApp.ActiveSheet.Range("A" & Schetchik - CurrentItemInArray & ":" & AlphArray(MsgsList.Columns.Count - 1) & Schetchik - 1).value = COUNT
                    CurrentItemInArray = 0
                Catch ex As Exception
                    LastBatchFailed = True
                    MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                End Try
            End If
            ' Borders cover the header plus all written rows, which is Schetchik - 1 rows in
            ' total.
            CreateExcelBorder(xlApp, Schetchik - 1, MsgsList.Columns.Count, False)
            Try
                xlApp.ActiveSheet.Range("A:A").NumberFormat = "0"
                ' When Excel's International(2) reports 7, column B gets a fixed format string;
                ' otherwise it uses the short date pattern of the thread culture (switched above)
                ' followed by hours and minutes.
                If DateFormNo = 7 Then
                    xlApp.ActiveSheet.Range("B:B").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
                Else
                    Dim sKvitDateToExcel As String = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                    xlApp.ActiveSheet.Range("B:B").NumberFormat = sKvitDateToExcel & " HH:mm"
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try
            ' Excel is made visible only after all rows and formats are in place, and the
            ' reference is then released.
            xlApp.Visible = True
            xlApp = Nothing
            ProgrFrm.Close()
            ProgrFrm.Dispose()
            ProgrFrm = Nothing
            Me.Cursor = Cursors.Default
            ' The success message is skipped when the final block failed, because the user has
            ' already been warned.
            If Not LastBatchFailed Then MsgBox(Strings(106), MsgBoxStyle.Information)
        Catch ex As Exception
            ' On an unexpected error the progress form is closed and the cursor reset before the
            ' error is logged.
            If ProgrFrm IsNot Nothing Then ProgrFrm.Close() : ProgrFrm.Dispose()
            Me.Cursor = Cursors.Default
            ErrorToLog(ex, , , True)
        End Try
        Try
            ' Runs after both the success path and the error path, so the thread culture switched
            ' to Excel's language never outlives the export.
            If Not IsNothing(CultureNow) Then System.Threading.Thread.CurrentThread.CurrentCulture = CultureNow
        Catch ex As Exception
            ErrorToLog(ex)
        End Try

    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
