' A dialog for editing a user group: a name, a list of IP ranges, linked router connections and
' cashiers, interfaces, PPP profiles, DHCP pools and servers, payment links, and telnet and script
' options. The dropdowns are filled through the Friend fill methods rather than on load, and
' FillLists ends by calling FillPools. IP ranges live in MyIPRanges and are drawn by a virtual
' ListView that asks for rows on demand, so every edit resets VirtualListSize. Router and cashier
' links are picked in a MenuForm popup that is polled until hidden, and its checked GUIDs then
' replace LinkedTIKs or LinkedCashiers. A timer turns Ctrl+Enter into OK while the dialog is in
' front, and closing with OK is refused while the name box shows bad data.
Namespace ZentaLia
Friend Class AddUserGroup
    Friend ParentGUID As Long = 0%
    ''' <summary>
    ''' Backing store for the virtual IPsList: row index in the list view equals index here, so
    ''' after any add, edit or removal VirtualListSize must be set again or the view reads stale or
    ''' missing rows.
    ''' </summary>
    Friend MyIPRanges As New List(Of IPRange)
    ''' <summary>
    ''' GUIDs of the cashiers checked in the Button3 popup; cleared and rebuilt in full each time
    ''' that popup closes.
    ''' </summary>
    Friend LinkedCashiers As New List(Of Long)
    ''' <summary>
    ''' GUIDs of MyParams.ConnectParams entries checked in the Button2 popup; cleared and rebuilt in
    ''' full each time that popup closes.
    ''' </summary>
    Friend LinkedTIKs As New List(Of Long)


    ''' <summary>
    ''' The form is disabled while the global Locked flag is set, and this is re-evaluated on every
    ''' activation.
    ''' </summary>
    Private Sub AddUserGroup_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Enabled = Not Locked
    End Sub


    ''' <summary>
    ''' Both the OK button and Ctrl+Enter set DialogResult to OK and then call Close, so both pass
    ''' this check; Cancel always closes. The name box's Bad_Data_Color is the only validation state
    ''' this form reads before accepting.
    ''' </summary>
    Private Sub AddUserGroup_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If NameText.ForeColor = Bad_Data_Color And Me.DialogResult = Windows.Forms.DialogResult.OK Then
            MsgBox(Strings(295), MsgBoxStyle.Exclamation)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Each combo first gets a leading entry ("all" for DHCP servers, blank for the rest), so index
    ''' 0 means none or all. Names from every connection are merged, with IndexOf dropping any name
    ''' already present, so a name found on several routers appears once. Names of length 0 or 1 are
    ''' skipped. With On Error Resume Next, a failing statement is skipped rather than aborting the
    ''' fill.
    ''' </summary>
    Friend Sub FillLists()

        On Error Resume Next

        DHCP_Servers.Items.Add("all")

        DefInterface.Items.Add("")
        OutInterface2.Items.Add("")
        PPPprofile.Items.Add("")
        PPPprofile2.Items.Add("")
        For c = 0 To MyParams.ConnectParams.Count - 1
            For c2 = 0 To MyParams.ConnectParams(c).InterfacesList.Count - 1
                If DefInterface.Items.IndexOf(MyParams.ConnectParams(c).InterfacesList(c2)) < 0 Then
                    If MyParams.ConnectParams(c).InterfacesList(c2).Length > 1 Then DefInterface.Items.Add(MyParams.ConnectParams(c).InterfacesList(c2))
                End If
            Next

            ' Only interfaces flagged both WAN and visible are offered as outgoing interfaces.
            For Each inter In MyParams.ConnectParams(c).InterfaceBallance
                If inter.IsWAN And inter.IsVisible Then
                    If OutInterface2.Items.IndexOf(inter.InterfaceName) < 0 Then OutInterface2.Items.Add(inter.InterfaceName)
                End If
            Next
            ' PPPprofile and PPPprofile2 receive the same names, but only PPPprofile is checked
            ' for duplicates, so the two lists match only because they are filled together here.
            For c2 = 0 To MyParams.ConnectParams(c).PPPprofiles.Count - 1
                If PPPprofile.Items.IndexOf(MyParams.ConnectParams(c).PPPprofiles(c2)) < 0 Then
                    If MyParams.ConnectParams(c).PPPprofiles(c2).Length > 1 Then
                        PPPprofile.Items.Add(MyParams.ConnectParams(c).PPPprofiles(c2))
                        PPPprofile2.Items.Add(MyParams.ConnectParams(c).PPPprofiles(c2))
                    End If
                End If
            Next
            For c2 = 0 To MyParams.ConnectParams(c).DHCP_Servers.Count() - 1
                If DHCP_Servers.Items.IndexOf(MyParams.ConnectParams(c).DHCP_Servers(c2)) < 0 Then
                    If MyParams.ConnectParams(c).DHCP_Servers(c2).Length > 1 Then DHCP_Servers.Items.Add(MyParams.ConnectParams(c).DHCP_Servers(c2))
                End If
            Next
        Next
        ' Pools come from the global MyParams.DHCPPools, not from each connection.
        FillPools()

    End Sub
    ''' <summary>
    ''' Clearing both combos drops the current selection, which is why PersButton_Click saves the
    ''' texts before calling this and restores them afterwards.
    ''' </summary>
    Friend Sub FillPools()
        On Error Resume Next
        PoolCombo.Items.Clear()
        PoolCombo2.Items.Clear()
        PoolCombo.Items.Add("")
        PoolCombo2.Items.Add("")
        For Each pool In MyParams.DHCPPools
            PoolCombo.Items.Add(pool.Name)
            PoolCombo2.Items.Add(pool.Name)
        Next
    End Sub

    ''' <summary>
    ''' ReadLiqpays reloads MyParams.Liqpays before the list is rebuilt, so entries added in the
    ''' settings dialog show up. The selection is lost here and is restored by
    ''' GroupsManagerStart_Click.
    ''' </summary>
    Friend Sub FillLiqpays()
        On Error Resume Next
        ReadLiqpays(Nothing)
        LinkedLiqpay.Items.Clear()
        LinkedLiqpay.Items.Add("")
        For Each lp In MyParams.Liqpays
            LinkedLiqpay.Items.Add(lp.Name)
        Next
    End Sub
    ''' <summary>
    ''' Same pattern as FillLiqpays: MyParams.Yandexes is reloaded, then the combo is rebuilt with a
    ''' leading blank, and Button4_Click restores the previous text.
    ''' </summary>
    Friend Sub FillYandexes()
        On Error Resume Next
        ReadYandexes(Nothing)
        LinkedYandex.Items.Clear()
        LinkedYandex.Items.Add("")
        For Each lp In MyParams.Yandexes
            LinkedYandex.Items.Add(lp.Name)
        Next
    End Sub

    Private Sub OKButton_Click(sender As System.Object, e As System.EventArgs) Handles OKButton.Click
        ' DialogResult is set before Close so that FormClosing sees OK and runs the name check.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CButton_Click(sender As System.Object, e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub NameText_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles NameText.KeyPress
        CheckName(sender, e)
    End Sub

    Private Sub NameText_TextChanged_1(sender As Object, e As EventArgs) Handles NameText.TextChanged
        CheckGroup(DirectCast(sender, TextBox))
    End Sub

    Private Sub IP1_TextChanged(sender As Object, e As EventArgs)
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub IP2_TextChanged(sender As Object, e As EventArgs)
        CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub AutoAdd_CheckedChanged(sender As Object, e As EventArgs) Handles AutoAdd.CheckedChanged
        AutoAddPanel.Enabled = AutoAdd.Checked
    End Sub

    ''' <summary>
    ''' GlobalEnterDown is cleared so that an Enter press left over from before the dialog opened
    ''' cannot fire OK on the first 10 ms tick.
    ''' </summary>
    Private Sub AddUserGroup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub IPContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles IPContext.Opening

    End Sub

    Private Sub ToolStripButton4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton4.Click
        Dim wip As New IP3

        If wip.ShowDialog = Windows.Forms.DialogResult.OK Then
            If wip.IpText.Text.Trim.Length > 6 Then
                MyIPRanges.Add(New IPRange(wip.IpText.Text.Trim, wip.IpText2.Text.Trim, 0))
                IPsList.VirtualListSize = MyIPRanges.Count
                IPsList.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first selected row is edited, and unlike Add there is no length check on the
    ''' entered text.
    ''' </summary>
    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton5.Click
        If IPsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim wip As New IP3
        wip.IpText.Text = MyIPRanges.Item(IPsList.SelectedIndices(0)).StartIP
        wip.IpText2.Text = MyIPRanges.Item(IPsList.SelectedIndices(0)).StopIP
        If wip.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyIPRanges.Item(IPsList.SelectedIndices(0)) = New IPRange(wip.IpText.Text.Trim, wip.IpText2.Text.Trim, MyIPRanges.Item(IPsList.SelectedIndices(0)).GUID)
            IPsList.VirtualListSize = MyIPRanges.Count
            IPsList.Refresh()
        End If
    End Sub

   
    ''' <summary>
    ''' Removal walks the selection from its last entry back. With rows 2 and 5 selected, removing 5
    ''' first keeps 2 valid, whereas removing 2 first would shift the old row 5 to index 4.
    ''' </summary>
    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton6.Click
        On Error Resume Next
        If IPsList.SelectedIndices.Count = 0 Then Exit Sub
        If MsgBox(Strings(236), vbOKCancel) = vbOK Then
            IPsList.BeginUpdate()
            For c = IPsList.SelectedIndices.Count - 1 To 0 Step -1
                MyIPRanges.RemoveAt(IPsList.SelectedIndices.Item(c))
            Next
            IPsList.VirtualListSize = MyIPRanges.Count
            IPsList.EndUpdate()
            IPsList.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The context menu items, double-click and Enter all reuse the toolbar handlers, so the add,
    ''' edit and delete logic lives in one place.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem9.Click
        ToolStripButton4_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem11_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem11.Click
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem10_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem10.Click
        ToolStripButton6_Click(Me, Nothing)
    End Sub
    Private Sub IPsList_DoubleClick(sender As Object, e As System.EventArgs) Handles IPsList.DoubleClick
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub IPsList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles IPsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripButton5_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Builds each row on demand from MyIPRanges: start IP as the text, stop IP as the sub-item,
    ''' and the range GUID as the tag.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        On Error Resume Next
        Dim BName As New ListViewItem(MyIPRanges.Item(e.ItemIndex).StartIP)
        Dim BName2 As New ListViewItem.ListViewSubItem(BName, MyIPRanges.Item(e.ItemIndex).StopIP)
        BName.SubItems.Add(BName2)
        BName.ImageIndex = -1
        BName.Tag = MyIPRanges.Item(e.ItemIndex).GUID
        e.Item = BName
    End Sub

    ''' <summary>
    ''' Edit and Delete, both on the toolbar and in the menu, are enabled only while something is
    ''' selected; Add is always available.
    ''' </summary>
    Private Sub IPsList_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles IPsList.SelectedIndexChanged
        If IPsList.SelectedIndices.Count = 0 Then
            ToolStripMenuItem10.Enabled = False
            ToolStripMenuItem11.Enabled = False
            ToolStripButton5.Enabled = False
            ToolStripButton6.Enabled = False
        Else
            ToolStripMenuItem10.Enabled = True
            ToolStripMenuItem11.Enabled = True
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The users configuration dialog can change MyParams.DHCPPools, so the pools are rebuilt
    ''' afterwards and the previously chosen texts are put back.
    ''' </summary>
    Private Sub PersButton_Click(sender As System.Object, e As System.EventArgs) Handles PersButton.Click
        On Error Resume Next
        Dim fp2 As New MikroBILL_UsersConfig
        Dim my1 As String = PoolCombo.Text
        Dim my2 As String = PoolCombo2.Text
        fp2.ShowDialog()
        FillPools()
        PoolCombo.Text = my1
        PoolCombo2.Text = my2
        fp2.Dispose()
        fp2 = Nothing
    End Sub

    ''' <summary>
    ''' The translation call runs before InitializeComponent, and the telnet and script lists are
    ''' filled after it, once their controls exist.
    ''' </summary>
    Public Sub New()

        SLC.ReadTranslation(Me)

        ' This call is required by the designer.
        InitializeComponent()
        FillTelnetConnections(TelnetConnectionsList, "")
        FillScriptsLists(ScriptsList1, "", True)
        FillScriptsLists(ScriptsList2, "", True)

    End Sub

    Private Sub UseTelnet_CheckedChanged(sender As Object, e As EventArgs) Handles UseTelnet.CheckedChanged
        TelnetBox.Enabled = UseTelnet.Checked
    End Sub

    ''' <summary>
    ''' The current telnet selection is remembered and passed to FillTelnetConnections after
    ''' TelnetsForm closes, so the refilled list can keep it.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim Curr As String = TelnetConnectionsList.Text
        Dim tconf As New TelnetsForm

        tconf.ShowDialog()
        tconf.Dispose()
        tconf = Nothing
        FillTelnetConnections(TelnetConnectionsList, Curr)
    End Sub

    Private Sub Label37_Click(sender As System.Object, e As System.EventArgs) Handles Label37.Click
        MsgBox(Strings(237), vbInformation)
    End Sub

    Private Sub TotalSpeed_CheckedChanged(sender As Object, e As EventArgs) Handles TotalSpeed.CheckedChanged
        TotalSpeedProz.Enabled = TotalSpeed.Checked
    End Sub

    Private Sub TotalSpeedProz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalSpeedProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TotalSpeedProz_TextChanged(sender As Object, e As EventArgs) Handles TotalSpeedProz.TextChanged
        ' CheckInt is given the bounds -32000 to 32000 here, while AbsoluteSpeedProz below uses
        ' 100 to 32000.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub AbsoluteSpeedProz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AbsoluteSpeedProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub AbsoluteSpeedProz_TextChanged(sender As Object, e As EventArgs) Handles AbsoluteSpeedProz.TextChanged
        CheckInt(sender, True, 100, 32000)
    End Sub

    Private Sub AbsoluteSpeed_CheckedChanged(sender As Object, e As EventArgs) Handles AbsoluteSpeed.CheckedChanged
        AbsoluteSpeedProz.Enabled = AbsoluteSpeed.Checked
    End Sub

    ''' <summary>
    ''' Created in a field initializer rather than by the designer, so it is stopped and disposed by
    ''' hand in the Disposed handler.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub AddUserGroup_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' The timer polls only while the dialog is shown, and starts again when it is shown again.
        Timer1.Enabled = Me.Visible
    End Sub

    Private Sub AddUserGroup_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Timer1.Stop()
        Timer1.Dispose()
    End Sub

    ''' <summary>
    ''' Ctrl+Enter counts only when this dialog's handle is the foreground window. GlobalEnterDown
    ''' is cleared before OK runs, so one press fires once even if closing is cancelled.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub

        If GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub UseScript_CheckedChanged(sender As Object, e As EventArgs) Handles UseScript.CheckedChanged
        ScriptBox.Enabled = UseScript.Checked
    End Sub

    ''' <summary>
    ''' Opens the shared MyGroupForm on tab index 5 with the current script preselected, then
    ''' refills both script lists while keeping their previous texts.
    ''' </summary>
    Private Sub AddScript2_Click(sender As Object, e As EventArgs) Handles AddScript2.Click
        On Error Resume Next
        Dim cc As Integer = MyParams.ScriptsList.Count
        Dim val As String = ScriptsList1.Text
        Dim val2 As String = ScriptsList2.Text

        MyGroupForm.TabControl1.SelectTab(5)
        MyGroupForm.SelectAfeterShow = ScriptsList1.Text
        MyGroupForm.ShowDialog()

        FillScriptsLists(ScriptsList1, val, True)
        FillScriptsLists(ScriptsList2, val2, True)
    End Sub

    ''' <summary>
    ''' Turning AutoAdd on while no ranges exist opens the Add dialog at once.
    ''' </summary>
    Private Sub AutoAdd_Click(sender As Object, e As EventArgs) Handles AutoAdd.Click
        IPsList.Focus()

        If AutoAdd.Checked Then
            If MyIPRanges.Count = 0 Then
                ToolStripButton4_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub AddUserGroup_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        NameText.Focus()
    End Sub

    ''' <summary>
    ''' Builds a checkable popup listing every connection, with existing LinkedTIKs entries
    ''' pre-checked, then blocks in a DoEvents loop until the popup hides and rebuilds LinkedTIKs
    ''' from the checked tags.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Dim V3 As New MenuForm
        Dim Liste As New List(Of ListViewItem)
        Dim maxw As Integer = 1
        Dim pm As Single = 8.5
        V3.CustomPos = True
        V3.MenuList.BeginUpdate()
        Dim Item As ListViewItem
        For c = 0 To MyParams.ConnectParams.Count - 1
            Item = New ListViewItem(MyParams.ConnectParams(c).IP & If(MyParams.ConnectParams(c).Port <> 8728%, ":" & MyParams.ConnectParams(c).Port, ""))

            If MyParams.ConnectParams(c).Comment.Length > 0 Then Item.Text &= "  [" & MyParams.ConnectParams(c).Comment & "]"

            ' Width is estimated at 8.5 pixels per character, so a 20-character label asks for
            ' 170; maxw keeps the widest label.
            If Item.Text.Length * pm > maxw Then maxw = CInt(Item.Text.Length * pm)
            Item.Checked = LinkedTIKs.IndexOf(MyParams.ConnectParams(c).GUID) > -1
            Item.ImageIndex = 13
            Item.Tag = MyParams.ConnectParams(c).GUID
            Liste.Add(Item)
        Next

        V3.Items.AddRange(Liste)
        V3.MenuList.EndUpdate()
        ' GetSystemMetrics 4 and 33 are the caption height and the sizing-frame height; their sum
        ' plus 2 pushes the popup below the title bar.
        Dim wi As Integer = GetSystemMetrics(4)
        Dim he As Integer = GetSystemMetrics(33)
        wi += (he + 2%)
        Dim curs As Point = New Point(maxw, 18 * V3.Items.Count + 28)

        ' Height is 18 per item plus 28, capped at 600: 10 items give 208, while 40 items would
        ' give 748 and are cut to 600.
        If curs.Y > 600 Then curs.Y = 600
        Dim siz As Size = New Size(Me.Left + 47%, 90% + Button3.Height + Me.Top + wi)
        V3.Size = curs
        V3.Location = siz
        V3.MenuList.Columns(0).Width = V3.Width - 24%
        V3.Show()
        ' The popup gets a random 10-digit title so that AppActivate, which matches by title,
        ' brings this popup to the front.
        V3.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(V3.Text)

        Do While V3.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        LinkedTIKs.Clear()
        For c = 0 To V3.Items.Count - 1
            If V3.Items(c).Checked Then LinkedTIKs.Add(CLng(V3.Items(c).Tag))
        Next

    End Sub

    ''' <summary>
    ''' Same popup pattern as Button2, for cashiers, sized to Button3's width and shifted 233 pixels
    ''' from the form's left edge.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        On Error Resume Next
        Dim V3 As New MenuForm
        Dim Liste As New List(Of ListViewItem)
        V3.CustomPos = True
        V3.MenuList.BeginUpdate()
        For Each cshr In MyParams.CashiersList
            Dim Item As New ListViewItem(cshr.PublicName)
            Item.Checked = LinkedCashiers.IndexOf(cshr.GUID) > -1
            Item.ImageIndex = 0
            Item.Tag = New Object() {"cashier", cshr.GUID}
            Liste.Add(Item)
        Next
        V3.Items.AddRange(Liste)
        V3.MenuList.EndUpdate()
        Dim wi As Integer = GetSystemMetrics(4)
        Dim he As Integer = GetSystemMetrics(33)
        wi += (he + 2%)
        Dim curs As Point = New Point(Button3.Width, 18 * V3.Items.Count + 28)

        If curs.Y > 600 Then curs.Y = 600
        Dim siz As Size = New Size(Me.Left + 233%, 90% + Button3.Height + Me.Top + wi)
        V3.Size = curs
        V3.Location = siz
        V3.MenuList.Columns(0).Width = V3.Width - 24%
        V3.Show()
        V3.Text = GetRandomString(10, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9")
        AppActivate(V3.Text)

        Do While V3.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        LinkedCashiers.Clear()

        For c = 0 To V3.Items.Count - 1
            If V3.Items(c).Checked Then
                Select Case V3.Items(c).Tag(0)
                    Case "cashier"
                        ' Each checked GUID is looked up again and added only if a cashier is
                        ' still found for it.
                        Dim chs As Settings.CashierInfo = FindCashierIndexFromGUID(CLng(V3.Items(c).Tag(1)))
                        If Not IsNothing(chs) Then LinkedCashiers.Add(chs.GUID)
                End Select
            End If
        Next
    End Sub


    ''' <summary>
    ''' The Liqpay settings are opened through a temporary MyConfig instance's handler. If the
    ''' restored text is empty, index 0, the leading blank, is selected. Exceptions are logged
    ''' rather than shown.
    ''' </summary>
    Private Sub GroupsManagerStart_Click(sender As Object, e As EventArgs) Handles GroupsManagerStart.Click
        Try
            Dim mw As New MyConfig
            mw.LipPayPreference_Click(Me, Nothing)
            mw.Dispose()
            mw = Nothing
            Dim hh As String = LinkedLiqpay.Text
            FillLiqpays()
            LinkedLiqpay.Text = hh
            If LinkedLiqpay.Text.Length = 0 And LinkedLiqpay.Items.Count > 0 Then
                LinkedLiqpay.SelectedIndex = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub


    Private Sub OutInterface2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OutInterface2.SelectedIndexChanged
        ' Index 0 is the blank entry added by FillLists, so InfineteAdrList is enabled only when a
        ' real interface is chosen.
        InfineteAdrList.Enabled = OutInterface2.SelectedIndex > 0
    End Sub

    ''' <summary>
    ''' Same as GroupsManagerStart_Click, but for the Yandex settings, reached through
    ''' Button26_Click.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try
            Dim mw As New MyConfig
            mw.Button26_Click(Me, Nothing)
            mw.Dispose()
            mw = Nothing
            Dim hh As String = LinkedYandex.Text
            FillYandexes()
            LinkedYandex.Text = hh
            If LinkedYandex.Text.Length = 0 And LinkedYandex.Items.Count > 0 Then
                LinkedYandex.SelectedIndex = 0
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub ChangePortStatus_CheckedChanged(sender As Object, e As EventArgs) Handles ChangePortStatus.CheckedChanged

    End Sub

    ''' <summary>
    ''' Handled on Click rather than CheckedChanged, so the notice appears only when the user turns
    ''' the option on, not when it is set in code.
    ''' </summary>
    Private Sub ChangePortStatus_Click(sender As Object, e As EventArgs) Handles ChangePortStatus.Click
        If ChangePortStatus.Checked Then
            MsgBox(Strings(1254), vbInformation)
        End If
    End Sub

    ''' <summary>
    ''' The customer field and its label are usable only while syncing to User Manager is turned on.
    ''' </summary>
    Private Sub SyncToUserManager_CheckedChanged(sender As Object, e As EventArgs) Handles SyncToUserManager.CheckedChanged
        Label11.Enabled = SyncToUserManager.Checked
        UserManagerCustomer.Enabled = SyncToUserManager.Checked
    End Sub
End Class
End Namespace
