' Builds a settings form for syncing groups with a TI server and stores its choices in
' Core.MyParams. Layout fills the connection fields once. Shown picks the sync direction, and the
' matching radio handler fills GroupsList either from local tariffs (RefMTTarifs) or from the
' server's group list (RefTITarifs). Both refresh paths drop saved group names that no longer
' appear in the list. Button1 writes every field back, rebuilds GroupsToSync from the checked
' items and resets the last-sync date, while Button3 tests the connection with the typed values.
Namespace ZentaLia
Friend Class TIconf
    Private Sub TIconf_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Re-checked on every activation, so the whole form stays disabled while Core.Locked is
        ' true.
        Enabled = Not Core.Locked
    End Sub

    Private LayoutDone As Boolean

    ''' <summary>
    ''' Layout can fire more than once, but the fields are set from the stored settings only the
    ''' first time.
    ''' </summary>
    Private Sub TIconf_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Only the connection fields and check boxes are loaded here; the direction radios and
        ' group checks are set later by the Shown handler.
        If LayoutDone Then Exit Sub
        LayoutDone = True
        TISrvText.Text = Core.MyParams.TIConnectionInfo.TIIP
        TISrvLogin.Text = Core.MyParams.TIConnectionInfo.TILogin
        TISrvPass.Text = Core.MyParams.TIConnectionInfo.TIPass
        CheckBox1.Checked = Core.MyParams.BillParams.SyncToTI
        CreateTIUsers.Checked = Core.MyParams.TIConnectionInfo.CanCreateUsers
        DeleteTIUsers.Checked = Core.MyParams.TIConnectionInfo.CanDeleteUsers
        TIlims.Checked = Core.MyParams.TIConnectionInfo.TILims
    End Sub

    Private Sub TIconf_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim SLC As New SaveLoadCore3
        SLC = Nothing
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        GroupBox1.Enabled = CheckBox1.Checked
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Close()
    End Sub

    ''' <summary>
    ''' On Error Resume Next means a failing assignment is skipped and the remaining settings are
    ''' still written.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        Core.MyParams.TIConnectionInfo.TIIP = TISrvText.Text
        Core.MyParams.TIConnectionInfo.TILogin = TISrvLogin.Text
        Core.MyParams.TIConnectionInfo.TIPass = TISrvPass.Text
        Core.MyParams.BillParams.SyncToTI = CheckBox1.Checked
        Core.MyParams.TIConnectionInfo.SyncAllGroups = AllGroups.Checked
        Core.MyParams.TIConnectionInfo.CanCreateUsers = CreateTIUsers.Checked
        Core.MyParams.TIConnectionInfo.CanDeleteUsers = DeleteTIUsers.Checked
        ' GroupsToSync is rebuilt from scratch, so a group missing from GroupsList or left
        ' unchecked is dropped from the settings.
        Core.MyParams.TIConnectionInfo.GroupsToSync.Clear()
        For Each curr As ListViewItem In GroupsList.CheckedItems
            Core.MyParams.TIConnectionInfo.GroupsToSync.Add(curr.Text)
        Next
        Core.MyParams.BillParams.TISyncDirection = MTBoss.Checked
        ' New Date(0) is the earliest DateTime value, which clears the record of the previous
        ' sync.
        Core.MyParams.PrevTIsync = New Date(0)
        Core.MyParams.TIConnectionInfo.TILims = TIlims.Checked
        ' TIUser flags are cleared for every user when TISyncDirection is True, or when SyncToTI
        ' is False; only the case of TISyncDirection False with SyncToTI True jumps past the loop.
        ' For example, MTBoss unchecked and CheckBox1 checked keeps all flags.
        If Core.MyParams.BillParams.TISyncDirection Then

        Else
            If Not Core.MyParams.BillParams.SyncToTI Then

            Else
                GoTo NoSyncCase
            End If
        End If
        For i As Long = 0 To Core.UsersArray.Count - 1
            Core.UsersArray(i).Billing.TIUser = False
        Next

NoSyncCase:

        Dim SLC As New SaveLoadCore3
        Dim XML As New System.Text.StringBuilder
        XML.Append("<TIGroupsToSync>")
        ' Locks on the list object itself, so other code locking the same list cannot change it
        ' while it is read.
        SyncLock Core.MyParams.TIConnectionInfo.GroupsToSync
            For Each curr As String In Core.MyParams.TIConnectionInfo.GroupsToSync
                XML.Append(SLC.GetTrafInspGroupXMLstring(curr))
            Next
        End SyncLock
        XML.Append("</TIGroupsToSync>")
        SLC = Nothing
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            Dim Sock As Object = Nothing
            ' These values stay in Core.MyParams even if the test fails or the form is later
            ' closed with Button2.
            Core.MyParams.TIConnectionInfo.TIIP = TISrvText.Text
            Core.MyParams.TIConnectionInfo.TILogin = TISrvLogin.Text
            Core.MyParams.TIConnectionInfo.TIPass = TISrvPass.Text
            Try
                ' DoEvents lets the progress window paint before ConnectToTI runs on the UI
                ' thread.
                Core.GetMyData.Show()
                Application.DoEvents()
            Catch exx As Exception

            End Try
            ' Cleared first so the test always makes a fresh connection attempt.
            Core.BG_TI.TrafficInspectorConnected = False
            If Core.BG_TI.ConnectToTI(Sock, "", "", "") Then
                MsgBox(Core.Strings(654), MsgBoxStyle.Information)
            Else
                MsgBox(Core.Strings(655), MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
        Try
            Core.GetMyData.Close()
            ' Brings this form back to the front after the progress window closes.
            AppActivate(Me.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub AllGroups_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllGroups.CheckedChanged
        ' Checking AllGroups checks every item, so Button1 then stores every listed name.
        ' Unchecking only re-enables the list and keeps the current checks.
        GroupsList.Enabled = Not AllGroups.Checked
        If Not GroupsList.Enabled Then
            For i = 0 To GroupsList.Items.Count - 1
                GroupsList.Items.Item(i).Checked = True
            Next
        End If
    End Sub

    Public Sub RefMTTarifs(Optional Quiet As Boolean = False)
        On Error Resume Next
        GroupsList.Items.Clear()
        For Each curr As Settings.TarifInfo In Core.MyParams.Tarifs
            Dim li As New ListViewItem(curr.Name)
            li.ImageIndex = 0
            GroupsList.Items.Add(li)
        Next
        ' Loops over a ToArray copy, so removing entries from GroupsToSync does not break the
        ' enumeration. Names are matched case-insensitively. For example, saved {"Staff","Old"}
        ' against tariff "STAFF" checks STAFF and removes "Old".
        For Each _curr As String In Core.MyParams.TIConnectionInfo.GroupsToSync.ToArray()
            Dim found As Boolean = False
            For Each It As ListViewItem In GroupsList.Items
                If _curr.ToUpper = It.Text.ToUpper Then
                    found = True
                    It.Checked = True
                    Exit For
                End If
            Next
            If Not found Then
                Core.MyParams.TIConnectionInfo.GroupsToSync.Remove(_curr)
            End If
        Next
    End Sub

    Public Sub RefTITarifs(Optional Quiet As Boolean = False)
        Try
            ' Does nothing unless sync is enabled; the list is then left as the caller cleared it.
            If CheckBox1.Checked Then

            Else
                Exit Sub
            End If
            Dim Sock As Object = Nothing
            Core.MyParams.TIConnectionInfo.TIIP = TISrvText.Text
            Core.MyParams.TIConnectionInfo.TILogin = TISrvLogin.Text
            Core.MyParams.TIConnectionInfo.TIPass = TISrvPass.Text
            Try
                Core.GetMyData.Show()
                Application.DoEvents()
            Catch ex As Exception

            End Try
            ' On failure the list and GroupsToSync are left untouched; only a message is shown,
            ' unless Quiet is set.
            If Core.BG_TI.ConnectToTI(Sock, "", "", "") Then
                GroupsList.Items.Clear()
                ' With a TIver other than 1 or 2 the list stays empty, so the loop below removes
                ' every saved group name.
                Select Case Core.MyParams.TIver
                    Case 1
                        For Each item As Object In Core.BG_TI.TI1GrpList
                            Dim Name As String = item(0).ToString
                            Dim li As New ListViewItem(Name)
                            li.ImageIndex = 0
                            GroupsList.Items.Add(li)
                        Next
                    Case 2
                        For Each Item As Object In Core.BG_TI.TI2GroupsX
                            ' Names from version 2 servers are upper-cased; matching below ignores
                            ' case, so saved names of either case still match.
                            Dim Name As String = Item.Attributes.GetNamedItem("DisplayName").Value.ToString.ToUpper
                            Dim li As New ListViewItem(Name)
                            li.ImageIndex = 0
                            GroupsList.Items.Add(li)
                        Next
                End Select
                ' Walks backwards so RemoveAt does not shift the indices still to be visited.
                For i As Integer = Core.MyParams.TIConnectionInfo.GroupsToSync.Count - 1 To 0 Step -1
                    Dim found As Boolean = False
                    For Each It As ListViewItem In GroupsList.Items
                        If Core.MyParams.TIConnectionInfo.GroupsToSync.Item(i).ToUpper = It.Text.ToUpper Then
                            found = True
                            It.Checked = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        Core.MyParams.TIConnectionInfo.GroupsToSync.RemoveAt(i)
                    End If
                Next
                If Quiet Then
                Else
                    MsgBox(Core.Strings(656), MsgBoxStyle.Information)
                End If
            Else
                If Quiet Then
                Else
                    MsgBox(Core.Strings(655), MsgBoxStyle.Information)
                End If
            End If
        Catch ex As Exception
            If Quiet Then
            Else
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End If
        End Try

        Try
            Core.GetMyData.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ReadMac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadMac.Click
        ' Re-runs the handler of the selected direction to reload the group list.
        If TIBoss.Checked Then
            TIBoss_CheckedChanged(Me, Nothing)
        Else
            MTBoss_CheckedChanged(Me, Nothing)
        End If
    End Sub

    Private Sub TIBoss_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TIBoss.CheckedChanged
        If TIBoss.Checked Then
            GroupBox3.Text = Core.Strings(657)
            AllGroups.Text = Core.Strings(658)
            GroupsList.Items.Clear()
            RefMTTarifs()
        End If
        ' The TIlims option can be changed only when the TIBoss direction is chosen.
        TIlims.Enabled = TIBoss.Checked
    End Sub

    Private Sub MTBoss_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MTBoss.CheckedChanged
        If MTBoss.Checked Then
            GroupBox3.Text = Core.Strings(659)
            AllGroups.Text = Core.Strings(660)
            GroupsList.Items.Clear()
            RefTITarifs(True)
        End If
    End Sub

    Private Sub TIconf_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Setting a radio fires its CheckedChanged handler only when its state changes, so the
        ' list is refreshed explicitly in both cases.
        If Core.MyParams.BillParams.TISyncDirection Then
            MTBoss.Checked = True
            RefTITarifs(True)
        Else
            TIBoss.Checked = True
            RefMTTarifs(True)
        End If
    End Sub

    Private Sub CheckBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        ' Turning sync on reloads the group list from the server without messages.
        If CheckBox1.Checked Then
            RefTITarifs(True)
        End If
    End Sub

    Sub New()
        ' Runs before InitializeComponent, so it runs before the designer creates the controls.
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        ' Acts only while this form is the foreground window. Ctrl plus Enter triggers Button1,
        ' and the Enter flag is cleared first so one key press saves once.
        If Core.GetForegroundWindow = Me.Handle Then
            If Core.GlobalCtrlDown And Core.GlobalEnterDown Then
                Core.GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub
End Class
End Namespace
