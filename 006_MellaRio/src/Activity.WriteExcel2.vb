' Exports the rows selected in FastList to a new, hidden Excel workbook through late-bound COM,
' then shows that workbook to the user. The rest of the file holds the activity window's menu and
' toolbar handlers. Several handlers turn the selected rows of ActivityList, FastList or FlowList
' into user indices and pass them to MainFRM. Others fill the date boxes with a preset time range
' and rerun the matching query handler. The tab pages accept dropped strings by forwarding them to
' the toolbar's drop handler.
Imports System.Threading
Imports System.Globalization

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs at least one selected row and the user's OK. WriteExcel2 sets the thread culture to
    ''' Excel's and restores it in the last block, so the date pattern read below matches the Excel
    ''' instance.
    ''' </summary>
    Private Sub WriteExcel2()
        If FastList.SelectedIndices.Count = 0 Then MsgBox(Strings(345), MsgBoxStyle.Information) : Exit Sub
        If MsgBox(String.Format(Strings(346), FastList.SelectedIndices.Count), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub

        Dim xlsApp As Object = Nothing
        ' Copies the selection up front, because DoEvents calls inside the loop let the user
        ' change the list's selection while the export is running.
        Dim indices As Integer() = New Integer(FastList.SelectedIndices.Count - 1) {}
        FastList.SelectedIndices.CopyTo(indices, 0)
        Dim objCultureInfo As System.Globalization.CultureInfo = Nothing
        Dim objCultureInfoOld As System.Globalization.CultureInfo = Nothing
        Dim frm As ProgressForm = Nothing

        Try
            frm = New ProgressForm
            ' BreakCreation is cleared here and checked after each row, so a stop request from an
            ' earlier export does not cut this one short.
            BreakCreation = False
            frm.ShowMe(Strings(347), Me)
            frm.ProgressBar1.Maximum = FastList.SelectedIndices.Count

            Me.Cursor = Cursors.WaitCursor

            Application.DoEvents()

            Try
                ' If Excel cannot be started, the progress form and cursor are reset here. The
                ' method exits before any of the cleanup blocks at the end are reached.
                xlsApp = CreateObject("Excel.Application") 'Создаем экземпляр Excel
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                frm.Close()
                MsgBox(Strings(348), MsgBoxStyle.Information)
                Exit Sub
            End Try

            Try
                ' Index 2 of LanguageID is Excel's user-interface language. If reading it or
                ' building the culture fails, objCultureInfoOld may stay Nothing, and the restore
                ' step at the end is then skipped.
                Dim lngLOC As Integer = xlsApp.LanguageSettings.LanguageID(2)
                objCultureInfoOld = Thread.CurrentThread.CurrentCulture
                objCultureInfo = New CultureInfo(lngLOC)
                Thread.CurrentThread.CurrentCulture = objCultureInfo
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            xlsApp.Visible = False
            xlsApp.DisplayAlerts = False
            xlsApp.workbooks.add()

            Dim Num As Integer = 0 'Счетчик

            Dim int As Integer = xlsApp.Application.International(2)
            ' A1:F1 is made bold because it holds the header row and the caption text written
            ' later to E1.
            xlsApp.ActiveSheet.Range("A1:F1").Font.Bold = True

            ' A 100 by 4 buffer is written to the sheet one block at a time, which avoids a COM
            ' call for every cell. Row 0 starts out as the header.
            Dim arr(99, 3)
            Dim i As Long
            Dim x As Integer = 1

            arr(0, 0) = Strings(367)
            arr(0, 1) = Strings(350)
            arr(0, 2) = Strings(368)
            arr(0, 3) = Strings(369)
            Num += 1

            Dim selectedItem As ListViewItem

            For i = 0 To indices.Length - 1 Step 1
                selectedItem = FastList.Items(indices(i))
                arr(Num, 0) = selectedItem.SubItems(0).Text
                arr(Num, 1) = selectedItem.SubItems(1).Text
                arr(Num, 2) = selectedItem.SubItems(2).Text
                arr(Num, 3) = selectedItem.SubItems(3).Text
                Num += 1

                If BreakCreation Then Exit For

                ' On each 100th buffered row, the block is written and Num is reset. For example,
                ' the header and 99 items fill rows 0 to 99, x goes from 1 to 101, and A1:D100 is
                ' written. The next 100 items reuse rows 0 to 99 and go to A101:D200.
                If Num Mod 100 = 0 Then
                    frm.ProgressBar1.Value = i
                    Try
                        x += Num
                        ' The whole buffer is assigned to a range only Num rows tall. Excel fills
                        ' that range from the array's top-left corner, so stale rows left in the
                        ' buffer from the last block are never written.
                        xlsApp.ActiveSheet.Range("A" & x - Num & ":D" & x - 1).value = arr
                        Num = 0
                    Catch ex As Exception
                        MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                        Exit For
                    End Try
                    Application.DoEvents()
                End If
            Next
            ' Writes the leftover partial block. With 3 rows left and x at 201, x becomes 204 and
            ' A201:D203 takes the buffer's first 3 rows. This also runs after a stop request, so
            ' rows already buffered are kept.
            If Num > 0 Then
                Try
                    x += Num
                    xlsApp.ActiveSheet.Range("A" & x - Num & ":D" & x - 1).value = arr
                    Num = 0
                Catch ex As Exception
                    MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                End Try
            End If

            ' Takes the window caption's text after its first hyphen. A caption with no hyphen
            ' makes index 1 throw, and the outer Catch logs it.
            xlsApp.ActiveSheet.Cells(1, 5) = Strings(370) & " - " & Split(Text, "-")(1)
            ' After the last write, x - 1 is the last filled row. The border covers rows 1 to x -
            ' 1 across 4 columns.
            CreateExcelBorder(xlsApp, x - 1, 4)

            Try
                xlsApp.ActiveSheet.Range("C:C").NumberFormat = "0"
                xlsApp.ActiveSheet.Range("D:D").NumberFormat = "0"
                ' The country setting read earlier chooses a fixed date mask. Otherwise the short
                ' date pattern of the current culture is used, which is Excel's if the switch
                ' above worked, plus hours and minutes.
                If int = 7 Then
                    xlsApp.ActiveSheet.Range("A:A").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
                Else
                    Dim dateMask As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                    xlsApp.ActiveSheet.Range("A:A").NumberFormat = dateMask & " HH:mm"
                End If
            Catch ex As Exception
                ErrorToLog(ex)
            End Try

            frm.Close()
            frm.Dispose()
            frm = Nothing
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            If frm IsNot Nothing Then frm.Close() : frm.Dispose()
            Me.Cursor = Cursors.Default
            ErrorToLog(ex, , , True)
        End Try

        ' Excel is shown even when the export failed partway, so the user can see or close the
        ' instance. AppActivate then brings its window to the front.
        Try
            xlsApp.Visible = True
            Application.DoEvents()
            AppActivate(xlsApp.Caption)
        Catch ex As Exception
        End Try

        Try
            xlsApp.Visible = True
            ' Releases this method's reference to the Excel object. The instance stays open and
            ' visible for the user.
            xlsApp = Nothing
        Catch ex As Exception
        End Try

        Try
            If Not IsNothing(objCultureInfoOld) Then Thread.CurrentThread.CurrentCulture = objCultureInfoOld 'Востанавливаем первоначальные настройки
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        ToolStripButton12_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        On Error Resume Next
        ' The user GUID is read from column 2 of each selected ActivityList row and mapped to a
        ' user index. Rows whose lookup returns -1 are skipped, and On Error Resume Next stops one
        ' bad row from ending the loop.
        Dim items As Integer() = New Integer(ActivityList.SelectedIndices.Count - 1) {}
        ActivityList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usrGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usrGUID = ""
            usrGUID = ActivityList.Items(items(i)).SubItems(2).Text
            u = FindIndexCore.FindUSRindexI(usrGUID)
            If u > -1 Then aList.Add(u)
        Next

        ' The indices are handed to MainFRM's balance dialog in selection order.
        MainFRM.AddCashLocal(aList.ToArray)
    End Sub

    Private Sub ToolStripMenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem11.Click
        On Error Resume Next
        ' Same GUID-to-index mapping as the previous handler, but the result opens MainFRM's user
        ' editor.
        Dim items As Integer() = New Integer(ActivityList.SelectedIndices.Count - 1) {}
        ActivityList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usrGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usrGUID = ""
            usrGUID = ActivityList.Items(items(i)).SubItems(2).Text
            u = FindIndexCore.FindUSRindexI(usrGUID)
            If u > -1 Then aList.Add(u)
        Next

        MainFRM.EditUSR(aList.ToArray, , False)
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        ' Disabling the whole strip when nothing is selected keeps the item handlers from running
        ' with an empty selection.
        ContextMenuStrip1.Enabled = ActivityList.SelectedIndices.Count > 0
        РаспознатьХостToolStripMenuItem1.Enabled = Not MyParams.DNSResolve And Not NowResolving3
    End Sub

    Private Sub ContextMenuStrip2_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
        ' The host-resolving item is enabled only when automatic DNS resolving is off and no
        ' resolve is already in progress.
        ContextMenuStrip2.Enabled = FlowList.SelectedIndices.Count > 0
        РаспознатьХостToolStripMenuItem.Enabled = Not MyParams.DNSResolve And Not NowResolving3
    End Sub

    Private Sub ContextMenuStrip3_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip3.Opening
        ContextMenuStrip3.Enabled = FastList.SelectedIndices.Count > 0
    End Sub

    Private Sub РедактироватьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        On Error Resume Next
        ' FlowList keeps a numeric short user id in the Tag of column 1. It is converted with
        ' CInt, resolved to a user, and then located in UsersArray. Users not found there give -1
        ' and are dropped.
        Dim items As Integer() = New Integer(FlowList.SelectedIndices.Count - 1) {}
        FlowList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usershortGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usershortGUID = ""
            usershortGUID = FlowList.Items(items(i)).SubItems(1).Tag
            u = UsersArray.IndexOf(FindIndexCore.FindUSRindexFromShort2GUID2(CInt(usershortGUID)))
            If u > -1 Then aList.Add(u)
        Next

        MainFRM.EditUSR(aList.ToArray, , False)
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        On Error Resume Next
        ' In FastList the user GUID is in column 1, not column 2 as in ActivityList.
        Dim items As Integer() = New Integer(FastList.SelectedIndices.Count - 1) {}
        FastList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usrGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usrGUID = ""
            usrGUID = FastList.Items(items(i)).SubItems(1).Text
            u = FindIndexCore.FindUSRindexI(usrGUID)
            If u > -1 Then aList.Add(u)
        Next

        MainFRM.EditUSR(aList.ToArray, , False)
    End Sub

    Private Sub БалансToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles БалансToolStripMenuItem1.Click
        On Error Resume Next
        ' Same short-id mapping as the FlowList edit handler, sent instead to the balance dialog.
        Dim items As Integer() = New Integer(FlowList.SelectedIndices.Count - 1) {}
        FlowList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usershortGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usershortGUID = ""
            usershortGUID = FlowList.Items(items(i)).SubItems(1).Tag
            u = UsersArray.IndexOf(FindIndexCore.FindUSRindexFromShort2GUID2(CInt(usershortGUID)))
            If u > -1 Then aList.Add(u)
        Next

        MainFRM.AddCashLocal(aList.ToArray)
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        On Error Resume Next
        ' Same FastList GUID mapping as the edit handler above, sent instead to the balance
        ' dialog.
        Dim items As Integer() = New Integer(FastList.SelectedIndices.Count - 1) {}
        FastList.SelectedIndices.CopyTo(items, 0)
        Dim u As Integer
        Dim usrGUID As String
        Dim aList As New List(Of Integer)
        For i = 0 To items.Length - 1
            usrGUID = ""
            usrGUID = FastList.Items(items(i)).SubItems(1).Text
            u = FindIndexCore.FindUSRindexI(usrGUID)
            If u > -1 Then aList.Add(u)
        Next

        MainFRM.AddCashLocal(aList.ToArray)
    End Sub

    Private Sub TabPage5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage5.Click
    End Sub

    Private Sub TabPage5_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TabPage5.DragDrop
        ' A drop on this tab page is handled exactly like a drop on ToolStrip3.
        ToolStrip3_DragDrop(sender, e)
    End Sub

    Private Sub TabPage5_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TabPage5.DragEnter
        ' Only string data is accepted, as a copy. Anything else shows the no-drop cursor, so
        ' DragDrop never fires for it.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub TabPage6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage6.Click
    End Sub

    Private Sub TabPage6_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TabPage6.DragDrop
        ' Drops on this tab page are forwarded to the same ToolStrip3 handler.
        ToolStrip3_DragDrop(sender, e)
    End Sub

    Private Sub TabPage6_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TabPage6.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub SelectTimeInterval_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        ' Covers the current clock hour. At 14:35 the range is 14:00 to 15:00. At 23:xx, Hour + 1
        ' is 24, so the end rolls over to midnight of the next day.
        Dim int As Date = Now
        Dim dt As Date = Today
        DataText1.Text = dt.AddHours(int.Hour)
        DataText2.Text = dt.AddHours(int.Hour + 1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        ' Dates are put into the text boxes as text in the current culture, and
        ' ToolStripButton3_Click then runs the query with those bounds.
        DataText1.Text = Today
        DataText2.Text = Today.AddDays(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' Subtracting Day - 1 gives the 1st of this month, so on day 17 it goes back 16 days. The
        ' end is the 1st of the next month.
        DataText1.Text = Today.AddDays(-Today.Day + 1)
        DataText2.Text = Today.AddDays(-Today.Day + 1).AddMonths(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаГодToolStripMenuItem.Click
        DataText1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1)
        ' Adding DaysInMonth - Day + 1 days gives the 1st of next month. Adding 12 - Month months
        ' then gives January 1 of next year. For example, on day 17 of month 3 (31 days), 15 days
        ' gives month 4, day 1, and 9 more months gives next January 1.
        DataText2.Text = Today.AddDays(Date.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' The start is January 1 of the current year moved back to the fixed year in the code. The
        ' end is one year past the end used for the yearly range.
        DataText1.Text = Today.AddMonths(-Today.Month + 1).AddDays(-Today.Day + 1).AddYears(2010 - Today.Year)
        DataText2.Text = (Today.AddDays(Date.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)).AddYears(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub SelectTimeInterval2_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectTimeInterval2.ButtonClick
        SelectTimeInterval2.ShowDropDown()
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem2.Click
        ' Same whole-day range as the first interval menu, but applied to the second pair of date
        ' boxes and rerun through ToolStripButton11_Click.
        MyDate1.Text = Today
        MyDate2.Text = Today.AddDays(1)
        ToolStripButton11_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem2.Click
        ' The month range is computed as in the first menu: from the 1st of this month to the 1st
        ' of the next.
        MyDate1.Text = Today.AddDays(-Today.Day + 1)
        MyDate2.Text = Today.AddDays(-Today.Day + 1).AddMonths(1)
        ToolStripButton11_Click(Me, Nothing)
    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
