''' <summary>
''' The remote console's client group window at work: its lists filled from the console's settings
''' model, a group shown (FillFromGroup) or a new one started, its payment systems, masters and
''' RADIUS attributes, and OK, which sends the group to the server (ADD_GROUP with the group's XML:
''' the server adds it, or replaces the group of the same GUID, and sends every console its group
''' list again).
''' </summary>
Partial Friend Class AddUserGroup

    ''' <summary>
    ''' The group shown; Nothing for a new group.
    ''' </summary>
    Friend MyGroup As Settings.GroupInfo

    Friend Sub New()
        InitializeComponent()
        MyIPRanges = New List(Of IPRange)
        LinkedCashiers = New List(Of Long)
        LinkedTIKs = New List(Of Long)
        RADIUS_Attributes = New List(Of Settings.RADIUS_Attribute_Info)
        MastersGUIDs = New List(Of Long)
        FillLists()
    End Sub

    ''' <summary>
    ''' The payment system lists of the window, each with the kind of payment system it lists.
    ''' </summary>
    Private Function PaymentBoxes() As Dictionary(Of ComboBox, Settings.PaymentTypeID)
        Return New Dictionary(Of ComboBox, Settings.PaymentTypeID) From {
            {LinkedLiqpay, Settings.PaymentTypeID.LiqPay}, {LinkedYandex, Settings.PaymentTypeID.YandexMoney}, {LinkedPayeer, Settings.PaymentTypeID.Payeer},
            {LinkedOnpay, Settings.PaymentTypeID.Onpay}, {LinkedVivaWallet, Settings.PaymentTypeID.VivaWallet}, {LinkedYaKassa, Settings.PaymentTypeID.Yandex_Kassa},
            {LinkedSberbank, Settings.PaymentTypeID.Sberbank}, {LinkedTinkoff, Settings.PaymentTypeID.Tinkoff}, {LinkedPayPlug, Settings.PaymentTypeID.PayPlug},
            {LinkedROBOKASSA, Settings.PaymentTypeID.ROBOKASSA}, {LinkedProdamus, Settings.PaymentTypeID.Prodamus}, {LinkedBusinessRU, Settings.PaymentTypeID.BusinessRU},
            {LinkedClickUZ, Settings.PaymentTypeID.Click}, {linkediPayUA, Settings.PaymentTypeID.iPay}, {LinkedInitPRO, Settings.PaymentTypeID.InitPRO},
            {LinkedPayMe, Settings.PaymentTypeID.PayMe}, {LinkedPayHUB, Settings.PaymentTypeID.PayHUB}, {LinkedModulbank, Settings.PaymentTypeID.Modulbank},
            {LinkedKITonline, Settings.PaymentTypeID.KITonline}, {LinkedRNKB, Settings.PaymentTypeID.RNKB}, {LinkedPSB, Settings.PaymentTypeID.PSB},
            {LinkedAlphabank, Settings.PaymentTypeID.Alphabank}, {LinkedPayAnyway, Settings.PaymentTypeID.PayAnyWay}, {LinkedPayKeeper, Settings.PaymentTypeID.PayKeeper}}
    End Function

    ''' <summary>
    ''' The GUID of the payment system chosen in Box (0: none).
    ''' </summary>
    Private Function PaymentGUID(Box As ComboBox) As Long
        Dim P As Settings.PaymentTypeInfo = GetPaymentsByType(PaymentBoxes()(Box)).Find(Function(X) X.Name = Box.Text)
        Return If(IsNothing(P), 0, P.GUID)
    End Function

    ''' <summary>
    ''' Lists Box's payment systems again and chooses the one of GUID.
    ''' </summary>
    Private Sub ShowPayment(Box As ComboBox, GUID As Long)
        Dim P As Settings.PaymentTypeInfo = FindPaymentByGUID(GUID)
        FillPaymentToCombo(Box, PaymentBoxes()(Box), If(IsNothing(P) OrElse GUID = 0, "", P.Name), NowClosing)
    End Sub

    ''' <summary>
    ''' The lists the window chooses from: the routers' interfaces, WAN interfaces, PPP profiles and
    ''' DHCP servers, the address pools, telnet connections, scripts, SMS cards, masters and
    ''' UserManager owners (the payment systems' lists are filled with the group shown).
    ''' </summary>
    Private Sub FillLists()
        Try
            DHCP_Servers.Items.Add("all")
            For Each Box In {DefInterface, OutInterface2, PPPprofile, PPPprofile2}
                Box.Items.Add("")
            Next
            For Each C As Settings.Connection In MyParams.ConnectParams
                For Each I As String In C.InterfacesList
                    If I.Length > 1 AndAlso Not DefInterface.Items.Contains(I) Then DefInterface.Items.Add(I)
                Next
                For Each I In C.InterfaceBallance
                    If I.IsWAN AndAlso I.IsVisible AndAlso Not OutInterface2.Items.Contains(I.InterfaceName) Then OutInterface2.Items.Add(I.InterfaceName)
                Next
                For Each P As String In C.PPPprofiles
                    If P.Length > 1 AndAlso Not PPPprofile.Items.Contains(P) Then
                        PPPprofile.Items.Add(P)
                        PPPprofile2.Items.Add(P)
                    End If
                Next
                For Each D As String In C.DHCP_Servers
                    If D.Length > 1 AndAlso Not DHCP_Servers.Items.Contains(D) Then DHCP_Servers.Items.Add(D)
                Next
            Next
            For Each Box In {PoolCombo, PoolCombo2}
                Box.Items.Add("")
                Box.Items.AddRange(MyParams.DHCPPools.Select(Function(P) CObj(P.Name)).ToArray)
            Next
            FillTelnetConnections(TelnetConnectionsList, "")
            FillScriptsLists(ScriptsList1, "", True)
            FillScriptsLists(ScriptsList2, "", True)
            FillUserManagerOwners(UserManagerCustomer)
            For Each Box In {ParentSMSCard, ParentTelegramCard, ParentMaxCard}
                Box.Items.Add("")
                Box.Items.AddRange(MyParams.SMSCards.Select(Function(C) CObj(C.CardName)).ToArray)
            Next
            MastersList.Items.Add("")
            MastersGUIDs.Add(0)
            For Each M As Settings.MasterInfo In MyParams.TicketsMasters
                MastersList.Items.Add(If(M.FIO2.Trim.Length = 0, M.Login, M.FIO2))
                MastersGUIDs.Add(M.GUID)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the group G for editing (Nothing: a new group). Every field CreateGroup writes back is
    ''' read from G.
    ''' </summary>
    Friend Sub FillFromGroup(G As Settings.GroupInfo)
        On Error Resume Next
        MyGroup = G
        ParentGUID = If(IsNothing(G), 0, G.GUID)
        NameText.Tag = If(IsNothing(G), "", G.Name)
        If IsNothing(G) Then
            Text = Strings(409)
            TotalQueueType.Text = "default-small"
            SQkind.Text = "sfq"
            For Each Box In PaymentBoxes().Keys
                ShowPayment(Box, 0)
            Next
            Exit Sub
        End If
        Text = Strings(408) & " - " & G.Name
        NameText.Text = G.Name
        DefInterface.Text = G.DefInterface
        DHCP_Servers.Text = G.DHCP_Server
        Dim P1 As Integer = FindDHCPPoolIndexFromGUID(G.LinkedPoolGUID)
        If P1 > -1 Then PoolCombo.Text = MyParams.DHCPPools(P1).Name
        Dim P2 As Integer = FindDHCPPoolIndexFromGUID(G.LinkedPoolGUID2)
        If P2 > -1 Then PoolCombo2.Text = MyParams.DHCPPools(P2).Name
        AutoAdd.Checked = G.AutoAdd
        MyIPRanges.AddRange(G.AutoAddRanges)
        IPsList.VirtualListSize = MyIPRanges.Count
        OutInterface2.Text = G.OutInterface2
        BlockWithoutAgent.Checked = G.BlockWithoutAgent
        AddOnlyOnCreate.Checked = G.AddOnlyOnCreate
        ContractPreffix.Text = G.ContractPreffix
        PPPprofile.Text = G.PPPprofile
        PPPprofile2.Text = G.PPPprofile2
        NoWriteGetwayCheck.Checked = G.NoWriteGetway
        ChangePortStatus.Checked = G.ChangePortStatus
        InputTrafWithOutput.Checked = G.InputTrafWithOutput
        GetUsersFirstMAC.Checked = G.GetUsersFirstMAC
        PersonalWebAuth.Checked = G.PersonalWebAuth
        UseInterfaceSpeedLimit.Checked = G.UseInterfaceSpeedLimit
        InfineteAdrList.Checked = G.InfineteAdrList
        WriteToACL.Checked = G.WriteToACL
        Information.Text = G.Information
        TotalQueueType.Text = G.TotalQueueType
        UseClientID.Checked = G.UseClientID
        AbsoluteSpeed.Checked = G.AbsoluteSpeed
        AbsoluteSpeedProz.Text = G.AbsoluteSpeedProz
        AbsoluteSpeedType.SelectedIndex = G.AbsoluteSpeedType
        TotalSpeed.Checked = G.TotalSpeed
        TotalSpeedProz.Text = G.TotalSpeedProz
        SQkind.Text = If(G.SQkind.Length = 0, "sfq", G.SQkind)
        SetTelnetIndex(TelnetConnectionsList, G.TelnetConnection)
        UseTelnet.Checked = G.UseTelnet
        OnCommands.Text = G.TelnetOnCommands
        OffCommands.Text = G.TelnetOffCommands
        UseScript.Checked = G.UseScript
        ScriptsList1.SelectedIndex = FindScriptFromGUID(G.LinkedOnScriptGUID) + 1
        ScriptsList2.SelectedIndex = FindScriptFromGUID(G.LinkedOffScriptGUID) + 1
        LinkedTIKs.AddRange(G.LinkedTiks)
        For Each C As Settings.CashierInfo In MyParams.CashiersList
            If C.CashierGroups.Contains(G.GUID) Then LinkedCashiers.Add(C.GUID)
        Next
        SyncToUserManager.Checked = G.SyncToUserManager
        UserManagerCustomer.Text = G.UserManagerCustomer
        UserManagerProfile.Text = G.UserManagerProfile
        UserManagerChangeUserState.Checked = G.UserManagerChangeUserState
        NoDHCPandARPForPPP.Checked = G.NoDHCPandARPForPPP
        SetInterfaceIP.Checked = G.SetInterfaceIP
        OnlySMS.Checked = G.OnlySMS
        LinkedQiwiBOX.Text = G.LinkedQiwiBOX
        Dim Card As SMSCardsInfo = FindSMSCardIndex2(G.ParentSMSCard)
        If Not IsNothing(Card) Then ParentSMSCard.Text = Card.CardName
        Card = FindSMSCardIndex2(G.ParentTelegramCard)
        If Not IsNothing(Card) Then ParentTelegramCard.Text = Card.CardName
        MastersList.SelectedIndex = Math.Max(0, MastersGUIDs.IndexOf(G.DefaultMaster))
        RADIUS_Attributes.AddRange(G.RADIUS_Attributes)
        RADIUS_Attributes_List.VirtualListSize = RADIUS_Attributes.Count
        LimitsOnOFF.Checked = G.LimitsOnOFF
        RxText.Text = G.TopRx
        TxText.Text = G.TopTx
        TimeCheck.Checked = G.UseTimeBilling
        For Each Pair In {({LinkedLiqpay, G.LinkedLiqpay}), ({LinkedYandex, G.LinkedYandex}), ({LinkedPayeer, G.LinkedPayeer}), ({LinkedOnpay, G.LinkedOnpay}),
                          ({LinkedVivaWallet, G.LinkedVivaWallet}), ({LinkedYaKassa, G.LinkedYaKassa}), ({LinkedSberbank, G.LinkedSberbank}), ({LinkedTinkoff, G.LinkedTinkoff}),
                          ({LinkedPayPlug, G.LinkedPayPlug}), ({LinkedROBOKASSA, G.LinkedROBOKASSA}), ({LinkedProdamus, G.LinkedProdamus}), ({LinkedBusinessRU, G.LinkedBusinessRU}),
                          ({LinkedClickUZ, G.LinkedClickUZ}), ({linkediPayUA, G.LinkediPayUA}), ({LinkedInitPRO, G.LinkedInitPRO}), ({LinkedPayMe, G.LinkedPayMe}),
                          ({LinkedPayHUB, G.LinkedPayHUB}), ({LinkedModulbank, G.LinkedModulbank}), ({LinkedKITonline, G.LinkedKITonline}), ({LinkedRNKB, G.LinkedRNKB}),
                          ({LinkedPSB, G.LinkedPSB}), ({LinkedAlphabank, G.LinkedAlphabank}), ({LinkedPayAnyway, G.LinkedPayAnyWay}), ({LinkedPayKeeper, G.LinkedPayKeeper})}
            ShowPayment(Pair(0), Pair(1))
        Next
    End Sub

    ''' <summary>
    ''' The group as the window shows it: the group shown (a copy) or a new one, with the window's
    ''' values.
    ''' </summary>
    Friend Function CreateGroup() As Settings.GroupInfo
        Dim G As Settings.GroupInfo
        If IsNothing(MyGroup) Then
            G = New Settings.GroupInfo(NameText.Text.Trim, 0, "", 0, 0)
        Else
            G = MyGroup.Clone
            G.Name = NameText.Text.Trim
        End If
        G.DefInterface = DefInterface.Text
        G.DHCP_Server = DHCP_Servers.Text
        Dim Pool As DHCPpool = FindDHCPPoolIndexFromName(PoolCombo.Text)
        G.LinkedPoolGUID = If(IsNothing(Pool), 0, Pool.GUID)
        Pool = FindDHCPPoolIndexFromName(PoolCombo2.Text)
        G.LinkedPoolGUID2 = If(IsNothing(Pool), 0, Pool.GUID)
        G.AutoAdd = AutoAdd.Checked
        G.AutoAddRanges = New List(Of IPRange)(MyIPRanges)
        G.OutInterface2 = OutInterface2.Text
        G.BlockWithoutAgent = BlockWithoutAgent.Checked
        G.AddOnlyOnCreate = AddOnlyOnCreate.Checked
        G.ContractPreffix = ContractPreffix.Text
        G.PPPprofile = PPPprofile.Text
        G.PPPprofile2 = PPPprofile2.Text
        G.NoWriteGetway = NoWriteGetwayCheck.Checked
        G.ChangePortStatus = ChangePortStatus.Checked
        G.InputTrafWithOutput = InputTrafWithOutput.Checked
        G.GetUsersFirstMAC = GetUsersFirstMAC.Checked
        G.PersonalWebAuth = PersonalWebAuth.Checked
        G.UseInterfaceSpeedLimit = UseInterfaceSpeedLimit.Checked
        G.InfineteAdrList = InfineteAdrList.Checked
        G.WriteToACL = WriteToACL.Checked
        G.Information = Information.Text
        G.TotalQueueType = TotalQueueType.Text
        G.UseClientID = UseClientID.Checked
        G.AbsoluteSpeed = AbsoluteSpeed.Checked
        G.AbsoluteSpeedProz = Math.Max(1, Math.Min(100, Val(AbsoluteSpeedProz.Text)))
        G.AbsoluteSpeedType = Math.Max(0, AbsoluteSpeedType.SelectedIndex)
        G.TotalSpeed = TotalSpeed.Checked
        G.TotalSpeedProz = Val(TotalSpeedProz.Text)
        G.SQkind = If(SQkind.Text.Length = 0, "sfq", SQkind.Text)
        G.UseTelnet = UseTelnet.Checked
        G.TelnetConnection = GetTelnetGUID(TelnetConnectionsList)
        G.TelnetOnCommands = OnCommands.Text
        G.TelnetOffCommands = OffCommands.Text
        G.UseScript = UseScript.Checked
        G.LinkedOnScriptGUID = If(ScriptsList1.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList1.SelectedIndex - 1).GUID, 0)
        G.LinkedOffScriptGUID = If(ScriptsList2.SelectedIndex >= 1, MyParams.ScriptsList(ScriptsList2.SelectedIndex - 1).GUID, 0)
        G.LinkedTiks = New List(Of Long)(LinkedTIKs)
        G.SyncToUserManager = SyncToUserManager.Checked
        G.UserManagerCustomer = UserManagerCustomer.Text
        G.UserManagerProfile = UserManagerProfile.Text
        G.UserManagerChangeUserState = UserManagerChangeUserState.Checked
        G.NoDHCPandARPForPPP = NoDHCPandARPForPPP.Checked
        G.SetInterfaceIP = SetInterfaceIP.Checked
        G.OnlySMS = OnlySMS.Checked
        G.LinkedQiwiBOX = LinkedQiwiBOX.Text
        Dim Card As Integer = FindSMSCardIndex(ParentSMSCard.Text)
        G.ParentSMSCard = If(Card > -1, MyParams.SMSCards(Card).GUID, 0)
        Card = FindSMSCardIndex(ParentTelegramCard.Text)
        G.ParentTelegramCard = If(Card > -1, MyParams.SMSCards(Card).GUID, 0)
        G.DefaultMaster = If(MastersList.SelectedIndex > 0, MastersGUIDs(MastersList.SelectedIndex), 0)
        G.RADIUS_Attributes = New List(Of Settings.RADIUS_Attribute_Info)(RADIUS_Attributes)
        G.LimitsOnOFF = LimitsOnOFF.Checked
        G.TopRx = Val(RxText.Text)
        G.TopTx = Val(TxText.Text)
        G.UseTimeBilling = TimeCheck.Checked
        G.LinkedLiqpay = PaymentGUID(LinkedLiqpay)
        G.LinkedYandex = PaymentGUID(LinkedYandex)
        G.LinkedPayeer = PaymentGUID(LinkedPayeer)
        G.LinkedOnpay = PaymentGUID(LinkedOnpay)
        G.LinkedVivaWallet = PaymentGUID(LinkedVivaWallet)
        G.LinkedYaKassa = PaymentGUID(LinkedYaKassa)
        G.LinkedSberbank = PaymentGUID(LinkedSberbank)
        G.LinkedTinkoff = PaymentGUID(LinkedTinkoff)
        G.LinkedPayPlug = PaymentGUID(LinkedPayPlug)
        G.LinkedROBOKASSA = PaymentGUID(LinkedROBOKASSA)
        G.LinkedProdamus = PaymentGUID(LinkedProdamus)
        G.LinkedBusinessRU = PaymentGUID(LinkedBusinessRU)
        G.LinkedClickUZ = PaymentGUID(LinkedClickUZ)
        G.LinkediPayUA = PaymentGUID(linkediPayUA)
        G.LinkedInitPRO = PaymentGUID(LinkedInitPRO)
        G.LinkedPayMe = PaymentGUID(LinkedPayMe)
        G.LinkedPayHUB = PaymentGUID(LinkedPayHUB)
        G.LinkedModulbank = PaymentGUID(LinkedModulbank)
        G.LinkedKITonline = PaymentGUID(LinkedKITonline)
        G.LinkedRNKB = PaymentGUID(LinkedRNKB)
        G.LinkedPSB = PaymentGUID(LinkedPSB)
        G.LinkedAlphabank = PaymentGUID(LinkedAlphabank)
        G.LinkedPayAnyWay = PaymentGUID(LinkedPayAnyway)
        G.LinkedPayKeeper = PaymentGUID(LinkedPayKeeper)
        Return G
    End Function

    Private Sub NameText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles NameText.KeyPress
        CheckName(sender, e)
    End Sub

    Private Sub NameText_TextChanged(sender As Object, e As EventArgs) Handles NameText.TextChanged
        CheckGroup(NameText)
    End Sub

    ''' <summary>
    ''' Sends the group to the server and closes the window; a name that is empty or another
    ''' group's is refused.
    ''' </summary>
    Private Sub OkButtonMain_Click(sender As Object, e As EventArgs) Handles OkButtonMain.Click
        CheckGroup(NameText)
        If NameText.ForeColor = Bad_Data_Color Then
            GetYesOrNo(Strings(295), "", MsgBoxStyle.Exclamation, 3)
            NameText.Select()
            Exit Sub
        End If
        SVC_Connector.CMD_Stack.Add("ADD_GROUP" & ChrW(1) & New SaveLoadCore3().GetGroupXMLstring(CreateGroup()))
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' The payment buttons open the settings of their payment system (as the settings window's
    ''' menu does), then list its payment systems again, keeping the choice.
    ''' </summary>
    Private Sub PaymentButtons_Click(sender As Object, e As EventArgs) Handles Button16.Click, Button17.Click, Button18.Click, Button19.Click, Button20.Click, Button21.Click, Button22.Click, Button23.Click
        Try
            Dim Buttons As Button() = {Button16, Button17, Button18, Button19, Button20, Button21, Button22, Button23}
            Dim Boxes As ComboBox() = {LinkedBusinessRU, LinkedClickUZ, linkediPayUA, LinkedInitPRO, LinkedPayMe, LinkedPayHUB, LinkedModulbank, LinkedKITonline}
            Dim Box As ComboBox = Boxes(Array.IndexOf(Buttons, sender))
            Dim Chosen As Long = PaymentGUID(Box)
            Using Config As New MyConfig_new
                Dim Menus As ToolStripMenuItem() = {Config.Business_ru_Menu, Config.Clik_uz_Memnu, Config.iPay_ua_Menu, Config.InitPro_Menu, Config.Paycom_uz_Menu,
                                                    Config.PayHub_ua_Menu, Config.ModulBankk_Menu, Config.KITonline}
                Menus(Array.IndexOf(Buttons, sender)).PerformClick()
            End Using
            ShowPayment(Box, Chosen)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The lists keep their choice when the mouse wheel turns over them.
    ''' </summary>
    Private Sub Lists_MouseWheel(sender As Object, e As MouseEventArgs) Handles LinkedBusinessRU.MouseWheel, LinkedClickUZ.MouseWheel, linkediPayUA.MouseWheel, LinkedInitPRO.MouseWheel, LinkedPayMe.MouseWheel, LinkedPayHUB.MouseWheel, LinkedModulbank.MouseWheel, LinkedKITonline.MouseWheel, MastersList.MouseWheel, SQkind.MouseWheel, UserManagerProfile.MouseWheel
        StopComboScroll(Height, e)
    End Sub

    ''' <summary>
    ''' A list's whole choice stays readable in its tooltip, however narrow the list.
    ''' </summary>
    Private Sub Lists_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LinkedBusinessRU.SelectedIndexChanged, LinkedClickUZ.SelectedIndexChanged, linkediPayUA.SelectedIndexChanged, LinkedInitPRO.SelectedIndexChanged, LinkedPayMe.SelectedIndexChanged, LinkedPayHUB.SelectedIndexChanged, LinkedModulbank.SelectedIndexChanged, LinkedKITonline.SelectedIndexChanged, MastersList.SelectedIndexChanged, SQkind.SelectedIndexChanged, UserManagerProfile.SelectedIndexChanged
        ToolTip1.SetToolTip(CType(sender, Control), CType(sender, Control).Text)
    End Sub

    ''' <summary>
    ''' A range of the addresses that put a client in the group: its first and last address.
    ''' </summary>
    Private Sub IPsList_RetrieveVirtualItem(sender As Object, e As RetrieveVirtualItemEventArgs) Handles IPsList.RetrieveVirtualItem
        e.Item = New ListViewItem(New String() {MyIPRanges(e.ItemIndex).StartIP, MyIPRanges(e.ItemIndex).StopIP}) With {.Tag = MyIPRanges(e.ItemIndex).GUID}
    End Sub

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

End Class
