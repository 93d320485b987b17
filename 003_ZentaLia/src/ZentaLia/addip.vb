' Keeps a list of address records (IP, MAC, comment, login, password, dates, ids, account index)
' in parallel lists, edits them through an IP2 dialog and shows them in a virtual ListView.
' FillList sorts the records by the clicked column and stores the result in AccIndixes, which maps
' each display row to a list index. RetrieveVirtualItem, edit, delete and MAC lookup all read
' records through that map, so FillList must run after any change to the lists. Adding can expand
' a start-to-end address range into separate records, and CheckIPandMAC then drops duplicates by
' IP or non-empty MAC. The column count, three or more, decides whether login and password are
' shown and edited.
Namespace ZentaLia
Partial Class AddIP
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The owning AddUsr form; its SelectedUsers, TarifsBOX and GroupsBOX are read when records are
    ''' added or MACs are looked up.
    ''' </summary>
    Friend BackLink As AddUsr
    ''' <summary>
    ''' Entries at the same index across these lists form one record, so adds and removals touch
    ''' them together. Logins and passwords are appended only in the single-address path of the
    ''' wider layout, so those two lists can be shorter; CheckIPandMAC checks their length before
    ''' removing.
    ''' </summary>
    Friend AddintionalIP As New List(Of String)
    Friend AddintionalMAC As New List(Of String)
    Friend AddintionalMAC2 As New List(Of String)
    Friend AddintionalComments As New List(Of String)
    Friend AddintionalLogins As New List(Of String)
    Friend AddintionalPasss As New List(Of String)
    Friend AddintionalCreationDate As New List(Of Date)
    Friend AddintionalLastactivityDate As New List(Of Date)
    Friend AdditionalGUIDs As New List(Of Long)
    ''' <summary>
    ''' Per record, either AccsMAX of the owner's first selected user or the record count at the
    ''' moment it was added.
    ''' </summary>
    Friend Acc_Indixes As New List(Of Integer)
    ''' <summary>
    ''' ColSort is the column FillList sorts by. DirectionSort at zero or below keeps ascending
    ''' order, and above zero reverses it.
    ''' </summary>
    Friend ColSort As Integer = 0
    Friend DirectionSort As Integer = -1
    ''' <summary>
    ''' Display row to record index, rebuilt by FillList; its length is the record count at the last
    ''' FillList call.
    ''' </summary>
    Friend AccIndixes As Long()
    ''' <summary>
    ''' Polled every 10 ms from Load to catch Ctrl+Enter as a shortcut for OK.
    ''' </summary>
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Public Sub New()

        ' Этот вызов является обязательным.
        SLC.ReadTranslation(Me)
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        InitializeComponent()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    ''' <summary>
    ''' Timer1_Tick also calls this when Ctrl+Enter is pressed while the form is in front.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Adds one address or a range typed in the IP2 dialog, then drops duplicates and refreshes the
    ''' list.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next


        ' Add mode passes Tag 0, while the edit handler passes the selected row index.
        Dim IP As New IP2
        IP.Button1.Tag = 0
        IP.BackLink = Me
        IP.Tag = Me.Tag
        ' The three-column layout hides the credentials panel and shrinks the dialog. The wider
        ' layout hides the second address box, so only single addresses can be entered there.
        If Me.IPList.Columns.Count = 3 Then
            IP.Height = 130
            IP.CrendentialsPanel.Visible = False
            IP.IPPanel.Top = 8
            IP.Button1.Height = 73
        Else
            IP.Button2.Left = IP.ReadMac.Left
            IP.IpText.Width = 203
            IP.IpText2.Visible = 0
        End If
        IP.Button2_Click(Me, Nothing)
        If IP.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ' Both boxes must split into four dot-separated parts for a range; an empty second box
            ' splits into one part, which leads to the single-address path.
            Dim ips() As String = Split(IP.IpText.Text.Trim(" "), ".")
            Dim ips2() As String = Split(IP.IpText2.Text.Trim(" "), ".")

            If ips.Length = 4 And ips2.Length = 4 Then
                'обработка
                For i As Integer = ips(0) To ips2(0)
                    Dim lastiP_2 As Integer = ips2(1)
                    If i <> ips2(0) Then lastiP_2 = 255
                    For i2 As Integer = ips(1) To lastiP_2
                        Dim LastIP_3 As Integer = ips2(2)
                        If i <> ips2(0) Or i2 <> ips2(1) Then
                            LastIP_3 = 255
                        End If
                        For i3 As Integer = ips(2) To LastIP_3
                            Dim LastIP_4 As Integer = ips2(3)
                            If i <> ips2(0) Or i2 <> ips2(1) Or i3 <> ips2(2) Then
                                LastIP_4 = 255
                            End If
                            For i4 As Integer = ips(3) To LastIP_4
                                AddintionalIP.Add(i & "." & i2 & "." & i3 & "." & i4)
                                AddintionalMAC.Add(IP.MacText.Text)
                                AddintionalComments.Add(IP.CommentText.Text)
                                AddintionalCreationDate.Add(Now)
                                AddintionalLastactivityDate.Add(Nothing)
                                AdditionalGUIDs.Add(0)
                                ' The count taken after the comment was added equals the new
                                ' record's 1-based position.
                                If Me.BackLink.SelectedUsers.Count > 0 Then
                                    Me.Acc_Indixes.Add(Me.BackLink.SelectedUsers(0).Autorize.AccsMAX)
                                Else
                                    Acc_Indixes.Add(AddintionalComments.Count)
                                End If

                                ' The count includes records that already existed, so the range
                                ' stops once the list holds 128 entries. Control jumps past the
                                ' loops, keeping the records added so far.
                                If AddintionalIP.Count > 127 Then
                                    MsgBox(Core.Strings(1169), MsgBoxStyle.Exclamation)
                                    GoTo c
                                End If
                            Next
                            ' After the first pass, inner octets restart from 0, not from the
                            ' start address's value.
                            ips(3) = "0"
                        Next
                        ips(2) = "0"
                    Next
                    ips(1) = "0"
                Next
            Else
                'одиночное добавление
                AddintionalIP.Add(IP.IpText.Text)
                AddintionalMAC.Add(IP.MacText.Text)
                AddintionalComments.Add(IP.CommentText.Text)
                AddintionalCreationDate.Add(Now)
                AddintionalLastactivityDate.Add(Nothing)
                AdditionalGUIDs.Add(0)
                If Me.BackLink.SelectedUsers.Count > 0 Then
                    Me.Acc_Indixes.Add(Me.BackLink.SelectedUsers(0).Autorize.AccsMAX)
                Else
                    Acc_Indixes.Add(AddintionalComments.Count)
                End If

                ' Logins and passwords are collected only when their columns exist.
                If Me.IPList.Columns.Count > 3 Then
                    AddintionalLogins.Add(IP.LoginText.Text)
                    AddintionalPasss.Add(IP.PassText.Text)
                End If
            End If
        End If
' Both add paths, and an early stop, end here: duplicates are removed, then the Activated handler
' rebuilds the sort map and sets the virtual row count.
c:
        CheckIPandMAC()
        AddIP_Activated(Me, Nothing)
    End Sub
    ''' <summary>
    ''' For each record from the last down, compares it with every later record. On a match by IP,
    ''' or by the same non-empty MAC, it removes the earlier one and moves on. Going downward means
    ''' a removal never shifts records not yet visited. Example: A, B, A becomes B, A.
    ''' </summary>
    Private Sub CheckIPandMAC()
        For i As Integer = AddintionalIP.Count - 1 To 0 Step -1
            For i2 As Integer = AddintionalIP.Count - 1 To i + 1 Step -1

                If (AddintionalIP(i) = AddintionalIP(i2) Or _
                (AddintionalMAC(i) = AddintionalMAC(i2) And AddintionalMAC(i).Length > 0)) And i <> i2 Then
                    ' The later entry is kept: the earlier one is removed from every list.
                    AddintionalIP.RemoveAt(i)
                    AddintionalMAC.RemoveAt(i)
                    AddintionalComments.RemoveAt(i)
                    If i < AddintionalLogins.Count Then AddintionalLogins.RemoveAt(i)
                    If i < AddintionalPasss.Count Then AddintionalPasss.RemoveAt(i)
                    AddintionalCreationDate.RemoveAt(i)
                    AddintionalLastactivityDate.RemoveAt(i)
                    AdditionalGUIDs.RemoveAt(i)
                    Acc_Indixes.RemoveAt(i)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Runs on each activation, including when an IP2 dialog closes, so the list follows the
    ''' current records. Input is disabled while the shared Locked flag is set.
    ''' </summary>
    Private Sub AddIP_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        FillList()
        IPList.VirtualListSize = AddintionalIP.Count
        Me.Enabled = Not Locked
    End Sub
    ''' <summary>
    ''' Clearing GlobalEnterDown before the timer starts keeps an Enter pressed before the form
    ''' opened from triggering OK.
    ''' </summary>
    Private Sub AddIP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
        ' In the 5-column layout, column 0 holds the IP, so the default sort uses it as the key.
        If Me.IPList.Columns.Count = 5 Then
            ColSort = 0
        End If
    End Sub
    ''' <summary>
    ''' Clicking the sorted column again flips the direction. Clicking a different column keeps the
    ''' current direction. Example: DirectionSort -1 and ColSort 0; a click on 1 sorts ascending by
    ''' MAC, and a second click on 1 sets DirectionSort to 1.
    ''' </summary>
    Private Sub IPList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles IPList.ColumnClick
        On Error Resume Next
        Dim dirsort As Integer = 0
        If ColSort = e.Column Then dirsort = 1
        ColSort = e.Column
        If dirsort = 1 Then
            DirectionSort = -DirectionSort
        End If
        FillList()
        EnableDoubleBuffer(Me.IPList)
    End Sub
    ''' <summary>
    ''' Works only with a selection: Enter or Space edits, Insert adds and Delete removes.
    ''' </summary>
    Private Sub IPList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IPList.KeyDown
        If IPList.SelectedIndices.Count > 0 Then
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
                ToolStripButton3_Click(Me, Nothing)
            End If
            If e.KeyCode = Keys.Insert Then
                ToolStripButton1_Click(Me, Nothing)
            End If
            If e.KeyCode = Keys.Delete Then
                ToolStripButton2_Click(Me, Nothing)
            End If
        End If
    End Sub
    Private Sub IPList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IPList.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If IPList.SelectedIndices.Count > 0 Then
                ToolStripButton3_Click(Me, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds each row on demand from the record that AccIndixes maps it to, with two or four
    ''' subitems by layout. If any lookup throws, a blank item is returned so the ListView still
    ''' receives one.
    ''' </summary>
    Private Sub IPList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles IPList.RetrieveVirtualItem
        Try

            Dim i As Integer = AccIndixes(e.ItemIndex)
            Dim LV As New ListViewItem(AddintionalIP(i))
            If sender.Columns.count = 3 Then
                LV.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalMAC(i)), _
                    New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalComments(i))})
            Else
                LV.SubItems.AddRange(New System.Windows.Forms.ListViewItem.ListViewSubItem() {New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalMAC(i)), _
                    New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalComments(i)), _
                    New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalLogins(i)), _
                    New System.Windows.Forms.ListViewItem.ListViewSubItem(LV, AddintionalPasss(i))})
            End If
            e.Item = LV
        Catch ex As Exception
            Dim LV As New ListViewItem("")
            Dim LVI As New ListViewItem.ListViewSubItem(LV, "")
            LV.SubItems.Add(LVI)
            e.Item = LV

        End Try

    End Sub

    Private Sub IPList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPList.SelectedIndexChanged
        On Error Resume Next
        If IPList.SelectedIndices.Count > 0 Then
            ToolStripButton3.Enabled = True
            ToolStripButton2.Enabled = True
            GetMyMAC.Enabled = True
            ОпределитьЬФСToolStripMenuItem.Enabled = True
        Else
            ToolStripButton3.Enabled = False
            ToolStripButton2.Enabled = False
            GetMyMAC.Enabled = False
            ОпределитьЬФСToolStripMenuItem.Enabled = False
        End If
    End Sub

    Private Sub AddIP_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        On Error Resume Next
        EnableDoubleBuffer(Me.IPList)
    End Sub

    ''' <summary>
    ''' Removes all selected records after confirmation, then rebuilds the sort map and row count.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        On Error Resume Next
        If MsgBox(Core.Strings(247), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim array(IPList.SelectedIndices.Count - 1) As Integer
            IPList.SelectedIndices.CopyTo(array, 0)
            For i As Integer = 0 To array.Length - 1
                array(i) = AccIndixes(array(i))
            Next
            System.Array.Sort(array)
            IPList.BeginUpdate()
            ' Removing from the highest record index down keeps the indices still waiting valid.
            ' Example: rows mapping to 4, 1, 3 sort to 1, 3, 4 and are removed as 4, 3, 1.
            For i As Integer = array.Length - 1 To 0 Step -1
                ' Selected rows are display positions. Each one was mapped through AccIndixes
                ' and sorted before removing from the lists.
                Dim index As Integer = array(i)
                AddintionalIP.RemoveAt(index)
                AddintionalMAC.RemoveAt(index)
                AddintionalMAC2.RemoveAt(index)
                AddintionalComments.RemoveAt(index)
                AddintionalLogins.RemoveAt(index)
                AddintionalPasss.RemoveAt(index)
                AddintionalCreationDate.RemoveAt(index)
                Acc_Indixes.RemoveAt(index)
                AddintionalLastactivityDate.RemoveAt(index)
                AdditionalGUIDs.RemoveAt(index)
            Next
            FillList()
            IPList.VirtualListSize = AddintionalIP.Count
            IPList.EndUpdate()
        End If
    End Sub

    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        ToolStripButton1_Click(Me, Nothing)
    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        ToolStripButton2_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Edits the first selected record in IP2, which is filled from the row's text. The original
    ''' values are also stored in Tags, and Button1.Tag holds the display row.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        On Error Resume Next
        If IPList.SelectedIndices.Count = 0 Then Exit Sub
        Dim IP As New IP2
        IP.Button1.Tag = 1
        IP.BackLink = Me
        ' On a virtual list this item comes from RetrieveVirtualItem, so it shows the record that
        ' AccIndixes maps to.
        Dim LI As ListViewItem = Me.IPList.Items(IPList.SelectedIndices(0))
        IP.IpText2.Visible = 0
        IP.Label1.Visible = 0
        If IPList.Columns.Count = 3 Then
            IP.Height = 130
            IP.CrendentialsPanel.Visible = False
            IP.IPPanel.Top = 8
            IP.Button1.Height = 73
        Else
            IP.Button2.Left = IP.ReadMac.Left
            IP.IpText.Width = 203
            IP.IpText2.Visible = 0
        End If
        IP.Button1.Tag = IPList.SelectedIndices(0)

        IP.IpText.Tag = LI.Text.Trim(" ")
        IP.IpText.Text = LI.Text.Trim(" ")
        IP.MacText.Tag = LI.SubItems(1).Text.Trim(" ")
        IP.MacText.Text = LI.SubItems(1).Text.Trim(" ")
        IP.CommentText.Text = LI.SubItems(2).Text.Trim(" ")
        If IPList.Columns.Count > 3 Then
            IP.LoginText.Tag = LI.SubItems(3).Text.Trim(" ")
            IP.LoginText.Text = LI.SubItems(3).Text.Trim(" ")
            IP.PassText.Text = LI.SubItems(4).Text.Trim(" ")
        End If
        If IP.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The display row is mapped again through AccIndixes so the right record is
            ' overwritten.
            Dim index As Integer = AccIndixes(IPList.SelectedIndices(0))

            AddintionalIP(index) = IP.IpText.Text.Trim(" ")
            AddintionalMAC(index) = IP.MacText.Text.Trim(" ")
            AddintionalComments(index) = IP.CommentText.Text.Trim(" ")
            AddintionalLogins(index) = IP.LoginText.Text.Trim(" ")
            AddintionalPasss(index) = IP.PassText.Text.Trim(" ")
            FillList()
            IPList.Refresh()
        End If
        ' An edit can create a duplicate IP or MAC. In that case the earlier record is removed,
        ' which can be the one just edited.
        CheckIPandMAC()
        IP.Dispose()
        IP = Nothing
    End Sub

    Private Sub IPContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IPContext.Opening
        If IPList.SelectedIndices.Count = 0 Then
            УдалитьИнтервалToolStripMenuItem.Enabled = False
            ОграниченияСкоростиToolStripMenuItem.Enabled = False
        Else
            УдалитьИнтервалToolStripMenuItem.Enabled = True
            ОграниченияСкоростиToolStripMenuItem.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' For each selected row, builds a User and passes it with the record's IP to GetMac, then
    ''' stores the result as that record's MAC. An exception is logged and ends the loop, so later
    ''' rows keep their MAC.
    ''' </summary>
    Private Sub ОпределитьЬФСToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОпределитьЬФСToolStripMenuItem.Click
        Try
            Dim _CUser As Integer = -1
            If Me.BackLink.SelectedUsers.Count > 0 Then _CUser = Core.UsersArray.IndexOf(Me.BackLink.SelectedUsers(0))
            If IPList.SelectedIndices.Count > 0 Then
                For i As Integer = 0 To IPList.SelectedIndices.Count - 1
                    ' Each row gets its own clone of the owner's first selected user, or a new
                    ' User when none is selected.
                    Dim ToUser As User = If(_CUser > -1, Core.UsersArray(_CUser).Clone, New User)
                    ' A random 12-digit number, which always fits in a Long; leading zeros just
                    ' give a smaller value.
                    ToUser.Autorize.ShortGUID = CLng(Core.GetRandomString(12, New String() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}))
                    ' Tariff and group are taken from the owner form's boxes and set only when a
                    ' match is found.
                    Dim TF As Settings.TarifInfo = FindTarifIndex(Me.BackLink.TarifsBOX.Text, False, Nothing)
                    If Not IsNothing(TF) Then ToUser.Billing.Tarif = TF
                    Dim GI As Settings.GroupInfo = FindGroupIndex(BackLink.GroupsBOX.Text)
                    If Not IsNothing(GI) Then ToUser.Billing.Group = GI
                    AddintionalMAC(AccIndixes(IPList.SelectedIndices(i))) = GetMac(AddintionalIP(AccIndixes(IPList.SelectedIndices(i))), ToUser, True, Nothing)
                Next
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try

    End Sub

    Private Sub GetMyMAC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetMyMAC.Click
        ОпределитьЬФСToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Acts only while this form is the foreground window. The Enter flag is cleared before OK so
    ''' one key press closes the form once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = 0
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one SortArr per record, keyed by the ColSort column, sorts them and writes their ids
    ''' into AccIndixes. IP and MAC sort by numeric value, and text columns by String.Compare.
    ''' </summary>
    Public Sub FillList()

        On Error Resume Next
        If IsNothing(AddintionalIP) Then Exit Sub
        ' With no records this is a zero-length array, so AccIndixes becomes empty and the list
        ' shows nothing.
        Dim items(AddintionalIP.Count - 1) As SortArr
        Dim TypeSort As String = ""
        ' The 3-column layout is IP, MAC, comment. The 5-column layout is IP, MAC, comment,
        ' login, password. Column numbers here must follow that order.
        If IPList.Columns.Count = 3 Then
            Select Case ColSort
                Case 0
                    TypeSort = "INT"
                Case 1
                    TypeSort = "INT"
                Case 2
                    TypeSort = "STR"

            End Select
        Else
            Select Case ColSort
                Case 0
                    TypeSort = "INT"
                Case 1
                    TypeSort = "INT"
                Case 2
                    TypeSort = "STR"
                Case 3
                    TypeSort = "STR"
                Case 4
                    TypeSort = "STR"
            End Select
        End If


        For i As Integer = 0 To items.Length - 1
            items(i) = New SortArr
            items(i).id = i
            If IPList.Columns.Count = 3 Then
                Select Case ColSort
                    Case 0
                        items(i).val_int = ConvertIPtoINT2(AddintionalIP(i))
                    Case 1
                        items(i).val_int = MACtoLong(AddintionalMAC(i))
                    Case 2
                        items(i).val_str = AddintionalComments(i)

                End Select
            Else
                Select Case ColSort
                    Case 0
                        items(i).val_int = ConvertIPtoINT2(AddintionalIP(i))
                    Case 1
                        items(i).val_int = MACtoLong(AddintionalMAC(i))
                    Case 2
                        items(i).val_str = AddintionalComments(i)
                    Case 3
                        items(i).val_str = AddintionalLogins(i)
                    Case 4
                        items(i).val_str = AddintionalPasss(i)

                End Select
            End If
        Next
        Select Case TypeSort
            Case "STR"
                ' Array.Sort with a comparison is not stable, so records with equal keys can come
                ' out in any order.
                Array.Sort(items, Function(a As SortArr, b As SortArr) As Integer
                                      Return String.Compare(a.val_str, b.val_str)
                                  End Function)
            Case "INT"
                Array.Sort(items, Function(a As SortArr, b As SortArr) As Integer
                                      Return Decimal.Compare(a.val_int, b.val_int)
                                  End Function)
            Case "DAT"
                Array.Sort(items, Function(a As SortArr, b As SortArr) As Integer
                                      Return CompareDate(a.val_date, b.val_date)
                                  End Function)
        End Select
        ' In reverse order the sorted ids are read from the end. Example: sorted ids 2, 0, 1 give
        ' AccIndixes 1, 0, 2.
        ReDim AccIndixes(items.Length - 1)
        If DirectionSort > 0 Then

            For i As Integer = AccIndixes.Length - 1 To 0 Step -1
                AccIndixes(AccIndixes.Length - i - 1) = items(i).id
            Next
        Else
            For i As Integer = 0 To AccIndixes.Length - 1
                AccIndixes(i) = items(i).id
            Next
        End If
        ' Makes the virtual list request its rows again through the new mapping.
        IPList.Refresh()
        items = Nothing


    End Sub
End Class
End Namespace
