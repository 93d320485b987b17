' Adds a pin-on-top toggle to the caption of the billing form and holds the form's list, payment
' and filter handlers. WndProc turns the coordinates in LParam into window-relative points and
' tests them against _buttPosition, whose location DrawButton recalculates on every draw, so hit
' tests depend on an earlier draw. When desktop composition is on, DrawButton hosts an
' ActiveButton in an ActiveMenu instead, and the TopMostButton handlers drive it. Load fills
' PluginsFilter with one flag per pay plugin, and Button1_Click_1 reads and writes those flags by
' position; the list handlers pass selections to MainFRM and then refresh through
' ToolStripButton3_Click.
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits Form

    ''' <summary>
    ''' Handles a small set of message numbers itself and passes the rest to the base handler.
    ''' _buttState carries the pressed state from one message to the next, so a press on the button
    ''' followed by a release on the button is what toggles TopMost.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error Resume Next
        Dim _rect As New Rectangle
        ' The window rectangle is in screen coordinates, and the cases below subtract its corner
        ' so the points can be compared with _buttPosition, which DrawButton sets relative to the
        ' window.
        GetWindowRect(m.HWnd, _rect)
        Dim _x, _y As Integer
        Select Case m.Msg
            ' The base handler draws its part first, then the button is drawn over it, and the
            ' result is set to zero.
            Case 133, 10
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                m.Result = IntPtr.Zero

            ' This case keeps the base result and only redraws the button after the base handler
            ' has drawn.
            Case 134
                MyBase.WndProc(m)
                DrawButton(m.HWnd)

            Case 160
                ' Shifting left and then right by 16 sign-extends the low word, so x can be
                ' negative; the high word becomes y. For example, LParam &H00C80064 gives x=100
                ' and y=200, and with Left=50 and Top=180 the window-relative point is (50, 20).
                _x = CInt(m.LParam) << 16 >> 16
                _y = CInt(m.LParam) >> 16
                _x -= _rect.Left
                _y -= _rect.Top
                MyBase.WndProc(m)
                If _buttPosition.Contains(New Point(_x, _y)) Then
                    ' NeedToReShowToolTip is cleared here, and ToolTipTimer_Tick sets it again
                    ' after 3330 ms, so the tooltip opens at most once per interval while the
                    ' pointer stays over the button.
                    If NeedToReShowToolTip Then
                        ToolTip2.Show(Strings(363), ButtonForCaptionTool, New Point(_x, 20), 3333)
                        ToolTipTimer.Interval = 3330
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If
                End If
                ' Moving off the button while it is pressed drops the pressed look, so a later
                ' release elsewhere does not toggle TopMost.
                If Not _buttPosition.Contains(New Point(_x, _y)) AndAlso _buttState = ButtonState.Pushed Then
                    _buttState = ButtonState.Normal
                    DrawButton(m.HWnd)
                End If

            Case 161
                _x = CInt(m.LParam) << 16 >> 16
                _y = CInt(m.LParam) >> 16
                _x -= _rect.Left
                _y -= _rect.Top
                ' A press on the button is kept from the base handler, so the default handling of
                ' that press does not run there.
                If _buttPosition.Contains(New Point(_x, _y)) Then
                    _buttState = ButtonState.Pushed
                    DrawButton(m.HWnd)
                Else
                    MyBase.WndProc(m)
                End If

            Case 162
                _x = CInt(m.LParam) << 16 >> 16
                _y = CInt(m.LParam) >> 16
                _x -= _rect.Left
                _y -= _rect.Top
                ' The toggle happens only when the press also started on the button, because only
                ' case 161 sets Pushed.
                If _buttPosition.Contains(New Point(_x, _y)) AndAlso _buttState = ButtonState.Pushed Then
                    _buttState = ButtonState.Normal
                    TopMost = Not TopMost
                    DrawButton(m.HWnd)
                Else
                    MyBase.WndProc(m)
                End If

            Case 132
                _x = CInt(m.LParam) << 16 >> 16
                _y = CInt(m.LParam) >> 16
                _x -= _rect.Left
                _y -= _rect.Top
                ' For points on the button the message is answered with 18 and the base handler is
                ' skipped; any other point gets the default answer.
                If _buttPosition.Contains(New Point(_x, _y)) Then
                    m.Result = CType(18, IntPtr)
                Else
                    MyBase.WndProc(m)
                End If

            Case Else
                ' Every other message redraws the button first, so it stays visible after the base
                ' handler repaints.
                DrawButton(m.HWnd)
                MyBase.WndProc(m)
        End Select
    End Sub
    ''' <summary>
    ''' Draws through the whole-window device context so the image can sit in the caption, outside
    ''' the client area. The context is released after the Graphics object is disposed.
    ''' </summary>
    Private Sub DrawButton(ByVal hwnd As IntPtr)
        On Error Resume Next
        Dim hdc As IntPtr = Core.GetWindowDC(hwnd)
        ' Leaves room for three standard caption buttons to the right of the pin.
        Dim numberOfAddButtons As Integer = 3
        Dim x, y As Integer


        Using g As Graphics = Graphics.FromHdc(hdc)
            Dim heightOfCaption As Integer = Bounds.Height - ClientRectangle.Height
            ' Half of the width difference gives the thickness of one side border.
            Dim rightBorder As Integer = (Bounds.Width - ClientRectangle.Width) \ 2
            Dim _size As Size = New Point(16, 16)
            ' For example, a width of 800, caption buttons 36 wide and an 8-pixel border give x =
            ' 800 - 108 - 16 - 8 = 668.
            x = Bounds.Width - (numberOfAddButtons) * SystemInformation.CaptionButtonSize.Width - _size.Width - rightBorder
            ' The height difference also includes the bottom border. Assigning the Double result
            ' to an Integer rounds it: 39 - 16 = 23, and 23/2 = 11.5 becomes 12.
            y = (heightOfCaption - _size.Height) / 2
            ' WndProc reads this location for its hit tests, so the pin's position only follows a
            ' resize after the next draw.
            _buttPosition.Location = New Point(x, y)
            Dim AeroBackground As Boolean
            AeroBackground = False
            ' The composition query runs only when the major OS version is above 5; otherwise
            ' AeroBackground stays False and the image is painted directly.
            If Int(Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
                DwmIsCompositionEnabled(AeroBackground)
            End If
            If AeroBackground Then
                ' The button and menu are created only once, and the handlers are attached only
                ' while the menu is still empty, so later draws just swap the image to match
                ' TopMost.
                If IsNothing(HeaderButton) Then
                    HeaderButton = New TheCodeKing.ActiveButtons.Controls.ActiveButton
                    HeaderButton.FlatStyle = FlatStyle.Flat
                    HeaderButton.FlatAppearance.BorderSize = 0
                    HeaderButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton.FlatAppearance.MouseOverBackColor = Color.Transparent
                    MenuButtons = TheCodeKing.ActiveButtons.Controls.ActiveMenu.GetInstance(Me)
                End If
                If Not IsNothing(MenuButtons) Then
                    If TopMost Then
                        HeaderButton.Image = My.Resources.top3
                    Else
                        HeaderButton.Image = My.Resources.top
                    End If
                    If MenuButtons.Items.Count = 0 Then
                        MenuButtons.ToolTip.SetToolTip(HeaderButton, Strings(363))
                        MenuButtons.Items.Add(HeaderButton)
                        AddHandler HeaderButton.Click, AddressOf TopMostButton_Click
                        AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                        AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp
                        HeaderButton.Size = New Point(17, 17)
                        HeaderButton.Location = New Point(7, 1)
                    End If
                End If
            Else
                ' Four images cover pressed or released combined with on-top or not; the pressed
                ' ones are top2 and top4.
                If _buttState = ButtonState.Pushed Then
                    If TopMost Then
                        g.DrawImage(My.Resources.top4, x, y, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top2, x, y, 16, 16)
                    End If
                Else
                    If TopMost Then
                        g.DrawImage(My.Resources.top3, x, y, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top, x, y, 16, 16)
                    End If
                End If
            End If


        End Using
        Core.ReleaseDC(hwnd, hdc)
    End Sub


    ''' <summary>
    ''' Re-arms the tooltip that the pointer-move case in WndProc shows once and then turns off.
    ''' </summary>
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next 'для высоких разрешений задаем размеры формы прошлого сеанса

        ' A saved size is used only when both sides exceed 10. If both are within 50 pixels of the
        ' primary working area, the form is maximized instead; for example, a working area of
        ' 1920x1040 and a saved size of 1900x1030 give differences of 20 and 10, so the form is
        ' maximized.
        If MyParams.MoneyBillingSizeH > 10 And MyParams.MoneyBillingSizeW > 10 Then
            If Math.Abs(Screen.PrimaryScreen.WorkingArea.Width - MyParams.MoneyBillingSizeW) < 50 And _
               Math.Abs(Screen.PrimaryScreen.WorkingArea.Height - MyParams.MoneyBillingSizeH) < 50 Then
                Me.WindowState = FormWindowState.Maximized
            Else
                Me.Size = New Size(MyParams.MoneyBillingSizeW, MyParams.MoneyBillingSizeH)
            End If
        End If


        ' WndProc's hit tests use this fixed 16x16 size together with the location that DrawButton
        ' sets.
        _buttPosition.Size = New Point(16, 16)
        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick
        FilterTimer.Interval = 100
        FilterTimer.Enabled = True
        ProcessColumns()
        InitializeColumns()
        ' BaseStart records where the plugin icons begin in ImageList1, because they are appended
        ' after the built-in images.
        BaseStart = ImageList1.Images.Count
        PluginsFilter.Clear()
        ' PluginsFilter gets one False per pay plugin, in PluginsList order; Button1_Click_1
        ' relies on that same order and count.
        For Each plug In PluginsList
            If plug.PluginType = Plugin.PluginTypes.PayPlugin Then
                ImageList1.Images.Add(plug.PluginIcon)
                PluginsFilter.Add(False)
            End If
        Next
    End Sub
    Private Sub TopMostButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        TopMost = Not TopMost
    End Sub
    ''' <summary>
    ''' sender is late-bound, so this sets the image on whichever button raised the event, and On
    ''' Error swallows a sender without one.
    ''' </summary>
    Private Sub TopMostButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        If TopMost Then sender.image = My.Resources.top4 _
        Else sender.image = My.Resources.top2
    End Sub
    Private Sub TopMostButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If TopMost Then HeaderButton.Image = My.Resources.top3 _
        Else HeaderButton.Image = My.Resources.top
    End Sub

    ''' <summary>
    ''' Does nothing while AllClients is checked. Otherwise each selected row index is replaced by
    ''' its item's Tag before the values go to AddCashLocal. An empty selection produces a
    ''' zero-length array.
    ''' </summary>
    Private Sub ПополнитьБалансToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem.Click
        Try
            If AllClients.Checked Then Exit Sub
            Dim myarr(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(myarr, 0)
            For i As Integer = 0 To myarr.Length - 1
                myarr(i) = UsrList2.Items(myarr(i)).Tag
            Next
            MainFRM.AddCashLocal(myarr)
            ' Pumps messages for about a second (101 passes of 10 ms) before the list is
            ' refreshed.
            For i As Integer = 0 To 100
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            Next
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub UsrList2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UsrList2.SelectedIndexChanged
    End Sub
    Private Sub РедактироватьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            Dim myarr(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(myarr, 0)
            For i As Integer = 0 To myarr.Length - 1
                ' Maps a row index to a position in UsersArray through ClientsList, so the two
                ' lists must line up by row.
                myarr(i) = UsersArray.IndexOf(ClientsList(myarr(i)))
            Next
            MainFRM.EditUSR(myarr, True, False)
            Threading.Thread.Sleep(111)
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
    End Sub
    Private Sub ПополнитьБалансToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ПополнитьБалансToolStripMenuItem1.Click
        Try
            Dim myarr(BillingList.SelectedIndices.Count - 1) As Integer
            BillingList.SelectedIndices.CopyTo(myarr, 0)
            Dim aList As New List(Of Integer)
            For i As Integer = 0 To myarr.Length - 1
                ' Looks up the client by the text in column 1 of the billing row; rows with no
                ' match (-1) are skipped instead of being passed on.
                Dim idx As Integer = FindIndexCore.FindUSRindexI(BillingList.Items(myarr(i)).SubItems(1).Text, False, -1, False)
                If idx > -1 Then aList.Add(idx)
            Next
            MainFRM.AddCashLocal(aList.ToArray())
            For i As Integer = 0 To 100
                Threading.Thread.Sleep(10)
                Application.DoEvents()
            Next
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub РедактироватьКлиентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РедактироватьКлиентаToolStripMenuItem.Click
        Try
            Dim myarr(BillingList.SelectedIndices.Count - 1) As Integer
            BillingList.SelectedIndices.CopyTo(myarr, 0)
            Dim aList As New List(Of Integer)
            For i As Integer = 0 To myarr.Length - 1
                Dim idx As Integer = FindIndexCore.FindUSRindexI(BillingList.Items(myarr(i)).SubItems(1).Text, False, -1, False)
                If idx > -1 Then aList.Add(idx)
            Next
            MainFRM.EditUSR(aList.ToArray(), True, False)
            ToolStripButton3_Click(Me, Nothing)
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub Button1_MouseDown(sender As Object, e As MouseEventArgs) Handles Button1.MouseDown
    End Sub


    Private Sub ДобавитьПлатёжToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДобавитьПлатёжToolStripMenuItem.Click
        Try
            ' Reconnects when there is no second connection or it has dropped. If the reconnect
            ' fails, ToolStripButton3 is enabled again and the action stops with a warning.
            If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                SQLobj2 = GetNewSQLConnection(False, MyProgress)
                If Not SQLobj2.isConnected Then
                    ToolStripButton3.Enabled = True
                    MsgBox(Strings(770), MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End If
            ' The dialog is prefilled with the current time, a zero amount and a default comment
            ' before it is shown.
            Dim frm As New EditMoneyStat
            frm.ToolTip1.SetToolTip(frm.Summ, "")
            frm.Data1.Tag = Now()
            frm.Data1.Text = Now()
            frm.Label3.Text = Strings(448) & ", " & MyParams.CurrencyName & ":"
            frm.Summ.Text = 0
            frm.Summ.Tag = 0
            frm.Summ.Width = frm.Comment.Width
            frm.Comment.Text = Strings(456)
            frm.Comment.Visible = True
            frm.ReCalcBallance.Visible = True
            frm.Text = Strings(457)
            ' Repeats the dialog until the amount text is numeric. Cancelling disposes the form
            ' and leaves through Exit Try, which still resets the cursor.
            Do
                If (frm.ShowDialog() <> Windows.Forms.DialogResult.OK) Then frm.Dispose() : Exit Try
                If (frm.Summ.Text.Length = 0) Then frm.Summ.Text = 0
                If (frm.Summ.Tag.ToString.Length = 0) Then frm.Tag.Text = 0
                If Not IsNumeric(frm.Summ.Tag) Then frm.Summ.Tag = "0"
                If IsNumeric(frm.Summ.Text) Then Exit Do
                MsgBox(Strings(453), MsgBoxStyle.Exclamation)
            Loop
            ' The count shown in the confirmation is the number of visible rows, or the whole user
            ' list when AllClients is checked; it matches the set of users collected below.
            Dim abs As Integer = UsrList2.VirtualListSize
            If AllClients.Checked Then abs = Core.UsersArray.Count
            If MsgBoxResult.Ok <> MsgBox(String.Format(Strings(458), abs), MsgBoxStyle.OkCancel) Then frm.Dispose() : Exit Sub
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Dim perfCounter As Date = Now()
            Dim aList As New List(Of User)
            If Not AllClients.Checked Then
                For i As Integer = 0 To UsrList2.VirtualListSize - 1
                    ' Each visible row is resolved by its text; rows that resolve to Nothing get
                    ' no payment.
                    Dim us As User = FindIndexCore.FindUSRindex(UsrList2.Items(i).Text, False, -1, False)
                    If Not IsNothing(us) Then aList.Add(us)
                Next
            Else
                aList.AddRange(UsersArray)
            End If
            Core.InsertPayment(SQLobj, SQLobj2, aList, frm.ReCalcBallance.Checked, frm.Data1.Text, frm.Data1.Tag, frm.Summ.Tag, frm.Summ.Text, frm.Comment.Text, 0L)
            Dim ms As Integer = (Now() - perfCounter).TotalMilliseconds
            frm.Dispose()
            frm = Nothing
            ToolStripButton3_Click(Me, Nothing)
            BillingList.Refresh()
        Catch ex As Exception
            Core.ErrorToLog(ex, "", False, True)
        End Try
        ' Runs after both the success path and the caught-error path, so the wait cursor set above
        ' is always cleared.
        Cursor = Cursors.Default
    End Sub
    Private Sub ContextMenuStrip2_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
        ' Every item that works on billing rows follows this one, so they are all enabled only
        ' when at least one row is selected.
        ToolStripMenuItem1.Enabled = BillingList.SelectedIndices.Count > 0
        ToolStripMenuItem2.Enabled = ToolStripMenuItem1.Enabled
        ВExcelToolStripMenuItem.Enabled = ToolStripMenuItem1.Enabled
        ПополнитьБалансToolStripMenuItem1.Enabled = ToolStripMenuItem1.Enabled
        РедактироватьКлиентаToolStripMenuItem.Enabled = ToolStripMenuItem1.Enabled
        ToolStripMenuItem8.Enabled = ToolStripMenuItem1.Enabled
        РедактироватьАктуальныйБалансToolStripMenuItem.Visible = EditActBallance
    End Sub

    ''' <summary>
    ''' Opens a modeless filter menu and blocks by pumping messages until it hides, then copies the
    ''' checked states back to the filter fields only if the menu reports Clicked.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        DisableALL(1)
        Dim frm As New MenuForm
        frm.MenuList.BeginUpdate()
        Dim Plugins As New List(Of String)
        ' The fixed list has 29 entries, indexes 0 to 28, and the index-by-index image and
        ' checked-state assignments below depend on that order.
        Plugins.AddRange({Strings(986), Strings(992), Strings(498), "LiqPay", "Payeer", "Comepay", _
                          "Onpay", "Payplug", "Qiwi", Strings(1262), "Yandex.Money", Strings(1270), _
             "ROBOKASSA", "Krasplat", "NonStop", "pbkiosk.ru", "citypay.su", "easypay.ua", "city-pay.com.ua", _
                          "Privat24", "TelCell", "Email", "SMS", Strings(1243) & ".TV", Strings(499), Strings(500), _
                          Strings(799), Strings(914), Strings(1146)})
        Dim plugList As New List(Of Plugin)
        For Each plug In PluginsList
            If plug.PluginType = Plugin.PluginTypes.PayPlugin Then plugList.Add(plug)
        Next
        ' pLastIndex is the menu's image count before any plugin icons are added, so plugin item k
        ' gets image pLastIndex + k.
        Dim pLastIndex As Integer = frm.ImageList1.Images.Count
        ' lastIndex is 28, so plugin items start at index 29.
        Dim lastIndex As Integer = Plugins.Count - 1
        For Each plug In plugList
            Plugins.Add(plug.Name)
            frm.ImageList1.Images.Add(plug.PluginIcon)
        Next
        For Each item In Plugins
            Dim lvi As New ListViewItem(item, 1)
            frm.Items.Add(lvi)
        Next
        frm.Items(0).ImageIndex = 19
        frm.Items(1).ImageIndex = 20
        frm.Items(2).ImageIndex = 3
        frm.Items(3).ImageIndex = 4
        frm.Items(4).ImageIndex = 5
        frm.Items(5).ImageIndex = 6
        frm.Items(6).ImageIndex = 7
        frm.Items(7).ImageIndex = 23
        frm.Items(8).ImageIndex = 22
        frm.Items(9).ImageIndex = 45
        frm.Items(10).ImageIndex = 26
        frm.Items(11).ImageIndex = 46
        frm.Items(12).ImageIndex = 40
        frm.Items(13).ImageIndex = 27
        frm.Items(14).ImageIndex = 28
        frm.Items(15).ImageIndex = 30
        frm.Items(16).ImageIndex = 31
        frm.Items(17).ImageIndex = 33
        frm.Items(18).ImageIndex = 34
        frm.Items(19).ImageIndex = 35
        frm.Items(20).ImageIndex = 36
        frm.Items(21).ImageIndex = 39
        frm.Items(22).ImageIndex = 42
        frm.Items(23).ImageIndex = 44
        ' Items 24 and 25 keep image 1 from their constructor.
        frm.Items(26).ImageIndex = 25
        frm.Items(27).ImageIndex = 29
        frm.Items(28).ImageIndex = 32
        frm.Items(0).Checked = ShowTurbo
        frm.Items(1).Checked = ShowPromisedPay
        frm.Items(2).Checked = ShowCards.Checked
        frm.Items(3).Checked = ShowLiqPay.Checked
        frm.Items(4).Checked = ShowPayeer.Checked
        frm.Items(5).Checked = ShowComepay.Checked
        frm.Items(6).Checked = ShowOnpay.Checked
        frm.Items(7).Checked = ShowPayplug
        frm.Items(8).Checked = ShowQIWI
        frm.Items(9).Checked = ShowOSMP
        frm.Items(10).Checked = ShowYandex
        frm.Items(11).Checked = ShowTinkoff
        frm.Items(12).Checked = ShowRoboKassa
        frm.Items(13).Checked = ShowKrasplat
        frm.Items(14).Checked = ShowNonStop
        frm.Items(15).Checked = ShowCitypay
        frm.Items(16).Checked = ShowCitypaySU
        frm.Items(17).Checked = ShowEasyPayUA
        frm.Items(18).Checked = ShowCity24
        frm.Items(19).Checked = ShowPrivat24
        frm.Items(20).Checked = ShowTelCell
        frm.Items(21).Checked = ShowEmail
        frm.Items(22).Checked = ShowSMS
        frm.Items(23).Checked = ShowSmotreshka
        frm.Items(24).Checked = СкрытьАбонплатуToolStripMenuItem.Checked
        frm.Items(25).Checked = OnlyReplenishment
        frm.Items(26).Checked = ShowChangeTarif
        frm.Items(27).Checked = ShowServices
        frm.Items(28).Checked = Planned
        ' For example, with two plugins and pLastIndex 47, items 29 and 30 get images 47 and 48
        ' and take their checks from PluginsFilter(0) and PluginsFilter(1).
        For index As Integer = lastIndex + 1 To lastIndex + plugList.Count
            frm.Items(index).Checked = PluginsFilter(index - lastIndex - 1)
            frm.Items(index).ImageIndex = pLastIndex + index - lastIndex - 1
        Next
        frm.MenuList.EndUpdate()
        frm.Show()
        ' A random ten-digit title lets AppActivate find this exact window by its caption.
        frm.Text = Core.GetRandomString(10, {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}) '  Randomize Text
        AppActivate(frm.Text)
        Do While frm.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        ' Closing without a click keeps the current filters, but the filter buttons are still
        ' refreshed.
        If Not frm.Clicked Then
            ProcessFilterButtons()
            frm.Close()
            DisableALL(0)
            Exit Sub
        End If
        ' Same mapping as above, shifted by one: i=28 reads item 29 into PluginsFilter(0).
        For i As Integer = lastIndex To lastIndex + plugList.Count - 1
            PluginsFilter(i - lastIndex) = frm.Items(i + 1).Checked
        Next

        ShowTurbo = frm.Items(0).Checked
        ShowPromisedPay = frm.Items(1).Checked
        ShowCards.Checked = frm.Items(2).Checked
        ShowLiqPay.Checked = frm.Items(3).Checked
        ShowPayeer.Checked = frm.Items(4).Checked
        ShowComepay.Checked = frm.Items(5).Checked
        ShowOnpay.Checked = frm.Items(6).Checked
        ShowPayplug = frm.Items(7).Checked
        ShowQIWI = frm.Items(8).Checked
        ShowOSMP = frm.Items(9).Checked
        ShowYandex = frm.Items(10).Checked
        ShowTinkoff = frm.Items(11).Checked
        ShowRoboKassa = frm.Items(12).Checked
        ShowKrasplat = frm.Items(13).Checked
        ShowNonStop = frm.Items(14).Checked
        ShowCitypay = frm.Items(15).Checked
        ShowCitypaySU = frm.Items(16).Checked
        ShowEasyPayUA = frm.Items(17).Checked
        ShowCity24 = frm.Items(18).Checked
        ShowPrivat24 = frm.Items(19).Checked
        ShowTelCell = frm.Items(20).Checked
        ShowEmail = frm.Items(21).Checked
        ShowSMS = frm.Items(22).Checked
        ShowSmotreshka = frm.Items(23).Checked
        СкрытьАбонплатуToolStripMenuItem.Checked = frm.Items(24).Checked
        OnlyReplenishment = frm.Items(25).Checked
        ShowChangeTarif = frm.Items(26).Checked
        ShowServices = frm.Items(27).Checked
        Planned = frm.Items(28).Checked
        ' The new filters take effect through the filter buttons and the list refresh, and only
        ' then is the menu closed and the form re-enabled.
        ProcessFilterButtons()
        ToolStripButton3_Click(Me, Nothing)
        frm.Close()
        DisableALL(0)
    End Sub
End Class
End Namespace
