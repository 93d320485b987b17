' Keeps MyParams.TicketsMasters, the list of ticket masters, and shows it in a virtual ListView.
' It offers add, edit and delete actions that also create, rename or remove a linked user in
' UsersArray, depending on each master's CreateLinkedUser flag. The ListView stores no items:
' RetrieveVirtualItem builds each row on demand, so the add and delete paths reset VirtualListSize
' after changing the collection. Saved changes set SVCc.NeeedToResend_Masters when SVCc exists,
' and closing the form calls WriteWEBConfig. A 10 ms timer lets Ctrl+Enter close the form with OK
' while it is the foreground window.
Imports System.ServiceModel
Imports System.Net.Mail
Namespace ZentaLia
Class Masters
    Private Sub Masters_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        On Error Resume Next
        ' Each activation resyncs the row count with the collection and disables the whole form
        ' while the global Locked flag is set.
        MastersList.VirtualListSize = MyParams.TicketsMasters.Count
        EnableDoubleBuffer(MastersList)
        Enabled = Not Locked
    End Sub

    Private Sub Masters_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Settings are written on every close, whatever DialogResult the form ends with.
        WriteWEBConfig()
    End Sub


    Private Sub Masters_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' The timer polls the global Ctrl/Enter flags. Clearing GlobalEnterDown first stops an
        ' Enter pressed before the form loaded from closing it at once.
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True

    End Sub
    '======================BEGIN Masters tab====================================================================================
    Private Sub MastersList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MastersList.DoubleClick
        ' A double-click opens the edit dialog for the first selected row.
        ToolStripMenuItem11_Click(Me, Nothing)
    End Sub

    Private Sub MastersList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MastersList.KeyDown
        ' Enter or Space edits the selection, and Delete removes it after confirmation.
        If (e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Space) Then ToolStripMenuItem11_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripMenuItem10_Click(Me, Nothing)

    End Sub

    Private Sub MastersList_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MastersList.KeyPress
    End Sub

    Private Sub MastersList_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles MastersList.RetrieveVirtualItem
        Try
            ' If the list asks for a row past the collection's end, the row count is shrunk. Any
            ' exception while building the row, such as that out-of-range index, is caught and
            ' replaced by RetGoodItem's item.
            If e.ItemIndex >= MyParams.TicketsMasters.Count Then
                MastersList.VirtualListSize = MyParams.TicketsMasters.Count
            End If
            ' Column 0 shows FIO with image index 0, and Comment is the only subitem, so FIO "A"
            ' with comment "B" gives the row "A | B".
            e.Item = New ListViewItem(MyParams.TicketsMasters(e.ItemIndex).FIO, 0)
            e.Item.SubItems.Add(New ListViewItem.ListViewSubItem(e.Item, MyParams.TicketsMasters(e.ItemIndex).Comment))

        Catch ex As Exception
            e.Item = RetGoodItem(MastersList)
        End Try

    End Sub

    Private Sub MastersList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MastersList.SelectedIndexChanged
        On Error Resume Next
        ' The edit and delete toolbar buttons are enabled only while at least one row is selected.
        If MastersList.SelectedIndices.Count > 0 Then
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = True
        Else
            ToolStripButton5.Enabled = False
            ToolStripButton6.Enabled = False
        End If
    End Sub

    Private Sub ToolStripMenuItem9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem9.Click
        On Error Resume Next

        Dim AddForm As New AddMaster
        AddForm.Text = Strings(418)
        AddForm.Tag = 0
        AddForm.FIO.Tag = ""


        If AddForm.ShowDialog = DialogResult.OK Then
            ' If a master with the same FIO already exists, nothing is added, and the method
            ' returns before the list refresh and the resend flag.
            Dim index = FindMasterIndex(AddForm.FIO.Text)

            If (index > -1) Then
                Return
            End If

            ' Tel, Comment and Email come from the dialog. FIO is set afterward, and the new
            ' master's GUID is what ties a linked user back to it.
            Dim newmaster As New Settings.MasterInfo("", "", "", AddForm.Tel.Text, AddForm.Comment.Text, 0, AddForm.Email.Text, "", "", False, False, True)
            newmaster.FIO = AddForm.FIO.Text

            newmaster.CreateLinkedUser = AddForm.CreateLinkedUser.Checked
            MyParams.TicketsMasters.Add(newmaster)

            If newmaster.CreateLinkedUser Then


                ' The linked user's client name is Strings(419) followed by the FIO. Login and
                ' password are random 8-character strings from MyParams.CharsToLogin. MasterGUID
                ' lets FindClientLinkedToMasterGUID find the user again on edit or delete.
                Dim newuser As New User
                newuser.Autorize.Client = Strings(419) & AddForm.FIO.Text
                newuser.Autorize.Login = GetRandomString(8, MyParams.CharsToLogin)
                newuser.Autorize.Pass = GetRandomString(8, MyParams.CharsToLogin)
                newuser.Billing.MasterGUID = newmaster.GUID


                newuser.PersonalInfo.MobileTel = newmaster.Tel
                newuser.PersonalInfo.Mail = newmaster.Email
                newuser.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                newuser.ActiveState.LastActiveTime2 = Now
                ' The new user takes its IP from GetFirstFreeIP.
                newuser.Autorize.IP_MAC(0).IP = GetFirstFreeIP(True, 0, 0, -1, Nothing, Nothing, Nothing, False)


                ' If another user already has this ShortGUID, a new random 15-digit number is
                ' drawn, and this repeats until it is unused. Each collision writes a stack trace
                ' to the log. Fifteen digits always fit in a Long.
                While Not IsNothing(FindUSRindexFromShortGUID(newuser.Autorize.ShortGUID, 0, Nothing))
                    WriteToLog("Null GUID: " & System.Environment.StackTrace)
                    newuser.Autorize.ShortGUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                End While


                ' The subscription-fee timestamp is set to the moment the user is created.
                newuser.Billing.LastProcessSubscriptionFee = Now

                Core.AddSMSServiceForClient(newuser)

                ' The user joins UsersArray only after its ShortGUID is unique, and then the work
                ' parameters for its tariff and group are refreshed.
                UsersArray.Add(newuser)
                RefreshWorkparams(newuser.Billing.Tarif, newuser.Billing.Group)
            End If


            If Not IsNothing(SVCc) Then
                SVCc.NeeedToResend_Masters = True

            End If
        End If

        MastersList.VirtualListSize = MyParams.TicketsMasters.Count
    End Sub

    Private Sub ToolStripButton4_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton4.Click
        ToolStripMenuItem9_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripMenuItem10_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem10.Click
        On Error Resume Next
        ' With nothing selected, the method returns before the confirmation prompt.
        If MastersList.SelectedIndices.Count < 1 Then Return


        If MsgBox(Strings(236), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            MastersList.BeginUpdate()
            ' Selected indices are walked from last to first, so each removal leaves the lower
            ' indices still pointing at their masters. With rows 1 and 3 selected, 3 goes first
            ' and 1 is unchanged; going upward, removing 1 would shift the old row 4 into index 3.
            For i = MastersList.SelectedIndices.Count - 1 To 0 Step -1

                ' The linked user is found by GUID before the master entry that holds the GUID is
                ' removed.
                Dim usrindex = UsersArray.IndexOf(FindClientLinkedToMasterGUID(MyParams.TicketsMasters(MastersList.SelectedIndices(i)).GUID))

                MyParams.TicketsMasters.RemoveAt(MastersList.SelectedIndices(i))


                If usrindex > -1 Then
                    ' The stat row is always queued for deletion by shortguid; the users and
                    ' user_stat rows are added only when WEB_20 is set.
                    AddToSQLStack("DELETE FROM `stat` WHERE `shortguid` = '" & UsersArray(usrindex).Autorize.ShortGUID & "';" & vbNewLine, False)
                    If WEB_20 Then
                        AddToSQLStack("DELETE FROM `users` WHERE `id` = " & UsersArray(usrindex).Autorize.ShortGUID & ";" & vbNewLine, False)
                        AddToSQLStack("DELETE FROM `user_stat` WHERE `user_id` = " & UsersArray(usrindex).Autorize.ShortGUID & ";" & vbNewLine, False)

                    End If

                    ' The user is taken off its tariff, passed to ClientRemoved_Trigger and kept
                    ' in RemovedUsers, all through UsersArray(usrindex), so RemoveAt must come
                    ' last.
                    UsersArray(usrindex).Billing.Tarif.UsersFromTarif.Remove(UsersArray(usrindex))
                    ClientRemoved_Trigger(UsersArray(usrindex))
                    MyParams.RemovedUsers.Add(UsersArray(usrindex))
                    UsersArray.RemoveAt(usrindex)
                End If


            Next
            ' The row count is reset once, inside BeginUpdate/EndUpdate, after the whole batch is
            ' removed.
            MastersList.VirtualListSize = MyParams.TicketsMasters.Count
            MastersList.EndUpdate()
            If Not IsNothing(SVCc) Then
                SVCc.NeeedToResend_Masters = True

            End If
        End If
    End Sub

    Private Sub ToolStripButton6_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton6.Click
        ToolStripMenuItem10_Click(Me, Nothing)

    End Sub

    Private Sub ToolStripMenuItem11_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem11.Click
        On Error Resume Next
        If MastersList.SelectedIndices.Count < 1 Then Return


        Dim AddForm As New AddMaster
        AddForm.Text = Strings(420)
        AddForm.Tag = 0





        ' The master is found by the row's FIO text, not by the selected index, and the method
        ' returns if no master matches.
        Dim index = FindMasterIndex(MastersList.Items(MastersList.SelectedIndices(0)).Text)
        If index < 0 Then Return
        ' FIO.Tag holds the current name, while the add path leaves it empty.
        AddForm.FIO.Tag = MyParams.TicketsMasters(index).FIO
        AddForm.FIO.Text = MyParams.TicketsMasters(index).FIO
        AddForm.Tel.Text = MyParams.TicketsMasters(index).Tel
        AddForm.Email.Text = MyParams.TicketsMasters(index).Email
        AddForm.Comment.Text = MyParams.TicketsMasters(index).Comment


        AddForm.CreateLinkedUser.Checked = MyParams.TicketsMasters(index).CreateLinkedUser


        If AddForm.ShowDialog = DialogResult.OK Then


            ' Changes are saved only if the dialog did not leave FIO in Bad_Data_Color; the resend
            ' flag below is set either way.
            If AddForm.FIO.ForeColor <> Bad_Data_Color Then


                ' The linked user is found by the master's GUID, which editing does not change.
                Dim usrindex = UsersArray.IndexOf(FindClientLinkedToMasterGUID(MyParams.TicketsMasters(index).GUID))


                MyParams.TicketsMasters(index).FIO = AddForm.FIO.Text
                MyParams.TicketsMasters(index).Tel = AddForm.Tel.Text
                MyParams.TicketsMasters(index).Email = AddForm.Email.Text
                MyParams.TicketsMasters(index).Comment = AddForm.Comment.Text

                MyParams.TicketsMasters(index).CreateLinkedUser = AddForm.CreateLinkedUser.Checked

                ' There are four cases. A linked user with the flag cleared is deleted as on the
                ' delete path. A linked user with the flag set is renamed. With no linked user,
                ' the flag set creates one, and the flag cleared does nothing.
                If usrindex > -1 Then
                    If Not MyParams.TicketsMasters(index).CreateLinkedUser Then
                        AddToSQLStack("DELETE FROM `stat` WHERE `shortguid` = '" & UsersArray(usrindex).Autorize.ShortGUID & "';" & vbNewLine, False)
                        If WEB_20 Then
                            AddToSQLStack("DELETE FROM `users` WHERE `id` = " & UsersArray(usrindex).Autorize.ShortGUID & ";" & vbNewLine, False)
                            AddToSQLStack("DELETE FROM `user_stat` WHERE `user_id` = " & UsersArray(usrindex).Autorize.ShortGUID & ";" & vbNewLine, False)
                        End If
                        UsersArray(usrindex).Billing.Tarif.UsersFromTarif.Remove(UsersArray(usrindex))
                        ClientRemoved_Trigger(UsersArray(usrindex))
                        MyParams.RemovedUsers.Add(UsersArray(usrindex))
                        UsersArray.RemoveAt(usrindex)
                    Else
                        UsersArray(usrindex).Autorize.Client = Strings(419) & AddForm.FIO.Text
                    End If
                Else
                    If MyParams.TicketsMasters(index).CreateLinkedUser Then


                        Dim newuser As New User
                        newuser.Autorize.IP_MAC(0).LastActiveTime = Date.MinValue
                        newuser.ActiveState.LastActiveTime2 = Now

                        newuser.Autorize.Client = Strings(419) & AddForm.FIO.Text
                        newuser.Autorize.Login = GetRandomString(8, MyParams.CharsToLogin)
                        newuser.Autorize.Pass = GetRandomString(8, MyParams.CharsToLogin)
                        newuser.Billing.MasterGUID = MyParams.TicketsMasters(index).GUID

                        ' The same uniqueness loop as in the add path redraws ShortGUID until no
                        ' other user has it.
                        While Not IsNothing(FindUSRindexFromShortGUID(newuser.Autorize.ShortGUID, 0, Nothing))
                            WriteToLog("Null GUID: " & System.Environment.StackTrace)
                            newuser.Autorize.ShortGUID = CLng(GetRandomString(15, "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"))
                        End While


                        newuser.Billing.LastProcessSubscriptionFee = Now

                        Core.AddSMSServiceForClient(newuser)

                        UsersArray.Add(newuser)
                        RefreshWorkparams(newuser.Billing.Tarif, newuser.Billing.Group)
                    End If
                End If
            End If


            If Not IsNothing(SVCc) Then
                SVCc.NeeedToResend_Masters = True
            End If
        End If
    End Sub

    Private Sub ToolStripButton5_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton5.Click
        ToolStripMenuItem11_Click(Me, Nothing)
    End Sub

    Private Sub MastersContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MastersContext.Opening
        ' The delete and edit menu items are enabled only when a row is selected, and edit copies
        ' delete's state.
        ToolStripMenuItem10.Enabled = If(MastersList.SelectedIndices.Count = 0, False, True)
        ToolStripMenuItem11.Enabled = ToolStripMenuItem10.Enabled

    End Sub

    Sub New()

        ' SLC.ReadTranslation runs on the form before InitializeComponent creates the designer
        ' controls.
        SLC.ReadTranslation(Me)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' The timer can still tick after the form is disposed, so it returns early in that case.
        If Me.IsDisposed Then Return

        ' Ctrl+Enter counts only while this form is the foreground window. GlobalEnterDown is
        ' cleared before the close, so one key press closes the form once.
        If GetForegroundWindow = Handle Then


            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If
    End Sub


    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Setting OK and closing also runs FormClosing, which writes the settings.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub


    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        On Error Resume Next
        ' The SMS dialog's check boxes are loaded from MyParams and written back only on OK, so
        ' Cancel leaves every setting as it was.
        Dim newform As New SMS_To_Master()
        newform.FIO.Checked = MyParams.SMS_To_Master_FIO
        newform.Contract.Checked = MyParams.SMS_To_Master_Contract
        newform.Address.Checked = MyParams.SMS_To_Master_Address
        newform.Address2.Checked = MyParams.SMS_To_Master_Address2
        newform.HomeTel.Checked = MyParams.SMS_To_Master_HomeTel
        newform.MobTel.Checked = MyParams.SMS_To_Master_MobTel
        newform.Email.Checked = MyParams.SMS_To_Master_Email
        newform.MastersSMStranslit.Checked = MyParams.MastersSMStranslit
        If newform.ShowDialog = DialogResult.OK Then
            MyParams.SMS_To_Master_FIO = newform.FIO.Checked
            MyParams.SMS_To_Master_Contract = newform.Contract.Checked
            MyParams.SMS_To_Master_Address = newform.Address.Checked
            MyParams.SMS_To_Master_Address2 = newform.Address2.Checked
            MyParams.SMS_To_Master_HomeTel = newform.HomeTel.Checked
            MyParams.SMS_To_Master_MobTel = newform.MobTel.Checked
            MyParams.SMS_To_Master_Email = newform.Email.Checked
            MyParams.MastersSMStranslit = newform.MastersSMStranslit.Checked
        End If
    End Sub
End Class
End Namespace
