' Lets the user edit the connection entry selected in the main form's list through a modal dialog,
' then stores the result. The dialog is filled from the shared connection object looked up by the
' row's GUID. After OK, the settings are written back under a lock on that object. Inside that
' lock, group and tariff links are rebuilt and an EDIT_MIKROTIK command is queued on
' SVC_Connector.CMD_Stack. The list is then refilled and the earlier selection restored, and last
' the activation connection is set or cleared. Cancel leaves the object untouched.
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MikroTikService

Partial Module Core

    ''' <summary>
    ''' MF is typed as Object, so TiksList and the calls on it are late-bound and resolved at run
    ''' time. Only the first selected row is edited, however many are selected. SmallVersion is
    ''' passed straight to the dialog.
    ''' </summary>
    Public Sub EditMikroTik(MF As Object, Optional SmallVersion As Boolean = False)
        Dim OneTikSelect As AddTik = Nothing
        Try
            ' With nothing selected the method returns before any dialog is created, so the
            ' Finally block has nothing to dispose.
            If MF.TiksList.SelectedIndices.Count = 0 Then Return
            OneTikSelect = New AddTik With {.SmallVersion = SmallVersion}
            OneTikSelect.TarifsList.Tag = 1
            OneTikSelect.Text = Strings(192)
            ' The dialog's Tag carries the list position of the row being edited.
            OneTikSelect.Tag = MF.TiksList.SelectedIndices(0)

            Dim SelectedItem As ListViewItem = MF.TiksList.Items(MF.TiksList.SelectedIndices(0))

            ' TikInd starts at -1 and is later used to index MyParams.ConnectParams for the saved
            ' XML, so the lookup below has to fill it with the real position.
            Dim TikInd As Integer = -1
            ' The row's Tag holds the connection GUID as a Long. Both the connection object and
            ' its index come from this lookup.
            Dim Curtik = FindIndexCore.FindTikIndexFromGUID2(CLng(SelectedItem.Tag), TikInd)
            ' An unknown GUID ends the method silently, with no dialog shown.
            If IsNothing(Curtik) Then Return
            OneTikSelect.MyConnection = Curtik
            OneTikSelect.ConnectionName.Text = Curtik.ConnectionName
            ' Each server field keeps the stored value in Tag, while Text holds the value the user
            ' can edit.
            OneTikSelect.MTSrvLogin.Tag = Curtik.Login
            OneTikSelect.MTSrvPass.Tag = Curtik.Pass
            OneTikSelect.MTSrvPort.Tag = Curtik.Port
            OneTikSelect.MTSrvText.Tag = Curtik.IP

            OneTikSelect.MTSrvLogin.Text = Curtik.Login
            OneTikSelect.MTSrvPass.Text = Curtik.Pass
            OneTikSelect.MTSrvPort.Text = Curtik.Port
            OneTikSelect.MTSrvText.Text = Curtik.IP
            OneTikSelect.CommentText.Text = Curtik.Comment
            Try
                ' The stored source is 1-based and the combo index is 0-based, so a stored 2
                ' selects index 1. An out-of-range value throws; the first entry is then selected
                ' and the error is logged.
                OneTikSelect.TrafficSource.SelectedIndex = Curtik.GetTrafficAndSpeedFrom - 1
            Catch ex As Exception
                Try
                    OneTikSelect.TrafficSource.SelectedIndex = 0
                Catch ex2 As Exception

                End Try
                ErrorToLog(ex, "", False, False)
            End Try
            OneTikSelect.NetFlowInterfaces = Curtik.NetFlowInterface



            ' The blank first entry stands for no block tariff. Saving it finds no tariff, so
            ' BlockTarifGUID becomes 0. Archived tariffs are skipped. Count - 1 right after Add is
            ' the index of the tariff just added, which is how the stored block tariff gets
            ' selected.
            OneTikSelect.TarifsBOX.Items.Add("")

            For tc = 0 To MyParams.Tarifs.Count - 1
                If Not MyParams.Tarifs(tc).Archive Then
                    OneTikSelect.TarifsBOX.Items.Add(MyParams.Tarifs(tc).Name)
                    If MyParams.Tarifs(tc).GUID = Curtik.BlockTarifGUID Then OneTikSelect.TarifsBOX.SelectedIndex = OneTikSelect.TarifsBOX.Items.Count - 1
                End If
            Next

            OneTikSelect.UseSimpleQueues = Curtik.UseSimpleQueues
            OneTikSelect.SimpleQueuesWithOnlyConnectedUsers = Curtik.SimpleQueuesWithOnlyConnectedUsers

            OneTikSelect.ProcessPPP = Curtik.ProcessPPP
            OneTikSelect.ProcessPPP2 = Curtik.ProcessPPP2

            OneTikSelect.NoSendOthersLimitsDown = Curtik.NoSendOthersLimitsDown

            OneTikSelect.CreateNATrules = Curtik.CreateNATrules
            OneTikSelect.OtherNAT = Curtik.OtherNAT
            OneTikSelect.OtherMangle = Curtik.OtherMangle
            OneTikSelect.OtherFirewall = Curtik.OtherFirewall

            OneTikSelect.CreatePPPserv = Curtik.CreatePPPserv
            OneTikSelect.PoolsInMikroTik = Curtik.PoolsInMikroTik
            OneTikSelect.OnlyStaticPortNetFlow.Checked = Curtik.OnlyStaticPortNetFlow
            OneTikSelect.UseFirewall = Curtik.UseFirewall
            OneTikSelect.ReadIPFromDHCP = Curtik.ReadIPFromDHCP
            OneTikSelect.SpeedLimitsAtDHCP = Curtik.SpeedLimitsAtDHCP
            OneTikSelect.ReadARPFromList = Curtik.ReadARPFromList
            OneTikSelect.WriteMACtoHotSpot = Curtik.WriteMACtoHotSpot
            OneTikSelect.UseNetFlow.Checked = Curtik.UseNetFlow
            ' The Boolean maps to index 1 for True and 0 for False; the save reverses this with
            ' CBool of the index.
            OneTikSelect.NetFlow10Mode.SelectedIndex = If(Curtik.NetFlow10Mode, 1, 0)
            OneTikSelect.NetFlowStatMode = Curtik.NetFlowStatMode
            OneTikSelect.CleanNetFlowTime = Curtik.CleanStatTime
            ' The checkbox shows the inverse of NoCreateNetFlowTarget, and the save inverts it
            ' back.
            OneTikSelect.NoCreateNetFlowTarget.Checked = Not Curtik.NoCreateNetFlowTarget
            OneTikSelect.NoWriteGetway = Curtik.NoWriteGetway
            ' Index 0 means neither queue mode. PCQ is tested last, so if both flags are stored
            ' True the combo shows index 1.
            OneTikSelect.SpeedLimitsType.SelectedIndex = 0
            If Curtik.UseQueueTree Then OneTikSelect.SpeedLimitsType.SelectedIndex = 2
            If Curtik.UsePCQforSimpleQueues Then OneTikSelect.SpeedLimitsType.SelectedIndex = 1

            OneTikSelect.ProcessRoutes = Curtik.ProcessRoutes
            OneTikSelect.ProcessMangle = Curtik.ProcessMangle
            OneTikSelect.AlwaysDynamicAdrLists = Curtik.AlwaysDynamicAdrLists
            OneTikSelect.ReadHotspot = Curtik.ReadHotspot

            OneTikSelect.AfterPayGetOutFromBlockTariff.Checked = Curtik.AfterPayGetOutFromBlockTariff
            OneTikSelect.RemoveArchivePPP = Curtik.RemoveArchivePPP

            OneTikSelect.ProcessUserManager = Curtik.ProcessUserManager
            OneTikSelect.MaxPing = Curtik.MaxPing
            OneTikSelect.PingPacketSize = Curtik.PingPacketSize
            OneTikSelect.PingHosts = Curtik.PingHosts
            OneTikSelect.CheckInterval = Curtik.CheckInterval

            OneTikSelect.UseHotSpotRedirect.Checked = Curtik.UseHotSpotRedirect

            OneTikSelect.UseFreeRADIUS = Curtik.UseFreeRADIUS
            OneTikSelect.RADIUS_Port = Curtik.RADIUS_Port

            OneTikSelect.ReadOnlineFromRADIUS = Curtik.ReadOnlineFromRADIUS
            OneTikSelect.NAS_Addr_For_RADIUS = Curtik.NAS_Addr_For_RADIUS

            OneTikSelect.RADIUS_Secret = Curtik.RADIUS_Secret

            OneTikSelect.RadiusDisconnectOption = Curtik.RadiusDisconnectOption

            OneTikSelect.ProcessQueueTypes = Curtik.ProcessQueueTypes

            OneTikSelect.Address_Lists_CreateFor_Tarifs = Curtik.Address_Lists_CreateFor_Tarifs
            OneTikSelect.Address_Lists_CreateFor_Tarifs_OFF = Curtik.Address_Lists_CreateFor_Tarifs_OFF
            OneTikSelect.Address_Lists_CreateFor_Tarifs_Credit = Curtik.Address_Lists_CreateFor_Tarifs_Credit
            OneTikSelect.Address_Lists_CreateFor_Groups = Curtik.Address_Lists_CreateFor_Groups
            OneTikSelect.Address_Lists_CreateFor_Services = Curtik.Address_Lists_CreateFor_Services
            OneTikSelect.Address_Lists_CreateFor_Turbo = Curtik.Address_Lists_CreateFor_Turbo
            OneTikSelect.Address_Lists_CreateFor_DelayedFee = Curtik.Address_Lists_CreateFor_DelayedFee
            OneTikSelect.Address_Lists_CreateFor_OFFClients = Curtik.Address_Lists_CreateFor_OFFClients

            OneTikSelect.CheckAliveOnBallance = Curtik.CheckAliveOnBallance
            OneTikSelect.UseOutBalance = Curtik.UseOutBalance
            ' Clear then AddRange fills the dialog's own list instead of sharing the connection's
            ' list object; the save copies back the same way.
            OneTikSelect.InterfaceBallance.Clear()
            OneTikSelect.InterfaceBallance.AddRange(Curtik.InterfaceBallance)

            OneTikSelect.ObjectsForBallancing.Clear()
            OneTikSelect.ObjectsForBallancing.AddRange(Curtik.ObjectsForBallancing)

            OneTikSelect.FlowPort.Text = ""
            OneTikSelect.FlowPort.Text = Curtik.FlowPort
            OneTikSelect.LocationInfo.Text = Curtik.LocationInfo
            OneTikSelect.AlertWhenWANdown = Curtik.AlertWhenWANdown
            OneTikSelect.NotificationToMaster = Curtik.NotificationToMaster

            OneTikSelect.TikInd = TikInd
            ' Every selected row's Tag is saved here because FillTiks rebuilds the list and loses
            ' the selection.
            Dim SelectedIndexes(MF.TiksList.SelectedIndices.Count - 1) As Integer
            MF.TiksList.SelectedIndices.CopyTo(SelectedIndexes, 0)

            Dim SelectedListenID As New List(Of Long)
            For Each indx As Integer In SelectedIndexes
                SelectedListenID.Add(MF.TiksList.items(indx).tag)
            Next

            ' The checkbox starts checked only when this connection is the global activation one.
            If Curtik.GUID = MyParams.TikForActivation Then OneTikSelect.TikForActivation.Checked = True

            ' Nothing is written to the connection unless the dialog returns OK.
            If OneTikSelect.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim tmpSaveLoad As New SaveLoadCore3

                ' The whole write-back runs while holding a lock on the connection object. Other
                ' code that locks the same object never sees a half-updated entry, and the queued
                ' XML reflects the finished edit.
                SyncLock Curtik
                    ' ORDER IS VERY IMPORTANT HERE
                    ' needed to carefully change it... otherwise it affects on everything if it placed in order with all other parameters
                    Dim ClSrvIPPort As Boolean = Curtik.ConnectionName = (Curtik.IP & ":" & Curtik.Port).Replace(":8728", "") And Curtik.ConnectionName = OneTikSelect.ConnectionName.Text
                    If ClSrvIPPort Then
                        Curtik.ConnectionName = (OneTikSelect.MTSrvText.Text + ":" + OneTikSelect.MTSrvPort.Text).Replace(":8728", "")
                    Else
                        Curtik.ConnectionName = OneTikSelect.ConnectionName.Text
                    End If


                    Curtik.IP = OneTikSelect.MTSrvText.Text
                    Curtik.Port = OneTikSelect.MTSrvPort.Text
                    Curtik.Login = OneTikSelect.MTSrvLogin.Text
                    Curtik.Pass = OneTikSelect.MTSrvPass.Text
                    Curtik.Comment = OneTikSelect.CommentText.Text
                    ' The index is converted back to the 1-based stored value; index 0 is stored
                    ' as 1.
                    Dim TrafficSourceStas As Integer = OneTikSelect.TrafficSource.SelectedIndex + 1
                    Curtik.GetTrafficAndSpeedFrom = TrafficSourceStas
                    ' Linked tariffs are rebuilt from scratch from the checked items below.
                    Curtik.LinkedTarifs.Clear()
                    ' The cached list is built from MyParams.Groups in the same order, so gr
                    ' indexes both lists. The connection GUID is removed from every group in both,
                    ' so only checked items link it again.
                    Dim CachedTMPGroupList As New List(Of Settings.GroupInfo)
                    CachedTMPGroupList.AddRange(MyParams.Groups)
                    For gr = 0 To MyParams.Groups.Count - 1
                        MyParams.Groups(gr).LinkedTiks.Remove(Curtik.GUID)
                        CachedTMPGroupList(gr).LinkedTiks.Remove(Curtik.GUID)
                    Next

                    For indlt As Integer = 0 To OneTikSelect.TarifsList.Items.Count - 1
                        Dim it As ListViewItem = OneTikSelect.TarifsList.Items(indlt)

                        ' An item's Tag may be a group GUID or a tariff GUID, so both lookups are
                        ' tried. The group lookup searches the cached list.
                        Dim CurGr = FindIndexCore.FindGroupIndexFromGUID(CLng(it.Tag), 0, CachedTMPGroupList)
                        Dim Curtrf = FindIndexCore.FindTarifIndexFromGUID(CLng(it.Tag), 0)

                        If Not IsNothing(CurGr) Then
                            If it.Checked Then CurGr.LinkedTiks.Add(Curtik.GUID)
                            ' Only groups the dialog marked in GroupsToUpdate are queued, as
                            ' EDIT_GROUP with the group XML. Fields are separated by Chr(1) and
                            ' end with "1".
                            If OneTikSelect.GroupsToUpdate.IndexOf(CurGr.GUID) > -1 Then
                                SVC_Connector.CMD_Stack.Add("EDIT_GROUP" + Chr(1) + tmpSaveLoad.GetGroupXMLstring(CurGr) + Chr(1) + "1")
                            End If
                        End If

                        ' A checked item is linked when a tariff matches its Tag, or when the Tag
                        ' equals 12211221122112 even with no matching tariff.
                        If (Not IsNothing(Curtrf) Or it.Tag = 12211221122112L) And it.Checked Then Curtik.LinkedTarifs.Add(CLng(it.Tag))
                    Next
                    ' The block tariff is found by the text shown in the combo, so the blank entry
                    ' or an unknown name yields 0.
                    Dim tm = FindIndexCore.FindTarifIndex(OneTikSelect.TarifsBOX.Text, False, Nothing)
                    Curtik.BlockTarifGUID = If(Not IsNothing(tm), tm.GUID, 0)


                    Curtik.UseSimpleQueues = OneTikSelect.UseSimpleQueues
                    Curtik.SimpleQueuesWithOnlyConnectedUsers = OneTikSelect.SimpleQueuesWithOnlyConnectedUsers

                    Curtik.ProcessPPP = OneTikSelect.ProcessPPP
                    Curtik.ProcessPPP2 = OneTikSelect.ProcessPPP2
                    Curtik.NoSendOthersLimitsDown = OneTikSelect.NoSendOthersLimitsDown
                    Curtik.CreateNATrules = OneTikSelect.CreateNATrules
                    Curtik.OtherNAT = OneTikSelect.OtherNAT
                    Curtik.OtherMangle = OneTikSelect.OtherMangle
                    Curtik.OtherFirewall = OneTikSelect.OtherFirewall


                    Curtik.CreatePPPserv = OneTikSelect.CreatePPPserv
                    Curtik.PoolsInMikroTik = OneTikSelect.PoolsInMikroTik
                    Curtik.UseFirewall = OneTikSelect.UseFirewall
                    Curtik.ReadIPFromDHCP = OneTikSelect.ReadIPFromDHCP
                    Curtik.SpeedLimitsAtDHCP = OneTikSelect.SpeedLimitsAtDHCP
                    Curtik.WriteMACtoHotSpot = OneTikSelect.WriteMACtoHotSpot
                    Curtik.ReadARPFromList = OneTikSelect.ReadARPFromList

                    Curtik.ProcessRoutes = OneTikSelect.ProcessRoutes
                    Curtik.ProcessMangle = OneTikSelect.ProcessMangle
                    Curtik.ReadHotspot = OneTikSelect.ReadHotspot
                    ' Combo index 1 selects PCQ for simple queues; index 2 selects the queue tree,
                    ' set further down.
                    Curtik.UsePCQforSimpleQueues = OneTikSelect.SpeedLimitsType.SelectedIndex = 1
                    Curtik.RemoveArchivePPP = OneTikSelect.RemoveArchivePPP

                    Curtik.ProcessUserManager = OneTikSelect.ProcessUserManager

                    Curtik.UseHotSpotRedirect = OneTikSelect.UseHotSpotRedirect.Checked

                    Curtik.UseFreeRADIUS = OneTikSelect.UseFreeRADIUS
                    Curtik.RADIUS_Port = OneTikSelect.RADIUS_Port

                    Curtik.ReadOnlineFromRADIUS = OneTikSelect.ReadOnlineFromRADIUS
                    Curtik.NAS_Addr_For_RADIUS = OneTikSelect.NAS_Addr_For_RADIUS

                    Curtik.RADIUS_Secret = OneTikSelect.RADIUS_Secret
                    Curtik.RadiusDisconnectOption = OneTikSelect.RadiusDisconnectOption

                    Curtik.UseNetFlow = OneTikSelect.UseNetFlow.Checked
                    Curtik.NetFlow10Mode = CBool(OneTikSelect.NetFlow10Mode.SelectedIndex)
                    Curtik.NetFlowStatMode = OneTikSelect.NetFlowStatMode
                    Curtik.CleanStatTime = OneTikSelect.CleanNetFlowTime
                    Curtik.NetFlowInterface = OneTikSelect.NetFlowInterfaces

                    Curtik.NoCreateNetFlowTarget = Not OneTikSelect.NoCreateNetFlowTarget.Checked
                    ' Leaving queue-tree mode flags NeedToCleanQueueTree. This compares the old
                    ' UseQueueTree, so it must stay before the assignment below.
                    If Curtik.UseQueueTree And Not OneTikSelect.SpeedLimitsType.SelectedIndex = 2 Then
                        Curtik.NeedToCleanQueueTree = True
                    End If
                    Curtik.UseQueueTree = OneTikSelect.SpeedLimitsType.SelectedIndex = 2

                    Curtik.AlwaysDynamicAdrLists = OneTikSelect.AlwaysDynamicAdrLists

                    Curtik.AfterPayGetOutFromBlockTariff = OneTikSelect.AfterPayGetOutFromBlockTariff.Checked
                    Curtik.OnlyStaticPortNetFlow = OneTikSelect.OnlyStaticPortNetFlow.Checked
                    Curtik.MaxPing = OneTikSelect.MaxPing
                    Curtik.PingPacketSize = OneTikSelect.PingPacketSize
                    Curtik.PingHosts = OneTikSelect.PingHosts
                    Curtik.CheckInterval = OneTikSelect.CheckInterval
                    ' NowCleanPPPGateway is raised only when NoWriteGetway changes from False to
                    ' True, and that needs the old value before the next line replaces it.
                    If Curtik.NoWriteGetway <> OneTikSelect.NoWriteGetway And OneTikSelect.NoWriteGetway Then Curtik.NowCleanPPPGateway = True

                    Curtik.NoWriteGetway = OneTikSelect.NoWriteGetway

                    Curtik.Address_Lists_CreateFor_Tarifs = OneTikSelect.Address_Lists_CreateFor_Tarifs
                    Curtik.Address_Lists_CreateFor_Tarifs_OFF = OneTikSelect.Address_Lists_CreateFor_Tarifs_OFF
                    Curtik.Address_Lists_CreateFor_Tarifs_Credit = OneTikSelect.Address_Lists_CreateFor_Tarifs_Credit
                    Curtik.Address_Lists_CreateFor_Groups = OneTikSelect.Address_Lists_CreateFor_Groups
                    Curtik.Address_Lists_CreateFor_Services = OneTikSelect.Address_Lists_CreateFor_Services
                    Curtik.Address_Lists_CreateFor_Turbo = OneTikSelect.Address_Lists_CreateFor_Turbo
                    Curtik.Address_Lists_CreateFor_DelayedFee = OneTikSelect.Address_Lists_CreateFor_DelayedFee
                    Curtik.Address_Lists_CreateFor_OFFClients = OneTikSelect.Address_Lists_CreateFor_OFFClients

                    Curtik.CheckAliveOnBallance = OneTikSelect.CheckAliveOnBallance
                    Curtik.UseOutBalance = OneTikSelect.UseOutBalance
                    Curtik.InterfaceBallance.Clear()
                    Curtik.InterfaceBallance.AddRange(OneTikSelect.InterfaceBallance)

                    Curtik.ObjectsForBallancing.Clear()
                    Curtik.ObjectsForBallancing.AddRange(OneTikSelect.ObjectsForBallancing)

                    Curtik.FlowPort = OneTikSelect.FlowPort.Text
                    Curtik.AlertWhenWANdown = OneTikSelect.AlertWhenWANdown
                    Curtik.NotificationToMaster = OneTikSelect.NotificationToMaster
                    Curtik.ProcessQueueTypes = OneTikSelect.ProcessQueueTypes
                    Curtik.LocationInfo = OneTikSelect.LocationInfo.Text

                    ' The XML is taken from MyParams.ConnectParams at the index found by the
                    ' lookup, inside the lock, after every field has been written.
                    SVC_Connector.CMD_Stack.Add("EDIT_MIKROTIK" + Chr(1) + tmpSaveLoad.GetMikrotikXMLstring(MyParams.ConnectParams(TikInd)))
                End SyncLock
                tmpSaveLoad = Nothing

                ' The list is rebuilt, and each row whose Tag was in the saved snapshot is
                ' reselected. BeginUpdate and EndUpdate stop the list from redrawing during the
                ' loop.
                FillTiks(MF, 0)
                MF.tikslist.beginupdate
                For i As Integer = 0 To MF.tikslist.items.count - 1
                    MF.tikslist.items(i).selected = SelectedListenID.IndexOf(MF.tikslist.items(i).tag) > -1
                Next
                MF.tikslist.endupdate

                Try
                    ' When checked, this connection becomes the activation one and SET is queued.
                    ' When unchecked, the setting is cleared and UNSET is queued, but only if this
                    ' connection held it. Otherwise nothing changes.
                    If OneTikSelect.TikForActivation.Checked Then
                        MyParams.TikForActivation = Curtik.GUID
                        SVC_Connector.CMD_Stack.Add("SET_MIKROTIK_FOR_ACTIVATION" + Chr(1) + CStr(Curtik.GUID))
                    Else
                        If MyParams.TikForActivation = Curtik.GUID Then
                            MyParams.TikForActivation = 0
                            SVC_Connector.CMD_Stack.Add("UNSET_MIKROTIK_FOR_ACTIVATION")
                        End If
                    End If
                Catch ex As Exception
                    ErrorToLog(ex, "", False, False)
                End Try
            End If

            ' The dialog is set to Nothing after Dispose, so the Finally block does not dispose it
            ' a second time on the normal path.
            OneTikSelect.Dispose()
            OneTikSelect = Nothing
        Catch ex As Exception
            ' Any failure is logged and not rethrown, and Finally disposes a dialog left open by
            ' the exception.
            ErrorToLog(ex, "", False, False)
        Finally
            If OneTikSelect IsNot Nothing Then OneTikSelect.Dispose()
        End Try
    End Sub

End Module
