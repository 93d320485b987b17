' Handles editing and reordering in the group management window. The edit handler copies one entry
' of MyParams.Groups into a new AddUserGroup dialog and shows it modally; on OK it writes every
' field back, turning display names back into stored GUIDs. Double-clicking the group list runs
' the same handler, and a drop on the list turns the drop position into a step count for
' MoveGroup. MoveGroup, MoveScript and MoveDeny share one swap algorithm: it shifts the selected
' rows of a virtual ListView and the matching entries of MyParams.Groups, ScriptsList or DenyList
' together, so row positions and list indices stay aligned. Each method here runs under On Error
' Resume Next, so a failing statement is skipped and the rest of the method continues.
Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into the shared Strings table for the caption prefix of the edit dialog.
    ''' </summary>
    Const _groupinfo As Int32 = 408

    ''' <summary>
    ''' Opens the edit dialog for the first selected group. Loading and saving mirror each other:
    ''' each stored value goes into a dialog control, and after OK each control is read back into
    ''' the same group entry. Cancel changes nothing in MyParams; only the list size reset at the
    ''' end still runs.
    ''' </summary>
    Private Sub ToolStripButton32_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton32.Click
        ' A statement that raises an error is skipped and execution continues, so one bad field
        ' does not abort the load or the save. For example, a non-numeric AbsoluteSpeedProz text
        ' makes its CSng assignment fail, and the stored value stays as it was.
        On Error Resume Next

        ' Only the first selected group is edited when several are selected; with no selection the
        ' method returns before the dialog is created.
        If GroupsList.SelectedIndices.Count < 1 Then Return

        Dim SelectedItem As ListViewItem
        Dim AddGroup As New AddUserGroup
        Dim idx As Integer
        ' i and j collect the GUIDs of the two DHCP pools chosen in the dialog; they stay 0 when a
        ' name matches no pool.
        Dim i, j As Long
        Dim s, h As String

        ' The item's Tag is the key for every lookup into MyParams.Groups below, both when loading
        ' and when saving.
        SelectedItem = GroupsList.Items(GroupsList.SelectedIndices(0))
        ' ParentGUID is set and the Fill calls run before any control text is assigned, so the
        ' dialog's lists are populated before the stored values are placed into them.
        AddGroup.ParentGUID = MyParams.Groups.Item(SelectedItem.Tag).GUID
        AddGroup.FillLists()
        AddGroup.FillLiqpays()
        AddGroup.FillYandexes()

        ' The caption is the Strings prefix, a dash and the group name, e.g. "<prefix> - Office".
        AddGroup.Text = Strings(_groupinfo) & " - " & MyParams.Groups.Item(SelectedItem.Tag).Name
        AddGroup.NameText.Tag = MyParams.Groups.Item(SelectedItem.Tag).Name
        AddGroup.NameText.Text = AddGroup.NameText.Tag
        AddGroup.DefInterface.Text = MyParams.Groups.Item(SelectedItem.Tag).DefInterface
        AddGroup.DHCP_Servers.Text = MyParams.Groups.Item(SelectedItem.Tag).DHCP_Server

        s = ""
        h = ""
        ' Pools are stored by GUID but shown by name: GUID, then index in MyParams.DHCPPools, then
        ' Name. An unknown GUID gives index -1 and leaves the combo text empty.
        idx = FindDHCPPoolIndexFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedPoolGUID)
        If idx > -1 Then
            s = MyParams.DHCPPools.Item(idx).Name
        End If
        AddGroup.PoolCombo.Text = s
        idx = FindDHCPPoolIndexFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedPoolGUID2)
        If idx > -1 Then
            h = MyParams.DHCPPools.Item(idx).Name
        End If
        AddGroup.PoolCombo2.Text = h

        AddGroup.AutoAdd.Checked = MyParams.Groups.Item(SelectedItem.Tag).AutoAdd
        ' The ranges are copied into the dialog's own list, and IPsList is a virtual list whose
        ' size must match MyIPRanges.Count to show them.
        AddGroup.MyIPRanges.AddRange(MyParams.Groups.Item(SelectedItem.Tag).AutoAddRanges)
        AddGroup.IPsList.VirtualListSize = AddGroup.MyIPRanges.Count

        AddGroup.OutInterface2.Text = MyParams.Groups.Item(SelectedItem.Tag).OutInterface2
        AddGroup.BlockWithoutAgent.Checked = MyParams.Groups.Item(SelectedItem.Tag).BlockWithoutAgent
        AddGroup.AddOnlyOnCreate.Checked = MyParams.Groups.Item(SelectedItem.Tag).AddOnlyOnCreate
        AddGroup.UseEmail.Checked = MyParams.Groups.Item(SelectedItem.Tag).UseEmail
        ' Translit is applied only for display, and the save writes the box text back unchanged,
        ' so confirming the dialog stores the transliterated prefix.
        AddGroup.ContractPreffix.Text = Translit(MyParams.Groups.Item(SelectedItem.Tag).ContractPreffix)
        AddGroup.PPPprofile.Text = MyParams.Groups.Item(SelectedItem.Tag).PPPprofile
        AddGroup.PPPprofile2.Text = MyParams.Groups.Item(SelectedItem.Tag).PPPprofile2
        AddGroup.NoWriteGetwayCheck.Checked = MyParams.Groups.Item(SelectedItem.Tag).NoWriteGetway
        AddGroup.ChangePortStatus.Checked = MyParams.Groups.Item(SelectedItem.Tag).ChangePortStatus
        AddGroup.InputTrafWithOutput.Checked = MyParams.Groups.Item(SelectedItem.Tag).InputTrafWithOutput
        AddGroup.GetUsersFirstMAC.Checked = MyParams.Groups.Item(SelectedItem.Tag).GetUsersFirstMAC
        AddGroup.PersonalWebAuth.Checked = MyParams.Groups.Item(SelectedItem.Tag).PersonalWebAuth
        AddGroup.UseInterfaceSpeedLimit.Checked = MyParams.Groups.Item(SelectedItem.Tag).UseInterfaceSpeedLimit
        AddGroup.InfineteAdrList.Checked = MyParams.Groups.Item(SelectedItem.Tag).InfineteAdrList
        AddGroup.WriteToACL.Checked = MyParams.Groups.Item(SelectedItem.Tag).WriteToACL
        AddGroup.Information.Text = MyParams.Groups.Item(SelectedItem.Tag).Information
        AddGroup.TotalQueueType.Text = MyParams.Groups.Item(SelectedItem.Tag).TotalQueueType
        AddGroup.UseClientID.Checked = MyParams.Groups.Item(SelectedItem.Tag).UseClientID
        AddGroup.AbsoluteSpeed.Checked = MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeed
        AddGroup.AbsoluteSpeedProz.Text = MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz
        ' AbsoluteSpeedType is kept as the combo position, so the item order of that combo defines
        ' what the stored numbers mean.
        AddGroup.AbsoluteSpeedType.SelectedIndex = MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedType
        AddGroup.TotalSpeed.Checked = MyParams.Groups.Item(SelectedItem.Tag).TotalSpeed
        AddGroup.TotalSpeedProz.Text = MyParams.Groups.Item(SelectedItem.Tag).TotalSpeedProz
        AddGroup.SQkind.Text = MyParams.Groups.Item(SelectedItem.Tag).SQkind
        ' A blank SQkind is shown as "sfq", and the save copies the text back, so confirming the
        ' dialog stores "sfq" for a group that had none.
        If AddGroup.SQkind.Text.Length = 0 Then AddGroup.SQkind.Text = "sfq"

        ' SetTelnetIndex selects the entry for the stored connection; the save reverses this with
        ' GetTelnetGUID.
        SetTelnetIndex(AddGroup.TelnetConnectionsList, MyParams.Groups.Item(SelectedItem.Tag).TelnetConnection)
        AddGroup.UseTelnet.Checked = MyParams.Groups.Item(SelectedItem.Tag).UseTelnet
        AddGroup.OnCommands.Text = MyParams.Groups.Item(SelectedItem.Tag).TelnetOnCommands
        AddGroup.OffCommands.Text = MyParams.Groups.Item(SelectedItem.Tag).TelnetOffCommands
        AddGroup.UseScript.Checked = MyParams.Groups.Item(SelectedItem.Tag).UseScript
        Dim FoundOnSctiptIndex As Integer
        Dim FoundOffScriptIndex As Integer
        ' Script links are stored as GUIDs; FindScriptFromGUID returns the position in
        ' MyParams.ScriptsList, or -1 when none matches.
        FoundOnSctiptIndex = FindScriptFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedOnScriptGUID)
        FoundOffScriptIndex = FindScriptFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedOffScriptGUID)
        If FoundOnSctiptIndex > -1 Then
            ' The combos hold one extra entry at position 0, so script n of MyParams.ScriptsList
            ' appears at n + 1; for example, the script at index 2 is selected as entry 3. When no
            ' script is found, the selection is left as the Fill calls set it.
            AddGroup.ScriptsList1.SelectedIndex = FoundOnSctiptIndex + 1
        End If
        If FoundOffScriptIndex > -1 Then
            AddGroup.ScriptsList2.SelectedIndex = FoundOffScriptIndex + 1
        End If

        Dim liq_idx As Integer
        Dim y_idx As Integer
        liq_idx = -1
        ' Same GUID-to-name pattern as the pools; when nothing matches, the text is not assigned.
        liq_idx = FindLiqpayFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedLiqpay)
        If liq_idx > -1 Then
            AddGroup.LinkedLiqpay.Text = MyParams.Liqpays.Item(liq_idx).Name
        End If
        y_idx = -1
        y_idx = FindYandexFromGUID(MyParams.Groups.Item(SelectedItem.Tag).LinkedYandex)
        If y_idx > -1 Then
            AddGroup.LinkedYandex.Text = MyParams.Yandexes.Item(y_idx).Name
        End If
        AddGroup.LinkedTIKs.AddRange(MyParams.Groups.Item(SelectedItem.Tag).LinkedTiks)
        ' Cashier links live on the cashier side: each cashier's CashierGroups holds group GUIDs
        ' as strings. The dialog's LinkedCashiers list is therefore built by scanning every
        ' cashier for this group's GUID.
        For c As Integer = 0 To MyParams.CashiersList.Count - 1
            If MyParams.CashiersList.Item(c).CashierGroups.IndexOf(MyParams.Groups.Item(SelectedItem.Tag).GUID.ToString) > -1 Then
                AddGroup.LinkedCashiers.Add(MyParams.CashiersList.Item(c).GUID)
            End If
        Next
        AddGroup.SyncToUserManager.Checked = MyParams.Groups.Item(SelectedItem.Tag).SyncToUserManager
        FillUserManagerOwners(AddGroup.UserManagerCustomer)
        AddGroup.UserManagerCustomer.Text = MyParams.Groups.Item(SelectedItem.Tag).UserManagerCustomer

        ' Everything below runs only when the dialog closes with OK.
        If AddGroup.ShowDialog = Windows.Forms.DialogResult.OK Then
            i = 0
            j = 0
            ' Reverse lookup from name to pool to GUID. A text that matches no pool name leaves 0,
            ' which the load side then shows as an empty combo.
            idx = FindDHCPPoolIndexFromName(AddGroup.PoolCombo.Text)
            If idx > -1 Then
                i = MyParams.DHCPPools.Item(idx).GUID
            End If
            idx = FindDHCPPoolIndexFromName(AddGroup.PoolCombo2.Text)
            If idx > -1 Then
                j = MyParams.DHCPPools.Item(idx).GUID
            End If

            MyParams.Groups.Item(SelectedItem.Tag).Name = AddGroup.NameText.Text
            MyParams.Groups.Item(SelectedItem.Tag).DefInterface = AddGroup.DefInterface.Text
            MyParams.Groups.Item(SelectedItem.Tag).DHCP_Server = AddGroup.DHCP_Servers.Text
            MyParams.Groups.Item(SelectedItem.Tag).LinkedPoolGUID = i
            MyParams.Groups.Item(SelectedItem.Tag).LinkedPoolGUID2 = j
            MyParams.Groups.Item(SelectedItem.Tag).GetUsersFirstMAC = AddGroup.GetUsersFirstMAC.Checked
            MyParams.Groups.Item(SelectedItem.Tag).PersonalWebAuth = AddGroup.PersonalWebAuth.Checked
            MyParams.Groups.Item(SelectedItem.Tag).SQkind = AddGroup.SQkind.Text
            MyParams.Groups.Item(SelectedItem.Tag).InfineteAdrList = AddGroup.InfineteAdrList.Checked
            MyParams.Groups.Item(SelectedItem.Tag).WriteToACL = AddGroup.WriteToACL.Checked
            MyParams.Groups.Item(SelectedItem.Tag).Information = AddGroup.Information.Text
            MyParams.Groups.Item(SelectedItem.Tag).TotalQueueType = AddGroup.TotalQueueType.Text
            MyParams.Groups.Item(SelectedItem.Tag).UseClientID = AddGroup.UseClientID.Checked
            MyParams.Groups.Item(SelectedItem.Tag).AutoAdd = AddGroup.AutoAdd.Checked
            ' Cleared before AddRange so the dialog's list replaces the stored ranges instead of
            ' being appended to them.
            MyParams.Groups.Item(SelectedItem.Tag).AutoAddRanges.Clear()
            MyParams.Groups.Item(SelectedItem.Tag).AutoAddRanges.AddRange(AddGroup.MyIPRanges)
            MyParams.Groups.Item(SelectedItem.Tag).OutInterface2 = AddGroup.OutInterface2.Text
            MyParams.Groups.Item(SelectedItem.Tag).BlockWithoutAgent = AddGroup.BlockWithoutAgent.Checked
            MyParams.Groups.Item(SelectedItem.Tag).AddOnlyOnCreate = AddGroup.AddOnlyOnCreate.Checked
            MyParams.Groups.Item(SelectedItem.Tag).UseEmail = AddGroup.UseEmail.Checked
            MyParams.Groups.Item(SelectedItem.Tag).ContractPreffix = AddGroup.ContractPreffix.Text
            MyParams.Groups.Item(SelectedItem.Tag).PPPprofile = AddGroup.PPPprofile.Text
            MyParams.Groups.Item(SelectedItem.Tag).PPPprofile2 = AddGroup.PPPprofile2.Text
            MyParams.Groups.Item(SelectedItem.Tag).NoWriteGetway = AddGroup.NoWriteGetwayCheck.Checked
            MyParams.Groups.Item(SelectedItem.Tag).ChangePortStatus = AddGroup.ChangePortStatus.Checked
            MyParams.Groups.Item(SelectedItem.Tag).InputTrafWithOutput = AddGroup.InputTrafWithOutput.Checked
            MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeed = AddGroup.AbsoluteSpeed.Checked
            MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz = CSng(AddGroup.AbsoluteSpeedProz.Text)
            MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedType = AddGroup.AbsoluteSpeedType.SelectedIndex
            MyParams.Groups.Item(SelectedItem.Tag).TotalSpeed = AddGroup.TotalSpeed.Checked
            MyParams.Groups.Item(SelectedItem.Tag).TotalSpeedProz = CSng(AddGroup.TotalSpeedProz.Text)
            MyParams.Groups.Item(SelectedItem.Tag).UseInterfaceSpeedLimit = AddGroup.UseInterfaceSpeedLimit.Checked
            ' Clamps the percentage: 150 becomes 100, -5 becomes 1, and values from 0 through 100
            ' pass unchanged.
            If MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz > 100 Then MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz = 100
            If MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz < 0 Then MyParams.Groups.Item(SelectedItem.Tag).AbsoluteSpeedProz = 1
            MyParams.Groups.Item(SelectedItem.Tag).UseTelnet = AddGroup.UseTelnet.Checked
            MyParams.Groups.Item(SelectedItem.Tag).TelnetConnection = GetTelnetGUID(AddGroup.TelnetConnectionsList)
            MyParams.Groups.Item(SelectedItem.Tag).TelnetOnCommands = AddGroup.OnCommands.Text
            MyParams.Groups.Item(SelectedItem.Tag).TelnetOffCommands = AddGroup.OffCommands.Text
            MyParams.Groups.Item(SelectedItem.Tag).UseScript = AddGroup.UseScript.Checked

            ' Inverse of the +1 offset used when loading: combo entry k of 1 or more is
            ' MyParams.ScriptsList item k - 1. Entry 0, or no selection (-1), stores GUID 0.
            If AddGroup.ScriptsList1.SelectedIndex >= 1 Then
                MyParams.Groups.Item(SelectedItem.Tag).LinkedOnScriptGUID = MyParams.ScriptsList.Item(AddGroup.ScriptsList1.SelectedIndex - 1).GUID
            Else
                MyParams.Groups.Item(SelectedItem.Tag).LinkedOnScriptGUID = 0
            End If

            If AddGroup.ScriptsList2.SelectedIndex >= 1 Then
                MyParams.Groups.Item(SelectedItem.Tag).LinkedOffScriptGUID = MyParams.ScriptsList.Item(AddGroup.ScriptsList2.SelectedIndex - 1).GUID
            Else
                MyParams.Groups.Item(SelectedItem.Tag).LinkedOffScriptGUID = 0
            End If

            MyParams.Groups.Item(SelectedItem.Tag).LinkedTiks.Clear()

            liq_idx = -1
            ' Name back to GUID; when the text matches no entry, the previously stored GUID is
            ' kept, not cleared.
            liq_idx = FindLiqpayFromName(AddGroup.LinkedLiqpay.Text)
            If liq_idx > -1 Then
                MyParams.Groups.Item(SelectedItem.Tag).LinkedLiqpay = MyParams.Liqpays.Item(liq_idx).GUID
            End If
            y_idx = -1
            y_idx = FindYandexFromName(AddGroup.LinkedYandex.Text)
            If y_idx > -1 Then
                MyParams.Groups.Item(SelectedItem.Tag).LinkedYandex = MyParams.Yandexes.Item(y_idx).GUID
            End If
            MyParams.Groups.Item(SelectedItem.Tag).LinkedTiks.Clear()
            ' The group's LinkedTiks become exactly the dialog's list.
            MyParams.Groups.Item(SelectedItem.Tag).LinkedTiks.AddRange(AddGroup.LinkedTIKs)
            ' Rebuilds the cashier side. The group GUID is removed from every cashier and added
            ' back only to cashiers whose GUID is in LinkedCashiers, so a cashier that stays
            ' linked ends with one entry. For example, unticking cashier A and ticking B moves the
            ' GUID from A's CashierGroups to B's. ProcessCashierGroups runs for every cashier,
            ' linked or not, after its list is updated.
            For c As Integer = 0 To MyParams.CashiersList.Count - 1
                MyParams.CashiersList.Item(c).CashierGroups.Remove(CStr(MyParams.Groups.Item(SelectedItem.Tag).GUID))
                If AddGroup.LinkedCashiers.IndexOf(MyParams.CashiersList.Item(c).GUID) > -1 Then
                    MyParams.CashiersList.Item(c).CashierGroups.Add(CStr(MyParams.Groups.Item(SelectedItem.Tag).GUID))
                End If
                MyParams.CashiersList.Item(c).ProcessCashierGroups()
            Next
            MyParams.Groups.Item(SelectedItem.Tag).SyncToUserManager = AddGroup.SyncToUserManager.Checked
            MyParams.Groups.Item(SelectedItem.Tag).UserManagerCustomer = AddGroup.UserManagerCustomer.Text
            ' SVCc may be Nothing; when it exists, its resend flag for groups is set after the
            ' edit.
            If Not IsNothing(SVCc) Then SVCc.NeeedToResend_Groups = True
        End If
        ' Resets the virtual list size to the current group count after either outcome of the
        ' dialog.
        GroupsList.VirtualListSize = MyParams.Groups.Count
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        AddGroup.Dispose()
        AddGroup = Nothing
    End Sub

    Private Sub GroupsList_ColumnClick(sender As System.Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles GroupsList.ColumnClick
        ' Sets the shared NeedDoubleBuffer flag on any column header click.
        NeedDoubleBuffer = True
    End Sub

    Private Sub GroupsList_DoubleClick(sender As System.Object, e As System.EventArgs) Handles GroupsList.DoubleClick
        ' Double-click reuses the toolbar edit handler, which reads neither sender nor arguments,
        ' so Me and Nothing are enough.
        ToolStripButton32_Click(Me, Nothing)
    End Sub

    Private Sub GroupsList_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles GroupsList.DragDrop
        On Error Resume Next
        Dim MyItem As ListViewItem
        Dim str As String() = DirectCast(e.Data.GetData("System.String"), String())
        Dim r As Rectangle
        r = New Rectangle
        ' GetWindowRect fills r with the list window's screen rectangle. Subtracting its left and
        ' top from the screen cursor position gives a point relative to the window for GetItemAt.
        GetWindowRect(GroupsList.Handle, r)
        Dim cx As Single
        Dim cy As Single
        cx = Cursor.Position.X - r.X
        cy = Cursor.Position.Y - r.Y
        ' A drop that lands on no row does nothing.
        MyItem = GroupsList.GetItemAt(CInt(cx), CInt(cy))
        If Not IsNothing(MyItem) Then
            Dim indx As Integer
            Dim Directional As Integer
            indx = GroupsList.SelectedIndices(0)
            Directional = 0
            ' The step count is the target row minus the first selected row. Dragging from row 2
            ' onto row 5 gives 3, meaning three moves down; dragging onto row 0 gives -2.
            Directional = MyItem.Index - indx
            MoveGroup(Directional)
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected group rows by Directional places, positive down and negative up, swapping
    ''' MyParams.Groups entries and shifting the selection with them. Once the block reaches the
    ''' first or last row it stops moving and the remaining passes do nothing, so extra steps cause
    ''' no harm.
    ''' </summary>
    Private Sub MoveGroup(ByVal Directional As Integer)
        On Error Resume Next
        If GroupsList.SelectedIndices.Count <= 0 Then Exit Sub

        Dim i, j, idx As Integer
        Dim tmp_info As Settings.GroupInfo

        ' BeginUpdate and EndUpdate bracket all passes, so the list is not redrawn between
        ' individual swaps.
        GroupsList.BeginUpdate()
        If Directional > 0 Then
            ' Runs Directional passes; the Exit For at i = Directional drops the extra iteration
            ' of 0 To Directional. Each pass moves the whole block down one row unless its last
            ' row is already at the end.
            For i = 0 To Directional
                If i = Directional Then Exit For
                If GroupsList.Items(GroupsList.SelectedIndices(GroupsList.SelectedIndices.Count - 1)).Index < GroupsList.Items.Count - 1 Then
                    ' Walks the selection from the bottom up so each item swaps with an unselected
                    ' neighbour. For example, selection {1,2} moving down swaps 2 with 3, then 1
                    ' with 2, ending as {2,3}; in top-down order, 1 would swap into 2 and then on
                    ' into 3.
                    For j = GroupsList.SelectedIndices.Count - 1 To 0 Step -1
                        idx = GroupsList.SelectedIndices(j)
                        tmp_info = MyParams.Groups.Item(idx + 1)
                        MyParams.Groups.Item(idx + 1) = MyParams.Groups.Item(idx)
                        MyParams.Groups.Item(idx) = tmp_info
                        ' Removing and re-adding the index keeps the highlight on the moved
                        ' entries for the next pass.
                        GroupsList.SelectedIndices.Remove(idx)
                        GroupsList.SelectedIndices.Add(idx + 1)
                    Next
                    ' Redraws the virtual rows so they show the swapped entries.
                    GroupsList.Refresh()
                End If
            Next
        Else
            ' Mirror for upward moves: Directional To 0, with the exit at 0, gives |Directional|
            ' passes. Each pass checks that the first selected row is above row 0 and walks the
            ' selection top-down; for example, {1,2} becomes {0,1}.
            For i = Directional To 0
                If i = 0 Then Exit For
                If GroupsList.Items(GroupsList.SelectedIndices(0)).Index > 0 Then
                    For j = 0 To GroupsList.SelectedIndices.Count - 1
                        idx = GroupsList.SelectedIndices(j)
                        tmp_info = MyParams.Groups.Item(idx - 1)
                        MyParams.Groups.Item(idx - 1) = MyParams.Groups.Item(idx)
                        MyParams.Groups.Item(idx) = tmp_info
                        GroupsList.SelectedIndices.Remove(idx)
                        GroupsList.SelectedIndices.Add(idx - 1)
                    Next
                    GroupsList.Refresh()
                End If
            Next
        End If
        GroupsList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Same algorithm applied to ScriptsList and MyParams.ScriptsList. Groups hold script GUIDs
    ''' rather than positions, so reordering scripts keeps group links intact, while the +1 combo
    ''' offset in the edit dialog follows the new order.
    ''' </summary>
    Private Sub MoveScript(ByVal Directional As Integer)
        On Error Resume Next
        If ScriptsList.SelectedIndices.Count <= 0 Then Exit Sub

        Dim i, j, idx As Integer
        Dim tmp_info As ScriptInfo

        ScriptsList.BeginUpdate()
        If Directional > 0 Then
            For i = 0 To Directional
                If i = Directional Then Exit For
                If ScriptsList.Items(ScriptsList.SelectedIndices(ScriptsList.SelectedIndices.Count - 1)).Index < ScriptsList.Items.Count - 1 Then
                    For j = ScriptsList.SelectedIndices.Count - 1 To 0 Step -1
                        idx = ScriptsList.SelectedIndices(j)
                        tmp_info = MyParams.ScriptsList.Item(idx + 1)
                        MyParams.ScriptsList.Item(idx + 1) = MyParams.ScriptsList.Item(idx)
                        MyParams.ScriptsList.Item(idx) = tmp_info
                        ScriptsList.SelectedIndices.Remove(idx)
                        ScriptsList.SelectedIndices.Add(idx + 1)
                    Next
                    ScriptsList.Refresh()
                End If
            Next
        Else
            For i = Directional To 0
                If i = 0 Then Exit For
                If ScriptsList.Items(ScriptsList.SelectedIndices(0)).Index > 0 Then
                    For j = 0 To ScriptsList.SelectedIndices.Count - 1
                        idx = ScriptsList.SelectedIndices(j)
                        tmp_info = MyParams.ScriptsList.Item(idx - 1)
                        MyParams.ScriptsList.Item(idx - 1) = MyParams.ScriptsList.Item(idx)
                        MyParams.ScriptsList.Item(idx) = tmp_info
                        ScriptsList.SelectedIndices.Remove(idx)
                        ScriptsList.SelectedIndices.Add(idx - 1)
                    Next
                    ScriptsList.Refresh()
                End If
            Next
        End If
        ScriptsList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Same algorithm applied to the DenyList control and MyParams.DenyList.
    ''' </summary>
    Private Sub MoveDeny(ByVal Directional As Integer)
        On Error Resume Next
        If DenyList.SelectedIndices.Count <= 0 Then Exit Sub

        Dim i, j, idx As Integer
        Dim tmp_info As Settings.DenyListInfo

        DenyList.BeginUpdate()
        If Directional > 0 Then
            For i = 0 To Directional
                If i = Directional Then Exit For
                If DenyList.Items(DenyList.SelectedIndices(DenyList.SelectedIndices.Count - 1)).Index < DenyList.Items.Count - 1 Then
                    For j = DenyList.SelectedIndices.Count - 1 To 0 Step -1
                        idx = DenyList.SelectedIndices(j)
                        tmp_info = MyParams.DenyList.Item(idx + 1)
                        MyParams.DenyList.Item(idx + 1) = MyParams.DenyList.Item(idx)
                        MyParams.DenyList.Item(idx) = tmp_info
                        DenyList.SelectedIndices.Remove(idx)
                        DenyList.SelectedIndices.Add(idx + 1)
                    Next
                    DenyList.Refresh()
                End If
            Next
        Else
            For i = Directional To 0
                If i = 0 Then Exit For
                If DenyList.Items(DenyList.SelectedIndices(0)).Index > 0 Then
                    For j = 0 To DenyList.SelectedIndices.Count - 1
                        idx = DenyList.SelectedIndices(j)
                        tmp_info = MyParams.DenyList.Item(idx - 1)
                        MyParams.DenyList.Item(idx - 1) = MyParams.DenyList.Item(idx)
                        MyParams.DenyList.Item(idx) = tmp_info
                        DenyList.SelectedIndices.Remove(idx)
                        DenyList.SelectedIndices.Add(idx - 1)
                    Next
                    DenyList.Refresh()
                End If
            Next
        End If
        DenyList.EndUpdate()
    End Sub
End Class
End Namespace
