Partial Public Class MoneyBilling
    Inherits Form

    ''' <summary>
    ''' The rows of the clients list (UsrList2) in list order: a User or a MoneyAccountInfo each.
    ''' </summary>
    Friend Property ClientsList As List(Of Object)
        Get
            Return _ClientsList
        End Get
        Set(value As List(Of Object))
            _ClientsList = value
        End Set
    End Property

    ''' <summary>
    ''' State 1 disables the six filter buttons while a list is being built; any other state enables
    ''' them again.
    ''' </summary>
    Friend Sub DisableALL(ByVal State As Integer)
        Dim Enable As Boolean = State <> 1
        For Each B As Button In New Button() {Button1, Button2, Button3, Button4, Button5, Button6}
            B.Enabled = Enable
        Next
    End Sub

    ''' <summary>
    ''' Shows the reset button beside each filter button that has a filter set: cashiers (Button4 and
    ''' Button3), payment types, plugins and services (Button1 and Button2), tariffs and groups
    ''' (Button6 and Button5).
    ''' </summary>
    Friend Sub ProcessFilterButtons()
        On Error Resume Next
        If KassirsList.Count > 0 Or FromMikroBILL Then
            Button4.Width = CInt(144 * DPI_Scale)
            Button3.Visible = True
        Else
            Button4.Width = CInt(178 * DPI_Scale)
            Button3.Visible = False
        End If
        If ShowTurbo Or ShowPromisedPay Or HideAbonPlat Or HidePortPlat Or OnlyReplenishment Or ShowChangeTarif Or ShowServices Or Planned Or PluginsInFilter.Count > 0 Or OnlyServices.Count > 0 Then
            Button1.Width = CInt(144 * DPI_Scale)
            Button2.Visible = True
        Else
            Button1.Width = CInt(178 * DPI_Scale)
            Button2.Visible = False
        End If
        If TarifsList.Count > 0 Or GroupsList.Count > 0 Then
            Button6.Width = CInt(144 * DPI_Scale)
            Button5.Visible = True
        Else
            Button6.Width = CInt(178 * DPI_Scale)
            Button5.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Selects the first payment row from StartPos on whose text holds the search box's text (case
    ''' ignored). CurFindedPos is set to the row after the hit, or to 0 when nothing matched.
    ''' </summary>
    Friend Sub MakeSearch(Optional StartPos As Integer = 0)
        Try
            If IsNothing(MoneyBillingItems) Then Exit Sub
            If StartPos >= MoneyBillingItems.Count Or StartPos < 0 Then StartPos = 0
            Dim st As String = SearchBOX.Text.ToUpper
            For i As Integer = StartPos To MoneyBillingItems.Count - 1
                For Each SubItem As ListViewItem.ListViewSubItem In MoneyBillingItems(MoneyBillingIndixies(i)).SubItems
                    If SubItem.Text.ToUpper.Contains(st) Then
                        BillingList.EnsureVisible(i)
                        BillingList.SelectedIndices.Clear()
                        BillingList.Items(i).Selected = True
                        CurFindedPos = i + 1
                        Exit Sub
                    End If
                Next
            Next
            CurFindedPos = 0
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the payments of the period DataText1 to DataText2 (start inclusive, end exclusive) and
    ''' fills the payments list: every client, or the rows of the clients list (users and money
    ''' accounts), and, when cashiers are chosen, only their cash payments.
    ''' </summary>
    Friend Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        Try
            SearchBOX.Visible = False
            ProcessFilterButtons()
            HideTimer.Enabled = False
            If ToolStripButton3.Enabled = False Then Exit Sub
            Cursor = Cursors.WaitCursor
            ToolStripButton3.Enabled = False
            Application.DoEvents()
            If IsNothing(SQLobj) OrElse Not SQLobj.isConnected Then
                SQLobj = GetNewSQLConnection(, MyProgress, NowClosing, True)
                If Not SQLobj.isConnected Then
                    ToolStripButton3.Enabled = True
                    Cursor = Cursors.Default
                    GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, System.Windows.Forms.DialogResult.OK)
                    Exit Sub
                End If
            End If
            Dim RangeStart As Date = CDate(DataText1.Text)
            Dim RangeStop As Date = CDate(DataText2.Text)

            Dim Guids As New List(Of Long)
            If Not AllClients.Checked AndAlso Not IsNothing(ClientsList) Then
                For Each Item As Object In ClientsList
                    If TypeOf Item Is User Then
                        Guids.Add(DirectCast(Item, User).Autorize.ShortGUID)
                    ElseIf TypeOf Item Is MoneyAccountInfo Then
                        Guids.Add(DirectCast(Item, MoneyAccountInfo).GUID)
                    End If
                Next
            End If

            ' The fifth column lands in the record's actball field: here it carries the payment sum;
            ' the seventh (the comment) its actionsubsubid.
            Ret = WaitBGsql_Money(New SQL_BG(SQLobj, "SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `cash`, `uid`, `value1` FROM `moneys` ORDER BY `moneytime`;", Me), True, Me, MyProgress)

            MoneyBillingItems = New List(Of ListViewItem)
            If Not IsNothing(Ret) Then
                For Each Rec As Settings.Money_DB In Ret
                    If Rec.moneytime < RangeStart Or Rec.moneytime >= RangeStop Then Continue For
                    If Not AllClients.Checked AndAlso Guids.IndexOf(Rec.user_name) < 0 Then Continue For
                    If Not IsNothing(KassirsList) AndAlso KassirsList.Count > 0 Then
                        If Rec.actionid <> 1 OrElse Not KassirsList.Exists(Function(K) CStr(K) = Rec.actionsubid) Then Continue For
                    End If
                    Dim Client As String = ""
                    Dim Usr As User = FindIndexCore.FindUSRindexFromShortGUID(Rec.user_name, -1, False, False)
                    If Not IsNothing(Usr) Then Client = Usr.Autorize.Client
                    Dim MyItem As New ListViewItem(CStr(Rec.moneytime))
                    MyItem.SubItems.AddRange(New String() {Client, CStr(Math.Round(Rec.actball, 2, MidpointRounding.AwayFromZero)), Rec.actionsubid, Rec.actionsubsubid, CStr(Rec.actionid), CStr(Rec.uid), ""})
                    MyItem.Tag = Rec
                    MoneyBillingItems.Add(MyItem)
                Next
            End If
            ReDim MoneyBillingIndixies(MoneyBillingItems.Count - 1)
            For i As Integer = 0 To MoneyBillingItems.Count - 1
                MoneyBillingIndixies(i) = i
            Next
            MoneyBillingItems2 = Totals()
            BillingList.VirtualListSize = MoneyBillingItems.Count + MoneyBillingItems2.Count
            BillingList.Refresh()
            ' The count of payments, hidden by HideTimer.
            MyProgress.Text = String.Format(Strings(421), MoneyBillingItems.Count)
            HideTimer.Enabled = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ToolStripButton3.Enabled = True
        Cursor = Cursors.Default
        SearchBOX.Visible = True
    End Sub

    ''' <summary>
    ''' The rows under the payments (as the server's console lists them): the period's total and
    ''' each cashier's cash payments (actionid 1, the cashier's GUID in actionsubid).
    ''' </summary>
    Private Function Totals() As List(Of ListViewItem)
        Dim Recs = MoneyBillingItems.ConvertAll(Function(I) DirectCast(I.Tag, Settings.Money_DB))
        Dim L As New List(Of ListViewItem) From {New ListViewItem(Strings(424)) With {.Font = New Font(BillingList.Font, FontStyle.Bold)}}
        L.Add(New ListViewItem({Strings(425), "", CStr(Math.Round(Recs.Sum(Function(R) CDec(R.actball)), 2, MidpointRounding.AwayFromZero))}))
        For Each C In MyParams.CashiersList.ToArray
            Dim Own = Recs.FindAll(Function(R) R.actionid = 1 And R.actionsubid = CStr(C.GUID))
            If Own.Count > 0 Then L.Add(New ListViewItem({"   " & C.CashierLogin & ":", "", CStr(Math.Round(Own.Sum(Function(R) CDec(R.actball)), 2, MidpointRounding.AwayFromZero))}))
        Next
        Return L
    End Function

    Private Sub BillingList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles BillingList.RetrieveVirtualItem
        If e.ItemIndex < MoneyBillingItems.Count Then
            e.Item = MoneyBillingItems(MoneyBillingIndixies(e.ItemIndex))
        Else
            e.Item = MoneyBillingItems2(e.ItemIndex - MoneyBillingItems.Count)
        End If
    End Sub

    ''' <summary>
    ''' The clients list: the window's clients by name, each row's Tag the User or MoneyAccountInfo
    ''' that the add-payment and top-up items take.
    ''' </summary>
    Private Sub UsrList2_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Dim Row As Object = ClientsList(e.ItemIndex)
        If TypeOf Row Is User Then
            e.Item = New ListViewItem(DirectCast(Row, User).Autorize.Client, 0) With {.Tag = Row}
        Else
            e.Item = New ListViewItem(DirectCast(Row, MoneyAccountInfo).Name, 2) With {.Tag = Row}
        End If
    End Sub

    ''' <summary>
    ''' The filters' lists, empty, the text boxes at a date's width; the period at the window's
    ''' start (the server's default ranges: the second for several or all clients, the first for
    ''' one; else from the first day of last month) up to tomorrow, then its payments.
    ''' </summary>
    Private Sub MoneyBilling_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        KassirsList = New List(Of Long) : TarifsList = New List(Of Long) : GroupsList = New List(Of Long) : ServicesList = New List(Of Long)
        OnlyServices = New List(Of Long) : PluginsInFilter = New List(Of Byte)
        ' Mono lays a tool strip's text box out at its text box's least size (1 point here): the
        ' boxes are given the width of a date.
        For Each Box As ToolStripTextBox In {DataText1, DataText2, SearchBOX}
            Box.TextBox.MinimumSize = New Size(110, 0)
        Next
        Dim Start As Date = If(AllClients.Checked OrElse IsNothing(ClientsList) OrElse ClientsList.Count > 1, MyParams.MoneyStatDefDataRange2_1, MyParams.MoneyStatDefDataRange1_1)
        DataText1.Text = If(Start.Year > 1970, Start, Today.AddDays(0 - Today.Day + 1).AddMonths(-1))
        DataText2.Text = Today.AddDays(1)
        UsrList2.VirtualListSize = If(IsNothing(ClientsList), 0, ClientsList.Count)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The period menu: this hour, day, month, year, last year or all the time, then its payments.
    ''' </summary>
    Private Sub Period_Click(sender As Object, e As EventArgs) Handles ЗаЧасToolStripMenuItem.Click, ЗаСуткиToolStripMenuItem.Click, ЗаМесяцToolStripMenuItem.Click, ЗаГодToolStripMenuItem.Click, ЗаПрошлыйГодToolStripMenuItem.Click, ЗаВсёВремяToolStripMenuItem.Click
        Dim Year As Date = New Date(Today.Year, 1, 1), Month As Date = Today.AddDays(1 - Today.Day)
        Dim Range As Date() = If(sender Is ЗаЧасToolStripMenuItem, {Today.AddHours(Now.Hour), Today.AddHours(Now.Hour + 1)},
            If(sender Is ЗаСуткиToolStripMenuItem, {Today, Today.AddDays(1)}, If(sender Is ЗаМесяцToolStripMenuItem, {Month, Month.AddMonths(1)},
            If(sender Is ЗаГодToolStripMenuItem, {Year, Year.AddYears(1)}, If(sender Is ЗаПрошлыйГодToolStripMenuItem, {Year.AddYears(-1), Year}, {New Date(2010, 1, 1), Year.AddYears(2)})))))
        DataText1.Text = Range(0).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = Range(1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub SelectTimeInterval_ButtonClick(sender As Object, e As EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Corrects the selected payment (its date, sum and comment in EditMoneyStat) on the server
    ''' (CORRECT_PAYMENT, which writes it to moneys and, with the recalculation checked, the
    ''' client's balance), then reads the period again.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click, BillingList.DoubleClick
        Try
            If BillingList.SelectedIndices.Count <> 1 OrElse BillingList.SelectedIndices(0) >= MoneyBillingItems.Count Then Exit Sub
            Dim Row As ListViewItem = MoneyBillingItems(MoneyBillingIndixies(BillingList.SelectedIndices(0)))
            Dim Rec As Settings.Money_DB = Row.Tag
            Dim Usr As User = FindIndexCore.FindUSRindexFromShortGUID(Rec.user_name, -1, False, False)
            If IsNothing(Usr) Then Exit Sub
            Using F As New EditMoneyStat
                F.Label3.Text = Strings(448) & ", " & MyParams.CurrencyName & ":"
                F.Data1.Text = Row.Text : F.Data1.Tag = Row.Text
                F.Summ.Text = Row.SubItems(2).Text : F.Summ.Tag = Row.SubItems(2).Text
                F.Comment.Text = Rec.actionsubsubid
                Do
                    If F.ShowDialog <> DialogResult.OK Then Exit Sub
                    If IsNumeric(F.Summ.Text) AndAlso IsDate(F.Data1.Text) Then Exit Do
                    MsgBox(Strings(453), MsgBoxStyle.Exclamation)
                Loop
                CorrectPayment(CStr(Rec.uid), Usr, {F.Summ.Text, F.Summ.Tag, Nothing, Nothing, Nothing, CDate(F.Data1.Text), CDate(F.Data1.Tag), Rec.actionsubsubid, F.Comment.Text}, F.ReCalcBallance.Checked)
            End Using
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The cashiers' button lists the cashiers (KassirContext); the reset button beside it drops the
    ''' cashiers chosen there.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        KassirContext.Show(Button4, 0, Button4.Height)
    End Sub

    Private Sub KassirContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles KassirContext.Opening
        KassirContext.Items.Clear()
        For Each C In MyParams.CashiersList.ToArray
            Dim Item = CType(KassirContext.Items.Add(C.CashierLogin, Nothing, AddressOf Kassir_Click), ToolStripMenuItem)
            Item.Tag = C.GUID
            Item.Checked = KassirsList.Contains(C.GUID)
        Next
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        KassirsList.Clear()
        ToolStripButton3_Click(Me, Nothing)
    End Sub

End Class
