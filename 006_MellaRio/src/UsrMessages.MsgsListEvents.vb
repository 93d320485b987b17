Imports Ionic.Zip

#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form



    Friend Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        Try
            ToolStripButton1.Enabled = False
            If IsNothing(SQLobj1) OrElse Not SQLobj1.isConnected Then
                SQLobj1 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj1.isConnected Then
                    ToolStripButton1.Enabled = True
                    MsgBox(Strings(770), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End If
            If AllTime Then
                AllTime = False
            End If
            Dim DefDate1 As Date = If(MyParams.TicketsStatDefDataRange1_1.Year <> 1970, MyParams.TicketsStatDefDataRange1_1, Today.AddDays(0 - Today.Day + 1).AddMonths(-1))
            Dim Date11 As Date = DefDate1, Date22 As Date = Today.AddDays(1)

            If IsDate(Date1.Text) Then
                Date11 = CDate(Date1.Text)
                If Not ShowAllTickets Then
                    If AllClients Or (Usr.Count > 1) Then
                        MyParams.TicketsStatDefDataRange2_1 = Date11
                    Else
                        MyParams.TicketsStatDefDataRange1_1 = Date11
                    End If
                End If
            End If
            If IsDate(Date2.Text) Then
                Date22 = CDate(Date2.Text)
                If Not ShowAllTickets Then
                    If AllClients Or (Usr.Count > 1) Then
                        MyParams.TicketsStatDefDataRange2_2 = Date22
                    Else
                        MyParams.TicketsStatDefDataRange1_2 = Date22
                    End If
                End If
            End If
            If Date11 > Date22 Then
                Dim ddd, dd As Date
                dd = Date11
                Date11 = Date22
                Date22 = dd
                If AllClients Or (Usr.Count > 1) Then
                    ddd = MyParams.TicketsStatDefDataRange2_1
                    If Not ShowAllTickets Then
                        MyParams.TicketsStatDefDataRange2_1 = MyParams.TicketsStatDefDataRange2_2
                        MyParams.TicketsStatDefDataRange2_2 = ddd
                    End If
                Else
                    ddd = MyParams.TicketsStatDefDataRange1_1
                    If Not ShowAllTickets Then
                        MyParams.TicketsStatDefDataRange1_1 = MyParams.TicketsStatDefDataRange1_2
                        MyParams.TicketsStatDefDataRange1_2 = ddd
                    End If
                End If
            End If


            Dim MinDate1 As String = " '" & Date11.Year & "-" & Date11.Month & "-" & Date11.Day & " " & If(Date11.Hour = 0 And Date11.Minute = 0 And Date11.Second = 0, "00:00:00", Date11.Hour & ":" & Date11.Minute & ":" & Date11.Second) & "' "
            Dim MaxDate1 As String = " '" & Date22.Year & "-" & Date22.Month & "-" & Date22.Day & " " & If(Date22.Hour = 0 And Date22.Minute = 0 And Date22.Second = 0, "23:59:59", Date22.Hour & ":" & Date22.Minute & ":" & Date22.Second) & "' "
            SQLobj1.AddFreeColumn = True
            SQLobj1.NFreeColumns = 5
            TicketsList = SQLobj1.ReadTicketsQuery("SELECT * FROM tickets WHERE  (tickettime BETWEEN " & MinDate1 & "and " & MaxDate1 & ");")
            If IsNothing(TicketsList) Then TicketsList = New List(Of Settings.Ticket_DB)
            MsgsList.VirtualListSize = TicketsList.Count
            FirstFilter = True
            Dim TTT As Date = Now
            AcceptFilter()
            MsgsList.VirtualListSize = TicketsLayoutList.Count

            NeedToInformAboutTickets = False

            ToolStripButton1.Enabled = True
        Catch ex As Exception
            ToolStripButton1.Enabled = True
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Private Sub MsgsList_Click(sender As System.Object, e As System.EventArgs) Handles MsgsList.Click
        Calculate()
    End Sub

    Private Sub MsgsList_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles MsgsList.ColumnClick
        On Error Resume Next
        If ColSort = e.Column Then DirectionSort = 0 - DirectionSort
        ColSort = e.Column
        AcceptFilter()
    End Sub

    Private Sub MsgsList_DoubleClick(sender As System.Object, e As System.EventArgs) Handles MsgsList.DoubleClick
        If MsgsList.SelectedIndices.Count = 0 Then Exit Sub
        Try

            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If


            Dim EditTickFrm As New TicketEdit()
            EditTickFrm.BackLink = MsgsList
            BreakFillClinetsList = False
            FillClientsBox(EditTickFrm.ClientsBOX, True, False, False)

            If TicketsList.Item(TicketsLayoutList.Item(MsgsList.SelectedIndices.Item(0)))(4) = 0 Then
                EditTickFrm.OKButton.Text = "  " & Strings(510)
                EditTickFrm.OKButton.Image = My.Resources.Resources.good_mark_3198
                EditTickFrm.MeStatus = True
            Else
                EditTickFrm.OKButton.Text = "      " & Strings(511)
                EditTickFrm.OKButton.Image = My.Resources.Resources.badmark_6326
                EditTickFrm.MeStatus = False
            End If
            Dim CurrentIndex As Integer = -1

            Dim HaveToMark() As Integer = New Integer(MsgsList.SelectedIndices.Count - 1) {}
            MsgsList.SelectedIndices.CopyTo(HaveToMark, 0)

            For i = HaveToMark.Length - 1 To 0 Step -1
                Dim AAA As ListViewItem = MsgsList.Items.Item(HaveToMark(i))
                If AAA.BackColor = Color.LightYellow Then
                    SQLobj2.ExecuteSQL("UPDATE tickets SET ticketreaded = 1 WHERE id = " & AAA.Tag & ";", False)
                End If
            Next

            Dim SelectedItem As ListViewItem = MsgsList.Items.Item(HaveToMark(0))

            EditTickFrm.TicketText.Text = If(HaveToMark.Length = 1, SelectedItem.SubItems(6).Tag.Replace(vbCr, "").Replace(vbLf, vbCrLf), "...")
            EditTickFrm.Comment.Text = SelectedItem.SubItems(7).Tag
            EditTickFrm.Comment2.Text = SelectedItem.SubItems(7).Text
            EditTickFrm.Address.Text = SelectedItem.SubItems(10).Text
            EditTickFrm.Master.Items.Clear()
            EditTickFrm.Master.Items.Add("")
            For Each MasterTMP In MyParams.TicketsMasters
                EditTickFrm.Master.Items.Add(MasterTMP.FIO)
            Next
            If HaveToMark.Length = 1 Then EditTickFrm.Theme.Text = SelectedItem.SubItems(5).Text
            EditTickFrm.Master.Text = SelectedItem.SubItems(4).Text
            EditTickFrm.Master.Tag = SelectedItem.SubItems(4).Text
            EditTickFrm.ManyUsersPanel.Visible = HaveToMark.Length > 1
            EditTickFrm.ManyUsersPanel2.Visible = HaveToMark.Length > 1
            EditTickFrm.ChangedComment = False
            EditTickFrm.TicketText.Enabled = HaveToMark.Length = 1
            Dim AssocUsr As User = FindUSRindexFromShortGUID(CLng(SelectedItem.SubItems(2).Tag), 0, Nothing)
            If Not IsNothing(AssocUsr) Then
                EditTickFrm.ClientsBOX.Text = AssocUsr.Autorize.Client
                EditTickFrm.Contract.Text = AssocUsr.PersonalInfo.Contract
            End If
            EditTickFrm.ClientsBOX.ForeColor = If(HaveToMark.Length = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            EditTickFrm.Master.ForeColor = If(HaveToMark.Length = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            EditTickFrm.Theme.ForeColor = If(HaveToMark.Length = 1, Color.Black, Color.FromKnownColor(KnownColor.ControlDark))
            Dim TTT As New User
            AddFilesToObj(TTT.PersonalInfo.UserFiles, BASE64ToString(SelectedItem.SubItems(3).Tag))
            EditTickFrm.NewUsr = TTT

            EditTickFrm.Tag = SelectedItem.Tag
            If EditTickFrm.ShowDialog = Windows.Forms.DialogResult.OK Then

                For i = HaveToMark.Length - 1 To 0 Step -1
                    Dim CurItem As ListViewItem = MsgsList.Items.Item(HaveToMark(i))
                    Dim CMNT As String = If(EditTickFrm.ChangedComment Or HaveToMark.Length < 2, " ticketcomment = '" & EditTickFrm.Comment.Text.Replace("\", "\\").Replace("'", "\'") & "', ", "")
                    Dim CMNT22 As String = If(EditTickFrm.ChangedComment2 Or HaveToMark.Length < 2, " ticketcomment2 = '" & EditTickFrm.Comment2.Text.Replace("\", "\\").Replace("'", "\'") & "', ", "")

                    Dim UsrSGUID As Long = 0
                    Dim NewUsrStr As String = ""
                    Dim AssocUsr2 As User
                    If EditTickFrm.ClientsBOX.ForeColor = Color.Black Then
                        AssocUsr2 = FindUSRindex(EditTickFrm.ClientsBOX.Text, False, -1, False)
                    Else
                        AssocUsr2 = FindUSRindexFromShortGUID3(CLng(CurItem.SubItems(2).Tag), 0)
                    End If
                    If Not IsNothing(AssocUsr2) Then
                        UsrSGUID = AssocUsr2.Autorize.ShortGUID
                        NewUsrStr = AssocUsr2.Autorize.Client
                    End If

                    SQLobj2.ExecuteSQL("UPDATE tickets SET " & CMNT & CMNT22 & " tickettext = '" & If(EditTickFrm.TicketText.Enabled, EditTickFrm.TicketText.Text.Replace("\", "\\").Replace("'", "\'"), CurItem.SubItems(6).Text.Replace("\", "\\").Replace("'", "\'")) & "', " & If(EditTickFrm.Theme.ForeColor = Color.Black, " tickettype = " & EditTickFrm.Theme.SelectedIndex & ", ", "") & " ticketmaster = '" & If(EditTickFrm.Master.ForeColor = Color.Black, EditTickFrm.Master.Text.Replace("\", "\\").Replace("'", "\'"), CurItem.SubItems(4).Text.Replace("\", "\\").Replace("'", "\'")) & "', " & " user_name = '" & UsrSGUID & "', working_address = '" & EditTickFrm.Address.Text.Replace("\", "\\").Replace("'", "\'") & "'" & If(HaveToMark.Length = 1, ", filename = '" & GenerateBASE64_2(GetFilesStr(TTT.PersonalInfo.UserFiles)) & "'", "") & " WHERE id = " & CurItem.Tag & ";", False)

                    If MyParams.TicketsToEmail AndAlso MyParams.MailInfo.SrvAcc.Length > 3 Then
                        If Not IsNothing(AssocUsr2) Then

                            Dim Emails() As String = Split(MyParams.EmailsToTickets, ",")

                            For Each emailss In Emails
                                If emailss.Length > 0 AndAlso emailss.Contains("@") Then
                                    Dim BODY As String = ""
                                    Dim Address As String = If(EditTickFrm.Address.Text.Trim.Length > 0, EditTickFrm.Address.Text, AssocUsr2.PersonalInfo.Address)

                                    If EditTickFrm.Theme.Text.Length > 0 Then BODY &= Strings(856) & " " & EditTickFrm.Theme.Text & vbCrLf
                                    If EditTickFrm.Master.Text.Length > 0 Then BODY &= Strings(857) & " " & EditTickFrm.Master.Text & vbCrLf
                                    If AssocUsr2.PersonalInfo.FIO2.Length > 0 Then BODY &= Strings(709) & ": " & AssocUsr2.PersonalInfo.FIO2 & vbCrLf
                                    If AssocUsr2.PersonalInfo.MobileTel.Length > 0 Then BODY &= Strings(270) & " " & AssocUsr2.PersonalInfo.MobileTel & vbCrLf
                                    If AssocUsr2.PersonalInfo.Mail.Length > 0 Then BODY &= Strings(813) & " " & AssocUsr2.PersonalInfo.Mail & vbCrLf
                                    If AssocUsr2.PersonalInfo.ICQ.Length > 0 Then BODY &= Strings(814) & " " & AssocUsr2.PersonalInfo.ICQ & vbCrLf
                                    If Address.Length > 0 Then BODY &= Strings(815) & " " & Address & vbCrLf


                                    If EditTickFrm.TicketText.Text.Length > 0 Then BODY &= Strings(1105) & " " & EditTickFrm.TicketText.Text
                                    If EditTickFrm.Comment2.Text.Length > 0 Then BODY &= Strings(522) & ": " & EditTickFrm.Comment2.Text
                                    If EditTickFrm.Comment.Text.Length > 0 Then BODY &= Strings(1104) & ": " & EditTickFrm.Comment.Text

                                    Dim NewMail As New Mail(emailss, Strings(855) & " " & AssocUsr2.Autorize.Client & vbCrLf & BODY, AssocUsr2)
                                    NewMail.Subject = "EldaTor. " & Strings(1090) & " " & SelectedItem.SubItems(0).Text
                                    Dim ThreadOBJ As New Threading.Thread(AddressOf NewMail.SendMail)
                                    ThreadOBJ.Start()

                                End If
                            Next


                        Else

                            Dim Emails() As String = Split(MyParams.EmailsToTickets, ",")

                            For Each emailss In Emails
                                If emailss.Length > 0 AndAlso emailss.Contains("@") Then
                                    Dim BODY As String = ""

                                    If EditTickFrm.Theme.Text.Length > 0 Then BODY &= Strings(856) & " " & EditTickFrm.Theme.Text & vbCrLf
                                    If EditTickFrm.Master.Text.Length > 0 Then BODY &= Strings(857) & " " & EditTickFrm.Master.Text & vbCrLf

                                    If EditTickFrm.TicketText.Text.Length > 0 Then BODY &= Strings(1105) & " " & EditTickFrm.TicketText.Text
                                    If EditTickFrm.Comment2.Text.Length > 0 Then BODY &= Strings(522) & ": " & EditTickFrm.Comment2.Text
                                    If EditTickFrm.Comment.Text.Length > 0 Then BODY &= Strings(1104) & ": " & EditTickFrm.Comment.Text

                                    Dim NewMail As New Mail(emailss, BODY, Nothing)
                                    NewMail.Subject = "EldaTor. " & Strings(1090) & " " & SelectedItem.SubItems(0).Text
                                    Dim ThreadOBJ As New Threading.Thread(AddressOf NewMail.SendMail)
                                    ThreadOBJ.Start()
                                End If
                            Next
                        End If

                    End If

                    If EditTickFrm.Master.Text <> CStr(EditTickFrm.Master.Tag) And MyParams.AutoEmailToMaster Then
                        Dim IndxOfMaster As Integer = FindMasterIndex(EditTickFrm.Master.Text)
                        If IndxOfMaster > -1 Then
                            If Not IsNothing(AssocUsr2) Then
                                Dim Address As String = If(EditTickFrm.Address.Text.Trim.Length > 0, EditTickFrm.Address.Text, AssocUsr2.PersonalInfo.Address)
                                Dim BODY As String = ""
                                If EditTickFrm.Theme.Text.Length > 0 Then BODY &= Strings(856) & " " & EditTickFrm.Theme.Text & vbCrLf
                                If AssocUsr2.PersonalInfo.FIO2.Length > 0 Then BODY &= Strings(709) & ": " & AssocUsr2.PersonalInfo.FIO2 & vbCrLf
                                If AssocUsr2.PersonalInfo.MobileTel.Length > 0 Then BODY &= Strings(270) & " " & AssocUsr2.PersonalInfo.MobileTel & vbCrLf
                                If AssocUsr2.PersonalInfo.Mail.Length > 0 Then BODY &= Strings(813) & " " & AssocUsr2.PersonalInfo.Mail & vbCrLf
                                If AssocUsr2.PersonalInfo.ICQ.Length > 0 Then BODY &= Strings(814) & " " & AssocUsr2.PersonalInfo.ICQ & vbCrLf
                                If Address.Length > 0 Then BODY &= Strings(815) & " " & Address & vbCrLf
                                If EditTickFrm.Comment2.Text.Length > 0 Then BODY &= Strings(522) & ": " & EditTickFrm.Comment2.Text
                                Dim Mail As New Mail(MyParams.TicketsMasters.Item(IndxOfMaster).Email, Strings(855) & " " & AssocUsr2.Autorize.Client & vbCrLf & BODY, AssocUsr2)
                                Mail.Subject = "EldaTor. " & Strings(816) & " " & SelectedItem.SubItems(0).Text
                                Mail.SendMail()
                            Else
                                Dim BODY As String = ""
                                If EditTickFrm.Theme.Text.Length > 0 Then BODY &= Strings(856) & " " & EditTickFrm.Theme.Text & vbCrLf
                                If EditTickFrm.Address.Text.Length > 0 Then BODY &= Strings(815) & " " & EditTickFrm.Address.Text & vbCrLf
                                If EditTickFrm.Comment2.Text.Length > 0 Then BODY &= Strings(522) & ": " & EditTickFrm.Comment2.Text

                                Dim Mail As New Mail(MyParams.TicketsMasters.Item(IndxOfMaster).Email, BODY, Nothing)
                                Mail.Subject = "EldaTor. " & Strings(816) & " " & SelectedItem.SubItems(0).Text
                                Mail.SendMail()
                            End If

                        End If
                    End If
                Next
            End If
            ToolStripButton1_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Private Sub MsgsList_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles MsgsList.DragDrop
        On Error Resume Next
        Dim DataToAdd() As String = CType(e.Data.GetData(GetType(String)), String())
        Dim Index As Integer = 0
        Dim SelectedRowList As New List(Of ListViewItem)
        For Each STR As String In DataToAdd
            If Usr.IndexOf(STR) < 0 Then
                Usr.Add(STR)
                UsersFilter.Add(UsersArray(STR).Autorize.ShortGUID)
                AllClients = False
                Index += 1
                If Usr.Count >= 255 Then
                    MsgBox(Strings(336), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Nothing)
                    Exit For
                End If
            End If
        Next
        AcceptFilter()
    End Sub

    Public Sub SetCap()
        On Error Resume Next
        If AllClients = False Then
            Dim BLD As New System.Text.StringBuilder
            For Each USRT As Integer In Usr
                BLD.Append(UsersArray(USRT).Autorize.Client & ", ")
            Next
            Me.Text = Strings(1060) & If(Usr.Count > 0, " - " & BLD.ToString.TrimEnd(" ").TrimEnd(","), "")
        Else
            Me.Text = Strings(1060) & " - " & Strings(442)
        End If
    End Sub

    Private Sub MsgsList_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles MsgsList.DragEnter
        If (e.Data.GetDataPresent(GetType(String)) = True) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub MsgsList_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MsgsList.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
            MsgsList_DoubleClick(Me, Nothing)
        End If
        If e.KeyCode = Keys.F5 Then
            ToolStripButton1_Click(Me, Nothing)
        End If

        If e.KeyCode = Keys.Up AndAlso MsgsList.Items.Count > 0 Then
            If MsgsList.Items(0).Focused Then
                SearchBox.Focus()
                SearchBox.SelectAll()
            End If
        End If

        If e.KeyCode = Keys.Delete Then
            УдалитьToolStripMenuItem_Click(Me, Nothing)
        End If

        If e.KeyCode = Keys.Insert Then
            ToolStripButton5_Click(Me, Nothing)
        End If
    End Sub

    Private Sub MsgsList_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MsgsList.KeyUp
        If e.KeyCode = Keys.A And CtrlDown Then
            If Not IsNothing(UsersArray) Then
                MsgsList.BeginUpdate()
                Dim pLVITEM As New LVITEM
                pLVITEM.stateMask = 2
                pLVITEM.state = 2
                SendMessageLVI(CInt(MsgsList.Handle), LVM_SETITEMSTATE, -1, pLVITEM)
                MsgsList.EndUpdate()
            End If
        End If
    End Sub

End Class
#If Mikrotik Then
End Namespace
#End If
