''' <summary>
''' The client card's lists and its personal details: the input checks of the boxes (the same
''' checks 003's card uses), the link labels, the calendar, scan, file, map and SMS buttons and the
''' address box's menu.
''' </summary>
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The characters a telephone box takes: digits, spaces, commas between numbers and "+".
    ''' </summary>
    Private ReadOnly TelChars() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", " ", ",", "+"}

    ''' <summary>
    ''' Fills the card's lists for client U (Nothing for a new client): the tariffs, groups and
    ''' money accounts the cashier may use (U's own always among them), the routers' interfaces,
    ''' the extra fields (stock fields apart), the queue priorities, and U's speeds, priority and
    ''' burst, which the save reads as numbers (a new client: none, priority 8, burst time 1).
    ''' </summary>
    Friend Sub FillLists(Optional U As User = Nothing)
        Try
            FillTarifs(TarifsBOX, If(IsNothing(U), 0, U.Billing.Tarif.GUID))
            FillGroups(GroupsBOX, If(IsNothing(U), 0, U.Billing.Group.GUID))
            FillMoneyAccoonts(MoneyAccountsBOX, If(IsNothing(U), 0, U.Billing.MoneyAccount))
            Interfaces.Items.Clear()
            For Each C As Settings.Connection In MyParams.ConnectParams
                For Each I As String In C.InterfacesList
                    If Not Interfaces.Items.Contains(I) Then Interfaces.Items.Add(I)
                Next
            Next
            If Not IsNothing(U) AndAlso U.Autorize.InterfaseName.Length > 0 AndAlso Not Interfaces.Items.Contains(U.Autorize.InterfaseName) Then Interfaces.Items.Add(U.Autorize.InterfaseName)
            MyFieldsList.Clear()
            MyFieldsList2.Clear()
            FieldsLayoutList.Clear()
            For Each F As Settings.Fields In MyParams.FieldsList
                If F.FieldType = FieldTypeInfo.Stock Then
                    MyFieldsList2.Add(F)
                Else
                    FieldsLayoutList.Add(MyFieldsList.Count)
                    MyFieldsList.Add(F)
                End If
            Next
            FieldsList.VirtualListSize = MyFieldsList.Count
            ' The queue priorities of the router, 1 (highest) to 8.
            PriorityBOX.Items.Clear()
            PriorityBOX.Items.AddRange(Enumerable.Range(1, 8).Select(Function(P) CObj(CStr(P))).ToArray)
            RxText.Text = If(IsNothing(U), "0", CStr(U.Billing.TopRx))
            TxText.Text = If(IsNothing(U), "0", CStr(U.Billing.TopTx))
            PriorityBOX.Text = If(IsNothing(U), "8", CStr(U.Billing.Priority))
            BurstProz.Text = If(IsNothing(U), "0", CStr(U.Billing.BurstProz))
            BurstTime.Text = If(IsNothing(U), "1", CStr(U.Billing.BurstTime))
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The index of the client the card edits in UsersArray (-1 for a new client or several), which
    ''' the name and login checks leave out.
    ''' </summary>
    Private Function OwnIndex() As Integer
        Return If(Tag = 1 AndAlso SelectedUsers.Count = 1, UsersArray.IndexOf(SelectedUsers(0)), -1)
    End Function

    ''' <summary>
    ''' A name shorter than 3 characters or another client's is bad, and so is a login that is
    ''' empty or another client's: the save refuses them (CheckInput).
    ''' </summary>
    Private Sub NameText_TextChanged(sender As Object, e As EventArgs) Handles NameText.TextChanged
        If Not CreatingMany Then CheckClient(sender, OwnIndex())
    End Sub

    Private Sub LoginText_TextChanged(sender As Object, e As EventArgs) Handles LoginText.TextChanged
        If Not CreatingMany Then CheckLogin(sender, OwnIndex())
    End Sub

    ''' <summary>
    ''' Free-text personal details: a quote character, which the stored records cannot hold, marks
    ''' the box bad.
    ''' </summary>
    Private Sub PersonalText_TextChanged(sender As Object, e As EventArgs) Handles ADR2.TextChanged, BIK.TextChanged, Bank.TextChanged, BillingAddress.TextChanged, BornIn.TextChanged, Company.TextChanged, INN.TextChanged, InformText.TextChanged, InformText2.TextChanged, KPP.TextChanged, KS.TextChanged, LS.TextChanged, LegalAddress.TextChanged, MailingAddress.TextChanged, OGRN.TextChanged, PassportCode.TextChanged, PassportVidan.TextChanged, Prim2Text.TextChanged, Prim3Text.TextChanged, Prim4Text.TextChanged, PrimText.TextChanged, Principal.TextChanged, RS.TextChanged, Telegram.TextChanged, WhatsApp.TextChanged
        CheckEtalon(sender, True, 0)
    End Sub

    Private Sub REK_TextChanged(sender As Object, e As EventArgs) Handles REK.TextChanged
        CheckEtalon(sender, True, 2)
    End Sub

    ''' <summary>
    ''' Up and Down move to the box before or after the second address.
    ''' </summary>
    Private Sub ADR2_KeyDown(sender As Object, e As KeyEventArgs) Handles ADR2.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then SelectNextControl(ADR2, e.KeyCode = Keys.Down, True, True, True)
    End Sub

    Private Sub Dates_KeyPress(sender As Object, e As KeyPressEventArgs) Handles BornDate.KeyPress, PassportDate.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub Dates_TextChanged(sender As Object, e As EventArgs) Handles BornDate.TextChanged, PassportDate.TextChanged
        CheckDate(sender)
    End Sub

    Private Sub DOG_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DOG.KeyPress, ZIP_CODE.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DOG_TextChanged(sender As Object, e As EventArgs) Handles DOG.TextChanged
        CheckContract(sender)
    End Sub

    Private Sub ZIP_CODE_TextChanged(sender As Object, e As EventArgs) Handles ZIP_CODE.TextChanged
        ZIP_CODE.ForeColor = If(CheckEtalon2(ZIP_CODE.Text, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}), Good_Data_Color, Bad_Data_Color)
    End Sub

    Private Sub Tel_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MobTel.KeyPress, HomeTel.KeyPress
        CheckMyEtalon(sender, TelChars, e)
    End Sub

    Private Sub MobTel_TextChanged(sender As Object, e As EventArgs) Handles MobTel.TextChanged
        MobTel.ForeColor = If(CheckEtalon2(MobTel.Text, TelChars), Good_Data_Color, Bad_Data_Color)
    End Sub

    ''' <summary>
    ''' A label over a list or a box: the Down key opens what its link opens.
    ''' </summary>
    Private Sub LinkLabels_KeyDown(sender As Object, e As KeyEventArgs) Handles ADR_LBL.KeyDown, ClearPersSPD.KeyDown, GroupLabel.KeyDown, InterfacesLabel.KeyDown, MoneyAccLabel.KeyDown, PersSPD.KeyDown, TariffLabel.KeyDown, WAN_InterfacesLabel.KeyDown
        If e.KeyCode <> Keys.Down Then Exit Sub
        If sender Is ADR_LBL Then
            ADR_LBL_LinkClicked(sender, Nothing)
        ElseIf sender Is ClearPersSPD Then
            ClearPersSPD_LinkClicked(sender, Nothing)
        ElseIf sender Is PersSPD Then
            PersSPD_LinkClicked(sender, Nothing)
        ElseIf sender Is TariffLabel Then
            TariffLabel_LinkClicked(sender, Nothing)
        ElseIf sender Is GroupLabel Then
            GroupLabel_LinkClicked(sender, Nothing)
        ElseIf sender Is MoneyAccLabel Then
            MoneyAccLabel_LinkClicked(sender, Nothing)
        ElseIf sender Is InterfacesLabel Then
            InterfacesLabel_LinkClicked(sender, Nothing)
        Else
            WAN_InterfacesLabel_LinkClicked(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The whole text of a label is its link, whatever text it is given.
    ''' </summary>
    Private Sub LinkLabels_TextChanged(sender As Object, e As EventArgs) Handles ADR_LBL.TextChanged, TariffLabel.TextChanged
        Dim L As LinkLabel = sender
        L.LinkArea = New LinkArea(0, L.Text.Length)
    End Sub

    ''' <summary>
    ''' A label's link opens the list under it.
    ''' </summary>
    Friend Sub OpenList(Box As ComboBox)
        Box.Focus()
        Box.DroppedDown = True
    End Sub

    Private Sub InterfacesLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles InterfacesLabel.LinkClicked
        OpenList(Interfaces)
    End Sub

    Private Sub WAN_InterfacesLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles WAN_InterfacesLabel.LinkClicked
        OpenList(WAN_Interfaces)
    End Sub

    Private Sub WAN_Interfaces_SelectedIndexChanged(sender As Object, e As EventArgs) Handles WAN_Interfaces.SelectedIndexChanged
        WanInterfaceChanged = True
    End Sub

    ''' <summary>
    ''' The client's own speeds instead of the tariff's limits.
    ''' </summary>
    Private Sub PersSPD_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles PersSPD.LinkClicked
        LimitsPanel.Visible = False
        ClearPersSPD.Visible = True
        PersSpeedEnabed = True
    End Sub

    Private Sub ClearPersSPD_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles ClearPersSPD.LinkClicked
        PersSpeedEnabed = False
        ClearPersSPD.Visible = False
        GroupsBOX_SelectedIndexChanged(Me, Nothing)
    End Sub

    Private Sub AddMonth0_Click(sender As Object, e As EventArgs) Handles AddMonth0.Click
        AddMonth0_MouseDown(DataText1, New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0))
    End Sub

    Private Sub AddMonth0_MouseDown(sender As Object, e As MouseEventArgs) Handles AddMonth0.MouseDown
        ManipulateWithDate(DataText1, e, LastManipulate)
    End Sub

    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        PickPastDate(BornDate)
    End Sub

    Private Sub Button21_Click(sender As Object, e As EventArgs) Handles Button21.Click
        PickPastDate(PassportDate)
    End Sub

    ''' <summary>
    ''' Opens the address on the map of the web cabinet.
    ''' </summary>
    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click
        Try
            Process.Start(MyParams.PaySite.TrimEnd("/"c) & "/map/index.php?addr=" & Uri.EscapeDataString(ADR.Text) & "&client=" & NameText.Tag)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The scans of the passport (Button22) and of the address (Button23), saved with the client.
    ''' </summary>
    Private Sub Scans_Click(sender As Object, e As EventArgs) Handles Button22.Click, Button23.Click
        EditScan(sender, Me.Text)
    End Sub

    ''' <summary>
    ''' The client's files (a new client's go with it when it is saved).
    ''' </summary>
    Private Sub FilesAndObjects_Click(sender As Object, e As EventArgs) Handles FilesAndObjects.Click
        Try
            Dim FRM As New UserFilesForm
            If SelectedUsers.Count = 0 Then SelectedUsers.Add(New User)
            FRM.Usr = SelectedUsers(0)
            FRM.ShowDialog()
            FRM.Dispose()
            AddUsr_Activated(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub SMSto_Click(sender As Object, e As EventArgs) Handles SMSto.Click
        ShowSMSWindow(MobTel.Text, Tag = 0)
    End Sub

    ''' <summary>
    ''' The personal details are shown while the box is checked; it stays unchecked while
    ''' disabled (several clients edited at once).
    ''' </summary>
    Private Sub PersonalCheck_CheckedChanged(sender As Object, e As EventArgs) Handles PersonalCheck.CheckedChanged
        If Not PersonalCheck.Enabled AndAlso PersonalCheck.Checked Then
            PersonalCheck.Checked = False
            Exit Sub
        End If
        PersonalGroup.Visible = PersonalCheck.Checked
    End Sub

    Private Sub PersonalCheck_Click(sender As Object, e As EventArgs) Handles PersonalCheck.Click
        MyParams.ShownedPersonalInfo = PersonalCheck.Checked
    End Sub

    ''' <summary>
    ''' Time billing: the client's speeds come from its time intervals instead.
    ''' </summary>
    Private Sub TimeCheck_CheckedChanged(sender As Object, e As EventArgs) Handles TimeCheck.CheckedChanged
        RxText.Enabled = Not TimeCheck.Checked
        TxText.Enabled = Not TimeCheck.Checked
        TimeList.Enabled = TimeCheck.Checked
    End Sub

    ''' <summary>
    ''' Switching time billing on for one client with no interval asks for the first one.
    ''' </summary>
    Private Sub TimeCheck_Click(sender As Object, e As EventArgs) Handles TimeCheck.Click
        If TimeCheck.Checked And TimeList.Items.Count = 0 And Not GroupsTimeLimitsPanel.Visible AndAlso SelectedUsers.Count < 2 Then
            FillSaveCore.AddTimeSpan(TimeList, False)
        End If
    End Sub

    Private Sub IP_CommentContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles IP_CommentContext.Opening
        СкопироватьToolStripMenuItem.Enabled = IpText.SelectionLength > 0
        ВставитьToolStripMenuItem.Enabled = Clipboard.ContainsText
    End Sub

    Private Sub СкопироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СкопироватьToolStripMenuItem.Click
        If IpText.SelectionLength > 0 Then Clipboard.SetText(IpText.SelectedText)
    End Sub

    Private Sub ВставитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВставитьToolStripMenuItem.Click
        Dim MyString As String = Clipboard.GetText
        If Not IsNothing(MyString) AndAlso MyString.Length > 0 Then IpText.SelectedText = MyString
    End Sub

    ''' <summary>
    ''' The comment of the client's first address.
    ''' </summary>
    Private Sub КомментарифйДляШЗToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КомментарифйДляШЗToolStripMenuItem.Click
        Dim T As New ChangeComment
        T.UseThisCommnt.Visible = False
        T.CommentText.Text = IP_Comment
        If T.ShowDialog = DialogResult.OK Then IP_Comment = T.CommentText.Text
        T.Dispose()
    End Sub

    Private Sub КопироватьАдресToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КопироватьАдресToolStripMenuItem.Click
        If ADR.Text.Length > 0 Then Clipboard.SetText(ADR.Text)
    End Sub

End Class
