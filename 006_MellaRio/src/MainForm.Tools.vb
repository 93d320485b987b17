Imports System.IO
Imports System.Text

' The main window's tool strips (TopInformer and its drop-downs, the bottom status strip), the tray
' menu, the filter panel and the client list's own events. Both consoles build this piece.
Partial Friend Class MainForm
    Inherits Form

#Region "The lists window (GRPForm) and the logs"
    ''' <summary>
    ''' The lists window on one of its tabs: 0 groups, 1 tariffs, 2 services, 3 IP ranges, 4 SMS
    ''' cards, 5 scripts.
    ''' </summary>
    Friend Sub ShowLists(Tab As Integer)
        OpenWindow(Function()
                       Dim F As New GRPForm
                       F.TabControl1.SelectedIndex = Tab
                       Return F
                   End Function)
    End Sub

    Private Sub ГруппыToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ГруппыToolStripMenuItem1.Click
        ShowLists(0)
    End Sub

    Private Sub ГруппыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ГруппыToolStripMenuItem.Click, ToolStripSplitButton1_777.ButtonClick
        ShowLists(1)
    End Sub

    Private Sub EckeubToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EckeubToolStripMenuItem.Click
        ShowLists(2)
    End Sub

    Private Sub IPДиапазоныToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IPДиапазоныToolStripMenuItem.Click
        ShowLists(3)
    End Sub

    Private Sub SMSкартыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SMSкартыToolStripMenuItem.Click
        ShowLists(4)
    End Sub

    Private Sub СкриптыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СкриптыToolStripMenuItem.Click
        ShowLists(5)
    End Sub

    Private Sub УдалённыйКлиентыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles УдалённыйКлиентыToolStripMenuItem.Click
        Call New RemovedClients().Show()
    End Sub

    ''' <summary>
    ''' The logs of the clients' addresses, connections and logons, for the selected clients (all
    ''' clients when none is selected).
    ''' </summary>
    Private Sub ЛогВыданныхКлиентуIPToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЛогВыданныхКлиентуIPToolStripMenuItem.Click
        Dim F As New IPLog
        F.LinkedUsers.AddRange(GetSelectedUsers())
        F.Show()
    End Sub

    Private Sub ЛогВыходаКлиентовОнлайнToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЛогВыходаКлиентовОнлайнToolStripMenuItem.Click, ToolStripMenuItem30.Click
        Dim F As New ConnectionLog
        F.LinkedUsers.AddRange(GetSelectedUsers())
        F.Show()
    End Sub

    Private Sub ЛогАвторизацииКлиентовИКассировToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЛогАвторизацииКлиентовИКассировToolStripMenuItem.Click
        Dim F As New AuthLog
        F.LinkedUsers.AddRange(GetSelectedUsers())
        F.Show()
    End Sub

    ''' <summary>
    ''' The payments no client was found for (`unknown_payments`): their window.
    ''' </summary>
    Private Sub НеопознанныеПлатежиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НеопознанныеПлатежиToolStripMenuItem.Click, LostPayments_777.Click
        Call New UnknownPayments().Show()
    End Sub

    ''' <summary>
    ''' The SMS sending schedule.
    ''' </summary>
    Private Sub ПланировщикРассылкиToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПланировщикРассылкиToolStripMenuItem.Click
        If IsNothing(MySmsSheludel) OrElse MySmsSheludel.IsDisposed Then MySmsSheludel = New SMS_Sheduler
        MySmsSheludel.Show()
        MySmsSheludel.Activate()
    End Sub

    ''' <summary>
    ''' The log of sent SMS, e-mails and agent messages.
    ''' </summary>
    Private Sub ЭToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЭToolStripMenuItem.Click, ЛогОтправленныхСообщенийToolStripMenuItem.Click
        Call New SMSstat().Show()
    End Sub

    ''' <summary>
    ''' The SMS tool button itself: the SMS settings (gateways, texts, sending hours).
    ''' </summary>
    Private Sub SendSMSmenuTop_ButtonClick(sender As Object, e As EventArgs) Handles SendSMSmenuTop.ButtonClick
        Call New SMSConfig().Show()
    End Sub
#End Region

#Region "Services of the program: routers, database, import and export"
    ''' <summary>
    ''' Every router is read again (its connection marked to be synchronised).
    ''' </summary>
    Private Sub ПеречитатьMikrotikToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПеречитатьMikrotikToolStripMenuItem.Click
        For Each MT As Settings.Connection In MyParams.ConnectParams
            MT.NeedToSync = True
        Next
    End Sub

    Private Sub ДиагностикаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ДиагностикаToolStripMenuItem.Click
        DiagnoseRouters()
    End Sub

    Private Sub ПерезагрузитьMikroTikToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПерезагрузитьMikroTikToolStripMenuItem.Click
        RebootRouters()
    End Sub

    ''' <summary>
    ''' A desktop shortcut that starts the remote console connected at once (/CONNECT with the
    ''' server, login and password encrypted, as RestartMeAsAdmin passes them), made through the
    ''' Windows shell (WScript.Shell).
    ''' </summary>
    Private Sub СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СоздатьЯрлыкДляЗапускаMikroREMOTEБезПароляToolStripMenuItem.Click
        Try
            Dim Exe As String = "", Server As String = "", Login As String = "", Password As String = ""
            GetConsoleStart(Exe, Server, Login, Password)
            Dim Sh As Object = CreateObject("WScript.Shell")
            Dim Lnk As Object = Sh.CreateShortcut(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), Path.GetFileNameWithoutExtension(Exe) & ".lnk"))
            Lnk.TargetPath = Exe
            Lnk.Arguments = "/CONNECT " & GetHEHstringFromByteArray(New Crypto().EncryptBinary4(Server & "||" & Login & "||" & Password))
            Lnk.Save()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The database's tables brought to this version's schema.
    ''' </summary>
    Private Sub ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ОбновлениеБдПриПереходеНаНовуюВерсиюMikroBILLToolStripMenuItem.Click
        UpdateDatabase()
    End Sub

    ''' <summary>
    ''' The clients of the list (its rows, selected or all) to a text file, one a line: the columns
    ''' and separator chosen in the text export window (ColumnsToExport, ExportDataSerarationChar),
    ''' which "copy client info" copies too.
    ''' </summary>
    Private Sub ВыгрузкаВТекстовыйФайлToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ВыгрузкаВТекстовыйФайлToolStripMenuItem.Click
        Try
            Using P As New TXTDataExportParams
                If P.ShowDialog <> DialogResult.OK Then Exit Sub
            End Using
            If UsersList.SelectedIndices.Count = 0 Then
                For i As Integer = 0 To UsersList.VirtualListSize - 1
                    UsersList.SelectedIndices.Add(i)
                Next
            End If
            Using SFD As New SaveFileDialog With {.Filter = Strings(185)}
                If SFD.ShowDialog <> DialogResult.OK Then Exit Sub
                File.WriteAllText(SFD.FileName, ExportUsrData(GetSelectedUsers().ToArray), Encoding.UTF8)
            End Using
            MsgBox(Strings(187), MsgBoxStyle.Information)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The selected clients (all when none is selected) to an XML file in the configuration's
    ''' form (/MikroBill_config/Users/UserItem), which the XML import reads.
    ''' </summary>
    Private Sub ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЭкспортироватьПользователейВXMLФайлMikroBILLToolStripMenuItem.Click
        Try
            Dim Usrs As List(Of User) = GetSelectedUsers()
            If Usrs.Count = 0 Then Usrs.AddRange(UsersArray)
            Using SFD As New SaveFileDialog With {.Filter = "XML|*.xml"}
                If SFD.ShowDialog <> DialogResult.OK Then Exit Sub
                Dim SB As New StringBuilder("<MikroBill_config><Users>")
                For Each U As User In Usrs
                    SB.Append(SLC3.GetUserXMLstring(U))
                Next
                SB.Append("</Users></MikroBill_config>")
                File.WriteAllText(SFD.FileName, SB.ToString, Encoding.UTF8)
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИмпортироватьПользователейИзXMLФайлаMikroBILLToolStripMenuItem.Click, ИмпортироватьОльзователейToolStripMenuItem.Click
        ImportClientsXML()
    End Sub

    ''' <summary>
    ''' Client data from a text file: the import columns chosen in the text import window
    ''' (ColumnsToImport) in each line, split by the window's separator (a tab when it is empty);
    ''' the client is found by its login (column 7) or contract (21), its balance (4) is set to the
    ''' value or, with the second balance option, the value is paid in. Payments import (AsPayments)
    ''' always pays it in.
    ''' </summary>
    Private Sub ImportFromTXT(AsPayments As Boolean)
        Try
            Using P As New TXTDataExportParams With {.NoDisableClient = True}
                If P.ShowDialog <> DialogResult.OK Then Exit Sub
            End Using
            Using OFD As New OpenFileDialog
                If OFD.ShowDialog <> DialogResult.OK Then Exit Sub
                Dim Columns As String() = MyParams.ColumnsToImport.Split("*"c)
                Dim Sep As String = If(MyParams.ImportDataSerarationChar.Length > 0, MyParams.ImportDataSerarationChar, vbTab)
                For Each Line As String In File.ReadAllLines(OFD.FileName)
                    Dim Fields As String() = Split(Line, Sep)
                    Dim Key As String = "", Balance As String = ""
                    For c As Integer = 0 To Math.Min(Columns.Length, Fields.Length) - 1
                        Select Case Columns(c)
                            Case "7", "21" : Key = Fields(c).Trim
                            Case "4" : Balance = Fields(c).Trim.Replace(BadDecimalSeparator, GoodDecimalSeparator)
                        End Select
                    Next
                    Dim U As User = UsersArray.Find(Function(X) Key.Length > 0 AndAlso (X.Autorize.Login = Key Or X.PersonalInfo.Contract = Key))
                    If IsNothing(U) Or Not IsNumeric(Balance) Then Continue For
                    If AsPayments Or MyParams.BallanceImportType Then
                        AddCash(U, CDec(Balance), False, False, OFD.FileName, False)
                    Else
                        SetCash(U, CDec(Balance), True)
                    End If
                Next
            End Using
            UsersList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИмпортДанныхИзТекстовогоФайлаToolStripMenuItem.Click
        ImportFromTXT(False)
    End Sub

    Private Sub ИмпортПлатежейToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИмпортПлатежейToolStripMenuItem.Click
        ImportFromTXT(True)
    End Sub
#End Region

#Region "Activation"
    ''' <summary>
    ''' The activation button shows while the program is not activated.
    ''' </summary>
    Private Sub ActivationTimer_Tick(sender As Object, e As EventArgs) Handles ActivationTimer.Tick
        Try
            If Not IsHandleCreated Then Exit Sub
            Dim NotActivated As Boolean = Not MyParams.Activation.NoProblem
            BeginInvoke(Sub() ActivateProgramBTN_777.Visible = NotActivated)
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The program's device ID to the clipboard (for the activation request).
    ''' </summary>
    Private Sub ID_Menu1_Click(sender As Object, e As EventArgs) Handles ID_Menu1.Click
        CopyToClipboard(ID_Menu0.Text)
    End Sub

    ''' <summary>
    ''' The activation checked again with the licence server now.
    ''' </summary>
    Private Sub ПроверитьАктивациюОнлайнToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПроверитьАктивациюОнлайнToolStripMenuItem.Click
        SVC_Connector.CMD_Stack.Add("RECHECK_ACTIVATION")
    End Sub
#End Region

#Region "The tray menu"
    Private Sub LockMenu_Click(sender As Object, e As EventArgs) Handles LockMenu.Click
        LockConsole()
    End Sub

    ''' <summary>
    ''' The informer window, shown or closed.
    ''' </summary>
    Private Sub ИнформерToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ИнформерToolStripMenuItem.Click, Inform.Click
        If IsNothing(MyInformer) OrElse MyInformer.IsDisposed Then
            MyInformer = New InfoFRM
            MyInformer.Show()
        Else
            MyInformer.Close()
        End If
        ИнформерToolStripMenuItem.Checked = Not MyInformer.IsDisposed
        Inform.Checked = ИнформерToolStripMenuItem.Checked
    End Sub

    Private Sub КассирыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles КассирыToolStripMenuItem.Click
        ShowCashiers()
    End Sub

    Private Sub ДополнительноToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ДополнительноToolStripMenuItem2.Click, НастройкиToolStripMenuItem.Click
        ShowSettings()
    End Sub
#End Region

#Region "The status strip"
    ''' <summary>
    ''' The colour legend of the client states, shown or hidden.
    ''' </summary>
    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        ShowColorLegend = Not ShowColorLegend
        For Each L As ToolStripItem In New ToolStripItem() {Label0, InEnabledColor, ToolStripLabel4, InDisabledColor, InStopLabel, InStopedColor, InCreditLabel, InCreditColor, InTurboLabel, InTurboColor}
            L.Visible = ShowColorLegend
        Next
    End Sub

    ''' <summary>
    ''' The legend's colour marks, each painted in the row colour of its client state.
    ''' </summary>
    Private Sub LegendColor_Paint(sender As Object, e As PaintEventArgs) Handles InEnabledColor.Paint, InDisabledColor.Paint, InStopedColor.Paint, InCreditColor.Paint, InTurboColor.Paint
        Dim C As Color = Enabled_User_color
        Select Case True
            Case sender Is InDisabledColor : C = Disabled_User_color
            Case sender Is InStopedColor : C = Stoped_User_color
            Case sender Is InCreditColor : C = Credit_User_color
            Case sender Is InTurboColor : C = Turbo_User_color
        End Select
        Using B As New SolidBrush(C)
            e.Graphics.FillRectangle(B, 2, 2, CType(sender, ToolStripItem).Width - 4, CType(sender, ToolStripItem).Height - 4)
        End Using
    End Sub

    ''' <summary>
    ''' The clients with a promised payment (the legend's credit label).
    ''' </summary>
    Private Sub InCreditLabel_Click(sender As Object, e As EventArgs) Handles InCreditLabel.Click
        FilterData.WithDelauedFee = Not FilterData.WithDelauedFee
        RefreshList()
    End Sub

    ''' <summary>
    ''' The count of all clients: the filter cleared; the stopped clients' count: only those.
    ''' </summary>
    Private Sub Status0_Click(sender As Object, e As EventArgs) Handles Status0.Click
        ClearFilter_Click(sender, e)
    End Sub

    Private Sub Status1_Click(sender As Object, e As EventArgs) Handles Status1.Click
        FilterData.Stopped = Not FilterData.Stopped
        RefreshList()
    End Sub

    ''' <summary>
    ''' An alert of the status strip (NetFlow, SMS, database, configuration or web save, blocked and
    ''' allowed hosts, disk space, web cabinet): its text is shown and the alert hidden.
    ''' </summary>
    Private Sub Alert_Click(sender As Object, e As EventArgs) Handles ErrorWithNetFlow.Click, ErrorWithSMS.Click, ErrorWithDB.Click, SaveCFG_Error_Label.Click, SaveWEB_Error.Click, GoodHostError.Click, BadHostError.Click, storage_bad.Click, WEB_ALLERT.Click, WEB_ALLERT2.Click, BG_Action_Info.Click
        Dim Item As ToolStripItem = sender
        Dim Msg As String = Item.ToolTipText
        If Not Item Is BG_Action_Info Then Item.Visible = False
        GetYesOrNo(Msg, "", MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' A right click on the background job's mark stops the job.
    ''' </summary>
    Private Sub BG_Action_Info_MouseDown(sender As Object, e As MouseEventArgs) Handles BG_Action_Info.MouseDown
        If e.Button = MouseButtons.Right Then BreakCreation = True
    End Sub

    ''' <summary>
    ''' The connection's state: its menu.
    ''' </summary>
    Private Sub ConnectStatus2_Click(sender As Object, e As EventArgs) Handles ConnectStatus2.Click
        ConnectStatus2.ShowDropDown()
    End Sub
#End Region

#Region "The filter panel and the list's view"
    ''' <summary>
    ''' When the client list was last filtered; the server's new client list sets it a minute back.
    ''' </summary>
    Friend Property FilterTime As Date
        Get
            Return _FilterTime
        End Get
        Set(value As Date)
            _FilterTime = value
        End Set
    End Property

    ''' <summary>
    ''' The list is filled again at the next tick of the window's timer.
    ''' </summary>
    Friend Sub RefreshList()
        ForceRefillList = True
        UsersList.Refresh()
    End Sub

    ''' <summary>
    ''' Shows a menu window and waits until it hides (it hides itself on a click outside, as a menu
    ''' does), then disposes of it. The tool strip lets the mouse go first: under Mono it holds it
    ''' while its button's click runs, and the menu's first click went to the tool strip.
    ''' </summary>
    Friend Sub RunMenu(Menu As MenuForm)
        TopInformer.Capture = False
        Menu.Show()
        Do While Menu.Visible
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        Menu.Dispose()
    End Sub

    ''' <summary>
    ''' The filter panel: the tariffs, groups, accounts, services, routers and conditions
    ''' (GetFilterElements) ticked in the menu make the filter (FilterData) the list is filled by.
    ''' </summary>
    Private Sub ToolStripDropDownButton2_777_Click(sender As Object, e As EventArgs) Handles ToolStripDropDownButton2_777.Click
        Try
            Dim Menu As New MenuForm
            Menu.BackLink = Me
            Menu.ConfigureFilter.Tag = 1
            Dim Items As List(Of ListViewItem) = GetFilterElements(False, Menu)
            Menu.Items.AddRange(Items)
            Menu.MenuList.SmallImageList = SmallImageList
            Menu.ProcessSize(False)
            RunMenu(Menu)
            SetFilterData(Items)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The filter from the ticked items of the filter panel (their Tag tells their kind).
    ''' </summary>
    Friend Sub SetFilterData(Items As List(Of ListViewItem))
        Dim F As New Core.FilterInfo
        For Each I As ListViewItem In Items.Where(Function(X) X.Checked)
            Select Case CStr(I.Tag)
                Case "tarif" : F.Tarifs.AddRange(MyParams.Tarifs.Where(Function(T) T.Name = I.Text Or "[" & Strings(1099) & "]" = I.Text And T Is NullTarif).Select(Function(T) T.GUID))
                Case "group" : F.Groups.AddRange(MyParams.Groups.Where(Function(G) G.Name = I.Text).Select(Function(G) G.GUID))
                Case "groupacc" : F.GroupsAcc.AddRange(MyParams.MoneyAccounts.Where(Function(A) A.Name = I.Text).Select(Function(A) A.GUID))
                Case "service" : F.Services.AddRange(MyParams.ClientServices.Where(Function(S) S.Name = I.Text).Select(Function(S) S.GUID))
                Case "tik" : F.Connections.AddRange(Enumerable.Range(0, MyParams.ConnectParams.Count).Where(Function(c) I.Text.StartsWith(MyParams.ConnectParams(c).ConnectionName)))
                Case "archive" : F.Archive = True
                Case "WithTurbo" : F.WithTurbo = True
                Case "WithDelauedFee" : F.WithDelauedFee = True
                Case "WithDelauedFeeAuto" : F.WithDelauedFeeAuto = True
                Case "WithPersFee" : F.WithPersonalFee = True
                Case "WithPersCredit" : F.WithPersonalCredit = True
                Case "WithPersSpeedLimit" : F.WithPersSpeedLimit = True
                Case "master" : F.Masters = True
                Case "reserved" : F.Reserved = True
                Case "stopped" : F.Stopped = True
                Case "lastusers" : F.LastUsers = True
            End Select
        Next
        FilterData = F
        RefreshList()
    End Sub

    ''' <summary>
    ''' The filter panel and the filter box cleared.
    ''' </summary>
    Private Sub ClearFilter_Click(sender As Object, e As EventArgs) Handles ClearFilter.Click
        Filter_777.Text = ""
        SetFilterData(New List(Of ListViewItem))
    End Sub

    Private Sub ClearFilter_MouseDown(sender As Object, e As MouseEventArgs) Handles ClearFilter.MouseDown
        FilterDownTime = Now
    End Sub

    ''' <summary>
    ''' The filter box cleared.
    ''' </summary>
    Private Sub ClearFilter2_Click(sender As Object, e As EventArgs) Handles ClearFilter2.Click
        Filter_777.Text = ""
        RefreshList()
    End Sub

    ''' <summary>
    ''' Which filters the panel offers, and in what order.
    ''' </summary>
    Private Sub ConfigureFilter_Click(sender As Object, e As EventArgs) Handles ConfigureFilter.Click
        ConfigureFilters()
    End Sub

    ''' <summary>
    ''' The panel's conditions combined: all of them (AND) or any (OR).
    ''' </summary>
    Private Sub CondAnd_Click(sender As Object, e As EventArgs) Handles CondAnd.Click
        CondAnd.Checked = True
        CondOr.Checked = False
    End Sub

    Private Sub CondOr_Click(sender As Object, e As EventArgs) Handles CondOr.Click
        CondOr.Checked = True
        CondAnd.Checked = False
    End Sub

    ''' <summary>
    ''' The panel's conditions inverted (NOT): the clients they do not accept.
    ''' </summary>
    Private Sub NotEq_Click(sender As Object, e As EventArgs) Handles NotEq.Click
        NotEq.Checked = Not NotEq.Checked
    End Sub

    Private Sub Logic_CheckedChanged(sender As Object, e As EventArgs) Handles CondAnd.CheckedChanged, CondOr.CheckedChanged, NotEq.CheckedChanged
        RefreshList()
    End Sub

    ''' <summary>
    ''' The view options of the list: the clients it hides and those it marks.
    ''' </summary>
    Private Sub ViewOption_Click(sender As Object, e As EventArgs) Handles СкрыватьАрхивныхКлиентовToolStripMenuItem.Click, СкрыватьЗарезервированныхКлиентовToolStripMenuItem.Click, ToolStripMenuItem9.Click, ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem.Click, СкрыватьОстановленныхToolStripMenuItem.Click, СкрыватьНеавторизToolStripMenuItem.Click, СкрыватьнеактивныхToolStripMenuItem.Click
        Dim Item As ToolStripMenuItem = sender
        Item.Checked = Not Item.Checked
        With MyParams.UsersListProperties
            Select Case True
                Case Item Is СкрыватьАрхивныхКлиентовToolStripMenuItem : .ShowArchived = Not Item.Checked
                Case Item Is СкрыватьЗарезервированныхКлиентовToolStripMenuItem : .HideReserved = Item.Checked
                Case Item Is ToolStripMenuItem9 : .ShowWhoIsTurbo = Item.Checked
                Case Item Is ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem : .ShowWhoInDelayedPay = Item.Checked
                Case Item Is СкрыватьОстановленныхToolStripMenuItem : .ShowStoped = Not Item.Checked
                Case Item Is СкрыватьНеавторизToolStripMenuItem : .ShowUnautorized = Not Item.Checked
                Case Else : .ShowUnactived = Not Item.Checked
            End Select
        End With
        RefreshList()
    End Sub

    Private Sub ToolStripDropDownButton1_777_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButton1_777.DropDownOpening
        With MyParams.UsersListProperties
            СкрыватьАрхивныхКлиентовToolStripMenuItem.Checked = Not .ShowArchived
            СкрыватьЗарезервированныхКлиентовToolStripMenuItem.Checked = .HideReserved
            ToolStripMenuItem9.Checked = .ShowWhoIsTurbo
            ВыделятьКтоВРежимеОтложеннйПлатёжToolStripMenuItem.Checked = .ShowWhoInDelayedPay
            СкрыватьОстановленныхToolStripMenuItem.Checked = Not .ShowStoped
            СкрыватьНеавторизToolStripMenuItem.Checked = Not .ShowUnautorized
            СкрыватьнеактивныхToolStripMenuItem.Checked = Not .ShowUnactived
        End With
    End Sub

    ''' <summary>
    ''' The refresh button: the list filled again.
    ''' </summary>
    Private Sub Ref_777_Click(sender As Object, e As EventArgs) Handles Ref_777.Click
        RefreshList()
    End Sub

    ''' <summary>
    ''' Any move of the mouse over the window's strips and list counts as the operator's activity.
    ''' </summary>
    Private Sub Activity_MouseMove(sender As Object, e As EventArgs) Handles TopInformer.MouseMove, Logic_777.MouseMove, ToolStripDropDownButton2_777.MouseMove, StopBTN.MouseMove, UsersList.MouseMove
        LastMouseMove = Now
    End Sub

    ''' <summary>
    ''' The address column without country, region and city, or in full.
    ''' </summary>
    Private Sub СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem.Click
        MyParams.ShortAddressType = Not MyParams.ShortAddressType
        UsersList.Refresh()
    End Sub

    Private Sub ShortAddressContext_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles ShortAddressContext.Opening
        СкрыватьВАдресеСтрануОбластьИГородToolStripMenuItem.Checked = MyParams.ShortAddressType
    End Sub

    ''' <summary>
    ''' The rows of the clients with several addresses, opened or folded, all at once.
    ''' </summary>
    Private Sub Roll_Click(sender As Object, e As EventArgs) Handles РазвернутьВсеЭлементыToolStripMenuItem.Click, СвернутьВсеЭлементыToolStripMenuItem.Click
        Dim Open As Boolean = sender Is РазвернутьВсеЭлементыToolStripMenuItem
        For Each U As User In UsersArray
            U.ActiveState.DetailViewEnabled = Open And U.Autorize.IP_MAC.Count > 1
        Next
        RefreshList()
    End Sub
#End Region

#Region "The traffic column's menus"
    ''' <summary>
    ''' The traffic column's menu: what it sorts by (the day's, month's or all traffic, incoming
    ''' or outgoing) and which counters it shows.
    ''' </summary>
    Private Sub SortTrafMenu_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles SortTrafMenu.Opening
        СуточныйToolStripMenuItem.Checked = MyParams.TrafSortColumn = 0
        МесячныйToolStripMenuItem.Checked = MyParams.TrafSortColumn = 1
        ВесьToolStripMenuItem.Checked = MyParams.TrafSortColumn = 2
        ВходящийToolStripMenuItem.Checked = Not MyParams.TrafSortDirection
        ЗаДеньToolStripMenuItem1.Checked = MyParams.ShowDayTraffic
        ЗаМесяцToolStripMenuItem1.Checked = MyParams.ShowMonthTraffic
        ВесьToolStripMenuItem1.Checked = MyParams.ShowAllTraffic
        ИсходящийToolStripMenuItem.Checked = MyParams.ShowOutTraffic
    End Sub

    Private Sub TrafSort_Click(sender As Object, e As EventArgs) Handles СуточныйToolStripMenuItem.Click, МесячныйToolStripMenuItem.Click, ВесьToolStripMenuItem.Click, ВходящийToolStripMenuItem.Click
        If sender Is ВходящийToolStripMenuItem Then
            MyParams.TrafSortDirection = Not MyParams.TrafSortDirection
        Else
            MyParams.TrafSortColumn = If(sender Is СуточныйToolStripMenuItem, 0, If(sender Is МесячныйToolStripMenuItem, 1, 2))
        End If
    End Sub

    Private Sub TrafShow_Click(sender As Object, e As EventArgs) Handles ЗаДеньToolStripMenuItem1.Click, ЗаМесяцToolStripMenuItem1.Click, ВесьToolStripMenuItem1.Click, ИсходящийToolStripMenuItem.Click
        Select Case True
            Case sender Is ЗаДеньToolStripMenuItem1 : MyParams.ShowDayTraffic = Not MyParams.ShowDayTraffic
            Case sender Is ЗаМесяцToolStripMenuItem1 : MyParams.ShowMonthTraffic = Not MyParams.ShowMonthTraffic
            Case sender Is ВесьToolStripMenuItem1 : MyParams.ShowAllTraffic = Not MyParams.ShowAllTraffic
            Case Else : MyParams.ShowOutTraffic = Not MyParams.ShowOutTraffic
        End Select
    End Sub

    Private Sub SortTrafMenu_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles SortTrafMenu.Closing
        RefreshList()
    End Sub

    ''' <summary>
    ''' The bonus traffic column's menu: what it sorts by and which counters it shows.
    ''' </summary>
    Private Sub SortTrafMenu2_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles SortTrafMenu2.Opening
        ToolStripMenuItem45.Checked = MyParams.TrafBonusSortColumn = 0
        ToolStripMenuItem46.Checked = MyParams.TrafBonusSortColumn = 1
        ToolStripMenuItem48.Checked = MyParams.TrafBonusSortColumn = 2
        ToolStripMenuItem51.Checked = MyParams.ShowDayTraffic
        ToolStripMenuItem52.Checked = MyParams.ShowMonthTraffic
        ToolStripMenuItem54.Checked = MyParams.ShowOutTraffic
    End Sub

    Private Sub BonusTraf_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem45.Click, ToolStripMenuItem46.Click, ToolStripMenuItem48.Click, ToolStripMenuItem51.Click, ToolStripMenuItem52.Click, ToolStripMenuItem54.Click
        Select Case True
            Case sender Is ToolStripMenuItem45 : MyParams.TrafBonusSortColumn = 0
            Case sender Is ToolStripMenuItem46 : MyParams.TrafBonusSortColumn = 1
            Case sender Is ToolStripMenuItem48 : MyParams.TrafBonusSortColumn = 2
            Case sender Is ToolStripMenuItem51 : MyParams.ShowDayTraffic = Not MyParams.ShowDayTraffic
            Case sender Is ToolStripMenuItem52 : MyParams.ShowMonthTraffic = Not MyParams.ShowMonthTraffic
            Case Else : MyParams.ShowOutTraffic = Not MyParams.ShowOutTraffic
        End Select
        RefreshList()
    End Sub
#End Region

#Region "The tool strip's and the menus' own events"
    ''' <summary>
    ''' Which buttons the tool strip shows (the buttons' list, ticked where shown).
    ''' </summary>
    Private Sub НастроитьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НастроитьToolStripMenuItem.Click
        Try
            Dim Buttons As List(Of ToolStripItem) = TopInformer.Items.OfType(Of ToolStripItem).Where(Function(B) Not TypeOf B Is ToolStripSeparator And B.Image IsNot Nothing).ToList
            Dim Items As List(Of ListViewItem) = Buttons.Select(Function(B) New ListViewItem(If(B.ToolTipText, B.Name)) With {.Checked = B.Visible, .Tag = B}).ToList
            Dim Menu As New MenuForm
            Menu.BackLink = Me
            Menu.Items.AddRange(Items)
            Menu.ProcessSize(False)
            RunMenu(Menu)
            For Each I As ListViewItem In Items
                CType(I.Tag, ToolStripItem).Visible = I.Checked
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub ToolsContext_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles ToolsContext.Opening
        НастроитьToolStripMenuItem.Enabled = CheckPermission(CashierPermission.Administration)
    End Sub

    ''' <summary>
    ''' The list takes the keyboard again when its menu closes.
    ''' </summary>
    Private Sub ContextMenuStrip1_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles ContextMenuStrip1.Closing
        UsersList.Focus()
    End Sub

    Private Sub ContextMenuStrip2_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
        e.Cancel = ContextMenuStrip2.Items.Count = 0
    End Sub

    ''' <summary>
    ''' The quick commands' window (the settings of the shortcuts), and the print templates'.
    ''' </summary>
    Private Sub НастроитьБыстрыеКомандыToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles НастроитьБыстрыеКомандыToolStripMenuItem.Click, НастройкиToolStripMenuItem1.Click
        ShowSettings()
    End Sub
#End Region

#Region "The client list's own events"
    Private Sub UsersList_Enter(sender As Object, e As EventArgs) Handles UsersList.Enter, UsersList.GotFocus
        isListViewFocused = True
        UsersList.Invalidate()
    End Sub

    Private Sub UsersList_Leave(sender As Object, e As EventArgs) Handles UsersList.Leave, UsersList.LostFocus
        isListViewFocused = False
        UsersList.Invalidate()
    End Sub

    ''' <summary>
    ''' Enter opens the selected clients' card, Delete removes them, Ctrl+A selects every row,
    ''' F5 fills the list again; the arrows and Ctrl are remembered while held.
    ''' </summary>
    Private Sub UsersList_KeyDown(sender As Object, e As KeyEventArgs) Handles UsersList.KeyDown
        Try
            CtrlDown = e.Control
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown
                    ArrowPressed = True
                Case Keys.Enter
                    EditUSR(GetSelectedIndexes())
                Case Keys.Delete
                    RemoveClientMenu.PerformClick()
                Case Keys.F5
                    RefreshList()
                Case Keys.A
                    If e.Control Then
                        For i As Integer = 0 To UsersList.VirtualListSize - 1
                            UsersList.SelectedIndices.Add(i)
                        Next
                    End If
            End Select
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    Private Sub UsersList_KeyUp(sender As Object, e As KeyEventArgs) Handles UsersList.KeyUp
        CtrlDown = e.Control
        ArrowPressed = False
    End Sub

    ''' <summary>
    ''' A double click opens the client's card; the left button is remembered while held.
    ''' </summary>
    Private Sub UsersList_MouseDown(sender As Object, e As MouseEventArgs) Handles UsersList.MouseDown
        MB1Down = e.Button = MouseButtons.Left
        If e.Button = MouseButtons.Left And e.Clicks = 2 Then EditUSR(GetSelectedIndexes())
    End Sub
#End Region

End Class
