' Handlers for the money billing window's context menus, its client list, and its filter and reset
' buttons. Selections in UsrList2 (row Tags are User or MoneyAccountInfo) and in BillingList
' (sub-item 1 holds a client key resolved by FindUSRindexI, the Tag holds a Money_DB record)
' become lists of users, accounts or indices. Those lists go to dialogs or to MainFRM. Filter
' state lives in shared fields such as ShowTurbo, PluginsInFilter, OnlyServices and KassirsList,
' and handlers that change it finish by calling ToolStripButton3_Click. MenuForm popups are shown
' modelessly, waited on with a Sleep/DoEvents loop until hidden, and then their checked items are
' read back.
Imports MellaRio.Core
Imports System.ComponentModel
Imports System.Threading
Imports System.Text
Imports MessagingToolkit

Partial Public Class MoneyBilling
    Inherits Form

    ''' <summary>
    ''' One-shot timer: it disables itself first, so each Start gives exactly one pass that hides
    ''' the progress bar and brings the search box back.
    ''' </summary>
    Private Sub HideTimer_Tick(sender As Object, e As EventArgs) Handles HideTimer.Tick
        Try
            HideTimer.Enabled = False
            MyProgress.Visible = False
            MyProgress.Text = ""
            SearchBOX.Visible = True
            ' Reruns the search from one before the current match, but only when the box holds
            ' real text rather than the placeholder Strings(127).
            If SearchBOX.Text <> Strings(127) And SearchBOX.Text.ToString.Length > 0 Then MakeSearch(CurFindedPos - 1)
            ' Date.MaxValue in LastCP means no cursor restore is pending. A pending restore runs
            ' only once more than 355 ms have passed since LastCP. The sentinel is reset before
            ' the cursor jumps back to PrevCP.
            If LastCP <> Date.MaxValue Then
                If (Now - LastCP).TotalMilliseconds > 355 Then
                    LastCP = Date.MaxValue
                    Cursor.Position = PrevCP
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub

    ''' <summary>
    ''' Opens the MoneyOrDays dialog for every selected UsrList2 row. Money accounts go to
    ''' SelectedMoneyAccounts. Any other Tag is cast to User and stored twice: as the object and as
    ''' its Autorize.Client name. A Tag of another type makes the cast throw, and the Catch logs it.
    ''' </summary>
    Private Sub ПополнитьБалансToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem.Click
        Try
            Dim MyMoneyOrDays As New MoneyOrDays
            MyMoneyOrDays.MoneyAccountMode = True
            Dim SelectedItems As Integer() = New Integer(UsrList2.SelectedIndices.Count - 1) {}
            UsrList2.SelectedIndices.CopyTo(SelectedItems, 0)
            Dim hasMoneyAccount As Boolean = False
            MyMoneyOrDays.SelectedUsers = New List(Of String)
            MyMoneyOrDays.SelectedUsers2 = New List(Of User)
            Dim NamesStr As New StringBuilder
            For i As Integer = 0 To SelectedItems.Length - 1
                If TypeOf UsrList2.Items(SelectedItems(i)).Tag Is MoneyAccountInfo Then
                    Dim selectedMoneyAccount As MoneyAccountInfo = DirectCast(UsrList2.Items(SelectedItems(i)).Tag, MoneyAccountInfo)
                    NamesStr.Append(selectedMoneyAccount.Name & ", ")
                    MyMoneyOrDays.SelectedMoneyAccounts.Add(selectedMoneyAccount)
                    hasMoneyAccount = True
                Else
                    MyMoneyOrDays.SelectedUsers2.Add(DirectCast(UsrList2.Items(SelectedItems(i)).Tag, User))
                    MyMoneyOrDays.SelectedUsers.Add(DirectCast(UsrList2.Items(SelectedItems(i)).Tag, User).Autorize.Client)
                    NamesStr.Append(DirectCast(UsrList2.Items(SelectedItems(i)).Tag, User).Autorize.Client & ", ")
                End If
            Next
            ' Names are joined as "name, ", and Mid drops the final two characters. For example,
            ' "Ann, Bob, " (10 chars) becomes "Ann, Bob". The menu item is enabled only when
            ' something is selected, so the string is never empty here.
            MyMoneyOrDays.Text = Strings(688) & " - " & Mid(NamesStr.ToString, 1, NamesStr.ToString.Length - 2)
            MyMoneyOrDays.Comment = MyParams.DefComment
            ' A single money account in the selection locks the dialog to plain money top-up: the
            ' money option is forced on, and the day, month, SMS, receipt and start-date options
            ' are disabled for the whole batch, users included.
            If hasMoneyAccount Then
                MyMoneyOrDays.MoneyBox.Checked = True
                MyMoneyOrDays.MoneyBox.Enabled = False
                MyMoneyOrDays.DayBox.Enabled = False
                MyMoneyOrDays.DaysToDays.Enabled = False
                MyMoneyOrDays.DaysToMoney.Enabled = False
                MyMoneyOrDays.EndOfMonth.Enabled = False
                MyMoneyOrDays.NoSendSMS.Enabled = False
                MyMoneyOrDays.NoSendSMS.Enabled = False
                MyMoneyOrDays.PrintReceiptCheck.Enabled = False
                MyMoneyOrDays.StartOn1st.Enabled = False
            End If
            ' ShowDialog is modal, so the dialog is disposed only after it closes.
            MyMoneyOrDays.ShowDialog()
            MyMoneyOrDays.Dispose()
            MyMoneyOrDays = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps ContextMenuStrip1 in step with the selection. Enabled follows whether anything is
    ''' selected, while Available (shown at all) combines the CheckHide setting with the cashier's
    ''' permission.
    ''' </summary>
    Private Sub UsrList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UsrList2.SelectedIndexChanged
        Try
            Dim isSelected As Boolean = UsrList2.SelectedIndices.Count > 0
            УдалитьИзОтчётаToolStripMenuItem.Enabled = isSelected
            ПополнитьБалансToolStripMenuItem.Enabled = isSelected
            РедактироватьToolStripMenuItem.Enabled = isSelected
            ' ToolStripMenuItem12 depends only on the first selected row: it is off when that row
            ' is a money account. In AllClients mode it is left untouched, because the whole strip
            ' is disabled below.
            If Not AllClients.Checked Then
                If UsrList2.SelectedIndices.Count > 0 Then
                    If TypeOf UsrList2.Items(UsrList2.SelectedIndices(0)).Tag Is MoneyAccountInfo Then
                        ToolStripMenuItem12.Enabled = False
                    Else
                        ToolStripMenuItem12.Enabled = isSelected
                    End If
                Else
                    ToolStripMenuItem12.Enabled = False
                End If
            End If
            ContextMenuStrip1.Enabled = Not AllClients.Checked
            РедактироватьToolStripMenuItem.Available = CheckHide("EditClientMenu") And CheckPermission(CashierPermission.EditClient)
            ПополнитьБалансToolStripMenuItem.Available = CheckHide("AddCashMenu") And CheckPermission(CashierPermission.ChangeBallance)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first selected row decides the path. A money account opens MoneyAccountsFRM and
    ''' calls its edit handler directly, without showing the form itself, and only that one account
    ''' is edited.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            If TypeOf UsrList2.Items(UsrList2.SelectedIndices(0)).Tag Is MoneyAccountInfo Then
                Dim MoneyForm As New MoneyAccountsFRM
                MoneyForm.DSTmoneyAcc = DirectCast(UsrList2.Items(UsrList2.SelectedIndices(0)).Tag, MoneyAccountInfo)
                MoneyForm.ИзменитьToolStripMenuItem_Click(Me, Nothing)
                MoneyForm.Dispose()
                MoneyForm = Nothing
            Else
                ' The UsrList2 row indices are looked up in ClientsList, and each User found there
                ' is translated to its position in UsersArray, which is what MainFRM.EditUSR
                ' takes. Rows that are not User are skipped.
                Dim SelectedItems As Integer() = New Integer(UsrList2.SelectedIndices.Count - 1) {}
                UsrList2.SelectedIndices.CopyTo(SelectedItems, 0)
                Dim SelectedIndexes As New List(Of Integer)
                For i As Integer = 0 To SelectedItems.Length - 1
                    If TypeOf ClientsList(SelectedItems(i)) Is User Then
                        SelectedIndexes.Add(UsersArray.IndexOf(DirectCast(ClientsList(SelectedItems(i)), User)))
                    End If
                Next
                MainFRM.EditUSR(SelectedIndexes.ToArray, True, True)
            End If
        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the selected BillingList rows to users through the client key in sub-item 1. Rows whose
    ''' key FindUSRindexI cannot resolve (-1) are skipped. A client on several selected rows is
    ''' added once per row.
    ''' </summary>
    Private Sub ПополнитьБалансToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem1.Click
        Try
            Dim SelectedItems As Integer() = New Integer(BillingList.SelectedIndices.Count - 1) {}
            BillingList.SelectedIndices.CopyTo(SelectedItems, 0)
            Dim UserArray As New List(Of User)
            Dim i2 As Integer
            For i As Integer = 0 To SelectedItems.Length - 1
                i2 = FindUSRindexI(BillingList.Items(SelectedItems(i)).SubItems(1).Text,,,)
                If i2 > -1 Then
                    UserArray.Add(UsersArray(i2))
                End If
            Next
            MainFRM.AddCashLocal(UserArray)
            ' The loop runs 101 times (i1 = 0..100) with 10 ms sleeps. It pumps messages for about
            ' a second after AddCashLocal before ToolStripButton3_Click rebuilds the list.
            Dim i1 = 0
            Do Until i1 > 100
                Thread.Sleep(10)
                Application.DoEvents()
                i1 += 1
            Loop
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try
    End Sub


    ''' <summary>
    ''' Same row-to-user resolution as the top-up item, but it collects UsersArray indices.
    ''' </summary>
    Private Sub РедактироватьКлиентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьКлиентаToolStripMenuItem.Click
        Try
            Dim SelectedItems As Integer() = New Integer(BillingList.SelectedIndices.Count - 1) {}
            BillingList.SelectedIndices.CopyTo(SelectedItems, 0)
            Dim UserArray As New List(Of Integer)
            Dim i2 As Integer
            For i As Integer = 0 To SelectedItems.Length - 1
                i2 = FindUSRindexI(BillingList.Items(SelectedItems(i)).SubItems(1).Text,,,)
                If i2 > -1 Then
                    UserArray.Add(i2)
                End If
            Next
            ' Invoke runs EditUSR on MainFRM's UI thread and blocks until it returns.
            MainFRM.Invoke(Sub() MainFRM.EditUSR(UserArray.ToArray, True, True))
        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button1_MouseDown(sender As Object, e As MouseEventArgs) Handles Button1.MouseDown

    End Sub

    ''' <summary>
    ''' Adds one payment record to every client currently listed, or to all clients in AllClients
    ''' mode. It requires ChangeBallance permission and a live secondary connection.
    ''' </summary>
    Private Sub ДобавитьПлатёжToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДобавитьПлатёжToolStripMenuItem.Click
        Try
            If Not CheckPermission(CashierPermission.ChangeBallance) Then Exit Sub
            ' SQLobj2 is recreated when missing or disconnected. If the new connection also fails,
            ' ToolStripButton3 is re-enabled, a warning is shown, and nothing is written.
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(, MyProgress, NowClosing, True)
                If Not SQLobj2.isConnected Then
                    ToolStripButton3.Enabled = True
                    GetYesOrNo(Strings(770), "", MsgBoxStyle.Exclamation, 3, False, System.Windows.Forms.DialogResult.OK)
                    Exit Sub
                End If
            End If
            Dim MyEditMoneyStat As New EditMoneyStat
            MyEditMoneyStat.ToolTip1.SetToolTip(MyEditMoneyStat.Summ, "")
            ' Data1.Tag keeps the original timestamp and Summ.Tag the original amount (0). The
            ' editable Text values are passed to InsertPayment alongside them.
            MyEditMoneyStat.Data1.Tag = Now
            MyEditMoneyStat.Data1.Text = Now
            MyEditMoneyStat.Label3.Text = Strings(448) & ", " & MyParams.CurrencyName & ":"
            MyEditMoneyStat.Summ.Text = 0
            MyEditMoneyStat.Summ.Tag = 0
            MyEditMoneyStat.Summ.Width = MyEditMoneyStat.Comment.Width
            MyEditMoneyStat.Comment.Text = Strings(456)
            MyEditMoneyStat.Comment.Visible = True
            MyEditMoneyStat.ReCalcBallance.Visible = True
            MyEditMoneyStat.Text = Strings(457)
' The Step12 label makes the dialog reappear after a non-numeric amount, until the input is
' numeric or the user cancels. Cancel jumps to Step1 at the end of the Try, so nothing is inserted
' and only the cursor reset runs.
Step12:     If MyEditMoneyStat.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If MyEditMoneyStat.Summ.Text.Length = 0 Then
                    MyEditMoneyStat.Summ.Text = 0
                End If
                If MyEditMoneyStat.Summ.Tag.ToString.Length = 0 Then
                    MyEditMoneyStat.Tag.Text = 0
                End If
                If Not IsNumeric(MyEditMoneyStat.Summ.Tag) Then MyEditMoneyStat.Summ.Tag = "0"
                If Not IsNumeric(MyEditMoneyStat.Summ.Text) Then
                    GetYesOrNo(Strings(453), "", MsgBoxStyle.Exclamation, 3, False, System.Windows.Forms.DialogResult.OK)
                    GoTo Step12
                End If
            Else
                GoTo Step1
            End If
            Dim StringUSR As New System.Text.StringBuilder
            ' The count in the confirmation is the number of rows in the virtual list, or the full
            ' UsersArray size when AllClients is checked.
            Dim Sosed As Integer = UsrList2.VirtualListSize
            If AllClients.Checked Then Sosed = UsersArray.Count
            If Not GetYesOrNo(String.Format(Strings(458), Sosed), "", MsgBoxStyle.OkCancel, -1, False, System.Windows.Forms.DialogResult.OK) Then
                Exit Sub
            End If
            ' Builds the target list as ids separated by "|": ShortGUID for users and GUID for
            ' money accounts. Rows 12 and 34 give "12|34|", which is trimmed to "12|34". In
            ' AllClients mode the list is the single value "-1".
            If Not AllClients.Checked Then
                For i = 0 To UsrList2.VirtualListSize - 1
                    Dim GUID As Int64 = -1
                    Dim CurItem As ListViewItem = UsrList2.Items(i)
                    If TypeOf CurItem.Tag Is User Then
                        GUID = DirectCast(CurItem.Tag, User).Autorize.ShortGUID
                    Else
                        GUID = DirectCast(CurItem.Tag, MoneyAccountInfo).GUID
                    End If
                    StringUSR.Append(GUID & "|")
                Next
            Else
                StringUSR.Append("-1")
            End If
            ' CDate and CSng convert the dialog text, so a date that does not parse throws here.
            ' The Catch logs it and no payment is written.
            InsertPayment(SQLobj, SQLobj2, StringUSR.ToString.TrimEnd("|"), MyEditMoneyStat.ReCalcBallance.Checked, CDate(MyEditMoneyStat.Data1.Text), CDate(MyEditMoneyStat.Data1.Tag), CSng(MyEditMoneyStat.Summ.Tag), CSng(MyEditMoneyStat.Summ.Text), MyEditMoneyStat.Comment.Text)
            MyEditMoneyStat.Dispose()
            MyEditMoneyStat = Nothing
            ToolStripButton3_Click(Me, Nothing)
            BillingList.Refresh()
Step1:
        Catch ex As Exception
            ErrorToLog(ex, , , True)
        End Try
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a checklist of the non-hidden MoneyColumns and blocks until the popup hides. Each item
    ''' carries its ColumnID in Tag and its ShowColumn state as the check. BackLink lets the popup
    ''' reach this form.
    ''' </summary>
    Sub ShowColumnSelector()
        Try
            ProcessChildColumns()
            Dim MenuCol As MenuForm = Nothing
            ' A preloaded MenuForm in Core.SlowForms_MenuForm is taken and the slot cleared, so
            ' each preloaded instance is used once. Otherwise a new one is created.
            If Not IsNothing(Core.SlowForms_MenuForm) Then
                MenuCol = Core.SlowForms_MenuForm
                Core.SlowForms_MenuForm = Nothing
            Else
                MenuCol = New MenuForm
            End If
            Dim list As New List(Of ListViewItem)
            Dim maxwidth As Integer = 1
            Dim fontWidth As Single = 8.5
            MenuCol.Label12.Visible = False
            MenuCol.Label1.Visible = False
            MenuCol.DownDiv = 24
            MenuCol.BackLink = Me
            MenuCol.MenuList.BeginUpdate()
            Dim counter As Integer = 0
            For Each item In MyParams.MoneyColumns
                If Not item.HiddenColumn Then
                    Dim mitem As New ListViewItem(item.Text)
                    ' The first visible column is drawn gray. counter counts only visible columns,
                    ' so this is not necessarily MoneyColumns(0).
                    If counter = 0 Then mitem.ForeColor = Color.DarkGray
                    If (mitem.Text.Length * fontWidth) > maxwidth Then maxwidth = mitem.Text.Length * fontWidth
                    mitem.Checked = item.ShowColumn
                    mitem.ImageIndex = 98
                    mitem.Tag = item.ColumnID
                    list.Add(mitem)
                    counter += 1
                End If
            Next
            MenuCol.Items.AddRange(list)
            MenuCol.MenuList.SmallImageList = Nothing
            MenuCol.MenuList.EndUpdate()
            MenuCol.ProcessSize(False)
            MenuCol.Show()
            ' A random 10-digit title gives AppActivate a unique window caption to bring the popup
            ' to the front.
            MenuCol.Text = GetRandomString(10, New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AppActivate(MenuCol.Text)
            ' Busy-waits with DoEvents until the popup hides itself, so the popup stays responsive
            ' while this method does not return.
            Do While MenuCol.Visible
                Thread.Sleep(1)
                Application.DoEvents()
            Loop
        Catch ex As Exception
            ErrorToLog(ex, , True)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the BillingList menu items by selection and permission. A right-click on the header
    ''' strip opens the column selector instead.
    ''' </summary>
    Private Sub ContextMenuStrip2_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip2.Opening
        Try
            ' The cursor position relative to the form, minus 3, is stored for
            ' GetColomnIndexFromCord's hit test.
            MouseClickX = Cursor.Position.X - Left - 3
            MouseClickY = Cursor.Position.Y - Top - 3
            ПечататьЧекToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration) Or BillingList.SelectedIndices.Count = 0
            БизнесРуToolStripMenuItem.Enabled = MyParams.UseBusinessRU
            InitproruToolStripMenuItem.Enabled = MyParams.UseInitPRO
            КИТОнлайнToolStripMenuItem.Enabled = MyParams.UseKITonline
            ToolStripMenuItem14.Enabled = MyParams.UseKITterminalFA
            MyDATAToolStripMenuItem.Enabled = MyParams.UseGreeceGovFiscalize
            МодульКассаToolStripMenuItem.Enabled = MyParams.UseModulKassa
            ' For one selected row the receipt item also needs the right record. And binds tighter
            ' than Or, so it stays enabled when (sum >= 0.01 and actionid = 1) or when actionid =
            ' 3. For example, 500 with action 1, or 0 with action 3, keeps it on. Spaces are
            ' removed from the sum text first, so "1 250" parses as 1250. Parse errors are
            ' swallowed.
            If BillingList.SelectedIndices.Count = 1 Then
                Try
                    Dim item As ListViewItem = BillingList.Items(BillingList.SelectedIndices(0))
                    Dim user As User = Nothing
                    Dim uindex As Integer = FindUSRindexI(item.SubItems(1).Text)
                    If uindex > -1 Then user = UsersArray(uindex)
                    Dim mrec As Money_DB = item.Tag
                    Dim summ As Decimal = CDec(BillingList.Items(BillingList.SelectedIndices(0)).SubItems(2).Text.Replace(" ", ""))
                    If Not (summ >= 0.01 And mrec.actionid = 1 Or mrec.actionid = 3) Then
                        ПечататьЧекToolStripMenuItem.Enabled = False
                    End If
                Catch : End Try
            End If
            ' GetWindowRect gives BillingList's screen rectangle. A cursor within its top 24
            ' pixels (0..23) counts as a header click: the menu is cancelled, the column under the
            ' click is recorded, the selector opens, and the enabling below is skipped.
            Dim myRect As New Rectangle
            GetWindowRect(BillingList.Handle, myRect)
            Dim controlX As Single = Cursor.Position.X - myRect.X
            Dim controlY As Single = Cursor.Position.Y - myRect.Y
            If controlY >= 0 And controlY <= 23 Then
                Try
                    If Not IsNothing(e) Then
                        e.Cancel = True
                        CurColumnIndex = GetColomnIndexFromCord()
                        ShowColumnSelector()
                        Exit Sub
                    End If
                Catch
                End Try
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
        ' Runs in its own Try so a failure above does not leave these items in a stale state.
        Try
            ToolStripMenuItem1.Enabled = (BillingList.SelectedIndices.Count > 0)
            ПерейтиКАбонентамToolStripMenuItem.Enabled = (BillingList.SelectedIndices.Count > 0)
            ToolStripMenuItem2.Enabled = ToolStripMenuItem1.Enabled
            ВExcelToolStripMenuItem.Enabled = ToolStripMenuItem1.Enabled
            ПополнитьБалансToolStripMenuItem1.Enabled = ToolStripMenuItem1.Enabled
            РедактироватьКлиентаToolStripMenuItem.Enabled = ToolStripMenuItem1.Enabled
            ToolStripMenuItem8.Enabled = ToolStripMenuItem1.Enabled
            РедактироватьАктуальныйБалансToolStripMenuItem.Visible = EditActBallance
            ToolStripMenuItem10.Enabled = (BillingList.SelectedIndices.Count > 0)
            РаспечататьКвитанциюToolStripMenuItem.Enabled = (BillingList.SelectedIndices.Count > 0)
            КопироватьВБуферToolStripMenuItem.Enabled = (BillingList.SelectedIndices.Count > 0)
            ' These lines only narrow: an item already disabled by selection stays disabled, and
            ' an enabled one is turned off if the permission is missing.
            If ToolStripMenuItem1.Enabled Then ToolStripMenuItem1.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
            If РедактироватьАктуальныйБалансToolStripMenuItem.Enabled Then РедактироватьАктуальныйБалансToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
            If ToolStripMenuItem2.Enabled Then ToolStripMenuItem2.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
            If ДобавитьПлатёжToolStripMenuItem.Enabled Then ДобавитьПлатёжToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditMoneyStat)
            If ПополнитьБалансToolStripMenuItem1.Enabled Then ПополнитьБалансToolStripMenuItem1.Enabled = CheckPermission(CashierPermission.ChangeBallance)
            If РедактироватьКлиентаToolStripMenuItem.Enabled Then РедактироватьКлиентаToolStripMenuItem.Enabled = CheckPermission(CashierPermission.EditClient)
            РедактироватьКлиентаToolStripMenuItem.Available = CheckHide("EditClientMenu") And CheckPermission(CashierPermission.EditClient)
            ПополнитьБалансToolStripMenuItem1.Available = CheckHide("AddCashMenu") And CheckPermission(CashierPermission.ChangeBallance)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the display position of the column under the stored click point. Display position,
    ''' not creation order, is used so reordered columns map correctly. It returns 0 when the hit
    ''' test finds no row or fails, so 0 also stands for unknown.
    ''' </summary>
    Public Function GetColomnIndexFromCord() As Integer
        Try
            Dim SecondColumnWidth As Integer = 0
            If BillingList.VirtualListSize > 0 Then
                SecondColumnWidth = BillingList.Items(0).SubItems(0).Bounds.Location.X
            End If
            Dim myHtest As ListViewHitTestInfo = BillingList.HitTest(MouseClickX, MouseClickY)
            If Not IsNothing(myHtest) Then
                If IsNothing(myHtest.Item) Then Return 0
                Dim c1 As ColumnHeader = BillingList.Columns(myHtest.Item.SubItems.IndexOf(myHtest.SubItem))
                Dim displayIndex As Integer = c1.DisplayIndex
                Return displayIndex
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorToLog(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Opens the filter popup. DisableALL(1) and DisableALL(0) bracket it on every path except an
    ''' exception.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            DisableALL(1)
            Dim MenuMF As MenuForm = Nothing
            If Not IsNothing(Core.SlowForms_MenuForm) Then
                MenuMF = Core.SlowForms_MenuForm
                Core.SlowForms_MenuForm = Nothing
            Else
                ' A new MenuForm gets MenuForm_Load run by hand before its image list and items
                ' are used. A preloaded one is used as it is.
                MenuMF = New MenuForm
                MenuMF.MenuForm_Load(Nothing, Nothing)
            End If
            MenuMF.MenuList.BeginUpdate()
            'старт
            Dim FilterList As New List(Of String) From {Strings(986), Strings(992)}
            Dim pp As List(Of Core.Plugin) = Core.GetPayPlugins(True, True, MenuMF, -1, Nothing)
            Dim imageItemBegin As Integer = MenuMF.ImageList1.Images.Count
            ' Item layout: 0 is turbo, 1 is promised pay, then one item per pay plugin, then six
            ' fixed toggles starting at foundedPCBlock, then services. foundedPCBlockStart is
            ' always 1. With 3 plugins, the plugins sit at 2..4, foundedPCBlock is 5, the toggles
            ' are 5..10, and services start at 11.
            Dim foundedPCBlockStart As Integer = FilterList.Count - 1
            For Each item As Core.Plugin In pp
                FilterList.Add(item.Name)
                ' Plugin icons are appended after the existing images, so plugin k gets image
                ' imageItemBegin + k (set at the loop below).
                MenuMF.ImageList1.Images.Add(item.PluginIcon)
            Next
            'конец
            Dim foundedPCBlock As Integer = FilterList.Count
            FilterList.AddRange(New String() {Strings(499), Strings(1837), Strings(500), Strings(799), Strings(1146), Strings(914)})
            For Each item As String In FilterList
                Dim itm As New ListViewItem(item, 1)
                MenuMF.Items.Add(itm)
            Next
            MenuMF.Items(0).ImageIndex = 19
            MenuMF.Items(1).ImageIndex = 20
            MenuMF.Items(foundedPCBlock + 2).ImageIndex = 25
            MenuMF.Items(foundedPCBlock + 3).ImageIndex = 8
            MenuMF.Items(foundedPCBlock + 5).ImageIndex = 32
            MenuMF.Items(0).Checked = ShowTurbo
            MenuMF.Items(1).Checked = ShowPromisedPay
            MenuMF.Items(foundedPCBlock + 0).Checked = HideAbonPlat
            MenuMF.Items(foundedPCBlock + 1).Checked = HidePortPlat
            MenuMF.Items(foundedPCBlock + 2).Checked = OnlyReplenishment
            MenuMF.Items(foundedPCBlock + 3).Checked = ShowChangeTarif
            MenuMF.Items(foundedPCBlock + 4).Checked = Planned
            MenuMF.Items(foundedPCBlock + 5).Checked = ShowServices
            For i2 As Integer = 0 To MyParams.ClientServices.Count - 1
                Dim SIn As CustomServiceInfo = MyParams.ClientServices(i2)
                Dim lvItem As New ListViewItem(SIn.Name, 29) With {.Tag = SIn.GUID}
                lvItem.Checked = OnlyServices.IndexOf(SIn.GUID) > -1
                MenuMF.Items.Add(lvItem)
            Next
            ' Item i corresponds to plugin i - 2. It is checked when that plugin's ID is already
            ' in PluginsInFilter.
            For i As Integer = (foundedPCBlockStart + 1) To (foundedPCBlockStart + pp.Count)
                MenuMF.Items(i).Checked = PluginsInFilter.IndexOf(pp((i - (foundedPCBlockStart + 1))).ID) > -1
                MenuMF.Items(i).ImageIndex = (imageItemBegin + i - (foundedPCBlockStart + 1))
            Next
            MenuMF.MenuList.EndUpdate()
            MenuMF.Show()
            MenuMF.Text = Core.GetRandomString(10, New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
            AppActivate(MenuMF.Text)
            Do While MenuMF.Visible
                Thread.Sleep(1)
                Application.DoEvents()
            Loop
            ' Closing without confirming keeps every filter unchanged. The buttons are redrawn and
            ' the list is not reloaded.
            If Not MenuMF.Clicked Then
                ProcessFilterButtons()
                MenuMF.Close()
                DisableALL(0)
                Exit Sub
            End If
            PluginsInFilter.Clear()
            ' Same index mapping as above, seen from the other side: item i + 1 is plugin i - 1,
            ' so item 2 is plugin 0.
            For i As Integer = foundedPCBlockStart To (foundedPCBlockStart + pp.Count - 1)
                If MenuMF.Items(i + 1).Checked Then PluginsInFilter.Add(pp(i - foundedPCBlockStart).ID)
            Next
            ShowTurbo = MenuMF.Items(0).Checked
            ShowPromisedPay = MenuMF.Items(1).Checked
            HideAbonPlat = MenuMF.Items(foundedPCBlock + 0).Checked
            HidePortPlat = MenuMF.Items(foundedPCBlock + 1).Checked
            OnlyReplenishment = MenuMF.Items(foundedPCBlock + 2).Checked
            ShowChangeTarif = MenuMF.Items(foundedPCBlock + 3).Checked
            Planned = MenuMF.Items(foundedPCBlock + 4).Checked
            ShowServices = MenuMF.Items(foundedPCBlock + 5).Checked
            OnlyServices.Clear()
            ' Services are recognised by image index 29 rather than by position. The fixed items
            ' use other images (19, 20, 25, 8, 32, 1), and the service GUIDs come back from Tag.
            For i As Integer = 0 To MenuMF.Items.Count - 1
                If MenuMF.Items(i).Checked AndAlso MenuMF.Items(i).ImageIndex = 29 Then
                    OnlyServices.Add(MenuMF.Items(i).Tag)
                End If
            Next
            ProcessFilterButtons()
            ToolStripButton3_Click(Me, Nothing)
            MenuMF.Close()
            DisableALL(0)
            MenuMF.Dispose()
            MenuMF = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears every filter flag, the service list and the plugin list, then reloads. The cashier
    ''' selection in KassirsList is kept.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ShowTurbo = False
        ShowPromisedPay = False
        ShowChangeTarif = False
        ShowServices = False
        OnlyServices.Clear()
        Planned = False
        PluginsInFilter.Clear()

        HideAbonPlat = False
        HidePortPlat = False
        OnlyReplenishment = False

        ToolStripButton3_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Checking a cashier (the item's Tag is his GUID) also clears the turbo, promised-pay and
    ''' subscription/port filters.
    ''' </summary>
    Private Sub Kassir_Click(sender As Object, e As EventArgs)
        ' The handler flips Checked itself, then adds the item's Tag to KassirsList or removes it,
        ' so repeated clicks alternate.
        sender.checked = Not sender.checked
        If sender.checked Then
            KassirsList.Add(sender.Tag)
            ShowTurbo = False
            ShowPromisedPay = False
            HideAbonPlat = False
            HidePortPlat = False
        Else
            KassirsList.Remove(sender.Tag)
        End If
        ' When any cashier is selected, Button4 narrows to make room for Button3. The widths are
        ' scaled by DPI_Scale: at 1.5 the width is CInt(144*1.5) = 216 with a selection and
        ' CInt(178*1.5) = 267 without one.
        If KassirsList.Count > 0 Then
            Button4.Width = CInt(144 * DPI_Scale)
            Button3.Visible = True
        Else
            Button4.Width = CInt(178 * DPI_Scale)
            Button3.Visible = False
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub
End Class
