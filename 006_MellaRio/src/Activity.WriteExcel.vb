' Handles the activity window's flow list and exports its selected rows to Excel. The list runs in
' virtual mode: rows are built on demand from FlowIndixes through GetFlowItem, so every read of
' FlowList.Items, including those made during export, goes through that lookup. Key handlers track
' the Ctrl key in CtrlDown for Ctrl+A and keep MainFRM.ArrowPressed raised while an arrow key is
' held, and Enter or double-click opens the selected address through the shell. Two buttons fill
' the date range boxes from a calendar dialog. ToExcel_Click runs WriteExcel, which drives Excel
' through late binding, and then forces garbage collection.
Imports System.Globalization

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class Activity
    Inherits System.Windows.Forms.Form

    Private Sub FlowList_ColumnReordered(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnReorderedEventArgs) Handles FlowList.ColumnReordered
    End Sub

    ''' <summary>
    ''' Column 6 wins when it holds more than two characters and is opened as an http address.
    ''' Otherwise the port inside the column 3 text picks the scheme: ":80" gives http, ":443"
    ''' https, ":21" ftp. These are substring tests, so "host:8080" also matches ":80". On Error
    ''' Resume Next hides failures of Process.Start.
    ''' </summary>
    Private Sub FlowList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlowList.DoubleClick
        If FlowList.SelectedIndices.Count = 0 Then Exit Sub
        On Error Resume Next

        Dim Port As String
        Dim IP As String
        IP = FlowList.Items(FlowList.SelectedIndices(0)).SubItems(3).Text
        Port = FlowList.Items(FlowList.SelectedIndices(0)).SubItems(6).Text

        If Port.Length > 2 Then
            Process.Start("http://" & Port)
            Exit Sub
        Else
            If IP.Contains(":80") Or IP.Contains(":443") Then
                If IP.Contains(":80") Then
                    Process.Start("http://" & IP)
                Else
                    Process.Start("https://" & IP)
                End If
            Else
                If IP.Contains(":21") Then
                    Process.Start("ftp://" & IP)
                Else

                    MsgBox(Strings(344), vbInformation)
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops on the list are handled exactly like drops on the toolbar.
    ''' </summary>
    Private Sub FlowList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FlowList.DragDrop
        ToolStrip3_DragDrop(sender, e)
    End Sub

    Private Sub FlowList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FlowList.DragEnter
        ' Only string data is accepted, and only as a copy, so other drag types show the no-drop
        ' cursor.
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub FlowList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlowList.KeyDown
        ' CtrlDown lives on the form and is cleared in KeyUp, which is how KeyUp recognises
        ' Ctrl+A.
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True

        If e.KeyCode = Keys.Enter Then FlowList_DoubleClick(Me, Nothing)

        If e.KeyCode = Keys.F5 Then ToolStripButton3_Click(Me, Nothing)

        ' ArrowPressed stays True from the arrow's KeyDown until its KeyUp, so MainFRM can see
        ' that a key is being held.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or _
           e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then MainFRM.ArrowPressed = True
    End Sub

    Private Sub FlowList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FlowList.KeyUp
        On Error Resume Next
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False

        If e.KeyCode = Keys.A And CtrlDown = True Then
            Dim lvi As New LVITEM()
            lvi.stateMask = LVIS_SELECTED
            lvi.state = LVIS_SELECTED
            ' Item index -1 tells LVM_SETITEMSTATE to apply the state to every item, so all
            ' virtual rows are selected without looping through them.
            SendMessageLVI(FlowList.Handle, LVM_SETITEMSTATE, -1, lvi)
        End If
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or _
           e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then MainFRM.ArrowPressed = False
    End Sub

    Private Sub FlowList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FlowList.MouseMove
        ' Any mouse movement over the list hides the four clear-filter buttons.
        ClearFilter1.Visible = False
        ClearFilter2.Visible = False
        ClearFilter3.Visible = False
        ClearFilter4.Visible = False
    End Sub

    Private Sub FlowList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles FlowList.RetrieveVirtualItem
        ' The display position maps through FlowIndixes to the stored flow, so sorting or
        ' filtering only has to rebuild that index array.
        e.Item = GetFlowItem(FlowIndixes(e.ItemIndex))
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next
        Dim CalendarFRM As New CelendarFRM()
        CalendarFRM.ShowTime = True

        If IsDate(DataText1.Text) Then
            CalendarFRM.MonthCalendar1.SetDate(DataText1.Text)
            Dim HH As String = CDate(DataText1.Text).Hour
            Dim MM As String = CDate(DataText1.Text).Minute
            ' Integer division rounds the minute down to a multiple of five, and the two parts are
            ' padded to two digits, e.g. 9:37 gives "09" and "35".
            MM = (CInt(MM) \ 5) * 5
            If HH.Length = 1 Then HH = "0" & HH
            If MM.Length = 1 Then MM = "0" & MM

            CalendarFRM.HH.Text = HH
            CalendarFRM.MM.Text = MM
        Else
            CalendarFRM.MonthCalendar1.SetDate(Today)
        End If

        If CalendarFRM.ShowDialog = Windows.Forms.DialogResult.OK Then
            DataText1.Text = CalendarFRM.MonthCalendar1.SelectionRange.Start & " " & CalendarFRM.HH.Text & ":" & CalendarFRM.MM.Text

            ' Picking a start date also sets the end box to the following day, but only if the end
            ' box is empty.
            If DataText2.Text.Length = 0 Then DataText2.Text = CalendarFRM.MonthCalendar1.SelectionRange.Start.AddDays(1)
        End If
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Dim CalendarFRM As New CelendarFRM()
        CalendarFRM.ShowTime = True

        If IsDate(DataText2.Text) Then
            CalendarFRM.MonthCalendar1.SetDate(DataText2.Text)
            Dim HH As String = CDate(DataText2.Text).Hour
            Dim MM As String = CDate(DataText2.Text).Minute
            MM = (CInt(MM) \ 5) * 5
            If HH.Length = 1 Then HH = "0" & HH
            If MM.Length = 1 Then MM = "0" & MM
            CalendarFRM.HH.Text = HH
            CalendarFRM.MM.Text = MM
        Else
            CalendarFRM.MonthCalendar1.SetDate(Today)
        End If

        If CalendarFRM.ShowDialog = Windows.Forms.DialogResult.OK Then
            DataText2.Text = CalendarFRM.MonthCalendar1.SelectionRange.Start & " " & CalendarFRM.HH.Text & ":" & CalendarFRM.MM.Text
        End If
    End Sub

    Private Sub ToExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToExcel.Click
        WriteExcel()
        CleanExcelUp()
    End Sub

    ''' <summary>
    ''' Runs one collection, waits for finalizers, then collects again, so objects freed during
    ''' finalization, including Excel wrappers dropped by WriteExcel, are reclaimed as well.
    ''' </summary>
    Private Sub CleanExcelUp()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Asks for confirmation with the selection count, then disables the list and sets Processing2
    ''' until the end. The selected indices are copied into SelArr first, so they stay fixed while
    ''' DoEvents runs.
    ''' </summary>
    Private Sub WriteExcel()
        If FlowList.SelectedIndices.Count = 0 Then
            MsgBox(Strings(345), MsgBoxStyle.Information)
            Exit Sub
        Else
            Select Case MsgBox(String.Format(Strings(346), FlowList.SelectedIndices.Count), MsgBoxStyle.OkCancel)
                Case MsgBoxResult.Ok
                Case Else
                    Exit Sub
            End Select
        End If

        FlowList.Enabled = False
        Processing2 = True

        Dim AppID As Object = Nothing
        Dim SelArr(FlowList.SelectedIndices.Count - 1) As Integer
        FlowList.SelectedIndices.CopyTo(SelArr, 0)
        Dim OldCultureInfo As Globalization.CultureInfo
        Dim FirstDigit As Integer = 1
        Dim ProgressFRM1 As ProgressForm = New ProgressForm
        Dim PrCuCur As Globalization.CultureInfo = Nothing
        Try
            BreakCreation = False
            ProgressFRM1.ShowMe(Strings(347), Me)
            ProgressFRM1.ProgressBar1.Maximum = FlowList.SelectedIndices.Count

            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Try
                ' This fails when Excel is not installed. The progress form, the list and the
                ' processing flag are restored before returning.
                AppID = CreateObject("Excel.Application")
            Catch ex As Exception
                Cursor = Cursors.Default
                Try
                    ProgressFRM1.Close() : ProgressFRM1.Dispose() : ProgressFRM1 = Nothing
                Catch
                End Try
                FlowList.Enabled = True
                Processing2 = False

                Cursor = Cursors.Default
                MsgBox(Strings(348), MsgBoxStyle.Information)
                Exit Sub
            End Try

            ' Switches the thread culture to the language ID reported by Excel, so that the date
            ' mask read later from CurrentCulture matches Excel. The previous culture is kept in
            ' PrCuCur and restored near the end.
            Try
                Dim LanguageID As Integer
                With AppID.LanguageSettings
                    LanguageID = CInt(.LanguageID(2))
                    PrCuCur = System.Threading.Thread.CurrentThread.CurrentCulture
                    OldCultureInfo = New System.Globalization.CultureInfo(LanguageID)
                    System.Threading.Thread.CurrentThread.CurrentCulture = OldCultureInfo
                End With
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            Dim j, x, y As Integer
            With AppID
                .Visible = False
                .DisplayAlerts = False
                .workbooks.add()
            End With

            x = 0
            y = SelArr.Length - 1

            j = AppID.Application.International(2)
            Try
                ' Marks columns A to Z as text before any values are written, so cell values are
                ' stored as they appear in the list. Columns A, E and F are given number formats
                ' after filling.
                AppID.ActiveSheet.Range("A:Z").NumberFormat = CStr("@")
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            ' A buffer of 100 rows by 7 columns. Row 0 starts as the header, so the first block
            ' holds the header plus 99 data rows, and later blocks hold 100 data rows each.
            Dim ArrValues(,) As Object = New Object(99, 6) {}
            ArrValues(0, 0) = Strings(349)
            ArrValues(0, 1) = Strings(350)
            ArrValues(0, 2) = Strings(1002)
            ArrValues(0, 3) = Strings(351)
            ArrValues(0, 4) = Strings(352)
            ArrValues(0, 5) = Strings(353)
            ArrValues(0, 6) = Strings(354)


            AppID.ActiveSheet.Range("A1:H1").Font.Bold = True

            x += 1
            Dim i As Integer = 0
            Dim lngRowCount As Long
            For lngRowCount = 0 To SelArr.Length - 1
                Dim el As ListViewItem = FlowList.Items(SelArr(lngRowCount))

                ArrValues(x, 0) = el.Text
                ArrValues(x, 1) = el.SubItems(1).Text
                ArrValues(x, 2) = el.SubItems(2).Text
                ArrValues(x, 3) = el.SubItems(3).Text
                ArrValues(x, 4) = el.SubItems(4).Text
                ArrValues(x, 5) = el.SubItems(5).Text
                ArrValues(x, 6) = el.SubItems(6).Text

                x += 1
                If BreakCreation = True Then Exit For
                ' When the buffer is full it is written to the next block of rows. With 250 rows
                ' selected this writes A1:G100 and A101:G200, and the remaining 51 rows go to
                ' A201:G251 after the loop.
                If x Mod 100 = 0 Then
                    ProgressFRM1.ProgressBar1.Value = CInt(lngRowCount)
                    Try
                        FirstDigit += x
                        AppID.ActiveSheet.Range("A" & CStr(FirstDigit - x) & ":G" & CStr(FirstDigit - 1)).value = ArrValues
                        x = 0
                    Catch ex As Exception
                        Try
                            ProgressFRM1.Close() : ProgressFRM1.Dispose() : ProgressFRM1 = Nothing
                        Catch
                        End Try
                        MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                        ' FirstDigit was advanced before the failed write, so subtracting 100 puts
                        ' it back after the last block that was written before the jump to
                        ' formatting.
                        FirstDigit -= 100
                        GoTo SheetFilled
                    End Try

                    Application.DoEvents()
                End If
            Next

            ' The target range is exactly x rows tall, so rows of the buffer left over from the
            ' previous block fall outside it. When BreakCreation stops the loop early, this also
            ' writes the rows already buffered.
            If x > 0 Then
                Try
                    FirstDigit += x
                    AppID.ActiveSheet.Range("A" & CStr(FirstDigit - x) & ":G" & CStr(FirstDigit - 1)).value = ArrValues
                    x = 0
                Catch ex As Exception
                    MsgBox(Strings(355), MsgBoxStyle.Exclamation)
                End Try
            End If

SheetFilled:
            ' The window caption goes to H1, inside the bolded header range A1:H1. FirstDigit - 1
            ' is the last filled row, which sets the extent of the border.
            AppID.ActiveSheet.Cells(1, 8) = Text
            CreateExcelBorder(AppID, FirstDigit - 1, 7, False)

            AppID.ActiveSheet.Columns(7).ColumnWidth = 50
            Try
                AppID.ActiveSheet.Range("E:F").NumberFormat = CStr("0")
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            Try
                Dim DateMask As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                Try
                    ' When International(2) returns 7, column A gets a fixed Cyrillic mask. Any
                    ' other value uses the current culture's short date pattern plus hours and
                    ' minutes.
                    If j = 7 Then
                        AppID.ActiveSheet.Range("A:A").NumberFormat = "ДД.ММ.ГГГГГ ч:мм"
                    Else
                        AppID.ActiveSheet.Range("A:A").NumberFormat = DateMask & " HH:mm"
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try
            Catch
            End Try

            Try
                ProgressFRM1.Close() : ProgressFRM1.Dispose() : ProgressFRM1 = Nothing
            Catch
            End Try
            Cursor = Cursors.Default
        Catch ex As Exception
            Cursor = Cursors.Default

            Try
                ProgressFRM1.Close() : ProgressFRM1.Dispose() : ProgressFRM1 = Nothing
            Catch
            End Try

            ErrorToLog(ex, "", False, True)
        End Try

        Try
            AppID.Visible = True
            AppID = Nothing
        Catch ex As Exception
        End Try

        Try
            AppID.Visible = True
            AppActivate(AppID.Caption)
        Catch ex As Exception
        End Try

        Try
            ' PrCuCur is only set once Excel's language settings have been read, so the culture is
            ' restored only if it may have been changed.
            If IsNothing(PrCuCur) = False Then
                System.Threading.Thread.CurrentThread.CurrentCulture = PrCuCur
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

        Cursor = Cursors.Default
        ' Re-enables the list and clears Processing2 on every path that reaches this point,
        ' including after a logged error.
        FlowList.Enabled = True
        Processing2 = False
    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
