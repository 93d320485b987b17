' Event handlers that keep a client form's controls in step with the chosen tariff, group and
' DialIn_ mode. Picking a tariff runs GroupsBOX_SelectedIndexChanged, which looks up the tariff
' and group settings and picks an address pool and Tik index. It may fill IpText from
' GetFirstFreeIP, switches the limit panels, copies limits through GetLimitsFromGroup and rebuilds
' the interface list with FillInterfaces. ChangeMyIP and Button10 step through free addresses
' using the shared IPIndex and PrevGroup, while Button8, Button11 and the batch loop share
' NumOfLogin. The batch loop calls Button1_Click repeatedly with CreatingMany, NoSave and the stop
' flags raised, and clears them again however it ends.
Imports System.ServiceProcess
Imports System.Threading

Namespace ZentaLia
Partial Friend Class AddUsr
    Inherits System.Windows.Forms.Form

    Private Sub TimeCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeCheck.Click
        ' Opens the add-interval dialog only in one case: the box has just been ticked, no
        ' interval exists yet, the group time-limits panel is hidden and at most one client is
        ' selected. And does not short-circuit, so every operand is evaluated.
        If TimeCheck.Checked And TimeList.Items.Count = 0 And Not GroupsTimeLimitsPanel.Visible AndAlso SelectedUsers.Count < 2 Then
            ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub AddUsr_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' On Error Resume Next makes a failing statement fall through to the next one, so a bad
        ' value in one control does not stop the rest of the refresh.
        On Error Resume Next
        PrevInd = 0
        PrevInd2 = 0
        If SelectedUsers.Count = 1 Then
            Dim dayLim As Integer = 0
            Dim monthLim As Integer = 0
            ' Empty text falls back to the selected client's stored maximum. A non-numeric text
            ' fails the implicit Integer conversion and is skipped, which leaves dayLim at 0.
            ' Example: empty text and a stored 500 give 500, so the button is highlighted.
            dayLim = If(DL.DayLimText.Text.Length = 0, SelectedUsers(0).DayTrafLimits.MaxDayTraffic, DL.DayLimText.Text)
            monthLim = If(ML.MonthLimText.Text.Length = 0, SelectedUsers(0).MonthTrafLimits.MaxMonthTraffic, ML.MonthLimText.Text)
            Me.Button6.BackColor = If(dayLim > 0, SystemColors.Info, SystemColors.ButtonFace)
            Me.Button5.BackColor = If(monthLim > 0, SystemColors.Info, SystemColors.ButtonFace)

            ' The caption shows the file count only when the client has files, e.g. Strings(1237)
            ' followed by "(3)" with an Info background.
            If SelectedUsers(0).PersonalInfo.UserFiles.Count > 0 Then
                FilesAndObjects.Text = "   " & Strings(1237) & " (" & SelectedUsers(0).PersonalInfo.UserFiles.Count & ")"
                FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Info)
            Else
                FilesAndObjects.Text = "   " & Strings(1237)
                FilesAndObjects.BackColor = Color.FromKnownColor(KnownColor.Control)
            End If
        Else
            Me.Button6.BackColor = SystemColors.ButtonFace
            Me.Button5.BackColor = SystemColors.ButtonFace
        End If
        FillInterfaces()
        DOG.MaxLength = MyParams.ClientContractLen
        ' The whole form is disabled while Locked is set, and the files button is shown only when
        ' UNLOCK_V180 is true.
        Me.Enabled = Not Locked
        FilesAndObjects.Visible = UNLOCK_V180
    End Sub

    Private Sub TimeList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeList.DoubleClick
    End Sub

    Private Sub TimeList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TimeList.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the interval list acts like choosing the speed-limits menu item.
            Me.ОграниченияСкоростиToolStripMenuItem_Click(ОграниченияСкоростиToolStripMenuItem, Nothing)
        End If
    End Sub

    Private Sub TimeContext_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosingEventArgs) Handles TimeContext.Closing
        On Error Resume Next
        Dim i As Integer = 0
        ' Opening disables items but never re-enables the speed-limits item, so closing turns
        ' every item back on and each opening starts from a fully enabled menu. The items are
        ' reached late-bound through sender.
        For i = 0 To TimeContext.Items.Count - 1
            sender.Items(i).Enabled = True
        Next
    End Sub

    Private Sub TimeContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TimeContext.Opening
        If TimeList.SelectedItems.Count = 0 Then
            ' Items 1 to 3 act on a selected interval, so they are disabled when nothing is
            ' selected.
            For i = 1 To 3
                sender.Items(i).Enabled = False
            Next
        Else
            For i = 1 To 3
                sender.Items(i).Enabled = True
            Next
        End If
        ' Speed limits can be edited for one interval only, so the item is disabled when two or
        ' more are selected.
        If TimeList.SelectedItems.Count > 1 Then
            Me.ОграниченияСкоростиToolStripMenuItem.Enabled = False
        End If
    End Sub

    Private Sub BurstProz_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BurstProz.KeyDown
        ' Up and Down move between the neighbouring text boxes and put the caret after the
        ' existing text.
        If e.KeyCode = Keys.Down Then
            BurstTime.Focus()
            BurstTime.SelectionStart = BurstTime.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            TxText.Focus()
            TxText.SelectionStart = TxText.Text.Length
        End If
    End Sub

    Private Sub BurstProz_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BurstProz.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub BurstProz_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BurstProz.TextChanged
        ' Passes the bounds -32000 to 32000. BurstTime's handler passes 59 to 32000 instead.
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub BurstTime_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BurstTime.KeyDown
        If e.KeyCode = Keys.Up Then
            BurstProz.Focus()
            BurstProz.SelectionStart = BurstProz.Text.Length
        End If
    End Sub

    Private Sub BurstTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BurstTime.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub BurstTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BurstTime.TextChanged
        CheckInt(sender, True, 59, 32000)
    End Sub

    Private Sub LoginText_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoginText.EnabledChanged
        ' The login generator button follows the login box, so it cannot fill a login that cannot
        ' be edited.
        Me.Button11.Enabled = Me.LoginText.Enabled
    End Sub

    Private Sub LoginText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LoginText.KeyDown
        If e.KeyCode = Keys.Down Then
            PassText.Focus()
            PassText.SelectionStart = PassText.Text.Length
        ElseIf e.KeyCode = Keys.Up Then
            NameText.Focus()
            NameText.SelectionStart = NameText.Text.Length
        End If
    End Sub

    Private Sub LoginText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoginText.TextChanged
        ' During batch creation the per-keystroke login check is skipped. CreatingMany is raised
        ' by the multiple-creation loop.
        If Not CreatingMany Then
            CheckLogin(sender, -1)
        End If
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' The counter is raised before the call, so the first press asks for candidate 1. Element
        ' 0 of the result fills the name, and the login is copied from it.
        NumOfLogin += 1
        NameText.Text = GetFirstLogin(NumOfLogin)(0)
        LoginText.Text = NameText.Text
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Length and character set come from MyParams. Setting PasswordChar to Char.MinValue shows
        ' the generated password in clear text.
        PassText.Text = GetRandomString(MyParams.PassLenght, MyParams.CharsToLogin)
        PassText.PasswordChar = Char.MinValue
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Shares NumOfLogin with Button8, so the two buttons never reuse the same candidate
        ' number. This button takes element 1 of the result.
        NumOfLogin += 1
        LoginText.Text = GetFirstLogin(NumOfLogin)(1)
    End Sub

    Friend Function ChangeMyIP(ByVal N As Integer) As String
        On Error Resume Next
        ' When NoChangeIP is set, no address is offered and the empty result makes Button10 do
        ' nothing.
        If NoChangeIP Then Return ""
        Dim prevPool As Long = 0
        Dim currPool As Long = 0
        Dim tarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
        If IsNothing(tarifInfo) = False Then
            ' DialIn_ indexes 0 and 1 use LinkedPoolGUID, and higher indexes use LinkedPoolGUID2.
            ' The same rule appears in the tariff handler.
            If DialIn_.SelectedIndex < 2 Then
                prevPool = tarifInfo.LinkedPoolGUID
            Else
                prevPool = tarifInfo.LinkedPoolGUID2
            End If
        End If

        ' PrevGroup holds the tariff text from the previous call, or from the first tariff
        ' selection. It is then replaced by the current tariff, so each call compares against the
        ' last one.
        Dim prevTarifInfo = FindTarifIndex(PrevGroup, False, Nothing)
        If IsNothing(prevTarifInfo) = False Then
            If DialIn_.SelectedIndex < 2 Then
                currPool = prevTarifInfo.LinkedPoolGUID
            Else
                currPool = prevTarifInfo.LinkedPoolGUID2
            End If
        End If
        PrevGroup = TarifsBOX.Text

        ' The Tik index comes from the tariff's LinkedToTik, or is -1 when no tariff matches the
        ' box text.
        Dim TikIndex = If(IsNothing(tarifInfo) = False, FindTikIndex(tarifInfo.LinkedToTik, -1, True), -1)
        Dim ind2 As Settings.GroupInfo = FindGroupIndex(GroupsBOX.Text)
        ' A group pool replaces the tariff pool only when its GUID exceeds 9999. Example: DialIn_
        ' index 2, tariff pool2 500 and group pool2 12000 give 12000. A group pool2 of 0 would
        ' keep the tariff's 500.
        If GroupsBOX.Text.Length > 0 And IsNothing(ind2) = False Then
            If DialIn_.SelectedIndex > 1 Then
                If ind2.LinkedPoolGUID2 > 9999 Then prevPool = ind2.LinkedPoolGUID2
            Else
                If ind2.LinkedPoolGUID > 9999 Then prevPool = ind2.LinkedPoolGUID
            End If
        End If
        ' N selects which free address to return. Button10 passes IPIndex, which grows by one per
        ' successful press.
        Dim indUsr = GetFirstFreeIP(True, prevPool, N, TikIndex, Nothing, Nothing, Nothing, False)
        If IsNothing(indUsr) Then
            Return ""
        Else
            Return indUsr
        End If
    End Function

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim iip = ChangeMyIP(IPIndex)
        ' Results of six characters or fewer, including the empty string from ChangeMyIP, are
        ' treated as no address.
        If iip.Length > 6 Then
            IPIndex += 1
            If Not iip = IpText.Text Then
                ' A filled IP that is not shown in Bad_Data_Color is overwritten only after
                ' confirmation. Otherwise it is replaced at once and MakeFixedMac is set. The
                ' confirmed path leaves MakeFixedMac unchanged.
                If IpText.Text.Length > 6 And IpText.ForeColor <> Bad_Data_Color Then
                    If MsgBox(Strings(305), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                        IpText.Text = iip
                    End If
                Else
                    IpText.Text = iip
                    MakeFixedMac = True
                End If
            End If
        End If
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        ' The Date is converted implicitly to text, so the format follows the current culture.
        ' Button13 writes the date one month ahead.
        DataText1.Text = Today
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        DataText2.Text = Today.AddMonths(1)
    End Sub

    Friend Sub New()
        ' Fields are set before InitializeComponent, so any handler raised while the designer code
        ' sets control properties already finds the lists and flags in place.
        ML = New MonthLims
        DL = New DayPrior
        BreakCreation = False
        CreatingMany = False
        SelectedUsers = New List(Of User)
        ChangedSpeed = False
        AddintionalIP = New List(Of String)
        AddintionalMAC = New List(Of String)
        AddintionalComments = New List(Of String)
        AddintionalLogins = New List(Of String)
        AddintionalPasss = New List(Of String)
        AddintionalCreationDate = New List(Of Date)
        AddintionalLastactivityDate = New List(Of Date)
        AdditionalGUIDs = New List(Of Long)
        Acc_Indixes = New List(Of Integer)
        IP_Comment = ""
        NoSave = False
        BreakAction = False
        SLC3 = New SaveLoadCore3
        NumOfLogin = 0
        ManyUsers = False
        NoCkeckCorrection = False
        ManualIPChanged = False
        MakeFixedMac = False
        FirstOpenedPI = True
        PrevGroup = ""
        ' IPIndex starts at 1, so the first press of Button10 asks ChangeMyIP for candidate 1.
        IPIndex = 1
        PrevInterface = ""
        LastManipulate = Date.MinValue
        Timer2 = New System.Windows.Forms.Timer
        CtrlDown = False
        ' Four string slots. The next field is an array of seven List references, each still
        ' Nothing until assigned.
        AddressArray = New String(3) {}
        Stage = 0
        NoProcessFocus = False
        AddressComponents = New List(Of String)(6) {}
        ContractN = 0
        InitializeComponent()
        ' The designer container only exists after InitializeComponent, so it is copied here.
        components_ = components
        ' The tariff and group lists, so that the openers can choose the client's ones by name.
        FillTarifs(TarifsBOX)
        FillGroups(GroupsBOX)
        ' Translation runs last, after the controls exist and the lists are filled.
        SLC.ReadTranslation(Me)
    End Sub

    Private Sub Button1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseDown
        On Error Resume Next
        ' A right click on the create button starts multiple creation, and a left click is left to
        ' the button's normal click.
        If e.Button = MouseButtons.Right Then
            СоздатьНесколькоПользователейToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Shows the menu at the mouse pointer's screen position.
        ContextMenuStrip1.Show(New Point(Cursor.Position.X, Cursor.Position.Y))
    End Sub

    Private Sub СоздатьНесколькоПользователейToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles СоздатьНесколькоПользователейToolStripMenuItem.Click
        Try
            PrevInd = 0
            PrevInd2 = 0
            ' Batch creation runs only when the form's Tag compares equal to 0. Without
            ' GenCrendals, the user is told and the settings window opens at its first tabs.
            If Me.Tag = 0 Then
                If MyParams.BillParams.GenCrendals Then
                    ' The count defaults to 100. Cancel or empty input returns an empty string,
                    ' which skips everything including the final message. Non-numeric input
                    ' creates nothing but still resets the flags and shows Strings(308).
                    Dim num = InputBox(Strings(306), , 100)
                    If num.Length > 0 Then
                        If IsNumeric(num) Then
                            Dim form2 As New ProgressForm
                            ' Progress runs from 0 to count minus 1. Example: "12" gives a maximum
                            ' of 11, and the bar is updated at i = 0, 5 and 10.
                            form2.ProgressBar1.Maximum = CInt(num - 1)
                            MainFRM.NoFill = True
                            MainFRM.GenNewCrendals(Me, NumOfLogin)
                            Me.Cursor = Cursors.WaitCursor
                            Application.DoEvents()
                            BreakCreation = False
                            ' CreatingMany suppresses the per-keystroke login check, and NoSave,
                            ' TemporaruStopActions and MTstackF.TemporaryNoSyncStates stay raised
                            ' for the whole loop.
                            CreatingMany = True
                            NoSave = True
                            form2.ShowMe(Strings(307), Me)
                            TemporaruStopActions = True
                            MTstackF.TemporaryNoSyncStates = True
                            Dim st = Now
                            For i As Integer = 0 To num - 1
                                ' Each pass runs the normal create button handler once.
                                ' BreakCreation is checked after every pass and ends the loop
                                ' early, closing and disposing the progress form.
                                Button1_Click(Me, Nothing)
                                If BreakCreation Then
                                    form2.Close()
                                    form2.Dispose()
                                    form2 = Nothing
                                    Exit For
                                End If
                                ' DoEvents runs only every fifth pass, which lets the window
                                ' repaint and handle input without paying that cost on every
                                ' client.
                                If i Mod 5 = 0 Then
                                    form2.ProgressBar1.Value = i
                                    Application.DoEvents()
                                End If
                            Next
                            ' Logs the requested count and the elapsed milliseconds, even when the
                            ' loop stopped early.
                            WriteToLog2("Created " & num & " client at " & (Now - st).TotalMilliseconds & " msec.")
                            If Not IsNothing(form2) Then form2.Close()

                            NoSave = False
                            Me.Cursor = Cursors.Default
                            MyParams.LastRefStates = Nothing
                            ' The Nothing check skips a second dispose when a break already
                            ' released the form.
                            If IsNothing(form2) = False Then
                                form2.Close()
                                form2.Dispose()
                                form2 = Nothing
                            End If
                        End If
                        CreatingMany = False
                        TemporaruStopActions = False
                        MTstackF.TemporaryNoSyncStates = False
                        MyParams.LastRefStates = Nothing
                        MsgBox(Strings(308), MsgBoxStyle.Information)
                    End If
                Else
                    MsgBox(Strings(309), MsgBoxStyle.Information)
                    Dim cfg As New MyConfig
                    cfg.TabControl1.SelectTab(0)
                    cfg.TabControl2.SelectTab(0)
                    cfg.Show()
                End If
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        ' Repeated after the Try block, so the flags are cleared even when an exception was logged
        ' through ErrorToLog.
        CreatingMany = False
        TemporaruStopActions = False
        MTstackF.TemporaryNoSyncStates = False
        MyParams.LastRefStates = Nothing
    End Sub

    Private Sub DialIn__Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DialIn_.Click
    End Sub

    Private Sub DialIn__DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DialIn_.DropDown
        ' DarkGray marks a value the user has not touched yet, and any drop-down or click turns it
        ' black.
        If DialIn_.ForeColor = Color.DarkGray Then
            DialIn_.ForeColor = Color.Black
        End If
    End Sub

    Private Sub DialIn__LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DialIn_.LostFocus
    End Sub

    Private Sub DialIn__MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DialIn_.MouseDown
        If DialIn_.ForeColor = Color.DarkGray Then
            DialIn_.ForeColor = Color.Black
        End If
    End Sub

    Private Sub DialIn__SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DialIn_.SelectedIndexChanged
        ' Index 0 shows AddIP low and short and narrows only the IP and MAC boxes. Index 1 hides
        ' AddIP and widens all four boxes to 182. Any other index shows AddIP higher and taller
        ' and narrows all four boxes to 155.
        If DialIn_.SelectedIndex = 0 Then
            AddIP.Visible = True
            AddIP.Top = 85
            AddIP.Height = 42
            LoginText.Width = 182
            PassText.Width = 182
            IpText.Width = 155
            MacText.Width = 155
        ElseIf DialIn_.SelectedIndex = 1 Then
            AddIP.Visible = False
            AddIP.Top = 182
            AddIP.Height = 182
            LoginText.Width = 182
            PassText.Width = 182
            IpText.Width = 182
            MacText.Width = 182
        Else
            AddIP.Top = 41
            AddIP.Height = 86
            LoginText.Width = 155
            PassText.Width = 155
            IpText.Width = 155
            MacText.Width = 155
            AddIP.Visible = True
        End If
        ' Keeps the mode text in Tag, then re-runs the IP check, because the mode also decides
        ' which pool GUID other methods use.
        DialIn_.Tag = DialIn_.Text
        IpText_TextChanged(IpText, Nothing)
    End Sub

    Private Sub TarifsBOX_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifsBOX.DropDown
        SetDropDownWidth(sender)
    End Sub

    Private Sub TarifsBOX_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TarifsBOX.KeyDown
        TarifsBOX.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Despite its name, this handler and the next three handle TarifsBOX.
    ''' </summary>
    Private Sub GroupsBOX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TarifsBOX.MouseDown
        TarifsBOX.ForeColor = Color.Black
    End Sub

    Public Sub GetLimitsFromGroup(ByVal ind As User)
        On Error Resume Next
        If MyParams.LimitsByGroup Then
            ' Limits are copied only when MyParams.LimitsByGroup is on and a client was found.
            ' ChangedSpeed stops them from overwriting speeds the user has changed.
            If IsNothing(ind) = False And Not ChangedSpeed Then
                RxText.Text = ind.Billing.TopRx
                TxText.Text = ind.Billing.TopTx
                TimeCheck.Checked = ind.Billing.UseTimeBilling
                BurstProz.Text = ind.Billing.BurstProz
                BurstTime.Text = ind.Billing.BurstTime
                FillTimeBilling(ind.Billing.TimeBilling.TimeBillingData, TimeList)
            End If
        End If
    End Sub

    Private Sub GroupsBOX_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TarifsBOX.MouseWheel
        ' Scrolling the tariff box reloads the limits for the tariff now showing.
        Dim ind As User = FindUSRIndexFromTarif(TarifsBOX.Text)
        GetLimitsFromGroup(ind)
    End Sub

    Public Sub FillInterfaces()
        Dim GroupInd = FindGroupIndex(GroupsBOX.Text)
        Dim TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
        Dim strs As New List(Of String)
        Dim tiks As New List(Of Long)
        ' Tik GUIDs come from the group's LinkedTiks when it has any. Otherwise they come from
        ' every ConnectParams entry whose LinkedTarifs contains the tariff GUID. A group with no
        ' linked Tiks and no matching tariff yields an empty list.
        If IsNothing(GroupInd) = False AndAlso GroupInd.LinkedTiks.Count > 0 Then
            tiks.AddRange(GroupInd.LinkedTiks)
        ElseIf IsNothing(TarifInfo) = False Then
            For i = 0 To MyParams.ConnectParams.Count - 1
                If MyParams.ConnectParams(i).LinkedTarifs.IndexOf(TarifInfo.GUID) > -1 Then
                    tiks.Add(MyParams.ConnectParams(i).GUID)
                End If
            Next
        End If
        ' When neither a tariff nor a group matches, interfaces of all entries are offered.
        ' Otherwise only the resolved Tiks count, and GUIDs that FindTikIndexFromGUID cannot find
        ' are skipped.
        If IsNothing(TarifInfo) And IsNothing(GroupInd) Then
            For i = 0 To MyParams.ConnectParams.Count - 1
                strs.AddRange(MyParams.ConnectParams(i).InterfacesList)
            Next
        Else
            For i = 0 To tiks.Count - 1
                Dim found = FindTikIndexFromGUID(tiks(i))
                If found > -1 Then
                    strs.AddRange(MyParams.ConnectParams(found).InterfacesList)
                End If
            Next
        End If
        ' Walking backwards removes later duplicates and keeps the first one. Example: e1, e2, e1
        ' becomes e1, e2, because at j = 2 IndexOf gives 0.
        For j = strs.Count - 1 To 0 Step -1
            If strs.IndexOf(strs(j)) < j Then strs.RemoveAt(j)
        Next
        Me.Interfaces.BeginUpdate()
        ' PrevInterface changes only on non-empty text, so clearing the list still restores the
        ' last real choice.
        If Interfaces.Text.Length > 0 Then
            PrevInterface = Interfaces.Text
        End If
        Interfaces.Items.Clear()
        Interfaces.Items.AddRange(strs.ToArray)
        Interfaces.Text = PrevInterface
        Me.Interfaces.EndUpdate()
        Interfaces.Enabled = True
        ' A default interface on the group, checked first, or on the tariff locks the box.
        If IsNothing(GroupInd) = False AndAlso GroupInd.DefInterface.Length > 0 Then
            Me.Interfaces.Enabled = False
        ElseIf IsNothing(TarifInfo) = False AndAlso TarifInfo.DefInterface.Length > 0 Then
            Me.Interfaces.Enabled = False
        End If
    End Sub

    Private Sub GroupsBOX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TarifsBOX.SelectedIndexChanged
        On Error Resume Next
        ' Window repainting is frozen during the many layout changes. Under On Error Resume Next,
        ' a failing statement does not skip the release at the end.
        LockWindowUpdate(Me.Handle.ToInt32)
        If IsNothing(Me.Tag) Then Me.Tag = "1"
        ' PrevGroup is seeded on the first selection, so ChangeMyIP's first comparison uses this
        ' tariff.
        If PrevGroup.Length = 0 Then
            PrevGroup = TarifsBOX.Text
        End If

        Dim indUsr = FindUSRIndexFromTarif(TarifsBOX.Text)
        Dim defInterface = ""
        RxText.Left = 3
        RxText.Width = DataText1.Width
        TxText.Left = 3
        TxText.Width = DataText1.Width
        ClearPersSPD.Visible = False
        If Me.Tag = 0 Then
            Dim ind5 As Settings.TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
            Dim ind2 As Settings.GroupInfo = FindGroupIndex(GroupsBOX.Text)
            Dim StandInfo As Settings.TarifInfo = NullTarif
            Dim GroupState As Settings.GroupInfo = NullGroup
            Dim TikIndex As Integer = -1
            If IsNothing(ind5) = False Then
                StandInfo = ind5
                ' The Tik index comes from the tariff's LinkedToTik but is replaced by the group's
                ' first linked Tik when the group has one.
                TikIndex = FindTikIndex(ind5.LinkedToTik, -1, True)
            End If
            If IsNothing(ind2) = False Then
                GroupState = ind2
                If GroupState.LinkedTiks.Count > 0 Then
                    TikIndex = FindTikIndexFromGUID(GroupState.LinkedTiks(0))
                End If
            End If

            If IsNothing(Me.Tag) = False Then
                Dim pool As Long = 0
                ' Same pool rule as ChangeMyIP: the group pool wins over the tariff pool, each
                ' counts only above 9999, and DialIn_ indexes above 1 use the GUID2 fields.
                If DialIn_.SelectedIndex > 1 Then
                    If GroupState.LinkedPoolGUID2 > 9999 Then
                        pool = GroupState.LinkedPoolGUID2
                    ElseIf StandInfo.LinkedPoolGUID2 > 9999 Then
                        pool = StandInfo.LinkedPoolGUID2
                    End If
                Else
                    If GroupState.LinkedPoolGUID > 9999 Then
                        pool = GroupState.LinkedPoolGUID
                    ElseIf StandInfo.LinkedPoolGUID > 9999 Then
                        pool = StandInfo.LinkedPoolGUID
                    End If
                End If
                If MyParams.BillParams.GenCrendalsIP Then
                    ' An IP is generated only when GenCrendalsIP is on and the user has not
                    ' changed the IP by hand. Example: with GenIPifSelectInGroup on and no pool
                    ' above 9999, IpText is cleared.
                    If (Not ManualIPChanged And Me.Tag = 0) Then
                        If Not MyParams.GenIPifSelectInGroup Or pool > 9999 Then
                            IpText.Text = GetFirstFreeIP(True, pool, 0, TikIndex, Nothing, Nothing, Nothing, False)
                        Else
                            IpText.Text = ""
                        End If
                    End If
                End If
            End If
            If IsNothing(ind5) = False Then
                ' Tariff speeds are copied only when personal speed is off. LimitsOnOFF turns off
                ' the burst and time controls and shows the limit panels.
                If Not PersSpeedEnabed Then
                    RxText.Text = indUsr.Billing.SetRx
                    TxText.Text = indUsr.Billing.SetTx
                    LimitsPanel.Visible = ind5.LimitsOnOFF
                End If
                BurstProz.Enabled = (ind5.LimitsOnOFF = False)
                BurstTime.Enabled = (ind5.LimitsOnOFF = False)
                TimeCheck.Enabled = (ind5.LimitsOnOFF = False)
                TimeGroup.Enabled = (TimeCheck.Checked And ind5.LimitsOnOFF = False)
                LimitsPanel2.Visible = ind5.LimitsOnOFF
                LimitsPanel3.Visible = ind5.LimitsOnOFF
                GroupsTimeLimitsPanel.Visible = ind5.LimitsOnOFF
                defInterface = ind5.DefInterface
            Else
                BurstProz.Enabled = True
                BurstTime.Enabled = True
                TimeCheck.Enabled = True
                TimeGroup.Enabled = TimeCheck.Checked
                LimitsPanel.Visible = False
                LimitsPanel2.Visible = False
                LimitsPanel3.Visible = False
                GroupsTimeLimitsPanel.Visible = False
                TimeCheck.Enabled = True
            End If
        Else
            Dim ind5 As Settings.TarifInfo = FindTarifIndex(TarifsBOX.Text, False, Nothing)
            If IsNothing(ind5) = False Then
                LimitsPanel.Visible = ind5.LimitsOnOFF
                LimitsPanel2.Visible = ind5.LimitsOnOFF
                LimitsPanel3.Visible = ind5.LimitsOnOFF
                TimeCheck.Enabled = (ind5.LimitsOnOFF = False)
                GroupsTimeLimitsPanel.Visible = ind5.LimitsOnOFF
                defInterface = ind5.DefInterface
                ' With clients selected and personal speed on, PersSPD_Click is run for the new
                ' tariff.
                If SelectedUsers.Count > 0 Then
                    If PersSpeedEnabed Then PersSPD_Click(Me, Nothing)
                End If
            Else
                LimitsPanel.Visible = False
                LimitsPanel2.Visible = False
                LimitsPanel3.Visible = False
                GroupsTimeLimitsPanel.Visible = False
                TimeCheck.Enabled = True
            End If
        End If
        Dim indgr = FindGroupIndex(GroupsBOX.Text)
        If IsNothing(indgr) = False Then
            ' A group default interface replaces the tariff's.
            If indgr.DefInterface.Length > 0 Then
                defInterface = indgr.DefInterface
            End If
        End If
        ' Limits are applied before the IP and MAC checks and the interface rebuild. The default
        ' interface is set after FillInterfaces, because that method restores PrevInterface into
        ' the text.
        GetLimitsFromGroup(indUsr)
        IpText_TextChanged(IpText, Nothing)
        MacText_TextChanged(MacText, Nothing)
        FillInterfaces()
        If defInterface.Length > 0 Then Interfaces.Text = defInterface
        LockWindowUpdate(0)
    End Sub

End Class
End Namespace
