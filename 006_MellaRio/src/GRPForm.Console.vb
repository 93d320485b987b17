' The remote console's own part of the lists window: its jobs go to the server as commands (the
' server sends the changed list back), and the items its window has that the server's does not
' (search boxes, triggers, the services' extra menu).
Partial Friend Class GRPForm
    Inherits System.Windows.Forms.Form

#Region "Lists, search and order"

    ''' <summary>
    ''' The search text of a box: empty while it shows the grey hint.
    ''' </summary>
    Private Function SearchText(Box As ToolStripTextBox) As String
        Return If(Box.Text = Strings(127), "", Box.Text.Trim.ToUpper)
    End Function

    ''' <summary>
    ''' The rows of a list whose names hold the search text, in their order or by name when the
    ''' sort button is down.
    ''' </summary>
    Private Function Layout(Names As List(Of String), Box As ToolStripTextBox, Sorted As Boolean) As Integer()
        Dim Q As String = SearchText(Box)
        Dim L As New List(Of Integer)
        For i As Integer = 0 To Names.Count - 1
            If Q.Length = 0 OrElse Names(i).ToUpper.Contains(Q) Then L.Add(i)
        Next
        If Sorted Then L.Sort(Function(a, b) String.Compare(Names(a), Names(b), StringComparison.CurrentCultureIgnoreCase))
        Return L.ToArray
    End Function

    ''' <summary>
    ''' Lays out the groups, tariffs and services lists through their search boxes and sort
    ''' buttons, and sizes every list of the window by its list of the settings.
    ''' </summary>
    Friend Sub FillLists()
        Try
            GroupsLayoutList = Layout(MyParams.Groups.ConvertAll(Function(G) G.Name), SearchBOX1, ToolStripButton44.Checked)
            GroupsList.VirtualListSize = GroupsLayoutList.Length
            TarifsLayoutList = Layout(MyParams.Tarifs.ConvertAll(Function(T) T.Name), SearchBOX2, ToolStripButton45.Checked)
            TarifsList.VirtualListSize = TarifsLayoutList.Length
            If Not IsNothing(MyServices) Then
                ServicesLayoutList = Layout(MyServices.ConvertAll(Function(S) CStr(S.Name)), SearchBOX3, ToolStripButton46.Checked)
                ServicesList.VirtualListSize = ServicesLayoutList.Length
            End If
            LansList.VirtualListSize = MyParams.LansList.Count
            DenyList.VirtualListSize = MyParams.DenyList.Count
            CardsList.VirtualListSize = MyParams.SMSCards.Count
            ScriptsList.VirtualListSize = MyParams.ScriptsList.Count
            TriggersList.VirtualListSize = MyParams.Triggers.Count
            For Each L As ListView In {GroupsList, TarifsList, ServicesList, LansList, DenyList, CardsList, ScriptsList, TriggersList}
                L.Invalidate()
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub GroupsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles GroupsList.RetrieveVirtualItem
        e.Item = GetGroupLVI(GroupsLayoutList(e.ItemIndex))
    End Sub

    Private Sub TarifsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles TarifsList.RetrieveVirtualItem
        Try
            e.Item = GetTarifLVI(MyParams.Tarifs(TarifsLayoutList(e.ItemIndex)))
        Catch ex As Exception
            e.Item = RetGoodItem(TarifsList)
        End Try
    End Sub

    ''' <summary>
    ''' The tariff of a row of the tariffs list.
    ''' </summary>
    Private Function TarifAt(Row As Integer) As Settings.TarifInfo
        Return MyParams.Tarifs(TarifsLayoutList(Row))
    End Function

    Private Function BoxOf(sender As Object) As ToolStripTextBox
        Return If(sender Is SearchBOX1, SearchBOX1, If(sender Is SearchBOX2, SearchBOX2, SearchBOX3))
    End Function

    Private Function ClearOf(Box As ToolStripTextBox) As PictureBox
        Return If(Box Is SearchBOX1, ClearFilter1, If(Box Is SearchBOX2, ClearFilter2, ClearFilter3))
    End Function

    Private Function ListOf(Box As ToolStripTextBox) As ListView
        Return If(Box Is SearchBOX1, GroupsList, If(Box Is SearchBOX2, TarifsList, ServicesList))
    End Function

    Private Sub SearchBOX_Click(sender As Object, e As EventArgs) Handles SearchBOX1.Click, SearchBOX2.Click, SearchBOX3.Click
        BoxOf(sender).SelectAll()
    End Sub

    ''' <summary>
    ''' The grey hint goes when the box gets the focus and comes back when it leaves it empty.
    ''' </summary>
    Private Sub SearchBOX_GotFocus(sender As Object, e As EventArgs) Handles SearchBOX1.GotFocus, SearchBOX2.GotFocus, SearchBOX3.GotFocus
        Dim Box = BoxOf(sender)
        If Box.Text = Strings(127) Then
            Box.Text = ""
            Box.ForeColor = Color.Black
        End If
    End Sub

    Private Sub SearchBOX_LostFocus(sender As Object, e As EventArgs) Handles SearchBOX1.LostFocus, SearchBOX2.LostFocus, SearchBOX3.LostFocus
        Dim Box = BoxOf(sender)
        If Box.Text.Length = 0 Then
            Box.Text = Strings(127)
            Box.ForeColor = Color.FromKnownColor(KnownColor.ControlDarkDark)
        End If
    End Sub

    ''' <summary>
    ''' Enter applies the search, Down goes to the list's first row, Escape clears the box.
    ''' </summary>
    Private Sub SearchBOX_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchBOX1.KeyDown, SearchBOX2.KeyDown, SearchBOX3.KeyDown
        Dim Box = BoxOf(sender)
        Box.ForeColor = Color.Black
        Select Case e.KeyCode
            Case Keys.Enter
                FillLists()
            Case Keys.Down
                Dim L = ListOf(Box)
                If L.VirtualListSize > 0 Then
                    L.Focus()
                    L.Items(0).Selected = True
                    L.Items(0).Focused = True
                End If
            Case Keys.Escape
                Box.Text = ""
        End Select
    End Sub

    Private Sub SearchBOX_MouseMove(sender As Object, e As MouseEventArgs) Handles SearchBOX1.MouseMove, SearchBOX2.MouseMove, SearchBOX3.MouseMove
        Dim Box = BoxOf(sender)
        ClearOf(Box).Visible = SearchText(Box).Length > 0
    End Sub

    Private Sub SearchBOX_TextChanged(sender As Object, e As EventArgs) Handles SearchBOX1.TextChanged, SearchBOX2.TextChanged, SearchBOX3.TextChanged
        FillLists()
    End Sub

    Private Sub ClearFilter_Click(sender As Object, e As EventArgs) Handles ClearFilter1.Click, ClearFilter2.Click, ClearFilter3.Click
        Dim Box = If(sender Is ClearFilter1, SearchBOX1, If(sender Is ClearFilter2, SearchBOX2, SearchBOX3))
        Box.Text = ""
        CType(sender, PictureBox).Visible = False
        FillLists()
    End Sub

    Private Sub TarifsList_MouseMove(sender As Object, e As MouseEventArgs) Handles TarifsList.MouseMove
        ClearFilter2.Visible = False
    End Sub

    ''' <summary>
    ''' The services' search strip shows its clear button while the mouse is on it and there is a
    ''' search.
    ''' </summary>
    Private Sub ToolStrip10_MouseMove(sender As Object, e As MouseEventArgs) Handles ToolStrip10.MouseMove
        ClearFilter3.Visible = SearchText(SearchBOX3).Length > 0
    End Sub

    ''' <summary>
    ''' The sort buttons of the groups, tariffs and services lists: down, the list goes by name.
    ''' </summary>
    Private Sub SortButton_Click(sender As Object, e As EventArgs) Handles ToolStripButton44.Click, ToolStripButton45.Click, ToolStripButton46.Click
        CType(sender, ToolStripButton).Checked = Not CType(sender, ToolStripButton).Checked
    End Sub

    Private Sub SortButton_CheckedChanged(sender As Object, e As EventArgs) Handles ToolStripButton44.CheckedChanged, ToolStripButton45.CheckedChanged, ToolStripButton46.CheckedChanged
        FillLists()
    End Sub

    ''' <summary>
    ''' The LANs' traffic order (day, month, all, outgoing), checked as chosen.
    ''' </summary>
    Private LanTrafficOrder As Integer = 0
    Private LanTrafficOut As Boolean = False

    Private Sub SortTrafMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SortTrafMenu.Opening
        ЗаДеньToolStripMenuItem1.Checked = LanTrafficOrder = 0
        ЗаМесяцToolStripMenuItem1.Checked = LanTrafficOrder = 1
        ВесьToolStripMenuItem1.Checked = LanTrafficOrder = 2
        ИсходящийToolStripMenuItem.Checked = LanTrafficOut
    End Sub

    Private Sub LanTrafficOrder_Click(sender As Object, e As EventArgs) Handles ЗаДеньToolStripMenuItem1.Click, ЗаМесяцToolStripMenuItem1.Click, ВесьToolStripMenuItem1.Click, ИсходящийToolStripMenuItem.Click
        If sender Is ИсходящийToolStripMenuItem Then
            LanTrafficOut = Not LanTrafficOut
        Else
            LanTrafficOrder = If(sender Is ЗаДеньToolStripMenuItem1, 0, If(sender Is ЗаМесяцToolStripMenuItem1, 1, 2))
        End If
        SyncLock MyParams.LansList
            MyParams.LansList.Sort(Function(a, b) LanTraffic(b).CompareTo(LanTraffic(a)))
        End SyncLock
        LansList.Invalidate()
    End Sub

    Private Function LanTraffic(L As Settings.LanListInfo) As ULong
        Select Case LanTrafficOrder
            Case 0 : Return If(LanTrafficOut, L.CurDayTrafficOut, L.CurDayTraffic)
            Case 1 : Return If(LanTrafficOut, L.CurMonthTrafficOut, L.CurMonthTraffic)
            Case Else : Return If(LanTrafficOut, L.TrafficOut, L.Traffic)
        End Select
    End Function

    Private Sub InfoLabel2_Click(sender As Object, e As EventArgs) Handles InfoLabel2.Click
        InfoPanel.Visible = False
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Sends the command with these GUIDs after the user agrees.
    ''' </summary>
    Private Sub SendForSelected(Verb As String, GUIDs As IEnumerable(Of Long), Optional Ask As Boolean = True)
        Dim L As New List(Of String)
        For Each G As Long In GUIDs
            L.Add(CStr(G))
        Next
        If L.Count = 0 Then Exit Sub
        If Ask AndAlso Not GetYesOrNo() Then Exit Sub
        SVC_Connector.CMD_Stack.Add(Verb & Chr(1) & Join(L.ToArray, Chr(1)))
    End Sub

    Private Iterator Function Selected(Of T)(L As ListView, Item As Func(Of Integer, T)) As IEnumerable(Of T)
        For Each i As Integer In L.SelectedIndices
            Yield Item(i)
        Next
    End Function

    Private Sub AddTarif()
        Using F As New ADD_Tarif
            F.PrepareNew()
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Opens the tariff of the first selected row in the tariff window.
    ''' </summary>
    Private Sub EditTarif()
        If TarifsList.SelectedIndices.Count = 0 Then Exit Sub
        Using F As New ADD_Tarif
            F.FillFromTariff(TarifAt(TarifsList.SelectedIndices(0)))
            F.ShowDialog()
        End Using
    End Sub

    Private Sub RemoveTarif()
        If Not CheckPermission(CashierPermission.ProcessTarifs) Then Exit Sub
        SendForSelected("REMOVE_TARIF", Selected(TarifsList, Function(i) TarifAt(i).GUID))
    End Sub

    ''' <summary>
    ''' A LAN list's name and addresses (one a line), as the server takes it (ADD_LANS_LIST).
    ''' </summary>
    Private Sub AskLan(L As Settings.LanListInfo)
        Dim Name As String = If(IsNothing(L), "", L.Name)
        Dim Text As String = If(IsNothing(L), "", L.LanText.Replace("||", vbCrLf))
        If Not AskNameAndText(If(IsNothing(L), Strings(88), Strings(89) & " - " & Name), Name, Text) Then Exit Sub
        Dim N As New Settings.LanListInfo(Name, Text.Replace(vbCrLf, "||"), False, 0, 0, 0, 0, If(IsNothing(L), 0, L.GUID), If(IsNothing(L), New List(Of Long), L.LinkedToTik), 0, 0, 0, 0, 0, 0)
        If Not IsNothing(L) Then
            N.UseTrafCost = L.UseTrafCost
            N.TrafCostCorrectionRx = L.TrafCostCorrectionRx
            N.TrafCostCorrectionTx = L.TrafCostCorrectionTx
            N.RxTrafCorrection = L.RxTrafCorrection
            N.TxTrafCorrection = L.TxTrafCorrection
        End If
        SVC_Connector.CMD_Stack.Add("ADD_LANS_LIST" & Chr(1) & SLC3.GetLanListXMLstring(N))
    End Sub

    Private Sub AddLan()
        AskLan(Nothing)
    End Sub

    Private Sub EditLan(Optional ByVal CurLan As ListViewItem = Nothing)
        Dim Row As Integer = If(LansList.SelectedIndices.Count > 0, LansList.SelectedIndices(0), If(IsNothing(CurLan), -1, CurLan.Index))
        If Row > -1 Then AskLan(MyParams.LansList(Row))
    End Sub

    Private Sub RemoveLans()
        SendForSelected("REMOVE_LANS_LIST", Selected(LansList, Function(i) MyParams.LansList(i).GUID))
    End Sub

    ''' <summary>
    ''' The interval the server reads the LAN lists from the routers again.
    ''' </summary>
    Private Sub ToolStripButton31_Click(sender As Object, e As EventArgs) Handles ToolStripButton31.Click
        Dim R As String = InputBox(Strings(127), "", CStr(MyParams.RefreshLanListsInterval))
        If IsNumeric(R) Then SVC_Connector.CMD_Stack.Add("SET_LAN_LIST_REF_INTERVAL" & Chr(1) & CInt(R))
    End Sub

    Private Sub SwitchDeny(Index As Integer)
        Dim D As Settings.DenyListInfo = MyParams.DenyList(Index)
        D.Enabled = Not D.Enabled
        SVC_Connector.CMD_Stack.Add("ADD_DENY" & Chr(1) & SLC3.GetDenyXMLstring(D))
        DenyList.Refresh()
    End Sub

    ''' <summary>
    ''' A new firewall rule from the rule window goes to the server (ADD_DENY).
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem9.Click
        Dim D As Settings.DenyListInfo = AskDeny(Nothing)
        If Not IsNothing(D) Then SVC_Connector.CMD_Stack.Add("ADD_DENY" & Chr(1) & SLC3.GetDenyXMLstring(D))
    End Sub

    Private Sub ToolStripMenuItem10_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem10.Click
        SendForSelected("REMOVE_DENY", Selected(DenyList, Function(i) MyParams.DenyList(i).GUID))
    End Sub

    Private Sub ToolStripMenuItem11_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem11.Click
        If DenyList.SelectedIndices.Count = 0 Then Exit Sub
        Dim D As Settings.DenyListInfo = AskDeny(MyParams.DenyList(DenyList.SelectedIndices(0)))
        If Not IsNothing(D) Then SVC_Connector.CMD_Stack.Add("ADD_DENY" & Chr(1) & SLC3.GetDenyXMLstring(D))
    End Sub

    ''' <summary>
    ''' The SMS cards: the server sends its list (SMS_CARDS_LIST) when asked.
    ''' </summary>
    Private Sub RefreshCards()
        LastRefCards = Now
        SVC_Connector.CMD_Stack.Add("GET_SMS_CARDS")
    End Sub

    ''' <summary>
    ''' The SMS card window (AddSMSCard) for a new card or the selected one; the cards it changed
    ''' go to the server (ADD_SMS_CARD).
    ''' </summary>
    Private Sub AskSMSCard(Edit As Boolean)
        If Edit And CardsList.SelectedIndices.Count = 0 Then Exit Sub
        Dim Before As List(Of String) = MyParams.SMSCards.ConvertAll(Function(C) SLC3.GetSMScardXMLstring(C))
        Dim FRM As New AddSMSCard With {.BackLink = CardsList}
        FRM.Tag = If(Edit, 1, 0)
        If Edit Then
            Dim C As SMSCardsInfo = MyParams.SMSCards(CardsList.SelectedIndices(0))
            FRM.NameText.Tag = C.CardName
            FRM.NameText.Text = C.CardName
            FRM.LoginText.Tag = C.ID
            FRM.LoginText.Text = C.ID
            FRM.PassText.Text = C.Password
            FRM.PinCode.Text = C.PinCode
            FRM.CardType.SelectedIndex = Array.IndexOf({SMScard.smspilot_ru, SMScard.smsclub_mobi, SMScard.bulksms_md, SMScard.sms_mir_ru, SMScard.usbmodem, SMScard.usbmodem2, SMScard.customapi}, C.CardType)
            FRM.PassText2.Text = C.Password2
            FRM.PORT.Text = C.USB_PORT
            FRM.ModemChannel.Text = C.Channel
            FRM.POST_Query.Text = C.POST_Query
            Dim HID As Integer = FindTikIndexFromGUID(C.TikID)
            If HID > -1 Then FRM.Tiks.Text = MyParams.ConnectParams(HID).IP & ":" & MyParams.ConnectParams(HID).Port
        End If
        FRM.ShowDialog()
        FRM.Dispose()
        For Each C As SMSCardsInfo In MyParams.SMSCards
            Dim X As String = SLC3.GetSMScardXMLstring(C)
            If Not Before.Contains(X) Then SVC_Connector.CMD_Stack.Add("ADD_SMS_CARD" & Chr(1) & X)
        Next
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        AskSMSCard(False)
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        AskSMSCard(True)
    End Sub

    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        SendForSelected("REMOVE_SMS_CARD", Selected(CardsList, Function(i) MyParams.SMSCards(i).GUID))
    End Sub

    ''' <summary>
    ''' A test message through the selected card: the SMS window with that card.
    ''' </summary>
    Private Sub ПротестироватьКарточкуToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПротестироватьКарточкуToolStripMenuItem.Click
        ОтправитьSMSToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The log of the messages sent.
    ''' </summary>
    Private Sub СтатусОтправленыхSMSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СтатусОтправленыхSMSToolStripMenuItem.Click
        Call New SMSstat().Show()
    End Sub

    ''' <summary>
    ''' A script's name and text, as the server takes it (ADD_SCRIPT).
    ''' </summary>
    Private Sub AskScript(S As ScriptInfo)
        Dim Name As String = If(IsNothing(S), "", S.Name)
        Dim Text As String = If(IsNothing(S), "", S.Text.Replace(vbLf, vbCrLf))
        If Not AskNameAndText(If(IsNothing(S), Strings(595), Strings(596) & " - " & Name), Name, Text) Then Exit Sub
        If IsNothing(S) Then S = New ScriptInfo(0)
        S.Name = Name
        S.Text = Text.Replace(vbCr, "")
        SVC_Connector.CMD_Stack.Add("ADD_SCRIPT" & Chr(1) & SLC3.GetScriptXMLstring(S))
    End Sub

    Private Sub AddNewScript()
        AskScript(Nothing)
    End Sub

    Private Sub EditScript()
        If ScriptsList.SelectedIndices.Count > 0 Then AskScript(MyParams.ScriptsList(ScriptsList.SelectedIndices(0)))
    End Sub

    Private Sub RemoveScripts()
        SendForSelected("REMOVE_SCRIPT", Selected(ScriptsList, Function(i) MyParams.ScriptsList(i).GUID))
    End Sub

    ''' <summary>
    ''' Switches the selected scripts' schedule on or off on the server.
    ''' </summary>
    Private Sub SetScriptsStatus(Enable As Boolean)
        If Not GetYesOrNo(Strings(If(Enable, 600, 601)), "", MsgBoxStyle.OkCancel) Then Exit Sub
        For Each G As Long In Selected(ScriptsList, Function(i) MyParams.ScriptsList(i).GUID)
            SVC_Connector.CMD_Stack.Add("SET_SCRIPT_STATUS" & Chr(1) & G & Chr(1) & Int(Enable))
        Next
    End Sub

    Private Sub ЗадействоватьСкриптToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗадействоватьСкриптToolStripMenuItem.Click
        SetScriptsStatus(True)
    End Sub

    Private Sub ОтключитьСкриптToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОтключитьСкриптToolStripMenuItem.Click
        SetScriptsStatus(False)
    End Sub

    ''' <summary>
    ''' Runs the selected scripts on the server: once, or once for each of the clients the window
    ''' was opened for (RUN_SCRIPT_FOR_CLIENT).
    ''' </summary>
    Private Sub ВыполнитьСкпритToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыполнитьСкпритToolStripMenuItem.Click
        If ScriptsList.SelectedIndices.Count = 0 Then Exit Sub
        If Not GetYesOrNo(If(UsrsList.Count = 0, Strings(602), String.Format(Strings(1236), UsrsList.Count)), "", MsgBoxStyle.OkCancel) Then Exit Sub
        For Each G As Long In Selected(ScriptsList, Function(i) MyParams.ScriptsList(i).GUID)
            If UsrsList.Count = 0 Then
                SVC_Connector.CMD_Stack.Add("RUN_SCRIPT" & Chr(1) & G)
            Else
                For Each U As User In UsrsList
                    SVC_Connector.CMD_Stack.Add("RUN_SCRIPT_FOR_CLIENT" & Chr(1) & G & Chr(1) & U.Autorize.ShortGUID)
                Next
            End If
        Next
    End Sub

    Private Sub СброситьСчётчикЗапусковToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СброситьСчётчикЗапусковToolStripMenuItem.Click
        If Not GetYesOrNo(Strings(1235), "", MsgBoxStyle.OkCancel) Then Exit Sub
        For Each G As Long In Selected(ScriptsList, Function(i) MyParams.ScriptsList(i).GUID)
            SVC_Connector.CMD_Stack.Add("RESET_SCRIPT_RUNS_COUNTER" & Chr(1) & G)
        Next
    End Sub

    ''' <summary>
    ''' The server's script threads settings.
    ''' </summary>
    Private Sub ToolStripButton48_Click(sender As Object, e As EventArgs) Handles ToolStripButton48.Click
        SVC_Connector.CMD_Stack.Add("GET_THREADS_CONFIG")
    End Sub

    ''' <summary>
    ''' The telnet connections the scripts and triggers can use.
    ''' </summary>
    Private Sub ToolStripButton34_Click(sender As Object, e As EventArgs) Handles ToolStripButton34.Click
        ShowListWindow(Strings(127), MyParams.MyTelnetConnections.ConvertAll(Function(T) New String() {T.IP & ":" & T.Port, T.Login}))
    End Sub

    ''' <summary>
    ''' Copies the selected groups on the server, each under a name not yet taken.
    ''' </summary>
    Private Sub ToolStripButton24_Click(sender As Object, e As EventArgs) Handles ToolStripButton24.Click
        Try
            For Each i As Integer In GroupsList.SelectedIndices
                Dim Gr = DirectCast(MyParams.Groups(GroupsLayoutList(i)).Clone, Settings.GroupInfo)
                Gr.UsersFromGroup = New List(Of User)
                Gr.GUID = 0
                Dim s As String = Gr.Name & " (" & Strings(599) & ")"
                While Not IsNothing(FindIndexCore.FindGroupIndex(s))
                    s = s & " (" & Strings(599) & ")"
                End While
                Gr.Name = s
                SVC_Connector.CMD_Stack.Add("ADD_GROUP" & Chr(1) & SLC3.GetGroupXMLstring(Gr))
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

#End Region

#Region "Triggers"

    Private Sub TriggersList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles TriggersList.RetrieveVirtualItem
        e.Item = GetTriggerLVI(e.ItemIndex, TriggersList)
    End Sub

    Private Sub TriggersList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TriggersList.SelectedIndexChanged
        Dim c As Boolean = TriggersList.SelectedIndices.Count > 0
        ToolStripButton36.Enabled = c
        ToolStripButton37.Enabled = c
    End Sub

    Private Sub TriggersContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TriggersContext.Opening
        Dim c As Boolean = TriggersList.SelectedIndices.Count > 0
        ToolStripMenuItem26.Enabled = c
        ToolStripMenuItem27.Enabled = c
        ToolStripMenuItem29.Enabled = c
        ToolStripMenuItem31.Enabled = c
    End Sub

    Private Sub TriggersList_KeyDown(sender As Object, e As KeyEventArgs) Handles TriggersList.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then ToolStripButton36_Click(Me, Nothing)
        If e.KeyCode = Keys.Insert Then ToolStripButton35_Click(Me, Nothing)
        If e.KeyCode = Keys.Delete Then ToolStripButton37_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every trigger.
    ''' </summary>
    Private Sub TriggersList_KeyUp(sender As Object, e As KeyEventArgs) Handles TriggersList.KeyUp
        If e.KeyCode = Keys.A And e.Control Then
            For i As Integer = 0 To TriggersList.VirtualListSize - 1
                TriggersList.SelectedIndices.Add(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A new trigger from the trigger window goes to the server (ADD_TRIGGER).
    ''' </summary>
    Private Sub ToolStripButton35_Click(sender As Object, e As EventArgs) Handles ToolStripButton35.Click, ToolStripMenuItem25.Click
        Dim T As Settings.TriggerInfo = AskTrigger(Nothing)
        If Not IsNothing(T) Then SVC_Connector.CMD_Stack.Add("ADD_TRIGGER" & Chr(1) & SLC3.GetTriggerXMLstring(T))
    End Sub

    Private Sub ToolStripButton36_Click(sender As Object, e As EventArgs) Handles ToolStripButton36.Click, ToolStripMenuItem26.Click
        If TriggersList.SelectedIndices.Count = 0 Then Exit Sub
        Dim T As Settings.TriggerInfo = AskTrigger(MyParams.Triggers(TriggersList.SelectedIndices(0)))
        If Not IsNothing(T) Then SVC_Connector.CMD_Stack.Add("ADD_TRIGGER" & Chr(1) & SLC3.GetTriggerXMLstring(T))
    End Sub

    Private Sub ToolStripButton37_Click(sender As Object, e As EventArgs) Handles ToolStripButton37.Click, ToolStripMenuItem27.Click
        SendForSelected("REMOVE_TRIGGER", Selected(TriggersList, Function(i) MyParams.Triggers(i).GUID))
    End Sub

    Private Sub ToolStripMenuItem29_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem29.Click
        For Each G As Long In Selected(TriggersList, Function(i) MyParams.Triggers(i).GUID)
            SVC_Connector.CMD_Stack.Add("RESET_TRIGGER_RUNS_COUNTER" & Chr(1) & G)
        Next
    End Sub

    ''' <summary>
    ''' Runs the selected triggers' scripts on the server.
    ''' </summary>
    Private Sub ToolStripMenuItem31_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem31.Click
        For Each T As Settings.TriggerInfo In Selected(TriggersList, Function(i) MyParams.Triggers(i))
            If T.ScriptGUID <> 0 Then SVC_Connector.CMD_Stack.Add("RUN_SCRIPT" & Chr(1) & T.ScriptGUID)
        Next
    End Sub

    ''' <summary>
    ''' Shows or hides the triggers beside the scripts.
    ''' </summary>
    Private Sub ToolStripButton30_Click(sender As Object, e As EventArgs) Handles ToolStripButton30.Click
        GroupBox4.Visible = Not GroupBox4.Visible
    End Sub

#End Region

#Region "Services of the clients"

    ''' <summary>
    ''' The client services of the selected rows.
    ''' </summary>
    Private Function SelectedServices() As List(Of Settings.CustomServiceInfo)
        Dim L As New List(Of Settings.CustomServiceInfo)
        For Each i As Integer In ServicesList.SelectedIndices
            Dim S = TryCast(MyServices(ServicesLayoutList(i)), Settings.CustomServiceInfo)
            If Not IsNothing(S) Then L.Add(S)
        Next
        Return L
    End Function

    ''' <summary>
    ''' Switches on the checked client services and off the unchecked ones for the clients the
    ''' window was opened for.
    ''' </summary>
    Private Sub ApplyServices()
        For Each U As User In UsrsList
            For Each S As Settings.CustomServiceInfo In MyParams.ClientServices
                Dim Has As Boolean = U.Billing.CurServices.Exists(Function(C) C.DstGUID = S.GUID)
                Dim Want As Boolean = NowCheckedServices.Contains(S.GUID)
                If Want And Not Has Then ProcessServiceEnable(S.GUID, U, 1)
                If Has And Not Want Then ProcessServiceDisable(S.GUID, U)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A new service in the services window (its OK sends it to the server).
    ''' </summary>
    Private Sub ToolStripButton40_Click(sender As Object, e As EventArgs) Handles ToolStripButton40.Click
        Using F As New AddTurboOrCredit
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The tariffs' add button: a new tariff, as the list's menu adds it (the server's console has
    ''' its own, GRPFORM.ServicesMenu.vb).
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ДобавитьКарточкуToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The first selected client service in the services window (its OK sends it to the server).
    ''' </summary>
    Private Sub ToolStripButton41_Click(sender As Object, e As EventArgs) Handles ToolStripButton41.Click
        Dim L = SelectedServices()
        If L.Count = 0 Then Exit Sub
        Using F As New AddTurboOrCredit
            F.FillFromService(L(0))
            F.ShowDialog()
        End Using
    End Sub

    Private Sub ToolStripButton42_Click(sender As Object, e As EventArgs) Handles ToolStripButton42.Click
        If Not CheckPermission(CashierPermission.ProcessServices) Then Exit Sub
        SendForSelected("REMOVE_SERVICE", SelectedServices().ConvertAll(Function(S) S.GUID))
    End Sub

    ''' <summary>
    ''' Copies the selected services on the server, each as a new service with "(copy)" after its
    ''' name.
    ''' </summary>
    Private Sub ToolStripButton43_Click(sender As Object, e As EventArgs) Handles ToolStripButton43.Click
        For Each S As Settings.CustomServiceInfo In SelectedServices()
            Dim OldName As String = S.Name, OldGUID As Long = S.GUID
            S.Name = OldName & " (" & Strings(599) & ")"
            S.GUID = 0
            Dim X As String = SLC3.GetServiceXMLstring(S)
            S.Name = OldName
            S.GUID = OldGUID
            SVC_Connector.CMD_Stack.Add("ADD_SERVICE" & Chr(1) & X)
        Next
    End Sub

    Private Sub ToolStripButton29_Click(sender As Object, e As EventArgs) Handles ToolStripButton29.Click
        ApplyServices()
    End Sub

    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        ApplyServices()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Clears what the selected services' clients paid ahead (RESET_SERVICE_PREPAY).
    ''' </summary>
    Private Sub ResetPrePayment_Click(sender As Object, e As EventArgs) Handles ResetPrePayment.Click
        For Each S As Settings.CustomServiceInfo In SelectedServices()
            SendForSelected("RESET_SERVICE_PREPAY" & Chr(1) & S.GUID, UsrsList.ConvertAll(Function(U) U.Autorize.ShortGUID))
        Next
    End Sub

    ''' <summary>
    ''' The last fee date of the selected services for the clients (SET_LAST_SERVICE_FEE_DATE).
    ''' </summary>
    Private Sub ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Click
        If UsrsList.Count = 0 Or SelectedServices().Count = 0 Then Exit Sub
        Using F As New CelendarFRM
            F.ShowTime = False
            F.MonthCalendar1.MaxDate = Today
            If F.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim Args As New List(Of String) From {"SET_LAST_SERVICE_FEE_DATE", GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), CStr(DateToBinary(F.OutDate))}
            For Each S In SelectedServices()
                For Each U As User In UsrsList
                    Args.Add(CStr(S.GUID))
                    Args.Add(CStr(U.Autorize.ShortGUID))
                Next
            Next
            SVC_Connector.CMD_Stack.Add(Join(Args.ToArray, Chr(1)))
        End Using
    End Sub

    ''' <summary>
    ''' The clients' own monthly fee of the selected services (SET_SERVICE_PERSONAL_PLAT).
    ''' </summary>
    Private Sub ПерсональнаяАбонПлатаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПерсональнаяАбонПлатаToolStripMenuItem.Click
        If UsrsList.Count = 0 Then Exit Sub
        Dim Sum As String = InputBox(Strings(127))
        If Not IsNumeric(Sum) Then Exit Sub
        Dim Args As New List(Of String) From {"SET_SERVICE_PERSONAL_PLAT", "1", Sum, CStr(True), CStr(DateToBinary(Date.MaxValue)), CStr(False)}
        For Each S In SelectedServices()
            For Each U As User In UsrsList
                Args.Add(CStr(U.Autorize.ShortGUID))
                Args.Add(CStr(S.GUID))
            Next
        Next
        SVC_Connector.CMD_Stack.Add(Join(Args.ToArray, Chr(1)))
    End Sub

    ''' <summary>
    ''' The quantity of the selected services the clients take (the service started again with it).
    ''' </summary>
    Private Sub ИзменитьКоличествоToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьКоличествоToolStripMenuItem.Click
        Dim Q As String = InputBox(Strings(127), "", "1")
        If Not IsNumeric(Q) Then Exit Sub
        For Each S In SelectedServices()
            For Each U As User In UsrsList
                ProcessServiceEnable(S.GUID, U, CDec(Q))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Switches the selected services off for the clients (they stop at the server's next fee).
    ''' </summary>
    Private Sub ЗапланированноеОтключениеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗапланированноеОтключениеToolStripMenuItem.Click
        For Each S In SelectedServices()
            For Each U As User In UsrsList
                ProcessServiceDisable(S.GUID, U)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes the selected services back for the clients.
    ''' </summary>
    Private Sub ОтменитьЗапланированноеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОтменитьЗапланированноеToolStripMenuItem.Click
        For Each S In SelectedServices()
            For Each U As User In UsrsList
                ProcessServiceEnable(S.GUID, U, 1)
            Next
        Next
    End Sub

#End Region

    ''' <summary>
    ''' A small window with a name and a text of several lines; True after OK.
    ''' </summary>
    Private Function AskNameAndText(Title As String, ByRef Name As String, ByRef Text As String) As Boolean
        Using F As New Form With {.Text = Title, .StartPosition = FormStartPosition.CenterParent, .Size = New Size(480, 360), .ShowInTaskbar = False, .MinimizeBox = False, .MaximizeBox = False}
            Dim N As New TextBox With {.Text = Name, .Dock = DockStyle.Top}
            Dim T As New TextBox With {.Text = Text, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill, .AcceptsReturn = True}
            Dim P As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom, .AutoSize = True}
            Dim C As New Button With {.Image = My.Resources.stock_calc_cancel, .DialogResult = DialogResult.Cancel, .AutoSize = True}
            Dim O As New Button With {.Image = My.Resources.stock_calc_accept, .DialogResult = DialogResult.OK, .AutoSize = True}
            P.Controls.AddRange({C, O})
            F.Controls.AddRange({T, N, P})
            F.AcceptButton = Nothing
            F.CancelButton = C
            If F.ShowDialog(Me) <> DialogResult.OK OrElse N.Text.Trim.Length = 0 Then Return False
            Name = N.Text.Trim
            Text = T.Text
            Return True
        End Using
    End Function

End Class
