' Backs the tariff, script, network-list, SMS-card and service pages of the group form. Edit
' actions open modal dialogs (LanFRM, AddScript, MailConfig, SMS_Sheduler) filled from the
' selected row and from the matching MyParams entry. Tariff reordering and copying change
' MyParams.Tarifs directly and then refresh the virtual TarifsList. Script actions look up
' MyParams.ScriptsList by selected row index and run copies through ScriptEngine. NowBlockedWindow
' is set to True only while a LAN or script dialog is open.
Imports System.Text
Imports System.Threading

Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the LAN dialog for the selected row, or for CurLan when nothing is selected; a
    ''' selection always wins over CurLan. On Error Resume Next means a bad row or a malformed tag
    ''' skips the failing step and continues instead of aborting.
    ''' </summary>
    Public Sub EditLan(Optional ByVal CurLan As ListViewItem = Nothing)
        On Error Resume Next
        If LansList.SelectedIndices.Count = 0 And IsNothing(CurLan) Then Exit Sub
        Dim ChangeLan As New LanFRM
        ChangeLan.OKButton.Text = Strings(592)
        ChangeLan.CButton.Text = Strings(87)
        ' Tag is set to 1 and BackLink to LansList before showing, so the dialog can tell this
        ' call apart from a new entry and can write back to the list.
        ChangeLan.Tag = 1
        ChangeLan.BackLink = LansList

        Dim Cur As ListViewItem
        If LansList.SelectedIndices.Count > 0 Then
            Cur = LansList.Items(LansList.SelectedIndices(0))
        Else
            Cur = CurLan
        End If

        ' NameText.Tag keeps the original name, so the dialog still has it after the user edits
        ' the text.
        ChangeLan.NameText.Tag = Cur.Text
        ChangeLan.NameText.Text = Cur.Text
        ' The two fixed entries get a restricted editor: "BadHosts" keeps its name and address
        ' list read-only, and "WhiteHosts" keeps its name and is pre-linked to the GUID of every
        ' connection in MyParams.ConnectParams.
        If ChangeLan.NameText.Text = "BadHosts" Then
            ChangeLan.NoHighLight = True
            ChangeLan.NameText.Enabled = False
            ChangeLan.LansList.ReadOnly = True
            ChangeLan.UseTrafficCost.Enabled = False
        ElseIf ChangeLan.NameText.Text = "WhiteHosts" Then
            ChangeLan.NameText.Enabled = False
            ChangeLan.GroupBox4.Enabled = False
            ChangeLan.LinkedToTik.Clear()
            For i = 0 To MyParams.ConnectParams.Count - 1
                ChangeLan.LinkedToTik.Add(MyParams.ConnectParams.Item(i).GUID)
            Next
        End If
        ChangeLan.LansList.Tag = Cur.Tag
        ' SubItem 1's Tag holds five "||"-separated fields in a fixed order: the traffic-cost
        ' flag, Rx correction, Tx correction, Rx traffic correction and Tx traffic correction. For
        ' example, "True||2||3||0||0" checks UseTrafficCost and sets Rx to 2 and Tx to 3.
        Dim SubValues() As String = Split(CStr(Cur.SubItems.Item(1).Tag), "||")
        ChangeLan.UseTrafficCost.Checked = SubValues(0)
        ChangeLan.RxCorrection.Text = SubValues(1)
        ChangeLan.TxCorrection.Text = SubValues(2)
        ChangeLan.RxTrafCorrection.Text = SubValues(3)
        ChangeLan.TxTrafCorrection.Text = SubValues(4)
        ' Indexes MyParams.LansList by the row position, so list rows must stay in the same order
        ' as MyParams.LansList.
        ChangeLan.LinkedToTik.AddRange(MyParams.LansList(Cur.Index).LinkedToTik)
        ChangeLan.NameText.Select()
        ChangeLan.Text = Strings(89) & " - " & Cur.Text
        ' NowBlockedWindow is True only while the modal dialog is open and is cleared as soon as
        ' ShowDialog returns.
        NowBlockedWindow = True
        ChangeLan.ShowDialog()
        NowBlockedWindow = False
        ChangeLan.Dispose() : ChangeLan = Nothing
    End Sub

    ''' <summary>
    ''' Opens the script editor for the first selected row, loading period, text, GUID, enabled flag
    ''' and IgnoreErrors from the MyParams.ScriptsList entry whose GUID matches the row's Tag.
    ''' </summary>
    Private Sub EditScript()
        On Error Resume Next
        If ScriptsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim ChangeScripts As New AddScript
        ChangeScripts.Button3.Text = Strings(592)
        ChangeScripts.CButton.Text = Strings(87)
        ChangeScripts.Tag = 1
        ChangeScripts.BackLink = ScriptsList
        Dim Cur As ListViewItem = ScriptsList.Items(ScriptsList.SelectedIndices(0))
        ' The interval box's Tag carries the original script name, while NameText.Tag and
        ' ScriptBox.Tag carry the row's GUID.
        ChangeScripts.TimeSheduler.IntervalText.Tag = Cur.Text
        ChangeScripts.NameText.Tag = Cur.Tag
        ChangeScripts.NameText.Text = Cur.Text
        NowBlockedWindow = True
        Dim i As Long = FindScriptFromGUID(CLng(Cur.Tag))
        ' When no script matches the GUID, no dialog is shown, but the blocking flag is still
        ' reset and the form disposed.
        If i > -1 Then
            ChangeScripts.TimeSheduler.IntervalText.Text = CStr(MyParams.ScriptsList(i).Sheduler.Period)
            ChangeScripts.ScriptText.Text = MyParams.ScriptsList(i).Text
            ChangeScripts.ScriptText.Tag = MyParams.ScriptsList(i).GUID
            ChangeScripts.TimeSheduler.OnOff.Checked = MyParams.ScriptsList(i).Sheduler.Enabled
            ChangeScripts.IgnoreErrors = MyParams.ScriptsList(i).IgnoreErrors
            ChangeScripts.Text = Strings(596) & " - " & Cur.Text
            ChangeScripts.ScriptText.Focus()
            ChangeScripts.Tag = 1
            ChangeScripts.ScriptBox.Tag = Cur.Tag
            ChangeScripts.ShowDialog()
        End If
        NowBlockedWindow = False
        ChangeScripts.Dispose() : ChangeScripts = Nothing
    End Sub

    Private Sub GRPForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        ' Removes this form's BackLink entry from GRPForm_BG once the window closes.
        GRPForm_BG.Remove(BackLink)
    End Sub

    Private Sub ToolStripButton21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Moves the selected tariffs up one row.
        MoveTarif(-1)
    End Sub

    Private Sub ToolStripButton20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MoveTarif(1)
    End Sub

    ''' <summary>
    ''' Moves each selected non-archive tariff by swapping it with its neighbour in MyParams.Tarifs
    ''' and shifting the selection with it. The outer loop runs Math.Abs(Directional) passes,
    ''' because it exits when the counter reaches its end value. For example, Directional = 1 does
    ''' one pass.
    ''' </summary>
    Private Sub MoveTarif(ByVal Directional As Integer)
        On Error Resume Next
        If TarifsList.SelectedIndices.Count > 0 Then
            TarifsList.BeginUpdate()
            Dim Buf As TarifInfo
            Dim BufIndex As Integer
            If Directional > 0 Then
                For i1 = 0 To Directional
                    If i1 = Directional Then Exit For
                    ' A downward pass happens only if the last selected row is not already the
                    ' bottom row, so BufIndex + 1 stays in range.
                    If TarifsList.Items(TarifsList.SelectedIndices(TarifsList.SelectedIndices.Count - 1)).Index < TarifsList.Items.Count - 1 Then
                        ' Walks the selection from the bottom up, so a block of adjacent selected
                        ' rows moves as a unit. With rows 3 and 4 selected, 4 swaps with 5 first,
                        ' then 3 swaps into 4.
                        For i = TarifsList.SelectedIndices.Count - 1 To 0 Step -1
                            If MyParams.Tarifs(TarifsList.SelectedIndices(i)).Archive Then Continue For
                            BufIndex = TarifsList.SelectedIndices(i)
                            Buf = MyParams.Tarifs(BufIndex + 1)
                            MyParams.Tarifs(BufIndex + 1) = MyParams.Tarifs(BufIndex)
                            MyParams.Tarifs(BufIndex) = Buf
                            TarifsList.SelectedIndices.Remove(BufIndex)
                            TarifsList.SelectedIndices.Add(BufIndex + 1)
                        Next
                        TarifsList.Refresh()
                    End If
                Next
            Else
                For i1 = Directional To 0
                    If i1 = 0 Then Exit For
                    ' An upward pass happens only if the first selected row is above row 0, and it
                    ' walks the selection top-down for the same reason as the downward pass.
                    If TarifsList.Items(TarifsList.SelectedIndices.Item(0)).Index > 0 Then
                        For i = 0 To TarifsList.SelectedIndices.Count - 1
                            If MyParams.Tarifs(TarifsList.SelectedIndices(i)).Archive Then Continue For
                            BufIndex = TarifsList.SelectedIndices(i)
                            Buf = MyParams.Tarifs(BufIndex - 1)
                            MyParams.Tarifs(BufIndex - 1) = MyParams.Tarifs(BufIndex)
                            MyParams.Tarifs(BufIndex) = Buf
                            TarifsList.SelectedIndices.Remove(BufIndex)
                            TarifsList.SelectedIndices.Add(BufIndex - 1)
                        Next
                        TarifsList.Refresh()
                    End If
                Next
            End If
            ' CheckArchivePos runs after every reorder, before EndUpdate redraws the list.
            CheckArchivePos()
            TarifsList.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Copies each selected non-archive tariff into a new entry with no users, an empty change
    ''' list, GUID 0 and a unique name. The copy is inserted just before the last tariff in
    ''' MyParams.Tarifs.
    ''' </summary>
    Private Sub ToolStripButton22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton22.Click
        Try
            If TarifsList.SelectedIndices.Count = 0 Then Exit Try
            Dim CurTarif As TarifInfo
            Dim BuferIndex As String
            For j2 = 0 To TarifsList.SelectedIndices.Count - 1
                If MyParams.Tarifs(TarifsList.SelectedIndices(j2)).Archive Then
                    ' The archive notice appears only when the archive tariff is the sole
                    ' selection; in a multi-selection it is skipped silently.
                    If TarifsList.SelectedIndices.Count = 1 Then _
                        MsgBox(Strings(598), MsgBoxStyle.Information)
                Else
                    CurTarif = MyParams.Tarifs(TarifsList.SelectedIndices(j2)).Clone
                    CurTarif.UsersFromTarif = New List(Of User)
                    CurTarif.TarifsToChange = New List(Of Long)
                    CurTarif.GUID = 0
                    BuferIndex = CurTarif.Name & " (" & Strings(599) & ")"
                    ' Keeps adding the suffix until FindTarifIndex finds no tariff with that name.
                    ' For example, if "Base (x)" exists, the copy is named "Base (x) (x)".
                    Do While Not IsNothing(FindTarifIndex(BuferIndex, False, Nothing))
                        BuferIndex &= " (" & Strings(599) & ")"
                    Loop
                    CurTarif.Name = BuferIndex
                    ' The linked address list name is a fixed prefix followed by the copy's final
                    ' name, so two copies never share a list.
                    CurTarif.LinkedAdrList = "MikroBILL_Tarif_" & BuferIndex
                    If MyParams.ConnectParams.Count > 0 Then
                        For j3 = 0 To MyParams.ConnectParams.Count - 1
                            ' Each connection linked to the source tariff also gets the copy's
                            ' GUID added to its LinkedTarifs.
                            If MyParams.ConnectParams.Item(j3).LinkedTarifs.IndexOf(MyParams.Tarifs(TarifsList.SelectedIndices(j2)).GUID) > -1 Then MyParams.ConnectParams.Item(j3).LinkedTarifs.Add(CurTarif.GUID)
                        Next
                    End If
                    MyParams.Tarifs.Insert(MyParams.Tarifs.Count - 1, CurTarif)
                End If
            Next
            ' The virtual list must be told its new size, or the inserted rows would not be drawn.
            TarifsList.VirtualListSize = MyParams.Tarifs.Count
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ' Runs the Activated refresh even when the copy failed and was logged.
        GRPForm_Activated(Me, Nothing)
    End Sub

    Private Sub GRPForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefRootServices()
        ' Starts Timer1 at 35 ms right after the root services are refreshed.
        Timer1.Interval = 35
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Clears Active and IsDefault on every SMS card, then marks the first selected card Active.
    ''' Because its IsDefault was just set False, the Not makes it True, so exactly that card
    ''' becomes the default.
    ''' </summary>
    Private Sub ToolStripButton25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton25.Click
        On Error Resume Next
        If CardsList.SelectedIndices.Count > 0 Then
            For i = 0 To MyParams.SMSCards.Count - 1
                MyParams.SMSCards.Item(i).Active = False
                MyParams.SMSCards.Item(i).IsDefault = False
            Next
            MyParams.SMSCards.Item(CardsList.SelectedIndices.Item(0)).Active = True
            MyParams.SMSCards.Item(CardsList.SelectedIndices.Item(0)).IsDefault = Not MyParams.SMSCards.Item(CardsList.SelectedIndices.Item(0)).IsDefault
            CardsList.Refresh()
        End If
    End Sub

    Private Sub СделатьКартойПоУмолчаниюToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СделатьКартойПоУмолчаниюToolStripMenuItem.Click
        ToolStripButton25_Click(Me, Nothing)
    End Sub

    Private Sub GRPForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
    End Sub

    ''' <summary>
    ''' When exactly one user is selected, recomputes the built-in service rows, which are the rows
    ''' after the MyParams.ClientServices entries. Image index 2, 3 or 4 picks the IsTurbo,
    ''' IsPromisedPay or IsReserving check for that user, and the result is stored in both the
    ''' drawn-checkbox and service-state arrays.
    ''' </summary>
    Private Sub GRPForm_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        On Error Resume Next
        If UsrsList.Count = 1 Then
            Dim ThisItem As ListViewItem
            For i = MyParams.ClientServices.Count To ServicesList.VirtualListSize - 1
                ThisItem = ServicesList.Items(i)
                Select Case ThisItem.ImageIndex
                    Case 2
                        GlobalDrawedCheckBoxes(i) = IsTurbo(UsrsList.Item(0), Nothing)
                        GlobalServicesState(i) = GlobalDrawedCheckBoxes(i)
                    Case 3
                        GlobalDrawedCheckBoxes(i) = IsPromisedPay(UsrsList.Item(0), Nothing)
                        GlobalServicesState(i) = GlobalDrawedCheckBoxes(i)
                    Case 4
                        GlobalDrawedCheckBoxes(i) = IsReserving(UsrsList.Item(0), Nothing)
                        GlobalServicesState(i) = GlobalDrawedCheckBoxes(i)
                End Select
            Next
            ServicesList.Refresh()
        End If
    End Sub

    Private Sub ЗадействоватьСкриптToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗадействоватьСкриптToolStripMenuItem.Click
        Try
            If ScriptsList.SelectedIndices.Count < 1 Then Exit Sub
            If MsgBox(Strings(600), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                ' The selected indices are copied into an array first, then used as positions in
                ' MyParams.ScriptsList, which assumes the rows follow that list's order.
                Dim SelectedItems(ScriptsList.SelectedIndices.Count - 1) As Integer
                ScriptsList.SelectedIndices.CopyTo(SelectedItems, 0)
                Dim SBuffer As New StringBuilder
                For i = 0 To SelectedItems.Length - 1
                    MyParams.ScriptsList(SelectedItems(i)).Sheduler.Enabled = True
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ОтключитьСкриптToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтключитьСкриптToolStripMenuItem.Click
        Try
            If ScriptsList.SelectedIndices.Count < 1 Then Exit Sub
            If MsgBox(Strings(601), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim SelectedItems(ScriptsList.SelectedIndices.Count - 1) As Integer
                ScriptsList.SelectedIndices.CopyTo(SelectedItems, 0)
                Dim SBuffer As New StringBuilder
                ' Turns off only the scheduler flag; the script entries themselves stay in the
                ' list.
                For i = 0 To SelectedItems.Length - 1
                    MyParams.ScriptsList(SelectedItems(i)).Sheduler.Enabled = False
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs each selected script after a confirmation whose text depends on whether users are
    ''' selected. With selected users, the script runs once per user with CLIENTEXT set to that
    ''' user's login; with none, it runs once with no extra variable.
    ''' </summary>
    Private Sub ВыполнитьСкпритToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ВыполнитьСкпритToolStripMenuItem.Click
        Try
            If ScriptsList.SelectedIndices.Count < 1 Then Exit Sub
            Dim IsAllowed As Integer
            If UsrsList.Count = 0 Then
                IsAllowed = MsgBox(Strings(602), MsgBoxStyle.OkCancel)
            Else
                IsAllowed = MsgBox(String.Format(Strings(1236), UsrsList.Count), MsgBoxStyle.OkCancel)
            End If
            If IsAllowed = MsgBoxResult.Ok Then
                Dim SelectedItems(ScriptsList.SelectedIndices.Count - 1) As Integer
                ScriptsList.SelectedIndices.CopyTo(SelectedItems, 0)
                Dim SBuffer As New StringBuilder
                For i = 0 To SelectedItems.Length - 1
                    Dim Buf As ScriptInfo = MyParams.ScriptsList(SelectedItems(i))
                    If UsrsList.Count > 0 Then
                        For Each CurUser As User In UsrsList
                            ' Line feeds in the script text become ";" before it reaches the
                            ' engine, and a fresh engine is built for each run so variables never
                            ' carry over between users.
                            Dim ThisEngine As New ScriptEngine(Buf.Text.Replace(vbLf, ";"), CStr(Buf.GUID), Nothing, Nothing)
                            ' RunsCount and LastRun are updated for every run, so three selected
                            ' users add 3 to RunsCount.
                            Buf.RunsCount += 1
                            Buf.LastRun = Now
                            ThisEngine.NoScanVariables = True
                            Dim BVAL3 As String = ""
                            BVAL3 = CurUser.Autorize.Login
                            ThisEngine.Variables.Add(New VariablesInfo("CLIENTEXT", BVAL3))

                            ThisEngine.RunScript()
                        Next
                    Else
                        Dim ThisEngine As New ScriptEngine(Buf.Text.Replace(vbLf, ";"), CStr(Buf.GUID), Nothing, Nothing)
                        Buf.RunsCount += 1
                        Buf.LastRun = Now
                        ThisEngine.RunScript()
                    End If

                    ' One log line is written per script, however many users it ran for.
                    WriteToLog(String.Format(Strings(603), Buf.Name))
                    Buf = Nothing
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a checkable popup listing all tariffs (image 8) and then all groups (image 9), each
    ''' tagged with its GUID and checked from its UseSMS flag. After the popup closes, the checked
    ''' states are written back to the matching entries.
    ''' </summary>
    Private Sub ToolStripButton29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton29.Click
        On Error Resume Next
        Dim CurWin As New MenuForm
        Dim _WinBorSize As Integer = GetSystemMetrics(7)
        Dim _TitleSize As Integer = GetSystemMetrics(4)
        Dim _TopWinBorSize As Integer = GetSystemMetrics(33)
        Dim _BotWinBorSize As Integer = GetSystemMetrics(32)
        _TitleSize += (_TopWinBorSize + 2)

        Dim BufList As New List(Of ListViewItem)
        CurWin.CustomPos = True
        CurWin.MenuList.BeginUpdate()
        Dim TariBuf As ListViewItem
        For i1 = 0 To MyParams.Tarifs.Count - 1
            TariBuf = New ListViewItem(MyParams.Tarifs.Item(i1).Name)
            TariBuf.Checked = MyParams.Tarifs.Item(i1).UseSMS
            TariBuf.ImageIndex = 8
            TariBuf.Tag = MyParams.Tarifs.Item(i1).GUID
            BufList.Add(TariBuf)
        Next
        Dim GrpBuf As ListViewItem
        For i1 = 0 To MyParams.Groups.Count - 1
            GrpBuf = New ListViewItem(MyParams.Groups.Item(i1).Name)
            GrpBuf.Checked = MyParams.Groups.Item(i1).UseSMS
            GrpBuf.Tag = MyParams.Groups.Item(i1).GUID
            GrpBuf.ImageIndex = 9
            BufList.Add(GrpBuf)
        Next
        CurWin.Items.AddRange(BufList.ToArray)
        CurWin.MenuList.EndUpdate()

        ' The popup is 70% of the form's width and 18 pixels per row plus 28 tall, capped at 600.
        ' For example, 10 rows give 208, and 40 rows would give 748, which is cut to 600.
        Dim CorrectPos As New Point
        CorrectPos.X = CInt(Me.Width * 0.7)
        CorrectPos.Y = 18 * CurWin.Items.Count + 28

        If CorrectPos.Y > 600 Then CorrectPos.Y = 600

        ' The on-screen position is built from the form's left and top edges, the toolbar height,
        ' the title height and the border metrics, which places the popup under this form's
        ' toolbar.
        Dim CorrectedSize As New Size(Me.Left + 10 + _TopWinBorSize * 2, ToolStrip4.Height + Me.Top + _TitleSize + 28)
        CurWin.Size = CorrectPos
        CurWin.Location = CorrectedSize
        CurWin.MenuList.Columns(0).Width = CurWin.Width - 24
        CurWin.Show()
        ' The popup gets a random 10-digit caption so AppActivate can bring that exact window to
        ' the front by its title.
        CurWin.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(CurWin.Text)
        ' The popup is shown modelessly, so this loop pumps messages until it hides, which keeps
        ' the write-back below waiting for the user.
        While CurWin.Visible
            Thread.Sleep(1)
            Application.DoEvents()
        End While

        For i = 0 To CurWin.Items.Count - 1
            Dim CurI As ListViewItem = CurWin.Items(i)
            Select Case CurI.ImageIndex
                Case 8
                    ' Rows are matched back by GUID rather than by position, and a tariff or group
                    ' that can no longer be found is skipped.
                    Dim FinTrif As TarifInfo = FindTarifIndexFromGUID(CurI.Tag)
                    If Not IsNothing(FinTrif) Then
                        FinTrif.UseSMS = CurI.Checked
                    End If
                Case 9
                    Dim FinGrp As GroupInfo = FindGroupIndexFromGUID(CurI.Tag)
                    If Not IsNothing(FinGrp) Then
                        FinGrp.UseSMS = CurI.Checked
                    End If
            End Select
        Next

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The mail settings dialog is modal and is disposed as soon as it closes.
        Dim SetMail As New MailConfig
        SetMail.ShowDialog()
        SetMail.Dispose() : SetMail = Nothing
    End Sub

    Private Sub ToolStripButton14_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton14.Click
        On Error Resume Next
        ' Opens the SMS scheduler as a modal dialog; any error during creation or display is
        ' skipped by On Error Resume Next.
        Dim SheduleSMS As New SMS_Sheduler
        SheduleSMS.ShowDialog()
    End Sub

End Class
End Namespace
