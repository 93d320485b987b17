' Event handlers for the settings window open modal dialogs for payment providers, network flow
' statistics, email templates and email registration. Most follow one pattern: copy current values
' from MyParams into the dialog's controls, show it, and copy the edited values back only when it
' returns OK. A Click handler on each provider's check box opens that provider's dialog when the
' click leaves the box checked. Other handlers keep the pay alert panel placed and visible, flag a
' reserved database name, and guard the config path choice. The web config write runs on a worker
' thread while the window keeps pumping messages until it ends.
Option Explicit On
Imports System.Threading
Imports ZentaLia.Settings

Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the flow statistics and MySQL connection settings into NetFlowConfig and saves them on
    ''' OK. Under On Error Resume Next a failing assignment is skipped and the next line still runs,
    ''' so one bad value does not stop the others from loading or saving.
    ''' </summary>
    Private Sub FlowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlowButton.Click
        On Error Resume Next
        Dim dlg As New NetFlowConfig
        dlg.CleanStatTime.Text = MyParams.CleanStatTime
        dlg.FlowCollectorTime.Text = MyParams.FlowCollectorTime

        ' Gives the mode list a visible selection when it opens with none. The mode is only set
        ' here; it is never copied back into MyParams.
        If dlg.NetStatMode.SelectedIndex = -1 Then dlg.NetStatMode.SelectedIndex = 0

        dlg.UseOhterMySQL_NetFlow.Checked = MyParams.UseOhterMySQL_NetFlow
        dlg.MySQLSrv_NetFlow.Text = MyParams.MySQLSrv_NetFlow
        dlg.MySQL_Port_NetFlow.Text = MyParams.MySQL_Port_NetFlow
        dlg.MySQL_DB_Name_NetFlow.Text = MyParams.MySQL_DB_Name_NetFlow
        dlg.MySQL_Login_NetFlow.Text = MyParams.MySQL_Login_NetFlow
        dlg.MySQL_Pass_NetFlow.Text = MyParams.MySQL_Pass_NetFlow

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' This comparison has to come before the assignment below, because once CleanStatTime
            ' is overwritten the old and new values would always match and LastFlowClean would
            ' never be cleared.
            If MyParams.CleanStatTime <> dlg.CleanStatTime.Text Then 'При изменении количества дней сбрасываем время последней очистки 
                MyParams.LastFlowClean = Nothing
            End If
            MyParams.CleanStatTime = dlg.CleanStatTime.Text

            MyParams.UseOhterMySQL_NetFlow = dlg.UseOhterMySQL_NetFlow.Checked
            MyParams.MySQLSrv_NetFlow = dlg.MySQLSrv_NetFlow.Text
            MyParams.MySQL_Port_NetFlow = dlg.MySQL_Port_NetFlow.Text
            MyParams.MySQL_DB_Name_NetFlow = dlg.MySQL_DB_Name_NetFlow.Text
            MyParams.MySQL_Login_NetFlow = dlg.MySQL_Login_NetFlow.Text
            MyParams.MySQL_Pass_NetFlow = dlg.MySQL_Pass_NetFlow.Text
            MyParams.FlowCollectorTime = dlg.FlowCollectorTime.Text
        End If

        ' Disposal comes after the write-back, so nothing is read from the dialog once it is
        ' released.
        dlg.Dispose()
        dlg = Nothing
    End Sub

    ''' <summary>
    ''' Opens MoneyConfig without preloading any values and without reading any back once it closes.
    ''' </summary>
    Private Sub Button25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button25.Click
        On Error Resume Next
        Dim dlg As New MoneyConfig
        dlg.ShowDialog()

        dlg.Dispose()
        dlg = Nothing
    End Sub

    ''' <summary>
    ''' Declared Friend, so other code in the assembly can open this dialog too. Try/Catch replaces
    ''' On Error here: the first exception skips every remaining statement and goes to ErrorToLog,
    ''' so an exception partway through the write-back leaves only the earlier fields saved.
    ''' </summary>
    Friend Sub Button26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button26.Click
        Try
            Dim dlg As New YaMoney_Prefences
            dlg.Ya_ProviderComission.Checked = MyParams.Ya_ProviderComission
            dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Ya
            dlg.OnlinePayComm2.Text = MyParams.OnlinePayComm_Ya2
            dlg.Ya_MinPlat.Text = MyParams.Ya_MinPlat
            dlg.UseIPFilter.Checked = MyParams.UseYandexIPFilter
            dlg.Ya_PhonePay.Checked = MyParams.Ya_PhonePay

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.Ya_ProviderComission = dlg.Ya_ProviderComission.Checked
                MyParams.OnlinePayComm_Ya = dlg.OnlinePayComm.Text
                MyParams.OnlinePayComm_Ya2 = dlg.OnlinePayComm2.Text
                MyParams.Ya_MinPlat = dlg.Ya_MinPlat.Text
                MyParams.UseYandexIPFilter = dlg.UseIPFilter.Checked
                MyParams.Ya_PhonePay = dlg.Ya_PhonePay.Checked
            End If

            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses Click rather than CheckedChanged, so it runs only on a user click and not when code
    ''' sets Checked. By the time Click fires the box has already toggled, so only a click that
    ''' checks it opens the dialog and unchecking opens nothing. Nothing is passed as the event
    ''' arguments because the called handler never reads them.
    ''' </summary>
    Private Sub UseYaMoney_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseYaMoney.Click
        If UseYaMoney.Checked Then Button26_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Same load, show and save-on-OK pattern for the two Krasplat secret words, the commission and
    ''' the IP filter flag.
    ''' </summary>
    Private Sub Button27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button27.Click
        On Error Resume Next
        Dim dlg As New Krasplat_Prefences
        dlg.Krasplat_SecretWord.Text = MyParams.KrasplatSecretWord
        dlg.Krasplat_SecretWord2.Text = MyParams.KrasplatSecretWord2
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Krasplat
        dlg.UseIPFilter.Checked = MyParams.UseKrasplatIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.KrasplatSecretWord = dlg.Krasplat_SecretWord.Text
            MyParams.KrasplatSecretWord2 = dlg.Krasplat_SecretWord2.Text
            MyParams.OnlinePayComm_Krasplat = dlg.OnlinePayComm.Text
            MyParams.UseKrasplatIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseKrasplat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseKrasplat.CheckedChanged
    End Sub

    Private Sub UseKrasplat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseKrasplat.Click
        ' Opens the Krasplat dialog only when this click leaves the box checked.
        If UseKrasplat.Checked Then Button27_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Saves the path typed in WEBPath into MyParams.WEBFolder and calls TakeWebFTP before the form
    ''' opens, so MyParams holds what is in the text box at that moment even if this window is never
    ''' saved.
    ''' </summary>
    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click
        On Error Resume Next
        Dim dlg As New WebPersonalizeForm
        MyParams.WEBFolder = WEBPath.Text
        TakeWebFTP()

        dlg.ShowDialog()
    End Sub

    Private Sub Button19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button19.Click
        On Error Resume Next
        ' Shows one informational message from the localized Strings table.
        MsgBox(Strings(559), MsgBoxStyle.Information)
    End Sub

    Private Sub Button28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button28.Click
        On Error Resume Next
        ' The template is stored as a string array. ArrToStr turns it into text for editing, and
        ' on OK the text is split on the three-character separator /|\. For example,
        ' "Hello/|\World" is saved as two items, "Hello" and "World".
        Dim dlg As New AddSMSTemplate
        dlg.Text = Strings(1101)
        dlg.TemplateText.Text = ArrToStr(MyParams.SMSInformer.RestorePassEmailText)
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.SMSInformer.RestorePassEmailText = Split(dlg.TemplateText.Text, "/|\")
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub WEB_Pass_Restore_Email_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEB_Pass_Restore_Email.CheckedChanged
    End Sub

    Private Sub WEB_Pass_Restore_Email_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WEB_Pass_Restore_Email.Click
        ' Opens the template editor only when this click leaves the box checked.
        If WEB_Pass_Restore_Email.Checked Then Button28_Click(Me, Nothing)
    End Sub

    Private Sub Label14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label14.Click
    End Sub

    ''' <summary>
    ''' Same pattern for the NonStop secret code, commission, service and IP filter flag.
    ''' </summary>
    Private Sub Button29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button29.Click
        On Error Resume Next
        Dim dlg As New NonStop_Prefences
        dlg.NonStop_SecretWord.Text = MyParams.NonStop_SecretCode
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_NonStop
        dlg.NonStop_Service.Text = MyParams.NonStop_Service
        dlg.UseIPFilter.Checked = MyParams.UseNonStopIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.NonStop_SecretCode = dlg.NonStop_SecretWord.Text
            MyParams.OnlinePayComm_NonStop = dlg.OnlinePayComm.Text
            MyParams.NonStop_Service = dlg.NonStop_Service.Text
            MyParams.UseNonStopIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseNonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseNonStop.Click
        If UseNonStop.Checked Then Button29_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Only a visual warning: a database name equal to "mysql" in any letter case is shown in
    ''' Bad_Data_Color. For example, "MySql" becomes "MYSQL" and is flagged, while "mysql_db" keeps
    ''' Good_Data_Color. The text itself is not changed or rejected.
    ''' </summary>
    Private Sub MySQL_DB_Name_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MySQL_DB_Name.TextChanged
        If MySQL_DB_Name.Text.ToUpper = "MYSQL" Then MySQL_DB_Name.ForeColor = Bad_Data_Color Else MySQL_DB_Name.ForeColor = Good_Data_Color
    End Sub

    Private Sub ShowNews_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowNews.CheckedChanged
        ' Only the Enabled state of LKStartWithNews follows ShowNews; its own Checked value is
        ' left as it is.
        LKStartWithNews.Enabled = ShowNews.Checked
    End Sub

    ''' <summary>
    ''' Keeps PayAlertPanel 18 pixels above Button1 after every resize. For example, with
    ''' Button1.Top at 500 and a panel height of 60, the panel's Top becomes 500 - 60 - 18 = 422.
    ''' </summary>
    Private Sub MyConfig_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        PayAlertPanel.BackColor = Color.White
        PayAlertPanel.Top = Button1.Top - PayAlertPanel.Height - 18
    End Sub

    Private Sub TabControl3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl3.SelectedIndexChanged
        ' The panel shows only with TabControl3 on index 3 and TabControl1 on index 1, and then
        ' only when the activation data does not report NoProblemPayEngine. Any other tab
        ' combination hides it. VB's And evaluates both sides, which does no harm with these plain
        ' comparisons.
        If TabControl3.SelectedIndex = 3 And TabControl1.SelectedIndex = 1 Then
            PayAlertPanel.Visible = Not MyParams.Activation.NoProblemPayEngine
        Else
            PayAlertPanel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for the Citypay secret code, commission, service and IP filter flag.
    ''' </summary>
    Private Sub Button30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button30.Click
        On Error Resume Next
        Dim dlg As New Citypay_Prefences
        dlg.Citypay_SecretWord.Text = MyParams.Citypay_SecretCode
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Citypay
        dlg.Citypay_Service.Text = MyParams.Citypay_Service
        dlg.UseIPFilter.Checked = MyParams.UseCityPayIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.Citypay_SecretCode = dlg.Citypay_SecretWord.Text
            MyParams.OnlinePayComm_Citypay = dlg.OnlinePayComm.Text
            MyParams.Citypay_Service = dlg.Citypay_Service.Text
            MyParams.UseCityPayIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseCitypay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCitypay.CheckedChanged
    End Sub

    Private Sub UseCitypay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCitypay.Click
        ' Opens the Citypay dialog only when this click leaves the box checked.
        If UseCitypay.Checked Then Button30_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Saves the current web path, then runs writer.Go on a separate thread. This thread waits with
    ''' a wait cursor until the worker ends, then reports the result from writer.MyError.
    ''' </summary>
    Private Sub Button31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button31.Click
        On Error Resume Next
        MyParams.WEBFolder = WEBPath.Text
        TakeWebFTP()

        Dim writer As New WebConfig_Writer
        Dim thread1 As New Thread(AddressOf writer.Go)
        thread1.Start()
        Me.Cursor = Cursors.WaitCursor
        ' Loops while the worker is Running or in WaitSleepJoin and exits on any other state.
        ' Sleep(1) yields the CPU between checks, and DoEvents keeps the window painting and
        ' handling input during the wait.
        Do Until thread1.ThreadState <> ThreadState.Running And thread1.ThreadState <> ThreadState.WaitSleepJoin
            Thread.Sleep(1)
            Application.DoEvents()
        Loop
        Me.Cursor = Cursors.Default
        ' MyError is read only after the loop ends. An empty MyError shows the success message;
        ' otherwise the error text is added below the failure message.
        If writer.MyError.Length = 0 Then
            MsgBox(Strings(18), MsgBoxStyle.Information)
        Else
            MsgBox(Strings(611) & vbNewLine & vbNewLine & writer.MyError, MsgBoxStyle.Information)
        End If

        writer = Nothing
        thread1 = Nothing
    End Sub

    Private Sub MyConfig_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
    End Sub

    ''' <summary>
    ''' Loads the CitypaySU minimum payment and commission. On OK it saves those two values and the
    ''' dialog's IP filter flag.
    ''' </summary>
    Private Sub Button32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button32.Click
        On Error Resume Next
        Dim dlg As New CitypaySU_Prefences
        dlg.MinPlat.Text = MyParams.CitypaySU_MinPlat
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_CitypaySU

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.CitypaySU_MinPlat = dlg.MinPlat.Text
            MyParams.OnlinePayComm_CitypaySU = dlg.OnlinePayComm.Text
            MyParams.UseCityPaySUIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub UseCitypaySU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCitypaySU.CheckedChanged
    End Sub

    Private Sub UseCitypaySU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCitypaySU.Click
        ' Opens the CitypaySU dialog only when this click leaves the box checked.
        If UseCitypaySU.Checked Then Button32_Click(Me, Nothing)
    End Sub

    Private Sub WEB_PageSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyInt(sender, e)
    End Sub

    Private Sub WEB_PageSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckInt(sender, False, -32000, 100)
    End Sub

    ''' <summary>
    ''' Same pattern for the EasyPay commission and IP filter flag.
    ''' </summary>
    Private Sub Button33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button33.Click
        On Error Resume Next
        Dim dlg As New EasyPay_Prefences
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_EasypaySU
        dlg.UseIPFilter.Checked = MyParams.UseEasyPayIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.OnlinePayComm_EasypaySU = dlg.OnlinePayComm.Text
            MyParams.UseEasyPayIPFilter = dlg.UseIPFilter.Checked
        End If
    End Sub

    Private Sub UseEasypaySU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseEasypaySU.CheckedChanged
    End Sub

    Private Sub UseEasypaySU_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseEasypaySU.Click
        ' Opens the EasyPay dialog only when this click leaves the box checked.
        If UseEasypaySU.Checked Then Button33_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Uses the CitypayUA dialog for the City24 commission and IP filter flag. Any exception goes
    ''' to ErrorToLog.
    ''' </summary>
    Private Sub Button34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button34.Click
        Try
            Dim dlg As New CitypayUA
            dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_City24
            dlg.UseIPFilter.Checked = MyParams.UseCity24IPFilter

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.OnlinePayComm_City24 = dlg.OnlinePayComm.Text
                MyParams.UseCity24IPFilter = dlg.UseIPFilter.Checked
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub UseCity24_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCity24.CheckedChanged
    End Sub

    Private Sub UseCity24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseCity24.Click
        If UseCity24.Checked Then Button34_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Privat24 identification has two choices. A stored 0 checks RadioButton1 and a stored 1
    ''' checks RadioButton2; any other stored value selects neither button here.
    ''' </summary>
    Private Sub Button35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button35.Click
        Try
            Dim dlg As New Privat24_Prefences
            dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_Privat24
            dlg.UseIPFilter.Checked = MyParams.UsePrivat24IPFilter
            Select Case MyParams.PrivatIdentOptions
                Case 0
                    dlg.RadioButton1.Checked = True
                Case 1
                    dlg.RadioButton2.Checked = True
            End Select

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.OnlinePayComm_Privat24 = dlg.OnlinePayComm.Text
                MyParams.UsePrivat24IPFilter = dlg.UseIPFilter.Checked
                ' Any state other than RadioButton1 being checked is saved as 1. For example, a
                ' stored value of 5 with neither button touched comes back as 1 after OK.
                If dlg.RadioButton1.Checked Then
                    MyParams.PrivatIdentOptions = 0
                Else
                    MyParams.PrivatIdentOptions = 1
                End If

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub UsePrivat24_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePrivat24.CheckedChanged
    End Sub

    Private Sub UsePrivat24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsePrivat24.Click
        If UsePrivat24.Checked Then Button35_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Same pattern for the TelCell commission and IP filter flag, with exceptions sent to
    ''' ErrorToLog.
    ''' </summary>
    Private Sub Button36_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button36.Click
        Try
            Dim dlg As New TelCell_Prefences
            dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_TelCell
            dlg.UseIPFilter.Checked = MyParams.UseTelCellIPFilter

            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                MyParams.OnlinePayComm_TelCell = dlg.OnlinePayComm.Text
                MyParams.UseTelCellIPFilter = dlg.UseIPFilter.Checked
            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub UserTelCell_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseTelCell.CheckedChanged
    End Sub

    Private Sub UserTelCell_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseTelCell.Click
        ' Opens the TelCell dialog only when this click leaves the box checked.
        If UseTelCell.Checked Then Button36_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Edits the email payment settings: POP3 connection, read interval, trusted senders, key word,
    ''' delete-after-read, payment limit, commission and the list of parsed parameters.
    ''' </summary>
    Private Sub Button37_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button37.Click
        Try

            Dim dlg As New MailPay_Prefences
            With MyParams
                dlg.OnlinePayComm.Text = .OnlinePayComm_Email
                dlg.EmailPaymentPOP3_Login.Text = .EmailPaymentPOP3_Login
                dlg.EmailPaymentPOP3_Pass.Text = .EmailPaymentPOP3_Pass
                dlg.EmailPaymentPOP3_Port.Text = .EmailPaymentPOP3_Port
                dlg.EmailPaymentPOP3_Srv.Text = .EmailPaymentPOP3_Srv
                dlg.EmailPaymentPOP3_SSL.Checked = .EmailPaymentPOP3_SSL
                dlg.EmailPaymentReadInterval.Text = .EmailPaymentReadInterval
                ' Trusted senders are shown as one line joined with ", ". On save the line is
                ' split back into a list.
                dlg.EmailPaymentTrustedSenders.Text = Join(.EmailPaymentTrustedSenders.ToArray, ", ")
                dlg.EmailPaymentKeyWord.Text = .EmailPaymentKeyWord
                dlg.EmailPaymentDeleteMailAfterRead.Checked = .EmailPaymentDeleteMailAfterRead
                dlg.EmailPaymentLimit.Text = .EmailPaymentLimit
            End With

            ' On OK every field is written back. After that, if BG_Mailing exists, its
            ' LastEmailRead is cleared.
            If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim Temp As String
                With MyParams
                    .EmailPaymentPOP3_Login = dlg.EmailPaymentPOP3_Login.Text
                    .EmailPaymentDeleteMailAfterRead = dlg.EmailPaymentDeleteMailAfterRead.Checked
                    .EmailPaymentPOP3_Pass = dlg.EmailPaymentPOP3_Pass.Text
                    ' A non-numeric port is ignored and the previous port stays. The limit and the
                    ' read interval below follow the same rule.
                    If IsNumeric(dlg.EmailPaymentPOP3_Port.Text) Then .EmailPaymentPOP3_Port = dlg.EmailPaymentPOP3_Port.Text
                    .EmailPaymentPOP3_Srv = dlg.EmailPaymentPOP3_Srv.Text
                    If IsNumeric(dlg.EmailPaymentLimit.Text) Then .EmailPaymentLimit = dlg.EmailPaymentLimit.Text
                    .EmailPaymentPOP3_SSL = dlg.EmailPaymentPOP3_SSL.Checked

                    If IsNumeric(dlg.EmailPaymentReadInterval.Text) Then .EmailPaymentReadInterval = dlg.EmailPaymentReadInterval.Text
                    .EmailPaymentKeyWord = dlg.EmailPaymentKeyWord.Text

                    ' The list is cleared before it is rebuilt, so senders removed in the dialog
                    ' do not stay. Each comma-separated piece is trimmed and lowercased: "Foo ,
                    ' BAR" becomes "foo" and "bar". A trailing comma or an empty field adds an
                    ' empty entry.
                    .EmailPaymentTrustedSenders.Clear()
                    For Each Temp In Split(dlg.EmailPaymentTrustedSenders.Text, ",")
                        Temp = Trim(Temp).ToLower
                        .EmailPaymentTrustedSenders.Add(Temp)
                    Next

                    ' Every BadDecimalSeparator in the commission is replaced with
                    ' GoodDecimalSeparator, so the stored value uses one separator whichever one
                    ' was typed.
                    .OnlinePayComm_Email = dlg.OnlinePayComm.Text.Replace(BadDecimalSeparator, GoodDecimalSeparator)

                    ' These three lists run in parallel and are refilled in one loop, so position
                    ' i in each belongs to the same dialog row: column 0 fills the parameters,
                    ' column 1 the replaced characters and column 2 the removed characters. Every
                    ' row therefore needs at least three subitems; otherwise the exception is
                    ' logged and the lists stay partly filled.
                    .EmailPaymentParams.Clear()
                    .EmailPaymentReplacedChars.Clear()
                    .EmailPaymentRemovedChars.Clear()

                    Dim Item As ListViewItem
                    For Each Item In dlg.ParamsList
                        .EmailPaymentParams.Add(Item.SubItems(0).Text)
                        .EmailPaymentReplacedChars.Add(Item.SubItems(1).Text)
                        .EmailPaymentRemovedChars.Add(Item.SubItems(2).Text)
                    Next
                End With

                'Обновляем настройки чтения
                If Not IsNothing(BG_Mailing) Then BG_Mailing.LastEmailRead = Nothing

            End If
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub UseEmailPayment_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseEmailPayment.CheckedChanged
    End Sub

    Private Sub UseEmailPayment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseEmailPayment.Click
        If UseEmailPayment.Checked Then Button37_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Reuses the SelectTarif dialog for email registration: its label text swaps SMS for Email,
    ''' the login check box gets a caption from Strings, and Stage is set to 1 before showing it.
    ''' </summary>
    Private Sub Button38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button38.Click
        On Error Resume Next
        Dim dlg As New SelectTarif()
        dlg.Label2.Text = dlg.Label2.Text.Replace("SMS", "Email")
        dlg.SMS_Registr_LoginEqTel.Text = Strings(1171)
        dlg.Stage = 1
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The tariff and the group are looked up by the names shown in their boxes. A GUID is
            ' stored only when the lookup finds a match; otherwise the previous setting stays.
            Dim Info As TarifInfo = FindTarifIndex(dlg.TarifsBOX.Text, False, Nothing)
            If Not IsNothing(Info) Then MyParams.Email_Registr_Tarif = Info.GUID
            Dim gInfo As GroupInfo = FindGroupIndex(dlg.GroupsBOX.Text)
            If Not IsNothing(gInfo) Then MyParams.Email_Registr_Group = gInfo.GUID
            MyParams.Email_Registr_PPP = dlg.DialIn_.Text
            MyParams.Email_Registr_LoginEqMail = dlg.SMS_Registr_LoginEqTel.Checked
            ' The email template is split on /|\ into array items, the same way as the password
            ' restore template.
            MyParams.SMSInformer.CreateClientEmailText = Split(dlg.TemplateText.Text, "/|\")

        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub Email_Registr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Email_Registr.CheckedChanged
    End Sub

    Private Sub Email_Registr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Email_Registr.Click
        ' Opens the email registration dialog only when this click leaves the box checked.
        If Email_Registr.Checked Then Button38_Click(Me, Nothing)
    End Sub

    Private Sub ConfigPath_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigPath.SelectedIndexChanged
        ' Skips all checks while the window is hidden, so values set before it is shown raise no
        ' alert.
        If Not Me.Visible Then Exit Sub

        ' Trace: with SVC checked, picking index 1 shows the warning, sets NoPathAlert and moves
        ' the selection to 2. That change re-enters this handler, where NoPathAlert skips the
        ' check and is reset to False; control then returns here and exits. The flag keeps the
        ' nested change from raising a second alert.
        If SVC.Checked And Not NoPathAlert Then
            If ConfigPath.SelectedIndex = 1 Then
                MsgBox(Strings(613), MsgBoxStyle.Exclamation)
                NoPathAlert = True
                ConfigPath.SelectedIndex = 2
                Exit Sub
            End If
        End If
        NoPathAlert = False
    End Sub

    Private Sub WhenLogonGotoHotspot_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhenLogonGotoHotspot.CheckedChanged

    End Sub

    Private Sub WhenLogonGotoHotspot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WhenLogonGotoHotspot.Click


    End Sub

    ''' <summary>
    ''' Same pattern for the OSMP commission and IP filter flag.
    ''' </summary>
    Private Sub Button39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button39.Click
        On Error Resume Next
        Dim dlg As New OSMP_Prefences
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_OSMP
        dlg.UseIPFilter.Checked = MyParams.UseOSMPIPFilter

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.OnlinePayComm_OSMP = dlg.OnlinePayComm.Text
            MyParams.UseOSMPIPFilter = dlg.UseIPFilter.Checked
        End If

        dlg.Dispose()
        dlg = Nothing

    End Sub

    Private Sub UseQiwi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseQiwi.CheckedChanged

    End Sub

    ''' <summary>
    ''' Same pattern for the ROBOKASSA login, two passwords, two commissions, IP filter flag and
    ''' provider commission flag. The provider commission flag is held by a dialog control named
    ''' Ya_ProviderComission.
    ''' </summary>
    Private Sub Button40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button40.Click
        On Error Resume Next
        Dim dlg As New RoboKassa_Prefences
        dlg.Login.Text = MyParams.ROBOKASSA_Login
        dlg.Password.Text = MyParams.ROBOKASSA_Password
        dlg.Password2.Text = MyParams.ROBOKASSA_Password2
        dlg.OnlinePayComm.Text = MyParams.OnlinePayComm_ROBOKASSA
        dlg.UseIPFilter.Checked = MyParams.Use_ROBOKASSA_IPFilter
        dlg.Ya_ProviderComission.Checked = MyParams.ROBOKASSA_ProviderComission
        dlg.OnlinePayComm2.Text = MyParams.OnlinePayComm_ROBOKASSA2

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyParams.ROBOKASSA_Login = dlg.Login.Text
            MyParams.ROBOKASSA_Password = dlg.Password.Text
            MyParams.ROBOKASSA_Password2 = dlg.Password2.Text
            MyParams.OnlinePayComm_ROBOKASSA = dlg.OnlinePayComm.Text
            MyParams.Use_ROBOKASSA_IPFilter = dlg.UseIPFilter.Checked
            MyParams.ROBOKASSA_ProviderComission = dlg.Ya_ProviderComission.Checked
            MyParams.OnlinePayComm_ROBOKASSA2 = dlg.OnlinePayComm2.Text
        End If

        dlg.Dispose()
        dlg = Nothing
    End Sub

    Private Sub EnablePayCreditCards_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnablePayCreditCards.CheckedChanged

    End Sub

    Private Sub EnablePayROBOKASSA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnablePayROBOKASSA.CheckedChanged

    End Sub

    Private Sub EnablePayROBOKASSA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnablePayROBOKASSA.Click
        ' Opens the ROBOKASSA dialog only when this click leaves the box checked.
        If EnablePayROBOKASSA.Checked Then Button40_Click(Me, Nothing)
    End Sub
End Class
End Namespace
