Imports Ionic.Zip
Imports System.Threading

Namespace ZentaLia
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

    'Требуется для конструктора форм Windows Forms

    Friend FirstCardsShown As Boolean = False
    Friend CtrlDown As Boolean = False
    Friend NowBlockedWindow As Boolean = False

    Friend SelectAfeterShow As String = ""
    Friend SelectAfeterShow2 As String = ""

    Friend UsrsList As New List(Of User)

    ''' <summary>
    ''' These arrays have 10000 slots, indices 0 to 9999.
    ''' </summary>
    Friend GlobalServicesState(9999) As Boolean
    Friend GlobalServicesColor(9999) As Boolean
    Friend GlobalDrawedCheckBoxes(9999) As Boolean

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Dim LastRefCards As Date = Date.MinValue
    Private LansListA As New List(Of ListViewItem)

    Friend Sub New()
        ' Errors are ignored here, including those from ReadTranslation, which runs before
        ' InitializeComponent.
        On Error Resume Next
        Core.SLC.ReadTranslation(Me)
        InitializeComponent()
        ' components_ exposes the designer container at Friend scope.
        components_ = components
    End Sub

#Region "Context"

    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        On Error Resume Next
        If Core.GetYesOrNo = False Then
            Exit Sub
        End If
        With CardsList
            .BeginUpdate()
            ' Walks the selection from the highest index down, so removing a card never shifts the
            ' rows still to be read through the virtual list.
            For i As Int32 = .SelectedIndices.Count - 1 To 0 Step -1


                Dim Raz As Int32 = FindIndexCore.FindSMSCardIndex(.Items(.SelectedIndices(i)).Text, "")
                If Raz >= 0 Then
                    If Core.MyParams.SMSCards(Raz).Active = True Then
                        ' The active flag is handed to the card at index 0 before the active card
                        ' is removed.
                        Core.MyParams.SMSCards(0).Active = True
                    End If
                    Core.MyParams.SMSCards.RemoveAt(Raz)
                End If


            Next
            ' The virtual size must follow the collection, or the list would ask
            ' RetrieveVirtualItem for indices that no longer exist.
            .VirtualListSize = Core.MyParams.SMSCards.Count
            .EndUpdate()
        End With
    End Sub
    ''' <summary>
    ''' Opening disables items but re-enables only some of them. Re-enabling every item here keeps a
    ''' disabled state from carrying into the next opening.
    ''' </summary>
    Private Sub GroupsContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles TarifsContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To TarifsContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub GroupsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TarifsContext.Opening
        If TarifsList.SelectedIndices.Count = 0 Then
            ' Items 1 to 3 need a selection; item 0 stays available with none.
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = True
            Next
        End If
        ' Editing works on one tariff only, so it is disabled for a multiple selection.
        If TarifsList.SelectedIndices.Count > 1 Then
            Me.ИзменитьToolStripMenuItem.Enabled = False
        End If

    End Sub
    Private Sub CardsContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles CardsContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To CardsContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub CardsContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CardsContext.Opening
        On Error Resume Next
        If CardsList.SelectedIndices.Count = 0 Then
            ' In the cards menu every item after the first needs a selection.
            For i As Int32 = 1 To sender.items.count - 1
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To sender.items.count - 1
                sender.Items(i).Enabled = True
            Next
        End If
        If CardsList.SelectedIndices.Count > 1 Then
            Me.ToolStripMenuItem1.Enabled = False
        End If
        If CardsList.SelectedIndices.Count > 0 Then


            Dim Raz As Int32 = FindIndexCore.FindSMSCardIndex("", CardsList.Items(CardsList.SelectedIndices(0)).Tag)
            If Raz > -1 Then


                ' Balance, test and delivery status work only for smspilot_ru cards, so those
                ' items are disabled for other types.
                If Core.MyParams.SMSCards(Raz).CardType <> SMScard.smspilot_ru Then


                    Me.ОбновитьБалансToolStripMenuItem.Enabled = False
                    Me.ПротестироватьКарточкуToolStripMenuItem.Enabled = False
                    Me.СтатусОтправленыхSMSToolStripMenuItem.Enabled = False


                End If
            End If

        End If
    End Sub
    Private Sub ОбновитьБалансToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОбновитьБалансToolStripMenuItem.Click

        Me.RefreshCards()
    End Sub
    Private Sub ПротестироватьКарточкуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ПротестироватьКарточкуToolStripMenuItem.Click
        Dim WorkThread As Thread
        If CardsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim SMS As New SMS
        ' APIKey receives the card of the selected row.
        SMS.APIKey = MyParams.SMSCards(CardsList.Items(CardsList.SelectedIndices(0)).Index)
        WorkThread = New Thread(AddressOf SMS.TestSMS)
        ' The apartment state must be set before Start; it cannot be changed once the thread runs.
        WorkThread.SetApartmentState(ApartmentState.STA)
        WorkThread.Start()

    End Sub

    Private Sub СтатусОтправленыхSMSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СтатусОтправленыхSMSToolStripMenuItem.Click
        Dim WorkThread As Thread
        Dim SMS As New SMS
        ' Same hand-off as the test handler: the worker gets the selected card in APIKey.
        SMS.APIKey = MyParams.SMSCards(CardsList.Items(CardsList.SelectedIndices(0)).Index)
        WorkThread = New Thread(AddressOf SMS.GetSMSInfo)
        WorkThread.SetApartmentState(ApartmentState.STA)
        WorkThread.Start()


    End Sub

    Private Sub ОтправитьSMSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОтправитьSMSToolStripMenuItem.Click
        On Error Resume Next
        ' This card is found by Tag. The delete handler looks cards up by Text instead.
        Dim IDX As Int32 = FindIndexCore.FindSMSCardIndex("", CardsList.Items(CardsList.SelectedIndices(0)).Tag)
        Dim Fe As New AddSMS
        Fe.IWillSend = True
        Fe.SendWithCard = IDX
        Fe.Text = Strings(979)
        Dim NewD As Date = Now
        ' Steps forward an hour at a time, at most 24 times, to the first allowed time. If no hour
        ' passes, NewD ends 24 hours ahead.
        For i As Int32 = 0 To 23
            If IsSMStime(NewD) = False Then
                NewD = NewD.AddHours(1)
            Else
                Exit For
            End If
        Next
        ' Only when now is outside the allowed hours are the minutes dropped. For example, 22:37
        ' moved to 09:37 next day becomes 09:00. An allowed current time is kept as is.
        If IsSMStime(Now) = False Then NewD = NewD.AddMinutes(-NewD.Minute)
        Fe.SetTime(NewD)
        Fe.Tag = IDX
        Fe.Show()
        Fe.ClientsBOX.Focus()
    End Sub


#End Region
#Region "Lans"

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        AddLan()
    End Sub
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        RemoveLans()
    End Sub

    Private Sub LansContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles LansContext.Closing
        On Error Resume Next
        For i As Int32 = 0 To LansContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub LansContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LansContext.Opening
        If LansList.SelectedIndices.Count = 0 Then
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Int32 = 1 To 3
                sender.Items(i).Enabled = True
            Next
        End If
        If LansList.SelectedIndices.Count > 1 Then
            Me.ToolStripMenuItem8.Enabled = False
        End If
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        EditLan(Nothing)
    End Sub

    Private Sub LansList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LansList.ColumnClick
        NeedDoubleBuffer = True
    End Sub


    Private Sub LansList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LansList.DoubleClick
        ToolStripMenuItem8_Click(ToolStripMenuItem8, Nothing)
    End Sub

    Private Sub LansList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LansList.DragDrop
        On Error Resume Next
        Dim Items() As String = e.Data.GetData("System.String")
        Dim R As New Rectangle
        ' Cursor screen position minus the list's window rectangle gives a point relative to the
        ' list for GetItemAt.
        GetWindowRect(Me.LansList.Handle, R)
        Dim pos_x As Single = Cursor.Position.X - R.X
        Dim pos_y As Single = Cursor.Position.Y - R.Y
        Dim SelectedItem As ListViewItem = Me.LansList.GetItemAt(pos_x, pos_y)

        If Not IsNothing(SelectedItem) Then
            ' The move is measured from the first selected row. Rows 2 to 5 give Distance 3, and a
            ' negative value moves up.
            Dim Current As Int32 = Me.LansList.SelectedIndices(0)
            Dim Distance As Int32 = 0

            Distance = SelectedItem.Index - Current

            MoveLanList(Distance)
        End If

    End Sub

    Private Sub LansList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LansList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            ' Only string-array payloads, as built in ItemDrag, are accepted. Copy is the effect
            ' both sides agree on, although the drop reorders.
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub LansList_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles LansList.ItemDrag
        On Error Resume Next
        Dim indx As Int32
        Dim I As String = ""
        ' The payload carries the Tag of each selected row. With nothing selected the array is
        ' empty.
        Dim Items(LansList.SelectedIndices.Count - 1) As String
        Dim i1 As Int32 = 0

        Dim A() As Int32 = New Int32(LansList.SelectedIndices.Count - 1) {}
        LansList.SelectedIndices.CopyTo(A, 0)
        For Each indx In A
            Items(i1) = LansList.Items(indx).Tag
            i1 += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", Items), DragDropEffects.Copy)
    End Sub

    Private Sub LansList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LansList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripMenuItem8_Click(ToolStripMenuItem8, Nothing)
        End If
        If e.KeyCode = Keys.Insert Then
            ToolStripMenuItem6_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Delete Then
            ToolStripMenuItem7_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Space Then
            ToolStripMenuItem8_Click(Me, Nothing)
        End If
        ' CtrlDown is set here and cleared in KeyUp; Ctrl+A detection relies on this shared flag.
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True
        End If
        ' Arrow keys switch tabs: this tab sits between tab 2 and tab 4.
        If e.KeyCode = Keys.Right Then

            Me.TabControl1.SelectTab(4)

        End If
        If e.KeyCode = Keys.Left Then
            Me.TabControl1.SelectTab(2)
        End If
    End Sub

#End Region
#Region "Tarifs"

    Private Sub TarifsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles TarifsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub

    Private Sub GroupsList_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifsList.DoubleClick
        ИзменитьToolStripMenuItem_Click(ИзменитьToolStripMenuItem, Nothing)
    End Sub

    Private Sub TarifsList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TarifsList.DragDrop
        On Error Resume Next
        Dim Items() As String = e.Data.GetData("System.String")
        Dim R As New Rectangle
        GetWindowRect(Me.TarifsList.Handle, R)
        Dim pos_x As Single = Cursor.Position.X - R.X
        Dim pos_y As Single = Cursor.Position.Y - R.Y
        Dim SelectedItem As ListViewItem = Me.TarifsList.GetItemAt(pos_x, pos_y)

        If Not IsNothing(SelectedItem) Then
            Dim Current As Int32 = Me.TarifsList.SelectedIndices(0)
            Dim Distance As Int32 = 0

            Distance = SelectedItem.Index - Current

            MoveTarif(Distance)
        End If

    End Sub

    Private Sub TarifsList_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TarifsList.DragEnter
        If e.Data.GetDataPresent("System.String") Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub TarifsList_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TarifsList.ItemDrag
        On Error Resume Next
        Dim indx As Int32
        Dim I As String = ""
        Dim Items(TarifsList.SelectedIndices.Count - 1) As String
        Dim i1 As Int32 = 0

        Dim A() As Int32 = New Int32(TarifsList.SelectedIndices.Count - 1) {}
        TarifsList.SelectedIndices.CopyTo(A, 0)
        For Each indx In A
            Items(i1) = TarifsList.Items(indx).Tag
            i1 += 1
        Next
        sender.DoDragDrop(New DataObject("System.String", Items), DragDropEffects.Copy)
    End Sub

    Private Sub GroupsList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TarifsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ИзменитьToolStripMenuItem_Click(ИзменитьToolStripMenuItem, Nothing)
        End If
        If e.KeyCode = Keys.Insert Then
            ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Delete Then
            УдалитьКарточкуToolStripMenuItem_Click(Me, Nothing)
        End If
        If e.KeyCode = Keys.Space Then
            EditTarif()
        End If

        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = True

        End If
        ' The tariffs tab sits between tab 0 and tab 2.
        If e.KeyCode = Keys.Left Then

            Me.TabControl1.SelectTab(0)

        End If
        If e.KeyCode = Keys.Right Then
            Me.TabControl1.SelectTab(2)
        End If

    End Sub
#End Region
#Region "Cards"

    Private Sub CardsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles CardsList.ColumnClick
        NeedDoubleBuffer = True
    End Sub

    Private Sub CardsList_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles CardsList.DoubleClick
        ToolStripMenuItem1_Click(sender, Nothing)
    End Sub

    Private Sub TarifsList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TarifsList.KeyUp
        ' Ctrl+A is detected on key release, using CtrlDown from KeyDown rather than the event's
        ' modifiers.
        If e.KeyCode = Keys.A And CtrlDown = True Then

            With Me.TarifsList

                .BeginUpdate()
                Dim lvi As New LVITEM()
                ' Mask and state are both 2, so only that state bit changes. Item index -1 applies
                ' it to every row in one message instead of one call per virtual item.
                lvi.stateMask = 2
                lvi.state = 2
                SendMessageLVI(.Handle.ToInt32(), 4139, CInt(-1), lvi)
                .EndUpdate()
            End With
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub


    ''' <summary>
    ''' In virtual mode a row is rebuilt from Tarifs(e.ItemIndex) each time it is shown, so e.Item
    ''' must be set on every call.
    ''' </summary>
    Private Sub GroupsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles TarifsList.RetrieveVirtualItem
        On Error Resume Next
        Dim Tarif As Settings.TarifInfo = Core.MyParams.Tarifs(e.ItemIndex)
        Dim LISTITEM As New ListViewItem(Tarif.Name)
        LISTITEM.ImageIndex = 0
        LISTITEM.Name = Tarif.Name


        Dim SB As New Text.StringBuilder
        For Each GUID As Long In Tarif.TarifsToChange

            SB.Append(GUID & "/|\")
        Next
        Dim LVI As New ListViewItem.ListViewSubItem(LISTITEM, Tarif.TrafficCost)
        LISTITEM.SubItems.Add(LVI)
        LVI = New ListViewItem.ListViewSubItem(LISTITEM, Tarif.DayCost)
        ' The day-cost cell's Tag holds the absolute DayOrMonthCost.
        LVI.Tag = Math.Abs(Tarif.DayOrMonthCost)

        LISTITEM.SubItems.Add(LVI)
        Dim S As String = ""

        If Tarif.LimitsOnOFF Then
            Dim TopRX As Int64
            Dim TopTX As Int64
            ' With time billing the limits for the current hour are shown, so a row may differ
            ' when redrawn in another hour.
            If Tarif.UseTimeBilling Then
                Dim NH As Int32 = Now.Hour
                TopRX = Tarif.TimeBilling.TopRx24h(NH)
                TopTX = Tarif.TimeBilling.TopTx24h(NH)
                ' A zero hourly limit falls back to the base limit. For example, TopRx24h(14) = 0
                ' with TopRx = 512 shows 512.
                If TopRX = 0 Then TopRX = Tarif.TopRx
                If TopTX = 0 Then TopTX = Tarif.TopTx

            Else
                TopRX = Tarif.TopRx
                TopTX = Tarif.TopTx
            End If


            ' A zero limit is shown as "-".
            S = (If(TopRX = 0, "-", TopRX) & " / " & If(TopTX = 0, "-", TopTX))
        Else
            S = "- / -"
        End If
        LVI = New ListViewItem.ListViewSubItem(LISTITEM, S)
        ' The limits cell's Tag carries the tariff GUID.
        LVI.Tag = Tarif.GUID
        LISTITEM.SubItems.Add(LVI)

        LVI = New ListViewItem.ListViewSubItem(LISTITEM, Tarif.UsersFromTarif.Count)


        LISTITEM.SubItems.Add(LVI)

        ' Archived tariffs are grey and bold with image 1, and every column after the name is
        ' blanked.
        If Tarif.Archive Then
            LISTITEM.BackColor = Color.LightGray
            LISTITEM.Font = New Font(LISTITEM.Font, FontStyle.Bold)
            LISTITEM.ImageIndex = 1
            For i As Int32 = 1 To LISTITEM.SubItems.Count - 1

                LISTITEM.SubItems(i).Text = ""
            Next

        Else
            ' Tariffs with a negative FindLinkedTikIndex are tinted pink.
            If Tarif.FindLinkedTikIndex < 0 Then
                LISTITEM.BackColor = Color.FromArgb(255, 222, 222)

            End If
        End If
        ' Only when exactly one user is listed is that user's tariff row shown in bold.
        If UsrsList.Count = 1 Then
            If Tarif.GUID = UsrsList(0).Billing.Tarif.GUID Then LISTITEM.Font = New Font(LISTITEM.Font, FontStyle.Bold)

        End If

        e.Item = LISTITEM
    End Sub

    ''' <summary>
    ''' The three toolbar buttons follow whether any tariff is selected.
    ''' </summary>
    Private Sub GroupsList_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TarifsList.SelectedIndexChanged
        On Error Resume Next
        If TarifsList.SelectedIndices.Count > 0 Then
            Me.ToolStripButton3.Enabled = True
            Me.ToolStripButton2.Enabled = True
            Me.ToolStripButton22.Enabled = True

        Else
            Me.ToolStripButton3.Enabled = False
            Me.ToolStripButton2.Enabled = False
            Me.ToolStripButton22.Enabled = False
        End If
    End Sub


#End Region

#Region "Deny List"

    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        On Error Resume Next
        Dim DenF As New DenyFRM
        ' The dialog is opened with Tag 0 and the first protocol preselected.
        DenF.Tag = 0
        DenF.ProtoBox.SelectedIndex = 0
        FillDeny(DenF)
        ' NowBlockedWindow is held for the whole modal dialog and cleared whatever the result.
        NowBlockedWindow = True
        ' 1 is DialogResult.OK; any other close adds nothing.
        If DenF.ShowDialog = 1 Then
            Dim NDENY As Settings.DenyListInfo = CreateDeny(DenF)
            Core.MyParams.DenyList.Add(NDENY)
            DenyList.VirtualListSize = Core.MyParams.DenyList.Count
            ' NeedToResend_Denys is set only when SVCc exists.
            If IsNothing(ServiceBG_Core.SVCc) = False Then
                NeedToResend_Denys = True

            End If

        End If
        NowBlockedWindow = False
        DenF.Dispose()
        DenF = Nothing
    End Sub

    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        RemoveDenyList()
    End Sub

#End Region

    Private Sub LansList_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LansList.KeyUp
        ' Same select-all as the tariffs list.
        If e.KeyCode = Keys.A And CtrlDown = True Then
            With Me.LansList
                .BeginUpdate()
                Dim lvi As New LVITEM()
                lvi.stateMask = 2
                lvi.state = 2
                SendMessageLVI(.Handle.ToInt32(), 4139, CInt(-1), lvi)
                .EndUpdate()
            End With
        End If
        If e.KeyCode = Keys.ControlKey Then
            CtrlDown = False
        End If
    End Sub
    ''' <summary>
    ''' SVC_TMP has 1000 slots, indices 0 to 999.
    ''' </summary>
    Friend SVC_TMP(999) As Boolean

End Class
End Namespace
