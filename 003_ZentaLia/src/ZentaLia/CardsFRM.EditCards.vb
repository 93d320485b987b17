' Editing, copying, exporting, filtering and searching of the cards shown in CardsList, where each
' card's fields sit at fixed sub-item columns (login at 1, password at 2, with others read by
' number). Long loops over the selected rows update ToolStripProgressBar1 and pump events every
' few rows. When BreakSQL is found True, the flag is reset and the loop stops early. After a bulk
' edit or a filter change, the list is rebuilt by calling CardsFRM_Shown. The search box waits for
' a pause in typing: FilterTime records the last keystroke and FilterTimer applies MakeFilter once
' a second has passed.
Imports System.ServiceModel, System.ServiceModel.Description
Imports System.Text
Imports MikroTikClassN.MikroTikClass
Imports MySql.Data.MySqlClient
Imports ZentaLia.CoreLib.SQL

Imports ZedGraph
Imports SolvaTro.MySQL


Namespace ZentaLia
Partial Class CardsFRM
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only polled inside the progress checks of the loops below; each time it is seen True it is
    ''' set back to False, so one request cancels only the loop that is running.
    ''' </summary>
    Private BreakSQL As Boolean = False
    Dim CtrlDown As Boolean = False
    ''' <summary>
    ''' DateTime.MaxValue means no search is pending, because Now minus MaxValue is negative and
    ''' never passes the timer's 1000 ms test.
    ''' </summary>
    Private FilterTime As DateTime = DateTime.MaxValue
    Private NowPrintingP As Integer = 0
    Private ColSort As Integer = 0
    Private DirectionSort As Integer = -1
    Private CardsIndixes As New List(Of Integer)
    Private NewCards As New List(Of NewCrendentials)
    Friend NewCardFRM As CreateCards = New CreateCards

    Friend MyPrintInfo As New CardPrintInfo

    ''' <summary>
    ''' Builds one text block per selected card from columns 11, Text, 3, 1 and 2, then column 9 if
    ''' it is not empty, with a blank line after each card; column 3 gets the currency name appended
    ''' only when its Tag is 0.
    ''' </summary>
    Private Function GetSelectedCardsTXT() As String
        On Error Resume Next
        ' Reserves 200 characters per card as a capacity hint only; longer text still grows the
        ' builder.
        Dim T As New StringBuilder(CardsList.SelectedIndices.Count * 200)
        ' Copies the selected indices into an array sized Count-1, so with no selection the array
        ' is empty and the result is an empty string.
        Dim A(CardsList.SelectedIndices.Count - 1) As Integer
        CardsList.SelectedIndices.CopyTo(A, 0)
        For i = 0 To A.Length - 1
            Dim SelectedItem As ListViewItem = CardsList.Items(A(i))
            T.Append(Strings(1051) & SelectedItem.SubItems(11).Text & vbNewLine &
                     Strings(393) & SelectedItem.Text & vbNewLine &
                     Strings(394) & SelectedItem.SubItems(3).Text &
                     If(SelectedItem.SubItems(3).Tag = 0, " " & MyParams.CurrencyName, "") & vbNewLine &
                     Strings(395) & SelectedItem.SubItems(1).Text & vbNewLine &
                     Strings(396) & SelectedItem.SubItems(2).Text & vbNewLine)
            If SelectedItem.SubItems(9).Text.Length > 0 Then
                T.Append(Strings(397) & SelectedItem.SubItems(9).Text & vbNewLine)
            End If
            T.Append(vbNewLine)
            ' Progress and event pumping run on rows 0, 35, 70 and so on; a cancel returns the
            ' text gathered up to that row.
            If i Mod 35 = 0 Then
                ToolStripProgressBar1.Value = i
                If BreakSQL Then
                    BreakSQL = False
                    Return T.ToString
                End If
                Application.DoEvents()
            End If
        Next
        Return T.ToString
    End Function

    ''' <summary>
    ''' Linear scan for the first row whose login and password columns both match exactly, skipping
    ''' the row whose index equals Exclude so a card does not match itself; returns that index or
    ''' -1.
    ''' </summary>
    Friend Function FindCardWithCrendential(Login As String, Pass As String, Exclude As Long) As Long
        On Error Resume Next

        For g = 0 To CardsList.Items.Count - 1
            If CardsList.Items(g).SubItems(1).Text = Login And CardsList.Items(g).SubItems(2).Text = Pass And g <> Exclude Then Return g
        Next
        Return -1
    End Function


    ''' <summary>
    ''' Makes sure SQLobj2 is connected, fills the CardsEdit dialog from the first selected row and,
    ''' on OK, issues one UPDATE per selected row.
    ''' </summary>
    Private Sub ИзменитьToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ИзменитьToolStripMenuItem.Click
        On Error Resume Next
        If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
            SQLobj2 = GetNewSQLConnection(False, ToolStripStatusLabel3)
            If Not SQLobj2.isConnected Then
                MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If

        Dim X As New CardsEdit
        X.ParentFRM = Me
        X.PrintTarifs()

        FillCardSeries(X.Series, Ret, 2)

        ' The dialog shows only the first selected row's values, even when several rows are
        ' selected.
        Dim A As ListViewItem = CardsList.Items(CardsList.SelectedIndices(0))

        X.Par.Text = A.SubItems(4).Tag

        ' Only Tag values 0, 1 and 2 pick a currency entry; any other value leaves -1, so the
        ' combo shows no selection.
        Dim CashIndex As Integer = -1
        Select Case A.SubItems(3).Tag
            Case 0
                CashIndex = 0
            Case 1
                CashIndex = 1
            Case 2
                CashIndex = 2
        End Select
        X.CashNameCombo.SelectedIndex = CashIndex
        X.ToTariff.Text = A.SubItems(9).Text
        X.ToGroup.Text = A.SubItems(10).Text
        X.LoginText.Text = A.SubItems(1).Text
        X.PassText.Text = A.SubItems(2).Text
        X.OnOff.Checked = A.ForeColor = Color.Black
        ' With several rows selected, the login/password panel is disabled and the ChangeMany
        ' flags start False, so a single login and password are never written to every card.
        X.CrendentialsPanel.Enabled = CBool(If(CardsList.SelectedIndices.Count > 1, 0, 1))
        X.Many.Visible = CardsList.SelectedIndices.Count > 1
        X.Many2.Visible = CardsList.SelectedIndices.Count > 1
        X.ChangeMany1 = CardsList.SelectedIndices.Count <= 1
        X.ChangeMany2 = CardsList.SelectedIndices.Count <= 1
        X.Series.Text = A.SubItems(12).Text
        If X.ShowDialog = Windows.Forms.DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            ToolStripProgressBar1.Visible = True
            ' Maximum is Count-1 because that is the last value i reaches in the loop.
            ToolStripProgressBar1.Maximum = CardsList.SelectedIndices.Count - 1
            ToolStripProgressBar1.Value = 0
            ToolStripButton3.Visible = True
            Application.DoEvents()
            Dim TariffGUID As Int64 = 0
            Dim GroupGUID As Int64 = 0

            Dim CardOnOff As Int32 = If(X.OnOff.Checked, 1, 0)

            ' An empty name, or one that FindGroupIndex cannot resolve, leaves GroupGUID at 0; the
            ' tariff below follows the same rule.
            If X.ToGroup.Text.Length > 0 Then
                Dim G As Settings.GroupInfo = FindGroupIndex(X.ToGroup.Text)
                If Not IsNothing(G) Then GroupGUID = G.GUID
            End If

            If X.ToTariff.Text.Length > 0 Then
                Dim tarif As Settings.TarifInfo = FindTarifIndex(X.ToTariff.Text, False, Nothing)

                If Not IsNothing(tarif) Then TariffGUID = tarif.GUID

            End If

            Dim CashIndexN As Int32 = X.CashNameCombo.SelectedIndex

            ' Non-numeric series text is replaced by the first series entry before the implicit
            ' conversion to Int32 on the next line.
            If Not IsNumeric(X.Series.Text) Then X.Series.SelectedIndex = 0

            Dim CardSeries As Int32 = X.Series.Text
            For i = 0 To CardsList.SelectedIndices.Count - 1

                Dim ALP As ListViewItem = CardsList.Items(CardsList.SelectedIndices(i))

                ' Each card is matched in the table by its current login and password, read before
                ' the update, so a credentials change still finds the old row.
                Dim DifLogin As String = ALP.SubItems(1).Text
                Dim DifPass As String = ALP.SubItems(2).Text

                ' Values are escaped by doubling backslashes and then prefixing quotes with a
                ' backslash, so O'Neil becomes O\'Neil inside the quoted SQL string.
                Dim ChP As String = If(X.ChangeMany1, "cardpar='" & X.Par.Text.Replace("\", "\\").Replace("'", "\'") & "',", "")
                ChP &= If(X.ChangeMany2, "series='" & CardSeries & "',", "")
                Dim ChP2 As String
                If X.CrendentialsPanel.Enabled Then
                    ChP2 = " cardlogin = '" & X.LoginText.Text.Replace("\", "\\").Replace("'", "\'") &
                           "', cardpassword = '" & X.PassText.Text.Replace("\", "\\").Replace("'", "\'") & "',"
                Else
                    ChP2 = ""
                End If
                ' Every optional fragment ends in a comma, so the combined text fits directly
                ' before moneytype in the SET list.
                ChP += ChP2

                ' Besides the dialog's values, each update also empties activator and writes the
                ' enabled flag from OnOff.
                SQLobj2.ExecuteSQL("UPDATE cards SET " & ChP & " moneytype='" & CStr(CashIndexN) & "', params = '" & TariffGUID & "', `group` = " & GroupGUID & ", activator = '', isenabled = " & CardOnOff & " WHERE cardlogin='" & DifLogin.Replace("\", "\\").Replace("'", "\'") & "' and cardpassword='" & DifPass.Replace("\", "\\").Replace("'", "\'") & "'", False)
                ' Checked on rows 0, 50, 100 and so on; a cancel exits the loop, and rows already
                ' updated stay changed.
                If i Mod 50 = 0 Then
                    If BreakSQL Then
                        BreakSQL = False
                        Exit For
                    End If
                    ToolStripProgressBar1.Value = i
                    Application.DoEvents()
                End If
            Next
            ToolStripProgressBar1.Visible = False

            ToolStripButton3.Visible = False
            ' Reloads through CardsFRM_Shown and then again through the refresh button's handler,
            ' which also repaints the list.
            CardsFRM_Shown(Me, Nothing)
            ToolStripButton2_Click_1(Me, Nothing)
            Cursor = Cursors.Default
        End If
    End Sub

    Private SeriesFilter As New List(Of Integer)
    Private SellPointsFilter As New List(Of Int64)
    ''' <summary>
    ''' The three filter items behave like a radio group that still toggles; unchecking the only
    ''' checked item checks this one again. This item always stores filter index 0.
    ''' </summary>
    Friend Sub ВсеКартыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВсеКартыToolStripMenuItem.Click
        ВсеКартыToolStripMenuItem.Checked = Not ВсеКартыToolStripMenuItem.Checked
        If ВсеКартыToolStripMenuItem.Checked Then
            НеиспользованныеToolStripMenuItem.Checked = False
            ИспользованныеToolStripMenuItem.Checked = False
        Else
            If Not НеиспользованныеToolStripMenuItem.Checked And Not ИспользованныеToolStripMenuItem.Checked Then
                ВсеКартыToolStripMenuItem.Checked = True
            End If
        End If
        MyParams.CardsConfig.CardFltInd = 0

        CardsFRM_Shown(Me, Nothing)
        CardsList.Refresh()
    End Sub

    Friend Sub НеиспользованныеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НеиспользованныеToolStripMenuItem.Click
        НеиспользованныеToolStripMenuItem.Checked = Not НеиспользованныеToolStripMenuItem.Checked
        If НеиспользованныеToolStripMenuItem.Checked Then
            ВсеКартыToolStripMenuItem.Checked = False
            ИспользованныеToolStripMenuItem.Checked = False
        Else
            If Not НеиспользованныеToolStripMenuItem.Checked And Not ИспользованныеToolStripMenuItem.Checked Then
                ВсеКартыToolStripMenuItem.Checked = True
            End If
        End If
        ' Stores 1 while this item is checked and 0 once it falls back to the all-cards item; the
        ' next handler uses 2 in the same way.
        MyParams.CardsConfig.CardFltInd = If(НеиспользованныеToolStripMenuItem.Checked, 1, 0)

        CardsFRM_Shown(Me, Nothing)
        CardsList.Refresh()

    End Sub

    Friend Sub ИспользованныеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИспользованныеToolStripMenuItem.Click
        ИспользованныеToolStripMenuItem.Checked = Not ИспользованныеToolStripMenuItem.Checked
        If ИспользованныеToolStripMenuItem.Checked Then
            ВсеКартыToolStripMenuItem.Checked = False
            НеиспользованныеToolStripMenuItem.Checked = False
        Else
            If Not НеиспользованныеToolStripMenuItem.Checked And Not ИспользованныеToolStripMenuItem.Checked Then
                ВсеКартыToolStripMenuItem.Checked = True
            End If
        End If
        MyParams.CardsConfig.CardFltInd = If(ИспользованныеToolStripMenuItem.Checked, 2, 0)

        CardsFRM_Shown(Me, Nothing)
        CardsList.Refresh()

    End Sub

    Private Sub ToolStripSplitButton1_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSplitButton1.ButtonClick
        ToolStripSplitButton1.ShowDropDown()
    End Sub


    Private Sub ToolStripButton2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        CardsFRM_Shown(Me, Nothing)
        CardsList.Refresh()
    End Sub

    ''' <summary>
    ''' While ToolStripButton3 is visible, as it is during a bulk edit, the first five toolbar items
    ''' are disabled.
    ''' </summary>
    Private Sub ToolStripButton3_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton3.VisibleChanged
        On Error Resume Next
        For i = 0 To 4
            ToolStrip1.Items(i).Enabled = Not sender.visible
        Next
    End Sub

    ''' <summary>
    ''' Clears the placeholder text Strings(127) on focus and sets NeedSelectFilter so the next
    ''' timer tick selects the box's text.
    ''' </summary>
    Private Sub ToolStripTextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBOX.GotFocus
        On Error Resume Next
        NeedSelectFilter = True
        If sender.text = Strings(127) Then
            sender.text = ""
            sender.forecolor = System.Drawing.Color.Black

        End If
    End Sub

    Private Sub ToolStripTextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchBOX.KeyDown
        On Error Resume Next
        ' The Down arrow applies the filter at once and moves focus into the list.
        If e.KeyCode = Keys.Down Then
            FilterTime = DateTime.MaxValue
            MakeFilter()
            CardsList.Focus()
            Exit Sub
        End If
        ' Enter filters at once; any other key, Escape included, restarts the one-second wait, so
        ' after Escape the filter runs again on a later tick.
        If e.KeyCode = Keys.Enter Then
            FilterTime = DateTime.MaxValue
            MakeFilter()
        Else
            FilterTime = Now()
        End If
        If e.KeyCode = Keys.Escape Then
            SearchBOX.Text = ""
            MakeFilter()
        End If

    End Sub

    ''' <summary>
    ''' Puts the grey placeholder back when the box is left empty.
    ''' </summary>
    Private Sub ToolStripTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBOX.LostFocus
        On Error Resume Next
        If sender.text = "" Then
            sender.text = Strings(127)
            sender.forecolor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ControlDarkDark)

        End If
    End Sub

    Private Sub FilterTimer_Tick(sender As Object, e As EventArgs) Handles FilterTimer.Tick
        On Error Resume Next
        ' If the last key came at 10:00:00.000 and a tick runs at 10:00:01.200, 1200 ms exceeds
        ' 1000, so the filter runs and FilterTime resets, keeping it to one run.
        Dim t As TimeSpan = Now() - FilterTime
        If t.TotalMilliseconds > 1000 Then
            FilterTime = DateTime.MaxValue
            MakeFilter()
            SearchBOX.Focus()
        End If
        If NeedSelectFilter Then
            NeedSelectFilter = False
            SearchBOX.SelectAll()
        End If
    End Sub


    Private Sub CardsList_DoubleClick(sender As Object, e As EventArgs) Handles CardsList.DoubleClick
        ИзменитьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ПечатьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПечатьToolStripMenuItem.Click
        ToolStripButton4_Click(Me, Nothing)

    End Sub

    ''' <summary>
    ''' A seven-element array, indices 0 to 6.
    ''' </summary>
    Private BaseItems() As Object = New Object(6) {}

    Friend Sub New()
        ' Translations are read before InitializeComponent runs, and double buffering is switched
        ' on for CardsList afterwards.
        SLC.ReadTranslation(Me)
        ' This call is required by the designer.
        InitializeComponent()
        components_ = components
        ' Add any initialization after the InitializeComponent() call.

        EnableDoubleBuffer(CardsList)
    End Sub

    ''' <summary>
    ''' Each selection-dependent menu item is disabled when no row is selected.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Dim N As Boolean = CardsList.SelectedIndices.Count <> 0
        ИзменитьToolStripMenuItem.Enabled = N
        УдалитьToolStripMenuItem.Enabled = N
        ВExcelToolStripMenuItem.Enabled = N
        ToolStripMenuItem5.Enabled = N
        КопироватьToolStripMenuItem.Enabled = N
        ПечатьToolStripMenuItem.Enabled = N
        ВыбратьПунктПродажиToolStripMenuItem.Enabled = N
    End Sub

    Private Sub КопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьToolStripMenuItem.Click
        On Error Resume Next
        ' Copies the same text that GetSelectedCardsTXT builds, replacing whatever was on the
        ' clipboard.
        Clipboard.Clear()
        Clipboard.SetText(GetSelectedCardsTXT)
    End Sub

    Private Sub ВExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВExcelToolStripMenuItem.Click
        On Error Resume Next
        ' Writes the export and then calls CleanExcelUp; any error in either step is ignored by On
        ' Error Resume Next.
        WriteExcel()
        CleanExcelUp()
    End Sub


End Class
End Namespace
