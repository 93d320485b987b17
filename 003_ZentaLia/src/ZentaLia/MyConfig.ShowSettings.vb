' Holds the event handlers of the settings form. The Shown handler copies the current MyParams
' values into the form's controls and builds the lists for the language and config-location
' pickers. Most other handlers open a child dialog and, only when it returns OK, copy that
' dialog's controls back into MyParams. Validation handlers keep the web folder path, the numeric
' fields and the related checkboxes consistent as they are edited. MyParams is the state that
' every part shares; the form's controls only mirror it until a handler writes a value back.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading
Imports System.ServiceProcess


Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    Private Sub SelectWEBFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectWEBFolder.Click
        Try
            Dim t1 As New FolderBrowserDialog
            ' A failure while pre-selecting the current path is ignored below, so the dialog can
            ' still open. An FTP address is never offered as a starting folder.
            t1.Description = Strings(616)
            Try
                If Not WEBPath.Text.TrimStart().ToUpper().StartsWith("FTP://") Then t1.SelectedPath = WEBPath.Text
            Catch ex As Exception
            End Try
            ' SelTimer is switched on before the modal dialog opens, so it keeps ticking while the
            ' dialog is up.
            SelTimer.Enabled = True
            If t1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Try
                    ' Because Or (not OrElse) is used, both files are checked. The folder is
                    ' rejected if either index.php or config.php is missing.
                    If Not System.IO.File.Exists(t1.SelectedPath & "\index.php") Or Not System.IO.File.Exists(t1.SelectedPath & "\config.php") Then
                        MsgBox(Strings(617), MsgBoxStyle.Exclamation)
                        Return
                    End If
                    ' The doubled-separator replace covers a DirectoryPath that ends in a
                    ' backslash: "C:\App\" & "\web" gives "C:\App\\web", which becomes
                    ' "C:\App\web". The comparison is exact and case-sensitive.
                    If (My.Application.Info.DirectoryPath & "\web").Replace("\\", "\") = t1.SelectedPath Then
                        MsgBox(Strings(618), MsgBoxStyle.Exclamation)
                        Return
                    End If
                Catch ex As Exception
                    ' An exception during these checks is only logged. Execution then falls
                    ' through, so the chosen folder is still stored below.
                    ErrorToLog(ex, "", False, True)
                End Try
                ' Setting the text fires WEBPath_TextChanged, which recolours the box. MyParams is
                ' updated at the same moment.
                WEBPath.Text = t1.SelectedPath
                MyParams.WEBFolder = WEBPath.Text

            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub WEBPath_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WEBPath.MouseDown

    End Sub

    Private Sub WEBPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEBPath.TextChanged
        ' The path turns red only when it is treated as a local folder (FTP unchecked) and lacks
        ' either required file. Under FTP the local file test says nothing, so the text stays
        ' black.
        If Not System.IO.File.Exists(WEBPath.Text & "\index.php") Or Not System.IO.File.Exists(WEBPath.Text & "\config.php") Then
            If FTP.Checked Then
                WEBPath.ForeColor = Color.Black
            Else
                WEBPath.ForeColor = Color.Red
            End If

        Else
            WEBPath.ForeColor = Color.Black
        End If
    End Sub

    Private Sub EnableKass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableKass.CheckedChanged

    End Sub

    Private Sub DSNt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DSNt.KeyPress
        ' Each numeric box pairs a KeyPress filter (CheckMyInt) with a TextChanged check
        ' (CheckInt). The bounds passed to CheckInt differ per field.
        CheckMyInt(sender, e)
    End Sub

    Private Sub DSNt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DSNt.TextChanged
        CheckInt(sender, False, 10, 1)
    End Sub

    Private Sub CmdInterval_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub CMDsPerTick_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CMDsPerTick.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub CMDsPerTick_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMDsPerTick.TextChanged
        CheckInt(sender, False, 300, 1)
    End Sub

    Private Sub WEBDebug_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEBDebug.CheckedChanged

    End Sub

    Private Sub WEBDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEBDebug.Click
        ' The warning appears only when the click leaves the box checked, not when it is cleared.
        If WEBDebug.Checked Then MsgBox("Внимание! Опция для отладки и не рекомендуется для повседневного использования!", MsgBoxStyle.Exclamation)
    End Sub

    Private Sub LogoPictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogoPictureBox.Click
        ' The logo opens a fixed web address through the shell. Any failure is logged and its
        ' message shown to the user.
        Try
            Dim p As New Process
            Dim ps1 As New ProcessStartInfo
            ps1.FileName = "http://billing.example"
            p.StartInfo = ps1
            p.Start()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SVC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SVC.CheckedChanged

    End Sub

    Private Sub ManyRunsAlarm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub LocalConfig_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub LocalConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub SleepGane_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SleepGane.KeyPress
        CheckMyInt(sender, e)
    End Sub
    Private Sub SleepGane_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SleepGane.TextChanged
        CheckInt(sender, True, -32000, 32000)
    End Sub


    Private Sub CheckBox1_CheckedChanged_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GaneCheck.CheckedChanged
        ' The panel's controls are editable only while the checkbox is ticked.
        GanePanel.Enabled = GaneCheck.Checked
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' The dialog is shown on its own STA thread, which WinForms dialogs require. It is
        ' therefore not modal to this form, and this handler returns at once.
        Dim F As New AddBug()
        Dim dial As New System.Threading.Thread(AddressOf F.ShowDialog)
        dial.SetApartmentState(ApartmentState.STA)
        dial.Start()
    End Sub


    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' On Error Resume Next means a failing assignment is skipped and the rest still run.
        ' Nothing is copied unless the dialog returns OK.
        On Error Resume Next
        If MikroBILL_Controlled.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.BillParams.CreateNATrules = MikroBILL_Controlled.NATCheck.Checked
            MyParams.NoSendOthersLimitsDown = MikroBILL_Controlled.OtherQueues.Checked
            MyParams.UseSimpleQueues = MikroBILL_Controlled.UseSimpleQueues.Checked
            MyParams.ProcessPPP = MikroBILL_Controlled.ProcessPPP.Checked
            MyParams.OthrerNAT = MikroBILL_Controlled.OthreNAT.Checked
            MyParams.SimpleQueuesWithOnlyConnectedUsers = MikroBILL_Controlled.SimpleQueueOnline.Checked
            ' This setting is stored inverted: a ticked FirewallCheck means UseOthersFirewall =
            ' False.
            MyParams.UseOthersFirewall = Not MikroBILL_Controlled.FirewallCheck.Checked
            MyParams.ReadIPFromDHCP = MikroBILL_Controlled.ReadDHCP.Checked
            MyParams.ReadARPFromList = MikroBILL_Controlled.ReadARPLiIst.Checked
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        On Error Resume Next
        If MikroBILL_InterfaceConfig.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.HidePasswords = MikroBILL_InterfaceConfig.HidePassCheck.Checked
            MyParams.HideStart = MikroBILL_InterfaceConfig.HideStartCheck.Checked
            MyParams.ShowDayTraffic = MikroBILL_InterfaceConfig.ShowDayTraffic.Checked
            MyParams.ShowMonthTraffic = MikroBILL_InterfaceConfig.ShowMonthTraffic.Checked
            MyParams.ShowAllTraffic = MikroBILL_InterfaceConfig.ShowAllTraffic.Checked
            ' These steps move the traffic sort column off a hidden column, in the order 0, 1, 2.
            ' For example, with day and month hidden and column 0, the column goes 0 → 1 → 2. With
            ' day shown, month hidden and column 1, it goes to 2, and then to 0 if the all-time
            ' column is hidden too.
            If Not MyParams.ShowDayTraffic And MyParams.TrafSortColumn = 0 Then
                MyParams.TrafSortColumn = 1
            End If
            If Not MyParams.ShowMonthTraffic And MyParams.TrafSortColumn = 1 Then
                MyParams.TrafSortColumn = 2
            End If
            If Not MyParams.ShowAllTraffic And MyParams.TrafSortColumn = 2 Then
                ' When the all-time column is hidden but the day column is also hidden, the sort
                ' column stays at 2.
                If MyParams.ShowDayTraffic Then
                    MyParams.TrafSortColumn = 0
                End If
            End If
            MyParams.SpeedInCap = MikroBILL_InterfaceConfig.SpeedInCap.Checked
            MyParams.ShowOutTraffic = MikroBILL_InterfaceConfig.InOutTraf.Checked
            MyParams.ShowTicketsAlert = MikroBILL_InterfaceConfig.ShowTicketsAlert.Checked

        End If
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Dim f As New AddWebCap
        f.Iptext.Text = MyParams.WEB_CapIP2
        f.PortText.Text = MyParams.WEB_CapPort2
        f.Iptext.Select()
        f.NewWebCap.Visible = False
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The second address may not reuse the primary port. The message is formatted with
            ' that port, and the dialog is disposed before the early return.
            If MyParams.WEB_CapPort.ToString = f.PortText.Text.Trim() Then
                MsgBox(String.Format(Strings(1024), MyParams.WEB_CapPort), MsgBoxStyle.Exclamation)
                f.Dispose()
                Return
            End If

            ' The IP is stored even when the port text is not numeric. In that case the port is
            ' left unchanged.
            MyParams.WEB_CapIP2 = f.Iptext.Text
            If CheckNumeric(f.PortText.Text) Then
                ' ChangeHTTPconf runs only on a real port change. It receives the old port, the
                ' new port and the "2" marker of the second address.
                If MyParams.WEB_CapPort2 <> CInt(f.PortText.Text) Then ChangeHTTPconf(MyParams.WEB_CapPort2, CInt(f.PortText.Text), "2")
                MyParams.WEB_CapPort2 = CInt(f.PortText.Text)
            End If
        End If
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        On Error Resume Next
        Dim f As New Kassirs
        f.ShowDialog()
        ' The web config is rewritten after the dialog closes, whatever result the dialog
        ' returned.
        WriteWEBConfig()
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        On Error Resume Next
        Dim f As New MikroBILL_UsersConfig
        f.ShowDialog()
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub ReadDHCP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub SaveSpeeds_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveSpeeds.CheckedChanged

    End Sub

    Private Sub Config_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' The database connection values are copied into the underscore fields before any
            ' control is filled. The connection-tested flag is also reset each time the form is
            ' shown.
            MySQLSrv_ = MyParams.MySQLSrv
            MySQL_DB_Name_ = MyParams.MySQL_DB_Name
            MySQL_Port_ = MyParams.MySQL_Port
            MySQL_Login_ = MyParams.MySQL_Login
            MySQL_Pass_ = MyParams.MySQL_Pass

            SQL_CONNECT_TESTED = False
            FillTiks(Me)

            AboutPrint()
            ActivationTimer.Interval = 500
            ActivationTimer.Enabled = True
            ' RefreshTime is held in milliseconds. Integer division gives whole seconds, so 15500
            ' shows as 15.
            RefreshText.Text = MyParams.RefreshTime \ 1000
            CheckBox3.Checked = MyParams.BillParams.ShareTraffic
            EnableWEB.Checked = MyParams.BillParams.UseWEB
            ArchiveWEBLogin.Checked = MyParams.ArchiveWEBLogin
            DSNt.Text = MyParams.DBsyncTime
            MikroREMOTE_Port.Text = MyParams.MikroREMOTE_Port
            TimeCheck.Checked = MyParams.BillParams.UseTimeBilling
            ShowContractOnFirstLogon.Checked = MyParams.ShowContractOnFirstLogon
            CanSendMoney.Checked = MyParams.CanSendMoney
            TicketToEmail.Checked = MyParams.TicketsToEmail
            FirstLogonPage.Text = MyParams.FirstLogonPage
            UserCanChangePassword.Checked = MyParams.UserCanChangePassword
            LKStartWithNews.Checked = MyParams.LKStartWithNews
            WhenLogonGotoHotspot.Checked = MyParams.WhenLogonGotoHotspot
            InfiniteAPIConnection.Checked = MyParams.InfiniteAPIConnection
            Try
                Dim service As ServiceController() = ServiceController.GetServices()
                ' The box is ticked on the first service whose upper-cased display name contains
                ' the marker. The GoTo skips the reset to False. If listing the services throws,
                ' the box keeps its previous state.
                For Each service1 In service
                    If service1.DisplayName.ToUpper.Contains("ELDATOR") Then
                        SVC.Checked = True
                        GoTo FoundSVC
                    End If
                Next
                SVC.Checked = False
FoundSVC:
            Catch ex As Exception

            End Try

            PaySite.Text = MyParams.PaySite
            UseEmailPayment.Checked = MyParams.UseEmailPayment
            UseSmsPayment.Checked = MyParams.UseSMSPayment
            ' The admin alarm has no MyParams value; it reflects whether the AdminAlert file
            ' exists in the application folder.
            AdminAlarm.Checked = File.Exists(My.Application.Info.DirectoryPath & "\AdminAlert")
            AutoPrintReceipt.Checked = MyParams.AutoPrintReceipt
            DoubleReceipt.Checked = MyParams.DoubleReceipt
            UsePayBonus.Checked = MyParams.UsePayBonus
            CMDsPerTick.Text = MyParams.CMDsPerTick
            NoMoneyToWeb.Checked = MyParams.NoMoneyToWEB
            NoMoneyToWeb2.Checked = MyParams.NoMoneyToWEB2
            SaveSpeeds.Checked = MyParams.SaveSpeeds
            UseComepay.Checked = MyParams.UseComepay
            UseYaMoney.Checked = MyParams.UseYa
            UserCanStartAt1st.Checked = MyParams.UserCanStartAt1st
            UseQiwi.Checked = MyParams.UseQiwi
            AutoLogin.Checked = MyParams.AutoLogonIfIPMatch
            IpCheck.Checked = MyParams.SingleIPLogon
            UseCitypaySU.Checked = MyParams.UseCitypaySU
            UseTinkoff.Checked = MyParams.UseTinkoff
            EnablePayROBOKASSA.Checked = MyParams.Use_ROBOKASSA
            WEBDebug.Checked = MyParams.WEBDebug
            UseCardEnter.Checked = MyParams.UseCardEnter
            UseWEBAuth.Checked = MyParams.UseWEBAuth
            SaveChangeOnOfflineStatus.Checked = MyParams.SaveChangeOnOfflineStatus
            UsePhpTime.Checked = MyParams.UsePhpTime
            UseEasypaySU.Checked = MyParams.UseEasypaySU
            EmailsToTickets.Text = MyParams.EmailsToTickets
            UseSber.Checked = MyParams.UseSber
            JavaIP.Checked = MyParams.JavaIP
            EnablePayCards.Checked = MyParams.EnablePayCards
            EnablePayCreditCards.Checked = MyParams.EnablePayCreditCards
            AllowAutoCredit.Checked = MyParams.AllowAutoCredit
            WEB_Pass_Restore.Checked = MyParams.WEB_Pass_Restore
            WEB_Pass_Restore_Email.Checked = MyParams.WEB_Pass_Restore_Email
            SMS_Registr.Checked = MyParams.SMS_Registr
            Email_Registr.Checked = MyParams.Email_Registr
            UseQiwiBox.Checked = MyParams.UseQiwiBox
            HTTP_Back.Text = MyParams.HTTP_Back
            ShowNews.Checked = MyParams.ShowNews

            UseKrasplat.Checked = MyParams.UseKrasplat
            SyncMoneyInDBAndInConfig.Checked = MyParams.SyncMoneyInDBAndInConfig
            UseCitypay.Checked = MyParams.UseCitypay
            UseSmotreshka.Checked = MyParams.UseSmotreshka
            ' The box is ticked when the named value exists under the current user's Run key,
            ' which means a start-at-logon entry is present.
            UpdBox.Checked = Not IsNothing(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", "EldaTor", Nothing))
            Dim ls As Boolean = False
            Try
                Dim lc As Boolean = CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "LocalConfig", False))
                If IsNothing(lc) Then lc = False
                ' When the service is installed, a set LocalConfig registry flag is cleared in the
                ' registry as well as locally.
                If SVC.Checked And lc Then
                    lc = False
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "LocalConfig", False)
                End If
                ls = lc
            Catch ex As Exception
            End Try
            Try
                ' ls is replaced by whether the LocalConfig file exists. Only if that check throws
                ' does the registry value remain in ls.
                ls = File.Exists(My.Application.Info.DirectoryPath & "\LocalConfig")
            Catch ex As Exception
            End Try
            ' The third entry is added only when exactly two items are present, so showing the
            ' form again does not duplicate it.
            If ConfigPath.Items.Count = 2 Then
                ConfigPath.Items.Add(Environ("allusersprofile") & "\EldaTor\")
            End If
            Try
                ' Index 1 means local config. Otherwise index 0 is chosen when XML_TO_DB is set,
                ' and index 2 (the all-users folder) when it is not.
                If ls Then
                    ConfigPath.SelectedIndex = 1
                Else
                    If XML_TO_DB Then
                        ConfigPath.SelectedIndex = 0
                    Else
                        ConfigPath.SelectedIndex = 2
                    End If
                End If
            Catch ex As Exception
            End Try

            UseFTPConfig.Checked = MyParams.UseFTPconfig

            SleepGane.Text = MyParams.SleepGane
            GaneCheck.Checked = MyParams.UseChannelOfSlippedUsers
            PreventSleep.Checked = MyParams.PreventSleep

            MySQLserver.Text = MyParams.MySQLSrv
            MySQL_DB_Name.Text = MyParams.MySQL_DB_Name
            MySQL_Login.Text = MyParams.MySQL_Login
            MySQL_Pass.Text = MyParams.MySQL_Pass
            MySQL_Port.Text = MyParams.MySQL_Port
            UserCanChangeTarif.Checked = MyParams.UserCanChangeTarif

            EnablePayWithPayeer.Checked = MyParams.EnablePayWithPayeer
            UseOnpay.Checked = MyParams.UseOnpay
            UseNonStop.Checked = MyParams.UseNonStop
            UseCity24.Checked = MyParams.UseCity24
            UsePrivat24.Checked = MyParams.UsePrivat24
            UseTelCell.Checked = MyParams.UseTelCell
            UserCanChangeWEBlanguage.Checked = MyParams.UserCanChangeWEBlanguage

            NeedDoubleBuffer = True
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        Try
            ' Double buffering has its own Try, so a failure here cannot skip the settings below.
            ' The settings below run outside any Try, so an exception there leaves the Shown
            ' handler.
            EnableDoubleBuffer(TiksList)
        Catch ex As Exception

        End Try
        EnableKass.Checked = MyParams.BillParams.EnableKassa
        WEBPath.Text = MyParams.WEBFolder
        FTP.Checked = MyParams.WEB_FTP
        SavePPP_IPs.Checked = MyParams.SavePPP_IPs
        EnableUseServices.Checked = MyParams.EnableUseServices
        SaveTrafOfDay.Checked = MyParams.SaveTrafOfDay
        ' This box and ActivateInAllTiks show the negation of the stored flag. Any code that saves
        ' them must invert them back.
        SMS_RestoreWithoutLogin.Checked = Not MyParams.SMS_RestoreWithoutLogin

        UsePayplug.Checked = MyParams.UsePayplug

        ActivateInAllTiks.Checked = Not MyParams.ActivateInAllTiks
        ClientCanReadTickets.Checked = MyParams.ClientCanReadTickets

        ' FullShown is set only after all settings have been loaded into the controls.
        FullShown = True

        ' The loop counts down from the end so that each RemoveAt leaves the lower indexes valid.
        ' It keeps the first four fixed entries and drops entries added on an earlier showing.
        For i = WEB_Language.Items.Count - 1 To 4 Step -1
            WEB_Language.Items.RemoveAt(i)
        Next


        For i = 0 To WEBLanguages.Count - 1
            ' Empty names from WEBLanguages are skipped, so they never become selectable entries.
            If WEBLanguages.Item(i).Length > 0 Then WEB_Language.Items.Add(WEBLanguages(i))
        Next
        ' The four built-in codes map to the first four fixed entries. Any other code is shown as
        ' free text, for example a code from the appended list.
        Select Case MyParams.WEB_Language
            Case "rus"
                WEB_Language.SelectedIndex = 0
            Case "eng"
                WEB_Language.SelectedIndex = 1
            Case "ukr"
                WEB_Language.SelectedIndex = 2
            Case "hay"
                WEB_Language.SelectedIndex = 3
            Case Else
                WEB_Language.Text = MyParams.WEB_Language
        End Select
        ' Without a connected device, the device list and its toolbar stay disabled.
        If NoTik Then
            TiksList.Enabled = False
            ToolStrip2.Enabled = False
        End If
        Button1.Enabled = True
    End Sub

    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click

    End Sub

    Private Sub BalanceContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles BalanceContext.Opening

    End Sub
    Private Sub BallanceList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub BallanceList_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs)
        ' This fires only when a placeholder "-" is checked. The placeholder is replaced with 1
        ' (stored as the text "1"), so the same item will not trigger this branch again.
        If e.Item.SubItems(1).Text = "-" AndAlso e.Item.Checked Then
            e.Item.Selected = True
            e.Item.SubItems(1).Text = 1
            ToolStripMenuItem4_Click(Me, Nothing)
        End If
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        AutoBackup.ShowDialog(Me)
    End Sub


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        On Error Resume Next
        ' The link's own text is passed to the shell as the target. Errors are suppressed.
        Process.Start(CStr(sender.text))
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        On Error Resume Next
        Process.Start(CStr(sender.text))
    End Sub

    Private Sub NoMoneyToWeb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoMoneyToWeb.CheckedChanged

    End Sub

    Private Sub NoMoneyToWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoMoneyToWeb.Click
        ' Turning this on while PPP processing is active asks for confirmation. Only OK disables
        ' PPP processing, and cancelling leaves the box checked anyway.
        If NoMoneyToWeb.Checked And MyParams.ProcessPPP Then
            If MsgBox(Strings(620), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                MyParams.ProcessPPP = False
            End If
        End If
    End Sub

    Private Sub ConfigDef_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CanSendMoney_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanSendMoney.Click
        ' Only checking the box opens the follow-up handler; clearing it does nothing extra.
        If CanSendMoney.Checked Then Button8_Click_1(Me, Nothing)
    End Sub

    Private Sub CheckBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.Click
        If CheckBox3.Checked Then MsgBox(Strings(629), MsgBoxStyle.Information)

    End Sub

    Private Sub AgentParams_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AgentParams.Click
        Dim f As New MikroBILL_AgentParams
        f.ShowDialog()
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub Button21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button21.Click
        Dim f As New MikroBILL_OtherParams
        f.ShowDialog()
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub UseWEBAuth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseWEBAuth.Click
        If UseWEBAuth.Checked Then Button22_Click(Me, Nothing)
    End Sub

    Private Sub AutoPrintReceipt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoPrintReceipt.CheckedChanged
        ' The double-receipt option can be changed only while automatic receipt printing is on.
        DoubleReceipt.Enabled = AutoPrintReceipt.Checked
    End Sub

    Private Sub EnablePayCreditCards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnablePayCreditCards.Click
        If EnablePayCreditCards.Checked Then LipPayPreference_Click(Nothing, Nothing)
    End Sub


    Private Sub SBM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SBM.CheckedChanged
        ' Toggling this box re-runs the path colouring without the path text changing.
        WEBPath_TextChanged(Me, Nothing)
    End Sub

    Private Sub FTP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTP.CheckedChanged
        ' In FTP mode the local folder browser is hidden and Button31 is shown instead. The colour
        ' is reset because the local file test no longer applies.
        SelectWEBFolder.Visible = Not FTP.Checked
        WEBPath.ForeColor = Color.Black
        Button31.Visible = FTP.Checked
    End Sub

    ''' <summary>
    ''' The FTP box: the web folder is reached over FTP (WEB_FTP and the web writer's path type; a
    ''' folder set to SFTP from a remote console stays SFTP), or directly when it is clear.
    ''' </summary>
    Private Sub TakeWebFTP()
        MyParams.WEB_FTP = FTP.Checked
        ' Clearing the box always forces Direct. Checking it promotes only Direct to FTP, so any
        ' other non-Direct type already set is kept.
        If Not FTP.Checked Then
            MyParams.ConfigPathType = ConfigPathTypeInfo.Direct
        ElseIf MyParams.ConfigPathType = ConfigPathTypeInfo.Direct Then
            MyParams.ConfigPathType = ConfigPathTypeInfo.FTP
        End If
    End Sub

    Private Sub FTP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTP.Click
        ' The credential dialog opens on every click, whether the box was just checked or cleared.
        ' Cancel keeps the stored login and password and does not undo the checkbox change.
        On Error Resume Next
        Dim ftpCrendetial As New FTP_Crendetial()
        ftpCrendetial.LoginText.Text = MyParams.WEB_FTP_Login
        ftpCrendetial.PassText.Text = MyParams.WEB_FTP_Pass
        If ftpCrendetial.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MyParams.WEB_FTP_Login = ftpCrendetial.LoginText.Text
            MyParams.WEB_FTP_Pass = ftpCrendetial.PassText.Text
        End If
        ftpCrendetial.Dispose()
        ftpCrendetial = Nothing
    End Sub
End Class
End Namespace
