' Drives the billing form's search, column setup and two context-menu actions. A timer starts a
' search once more than a second has passed since FilterTime. MakeSearch scans the rows from a
' start position and saves the next start in CurFindedPos; if nothing matches, it tries again with
' Cyrillic input retyped as Latin. ProcessColumns reads the saved column string once, and
' InitializeColumns then adds, removes and relabels ListView columns to match the ShowColumn flags
' in MyParams.MoneyColumns. The column menu toggles a flag and calls both methods, and the export
' and receipt items act on the selected rows.
Imports Microsoft.VisualBasic.DateAndTime
Imports ZentaLia.Core

Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Delays the search until typing stops. For example, with FilterTime at 10:00:00.000 and a
    ''' tick at 10:00:01.200, the difference is 1200 ms, so the search runs. Setting FilterTime to
    ''' Date.MaxValue makes the difference negative, so later ticks do nothing until FilterTime is
    ''' set again.
    ''' </summary>
    Private Sub FilterTimer_Tick(sender As Object, e As EventArgs) Handles FilterTimer.Tick
        On Error Resume Next
        Dim TimeInt As TimeSpan
        TimeInt = Now - FilterTime
        If TimeInt.TotalMilliseconds > 1000 Then
            FilterTime = Date.MaxValue
            MakeSearch()
            ' Focus goes back to the search box only when this form is the foreground window, so a
            ' search never pulls focus from another window.
            If GetForegroundWindow() = Me.Handle Then Me.SearchBOX.Focus()
        End If
    End Sub
    ''' <summary>
    ''' StartPos lets a repeated search continue after the previous hit. CurFindedPos becomes the
    ''' row after the hit, or 0 when nothing matches.
    ''' </summary>
    Sub MakeSearch(Optional StartPos As Integer = 0)
        On Error Resume Next
        Dim TMP As Boolean
        Dim TryCount As Integer = 0
        Dim st As String
        Dim st2 As String
        Dim Stopped As Boolean = False
        ' A start position outside the list is reset to 0, so the search begins again from the
        ' top.
        If StartPos >= MoneyBillingItems.Count Then StartPos = 0
        If StartPos < 0 Then StartPos = 0
        st = Me.SearchBOX.Text.ToUpper
        ' Err.Description is cleared so that only the two Like tests below can make it non-empty.
        ' Under Resume Next, a typed text that is not a valid Like pattern, such as "[AB", leaves
        ' an error text here instead of stopping the method.
        Err.Description = ""
        Dim LikeTest As Boolean = "a" Like ("*" & st & "*")
        Dim ch, i, j, cnt, lvcnt2 As Integer
        Dim trans(32) As String
        trans(0) = "QЙ"
        trans(1) = "WЦ"
        trans(2) = "EУ"
        trans(3) = "RК"
        trans(4) = "TЕ"
        trans(5) = "YН"
        trans(6) = "UГ"
        trans(7) = "IШ"
        trans(8) = "OЩ"
        trans(9) = "PЗ"
        trans(10) = "[Х"
        trans(11) = "]Ъ"
        trans(12) = "AФ"
        trans(13) = "SЫ"
        trans(14) = "DВ"
        trans(15) = "FА"
        trans(16) = "GП"
        trans(17) = "HР"
        trans(18) = "JО"
        trans(19) = "KЛ"
        trans(20) = "LД"
        trans(21) = ";Ж"
        trans(22) = "'Э"
        trans(23) = "ZЯ"
        trans(24) = "XЧ"
        trans(25) = "CС"
        trans(26) = "VМ"
        trans(27) = "BИ"
        trans(28) = "NТ"
        trans(29) = "MЬ"
        trans(30) = ",Б"
        trans(31) = ".Ю"
        trans(32) = "/."
        st2 = st.ToUpper
        ' Each trans entry pairs a Latin key with the Cyrillic letter on the same key. Replacing
        ' index 1 with index 0 retypes Cyrillic input as if the layout had been Latin. Entries
        ' apply from the last, so "/." runs before ".Ю" and a typed "Ю" ends as ".".
        For ch = trans.Length - 1 To 0 Step -1
            st2 = st2.Replace(trans(ch)(1), trans(ch)(0))
        Next
        ' TMP is read only after both tests run, so an invalid pattern in either the typed text or
        ' its retyped form sends every pass to the plain substring branch.
        LikeTest = "a" Like ("*" & st2 & "*")
        TMP = (Err.Description.Length > 0)
        ' The first pass uses the typed text. While nothing is found and st2 is not empty, the
        ' loop runs again with st2. TryCount allows at most three passes, and the second and third
        ' both use st2.
        Do
            If Not TMP Then
                st = "*" & st & "*"
                ' i is a position in BillingList, and MoneyBillingIndixies(i) maps it to the item
                ' whose subitems are tested. A match in any subitem selects that row.
                For i = StartPos To MoneyBillingItems.Count - 1
                    For j = 0 To MoneyBillingItems.Item(MoneyBillingIndixies(i)).SubItems.Count - 1
                        If MoneyBillingItems.Item(MoneyBillingIndixies(i)).SubItems.Item(j).Text.ToUpper Like st Then
                            Me.BillingList.EnsureVisible(i)
                            Me.BillingList.SelectedIndices.Clear()
                            BillingList.Items.Item(i).Selected = True
                            ' For example, a hit on row 4 stores 5, so the next search with this
                            ' value starts after the hit.
                            CurFindedPos = i + 1
                            Stopped = True
                            ' The jump leaves both loops with Stopped set, so no retry pass
                            ' follows a hit.
                            GoTo gotolable
                        End If
                    Next
                Next
                CurFindedPos = 0
            Else
                ' This branch runs when the Like pattern was invalid. It uses Contains, so
                ' characters such as "[" or "*" are matched literally.
                For cnt = StartPos To MoneyBillingItems.Count - 1
                    For lvcnt2 = 0 To MoneyBillingItems.Item(MoneyBillingIndixies(cnt)).SubItems.Count - 1
                        If MoneyBillingItems.Item(cnt).SubItems.Item(lvcnt2).Text.ToUpper.Contains(st) Then
                            Me.BillingList.EnsureVisible(cnt)
                            Me.BillingList.SelectedIndices.Clear()
                            BillingList.Items.Item(cnt).Selected = True
                            CurFindedPos = cnt + 1
                            Stopped = True
                            GoTo gotolable
                        End If
                    Next
                Next
                CurFindedPos = 0
            End If
gotolable:
            ' After a hit, or when st2 is empty, the loop ends. Otherwise st is replaced, which
            ' also drops the "*" wrapping added on the Like path.
            If ((TryCount < 2) And (st2.Length > 0) And (Stopped = False)) Then
                st = st2
                TryCount += 1
            Else
                Exit Do
            End If
        Loop
    End Sub
    Private Sub ClearFilter2_Click(sender As System.Object, e As System.EventArgs) Handles ClearFilter2.Click
        Me.SearchBOX.Text = ""
    End Sub
    Private Sub MyProgress_TextChanged(sender As Object, e As EventArgs) Handles MyProgress.TextChanged
    End Sub
    Private Sub MyProgress_VisibleChanged(sender As Object, e As EventArgs) Handles MyProgress.VisibleChanged
    End Sub
    ''' <summary>
    ''' The cursor position is read before the menu is rebuilt, so the menu opens where the button
    ''' was clicked, even after DoEvents.
    ''' </summary>
    Private Sub SelectColumnBTN_Click(sender As System.Object, e As System.EventArgs) Handles SelectColumnBTN.Click
        Dim X As Integer, Y As Integer
        X = System.Windows.Forms.Cursor.Position.X
        Y = System.Windows.Forms.Cursor.Position.Y
        FillColumns()
        Application.DoEvents()
        ColumnsMenu.Show(New Point(X, Y))
    End Sub
    ''' <summary>
    ''' Rebuilds the menu on each open. The first item is a disabled caption and the second a
    ''' separator, and then comes one checked item per column. Each item's Tag holds the ColumnID
    ''' that MenuColumnClick looks up.
    ''' </summary>
    Sub FillColumns()
        On Error Resume Next
        ColumnsMenu.Items.Clear()
        ColumnsMenu.Items.Add(Strings(674) & ":")
        ColumnsMenu.Items.Add("-")
        ColumnsMenu.Items.Item(0).Enabled = False
        Dim I As Integer = 0
        Dim col As ColumnInfo
        Dim MenuItem As ToolStripMenuItem
        For Each col In MyParams.MoneyColumns
            MenuItem = New ToolStripMenuItem(col.Text)
            MenuItem.Checked = col.ShowColumn
            MenuItem.Tag = CObj(col.ColumnID)
            AddHandler MenuItem.Click, AddressOf MenuColumnClick
            ColumnsMenu.Items.Add(MenuItem)
            I += 1
        Next
    End Sub
    Sub MenuColumnClick(sender As Object, e As EventArgs)
        On Error Resume Next
        ' The Tag is converted back to a Byte ID. A result of -1 means the column is no longer in
        ' MoneyColumns, and then nothing changes.
        Dim colid As Integer = Core.FindColIndex(MyParams.MoneyColumns, CByte(sender.tag))
        If colid > -1 Then
            MyParams.MoneyColumns.Item(colid).ShowColumn = Not (MyParams.MoneyColumns.Item(colid).ShowColumn)
            MyParams.MoneyColumns.Item(colid).ShownFromBILL = False
            ' A column being shown gets the position of the second-to-last column. For example,
            ' with 6 columns present it gets 4, which InitializeColumns accepts because 4 is below
            ' the count after the column is added.
            If MyParams.MoneyColumns.Item(colid).ShowColumn Then MyParams.MoneyColumns.Item(colid).DisplayIndex = BillingList.Columns.Count - 2
            sender.checked = MyParams.MoneyColumns.Item(colid).ShowColumn
            ' ProcessColumns calls InitializeColumns itself once the saved settings are applied,
            ' so the second call only finds the column set already in place and resets the
            ' currency headers.
            ProcessColumns()
            InitializeColumns()
            ' Columns are added with ColumnName as their key, which is why the lookup by name
            ' finds the new column.
            BillingList.Columns(MyParams.MoneyColumns.Item(colid).ColumnName).DisplayIndex = MyParams.MoneyColumns.Item(colid).DisplayIndex
            Me.MoneyBilling_Resize(Me, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' On the first call it parses MoneyColumnsParams as "||"-separated triples of ID, width and
    ''' display index. For example, "3||120||0||7||80||1" splits into 6 parts, ci takes 0 and 3, and
    ''' columns 3 and 7 are shown at widths 120 and 80 in positions 0 and 1.
    ''' </summary>
    Friend Sub ProcessColumns()
        On Error Resume Next
        BillingList.BeginUpdate()
        If Me.InitializedColumns = False Then
            Dim i As Integer
            Dim Params() As String = Split(MyParams.MoneyColumnsParams, "||")
            Dim icol, ci As Integer, NewCols As Integer, ShownCol As Integer
            ' When there are more than three parts, every column but item 0 is hidden first, so
            ' only the saved columns reappear. A single triple leaves the existing flags as they
            ' are.
            If Params.Length > 3 Then
                For i = 1 To MyParams.MoneyColumns.Count - 1
                    MyParams.MoneyColumns.Item(i).ShowColumn = False
                Next
            End If
            For ci = 0 To Params.Length - 2 Step 3
                ShownCol = FindColIndex(MyParams.MoneyColumns, CByte(Params(ci)))
                If ShownCol > -1 Then
                    MyParams.MoneyColumns.Item(ShownCol).ShowColumn = True
                    'param w
                    MyParams.MoneyColumns.Item(ShownCol).Width = CInt(Params(ci + 1))
                    'param di
                    MyParams.MoneyColumns.Item(ShownCol).DisplayIndex = CInt(Params(ci + 2))
                End If
            Next
            ' The flag is set before InitializeColumns because that method does nothing while the
            ' flag is false.
            Me.InitializedColumns = True
            Me.InitializeColumns()
            ' The widths and positions are applied a second time, to the ListView columns that now
            ' exist. FindColIndex2 finds each column by its ID.
            For ci = 0 To Params.Length - 2 Step 3
                icol = FindColIndex(MyParams.MoneyColumns, CByte(Params(ci)))
                NewCols = -1
                If icol > -1 Then NewCols = FindColIndex2(BillingList, CByte(Params(ci)))
                If NewCols > -1 Then
                    'param w
                    BillingList.Columns(NewCols).Width = CInt(Params(ci + 1))
                    'param di
                    BillingList.Columns(NewCols).DisplayIndex = CInt(Params(ci + 2))
                End If
            Next
        Else
            Me.InitializeColumns()
        End If
        BillingList.EndUpdate()
    End Sub
    ''' <summary>
    ''' Works in three passes over the list: it adds each shown column that is missing, removes
    ''' tagged columns that are now hidden, and then adds the currency name to the money column
    ''' headers.
    ''' </summary>
    Friend Sub InitializeColumns()
        On Error Resume Next
        If Me.InitializedColumns Then
            BillingList.BeginUpdate()
            Dim i, ExCol, di As Integer
            Dim ch As ColumnHeader
            For i = 0 To MyParams.MoneyColumns.Count - 1
                If MyParams.MoneyColumns.Item(i).ShowColumn Then
                    ExCol = Core.FindColIndex2(Me.BillingList, MyParams.MoneyColumns.Item(i).ColumnID)
                    If (ExCol < 0) Then
                        ch = BillingList.Columns.Add(MyParams.MoneyColumns.Item(i).ColumnName, MyParams.MoneyColumns.Item(i).Text)
                        ch.Tag = CObj(MyParams.MoneyColumns.Item(i).ColumnID)
                        ' A saved position is used only if it is within the current column count,
                        ' and the position actually applied is stored back. Otherwise the new
                        ' column goes last.
                        If MyParams.MoneyColumns.Item(i).DisplayIndex < BillingList.Columns.Count Then
                            ch.DisplayIndex = MyParams.MoneyColumns.Item(i).DisplayIndex
                            MyParams.MoneyColumns.Item(i).DisplayIndex = ch.DisplayIndex
                        Else
                            ch.DisplayIndex = BillingList.Columns.Count - 1
                        End If
                    End If
                End If
            Next
            ' The loop runs backward so that RemoveAt does not shift columns that are still to be
            ' checked. Untagged columns are never removed.
            For i = BillingList.Columns.Count - 1 To 0 Step -1
                If Not (IsNothing(BillingList.Columns(i).Tag)) Then
                    di = Core.FindColIndex(MyParams.MoneyColumns, CByte(BillingList.Columns(i).Tag))
                    If di > -1 Then
                        If MyParams.MoneyColumns.Item(di).ShowColumn = False Then
                            BillingList.Columns.RemoveAt(i)
                        End If
                    End If
                End If
            Next
            For i = 0 To BillingList.Columns.Count - 1
                If Not (IsNothing(BillingList.Columns(i).Tag)) Then
                    ' Tags hold Byte IDs, so each TabColumns value is converted to Byte before the
                    ' comparison.
                    Select Case BillingList.Columns(i).Tag
                        'sum
                        Case Is = CByte(TabColumns.ColSum)
                            BillingList.Columns(i).Text = Core.Strings(610) & ", " & MyParams.CurrencyName
                            'balans
                        Case Is = CByte(TabColumns.ColBALANS)
                            BillingList.Columns(i).Text = Core.Strings(804) & ", " & MyParams.CurrencyName
                            'cs
                        Case Is = CByte(TabColumns.ColCheckSumm)
                            BillingList.Columns(i).Text = Core.Strings(1005) & ", " & MyParams.CurrencyName
                    End Select
                End If
            Next
            BillingList.EndUpdate()
        End If
    End Sub
    ''' <summary>
    ''' Writes one line per selected row: the login of the User stored in SubItems(5).Tag, then
    ''' subitems 2 and 4, separated by tabs.
    ''' </summary>
    Private Sub ToolStripMenuItem10_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem10.Click
        If BillingList.SelectedIndices.Count = 0 Then
            MsgBox(Core.Strings(184), MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim MProgress As ProgressForm = New ProgressForm()
        Dim tmpMSGBOX As Boolean = False

        Try

            Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog()
            SaveFileDialog1.Filter = Core.Strings(185)

            If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The saved message is shown only after the dialog is confirmed and no exception
                ' occurs. A stop through BreakCreation still shows it.
                tmpMSGBOX = True
                BreakCreation = False
                MProgress.ShowMe(Core.Strings(186), Me)

                MProgress.ProgressBar1.Maximum = CInt(BillingList.SelectedIndices.Count)

                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Application.DoEvents()

                ' File number 1 is opened for output, which replaces any existing file. All lines
                ' are collected first and written with a single PrintLine.
                FileSystem.FileOpen(1, SaveFileDialog1.FileName, OpenMode.Output)

                Dim sss As New System.Text.StringBuilder
                Dim AC As Integer()
                ReDim AC(0 To BillingList.SelectedIndices.Count - 1)
                Dim IT As ListViewItem
                ' Copying the indices first fixes the set of exported rows, even though DoEvents
                ' lets the selection change during the loop.
                BillingList.SelectedIndices.CopyTo(AC, 0)
                Dim i As Integer
                For i = 0 To AC.Length - 1
                    ' BreakCreation is checked on each row. Lines gathered before the stop are
                    ' still written.
                    If BreakCreation Then Exit For
                    IT = BillingList.Items(AC(i))
                    sss.AppendLine(CType(IT.SubItems.Item(5).Tag, User).Autorize.Login & Chr(9) & IT.SubItems.Item(2).Text & Chr(9) & IT.SubItems.Item(4).Text)
                    MProgress.ProgressBar1.Value = i
                    Application.DoEvents()
                Next
                FileSystem.PrintLine(1, sss.ToString)
                FileSystem.FileClose(1)
            End If
        Catch ex As Exception
            ' The error is shown here, so no saved message follows.
            tmpMSGBOX = False
            Core.ErrorToLog(ex, "", False, True)
        End Try
        ' The progress form is closed in its own Try so that a failure there cannot skip the
        ' message or the cursor reset.
        Try
            MProgress.Close()
        Catch ex As Exception

        End Try
        If tmpMSGBOX Then
            MsgBox(Core.Strings(187), MsgBoxStyle.Information)
        End If

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub GroupBox1_Enter(sender As System.Object, e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    ''' <summary>
    ''' Prints a receipt only when exactly one row is selected. With several rows it shows a
    ''' message, and with none, or a row without a User tag, it does nothing.
    ''' </summary>
    Private Sub РаспечататьКвитанциюToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РаспечататьКвитанциюToolStripMenuItem.Click
        Try
            If BillingList.SelectedIndices.Count > 1 Then
                MsgBox(Core.Strings(1250), MsgBoxStyle.Information)
            Else
                If BillingList.SelectedIndices.Count > 0 Then
                    Dim ListIndixies() As Integer
                    ReDim ListIndixies(0 To BillingList.SelectedIndices.Count - 1)
                    BillingList.SelectedIndices.CopyTo(ListIndixies, 0)
                    Dim MI As ListViewItem = BillingList.Items.Item(ListIndixies(0))
                    Dim client As User = CType(MI.SubItems(5).Tag, User)
                    If IsNothing(client) Then Exit Sub
                    Dim Comment As String = Core.Strings(1111) & " - " & client.Autorize.Client
                    ' The amount in subitem 2 has BadDecimalSeparator replaced by
                    ' GoodDecimalSeparator before CSng parses it.
                    PrintReceipt(CSng(MI.SubItems(2).Text.Replace(Core.BadDecimalSeparator, Core.GoodDecimalSeparator)), MI.SubItems(5).Text, Comment, client)
                End If
            End If
        Catch ex As Exception

            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
End Namespace
