' Handles the filter, period, search and cashier/tariff pickers of the MoneyBilling payments list,
' and saves the form layout and closes its SQL connections on exit. The filter state lives in
' shared fields: provider flags and checked menu items, PluginsFilter, KassirsList with
' FromMikroBILL, and TarifsList with GroupsList. Each handler changes some of that state and then
' calls ToolStripButton3_Click, which reloads the list with the new filters. ProcessFilterButtons
' turns the state into the layout of three filter/reset button pairs. The cashier and tariff
' pickers fill a MenuForm, wait for it to hide, and read the checked rows back into the lists.
Imports System.Runtime.Serialization.Formatters.Binary, System.IO
Imports System.Threading.Thread
Namespace ZentaLia
Partial Public Class MoneyBilling
    Inherits System.Windows.Forms.Form

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        'сбросить фильтры
        ShowPayeer.Checked = False
        ShowLiqPay.Checked = False
        ShowComepay.Checked = False
        ShowCards.Checked = False
        ShowOnpay.Checked = False
        ShowChangeTarif = False
        ShowQIWI = False
        ShowPayplug = False
        ShowYandex = False
        ShowTinkoff = False
        ShowKrasplat = False
        ShowTurbo = False
        ShowPromisedPay = False
        ShowNonStop = False
        ShowCitypay = False
        ShowCity24 = False
        ShowCitypaySU = False
        ShowEasyPayUA = False
        ShowPrivat24 = False
        ShowTelCell = False
        ShowEmail = False
        ShowSMS = False
        ShowOSMP = False
        ShowSmotreshka = False
        ShowRoboKassa = False
        ShowServices = False
        Planned = False
        ' PluginsFilter is cleared by index because a For Each loop variable cannot be assigned
        ' back into the collection; the loop direction has no effect on the result.
        For i As Integer = PluginsFilter.Count - 1 To 0 Step -1
            PluginsFilter(i) = False
        Next
        СкрытьАбонплатуToolStripMenuItem.Checked = False


        ' Clearing OnlyReplenishment as well means ProcessFilterButtons sees no active provider
        ' filter after the reload.
        OnlyReplenishment = False
        '~~~обновим список
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub MoneyBilling_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any failure, such as a column with a Nothing Tag or a broken connection, is skipped so
        ' the form still closes.
        On Error Resume Next
        'сохраним параметры колонок

        MyParams.MoneyBillingSizeW = Width
        MyParams.MoneyBillingSizeH = Height

        Dim sb As New System.Text.StringBuilder
        ' Only columns from index 7 onward are saved, as a flat run of Tag||Width||DisplayIndex||
        ' triples; with two such columns the string holds six fields, each followed by ||.
        For i As Integer = 7 To BillingList.Columns.Count - 1 Step 1
            sb.Append(BillingList.Columns.Item(i).Tag & "||" & BillingList.Columns.Item(i).Width & "||" & BillingList.Columns.Item(i).DisplayIndex & "||")
        Next
        MyParams.MoneyColumnsParams = sb.ToString
        sb.Length = 0
        sb = Nothing

        ' Both connections are closed only when they exist and are open, so a form that never
        ' connected closes without touching SQL.
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then
                SQLobj.ConnectionClose()
            End If
        End If
        If Not IsNothing(SQLobj2) Then
            If SQLobj2.isConnected Then
                SQLobj2.ConnectionClose()
            End If
        End If
    End Sub

    Private Sub ShowOnpay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowOnpay.Click
        ' The checked state is toggled here by hand, and then the Onpay filter and the cashier
        ' filter are kept from being active together.
        ShowOnpay.Checked = Not ShowOnpay.Checked
        If ShowOnpay.Checked Then
            ' Checking Onpay drops any cashier selection and clears the cards and СкрытьАбонплату
            ' filters.
            KassirsList.Clear()
            ShowCards.Checked = False
            СкрытьАбонплатуToolStripMenuItem.Checked = False
        End If

        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        Dim G As New MoneyReport
        G.AllClients = AllClients.Checked
        G.Usr.AddRange(ClientsList)
        ' The report form runs ShowDialog on its own STA thread, which Windows Forms needs, so it
        ' does not block this form's message loop.
        Dim T_ As New Threading.Thread(AddressOf G.ShowDialog)
        T_.SetApartmentState(Threading.ApartmentState.STA)
        T_.Start()

    End Sub

    Private Sub SelectTimeInterval_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectTimeInterval.ButtonClick
        SelectTimeInterval.ShowDropDown()
    End Sub

    Private Sub ЗаЧасToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаЧасToolStripMenuItem.Click
        Dim n As DateTime = Now
        Dim d As Date = Today
        ' AddHours(n.Hour) on today's midnight cuts the time down to the start of the hour, so at
        ' 14:37 the range is 14:00 to 15:00; at 23:xx the end rolls over to 00:00 of the next day.
        DataText1.Text = d.AddHours(n.Hour).ToString("dd.MM.yyyy HH:mm")
        DataText2.Text = d.AddHours(n.Hour + 1).ToString("dd.MM.yyyy HH:mm")
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаСуткиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаСуткиToolStripMenuItem.Click
        DataText1.Text = Today
        DataText2.Text = Today.AddDays(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаМесяцToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаМесяцToolStripMenuItem.Click
        ' Subtracting Day - 1 days gives the 1st of the current month, and AddMonths(1) on that
        ' gives the 1st of the next month as the end of the range.
        DataText1.Text = Today.AddDays(0 - Today.Day + 1)
        DataText2.Text = Today.AddDays(0 - Today.Day + 1).AddMonths(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаГодToolStripMenuItem.Click
        ' AddMonths(1 - Month) moves to the same day in the first month and AddDays(1 - Day) then
        ' moves to its 1st, giving the first day of the year.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1)
        ' AddDays(DaysInMonth - Day + 1) gives the 1st of the next month, and AddMonths(12 -
        ' Month) moves that to the 1st of the first month of next year; on the 15th of a 31-day
        ' third month that is AddDays(17) and then AddMonths(9).
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаВсёВремяToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаВсёВремяToolStripMenuItem.Click
        ' The start is the first day of this year moved back to a fixed year in the code, and the
        ' end is the 1st of the first month two years from now.
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(2010 - Today.Year)
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(1)
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub KassirContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles KassirContext.Opening
        ' The menu is rebuilt on each opening, so item i lines up with CashiersList item i when
        ' its check mark is set.
        KassirContext.Items.Clear()

        For i As Integer = 0 To MyParams.CashiersList.Count - 1 Step 1
            KassirContext.Items.Add(MyParams.CashiersList.Item(i).CashierLogin, Nothing, AddressOf Kassir_Click)
            CType(KassirContext.Items.Item(i), ToolStripMenuItem).Checked = KassirsList.IndexOf(MyParams.CashiersList.Item(i).CashierLogin) > -1
        Next
        KassirContext.Items.Add(New ToolStripSeparator)
        ' The extra item after the separator uses Strings(320), and it is checked when that text
        ' is in KassirsList.
        KassirContext.Items.Add(Strings(320), Nothing, AddressOf Kassir_Click)
        CType(KassirContext.Items.Item(KassirContext.Items.Count - 1), ToolStripMenuItem).Checked = KassirsList.IndexOf(Strings(320)) > -1
    End Sub

    Private Sub Kassir_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender is late-bound, so checked and text are resolved at run time on the clicked
        ' ToolStripMenuItem.
        sender.checked = Not sender.checked
        If sender.checked Then
            ' This menu adds the cashier login text to KassirsList, while Button4_Click adds
            ' cashier GUIDs to the same list.
            KassirsList.Add(sender.text)
            ' Choosing a cashier clears the provider filters listed below, so a cashier filter is
            ' never combined with them from this menu.
            ShowCards.Checked = False
            ShowLiqPay.Checked = False
            ShowPayeer.Checked = False
            ShowComepay.Checked = False
            ShowQIWI = False
            ShowOSMP = False
            ShowPayplug = False
            ShowTurbo = False
            ShowPromisedPay = False
            СкрытьАбонплатуToolStripMenuItem.Checked = False
            ShowNonStop = False
            ShowYandex = False
            ShowOnpay.Checked = False
            ShowKrasplat = False
        Else
            KassirsList.Remove(sender.text)
        End If
        ' While a cashier filter is active, Button4 narrows to 144 so the reset Button3 fits
        ' beside it; with none it grows back to 178 and Button3 hides.
        If KassirsList.Count > 0 Then
            Button4.Width = 144
            Button3.Visible = True
        Else
            Button4.Width = 178
            Button3.Visible = False
        End If
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'сформировать список касс
        On Error Resume Next
        ' With no cashiers configured the picker is not shown and a message is given instead.
        If MyParams.CashiersList.Count = 0 Then
            MsgBox(Strings(459), 64)
            Exit Sub
        End If
        ' The filter buttons are disabled while the picker is open, so the wait loop below cannot
        ' be entered a second time.
        DisableALL(1)
        Dim maxW As Integer = 1
        Dim LNew As ListViewItem
        Dim f As New MenuForm
        maxW = 1
        f.MenuList.BeginUpdate()
        For i As Integer = 0 To MyParams.CashiersList.Count - 1
            LNew = New ListViewItem(MyParams.CashiersList.Item(i).CashierLogin, 0)
            Dim l As System.Drawing.Size = TextRenderer.MeasureText(MyParams.CashiersList.Item(i).CashierLogin, f.MenuList.Font)
            If l.Width > maxW Then maxW = l.Width
            LNew.Tag = MyParams.CashiersList.Item(i).GUID
            ' Rows are pre-checked when KassirsList already holds the cashier's GUID.
            If KassirsList.IndexOf(MyParams.CashiersList.Item(i).GUID) >= 0 Then LNew.Checked = True
            f.Items.Add(LNew)
        Next

        ' The last row carries Tag 0, and when it is read back that Tag sets FromMikroBILL instead
        ' of adding a GUID.
        LNew = New ListViewItem(Strings(320), 2)
        Dim l2 As System.Drawing.Size = TextRenderer.MeasureText(LNew.Text, f.MenuList.Font)
        If l2.Width > maxW Then maxW = l2.Width
        If FromMikroBILL Then LNew.Checked = True
        LNew.Tag = 0
        f.Items.Add(LNew)

        ' The form width is the widest measured text plus 65 pixels; a widest name of 120 pixels
        ' gives a 185-pixel form.
        f.Width = maxW + 65
        f.MenuList.EndUpdate()
        f.Show()
        ' A random ten-digit title gives AppActivate a window title to find.
        f.Text = GetRandomString(10, New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        AppActivate(f.Text)
        ' The loop pumps messages until MenuForm hides itself, which makes Show behave like a
        ' modal dialog while this method keeps running.
        While f.Visible
            Sleep(1)
            Application.DoEvents()
        End While
        ' The selection is rebuilt from scratch, so rows left unchecked drop out of the filter.
        KassirsList.Clear()
        FromMikroBILL = False
        For i As Integer = 0 To f.Items.Count - 1
            If f.Items(i).Checked Then
                If f.Items(i).Tag <> 0 Then
                    KassirsList.Add(f.Items(i).Tag)
                Else
                    FromMikroBILL = True
                End If
            End If
        Next
        ProcessFilterButtons()
        ToolStripButton3_Click(Me, Nothing)
        f.Close()
        DisableALL(0)
    End Sub

    Sub ProcessFilterButtons()
        On Error Resume Next
        ' Each pair works the same way: when its filter is active the main button narrows from 178
        ' to 144 and its reset button is shown.
        If KassirsList.Count > 0 Or FromMikroBILL Then
            Button4.Width = 144
            Button3.Visible = True
        Else
            Button4.Width = 178
            Button3.Visible = False
        End If
        Dim ExttIsChecked As Boolean = False
        ' Any single checked plugin filter is enough to count the provider filters as active.
        For Each Ex In PluginsFilter
            If Ex Then

                ExttIsChecked = True
                Exit For
            End If

        Next

        If ShowPayeer.Checked Or ShowLiqPay.Checked Or ShowComepay.Checked Or ShowCards.Checked Or ShowQIWI Or ShowPayplug Or ShowTurbo Or ShowPromisedPay Or СкрытьАбонплатуToolStripMenuItem.Checked Or OnlyReplenishment Or ShowChangeTarif Or ShowYandex Or ShowKrasplat Or ShowNonStop Or ShowCitypay Or ShowCitypaySU Or ShowEasyPayUA Or ShowCity24 Or ShowPrivat24 Or ShowTelCell Or ShowEmail Or ShowServices Or Planned Or ExttIsChecked Or ShowSMS Or ShowOSMP Or ShowRoboKassa Or ShowSmotreshka Or ShowTinkoff Then
            Button1.Width = 144
            Button2.Visible = True
        Else
            Button1.Width = 178
            Button2.Visible = False
        End If
        ' Tariff and group selections share the Button6/Button5 pair.
        If TarifsList.Count > 0 Or GroupsList.Count > 0 Then
            Button6.Width = 144
            Button5.Visible = True
        Else
            Button6.Width = 178
            Button5.Visible = False
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'сбросить фильтры по кассирам
        KassirsList.Clear()
        'расставим кнопки по местам
        Button4.Width = 178
        Button3.Visible = False
        ' FromMikroBILL is cleared along with the list so the next reload includes no cashier
        ' filter at all.
        FromMikroBILL = False
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ЗаПрошлыйГодToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЗаПрошлыйГодToolStripMenuItem.Click
        DataText1.Text = Today.AddMonths(0 - Today.Month + 1).AddDays(0 - Today.Day + 1).AddYears(-1)
        ' The same first-to-first year range as ЗаГод, moved back by one year.
        DataText2.Text = Today.AddDays(DateTime.DaysInMonth(Today.Year, Today.Month) - Today.Day + 1).AddMonths(12 - Today.Month).AddYears(-1)
        ToolStripButton3_Click(Me, Nothing)

    End Sub

    Private Sub СкрытьАбонплатуToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles СкрытьАбонплатуToolStripMenuItem.Click
        СкрытьАбонплатуToolStripMenuItem.Checked = Not СкрытьАбонплатуToolStripMenuItem.Checked
        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ContextMenuStrip3_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip3.Opening

    End Sub


    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        On Error Resume Next
        ' The picker needs at least one group or tariff.
        If MyParams.Groups.Count = 0 And MyParams.Tarifs.Count = 0 Then
            MsgBox(Strings(460), 64)
            Exit Sub
        End If
        DisableALL(1)
        Dim maxW As Integer = 1
        Dim LNew As ListViewItem
        Dim f As New MenuForm
        maxW = 1
        f.MenuList.BeginUpdate()
        For i As Integer = 0 To MyParams.Tarifs.Count - 1
            ' Image index 8 marks tariff rows and 9 marks group rows; the read-back below uses
            ' that index to decide which list gets each GUID.
            LNew = New ListViewItem(MyParams.Tarifs.Item(i).Name, 8)
            Dim l As System.Drawing.Size = TextRenderer.MeasureText(MyParams.Tarifs.Item(i).Name, f.MenuList.Font)
            If l.Width > maxW Then maxW = l.Width
            LNew.Tag = MyParams.Tarifs.Item(i).GUID
            If TarifsList.IndexOf(MyParams.Tarifs.Item(i).GUID) >= 0 Then LNew.Checked = True
            f.Items.Add(LNew)
        Next
        For i As Integer = 0 To MyParams.Groups.Count - 1
            LNew = New ListViewItem(MyParams.Groups.Item(i).Name, 9)
            Dim l As System.Drawing.Size = TextRenderer.MeasureText(MyParams.Groups.Item(i).Name, f.MenuList.Font)
            If l.Width > maxW Then maxW = l.Width
            LNew.Tag = MyParams.Groups.Item(i).GUID
            If GroupsList.IndexOf(MyParams.Groups.Item(i).GUID) >= 0 Then LNew.Checked = True
            f.Items.Add(LNew)
        Next
        f.Width = maxW + 65
        f.MenuList.EndUpdate()
        f.Show()
        f.Text = GetRandomString(10, New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        AppActivate(f.Text)
        While f.Visible
            Sleep(1)
            Application.DoEvents()
        End While
        GroupsList.Clear()
        TarifsList.Clear()
        For i As Integer = 0 To f.Items.Count - 1
            If f.Items(i).Checked Then
                Select Case f.Items(i).ImageIndex
                    Case 8
                        ' Tags are converted to Int64 before they are stored in the lists.
                        TarifsList.Add(CType(f.Items(i).Tag, Int64))
                    Case 9
                        GroupsList.Add(CType(f.Items(i).Tag, Int64))

                    Case Else
                        Continue For
                End Select

            End If
        Next
        DisableALL(0)
        ProcessFilterButtons()
        ' FastRefill is set only for this one reload and cleared right after it returns.
        FastRefill = True
        ToolStripButton3_Click(Me, Nothing)
        FastRefill = False
        f.Close()
    End Sub

    Sub DisableALL(ByVal State As Integer)
        On Error Resume Next
        ' Only the value 1 disables the six buttons; any other value enables them.
        If State = 1 Then
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            Button4.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
        Else
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            Button4.Enabled = True
            Button5.Enabled = True
            Button6.Enabled = True
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        TarifsList.Clear()
        GroupsList.Clear()
        Button6.Width = 178
        Button5.Visible = False

        ToolStripButton3_Click(Me, Nothing)
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        ExportToTXT(Me, BillingList)
    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub ЛегендаToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ЛегендаToolStripMenuItem.Click
        On Error Resume Next
        Dim FF As New MoneyLegend
        FF.Show()
        AppActivate(FF.Text)
    End Sub

    Private Sub DataText1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataText1.Click
    End Sub

    Private Sub DataText2_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataText2.KeyDown
        If e.KeyCode = Keys.Enter Then
            ToolStripButton3_Click(Me, Nothing)
        End If
    End Sub

    Private Sub DataText2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataText2.KeyPress
        CheckMyDate(sender, e)
    End Sub

    Private Sub DataText2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataText2.TextChanged
        Core.CheckDate(sender)
    End Sub

    Private Sub MoneyBilling_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        ' The column that LastRowFullSize receives is counted from the end of the column list.
        LastRowFullSize(BillingList, BillingList.Columns.Count - 5)
        Dim sz As Integer = 0
        ' When (Height - 28) / 17 is below the item count, the button is moved 20 more pixels
        ' left; a 368-pixel list gives 20, so 25 items trigger the shift.
        If (BillingList.Height - 28) / 17 < BillingList.VirtualListSize Then sz = 20
        SelectColumnBTN.Location = New Point(BillingList.Left + BillingList.Width - SelectColumnBTN.Width - 2 - sz, BillingList.Top + 2)
    End Sub

    Private Sub КопироватьВБуферToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles КопироватьВБуферToolStripMenuItem.Click
        ' Only columns 0, 1, 2, 3 and 5 are copied.
        ExportToBuffer(Me, BillingList, New Integer() {0, 1, 2, 3, 5})
    End Sub

    Private Sub РедактироватьАктуальныйБалансToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles РедактироватьАктуальныйБалансToolStripMenuItem.Click
        ' Only one row may be edited at a time; with no selection, SelectedIndices(0) throws and
        ' the Catch below logs it.
        If BillingList.SelectedIndices.Count > 1 Then
            MsgBox(Strings(452), 64)
            Exit Sub
        End If
        Try
            Dim it As ListViewItem = BillingList.Items(BillingList.SelectedIndices(0))
            Dim usr As User
            ' Rows whose balance cell has no User in its Tag are skipped.
            usr = it.SubItems(5).Tag
            If IsNothing(usr) Then Exit Sub

            ' The prompt is pre-filled with the current value, and the decimal separator is
            ' normalised before IsNumeric; a cancelled or empty input is not numeric and changes
            ' nothing.
            Dim NV As String = InputBox("Новое значение актуального баланса:", "", it.SubItems(5).Text).Replace(BadDecimalSeparator, GoodDecimalSeparator)
            If IsNumeric(NV) Then
                ' The second connection is opened on demand; if it still fails, the refresh button
                ' is re-enabled and a message is shown.
                If IsNothing(SQLobj2) OrElse Not SQLobj2.isConnected Then
                    SQLobj2 = GetNewSQLConnection(False, MyProgress)

                    If Not SQLobj2.isConnected Then
                        ToolStripButton3.Enabled = True
                        MsgBox(Strings(770), 48)
                        Exit Sub
                    End If
                End If
                ' Commas become dots for SQL, and the row key is taken from the Tag of sub-item 1.
                SQLobj2.ExecuteSQL("UPDATE moneys SET actball = '" & NV.Replace(",", ".") & "' WHERE `uid` = '" & it.SubItems(1).Tag & "';", False)
                ToolStripButton3_Click(Me, Nothing)
                BillingList.Refresh()
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub SearchBOX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchBOX.Click
    End Sub

    Private Sub SearchBOX_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBOX.GotFocus
        On Error Resume Next
        ' Strings(127) is used as placeholder text: focusing clears it and switches to black text,
        ' and LostFocus puts it back in a dark colour when the box is left empty.
        If sender.text = Strings(127) Then
            sender.text = ""
            sender.forecolor = Color.Black
        End If
    End Sub

    Private Sub SearchBOX_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchBOX.KeyDown
        On Error Resume Next
        ' F3 continues the search from CurFindedPos, Down restarts it at 0 and moves focus to the
        ' list, and Enter searches from the current position.
        If e.KeyCode = Keys.F3 Then
            MakeSearch(CurFindedPos)
            Exit Sub
        ElseIf e.KeyCode = Keys.Down Then
            ' The navigation keys set FilterTime to Date.MaxValue, while every other key stamps it
            ' with Now.
            FilterTime = Date.MaxValue
            MakeSearch(0)

            BillingList.Focus()
            Exit Sub
        ElseIf e.KeyCode = Keys.Enter Then
            FilterTime = Date.MaxValue
            MakeSearch(CurFindedPos)
            Exit Sub
        End If
        FilterTime = Now
        ' Any other key also resets the search position, and Escape clears the box.
        CurFindedPos = 0
        If e.KeyCode = Keys.Escape Then
            DirectCast(SearchBOX, ToolStripControlHost).Text = ""
        End If

    End Sub

    Private Sub SearchBOX_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchBOX.LostFocus
        On Error Resume Next
        If sender.text = "" Then
            sender.text = Strings(127)
            sender.forecolor = Color.FromKnownColor(KnownColor.ControlDarkDark)
        End If
    End Sub

    Private Sub SearchBOX_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchBOX.MouseMove
        ' The clear button shows only for real search text, not for the placeholder or an empty
        ' box.
        If Not SearchBOX.Text = Strings(127) And Not SearchBOX.Text = "" Then
            ClearFilter2.Visible = True
        Else
            ClearFilter2.Visible = False
        End If
    End Sub

    Private Sub SearchBOX_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchBOX.Click


    End Sub

End Class
End Namespace
