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

            ' The fifth column lands in the record's actball field: here it carries the payment sum.
            Ret = WaitBGsql_Money(New SQL_BG(SQLobj, "SELECT `user_name`, `moneytime`, `actionid`, `actionsubid`, `cash`, `uid`, `actionsubsubid` FROM `moneys` ORDER BY `moneytime`;", Me), True, Me, MyProgress)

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
            BillingList.VirtualListSize = MoneyBillingItems.Count
            BillingList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ToolStripButton3.Enabled = True
        Cursor = Cursors.Default
        SearchBOX.Visible = True
    End Sub

    Private Sub BillingList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles BillingList.RetrieveVirtualItem
        e.Item = MoneyBillingItems(MoneyBillingIndixies(e.ItemIndex))
    End Sub

End Class
