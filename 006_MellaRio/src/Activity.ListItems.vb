' Builds the rows and drives the refresh cycle for the activity window's lists. The connection
' list is virtual: RetrieveVirtualItem maps a display row through ActivityIndixes into
' ActivityDATA and lets GetStatItem format it. GetFlowItem formats FlowDATA2 records and
' GetFastItem formats FastDATA records for the other views. The refresh button fills ActivityDATA
' from worker threads, resizes the virtual list and can resolve host names. Shown restores the
' saved filter state and starts a 333 ms timer; FormClosing saves that state back and raises
' NowClosing and StopAll, which the refresh wait loop checks to stop early.
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Text
Imports ZentaLia.Core
Imports System.Threading
Imports ZentaLia.FindIndexCore
Imports System.ComponentModel
Imports ZentaLia.SecondTokenCore
Imports ZentaLia.LVItemHelper


' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms

    Private _buttState As ButtonState = ButtonState.Normal
    Private _buttPosition As Rectangle = New Rectangle
    Private ToolTipTimer As New System.Windows.Forms.Timer
    Private NeedToReShowToolTip As Boolean = True

#Region "INIT"
    ''' <summary>
    ''' Holds the designer's component container so code outside the designer part can reach it.
    ''' </summary>
    Friend components_ As System.ComponentModel.IContainer
    Friend Sub New()
        On Error Resume Next
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        components_ = components
        ' Runs after InitializeComponent so that every control it translates already exists; On
        ' Error Resume Next lets the form open even if a step fails.
        SLC.ReadTranslation(Me)
    End Sub

    Private Sub Activity_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        ' Column headers accept clicks only when NoFilterNetFlowResult is off, so header sorting
        ' follows that setting each time the window is activated.
        FlowList.HeaderStyle = If(MyParams.NoFilterNetFlowResult, ColumnHeaderStyle.Nonclickable, ColumnHeaderStyle.Clickable)
        Me.Enabled = Not Locked
    End Sub

    Private Sub Activity_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        MyParams.TrafficBillingSizeW = Width
        MyParams.TrafficBillingSizeH = Height
        Dim host As String
        Dim p As String
        Dim ip As String

        MyParams.ActivitySettings.UseFilter = FilterBar.Visible

        ' Filter lists and text fields are saved only while the filter bar is visible; with the
        ' bar hidden, the earlier saved values stay untouched.
        If MyParams.ActivitySettings.UseFilter Then
            MyParams.ActivitySettings.FilterListNo.Clear()
            MyParams.ActivitySettings.FilterListNo.AddRange(FilterListNo)
            MyParams.ActivitySettings.FilterListYes.Clear()
            MyParams.ActivitySettings.FilterListYes.AddRange(FilterListYes)
            host = DirectCast(HostText, ToolStripControlHost).Text
            MyParams.ActivitySettings.Host = host
            ip = DirectCast(IPText, ToolStripControlHost).Text
            MyParams.ActivitySettings.IP = ip
            p = DirectCast(PortText, ToolStripControlHost).Text
            MyParams.ActivitySettings.Port = p
            MyParams.ActivitySettings.Protocol = ProtocolText.SelectedIndex
            MyParams.ActivitySettings.Size = DirectCast(SizeText, ToolStripControlHost).Text
            ' The size comparison direction is stored as a Boolean: any MoreLessTriger above zero
            ' counts as true.
            MyParams.ActivitySettings.SizeD = MoreLessTriger > 0
            MyParams.ActivitySettings.UseNoFiters = UseNoFilter
            MyParams.ActivitySettings.UseYesFiters = UseYesFilter
        End If

        MyParams.ShowActivityRx = ShowRx.Checked
        MyParams.ShowActivityTx = ShowTx.Checked
        ' NowClosing makes a running refresh wait loop exit, so it stops pumping messages for a
        ' form that is closing.
        NowClosing = True
        StopAll = True
        MyParams.PrevTrafficTabView = TabControl1.SelectedIndex
        If Not IsNothing(SQLObj) Then
            If SQLObj.isConnected Then
                SQLObj.ConnectionClose()
            End If
        End If
        If Not IsNothing(SQLObj2) Then
            If SQLObj2.isConnected Then
                SQLObj2.ConnectionClose()
            End If
        End If
    End Sub

    Private Sub Activity_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next

        SetCap()

        ВклРаспознаваниеИмёнToolStripMenuItem.Checked = MyParams.DNSResolve

        ' Called directly with a Nothing argument so the view for the current tab is prepared
        ' before the first timer tick.
        TabControl1_SelectedIndexChanged(Me, Nothing)


        EnableDoubleBuffer(FlowList)
        EnableDoubleBuffer(ActivityList)

        Me._Text = Text

        ' ToolStripButton4_Click runs before the saved filter values are written back, so those
        ' values land in controls that are already set up.
        If MyParams.ActivitySettings.UseFilter Then
            ToolStripButton4_Click(Me, Nothing)
        End If


        If MyParams.ActivitySettings.UseFilter Then
            FilterListNo.AddRange(MyParams.ActivitySettings.FilterListNo)
            FilterListYes.AddRange(MyParams.ActivitySettings.FilterListYes)

            DirectCast(HostText, ToolStripControlHost).Text = MyParams.ActivitySettings.Host
            DirectCast(IPText, ToolStripControlHost).Text = MyParams.ActivitySettings.IP
            DirectCast(PortText, ToolStripControlHost).Text = MyParams.ActivitySettings.Port
            ProtocolText.SelectedIndex = MyParams.ActivitySettings.Protocol
            DirectCast(SizeText, ToolStripControlHost).Text = MyParams.ActivitySettings.Size

            ' A saved SizeD of False runs the menu handler for the opposite comparison, because
            ' the restored default is the value that SizeD True stands for.
            If Not MyParams.ActivitySettings.SizeD Then
                МеньшеToolStripMenuItem_Click(Me, Nothing)
            End If

            UseNoFilter = MyParams.ActivitySettings.UseNoFiters
            UseYesFilter = MyParams.ActivitySettings.UseYesFiters
            ' Applies the restored filter only after both lists, every text field and both Use
            ' flags are back in place.
            ToolStripButton4_Click_1(Me, Nothing)
        End If
        ' The filter menu item shows as checked only when an enabled filter list actually holds
        ' entries; an enabled but empty list leaves it unchecked.
        LanListFilter.Checked = (UseYesFilter And FilterListYes.Count > 0) Or (UseNoFilter And FilterListNo.Count > 0)
        MyTimer = New System.Windows.Forms.Timer
        MyTimer.Interval = 333
        MyTimer.Enabled = True
        AddHandler MyTimer.Tick, New EventHandler(AddressOf MyTimer_Tick)


    End Sub
#End Region

    ''' <summary>
    ''' CtrlDown is cleared when Ctrl is released, so Ctrl+A works only while Ctrl is still held.
    ''' </summary>
    Private Sub ActivityList_KeyUp(sender As Object, e As KeyEventArgs) Handles ActivityList.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            MainFRM.ArrowPressed = False
        End If
        If e.KeyCode = Keys.A And CtrlDown Then
            Dim item As LVITEM
            item = New LVITEM
            item.stateMask = 2
            item.state = 2
            ' Passes index -1 with state and mask 2 straight to the native list control, because a
            ' virtual ListView cannot select its rows through the managed Items collection.
            SendMessageLVI(CInt(ActivityList.Handle), 4139, -1, item)
        End If
    End Sub

    ''' <summary>
    ''' Each ActivityDATA entry pairs a router GUID at position 0 with an MTRI record at position 1,
    ''' and ActivityIndixes turns the display row into the data index. Any lookup failure gives a
    ''' placeholder row from RetGoodItem, so the list never receives Nothing.
    ''' </summary>
    Private Sub GroupsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles ActivityList.RetrieveVirtualItem
        Dim ActDATA As MTRI
        Try
            ActDATA = ActivityDATA(ActivityIndixes(e.ItemIndex))(1)
            e.Item = GetStatItem(ActivityDATA(ActivityIndixes(e.ItemIndex))(0), ActDATA)
        Catch ex As Exception
            e.Item = RetGoodItem(ActivityList)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank row with seven empty cells (the item text plus six subitems), for use where
    ''' a real row cannot be built.
    ''' </summary>
    Public Function RetGoodActiveItem() As ListViewItem
        On Error Resume Next
        RetGoodActiveItem = New ListViewItem("")
        RetGoodActiveItem.SubItems.AddRange(New ListViewItem.ListViewSubItem() {
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, ""),
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, ""),
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, ""),
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, ""),
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, ""),
            New ListViewItem.ListViewSubItem(RetGoodActiveItem, "")})
    End Function

    ''' <summary>
    ''' Builds a nine-cell connection row: router address, protocol, client, local IP or alias,
    ''' destination host or IP, port, TCP state, timeout and Ret. The connection ID goes into the
    ''' Tag, where the close-connection command reads it.
    ''' </summary>
    Private Function GetStatItem(TikGUID As Long, ActDATA As MTRI) As ListViewItem
        On Error Resume Next

        Dim ip As String
        'Parse the destination field

        Dim DestArray = Split(ActDATA.dst_address.ToString, ":")
        ip = DestArray(0)
        ' A destination whose host name is resolved (ResolveHosts) shows that name.
        Dim CachedHost As String = GetCachedHost(ip, True)
        If CachedHost.Length > 0 Then ip = CachedHost
        ' If dst_address has no colon, this index fails; On Error Resume Next then leaves port as
        ' Nothing, and the check below turns it into "0".
        Dim port As String = DestArray(1)
        Dim protocol As String = ActDATA.Protocol.ToString
        Dim lvi As ListViewItem
        Dim l3 As ListViewItem.ListViewSubItem

        Dim delta2 As String = ActDATA.Timeout.ToString
        Dim tcp_state As String = ActDATA.TCP_State.ToString
        Dim id As String = ActDATA.ID.ToString
        Dim ret As String = ActDATA.Ret
        Dim UsrIND As Integer = ActDATA.Tag
        Dim NetworkObject As String
        If IsNothing(port) Then
            port = 0
        End If

        NetworkObject = "?"

        Dim TikIND As Integer = -1
        TikIND = FindTikIndexFromGUID(TikGUID)
        If TikIND > -1 Then
            NetworkObject = MyParams.ConnectParams.Item(TikIND).IP & If(MyParams.ConnectParams.Item(TikIND).Port = 8728, "", ":" & MyParams.ConnectParams.Item(TikIND).Port)
        End If

        lvi = New ListViewItem(NetworkObject)
        lvi.SubItems.Add(New ListViewItem.ListViewSubItem(lvi, protocol.ToUpper))


        l3 = New ListViewItem.ListViewSubItem(lvi, If(UsrIND > -1, UsersArray(UsrIND).Autorize.Client, ""))
        lvi.SubItems.Add(l3)

        Dim fIP As String = ""

        If UsrIND > -1 Then
            ' The local address is the part of src_address before the colon, looked up among the
            ' user's IP entries; with no matching entry the cell stays empty.
            Dim ipInfo As Settings.IP_MAC_Info = FindIPIndex(UsersArray(UsrIND), Split(ActDATA.src_address, ":")(0))
            If Not IsNothing(ipInfo) Then
                If UsersArray(UsrIND).Autorize.DialIn Then
                    Dim AliasName As String = ""
                    AliasName = ipInfo.AdditionalCrendential.Login
                    If AliasName.Length >= 3 Then
                        fIP = AliasName & " [" & ipInfo.IP & "]"
                    Else
                        fIP = ipInfo.IP
                    End If
                Else
                    fIP = ipInfo.IP
                End If
            End If
        End If


        l3 = New ListViewItem.ListViewSubItem(lvi, fIP)
        lvi.SubItems.Add(l3)

        l3 = New ListViewItem.ListViewSubItem(lvi, ip)
        lvi.SubItems.Add(l3)

        l3 = New ListViewItem.ListViewSubItem(lvi, port)
        lvi.SubItems.Add(l3)


        l3 = New ListViewItem.ListViewSubItem(lvi, tcp_state)
        lvi.SubItems.Add(l3)

        l3 = New ListViewItem.ListViewSubItem(lvi, delta2)
        lvi.SubItems.Add(l3)



        l3 = New ListViewItem.ListViewSubItem(lvi, ret)
        lvi.SubItems.Add(l3)

        lvi.Tag = id

        Return lvi
    End Function


    Private Function GetFlowItem(Ind As Object) As ListViewItem
        On Error Resume Next
        Dim rDate As String
        rDate = DateFromUNIXtime(FlowDATA2(Ind).ActionDate)
        Dim proto As Byte = FlowDATA2(Ind).ProtoAndDirection
        Dim trafSize As String = FlowDATA2(Ind).TrafSize
        ' Stored ports are shifted by 32768. A stored -32768 becomes 0 and shows "Any IP"; a
        ' stored 32767 becomes 65535 and shows the range text "[1025-65025]". In both cases the
        ' protocol cell reads "Any".
        Dim Port As Integer = FlowDATA2(Ind).Port + 32768
        Dim IP As String
        IP = If(Port = 0, "Any IP", New IPAddress(BitConverter.GetBytes(FlowDATA2(Ind).IP)).ToString)
        Dim hostName As String

        Dim fIP As String
        If IsNothing(FlowDATA2(Ind).Host) Then
            hostName = " "
        Else
            If FlowDATA2(Ind).Host.Length Then
                ' A host name equal to the IP text is replaced by "-", and a missing or empty name
                ' by a space, so hostName is never empty when the Substring call below runs.
                If FlowDATA2(Ind).Host <> IP Then
                    hostName = FlowDATA2(Ind).Host
                Else
                    hostName = "-"
                End If
            Else
                hostName = " "
            End If
        End If


        fIP = ""
        ' The user is found by short GUID and then located in UsersArray; -1 means no user, which
        ' leaves both the user name and the IP cell blank.
        Dim USrIND As Integer = UsersArray.IndexOf(FindUSRindexFromShort2GUID2(FlowDATA2(Ind).UsrGuid, 0))

        'Intelligence IP
        Dim Usrname As String = ""
        If USrIND > -1 Then
            Usrname = UsersArray(USrIND).Autorize.Client
            If FlowDATA2(Ind).AccIndex.ToString.Length > 0 Then
                Dim r As Settings.IP_MAC_Info = FindAccIndex(UsersArray(USrIND), FlowDATA2(Ind).AccIndex)
                If IsNothing(r) Then
                    ' With no matching account entry, the code jumps to row building and skips the
                    ' alias logic, so the user name is filled but the IP cell stays empty.
                    GoTo 10
                End If
                If UsersArray(USrIND).Autorize.DialIn Then
                    Dim AliasName As String = ""
                    ' An AccIndex above zero takes the alias from the extra credential; an
                    ' AccIndex of zero uses the user's own login.
                    If Int(FlowDATA2(Ind).AccIndex) > 0 Then
                        AliasName = r.AdditionalCrendential.Login
                    Else
                        AliasName = UsersArray(USrIND).Autorize.Login
                    End If

                    If AliasName.Length >= 3 Then
                        fIP = AliasName & " [" & r.IP & "]"
                    Else
                        fIP = r.IP
                    End If
                Else
                    fIP = r.IP
                End If
            End If
        End If


10:
        Dim lvi As ListViewItem
        Dim lvsi As ListViewItem.ListViewSubItem
        lvi = New ListViewItem(rDate)
        lvsi = New ListViewItem.ListViewSubItem(lvi, Usrname)

        lvi.SubItems.Add(lvsi)
        lvsi = New ListViewItem.ListViewSubItem(lvi, fIP)
        lvi.SubItems.Add(lvsi)
        lvsi = New ListViewItem.ListViewSubItem(lvi, IP & ":" & If(Port <> 0 And Port <> 65535, Port, "[1025-65025]"))
        lvi.SubItems.Add(lvsi)

        ' A proto value above 128 has 128 removed before the protocol lookup and later gets image
        ' 0; 128 itself and lower values are looked up as they are and get image 1.
        lvsi = New ListViewItem.ListViewSubItem(lvi, If(proto > 128, GetProtocolFromIND2(proto - 128), GetProtocolFromIND2(proto)))
        If Port = 0 Or Port = 65535 Then
            lvsi.Text = "Any"
        End If
        lvi.SubItems.Add(lvsi)

        ' Puts a space every three digits from the right: i moves back three positions per pass
        ' (the Next step of -1 plus the -2 inside), so "1234567" becomes "1234 567" and then "1
        ' 234 567".
        For i As Integer = trafSize.Length - 3 To 1 Step -1
            trafSize = trafSize.Insert(i, " ")
            i = i - 2
        Next
        lvsi = New ListViewItem.ListViewSubItem(lvi, trafSize)
        lvi.SubItems.Add(lvsi)

        ' Only host names that begin with "=" fill this column, with the "=" removed; every other
        ' value leaves the column blank.
        lvsi = New ListViewItem.ListViewSubItem(lvi, If(hostName.Substring(0, 1) = "=", Mid(hostName, 2), ""))
        lvi.SubItems.Add(lvsi)

        lvi.Tag = IP
        ' The row's Tag holds the IP text and the user cell's Tag holds the user GUID, so handlers
        ' can act on a row without parsing its displayed text.
        lvi.SubItems.Item(1).Tag = FlowDATA2(Ind).UsrGuid
        lvi.ImageIndex = If(proto > 128, 0, 1)

        Return lvi
    End Function

    Private Function GetFastItem(Ind As Object) As ListViewItem
        On Error Resume Next
        Dim rDate As DateTime
        Dim rDatesTring As String = ""

        Dim Lvit As ListViewItem
        Dim sub1 As ListViewItem.ListViewSubItem

        ' Position 0 of a FastDATA entry holds the user GUID, position 1 the Unix time, and
        ' positions 2 and 3 the two value columns.
        rDate = DateFromUNIXtime(FastDATA(Ind)(1))

        ' With the day view on, the full date is shown; otherwise only the month name and year,
        ' such as the month name followed by 2023.
        If ДеньToolStripMenuItem.Checked Then
            rDatesTring = rDate
        Else
            rDatesTring = GetMonthName(rDate.Month) & " " & rDate.Year
        End If

        Dim Usrname As String = ""
        Dim foundUser As User
        foundUser = Nothing
        ' The user is looked up only when the tag is numeric; any other tag leaves the user name
        ' blank.
        If IsNumeric(FastDATA(Ind)(0)) Then ' in old ver, tag contains usr global guid
            foundUser = FindUSRindexFromShortGUID3(FastDATA(Ind)(0), 0)
            If Not IsNothing(foundUser) Then
                Usrname = foundUser.Autorize.Client
            End If
        End If
        Lvit = New ListViewItem(rDatesTring)
        sub1 = New ListViewItem.ListViewSubItem(Lvit, Usrname)
        Lvit.SubItems.Add(sub1)

        sub1 = New ListViewItem.ListViewSubItem(Lvit, FastDATA(Ind)(2))
        Lvit.SubItems.Add(sub1)

        sub1 = New ListViewItem.ListViewSubItem(Lvit, FastDATA(Ind)(3))
        Lvit.SubItems.Add(sub1)


        Lvit.ImageIndex = 0
        Return Lvit
    End Function

#Region "Buttons"
    Private Sub ВклРаспознаваниеИмёнToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВклРаспознаваниеИмёнToolStripMenuItem.Click
        ВклРаспознаваниеИмёнToolStripMenuItem.Checked = Not ВклРаспознаваниеИмёнToolStripMenuItem.Checked

        MyParams.DNSResolve = ВклРаспознаваниеИмёнToolStripMenuItem.Checked
        ' Switching name resolution on resolves the current data at once: all ActivityDATA indexes
        ' on the first tab, or ResolveHosts2 on the other tab. The tab's refresh button is
        ' disabled while this runs. Switching it off only saves the setting.
        If MyParams.DNSResolve Then
            If TabControl1.SelectedIndex = 0 Then
                ToolStripButton6.Enabled = False
                StatusLabel1.Text = Strings.Item(337)
                Dim n(ActivityDATA.Count - 1) As Integer
                For i As Int32 = 0 To n.Length - 1 : n(i) = i : Next
                ResolveHosts(n)
                ToolStripButton6.Enabled = True
                StatusLabel1.Text = ""
            Else
                ToolStripButton3.Enabled = False
                StatusLabel1.Text = Strings.Item(337)
                ResolveHosts2()
                StatusLabel1.Text = ""
                ToolStripButton3.Enabled = True
            End If
        End If
    End Sub

    Private Sub ToolStripDropDownButton1_Click(sender As Object, e As EventArgs) Handles ToolStripDropDownButton1.Click
        ToolStripDropDownButton1.ShowDropDown()
    End Sub

    Private Sub ЗакрытьСоединениеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗакрытьСоединениеToolStripMenuItem.Click
        On Error Resume Next

        ' Each selected row adds one "CLOSE_CONNECTION=<id>" entry to ActionStack, using the
        ' connection ID from GetStatItem's Tag; the close itself happens wherever ActionStack is
        ' processed.
        For CI As Integer = ActivityList.SelectedItems.Count - 1 To 0 Step -1
            MyParams.ActionStack.Add("CLOSE_CONNECTION=" & ActivityList.SelectedItems(CI).Tag)
        Next

    End Sub

    Private Sub HideBTN_Click(sender As Object, e As EventArgs) Handles HideBTN.Click
        Me.Close()
    End Sub

    Private Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click
        On Error Resume Next
        ' Processing blocks a second refresh from starting, which could otherwise happen because
        ' the DoEvents calls below let the button's click run again.
        If Processing Then Exit Sub
        ActivityList.BeginUpdate()
        Processing = True
        StatusLabel.Text = Strings.Item(338)
        ToolStripButton6.Enabled = False

        ' The virtual list is set to zero rows before ActivityDATA is replaced, so it never asks
        ' for rows that no longer exist.
        ActivityList.VirtualListSize = 0
        Application.DoEvents()

        Dim FClients As New List(Of String)

        ' "*" asks the workers for every client; otherwise only the names in Usr are requested.
        If AllClients Then
            FClients.Add("*")
        Else
            FClients.AddRange(Usr)
        End If


        Dim ThreadList As New List(Of Thread)
#If Mikrotik Then
        ' The connections are read from the routers; the remote console holds no router
        ' connections, so its list stays empty.
        Dim CurrStat As New List(Of CurrLanStat)
#End If


        Dim StartWaitTime As DateTime = Now

#If Mikrotik Then
        ' Starts one LAN_ACTIVITY worker thread for each router that is enabled and was connected
        ' at last check. CurrStat and ThreadList are filled in the same order, so index i refers
        ' to the same worker in both.
        For i As Integer = MyParams.ConnectParams.Count - 1 To 0 Step -1
            If MyParams.ConnectParams.Item(i).Enabled And MyParams.MTikObjects(i).LastConnectState Then
                Dim lanStat As New CurrLanStat(FClients)
                CurrStat.Add(lanStat)
                lanStat.TikInd = i

                Dim ThreadLan As New Thread(AddressOf lanStat.LAN_ACTIVITY)
                ThreadLan.Start()
                ThreadList.Add(ThreadLan)
            End If
        Next
#End If


WaitAll:

        Application.DoEvents()

        Thread.Sleep(1)

        If NowClosing Then Exit Sub
        ' Waiting stops after 45 seconds even if a worker is still running, so a router that never
        ' answers cannot hold the window forever.
        If ((Now - StartWaitTime).TotalSeconds > 45) Then
            GoTo 10
        End If

        For i As Int32 = 0 To ThreadList.Count - 1
            Dim State As System.Threading.ThreadState = ThreadList.Item(i).ThreadState
            ' A thread in the Running or WaitSleepJoin state is still working, so the loop polls
            ' again. Waiting ends once no thread is in either state.
            If State = System.Threading.ThreadState.Running Or State = System.Threading.ThreadState.WaitSleepJoin Then
                GoTo WaitAll
            End If
        Next


10:


        ActivityList.VirtualListSize = 0
        ActivityDATA.Clear()

#If Mikrotik Then
        For i As Int32 = 0 To ThreadList.Count - 1
            ' Results from every worker are appended in thread order to form the new ActivityDATA.
            ActivityDATA.AddRange(CurrStat.Item(i).LanAct)
        Next
#End If

        If TabControl1.SelectedIndex = 0 Then Status0.Text = Strings.Item(93) & ActivityDATA.Count

        StatusLabel.Text = Strings.Item(337)
        Application.DoEvents()

        ' With no data, the bound is -1 and VB creates an empty array, so ResolveHosts gets no
        ' indexes.
        Dim Indixes(ActivityDATA.Count - 1) As Integer
        For IND As Integer = 0 To Indixes.Length - 1
            Indixes(IND) = IND
        Next
        FillList()

        ' The virtual size is set only after FillList, so the list asks for rows once the data and
        ' index mapping are complete.
        ActivityList.VirtualListSize = ActivityDATA.Count

        If ВклРаспознаваниеИмёнToolStripMenuItem.Checked Then
            ResolveHosts(Indixes)
        End If

        Processing = False
        StatusLabel.Text = ""
        ToolStripButton6.Enabled = True
        ActivityList.EndUpdate()

    End Sub
#End Region

End Class
#If Mikrotik Then
End Namespace
#End If
