Namespace ZentaLia
Partial Friend Class ScriptEngine

    ''' <summary>
    ''' Where the block statements of a run lead. ElseOf holds, for a block IF, the index of its
    ''' ELSE (-1 without one). EndOf holds, for a block IF and for an ELSE, the index of the
    ''' END IF. Labels maps a label name ("NAME:" statement) to its index.
    ''' </summary>
    Private Class ScriptBlocks
        Friend ElseOf As Integer()
        Friend EndOf As Integer()
        Friend Labels As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    End Class

    Private LastEvents As Date = Date.MinValue

    ''' <summary>
    ''' Runs the script from its first statement until the end, EXIT, END, an error or
    ''' BreakScript. Statements: VAR declarations, assignments (NAME = value, NAME(index) =
    ''' value), function calls, IF ... THEN / ELSE / END IF (ENDIF) blocks and the one-line
    ''' IF ... THEN ... ELSE ..., GOTO to a "NAME:" label, EXIT and END. "//" starts a comment.
    ''' A failing statement stops the run with IsEror set, unless the script is saved with
    ''' IgnoreErrors; then the run goes on with the next statement.
    ''' </summary>
    Friend Sub RunScript()
        IsEror = False : ErrorMesage = "" : ErrorPosY = -1 : EndCMD = ""
        Dim Lines() As String = SplitStatements(ScriptText)
        Dim IgnoreErrors As Boolean = ScriptIgnoresErrors()
        If Not NoScanVariables Then
            Variables.Clear()
            ScanVariables(Lines)
        End If
        Dim Blocks As ScriptBlocks = MapBlocks(Lines)
        If IsNothing(Blocks) Then Exit Sub

        Dim i As Integer = 0
        Do While i >= 0 AndAlso i < Lines.Length
            If BreakScript Then Exit Do
            CurStr = i + 1
            If Not IsNothing(MyBreakPoints) Then
                ' Only the editor sets breakpoints. Its run goes on the window's thread, so the
                ' window is kept answering (the stop button, F5, F8).
                KeepWindowsAlive()
                If MyBreakPoints.IndexOf(i + 1) > -1 OrElse (StepByStepMode AndAlso Lines(i).Length > 0) Then WaitInBreakpoint(i + 1)
                If BreakScript Then Exit Do
            End If
            If Lines(i).Length = 0 Then i += 1 : Continue Do

            Dim NextInd As Integer = i + 1
            Try
                NextInd = RunStatement(Lines(i), i, Blocks)
            Catch ex As Exception
                SetError(ex.Message, i, Lines(i))
            End Try
            If IsEror Then
                If Not IgnoreErrors Then Exit Do
                IsEror = False : NextInd = i + 1
            End If
            i = NextInd
        Loop
    End Sub

    ''' <summary>
    ''' Runs one statement and gives the index of the next one, -1 to end the run.
    ''' </summary>
    Private Function RunStatement(Cmd As String, Ind As Integer, Blocks As ScriptBlocks) As Integer
        Select Case StatementWord(Cmd)
            Case "IF"
                Dim ThenPos As Integer = FindKeyword(Cmd, "THEN", 2)
                If ThenPos < 0 Then Throw New Exception("IF without THEN")
                Dim Cond As Boolean = ToBool(Evaluate(Cmd.Substring(2, ThenPos - 2), Ind))
                Dim Rest As String = Cmd.Substring(ThenPos + 4).Trim
                If Rest.Length = 0 Then
                    If Blocks.EndOf(Ind) < 0 Then Throw New Exception("IF without END IF")
                    If Cond Then Return Ind + 1
                    If Blocks.ElseOf(Ind) > -1 Then Return Blocks.ElseOf(Ind) + 1
                    Return Blocks.EndOf(Ind) + 1
                End If
                ' One-line form: IF condition THEN statement [ELSE statement]
                Dim ElsePos As Integer = FindKeyword(Rest, "ELSE", 0)
                Dim Part As String = ""
                If Cond Then
                    Part = If(ElsePos > -1, Rest.Substring(0, ElsePos), Rest)
                ElseIf ElsePos > -1 Then
                    Part = Rest.Substring(ElsePos + 4)
                End If
                Part = Part.Trim
                If Part.Length = 0 Then Return Ind + 1
                Return RunStatement(Part, Ind, Blocks)
            Case "ELSE"
                ' Reached at the end of the THEN part: the ELSE part is skipped.
                If Blocks.EndOf(Ind) < 0 Then Throw New Exception("ELSE without IF")
                Return Blocks.EndOf(Ind) + 1
            Case "ENDIF"
                Return Ind + 1
            Case "END"
                If StatementWord(Cmd.Substring(3)) = "IF" Then Return Ind + 1
                Return -1
            Case "EXIT"
                Return -1
            Case "GOTO"
                Dim Label As String = Cmd.Substring(4).Trim.TrimEnd(":"c).Trim
                If Not Blocks.Labels.ContainsKey(Label) Then Throw New Exception("Unknown label: " & Label)
                Return Blocks.Labels(Label)
        End Select
        If IsLabel(Cmd) Then Return Ind + 1
        ProcessCommand(Cmd, Ind, True)
        Return Ind + 1
    End Function

    ''' <summary>
    ''' Pairs each block IF with its ELSE and END IF and collects the labels. A pair that does not
    ''' close sets the error and gives Nothing.
    ''' </summary>
    Private Function MapBlocks(Lines() As String) As ScriptBlocks
        Dim Blocks As New ScriptBlocks
        Blocks.ElseOf = New Integer(Lines.Length - 1) {}
        Blocks.EndOf = New Integer(Lines.Length - 1) {}
        For i As Integer = 0 To Lines.Length - 1
            Blocks.ElseOf(i) = -1 : Blocks.EndOf(i) = -1
        Next
        Dim Open As New Stack(Of Integer)
        For i As Integer = 0 To Lines.Length - 1
            Dim Cmd As String = Lines(i)
            Select Case StatementWord(Cmd)
                Case "IF"
                    Dim ThenPos As Integer = FindKeyword(Cmd, "THEN", 2)
                    If ThenPos > -1 AndAlso Cmd.Substring(ThenPos + 4).Trim.Length = 0 Then Open.Push(i)
                Case "ELSE"
                    If Cmd.ToUpper = "ELSE" Then
                        If Open.Count = 0 OrElse Blocks.ElseOf(Open.Peek) > -1 Then SetError("ELSE without IF", i, Cmd) : Return Nothing
                        Blocks.ElseOf(Open.Peek) = i
                    End If
                Case "ENDIF", "END"
                    If StatementWord(Cmd) = "END" AndAlso StatementWord(Cmd.Substring(3)) <> "IF" Then Continue For
                    If Open.Count = 0 Then SetError("END IF without IF", i, Cmd) : Return Nothing
                    Dim IfInd As Integer = Open.Pop
                    Blocks.EndOf(IfInd) = i
                    If Blocks.ElseOf(IfInd) > -1 Then Blocks.EndOf(Blocks.ElseOf(IfInd)) = i
                Case Else
                    If IsLabel(Cmd) Then
                        Dim Label As String = Cmd.TrimEnd(":"c).Trim
                        If Not Blocks.Labels.ContainsKey(Label) Then Blocks.Labels.Add(Label, i)
                    End If
            End Select
        Next
        If Open.Count > 0 Then
            Dim IfInd As Integer = Open.Peek
            SetError("IF without END IF", IfInd, Lines(IfInd))
            Return Nothing
        End If
        Return Blocks
    End Function

    ''' <summary>
    ''' Declares every variable named in a VAR statement before the run starts, so a GOTO may
    ''' pass over its declaration. Values are given when the VAR statement runs.
    ''' </summary>
    Private Sub ScanVariables(Lines() As String)
        For Each Cmd As String In Lines
            If StatementWord(Cmd) <> "VAR" Then Continue For
            Try
                Dim Tokens As List(Of Token) = Tokenize(Cmd)
                Dim Depth As Integer = 0
                Dim WantName As Boolean = True
                For t As Integer = 1 To Tokens.Count - 1
                    Dim Tk As Token = Tokens(t)
                    If WantName Then
                        If Tk.Kind <> TokenKind.Name Then Exit For
                        Dim IsArr As Boolean = t + 1 < Tokens.Count AndAlso Tokens(t + 1).Kind = TokenKind.Op AndAlso Tokens(t + 1).Value = "("
                        DeclareVariable(Tk.Value, If(IsArr, CObj(New Object(-1) {}), CObj("")), False)
                        WantName = False
                    ElseIf Tk.Kind = TokenKind.Op Then
                        If Tk.Value = "(" Then Depth += 1
                        If Tk.Value = ")" Then Depth -= 1
                        If Tk.Value = "," AndAlso Depth = 0 Then WantName = True
                    End If
                Next
            Catch ex As Exception
                ' A VAR statement that does not parse reports its error when it runs.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The IgnoreErrors option of the saved script (ScriptCFG).
    ''' </summary>
    Private Function ScriptIgnoresErrors() As Boolean
        Try
            If IsNothing(MyParams) OrElse IsNothing(MyParams.ScriptsList) Then Return False
            Dim SI As ScriptInfo = FindIndexCore.FindScriptFromGUID2(GUID)
            If Not IsNothing(SI) Then Return SI.IgnoreErrors
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return False
    End Function

    Private Sub SetError(Msg As String, Ind As Integer, Cmd As String)
        IsEror = True
        ErrorMesage = Msg
        ErrorPosY = Ind
        EndCMD = Cmd
    End Sub

    Private Sub KeepWindowsAlive()
        If (Now - LastEvents).TotalMilliseconds < 100 Then Exit Sub
        LastEvents = Now
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Stops before the statement on this line and waits in the editor: F5 (StartFromBreakpoint)
    ''' runs on to the next breakpoint, F8 (the editor's StepForward) runs one statement and stops
    ''' again (StepByStepMode), the stop button (BreakScript) ends the run. Meanwhile the editor
    ''' shows values of the words under the mouse in its DbgFrm.
    ''' </summary>
    Private Sub WaitInBreakpoint(Line As Integer)
        Dim Editor As AddScript = FindEditor()
        If IsNothing(Editor) Then Exit Sub
        NowInBreakpoint = True
        CurBreakpoint = MyBreakPoints.IndexOf(Line)
        Editor.NowInBreakpoint = True
        Editor.StepForward = False
        Editor.PrevBPWord = ""
        Editor.RunScript.Tag = 1
        Editor.RunScript.Enabled = True
        Editor.ScriptText.ReadOnly = True
        Editor.ScriptText.Enabled = True
        If IsNothing(Editor.MyDBG) OrElse Editor.MyDBG.IsDisposed Then
            Editor.MyDBG = New DbgFrm
            Editor.MyDBG.BackLink = Editor
        End If
        If Not Editor.MyDBG.Visible Then Editor.MyDBG.Show(Editor)
        Editor.NumbersBox.Refresh()

        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
            If BreakScript OrElse Editor.IsDisposed Then Exit Do
            If StartFromBreakpoint Then StartFromBreakpoint = False : Exit Do
            If Editor.StepForward Then Editor.StepForward = False : StepByStepMode = True : Exit Do
        Loop

        NowInBreakpoint = False
        If Not Editor.IsDisposed Then
            Editor.NowInBreakpoint = False
            Editor.RunScript.Tag = 0
            Editor.RunScript.Enabled = False
            Editor.ScriptText.Enabled = False
            Editor.NumbersBox.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The open editor window of this script: the one whose ScriptText.Tag is the GUID text the
    ''' engine was made with.
    ''' </summary>
    Private Function FindEditor() As AddScript
        Try
            For Each F As Form In Application.OpenForms
                If TypeOf F Is AddScript Then
                    Dim Editor As AddScript = CType(F, AddScript)
                    If CStr(Editor.ScriptText.Tag) = GUIDText Then Return Editor
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Splits the text at ";" outside quotes. Comments ("//" outside quotes) are cut off and
    ''' every statement is trimmed, so empty and comment lines give empty statements and keep
    ''' the line numbering.
    ''' </summary>
    Private Shared Function SplitStatements(Text As String) As String()
        Dim Res As New List(Of String)
        Dim SB As New System.Text.StringBuilder
        Dim InText As Boolean = False
        For Each C As Char In Text
            If C = """"c Then InText = Not InText
            If C = ";"c AndAlso Not InText Then
                Res.Add(CleanStatement(SB.ToString))
                SB.Clear()
                Continue For
            End If
            SB.Append(C)
        Next
        Res.Add(CleanStatement(SB.ToString))
        Return Res.ToArray
    End Function

    Private Shared Function CleanStatement(Cmd As String) As String
        Dim InText As Boolean = False
        For i As Integer = 0 To Cmd.Length - 2
            If Cmd(i) = """"c Then InText = Not InText
            If Not InText AndAlso Cmd(i) = "/"c AndAlso Cmd(i + 1) = "/"c Then
                Cmd = Cmd.Substring(0, i)
                Exit For
            End If
        Next
        Return Cmd.Trim(" "c, ControlChars.Tab, ControlChars.Cr)
    End Function

    ''' <summary>
    ''' Position of the keyword outside quotes and as a whole word, from Start on; -1 if absent.
    ''' </summary>
    Private Shared Function FindKeyword(Text As String, Word As String, Start As Integer) As Integer
        Dim InText As Boolean = False
        For i As Integer = 0 To Text.Length - Word.Length
            If Text(i) = """"c Then InText = Not InText : Continue For
            If InText OrElse i < Start Then Continue For
            If String.Compare(Text, i, Word, 0, Word.Length, StringComparison.OrdinalIgnoreCase) <> 0 Then Continue For
            If i > 0 AndAlso IsNameChar(Text(i - 1)) Then Continue For
            If i + Word.Length < Text.Length AndAlso IsNameChar(Text(i + Word.Length)) Then Continue For
            Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The leading word of a statement, upper-cased ("" if it starts with no word).
    ''' </summary>
    Private Shared Function StatementWord(Cmd As String) As String
        Dim i As Integer = 0
        Do While i < Cmd.Length AndAlso Char.IsWhiteSpace(Cmd(i))
            i += 1
        Loop
        Dim St As Integer = i
        Do While i < Cmd.Length AndAlso IsNameChar(Cmd(i))
            i += 1
        Loop
        Return Cmd.Substring(St, i - St).ToUpper
    End Function

    ''' <summary>
    ''' A label statement is a name followed by ":", e.g. "NEXT_CLIENT:".
    ''' </summary>
    Private Shared Function IsLabel(Cmd As String) As Boolean
        If Not Cmd.EndsWith(":") Then Return False
        Dim Name As String = Cmd.Substring(0, Cmd.Length - 1).Trim
        If Name.Length = 0 OrElse Char.IsDigit(Name(0)) Then Return False
        For Each C As Char In Name
            If Not IsNameChar(C) Then Return False
        Next
        Return True
    End Function

    Private Shared Function IsNameChar(C As Char) As Boolean
        Return Char.IsLetterOrDigit(C) OrElse C = "_"c
    End Function

End Class
End Namespace
