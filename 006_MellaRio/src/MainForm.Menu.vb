Imports System.Text

' The client list's context menu (ContextMenuStrip1 and its sub-menus). Both consoles build this
' piece: a handler calls the job by its Core function, or queues the server's command in
' SVC_Connector's stack (the remote console sends it to the server, the local console runs it in
' process), and opens each console's own version of a window.
Partial Friend Class MainForm
    Inherits Form

#Region "Selection"
    ''' <summary>
    ''' The UsersArray indexes of the selected rows; rows whose Tag is no client index are skipped.
    ''' </summary>
    Friend Function GetSelectedIndexes() As Integer()
        Dim Indexes As New List(Of Integer)
        For Each U As User In GetSelectedUsers()
            Indexes.Add(UsersArray.IndexOf(U))
        Next
        Return Indexes.ToArray
    End Function

    ''' <summary>
    ''' Runs Job for each selected client, then redraws the list.
    ''' </summary>
    Private Sub ForEachSelected(Job As Action(Of User))
        Try
            For Each U As User In GetSelectedUsers()
                Job(U)
            Next
            UsersList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Queues the server's command Verb with its Fields, then the short GUIDs of the selected
    ''' clients (the layout of the server's per-client commands: SET_COMMENT text guid guid …).
    ''' </summary>
    Private Sub SendForSelected(Verb As String, ParamArray Fields() As Object)
        Dim Usrs As List(Of User) = GetSelectedUsers()
        If Usrs.Count = 0 Then Exit Sub
        Dim CMD As New StringBuilder(Verb)
        For Each F As Object In Fields
            CMD.Append(ChrW(1) & CStr(F))
        Next
        For Each U As User In Usrs
            CMD.Append(ChrW(1) & U.Autorize.ShortGUID)
        Next
        SVC_Connector.CMD_Stack.Add(CMD.ToString)
        UsersList.Refresh()
    End Sub

    ''' <summary>
    ''' The first selected client, or Nothing.
    ''' </summary>
    Private Function FirstSelected() As User
        Dim Usrs As List(Of User) = GetSelectedUsers()
        Return If(Usrs.Count > 0, Usrs(0), Nothing)
    End Function

    ''' <summary>
    ''' The names of the selected clients, joined by commas (window titles).
    ''' </summary>
    Private Function SelectedNames() As String
        Return String.Join(",", GetSelectedUsers().Select(Function(U) U.Autorize.Client))
    End Function
#End Region

    ''' <summary>
    ''' Shows a window (made by Make) and adds it to the window list of its kind.
    ''' </summary>
    Friend Sub OpenWindow(Make As Func(Of Form), Optional Windows As IList = Nothing)
        Try
            Dim F As Form = Make()
            If Not IsNothing(Windows) Then Windows.Add(F)
            F.Show()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Friend Sub OpenWindow(F As Form, Optional Windows As IList = Nothing)
        OpenWindow(Function() F, Windows)
    End Sub

#Region "Menu items that only hold a sub-menu"
    Private Sub SubMenu_Click(sender As Object, e As EventArgs) Handles Additionals0.Click, Additionals1.Click, ChangeCommentsMenu.Click, ChangeInformationMenu.Click, StatusesMenuItem.Click, ToolStripMenuItem16.Click, ToolStripMenuItem19.Click, TVToolStripMenuItem.Click, ToolStripMenuItem70.Click, FastCommandMenu.Click, PrintTemplateMenu.Click
        CType(sender, ToolStripMenuItem).ShowDropDown()
    End Sub
#End Region

#Region "The client, its payments, windows of the client"
    Private Sub EditClientMenu_Click(sender As Object, e As EventArgs) Handles EditClientMenu.Click
        EditUSR(GetSelectedIndexes())
    End Sub

    Private Sub AddCashMenu_Click(sender As Object, e As EventArgs) Handles AddCashMenu.Click
        AddCashLocal(GetSelectedIndexes())
    End Sub

    ''' <summary>
    ''' The payments window of the selected clients.
    ''' </summary>
    Private Sub PaymentsMenu_Click(sender As Object, e As EventArgs) Handles PaymentsMenu.Click, PaymentsMenuTop.ButtonClick, ToolStripMenuItem79.Click
        ShowPayments(GetSelectedUsers())
    End Sub

    ''' <summary>
    ''' The speed graph of the selected clients.
    ''' </summary>
    Private Sub SpeedGraph_Click(sender As Object, e As EventArgs) Handles SpeedGraph.Click, SpeedGraphTop.ButtonClick
        OpenWindow(Function()
                       Dim F As New Speed
                       F.ClientsList.AddRange(GetSelectedIndexes())
                       Return F
                   End Function, SpeedsWindows)
    End Sub

    ''' <summary>
    ''' The tickets window, for the selected clients.
    ''' </summary>
    Private Sub TicketsMenu_Click(sender As Object, e As EventArgs) Handles TicketsMenu.Click, TicketsMenuTop.ButtonClick
        OpenWindow(Function()
                       Dim F As New UsrMessages
                       For Each i In GetSelectedIndexes()
                           F.Usr.Add(i)
                           F.UsersFilter.Add(UsersArray(i).Autorize.ShortGUID)
                       Next
                       F.AllClients = F.Usr.Count = 0
                       Return F
                   End Function, TicketsWindows)
    End Sub

    Private Sub StockMenu_Click(sender As Object, e As EventArgs) Handles StockMenu.Click
        OpenWindow(New SkladMain, StocksWindows)
    End Sub

    ''' <summary>
    ''' The planned payments of the selected clients.
    ''' </summary>
    Private Sub PlanedPayments_Click(sender As Object, e As EventArgs) Handles PlanedPayments.Click, PlanedPaymentsTop.Click
        OpenWindow(Function()
                       Dim F As New ScheduledPaying
                       F.BaseUsers.AddRange(GetSelectedUsers())
#If Not Mikrotik Then
                       ' The window changes the console's copies: once it closes, the changes go
                       ' to the server as from the client card.
                       For Each U As User In F.BaseUsers
                           Dim Before As New List(Of User.BillingInfo.ScheduledPayingInfo)(U.Billing.ScheduledPaying)
                           AddHandler F.FormClosed, Sub() AddUsr.SendScheduledPays(U, Before)
                       Next
#End If
                       Return F
                   End Function)
    End Sub

    ''' <summary>
    ''' The selected clients' export columns (the settings' ColumnsToExport) to the clipboard.
    ''' </summary>
    Private Sub CopyClinetInfo_Click(sender As Object, e As EventArgs) Handles CopyClinetInfo.Click, CopyClinetInfoTop.Click
        CopyToClipboard(ExportUsrData(GetSelectedUsers().ToArray))
    End Sub

    ''' <summary>
    ''' The selected clients' names to the clipboard, one a line.
    ''' </summary>
    Private Sub ToolStripMenuItem73_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem73.Click
        CopyToClipboard(String.Join(vbCrLf, GetSelectedUsers().Select(Function(U) U.Autorize.Client)))
    End Sub

    ''' <summary>
    ''' An SMS to the selected clients (the SMS window queues it itself).
    ''' </summary>
    Private Sub SendSMSmenu_Click(sender As Object, e As EventArgs) Handles SendSMSmenu.Click, ОтправитьЫЬЫToolStripMenuItem.Click
        Try
            ShowSMSWindow(SelectedNames(), False)
            Dim F As AddSMS = Application.OpenForms.OfType(Of AddSMS).LastOrDefault
            If Not IsNothing(F) Then F.UsersGuids.AddRange(GetSelectedUsers().Select(Function(U) U.Autorize.ShortGUID))
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' An e-mail to the selected clients: the mail program with their addresses.
    ''' </summary>
    Private Sub SendMailMenu_Click(sender As Object, e As EventArgs) Handles SendMailMenu.Click, SendMailMenuTop.Click
        Try
            Dim Mails As String = String.Join(";", GetSelectedUsers().Select(Function(U) U.PersonalInfo.Mail).Where(Function(M) M.Length > 0))
            Process.Start("mailto:" & Mails)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' A message to the agents of the selected clients.
    ''' </summary>
    Private Sub SendAgentMessageMenu_Click(sender As Object, e As EventArgs) Handles SendAgentMessageMenu.Click
        OpenWindow(Function()
                       Dim F As New MsgToAgent
                       For Each U As User In GetSelectedUsers()
                       F.UsersList.Add(U.Autorize.Client)
                       F.UsersList2.Add(U.Autorize.ShortGUID)
                       Next
                       F.Text = Strings(526) & " - " & SelectedNames()
                       Return F
                   End Function)
    End Sub

    ''' <summary>
    ''' The log of the messages sent (SMS, e-mail, agent).
    ''' </summary>
    Private Sub SendedMesagesMenu_Click(sender As Object, e As EventArgs) Handles SendedMesagesMenu.Click, ОтправленныеОповещенияToolStripMenuItem.Click
        Call New SMSstat().Show()
    End Sub

    ''' <summary>
    ''' The cards window.
    ''' </summary>
    Private Sub КартыОплатыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КартыОплатыToolStripMenuItem.Click, CardsTop.Click
        OpenWindow(New CardsFRM, CardsWindows)
    End Sub

    ''' <summary>
    ''' The address report (cities, streets, houses) of the clients.
    ''' </summary>
    Private Sub ClientsOnMap_Click(sender As Object, e As EventArgs) Handles ClientsOnMap.Click, ClientsOnMapTop.Click
        Call New HouseReport().Show()
    End Sub

    Private Sub NewsMenu_Click(sender As Object, e As EventArgs) Handles NewsMenu.Click, NewsTop.Click
        ShowNews()
    End Sub

    ''' <summary>
    ''' The load graph.
    ''' </summary>
    Private Sub ToolStripMenuItem35_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem35.Click, SpeedGraph2Top.Click
        ShowLineLoad()
    End Sub

    ''' <summary>
    ''' The actions window (the action log's own window, ActionsLog, is a fragment without a
    ''' designer).
    ''' </summary>
    Private Sub ЛогиДействийToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЛогиДействийToolStripMenuItem.Click
        Call New ActionHubForm().Show()
    End Sub
#End Region

    ''' <summary>
    ''' The days the first selected client was active (its balance positive), shown in bold on
    ''' the calendar.
    ''' </summary>
    Private Sub ДниАктивностиКлиентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДниАктивностиКлиентаToolStripMenuItem.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Using F As New CelendarFRM
            F.MonthCalendar1.BoldedDates = GetActiveDays(U).ToArray
            F.Text = U.Autorize.Client
            F.ShowDialog()
        End Using
    End Sub

#Region "Services, turbo, promised payment, reservation, archive"
    ''' <summary>
    ''' The client's services: the list of the services, ticked where the first selected client
    ''' has it; each service ticked or unticked then is enabled or disabled for every selected
    ''' client.
    ''' </summary>
    Private Sub SelectServices_Click(sender As Object, e As EventArgs) Handles SelectServices.Click
        Try
            Dim U As User = FirstSelected()
            If IsNothing(U) Then Exit Sub
            Dim Menu As New MenuForm
            Menu.BackLink = Me
            Dim Items As New List(Of ListViewItem)
            For Each SVC As Settings.CustomServiceInfo In MyParams.ClientServices
                Dim Item As New ListViewItem(SVC.Name) With {.Tag = SVC}
                Item.Checked = U.Billing.CurServices.Exists(Function(C) C.DstGUID = SVC.GUID)
                Items.Add(Item)
            Next
            Menu.Items.AddRange(Items)
            Menu.ProcessSize(False)
            ' The list hides itself when chosen (Enter, a click outside): a hidden modal window
            ' never returned from ShowDialog under Mono, which left the main window disabled.
            Menu.Show()
            Do While Menu.Visible
                Threading.Thread.Sleep(1)
                Application.DoEvents()
            Loop
            For Each Item As ListViewItem In Items
                Dim SVC As Settings.CustomServiceInfo = Item.Tag
                For Each Usr As User In GetSelectedUsers()
                    Dim Has As Boolean = Usr.Billing.CurServices.Exists(Function(C) C.DstGUID = SVC.GUID)
                    If Item.Checked And Not Has Then ProcessServiceEnable(SVC.GUID, Usr, 1)
                    If Not Item.Checked And Has Then ProcessServiceDisable(SVC.GUID, Usr)
                Next
            Next
            Menu.Dispose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub StartTurboMenu_Click(sender As Object, e As EventArgs) Handles StartTurboMenu.Click
        ForEachSelected(Sub(U) StartTurbo(U))
    End Sub

    Private Sub ToolStripMenuItem20_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem20.Click
        ForEachSelected(Sub(U) StopTurbo(U))
    End Sub

    Private Sub StartPromisedPaymentMenu_Click(sender As Object, e As EventArgs) Handles StartPromisedPaymentMenu.Click
        ForEachSelected(Sub(U) StartPromisePay(U))
    End Sub

    ''' <summary>
    ''' Ends the promised payment and takes back its cost.
    ''' </summary>
    Private Sub ToolStripMenuItem75_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem75.Click
        ForEachSelected(Sub(U) StopPromisePay(U, True))
    End Sub

    ''' <summary>
    ''' Ends the promised payment and leaves its cost.
    ''' </summary>
    Private Sub ToolStripMenuItem76_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem76.Click
        ForEachSelected(Sub(U) StopPromisePay(U, False))
    End Sub

    ''' <summary>
    ''' Promised payments taken by the server by itself, on or off for the selected clients
    ''' (AUTO_DELAYED_FEE).
    ''' </summary>
    Private Sub AutoPromisedPaymentMenu_Click(sender As Object, e As EventArgs) Handles AutoPromisedPaymentMenu.Click
        AutoPromisedPaymentMenu.Checked = Not AutoPromisedPaymentMenu.Checked
        SendForSelected("AUTO_DELAYED_FEE", Int(AutoPromisedPaymentMenu.Checked))
    End Sub

    ''' <summary>
    ''' Reserves the selected clients from today (the tariff's reservation).
    ''' </summary>
    Private Sub StartReservingMenu_Click(sender As Object, e As EventArgs) Handles StartReservingMenu.Click
        ForEachSelected(Sub(U) SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"START_RESERV", "0", CStr(U.Autorize.ShortGUID), "0", CStr(DateToBinary(Now))})))
    End Sub

    Private Sub ToolStripMenuItem24_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem24.Click
        ForEachSelected(Sub(U) StopReservation(U))
    End Sub

    Private Sub MoveToArciveMenu_Click(sender As Object, e As EventArgs) Handles MoveToArciveMenu.Click
        SendForSelected("MOVE_TO_ARCHIVE")
    End Sub

    Private Sub ToolStripMenuItem38_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem38.Click
        SendForSelected("REMOVE_FROM_ARCHIVE")
    End Sub

    Private Sub ВозвратитьСБлокирующегоТарифаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВозвратитьСБлокирующегоТарифаToolStripMenuItem.Click
        ForEachSelected(Sub(U) RemoveFromBlockTarif(U))
    End Sub
#End Region

#Region "Personal credit, fee and speed, next tariff"
    ''' <summary>
    ''' The personal credit, or the personal subscription fee, of the selected clients (from the
    ''' tariff, a percentage or an amount, until a date), shown as the first one has it.
    ''' </summary>
    Private Sub PersonalValue_Click(sender As Object, e As EventArgs) Handles PersonalCreditMenu.Click, PersonalPaymentMenu.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim Credit As Boolean = sender Is PersonalCreditMenu
        Dim Algoritm As Integer, Size As Decimal, UntilDate As Date
        If Not AskPersonalValue(If(Credit, U.Billing.PersonalCreditAlgoritm, U.Billing.PersonalFeeAlgoritm), If(Credit, U.Billing.PersonalCredit, U.Billing.PersonalFee), Algoritm, Size, UntilDate) Then Exit Sub
        If Credit Then
            SendForSelected("SET_PERSONAL_CREDIT", Algoritm, Size, UntilDate > Date.MinValue, DateToBinary(UntilDate), False)
        Else
            SendForSelected("SET_PERSONAL_PLAT", Algoritm, Size, UntilDate > Date.MinValue, DateToBinary(UntilDate), False, False)
        End If
    End Sub

    ''' <summary>
    ''' The personal value window (PersonalFeeAndCredit): algorithm 0 from the tariff, 1 a
    ''' percentage, 2 an amount, and the date it ends (Date.MinValue: it does not end). False when
    ''' cancelled.
    ''' </summary>
    Private Function AskPersonalValue(CurAlgoritm As Integer, CurSize As Decimal, ByRef Algoritm As Integer, ByRef Size As Decimal, ByRef UntilDate As Date) As Boolean
        Using F As New PersonalFeeAndCredit
            F.FromTarif.Checked = CurAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff
            F.Proz.Checked = CurAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf
            F.Absolute.Checked = CurAlgoritm = User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute
            F.ValueSize.Text = CurSize
            If F.ShowDialog <> DialogResult.OK Then Return False
            Algoritm = If(F.Proz.Checked, User.BillingInfo.PersonalFeeOrCreditAlgoritmType.PercentOf, If(F.Absolute.Checked, User.BillingInfo.PersonalFeeOrCreditAlgoritmType.Absolute, User.BillingInfo.PersonalFeeOrCreditAlgoritmType.AsInTariff))
            Size = If(IsNumeric(F.ValueSize.Text), CDec(F.ValueSize.Text), 0)
            UntilDate = If(F.AutoDisable.Checked And IsDate(F.DisableDate.Text), CDate(F.DisableDate.Text), Date.MinValue)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' The personal guaranteed speed of the selected clients.
    ''' </summary>
    Private Sub PersonalGuarantedSpeedMenu_Click(sender As Object, e As EventArgs) Handles PersonalGuarantedSpeedMenu.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Using F As New AddGaranteeedSpeed
            F.UsePersonalGuarantieedSpeed.Checked = U.Billing.UsePersonalGuarantieedSpeed
            If F.PersonalGuarantieedType.Items.Count > U.Billing.PersonalGuarantieedType Then F.PersonalGuarantieedType.SelectedIndex = U.Billing.PersonalGuarantieedType
            F.PersonalGuarantieedSpeed.Text = U.Billing.PersonalGuarantieedSpeed
            If F.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim Speed As Single = If(IsNumeric(F.PersonalGuarantieedSpeed.Text), CSng(F.PersonalGuarantieedSpeed.Text), 0)
            SendForSelected("SET_PERSONAL_SPEED", F.UsePersonalGuarantieedSpeed.Checked, Math.Max(0, F.PersonalGuarantieedType.SelectedIndex), Speed)
        End Using
    End Sub

    ''' <summary>
    ''' The tariff the selected clients go to next, and from when.
    ''' </summary>
    Private Sub SelectNnetxTariffMenu_Click(sender As Object, e As EventArgs) Handles SelectNnetxTariffMenu.Click
        Using F As New ChangeNextTarif
            If F.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim Tarif As Settings.TarifInfo = MyParams.Tarifs.Find(Function(T) T.Name = F.Tarifs.Text)
            Dim ChangeDate As Date = If(IsDate(F.DateText.Text), CDate(F.DateText.Text), Now)
            Dim Pay As Boolean = F.ChangeTarifPay.Checked
            SaveClients(Sub(Usr)
                            Usr.Billing.NextTarif = If(IsNothing(Tarif), 0, Tarif.GUID)
                            Usr.Billing.NextTarifChangeDate = ChangeDate
                            Usr.Billing.AdminsTarifChanged = True
                            Usr.Billing.PayWithAdminsChangeTarif = Pay
                        End Sub)
        End Using
    End Sub
#End Region

#Region "Client state, comments, statuses, scripts"
    Private Sub ЗапуститьАбонентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗапуститьАбонентаToolStripMenuItem.Click, StartBTN.Click
        SendForSelected("SET_USERS_STATE", True)
    End Sub

    Private Sub ОстановитьАбонентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОстановитьАбонентаToolStripMenuItem.Click, StopBTN.Click
        SendForSelected("SET_USERS_STATE", False)
    End Sub

    ''' <summary>
    ''' Ends the selected clients' sessions on their routers.
    ''' </summary>
    Private Sub РазъединитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РазъединитьToolStripMenuItem.Click, DisconnectBTN.Click
        SendForSelected("USERS_DISCONNECT")
    End Sub

    ''' <summary>
    ''' Comments 1 to 4 and informations 1 and 2 of the selected clients, in the comment window
    ''' (it shows the first one's).
    ''' </summary>
    Private Sub ChangeCommentItem_Click(sender As Object, e As EventArgs) Handles Комментарий1ToolStripMenuItem.Click, Комментарий2ToolStripMenuItem.Click, Комментарий3ToolStripMenuItem.Click, Комментарий4ToolStripMenuItem.Click, Информация1ToolStripMenuItem.Click, Информация2ToolStripMenuItem.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim Verb As String, Text As String
        With U.PersonalInfo
            Select Case True
                Case sender Is Комментарий1ToolStripMenuItem : Verb = "SET_COMMENT" : Text = .Comments
                Case sender Is Комментарий2ToolStripMenuItem : Verb = "SET_COMMENT2" : Text = .Comments2
                Case sender Is Комментарий3ToolStripMenuItem : Verb = "SET_COMMENT3" : Text = .Comments3
                Case sender Is Комментарий4ToolStripMenuItem : Verb = "SET_COMMENT4" : Text = .Comments4
                Case sender Is Информация1ToolStripMenuItem : Verb = "SET_INFORM" : Text = .Inform
                Case Else : Verb = "SET_INFORM2" : Text = .Inform2
            End Select
        End With
        Using F As New ChangeComment
            F.UseThisCommnt.Visible = False
            F.CommentText.Text = Text
            If F.ShowDialog = DialogResult.OK Then SendForSelected(Verb, F.CommentText.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The clients' statuses window (the statuses the menu lists).
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles РедактироватьToolStripMenuItem1.Click
        ShowStatuses()
    End Sub

    ''' <summary>
    ''' Runs the scripts ticked in the list for each selected client.
    ''' </summary>
    Private Sub ВыполнитьСкриптДляАбонентовToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыполнитьСкриптДляАбонентовToolStripMenuItem.Click
        Try
            Dim Items As New List(Of ListViewItem)
            For Each S In MyParams.ScriptsList
                Items.Add(New ListViewItem(S.Name) With {.Tag = S.GUID})
            Next
            Dim Menu As New MenuForm
            Menu.BackLink = Me
            Menu.Items.AddRange(Items)
            Menu.ProcessSize(False)
            RunMenu(Menu)
            For Each Item As ListViewItem In Items.Where(Function(I) I.Checked)
                For Each U As User In GetSelectedUsers()
                    SVC_Connector.CMD_Stack.Add("RUN_SCRIPT_FOR_CLIENT" & ChrW(1) & Item.Tag & ChrW(1) & U.Autorize.ShortGUID)
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
#End Region

#Region "Resets and dates"
    ''' <summary>
    ''' The day's, the month's or all traffic of the selected clients set to zero (-1 leaves a
    ''' counter as it is).
    ''' </summary>
    Private Sub ResetTraffic_Click(sender As Object, e As EventArgs) Handles ЗаДеньToolStripMenuItem.Click, ЗаМесяцToolStripMenuItem.Click, ВесьToolStripMenuItem2.Click
        Dim D As Integer = If(sender Is ЗаДеньToolStripMenuItem, 0, -1), M As Integer = If(sender Is ЗаМесяцToolStripMenuItem, 0, -1), A As Integer = If(sender Is ВесьToolStripMenuItem2, 0, -1)
        SendForSelected("USERS_SET_TRAFFIC", D, D, M, M, A, A)
    End Sub

    ''' <summary>
    ''' The selected clients' traffic counters, as typed in the traffic window.
    ''' </summary>
    Private Sub УстановитьЗначенияToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УстановитьЗначенияToolStripMenuItem.Click
        Using F As New SetTraffic
            If F.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim V = Function(T As TextBox) If(IsNumeric(T.Text), T.Text, "-1")
            SendForSelected("USERS_SET_TRAFFIC", V(F.DayRx), V(F.DayTx), V(F.MonthRx), V(F.MonthTx), V(F.AllRx), V(F.AllTx))
        End Using
    End Sub

    ''' <summary>
    ''' Bonus traffic for the selected clients: the typed megabytes taken off the month's incoming
    ''' counter.
    ''' </summary>
    Private Sub УстановитьБонусныйТрафикToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УстановитьБонусныйТрафикToolStripMenuItem.Click
        Dim Mb As String = InputBox(Strings(1099), Text, "0")
        If Not IsNumeric(Mb) Then Exit Sub
        For Each U As User In GetSelectedUsers()
            Dim Rx As Decimal = Math.Max(0, U.Autorize.IP_MAC.Sum(Function(I) CDec(I.CurMonthTraffic)) - CDec(Mb) * 1048576)
            SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"USERS_SET_TRAFFIC", "-1", "-1", CStr(Rx), "-1", "-1", "-1", CStr(U.Autorize.ShortGUID)}))
        Next
    End Sub

    ''' <summary>
    ''' The extra fields, the last activity and the password of a client are edited in its card.
    ''' </summary>
    Private Sub ДополнительнынПоляToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДополнительнынПоляToolStripMenuItem.Click, ИзменитьДатуПоследнейАктивностиToolStripMenuItem.Click, ToolStripMenuItem33.Click
        EditUSR(GetSelectedIndexes())
    End Sub

    ''' <summary>
    ''' The MAC addresses bound to the selected clients, static and learned, cleared.
    ''' </summary>
    Private Sub ToolStripMenuItem17_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem17.Click
        SendForSelected("RESET_STATIC_MAC")
        SendForSelected("RESET_DYNAMIC_MAC")
    End Sub

    Private Sub ИнтерфейсБалансировкиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИнтерфейсБалансировкиToolStripMenuItem.Click
        SendForSelected("RESET_BALLANCE_INTERFACE")
    End Sub

    ''' <summary>
    ''' A date from the calendar (Nothing when cancelled).
    ''' </summary>
    Private Function AskDate() As Date?
        Using F As New CelendarFRM
            If F.ShowDialog <> DialogResult.OK Then Return Nothing
            Return F.MonthCalendar1.SelectionRange.Start
        End Using
    End Function

    ''' <summary>
    ''' The date of the last subscription fee; from the second item the month's fee is taken anew
    ''' from that date.
    ''' </summary>
    Private Sub ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьДатуПоследнегоСписанияАбонплатыToolStripMenuItem.Click, ToolStripMenuItem18.Click
        Dim D As Date? = AskDate()
        If D.HasValue Then SendForSelected("SET_LAST_FEE_DATE", GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"}), DateToBinary(D.Value), sender Is ToolStripMenuItem18)
    End Sub

    ''' <summary>
    ''' The date of the last fee of each service of the selected clients.
    ''' </summary>
    Private Sub ToolStripMenuItem74_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem74.Click
        Dim D As Date? = AskDate()
        If Not D.HasValue Then Exit Sub
        Dim CMD As New StringBuilder("SET_LAST_SERVICE_FEE_DATE" & ChrW(1) & DateToBinary(D.Value))
        For Each U As User In GetSelectedUsers()
            For Each S As CurServiceInfo In U.Billing.CurServices
                CMD.Append(ChrW(1) & S.DstGUID & ChrW(1) & U.Autorize.ShortGUID)
            Next
        Next
        SVC_Connector.CMD_Stack.Add(CMD.ToString)
    End Sub

    ''' <summary>
    ''' The count of promised payments taken in the period, reset.
    ''' </summary>
    Private Sub ToolStripMenuItem59_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem59.Click
        SendForSelected("RESET_DELAYED_FEE_COUNTER")
    End Sub

    Private Sub ИзменитьДатуСозданияКлиентаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьДатуСозданияКлиентаToolStripMenuItem.Click
        Dim D As Date? = AskDate()
        If D.HasValue Then SendForSelected("SET_CREATION_DATE", DateToBinary(D.Value))
    End Sub

    Private Sub ResetPrePayment_Click(sender As Object, e As EventArgs) Handles ResetPrePayment.Click
        SendForSelected("RESET_PREPAY")
    End Sub

    ''' <summary>
    ''' The SMS that warns of the coming stop, sent again.
    ''' </summary>
    Private Sub ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПовторитьSMSРассылкуОСкоройОстановкеToolStripMenuItem.Click
        SendForSelected("RESEND_AUTO_SMS")
    End Sub

    ''' <summary>
    ''' A master becomes an ordinary client (its master link cleared), or a client a master (a new
    ''' master link, a GUID above 10000).
    ''' </summary>
    Private Sub MasterFlag_Click(sender As Object, e As EventArgs) Handles КонвертироватьМастераВКлиентаToolStripMenuItem.Click, СделатьКлиентаМастеромToolStripMenuItem.Click
        Dim ToMaster As Boolean = sender Is СделатьКлиентаМастеромToolStripMenuItem
        SaveClients(Sub(U) U.Billing.MasterGUID = If(ToMaster, CLng(GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})), 0))
    End Sub

    ''' <summary>
    ''' Sets a field on each selected client (Change) and saves the clients: EDIT_USER with each
    ''' client's record, as the client card saves it.
    ''' </summary>
    Private Sub SaveClients(Change As Action(Of User))
        Try
            For Each U As User In GetSelectedUsers()
                Change(U)
                Dim G As Long = GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
                SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info(String.Join(ChrW(1), {"EDIT_USER", CStr(G), "1", SLC3.GetUserXMLstring(U), "0"}), G))
            Next
            UsersList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
#End Region

#Region "Other"
    ''' <summary>
    ''' The balance of the selected clients set to the typed amount.
    ''' </summary>
    Private Sub ToolStripMenuItem26_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem26.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim V As String = InputBox(Strings(1099), Text, U.Billing.Money).Replace(BadDecimalSeparator, GoodDecimalSeparator)
        If IsNumeric(V) Then ForEachSelected(Sub(Usr) SetCash(Usr, CDec(V), True))
    End Sub

    ''' <summary>
    ''' The balance of the selected clients corrected by the typed amount, with no payment.
    ''' </summary>
    Private Sub ToolStripMenuItem32_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem32.Click
        Dim V As String = InputBox(Strings(1099), Text, "0").Replace(BadDecimalSeparator, GoodDecimalSeparator)
        If IsNumeric(V) Then ForEachSelected(Sub(Usr) SetCashDiff(Usr, CDec(V)))
    End Sub

    ''' <summary>
    ''' The selected clients become accounts of the first one.
    ''' </summary>
    Private Sub ОбъеденитьКлиентовToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОбъеденитьКлиентовToolStripMenuItem.Click
        If GetSelectedUsers().Count > 1 Then SendForSelected("COMBINE_USERS")
    End Sub

    ''' <summary>
    ''' Each account of the selected clients becomes a client of its own.
    ''' </summary>
    Private Sub РазъеденитьАккаунтыКлиентовToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles РазъеденитьАккаунтыКлиентовToolStripMenuItem.Click
        SendForSelected("DIVIDE_USERS")
    End Sub

    ''' <summary>
    ''' Moves the typed amount of money from the first selected client to the second.
    ''' </summary>
    Private Sub MoneyMove_Click(sender As Object, e As EventArgs) Handles MoneyMove.Click
        Dim Usrs As List(Of User) = GetSelectedUsers()
        If Usrs.Count <> 2 Then Exit Sub
        Dim V As String = InputBox(Strings(1099), Usrs(0).Autorize.Client & " -> " & Usrs(1).Autorize.Client, "0").Replace(BadDecimalSeparator, GoodDecimalSeparator)
        If IsNumeric(V) Then SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"SEND_MONEY", CStr(Usrs(0).Autorize.ShortGUID), CStr(Usrs(1).Autorize.ShortGUID), V}))
    End Sub

    ''' <summary>
    ''' New addresses from their pools for the selected clients.
    ''' </summary>
    Private Sub ToolStripMenuItem34_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem34.Click
        SendForSelected("RENEW_IP")
    End Sub

    ''' <summary>
    ''' The client flags of the menu (no promised payment, no automatic web entry, SMS only, no
    ''' tickets): the item's check is flipped and set on the selected clients.
    ''' </summary>
    Private Sub ClientFlag_Click(sender As Object, e As EventArgs) Handles ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem.Click, ToolStripMenuItem71.Click, ToolStripMenuItem72.Click, ToolStripMenuItem77.Click
        Dim Item As ToolStripMenuItem = sender
        Item.Checked = Not Item.Checked
        Dim V As Boolean = Item.Checked
        SaveClients(Sub(U)
                        Select Case True
                            Case Item Is ЗапретитьАбонентуОбещанныйПлатёжToolStripMenuItem : U.Billing.UserWithoutDelayedFee = V
                            Case Item Is ToolStripMenuItem71 : U.Billing.UserWithoutAutoWebEnter = V
                            Case Item Is ToolStripMenuItem72 : U.Billing.OnlySMS = V
                            Case Else : U.Billing.NoTickets = V
                        End Select
                    End Sub)
    End Sub

    ''' <summary>
    ''' The client's number in UserSide.
    ''' </summary>
    Private Sub ИзменитьИдентификаторВUserSideToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИзменитьИдентификаторВUserSideToolStripMenuItem.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim V As String = InputBox(Strings(1099), U.Autorize.Client, U.Billing.UserSideID)
        If IsNumeric(V) Then SaveClients(Sub(Usr) Usr.Billing.UserSideID = CLng(V))
    End Sub
#End Region

#Region "TV services"
    ''' <summary>
    ''' The client's user at a TV service (24h.TV, TrinitY, Smotreshka, OmegaTV, Megogo, Wink),
    ''' typed in the TV user window and saved with the client.
    ''' </summary>
    Private Sub TVUserID_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem53.Click, SetTriniTyID.Click, ToolStripMenuItem57.Click, ToolStripMenuItem56.Click, ToolStripMenuItem62.Click, ToolStripMenuItem64.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim Cur As String
        With U.Billing
            Select Case True
                Case sender Is ToolStripMenuItem53 : Cur = .TV24hUserID
                Case sender Is SetTriniTyID : Cur = .TrinitY_UserID
                Case sender Is ToolStripMenuItem57 : Cur = .SmotreshkaUserID
                Case sender Is ToolStripMenuItem56 : Cur = .OmegaTVUserID
                Case sender Is ToolStripMenuItem62 : Cur = .MegogoTV_UserID
                Case Else : Cur = .Wink_UserName
            End Select
        End With
        Using F As New AddTrinityUser
            F.DstUsr = U
            F.TV_User_ID.Text = If(Cur = "-1", "", Cur)
            If F.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim V As String = F.TV_User_ID.Text.Trim
            Dim N As Integer = If(IsNumeric(V), CInt(V), -1)
            SaveClients(Sub(Usr)
                            With Usr.Billing
                                Select Case True
                                    Case sender Is ToolStripMenuItem53 : .TV24hUserID = N
                                    Case sender Is SetTriniTyID : .TrinitY_UserID = N
                                    Case sender Is ToolStripMenuItem57 : .SmotreshkaUserID = V
                                    Case sender Is ToolStripMenuItem56 : .OmegaTVUserID = N
                                    Case sender Is ToolStripMenuItem62 : .MegogoTV_UserID = N
                                    Case Else : .Wink_UserName = V
                                End Select
                            End With
                        End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' A new OmegaTV activation code for the first selected client.
    ''' </summary>
    Private Sub ToolStripMenuItem80_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem80.Click
        Dim U As User = FirstSelected()
        If IsNothing(U) Then Exit Sub
        Dim G As Long = GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info(String.Join(ChrW(1), {"REFRESH_OMEGA_TV_CODE", CStr(G), CStr(U.Autorize.ShortGUID), CStr(U.Billing.OmegaTVUserID)}), G))
    End Sub

    ''' <summary>
    ''' The Smotreshka login of the first selected client, made anew.
    ''' </summary>
    Private Sub ToolStripMenuItem58_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem58.Click
        Dim U As User = FirstSelected()
        If Not IsNothing(U) Then SVC_Connector.CMD_Stack.Add("RESET_SMOTRESHKA_LOGIN" & ChrW(1) & U.Autorize.ShortGUID)
    End Sub
#End Region
End Class
