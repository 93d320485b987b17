' Covers the group settings dialog: closing it with OK or Cancel, refreshing it on activation,
' laying it out on resize and show, and adding, editing and balance-checking SMS cards. When users
' are selected (UsrsList non-empty), OK applies pending service changes to each of them.
' ServicesList rows follow a fixed layout: first one row per ClientServices entry, matched by
' index to SVC_TMP, then rows for the other service kinds, told apart by ImageIndex and checked
' against GlobalServicesState. SelectAfeterShow, SelectAfeterShow2 and Me.Tag are one-shot
' requests that the Activated handler reads and then clears. The card add and edit handlers call
' RefreshCards to update the card list after their dialogs close.
Imports System.Net
Imports System.Text

Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Closes with a Cancel result without applying any pending service state.
    ''' </summary>
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Because of On Error Resume Next, any statement that throws is skipped and work goes on
        ' with the next one, so the dialog still closes with OK.
        On Error Resume Next
        ' Keeps the low-balance prompt to at most one showing per OK press across all users and
        ' services; after the first shortfall, later ones are enabled without asking.
        Dim ShowNotEnought As Boolean = False
        ' ClientsLabel is made visible in the Resize handler only when UsrsList has entries, so
        ' service changes apply only when the form was opened for users.
        If ClientsLabel.Visible Then
            For Each User As User In UsrsList
                For I As Integer = 0 To MyParams.ClientServices.Count - 1
                    Dim GI As CurServiceInfo
                    Dim UserHas As Boolean = False
                    ' The user counts as having the service if any of their current services has a
                    ' DstGUID equal to this service's GUID.
                    For Each GI In User.Billing.CurServices
                        If GI.DstGUID = MyParams.ClientServices(I).GUID Then
                            UserHas = True
                            Exit For
                        End If
                    Next
                    ' With several users, only rows drawn in MediumBlue are applied; with one user
                    ' or none, every client-service row is compared.
                    If ServicesList.Items(I).ForeColor = Color.MediumBlue Or UsrsList.Count <= 1 Then
                        ' Action is taken only when the wanted state differs from the billing
                        ' state: True enables the service, False disables it.
                        If SVC_TMP(I) <> UserHas Then
                            If SVC_TMP(I) Then
                                ' For TV services the user's mail must contain both "@" and ".",
                                ' so "a@b" fails. With one user a message is shown, CloseHalt is
                                ' set and that user's edit form opens; with several users the
                                ' service is skipped for this user without a message.
                                If MyParams.ClientServices(I).IsTVService > 0 Then
                                    If Not User.PersonalInfo.Mail.Contains("@") Or Not User.PersonalInfo.Mail.Contains(".") Then
                                        If UsrsList.Count = 1 Then
                                            MsgBox(Strings(1246), MsgBoxStyle.Exclamation)
                                            CloseHalt = True
                                            Dim NI As New List(Of Integer)
                                            NI.Add(UsersArray.IndexOf(User))
                                            MainFRM.EditUSR(NI.ToArray, True)
                                            Continue For
                                        Else
                                            Continue For
                                        End If

                                    End If
                                End If
                                ' When SmotreshkaNeedFIO is set, a TV service also needs FIO2 to
                                ' be at least 5 characters long; a 4-character value is rejected
                                ' in the same way as a bad mail.
                                If MyParams.ClientServices(I).IsTVService > 0 And MyParams.SmotreshkaNeedFIO Then
                                    If User.PersonalInfo.FIO2.Length < 5 Then
                                        If UsrsList.Count = 1 Then
                                            MsgBox(Strings(1249), MsgBoxStyle.Exclamation)
                                            CloseHalt = True
                                            Dim NI As New List(Of Integer)
                                            NI.Add(UsersArray.IndexOf(User))
                                            MainFRM.EditUSR(NI.ToArray, True)
                                            Continue For
                                        Else
                                            Continue For
                                        End If

                                    End If
                                End If
                                ' ST comes back from GetServicePayOnEnableSumm as the extra charge
                                ' on enabling, and is added to StartCost in the balance check
                                ' below.
                                Dim ST As Single = 0
                                Dim STBool As Boolean = False
                                GetServicePayOnEnableSumm(MyParams.ClientServices(I), User, ST, STBool)
                                If Not ShowNotEnought Then
                                    ' Equality counts as not enough: with Money 100, MyCredit 0,
                                    ' StartCost 80 and ST 20, 100 <= 100 prompts. OK goes on to
                                    ' enable; Cancel sets CloseHalt and skips only this service
                                    ' for this user.
                                    If User.Billing.Money + User.Billing.MyCredit <= MyParams.ClientServices(I).StartCost + ST Then
                                        ShowNotEnought = True
                                        If MsgBox(Strings(1253), vbOKCancel) = vbCancel Then CloseHalt = True : Continue For
                                    End If
                                End If
                                ProcessServiceEnable(MyParams.ClientServices(I), User)
                            Else
                                ProcessServiceDisable(MyParams.ClientServices(I), User)
                            End If
                        End If
                    End If
                Next
                ' Rows after the client services run up to VirtualListSize; each row's Tag holds
                ' the item id and its ImageIndex picks the kind (2, 3 or 4). GlobalServicesState
                ' is indexed by the same row number.
                For i As Integer = MyParams.ClientServices.Count To ServicesList.VirtualListSize - 1
                    Dim TmpSVCItem As ListViewItem = ServicesList.Items.Item(i)
                    Select Case TmpSVCItem.ImageIndex
                        Case 2 'Turbos
                            ' A Turbo is started or stopped only when the wanted state differs
                            ' from what IsTurbo reports for this user and id.
                            If GlobalServicesState(i) <> IsTurbo(User, CLng(TmpSVCItem.Tag)) Then
                                If GlobalServicesState(i) Then
                                    StartTurbo(User, "*", CLng(TmpSVCItem.Tag), 0)
                                Else
                                    StopTurbo(User, 0)
                                End If
                            End If
                        Case 3 'DelayPays
                            ' A delayed payment is started or stopped only when the wanted state
                            ' differs from what IsPromisedPay reports.
                            If GlobalServicesState(i) <> IsPromisedPay(User, CLng(TmpSVCItem.Tag)) Then
                                If GlobalServicesState(i) Then
                                    StartPromisePay(User, "*", , CLng(TmpSVCItem.Tag), , , 0)
                                Else
                                    StopPromisePay(User, CBool(TmpSVCItem.Tag), , 0)
                                End If
                            End If
                        Case 4 'Reservings
                            ' A reservation is started or stopped only when the wanted state
                            ' differs from what IsReserving reports.
                            If GlobalServicesState(i) <> IsReserving(User, CLng(TmpSVCItem.Tag)) Then
                                If GlobalServicesState(i) Then
                                    StartReservation(User, CLng(TmpSVCItem.Tag), 0)
                                Else
                                    StopReservation(User, 0)
                                End If
                            End If
                    End Select
                Next
            Next
        End If
        ' The IndexOf check keeps ActionStack from holding CHECK_STATES twice; the entry is added
        ' on every OK, even when no users were selected.
        If MyParams.ActionStack.IndexOf("CHECK_STATES") < 0 Then MyParams.ActionStack.Add("CHECK_STATES")
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs each time the form regains focus, so the virtual list sizes follow the current
    ''' collections. The form is disabled while Locked is set.
    ''' </summary>
    Friend Sub GRPForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
        Try
            CalcUsersInGroupsAndTarifs()
            TarifsList.VirtualListSize = MyParams.Tarifs.Count
            DenyList.VirtualListSize = MyParams.DenyList.Count
            LansList.VirtualListSize = MyParams.LansList.Count
            ScriptsList.VirtualListSize = MyParams.ScriptsList.Count
            CardsList.VirtualListSize = MyParams.SMSCards.Count
            ' This total must match the row layout used in OKButton_Click: client services first,
            ' then the other three collections.
            ServicesList.VirtualListSize = MyParams.ClientServices.Count + MyParams.DelayedPays.Count + MyParams.Turbos.Count + MyParams.Reservings.Count

            ' DenyList is editable only when every connection uses the firewall; with no
            ' connections the flag stays True and the firewall warning panel is hidden.
            Dim ALL_TIKE_WITH_FIREWALL As Boolean = True
            For I As Integer = 0 To MyParams.ConnectParams.Count - 1
                If Not MyParams.ConnectParams(I).UseFirewall Then ALL_TIKE_WITH_FIREWALL = False : Exit For
            Next

            DenyList.Enabled = ALL_TIKE_WITH_FIREWALL : ToolStrip3.Enabled = ALL_TIKE_WITH_FIREWALL
            FirewallPanel.Visible = Not ALL_TIKE_WITH_FIREWALL
            Try
                ' Me.Tag is a one-shot tab request: any value other than -1 selects that tab, an
                ' invalid index is ignored, and it is reset to -1 right after.
                If Me.Tag <> -1 Then TabControl1.SelectTab(Me.Tag)
            Catch ex As Exception
            End Try

            Me.Tag = -1
            ' CurGRPForm becomes the index of the first GRPForm_BG entry whose caption equals this
            ' form's caption.
            For i As Integer = 0 To GRPForm_BG.Count - 1
                If Me.Text = GRPForm_BG(i).GRPForm_BG.Text Then CurGRPForm = i : Exit For
            Next
            Try
                ' With more than one tariff, if the last tariff is not archived, the one
                ' FindArchiveIndex returns is moved to the end by removing it and adding it again.
                If MyParams.Tarifs.Count > 1 Then
                    If Not MyParams.Tarifs(MyParams.Tarifs.Count - 1).Archive Then
                        Dim ArhTarif As Settings.TarifInfo = FindArchiveIndex()
                        If Not IsNothing(ArhTarif) Then
                            TarifsList.BeginUpdate()
                            Dim TTT As Settings.TarifInfo = ArhTarif
                            MyParams.Tarifs.Remove(ArhTarif)
                            MyParams.Tarifs.Add(TTT)
                            TarifsList.EndUpdate()
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

        Try
            ' SelectAfeterShow first holds a tariff name and is cleared only on a match. If
            ' nothing matches, the same value is tried again below as a service id on tab 2 or a
            ' script tag on tab 5.
            If SelectAfeterShow.Length > 0 Then
                For s As Integer = 0 To TarifsList.Items.Count - 1
                    If TarifsList.Items(s).Text = SelectAfeterShow Then
                        TarifsList.Items(s).Selected = True
                        TarifsList.Items(s).Focused = True
                        TarifsList.EnsureVisible(s)
                        SelectAfeterShow = ""
                        Exit For
                    End If
                Next
            End If
            ' The groups list is sized before the search so that its Items can be reached by
            ' index.
            GroupsList.VirtualListSize = MyParams.Groups.Count

            If SelectAfeterShow2.Length > 0 Then
                For s As Integer = 0 To GroupsList.Items.Count - 1
                    If GroupsList.Items(s).Text = SelectAfeterShow2 Then
                        GroupsList.Focus()
                        GroupsList.Select()
                        GroupsList.Items(s).Selected = True
                        GroupsList.Items(s).Focused = True
                        GroupsList.EnsureVisible(s)
                        Exit For
                    End If
                Next
                ' Unlike SelectAfeterShow, this request is cleared whether or not a group matched.
                SelectAfeterShow2 = ""
            End If

            ' On tab 2 a numeric request selects the service row whose Tag equals it and then
            ' calls ToolStripButton21_Click_1; the request is cleared after the loop, whether or
            ' not a row matched.
            If TabControl1.SelectedIndex = 2 Then
                If CheckNumeric(SelectAfeterShow) Then
                    For s As Integer = 0 To ServicesList.Items.Count - 1
                        If ServicesList.Items(s).Tag = CLng(SelectAfeterShow) Then
                            ServicesList.Focus()
                            ServicesList.Select()
                            ServicesList.Items(s).Selected = True
                            ServicesList.Items(s).Focused = True
                            ServicesList.EnsureVisible(s)
                            If SelectAfeterShow.Length > 0 Then
                                SelectAfeterShow = ""
                                ToolStripButton21_Click_1(Me, Nothing)
                            End If
                            Exit For
                        End If
                    Next
                    SelectAfeterShow = ""
                End If
            End If

            ' On tab 5 the request is compared with each script row's Tag, and a match opens
            ' EditScript; the request is cleared either way.
            If TabControl1.SelectedIndex = 5 Then
                If IsNumeric(SelectAfeterShow) Then
                    For s As Integer = 0 To ScriptsList.Items.Count - 1
                        If ScriptsList.Items(s).Tag = SelectAfeterShow Then
                            ScriptsList.Focus()
                            ScriptsList.Select()
                            ScriptsList.Items(s).Selected = True
                            ScriptsList.Items(s).Focused = True
                            ScriptsList.EnsureVisible(s)
                            If SelectAfeterShow.Length > 0 Then
                                SelectAfeterShow = ""
                                EditScript()
                            End If
                            Exit For
                        End If
                    Next
                    SelectAfeterShow = ""
                End If
            End If

            ' The info text is shown only when the form was opened for users and at least one
            ' client service exists.
            If UsrsList.Count > 0 Then
                If MyParams.ClientServices.Count > 0 Then
                    InfoLabel.Text = Strings(999)
                    InfoLabel.BackColor = Color.FromArgb(255, 255, 192)
                Else
                    InfoLabel.Text = ""
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ClientServices into a new list through ProcessRootServices, starting from level 0,
    ''' then swaps the reference. Updates to ServicesList are held back until EndUpdate.
    ''' </summary>
    Public Sub RefRootServices()
        Dim RootServices As Integer = 0
        Dim NewList As New List(Of Settings.CustomServiceInfo)
        SyncLock MyParams.ClientServices
            ServicesList.BeginUpdate()
            NewList.Clear()
            ProcessRootServices(NewList, 0, RootServices)
            MyParams.ClientServices = NewList
            ServicesList.EndUpdate()
            ServicesList.Refresh()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Errors are ignored here. Besides placing the toolstrips, this fills two labels with
    ''' comma-separated client names, cut off to fit two different width limits.
    ''' </summary>
    Private Sub GRPForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        ToolStrip2.Top = GroupBox2.Top + 1
        ToolStrip3.Top = GroupBox3.Top + 6
        If UsrsList.Count > 0 Then
            ClientsSeparator.Visible = True
            ClientsLabel.Visible = True
            ClientsLabel2.Visible = True
            ClientsLabel3.Visible = True
            ClientsLabel4.Visible = True
            Dim ClientsStr As New StringBuilder
            Dim ClientsStr2 As New StringBuilder
            ClientsLabel.Text = Strings(982)
            ClientsLabel3.Text = Strings(982)
            Dim Off As Integer = 0
            ' Off adds up the widths of the ToolStrip8 items before ClientsLabel, plus 3 px for
            ' each one, to give the horizontal space already taken.
            For i As Integer = 0 To ToolStrip8.Items.Count - 1
                If ToolStrip8.Items(i).Name = "ClientsLabel" Then
                    Exit For
                Else
                    Off += ToolStrip8.Items(i).Width + 3
                End If
            Next
            For i As Integer = 0 To UsrsList.Count - 1
                ' A name is added only while the prefix, the names so far, the next name and a 40
                ' px margin fit within Width - Off; with Width 800 and Off 200 the limit is 600
                ' px. The first name that does not fit is replaced by "...".
                If TextRenderer.MeasureText(Strings(982) & ClientsStr.ToString & UsrsList(i).Autorize.Client, ClientsLabel2.Font).Width + 40 > Me.Width - Off Then
                    ClientsStr.Append("...")
                    Exit For
                Else
                    ClientsStr.Append(UsrsList(i).Autorize.Client & ", ")
                End If
            Next

            For i As Integer = 0 To UsrsList.Count - 1
                ' The second list uses a fixed 330 px offset instead of the measured toolstrip
                ' offset.
                If TextRenderer.MeasureText(Strings(982) & ClientsStr2.ToString & UsrsList(i).Autorize.Client, ClientsLabel2.Font).Width + 40 > Me.Width - 330 Then
                    ClientsStr2.Append("...")
                    Exit For
                Else
                    ClientsStr2.Append(UsrsList(i).Autorize.Client & ", ")
                End If
            Next
            ' Spaces are trimmed first and then commas, so "a, b, " becomes "a, b"; a list ending
            ' in "..." stays as it is.
            ClientsLabel2.Text = ClientsStr.ToString.TrimEnd(" "c).TrimEnd(","c)
            ClientsLabel4.Text = ClientsStr2.ToString.TrimEnd(" "c).TrimEnd(","c)
        End If
    End Sub

    ''' <summary>
    ''' Column 3 of ServicesList is kept only when exactly one user is selected. The handlers called
    ''' below set up the tabs, labels and layout for the first display.
    ''' </summary>
    Private Sub GRPForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        On Error Resume Next

        If UsrsList.Count <> 1 Then
            ServicesList.Columns.RemoveAt(3)
        End If

        EnableDoubleBuffer(LansList)
        EnableDoubleBuffer(GroupsList)
        EnableDoubleBuffer(TarifsList)
        EnableDoubleBuffer(CardsList)
        EnableDoubleBuffer(ScriptsList)
        EnableDoubleBuffer(DenyList)
        EnableDoubleBuffer(ServicesList)
        ' Tariff headers are built from localized text plus the currency name; the services price
        ' column has the currency appended to its designer text.
        TarifsList.Columns(1).Text = Strings(589) & " " & MyParams.CurrencyName
        TarifsList.Columns(2).Text = Strings(590) & " " & MyParams.CurrencyName
        ServicesList.Columns(2).Text &= MyParams.CurrencyName
        TabControl1_SelectedIndexChanged(Me, Nothing)
        GRPForm_Resize(Me, Nothing)
        GRPForm_Layout(Me, Nothing)
        ' ToolStripButton16 is disabled when NoTik is set.
        ToolStripButton16.Enabled = Not NoTik
    End Sub

    ''' <summary>
    ''' Double buffering is applied again once each time NeedDoubleBuffer is set; the flag is
    ''' cleared first so it runs only once per request.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If NeedDoubleBuffer Then
            NeedDoubleBuffer = False
            EnableDoubleBuffer(LansList)
            EnableDoubleBuffer(GroupsList)
            EnableDoubleBuffer(TarifsList)
            EnableDoubleBuffer(CardsList)
            EnableDoubleBuffer(ScriptsList)
            EnableDoubleBuffer(DenyList)
            EnableDoubleBuffer(ServicesList)
        End If
    End Sub

    ''' <summary>
    ''' Walks the card rows from last to first and finds each card by its Tag. For the one card type
    ''' that can report a balance, an HTTP request with the Tag as key is sent; other types are
    ''' marked alive with "-". Any failure is logged and marks the card dead.
    ''' </summary>
    Private Sub RefreshCards()
        Try
            LastRefCards = Now
            Dim Wait As New GetingData
            With Wait
                ' Centres the wait window over this form: with Left 100, Width 800 and a wait
                ' width of 200, X = 100 + 300 = 400.
                .Location = New Point((Me.Left + ((Me.Width - Wait.Width) / 2)), (Me.Top + ((Me.Height - Wait.Height) / 2)))
            End With
            Wait.Show()
            ' DoEvents lets the wait window paint, and lets the UI respond between the blocking
            ' web requests.
            Application.DoEvents()
            Dim J As Integer, IDX As Integer
            CardsList.VirtualListSize = MyParams.SMSCards.Count
            Dim Crets As ListViewItem
            For J = CardsList.VirtualListSize - 1 To 0 Step -1
                Crets = CardsList.Items(J)
                IDX = FindSMSCardIndex("", Crets.Tag)
                If IDX >= 0 Then
                    Try
                        If MyParams.SMSCards(IDX).CardType = SMScard.smspilot_ru Then
                            Dim RET As Object
                            Using WB As New WebClient
                                RET = WB.DownloadString("http://smspilot.ru/api.php?balance=sms&apikey=" & Crets.Tag)
                            End Using
                            ' A reply that is not numeric, or a balance of zero or less, marks the
                            ' card red with "0" and sets NotAlive; a positive balance marks it
                            ' green and shows the number. A numeric reply is also stored in
                            ' Ballance.
                            If Not CheckNumeric(CStr(RET)) Then
                                Crets.ImageIndex = 1
                                Crets.SubItems(1).Text = "0"
                                Crets.ForeColor = Color.Red
                                MyParams.SMSCards(IDX).NotAlive = True
                            Else
                                If IsNumeric(RET) Then
                                    If CLng(RET) > 0 Then
                                        Crets.ImageIndex = 0
                                        Crets.SubItems(1).Text = CStr(RET)
                                        Crets.ForeColor = Color.Green
                                        MyParams.SMSCards(IDX).NotAlive = False
                                    Else
                                        Crets.ImageIndex = 1
                                        Crets.SubItems(1).Text = "0"
                                        Crets.ForeColor = Color.Red
                                        MyParams.SMSCards(IDX).NotAlive = True
                                    End If
                                    If IDX >= 0 Then
                                        MyParams.SMSCards(IDX).Ballance = CLng(RET)
                                    End If
                                End If
                            End If
                        Else
                            Crets.ImageIndex = 0
                            Crets.SubItems(1).Text = "-"
                            Crets.ForeColor = Color.Green
                            MyParams.SMSCards(IDX).NotAlive = False
                        End If
                    Catch ex As Exception
                        ErrorToLog(ex, "", True, False)
                        Crets.ImageIndex = 1
                        Crets.SubItems(1).Text = "0"
                        Crets.ForeColor = Color.Red
                        MyParams.SMSCards(IDX).NotAlive = True
                    End Try
                End If
                Application.DoEvents()
            Next
            Wait.Close()
            Wait.Dispose()
            Wait = Nothing
            ' Gives focus back to this form, found by its caption, after the wait window closes.
            AppActivate(Text)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the card dialog in add mode (Tag 0) with empty fields; the list is refreshed only if
    ''' the dialog returns OK.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        On Error Resume Next
        Dim FRM As New AddSMSCard With {.BackLink = CardsList}
        FRM.Button1.Text = Strings(85)
        FRM.Button2.Text = Strings(86)
        FRM.NameText.Text = ""
        FRM.LoginText.Text = ""
        FRM.NameText.Select()
        FRM.Tag = 0
        ' NowBlockedWindow stays set for as long as the modal dialog is open.
        NowBlockedWindow = True
        If FRM.ShowDialog = DialogResult.OK Then
            RefreshCards()
        End If
        NowBlockedWindow = False
        FRM.Dispose()
        FRM = Nothing
    End Sub

    ''' <summary>
    ''' Opens the first selected card in edit mode (Tag 1). NameText.Tag and LoginText.Tag keep the
    ''' original name and login next to the editable text.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        On Error Resume Next
        If CardsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim FRM As New AddSMSCard With {.BackLink = CardsList}
        Dim TMP As ListViewItem, IDX As Integer
        TMP = CardsList.Items(CardsList.SelectedIndices(0))
        FRM.Button1.Text = "  ОК"
        FRM.Button2.Text = Strings(86)
        FRM.NameText.Tag = TMP.Text
        FRM.NameText.Text = TMP.Text
        FRM.Tag = 1
        FRM.LoginText.Tag = TMP.Tag
        FRM.LoginText.Text = TMP.Tag
        If CardsList.SelectedIndices.Count > 0 Then
            ' The card is found by its name and login; if no card matches, only the name and login
            ' are filled.
            IDX = FindSMSCardIndex(TMP.Text, CStr(TMP.Tag))
            If IDX > -1 Then
                FRM.PinCode.Text = MyParams.SMSCards(IDX).PinCode
                ' Each card type maps to a fixed CardType combo index from 0 to 6 and fills only
                ' the fields that type uses. For this first type, a balance menu item on this form
                ' is also disabled.
                If MyParams.SMSCards(IDX).CardType = SMScard.smspilot_ru Then
                    ОбновитьБалансToolStripMenuItem.Enabled = False
                    FRM.CardType.SelectedIndex = 0
                Else
                    If MyParams.SMSCards(IDX).CardType = SMScard.smsclub_mobi Then
                        FRM.PassText.Text = MyParams.SMSCards(IDX).Password
                        FRM.CardType.SelectedIndex = 1
                    ElseIf MyParams.SMSCards(IDX).CardType = SMScard.bulksms_md Then
                        FRM.CardType.SelectedIndex = 2
                        FRM.PassText.Text = MyParams.SMSCards(IDX).Password
                    ElseIf MyParams.SMSCards(IDX).CardType = SMScard.usbmodem Then
                        ' The router text is filled only when the card's TikID matches a
                        ' connection, and shows it as IP:Port.
                        Dim HID As Integer = FindTikIndexFromGUID(MyParams.SMSCards(IDX).TikID)
                        If HID > -1 Then FRM.Tiks.Text = MyParams.ConnectParams(HID).IP & ":" & MyParams.ConnectParams(HID).Port
                        FRM.PORT.Text = MyParams.SMSCards(IDX).USB_PORT
                        FRM.ModemChannel.Text = MyParams.SMSCards(IDX).Channel
                        FRM.CardType.SelectedIndex = 4
                    ElseIf MyParams.SMSCards(IDX).CardType = SMScard.sms_mir_ru Then
                        FRM.PassText.Text = MyParams.SMSCards(IDX).Password
                        FRM.PassText2.Text = MyParams.SMSCards(IDX).Password2
                        FRM.CardType.SelectedIndex = 3
                    ElseIf MyParams.SMSCards(IDX).CardType = SMScard.customapi Then
                        ' For a custom API card, the login and name boxes are overwritten with the
                        ' card's ID and CardName, and its POST query is loaded.
                        FRM.CardType.SelectedIndex = 6
                        FRM.LoginText.Text = MyParams.SMSCards(IDX).ID
                        FRM.NameText.Text = MyParams.SMSCards(IDX).CardName
                        FRM.POST_Query.Text = MyParams.SMSCards(IDX).POST_Query
                    ElseIf MyParams.SMSCards(IDX).CardType = SMScard.usbmodem2 Then
                        FRM.PORT.Text = MyParams.SMSCards(IDX).USB_PORT
                        FRM.CardType.SelectedIndex = 5
                    End If
                End If
            End If
        End If
        NowBlockedWindow = True
        ' The dialog result is not checked here, so the card list is refreshed after every edit,
        ' including a cancelled one.
        FRM.ShowDialog()
        NowBlockedWindow = False
        RefreshCards()
        FRM.Dispose()
        FRM = Nothing
    End Sub

End Class
End Namespace
