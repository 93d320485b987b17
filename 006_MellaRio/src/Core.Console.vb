Imports System.Xml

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

End Module
