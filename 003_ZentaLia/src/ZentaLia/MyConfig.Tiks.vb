Namespace ZentaLia
Partial Class MyConfig

    ''' <summary>
    ''' The money transfer between clients: its price and commission.
    ''' </summary>
    Private Sub Button8_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Try
            Dim dlg As New SendMoneyPrefances
            dlg.SendMoneyCost.Text = MyParams.SendMoneyPrice
            dlg.SendMoneyCommission.Text = MyParams.SendMoneyCommission

            ' Values are copied back only on OK.
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.SendMoneyPrice = dlg.SendMoneyCost.Text
                MyParams.SendMoneyCommission = dlg.SendMoneyCommission.Text
            End If

            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The authorisation of the clients by the web cabinet: its timeout and the automatic
    ''' authorisation.
    ''' </summary>
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        Try
            Dim dlg As New WebAuthParams
            dlg.Timeout.Text = MyParams.WebAuthorityTimeout
            dlg.AutoWEBAuth.Checked = MyParams.AutoWEBAuth
            dlg.WEBAuthAutoAdd.Checked = MyParams.WEBAuthAutoAdd
            dlg.WEBAuthAutoAddMaxNums.Text = MyParams.WEBAuthAutoAddMaxNums

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.WebAuthorityTimeout = dlg.Timeout.Text
                MyParams.AutoWEBAuth = dlg.AutoWEBAuth.Checked
                MyParams.WEBAuthAutoAdd = dlg.WEBAuthAutoAdd.Checked
                MyParams.WEBAuthAutoAddMaxNums = dlg.WEBAuthAutoAddMaxNums.Text
            End If

            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The LiqPay merchants and addresses; the dialog edits MyParams itself.
    ''' </summary>
    Friend Sub LipPayPreference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LipPayPreference.Click
        Try
            Dim dlg As New LiqPayPrefences
            dlg.ShowDialog()
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The routers of the settings window: address, port, ticked when enabled.
    ''' </summary>
    Private Sub FillTiks(Frm As MyConfig)
        Try
            Frm.TiksList.BeginUpdate()
            Frm.TiksList.Items.Clear()
            For Each C As Settings.Connection In MyParams.ConnectParams
                Dim Item As New ListViewItem(C.IP)
                Item.SubItems.Add(CStr(C.Port))
                Item.Checked = C.Enabled
                Item.Tag = C.GUID
                Frm.TiksList.Items.Add(Item)
            Next
            Frm.TiksList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The routers' toolbar and list menu: a new router. The router window opens past the end of
    ''' the list (TikInd = Count), so it writes no ticks itself and they are read here on OK.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click, ДобавитьКарточкуToolStripMenuItem.Click
        Try
            Dim dlg As New AddTik
            dlg.Tag = 0
            dlg.TikInd = MyParams.ConnectParams.Count
            FillBlockTarifs(dlg, 0)
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim C As New Settings.Connection(0) With {.GUID = 0, .FlowPort = GetFirstFreeFlowPort()}
                ReadTikWindow(dlg, C)
                For Each it As ListViewItem In dlg.TarifsList.CheckedItems
                    If Not IsNothing(FindTarifIndexFromGUID(CLng(it.Tag))) Then C.LinkedTarifs.Add(CLng(it.Tag))
                    Dim G As Settings.GroupInfo = FindGroupIndexFromGUID(CLng(it.Tag))
                    If Not IsNothing(G) Then G.LinkedTiks.Add(C.GUID)
                Next
                SyncLock MyParams.ConnectParams
                    MyParams.ConnectParams.Add(C)
                End SyncLock
                ReFillMikroTiks(C.GUID, TikActionInfo.Add)
                C.NeedToSync = True
                NeedToResend_MikroTiks = True
                FillTiks(Me)
            End If
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The first selected router in the router window. Its tariff and group ticks are written by
    ''' the window as they change (TikInd points at the router); the rest is written on OK.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click, ИзменитьToolStripMenuItem.Click
        Try
            If TiksList.SelectedItems.Count = 0 Then Return
            Dim C As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(CLng(TiksList.SelectedItems(0).Tag))
            If IsNothing(C) Then Return
            Dim dlg As New AddTik
            dlg.Tag = 1
            dlg.TikInd = MyParams.ConnectParams.IndexOf(C)
            dlg.TrafficAndSpeedOption0.Tag = dlg.TikInd
            ' The router's own address is no duplicate: the Tag holds the value the text is
            ' compared with.
            dlg.MTSrvText.Tag = C.IP
            dlg.MTSrvText.Text = C.IP
            dlg.MTSrvPort.Text = C.Port
            dlg.MTSrvLogin.Text = C.Login
            dlg.MTSrvPass.Text = C.Pass
            dlg.CommentText.Text = C.Comment
            Select Case C.GetTrafficAndSpeedFrom
                Case 1 : dlg.TrafficAndSpeedOption1.Checked = True
                Case 2 : dlg.TrafficAndSpeedOption2.Checked = True
                Case Else : dlg.TrafficAndSpeedOption0.Checked = True
            End Select
            FillBlockTarifs(dlg, C.BlockTarifGUID)
            dlg.AfterPayGetOutFromBlockTariff.Checked = C.AfterPayGetOutFromBlockTariff
            dlg.UseQueueTree.Checked = C.UseQueueTree
            dlg.RadioButton3.Checked = Not C.UseQueueTree
            dlg.UsePCQforSimpleQueues.Checked = C.UsePCQforSimpleQueues
            dlg.UseNetFlow.Checked = C.UseNetFlow
            ' Checked means the NetFlow target is made; the save mirrors this.
            dlg.NoCreateNetFlowTarget.Checked = Not C.NoCreateNetFlowTarget
            dlg.OnlyStaticPortNetFlow.Checked = C.OnlyStaticPortNetFlow
            dlg.NetFlowStatMode = C.NetFlowStatMode
            dlg.UseSimpleQueues = C.UseSimpleQueues
            dlg.SimpleQueuesWithOnlyConnectedUsers = C.SimpleQueuesWithOnlyConnectedUsers
            dlg.ProcessPPP = C.ProcessPPP
            dlg.ProcessPPP2 = C.ProcessPPP2
            dlg.NoSendOthersLimitsDown = C.NoSendOthersLimitsDown
            dlg.CreateNATrules = C.CreateNATrules
            dlg.OtherNAT = C.OtherNAT
            dlg.OtherMangle = C.OtherMangle
            dlg.OtherFirewall = C.OtherFirewall
            dlg.ProcessRoutes = C.ProcessRoutes
            dlg.ProcessMangle = C.ProcessMangle
            dlg.CreatePPPserv = C.CreatePPPserv
            dlg.PoolsInMikroTik = C.PoolsInMikroTik
            dlg.UseFirewall = C.UseFirewall
            dlg.ReadIPFromDHCP = C.ReadIPFromDHCP
            dlg.ReadARPFromList = C.ReadARPFromList
            dlg.AlwaysDynamicAdrLists = C.AlwaysDynamicAdrLists
            dlg.ReadHotspot = C.ReadHotspot
            dlg.ProcessUserManager = C.ProcessUserManager
            dlg.RemoveArchivePPP = C.RemoveArchivePPP
            dlg.MaxPing = C.MaxPing
            dlg.PingPacketSize = C.PingPacketSize
            dlg.PingHosts = C.PingHosts
            dlg.NoWriteGetway = C.NoWriteGetway
            dlg.Address_Lists_CreateFor_Tarifs = C.Address_Lists_CreateFor_Tarifs
            dlg.Address_Lists_CreateFor_Tarifs_OFF = C.Address_Lists_CreateFor_Tarifs_OFF
            dlg.Address_Lists_CreateFor_Tarifs_Credit = C.Address_Lists_CreateFor_Tarifs_Credit
            dlg.Address_Lists_CreateFor_Groups = C.Address_Lists_CreateFor_Groups
            dlg.Address_Lists_CreateFor_Services = C.Address_Lists_CreateFor_Services
            dlg.Address_Lists_CreateFor_Turbo = C.Address_Lists_CreateFor_Turbo
            dlg.Address_Lists_CreateFor_DelayedFee = C.Address_Lists_CreateFor_DelayedFee
            dlg.Address_Lists_CreateFor_OFFClients = C.Address_Lists_CreateFor_OFFClients
            dlg.UseOutBalance = C.UseOutBalance
            dlg.CheckAliveOnBallance = C.CheckAliveOnBallance
            dlg.InterfaceBallance.Clear()
            dlg.InterfaceBallance.AddRange(C.InterfaceBallance)
            dlg.ObjectsForBallancing.Clear()
            dlg.ObjectsForBallancing.AddRange(C.ObjectsForBallancing)
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                SyncLock C
                    ReadTikWindow(dlg, C)
                End SyncLock
                ReFillMikroTiks(C.GUID, TikActionInfo.Edit)
                C.NeedToSync = True
                NeedToResend_MikroTiks = True
                FillTiks(Me)
            End If
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The selected routers, after the question: they leave the groups, the list and their
    ''' threads.
    ''' </summary>
    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click, УдалитьКарточкуToolStripMenuItem.Click
        Try
            If Not GetYesOrNo(Strings(193)) Then Return
            Dim T As Long = 0
            For Each Item As ListViewItem In TiksList.SelectedItems
                Dim C As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(CLng(Item.Tag))
                If IsNothing(C) Then Continue For
                T = C.GUID
                For Each GR As Settings.GroupInfo In MyParams.Groups
                    GR.LinkedTiks.Remove(T)
                Next
                SyncLock MyParams.ConnectParams
                    MyParams.ConnectParams.Remove(C)
                End SyncLock
            Next
            ReFillMikroTiks(T, TikActionInfo.Remove)
            NeedToResend_MikroTiks = True
            FillTiks(Me)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The block tariff list of the router window: a blank first entry (no block tariff), then
    ''' every tariff not in the archive.
    ''' </summary>
    Private Sub FillBlockTarifs(dlg As AddTik, BlockTarifGUID As Long)
        dlg.GroupsBOX.Items.Add("")
        For Each T As Settings.TarifInfo In MyParams.Tarifs
            If T.Archive Then Continue For
            dlg.GroupsBOX.Items.Add(T.Name)
            If T.GUID = BlockTarifGUID Then dlg.GroupsBOX.SelectedIndex = dlg.GroupsBOX.Items.Count - 1
        Next
    End Sub

    ''' <summary>
    ''' Writes what the router window holds into the router. Each clean-up flag is set before the
    ''' value it compares is overwritten.
    ''' </summary>
    Private Sub ReadTikWindow(dlg As AddTik, C As Settings.Connection)
        C.IP = dlg.MTSrvText.Text
        C.Port = CInt(dlg.MTSrvPort.Text)
        C.Login = dlg.MTSrvLogin.Text
        C.Pass = dlg.MTSrvPass.Text
        C.Comment = dlg.CommentText.Text
        C.GetTrafficAndSpeedFrom = If(dlg.TrafficAndSpeedOption2.Checked, 2, If(dlg.TrafficAndSpeedOption1.Checked, 1, 0))
        Dim BT As Settings.TarifInfo = FindTarifIndex(dlg.GroupsBOX.Text, False, Nothing)
        C.BlockTarifGUID = If(IsNothing(BT), 0, BT.GUID)
        C.AfterPayGetOutFromBlockTariff = dlg.AfterPayGetOutFromBlockTariff.Checked
        If C.UseQueueTree And Not dlg.UseQueueTree.Checked Then C.NeedToCleanQueueTree = True
        C.UseQueueTree = dlg.UseQueueTree.Checked
        C.UsePCQforSimpleQueues = dlg.UsePCQforSimpleQueues.Checked
        C.UseNetFlow = dlg.UseNetFlow.Checked
        C.NoCreateNetFlowTarget = Not dlg.NoCreateNetFlowTarget.Checked
        C.OnlyStaticPortNetFlow = dlg.OnlyStaticPortNetFlow.Checked
        C.NetFlowStatMode = dlg.NetFlowStatMode
        C.UseSimpleQueues = dlg.UseSimpleQueues
        C.SimpleQueuesWithOnlyConnectedUsers = dlg.SimpleQueuesWithOnlyConnectedUsers
        C.ProcessPPP = dlg.ProcessPPP
        C.ProcessPPP2 = dlg.ProcessPPP2
        C.NoSendOthersLimitsDown = dlg.NoSendOthersLimitsDown
        C.CreateNATrules = dlg.CreateNATrules
        C.OtherNAT = dlg.OtherNAT
        C.OtherMangle = dlg.OtherMangle
        C.OtherFirewall = dlg.OtherFirewall
        C.ProcessRoutes = dlg.ProcessRoutes
        C.ProcessMangle = dlg.ProcessMangle
        C.CreatePPPserv = dlg.CreatePPPserv
        C.PoolsInMikroTik = dlg.PoolsInMikroTik
        C.UseFirewall = dlg.UseFirewall
        C.ReadIPFromDHCP = dlg.ReadIPFromDHCP
        C.ReadARPFromList = dlg.ReadARPFromList
        C.AlwaysDynamicAdrLists = dlg.AlwaysDynamicAdrLists
        C.ReadHotspot = dlg.ReadHotspot
        C.ProcessUserManager = dlg.ProcessUserManager
        C.RemoveArchivePPP = dlg.RemoveArchivePPP
        C.MaxPing = dlg.MaxPing
        C.PingPacketSize = dlg.PingPacketSize
        C.PingHosts = dlg.PingHosts
        If C.NoWriteGetway <> dlg.NoWriteGetway And dlg.NoWriteGetway Then C.NowCleanPPPGateway = True
        C.NoWriteGetway = dlg.NoWriteGetway
        C.Address_Lists_CreateFor_Tarifs = dlg.Address_Lists_CreateFor_Tarifs
        C.Address_Lists_CreateFor_Tarifs_OFF = dlg.Address_Lists_CreateFor_Tarifs_OFF
        C.Address_Lists_CreateFor_Tarifs_Credit = dlg.Address_Lists_CreateFor_Tarifs_Credit
        C.Address_Lists_CreateFor_Groups = dlg.Address_Lists_CreateFor_Groups
        C.Address_Lists_CreateFor_Services = dlg.Address_Lists_CreateFor_Services
        C.Address_Lists_CreateFor_Turbo = dlg.Address_Lists_CreateFor_Turbo
        C.Address_Lists_CreateFor_DelayedFee = dlg.Address_Lists_CreateFor_DelayedFee
        C.Address_Lists_CreateFor_OFFClients = dlg.Address_Lists_CreateFor_OFFClients
        C.UseOutBalance = dlg.UseOutBalance
        C.CheckAliveOnBallance = dlg.CheckAliveOnBallance
        C.InterfaceBallance.Clear()
        C.InterfaceBallance.AddRange(dlg.InterfaceBallance)
        C.ObjectsForBallancing.Clear()
        C.ObjectsForBallancing.AddRange(dlg.ObjectsForBallancing)
    End Sub

    Private Sub TiksList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TiksList.MouseDoubleClick
        ToolStripButton5_Click(Me, Nothing)
    End Sub

    Private Sub TiksList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TiksList.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ToolStripButton5_Click(Me, Nothing)
            Case Keys.Delete
                ToolStripButton6_Click(Me, Nothing)
            Case Keys.Insert
                ToolStripButton4_Click(Me, Nothing)
        End Select
    End Sub

    Private Sub TiksList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TiksList.SelectedIndexChanged
        Dim v As Boolean = TiksList.SelectedIndices.Count <> 0
        ToolStripButton5.Enabled = v
        ToolStripButton6.Enabled = v
    End Sub

    Private Sub TiksContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TiksContext.Opening
        ' Item 0 (add) stays usable with nothing selected.
        For i As Integer = 1 To TiksContext.Items.Count - 1
            TiksContext.Items(i).Enabled = TiksList.SelectedItems.Count > 0
        Next
    End Sub

    ''' <summary>
    ''' The tick is the router's Enabled flag. A router switched on is synchronised again; the
    ''' list being filled with the stored state changes nothing.
    ''' </summary>
    Private Sub TiksList_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles TiksList.ItemChecked
        Try
            Dim C As Settings.Connection = FindIndexCore.FindTikIndexFromGUID2(CLng(e.Item.Tag))
            If IsNothing(C) OrElse C.Enabled = e.Item.Checked Then Return
            C.Enabled = e.Item.Checked
            ReFillMikroTiks(C.GUID, TikActionInfo.Edit)
            If C.Enabled Then C.NeedToSync = True
            NeedToResend_MikroTiks = True
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the routers on the clicked column; a second click on the same column turns the
    ''' order round.
    ''' </summary>
    Private Sub TiksList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles TiksList.ColumnClick
        If sortColumn = e.Column Then TiksList.Sorting = If(TiksList.Sorting = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
        sortColumn = e.Column
        TiksList.ListViewItemSorter = New TiksSorter(sortColumn, TiksList.Sorting)
    End Sub

    Private Class TiksSorter : Implements IComparer
        Private ReadOnly Column As Integer
        Private ReadOnly Order As SortOrder
        Sub New(Column_ As Integer, Order_ As SortOrder)
            Column = Column_
            Order = Order_
        End Sub
        Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim A As ListViewItem = x, B As ListViewItem = y
            Dim R As Integer = String.Compare(If(A.SubItems.Count > Column, A.SubItems(Column).Text, ""), If(B.SubItems.Count > Column, B.SubItems(Column).Text, ""))
            Return If(Order = SortOrder.Descending, -R, R)
        End Function
    End Class

    ''' <summary>
    ''' The payment module's activation, as from the payment alert window; the warning picture
    ''' beside the button does the same.
    ''' </summary>
    Private Sub ActivatePayModule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivatePayModule.Click, ActivatePicture.Click
        StartActivation(1, False)
    End Sub

    ''' <summary>
    ''' The payment alert panel belongs to one page of TabControl3 inside page 1 of TabControl1,
    ''' so it is worked out again when either tab changes.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        TabControl3_SelectedIndexChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Started by the web folder button just before the folder picker opens: moves the picker's
    ''' focus onto the chosen folder.
    ''' </summary>
    Private Sub SelTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelTimer.Tick
        SelTimer.Enabled = False
        SendKeys.Send("{TAB}{TAB}{RIGHT}")
    End Sub

    ''' <summary>
    ''' Ctrl+Enter stands for OK, as in the settings' dialogs; an Enter pressed before the window
    ''' opened does not count.
    ''' </summary>
    Private Sub MyConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If IsDisposed Then Exit Sub
        If GetForegroundWindow() = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                ' OK stays off until the window is filled, and then the click does nothing.
                Button1.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The administrator alert is kept as the AdminAlert file in the program's folder, which
    ''' Config_Shown reads back.
    ''' </summary>
    Private Sub AdminAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdminAlarm.Click
        Try
            If AdminAlarm.Checked Then
                IO.File.WriteAllText(My.Application.Info.DirectoryPath & "\AdminAlert", "")
            Else
                IO.File.Delete(My.Application.Info.DirectoryPath & "\AdminAlert")
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub ShowContractOnFirstLogon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowContractOnFirstLogon.CheckedChanged
        ' The contract page can be set only while the contract is shown.
        FirstLogonPanel.Enabled = ShowContractOnFirstLogon.Checked
    End Sub

    ''' <summary>
    ''' Registration of clients by SMS: tariff, group, PPP profile, login and the message text.
    ''' The window reads the stored values itself (stage 0); they are copied back on OK.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        On Error Resume Next
        Dim dlg As New SelectTarif()
        dlg.Stage = 0
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A name that matches no tariff or group keeps the stored GUID.
            Dim Info As Settings.TarifInfo = FindTarifIndex(dlg.TarifsBOX.Text, False, Nothing)
            If Not IsNothing(Info) Then MyParams.SMS_Registr_Tarif = Info.GUID
            Dim gInfo As Settings.GroupInfo = FindGroupIndex(dlg.GroupsBOX.Text)
            If Not IsNothing(gInfo) Then MyParams.SMS_Registr_Group = gInfo.GUID
            MyParams.SMS_Registr_PPP = dlg.DialIn_.Text
            MyParams.SMS_Registr_LoginEqTel = dlg.SMS_Registr_LoginEqTel.Checked
            MyParams.SMSInformer.CreateClientSMSText = Split(dlg.TemplateText.Text, "/|\")
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub SMS_Registr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SMS_Registr.Click
        If SMS_Registr.Checked Then Button14_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Tariff, group, PPP profile and address of the clients made by a card; the window reads
    ''' and writes the settings itself.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        On Error Resume Next
        Dim dlg As New CardUsersConfig
        dlg.ShowDialog()
        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseCardEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCardEnter.Click
        If UseCardEnter.Checked Then Button15_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The text of the SMS that restores a client's password, in the template editor.
    ''' </summary>
    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        On Error Resume Next
        Dim dlg As New AddSMSTemplate
        dlg.TemplateText.Text = ArrToStr(MyParams.SMSInformer.RestorePassSMSText)
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.SMSInformer.RestorePassSMSText = Split(dlg.TemplateText.Text, "/|\")
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub WEB_Pass_Restore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEB_Pass_Restore.Click
        If WEB_Pass_Restore.Checked Then Button16_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The payment bonuses; the window edits MyParams.PayBonuses itself.
    ''' </summary>
    Private Sub UsePayBonus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePayBonus.Click
        If Not UsePayBonus.Checked Then Exit Sub
        Try
            Dim dlg As New BonusConfig
            dlg.ShowDialog()
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Comepay: secret word, commission and the address filter (its list is edited in place).
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        On Error Resume Next
        Dim dlg As New ComepayPrefences
        dlg.ComepaySecretWord.Text = MyParams.ComepaySecretWord
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Compay
        dlg.UseIPFilter.Checked = MyParams.UseComepayIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.ComepaySecretWord = dlg.ComepaySecretWord.Text
            MyParams.OnlinePayComm_Compay = dlg.OnlinePayComm.Text
            MyParams.UseComepayIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseComepay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseComepay.Click
        If UseComepay.Checked Then Button5_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Onpay: login, secret word, addresses, commissions, minimum payment and the address filter
    ''' (its list is edited in place).
    ''' </summary>
    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        On Error Resume Next
        Dim dlg As New OnpayPrefences
        dlg.Onpay_login.Text = MyParams.Onpay_Login
        dlg.Onpay_SecretWord.Text = MyParams.Onpay_SecretCode
        dlg.Onpay_VerifyAddress.Text = MyParams.Onpay_VerifyAddress
        dlg.Onpay_Email.Text = MyParams.Onpay_Email
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Onpay
        dlg.OnlinePayComm2.Text = MyParams.OnlinePayComm_Onpay2
        dlg.Onpay_ProviderComission.Checked = MyParams.Onpay_ProviderComission
        dlg.Onpay_MinPlat.Text = MyParams.Onpay_MinPlat
        dlg.UseIPFilter.Checked = MyParams.UseOnpayIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.Onpay_Login = dlg.Onpay_login.Text
            MyParams.Onpay_SecretCode = dlg.Onpay_SecretWord.Text
            MyParams.Onpay_VerifyAddress = dlg.Onpay_VerifyAddress.Text
            MyParams.Onpay_Email = dlg.Onpay_Email.Text
            MyParams.OnlinePayComm_Onpay = dlg.OnlinePayComm.Text
            MyParams.OnlinePayComm_Onpay2 = dlg.OnlinePayComm2.Text
            MyParams.Onpay_ProviderComission = dlg.Onpay_ProviderComission.Checked
            MyParams.Onpay_MinPlat = dlg.Onpay_MinPlat.Text
            MyParams.UseOnpayIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseOnpay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseOnpay.Click
        If UseOnpay.Checked Then Button17_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Payeer: shop ID and key, payment in a frame, minimum payment, commissions and the address
    ''' filter (its list is edited in place).
    ''' </summary>
    Private Sub PayeerPreference_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PayeerPreference.Click
        EditPayeerLikeSettings(MyParams.PayeerShopID, MyParams.PayeerShopKey, MyParams.PayInIframe, MyParams.PayeerMinPlat, MyParams.OnlinePayComm_Payeer, MyParams.OnlinePayComm_Payeer2, MyParams.UsePayeerIPFilter, MyParams.PayeerAllowedIP)
    End Sub

    ''' <summary>
    ''' Payeer's dialog over one payment system's settings (Payeer's, or PayPlug's, which are the
    ''' same); the values come back only on OK, the address list is edited in place.
    ''' </summary>
    Private Sub EditPayeerLikeSettings(ByRef ShopID As String, ByRef ShopKey As String, ByRef InIframe As Boolean, ByRef MinPlat As Single, ByRef Comm As Single, ByRef Comm2 As Single, ByRef UseIPFilter As Boolean, AllowedIP As List(Of String))
        On Error Resume Next
        Dim dlg As New PayeerPrefences With {.AllowedIP = AllowedIP}
        dlg.PayeerShopID.Text = ShopID
        dlg.PayeerShopKey.Text = ShopKey
        dlg.InIframe.Checked = InIframe
        dlg.MinPlat.Text = MinPlat
        dlg.OnlinePayComm.Text = Comm
        dlg.OnlinePayComm2.Text = Comm2
        dlg.UseIPFilter.Checked = UseIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ShopID = dlg.PayeerShopID.Text
            ShopKey = dlg.PayeerShopKey.Text
            InIframe = dlg.InIframe.Checked
            MinPlat = dlg.MinPlat.Text
            Comm = dlg.OnlinePayComm.Text
            Comm2 = dlg.OnlinePayComm2.Text
            UseIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub EnablePayWithPayeer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnablePayWithPayeer.Click
        If EnablePayWithPayeer.Checked Then PayeerPreference_Click(Me, Nothing)
    End Sub

    ' As with the form's other option boxes (UseKrasplat, EnablePayCreditCards, …), ticking these
    ' is handled on Click and their CheckedChanged does nothing; the links of the web panel
    ' (Label12, Label18) do nothing, as Label14 beside them.
    Private Sub OptionBoxes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdminAlarm.CheckedChanged, EnablePayWithPayeer.CheckedChanged, SMS_Registr.CheckedChanged, UseCardEnter.CheckedChanged, UseComepay.CheckedChanged, UseOnpay.CheckedChanged, UsePayBonus.CheckedChanged, UsePayplug.CheckedChanged, UseQiwiBox.CheckedChanged, WEB_Pass_Restore.CheckedChanged, UsePhpTime.CheckedChanged
    End Sub

    Private Sub UsePhpTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePhpTime.Click
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click
    End Sub

    Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click
    End Sub

    Private Sub Label18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label18.Click
    End Sub

    ''' <summary>
    ''' PayPlug: the same settings as Payeer's (shop, key, payment in a frame, minimum payment,
    ''' commissions and its own address filter), edited in Payeer's dialog.
    ''' </summary>
    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click
        EditPayeerLikeSettings(MyParams.PayPlug_Shop, MyParams.PayPlug_KEY, MyParams.PayPlug_PayInIframe, MyParams.PayplugMinPlat, MyParams.OnlinePayComm_PayPlug, MyParams.OnlinePayComm_PayPlug2, MyParams.UsePayPlugIPFilter, MyParams.PayPlugAllowedIP)
    End Sub

    Private Sub UsePayplug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePayplug.Click
        If UsePayplug.Checked Then Button23_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' QIWI Box: its terminal number.
    ''' </summary>
    Private Sub Button24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button24.Click
        Dim ID As String = InputBox("QIWI Box", , MyParams.QiwiBox_ID)
        If IsNumeric(ID) Then MyParams.QiwiBox_ID = CLng(ID)
    End Sub

    Private Sub UseQiwiBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseQiwiBox.Click
        If UseQiwiBox.Checked Then Button24_Click(Me, Nothing)
    End Sub

End Class
End Namespace
