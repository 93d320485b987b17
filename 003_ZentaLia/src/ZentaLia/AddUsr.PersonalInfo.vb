' Event handlers and helpers for the AddUsr form. Key presses, clicks and visibility changes on
' its controls enable, recolour, move or hide related controls. ShowPersonalInfo fills the
' personal-info fields from the first selected user, or from blank defaults, and AddUsr_Shown
' calls it once the form is displayed. The form's Tag switches behaviour in several handlers: 0
' shows Button7, checks PersonalCheck and prefills the addresses with a city, while 1 always
' writes the contract field. Timer2 polls every 10 ms for a Ctrl+Enter pair and then runs
' Button1_Click.
Imports System.Net.Sockets
Imports System.Threading

Namespace ZentaLia
Partial Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button9 follows the password box's enabled state, so it can only be used while the password
    ''' can be edited.
    ''' </summary>
    Private Sub PassText_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PassText.EnabledChanged
        Me.Button9.Enabled = Me.PassText.Enabled
    End Sub

    ''' <summary>
    ''' Up and Down arrows move between the login, password and IP boxes, placing the caret at the
    ''' end of the target text instead of selecting it.
    ''' </summary>
    Private Sub PassText_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PassText.KeyDown
        If e.KeyCode = Keys.Down Then
            IpText.Focus()
            IpText.SelectionStart = IpText.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            LoginText.Focus()
            LoginText.SelectionStart = LoginText.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' While CreatingMany is set, CheckEtalon is skipped for password edits.
    ''' </summary>
    Private Sub PassText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PassText.TextChanged
        If CreatingMany = False Then
            CheckEtalon(sender, False, 0)
        End If
    End Sub

    Private Sub TimeList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TimeList.MouseDoubleClick
        ' Errors from EditTimeSpan are swallowed, so a failed edit leaves the list as it was
        ' instead of raising.
        On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If TimeList.SelectedIndices.Count > 0 Then
                EditTimeSpan(TimeList, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toolbar items 1 and 2 act on the selected interval, so they are enabled only while at least
    ''' one row is selected.
    ''' </summary>
    Private Sub TimeList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeList.SelectedIndexChanged
        If TimeList.SelectedIndices.Count > 0 Then
            ToolStrip1.Items(1).Enabled = True
            ToolStrip1.Items(2).Enabled = True
        Else
            ToolStrip1.Items(1).Enabled = False
            ToolStrip1.Items(2).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens an AddIP dialog on copies of the nine parallel additional-entry lists, so the form's
    ''' lists stay unchanged unless the dialog returns OK.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddIP.Click
        Dim I As New AddIP
        ' The index found for the user named in NameText.Tag is passed to the dialog through its
        ' Tag.
        Dim localIndex As Integer = FindUSRindexI(NameText.Tag, False, -1, False)
        I.Tag = localIndex
        I.Owner = Me
        I.BackLink = Me
        I.AddintionalIP.AddRange(Me.AddintionalIP)
        I.AddintionalMAC.AddRange(Me.AddintionalMAC)
        I.AddintionalComments.AddRange(Me.AddintionalComments)
        I.AddintionalLogins.AddRange(Me.AddintionalLogins)
        I.AddintionalPasss.AddRange(Me.AddintionalPasss)
        I.Acc_Indixes.AddRange(Me.Acc_Indixes)
        I.AddintionalCreationDate.AddRange(Me.AddintionalCreationDate)
        I.AddintionalLastactivityDate.AddRange(Me.AddintionalLastactivityDate)
        I.AdditionalGUIDs.AddRange(Me.AdditionalGUIDs)

        ' When DialIn_ has a non-first choice, two 95-pixel columns are added at indices 3 and 4
        ' and shown first. Column 2 shrinks by 190 (2 × 95) so the total list width stays the
        ' same.
        If Me.DialIn_.SelectedIndex > 0 Then
            I.IPList.Columns.AddRange(New ColumnHeader() {New System.Windows.Forms.ColumnHeader, New System.Windows.Forms.ColumnHeader})
            I.IPList.Columns.Item(3).Text = Strings(310)
            I.IPList.Columns.Item(3).DisplayIndex = 0
            I.IPList.Columns.Item(3).Width = 95
            I.IPList.Columns.Item(4).Text = Strings(311)
            I.IPList.Columns.Item(4).DisplayIndex = 1
            I.IPList.Columns.Item(4).Width = 95
            I.IPList.Columns.Item(2).Width -= 190
        End If


        ' On OK every list is cleared and refilled from the dialog. This keeps all nine lists
        ' index-aligned, even if the dialog added or removed entries.
        If I.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.AddintionalIP.Clear()
            Me.AddintionalMAC.Clear()
            Me.AddintionalComments.Clear()
            Me.AddintionalLogins.Clear()
            Me.AddintionalPasss.Clear()
            Me.Acc_Indixes.Clear()
            Me.AddintionalCreationDate.Clear()
            Me.AddintionalLastactivityDate.Clear()
            Me.AdditionalGUIDs.Clear()

            Me.AddintionalIP.AddRange(I.AddintionalIP)
            Me.AddintionalMAC.AddRange(I.AddintionalMAC)
            Me.AddintionalComments.AddRange(I.AddintionalComments)
            Me.AddintionalLogins.AddRange(I.AddintionalLogins)
            Me.AddintionalPasss.AddRange(I.AddintionalPasss)

            Me.AddintionalCreationDate.AddRange(I.AddintionalCreationDate)
            Me.AddintionalLastactivityDate.AddRange(I.AddintionalLastactivityDate)
            Me.AdditionalGUIDs.AddRange(I.AdditionalGUIDs)

            Me.Acc_Indixes.AddRange(I.Acc_Indixes)

            ' Re-runs the IP text handler so checks based on the additional addresses see the new
            ' lists.
            IpText_TextChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Hiding the many-users panel also sets its Tag to False, so a hidden panel can be told apart
    ''' by its Tag as well as by Visible.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        Me.ManyUsersDatesPanel.Visible = False
        Me.ManyUsersDatesPanel.Tag = False
    End Sub

    Private Sub ManyUsersLims_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManyUsersLims.Click
        Me.ManyUsersLimsPanel.Visible = False
        Me.ManyUsersLimsPanel.Tag = False
    End Sub

    Private Sub ManyUsersTimeLims_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManyUsersTimeLims.Click
        Me.ManyUsersTimeLimsPanel.Visible = False
        Me.ManyUsersTimeLimsPanel.Tag = False
    End Sub

    ''' <summary>
    ''' A DarkGray fore colour turns black on the first mouse-down, and other colours are left
    ''' alone.
    ''' </summary>
    Private Sub PriorityBOX_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PriorityBOX.MouseDown
        If PriorityBOX.ForeColor = Color.DarkGray Then
            PriorityBOX.ForeColor = Color.Black
        End If
    End Sub

    Private Sub PriorityBOX_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PriorityBOX.SelectedIndexChanged
    End Sub

    Private Sub ManyUsersLimsPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ManyUsersLimsPanel.Paint

    End Sub

    Private Sub OnOff_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnOff.CheckedChanged
    End Sub

    Private Sub OnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnOff.Click
        OnOff.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' The toolbar buttons forward to the matching menu-item handlers with Me and Nothing as
    ''' arguments, so both entry points share one implementation.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton3.Click
        УдалитьИнтервалToolStripMenuItem_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton2_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton2.Click
        ОграниченияСкоростиToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a string array of personal fields and copies each entry into a control's Text and
    ''' Tag. On Error Resume Next means a failing entry is skipped and the remaining fields are
    ''' still filled.
    ''' </summary>
    Public Sub ShowPersonalInfo()
        On Error Resume Next
        ' g stays -1 when no user is selected or the first selected user is not in UsersArray, and
        ' both cases take the blank-defaults path.
        Dim g As Integer = -1
        If SelectedUsers.Count > 0 Then
            g = UsersArray.IndexOf(SelectedUsers(0))
        End If
        Dim locINFO(6) As String
        If g = -1 Then
            ' The group's contract prefix overrides the tariff's when it is non-empty. For
            ' example, tariff "A" and group "" give "A", while tariff "A" and group "B" give "B".
            Dim pref As String = ""
            Dim tt As TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
            Dim gg As GroupInfo = FindGroupIndex(GroupsBOX.Text)
            If Not IsNothing(tt) Then
                pref = tt.ContractPreffix
            End If
            If Not IsNothing(gg) Then
                If gg.ContractPreffix.Length > 0 Then
                    pref = gg.ContractPreffix
                End If
            End If
            ' Thirty-eight blanks, with the prefix at index 23 and "-1" at indices 28 and 29 for
            ' the two scan IDs, matching the layout of the per-user array below.
            locINFO = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", pref, "", "", "", "", "-1", "-1", "", "", "", "", "", "", "", ""}
        Else
            ' Dates with year 1900 become empty strings, so unset birth and passport dates show as
            ' blank fields.
            locINFO = {"", UsersArray(g).PersonalInfo.Address, UsersArray(g).PersonalInfo.Comments, UsersArray(g).PersonalInfo.ICQ, UsersArray(g).PersonalInfo.Mail, UsersArray(g).PersonalInfo.ContractWithoutPreffix, "", UsersArray(g).PersonalInfo.HomeTel, UsersArray(g).PersonalInfo.MobileTel, UsersArray(g).PersonalInfo.BornIn, If(UsersArray(g).PersonalInfo.BornDate.Year <> 1900, UsersArray(g).PersonalInfo.BornDate, ""), UsersArray(g).PersonalInfo.Principal, UsersArray(g).PersonalInfo.Bank, UsersArray(g).PersonalInfo.RS, UsersArray(g).PersonalInfo.KS, UsersArray(g).PersonalInfo.INN, UsersArray(g).PersonalInfo.KPP, UsersArray(g).PersonalInfo.BIK, UsersArray(g).PersonalInfo.OGRN, UsersArray(g).PersonalInfo.Comments2, UsersArray(g).PersonalInfo.Comments3, UsersArray(g).PersonalInfo.Address2, UsersArray(g).PersonalInfo.Skype, UsersArray(g).billing.MyContractPreffix, UsersArray(g).PersonalInfo.Comments4, UsersArray(g).PersonalInfo.Inform, UsersArray(g).PersonalInfo.Inform2, UsersArray(g).PersonalInfo.Company, CStr(UsersArray(g).PersonalInfo.PassportScanID), CStr(UsersArray(g).PersonalInfo.Address2ScanID), UsersArray(g).PersonalInfo.SecondName, UsersArray(g).PersonalInfo.Name, UsersArray(g).PersonalInfo.ThirdName, UsersArray(g).PersonalInfo.PassportVidan, If(UsersArray(g).PersonalInfo.PassportDate.Year <> 1900, UsersArray(g).PersonalInfo.PassportDate, ""), UsersArray(g).PersonalInfo.PassportCode, UsersArray(g).PersonalInfo.PassportSeria, UsersArray(g).PersonalInfo.PassportNumber}
        End If

        Me.ADR.Text = locINFO(1)
        Me.ADR.Tag = locINFO(1)

        Me.PrimText.Text = locINFO(2)
        Me.PrimText.Tag = locINFO(2)
        Me.ICQ.Text = locINFO(3)
        Me.ICQ.Tag = locINFO(3)
        Me.REK.Text = locINFO(4)
        Me.REK.Tag = locINFO(4)

        ' DOG.Tag is always updated, but its Text is replaced only when Tag is 1 or a contract
        ' number exists. Otherwise any text already in the box is kept.
        Me.DOG.Tag = locINFO(5)
        If Me.Tag = 1 Or locINFO(5).Length > 0 Then
            Me.DOG.Text = locINFO(5)
        End If

        Me.PassportVidan.Text = locINFO(33)
        Me.PassportVidan.Tag = locINFO(33)
        Me.PassportDate.Text = locINFO(34)
        Me.PassportDate.Tag = locINFO(34)
        Me.PassportCode.Text = locINFO(35)
        Me.PassportCode.Tag = locINFO(35)
        Me.PassportSeria.Text = locINFO(36)
        Me.PassportSeria.Tag = locINFO(36)
        Me.PassportNumber.Text = locINFO(37)
        Me.PassportNumber.Tag = locINFO(37)

        Me.HomeTel.Text = locINFO(7)
        Me.HomeTel.Tag = locINFO(7)

        Me.MobTel.Text = locINFO(8)
        Me.MobTel.Tag = locINFO(8)

        Me.BornIn.Text = locINFO(9)
        Me.BornIn.Tag = locINFO(9)

        Me.BornDate.Text = locINFO(10)
        Me.BornDate.Tag = locINFO(10)

        Me.Prim2Text.Text = locINFO(19)
        Me.Prim2Text.Tag = locINFO(19)

        Me.Prim3Text.Text = locINFO(20)
        Me.Prim3Text.Tag = locINFO(20)

        Me.ADR2.Text = locINFO(21)
        Me.ADR2.Tag = locINFO(21)

        Me.Skype.Text = locINFO(22)
        Me.Skype.Tag = locINFO(22)

        ' The contract prefix sets only Text and no Tag, unlike the other fields.
        Me.ContractPreffix.Text = locINFO(23)

        Me.Prim4Text.Text = locINFO(24)
        Me.Prim4Text.Tag = locINFO(24)

        Me.InformText.Text = locINFO(25)
        Me.InformText.Tag = locINFO(25)
        Me.InformText2.Text = locINFO(26)
        Me.InformText2.Tag = locINFO(26)

        Me.Company.Text = locINFO(27)
        Me.Company.Tag = locINFO(27)

        ' Button22 and Button23 carry the passport and second-address scan IDs in their Tags, as
        ' strings, with "-1" for a new user.
        Me.Button22.Tag = locINFO(28)
        Me.Button23.Tag = locINFO(29)

        Me.FIO.Text = locINFO(30)
        Me.FIO.Tag = locINFO(30)

        Me.FIO1.Text = locINFO(31)
        Me.FIO1.Tag = locINFO(31)

        Me.FIO2.Text = locINFO(32)
        Me.FIO2.Tag = locINFO(32)

        Me.Principal.Text = locINFO(11)
        Me.Principal.Tag = locINFO(11)

        Me.Bank.Text = locINFO(12)
        Me.Bank.Tag = locINFO(12)

        Me.RS.Text = locINFO(13)
        Me.RS.Tag = locINFO(13)

        Me.KS.Text = locINFO(14)
        Me.KS.Tag = locINFO(14)

        Me.INN.Text = locINFO(15)
        Me.INN.Tag = locINFO(15)

        Me.KPP.Text = locINFO(16)
        Me.KPP.Tag = locINFO(16)

        Me.BIK.Text = locINFO(17)
        Me.BIK.Tag = locINFO(17)

        Me.OGRN.Text = locINFO(18)
        Me.OGRN.Tag = locINFO(18)

        ' When Tag is 0 and the saved city name has more than three non-blank characters, both
        ' addresses start as that name followed by ", ". This overwrites the values loaded above.
        If Me.Tag = 0 Then
            If MyParams.PrevCityName.Trim.Length > 3 Then
                Me.ADR.Tag = MyParams.PrevCityName & ", "
                Me.ADR.Text = MyParams.PrevCityName & ", "

                Me.ADR2.Tag = MyParams.PrevCityName & ", "
                Me.ADR2.Text = MyParams.PrevCityName & ", "
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking the form body dismisses the autosyntax popup and clears its selection.
    ''' </summary>
    Private Sub AddUsr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        On Error Resume Next
        AutoSyntaxFRM.SyntaxBox.SelectedIndices.Clear()
        AutoSyntaxFRM.Visible = False
    End Sub

    ''' <summary>
    ''' While the autosyntax popup is visible, the first close request only hides it and cancels the
    ''' close, so a second close is needed to shut the form.
    ''' </summary>
    Private Sub AddUsr_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next
        If Not IsNothing(AutoSyntaxFRM) Then
            If AutoSyntaxFRM.Visible Then
                AutoSyntaxFRM.Visible = False
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub AddUsr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' Button7 appears only when Tag is 0. When it is hidden, Button1 shifts right by 17
        ' pixels.
        Me.Button7.Visible = (Me.Tag = 0)
        If Not Me.Button7.Visible Then
            Me.Button1.Left += 17
        End If
        Timer2.Interval = 10
        ' GlobalEnterDown is cleared before Timer2 starts, so an Enter pressed before the form
        ' opened cannot trigger Button1_Click at once.
        GlobalEnterDown = False
        Timer2.Enabled = True
        CheckBox1_CheckedChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' DatesPanel and its many-users counterpart always show opposite visibility.
    ''' </summary>
    Private Sub ManyUsersDatesPanel_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManyUsersDatesPanel.VisibleChanged
        DatesPanel.Visible = Not ManyUsersDatesPanel.Visible
    End Sub

    ''' <summary>
    ''' Panel4 is hidden whenever ManyUsersLimsPanel or LimitsPanel becomes visible. Each handler
    ''' sets it from its own panel, so the latest change wins.
    ''' </summary>
    Private Sub ManyUsersLimsPanel_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManyUsersLimsPanel.VisibleChanged
        Panel4.Visible = Not ManyUsersLimsPanel.Visible
    End Sub

    Private Sub LimitsPanel_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LimitsPanel.VisibleChanged
        Panel4.Visible = Not LimitsPanel.Visible
    End Sub

    ''' <summary>
    ''' After the group dialog closes, the list is refilled and the earlier choice restored. If no
    ''' groups existed and none was chosen, but groups exist now, the first one is selected.
    ''' </summary>
    Private Sub Button14_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        On Error Resume Next
        Dim Last_Group As String = GroupsBOX.Text
        Dim oldcount = MyParams.Groups.Count
        ' Only a single selected user is passed to the group form, and a multi-selection passes
        ' none.
        MyGroupForm.UsrsList.Clear()
        If SelectedUsers.Count = 1 Then
            MyGroupForm.UsrsList.Add(SelectedUsers(0))
        End If
        MyGroupForm.TabControl1.SelectTab(0)
        MyGroupForm.SelectAfeterShow2 = GroupsBOX.Text
        MyGroupForm.TabControl1_SelectedIndexChanged(Me, Nothing)
        MyGroupForm.ShowDialog()
        FillGroups(GroupsBOX)
        GroupsBOX.Text = Last_Group
        If oldcount = 0 And Last_Group.Length = 0 And MyParams.Groups.Count > 0 Then GroupsBOX.Text = MyParams.Groups(0).Name
    End Sub

    Private Sub GroupsBOX_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupsBOX.DropDown
        SetDropDownWidth(sender)
    End Sub

    Private Sub GroupsBOX_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupsBOX.KeyDown
        GroupsBOX.ForeColor = Color.Black
    End Sub

    Private Sub GroupsBOX_MouseDown1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupsBOX.MouseDown
        GroupsBOX.ForeColor = Color.Black
    End Sub

    Private Sub Interfaces_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Interfaces.DropDown
        If Interfaces.ForeColor = Color.DarkGray Then
            Interfaces.ForeColor = Color.Black
        End If
    End Sub

    Private Sub Interfaces_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Interfaces.EnabledChanged

    End Sub

    Private Sub Interfaces_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Interfaces.MouseDown
        If Interfaces.ForeColor = Color.DarkGray Then
            Interfaces.ForeColor = Color.Black
        End If

    End Sub

    Private Sub КомментарифйДляШЗToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КомментарифйДляШЗToolStripMenuItem.Click
        Dim T As New ChangeComment
        T.UseThisCommnt.Visible = False
        T.CommentText.Text = IP_Comment
        If T.ShowDialog = Windows.Forms.DialogResult.OK Then
            IP_Comment = T.CommentText.Text
        End If
    End Sub

    ''' <summary>
    ''' The interface list is refilled before the IP and MAC checks and before the other group
    ''' handler runs, so they all see interfaces for the new group.
    ''' </summary>
    Private Sub GroupsBOX_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupsBOX.SelectedIndexChanged
        FillInterfaces()
        IpText_TextChanged(IpText, Nothing)
        MacText_TextChanged(MacText, Nothing)
        GroupsBOX_SelectedIndexChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Acts only when this form is the foreground window. GlobalEnterDown is cleared before
    ''' Button1_Click so one Ctrl+Enter triggers a single call.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
        If GetForegroundWindow() <> Me.Handle Then Exit Sub
        If GlobalCtrlDown And GlobalEnterDown Then
            GlobalEnterDown = False
            Button1_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Moving Rx/Tx from Left 3 to 11 and narrowing them by 8 keeps their right edge fixed (3 + W =
    ''' 11 + (W − 8)), leaving room for ClearPersSPD.
    ''' </summary>
    Private Sub PersSPD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersSPD.Click
        LimitsPanel.Visible = False
        ClearPersSPD.Visible = True
        RxText.Left = 11
        RxText.Width = DataText1.Width - 8
        TxText.Left = 11
        TxText.Width = DataText1.Width - 8

        PersSpeedEnabed = True

    End Sub

    ''' <summary>
    ''' Reverses the personal-speed layout, then re-runs the group handler to reapply the group's
    ''' speed values.
    ''' </summary>
    Private Sub ClearPersSPD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearPersSPD.Click
        PersSpeedEnabed = False
        ClearPersSPD.Visible = False
        RxText.Left = 3
        RxText.Width = DataText1.Width
        TxText.Left = 3
        TxText.Width = DataText1.Width
        GroupsBOX_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub AddUsr_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    ''' <summary>
    ''' Group data is applied first, then PersonalCheck is set up: enabled only for fewer than two
    ''' selected users, and checked for Tag 0 or when MyParams.ShownedPersonalInfo is set. The
    ''' personal fields are filled last.
    ''' </summary>
    Private Sub AddUsr_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        GroupsBOX_SelectedIndexChanged(Me, Nothing)
        PersonalCheck.Enabled = SelectedUsers.Count < 2
        PersonalCheck.Checked = Me.Tag = 0 Or MyParams.ShownedPersonalInfo
        ShowPersonalInfo()
    End Sub


    ''' <summary>
    ''' Rx and Tx turn light green while personal speeds are active, shown by ClearPersSPD being
    ''' visible, and return to the Window colour otherwise.
    ''' </summary>
    Private Sub ClearPersSPD_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearPersSPD.VisibleChanged
        If ClearPersSPD.Visible Then
            RxText.BackColor = Color.FromArgb(192, 255, 192)
            TxText.BackColor = Color.FromArgb(192, 255, 192)
        Else
            TxText.BackColor = Color.FromKnownColor(KnownColor.Window)
            RxText.BackColor = Color.FromKnownColor(KnownColor.Window)
        End If
    End Sub


End Class
End Namespace
