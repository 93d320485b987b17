' Edits one router entry in a dialog. It checks the host and port against routers already
' registered, lets the user tick tariffs and groups to link to the router, and holds a set of
' option flags that are edited in a secondary MikroBILL_Controlled dialog. TikInd picks the router
' in MyParams.ConnectParams; ticking a row writes at once into that router's LinkedTarifs or into
' the group's LinkedTiks, so nothing waits for OK. The list is built on Shown, after the creator
' has set TikInd and Tag. OK, or Ctrl+Enter caught by a 10 ms timer, passes through the
' FormClosing checks, which can cancel the close. A separate button tries a connection and login
' without storing anything.
Namespace ZentaLia
Friend Class AddTik
    ''' <summary>
    ''' Button9_Click copies this flag, and the Boolean flags down to RemoveArchivePPP except
    ''' SmallVersion, plus NoWriteGetway and the Address_Lists_CreateFor_ fields, into the options
    ''' dialog. It writes them back only when that dialog returns OK.
    ''' </summary>
    Public UseSimpleQueues As Boolean = True
    Public SimpleQueuesWithOnlyConnectedUsers As Boolean = True
    Public ProcessPPP As Boolean = True
    Public ProcessPPP2 As Boolean = True
    Public NoSendOthersLimitsDown As Boolean = False
    Public CreateNATrules As Boolean = True
    Public OtherNAT As Boolean = False
    Public OtherMangle As Boolean = False
    Public OtherFirewall As Boolean = False
    Public ProcessRoutes As Boolean = True
    Public ProcessMangle As Boolean = True
    Public CreatePPPserv As Boolean = True
    Public PoolsInMikroTik As Boolean = True
    Public UseFirewall As Boolean = True
    Public ReadIPFromDHCP As Boolean = True
    Public ReadARPFromList As Boolean = True
    Public SmallVersion As Boolean = False
    Public AlwaysDynamicAdrLists As Boolean = True
    Public ReadHotspot As Boolean = False
    Public ProcessUserManager As Boolean = True
    Public RemoveArchivePPP As Boolean = True
    ''' <summary>
    ''' The ping and NetFlow values are read or written by no method of this form. They keep these
    ''' defaults unless set from outside; PingHosts holds several hosts in one comma-separated
    ''' string.
    ''' </summary>
    Public MaxPing As Integer = 1500
    Public PingPacketSize As Integer = 1024
    Public PingHosts As String = "8.8.8.8, 8.8.4.4"
    Public NetFlowStatMode As Integer = 2
    Public NoWriteGetway As Boolean = False
    Public Address_Lists_CreateFor_Tarifs As Boolean = True
    Public Address_Lists_CreateFor_Tarifs_OFF As Boolean = True
    Public Address_Lists_CreateFor_Tarifs_Credit As Boolean = True
    Public Address_Lists_CreateFor_Groups As Boolean = True
    Public Address_Lists_CreateFor_Services As Boolean = True
    Public Address_Lists_CreateFor_Turbo As Boolean = True
    Public Address_Lists_CreateFor_DelayedFee As Boolean = True
    Public Address_Lists_CreateFor_OFFClients As Boolean = True
    Public Property UseOutBalance As Boolean = False
    Public ObjectsForBallancing As New List(Of Int64)
    Public CheckAliveOnBallance As Boolean = CheckAliveOnBallance
    Public InterfaceBallance As New List(Of InterfaceBallanceInfo)
    ''' <summary>
    ''' Position of the edited router in MyParams.ConnectParams. Tariff and group rows are ticked,
    ''' and tick changes stored, only when 0 &lt;= TikInd &lt; Count; with a value at or past Count,
    ''' Shown offers a free flow port instead.
    ''' </summary>
    Friend TikInd As Integer = -1

    Private Sub MTSrvText_TextChanged(sender As Object, e As EventArgs) Handles MTSrvText.TextChanged
        Try
            If CStr(CType(sender, TextBox).Tag) <> MTSrvText.Text Then
                ' Writing the port text raises MTSrvPort_TextChanged, which can re-enter this
                ' handler. The CInt on the next line then always sees a number.
                If Not IsNumeric(MTSrvPort.Text) Then MTSrvPort.Text = 8728
                MTSrvText.ForeColor = If(FindTikIndex(MTSrvText.Text, CInt(MTSrvPort.Text), False) > -1, Bad_Data_Color, Core.Good_Data_Color)
                MTSrvPort.ForeColor = MTSrvText.ForeColor
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub ' проверка - если такой мик уже существует, то меняем цвет
    Private Sub MTSrvPort_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MTSrvPort.KeyPress ' проверка порта Mikrotik
        CheckMyInt(sender, e)
    End Sub
    Private Sub MTSrvPort_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MTSrvPort.TextChanged
        ' The duplicate check runs again only when CheckInt rates the port good. Passing the host
        ' box as sender makes its Tag comparison apply.
        If CheckInt(sender, True, 65550, 32000) = Good_Data_Color Then MTSrvText_TextChanged(MTSrvText, Nothing)
    End Sub ' проверка цвет порта - если уже есть то и имя тоже меняем
    ''' <summary>
    ''' DialogResult is set before Close so that FormClosing sees OK and can still refuse the close.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub ' OK
    Private Sub CButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CButton.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub ' CANCEL
    ''' <summary>
    ''' Runs only when DialogResult is OK; Cancel always closes. The checks run in order and the
    ''' first failure shows its message, focuses the field and cancels the close. Order: empty host,
    ''' empty port, duplicate host and port, bad port, then no ticked row.
    ''' </summary>
    Private Sub AddTik_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing ' проверка - если не указали имя или не указали порт или не указали валидный то форма не закроется
        If MTSrvText.Text.Length = 0 And DialogResult = DialogResult.OK Then
            MsgBox(Strings(289), MsgBoxStyle.Exclamation)
            MTSrvText.SelectAll()
            MTSrvText.Focus()
            e.Cancel = True
            Exit Sub
        ElseIf MTSrvPort.Text.Length = 0 And DialogResult = DialogResult.OK Then
            MsgBox(Strings(290), MsgBoxStyle.Exclamation)
            MTSrvPort.SelectAll()
            MTSrvPort.Focus()
            e.Cancel = True
            Exit Sub
        ElseIf MTSrvText.ForeColor = Bad_Data_Color And MTSrvPort.ForeColor = Bad_Data_Color And DialogResult = DialogResult.OK Then
            MsgBox(Strings(291), MsgBoxStyle.Exclamation)
            MTSrvText.SelectAll()
            MTSrvText.Focus()
            e.Cancel = True
            Exit Sub
        ElseIf MTSrvPort.ForeColor = Bad_Data_Color And DialogResult = DialogResult.OK Then
            MsgBox(Strings(285), MsgBoxStyle.Exclamation)
            MTSrvPort.SelectAll()
            MTSrvPort.Focus()
            e.Cancel = True
            Exit Sub
        ElseIf (DialogResult = DialogResult.OK And sender.Tag = 0) AndAlso TarifsList.CheckedIndices.Count = 0 And TarifsList.Items.Count > 0 Then
            If MsgBox(Strings(292), MsgBoxStyle.OkCancel) <> vbOK Then
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' The timer polls every 10 ms for Ctrl+Enter. GlobalEnterDown is cleared first so an Enter
    ''' held from before the form opened cannot fire OK at once.
    ''' </summary>
    Private Sub AddTik_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.NewICON
            Timer1.Interval = 10
            GlobalEnterDown = False
            Timer1.Enabled = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    Friend Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
        EnableDoubleBuffer(TarifsList)
    End Sub

    Private Sub AddTik_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Try
            ' The list must be filled before the port is chosen, because FillTarifs reads TikInd
            ' and the stored links.
            FillTarifs()
            ' A router index past the end means a new router, which is offered the first free
            ' port (the one it gets on OK). An existing router is shown its own FlowPort, the port
            ' its listener takes.
            If MyParams.ConnectParams.Count <= TikInd Then
                FlowPort.Text = GetFirstFreeFlowPort()
            Else
                FlowPort.Text = MyParams.ConnectParams(TikInd).FlowPort
            End If
            ' Called directly so that UsePCQforSimpleQueues starts out matching RadioButton3's
            ' state.
            RadioButton3_CheckedChanged(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub ' Формирование листа тарифов
    ''' <summary>
    ''' A row Tag is a GUID of either a tariff or a group, so both lookups are tried and whichever
    ''' finds something is updated. Tariff links live on the router's LinkedTarifs. Group links live
    ''' on the group's LinkedTiks as the router GUID, and are kept only when the form Tag is set.
    ''' IndexOf guards stop a repeated tick from adding a GUID twice. Errors are dropped silently.
    ''' </summary>
    Private Sub TarifsList_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles TarifsList.ItemChecked ' Отметка или снятие отметки на чек-боксе
        Dim TarifIND As Settings.TarifInfo, GrpInd As Settings.GroupInfo
        Try
            ' For a router not yet stored there is no ConnectParams entry to write, so ticks then
            ' change only the display.
            If (MyParams.ConnectParams.Count <= TikInd) Or (TikInd < 0) Then Exit Sub
            TarifIND = FindTarifIndexFromGUID(CType(e.Item.Tag, Int64))
            GrpInd = FindGroupIndexFromGUID(CType(e.Item.Tag, Int64))
            If e.Item.Checked Then ' Добавление
                If Not IsNothing(TarifIND) Then
                    If MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(e.Item.Tag) = -1 Then MyParams.ConnectParams(TikInd).LinkedTarifs.Add(e.Item.Tag)
                End If
                If Not IsNothing(CType(Me.Tag, Object)) Then ' инициализируется значение из внешнего модуля
                    If Not IsNothing(GrpInd) AndAlso GrpInd.LinkedTiks.IndexOf(MyParams.ConnectParams(TikInd).GUID) = -1 Then GrpInd.LinkedTiks.Add(MyParams.ConnectParams(TikInd).GUID)
                End If
            Else ' Удаление
                If Not IsNothing(TarifIND) Then MyParams.ConnectParams(TikInd).LinkedTarifs.Remove(e.Item.Tag)
                If Not IsNothing(CType(Me.Tag, Object)) AndAlso Not IsNothing(GrpInd) Then GrpInd.LinkedTiks.Remove(MyParams.ConnectParams(TikInd).GUID)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds an unticked row from the tariff at the requested index. If that fails, RetGoodItem
    ''' supplies a row so the list still gets an item.
    ''' </summary>
    Private Sub TarifsList_RetrieveVirtualItem(ByVal sender As Object, ByVal e As RetrieveVirtualItemEventArgs) Handles TarifsList.RetrieveVirtualItem
        Try
            Dim aLVI As New ListViewItem(MyParams.Tarifs(e.ItemIndex).Name, 0)
            aLVI.Checked = False
            e.Item = aLVI
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            e.Item = RetGoodItem(TarifsList)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list as tariff rows followed by group rows. Rows are ticked from the edited
    ''' router's links; any tariff or group linked to another router gets a light grey background
    ''' but can still be ticked. Everything is added in one AddRange between BeginUpdate and
    ''' EndUpdate.
    ''' </summary>
    Public Sub FillTarifs()
        Try
            Dim sList As List(Of ListViewItem) = Nothing
            TarifsList.BeginUpdate()
            TarifsList.Items.Clear()
            sList = New List(Of ListViewItem)
            Dim sItem As ListViewItem
            ' Covers tariffs 0 to Count-2, so the last tariff entry gets no row. Group rows
            ' therefore start at index Tarifs.Count-1. Example: with 5 tariffs and 2 groups, rows
            ' 0-3 are tariffs and rows 4-5 are groups.
            For i As Integer = 0 To MyParams.Tarifs.Count - 2
                sItem = New ListViewItem(MyParams.Tarifs(i).Name, 0)
                If TikInd > -1 And TikInd < MyParams.ConnectParams.Count Then
                    If MyParams.ConnectParams.Count > TikInd Then
                        sItem.Checked = (MyParams.ConnectParams(TikInd).LinkedTarifs.IndexOf(MyParams.Tarifs(i).GUID) > -1)
                    Else
                        sItem.Checked = False
                    End If
                Else
                    sItem.Checked = False
                End If
                sItem.Tag = MyParams.Tarifs(i).GUID
                sList.Add(sItem)
            Next
            For i As Integer = 0 To MyParams.Groups.Count - 1   ' Группы
                sItem = New ListViewItem(MyParams.Groups(i).Name, 0)
                If TikInd > -1 Then
                    If (MyParams.ConnectParams.Count > TikInd And TikInd > -1) Then
                        sItem.Checked = (MyParams.Groups(i).LinkedTiks.IndexOf(MyParams.ConnectParams(TikInd).GUID) > -1)
                    Else
                        sItem.Checked = False
                    End If
                Else
                    sItem.Checked = False
                End If
                ' Image 1 marks group rows; tariff rows were created with image 0.
                sItem.ImageIndex = 1
                sItem.Tag = MyParams.Groups(i).GUID
                sList.Add(sItem)
            Next
            For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                ' The edited router is skipped, so only other routers' links turn rows grey.
                If i <> TikInd Then
                    For ix As Integer = 0 To MyParams.Tarifs.Count - 2
                        If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(MyParams.Tarifs(ix).GUID) > -1 Then
                            sList(ix).BackColor = Color.LightGray
                        End If
                    Next
                    For ix As Integer = 0 To MyParams.Groups.Count - 1
                        If MyParams.Groups(ix).LinkedTiks.IndexOf(MyParams.ConnectParams(i).GUID) > -1 Then
                            ' Group ix sits at Tarifs.Count-1+ix, which matches the tariff loop's
                            ' range. Example: with 5 tariffs, group 1 is row 5.
                            sList(MyParams.Tarifs.Count - 1 + ix).BackColor = Color.LightGray
                        End If
                    Next
                End If
            Next
            TarifsList.Items.AddRange(sList.ToArray())
            TarifsList.EndUpdate()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' When this option is checked, its tooltip text is also shown as a message box.
    ''' </summary>
    Private Sub TrafficAndSpeedOption2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TrafficAndSpeedOption2.Click
        Try
            If TrafficAndSpeedOption2.Checked Then MsgBox(ToolTip1.GetToolTip(TrafficAndSpeedOption2), MsgBoxStyle.Information)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Options round trip: the current flags go into a new MikroBILL_Controlled, and BackLink gives
    ''' it this form. The flags are read back only on OK; the dialog is disposed either way.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button9.Click
        Try
            Dim MBC As New MikroBILL_Controlled
            With MBC
                .NATCheck.Checked = CreateNATrules
                .OtherQueues.Checked = NoSendOthersLimitsDown
                .UseSimpleQueues.Checked = UseSimpleQueues
                .ProcessPPP.Checked = ProcessPPP
                .ProcessPPP2.Checked = ProcessPPP2
                .OthreNAT.Checked = OtherNAT
                .OtherMangle.Checked = OtherMangle
                .OtherFirewall.Checked = OtherFirewall
                .CreatePPPserv.Checked = CreatePPPserv
                .PoolsInMikroTik.Checked = PoolsInMikroTik
                .SimpleQueueOnline.Checked = SimpleQueuesWithOnlyConnectedUsers
                .FirewallCheck.Checked = UseFirewall
                .ReadDHCP.Checked = ReadIPFromDHCP
                .ReadARPLiIst.Checked = ReadARPFromList
                .NoWriteGetwayCheck.Checked = NoWriteGetway
                .ProcessMangle.Checked = ProcessMangle
                .ProcessRoutes.Checked = ProcessRoutes
                .AlwaysDynamicAdrLists.Checked = AlwaysDynamicAdrLists
                .ReadHotspot.Checked = ReadHotspot
                .ProcessUserManager.Checked = ProcessUserManager
                .RemoveArchivePPP.Checked = RemoveArchivePPP
                .Address_Lists_CreateFor_Tarifs.Checked = Address_Lists_CreateFor_Tarifs
                .Address_Lists_CreateFor_Tarifs_OFF.Checked = Address_Lists_CreateFor_Tarifs_OFF
                .Address_Lists_CreateFor_Tarifs_Credit.Checked = Address_Lists_CreateFor_Tarifs_Credit
                .Address_Lists_CreateFor_Groups.Checked = Address_Lists_CreateFor_Groups
                .Address_Lists_CreateFor_Services.Checked = Address_Lists_CreateFor_Services
                .Address_Lists_CreateFor_Turbo.Checked = Address_Lists_CreateFor_Turbo
                .Address_Lists_CreateFor_DelayedFee.Checked = Address_Lists_CreateFor_DelayedFee
                .Address_Lists_CreateFor_OFFClients.Checked = Address_Lists_CreateFor_OFFClients
                .BackLink = Me
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    CreateNATrules = .NATCheck.Checked
                    NoSendOthersLimitsDown = .OtherQueues.Checked
                    UseSimpleQueues = .UseSimpleQueues.Checked
                    ProcessPPP = .ProcessPPP.Checked
                    ProcessPPP2 = .ProcessPPP2.Checked
                    OtherNAT = .OthreNAT.Checked
                    OtherMangle = .OtherMangle.Checked
                    OtherFirewall = .OtherFirewall.Checked
                    CreatePPPserv = .CreatePPPserv.Checked
                    PoolsInMikroTik = .PoolsInMikroTik.Checked
                    SimpleQueuesWithOnlyConnectedUsers = .SimpleQueueOnline.Checked
                    UseFirewall = .FirewallCheck.Checked
                    ReadIPFromDHCP = .ReadDHCP.Checked
                    ReadARPFromList = .ReadARPLiIst.Checked
                    NoWriteGetway = .NoWriteGetwayCheck.Checked()
                    ProcessMangle = .ProcessMangle.Checked
                    ProcessRoutes = .ProcessRoutes.Checked
                    AlwaysDynamicAdrLists = .AlwaysDynamicAdrLists.Checked
                    ReadHotspot = .ReadHotspot.Checked
                    ProcessUserManager = .ProcessUserManager.Checked
                    RemoveArchivePPP = .RemoveArchivePPP.Checked
                    Address_Lists_CreateFor_Tarifs = .Address_Lists_CreateFor_Tarifs.Checked
                    Address_Lists_CreateFor_Tarifs_OFF = .Address_Lists_CreateFor_Tarifs_OFF.Checked
                    Address_Lists_CreateFor_Tarifs_Credit = .Address_Lists_CreateFor_Tarifs_Credit.Checked
                    Address_Lists_CreateFor_Groups = .Address_Lists_CreateFor_Groups.Checked
                    Address_Lists_CreateFor_Services = .Address_Lists_CreateFor_Services.Checked
                    Address_Lists_CreateFor_Turbo = .Address_Lists_CreateFor_Turbo.Checked
                    Address_Lists_CreateFor_DelayedFee = .Address_Lists_CreateFor_DelayedFee.Checked
                    Address_Lists_CreateFor_OFFClients = .Address_Lists_CreateFor_OFFClients.Checked
                End If
                .Dispose()
            End With
            MBC = Nothing
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Private Sub TrafficAndSpeedOption0_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TrafficAndSpeedOption0.Click
        Try
            ' Queue tree mode only works with option 2, so choosing option 0 is undone here.
            If UseQueueTree.Checked Then
                MsgBox(Strings(1050), MsgBoxStyle.Exclamation)
                TrafficAndSpeedOption2.Checked = True
            Else
                ' The router index comes from the radio button's Tag, not from TikInd, and is used
                ' for both MTikObjects and ConnectParams.
                Dim znach As Integer = CInt(TrafficAndSpeedOption0.Tag), Selected As Boolean = False
                If TrafficAndSpeedOption0.Checked Then
                    If Not IsNothing(MyParams.MTikObjects(znach).MTik.Ver) Then
                        ' Routers reporting version 6.9 or later are moved from option 0 to option
                        ' 1, and GetTrafficAndSpeedFrom is stored as 1. Example: 6.45 passes
                        ' because minor 45 >= 9. 6.5 fails because minor 5 < 9. 7.1 passes through
                        ' the MajorVer > 6 branch. With no version known, option 0 stays.
                        If MyParams.MTikObjects(znach).MTik.Ver.MajorVer >= 6 And MyParams.MTikObjects(znach).MTik.Ver.MinorVer >= 9 Then
                            Selected = True
                        ElseIf MyParams.MTikObjects(znach).MTik.Ver.MajorVer > 6 Then
                            Selected = True
                        End If
                    End If

                    If Selected Then
                        MyParams.ConnectParams(znach).GetTrafficAndSpeedFrom = 1
                        TrafficAndSpeedOption1.Checked = True
                        MsgBox(Strings(293), MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' OK fires only while this form is the foreground window, so key state from other windows is
    ''' ignored. The flag is cleared before OK so one press gives one OK.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            If Me.IsDisposed Then Exit Sub
            Dim foreground As IntPtr = GetForegroundWindow()
            If foreground = Me.Handle Then
                If GlobalCtrlDown And GlobalEnterDown Then
                    GlobalEnterDown = False
                    OKButton_Click(Me, Nothing)
                End If
            End If
        Catch ex As Exception  '.... Обработка ошибок
            ErrorToLog(ex, "", False, False) '... При необходимости подробности в лог
        End Try
    End Sub
    ''' <summary>
    ''' Queue tree needs option 2 and ProcessMangle. If mangle is off, the options dialog opens so
    ''' it can be turned on; the flag is not checked again after the dialog closes.
    ''' </summary>
    Private Sub UseQueueTree_Click(sender As Object, e As EventArgs) Handles UseQueueTree.Click
        If Not TrafficAndSpeedOption2.Checked Then
            MsgBox(Strings(1050), MsgBoxStyle.Exclamation)
            TrafficAndSpeedOption2.Checked = True
        End If
        If Not ProcessMangle Then
            MsgBox(Strings(1172), MsgBoxStyle.Exclamation)
            Button9_Click(Me, Nothing)
        End If
    End Sub 'Выбор очереди
    Private Sub TrafficAndSpeedOption1_Click(sender As Object, e As EventArgs) Handles TrafficAndSpeedOption1.Click
        If UseQueueTree.Checked Then
            MsgBox(Strings(1050), MsgBoxStyle.Exclamation)
            TrafficAndSpeedOption2.Checked = True
        End If
    End Sub
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        MsgBox(Strings(648), MsgBoxStyle.Information)
    End Sub
    ''' <summary>
    ''' Only rows whose Tag resolves to a tariff are changed. Each Checked change raises
    ''' TarifsList_ItemChecked, which updates the stored links.
    ''' </summary>
    Private Sub ВыбратьВсеТарифыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыбратьВсеТарифыToolStripMenuItem.Click
        For i = TarifsList.Items.Count - 1 To 0 Step -1
            If Not IsNothing(FindTarifIndexFromGUID(CType(TarifsList.Items(i).Tag, Int64))) Then TarifsList.Items(i).Checked = True
        Next
    End Sub
    Private Sub СнятьВыделениеToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles СнятьВыделениеToolStripMenuItem1.Click
        For i = 0 To TarifsList.Items.Count - 1
            If Not IsNothing(FindTarifIndexFromGUID(CType(TarifsList.Items(i).Tag, Int64))) Then TarifsList.Items(i).Checked = False
        Next
    End Sub
    ''' <summary>
    ''' Same as the tariff menu items, but only rows whose Tag resolves to a group, so changes go to
    ''' the groups' LinkedTiks.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        For i = TarifsList.Items.Count - 1 To 0 Step -1
            If Not IsNothing(FindGroupIndexFromGUID(CType(TarifsList.Items(i).Tag, Int64))) Then TarifsList.Items(i).Checked = True
        Next
    End Sub
    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        For i = TarifsList.Items.Count - 1 To 0 Step -1
            If Not IsNothing(FindGroupIndexFromGUID(CType(TarifsList.Items(i).Tag, Int64))) Then TarifsList.Items(i).Checked = False
        Next
    End Sub
    Private Sub GroupsBOX_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GroupsBOX.SelectedIndexChanged
        ' Index 0, and -1 when nothing is selected, both disable the option.
        AfterPayGetOutFromBlockTariff.Enabled = GroupsBOX.SelectedIndex > 0
    End Sub
    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        UsePCQforSimpleQueues.Enabled = RadioButton3.Checked
    End Sub
    ''' <summary>
    ''' Connection test that saves nothing. It repeats the empty host and port checks from
    ''' FormClosing but not the duplicate check. An empty ErrText after connect and login counts as
    ''' success.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If MTSrvText.Text.Length = 0 Then
                MsgBox(Strings(289), MsgBoxStyle.Exclamation)
                MTSrvText.SelectAll()
                MTSrvText.Focus()
            ElseIf MTSrvPort.Text.Length = 0 Then
                MsgBox(Strings(290), MsgBoxStyle.Exclamation)
                MTSrvPort.SelectAll()
                MTSrvPort.Focus()
            Else
                Dim MT As New MikroTik(0) : MT.OnlyTestConnect = True
                MT.ConnectToMikroTik(MTSrvText.Text, CInt(MTSrvPort.Text))
                If MT.Connected Then
                    If Not MT.Login(MTSrvLogin.Text, MTSrvPass.Text, False) Then
                        ' Error text shorter than 3 characters is replaced by a general message.
                        ' The two listed router replies are mapped to one translated message.
                        If MT.ErrText.Length < 3 Then MT.ErrText = Strings(1210)
                        If MT.ErrText = "cannot log in" Or MT.ErrText = "invalid user name or password (6)" Then
                            MT.ErrText = Strings(917)
                        End If
                    End If
                    If MT.ErrText.Length = 0 Then
                        MsgBox(Strings(286), MsgBoxStyle.Information)
                        MT.Close()
                    Else
                        MsgBox(Strings(611) & vbNewLine & MT.ErrText, MsgBoxStyle.Exclamation)
                    End If
                Else
                    MsgBox(Strings(611) & vbNewLine & MT.ErrText & vbNewLine & vbNewLine & Strings(1404), MsgBoxStyle.Exclamation)
                End If
                MT = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
