Imports System.Xml
Imports SQL = MellaRio.ZentaLia.SQL

' The console's helpers of the client states it receives (UsrParamsParse), of the time-billing
' schedules of its tariff and client windows, and of the input boxes of the client window.
Partial Module Core

    ''' <summary>
    ''' The field separator of a client state record (the server's SaveLoadCore2.GetUsersStates).
    ''' </summary>
    Friend Const DVD As Char = ChrW(3)

    ''' <summary>
    ''' Set once the first full client list is loaded and the main list was refilled for it.
    ''' </summary>
    Friend RefreshedListAfterLoad As Boolean

    ''' <summary>
    ''' When the main list was last asked to refill while clients were still arriving.
    ''' </summary>
    Friend PrevListRef As Date = Date.MinValue

    ''' <summary>
    ''' The windows' translation and the old-record lists of the configuration reader.
    ''' </summary>
    Friend SLC As New SaveLoadCore

    Partial Class UsrParamsParse
        ''' <summary>
        ''' Client state nodes ("UserStateItem" attribute) for ProcessUsersStates.
        ''' </summary>
        Friend USR_States_Node_Ext As New List(Of XmlNode)
        ''' <summary>
        ''' Client state records for ProcessUsersStates2.
        ''' </summary>
        Friend USR_States_Str_Ext As New List(Of String)
    End Class

    ''' <summary>
    ''' True for a client this console has just edited (RecentlyEdited): the first state of it that
    ''' arrives after the edit is skipped, so it does not undo the edit in the list, and the client
    ''' leaves RecentlyEdited.
    ''' </summary>
    Friend Function CheckRecentlyUser(GUID As Long) As Boolean
        SyncLock RecentlyLock
            Dim Ind As Integer = RecentlyEdited.FindIndex(Function(R) R.GUID = GUID)
            If Ind < 0 Then Return False
            RecentlyEdited.RemoveAt(Ind)
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' How long a session has run since Start (UTC, IP_MAC_Info.PPP_Uptime): "hh:mm:ss", with the
    ''' days in front ("2.03:04:05") once there are any.
    ''' </summary>
    Friend Function UptimeToString(Start As Date) As String
        Dim T As TimeSpan = Now.ToUniversalTime - Start
        If T.Ticks < 0 Then T = TimeSpan.Zero
        Return If(T.Days > 0, T.Days & ".", "") & T.ToString("hh\:mm\:ss")
    End Function

    Private Function IsWeekGrid(Grid As Array) As Boolean
        Return Not IsNothing(Grid) AndAlso Grid.Rank = 2 AndAlso Grid.GetLength(0) = 7 AndAlso Grid.GetLength(1) = 24
    End Function

    ''' <summary>
    ''' Fills the week grids of a time-billing schedule (day 0 = Monday to 6 = Sunday, by 24 hours)
    ''' from its rows ("HH:00  --  HH:00||rx||tx||priority||comment||id||access||day"): an hour in
    ''' a row's range (start inclusive, end exclusive) on the row's day, or on every day for a row
    ''' without one, takes the row's values and is marked used; a row without the access field
    ''' allows access. Other hours keep their speeds, and their priority is 8, or 1 in price mode
    ''' (KeepPriority keeps a priority already set).
    ''' </summary>
    Friend Sub TimeBill(TimeBillingData As String(), ByRef TopRx24h As Single(,), ByRef TopTx24h As Single(,), ByRef Priority24h As Single(,), ByRef Comment24h As String(,), ByRef Useds As Boolean(,), ByRef Access As Boolean(,), Optional PriceMode As Boolean = False, Optional KeepPriority As Boolean = False)
        Try
            If Not IsWeekGrid(TopRx24h) Then TopRx24h = New Single(6, 23) {}
            If Not IsWeekGrid(TopTx24h) Then TopTx24h = New Single(6, 23) {}
            If Not IsWeekGrid(Priority24h) Then Priority24h = New Single(6, 23) {}
            If Not IsWeekGrid(Comment24h) Then Comment24h = New String(6, 23) {}
            If Not IsWeekGrid(Access) Then Access = New Boolean(6, 23) {}
            Useds = New Boolean(6, 23) {}
            For d = 0 To 6
                For h = 0 To 23
                    If Not KeepPriority Or Priority24h(d, h) = 0 Then Priority24h(d, h) = If(PriceMode, 1, 8)
                Next
            Next
            If IsNothing(TimeBillingData) Then Exit Sub
            For Each Row As String In TimeBillingData
                If IsNothing(Row) OrElse Row.Length <= 7 Then Continue For
                Dim Params() As String = Split(Row, "||")
                Dim Range As String() = Split(Params(0), "  --  ")
                If Range.Length < 2 Or Params.Length < 5 Then Continue For
                Dim t1 As Integer = CInt(Split(Range(0), ":")(0))
                Dim t2 As Integer = CInt(Split(Range(1), ":")(0))
                Dim Acc As Boolean = True
                If Params.Length > 6 AndAlso Params(6).Length > 0 Then Acc = CBool(Params(6))
                Dim d1 As Integer = 0, d2 As Integer = 6
                If Params.Length > 7 AndAlso IsNumeric(Params(7)) Then d1 = CInt(Params(7)) : d2 = d1
                For d = Math.Max(0, d1) To Math.Min(6, d2)
                    For h = Math.Max(0, t1) To Math.Min(24, t2) - 1
                        TopRx24h(d, h) = CSng(Params(1).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        TopTx24h(d, h) = CSng(Params(2).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        Priority24h(d, h) = CSng(Params(3).Replace(BadDecimalSeparator, GoodDecimalSeparator))
                        Comment24h(d, h) = Params(4)
                        Access(d, h) = Acc
                        Useds(d, h) = True
                    Next
                Next
            Next
        Catch ex As Exception
            ErrorToLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A time-billing schedule from a window's time list (text: the range; columns: rx, tx,
    ''' priority or price, note; the group: the day; a red row: access denied), on top of the
    ''' given week grids of flat speeds.
    ''' </summary>
    Friend Function GetTimeBilling(TimeList As ListView, PriceMode As Boolean, TopRx24h As Single(,), TopTx24h As Single(,), Optional KeepPriority As Boolean = False) As User.TimeBillingInfo
        Dim Rows As New List(Of String)
        For Each Itm As ListViewItem In TimeList.Items
            Dim Row As New Text.StringBuilder(Itm.Text)
            For i = 1 To 4
                Row.Append("||").Append(If(Itm.SubItems.Count > i, Itm.SubItems(i).Text, ""))
            Next
            Row.Append("||").Append(If(IsNothing(Itm.Tag), GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}), CStr(Itm.Tag)))
            Row.Append("||").Append(Int(Itm.BackColor.ToArgb <> Color.FromArgb(255, 192, 192).ToArgb))
            Row.Append("||").Append(If(IsNothing(Itm.Group), "", CStr(TimeList.Groups.IndexOf(Itm.Group))))
            Rows.Add(Row.ToString)
        Next
        Dim Rx(,) As Single = If(IsNothing(TopRx24h), New Single(6, 23) {}, CType(TopRx24h.Clone, Single(,)))
        Dim Tx(,) As Single = If(IsNothing(TopTx24h), New Single(6, 23) {}, CType(TopTx24h.Clone, Single(,)))
        Dim TB As New User.TimeBillingInfo(Rx, Tx, New Single(6, 23) {}, Rows.ToArray, New Boolean(6, 23) {})
        TimeBill(TB.TimeBillingData, TB.TopRx24h, TB.TopTx24h, TB.Priority24h, TB.Comment24h, TB.Useds, TB.Access, PriceMode, KeepPriority)
        Return TB
    End Function

    ''' <summary>
    ''' The file attribute flags SHGetFileInfo takes.
    ''' </summary>
    Friend Enum FileAttributes As Integer
        FILE_ATTRIBUTE_NORMAL = &H80
    End Enum

    ''' <summary>
    ''' Keeps in an address box only what an address, a subnet or a range is written with: digits,
    ''' ".", "/" and "-" (as CheckMyIP lets them be typed).
    ''' </summary>
    Friend Sub CleanIP(Box As Control)
        Box.Text = New String(Box.Text.Where(Function(C) Char.IsDigit(C) Or ".-/".IndexOf(C) > -1).ToArray)
    End Sub

    ''' <summary>
    ''' Keeps in a MAC address box only the hexadecimal digits and the separators ":" and "-".
    ''' </summary>
    Friend Sub CleanMAC(Box As Control)
        Box.Text = New String(Box.Text.Where(Function(C) Uri.IsHexDigit(C) Or C = ":"c Or C = "-"c).ToArray)
    End Sub

    ''' <summary>
    ''' Drops from a name box the quote characters that CheckName does not let be typed.
    ''' </summary>
    Friend Sub CleanName(Box As Control)
        Box.Text = Box.Text.Replace("'", "").Replace("""", "")
    End Sub


    ''' <summary>
    ''' False when the cashier has hidden the element of this name (MyCashier.HideObjects holds
    ''' the hashes of the hidden elements' names, as ToolPanel does of its menu items).
    ''' </summary>
    Friend Function CheckHide(ObjectName As String) As Boolean
        Return MyCashier.HideObjects.IndexOf(GetInt64HashCode(ObjectName)) < 0
    End Function

    ''' <summary>
    ''' Colours a tariff name box: bad when empty or when another tariff has that name; the
    ''' tariff the window edits (ADD_Tarif.ParentTarifGUID) may keep its own.
    ''' </summary>
    Friend Sub CheckTarif(Box As Object)
        Dim T As String = Box.Text.Trim
        Dim Found As Settings.TarifInfo = If(T.Length = 0, Nothing, FindTarifIndex(T, False, Nothing))
        Dim Frm As ADD_Tarif = TryCast(Box.FindForm, ADD_Tarif)
        If Not IsNothing(Found) AndAlso Not IsNothing(Frm) AndAlso Found.GUID = Frm.ParentTarifGUID Then Found = Nothing
        Box.ForeColor = If(T.Length = 0 OrElse Not IsNothing(Found), Bad_Data_Color, Good_Data_Color)
    End Sub

    ''' <summary>
    ''' Asks the user to go on, with OK and Cancel; True for OK. Question is the caller's number of
    ''' the question (1: replace the file a field holds); the message table has no text for it.
    ''' </summary>
    Friend Function GetOkOrCancel(Question As Integer) As Boolean
        Return GetYesOrNo("", "", MsgBoxStyle.OkCancel)
    End Function

    ''' <summary>
    ''' A map field's value, "name (latitude;longitude)" as the map page answers it, as
    ''' {"latitude;longitude", "name"}; a value without brackets is all coordinates.
    ''' </summary>
    Friend Function GetCoordsFromField(Value As String) As String()
        Dim Open As Integer = Value.LastIndexOf("("c)
        Dim Close As Integer = Value.LastIndexOf(")"c)
        If Open < 0 Or Close < Open Then Return {Value.Trim, ""}
        Return {Value.Substring(Open + 1, Close - Open - 1).Trim, Value.Substring(0, Open).Trim}
    End Function

    ''' <summary>
    ''' The MAC address of this IP as the server reads it (its GET_MAC, for a client of USR's tariff
    ''' and group); "" when there is no answer. NoAlert keeps a failure out of the error window.
    ''' </summary>
    Friend Function GetMac(IP As String, USR As User, Optional NoAlert As Boolean = False) As String
        Try
            Dim Waiter As Long = GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
            Dim TarifGUID As Long = If(IsNothing(USR.Billing.Tarif), 0, USR.Billing.Tarif.GUID)
            Dim GroupGUID As Long = If(IsNothing(USR.Billing.Group), 0, USR.Billing.Group.GUID)
            SVC_Connector.CMD_Stack.Add("GET_MAC" & ChrW(1) & Waiter & ChrW(1) & IP.Trim & ChrW(1) & TarifGUID & ChrW(1) & GroupGUID)
            Dim Answer As ServiceConnector.WaiterInfo = GetWaiter(Waiter, True, True, 40, False)
            If Not IsNothing(Answer) AndAlso Answer.Res.Length > 2 Then Return Answer.Res(2)
        Catch ex As Exception
            ErrorToLog(ex, "", False, Not NoAlert)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Whether the client works at CurDate: enabled, within its start and stop dates (Date1,
    ''' Date2), not reserved, and with a balance and credit not below zero (and not blocked for
    ''' the lack of money), or else on a promised payment or friendly access.
    ''' </summary>
    Friend Function GetUserStatusON_NEW(Usr As User, CurDate As Date) As Boolean
        Try
            Dim d1 As Date = Date.MinValue, d2 As Date = Date.MaxValue
            If IsDate(Usr.Autorize.Date1) Then d1 = CDate(Usr.Autorize.Date1)
            If IsDate(Usr.Autorize.Date2) Then d2 = CDate(Usr.Autorize.Date2)
            If Not Usr.Autorize.Enabled Or CurDate < d1 Or CurDate > d2 Or IsReserving(Usr) Then Return False
            If Usr.Billing.Money + Usr.Billing.MyCredit >= 0 And Not Usr.Billing.BlockedWithNoMoney Then Return True
            Return IsPromisedPay(Usr) Or Usr.Billing.IsFriendlyAccess
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Tells the server this console's version (its digits, as the version checks here read it)
    ''' and cashier (its MY_VER); a server of another version answers where its console is.
    ''' </summary>
    Friend Sub SendTerminalParams()
        Try
            SVC_Connector.CMD_Stack.Add("MY_VER" & ChrW(1) & CInt(My.Application.Info.Version.ToString.Replace(".", "")) & ChrW(1) & MyCashier.CashierLogin)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the address parts (`toponyms`: id, name, level, parent) into MyParams.Toponyms in the
    ''' order of their ids (FindInToponymsByID searches them by halves): with Reload, or while none
    ''' are loaded. SQLobj is used when connected, else a connection of its own (closed after).
    ''' The console's callers give no address window (TP), level, node or options: those are not
    ''' read here.
    ''' </summary>
    Friend Sub ReadToponyms(TP As Toponyms, Level As Integer, SQLobj As SQL, Reload As Boolean, Option1 As Boolean, Option2 As Boolean, Node As Object, ByRef NowClosing As Boolean)
        Try
            If Not Reload AndAlso Not IsNothing(MyParams.Toponyms) AndAlso MyParams.Toponyms.Count > 0 Then Exit Sub
            Dim LoadedInternal As Boolean = IsNothing(SQLobj)
            If Not CheckDB(SQLobj, NowClosing) Then Exit Sub
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `id`,`name`,`type`,`parent` FROM `toponyms` ORDER BY `id`;", False)
            If Not IsNothing(Rows) Then
                Dim L As New List(Of Settings.ToponymsClass)
                For Each R In Rows
                    L.Add(New Settings.ToponymsClass(CLng(R(0)), If(IsDBNull(R(1)), "", CStr(R(1))), If(IsDBNull(R(2)), 0, CInt(R(2))), If(IsDBNull(R(3)), 0L, CLng(R(3)))))
                Next
                If IsNothing(MyParams.Toponyms) Then MyParams.Toponyms = New List(Of Settings.ToponymsClass)
                SyncLock MyParams.Toponyms
                    MyParams.Toponyms.Clear()
                    MyParams.Toponyms.AddRange(L)
                End SyncLock
            End If
            If LoadedInternal Then SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the LiqPay accounts (`liqpay_params`) into MyParams.Liqpays, through SQLobj or a
    ''' connection of its own (closed after).
    ''' </summary>
    Friend Sub ReadLiqpays(SQLobj As SQL, ByRef NowClosing As Boolean)
        Try
            Dim LoadedInternal As Boolean = IsNothing(SQLobj)
            If Not CheckDB(SQLobj, NowClosing) Then Exit Sub
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `guid`, `name`, `merchant_tel`, `key_1`, `key_2` FROM `liqpay_params`;", False)
            If Not IsNothing(Rows) Then
                If IsNothing(MyParams.Liqpays) Then MyParams.Liqpays = New List(Of Settings.LiqpayInfo)
                SyncLock MyParams.Liqpays
                    MyParams.Liqpays.Clear()
                    For Each R As Object() In Rows
                        MyParams.Liqpays.Add(New Settings.LiqpayInfo(CLng(R(0)), CStr(R(1)), CStr(R(2)), CStr(R(3)), CStr(R(4))))
                    Next
                End SyncLock
            End If
            If LoadedInternal Then SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the YooMoney wallets (`yandex_params`) into MyParams.Yandexes, as ReadLiqpays.
    ''' </summary>
    Friend Sub ReadYandexes(SQLobj As SQL, ByRef NowClosing As Boolean)
        Try
            Dim LoadedInternal As Boolean = IsNothing(SQLobj)
            If Not CheckDB(SQLobj, NowClosing) Then Exit Sub
            Dim Rows As List(Of Object()) = SQLobj.ReadSQLQuery("SELECT `guid`, `name`, `yandex_purse`, `key_1` FROM `yandex_params`;", False)
            If Not IsNothing(Rows) Then
                If IsNothing(MyParams.Yandexes) Then MyParams.Yandexes = New List(Of Settings.YandexInfo)
                SyncLock MyParams.Yandexes
                    MyParams.Yandexes.Clear()
                    For Each R As Object() In Rows
                        MyParams.Yandexes.Add(New Settings.YandexInfo(CLng(R(0)), CStr(R(1)), CStr(R(2)), CStr(R(3))))
                    Next
                End SyncLock
            End If
            If LoadedInternal Then SQLobj.ConnectionClose()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes a window's routers list (MF.TiksList, a virtual list whose rows are built from
    ''' MyParams.ConnectParams): its size follows the routers and its rows from FirstRow on are
    ''' drawn again.
    ''' </summary>
    Friend Sub FillTiks(MF As Object, FirstRow As Integer)
        Try
            MF.TiksList.VirtualListSize = MyParams.ConnectParams.Count
            If MyParams.ConnectParams.Count > FirstRow Then MF.TiksList.RedrawItems(FirstRow, MyParams.ConnectParams.Count - 1, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' The settings window (ConfigFormObj); a new one after the last was closed.
    ''' </summary>
    Friend ReadOnly Property ConfigForm As MyConfig_new
        Get
            If IsNothing(ConfigFormObj) OrElse ConfigFormObj.IsDisposed Then ConfigFormObj = New MyConfig_new
            Return ConfigFormObj
        End Get
    End Property

    ''' <summary>
    ''' Gives a client the services every new client gets (MyParams.AutoAddServices) that it does
    ''' not have yet, from now, and logs each.
    ''' </summary>
    Friend Sub AddSMSServiceForClient(Usr As User)
        Try
            If IsNothing(MyParams.AutoAddServices) Then Exit Sub
            For Each SrvGUID As Long In MyParams.AutoAddServices
                If Usr.Billing.CurServices.Exists(Function(C) C.DstGUID = SrvGUID) Then Continue For
                Dim Srv As Settings.CustomServiceInfo = FindIndexCore.FindServiceIndexFromGUID(SrvGUID)
                If IsNothing(Srv) Then Continue For
                Usr.Billing.CurServices.Add(New CurServiceInfo(SrvGUID, Now, CStr(True), 0, Now, ""))
                WriteActionLog(InitiatorAction.ClientServiceEnableOrDisable, InitiatorType.Cashier, MyCashier.GUID, Usr.Autorize.ShortGUID, SrvGUID, Usr.Autorize.Client, "1", Srv.Name)
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the archive tariff (Strings(170), GUID 0) at the end of the tariffs when there is
    ''' none.
    ''' </summary>
    Friend Sub AddArchive()
        Try
            If Not IsNothing(FindIndexCore.FindArchiveIndex()) Then Exit Sub
            Dim Arch As New Settings.TarifInfo(Strings(170), 0, "0", Settings.TarifInfo.TariffPaymentType.Everyday, False, 0, False, 0D)
            Arch.Archive = True
            Arch.GUID = 0
            MyParams.Tarifs.Add(Arch)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' A message to the client's agent, sent by the server (MSG_TO_AGENT: tag, client, the
    ''' message as RTF).
    ''' </summary>
    Friend Sub SendMessageToAgent(ByVal Usr As User, ByVal MsgRTF As String)
        Dim G As Long = GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info(String.Join(ChrW(1), {"MSG_TO_AGENT", CStr(G), CStr(Usr.Autorize.ShortGUID), MsgRTF}), G))
    End Sub

End Module
