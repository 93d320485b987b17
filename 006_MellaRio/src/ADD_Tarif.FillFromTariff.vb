''' <summary>
''' The remote console's tariff window at work: its lists filled from the console's settings model,
''' a tariff shown (FillFromTariff) or a new one started (PrepareNew), the input checks of its
''' boxes, its RADIUS attributes and extra services, and OK, which sends the tariff to the server
''' (ADD_TARIFF with the tariff's XML: the server adds it, or replaces the tariff of the same GUID,
''' and sends every console its tariff list again).
''' </summary>
Partial Class ADD_Tarif

    Friend Sub New()
        InitializeComponent()
        LinkedGroups = New List(Of String)
        LinkedCashiers = New List(Of Long)
        LinkedTiks = New List(Of Long)
        MyIPRanges = New List(Of IPRange)
        RADIUS_Attributes = New List(Of Settings.RADIUS_Attribute_Info)
        EnterTariffServicesListGUIDs = New List(Of Long)
        EnterTariffServicesListGUIDs2 = New List(Of Long)
        LeaveTariffServicesListGUIDs = New List(Of Long)
        LeaveTariffServicesListGUIDs2 = New List(Of Long)
        ClientStartServicesListGUIDs = New List(Of Long)
        ClientStartServicesListGUIDs2 = New List(Of Long)
        ClientStopServicesListGUIDs = New List(Of Long)
        ClientStopServicesListGUIDs2 = New List(Of Long)
        FillLists()
    End Sub

    ''' <summary>
    ''' The lists the window chooses from: turbos, promised payments, reservations, friendly access,
    ''' scripts, telnet connections, address pools, queue priorities and the tariffs to go on to.
    ''' </summary>
    Private Sub FillLists()
        Try
            TurbosBOX.Items.Clear()
            TurbosBOX.Items.AddRange(MyParams.Turbos.Select(Function(T) CObj(T.Name)).ToArray)
            CreditsBOX.Items.Clear()
            CreditsBOX.Items.AddRange(MyParams.DelayedPays.Select(Function(T) CObj(T.Name)).ToArray)
            ReservingBOX.Items.Clear()
            ReservingBOX.Items.AddRange(MyParams.Reservings.Select(Function(T) CObj(T.Name)).ToArray)
            FriendlyBOX.Items.Clear()
            FriendlyBOX.Items.AddRange(MyParams.ClientServices.Where(Function(S) S.ServiceType = Settings.CustomServiceInfo.ServiceTypeInfo.FriendlyAccess).Select(Function(S) CObj(S.Name)).ToArray)
            FillScriptsLists(ScriptsList1, "", True)
            FillScriptsLists(ScriptsList2, "", True)
            FillTelnetConnections(TelnetConnectionsList, "")
            For Each Box In {PoolCombo, PoolCombo2}
                Box.Items.Clear()
                Box.Items.Add("")
                Box.Items.AddRange(MyParams.DHCPPools.Select(Function(P) CObj(P.Name)).ToArray)
            Next
            ' The queue priorities of the router, 1 (highest) to 8.
            PriorityBOX.Items.Clear()
            PriorityBOX.Items.AddRange(Enumerable.Range(1, 8).Select(Function(P) CObj(CStr(P))).ToArray)
            NextTarifsBOX.Items.Clear()
            NextTarifsBOX.Items.AddRange(MyParams.Tarifs.Where(Function(T) Not T.Archive).Select(Function(T) CObj(T.Name)).ToArray)
            For Each L In {CurrencyLBL0, CurrencyLBL1, CurrencyLBL2, CurrencyLBL3, CurrencyLBL5, CurrLBL}
                L.Text = MyParams.CurrencyName
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A new tariff: the boxes hold a new tariff's values (the settings model's defaults), the lists
    ''' the server's console starts one with, and a new GUID.
    ''' </summary>
    Friend Sub PrepareNew()
        Dim Title As String = Text
        FillFromTariff(New TarifInfo)
        On Error Resume Next
        Text = Title
        Tag = 0
        ParentTarifGUID = GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        MyGroup = ""
        NameText.Tag = ""
        NameText.Text = ""
        DayOrMonth.SelectedIndex = 0
        CreditSpeedType.SelectedIndex = 0
        AccessWhenBlockedType.SelectedIndex = 0
        DayOrMonth2.SelectedIndex = 1
        PayTime.SelectedIndex = 1
        FillLinkedTarifs()
    End Sub

    ''' <summary>
    ''' Shows the tariff T for editing: every field CreateGroup writes back is read from T.
    ''' </summary>
    Friend Sub FillFromTariff(T As TarifInfo)
        On Error Resume Next
        Tag = 1
        ParentTarifGUID = T.GUID
        MyGroup = T.Name
        NameText.Tag = T.Name
        NameText.Text = T.Name
        Text = Strings(594) & " - " & T.Name
        TrafCost.Text = T.TrafficCost
        TrafCostOut.Text = T.TrafficCostOut
        DayCost.Text = T.DayCost
        DayOrMonth.SelectedIndex = T.DayOrMonthCost
        CreditText.Text = T.Credit
        PayOptions.SelectedIndex = If(T.PayIfActive, 1, 0)
        StartBal.Text = T.DefaultBallance
        If T.PartPayType = TarifInfo.PartPayTypeInfo.Always Then PartPayType1.Checked = True Else PartPayType2.Checked = True
        PartPayAfterDays.Text = T.PartPayAfterDays
        Note.Text = T.Note
        RADIUS_Attributes.AddRange(T.RADIUS_Attributes)
        RADIUS_Attributes_List.VirtualListSize = RADIUS_Attributes.Count
        UserManagerProfile.Text = T.UserManagerProfile
        Dim TB As Settings.TurboInfo = FindTurboFromGUID(T.LinkedTurbo)
        TurbosBOX.SelectedIndex = If(IsNothing(TB), -1, MyParams.Turbos.IndexOf(TB))
        TurbosBOX.Tag = T.LinkedTurbo
        TurboEnabled.Checked = T.TurboEnabled
        Dim DF As Settings.DelayedFeeInfo = FindDelayedPayFromGUID(T.LinkedDelayedPay)
        CreditsBOX.SelectedIndex = If(IsNothing(DF), -1, MyParams.DelayedPays.IndexOf(DF))
        CreditsBOX.Tag = T.LinkedDelayedPay
        DelayedFeeEnable.Checked = T.DelayedFeeEnabled
        Dim FA As Settings.CustomServiceInfo = FindServiceIndexFromGUID(T.LinkedFriendlyAccess)
        If Not IsNothing(FA) Then FriendlyBOX.Text = FA.Name
        FriendlyBOX.Tag = T.LinkedFriendlyAccess
        UseFriendlyAccess.Checked = T.UseFriendlyAccess
        Dim RS As Settings.ReservingInfo = FindReservationFromGUID(T.LinkedReservation)
        If Not IsNothing(RS) Then ReservingBOX.Text = RS.Name
        ReservingEnabled.Checked = T.ReservingEnabled
        CreditProz.Text = T.CreditSpeedProz
        PayIfstoped.Checked = T.PayIfStoped
        PayIfstopedDays.Text = T.PayIfstopedDays
        PayIfStopedType.SelectedIndex = T.PayIfStopedType
        FeeAfterNpays.Text = T.FeeAfterNpays
        LinkedList.Text = T.LinkedAdrList
        DayOrMonth2.SelectedIndex = T.DayOrMonth2
        AutoAddClients.Checked = T.AutoAddClients
        MyIPRanges.AddRange(T.AutoAddRanges)
        IPsList.VirtualListSize = MyIPRanges.Count
        CallerID.Checked = T.UseCallerID
        CallerIDMode.SelectedIndex = T.CallerIDMode
        SimpleQueueParent.Text = T.SimpleQueueParent
        DefInterface.Text = T.DefInterface
        GroupOnBallance = T.GroupOnBallance
        UseTimePay = T.UseTimePay
        ContractPreffix.Text = T.ContractPreffix
        RefreshIP.Checked = T.RefreshIP
        CorrectBallanceOnPrePayment.Checked = T.CorrectBallanceOnPrePayment
        For Each Pair In {({T.EnterTariffServicesListGUIDs, 0, 0}), ({T.EnterTariffServicesListGUIDs2, 0, 1}), ({T.LeaveTariffServicesListGUIDs2, 1, 0}), ({T.LeaveTariffServicesListGUIDs, 1, 1}),
                          ({T.ClientStartServicesListGUIDs, 2, 0}), ({T.ClientStartServicesListGUIDs2, 2, 1}), ({T.ClientStopServicesListGUIDs, 3, 0}), ({T.ClientStopServicesListGUIDs2, 3, 1})}
            For Each G As Long In CType(Pair(0), List(Of Long))
                Dim S As Settings.CustomServiceInfo = FindServiceIndexFromGUID(G)
                If Not IsNothing(S) Then ServicesList.Items.Add(ServiceRow(S, Pair(1), Pair(2)))
            Next
        Next
        UseBlockDelay.Checked = T.UseBlockDelay
        BlockDelaySize.Text = T.BlockDelaySize
        Periodlen = T.PeriodLen
        TarifFeeTime.SelectedIndex = T.TarifFeeTime
        UseFakeLimits = T.UseFakeLimits
        FakeTopRx = T.FakeTopRx
        FakeTopTx = T.FakeTopTx
        HideTrafficLimits = T.HideTrafficLimits
        Dim P1 As Integer = FindDHCPPoolIndexFromGUID(T.LinkedPoolGUID)
        If P1 > -1 Then PoolCombo.Text = MyParams.DHCPPools(P1).Name
        Dim P2 As Integer = FindDHCPPoolIndexFromGUID(T.LinkedPoolGUID2)
        If P2 > -1 Then PoolCombo2.Text = MyParams.DHCPPools(P2).Name
        ChangeTarifCost.Text = T.ChangeTarifCost
        TarifDescr.Text = T.TarifDescr
        ChangeTarifTerms2.Text = T.ChangeTarifTerms2
        LinkedGroups.AddRange(T.TarifsToChange.Select(Function(G) CStr(G)))
        FillLinkedTarifs()
        Information.Text = T.Information
        PayTime.SelectedIndex = T.PayTime
        PortPay.Text = T.PortPay
        PartPay.Checked = T.PartPay
        PartPayAfterBlock.Checked = T.PartPayAfterBlock
        ResetTrafficAfterSetTarif.Checked = T.ResetTrafficAfterSetTarif
        FreeTraf.Text = T.FreeTraffic
        FreeTime.Text = T.FreeTime
        AlwaysFullPay.Checked = Not T.AlwaysFullPay
        CreditSpeedType.SelectedIndex = T.CreditSpeedType
        AccessWhenBlockedType.SelectedIndex = T.AccessWhenBlockedType
        PriorityBOX.Text = T.Priority
        PlanedStartAtFirst.Checked = T.PlanedStartAtFirst
        PlanedStartAtFirstSize.Text = T.PlanedStartAtFirstSize
        AfterBlockMonthPaymentNeeded.Checked = T.AfterBlockMonthPaymentNeeded
        SQkind.Text = T.SQkind
        GetoutAfterPeriod.Checked = T.GetoutAfterPeriod
        BlockedSpeed.Text = T.AccessWhenBlockedSpeedPercent
        BlockWithoutAgent.Checked = T.BlockWithoutAgent
        PPPprofile.Text = T.PPPprofile
        PPPprofile2.Text = T.PPPprofile2
        NoWriteGetwayCheck.Checked = T.NoWriteGetway
        InputTrafWithOutput.Checked = T.InputTrafWithOutput
        AfterChangeTarifUseRecalculate.Checked = T.AfterChangeTarifUseRecalculate
        AfterEndTarifUseRecalculate.Checked = T.AfterEndTarifUseRecalculate
        TarifFeeDate.Text = T.TarifFeeDate
        OutInterface2.Text = T.OutInterface2
        MinTrafficSize.Text = T.MinTrafficSize
        RxText.Text = T.TopRx
        TxText.Text = T.TopTx
        LimitsOnOFF.Checked = T.LimitsOnOFF
        TimeCheck.Checked = T.UseTimeBilling
        BurstProz.Text = T.BurstProz
        BurstTime.Text = T.BurstTime
        For Each C In MyParams.CashiersList
            If C.CashierGroups.Contains(T.GUID) Then LinkedCashiers.Add(C.GUID)
        Next
        For Each C In MyParams.ConnectParams
            If C.LinkedTarifs.Contains(T.GUID) Then LinkedTiks.Add(C.GUID)
        Next
        SKAT_DPI_Name.Text = T.SKAT_DPI_Name
        UseTelnet.Checked = T.UseTelnet
        SetTelnetIndex(TelnetConnectionsList, T.TelnetConnection)
        OnCommands.Text = T.TelnetOnCommands
        OffCommands.Text = T.TelnetOffCommands
        NoPayOnLowerTariff.Checked = T.NoPayOnLowerTariff
        UseScript.Checked = T.UseScript
        ScriptsList1.SelectedIndex = FindScriptFromGUID(T.LinkedOnScriptGUID) + 1
        ScriptsList2.SelectedIndex = FindScriptFromGUID(T.LinkedOffScriptGUID) + 1
        PortFeeMaxDays.Text = T.PortFeeMaxDays
        If T.DefaultBallanceOption Then DefaultBallanceOption1.Checked = True Else DefaultBallanceOption2.Checked = True
        FeeTime.Text = T.FeeTime
        UserSideTariffID.Text = T.UserSideTariffID
        UseBlockTariff.Checked = T.UseBlockTariff
        NoPayAtTheEnd.Text = T.NoPayAtTheEnd
        UseCustomGateway.Checked = T.UseCustomGateway
        CustomGateway.Text = T.CustomGateway
        Dim NT As TarifInfo = FindTarifIndexFromGUID(T.NextTariff)
        NextTariffLabel.Tag = T.NextTariff
        If Not IsNothing(NT) Then NextTariffLabel.Text = NT.Name
        UseAutoNextTariff.Checked = T.UseAutoNextTariff
        NextTariffAfter.Text = T.NextTariffAfter
        OnlyFullPayments.Checked = T.OnlyFullPayments
        AllLanguagesOneText.Checked = T.AllLanguagesOneText
    End Sub

    ''' <summary>
    ''' A row of the extra-services list: the service, the event it goes with (the list's group:
    ''' entering or leaving the tariff, the client started or stopped) and which of the event's two
    ''' lists holds it (0 "+", 1 "-").
    ''' </summary>
    Private Function ServiceRow(S As Settings.CustomServiceInfo, EventIndex As Integer, ListIndex As Integer) As ListViewItem
        Dim Row As New ListViewItem(S.Name) With {.Tag = {S.GUID, EventIndex, ListIndex}}
        Row.SubItems.Add(If(ListIndex = 0, "+", "-"))
        If EventIndex < ServicesList.Groups.Count Then Row.Group = ServicesList.Groups(EventIndex)
        Return Row
    End Function

    ''' <summary>
    ''' Sends the tariff the window holds to the server. A new tariff leaves the window open, empty,
    ''' for the next one (as the server's console does); an edited one closes it.
    ''' </summary>
    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        Try
            For Each Box In {RxText, TxText, MinTrafficSize, DayCost, TrafCost, TrafCostOut, CreditText, StartBal, FreeTraf, BlockedSpeed, ChangeTarifCost, ChangeTarifTerms2, PortPay}
                If Not IsNumeric(Box.Text) Then Box.Text = "0"
            Next
            If Not IsNumeric(TarifFeeDate.Text) Then TarifFeeDate.Text = "1"
            If Not IsNumeric(CreditProz.Text) OrElse CSng(CreditProz.Text) = 0 Then CreditProz.Text = "100"
            If CSng(PortPay.Text) < 0 Then PortPay.Text = "0"
            If CSng(ChangeTarifCost.Text) < 0 Then ChangeTarifCost.Text = "0"
            If DayOrMonth.SelectedIndex = 3 And CSng(ChangeTarifTerms2.Text) < 30 Then ChangeTarifTerms2.Text = "30"
            If CSng(CreditText.Text) < 0 Then CreditText.Text = -CSng(CreditText.Text)
            If IsNothing(NameText.Tag) Then NameText.Tag = ""
            ' The name: at least 2 characters, not another tariff's, not shown as bad.
            If NameText.Text.Trim.Length < 2 Then MsgBox(Strings(234), MsgBoxStyle.Exclamation) : NameText.Focus() : Exit Sub
            Dim Same As TarifInfo = FindTarifIndex(NameText.Text, False, Nothing)
            If Not IsNothing(Same) AndAlso Same.GUID <> ParentTarifGUID Then MsgBox(Strings(7), MsgBoxStyle.Information) : Exit Sub
            If NameText.ForeColor.ToArgb = Bad_Data_Color.ToArgb Then MsgBox(Strings(235), MsgBoxStyle.Exclamation) : Exit Sub

            Dim Edited As TarifInfo = If(CInt(Tag) = 1, FindTarifIndexFromGUID(ParentTarifGUID), Nothing)
            Dim Tariff As TarifInfo = CreateGroup(Edited)
            If IsNothing(Tariff) Then Exit Sub
            SVC_Connector.Send("ADD_TARIFF", {New SaveLoadCore3().GetTarifXMLstring(Tariff)})

            If CInt(Tag) = 1 Then
                OK_Button_Click(sender, e)
                Exit Sub
            End If
            ' The next tariff starts empty, with a new GUID.
            NameText.Text = ""
            NameText.Select()
            ParentTarifGUID = GetRandomString(14, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
            For Each Item As ListViewItem In GroupsList.Items
                Item.Checked = False
            Next
            UsrLbl.Visible = True
            Timer1.Enabled = True
            TabControl1.SelectedIndex = 0
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The "tariff added" label shows for one tick.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        UsrLbl.Visible = False
    End Sub

#Region "Input checks"
    Private Sub Int_KeyPress(sender As Object, e As KeyPressEventArgs) Handles NextTariffAfter.KeyPress, PartPayAfterDays.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub Int_TextChanged(sender As Object, e As EventArgs) Handles NextTariffAfter.TextChanged, PartPayAfterDays.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub

    ''' <summary>
    ''' The tariff's number in UserSide: a whole number, -1 for none.
    ''' </summary>
    Private Sub UserSideTariffID_KeyPress(sender As Object, e As KeyPressEventArgs) Handles UserSideTariffID.KeyPress
        CheckMyInt2(sender, e)
    End Sub

    Private Sub UserSideTariffID_TextChanged(sender As Object, e As EventArgs) Handles UserSideTariffID.TextChanged
        CheckInt(sender, False, -32000, -1)
    End Sub

    ''' <summary>
    ''' The address list's name, as the router lists are named.
    ''' </summary>
    Private Sub LinkedList_TextChanged(sender As Object, e As EventArgs) Handles LinkedList.TextChanged
        CheckLanName(sender)
    End Sub

    ''' <summary>
    ''' The DPI profile's name holds no "/" (the saved tariff drops them).
    ''' </summary>
    Private Sub SKAT_DPI_Name_TextChanged(sender As Object, e As EventArgs) Handles SKAT_DPI_Name.TextChanged
        If SKAT_DPI_Name.Text.Contains("/") Then SKAT_DPI_Name.Text = SKAT_DPI_Name.Text.Replace("/", "")
    End Sub

    ''' <summary>
    ''' A fee after a stop counted over the year takes at most 365 days.
    ''' </summary>
    Private Sub PayIfStopedType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PayIfStopedType.SelectedIndexChanged
        CheckInt(PayIfstopedDays, True, If(PayIfStopedType.SelectedIndex = TarifInfo.DaysToFullPayType.ForYear, 365, -32000), 32000)
    End Sub
#End Region

#Region "Panels switched by their boxes"
    Private Sub PartPayType2_CheckedChanged(sender As Object, e As EventArgs) Handles PartPayType2.CheckedChanged
        PartPayAfterDays.Enabled = PartPayType2.Checked
    End Sub

    ''' <summary>
    ''' The fee's own time is set only with the "chosen time" mode.
    ''' </summary>
    Private Sub TarifFeeTime_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TarifFeeTime.SelectedIndexChanged
        TimePanel.Enabled = TarifFeeTime.SelectedIndex = TarifInfo.TarifFeeTimeType.SelectTime
    End Sub

    Private Sub UseAutoNextTariff_CheckedChanged(sender As Object, e As EventArgs) Handles UseAutoNextTariff.CheckedChanged
        AutoTariffPanel.Enabled = UseAutoNextTariff.Checked
    End Sub

    Private Sub UseCustomGateway_CheckedChanged(sender As Object, e As EventArgs) Handles UseCustomGateway.CheckedChanged
        CustomGateway.Enabled = UseCustomGateway.Checked
    End Sub

    Private Sub UseFriendlyAccess_CheckedChanged(sender As Object, e As EventArgs) Handles UseFriendlyAccess.CheckedChanged
        FriendlyAccessPanel.Enabled = UseFriendlyAccess.Checked
    End Sub

    Private Sub MainPanel_Paint(sender As Object, e As PaintEventArgs) Handles MainPanel.Paint
    End Sub

    ''' <summary>
    ''' The side buttons choose the page (their Tag).
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged, RadioButton5.CheckedChanged, RadioButton6.CheckedChanged, RadioButton7.CheckedChanged, RadioButton8.CheckedChanged
        MarkSideTab(sender, TabControl1)
    End Sub
#End Region

#Region "Extra services: turbo, promised payment, next tariff"
    Private Sub TurbosBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TurbosBOX.SelectedIndexChanged
        TurbosBOX.Tag = If(TurbosBOX.SelectedIndex < 0, 0L, MyParams.Turbos(TurbosBOX.SelectedIndex).GUID)
    End Sub

    Private Sub CreditsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CreditsBOX.SelectedIndexChanged
        CreditsBOX.Tag = If(CreditsBOX.SelectedIndex < 0, 0L, MyParams.DelayedPays(CreditsBOX.SelectedIndex).GUID)
    End Sub

    ''' <summary>
    ''' The link shows the tariff to go on to; clicking it opens the list to choose another.
    ''' </summary>
    Private Sub NextTariffLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles NextTariffLabel.LinkClicked
        NextTarifsBOX.DroppedDown = True
    End Sub

    Private Sub NextTarifsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NextTarifsBOX.SelectedIndexChanged
        Dim NT As TarifInfo = FindTarifIndex(NextTarifsBOX.Text, False, Nothing)
        If IsNothing(NT) Then Exit Sub
        NextTariffLabel.Tag = NT.GUID
        NextTariffLabel.Text = NT.Name
    End Sub

    ''' <summary>
    ''' Adds services to the event of the selected row (entering the tariff when none is selected).
    ''' </summary>
    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        Dim EventIndex As Integer = If(ServicesList.SelectedItems.Count > 0, CInt(ServicesList.SelectedItems(0).Tag(1)), 0)
        Dim Items = MyParams.ClientServices.Select(Function(S) New ListViewItem(S.Name) With {.Tag = S.GUID}).ToList
        PickChecked(Items, ToolStrip3)
        For Each I In Items.Where(Function(X) X.Checked)
            ServicesList.Items.Add(ServiceRow(FindServiceIndexFromGUID(I.Tag), EventIndex, 0))
        Next
    End Sub

    ''' <summary>
    ''' Moves the selected services to the other list of their event ("+" and "-").
    ''' </summary>
    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click, ИзменитьToolStripMenuItem.Click
        For Each Row As ListViewItem In ServicesList.SelectedItems
            Row.Tag = {Row.Tag(0), Row.Tag(1), 1 - CInt(Row.Tag(2))}
            Row.SubItems(1).Text = If(CInt(Row.Tag(2)) = 0, "+", "-")
        Next
    End Sub

    Private Sub ToolStripButton9_Click(sender As Object, e As EventArgs) Handles ToolStripButton9.Click
        For Each Row In ServicesList.SelectedItems.Cast(Of ListViewItem).ToList
            Row.Remove()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' A range of the addresses whose clients join the tariff: its first and last address.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        e.Item = New ListViewItem(New String() {MyIPRanges(e.ItemIndex).StartIP, MyIPRanges(e.ItemIndex).StopIP}) With {.Tag = MyIPRanges(e.ItemIndex).GUID}
    End Sub

#Region "RADIUS attributes"
    Private Sub RADIUS_Attributes_List_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles RADIUS_Attributes_List.RetrieveVirtualItem
        e.Item = RadiusAttrItem(RADIUS_Attributes, e.ItemIndex)
    End Sub

    ''' <summary>
    ''' Add, edit and remove, from the tool strip or the list's menu.
    ''' </summary>
    Private Sub RadiusAttr_Click(sender As Object, e As EventArgs) Handles ToolStripButton10.Click, ToolStripMenuItem3.Click, ToolStripButton11.Click, ToolStripMenuItem4.Click, ToolStripButton12.Click, ToolStripMenuItem5.Click
        RadiusAttrCommand(RADIUS_Attributes, RADIUS_Attributes_List, Array.IndexOf({ToolStripButton10, ToolStripMenuItem3, ToolStripButton11, ToolStripMenuItem4, ToolStripButton12, ToolStripMenuItem5}, sender) \ 2)
    End Sub

    Private Sub RADIUS_Attributes_List_KeyDown(sender As Object, e As KeyEventArgs) Handles RADIUS_Attributes_List.KeyDown
        RadiusAttrKeys(RADIUS_Attributes, RADIUS_Attributes_List, e)
    End Sub

    Private Sub RADIUS_Attributes_List_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RADIUS_Attributes_List.SelectedIndexChanged, RADIUS_Attributes_List.KeyUp, ContextMenuStrip3.Opening
        RadiusAttrButtons(RADIUS_Attributes_List, ToolStripButton11, ToolStripButton12, ToolStripMenuItem4, ToolStripMenuItem5)
    End Sub
#End Region

End Class
