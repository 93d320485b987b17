''' <summary>
''' The client card's lists: the extra fields and their editor, the client's tickets and its
''' payments (both read from the database when their tab is first shown) and its planned
''' payments.
''' </summary>
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The client's payments as read (moneytime, cash, actionid, actionsubid, actionsubsubid),
    ''' newest first; Nothing until the payments tab is shown.
    ''' </summary>
    Friend Payments As List(Of Object())

    ''' <summary>
    ''' Set while the editor is filled from the list, so that filling it is not taken as an edit.
    ''' </summary>
    Private ShowingField As Boolean

    ''' <summary>
    ''' The stored value of extra field GUID as text (a file's or a stock item's name).
    ''' </summary>
    Private Function FieldValueText(GUID As Long) As String
        Dim FAV As User.PersonalInfo2.FieldsAndValues = FindIndexCore.FindFieldInList(Fields, GUID)
        If IsNothing(FAV) OrElse IsNothing(FAV.FieldValue) Then Return ""
        Return If(IsArray(FAV.FieldValue), CStr(FAV.FieldValue(0)), CStr(FAV.FieldValue))
    End Function

    Private Sub FieldsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles FieldsList.RetrieveVirtualItem
        Dim F As Settings.Fields = MyFieldsList(FieldsLayoutList(e.ItemIndex))
        e.Item = New ListViewItem(New String() {F.FieldName, FieldValueText(F.GUID)})
        If RedFields.IndexOf(F.GUID) > -1 Then e.Item.ForeColor = BadColor
    End Sub

    ''' <summary>
    ''' The value of the field selected is edited in place: a flag in FlagValue, a list value in
    ''' DropdownValueBox (the field's choices), any other in FieldValueBox; dates, map points,
    ''' addresses and MAC addresses get the SetFieldDate button too. The value edited before is
    ''' stored first.
    ''' </summary>
    Private Sub FieldsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FieldsList.SelectedIndexChanged
        Try
            If NowFieldEdit Then SaveFieldValue()
            If FieldsList.SelectedIndices.Count = 0 Then Exit Sub
            Dim Row As Integer = FieldsList.SelectedIndices(0)
            LastField = MyFieldsList(FieldsLayoutList(Row))
            CurField = LastField.FieldName
            Dim Cell As Rectangle = FieldsList.Items(Row).SubItems(1).Bounds
            Dim Editor As Control
            ShowingField = True
            Select Case LastField.FieldType
                Case FieldTypeInfo.FlagValue
                    FlagValue.Checked = FieldValueText(LastField.GUID) = CStr(True)
                    Editor = FlagValue
                Case FieldTypeInfo.ListValue
                    DropdownValueBox.Items.Clear()
                    DropdownValueBox.Items.AddRange(LastField.ParentArray)
                    DropdownValueBox.Text = FieldValueText(LastField.GUID)
                    Editor = DropdownValueBox
                Case Else
                    FieldValueBox.Text = FieldValueText(LastField.GUID)
                    FieldValueBox.Tag = LastField
                    Editor = FieldValueBox
            End Select
            ShowingField = False
            Editor.SetBounds(FieldsList.Left + Cell.Left, FieldsList.Top + Cell.Top, Cell.Width, Cell.Height)
            Editor.Visible = True
            Editor.BringToFront()
            Select Case LastField.FieldType
                Case FieldTypeInfo.DateValue, FieldTypeInfo.GPS_Coords, FieldTypeInfo.IP_Address, FieldTypeInfo.MAC_Address
                    SetFieldDate.Tag = CInt(LastField.FieldType)
                    SetFieldDate.SetBounds(Editor.Right, Editor.Top, Cell.Height, Cell.Height)
                    SetFieldDate.Visible = True
                    SetFieldDate.BringToFront()
            End Select
            NowFieldEdit = True
            LastShownField = Now
        Catch ex As Exception
            ShowingField = False
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Enter (or F2) goes to the value's editor.
    ''' </summary>
    Private Sub FieldsList_KeyDown(sender As Object, e As KeyEventArgs) Handles FieldsList.KeyDown
        If e.KeyCode = Keys.ControlKey Then CtrlDown = True
        If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.F2) AndAlso FieldValueBox.Visible Then
            FieldValueBox.Focus()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Typing on a row starts its value with the key typed.
    ''' </summary>
    Private Sub FieldsList_KeyPress(sender As Object, e As KeyPressEventArgs) Handles FieldsList.KeyPress
        If CtrlDown OrElse Char.IsControl(e.KeyChar) OrElse Not FieldValueBox.Visible Then Exit Sub
        FieldValueBox.Focus()
        FieldValueBox.Text = e.KeyChar
        FieldValueBox.SelectionStart = FieldValueBox.Text.Length
        e.Handled = True
    End Sub

    Private Sub FieldsList_KeyUp(sender As Object, e As KeyEventArgs) Handles FieldsList.KeyUp
        If e.KeyCode = Keys.ControlKey Then CtrlDown = False
    End Sub

    ''' <summary>
    ''' The value is stored when the list loses the focus to anything but the editor.
    ''' </summary>
    Private Sub FieldsList_LostFocus(sender As Object, e As EventArgs) Handles FieldsList.LostFocus
        If NowFieldEdit AndAlso Not (FieldValueBox.Focused Or DropdownValueBox.Focused Or FlagValue.Focused Or SetFieldDate.Focused) Then SaveFieldValue(False)
    End Sub

    ''' <summary>
    ''' A right click selects the row under the mouse, for the list's menu.
    ''' </summary>
    Private Sub FieldsList_MouseDown(sender As Object, e As MouseEventArgs) Handles FieldsList.MouseDown
        Dim Hit As ListViewItem = FieldsList.GetItemAt(e.X, e.Y)
        If e.Button = MouseButtons.Right AndAlso Not IsNothing(Hit) AndAlso Not Hit.Selected Then
            FieldsList.SelectedIndices.Clear()
            FieldsList.SelectedIndices.Add(Hit.Index)
        End If
    End Sub

    ''' <summary>
    ''' The tip of a row is its whole value.
    ''' </summary>
    Private Sub FieldsList_MouseMove(sender As Object, e As MouseEventArgs) Handles FieldsList.MouseMove
        Dim Hit As ListViewItem = FieldsList.GetItemAt(e.X, e.Y)
        Dim Tip As String = If(IsNothing(Hit), "", Hit.SubItems(1).Text)
        If ToolTip1.GetToolTip(FieldsList) <> Tip Then ToolTip1.SetToolTip(FieldsList, Tip)
    End Sub

    ''' <summary>
    ''' Scrolling moves the rows away from the editor: the value is stored and the editor closed.
    ''' </summary>
    Private Sub FieldsList_MouseWheel(sender As Object, e As MouseEventArgs) Handles FieldsList.MouseWheel
        If NowFieldEdit Then SaveFieldValue(True, False, True)
    End Sub

    Private Sub ToolStripMenuItem19_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem19.Click
        If FieldsList.SelectedIndices.Count > 0 AndAlso FieldValueBox.Visible Then FieldValueBox.Focus()
    End Sub

    Private Sub FieldValueBox_GotFocus(sender As Object, e As EventArgs) Handles FieldValueBox.GotFocus
        CanceledEdit = False
        FieldValueBox.SelectAll()
    End Sub

    ''' <summary>
    ''' Enter stores the value and goes back to the list, Escape leaves it as it was, Up and Down
    ''' store it and move to the row above or below.
    ''' </summary>
    Private Sub FieldValueBox_KeyDown(sender As Object, e As KeyEventArgs) Handles FieldValueBox.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                SaveFieldValue(True, False, True)
                FieldsList.Focus()
                e.Handled = True
            Case Keys.Escape
                CanceledEdit = True
                NowFieldEdit = False
                FieldValueBox.Visible = False
                SetFieldDate.Visible = False
                FieldsList.Focus()
                e.Handled = True
            Case Keys.Up, Keys.Down
                If FieldsList.SelectedIndices.Count = 0 Then Exit Sub
                Dim Row As Integer = FieldsList.SelectedIndices(0) + If(e.KeyCode = Keys.Up, -1, 1)
                If Row < 0 Or Row >= FieldsList.VirtualListSize Then Exit Sub
                SaveFieldValue(True, False, True)
                FieldsList.SelectedIndices.Clear()
                FieldsList.SelectedIndices.Add(Row)
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' The keys a value of the field's kind is typed with.
    ''' </summary>
    Private Sub FieldValueBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles FieldValueBox.KeyPress
        If IsNothing(LastField) Then Exit Sub
        Select Case LastField.FieldType
            Case FieldTypeInfo.NumValue
                CheckMyInt(sender, e)
            Case FieldTypeInfo.DateValue
                CheckMyDate(sender, e)
            Case FieldTypeInfo.IP_Address
                CheckMyIP(sender, e)
            Case FieldTypeInfo.MAC_Address
                CheckMyMAC(sender, e)
            Case Else
                CheckName(sender, e)
        End Select
    End Sub

    Private Sub FieldValueBox_LostFocus(sender As Object, e As EventArgs) Handles FieldValueBox.LostFocus
        If NowFieldEdit AndAlso Not CanceledEdit AndAlso Not SetFieldDate.Focused Then SaveFieldValue(False, False, True)
    End Sub

    Private Sub FieldValueBox_MouseMove(sender As Object, e As MouseEventArgs) Handles FieldValueBox.MouseMove
        If ToolTip1.GetToolTip(FieldValueBox) <> FieldValueBox.Text Then ToolTip1.SetToolTip(FieldValueBox, FieldValueBox.Text)
    End Sub

    ''' <summary>
    ''' A value typed is checked as its kind is (a number, a date, an address) and kept at once,
    ''' marking the field changed.
    ''' </summary>
    Private Sub FieldValueBox_TextChanged(sender As Object, e As EventArgs) Handles FieldValueBox.TextChanged
        If ShowingField OrElse IsNothing(LastField) Then Exit Sub
        If FieldValueBox.Text.Length = 0 Then
            FieldValueBox.ForeColor = Good_Data_Color
        Else
            Select Case LastField.FieldType
                Case FieldTypeInfo.NumValue
                    CheckInt(FieldValueBox)
                Case FieldTypeInfo.DateValue
                    CheckDateTime(FieldValueBox)
                Case FieldTypeInfo.IP_Address
                    FieldValueBox.ForeColor = CheckIP(FieldValueBox.Text, True)
                Case Else
                    CheckEtalon(FieldValueBox, True, 0)
            End Select
        End If
        SaveFieldValue(False, False, True)
    End Sub

    ''' <summary>
    ''' The tabs read what they show when first shown: the client's tickets and its payments.
    ''' </summary>
    Private Sub PersonalTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PersonalTabControl.SelectedIndexChanged
        If PersonalTabControl.SelectedTab Is TabPage5 AndAlso Not Loadedtickets Then
            LoadTickets()
        ElseIf PersonalTabControl.SelectedTab Is TabPage3 AndAlso IsNothing(Payments) Then
            ToolStripButton14_Click(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The card's connection to the database, opened when first needed; False (with the message)
    ''' when it cannot be opened.
    ''' </summary>
    Private Function CardSQL() As Boolean
        If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then SQLobj = GetNewSQLConnection(False, Nothing, NowClosing, True, False)
        If Not IsNothing(SQLobj) AndAlso SQLobj.isConnected Then Return True
        GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, DialogResult.OK)
        Return False
    End Function

    ''' <summary>
    ''' An address typed in ADR (parts separated by commas, as the card shows addresses) becomes
    ''' the client's address parts (ADR_LBL.Tag), found among the toponyms or added to them, which
    ''' the save takes; an address left as the card showed it keeps its parts.
    ''' </summary>
    Friend Sub TakeTypedAddress()
        If Trim(ADR.Text) = Trim(CStr(ADR.Tag)) OrElse Not CardSQL() Then Exit Sub
        Dim T As New User
        SetAddressComponents(T, ADR.Text.Trim, False, SQLobj, ",")
        ADR_LBL.Tag = T.PersonalInfo.AddressComponents
        ADR_LBL.Text = ADR.Text.Trim
    End Sub

    ''' <summary>
    ''' Reads the client's tickets, newest first, in the order of the columns the ticket editor
    ''' reads: time, master, type, text, second comment, alert time, alert on, status, read,
    ''' comment, working address, id, files, client. A new client has none.
    ''' </summary>
    Friend Sub LoadTickets()
        SyncLock TTlock
            Tickets.Clear()
            If SelectedUsers.Count > 0 AndAlso Tag = 1 AndAlso CardSQL() Then
                Dim Rows As List(Of Object()) = SQLobj.ReadSQLQueryParams("SELECT `tickettime`, `ticketmaster`, `tickettype`, `tickettext`, `ticketcomment2`, `alerttime`, `use_alert_time`, `ticketstatus`, `ticketreaded`, `ticketcomment`, `working_address`, `id`, `filename`, `user_name` FROM `tickets` WHERE `user_name` = @p0 ORDER BY `tickettime` DESC;", False, SelectedUsers(0).Autorize.ShortGUID)
                If Not IsNothing(Rows) Then Tickets.AddRange(Rows)
            End If
            TicketTypesDictionary = New Dictionary(Of Long, Settings.TicketsTypeInfo)
            For Each T As Settings.TicketsTypeInfo In MyParams.TicketsTypes
                TicketTypesDictionary(T.ID + 2) = T
            Next
            Loadedtickets = True
            TicketsList.VirtualListSize = Tickets.Count
            TicketsList.Invalidate()
        End SyncLock
    End Sub

    ''' <summary>
    ''' A ticket's row: time, master, type, text and comment; a closed one is grey.
    ''' </summary>
    Private Sub TicketsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles TicketsList.RetrieveVirtualItem
        Dim T As Object() = Tickets(e.ItemIndex)
        Dim M As Settings.MasterInfo = FindIndexCore.FindMasterFromGUID(CLng(Val(CStr(T(1)))))
        Dim TypeID As Integer = CInt(T(2))
        Dim TypeName As String = ""
        If TypeID >= 0 AndAlso TypeID <= 2 Then
            TypeName = Strings({812, 1057, 1058}(TypeID))
        ElseIf TicketTypesDictionary.ContainsKey(TypeID) Then
            TypeName = TicketTypesDictionary(TypeID).Name
        End If
        e.Item = New ListViewItem(New String() {CStr(T(0)), If(IsNothing(M), "", If(M.FIO2.Trim.Length = 0, M.Login, M.FIO2)), TypeName, CStr(T(3)), CStr(T(9))})
        e.Item.Tag = T
        If CBool(T(7)) Then e.Item.ForeColor = SystemColors.GrayText
    End Sub

    Private Sub TicketsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TicketsList.SelectedIndexChanged
        Dim Selected As Boolean = TicketsList.SelectedIndices.Count > 0
        ToolStripButton36.Enabled = Selected
        ToolStripButton37.Enabled = Selected
    End Sub

    ''' <summary>
    ''' Enter edits the tickets selected, Delete removes them, Insert adds one.
    ''' </summary>
    Private Sub TicketsList_KeyDown(sender As Object, e As KeyEventArgs) Handles TicketsList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Addusr_ToolStripButton36_Click(Me)
            Case Keys.Delete
                ToolStripButton37_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton35_Click(Me, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' F5 reads the tickets again.
    ''' </summary>
    Private Sub TicketsList_KeyUp(sender As Object, e As KeyEventArgs) Handles TicketsList.KeyUp
        If e.KeyCode = Keys.F5 Then LoadTickets()
    End Sub

    Private Sub TicketsContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TicketsContext.Opening
        ToolStripMenuItem10.Enabled = Tag = 1
        ToolStripMenuItem11.Enabled = TicketsList.SelectedIndices.Count > 0
        ToolStripMenuItem12.Enabled = TicketsList.SelectedIndices.Count > 0
    End Sub

    ''' <summary>
    ''' A new ticket for the client (the ticket window opens on it), then the list read again.
    ''' </summary>
    Private Sub ToolStripButton35_Click(sender As Object, e As EventArgs) Handles ToolStripButton35.Click, ToolStripMenuItem10.Click
        If SelectedUsers.Count = 0 OrElse Tag <> 1 Then Exit Sub
        If Not CheckPermission(CashierPermission.ProcessTickets) Then Exit Sub
        Dim FRM As New AddTicketFRM
        FRM.ClientsBOX.Text = SelectedUsers(0).Autorize.Client
        FRM.ClientsBOX_SelectedIndexChanged(Me, Nothing)
        FRM.Master.Items.Add("")
        For Each M As Settings.MasterInfo In MyParams.TicketsMasters
            FRM.Master.Items.Add(If(M.FIO2.Trim.Length = 0, M.Login, M.FIO2))
        Next
        If FRM.ShowDialog = DialogResult.OK Then
            Dim Master As Settings.MasterInfo = If(FRM.Master.SelectedIndex > 0, MyParams.TicketsMasters(FRM.Master.SelectedIndex - 1), Nothing)
            CreateTicket(SelectedUsers(0).Autorize.Client, FRM.prichina.Text, FRM.Theme.Text, Master, "", FRM.Address.Text, FRM.NewUsr, "", NowClosing, Nothing, False, SelectedUsers(0), True)
            LoadTickets()
        End If
        FRM.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the tickets selected, after asking.
    ''' </summary>
    Private Sub ToolStripButton37_Click(sender As Object, e As EventArgs) Handles ToolStripButton37.Click, ToolStripMenuItem11.Click
        If TicketsList.SelectedIndices.Count = 0 Then Exit Sub
        If Not CheckPermission(CashierPermission.ProcessTickets) Then Exit Sub
        If Not GetYesOrNo(Strings(236), "", MsgBoxStyle.OkCancel, -1, False, DialogResult.OK) Then Exit Sub
        If Not CardSQL() Then Exit Sub
        For Each Row As Integer In TicketsList.SelectedIndices
            SQLobj.ExecuteSQLparams("DELETE FROM `tickets` WHERE `id` = @p0;", False, Tickets(Row)(11))
        Next
        TicketsList.SelectedIndices.Clear()
        LoadTickets()
    End Sub

    Private Sub ToolStripMenuItem12_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem12.Click
        Addusr_ToolStripButton36_Click(Me)
    End Sub

    ''' <summary>
    ''' Reads the client's payments (of its money account when it pays from one), newest first.
    ''' </summary>
    Private Sub ToolStripButton14_Click(sender As Object, e As EventArgs) Handles ToolStripButton14.Click
        Payments = New List(Of Object())
        If SelectedUsers.Count > 0 AndAlso Tag = 1 AndAlso CardSQL() Then
            Dim U As User = SelectedUsers(0)
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQueryParams("SELECT `moneytime`, `cash`, `actionid`, `actionsubid`, `actionsubsubid` FROM `moneys` WHERE `user_name` = @p0 ORDER BY `moneytime` DESC;", False,
                                                                      If(IsNothing(U.Billing.MoneyAccountObj), U.Autorize.ShortGUID, U.Billing.MoneyAccount))
            If Not IsNothing(Rows) Then Payments.AddRange(Rows)
        End If
        MoneyList.VirtualListSize = Payments.Count
        MoneyList.Invalidate()
    End Sub

    ''' <summary>
    ''' A payment's row: time, the cashier (or source) it came from, its kind, its sum and its
    ''' comment.
    ''' </summary>
    Private Sub MoneyList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles MoneyList.RetrieveVirtualItem
        Dim P As Object() = Payments(e.ItemIndex)
        Dim Cashier As Settings.CashierInfo = If(IsNumeric(P(3)), FindCashierIndexFromGUID(CLng(P(3))), Nothing)
        e.Item = New ListViewItem(New String() {CStr(DateFromUNIXtime2(CLng(P(0)))), If(IsNothing(Cashier), CStr(P(3)), Cashier.PublicName), CStr(P(2)),
                                                ProcessMoneyString(CDec(P(1))), CStr(P(4))})
    End Sub

    ''' <summary>
    ''' Adds a payment for the client (the top-up window), then reads the payments again.
    ''' </summary>
    Private Sub ToolStripButton10_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click
        If SelectedUsers.Count = 0 OrElse Tag <> 1 Then Exit Sub
        MainFRM.AddCashLocal(New List(Of User) From {SelectedUsers(0)})
        ToolStripButton14_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The client's planned payments. A new client's wait in NewUserObj until the client is
    ''' added; an existing client's go to the server at once (each one kept, added or changed,
    ''' and the ones removed).
    ''' </summary>
    Private Sub PlanedPaymentsTop_Click(sender As Object, e As EventArgs) Handles PlanedPaymentsTop.Click
        Try
            Dim U As User
            If Tag = 1 AndAlso SelectedUsers.Count > 0 Then
                U = SelectedUsers(0)
            Else
                If IsNothing(NewUserObj) Then NewUserObj = New User
                U = NewUserObj
            End If
            Dim Before As New List(Of User.BillingInfo.ScheduledPayingInfo)(U.Billing.ScheduledPaying)
            Dim FRM As New ScheduledPaying
            FRM.Users.Add(U)
            FRM.BaseUsers.Add(U)
            FRM.ShowDialog()
            FRM.Dispose()
            If U Is NewUserObj Then Exit Sub
            SendScheduledPays(U, Before)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The client's scheduled payments as a ScheduledPaying window left them, to the server:
    ''' REMOVE_SCHEDULED_PAY for each of Before that is gone, ADD_SCHEDULED_PAY (which edits the one
    ''' of the same id) for each that stands.
    ''' </summary>
    Friend Shared Sub SendScheduledPays(U As User, Before As List(Of User.BillingInfo.ScheduledPayingInfo))
        For Each P As User.BillingInfo.ScheduledPayingInfo In Before
            If Not U.Billing.ScheduledPaying.Contains(P) Then SVC_Connector.CMD_Stack.Add("REMOVE_SCHEDULED_PAY" & ChrW(1) & U.Autorize.ShortGUID & ChrW(1) & P.GUID & ChrW(1) & 0)
        Next
        For Each P As User.BillingInfo.ScheduledPayingInfo In U.Billing.ScheduledPaying
            SVC_Connector.CMD_Stack.Add("ADD_SCHEDULED_PAY" & ChrW(1) & U.Autorize.ShortGUID & ChrW(1) & P.GUID & ChrW(1) & DateToUNIXtime(P.PayDate) & ChrW(1) &
                                        P.PaySize & ChrW(1) & P.Comment & ChrW(1) & P.PeriodType & ChrW(1) & 0)
        Next
    End Sub

End Class
