''' <summary>
''' The router window of the routers list (EditMikroTik). The caller fills the controls and the
''' options below from the router, shows the window and, after OK, writes them back and sends the
''' router to the server. TarifsList holds the tariffs and the groups (Tag: GUID), checked when
''' linked to the router; a group whose check changed is listed in GroupsToUpdate.
''' </summary>
Partial Friend Class AddTik
    Inherits Form

    Friend MyConnection As Settings.Connection
    Friend TikInd As Integer = -1
    Friend SmallVersion As Boolean = False
    Friend GroupsToUpdate As New List(Of Long)
    Friend NetFlowInterfaces As New List(Of String)

    Friend UseSimpleQueues As Boolean = True
    Friend SimpleQueuesWithOnlyConnectedUsers As Boolean = True
    Friend ProcessPPP As Boolean = True
    Friend ProcessPPP2 As Boolean = True
    Friend NoSendOthersLimitsDown As Boolean = False
    Friend CreateNATrules As Boolean = True
    Friend OtherNAT As Boolean = False
    Friend OtherMangle As Boolean = False
    Friend OtherFirewall As Boolean = False
    Friend ProcessRoutes As Boolean = True
    Friend ProcessMangle As Boolean = True
    Friend CreatePPPserv As Boolean = True
    Friend PoolsInMikroTik As Boolean = True
    Friend UseFirewall As Boolean = True
    Friend ReadIPFromDHCP As Boolean = True
    Friend SpeedLimitsAtDHCP As Boolean = False
    Friend ReadARPFromList As Boolean = True
    Friend WriteMACtoHotSpot As Boolean = False
    Friend AlwaysDynamicAdrLists As Boolean = True
    Friend ReadHotspot As Boolean = False
    Friend ProcessUserManager As Boolean = True
    Friend RemoveArchivePPP As Boolean = True
    Friend NoWriteGetway As Boolean = False
    Friend ProcessQueueTypes As Boolean = False
    Friend MaxPing As Integer = 1500
    Friend PingPacketSize As Integer = 1024
    Friend PingHosts As String = "8.8.8.8, 8.8.4.4"
    Friend CheckInterval As Integer = 0
    Friend NetFlowStatMode As Integer = 2
    Friend CleanNetFlowTime As Integer = 0
    Friend UseFreeRADIUS As Boolean = False
    Friend RADIUS_Port As Long = 0
    Friend ReadOnlineFromRADIUS As Boolean = False
    Friend NAS_Addr_For_RADIUS As String = ""
    Friend RADIUS_Secret As String = ""
    Friend RadiusDisconnectOption As Settings.Connection.RadiusDisconnectInfo
    Friend Address_Lists_CreateFor_Tarifs As Boolean = True
    Friend Address_Lists_CreateFor_Tarifs_OFF As Boolean = True
    Friend Address_Lists_CreateFor_Tarifs_Credit As Boolean = True
    Friend Address_Lists_CreateFor_Groups As Boolean = True
    Friend Address_Lists_CreateFor_Services As Boolean = True
    Friend Address_Lists_CreateFor_Turbo As Boolean = True
    Friend Address_Lists_CreateFor_DelayedFee As Boolean = True
    Friend Address_Lists_CreateFor_OFFClients As Boolean = True
    Friend CheckAliveOnBallance As Boolean = False
    Friend UseOutBalance As Boolean = False
    Friend InterfaceBallance As New List(Of InterfaceBallanceInfo)
    Friend ObjectsForBallancing As New List(Of Long)
    Friend AlertWhenWANdown As Boolean = False
    Friend NotificationToMaster As Long = 0

    ''' <summary>
    ''' Set while FillTarifs builds the list, so that the checks it sets are not taken as changes.
    ''' </summary>
    Private Filling As Boolean

    Private Sub AddTik_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            EnableDoubleBuffer(TarifsList)
            FillTarifs()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The tariffs that are not archived, then the groups; a tariff is checked when the router
    ''' links it, a group when it links the router.
    ''' </summary>
    Friend Sub FillTarifs()
        Filling = True
        TarifsList.BeginUpdate()
        TarifsList.Items.Clear()
        For Each Trf As Settings.TarifInfo In MyParams.Tarifs
            If Trf.Archive Then Continue For
            Dim Itm As New ListViewItem(Trf.Name) With {.Tag = Trf.GUID}
            If Not IsNothing(MyConnection) Then Itm.Checked = MyConnection.LinkedTarifs.IndexOf(Trf.GUID) > -1
            TarifsList.Items.Add(Itm)
        Next
        For Each Grp As Settings.GroupInfo In MyParams.Groups
            Dim Itm As New ListViewItem(Grp.Name) With {.Tag = Grp.GUID, .Font = New Font(TarifsList.Font, FontStyle.Bold)}
            If Not IsNothing(MyConnection) Then Itm.Checked = Grp.LinkedTiks.IndexOf(MyConnection.GUID) > -1
            TarifsList.Items.Add(Itm)
        Next
        TarifsList.EndUpdate()
        Filling = False
    End Sub

    Private Sub TarifsList_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles TarifsList.ItemChecked
        Try
            If Filling Then Exit Sub
            Dim Grp As Settings.GroupInfo = FindIndexCore.FindGroupIndexFromGUID(CLng(e.Item.Tag))
            If Not IsNothing(Grp) AndAlso GroupsToUpdate.IndexOf(Grp.GUID) < 0 Then GroupsToUpdate.Add(Grp.GUID)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Private Sub MTSrvPort_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MTSrvPort.KeyPress, FlowPort.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        ' The caller stores the host and port as they are, so neither may be empty.
        If MTSrvText.Text.Trim.Length = 0 Then
            MTSrvText.Focus()
            Exit Sub
        End If
        If Not IsNumeric(MTSrvPort.Text) Then
            MTSrvPort.Focus()
            Exit Sub
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
