' Creates or edits a tariff group from this form's controls. OKButton_Click first resets
' non-numeric fields to defaults and checks the name. It then branches on Me.Tag: 0 builds a new
' tariff, and 1 updates the tariff whose GUID is in OKButton.Tag. Both branches call CreateGroup
' to copy the controls onto a Settings.TarifInfo and relink cashiers and connections. They then
' call SaveLimits and ReadTimeBilling, which find the tariff again by NameText.Text. So those two
' must run while the tariff is already in MyParams.Tarifs under the name still shown in NameText.
#Region "Imports"

Imports MySql.Data.MySqlClient
Imports System.ServiceProcess

Imports ZentaLia.FindIndexCore

#End Region

Namespace ZentaLia
Partial Friend Class ADD_Tarif
    Inherits System.Windows.Forms.Form


#Region "Functions"

    ''' <summary>
    ''' Writes the speed, priority and burst fields onto the tariff currently named in NameText, and
    ''' does nothing if no tariff has that name. On Error Resume Next means a failed conversion,
    ''' such as a non-numeric BurstProz, skips only that assignment, and the rest still runs.
    ''' </summary>
    Public Sub SaveLimits()
        On Error Resume Next
        Dim tprm As Settings.TarifInfo = FindTarifIndex(NameText.Text, False, Nothing)
        If IsNothing(tprm) Then Exit Sub
        tprm.TopRx = RxText.Text
        tprm.TopTx = TxText.Text
        tprm.Priority = PriorityBOX.Text
        tprm.UseTimeBilling = TimeCheck.Checked
        tprm.BurstProz = BurstProz.Text
        tprm.BurstTime = BurstTime.Text
        ' Burst time is capped, so an entry of 90 is stored as 59.
        If tprm.BurstTime > 59 Then tprm.BurstTime = 59
        tprm.LimitsOnOFF = LimitsOnOFF.Checked

        ' ReDim(23) gives 24 slots, indices 0 to 23, one per hour. Every hour starts at the flat
        ' TopTx/TopRx limit before the time list is applied.
        ReDim tprm.TimeBilling.TopTx24h(23) : ReDim tprm.TimeBilling.TopRx24h(23)
        For i = 0 To 23
            tprm.TimeBilling.TopTx24h(i) = tprm.TopTx
            tprm.TimeBilling.TopRx24h(i) = tprm.TopRx
        Next

        ' Hands the tariff's TimeBillingData and the TimeList control to
        ' BillingCore.FillTimeBilling after the hourly arrays have been reset.
        BillingCore.FillTimeBilling(tprm.TimeBilling.TimeBillingData, TimeList)
    End Sub

    ''' <summary>
    ''' Rebuilds the tariff's TimeBilling from TimeList and copies the month and day limit settings
    ''' onto it. Errors are skipped line by line, as in SaveLimits.
    ''' </summary>
    Public Sub ReadTimeBilling()
        On Error Resume Next
        Dim tif As Settings.TarifInfo = FindTarifIndex(NameText.Text, False, Nothing)
        If IsNothing(tif) Then Exit Sub
        ReDim tif.TimeBilling.TopTx24h(23) : ReDim tif.TimeBilling.TopRx24h(23)
        For i = 0 To 23
            tif.TimeBilling.TopTx24h(i) = tif.TopTx
            tif.TimeBilling.TopRx24h(i) = tif.TopRx
        Next

        ' The seeded flat arrays are passed in, and the whole TimeBilling object is replaced by
        ' what GetTimeBilling returns.
        tif.TimeBilling = GetTimeBilling(TimeList, False, tif.TimeBilling.TopRx24h, tif.TimeBilling.TopTx24h)

        ' Month limits are rebuilt only when ML.MonthLimText.Tag is set. Otherwise the tariff
        ' keeps its existing MonthTrafLimits. The same rule applies to day limits below.
        If IsNothing(ML.MonthLimText.Tag) = False Then
            tif.MonthTrafLimits = New User.MonthLimits(ML.MonthLimText.Tag, Nothing, ML.RxText.Tag, ML.TxText.Tag, ML.PriorityText.Tag, ML.MinRx.Tag, ML.MinTx.Tag, ML.MinPriority.Tag, ML.BlockOnZero.Tag, 0, 0)
            tif.MonthTrafLimits.ResetTrafficOn1stDayInMonth = ML.ResetTrafficoOn1st.Tag
        End If
        If IsNothing(DL.DayLimText.Tag) = False Then
            tif.DayTrafLimits = New User.DayLimits(DL.DayLimText.Tag, Nothing, DL.RxText.Tag, DL.TxText.Tag, DL.PriorityText.Tag, DL.MinRx.Tag, DL.MinTx.Tag, DL.MinPriority.Tag, DL.BlockOnZero.Tag, 0, 0)
        End If


        ' Reapplies the top-level fields from the form, so these values are the ones left on the
        ' tariff after both SaveLimits and ReadTimeBilling have run.
        tif.LimitsOnOFF = LimitsOnOFF.Checked
        tif.TopRx = RxText.Text
        tif.TopTx = TxText.Text
        tif.UseTimeBilling = TimeCheck.Checked
        tif.BurstProz = BurstProz.Text
        tif.BurstTime = BurstTime.Text
    End Sub

#End Region

#Region "Buttons"
    ''' <summary>
    ''' Validates the form, then either adds a new tariff (Me.Tag = 0) or updates an existing one
    ''' (Me.Tag = 1). Any validation failure below leaves through Exit Sub, which also skips the
    ''' NeedReBalance and WriteWEBConfig steps at the end.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            ' Each non-numeric field is reset to a default so the later numeric comparisons and
            ' CSng conversions do not throw. Most defaults are 0, TarifFeeDate becomes 1 and
            ' CreditProz becomes 100.
            If IsNumeric(RxText.Text) = False Then RxText.Text = "0"
            If IsNumeric(TxText.Text) = False Then TxText.Text = "0"
            If IsNumeric(TarifFeeDate.Text) = False Then TarifFeeDate.Text = "1"
            If IsNumeric(MinTrafficSize.Text) = False Then MinTrafficSize.Text = "0"
            If IsNothing(NameText.Tag) Then NameText.Tag = ""
            If IsNumeric(DayCost.Text) = False Then DayCost.Text = "0"
            If IsNumeric(TrafCost.Text) = False Then TrafCost.Text = "0"
            If IsNumeric(TrafCostOut.Text) = False Then TrafCostOut.Text = "0"
            If IsNumeric(CreditText.Text) = False Then CreditText.Text = "0"
            If IsNumeric(StartBal.Text) = False Then StartBal.Text = "0"
            If IsNumeric(FreeTraf.Text) = False Then FreeTraf.Text = "0"
            If IsNumeric(CreditProz.Text) = False Then CreditProz.Text = "100"
            If IsNumeric(BlockedSpeed.Text) = False Then BlockedSpeed.Text = "0"
            If IsNumeric(ChangeTarifCost.Text) = False Then ChangeTarifCost.Text = "0"
            If IsNumeric(ChangeTarifTerms2.Text) = False Then ChangeTarifTerms2.Text = "0"
            ' With the fourth DayOrMonth option (index 3) selected, the change-tariff term is
            ' raised to at least 30. For example, 10 becomes 30, while 45 stays 45.
            If DayOrMonth.SelectedIndex = 3 And Int(ChangeTarifTerms2.Text) < 30 Then ChangeTarifTerms2.Text = 30
            'Проверяем значения времени, стоимости и скорости
            'Проверяем стоимости на пустые и буквенные значения
            If IsNumeric(PortPay.Text) = False Then
                PortPay.Text = "0"
            Else
                ' The text is numeric at this point, so the comparison with 0 converts it. For
                ' example, -5 is stored as 0.
                If PortPay.Text < 0 Then PortPay.Text = 0
            End If
            If ChangeTarifCost.Text < 0 Then ChangeTarifCost.Text = 0
            ' A credit percentage of 0 counts as unset and becomes 100, matching the non-numeric
            ' default above.
            If CreditProz.Text = 0 Then CreditProz.Text = "100"

            'Проверяем на пустое имя
            If NameText.Text.Length < 2 Then MsgBox(Core.Strings(234), MsgBoxStyle.Exclamation) : Exit Sub
            'Проверяем - может группа с таким именем уже существует?
            If IsNothing(FindTarifIndex(NameText.Text, False, Nothing)) = False And NameText.Text <> NameText.Tag Then MsgBox(Core.Strings(7), MsgBoxStyle.Information) : Exit Sub

            'Проверка на некорректные значения + проверка по сетке ZentaLia
            If NameText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then MsgBox(Core.Strings(235), MsgBoxStyle.Exclamation) : Exit Sub

            'Проверяем стоимости на пустые и буквенные значения
            If TrafCost.Text.Length = 0 Or IsNumeric(TrafCost.Text) = False Then TrafCost.Text = "0"
            If TrafCostOut.Text.Length = 0 Or IsNumeric(TrafCostOut.Text) = False Then TrafCostOut.Text = "0"
            If DayCost.Text.Length = 0 Or IsNumeric(DayCost.Text) = False Then DayCost.Text = "0"

            'Если сумма кредита введена отрицательным числом - меняем знак...
            If CSng(CreditText.Text) < 0 Then CreditText.Text = -CSng(CreditText.Text)

            ' If no DHCP interface is chosen but the list has entries, the first entry is used.
            If DHCPinInterface.SelectedIndex = -1 And DHCPinInterface.Items.Count > 0 Then DHCPinInterface.SelectedIndex = 0

            Dim i As Integer

            'Если это создание новой группы
            If Me.Tag = 0 Then
                'Обрабатываем текст и сохраняем его в группе на которую указывает GroupIndex
                Dim tarif As Settings.TarifInfo = CreateGroup(-1)

                ' CreateGroup returns Nothing after logging an error. In that case nothing is
                ' added, and SaveLimits and ReadTimeBilling find no tariff by that name and do
                ' nothing.
                If IsNothing(tarif) = False Then
                    MyParams.Tarifs.Add(tarif)
                    If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Tarifs = True
                End If

                'Обрабатываем лимиты времени
                SaveLimits()

                ' SaveLimits and ReadTimeBilling must run before NameText is cleared below,
                ' because both look the new tariff up by NameText.Text.
                ReadTimeBilling()

                'Добавить созданную группу к указанным Тиксам.
                Dim x As Integer
                'Очищаем текстбокс
                NameText.Text = ""
                'Делаем курсор в текстбоксе
                NameText.Select()

                BackLink.Refresh()

                ' The connection picker appears only when at least one connection exists, the
                ' first one has an IP, and NoShowTikSelect is off. The nested If keeps
                ' ConnectParams(0) from being read when the list is empty.
                If MyParams.ConnectParams.Count > 0 And NoShowTikSelect = False Then
                    If MyParams.ConnectParams(0).IP.Length > 0 Then


                        ' The picker receives ParentTarifGUID, which CreateGroup used as the new
                        ' tariff's GUID.
                        Dim xForm As New SelectTik
                        xForm.ParentTarifGUID = ParentTarifGUID

                        If xForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            ' Walks the virtual list by index. For each checked row, the GUID in
                            ' SubItems(1).Tag is resolved to a connection index, and the new
                            ' tariff's GUID is linked to it. Rows whose GUID matches no connection
                            ' (-1) are skipped.
                            For x = 0 To xForm.TiksList.VirtualListSize - 1
                                Dim ITEM As ListViewItem = xForm.TiksList.Items(x)
                                If ITEM.Checked Then
                                    i = FindTikIndexFromGUID(ITEM.SubItems(1).Tag)
                                    If i > -1 Then MyParams.ConnectParams(i).LinkedTarifs.Add(tarif.GUID)
                                End If
                            Next
                        End If

                        xForm.Dispose()
                        xForm = Nothing
                    End If
                End If


                'С задержкой выводим надпись "ресурс доступен"
                Timer1.Enabled = True
                ' The label stays visible until Timer1 first ticks, when Timer1_Tick hides it and
                ' stops the timer.
                UsrLbl.Visible = True
                ' The list size change is wrapped in BeginUpdate and EndUpdate so the virtual list
                ' redraws once, after it has grown to MyParams.Tarifs.Count.
                BackLink.BeginUpdate()

                'Меняем размер списка 
                CheckArchivePos()

                'Обновляем список
                BackLink.VirtualListSize = MyParams.Tarifs.Count

                BackLink.EndUpdate()
                BackLink.Refresh()

                'Аллилуйя! Нам нужно проверить состояние доступности!
                If MyParams.ActionStack.IndexOf("CHECK_STATES") < 0 Then MyParams.ActionStack.Add("CHECK_STATES")

                'Чистим настройки
                ParentTarifGUID = GetRandomString(14, New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})

                ' ParentTarifGUID was just replaced with a new random string of digits, so the
                ' next tariff created in this still-open form gets its own GUID from CreateGroup.
                ' NoShowTikSelect is reset so the picker is offered again.
                NoShowTikSelect = False

                'Очищаем выделения
                For i = GroupsList.Items.Count - 1 To 0 Step -1
                    ' Clears every tick in GroupsList, so the next tariff starts with no change-to
                    ' tariffs selected.
                    GroupsList.Items(i).Checked = False
                Next

                'Переключаем вкладку.
                TabControl1.SelectedIndex = 0
            End If

            'Если тип операции - изменения какой-то существующей уже группы
            If Me.Tag = 1 Then
                'Source Тариф
                Dim stif As Settings.TarifInfo = FindTarifIndexFromGUID(OKButton.Tag)
                ' NameText.Tag holds the name the tariff was opened with. On a rename, each user
                ' whose tariff name matches the old name is switched to the new name through
                ' SetTarif.
                If NameText.Text <> NameText.Tag Then
                    'Изменяем имя тарифа на новое во всех клиентах и тарифах
                    If IsNothing(stif) = False Then stif.Name = NameText.Text
                    Dim y As Long
                    'Найдем всех клиентов с таким тарифом...
                    For y = 0 To UsersArray.Count - 1
                        If UsersArray(y).Billing.Tarif.Name = NameText.Tag Then
                            'И изменим его тариф на новый
                            UsersArray(y).Billing.SetTarif(NameText.Text, False, False, False, False, False, False)
                        End If
                    Next
                End If

                Try
                    ' Renames the matching entry in GroupsToSync in place, so syncing follows the
                    ' new name. A failure here is only logged and does not stop the save.
                    Dim INX As Integer = MyParams.TIConnectionInfo.GroupsToSync.IndexOf(NameText.Tag)
                    If INX > -1 Then MyParams.TIConnectionInfo.GroupsToSync(INX) = NameText.Text
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try

                ' Passing the existing tariff's index makes CreateGroup edit that list entry in
                ' place instead of creating a new object.
                Dim tif As Settings.TarifInfo = CreateGroup(MyParams.Tarifs.IndexOf(stif))

                ' The GUID is copied back so the edited tariff keeps its identity after a rename.
                If IsNothing(tif) = False Then
                    'Запишем старый GUID группы если она была переименована...
                    tif.GUID = stif.GUID
                    'Замещаем старую группу новой
                    stif = tif
                    If IsNothing(SVCc) = False Then SVCc.NeeedToResend_Tarifs = True
                    Trigger_TariffEdited(tif)
                End If

                'Заполняем лимиты клиента на пользовательском уровне.
                SaveLimits()

                ' These look the tariff up by NameText.Text, which the edited tariff now carries
                ' as its name.
                ReadTimeBilling()

                'Если это изменение, то добавляем в SQL стек
                Try
                    Dim ASQL As SQL

                    ASQL = MyParams.MainDB_SQLobj2
                    If IsNothing(NameText.Tag) = False Then
                        If NameText.Text <> NameText.Tag Then
                            ' Stored cards whose params equal the old name are rewritten to the
                            ' new one. Single quotes are doubled for the SQL literal, so O'Neil is
                            ' written as O''Neil.
                            AddToSQLStack("UPDATE cards SET params='" & NameText.Text.Replace("'", "''") & "' WHERE params='" & CStr(NameText.Tag).Replace("'", "''") & "';", True)
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try

                ' Only the edit branch closes the form. The create branch leaves it open for the
                ' next entry.
                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            End If

            'Аллилуйя! Нам нужно проверить состояние доступности!
            If MyParams.ActionStack.IndexOf("CHECK_STATES") < 0 Then MyParams.ActionStack.Add("CHECK_STATES")
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try

        ' Runs after either branch, and also after an exception caught above, but not after a
        ' validation Exit Sub.
        NeedReBalance = True

        WriteWEBConfig()
    End Sub

    ''' <summary>
    ''' Copies the form's controls onto a tariff and returns it. When GIND is below 0, it builds a
    ''' new TarifInfo whose GUID is ParentTarifGUID. Otherwise it edits MyParams.Tarifs(GIND) in
    ''' place. It also relinks cashiers and connections, and returns Nothing after logging if
    ''' anything throws.
    ''' </summary>
    Private Function CreateGroup(ByVal GIND As Integer) As Settings.TarifInfo
        Try
            Dim i As Integer

            Dim POOL1 As Long = 0, Pool2 As Long = 0

            ' A selected pool name is turned into its GUID. If no pool name matches, the GUID
            ' stays 0.
            If PoolCombo.SelectedIndex >= 0 Then
                Dim z As Integer = FindDHCPPoolIndexFromName(PoolCombo.Text)
                If z > -1 Then POOL1 = MyParams.DHCPPools(z).GUID
            End If

            If PoolCombo2.SelectedIndex >= 0 Then
                Dim z As Integer = FindDHCPPoolIndexFromName(PoolCombo2.Text)
                If z > -1 Then Pool2 = MyParams.DHCPPools(z).GUID
            End If

            Dim PIA As Boolean = False

            ' Only the second pay option (index 1) sets PayIfActive.
            If PayOptions.SelectedIndex = 1 Then PIA = True

            Dim TARIFF As Settings.TarifInfo
            If GIND < 0 Then
                TARIFF = New Settings.TarifInfo(NameText.Text, TrafCost.Text, DayCost.Text, DayOrMonth.SelectedIndex, False, CreditText.Text, PIA, StartBal.Text) : TARIFF.GUID = ParentTarifGUID
            Else
                TARIFF = MyParams.Tarifs(GIND)
                TARIFF.Name = NameText.Text
                TARIFF.TrafficCost = TrafCost.Text
                TARIFF.DayCost = DayCost.Text
                TARIFF.DayOrMonthCost = DayOrMonth.SelectedIndex
                TARIFF.Credit = CreditText.Text
                TARIFF.PayIfActive = PIA
                TARIFF.DefaultBallance = StartBal.Text
            End If

            TARIFF.LinkedTurbo = TurbosBOX.Tag
            ' Turbo can be enabled only while a turbo name is shown in TurbosBOX. An empty box
            ' forces it off, and the credit box below follows the same rule.
            If TurbosBOX.Text.Length > 0 Then
                TARIFF.TurboEnabled = TurboEnabled.Checked
            Else
                TARIFF.TurboEnabled = False
            End If

            TARIFF.CreditSpeedProz = CreditProz.Text
            TARIFF.PayIfStoped = PayIfstoped.Checked
            TARIFF.LinkedDelayedPay = CreditsBOX.Tag

            If CreditsBOX.Text.Length > 0 Then
                TARIFF.DelayedFeeEnabled = DelayedFeeEnable.Checked
            Else
                TARIFF.DelayedFeeEnabled = False
            End If

            TARIFF.LinkedAdrList = LinkedList.Text
            TARIFF.DayOrMonth2 = DayOrMonth2.SelectedIndex
            TARIFF.AutoAddClients = AutoAddClients.Checked

            ' The auto-add ranges are replaced by MyIPRanges rather than appended to, so an edit
            ' does not accumulate duplicates.
            TARIFF.AutoAddRanges.Clear()
            TARIFF.AutoAddRanges.AddRange(MyIPRanges)

            TARIFF.UseCallerID = CallerID.Checked
            TARIFF.CallerIDMode = CallerIDMode.SelectedIndex

            TARIFF.UseFakeLimits = UseFakeLimits
            TARIFF.FakeTopRx = FakeTopRx
            TARIFF.FakeTopTx = FakeTopTx
            TARIFF.DefInterface = DefInterface.Text

            TARIFF.GroupOnBallance = GroupOnBallance
            TARIFF.TrafficCostOut = TrafCostOut.Text
            TARIFF.UseTimePay = UseTimePay
            TARIFF.ContractPreffix = Translit(ContractPreffix.Text)

            TARIFF.RefreshIP = RefreshIP.Checked
            TARIFF.Information = Information.Text
            TARIFF.LinkedPoolGUID = POOL1
            TARIFF.LinkedPoolGUID2 = Pool2
            TARIFF.ChangeTarifCost = ChangeTarifCost.Text
            TARIFF.TarifDescr = TarifDescr.Text

            TARIFF.ChangeTarifTerms2 = ChangeTarifTerms2.Text
            TARIFF.TarifsToChange.Clear()
            TARIFF.TarifsToChange.AddRange(GetCheckedItems2(GroupsList))

            TARIFF.PayTime = PayTime.SelectedIndex

            TARIFF.PortPay = PortPay.Text
            ' When PartPay is disabled, its checkbox is also cleared on the form, so a disabled
            ' option is never saved as true.
            If PartPay.Enabled = False Then PartPay.Checked = False
            TARIFF.PartPay = PartPay.Checked
            TARIFF.ResetTrafficAfterSetTarif = ResetTrafficAfterSetTarif.Checked
            ' The decimal separator in the free traffic value is normalised before it is stored.
            TARIFF.FreeTraffic = FreeTraf.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            TARIFF.AlwaysFullPay = AlwaysFullPay.Checked

            TARIFF.CreditSpeedType = CreditSpeedType.SelectedIndex
            TARIFF.AccessWhenBlockedType = AccessWhenBlockedType.SelectedIndex

            TARIFF.ReservingEnabled = ReservingEnabled.Checked
            TARIFF.Priority = PriorityBOX.Text

            ' A reservation is linked only when the name is found. Otherwise an edited tariff
            ' keeps its previous LinkedReservation.
            Dim reserv As Settings.ReservingInfo = FindReservationIndex(ReservingBOX.Text)
            If IsNothing(reserv) = False Then TARIFF.LinkedReservation = reserv.GUID

            TARIFF.SQkind = SQkind.Text
            TARIFF.MakeStaticMACOnly = OnlyStaticMAC.Checked
            TARIFF.GetoutAfterPeriod = GetoutAfterPeriod.Checked

            TARIFF.AccessWhenBlockedSpeedPercent = BlockedSpeed.Text
            TARIFF.BlockWithoutAgent = BlockWithoutAgent.Checked
            TARIFF.UseEmail = UseEmail.Checked
            TARIFF.PPPprofile = PPPprofile.Text
            TARIFF.PPPprofile2 = PPPprofile2.Text
            TARIFF.NoWriteGetway = NoWriteGetwayCheck.Checked
            TARIFF.InputTrafWithOutput = InputTrafWithOutput.Checked
            TARIFF.AfterChangeTarifUseRecalculate = AfterChangeTarifUseRecalculate.Checked
            TARIFF.TarifFeeDate = TarifFeeDate.Text
            TARIFF.OutInterface2 = OutInterface2.Text

            'Параметры интернет кафе
            TARIFF.MinTrafficSize = MinTrafficSize.Text
            TARIFF.BlockIfNoMoneyToPay = BlockIfNoMoneyToPay.Checked

            ''Загоняем лимиты в тарифы
            TARIFF.TopRx = RxText.Text
            TARIFF.TopTx = TxText.Text

            ' Same hourly seeding as SaveLimits: 24 slots at the flat limit, then replaced by
            ' GetTimeBilling's result.
            ReDim TARIFF.TimeBilling.TopTx24h(23) : ReDim TARIFF.TimeBilling.TopRx24h(23)
            For i = 0 To 23
                TARIFF.TimeBilling.TopTx24h(i) = TARIFF.TopTx
                TARIFF.TimeBilling.TopRx24h(i) = TARIFF.TopRx
            Next

            TARIFF.TimeBilling = GetTimeBilling(TimeList, False, TARIFF.TimeBilling.TopRx24h, TARIFF.TimeBilling.TopTx24h)

            'Удаляем группу из всех касс
            For i = 0 To MyParams.CashiersList.Count - 1
                MyParams.CashiersList(i).CashierGroups.Remove(TARIFF.GUID)
                MyParams.CashiersList(i).ProcessCashierGroups()
            Next

            'Добавляем группу к кассам
            For i = 0 To MyParams.CashiersList.Count - 1
                If LinkedCashiers.IndexOf(MyParams.CashiersList(i).GUID) > -1 Then
                    MyParams.CashiersList(i).CashierGroups.Add(TARIFF.GUID)
                    MyParams.CashiersList(i).ProcessCashierGroups()
                End If
            Next

            TARIFF.UseTelnet = UseTelnet.Checked

            Try
                ' If reading the Telnet selection throws, the error is ignored and the tariff
                ' keeps its previous TelnetConnection.
                TARIFF.TelnetConnection = GetTelnetGUID(TelnetConnectionsList)
            Catch ex As Exception
            End Try


            TARIFF.TelnetOnCommands = OnCommands.Text
            TARIFF.TelnetOffCommands = OffCommands.Text

            TARIFF.UseScript = UseScript.Checked

            'скрипт включения
            Try
                ' Index 0 in each script list means no script (GUID 0), and index n maps to
                ' ScriptsList(n - 1). For example, SelectedIndex 3 links ScriptsList(2).
                TARIFF.LinkedOnScriptGUID = If(ScriptsList1.SelectedIndex < 1, 0, MyParams.ScriptsList(ScriptsList1.SelectedIndex - 1).GUID)
                TARIFF.LinkedOffScriptGUID = If(ScriptsList2.SelectedIndex < 1, 0, MyParams.ScriptsList(ScriptsList2.SelectedIndex - 1).GUID)
            Catch ex As Exception
            End Try

            TARIFF.DefaultBallanceOption = DefaultBallanceOption1.Checked


            TARIFF.UseTarifFeeTime = UseTarifFeeTime.Checked
            TARIFF.FeeTime = FeeTime.Text

            'Удалим текущую группу из всех тиков
            For i = MyParams.ConnectParams.Count - 1 To 0 Step -1
                MyParams.ConnectParams(i).LinkedTarifs.Remove(ParentTarifGUID)
                If LinkedTiks.IndexOf(MyParams.ConnectParams(i).GUID) > -1 Then
                    MyParams.ConnectParams(i).LinkedTarifs.Add(ParentTarifGUID)
                End If
            Next

            Return TARIFF

        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Closes without saving anything, returning Cancel to the caller.
    ''' </summary>
    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region

#Region "Presets"


    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        'Останавливаем таймер
        Timer1.Enabled = False
        'Скрываем надпись "добавлен ресурс"
        UsrLbl.Visible = False
    End Sub

    Private Sub DayCost_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles DayCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub DayCost_TextChanged(sender As System.Object, e As System.EventArgs) Handles DayCost.TextChanged
        ' Passes the -32000 to 32000 range to CheckInt for the daily cost. The traffic cost below
        ' uses the same range.
        CheckInt(sender, True, -32000.0F, 32000.0F)
    End Sub

    Private Sub TrafCost_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TrafCost.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub TrafCost_TextChanged(sender As Object, e As System.EventArgs) Handles TrafCost.TextChanged
        CheckInt(sender, True, -32000.0F, 32000.0F)
    End Sub

    Private Sub NameText_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles NameText.KeyPress
        CheckName(sender, e)
    End Sub

    Private Sub NameText_TextChanged(sender As Object, e As System.EventArgs) Handles NameText.TextChanged
        ' The name the tariff had when opened (Tag) counts as good; OKButton_Click refuses a name
        ' shown in Bad_Data_Color.
        If NameText.Text = NameText.Tag Then
            NameText.ForeColor = Good_Data_Color
        Else
            ' A new name is marked bad when it is blank or whitespace, or when a tariff already
            ' uses it. For example, typing a second tariff's existing name turns the text
            ' Bad_Data_Color, and OK then refuses it.
            NameText.ForeColor = If(NameText.Text.Trim.Length = 0 OrElse Not IsNothing(FindTarifIndex(NameText.Text, False, Nothing)), Bad_Data_Color, Good_Data_Color)
        End If
    End Sub

    Private Sub ADD_Tarif_BackgroundImageChanged(sender As Object, e As System.EventArgs) Handles Me.BackgroundImageChanged
        ' Each background image change re-enables or disables the whole form according to Locked.
        Me.Enabled = Not Locked
    End Sub

#End Region

End Class
End Namespace
