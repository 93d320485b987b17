' Prepares the client list's context menu each time it is about to open, deciding from the cursor
' position, the current selection and the operator's permissions which entries are enabled,
' checked, visible or available. A right-click in the top band of the list in details view is sent
' to the column selector instead, and the menu is cancelled. Otherwise the entries are first set
' from the selected client, which is found through the row's Tag as an index into UsersArray, and
' then narrowed by CheckPermission. The statuses, print templates and fast-command submenus are
' rebuilt from MyParams on each opening, and each keeps a few fixed trailing entries. The
' form-level flag NoUpdMemnu switches to a reduced pass with stricter combined permissions, and it
' is cleared at the end so it governs a single opening.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Threading.Thread
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Tab
Imports Ionic.Zip
Imports MessagingToolkit.QRCode.Codec
Imports MessagingToolkit.QRCode.Helper
Imports MellaRio.Core
Imports MellaRio.DBManager
Imports MellaRio.FIhelp
Imports MellaRio.ISPPayments.PaymentsInfo
Imports MellaRio.Packets
Imports MellaRio.Settings
Imports MellaRio.ShedullersControls
Imports MellaRio.User.PersonalInfo
Imports MellaRio.User.PersonalInfo2
Imports MellaRio.My.Resources
Imports Newtonsoft.Json
Imports ZedGraph
Imports ZedGraph.CurveItem
Imports ZedGraph.GraphPane
Imports ZedGraph.Scale
Imports ZedGraph.Tic
Imports ZedGraph.ValueHandler

#End Region

Partial Class MainForm
    Inherits Form

    ''' <summary>
    ''' Runs as the Opening handler, but it also tolerates a Nothing e. In that case the
    ''' cancel-and-return paths are skipped and the menu state is still computed.
    ''' </summary>
    Friend Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try
            Dim lCheck As Integer
            ' Full pass: entry states depend on where the cursor is and on which rows are
            ' selected. With NoUpdMemnu set, all of this is skipped and only the submenu rebuilds
            ' and the stricter permission block below apply.
            If NoUpdMemnu = False Then
                Try
                    ' While RollContext is showing, this menu is suppressed. Any error from the
                    ' check is swallowed so that opening continues.
                    If RollContext.Visible Then
                        If Not IsNothing(e) Then e.Cancel = True : Return
                    End If
                Catch ex As Exception
                End Try
                ' The counter is reset before the CheckAgain1 label, so a jump back through GoTo
                ' keeps its value. This limits the re-run at the end of the method to one.
                lCheck = 0
CheckAgain1:
                Dim lr As Rectangle = New Rectangle()
                ' Only X and Y of the filled rectangle are read, as the list window's top-left
                ' corner in screen coordinates. This makes YY the cursor's vertical offset in
                ' pixels from the top edge of the list window.
                GetWindowRect(UsersList.Handle, lr)
                Dim Xx As Single = Cursor.Position.X - lr.X
                Dim YY As Single = Cursor.Position.Y - lr.Y

                ' Bands by offset, e.g. with the list top at screen Y 400: a cursor at 415 gives
                ' YY 15 (column selector), at 490 gives YY 90 (bulk enable or disable), and at 450
                ' gives YY 50. The 24–80 band touches neither, so entries keep the Enabled state
                ' they had after the previous opening.
                If YY >= 0 And YY <= 23 Then
                    Try
                        If Not IsNothing(e) Then
                            If UsersList.View = View.Details Then
                                Dim tX As Integer = Cursor.Position.X
                                Dim tY As Integer = Cursor.Position.Y

                                ' The click position is stored in screen coordinates before the
                                ' column index is computed and the selector is shown.
                                MouseClickX = tX
                                MouseClickY = tY

                                ' The result is shifted down by one and clamped, so a returned 0
                                ' or a negative value both select column 0.
                                CurColumnIndex = GetColomnIndexFromCord() - 1
                                If CurColumnIndex < 0 Then CurColumnIndex = 0

                                ShowColumnSelector()

                                ' Cancelling stops the context menu from appearing alongside the
                                ' column selector.
                                e.Cancel = True
                                Return
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    ' Far enough below the header, every top-level entry follows the selection:
                    ' all are disabled with nothing selected and all are enabled otherwise. Adding
                    ' a client is then re-enabled, so it stays offered on empty space, subject to
                    ' the CreateClient check further down.
                    If YY > 80 Then
                        If UsersList.SelectedIndices.Count = 0 Then
                            For I = 0 To ContextMenuStrip1.Items.Count - 1
                                ContextMenuStrip1.Items.Item(I).Enabled = False
                            Next
                        Else
                            For I = 0 To ContextMenuStrip1.Items.Count - 1
                                ContextMenuStrip1.Items.Item(I).Enabled = True
                            Next
                        End If
                        AddClientMenu.Enabled = True
                    End If
                End If

                ' Exactly one row is selected, so entries can depend on that client's billing
                ' state.
                If UsersList.SelectedIndices.Count = 1 Then
                    Dim itm As ListViewItem = UsersList.Items(UsersList.SelectedIndices(0))
                    Dim usr As User

                    ' A Tag of -1 marks a row with no client of its own. The loop walks upward to
                    ' the nearest earlier row whose Tag is not -1, and its first pass reloads the
                    ' same row. If row 0 is also -1, the loop stops with Tag -1 and usr remains
                    ' Nothing. A Tag below -1 skips the loop entirely.
                    If itm.Tag < 0 Then
                        Dim index As Integer = itm.Index
                        While itm.Tag = -1 And index > -1
                            itm = UsersList.Items(index)
                            index -= 1
                        End While
                        itm.Tag = itm.Tag
                    End If

                    ' Collects the GUIDs of blocking tariffs returned for each
                    ' connection-parameter index, skipping indices for which FindBlockTarif gives
                    ' Nothing. The list serves only the membership test for the
                    ' return-from-blocking-tariff entry.
                    Dim UsersLActiveBlockGUIDS As List(Of Long) = New List(Of Long)
                    For I = MyParams.ConnectParams.Count - 1 To 0 Step -1
                        Dim Tarif As Settings.TarifInfo = FindBlockTarif(I)
                        If Not IsNothing(Tarif) Then
                            UsersLActiveBlockGUIDS.Add(Tarif.GUID)
                        End If
                    Next

                    usr = Nothing
                    ' The bounds check keeps usr Nothing for a negative Tag or an index past the
                    ' end of UsersArray.
                    If itm.Tag > -1 And itm.Tag < UsersArray.Count Then
                        usr = UsersArray(itm.Tag)
                    End If

                    ' V is read below as flags at positions 0 (turbo available), 2 (promised
                    ' payment available), 12 (reserving) and 15 (friendly access). It must
                    ' therefore hold at least 16 elements.
                    Dim V() As Object = GetTurboAndPromisePay(usr, True, False)

                    ' Empty strings become "0" so that the implicit Boolean conversions below
                    ' receive a numeric string, which converts to False. An empty string would
                    ' raise an InvalidCastException instead.
                    For I = V.Length - 1 To 0 Step -1
                        If V(I).ToString.Length = 0 Then V(I) = "0"
                    Next

                    ' Return-from-blocking-tariff is enabled only when the client's current tariff
                    ' GUID is among the collected blocking ones. The archive pair is
                    ' complementary, so exactly one of MoveToArciveMenu and ToolStripMenuItem38 is
                    ' enabled.
                    If Not IsNothing(usr) Then
                        ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Enabled = UsersLActiveBlockGUIDS.IndexOf(usr.Billing.Tarif.GUID) > -1
                        ToolStripMenuItem20.Enabled = IsTurbo(usr, 0)
                        ToolStripMenuItem75.Enabled = IsPromisedPay(usr, 0) And Not usr.Billing.IsFriendlyAccess
                        MoveToArciveMenu.Enabled = Not usr.Billing.Tarif.Archive
                        ToolStripMenuItem38.Enabled = usr.Billing.Tarif.Archive
                        ' Only a ReservingParentGUID above 9999 enables this entry; 0 or any value
                        ' up to 9999 leaves it disabled.
                        ToolStripMenuItem24.Enabled = usr.Billing.ReservingParentGUID > 9999
                        StartPromisedPaymentMenu.Enabled = Not IsPromisedPay(usr, 0) AndAlso V(2) And CheckPermission(CashierPermission.PromisePayment)
                        ' AndAlso means V(0) is consulted only when turbo is not already active
                        ' for the client.
                        StartTurboMenu.Enabled = Not IsTurbo(usr, 0) AndAlso V(0)
                        КонвертироватьМастераВКлиентаToolStripMenuItem.Enabled = (CheckPermission(CashierPermission.Administration) Or
                                                                                 CheckPermission(CashierPermission.EditClient)) And usr.Billing.IsMaster
                        СделатьКлиентаМастеромToolStripMenuItem.Enabled = (CheckPermission(CashierPermission.Administration) Or
                                                                                 CheckPermission(CashierPermission.EditClient)) And Not usr.Billing.IsMaster
                    End If

                    ' Errors here are swallowed, and any assignment not reached keeps its earlier
                    ' state.
                    Try
                        StartReservingMenu.Enabled = V(12)
                        ' Without PromisePayment both friendly-access entries are off. With it, 65
                        ' needs flag V(15) and no friendly access while 66 needs friendly access,
                        ' so the two are never enabled together.
                        If CheckPermission(CashierPermission.PromisePayment) Then
                            ToolStripMenuItem65.Enabled = V(15) And Not usr.Billing.IsFriendlyAccess
                            ToolStripMenuItem66.Enabled = usr.Billing.IsFriendlyAccess
                        Else
                            ToolStripMenuItem65.Enabled = False
                            ToolStripMenuItem66.Enabled = False
                        End If
                    Catch ex As Exception
                    End Try

                    ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Checked = usr.Billing.UserWithoutDelayedFee
                    ' These checkmarks mirror the selected client's billing switches.
                    ToolStripMenuItem71.Checked = usr.Billing.UserWithoutAutoWebEnter
                    ToolStripMenuItem63.Checked = usr.Billing.DenyWEBaccess
                    ToolStripMenuItem72.Checked = usr.Billing.OnlySMS
                    ToolStripMenuItem77.Checked = usr.Billing.NoTickets
                    ' ToolStripMenuItem86 is offered only to clients without dial-in
                    ' authorisation, and 87 only when the AI chat is not turned off for the
                    ' client.
                    ToolStripMenuItem86.Enabled = Not usr.Autorize.DialIn
                    ToolStripMenuItem87.Enabled = Not usr.Billing.UserWithoutAIchat
                Else
                    ' Zero or several rows are selected. Only the first selected row is looked up,
                    ' without the upward walk over -1 rows, and it is used just for checkmarks.
                    Dim usr As User = Nothing
                    If UsersList.SelectedIndices.Count > 0 Then
                        Dim itm As ListViewItem = UsersList.Items(UsersList.SelectedIndices(0))
                        If itm.Tag > -1 And itm.Tag < UsersArray.Count Then
                            usr = UsersArray(itm.Tag)
                        End If
                    End If

                    ' Service entries are enabled broadly here and rely on the permission pass
                    ' below to narrow them.
                    StartTurboMenu.Enabled = True
                    StartPromisedPaymentMenu.Enabled = True
                    ToolStripMenuItem75.Enabled = True
                    ToolStripMenuItem20.Enabled = True
                    MoveToArciveMenu.Enabled = True
                    ToolStripMenuItem38.Enabled = True
                    StartReservingMenu.Enabled = True
                    ToolStripMenuItem24.Enabled = True
                    StartPromisedPaymentMenu.Enabled = True
                    StartTurboMenu.Enabled = True
                    ToolStripMenuItem86.Enabled = UsersList.SelectedIndices.Count > 0

                    КонвертироватьМастераВКлиентаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or
                                                                             CheckPermission(CashierPermission.EditClient)
                    СделатьКлиентаМастеромToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or
                                                                             CheckPermission(CashierPermission.EditClient)

                    ' With nothing selected, the per-client entries are turned off, which also
                    ' makes them fail the "If Enabled" gates below.
                    If UsersList.SelectedIndices.Count = 0 Then
                        EditClientMenu.Enabled = False
                        AddCashMenu.Enabled = False
                        RemoveClientMenu.Enabled = False
                        PaymentsMenu.Enabled = False
                        Additionals0.Enabled = False
                        TicketsMenu.Enabled = False
                        SpeedGraph.Enabled = False
                        NetActivity.Enabled = False
                    End If

                    ' Checkmarks come from the first selected client. With no client found they
                    ' keep whatever state the previous opening left.
                    If Not IsNothing(usr) Then
                        ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Checked = usr.Billing.UserWithoutDelayedFee
                        ToolStripMenuItem71.Checked = usr.Billing.UserWithoutAutoWebEnter
                        ToolStripMenuItem63.Checked = usr.Billing.DenyWEBaccess
                        ToolStripMenuItem72.Checked = usr.Billing.OnlySMS
                        ToolStripMenuItem77.Checked = usr.Billing.NoTickets
                        ToolStripMenuItem86.Enabled = Not usr.Autorize.DialIn
                        ToolStripMenuItem87.Enabled = Not usr.Billing.UserWithoutAIchat
                    End If

                    ' Unlike the other checkmarks, ToolStripMenuItem63 is explicitly cleared when
                    ' there is no client, so it never shows a previous client's setting.
                    If Not IsNothing(usr) Then
                        ToolStripMenuItem63.Checked = usr.Billing.DenyWEBaccess
                    Else
                        ToolStripMenuItem63.Checked = False
                    End If
                End If

                ' Sent messages need at least one selected row.
                SendedMesagesMenu.Enabled = UsersList.SelectedIndices.Count > 0

                ' Permission pass. Entries guarded by "If X.Enabled" can only be narrowed, so an
                ' entry disabled by selection stays off whatever the permissions. Entries assigned
                ' directly, such as 212, 234 and 235, depend on permission alone and ignore the
                ' selection.
                If AddCashMenu.Enabled Then AddCashMenu.Enabled = CheckPermission(CashierPermission.ChangeBallance)
                ToolStripMenuItem26.Enabled = CheckPermission(CashierPermission.SetBalance)
                If PaymentsMenu.Enabled Then PaymentsMenu.Enabled = CheckPermission(CashierPermission.ShowMoneyStat)
                If NetActivity.Enabled Then NetActivity.Enabled = CheckPermission(CashierPermission.ShowLanStat)
                ' Opening the client card needs either EditClient or ViewClientInfo.
                If EditClientMenu.Enabled Then EditClientMenu.Enabled = CheckPermission(CashierPermission.EditClient) Or CheckPermission(CashierPermission.ViewClientInfo)
                If TicketsMenu.Enabled Then TicketsMenu.Enabled = CheckPermission(CashierPermission.ProcessTickets)
                If SendSMSmenu.Enabled Then SendSMSmenu.Enabled = CheckPermission(CashierPermission.SendSMSorEmail)
                If SendMailMenu.Enabled Then SendMailMenu.Enabled = CheckPermission(CashierPermission.SendSMSorEmail)
                If AddClientMenu.Enabled Then AddClientMenu.Enabled = CheckPermission(CashierPermission.CreateClient)
                If CopyClinetInfo.Enabled Then CopyClinetInfo.Enabled = CheckPermission(CashierPermission.EditClient) Or CheckPermission(CashierPermission.ViewClientInfo) Or CheckPermission(CashierPermission.ShowPersonalInfo)
                If RemoveClientMenu.Enabled Then RemoveClientMenu.Enabled = CheckPermission(CashierPermission.RemoveClients)
                If ToolStripMenuItem33.Enabled Then ToolStripMenuItem33.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem34.Enabled Then ToolStripMenuItem34.Enabled = CheckPermission(CashierPermission.EditClient)
                If SelectServices.Enabled Then SelectServices.Enabled = CheckPermission(CashierPermission.ProcessServices)
                If StartTurboMenu.Enabled Then StartTurboMenu.Enabled = CheckPermission(CashierPermission.ProcessServices)
                ' Promised payment is gated by PromisePayment rather than ProcessServices, unlike
                ' turbo and reserving on the surrounding lines.
                If StartPromisedPaymentMenu.Enabled Then StartPromisedPaymentMenu.Enabled = CheckPermission(CashierPermission.PromisePayment)
                If StartReservingMenu.Enabled Then StartReservingMenu.Enabled = CheckPermission(CashierPermission.ProcessServices)
                If MoveToArciveMenu.Enabled Then MoveToArciveMenu.Enabled = CheckPermission(CashierPermission.EditClient)
                If SendAgentMessageMenu.Enabled Then SendAgentMessageMenu.Enabled = CheckPermission(CashierPermission.SendSMSorEmail)
                If SelectNnetxTariffMenu.Enabled Then SelectNnetxTariffMenu.Enabled = CheckPermission(CashierPermission.ChangeBallance) Or
                                                                                  CheckPermission(CashierPermission.EditClient)

                If PersonalCreditMenu.Enabled Then PersonalCreditMenu.Enabled = CheckPermission(CashierPermission.PromisePayment)
                PersonalPaymentMenu.Enabled = CheckPermission(CashierPermission.PersonalPayments)
                PersonalGuarantedSpeedMenu.Enabled = CheckPermission(CashierPermission.PersonalPayments)
                If AutoPromisedPaymentMenu.Enabled Then AutoPromisedPaymentMenu.Enabled = CheckPermission(CashierPermission.ProcessServices)

                If ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Enabled Then ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditClient)
                If StatusesMenuItem.Enabled Then StatusesMenuItem.Enabled = CheckPermission(CashierPermission.EditClient)
                If ChangeCommentsMenu.Enabled Then ChangeCommentsMenu.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem20.Enabled Then ToolStripMenuItem20.Enabled = CheckPermission(CashierPermission.ProcessServices)
                If ChangeCommentsMenu.Enabled Then ChangeCommentsMenu.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem75.Enabled Then ToolStripMenuItem75.Enabled = CheckPermission(CashierPermission.PromisePayment)
                If ToolStripMenuItem24.Enabled Then ToolStripMenuItem24.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem38.Enabled Then ToolStripMenuItem38.Enabled = CheckPermission(CashierPermission.EditClient) Or CheckPermission(CashierPermission.ChangeBallance)
                If ToolStripMenuItem16.Enabled Then ToolStripMenuItem16.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem17.Enabled Then ToolStripMenuItem17.Enabled = CheckPermission(CashierPermission.EditClient)
                If ResetPrePayment.Enabled Then ResetPrePayment.Enabled = CheckPermission(CashierPermission.SetBalance) Or CheckPermission(CashierPermission.Administration)
                If ChangeInformationMenu.Enabled Then ChangeInformationMenu.Enabled = CheckPermission(CashierPermission.EditClient)
                If ДругоеToolStripMenuItem.Enabled Then ДругоеToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
                If ИзменитьДатуСозданияКлиентаToolStripMenuItem.Enabled Then ИзменитьДатуСозданияКлиентаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
                ' Merging clients needs both RemoveClients and EditClient. Splitting accounts on
                ' the next line needs both CreateClient and EditClient.
                If ОбъеденитьКлиентовToolStripMenuItem.Enabled Then ОбъеденитьКлиентовToolStripMenuItem.Enabled = CheckPermission(CashierPermission.RemoveClients) And CheckPermission(CashierPermission.EditClient)
                If РазъеденитьАккаунтыКлиентовToolStripMenuItem.Enabled Then РазъеденитьАккаунтыКлиентовToolStripMenuItem.Enabled = CheckPermission(CashierPermission.CreateClient) And CheckPermission(CashierPermission.EditClient)
                If ИнтерфейсБалансировкиToolStripMenuItem.Enabled Then ИнтерфейсБалансировкиToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem18.Enabled Then ToolStripMenuItem18.Enabled = CheckPermission(CashierPermission.EditClient) Or CheckPermission(CashierPermission.ChangeBallance)
                If ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled Then ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Enabled = CheckPermission(CashierPermission.ChangeBallance)
                If ИзменитьДатуПоследнейАктивностиToolStripMenuItem.Enabled Then ИзменитьДатуПоследнейАктивностиToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem30.Enabled Then ToolStripMenuItem30.Enabled = CheckPermission(CashierPermission.EditClient) Or CheckPermission(CashierPermission.ShowPersonalInfo) Or CheckPermission(CashierPermission.ViewClientInfo)
                If ToolStripMenuItem32.Enabled Then ToolStripMenuItem32.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
                If PlanedPayments.Enabled Then PlanedPayments.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
                If SendedMesagesMenu.Enabled Then SendedMesagesMenu.Enabled = CheckPermission(CashierPermission.SendSMSorEmail)
                If ToolStripMenuItem56.Enabled Then ToolStripMenuItem56.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem57.Enabled Then ToolStripMenuItem57.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                If ToolStripMenuItem53.Enabled Then ToolStripMenuItem53.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)

                If SetTriniTyID.Enabled Then SetTriniTyID.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                If SetSweetID.Enabled Then SetSweetID.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)

                If ОфертаToolStripMenuItem.Enabled Then ОфертаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EnableDisableClient)


                ' Removes every status item except the last two fixed ones; e.g. with 7 items it
                ' removes indices 4 down to 0. Working downward keeps the remaining indices valid
                ' while removing.
                For I = StatusesMenuItem.DropDownItems.Count - 3 To 0 Step -1
                    StatusesMenuItem.DropDownItems.Remove(StatusesMenuItem.DropDownItems(I))
                Next
                ' The print template submenu is shown only when UNLOCK_V180 is set.
                PrintTemplateMenu.Visible = UNLOCK_V180

                НастройкиToolStripMenuItem1.Enabled = CheckPermission(CashierPermission.Administration)
                ' Copies the result of the previous line, so the two settings entries always share
                ' one enabled state and this line must stay after it.
                ToolStripMenuItem11.Enabled = НастройкиToolStripMenuItem1.Enabled
            End If

' From here the submenus are rebuilt in both modes.
CheckAgain:
            Dim I2 As Integer = 0
            ' EditClient is read once and applied to each status item through Available, which
            ' hides the items rather than just greying them out.
            Dim access As Boolean = CheckPermission(CashierPermission.EditClient)
            For Each us As Settings.UsersStatusesInfo In MyParams.UsersStatuses
                ' Each status item shows the status name with a shared icon and routes clicks to
                ' SetStatus. The status object is kept in Tag and its GUID in the item name.
                Dim itm As ToolStripMenuItem = New ToolStripMenuItem(us.StatusName, Global.MellaRio.My.Resources.Resources.color_wheel_1494, New EventHandler(AddressOf SetStatus))
                itm.Available = access
                itm.Name = "Status_" & us.GUID
                itm.Tag = us
                itm.BackColor = Color.FromArgb(us.StatusColor)
                ' Inserting at the running position I2 keeps the MyParams.UsersStatuses order,
                ' placed above the two fixed trailing items.
                StatusesMenuItem.DropDownItems.Insert(I2, itm)
                I2 += 1
            Next

            ' Keeps the last four fixed template items; e.g. with 9 items it removes indices 4
            ' down to 0.
            For I As Integer = PrintTemplateMenu.DropDownItems.Count - 5 To 0 Step -1
                PrintTemplateMenu.DropDownItems.RemoveAt(I)
            Next
            For Each t As User.PersonalInfo2.UserFilesInfo In MyParams.Templates
                ' The caption is the template comment when it has non-blank text, and the file
                ' name otherwise.
                Dim Menu As New ToolStripMenuItem(If(t.Comment.Trim.Length > 0, t.Comment, t.FileName), t.Ico)
                Menu.Name = "Template_" & t.ID
                Menu.Tag = t
                AddHandler Menu.Click, AddressOf MenuColumnClick2
                ' Inserting each template at position 0 reverses the order: templates A, B, C are
                ' listed as C, B, A.
                PrintTemplateMenu.DropDownItems.Insert(0, Menu)
            Next

            ' The remaining entries in this block are set only in the full pass.
            If Not NoUpdMemnu Then
                ЛогиДействийToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
                ПерсональныйДеньОплатыToolStripMenuItem.Enabled = CheckPermission(CashierPermission.PersonalPayments)
                PrintTemplateMenu.Enabled = CheckPermission(CashierPermission.ViewClientInfo)
                ToolStripMenuItem57.Visible = MyParams.UseSmotreshka
                ToolStripMenuItem56.Visible = MyParams.UseOmegaTV
                ToolStripMenuItem53.Visible = MyParams.Use24hTV
                SetTriniTyID.Visible = MyParams.UseTrinityTV

                ' The TV parent entry is shown when any one of the four TV services is in use.
                TVToolStripMenuItem.Visible = MyParams.UseSmotreshka Or MyParams.UseOmegaTV Or MyParams.Use24hTV Or MyParams.UseTrinityTV

                ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                ToolStripMenuItem87.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                ToolStripMenuItem71.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                ToolStripMenuItem72.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                ToolStripMenuItem77.Enabled = CheckPermission(CashierPermission.Administration)

                ОтчётПоСреднейВыручкеToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditMoneyStat)
                ДниАктивностиКлиентаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.ShowPersonalInfo)
                ПомесячныйОтчётОФинансовыхПоступленияхToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.ShowPersonalInfo)
                ПомесячныйОтчётОбАктивностиToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.ShowPersonalInfo)
                ' This entry needs both a selected row and EditMoneyStat.
                ToolStripMenuItem79.Enabled = UsersList.SelectedIndices.Count > 0 And CheckPermission(CashierPermission.EditMoneyStat)

                КорпоративныеSIMMegaFonToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EnableDisableClient)

                ' The next line copies this result, so it has to follow this assignment.
                ToolStripMenuItem82.Enabled = CheckPermission(CashierPermission.Administration) Or CheckPermission(CashierPermission.EditClient)
                ИзменитьПредыдущийТарифToolStripMenuItem.Enabled = ToolStripMenuItem82.Enabled
            End If

            ' Each top-level menu item is passed to CheckMenu, and each separator is made
            ' available again.
            For Each M In ContextMenuStrip1.Items
                If TypeOf M Is ToolStripMenuItem Then
                    CheckMenu(M)
                ElseIf TypeOf M Is ToolStripSeparator Then
                    M.available = True
                End If
            Next

            ' Reduced mode: the separators are passed to CheckSeparators, and the entries below
            ' need EditClient and Administration together instead of either one.
            If NoUpdMemnu Then
                CheckSeparators(ContextMenuStrip1.Items)
                ИзменитьИдентификаторВUserSideToolStripMenuItem.Enabled = Not MyParams.NewUserSide

                ToolStripMenuItem68.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                ToolStripMenuItem53.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                SetTriniTyID.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                SetSweetID.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                ToolStripMenuItem57.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                ToolStripMenuItem56.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)

                ToolStripMenuItem80.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)


                ToolStripMenuItem58.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)

                ToolStripMenuItem62.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                ToolStripMenuItem64.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)

                ToolStripMenuItem82.Enabled = CheckPermission(CashierPermission.EditClient) And CheckPermission(CashierPermission.Administration)
                ОтчётОПодключенияхToolStripMenuItem.Enabled = CheckPermission(CashierPermission.ShowMoneyStat)

                ' Stock needs either ProcessStock or StockItems.
                StockMenu.Enabled = CheckPermission(CashierPermission.ProcessStock) Or CheckPermission(CashierPermission.StockItems)
            End If

            ' The fast-command rebuild has its own Try, so a failure is logged and the rest of the
            ' menu setup still runs.
            Try
                ' Keeps the last two fixed fast-command items and removes everything above them.
                For I As Integer = FastCommandMenu.DropDownItems.Count - 3 To 0 Step -1
                    FastCommandMenu.DropDownItems.RemoveAt(I)
                Next
                ' Shortcut icons are loaded before the loop reads Sh.Icon; a shortcut without an
                ' icon gets the emblem_link image.
                LoadShortcutIcons()
                For Each Sh As Settings.ShortcutInfo In MyParams.Shortcuts
                    ' Disabled shortcuts are left out. Each enabled one is inserted at position 0,
                    ' so the menu lists them in reverse of MyParams.Shortcuts.
                    If Sh.Enabled Then
                        Dim ItemS As New ToolStripMenuItem(Sh.Name, If(IsNothing(Sh.Icon), Global.MellaRio.My.Resources.Resources.emblem_link, Sh.Icon))
                        ItemS.Name = "Shortcut_" & Sh.GUID
                        ' The stored key value is cast to Keys and becomes the item's keyboard
                        ' shortcut.
                        ItemS.ShortcutKeys = CType(Sh.ShortcutKeys, Keys)
                        ItemS.Tag = Sh
                        AddHandler ItemS.Click, AddressOf MenuColumnClick3
                        FastCommandMenu.DropDownItems.Insert(0, ItemS)
                    End If
                Next
                ' Makes the first of the two fixed trailing items available; e.g. after three
                ' shortcuts are added to two fixed items, Count is 5 and index 3 is that first
                ' fixed item.
                FastCommandMenu.DropDownItems.Item(FastCommandMenu.DropDownItems.Count - 2).Available = True
            Catch ex As Exception
                ErrorToLog(ex, "", False, False)
            End Try

            ChatAImenu.Visible = My.Application.Info.Version.Build >= 18
            ChatAImenu.Enabled = CheckPermission(CashierPermission.ProcessTickets)


            ' Reduced mode ends here. Leaving the Try still reaches the line that resets
            ' NoUpdMemnu.
            If NoUpdMemnu Then Exit Try


            Dim tstring As String = ""


            MoneyMove.Visible = CInt(My.Application.Info.Version.ToString.Replace(".", "")) >= 2090

            НажмитеShiftПриВыбореЧтобыОткрытьПреToolStripMenuItem.Available = UsersList.SelectedIndices.Count < 2
            ' These two entries are offered only when fewer than two rows are selected.
            ToolStripMenuItem89.Available = UsersList.SelectedIndices.Count < 2

            ' If the menu is visible with rows selected but SpeedGraph is still disabled, the
            ' whole state computation runs once more from CheckAgain1. lCheck stops this after one
            ' repeat.
            If Not SpeedGraph.Enabled And ContextMenuStrip1.Visible Then
                If UsersList.SelectedIndices.Count > 0 And lCheck = 0 Then
                    lCheck += 1
                    GoTo CheckAgain1
                End If
            End If
            ОтчётПоСреднейВыручкеToolStripMenuItem.Available = False

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the menu opens with whatever state was
            ' reached.
            ErrorToLog(ex, "", False, False)
        End Try

        ' Clearing the flag limits reduced mode to the opening that requested it. The early Return
        ' paths occur only when the flag is already False.
        NoUpdMemnu = False
    End Sub


End Class
