' Builds a tariff record from the values entered in this form, or rewrites the tariff passed in.
' CreateGroup first puts default numbers into numeric text boxes that hold non-numeric text. It
' then resolves pool, service, reservation, script and telnet selections to GUIDs and copies the
' control values onto the tariff. On the way it also changes state outside the tariff: the form's
' eight service GUID lists, the group links of the cashiers in MyParams.CashiersList and the
' tariff links in MyParams.ConnectParams. It returns the filled tariff, or Nothing after logging
' if any step throws.
Partial Friend Class ADD_Tarif
    Inherits System.Windows.Forms.Form

    Private Function CreateGroup(Tariff As TarifInfo) As TarifInfo

        Try


            ' Defaults are written back into the text boxes themselves, so the later assignments
            ' from .Text always convert a number. Most fields fall back to 0, but a blank
            ' CreditProz becomes 100 and a blank BurstTime becomes 1.
            If IsNumeric(TrafCost.Text) = False Then TrafCost.Text = 0
            If IsNumeric(TrafCostOut.Text) = False Then TrafCostOut.Text = 0
            If IsNumeric(RxText.Text) = False Then RxText.Text = 0
            If IsNumeric(TxText.Text) = False Then TxText.Text = 0
            If IsNumeric(CreditText.Text) = False Then CreditText.Text = 0
            If IsNumeric(CreditProz.Text) = False Then CreditProz.Text = 100

            If IsNumeric(BlockedSpeed.Text) = False Then BlockedSpeed.Text = 0
            If IsNumeric(StartBal.Text) = False Then StartBal.Text = 0
            If IsNumeric(FreeTraf.Text) = False Then FreeTraf.Text = 0
            If IsNumeric(DayCost.Text) = False Then DayCost.Text = 0
            If IsNumeric(PortPay.Text) = False Then PortPay.Text = 0
            If IsNumeric(TarifFeeDate.Text) = False Then TarifFeeDate.Text = 0
            If IsNumeric(MinTrafficSize.Text) = False Then MinTrafficSize.Text = 0
            If IsNumeric(BurstProz.Text) = False Then BurstProz.Text = 0
            If IsNumeric(BurstTime.Text) = False Then BurstTime.Text = 1
            If IsNumeric(ChangeTarifCost.Text) = False Then ChangeTarifCost.Text = 0
            If IsNumeric(ChangeTarifTerms2.Text) = False Then ChangeTarifTerms2.Text = 0

            ' These defaults differ from zero. UserSideTariffID gets -1, PortFeeMaxDays 999,
            ' NextTariffAfter 6 and PartPayAfterDays 15.
            If IsNumeric(UserSideTariffID.Text) = False Then UserSideTariffID.Text = -1
            If IsNumeric(PortFeeMaxDays.Text) = False Then PortFeeMaxDays.Text = 999
            If IsNumeric(FeeAfterNpays.Text) = False Then FeeAfterNpays.Text = 0
            If IsNumeric(NextTariffAfter.Text) = False Then NextTariffAfter.Text = 6
            If IsNumeric(PartPayAfterDays.Text) = False Then PartPayAfterDays.Text = 15


            ' Forces a real index here, because DayOrMonth2.SelectedIndex is stored on the tariff
            ' further down.
            If DayOrMonth2.SelectedIndex = -1 Then DayOrMonth2.SelectedIndex = 0

            ' PoolGUID stays 0 when no pool is selected or when the selected name matches no DHCP
            ' pool. PoolGUID2 follows the same rule for PoolCombo2.
            Dim PoolGUID As Long = 0
            If PoolCombo.SelectedIndex >= 0 Then
                Dim TmpPool As DHCPpool = FindDHCPPoolIndexFromName(PoolCombo.Text)
                If IsNothing(TmpPool) = False Then PoolGUID = TmpPool.GUID

            End If



            Dim PoolGUID2 As Long = 0
            If PoolCombo2.SelectedIndex >= 0 Then
                Dim TmpPool As DHCPpool = FindDHCPPoolIndexFromName(PoolCombo2.Text)
                If IsNothing(TmpPool) = False Then PoolGUID2 = TmpPool.GUID

            End If


            Dim PayIfActive As Boolean = False
            ' Only the entry at index 1 turns PayIfActive on. Index 0, any other index and no
            ' selection (-1) all leave it False.
            If Me.PayOptions.SelectedIndex = 1 Then PayIfActive = True

            Dim NewTariff As TarifInfo

            ' With no tariff passed, a new TarifInfo is built and given ParentTarifGUID as its
            ' GUID. Otherwise the passed tariff is reused, so any field this method does not set
            ' keeps its earlier value.
            If IsNothing(Tariff) Then
                NewTariff = New TarifInfo(NameText.Text, TrafCost.Text, DayCost.Text, DayOrMonth.SelectedIndex, False, CreditText.Text, PayIfActive, StartBal.Text)
                NewTariff.GUID = ParentTarifGUID
            Else
                NewTariff = Tariff
                NewTariff.Name = NameText.Text
                NewTariff.TrafficCost = TrafCost.Text
                NewTariff.DayCost = DayCost.Text
                NewTariff.DayOrMonthCost = DayOrMonth.SelectedIndex
                NewTariff.Credit = CreditText.Text
                NewTariff.PayIfActive = PayIfActive
                NewTariff.DefaultBallance = StartBal.Text
            End If
            ' If PartPayType1 is checked the type is Always. Any other state means AfterNdays,
            ' which uses the PartPayAfterDays count stored on the next line.
            If PartPayType1.Checked = True Then NewTariff.PartPayType = TarifInfo.PartPayTypeInfo.Always Else NewTariff.PartPayType = TarifInfo.PartPayTypeInfo.AfterNdays
            NewTariff.PartPayAfterDays = PartPayAfterDays.Text

            NewTariff.Note = Note.Text


            ' All eight lists are emptied before the ServicesList rows are read. This stops
            ' services from an earlier call staying in them when they are handed to the tariff
            ' below.
            EnterTariffServicesListGUIDs.Clear()
            EnterTariffServicesListGUIDs2.Clear()
            LeaveTariffServicesListGUIDs.Clear()
            LeaveTariffServicesListGUIDs2.Clear()
            ClientStartServicesListGUIDs.Clear()
            ClientStartServicesListGUIDs2.Clear()
            ClientStopServicesListGUIDs.Clear()
            ClientStopServicesListGUIDs2.Clear()

            ' If reading a row throws, the error is logged and the method goes on. The tariff then
            ' gets the lists as filled up to that row.
            Try





                ' Tag(0) is the service GUID, Tag(1) picks the event (0 to 3) and Tag(2) picks the
                ' first list when 0, else the second; leaving the tariff the other way round (its
                ' second list holds the services turned on, the "+" rows). Items whose GUID
                ' matches no service are skipped.
                For Each lvi As ListViewItem In ServicesList.Items
                    Dim add As CustomServiceInfo = FindServiceIndexFromGUID(lvi.Tag(0))
                    If IsNothing(add) = False Then

                        Select Case lvi.Tag(1)
                            Case 0
                                If lvi.Tag(2) = 0 Then EnterTariffServicesListGUIDs.Add(add.GUID) Else EnterTariffServicesListGUIDs2.Add(add.GUID) 'вход в тариф
                            Case 1
                                If lvi.Tag(2) = 0 Then LeaveTariffServicesListGUIDs2.Add(add.GUID) Else LeaveTariffServicesListGUIDs.Add(add.GUID) 'Выход из тарифа
                            Case 2
                                If lvi.Tag(2) = 0 Then ClientStartServicesListGUIDs.Add(add.GUID) Else ClientStartServicesListGUIDs2.Add(add.GUID)
                            Case 3
                                If lvi.Tag(2) = 0 Then ClientStopServicesListGUIDs.Add(add.GUID) Else ClientStopServicesListGUIDs2.Add(add.GUID)

                        End Select
                    End If
                Next

            Catch ex As Exception
                ErrorToLog(ex, "", True, False)
            End Try


            ' The RADIUS attributes are replaced as a whole from the form's collection, not merged
            ' with what the tariff already held. AutoAddRanges is handled the same way further
            ' down.
            NewTariff.RADIUS_Attributes.Clear()
            NewTariff.RADIUS_Attributes.AddRange(RADIUS_Attributes)
            NewTariff.UserManagerProfile = UserManagerProfile.Text
            NewTariff.LinkedTurbo = TurbosBOX.Tag

            ' The checkbox only counts while TurbosBOX shows a name. An empty box stores False
            ' whatever the checkbox says. The friendly-access and delayed-fee settings below
            ' follow the same rule.
            If TurbosBOX.Text.Length > 0 Then NewTariff.TurboEnabled = TurboEnabled.Checked Else NewTariff.TurboEnabled = False


            ' This value from FriendlyBOX.Tag does not last. Further down it is replaced by a
            ' lookup of FriendlyBOX.Text by name.
            NewTariff.LinkedFriendlyAccess = FriendlyBOX.Tag

            If FriendlyBOX.Text.Length > 0 Then NewTariff.UseFriendlyAccess = UseFriendlyAccess.Checked Else NewTariff.UseFriendlyAccess = False

            NewTariff.CreditSpeedProz = CreditProz.Text
            NewTariff.PayIfStoped = PayIfstoped.Checked
            NewTariff.PayIfstopedDays = PayIfstopedDays.Text
            NewTariff.PayIfStopedType = PayIfStopedType.SelectedIndex
            NewTariff.FeeAfterNpays = FeeAfterNpays.Text
            NewTariff.LinkedDelayedPay = CreditsBOX.Tag
            If CreditsBOX.Text.Length > 0 Then NewTariff.DelayedFeeEnabled = DelayedFeeEnable.Checked Else NewTariff.DelayedFeeEnabled = False

            NewTariff.LinkedAdrList = LinkedList.Text

            NewTariff.DayOrMonth2 = DayOrMonth2.SelectedIndex
            NewTariff.AutoAddClients = AutoAddClients.Checked
            NewTariff.AutoAddRanges.Clear()

            NewTariff.AutoAddRanges.AddRange(MyIPRanges)

            NewTariff.UseCallerID = CallerID.Checked
            NewTariff.CallerIDMode = CallerIDMode.SelectedIndex
            NewTariff.SimpleQueueParent = SimpleQueueParent.Text
            NewTariff.DefInterface = DefInterface.Text
            NewTariff.GroupOnBallance = GroupOnBallance
            NewTariff.TrafficCostOut = TrafCostOut.Text
            NewTariff.UseTimePay = UseTimePay
            ' The prefix goes through Translit before it is stored, so the tariff keeps the
            ' converted text, not the raw input.
            NewTariff.ContractPreffix = Translit(ContractPreffix.Text)
            NewTariff.RefreshIP = RefreshIP.Checked
            NewTariff.CorrectBallanceOnPrePayment = CorrectBallanceOnPrePayment.Checked

            NewTariff.EnterTariffServicesListGUIDs = EnterTariffServicesListGUIDs
            NewTariff.EnterTariffServicesListGUIDs2 = EnterTariffServicesListGUIDs2
            NewTariff.LeaveTariffServicesListGUIDs = LeaveTariffServicesListGUIDs
            NewTariff.LeaveTariffServicesListGUIDs2 = LeaveTariffServicesListGUIDs2
            NewTariff.ClientStartServicesListGUIDs = ClientStartServicesListGUIDs
            NewTariff.ClientStartServicesListGUIDs2 = ClientStartServicesListGUIDs2
            NewTariff.ClientStopServicesListGUIDs = ClientStopServicesListGUIDs
            NewTariff.ClientStopServicesListGUIDs2 = ClientStopServicesListGUIDs2


            ' A period length of zero or less falls back to 30 days. The corrected value is also
            ' kept in the form's Periodlen field.
            If Periodlen <= 0 Then Periodlen = 30
            NewTariff.UseBlockDelay = UseBlockDelay.Checked
            NewTariff.BlockDelaySize = BlockDelaySize.Text

            NewTariff.PeriodLen = Periodlen
            NewTariff.TarifFeeTime = TarifFeeTime.SelectedIndex

            NewTariff.UseFakeLimits = UseFakeLimits
            NewTariff.FakeTopRx = FakeTopRx
            NewTariff.FakeTopTx = FakeTopTx
            NewTariff.HideTrafficLimits = HideTrafficLimits
            NewTariff.LinkedPoolGUID = PoolGUID
            NewTariff.LinkedPoolGUID2 = PoolGUID2

            NewTariff.ChangeTarifCost = ChangeTarifCost.Text
            NewTariff.TarifDescr = TarifDescr.Text
            NewTariff.ChangeTarifTerms2 = ChangeTarifTerms2.Text

            NewTariff.TarifsToChange.Clear()
            ' TarifsToChange is rebuilt from the items checked in GroupsList, dropping any earlier
            ' entries.
            NewTariff.TarifsToChange.AddRange(GetCheckedItems2(GroupsList))


            NewTariff.Information = Information.Text
            NewTariff.PayTime = PayTime.SelectedIndex
            NewTariff.PortPay = PortPay.Text

            ' A disabled PartPay box is unchecked first, so its hidden checked state cannot reach
            ' the tariff.
            If PartPay.Enabled = False Then PartPay.Checked = False
            NewTariff.PartPay = PartPay.Checked
            NewTariff.PartPayAfterBlock = PartPayAfterBlock.Checked

            NewTariff.ResetTrafficAfterSetTarif = ResetTrafficAfterSetTarif.Checked
            ' BadDecimalSeparator is replaced by GoodDecimalSeparator before the text is assigned,
            ' so the value converts whichever separator was typed.
            NewTariff.FreeTraffic = FreeTraf.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)
            NewTariff.FreeTime = FreeTime.Text
            ' The flag is stored inverted: a checked box saves False and an unchecked box saves
            ' True.
            NewTariff.AlwaysFullPay = Not AlwaysFullPay.Checked
            NewTariff.CreditSpeedType = CreditSpeedType.SelectedIndex
            NewTariff.AccessWhenBlockedType = AccessWhenBlockedType.SelectedIndex
            NewTariff.ReservingEnabled = ReservingEnabled.Checked
            NewTariff.Priority = PriorityBOX.Text
            NewTariff.PlanedStartAtFirst = PlanedStartAtFirst.Checked
            NewTariff.PlanedStartAtFirstSize = PlanedStartAtFirstSize.Text
            NewTariff.AfterBlockMonthPaymentNeeded = AfterBlockMonthPaymentNeeded.Checked

            ' If the name matches no reservation, LinkedReservation is left unchanged. For a new
            ' tariff that means whatever value the constructor left.
            Dim Reservation As ReservingInfo = FindReservationIndex(ReservingBOX.Text)
            If IsNothing(Reservation) = False Then NewTariff.LinkedReservation = Reservation.GUID
            NewTariff.SQkind = SQkind.Text

            NewTariff.GetoutAfterPeriod = GetoutAfterPeriod.Checked
            NewTariff.AccessWhenBlockedSpeedPercent = BlockedSpeed.Text
            NewTariff.BlockWithoutAgent = BlockWithoutAgent.Checked
            NewTariff.PPPprofile = PPPprofile.Text
            NewTariff.PPPprofile2 = PPPprofile2.Text
            NewTariff.NoWriteGetway = NoWriteGetwayCheck.Checked
            NewTariff.InputTrafWithOutput = InputTrafWithOutput.Checked
            NewTariff.AfterChangeTarifUseRecalculate = AfterChangeTarifUseRecalculate.Checked
            NewTariff.AfterEndTarifUseRecalculate = AfterEndTarifUseRecalculate.Checked

            NewTariff.TarifFeeDate = TarifFeeDate.Text
            NewTariff.OutInterface2 = OutInterface2.Text

            NewTariff.MinTrafficSize = MinTrafficSize.Text
            NewTariff.TopRx = RxText.Text
            NewTariff.TopTx = TxText.Text

            ' Builds day-by-hour grids. New Single(6, 23) has indices 0..6 and 0..23, which is 168
            ' cells. Each cell is filled with the flat TopTx/TopRx limits set just above, so those
            ' lines must run first. The grids are passed to GetTimeBilling as defaults, and its
            ' result replaces TimeBilling.
            NewTariff.TimeBilling.TopTx24h = New Single(6, 23) {}
            NewTariff.TimeBilling.TopRx24h = New Single(6, 23) {}
            For ih = 0 To 23
                For id = 0 To 6
                    NewTariff.TimeBilling.TopTx24h(id, ih) = NewTariff.TopTx
                    NewTariff.TimeBilling.TopRx24h(id, ih) = NewTariff.TopRx
                Next
            Next
            NewTariff.TimeBilling = GetTimeBilling(TimeList, False, NewTariff.TimeBilling.TopRx24h, NewTariff.TimeBilling.TopTx24h, False)
            ' The first loop removes this tariff's GUID from every cashier. The second adds it
            ' back only for cashiers listed in LinkedCashiers, so the cashier links end up
            ' matching the form. ProcessCashierGroups runs after each change.
            For i = 0 To MyParams.CashiersList.Count - 1
                MyParams.CashiersList(i).CashierGroups.Remove(NewTariff.GUID)
                MyParams.CashiersList(i).ProcessCashierGroups()
            Next


            For i = 0 To MyParams.CashiersList.Count - 1
                If LinkedCashiers.IndexOf(MyParams.CashiersList(i).GUID) > -1 Then
                    MyParams.CashiersList(i).CashierGroups.Add(NewTariff.GUID)
                    MyParams.CashiersList(i).ProcessCashierGroups()
                End If
            Next


            ' Any "/" characters are removed from the name before it is stored.
            NewTariff.SKAT_DPI_Name = SKAT_DPI_Name.Text.Replace("/", "")

            NewTariff.UseTelnet = UseTelnet.Checked
            ' If the telnet lookup throws, the error is ignored and TelnetConnection keeps its
            ' previous value.
            Try
                NewTariff.TelnetConnection = GetTelnetGUID(TelnetConnectionsList)
            Catch ex As Exception

            End Try

            NewTariff.TelnetOnCommands = OnCommands.Text
            NewTariff.TelnetOffCommands = OffCommands.Text
            NewTariff.NoPayOnLowerTariff = NoPayOnLowerTariff.Checked
            NewTariff.UseScript = UseScript.Checked
            Try
                ' Index 0 of each script combo is not a script, so index n maps to ScriptsList(n -
                ' 1). For example, index 3 gives ScriptsList(2), while 0 or -1 gives GUID 0. If
                ' the first line throws, the second is skipped.
                NewTariff.LinkedOnScriptGUID = If(ScriptsList1.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList1.SelectedIndex - 1).GUID, 0)
                NewTariff.LinkedOffScriptGUID = If(ScriptsList2.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList2.SelectedIndex - 1).GUID, 0)
            Catch ex As Exception

            End Try

            ' A lookup by name replaces the Tag value set above. When no service has that name,
            ' LinkedFriendlyAccess becomes -1.
            If FriendlyBOX.Text.Length > 0 Then NewTariff.UseFriendlyAccess = UseFriendlyAccess.Checked Else NewTariff.UseFriendlyAccess = False
            Dim FindFriendly As CustomServiceInfo = FindServiceIndex(FriendlyBOX.Text)
            If IsNothing(FindFriendly) = False Then NewTariff.LinkedFriendlyAccess = FindFriendly.GUID Else NewTariff.LinkedFriendlyAccess = -1

            NewTariff.PortFeeMaxDays = PortFeeMaxDays.Text
            NewTariff.DefaultBallanceOption = DefaultBallanceOption1.Checked

            NewTariff.FeeTime = FeeTime.Text
            NewTariff.UserSideTariffID = UserSideTariffID.Text
            NewTariff.UseBlockTariff = UseBlockTariff.Checked
            SaveLimits(NewTariff)

            NewTariff.NoPayAtTheEnd = NoPayAtTheEnd.Text
            ' For each router entry, ParentTarifGUID is removed and then added again only if the
            ' entry's GUID is in LinkedTiks. This leaves at most one link per entry, and only on
            ' the selected ones.
            For i2 = MyParams.ConnectParams.Count - 1 To 0 Step -1

                MyParams.ConnectParams(i2).LinkedTarifs.Remove(ParentTarifGUID)
                If LinkedTiks.IndexOf(MyParams.ConnectParams(i2).GUID) > -1 Then
                    MyParams.ConnectParams(i2).LinkedTarifs.Add(ParentTarifGUID)
                End If
            Next

            NewTariff.UseCustomGateway = UseCustomGateway.Checked
            NewTariff.CustomGateway = CustomGateway.Text

            ' The next tariff is read from the label's Tag, not from its text.
            NewTariff.NextTariff = NextTariffLabel.Tag
            NewTariff.UseAutoNextTariff = UseAutoNextTariff.Checked
            NewTariff.NextTariffAfter = NextTariffAfter.Text
            NewTariff.OnlyFullPayments = OnlyFullPayments.Checked
            SaveLanguage()
            SaveLanguageExt(NewTariff)
            NewTariff.AllLanguagesOneText = AllLanguagesOneText.Checked

            Return NewTariff
        Catch ex As Exception
            ' Any failure is logged and Nothing is returned, so callers must check for Nothing.
            ' Changes already made to the cashier and ConnectParams lists before the failure stay
            ' in place.
            ErrorToLog(ex, "", False, True)
        End Try


        Return Nothing

    End Function
End Class
