' Manages a window over a `cards` table of login and password cards, with batch creation, batch
' deletion and a serialized print layout. CardPrintConfig flattens `MyPrintInfo` into one
' delimited string and reads it back in the same element order. NewCard_Click takes its settings
' from `NewCardFRM`, finds the next card number and generates logins that don't collide with
' `DontCreate`. It sends INSERTs in groups of 25 through `SQLobj2` and can then print the new
' cards. Deletion follows the same batching and progress pattern, and both paths poll `BreakSQL`
' and rerun `CardsFRM_Shown` afterwards.
Imports ZentaLia.Core.FindIndexCore
Imports ZentaLia.Classes
Imports ZentaLia.Settings

Namespace ZentaLia
    Partial Friend Class CardsFRM
        Inherits System.Windows.Forms.Form


        Friend Property CardPrintConfig As String
            Get
                ' Under Resume Next, an Append whose expression throws is skipped entirely, so
                ' that element's part is missing and every later part moves down one index when
                ' Set reads it back.
                On Error Resume Next
                Dim sb As New System.Text.StringBuilder
                With MyPrintInfo
                    ' Style packs the font flags as Bold 1, Italic 2, Underline 4 and Strikeout 8,
                    ' the same bits as FontStyle. A bold, underlined font writes 5.
                    sb.Append(CStr(.CardNPoint.X) & "||" & CStr(.CardNPoint.Y) & "||" & CStr(.CardNVisible) & "||" & .CardNFont.Name & "||" & CStr(.CardNFont.Size) & "||" &
                              CStr(If(.CardNFont.Bold, 1, 0) + If(.CardNFont.Italic, 2, 0) + If(.CardNFont.Strikeout, 8, 0) + If(.CardNFont.Underline, 4, 0)) & "||" & CStr(.CardNColor.ToArgb) & "||" & .CardNText & "/*\")
                    sb.Append(CStr(.NominalPoint.X) & "||" & CStr(.NominalPoint.Y) & "||" & CStr(.NominalVisible) & "||" & .NominalFont.Name & "||" & CStr(.NominalFont.Size) & "||" &
                              CStr(If(.NominalFont.Bold, 1, 0) + If(.NominalFont.Italic, 2, 0) + If(.NominalFont.Strikeout, 8, 0) + If(.NominalFont.Underline, 4, 0)) & "||" & CStr(.NominalColor.ToArgb) & "||" & .NominalText & "/*\")
                    sb.Append(CStr(.LoginPoint.X) & "||" & CStr(.LoginPoint.Y) & "||" & CStr(.LoginVisible) & "||" & .LoginFont.Name & "||" & CStr(.LoginFont.Size) & "||" &
                              CStr(If(.LoginFont.Bold, 1, 0) + If(.LoginFont.Italic, 2, 0) + If(.LoginFont.Strikeout, 8, 0) + If(.LoginFont.Underline, 4, 0)) & "||" & CStr(.LoginColor.ToArgb) & "||" & .LoginText & "/*\")
                    sb.Append(CStr(.PasswordPoint.X) & "||" & CStr(.PasswordPoint.Y) & "||" & CStr(.PasswordVisible) & "||" & .PasswordFont.Name & "||" & CStr(.PasswordFont.Size) & "||" &
                              CStr(If(.PasswordFont.Bold, 1, 0) + If(.PasswordFont.Italic, 2, 0) + If(.PasswordFont.Strikeout, 8, 0) + If(.PasswordFont.Underline, 4, 0)) & "||" & CStr(.PasswordColor.ToArgb) & "||" & .PasswordText & "/*\")
                    sb.Append(CStr(.TarifPoint.X) & "||" & CStr(.TarifPoint.Y) & "||" & CStr(.TarifVisible) & "||" & .TarifFont.Name & "||" & CStr(.TarifFont.Size) & "||" &
                              CStr(If(.TarifFont.Bold, 1, 0) + If(.TarifFont.Italic, 2, 0) + If(.TarifFont.Strikeout, 8, 0) + If(.TarifFont.Underline, 4, 0)) & "||" & CStr(.TarifColor.ToArgb) & "||" & .TarifText & "/*\")
                    ' The five value elements, parts 5 to 9, stop after the colour and carry no
                    ' text field.
                    sb.Append(CStr(.CardNValuePoint.X) & "||" & CStr(.CardNValuePoint.Y) & "||" & CStr(.CardNValueVisible) & "||" & .CardNValueFont.Name & "||" & CStr(.CardNValueFont.Size) & "||" &
                              CStr(If(.CardNValueFont.Bold, 1, 0) + If(.CardNValueFont.Italic, 2, 0) + If(.CardNValueFont.Strikeout, 8, 0) + If(.CardNValueFont.Underline, 4, 0)) & "||" & CStr(.CardNValueColor.ToArgb) & "/*\")
                    sb.Append(CStr(.NominalValuePoint.X) & "||" & CStr(.NominalValuePoint.Y) & "||" & CStr(.NominalValueVisible) & "||" & .NominalValueFont.Name & "||" & CStr(.NominalValueFont.Size) & "||" &
                              CStr(If(.NominalValueFont.Bold, 1, 0) + If(.NominalValueFont.Italic, 2, 0) + If(.NominalValueFont.Strikeout, 8, 0) + If(.NominalValueFont.Underline, 4, 0)) & "||" & CStr(.NominalValueColor.ToArgb) & "/*\")
                    sb.Append(CStr(.LoginValuePoint.X) & "||" & CStr(.LoginValuePoint.Y) & "||" & CStr(.LoginValueVisible) & "||" & .LoginValueFont.Name & "||" & CStr(.LoginValueFont.Size) & "||" &
                              CStr(If(.LoginValueFont.Bold, 1, 0) + If(.LoginValueFont.Italic, 2, 0) + If(.LoginValueFont.Strikeout, 8, 0) + If(.LoginValueFont.Underline, 4, 0)) & "||" & CStr(.LoginValueColor.ToArgb) & "/*\")
                    sb.Append(CStr(.PasswordValuePoint.X) & "||" & CStr(.PasswordValuePoint.Y) & "||" & CStr(.PasswordValueVisible) & "||" & .PasswordValueFont.Name & "||" & CStr(.PasswordValueFont.Size) & "||" &
                              CStr(If(.PasswordValueFont.Bold, 1, 0) + If(.PasswordValueFont.Italic, 2, 0) + If(.PasswordValueFont.Strikeout, 8, 0) + If(.PasswordValueFont.Underline, 4, 0)) & "||" & CStr(.PasswordValueColor.ToArgb) & "/*\")
                    sb.Append(CStr(.TarifValuePoint.X) & "||" & CStr(.TarifValuePoint.Y) & "||" & CStr(.TarifValueVisible) & "||" & .TarifValueFont.Name & "||" & CStr(.TarifValueFont.Size) & "||" &
                              CStr(If(.TarifValueFont.Bold, 1, 0) + If(.TarifValueFont.Italic, 2, 0) + If(.TarifValueFont.Strikeout, 8, 0) + If(.TarifValueFont.Underline, 4, 0)) & "||" & CStr(.TarifValueColor.ToArgb) & "/*\")
                End With
                Return sb.ToString
            End Get
            Set(value As String)
                ' Each "/*\" part is read back into MyPrintInfo in the order Get writes them; a part
                ' that is missing or does not parse leaves that element as it was.
                Dim Parts() As String = Split(value, "/*\")
                With MyPrintInfo
                    ' The indexes must match the Append order in Get. The value elements pass
                    ' Nothing for the text because Get writes none for them.
                    ReadPrintItem(Parts, 0, .CardNPoint, .CardNVisible, .CardNFont, .CardNColor, .CardNText)
                    ReadPrintItem(Parts, 1, .NominalPoint, .NominalVisible, .NominalFont, .NominalColor, .NominalText)
                    ReadPrintItem(Parts, 2, .LoginPoint, .LoginVisible, .LoginFont, .LoginColor, .LoginText)
                    ReadPrintItem(Parts, 3, .PasswordPoint, .PasswordVisible, .PasswordFont, .PasswordColor, .PasswordText)
                    ReadPrintItem(Parts, 4, .TarifPoint, .TarifVisible, .TarifFont, .TarifColor, .TarifText)
                    ReadPrintItem(Parts, 5, .CardNValuePoint, .CardNValueVisible, .CardNValueFont, .CardNValueColor, Nothing)
                    ReadPrintItem(Parts, 6, .NominalValuePoint, .NominalValueVisible, .NominalValueFont, .NominalValueColor, Nothing)
                    ReadPrintItem(Parts, 7, .LoginValuePoint, .LoginValueVisible, .LoginValueFont, .LoginValueColor, Nothing)
                    ReadPrintItem(Parts, 8, .PasswordValuePoint, .PasswordValueVisible, .PasswordValueFont, .PasswordValueColor, Nothing)
                    ReadPrintItem(Parts, 9, .TarifValuePoint, .TarifValueVisible, .TarifValueFont, .TarifValueColor, Nothing)
                End With
            End Set
        End Property

        Private Sub NewCard_Click(sender As System.Object, e As System.EventArgs) Handles NewCard.Click
            Try
                ' A new connection is requested when none exists or the current one is
                ' disconnected. If it still isn't connected, the user is warned and nothing is
                ' created.
                If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                    SQLobj2 = GetNewSQLConnection(False, ToolStripStatusLabel3)
                    If Not SQLobj2.isConnected Then
                        MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                End If
                NewCardFRM.ParentFRM = Me
                NewCardFRM.MaxCardNum.Text = CStr(MyParams.CardsConfig.LastCardNumber)
                NewCardFRM.ShowDialog()
                ' The dialog's outcome is read from its Tag, not from ShowDialog's return value. A
                ' Tag left as Nothing converts to DialogResult.None, which counts as cancel.
                If CType(NewCardFRM.Tag, DialogResult) <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                ToolStripProgressBar1.Visible = True
                ' A non-numeric count throws here and lands in the Catch, which restores the UI.
                ToolStripProgressBar1.Maximum = CInt(NewCardFRM.CardsN.Text)
                ToolStripProgressBar1.Value = 0
                ToolStripButton3.Visible = True
                ' DoEvents lets pending window messages run, here and inside the loop, so the
                ' progress display repaints and UI events can be handled during a long batch.
                System.Windows.Forms.Application.DoEvents()
                ' Cleared before the run so a flag left set earlier can't stop this batch at its
                ' first card.
                BreakSQL = False
                If Not IsNumeric(NewCardFRM.Series.Text) Then
                    ' The series text is later concatenated unquoted into SQL and passed to CInt,
                    ' so a non-numeric entry falls back to the first list item. If that item is
                    ' also non-numeric, CInt throws into the Catch.
                    NewCardFRM.Series.SelectedIndex = 0
                End If

                ' Only the first column of the first row is used. Num starts at one past the
                ' highest stored number in the series, raised to MaxCardNum if that is larger. For
                ' example, max 120 with MaxCardNum 100 gives 121, and with MaxCardNum 150 it gives
                ' 150.
                Dim MaxCardNumber As Object = SQLobj2.ReadSQLQuery("SELECT MAX(`cardno`) FROM `cards` WHERE `series`=" & NewCardFRM.Series.Text)
                Dim Num As Integer = CInt(MyParams.CardsConfig.LastCardNumber)
                ' When the query returns Nothing, Num keeps LastCardNumber. When it returns a
                ' non-numeric value, such as NULL for an empty series, Num takes MaxCardNum.
                If Not IsNothing(MaxCardNumber) Then
                    If IsNumeric(MaxCardNumber(0)(0)) Then
                        Num = MaxCardNumber(0)(0) + 1
                        If CLng(NewCardFRM.MaxCardNum.Text) > Num Then
                            Num = CInt(NewCardFRM.MaxCardNum.Text)
                        End If
                    Else
                        Num = CInt(NewCardFRM.MaxCardNum.Text)
                    End If
                End If

                Dim LoginLen As Integer
                Dim PassLen As Integer
                Dim Series As Integer
                Dim Tarif As Long = 0
                Dim TarifName As String = ""
                Dim Group As Long = 0
                Dim GroupName As String = ""
                LoginLen = CInt(NewCardFRM.LoginLen.Text)
                PassLen = CInt(NewCardFRM.PassLen.Text)
                Series = CInt(NewCardFRM.Series.Text)
                ' A tariff or group is applied only when the combo text differs from Strings(372)
                ' and the lookup finds an object. Otherwise the id stays 0 and the name stays
                ' empty.
                If NewCardFRM.ToTarif.Text <> Strings(372) Then
                    Dim TarifObj = FindIndexCore.FindTarifIndex(NewCardFRM.ToTarif.Text, False, Nothing)
                    If Not IsNothing(TarifObj) Then
                        Tarif = TarifObj.GUID
                        TarifName = TarifObj.Name
                    End If
                End If
                If NewCardFRM.ToGroup.Text <> Strings(372) Then
                    Dim GroupObj = FindIndexCore.FindGroupIndex(NewCardFRM.ToGroup.Text)
                    If Not IsNothing(GroupObj) Then
                        Group = GroupObj.GUID
                        GroupName = GroupObj.Name
                    End If
                End If
                ' iLastCard starts at MaxCardNum and is raised to the largest numeric first column
                ' in Ret. Each Ret row's second column goes into DontCreate, so those logins are
                ' never generated again.
                Dim iLastCard As Long = CLng(NewCardFRM.MaxCardNum.Text)
                MyParams.CardsConfig.LastCardNumber = CLng(NewCardFRM.MaxCardNum.Text)
                Dim DontCreate As New List(Of String)
                If Not IsNothing(Ret) Then
                    For n As Long = 0 To Ret.Count - 1
                        If IsNumeric(Ret(n)(0)) Then
                            If Ret(n)(0) > iLastCard Then
                                iLastCard = Ret(n)(0)
                            End If
                        End If
                        DontCreate.Add(Ret(n)(1))
                    Next
                End If
                ' If iLastCard is 0 or less, LastCardNumber keeps the MaxCardNum value set just
                ' above.
                If iLastCard > 0 Then
                    MyParams.CardsConfig.LastCardNumber = iLastCard
                End If
                ' The combo's index is stored as the card kind. Index 1 is treated as a time card
                ' when building print credentials.
                Dim IsTimeCard As Integer = NewCardFRM.CashNameCombo.SelectedIndex
                Dim CardLimit As String
                Dim CardsPrinted As Integer
                ' CardLimit is "0" when ParN is disabled. It is written twice per row: once quoted
                ' as typed, and once as a bare numeric literal with commas turned into dots.
                CardLimit = CStr(If(NewCardFRM.ParN.Enabled, NewCardFRM.ParN.Text, CStr(0)))
                CardsPrinted = If(NewCardFRM.OnOff.Checked = True, 1, 0)
                NewCards.Clear()
                NewCards.Clear()
                Dim CountDrops As Integer = 0

                Dim BackQuery As New System.Text.StringBuilder
                Dim CountCards As Integer = 0
                For i As Integer = 1 To CInt(NewCardFRM.CardsN.Text)
                    ' This value, generated with PassLen characters, fills the second column.
                    ' Backslashes are escaped before quotes so the backslash added for a quote
                    ' isn't doubled.
                    Dim login = GetRandomString(PassLen, MyParams.CharsToLogin2).Replace("\", "\\").Replace("'", "\'")
                    Dim newlogin As String
                    ' Draws logins until one is absent from DontCreate. CountDrops counts
                    ' collisions across the whole batch, not per card, so 10,000 collisions in
                    ' total end the run. The lookup scans the list linearly.
                    Do
                        newlogin = GetRandomString(LoginLen, MyParams.CharsToLogin2).Replace("\", "\\").Replace("'", "\'")
                        If DontCreate.IndexOf(newlogin) > -1 Then
                            If CountDrops > 9999 Then
                                GoTo ExitFor
                            Else
                                CountDrops += 1
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                    DontCreate.Add(newlogin)
                    ' The column order here is positional, so it must match the table's column
                    ' order.
                    BackQuery.Append("INSERT INTO cards VALUES ('" &
                            newlogin & "','" &
                            login & "','" & CardLimit & "','" &
                       "0001-01-01 00:00:00','" &
                            Now.ToString("yyyy-MM-dd HH:mm:ss") & " '," & IsTimeCard & ",'','" &
                            Tarif & "', " &
                            Num & "," & CardLimit.Replace(",", ".") & "," &
                            CardsPrinted & ",0," & Series & "," &
                            Group & ");" & vbCrLf)
                    CountCards += 1
                    ' Sends 25 INSERT statements per ExecuteSQL call. For 60 cards, two batches go
                    ' inside the loop and the last 10 are sent after it.
                    If CountCards >= 25 Then
                        SQLobj2.ExecuteSQL(BackQuery.ToString, False)
                        BackQuery.Length = 0
                        CountCards = 0
                    End If

                    ' NewCards is filled only when printing after creation is checked. The print
                    ' step below uses the same check.
                    If NewCardFRM.PrintAfterCreate.Checked Then
                        NewCards.Add(New NewCrendentials(newlogin, login, If(IsTimeCard = 1, SpanDate(CSng(CardLimit)), CardLimit), CStr(IsTimeCard),
                                                         TarifName, CStr(MyParams.CardsConfig.LastCardNumber), IsTimeCard = 1, CStr(Group)))
                    End If
                    ' Two counters advance per card: LastCardNumber, which goes to the print
                    ' credentials, and Num, which goes into the card-number column.
                    MyParams.CardsConfig.LastCardNumber += 1
                    Num += 1
                    ' Checked after each card. Unlike the collision limit, the inserts still
                    ' buffered are sent before leaving the loop.
                    If BreakSQL Then
                        BreakSQL = False
                        SQLobj2.ExecuteSQL(BackQuery.ToString, False)
                        GoTo ExitFor
                    End If
                    ' The progress bar and message pump are updated every 35 cards, not on every
                    ' card, to keep the loop fast.
                    If i Mod 35 = 0 Then
                        ToolStripProgressBar1.Value = i
                        Windows.Forms.Application.DoEvents()
                    End If
                Next
                ' Sends the remaining statements, up to 24. When CardsN is a multiple of 25 this
                ' sends an empty string.
                SQLobj2.ExecuteSQL(BackQuery.ToString, False)

' Every exit path reaches here: normal end, the collision limit and the break flag. The UI is
' restored and the Shown handler is rerun directly.
ExitFor:
                ToolStripStatusLabel3.Text = SQLobj2.SQL_Status
                ToolStripProgressBar1.Visible = False
                ToolStripButton3.Visible = False
                CardsFRM_Shown(Me, Nothing)
                Windows.Forms.Application.DoEvents()
                If NewCardFRM.PrintAfterCreate.Checked Then
                    ' Printing runs only after the user confirms the printer dialog, using the
                    ' chosen printer settings.
                    If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        PrintDocument1.DocumentName = My.Application.Info.AssemblyName
                        PrintDocument1.PrinterSettings = PrintDialog1.PrinterSettings
                        PrintDocument1.Print()
                    End If
                End If

                Me.Cursor = Cursors.Default
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
                ToolStripProgressBar1.Visible = False
                ToolStripButton3.Visible = False
                Me.Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Menu entry for the same action; the handler ignores its arguments.
        ''' </summary>
        Private Sub НоваяКарточкаToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles НоваяКарточкаToolStripMenuItem.Click
            NewCard_Click(Me, Nothing)
        End Sub

        ''' <summary>
        ''' Deletes the selected rows by the login in each row's second column. Under Resume Next,
        ''' any failing statement is skipped and the method carries on.
        ''' </summary>
        Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs)
            On Error Resume Next
            If CardsList.SelectedIndices.Count = 0 Then
                MsgBox(Strings(123), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, ToolStripStatusLabel3)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End If
            If MsgBox(Strings(124), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.Cursor = Cursors.WaitCursor
                ToolStripProgressBar1.Visible = True
                ' The maximum is Count - 1 because progress is set from the zero-based index i.
                ToolStripProgressBar1.Maximum = CardsList.SelectedIndices.Count - 1
                ToolStripProgressBar1.Value = 0
                ToolStripButton3.Visible = True
                CardsList.Enabled = False
                Windows.Forms.Application.DoEvents()
                ' The selected indexes are copied into t so the loop reads a fixed snapshot. The
                ' list is disabled during the run.
                Dim t(CardsList.SelectedIndices.Count - 1) As Integer
                CardsList.SelectedIndices.CopyTo(t, 0)
                Dim BackupQuery As New System.Text.StringBuilder
                Dim CountCards As Integer = 0
                For i As Integer = 0 To CardsList.SelectedIndices.Count - 1
                    ' The login is escaped the same way as on insert, backslashes before quotes.
                    BackupQuery.Append("DELETE FROM cards WHERE cardlogin='" & CardsList.Items(t(i)).SubItems(1).Text.Replace("\", "\\").Replace("'", "\'") & "';" & vbCrLf)
                    CountCards += 1
                    If CountCards >= 25 Then
                        SQLobj2.ExecuteSQL(BackupQuery.ToString, False)
                        BackupQuery.Length = 0
                        CountCards = 0
                    End If
                    ' On a break, the DELETE statements still buffered, up to 24, are not sent,
                    ' because the jump skips the final ExecuteSQL.
                    If BreakSQL Then
                        BreakSQL = False
                        GoTo ExitFor
                    End If
                    If i Mod 35 = 0 Then
                        ToolStripProgressBar1.Value = i
                        Windows.Forms.Application.DoEvents()
                    End If
                Next
                SQLobj2.ExecuteSQL(BackupQuery.ToString, False)
ExitFor:
                ToolStripStatusLabel3.Text = SQLobj2.SQL_Status
                ToolStripProgressBar1.Visible = False
                ToolStripButton3.Visible = False
                CardsList.Enabled = True
                CardsFRM_Shown(Me, Nothing)
                CardsList.SelectedIndices.Clear()
                Me.Cursor = Cursors.Default
            End If
        End Sub

        ''' <summary>
        ''' Menu entry for the deletion routine, which has no Handles clause of its own.
        ''' </summary>
        Private Sub УдалитьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles УдалитьToolStripMenuItem.Click
            ToolStripButton1_Click(Me, Nothing)
        End Sub

        Private Sub CardsFRM_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
            ' The form is disabled or enabled on every activation according to the shared
            ' Core.Locked flag.
            Me.Enabled = Not Core.Locked
        End Sub

        Private Sub CardsFRM_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            On Error Resume Next
            ' Removes this window from the main form's list of open card windows, then forces a
            ' full garbage collection.
            Core.MainFRM.CardsWindows.Remove(Me)
            GC.Collect(GC.MaxGeneration)
        End Sub

        Private Sub CardsFRM_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
            On Error Resume Next
            ' Sums the widths of visible toolbar items up to the first item whose name contains
            ' "PROGRESS". The bar gets the rest, less ToolStripButton3's width and a 45-pixel
            ' margin. For example, width 800, items 300 and a 25-pixel button give 430.
            Dim widt As Integer = 0
            For i As Integer = 0 To ToolStrip1.Items.Count - 1
                If ToolStrip1.Items(i).Name.ToUpper.Contains("PROGRESS") Then Exit For
                If ToolStrip1.Items(i).Visible Then widt += ToolStrip1.Items(i).Width
            Next
            ToolStripProgressBar1.Width = Width - ToolStripButton3.Width - widt - 45
        End Sub

    End Class
End Namespace
