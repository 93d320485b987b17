' Edits the load-balancing settings reached through BackLink: the outbound-balance flags, ping
' hosts and ping limit, the per-interface WAN, Rx, Tx, gateway and time-billing values, and the
' tariffs and groups chosen for balancing. Interface rows are shown in a virtual list. Each row
' position maps through InterfIndixes, which is rebuilt on every activation, to an index into the
' interface list. That index is stored in each row's Tag, where the edit, click and keyboard
' handlers read it. Interface edits and the object selection are written to BackLink straight
' away. The general options are written only on OK, which can come from the button or from
' Ctrl+Enter, detected by a polling timer.
Namespace ZentaLia
Class ConfigBallance
    ''' <summary>
    ''' Holds the settings object that every handler reads and writes, so it must be assigned before
    ''' the form is loaded or activated.
    ''' </summary>
    Friend BackLink As AddTik
#Region "Buttons"
    ''' <summary>
    ''' Row position in BallanceList to index in the interface list, holding only interfaces marked
    ''' visible. For example, if interfaces 0, 2 and 5 are visible, this holds 0, 2, 5 and row 1
    ''' shows interface 2.
    ''' </summary>
    Friend InterfIndixes As New List(Of Integer)
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            ' Values go onto BackLink one by one in this order, so when the MaxPing conversion
            ' fails, the three earlier values have already been applied.
            BackLink.UseOutBalance = UseOutBalance.Checked
            BackLink.CheckAliveOnBallance = CheckAliveOnBallance.Checked
            ' CInt throws on empty or non-numeric text. The error is logged and the dialog stays
            ' open so the value can be corrected.
            BackLink.PingHosts = PingHosts.Text
            BackLink.MaxPing = CInt(MaxPing.Text)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End Try
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Cancel does not undo interface edits or object selections, because those handlers have
    ''' already written to BackLink.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region
#Region "Bind events"

    ''' <summary>
    ''' On Error Resume Next makes any failing step be skipped silently, and the remaining steps
    ''' still run.
    ''' </summary>
    Private Sub BallanceList_DoubleClick(sender As Object, e As System.EventArgs) Handles BallanceList.DoubleClick
        On Error Resume Next
        If BallanceList.SelectedIndices.Count = 0 Then Exit Sub
        Dim FRMNovomuInterfeizu As New ChangeBallanceInterface
        ' The selected row's Tag is the interface-list index set in
        ' BallanceList_RetrieveVirtualItem, and every lookup below goes through it.
        Dim NewRes = BallanceList.Items(BallanceList.SelectedIndices(0))
        FRMNovomuInterfeizu.InterfaceName.Text = NewRes.Text
        FRMNovomuInterfeizu.InterfaceTopRx.Text = NewRes.SubItems(1).Text
        FRMNovomuInterfeizu.InterfaceTopTx.Text = NewRes.SubItems(2).Text
        FRMNovomuInterfeizu.IsWAN.Checked = NewRes.Checked
        FillTimeBilling(BackLink.InterfaceBallance(NewRes.Tag).TimeBilling.TimeBillingData, FRMNovomuInterfeizu.TimeList)
        FRMNovomuInterfeizu.TimeCheck.Checked = BackLink.InterfaceBallance(NewRes.Tag).UseTimeBilling
        FRMNovomuInterfeizu.GatewayIP.Text = BackLink.InterfaceBallance(NewRes.Tag).GatewayIP
        ' GatewayOption values 0, 1 and 2 map to the three radio buttons. Any other value leaves
        ' all three unchecked.
        Select Case BackLink.InterfaceBallance(NewRes.Tag).GatewayOption
            Case 0
                FRMNovomuInterfeizu.GatewayOption1.Checked = True
            Case 1
                FRMNovomuInterfeizu.GatewayOption2.Checked = True
            Case 2
                FRMNovomuInterfeizu.GatewayOption3.Checked = True
        End Select
        If FRMNovomuInterfeizu.ShowDialog = Windows.Forms.DialogResult.OK Then
            BackLink.InterfaceBallance(NewRes.Tag).IsWAN = FRMNovomuInterfeizu.IsWAN.Checked
            BackLink.InterfaceBallance(NewRes.Tag).TopRx = FRMNovomuInterfeizu.InterfaceTopRx.Text
            BackLink.InterfaceBallance(NewRes.Tag).TopTx = FRMNovomuInterfeizu.InterfaceTopTx.Text
            BackLink.InterfaceBallance(NewRes.Tag).TimeBilling = GetTimeBilling(FRMNovomuInterfeizu.TimeList, False, Nothing, Nothing)
            BackLink.InterfaceBallance(NewRes.Tag).UseTimeBilling = FRMNovomuInterfeizu.TimeCheck.Checked
            ' The gateway address is saved only when the text box shows Good_Data_Color. Otherwise
            ' the earlier address is kept, while the other fields are still saved.
            If FRMNovomuInterfeizu.GatewayIP.ForeColor = Good_Data_Color Then
                BackLink.InterfaceBallance(NewRes.Tag).GatewayIP = FRMNovomuInterfeizu.GatewayIP.Text
            End If
            ' If no option button is checked, GatewayOption keeps its previous value.
            If FRMNovomuInterfeizu.GatewayOption1.Checked Then
                BackLink.InterfaceBallance(NewRes.Tag).GatewayOption = 0
            ElseIf FRMNovomuInterfeizu.GatewayOption2.Checked Then
                BackLink.InterfaceBallance(NewRes.Tag).GatewayOption = 1
            ElseIf FRMNovomuInterfeizu.GatewayOption3.Checked Then
                BackLink.InterfaceBallance(NewRes.Tag).GatewayOption = 2
            End If
        End If
        FRMNovomuInterfeizu.Dispose()
        FRMNovomuInterfeizu = Nothing
    End Sub

    Private Sub BallanceList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles BallanceList.KeyDown
        ' Enter or Space opens the same edit dialog as a double-click on the selected row.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
            BallanceList_DoubleClick(Me, Nothing)
        End If
    End Sub

    Private Sub BallanceList_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles BallanceList.MouseDown
        On Error Resume Next
        Dim ListViewItem As ListViewItem
        Dim listViewRect As New Rectangle()

        ' The window rectangle is in screen coordinates, so subtracting its corner turns the
        ' cursor position into coordinates relative to the list.
        GetWindowRect(BallanceList.Handle, listViewRect)

        Dim x As Single = Windows.Forms.Cursor.Position.X - listViewRect.X
        Dim y As Single = Windows.Forms.Cursor.Position.Y - listViewRect.Y
        ListViewItem = BallanceList.GetItemAt(x, y)

        If IsNothing(ListViewItem) = False Then
            ' Only clicks within the first 22 pixels of a row toggle IsWAN. Clicks elsewhere just
            ' select the row.
            If x < 22 Then
                If CInt(ListViewItem.Tag) > -1 Then
                    BackLink.InterfaceBallance(CInt(ListViewItem.Tag)).IsWAN = Not BackLink.InterfaceBallance(CInt(ListViewItem.Tag)).IsWAN
                    ' Repainting makes the virtual list fetch the row again, and the refetched row
                    ' reads the new IsWAN into its check state.
                    BallanceList.Refresh()
                End If
            End If
        End If
    End Sub

    Private Sub BallanceList_RetrieveVirtualItem(sender As System.Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles BallanceList.RetrieveVirtualItem
        On Error Resume Next
        ' e.ItemIndex is a row position, not an interface index. It is translated through
        ' InterfIndixes before the interface list is indexed.
        Dim ind As Integer = InterfIndixes.Item(e.ItemIndex)
        Dim IIM As New ListViewItem(BackLink.InterfaceBallance(ind).InterfaceName)
        IIM.ImageIndex = 0
        IIM.Checked = True
        If ind > -1 Then
            IIM.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(IIM, BackLink.InterfaceBallance(ind).TopRx), _
                                                                      New ListViewItem.ListViewSubItem(IIM, BackLink.InterfaceBallance(ind).TopTx)})
            IIM.Checked = BackLink.InterfaceBallance(ind).IsWAN
        Else
            IIM.SubItems.AddRange(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(IIM, ""), _
                                                          New ListViewItem.ListViewSubItem(IIM, "")})
            IIM.Checked = False
        End If
        ' Storing the interface index here lets the double-click, key and mouse handlers reach the
        ' right entry without repeating the mapping.
        IIM.Tag = ind
        If IsNothing(IIM) Then IIM = RetGoodItem(BallanceList)
        e.Item = IIM
    End Sub

    Private Sub BallanceList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles BallanceList.SelectedIndexChanged
    End Sub

    Private Sub ConfigBallance_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' This runs before On Error Resume Next, so an error here is not silently skipped.
        Me.Enabled = Not Locked
        On Error Resume Next
        BallanceList.BeginUpdate()
        ' The list is rebuilt on every activation, including a return from the edit dialog or the
        ' object menu, so changes in visibility show up. The indices come from
        ' MyParams.ConnectParams, but the other handlers use them against
        ' BackLink.InterfaceBallance, so the two lists must match by position.
        InterfIndixes.Clear()
        For i As Integer = 0 To MyParams.ConnectParams(BackLink.TikInd).InterfaceBallance.Count - 1
            If MyParams.ConnectParams(BackLink.TikInd).InterfaceBallance(i).IsVisible Then
                InterfIndixes.Add(i)
            End If
        Next
        ' In virtual mode, VirtualListSize sets how many rows the list will request through
        ' RetrieveVirtualItem.
        BallanceList.VirtualListSize = InterfIndixes.Count
        BallanceList.EndUpdate()
    End Sub

    Private Sub ConfigBallance_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        EnableDoubleBuffer(BallanceList)
        Timer2.Interval = 10
        ' Clearing the flag stops an Enter press from before the dialog opened from confirming it
        ' on the first timer tick.
        GlobalEnterDown = False
        Timer2.Enabled = True
    End Sub

    Private Sub ConfigBallance_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' The Ctrl+Enter poll runs only while the dialog is visible.
        Timer2.Enabled = Me.Visible
    End Sub

#End Region
#Region "CTRL+Enter"
    Friend WithEvents Timer2 As New Timer
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub 'Если уже закрыты - передохли
        ' The global key flags are set outside this form. They are acted on only when this dialog
        ' is the foreground window.
        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The Enter flag is cleared first so that one key press confirms the dialog only
                ' once.
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
#End Region

    Private Sub UseOutBalance_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles UseOutBalance.CheckedChanged
        ' The dependent controls are usable only while outbound balancing is turned on.
        CheckAliveOnBallance.Enabled = UseOutBalance.Checked
        SelectObjectsButton.Enabled = UseOutBalance.Checked
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles SelectObjectsButton.Click
        On Error Resume Next
        Dim FRMMenuDPC As New MenuForm
        Dim LViewItmsColl As New List(Of ListViewItem)
        FRMMenuDPC.CustomPos = True
        FRMMenuDPC.MenuList.BeginUpdate()
        Dim itmleft As Integer = 1
        Const NewFontScale As Single = 8.5
        ' Tariffs are listed when they are named, not archived and linked to this connection. Each
        ' starts checked if its GUID is already in ObjectsForBallancing.
        For Each SimpleNewTarif In MyParams.Tarifs
            If SimpleNewTarif.Name.Length > 0 And SimpleNewTarif.Archive = False Then
                If MyParams.ConnectParams(BackLink.TikInd).LinkedTarifs.IndexOf(SimpleNewTarif.GUID) > -1 Then
                    Dim tmpItem As New ListViewItem(SimpleNewTarif.Name)
                    ' The menu width is estimated at 8.5 px per character of the longest name. For
                    ' example, a 20-character name gives 170 px.
                    If SimpleNewTarif.Name.Length * NewFontScale > itmleft Then
                        itmleft = SimpleNewTarif.Name.Length * NewFontScale
                    End If
                    tmpItem.Checked = BackLink.ObjectsForBallancing.IndexOf(SimpleNewTarif.GUID) > -1
                    tmpItem.ImageIndex = 8
                    tmpItem.Tag = "tarif"
                    LViewItmsColl.Add(tmpItem)
                End If
            End If
        Next
        ' Groups are listed when they are named and link this connection's GUID. The Tag tells
        ' them apart from tariffs when the result is read back.
        For Each GroupOBJ In MyParams.Groups
            If GroupOBJ.Name.Length > 0 Then
                If GroupOBJ.LinkedTiks.IndexOf(MyParams.ConnectParams(BackLink.TikInd).GUID) > -1 Then
                    Dim tmpItem As New ListViewItem(GroupOBJ.Name)
                    If GroupOBJ.Name.Length * NewFontScale > itmleft Then
                        itmleft = GroupOBJ.Name.Length * NewFontScale
                    End If
                    tmpItem.Checked = BackLink.ObjectsForBallancing.IndexOf(GroupOBJ.GUID) > -1
                    tmpItem.ImageIndex = 9
                    tmpItem.Tag = "group"
                    LViewItmsColl.Add(tmpItem)
                End If
            End If
        Next
        FRMMenuDPC.MenuItems.Clear()
        FRMMenuDPC.MenuItems.AddRange(LViewItmsColl)
        FRMMenuDPC.Items.AddRange(LViewItmsColl)

        ' Two system metric values plus 2 px push the menu down past this window's frame, so it
        ' opens just below the button.
        Dim yshift As Integer = GetSystemMetrics(4)
        Dim hshift As Integer = GetSystemMetrics(33)
        yshift += hshift + 2
        If itmleft < SelectObjectsButton.Width - 15 Then itmleft = SelectObjectsButton.Width - 15
        Dim Position As New Point(Me.Left + 15 + SelectObjectsButton.Left, Me.Top + SelectObjectsButton.Top + SelectObjectsButton.Height + yshift)


        ' 18 px per item plus 28, capped at 600, for example 10 items give 208 px. The menu is
        ' then kept inside the working area of the screen that shows this dialog.
        Dim MenuSize As New Point(itmleft, FRMMenuDPC.Items.Count * 18 + 28)
        Dim CurScreen As Screen = Screen.FromControl(Me)
        If MenuSize.Y > 600 Then MenuSize.Y = 600
        If Position.X + MenuSize.X > CurScreen.WorkingArea.Right Then
            Position.X = CurScreen.WorkingArea.Right - MenuSize.X
        End If
        If Position.X < CurScreen.WorkingArea.X Then
            Position.X = CurScreen.WorkingArea.X
        End If
        If Position.Y + MenuSize.Y > CurScreen.WorkingArea.Bottom Then
            Position.Y = CurScreen.WorkingArea.Bottom - MenuSize.Y
        End If
        FRMMenuDPC.Size = MenuSize
        FRMMenuDPC.Location = Position
        FRMMenuDPC.MenuList.Columns(0).Width = FRMMenuDPC.Width - 24
        FRMMenuDPC.ProcessSize()
        FRMMenuDPC.MenuList.EndUpdate()
        FRMMenuDPC.Show()
        ' A random ten-digit title gives AppActivate a unique window caption to find and bring to
        ' the front.
        FRMMenuDPC.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(FRMMenuDPC.Text)
        ' The menu is shown modelessly, so this loop keeps processing messages until it hides,
        ' which makes the call act like a modal one.
        Do While FRMMenuDPC.Visible
            System.Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        ' The list is cleared and rebuilt however the menu was closed. Checked items are resolved
        ' back to GUIDs by their displayed name, not by the GUIDs they were built from.
        BackLink.ObjectsForBallancing.Clear()
        For i As Integer = 0 To FRMMenuDPC.Items.Count - 1
            If FRMMenuDPC.Items(i).Checked Then
                Select Case FRMMenuDPC.Items(i).Tag
                    Case "tarif"
                        Dim TarifOBJ = FindTarifIndex(FRMMenuDPC.Items(i).Text, False, Nothing)
                        If Not IsNothing(TarifOBJ) Then
                            BackLink.ObjectsForBallancing.Add(TarifOBJ.GUID)
                        End If
                    Case "group"
                        Dim GroupOBJ = FindGroupIndex(FRMMenuDPC.Items(i).Text)
                        If Not IsNothing(GroupOBJ) Then
                            BackLink.ObjectsForBallancing.Add(GroupOBJ.GUID)
                        End If
                End Select
            End If
        Next
        SetInfoLabel()
    End Sub
    Sub SetInfoLabel()
        ' Picks one of three messages. The first is used when the selected count equals the total
        ' of all tariffs and groups minus one, the second when nothing is selected, and otherwise
        ' the count is formatted into the third.
        If (MyParams.Tarifs.Count + MyParams.Groups.Count - 1) = BackLink.ObjectsForBallancing.Count Then
            InfoLabel.Text = Strings(1066)
        ElseIf BackLink.ObjectsForBallancing.Count = 0 Then
            InfoLabel.Text = Strings(1068)
        Else
            InfoLabel.Text = String.Format(Strings(1067), CStr(BackLink.ObjectsForBallancing.Count))
        End If

    End Sub

    Private Sub ConfigBallance_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        SetInfoLabel()
    End Sub

    ''' <summary>
    ''' The context menu item opens the same edit dialog as a double-click.
    ''' </summary>
    Private Sub РедиктироватьИнтерфейсToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles РедиктироватьИнтерфейсToolStripMenuItem.Click
        BallanceList_DoubleClick(Me, Nothing)
    End Sub

    Private Sub CheckAliveOnBallance_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckAliveOnBallance.CheckedChanged
        ' The alive-check panel follows its check box, and that check box is itself enabled only
        ' by UseOutBalance.
        CheckWANPanel.Enabled = CheckAliveOnBallance.Checked
    End Sub

    Private Sub MaxPing_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MaxPing.KeyPress
        ' Key presses go through the shared integer filter before the text changes.
        CheckMyInt(sender, e)
    End Sub

    Private Sub MaxPing_TextChanged(sender As System.Object, e As System.EventArgs) Handles MaxPing.TextChanged
        ' MaxPing is checked with the limits 5000 and 1.
        CheckInt(sender, False, 5000, 1)
    End Sub

    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles PingPacketSize.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles PingPacketSize.TextChanged
        ' The same check as MaxPing, here called with 65535 and 28 and the flag set to True.
        CheckInt(sender, True, 65535, 28)
    End Sub
End Class
End Namespace
