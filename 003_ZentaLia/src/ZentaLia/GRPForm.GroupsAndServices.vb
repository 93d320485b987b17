' Handles the groups list and services list of a settings form, along with the reordering routine
' for the LAN list. It covers keyboard shortcuts, drag-and-drop reordering, adding and deleting
' groups, and toggling service rows. Moves swap entries inside the MyParams collections and move
' the list selection along with them, so the highlighted rows follow the data. Group changes
' update MyParams.Groups, cashier links and the SQL stack, and set SVCc.NeeedToResend_Groups when
' SVCc exists; GroupsList.VirtualListSize is reset afterwards. CtrlDown is shared by the KeyDown
' and KeyUp handlers of both lists to detect Ctrl+A.
Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves every selected LAN entry by Directional rows, positive down and negative up, one row
    ''' per step. Each step swaps entries in MyParams.LansList and moves the selected indices with
    ''' them. A step is skipped when the selection already touches the list's edge, so a block never
    ''' wraps or splits. Under On Error Resume Next a failing statement is passed over rather than
    ''' ending the move.
    ''' </summary>
    Private Sub MoveLanList(ByVal Directional As Integer)
        On Error Resume Next
        If LansList.SelectedIndices.Count > 0 Then
            LansList.BeginUpdate()
            Dim I, Q, W As Integer
            Dim T As LanListInfo
            If Directional > 0 Then
                ' Exits when g reaches Directional, so the body runs exactly Directional times;
                ' Directional = 3 runs for g = 0, 1 and 2.
                For g As Integer = 0 To Directional
                    If g = Directional Then Exit For
                    ' The entry read from the last position of SelectedIndices decides whether a
                    ' further downward step fits; the bound is the visible item count.
                    If LansList.Items(LansList.SelectedIndices(LansList.SelectedIndices.Count - 1)).Index < LansList.Items.Count - 1 Then
                        ' Walks the selection from its last position to its first, so the lower
                        ' entry moves before its upper neighbour does. With rows 2 and 3 selected,
                        ' row 3 swaps with 4 first, then row 2 swaps with 3. The pair ends at 3
                        ' and 4 with its order kept.
                        For Q = LansList.SelectedIndices.Count - 1 To 0 Step -1
                            I = LansList.SelectedIndices(Q)
                            T = MyParams.LansList(I + 1)
                            MyParams.LansList(I + 1) = MyParams.LansList(I)
                            MyParams.LansList(I) = T
                            ' Selection is shifted with the entry so that the next step, and the
                            ' user, see the moved rows as selected.
                            LansList.SelectedIndices.Remove(I)
                            LansList.SelectedIndices.Add(I + 1)

                        Next
                        LansList.Refresh()

                    End If
                Next
            Else
                ' The loop counts up from a negative Directional to zero and exits at zero, so it
                ' runs -Directional times; -2 runs for g = -2 and -1.
                For g As Integer = Directional To 0
                    If g = 0 Then Exit For
                    If LansList.Items(LansList.SelectedIndices(0)).Index > 0 Then
                        ' Upward moves walk the selection from first to last, the mirror of the
                        ' downward case, so adjacent selected rows never swap with each other.
                        For Q = 0 To LansList.SelectedIndices.Count - 1
                            I = LansList.SelectedIndices(Q)
                            T = MyParams.LansList(I - 1)
                            MyParams.LansList(I - 1) = MyParams.LansList(I)
                            MyParams.LansList(I) = T
                            LansList.SelectedIndices.Remove(I)
                            LansList.SelectedIndices.Add(I - 1)

                        Next
                        LansList.Refresh()
                    End If
                Next

            End If
            LansList.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drop only when the data carries the "System.String" format that both ItemDrag
    ''' handlers here produce, and shows it as a copy.
    ''' </summary>
    Private Sub GroupsList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GroupsList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Starts a drag carrying the Tag of every selected group row as a string array under the
    ''' "System.String" format. The arrays are sized from the selection count, so an empty selection
    ''' yields zero-length arrays.
    ''' </summary>
    Private Sub GroupsList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles GroupsList.ItemDrag
        On Error Resume Next

        Dim DragData As String = ""
        Dim MyArray(GroupsList.SelectedIndices.Count - 1) As String
        Dim counter As Integer = 0
        Dim MyIntArray(GroupsList.SelectedIndices.Count - 1) As Integer
        GroupsList.SelectedIndices.CopyTo(MyIntArray, 0)
        For Each index As Integer In MyIntArray
            MyArray(counter) = GroupsList.Items.Item(index).Tag
            counter += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", MyArray), DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: Enter or Space runs the ToolStripButton32 action, Insert opens the
    ''' add-group dialog, and Delete runs the delete handler. The Right arrow switches to tab index
    ''' 1. Pressing Ctrl only sets CtrlDown, which KeyUp reads and then clears.
    ''' </summary>
    Private Sub GroupsList_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupsList.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then ToolStripButton32_Click(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.Insert Then ToolStripButton15_Click_1(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripButton33_Click(Me, Nothing)
        If e.KeyCode = Keys.Right Then
            TabControl1.SelectTab(1)
        End If
    End Sub

    Private Sub GroupsList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupsList.KeyUp


        ' Ctrl+A is acted on when A is released while CtrlDown is still set. A single
        ' LVM_SETITEMSTATE message with item index -1 applies the selected state to every item at
        ' once, without creating ListViewItems for the virtual list.
        If e.KeyCode = Keys.A And CtrlDown Then
            GroupsList.BeginUpdate()
            Dim MyLVITEM As New LVITEM
            MyLVITEM.stateMask = LVIS_SELECTED
            MyLVITEM.state = LVIS_SELECTED
            Call SendMessageLVI(GroupsList.Handle, LVM_SETITEMSTATE, 0 - 1, MyLVITEM)
            GroupsList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    ''' <summary>
    ''' The list is virtual, so rows are built on demand by GetGroupLVI. For that reason
    ''' VirtualListSize must track MyParams.Groups.Count after every add or delete.
    ''' </summary>
    Private Sub GroupsList_RetrieveVirtualItem1(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles GroupsList.RetrieveVirtualItem
        e.Item = GetGroupLVI(e.ItemIndex)
    End Sub

    Private Sub GroupsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsList.SelectedIndexChanged
        ' The edit, delete and ToolStripButton31 buttons are enabled together, and only while at
        ' least one group is selected.
        ToolStripButton32.Enabled = GroupsList.SelectedIndices.Count > 0
        ToolStripButton33.Enabled = ToolStripButton32.Enabled
        ToolStripButton31.Enabled = ToolStripButton33.Enabled
    End Sub


    ''' <summary>
    ''' Shows the add-group dialog, prefilled with lookup lists and the "default-small" queue type.
    ''' On OK, it builds a GroupInfo from the dialog's fields and links it to cashiers, payment
    ''' providers and scripts before appending it to MyParams.Groups. Names chosen in the dialog are
    ''' turned into GUIDs through FindIndexCore lookups; an index of -1 means no match.
    ''' </summary>
    Private Sub ToolStripButton15_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton15.Click
        On Error Resume Next
        Dim MyForm As New AddUserGroup
        MyForm.Text = Strings(409)
        MyForm.FillLists()
        MyForm.FillLiqpays()
        MyForm.FillYandexes()
        MyForm.TotalQueueType.Text = "default-small"
        FillUserManagerOwners(MyForm.UserManagerCustomer)
        ' A new group is the console's cashier's, as the server's ADD_GROUP gives it to the cashier who adds it.
        MyForm.LinkedCashiers.Add(MyCashier.GUID)
        If MyForm.ShowDialog() = DialogResult.OK Then


            Dim LinkedLiqpayIDX As Integer
            Dim LinkedYandexIDX As Integer
            Dim PoolIDX As Long = 0
            Dim PoolIDX2 As Long = 0
            ' A pool name that matches nothing leaves PoolIDX at 0, and the same holds for the
            ' second pool.
            Dim Idx As Integer = FindIndexCore.FindDHCPPoolIndexFromName(MyForm.PoolCombo.Text)
            If Idx > -1 Then
                PoolIDX = MyParams.DHCPPools(Idx).GUID
            End If
            Idx = FindIndexCore.FindDHCPPoolIndexFromName(MyForm.PoolCombo2.Text)
            If Idx > -1 Then
                PoolIDX2 = MyParams.DHCPPools(Idx).GUID
            End If
            Dim NewGroup As New GroupInfo(MyForm.NameText.Text, 0, MyForm.DefInterface.Text, PoolIDX, PoolIDX2)
            NewGroup.DHCP_Server = MyForm.DHCP_Servers.Text
            NewGroup.AutoAdd = MyForm.AutoAdd.Checked
            NewGroup.AutoAddRanges.Clear()
            NewGroup.AutoAddRanges.AddRange(MyForm.MyIPRanges)
            NewGroup.OutInterface2 = MyForm.OutInterface2.Text
            NewGroup.BlockWithoutAgent = MyForm.BlockWithoutAgent.Checked
            NewGroup.UseEmail = MyForm.UseEmail.Checked
            NewGroup.ContractPreffix = Translit(MyForm.ContractPreffix.Text)
            NewGroup.InputTrafWithOutput = MyForm.InputTrafWithOutput.Checked
            NewGroup.GetUsersFirstMAC = MyForm.GetUsersFirstMAC.Checked
            NewGroup.PersonalWebAuth = MyForm.PersonalWebAuth.Checked
            NewGroup.Information = MyForm.Information.Text
            NewGroup.PPPprofile = MyForm.PPPprofile.Text
            NewGroup.PPPprofile2 = MyForm.PPPprofile2.Text
            NewGroup.NoWriteGetway = MyForm.NoWriteGetwayCheck.Checked
            NewGroup.ChangePortStatus = MyForm.ChangePortStatus.Checked
            NewGroup.AbsoluteSpeed = MyForm.AbsoluteSpeed.Checked
            NewGroup.AbsoluteSpeedProz = MyForm.AbsoluteSpeedProz.Text
            NewGroup.AbsoluteSpeedType = MyForm.AbsoluteSpeedType.SelectedIndex
            NewGroup.TotalSpeed = MyForm.TotalSpeed.Checked
            NewGroup.TotalSpeedProz = MyForm.TotalSpeedProz.Text
            NewGroup.UseInterfaceSpeedLimit = MyForm.UseInterfaceSpeedLimit.Checked
            ' The percentage is clamped: 150 becomes 100 and -5 becomes 1, while 0 passes both
            ' tests and stays 0.
            If NewGroup.AbsoluteSpeedProz > 100 Then NewGroup.AbsoluteSpeedProz = 100
            If NewGroup.AbsoluteSpeedProz < 0 Then NewGroup.AbsoluteSpeedProz = 1
            NewGroup.UseTelnet = MyForm.UseTelnet.Checked
            NewGroup.TelnetConnection = FindIndexCore.GetTelnetGUID(MyForm.TelnetConnectionsList)
            NewGroup.TelnetOnCommands = MyForm.OnCommands.Text
            NewGroup.TelnetOffCommands = MyForm.OffCommands.Text
            NewGroup.InfineteAdrList = MyForm.InfineteAdrList.Checked
            NewGroup.UseScript = MyForm.UseScript.Checked
            NewGroup.UseScript = MyForm.UseScript.Checked
            NewGroup.WriteToACL = MyForm.WriteToACL.Checked
            NewGroup.SQkind = MyForm.SQkind.Text
            NewGroup.TotalQueueType = MyForm.TotalQueueType.Text
            NewGroup.UseClientID = MyForm.UseClientID.Checked
            NewGroup.SyncToUserManager = MyForm.SyncToUserManager.Checked
            NewGroup.UserManagerCustomer = MyForm.UserManagerCustomer.Text
            ' An empty queue kind falls back to "sfq".
            If NewGroup.SQkind.Length = 0 Then NewGroup.SQkind = "sfq"

            ' Entry 0 of each script combo is not a script, so combo index k maps to ScriptsList(k
            ' - 1); index 3 gives ScriptsList(2). Index 0 or -1 gives GUID 0, meaning no linked
            ' script.
            NewGroup.LinkedOnScriptGUID = If((MyForm.ScriptsList1.SelectedIndex >= 1), MyParams.ScriptsList(MyForm.ScriptsList1.SelectedIndex - 1).GUID, 0)
            NewGroup.LinkedOffScriptGUID = If((MyForm.ScriptsList2.SelectedIndex >= 1), MyParams.ScriptsList(MyForm.ScriptsList2.SelectedIndex - 1).GUID, 0)


            LinkedLiqpayIDX = -1

            ' When the name is not found, LinkedLiqpay keeps the value the GroupInfo constructor
            ' gave it; the same applies to LinkedYandex below.
            LinkedLiqpayIDX = FindIndexCore.FindLiqpayFromName(MyForm.LinkedLiqpay.Text)
            If LinkedLiqpayIDX > -1 Then
                NewGroup.LinkedLiqpay = MyParams.Liqpays(LinkedLiqpayIDX).GUID
            End If

            LinkedYandexIDX = -1

            LinkedYandexIDX = FindIndexCore.FindYandexFromName(MyForm.LinkedYandex.Text)
            If LinkedYandexIDX > -1 Then
                NewGroup.LinkedYandex = MyParams.Yandexes(LinkedYandexIDX).GUID
            End If


            NewGroup.LinkedTiks.AddRange(MyForm.LinkedTIKs)

            ' For each cashier, the group's GUID string is first removed and then re-added only if
            ' that cashier is linked in the dialog, so no cashier holds it twice.
            ' ProcessCashierGroups is then run for every cashier, linked or not.
            For a = 0 To MyParams.CashiersList.Count - 1
                MyParams.CashiersList(a).CashierGroups.Remove(CStr(NewGroup.GUID))
                If MyForm.LinkedCashiers.IndexOf(MyParams.CashiersList(a).GUID) > -1 Then
                    MyParams.CashiersList(a).CashierGroups.Add(CStr(NewGroup.GUID))
                End If
                MyParams.CashiersList(a).ProcessCashierGroups()
            Next

            ' SVCc may be Nothing; when it exists, the flag marks the group list to be sent again.
            If Not IsNothing(SVCc) Then
                SVCc.NeeedToResend_Groups = True

            End If

            MyParams.Groups.Add(NewGroup)
        End If
        ' The size is reset whether or not the dialog was confirmed, and the dialog is disposed in
        ' both cases.
        GroupsList.VirtualListSize = MyParams.Groups.Count
        MyForm.Dispose() : MyForm = Nothing
    End Sub


    Private Sub GroupsContext_Opening_1(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GroupsContext.Opening
        ' Context-menu delete and edit items are enabled only when a group is selected.
        ToolStripMenuItem18.Enabled = GroupsList.SelectedIndices.Count > 0
        ToolStripMenuItem19.Enabled = GroupsList.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' Deletes the selected groups after a yes/no confirmation. Each group queues two SQL deletes,
    ''' resets its users to NullGroup and is removed from MyParams.Groups at the index stored in its
    ''' row's Tag.
    ''' </summary>
    Private Sub ToolStripButton33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton33.Click
        On Error Resume Next

        If GroupsList.SelectedIndices.Count = 0 Then Exit Sub


        If GetYesOrNo() Then
            GroupsList.BeginUpdate()
            ' Runs from the last selected position back to the first so each RemoveAt leaves the
            ' indices still to be processed unchanged. With rows 1 and 4 selected, 4 is removed
            ' before 1; in the other order the old row 4 would have shifted to 3.
            For A = GroupsList.SelectedIndices.Count - 1 To 0 Step -1
                Dim LI As ListViewItem = GroupsList.Items(GroupsList.SelectedIndices(A))
                AddToSQLStack("DELETE FROM `groups_list` WHERE `id` = " & MyParams.Groups(LI.Tag).GUID & ";" & vbNewLine, False)
                AddToSQLStack("DELETE FROM `groups` WHERE `group_guid` = " & MyParams.Groups(LI.Tag).GUID & ";" & vbNewLine, False)
                ' Users are found by the group's name, read through the selected index, and each
                ' one found is assigned NullGroup.
                Dim TMPUserIndexes = FindIndexCore.FindUSRsIndexFromGroup(MyParams.Groups(GroupsList.SelectedIndices(A)).Name, 0 - 1)
                For Each sUser In TMPUserIndexes
                    UsersArray(sUser).Billing.Group = NullGroup
                Next
                MyParams.Groups.RemoveAt(CInt(LI.Tag))
            Next
            If Not IsNothing(SVCc) Then
                SVCc.NeeedToResend_Groups = True

            End If

            GroupsList.VirtualListSize = MyParams.Groups.Count
            GroupsList.EndUpdate()
        End If
        ' Repeated outside the confirmation branch, so the list size is also refreshed when the
        ' user declines.
        GroupsList.VirtualListSize = MyParams.Groups.Count
    End Sub

    Private Sub ToolStripMenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem17.Click
        ToolStripButton15_Click_1(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem19.Click
        ToolStripButton32_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem18.Click
        ToolStripButton33_Click(Me, Nothing)
    End Sub
    Private Sub ServicesList_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ServicesList.ColumnClick
        ' Clicking a column header only raises the NeedDoubleBuffer flag.
        NeedDoubleBuffer = True
    End Sub

    Private Sub ServicesList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServicesList.DoubleClick
        ' Double-click runs the same ToolStripButton21 action as Enter or Space.
        ToolStripButton21_Click_1(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Reorders services by dropping onto a row. The cursor's screen position is made relative to
    ''' the list's window rectangle and used to find the target row. The selection then moves by the
    ''' difference between that row and the first selected index. If the first selected row is 2 and
    ''' the drop lands on 5, MoveService(3) moves the block three rows down. RefRootServices runs
    ''' whether or not a row was hit.
    ''' </summary>
    Private Sub ServicesList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ServicesList.DragDrop
        On Error Resume Next
        Dim DragedItems() As String = e.Data.GetData("System.String")

        Dim vWinRect As Rectangle = New Rectangle()
        GetWindowRect(ServicesList.Handle, vWinRect)
        Dim X2 As Single = (System.Windows.Forms.Cursor.Position.X - vWinRect.X)
        Dim Y2 As Single = (System.Windows.Forms.Cursor.Position.Y - vWinRect.Y)
        Dim N1 As ListViewItem = ServicesList.GetItemAt(X2, Y2)
        If Not IsNothing(N1) Then

            Dim _idx = ServicesList.SelectedIndices(0)
            Dim Delta As Integer = 0
            Delta = (N1.Index - _idx)
            MoveService(Delta)
        End If
        RefRootServices()


    End Sub

    Private Sub ServicesList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ServicesList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ServicesList_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServicesList.EnabledChanged

    End Sub

    ''' <summary>
    ''' Only rows whose index is below MyParams.ClientServices.Count go into the drag, since rows
    ''' past that count belong to other collections. If no selected row qualifies, no drag starts.
    ''' </summary>
    Private Sub ServicesList_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ServicesList.ItemDrag
        On Error Resume Next

        Dim DragData As String = ""
        Dim MyArray As New List(Of String)
        Dim counter As Integer = 0
        Dim MyIntArray(ServicesList.SelectedIndices.Count - 1) As Integer
        ServicesList.SelectedIndices.CopyTo(MyIntArray, 0)
        For Each index As Integer In MyIntArray
            If index < MyParams.ClientServices.Count Then
                MyArray.Add(ServicesList.Items.Item(index).Tag)
            End If
            counter += 1
        Next
        If MyArray.Count > 0 Then sender.DoDragDrop(New DataObject("System.String", MyArray.ToArray), DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Same stepwise swap as MoveLanList, applied to MyParams.ClientServices. The downward bound is
    ''' ClientServices.Count - 1 rather than the item count, so client services never move into the
    ''' rows shown after them.
    ''' </summary>
    Private Sub MoveService(ByVal Directional As Integer)
        On Error Resume Next
        If ServicesList.SelectedIndices.Count > 0 Then
            ServicesList.BeginUpdate()
            Dim I, Q, W As Integer
            Dim T As CustomServiceInfo
            If Directional > 0 Then
                For g As Integer = 0 To Directional
                    If g = Directional Then Exit For
                    If ServicesList.Items(ServicesList.SelectedIndices(ServicesList.SelectedIndices.Count - 1)).Index < MyParams.ClientServices.Count - 1 Then
                        For Q = ServicesList.SelectedIndices.Count - 1 To 0 Step -1
                            I = ServicesList.SelectedIndices(Q)
                            T = MyParams.ClientServices(I + 1)
                            MyParams.ClientServices(I + 1) = MyParams.ClientServices(I)
                            MyParams.ClientServices(I) = T
                            ServicesList.SelectedIndices.Remove(I)
                            ServicesList.SelectedIndices.Add(I + 1)

                        Next
                    End If
                Next
            Else
                For g As Integer = Directional To 0
                    If g = 0 Then Exit For
                    If ServicesList.Items(ServicesList.SelectedIndices(0)).Index > 0 Then
                        For Q = 0 To ServicesList.SelectedIndices.Count - 1
                            I = ServicesList.SelectedIndices(Q)
                            T = MyParams.ClientServices(I - 1)
                            MyParams.ClientServices(I - 1) = MyParams.ClientServices(I)
                            MyParams.ClientServices(I) = T
                            ServicesList.SelectedIndices.Remove(I)
                            ServicesList.SelectedIndices.Add(I - 1)

                        Next
                    End If
                Next

            End If
            ServicesList.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Enter or Space runs ToolStripButton21, Insert runs ToolStripButton20 and Delete runs
    ''' ToolStripButton23. Left and Right switch to tabs 1 and 3.
    ''' </summary>
    Private Sub ServicesList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ServicesList.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then ToolStripButton21_Click_1(Me, Nothing)
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If e.KeyCode = Keys.Insert Then ToolStripButton20_Click_1(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripButton23_Click(Me, Nothing)
        If e.KeyCode = Keys.Left Then
            TabControl1.SelectTab(1)
        End If
        If e.KeyCode = Keys.Right Then
            TabControl1.SelectTab(3)
        End If
    End Sub

    Private Sub ServicesList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ServicesList.KeyUp
        ' Same Ctrl+A select-all through LVM_SETITEMSTATE with index -1 as on the groups list.
        If e.KeyCode = Keys.A And CtrlDown Then
            ServicesList.BeginUpdate()
            Dim MyLVITEM As New LVITEM
            MyLVITEM.stateMask = LVIS_SELECTED
            MyLVITEM.state = LVIS_SELECTED
            Call SendMessageLVI(ServicesList.Handle, LVM_SETITEMSTATE, 0 - 1, MyLVITEM)
            ServicesList.EndUpdate()
        End If
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    Private Sub ServicesList_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServicesList.LostFocus
    End Sub

    ''' <summary>
    ''' A click in the first 22 pixels, measured from the list window's left edge, toggles the row
    ''' under the cursor. With UsrsList empty, it flips global settings and returns at once.
    ''' Otherwise it flips per-row state arrays and then refreshes the list.
    ''' </summary>
    Private Sub ServicesList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ServicesList.MouseDown
        On Error Resume Next
        Dim vWinRect As Rectangle = New Rectangle()
        GetWindowRect(ServicesList.Handle, vWinRect)
        Dim X2 As Single = (System.Windows.Forms.Cursor.Position.X - vWinRect.X)
        Dim Y2 As Single = (System.Windows.Forms.Cursor.Position.Y - vWinRect.Y)
        Dim n1 As ListViewItem = ServicesList.GetItemAt(X2, Y2)
        If IsNothing(n1) Then Exit Sub
        ' Rows are laid out as client services, then turbos, then delayed pays, then reservings,
        ' and each collection index is the row index minus the counts before it. With 10 services
        ' and 3 turbos, row 11 with image 2 is Turbos(1), and row 14 with image 3 is
        ' DelayedPays(1).
        If X2 < 22 Then
            If UsrsList.Count = 0 Then
                ' Image indices below 2, and 5, 6 and 7, mark client-service rows, whose IsVisible
                ' flag is flipped.
                If n1.ImageIndex < 2 Or n1.ImageIndex = 5 Or n1.ImageIndex = 6 Or n1.ImageIndex = 7 Then
                    MyParams.ClientServices(n1.Index).IsVisible = Not MyParams.ClientServices(n1.Index).IsVisible
                    Exit Sub
                End If
                If n1.ImageIndex = 2 Then
                    MyParams.Turbos(n1.Index - MyParams.ClientServices.Count).Enabled = Not MyParams.Turbos(n1.Index - MyParams.ClientServices.Count).Enabled
                    Exit Sub
                End If
                If n1.ImageIndex = 3 Then
                    MyParams.DelayedPays(n1.Index - MyParams.ClientServices.Count - MyParams.Turbos.Count).Enabled = Not MyParams.DelayedPays(n1.Index - MyParams.ClientServices.Count - MyParams.Turbos.Count).Enabled
                    Exit Sub
                End If
                If n1.ImageIndex = 4 Then
                    MyParams.Reservings(n1.Index - MyParams.ClientServices.Count - MyParams.Turbos.Count - MyParams.DelayedPays.Count).Enabled = Not MyParams.Reservings(n1.Index - MyParams.ClientServices.Count - MyParams.Turbos.Count - MyParams.DelayedPays.Count).Enabled
                    Exit Sub
                End If
            Else
                ' In this branch, client-service rows flip their SVC_TMP entry and are marked in
                ' GlobalServicesColor. Rows with images 2 to 4 change GlobalServicesState only
                ' where GlobalDrawedCheckBoxes is set, taking the inverse of the row's current
                ' Checked state.
                If n1.ImageIndex < 2 Or n1.ImageIndex = 5 Or n1.ImageIndex = 6 Or n1.ImageIndex = 7 Then
                    SVC_TMP(n1.Index) = Not SVC_TMP(n1.Index)
                    GlobalServicesColor(n1.Index) = True
                    GoTo EndSub
                End If
                If n1.ImageIndex = 2 Then
                    If GlobalDrawedCheckBoxes(n1.Index) Then
                        GlobalServicesState(n1.Index) = Not n1.Checked
                    End If
                    GoTo EndSub
                End If
                If n1.ImageIndex = 3 Then
                    If GlobalDrawedCheckBoxes(n1.Index) Then
                        GlobalServicesState(n1.Index) = Not n1.Checked
                    End If
                    GoTo EndSub
                End If
                If n1.ImageIndex = 4 Then
                    If GlobalDrawedCheckBoxes(n1.Index) Then
                        GlobalServicesState(n1.Index) = Not n1.Checked
                        GoTo EndSub
                    End If
                End If
            End If
' Reached by every path in the users branch, and by the empty-users branch only when the image
' index matched none of its cases.
EndSub:
            ServicesList.Refresh()
        End If
    End Sub
End Class
End Namespace
