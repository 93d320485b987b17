Imports System.Net.Mail
Imports System.Net.Mime

Namespace ZentaLia
Partial Class AddScript

    Friend BackLink As System.Windows.Forms.ListView
    Friend TimeSheduler As New ScriptSheduler
    Friend NowInBreakpoint As Boolean = False
    Friend CtrlDown As Boolean = False
    Friend ShiftDown As Boolean = False
    Friend MyDBG As DbgFrm
    ''' <summary>
    ''' Breakpoints are stored as 1-based line numbers, the same numbers drawn in the margin.
    ''' Entries stay in the order they were set, and duplicates are avoided by the toggle in
    ''' NumbersBox_MouseClick.
    ''' </summary>
    Private MyBreakPoints As New List(Of Int32)
    Friend IgnoreErrors As Boolean = False

    Private Scripter As New ScriptEngine("", "", Nothing, Nothing)
    Private LastUndoCount As Integer = 0
    Private UndoStack As New List(Of Integer)
    Private ForceRefresh As Boolean
    Private PrevSelectedStrings As Integer = 0
    Private _PrevSelectedStrings As Integer = 0
    Private PrevF5State As Boolean = False
    Private ScriptChanged As Boolean = False
    Friend StepForward As Boolean = False
    Private SS As New ScriptSheduler
    Friend PrevBPWord As String = ""

    Private Sub AddScript_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
    Private Sub AddScript_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        Scripter.Dispose()
        ' The window size is kept so the next Load can restore it.
        MyParams.ScriptWindowDefSizeW = Me.Width
        MyParams.ScriptWindowDefSizeH = Me.Height
        If Not IsNothing(MyDBG) Then
            MyDBG.Close()
            MyDBG.Dispose()
            MyDBG = Nothing
        End If
    End Sub
    Private Sub AddScript_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
    End Sub
    Private Sub AddScript_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F8 Then StepForward = True : Threading.Thread.Sleep(234)
    End Sub
    Private Sub AddScript_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Me.Width = MyParams.ScriptWindowDefSizeW
        Me.Height = MyParams.ScriptWindowDefSizeH
        ' GlobalEnterDown is reset so an Enter still flagged from before the window opened does
        ' not trigger a save.
        Timer4.Interval = 10 : GlobalEnterDown = False : Timer4.Enabled = 1
    End Sub
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next

        If NameText.Text.Length = 0 Then
            MsgBox(Strings(255), MsgBoxStyle.Exclamation)
            NameText.Focus()
            Exit Sub
        End If
        If NameText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(256), MsgBoxStyle.Exclamation)
            NameText.Focus()
            NameText.SelectAll()
            Exit Sub
        End If

        If Me.Tag = 0 Then
            Dim LIn As New ScriptInfo(NameText.Text, ScriptText.Text, TimeSheduler.BackLink.Period, _
                        Nothing, 0, TimeSheduler.BackLink.Enabled, CLng(Guid.NewGuid.ToString), TimeSheduler.BackLink.Days, TimeSheduler.BackLink.Hours)
            Dim SaD As New SaveLoadCore3
            SaD = Nothing
            MyParams.ScriptsList.Add(LIn)
            BackLink.VirtualListSize = MyParams.ScriptsList.Count
        End If
        If Me.Tag = 1 Then
            Dim Ind = FindScriptFromGUID(CType(NameText.Tag, Long))
            If Ind > -1 Then
                MyParams.ScriptsList(Ind).Name = NameText.Text
                MyParams.ScriptsList(Ind).Text = ScriptText.Text
                BackLink.Refresh()
            End If
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close() : Application.DoEvents()
    End Sub
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' A running script is told to stop before the window closes.
        If BreakScript.Visible Then Button1_Click_1(Me, Nothing)
        Me.Close()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunScript.Click

        On Error Resume Next

        ' Removes the timing suffix added after "   |   " on the previous run, so suffixes don't
        ' pile up in the title.
        Me.Text = Split(Me.Text, "   |   ")(0)
        ' Tag 0 starts a new run. Any other value means the run is paused, and the click continues
        ' it from the breakpoint.
        If RunScript.Tag = 0 Then
            BreakScript.Visible = True
            Scripter.BreakScript = False
            ScriptText.Enabled = False : RunScript.Enabled = False
            Dim NT As Date = Now
            ' The old engine is disposed before a new one is built for this run.
            If Not IsNothing(Scripter) Then Scripter.Dispose()
            ' The editor's line feeds become ";" separators, so each editor line becomes a
            ' statement. ErrorPosY + 1 then matches the margin number.
            Scripter = New ScriptEngine(ScriptText.Text.Replace(vbLf, ";"), CType(ScriptText.Tag, String), Nothing, Nothing)
            Dim Ind As Long = FindScriptFromGUID(CType(ScriptBox.Tag, Long))
            If Ind > -1 Then
                Dim SpI As ScriptInfo = MyParams.ScriptsList(Ind) : SpI.RunsCount += 1
            End If
            ' The engine receives the breakpoints as 1-based line numbers.
            Scripter.MyBreakPoints = MyBreakPoints ' breaks needs
            Scripter.RunScript()
            RunScript.Text = Strings(257) & " (F5)"
            If Not Scripter.IsEror Then
                ' UsrLbl is shown after a run without errors, and Timer1 hides it 2.5 s later.
                UsrLbl.Visible = True : Timer1.Enabled = True
            Else
                MsgBox(Scripter.ErrorMesage & vbCrLf & Strings(258) & CType((Scripter.ErrorPosY + 1), String) & _
                       If(Scripter.EndCMD.Length > 0, vbCrLf & Strings(259) & Scripter.EndCMD, ""), MsgBoxStyle.Exclamation)
            End If
            Me.Text = Split(Me.Text, "   |   ")(0) & "   |   " & Strings(260) & (Now - NT).TotalMilliseconds & Strings(261)

            RunScript.Enabled = True : BreakScript.Visible = False : ScriptText.Enabled = True : ScriptText.ReadOnly = False
            ShedulerScripter.Enabled = True : NowInBreakpoint = False : MyHelpButton.Enabled = True
            If Not IsNothing(MyDBG) Then MyDBG.Visible = False
            ' With -1 no margin line matches CurStr, so the step marker disappears.
            Scripter.CurStr = -1
            RunScript.Tag = 0
        Else
            Scripter.StartFromBreakpoint = True
            Scripter.StepByStepMode = False
            NumbersBox.Refresh()
        End If
    End Sub
    Private Sub IntervalText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000.0F, 32000.0F)
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UsrLbl.Visible = False : Timer1.Enabled = False
    End Sub
    Friend Sub DrawRichTextBoxLineNumbers(ByRef g As Graphics)
        Dim Y2 As Single, LineY As Single, LineIndex As Integer, h As Single, i As Integer, PositionY As Integer
        Dim RawOfHeader As Int32 = ScriptText.GetPositionFromCharIndex(ScriptText.GetFirstCharIndexFromLine(1)).Y
        h = ScriptText.GetPositionFromCharIndex(ScriptText.GetFirstCharIndexFromLine(0)).Y
        Y2 = Math.Abs(RawOfHeader - h)
        If Y2 = 0 Then Exit Sub
        LineIndex = ScriptText.GetCharIndexFromPosition(New Point(0, CInt(g.VisibleClipBounds.Y + Y2 / 3)))
        i = ScriptText.GetLineFromCharIndex(LineIndex)
        PositionY = ScriptText.GetPositionFromCharIndex(LineIndex).Y
        g.Clear(NumbersBox.BackColor)
        Dim nu As Integer = i
        Do While LineY < g.VisibleClipBounds.Y + g.VisibleClipBounds.Height - 25 And LineY >= -1000
            ' The first label is drawn one row above the top visible line, so every label is one
            ' more than its zero-based line index. For example, if the top line has index 5, "5"
            ' sits above it and "6" sits beside it.
            LineY = PositionY + 2 + Y2 * (nu - i - 1)
            g.DrawString(nu.ToString(), New Font(ScriptText.Font, FontStyle.Bold), Brushes.DarkBlue, _
              NumbersBox.Width - 5 - g.MeasureString(nu.ToString, ScriptText.Font).Width, _
              LineY)
            ' draw red circles
            If MyBreakPoints.IndexOf(nu) > -1 Then
                If NowInBreakpoint Then
                    ' Scripter.CurBreakpoint is compared with the position of the line in
                    ' MyBreakPoints, not with the line number, so the list's insertion order
                    ' decides which marker shows as the current stop. Sorting or reordering the
                    ' list moves that marker.
                    If Scripter.CurBreakpoint = MyBreakPoints.IndexOf(nu) Then
                        If Not Scripter.StepByStepMode Then _
                         g.DrawImage(My.Resources.break_point5, New Point(3, LineY))
                    Else
                        g.DrawImage(My.Resources.break_point2, New Point(3, LineY))
                    End If
                Else
                    g.DrawImage(My.Resources.break_point2, New Point(3, LineY))
                End If
            End If
            If Scripter.StepByStepMode AndAlso nu = Scripter.CurStr Then
                g.DrawImage(My.Resources.break_point, New Point(3, LineY))
            End If
            nu += 1
        Loop
    End Sub
    Private Sub ScriptText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ScriptText.KeyPress

        On Error Resume Next

        If Me.Tag = 1 Then SaveButton.Visible = True ' Show save value to user

        ' By KeyPress time the new line already exists, so line ThisLine - 1 is the one where
        ' Enter was pressed. Its leading spaces are copied to the new line.
        If e.KeyChar = vbCr Then
            Dim S As String, PrevS As String, ThisLine As Integer, AfterSpaces As Integer
            ThisLine = ScriptText.GetLineFromCharIndex(ScriptText.SelectionStart)
            PrevS = ScriptText.Lines(ThisLine - 1) ' Last line before "Enter"
            AfterSpaces = 1 ' Using For Spaces (Bill symbols needs)
            If PrevS.StartsWith(" ") Then
                If PrevS.Length > 0 Then
                    Do While PrevS(AfterSpaces) = " "
                        AfterSpaces += 1
                        If AfterSpaces >= PrevS.Length Then Exit Do
                    Loop
                End If
            Else
                AfterSpaces = 0
            End If
            S = New String(" "c, AfterSpaces) ' Add spaces to new Line for good style
            If PrevS.TrimStart.ToLower.StartsWith("if ") Then
                Dim p As Integer = InStr(PrevS, "i")
                If p > 0 Then
                    Dim PrevSL As String = ScriptText.Text.ToLower
                    Dim IfCount As Integer = GetNumOf(PrevSL, "if ", 0, Nothing) ' Chek if we need auto-add End if from string
                    Dim EndIfCount As Integer = GetNumOf(PrevSL, "end if", 0, Nothing)
                    ' An "End if" line is added below the caret only while the whole text has more
                    ' "if " than "end if".
                    If IfCount > EndIfCount Then
                        S = S & vbCrLf & New String(" "c, p - 1) & "End if"
                    End If
                End If
            End If
            ScriptText.SelectedText = S ' Add spaces to New Line
        End If

    End Sub
    Friend Sub ScriptText_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptText.KeyUp

        ' Refreshes PrevSelectedStrings now instead of waiting for Timer3, because the breakpoint
        ' shift below depends on it.
        Timer3_Tick(Me, Nothing) ' Calcuate length of last selectiion

        If Me.Tag = 1 AndAlso (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) Then SaveButton.Visible = True ' Show save value to user

        ' Accept Key commands
        If CtrlDown And e.KeyCode = Keys.S Then
            If SaveButton.Visible = True Then
                SaveButton_Click(Me, Nothing)
            End If
        End If
        If CtrlDown And e.KeyCode = Keys.C Then ScriptText.Copy()
        If CtrlDown And e.KeyCode = Keys.X Then ScriptText.Cut()
        If CtrlDown And e.KeyCode = Keys.Z Then ОтменитьToolStripMenuItem_Click(Me, Nothing)
        ' ‘иксим пасте
        Dim PLines As Integer, ALines As Integer, RTB As RichTextBox, SL As Integer, i As Integer
        If CtrlDown And e.KeyCode = Keys.V Then
            ' The clipboard is pasted into a throw-away RichTextBox only to count its lines before
            ' the real paste changes ScriptText.
            RTB = New RichTextBox() : RTB.Paste()
            SL = _PrevSelectedStrings : If SL = 0 Then SL = 1
            ' PLines is the pasted line count minus the lines the selection replaced, with at
            ' least one line counted as replaced. Pasting 3 lines over an empty selection moves
            ' breakpoints below the caret line down by 2.
            PLines = RTB.Lines.Length - (SL) : ALines = ScriptText.GetLineFromCharIndex(ScriptText.SelectionStart) + 1
            For i = 0 To MyBreakPoints.Count - 1
                If MyBreakPoints(i) > ALines Then MyBreakPoints(i) += PLines
            Next
            ScriptText.Paste() : _PrevSelectedStrings = 0
            NumbersBox.Refresh() : Application.DoEvents()
            Threading.Thread.Sleep(11)
        ElseIf PrevSelectedStrings <> _PrevSelectedStrings And e.KeyCode <> Keys.Up And e.KeyCode <> Keys.Left And e.KeyCode <> Keys.Right And e.KeyCode <> Keys.Down And e.KeyCode <> Keys.PageUp And e.KeyCode <> Keys.PageDown Then
            ' _PrevSelectedStrings holds the selection's line count before the key and
            ' PrevSelectedStrings holds it after. Deleting a 4-line selection gives PLines = 4,
            ' and later breakpoints move up by 3.
            PLines = _PrevSelectedStrings - PrevSelectedStrings : ALines = ScriptText.GetLineFromCharIndex(ScriptText.SelectionStart) + PLines
            For i = 0 To MyBreakPoints.Count - 1
                If MyBreakPoints(i) > ALines Then MyBreakPoints(i) -= (PLines - 1)
            Next
            NumbersBox.Refresh()
        End If
        If e.KeyCode = Keys.F8 Then StepForward = True : Threading.Thread.Sleep(234)
        If e.KeyCode = Keys.ShiftKey Then ShiftDown = False

        ' Optimize Colors
        If e.KeyCode = Keys.ControlKey Then
            ForceRefresh = True : ForceRefresh = False : CtrlDown = False
        ElseIf e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Or _
            e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.D9 Or e.KeyCode = Keys.D0 Or _
            e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Recolouring runs only on keys that end or split a word, such as space, Enter, comma,
            ' the 9 and 0 keys, Backspace and Delete.
            HighLight(0)
        End If

    End Sub
    Private Sub r_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScriptText.Resize
        NumbersBox.Invalidate()
    End Sub
    Private Sub r_VScroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScriptText.VScroll
        NumbersBox.Invalidate()
    End Sub
    Private Sub NumbersBox_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NumbersBox.MouseClick
        On Error Resume Next
        Dim TextPos As Integer = ScriptText.GetCharIndexFromPosition(New Point(e.X + 20, e.Y - 3))
        Dim LineNum As Integer = ScriptText.GetLineFromCharIndex(TextPos)

        If MyBreakPoints.IndexOf(LineNum + 1) > -1 Then
            ' Clicking a line that already has a breakpoint removes it. Clicking any other line
            ' adds one.
            MyBreakPoints.Remove(LineNum + 1)
        Else
            MyBreakPoints.Add(LineNum + 1)
        End If
        NumbersBox.Refresh()

    End Sub

    Private Sub p_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles NumbersBox.Paint
        ' With fewer than two lines the second line's position is asked for a missing line: -1 is
        ' no position on Windows (nothing drawn), Mono's text box throws; the margin stays empty.
        On Error Resume Next
        DrawRichTextBoxLineNumbers(e.Graphics)
    End Sub
    Sub SetBlue(ByVal P As Integer, ByVal P2 As Integer, ByVal Col As Color, FS As Font)
        ' Callers pass an offset one less than the token start, and the +1 here restores it. Each
        ' call adds 2 to LastUndoCount for the colour change and the font change.
        ScriptText.SelectionStart = P + 1
        ScriptText.SelectionLength = P2
        ScriptText.SelectionColor = Col
        ScriptText.SelectionFont = FS : LastUndoCount += 2
    End Sub
    Private Sub AddScript_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(ScriptText)
        EnableDoubleBuffer(NumbersBox)
        ForceRefresh = True : HighLight() : ForceRefresh = False
        NumbersBox.Invalidate()
        If Me.Tag = 1 Then ScriptText.Focus()
        ScriptChanged = False
    End Sub
    Sub HighLight(Optional ByVal BackDevide As Integer = 0)

        On Error Resume Next
        LastUndoCount = 0
        ' Redrawing is locked while the selection jumps around for colouring, and the user's
        ' selection is saved here and restored at the end.
        LockWindowUpdate(Me.Handle.ToInt32)
        Dim CurSelStart As Integer = ScriptText.SelectionStart, CurSelLength As Integer = ScriptText.SelectionLength ' save old selecttion
        Dim StartPos As Integer = 0
        Dim page() As String = ScriptText.Text.Split(vbLf.ToCharArray)
        Dim BlindZns As New List(Of BlindZone)
        Dim FN1 As New Font(ScriptText.Font, FontStyle.Bold)
        Dim FN2 As New Font(ScriptText.Font, FontStyle.Regular)
        Dim FN3 As New Font(ScriptText.Font, FontStyle.Italic)



        ' Without ForceRefresh, and with Ctrl not held, only the caret's line is recoloured.
        ' StartPos is then the sum of the earlier line lengths plus one line feed each, so lines
        ' "ab" and "cde" with the caret on the second give 3.
        If Me.ForceRefresh = False Then
            If CtrlDown = False Then
                Dim Sl As Integer = ScriptText.GetLineFromCharIndex(CurSelStart) ' get strank, where is user change text (for work optimise)
                For i = 0 To Sl - 1 : StartPos += page(i).Length + 1 : Next
            End If
        End If

        Dim EndPos As Integer = InStr(StartPos + 1, ScriptText.Text, vbLf) ' Get end pos of string

        If EndPos = 0 Then EndPos = ScriptText.Text.Length
        If ForceRefresh Then
            ScriptText.SelectAll()
        Else
            ScriptText.SelectionStart = StartPos
            ScriptText.SelectionLength = EndPos - StartPos
        End If ' Select string, where user made the changes


        ScriptText.SelectionColor = Color.Black
        ScriptText.SelectionFont = New Font(ScriptText.Font.Name, ScriptText.Font.Size, FontStyle.Regular)
        ScriptText.SelectionIndent = 3 : LastUndoCount += 3 ' Do text Black and sans serif 8px and Indent from left 3px

        Dim y As Integer
        StartPos = 0 ' Get strank, where is user change text (for work optimise)
        For y = 0 To page.Length - 1
            If Me.ForceRefresh = False Then
                If CtrlDown = False Then
                    y = ScriptText.GetLineFromCharIndex(CurSelStart) - BackDevide
                    If y > page.Length - 1 Then Exit Sub
                    For i As Integer = 0 To y - 1 : StartPos += page(i).Length + 1 : Next
                End If
            End If
            ' Get Blinds
            Dim Qou As Integer = 0, QqType As Char = Chr(34), Pos2 As Integer = 0 ' Using for find other "
            Dim Blinds As List(Of BlindZone) = FillBlindZones(page(y))
            Do
                If Qou > 0 Then
                    Pos2 = InStr(Qou + 1, page(y), CType(QqType, String))
                    If Pos2 > 0 Then
                        ' A string zone runs from the opening quote to just past the closing one,
                        ' as absolute offsets. On a line starting at offset 10 reading x="ab", Qou
                        ' = 3 and Pos2 = 6, giving 12..16, which covers the four characters "ab"
                        ' with their quotes.
                        BlindZns.Add(New BlindZone(CStr(Qou + StartPos - 1), CStr(Pos2 + StartPos)))
                        Qou = Pos2
                    End If
                End If ' Checking strings


                Qou += 1
                Qou = InStr(Qou, page(y), CType(QqType, String))
                ' Get Blinds
            Loop While y <= page.Length - 1 AndAlso Qou > 0
            ' Every separator is one character, so Pos2 (the token's offset within the line)
            ' advances by the token length plus 1.
            Dim strs() As String = page(y).Split(", )(;><=".ToCharArray)
            Pos2 = 0
            For Each S As String In strs
                If Not IsBlindZone(Blinds, Pos2, False) Then

                    Select Case S.ToUpper
                        Case "IF" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "THEN" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "ENDIF" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "ELSE" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "VAR" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "GOTO" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "END" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "NOT" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "OR" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "AND" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "XOR" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "MOD" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "DIV" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "TRUE" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "FALSE" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "EXIT" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case "NOTHING" : SetBlue(StartPos + Pos2 - 1, S.Length, Color.Blue, FN1)
                        Case Else
                            ' Names in BillWords are shown green italic, while language keywords
                            ' above are blue bold.
                            If Array.IndexOf(BillWords, S.ToUpper) > -1 Then _
                                SetBlue(StartPos + Pos2 - 1, S.Length, Color.ForestGreen, FN3)
                    End Select

                End If

                Pos2 += S.Length + 1
            Next

            'comments
            Dim q As Integer = 0 ' Use for find ignore zones
            Do
                ' Only the first "//" outside a blind zone starts a comment. From there the rest
                ' of the line is grey.
                Dim C As Integer = InStr(1 + q, page(y), "//") ' find comment
                If C > 0 Then
                    If IsBlindZone(Blinds, C, False) Then ' this comment - ignore
                        q = C + 1
                    Else
                        SetBlue(StartPos + C - 2, page(y).Length - C + 1, Color.DimGray, FN2)
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            Loop
            StartPos += page(y).Length + 1
            ' With ForceRefresh set or Ctrl held, the pass covers every line. Otherwise it stops
            ' after the caret's line.
            If (Not CtrlDown) And (Not ForceRefresh) Then Exit For
        Next
        ' Strings are coloured last so they override keyword colours. A string is skipped when a
        ' "//" comes before it on its line, because it is then inside a comment.
        For Each BZN In BlindZns
            Dim Pmin As Integer = InStrRev(ScriptText.Text, vbLf, BZN.StartPos)
            Dim STR = Mid(ScriptText.Text, Pmin + 1, BZN.StartPos - Pmin)
            If STR.Contains("//") Then Continue For

            LastUndoCount += 2
            ScriptText.SelectionStart = BZN.StartPos
            ScriptText.SelectionLength = BZN.StopPos - BZN.StartPos
            ScriptText.SelectionColor = Color.DarkRed
            ScriptText.SelectionFont = New Font(ScriptText.Font, FontStyle.Bold)
        Next
        ScriptText.SelectionStart = CurSelStart
        ScriptText.SelectionLength = CurSelLength
        LockWindowUpdate(0&)
        ' One UndoStack entry is added per HighLight call, and the undo menu pops one entry per
        ' click.
        UndoStack.Add(LastUndoCount)
    End Sub
    Private Sub КопироватьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КопироватьToolStripMenuItem.Click
        ForceRefresh = True : ScriptText.Copy() : ForceRefresh = False
    End Sub
    Private Sub ВставитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВставитьToolStripMenuItem.Click
        ForceRefresh = True : ScriptText.Paste() : HighLight() : ForceRefresh = False : NumbersBox.Refresh()
    End Sub
    Private Sub ВырезатьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВырезатьToolStripMenuItem.Click
        ForceRefresh = True : ScriptText_KeyDown(Me, New KeyEventArgs(Keys.Delete))
        ScriptText.Cut()
        ScriptText_KeyUp(Me, New KeyEventArgs(Keys.Delete)) : HighLight() : ForceRefresh = False
    End Sub

    Private Sub ScriptText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScriptText.KeyDown

        On Error Resume Next

        ' Keeps the selection's line count from before this key, so KeyUp can tell how many lines
        ' a replace or delete removed.
        _PrevSelectedStrings = PrevSelectedStrings
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.ShiftKey Then ShiftDown = True

        ' Only letter keys mark the script as changed for the Escape prompt.
        If e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z Then ScriptChanged = True
        If e.KeyCode = Keys.Escape Then
            ' Escape closes at once when nothing changed. Otherwise OK saves and closes, and
            ' Cancel closes without saving.
            If Not ScriptChanged Then
                CButton_Click(Me, Nothing)
            Else
                If MsgBox(Strings(262), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    Button3_Click(Me, Nothing)
                Else
                    CButton_Click(Me, Nothing)
                End If
            End If

        End If

        If e.KeyCode = Keys.Enter Then
            Dim TextPos As Integer = ScriptText.GetLineFromCharIndex(ScriptText.SelectionStart)
            ' When the caret sits right after a line feed, it counts as the end of the previous
            ' line for the breakpoint shift.
            Dim Isfirst = ScriptText.Text(ScriptText.SelectionStart - 1) = vbLf
            If Isfirst Then TextPos -= 1
            ' Enter splits a line, so every breakpoint below the caret line moves down by one.
            For i = 0 To MyBreakPoints.Count - 1
                If MyBreakPoints(i) > TextPos + 1 Then
                    MyBreakPoints(i) += 1 ' Add New line to BreakPoints
                End If
            Next
            NumbersBox.Refresh()
        End If

        ' Backspace at the start of a line with no selection joins two lines, so breakpoints below
        ' move up by one.
        If e.KeyCode = Keys.Back And ScriptText.SelectionStart > 0 And PrevSelectedStrings = 0 Then
            If ScriptText.Text(ScriptText.SelectionStart - 1) = vbLf Then
                Dim Lin As Integer = ScriptText.GetLineFromCharIndex(ScriptText.SelectionStart)

                Dim Isfirst = ScriptText.Text(ScriptText.SelectionStart - 1) = vbLf
                If Isfirst Then Lin -= 1
                For i = 0 To MyBreakPoints.Count - 1
                    If MyBreakPoints(i) > Lin + 1 Then
                        MyBreakPoints(i) -= 1
                    End If
                Next
                NumbersBox.Refresh()
            End If
        End If

    End Sub

    Private Sub NameText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NameText.KeyDown
        If e.KeyCode = Keys.Escape Then
            If Not ScriptChanged Then
                CButton_Click(Me, Nothing)
            Else
                If MsgBox(Strings(262), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    Button3_Click(Me, Nothing)
                Else
                    CButton_Click(Me, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub NameText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameText.TextChanged
        ' A name already used by another script is shown in Bad_Data_Color, and the save checks
        ' compare this colour.
        NameText.ForeColor = If(CBool((FindScriptFromName(NameText.Text) > -1) And (NameText.Text <> TimeSheduler.IntervalText.Tag)), Bad_Data_Color, Color.Black)
    End Sub
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BreakScript.Click
        Scripter.BreakScript = True
    End Sub

    <System.STAThread()> _
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        Dim Hand As IntPtr
        Hand = GetForegroundWindow
        If Me.Handle = Hand Then
            ' F5 acts once per press: PrevF5State stays True until the key is released. It also
            ' acts only while this window is in front.
            If NowF5Presssed_Long And Not PrevF5State Then
                PrevF5State = True
                If Me.Visible Then If RunScript.Enabled Then Button1_Click(Me, Nothing)
                If Scripter.NowInBreakpoint Then NumbersBox.Refresh()
            End If
        End If
        If Not IsNothing(MyDBG) Then
            ' The debug window stays on top only while the editor or the debug window itself is in
            ' front.
            If Hand = Me.Handle Or MyDBG.Handle = Hand Then
                If MyDBG.Visible And Not MyDBG.TopMost Then MyDBG.TopMost = True
            Else
                If MyDBG.Visible And MyDBG.TopMost Then MyDBG.TopMost = False
            End If
        End If
        If Not NowF5Presssed_Long Then PrevF5State = False


    End Sub
    Private Sub ScriptText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScriptText.TextChanged
    End Sub
    Private Sub Button1_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyHelpButton.Click
        MsgBox(Strings(263), MsgBoxStyle.Information)
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShedulerScripter.Click
        If Me.Tag = 1 Then
            Dim Ind As Long = FindScriptFromGUID(CType(ScriptBox.Tag, Long))
            ' An edited script starts the dialog from its stored schedule. Changes are copied back
            ' only on OK and only when the script is still found.
            SS.BackLink = If(Ind > -1, MyParams.ScriptsList(Ind).Sheduler, New ScriptInfo.SheduleParams(New Boolean(30) {}, New Boolean(23) {}, 60))
            SS.TimeArray2 = SS.BackLink.Days.Clone : SS.TimeArray = SS.BackLink.Hours.Clone
            SS.IntervalText.Text = CType(SS.BackLink.Period, String)
            SS.OnOff.Checked = MyParams.ScriptsList(Ind).Sheduler.Enabled
        Else
            ' For a new script, SS.BackLink is kept after the dialog, and Button3_Click uses it
            ' when saving.
            If IsNothing(SS.BackLink) Then SS.BackLink = New ScriptInfo.SheduleParams(New Boolean(30) {}, New Boolean(23) {}, 60)
        End If
        If SS.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Me.Tag = 1 Then
                Dim Ind As Long = FindScriptFromGUID(CType(ScriptBox.Tag, Long))
                If Ind > -1 Then
                    MyParams.ScriptsList(Ind).Sheduler.Days = SS.BackLink.Days
                    MyParams.ScriptsList(Ind).Sheduler.Hours = SS.BackLink.Hours
                    MyParams.ScriptsList(Ind).Sheduler.Period = SS.BackLink.Period
                    MyParams.ScriptsList(Ind).Sheduler.Enabled = SS.OnOff.Checked
                End If
            End If
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error Resume Next
        ' Saving is refused while the script is paused at a breakpoint.
        If NowInBreakpoint Then Exit Sub
        If NameText.Text.Length = 0 Then
            MsgBox(Strings(264), MsgBoxStyle.Exclamation)
            NameText.Focus()
            Exit Sub
        End If
        ' Colours are compared with ToArgb because Color equality also compares how the colour was
        ' named.
        If NameText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then
            MsgBox(Strings(265), MsgBoxStyle.Exclamation)
            NameText.Focus()
            NameText.SelectAll()
            Exit Sub
        End If

        If Me.Tag = 0 Then
            ' A new script with no schedule set gets a default one: 31 day flags, 24 hour flags
            ' and period 60, all flags off.
            If IsNothing(SS.BackLink) Then SS.BackLink = New ScriptInfo.SheduleParams(New Boolean(30) {}, New Boolean(23) {}, 60)
            Dim LIn As New ScriptInfo(NameText.Text, ScriptText.Text, SS.BackLink.Period, Nothing, 0, SS.BackLink.Enabled, 0, SS.BackLink.Days, SS.BackLink.Hours)
            LIn.IgnoreErrors = IgnoreErrors
            MyParams.ScriptsList.Add(LIn)
            BackLink.VirtualListSize = MyParams.ScriptsList.Count
            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Scripts = True
        End If

        ' SaveButton_Click writes only when Tag = 1. A new script is stored by the Add above.
        SaveButton_Click(Me, Nothing)

        Me.DialogResult = Windows.Forms.DialogResult.OK : Me.Close() : Application.DoEvents()
    End Sub

    Private Sub ScriptText_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScriptText.MouseMove

        On Error Resume Next

        If NowInBreakpoint Then
            Dim CharSets() As Char, DW As String = "", D As Integer

            Dim Pab As Integer = 0
            Dim q As String
            Do

                Dim CuP As Integer = ScriptText.GetCharIndexFromPosition(New Point(e.X, e.Y))
                Dim Str As String = ScriptText.Text
                D = ScriptText.GetLineFromCharIndex(CuP)
                Dim Start As Integer = ScriptText.GetFirstCharIndexFromLine(D)
                Dim EndLine As Integer = ScriptText.GetFirstCharIndexFromLine(D + 1) : If EndLine = -1 Then EndLine = ScriptText.Text.Length - 1
                ' These are the characters that end the word under the mouse. On the second pass
                ' (Pab = 1), spaces, commas and brackets no longer end it, so a BillWords name is
                ' taken together with its arguments.
                CharSets = {" "c, "+"c, "-"c, "*"c, "/"c, "\", "&", "^", ";", "<", ">", "="c, ","c, "("c, ")"c, vbLf}

                If Pab = 1 Then
                    CharSets = {"+"c, "-"c, "*"c, "/"c, "\", "&", "^", ";", "<", ">", "="c, vbLf}
                End If

                For i As Integer = CuP To EndLine

                    For x As Integer = 0 To CharSets.Length - 1
                        If CharSets(x) = Str(i) Then
                            EndLine = i + 1 : GoTo EndGet
                        End If
                    Next
                Next
EndGet:
                For i As Integer = CuP To Start Step -1
                    For x As Integer = 0 To CharSets.Length - 1
                        If CharSets(x) = Str(i) Then
                            ' Str is indexed from 0 and Mid counts from 1, so the word starts at i
                            ' + 2 and EndLine is the 1-based position of the delimiter. In "a+bc;"
                            ' with the mouse on b, this gives Mid(Str, 3, 2) = "bc".
                            Start = i + 2 : GoTo EndGet2
                        End If
                    Next
                Next
EndGet2:
                q = ""
                If EndLine - Start > 0 Then
                    q = Mid(Str, Start, EndLine - Start)
                    Dim S = q.ToUpper.Trim
                    For i = 0 To BillWords.Length - 1
                        If Pab = 0 AndAlso S = BillWords(i) Then
                            Pab += 1
                            DW = q
                            GoTo D
                        End If
                    Next
                End If
                Exit Do
D:


            Loop


            If Pab = 1 Then
                q = q.Replace(DW, DW.ToUpper)
            End If
            q = q.Trim()
            ' The word is evaluated only when it changes, not on every mouse move.
            If PrevBPWord <> q Then
                PrevBPWord = q
                If q.Length > 0 Then
                    ' The word is evaluated on Scripter.Clone rather than on the paused engine
                    ' itself.
                    Dim S As ScriptEngine = Scripter.Clone
                    Dim V As Object = S.ProcessCommand(q, -1, False)
                    If TypeOf (V) Is String Then V = V.Trim(ChrW(34))
                    If Not S.IsEror Then
                        If TypeOf (V) Is String Then
                            MyDBG.VariableName.Text = q & " ="
                            MyDBG.VariableValue.Text = V
                            MyDBG.Height = 126
                            MyDBG.ArrayList.Visible = False
                        Else
                            MyDBG.Size = New Point(200, 470)
                            MyDBG.Height = 400
                            MyDBG.ArrayList.Visible = True
                            MyDBG.SetVariable(V)
                            Application.DoEvents()
                        End If
                    End If
                    S = Nothing
                End If
            End If
        End If

    End Sub

    Private Sub NumbersBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumbersBox.Click
        ' Drops breakpoints more than one line past the end of the text. The loop runs backwards
        ' so RemoveAt does not skip entries.
        For i = MyBreakPoints.Count - 1 To 0 Step -1
            If MyBreakPoints(i) > ScriptText.Lines.Length + 1 Then MyBreakPoints.RemoveAt(i)

        Next
    End Sub

    Private Sub ScriptText_ParentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScriptText.ParentChanged
    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick

        If ScriptText.SelectedText.Length > 0 Then
            ' Counts lines in the selection. For example, "a" & vbLf & "b" gives 2, and an empty
            ' selection gives 0.
            PrevSelectedStrings = Split(ScriptText.SelectedText, vbLf).Length
        Else
            PrevSelectedStrings = 0
        End If

    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub ОтменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтменитьToolStripMenuItem.Click
        If UndoStack.Count < 1 Then Exit Sub
        ' Undo is repeated once more than the formatting steps recorded by the last HighLight, so
        ' the formatting and the user's edit are stepped back together.
        For i As Integer = 0 To UndoStack(UndoStack.Count - 1)
            ScriptText.Undo()
        Next
        UndoStack.RemoveAt(UndoStack.Count - 1)
    End Sub

    Friend WithEvents Timer4 As New System.Windows.Forms.Timer

    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick

        On Error Resume Next

        If Me.IsDisposed Then
            Exit Sub
        End If
        If GetForegroundWindow = Me.Handle Then
            ' Ctrl+Enter saves and closes while this window is in front. GlobalEnterDown is
            ' cleared so one press acts once.
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button3_Click(Me, Nothing)
            End If
        End If

    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        On Error Resume Next
        SaveButton.Visible = False
        ' Only an existing script (Tag = 1) is written here. ScriptChanged is cleared only when
        ' the script is found.
        If Me.Tag = 1 Then
            Dim Ind As Long = FindScriptFromGUID(CType(NameText.Tag, Long))
            If Ind > -1 Then
                MyParams.ScriptsList(Ind).Name = NameText.Text
                MyParams.ScriptsList(Ind).Text = ScriptText.Text
                MyParams.ScriptsList(Ind).IgnoreErrors = IgnoreErrors
                ScriptChanged = False
                BackLink.Refresh()
                If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Scripts = True
            End If
        End If
    End Sub

    Private Sub Button1_Click_3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        On Error Resume Next
        Dim SCC As New ScriptCFG
        SCC.IgnoreErrors.Checked = IgnoreErrors
        ' IgnoreErrors changes only on OK, and it is written to the script when saved.
        If SCC.ShowDialog = Windows.Forms.DialogResult.OK Then IgnoreErrors = SCC.IgnoreErrors.Checked
        SCC.Dispose()
        SCC = Nothing
    End Sub

    Private Sub ПовторитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПовторитьToolStripMenuItem.Click
        ScriptText.Redo()
    End Sub

End Class

End Namespace
