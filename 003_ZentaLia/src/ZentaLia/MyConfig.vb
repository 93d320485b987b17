' A settings form that copies its controls into the shared MyParams object when OK is pressed and
' reacts to changed database connection fields. Button1_Click reads every option from the screen
' and then calls CheckDBCOnProp last. If the server, database name, port, login or password differ
' from MyParams, that method stores the new values, closes and drops the main connection object
' and those of every open money, activity, speed, ticket and card window, and raises the reconnect
' flags. Cancel leaves with DialogResult.Cancel instead. The remaining handlers edit the
' time-interval list and locate the column whose Tag is 4 for SetMoneyName.
Option Strict Off
Option Explicit On
Imports System.IO.Ports
Imports System.Net.Mime.MediaTypeNames
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.IO.Compression
Imports MikroTikAPI
Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The five fields are joined with Or, which is not short-circuited, so every comparison runs.
    ''' The port text is trimmed before comparing, so spaces around an unchanged port are not seen
    ''' as a change. Nothing here opens a new connection: it only closes and releases the old
    ''' objects and sets DB_Background.Reconnect and CheckDBVer.
    ''' </summary>
    Sub CheckDBCOnProp()
        ' A failing close, for example on an object that is already Nothing, moves on to the next
        ' statement instead of aborting the rest of the teardown.
        On Error Resume Next
        If MySQL_Login.Text <> MyParams.MySQL_Login Or MySQL_Pass.Text <> MyParams.MySQL_Pass Or MySQLserver.Text <> MyParams.MySQLSrv Or MySQL_Port.Text.Trim <> MyParams.MySQL_Port Or MyParams.MySQL_DB_Name <> MySQL_DB_Name.Text Then
            MyParams.MySQLSrv = MySQLserver.Text
            MyParams.MySQL_DB_Name = MySQL_DB_Name.Text
            MyParams.MySQL_Port = MySQL_Port.Text
            MyParams.MySQL_Login = MySQL_Login.Text
            MyParams.MySQL_Pass = MySQL_Pass.Text
            ' This runs after Button1_Click has stored EnableWEB, so any change to the connection
            ' fields turns UseWEB on whatever that checkbox held.
            MyParams.BillParams.UseWEB = True
            MyParams.MainDB_SQLobj2.ConnectionClose()
            MyParams.MainDB_SQLobj2 = Nothing
            DB_Background.Reconnect = True
            CheckDBVer = True
            ' Only the SQL objects are released; the windows stay in their lists with Nothing in
            ' place of their connections.
            For i = 0 To MainFRM.MoneysWindows.Count - 1
                MainFRM.MoneysWindows(i).SQLobj.ConnectionClose()
                MainFRM.MoneysWindows(i).SQLobj = Nothing
            Next
            ' ActivityWindows is read directly, not through MainFRM like the other window lists.
            For i = 0 To ActivityWindows.Count - 1
                ActivityWindows(i).SQLObj.ConnectionClose()
                ActivityWindows(i).SQLObj = Nothing
                ActivityWindows(i).SQLObj2.ConnectionClose()
                ActivityWindows(i).SQLObj2 = Nothing
            Next
            For i = 0 To MainFRM.SpeedsWindows.Count - 1
                MainFRM.SpeedsWindows(i).SQLobj.ConnectionClose()
                MainFRM.SpeedsWindows(i).SQLobj = Nothing
            Next
            For i = 0 To MainFRM.TicketsWindows.Count - 1
                MainFRM.TicketsWindows(i).SQLobj1.ConnectionClose()
                MainFRM.TicketsWindows(i).SQLobj1 = Nothing
                MainFRM.TicketsWindows(i).SQLobj2.ConnectionClose()
                MainFRM.TicketsWindows(i).SQLobj2 = Nothing
            Next
            For i = 0 To MainFRM.CardsWindows.Count - 1
                MainFRM.CardsWindows(i).SQLobj.ConnectionClose()
                MainFRM.CardsWindows(i).SQLobj = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Only the first column whose Tag equals 4 is handled. FillTicketColumn runs through
    ''' MainFRM.Invoke, so it executes on the main form's thread whichever thread calls this. Any
    ''' exception, including one raised inside that call, is swallowed.
    ''' </summary>
    Sub SetMoneyName()
        Try
            For i = 0 To MainFRM.UsersList.Columns.Count - 1
                If MainFRM.UsersList.Columns(i).Tag = 4 Then
                    MainFRM.Invoke(New FillTicketColumn_delg(AddressOf FillTicketColumn), i)
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluated on every activation, so the form stays disabled for as long as Locked is true.
    ''' </summary>
    Private Sub Config_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        Me.Enabled = Not Locked
    End Sub

    ''' <summary>
    ''' When a connection test has run, the five MyParams connection fields are overwritten from the
    ''' underscore-suffixed fields before the form closes. Otherwise MyParams is left untouched.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If SQL_CONNECT_TESTED Then
            MyParams.MySQLSrv = MySQLSrv_
            MyParams.MySQL_DB_Name = MySQL_DB_Name_
            MyParams.MySQL_Port = MySQL_Port_
            MyParams.MySQL_Login = MySQL_Login_
            MyParams.MySQL_Pass = MySQL_Pass_
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Reads back what Config_Shown put on the screen. Under On Error Resume Next a value that
        ' does not convert keeps the stored one.
        On Error Resume Next
        ' The box holds seconds; "30" is stored as 30000.
        MyParams.RefreshTime = CInt(RefreshText.Text) * 1000
        MyParams.BillParams.ShareTraffic = CheckBox3.Checked
        MyParams.BillParams.UseWEB = EnableWEB.Checked
        MyParams.ArchiveWEBLogin = ArchiveWEBLogin.Checked
        ' With Option Strict Off, text boxes are assigned straight to the settings and converted
        ' implicitly.
        MyParams.DBsyncTime = DSNt.Text
        MyParams.MikroREMOTE_Port = MikroREMOTE_Port.Text
        MyParams.BillParams.UseTimeBilling = TimeCheck.Checked
        MyParams.ShowContractOnFirstLogon = ShowContractOnFirstLogon.Checked
        MyParams.CanSendMoney = CanSendMoney.Checked
        MyParams.TicketsToEmail = TicketToEmail.Checked
        MyParams.FirstLogonPage = FirstLogonPage.Text
        MyParams.UserCanChangePassword = UserCanChangePassword.Checked
        MyParams.LKStartWithNews = LKStartWithNews.Checked
        MyParams.WhenLogonGotoHotspot = WhenLogonGotoHotspot.Checked
        MyParams.InfiniteAPIConnection = InfiniteAPIConnection.Checked
        MyParams.PaySite = PaySite.Text
        MyParams.UseEmailPayment = UseEmailPayment.Checked
        MyParams.UseSMSPayment = UseSmsPayment.Checked
        MyParams.AutoPrintReceipt = AutoPrintReceipt.Checked
        MyParams.DoubleReceipt = DoubleReceipt.Checked
        MyParams.UsePayBonus = UsePayBonus.Checked
        MyParams.CMDsPerTick = CMDsPerTick.Text
        MyParams.NoMoneyToWEB = NoMoneyToWeb.Checked
        MyParams.NoMoneyToWEB2 = NoMoneyToWeb2.Checked
        MyParams.SaveSpeeds = SaveSpeeds.Checked
        MyParams.UseComepay = UseComepay.Checked
        MyParams.UseYa = UseYaMoney.Checked
        MyParams.UserCanStartAt1st = UserCanStartAt1st.Checked
        MyParams.UseQiwi = UseQiwi.Checked
        MyParams.AutoLogonIfIPMatch = AutoLogin.Checked
        MyParams.SingleIPLogon = IpCheck.Checked
        MyParams.UseCitypaySU = UseCitypaySU.Checked
        MyParams.UseTinkoff = UseTinkoff.Checked
        MyParams.Use_ROBOKASSA = EnablePayROBOKASSA.Checked
        MyParams.WEBDebug = WEBDebug.Checked
        MyParams.UseCardEnter = UseCardEnter.Checked
        MyParams.UseWEBAuth = UseWEBAuth.Checked
        MyParams.SaveChangeOnOfflineStatus = SaveChangeOnOfflineStatus.Checked
        MyParams.UsePhpTime = UsePhpTime.Checked
        MyParams.UseEasypaySU = UseEasypaySU.Checked
        MyParams.EmailsToTickets = EmailsToTickets.Text
        MyParams.UseSber = UseSber.Checked
        MyParams.JavaIP = JavaIP.Checked
        MyParams.EnablePayCards = EnablePayCards.Checked
        MyParams.EnablePayCreditCards = EnablePayCreditCards.Checked
        MyParams.AllowAutoCredit = AllowAutoCredit.Checked
        MyParams.WEB_Pass_Restore = WEB_Pass_Restore.Checked
        MyParams.WEB_Pass_Restore_Email = WEB_Pass_Restore_Email.Checked
        MyParams.SMS_Registr = SMS_Registr.Checked
        MyParams.Email_Registr = Email_Registr.Checked
        MyParams.UseQiwiBox = UseQiwiBox.Checked
        MyParams.HTTP_Back = HTTP_Back.Text
        MyParams.ShowNews = ShowNews.Checked
        MyParams.UseKrasplat = UseKrasplat.Checked
        MyParams.SyncMoneyInDBAndInConfig = SyncMoneyInDBAndInConfig.Checked
        MyParams.UseCitypay = UseCitypay.Checked
        MyParams.UseSmotreshka = UseSmotreshka.Checked
        MyParams.UseFTPconfig = UseFTPConfig.Checked
        MyParams.SleepGane = SleepGane.Text
        MyParams.UseChannelOfSlippedUsers = GaneCheck.Checked
        MyParams.PreventSleep = PreventSleep.Checked
        MyParams.UserCanChangeTarif = UserCanChangeTarif.Checked
        MyParams.EnablePayWithPayeer = EnablePayWithPayeer.Checked
        MyParams.UseOnpay = UseOnpay.Checked
        MyParams.UseNonStop = UseNonStop.Checked
        MyParams.UseCity24 = UseCity24.Checked
        MyParams.UsePrivat24 = UsePrivat24.Checked
        MyParams.UseTelCell = UseTelCell.Checked
        MyParams.UserCanChangeWEBlanguage = UserCanChangeWEBlanguage.Checked
        MyParams.BillParams.EnableKassa = EnableKass.Checked
        MyParams.WEBFolder = WEBPath.Text
        ' Called after WEBFolder has been set from WEBPath, so it sees the new folder.
        TakeWebFTP()
        MyParams.SavePPP_IPs = SavePPP_IPs.Checked
        MyParams.EnableUseServices = EnableUseServices.Checked
        MyParams.SaveTrafOfDay = SaveTrafOfDay.Checked
        ' Inverted: a checked box stores False.
        MyParams.SMS_RestoreWithoutLogin = Not SMS_RestoreWithoutLogin.Checked
        MyParams.UsePayplug = UsePayplug.Checked
        ' Inverted in the same way as SMS_RestoreWithoutLogin.
        MyParams.ActivateInAllTiks = Not ActivateInAllTiks.Checked
        MyParams.ClientCanReadTickets = ClientCanReadTickets.Checked
        ' The first four list positions map to fixed codes. Any other index, such as -1 when the
        ' user typed a value, stores the typed text as is.
        Select Case WEB_Language.SelectedIndex
            Case 0 : MyParams.WEB_Language = "rus"
            Case 1 : MyParams.WEB_Language = "eng"
            Case 2 : MyParams.WEB_Language = "ukr"
            Case 3 : MyParams.WEB_Language = "hay"
            Case Else : MyParams.WEB_Language = WEB_Language.Text
        End Select
        ' Runs after every option has been stored, so its forced UseWEB = True and the connection
        ' teardown come last.
        CheckDBCOnProp()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' The interval list can be edited only while time billing is on.
    ''' </summary>
    Private Sub TimeCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeCheck.CheckedChanged
        TimeList.Enabled = TimeCheck.Checked
    End Sub

    Private Sub ДобавитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ДобавитьИнтервалToolStripMenuItem.Click
        ' The second argument is passed as False here and in EditTimeSpan below.
        AddTimeSpan(TimeList, False)
    End Sub

    Private Sub УдалитьИнтервалToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles УдалитьИнтервалToolStripMenuItem.Click
        ' Removes from the highest index down. Removing item 0 first would shift the other
        ' selected items down and change their indices part-way through the loop.
        For index = TimeList.SelectedItems.Count - 1 To 0 Step -1
            TimeList.SelectedItems(index).Remove()
        Next
    End Sub

    Private Sub ОграниченияСкоростиToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ОграниченияСкоростиToolStripMenuItem.Click
        EditTimeSpan(TimeList, False)
    End Sub

End Class
End Namespace
