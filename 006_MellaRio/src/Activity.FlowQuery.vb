' Switches between the activity window's tabs, turns the filter bar's text boxes into the shared
' Filter settings, and builds and runs the SQL that loads traffic-flow records. Choosing the flow
' tab or pressing its button runs ToolStripButton3_Click, which empties the flow lists, reads the
' filter, and builds a query with GetFlowQuery2 or GetFlowQuery depending on NEW_FLOW_ALGORITM. It
' then runs the query through WaitBGsqlFlow2 and refills the virtual list from FlowDATA2. Both
' query builders turn a date range into a UNION of SELECTs over per-period tables: monthly
' `trafflow_yyyy-MM` or daily `trafflow2_yyyy-MM-dd`. A table is used only if it is listed in
' MyParams.FlowTables. The Processing, Processing2 and Processing3 flags stop a tab change from
' starting a load while one is already running.
Imports ZedGraph

' The activity window's code, one copy for both consoles: the server program (003_ZentaLia)
' links these files, where the class stands in the ZentaLia namespace (Mikrotik).
#If Mikrotik Then
Namespace ZentaLia
#End If
Partial Class Activity
    Inherits System.Windows.Forms.Form

#Region "Filters"
    ''' <summary>
    ''' Handles a tab change. Tab 0 reloads activity and tab 1 reloads flows, each only when its
    ''' Processing flag is clear. Tab 2 shows the charts and creates their graph controls on first
    ''' view. With On Error Resume Next, a failing step is skipped and the remaining steps still
    ''' run.
    ''' </summary>
    Friend Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        On Error Resume Next
        If TabControl1.SelectedIndex = 0 And Processing = False Then
            ' The status shows 0 when the list has not been created yet, rather than failing on
            ' Nothing.
            Status0.Text = Strings(239) & " " & CStr(If(IsNothing(ActivityDATA), 0, ActivityDATA.Count))
            ActivityList.Select()
            ToolStripButton6_Click(Me, Nothing)
        End If
        If TabControl1.SelectedIndex = 1 And Processing2 = False Then
            Status0.Text = Strings(340) & " " & CStr(If(IsNothing(FlowDATA), 0, FlowDATA.Count))
            FlowList.Select()
            ToolStripButton3_Click(Me, Nothing)
        End If
        ' When daily traffic saving is off, a MyConfig window opens with its nested tabs
        ' preselected as 1, 5 and 2. The chart setup below still runs after the message.
        If TabControl1.SelectedIndex = 2 And MyParams.SaveTrafOfDay = False Then
            MsgBox(Strings(341), MsgBoxStyle.Information)
            Dim conf As New MyConfig
            conf.TabControl1.SelectTab(1)
            Application.DoEvents()
            conf.TabControl3.SelectTab(5)
            Application.DoEvents()
            conf.TabControl4.SelectTab(2)
            conf.Show()
        End If

        Dim NeedRedraw As Boolean = False

        ' Each graph control is created once and kept in its field, so later visits to this tab
        ' reuse it. Panning and zooming are turned off. Each control is placed 4 pixels above its
        ' page, made 8 pixels taller and anchored on all four sides, so it resizes with the page.
        If TabControl1.SelectedIndex = 2 Then
            If IsNothing(zg1_Rx) Then
                zg1_Rx = New ZedGraph.ZedGraphControl : zg1_Rx.EditButtons = MouseButtons.Left
                zg1_Rx.IsAutoScrollRange = True : zg1_Rx.IsEnableHPan = False : zg1_Rx.IsEnableHZoom = False
                zg1_Rx.IsEnableVPan = False : zg1_Rx.IsEnableVZoom = False : zg1_Rx.IsPrintFillPage = False
                zg1_Rx.IsPrintKeepAspectRatio = False : zg1_Rx.IsPrintScaleAll = False
                zg1_Rx.IsShowCopyMessage = False : zg1_Rx.IsSynchronizeYAxes = True : zg1_Rx.Name = "zg1_Rx"
                zg1_Rx.PanModifierKeys = System.Windows.Forms.Keys.Shift : zg1_Rx.ScrollGrace = 0
                zg1_Rx.ScrollMaxX = 0 : zg1_Rx.ScrollMaxY = 0 : zg1_Rx.ScrollMaxY2 = 0 : zg1_Rx.ScrollMinX = 0
                zg1_Rx.ScrollMinY = 0 : zg1_Rx.ScrollMinY2 = 0 : zg1_Rx.Location = New Point(0, -4)
                zg1_Rx.Size = New Size(TabPage5.Width - 2, TabPage5.Height + 8)
                zg1_Rx.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                TabPage5.Controls.Add(zg1_Rx)
                NeedRedraw = True
            End If
            If IsNothing(zg1_Tx) Then
                zg1_Tx = New ZedGraph.ZedGraphControl : zg1_Tx.EditButtons = MouseButtons.Left
                zg1_Tx.IsAutoScrollRange = True : zg1_Tx.IsEnableHPan = False : zg1_Tx.IsEnableHZoom = False
                zg1_Tx.IsEnableVPan = False : zg1_Tx.IsEnableVZoom = False : zg1_Tx.IsPrintFillPage = False
                zg1_Tx.IsPrintKeepAspectRatio = False : zg1_Tx.IsPrintScaleAll = False
                zg1_Tx.IsShowCopyMessage = False : zg1_Tx.IsSynchronizeYAxes = True : zg1_Tx.Name = "zg1_Tx"
                zg1_Tx.PanModifierKeys = System.Windows.Forms.Keys.Shift : zg1_Tx.ScrollGrace = 0
                zg1_Tx.ScrollMaxX = 0 : zg1_Tx.ScrollMaxY = 0 : zg1_Tx.ScrollMaxY2 = 0 : zg1_Tx.ScrollMinX = 0
                zg1_Tx.ScrollMinY = 0 : zg1_Tx.ScrollMinY2 = 0 : zg1_Tx.Location = New Point(0, -4)
                zg1_Tx.Size = New Size(TabPage5.Width - 2, TabPage5.Height + 8)
                zg1_Tx.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                TabPage5.Controls.Add(zg1_Tx)
                NeedRedraw = True
            End If

            If IsNothing(zg2_Rx) Then
                zg2_Rx = New ZedGraph.ZedGraphControl : zg2_Rx.EditButtons = MouseButtons.Left
                zg2_Rx.IsAutoScrollRange = True : zg2_Rx.IsEnableHPan = False : zg2_Rx.IsEnableHZoom = False
                zg2_Rx.IsEnableVPan = False : zg2_Rx.IsEnableVZoom = False : zg2_Rx.IsPrintFillPage = False
                zg2_Rx.IsPrintKeepAspectRatio = False : zg2_Rx.IsPrintScaleAll = False
                zg2_Rx.IsShowCopyMessage = False : zg2_Rx.IsSynchronizeYAxes = True : zg2_Rx.Name = "Zg2_Rx"
                zg2_Rx.PanModifierKeys = System.Windows.Forms.Keys.Shift : zg2_Rx.ScrollGrace = 0
                zg2_Rx.ScrollMaxX = 0 : zg2_Rx.ScrollMaxY = 0 : zg2_Rx.ScrollMaxY2 = 0 : zg2_Rx.ScrollMinX = 0
                zg2_Rx.ScrollMinY = 0 : zg2_Rx.ScrollMinY2 = 0 : zg2_Rx.Location = New Point(0, -4)
                zg2_Rx.Size = New Size(TabPage5.Width - 2, TabPage5.Height + 8)
                zg2_Rx.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                TabPage6.Controls.Add(zg2_Rx)
                NeedRedraw = True
            End If
            If IsNothing(zg2_Tx) Then
                zg2_Tx = New ZedGraph.ZedGraphControl : zg2_Tx.EditButtons = MouseButtons.Left
                zg2_Tx.IsAutoScrollRange = True : zg2_Tx.IsEnableHPan = False : zg2_Tx.IsEnableHZoom = False
                zg2_Tx.IsEnableVPan = False : zg2_Tx.IsEnableVZoom = False : zg2_Tx.IsPrintFillPage = False
                zg2_Tx.IsPrintKeepAspectRatio = False : zg2_Tx.IsPrintScaleAll = False
                zg2_Tx.IsShowCopyMessage = False : zg2_Tx.IsSynchronizeYAxes = True : zg2_Tx.Name = "Zg2_Rx"
                zg2_Tx.PanModifierKeys = System.Windows.Forms.Keys.Shift : zg2_Tx.ScrollGrace = 0
                zg2_Tx.ScrollMaxX = 0 : zg2_Tx.ScrollMaxY = 0 : zg2_Tx.ScrollMaxY2 = 0 : zg2_Tx.ScrollMinX = 0
                zg2_Tx.ScrollMinY = 0 : zg2_Tx.ScrollMinY2 = 0 : zg2_Tx.Location = New Point(0, -4)
                zg2_Tx.Size = New Size(TabPage5.Width - 2, TabPage5.Height + 8)
                zg2_Tx.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
                TabPage6.Controls.Add(zg2_Tx)
                NeedRedraw = True
            End If
            ' Chart data is loaded through ToolStripButton11_Click only when no chart load is
            ' running.
            If Not Processing3 Then ToolStripButton11_Click(Me, Nothing)
        End If
        ' Layout is recomputed on every tab change, and the chosen tab is stored in
        ' MyParams.PrevTrafficTabView.
        Activity_Resize(Me, Nothing)
        MyParams.PrevTrafficTabView = TabControl1.SelectedIndex
    End Sub


    ''' <summary>
    ''' Copies the filter bar into the Filter fields. A box coloured Bad_Data_Color counts as empty,
    ''' so invalid input switches that filter off and does not raise an error.
    ''' </summary>
    Private Sub SetFilter()
        On Error Resume Next
        If IPText.Text.Length > 0 And IPText.ForeColor <> Bad_Data_Color Then
            ' The IPv4 bytes are packed into an Int32 in the machine's byte order, as BitConverter
            ' reads them.
            Filter.IP = BitConverter.ToInt32(Net.IPAddress.Parse(IPText.Text).GetAddressBytes, 0)
            Filter.UseIPFilter = True
        Else
            Filter.UseIPFilter = False
        End If
        If HostText.Text.Length > 0 Then
            Filter.Host = HostText.Text.ToUpper
            Filter.UseHostFilter = True
        Else
            Filter.UseHostFilter = False
        End If
        ' A protocol of "-" means no protocol filter.
        If ProtocolText.Text <> "-" Then
            Filter.Protocol = GetProtocolInd(ProtocolText.Text)
            Filter.UseProtocolFilter = True
        Else
            Filter.UseProtocolFilter = False
        End If

        If PortText.Text.Length > 0 And PortText.ForeColor <> Bad_Data_Color Then
            Filter.Port = CInt(PortText.Text)
            Filter.UsePortFilter = True
        Else
            Filter.UsePortFilter = False
        End If

        If SizeText.Text.Length > 0 And SizeText.ForeColor <> Bad_Data_Color Then
            ' The text is multiplied by 1024 and truncated to an integer, so "1.5" becomes 1536.
            Filter.Size = CInt(CDbl(SizeText.Text) * 1024)
            Filter.UseSizeFilter = True
        Else
            Filter.UseSizeFilter = False
        End If

        ' Filtering is on only if at least one filter is set and the filter bar is visible. Hiding
        ' the bar therefore turns off all filtering but keeps the stored values.
        Filter.UseFilter = (Filter.UseIPFilter Or Filter.UseProtocolFilter Or Filter.UsePortFilter Or Filter.UseSizeFilter Or Filter.UseHostFilter Or UseYesFilter Or UseNoFilter) And FilterBar.Visible

    End Sub

#End Region
#Region "Flow"
    ''' <summary>
    ''' Strips the backticks and takes the part after the first underscore, split on "-" into year
    ''' and month. It returns the whole seconds from the fixed base date to the first day of that
    ''' month. A malformed name leaves the function returning Nothing.
    ''' </summary>
    Function GetDateFromTB(ByVal TableName As String) As Object
        On Error Resume Next
        TableName = TableName.Trim("`"c)
        Dim splits() As String = Split(TableName, "_")
        Dim dates() As String = Split(splits(1), "-")
        Return CInt((New Date(CInt(dates(0)), CInt(dates(1)), 1) - New Date(2010, 1, 1)).TotalSeconds)
    End Function

    ''' <summary>
    ''' Builds the query over monthly tables. With no dates typed, the range runs from one hour
    ''' before the current minute to one minute after it. Seconds are dropped because the range
    ''' starts from Today plus the hour and minute. Typed dates override either end, and a reversed
    ''' range is swapped.
    ''' </summary>
    Function GetFlowQuery() As String
        Dim AcIndex As Boolean = False


        Dim startDate As Date = Today.AddHours(Now.Hour).AddMinutes(Now.Minute - 60)
        If IsDate(DataText1.Text) Then startDate = DataText1.Text

        Dim endDate As Date = Today.AddHours(Now.Hour).AddMinutes(Now.Minute + 1)
        If IsDate(DataText2.Text) Then endDate = DataText2.Text
        If startDate > endDate Then Dim zx = startDate : startDate = endDate : endDate = zx

        Dim UsrList As New List(Of String)
        For Each val As Object In Usr
            Dim U As User = FindUSRindexFromShortGUID(CLng(val), 0, Nothing)
            If Not IsNothing(U) Then
                UsrList.Add("usr=" & U.Autorize.ShortGUID2)
            End If
        Next


        ' The table list is refreshed on every call. The argument is True only while no flow table
        ' columns are known yet.
        SQLObj.ProcessFlowTables(MyParams.FlowTableColumns.Count = 0)

        ' DateDiff "m" counts month boundaries crossed, not elapsed time. A range inside one month
        ' gives 0 and uses only the end month's table. A range crossing one month boundary gives
        ' 1, so the loop checks two tables.
        Dim MonthDiff As Integer = CInt((DateDiff("m", (startDate), (endDate))))
        Dim Tables As New List(Of String)
        Dim filters As New List(Of String)

        Dim startU As String = CStr(DateToUNIXtime(startDate))
        Dim endU As String = CStr(DateToUNIXtime(endDate))

        ' Each found user adds " #TBL#.`usr` = id or ". Later the last 4 characters, " or", are
        ' cut off and #TBL# is replaced by each table's name. With users 5 and 7 this gives "(
        ' t.`usr` = 5 or  t.`usr` = 7)". If it stays empty, no user restriction is added.
        Dim usrf As New System.Text.StringBuilder
        If Not AllClients Then
            For cc = 0 To Usr.Count - 1
                Dim U As User = FindUSRindexFromShortGUID(CLng(Usr(cc)), 0, Nothing)
                If Not IsNothing(U) Then
                    usrf.Append(" #TBL#.`usr` = " & U.Autorize.ShortGUID2 & " or ")
                End If
            Next
        End If


        If MonthDiff = 0 Then
            Dim testT As String = "`trafflow_" & endDate.ToString("yyyy-MM") & "`"
            ' Months whose table is not in MyParams.FlowTables add nothing. If none exist, the
            ' function returns an empty string.
            If MyParams.FlowTables.IndexOf(testT) > -1 Then
                Tables.Add(testT)
                filters.Add(" (" & testT & ".`timeval` > " & startU & " and " & testT & ".`timeval`<" & endU & If(usrf.ToString.Length = 0, "", " and (" & Mid(usrf.ToString, 1, usrf.ToString.Length - 4).Replace("#TBL#", testT) & ")") & ") ")
            End If
        Else
            For c = 0 To MonthDiff
                Dim testT As String = "`trafflow_" & startDate.AddMonths(c).ToString("yyyy-MM") & "`"
                If MyParams.FlowTables.IndexOf(testT) > -1 Then
                    Tables.Add(testT)
                    filters.Add(" (" & testT & ".`timeval` >" & startU & " and " & testT & ".`timeval`<" & endU & If(usrf.ToString.Length = 0, "", " and (" & Mid(usrf.ToString, 1, usrf.ToString.Length - 4).Replace("#TBL#", testT) & ")") & ") ")
                End If
            Next
        End If
        ' The acc_index column is selected only when some user has more than one IP_MAC entry.
        For d = 0 To UsersArray.Count - 1
            If UsersArray(d).Autorize.IP_MAC.Count > 1 Then
                AcIndex = True
                Exit For
            End If
        Next

        Dim StrB As New System.Text.StringBuilder

        ' Every table except the last is followed by UNION, so three tables give two UNIONs. UNION
        ' also drops duplicate rows across the per-table results.
        For c = 0 To Tables.Count - 2
            Dim QS = "`usr`,`timeval`,`ip`,`port`,`protocolanddirection`,`trafsize`" & If(AcIndex, ",`acc_index`", "")
            StrB.Append("(SELECT " & QS & " FROM " & Tables(c) & " WHERE " & filters(c) & ")" & vbCrLf & "UNION" & vbCrLf)
        Next
        Dim LastQS = "`usr`, `timeval`, `ip`, `port`, `protocolanddirection`, `trafsize`" & If(AcIndex, ",`acc_index`", "")
        If Tables.Count > 0 Then StrB.Append("(SELECT " & LastQS & " FROM " & Tables(Tables.Count - 1) & " WHERE " & filters(Tables.Count - 1) & ")" & vbCrLf)

        Return StrB.ToString
    End Function

#End Region
    ''' <summary>
    ''' Builds the query over daily tables and always selects acc_index. Its default range is one
    ''' hour back to one hour ahead, with seconds kept. Any exception is logged and an empty string
    ''' is returned.
    ''' </summary>
    Function GetFlowQuery2() As String
        Try
            Dim AcIndex As Boolean = False
            Dim startDate As Date = Now.AddMinutes(-60)
            If IsDate(DataText1.Text) Then startDate = DataText1.Text

            Dim endDate As Date = Now.AddHours(1)
            If IsDate(DataText2.Text) Then endDate = DataText2.Text
            If startDate > endDate Then Dim zx = startDate : startDate = endDate : endDate = zx

            Dim UsrList As New List(Of String)
            For Each val As Object In Usr
                Dim U As User = FindUSRindexFromShortGUID(CLng(val), 0, Nothing)
                If Not IsNothing(U) Then
                    UsrList.Add("usr=" & U.Autorize.ShortGUID2)
                End If
            Next

            ' The table list is reread only when the stored read time's day of month differs from
            ' today's.
            If MyParams.LastReadFlowTables.Day <> Date.Today.Day Then
                SQLObj.ProcessFlowTables(MyParams.FlowTableColumns.Count = 0)
                MyParams.LastReadFlowTables = Now
            End If


            Dim Tables As New List(Of String)
            Dim filters As New List(Of String)

            Dim startU As String = CStr(DateToUNIXtime(startDate))
            Dim endU As String = CStr(DateToUNIXtime(endDate))

            Dim usrf As New System.Text.StringBuilder
            If Not AllClients Then
                For cc = 0 To Usr.Count - 1
                    Dim U As User = FindUSRindexFromShortGUID(CLng(Usr(cc)), 0, Nothing)
                    If Not IsNothing(U) Then
                        usrf.Append(" #TBL#.`usr` = " & U.Autorize.ShortGUID2 & " or ")
                    End If
                Next
            End If

            Dim WhileDate As Date = startDate.Date
            ' The loop body runs at least once, so a range inside one day still checks that day's
            ' table. It steps in whole days from the start's day, so a range past midnight reads
            ' the end day's table too.
            Do
                Dim TBLName As String = "`trafflow2_" & WhileDate.ToString("yyyy-MM-dd") & "`"
                If MyParams.FlowTables.IndexOf(TBLName) > -1 Then
                    Tables.Add(TBLName)
                    Dim m1 As String = TBLName & ".`timeval` > " & startU & " and " & TBLName & ".`timeval`<" & endU

                    Dim m2 As String = If(usrf.ToString.Length = 0, "", "(" & Mid(usrf.ToString, 1, usrf.ToString.Length - 4).Replace("#TBL#", TBLName) & ")")
                    ' The result is the time clause in brackets, followed by " and " and the user
                    ' clause when users are set. m1 is never empty here, so the first branch is
                    ' always taken.
                    filters.Add(If(m1.Length <> 0, "(" & m1 & ") " & If(m2.Length > 0, " and ", ""), "") & m2)
                End If
                WhileDate = WhileDate.AddDays(1)
            Loop While WhileDate.Date <= endDate.Date

            Dim StrB As New System.Text.StringBuilder

            For c = 0 To Tables.Count - 2
                Dim QS = "`usr`,`timeval`,`ip`,`port`,`protocolanddirection`,`trafsize`,`acc_index`"
                StrB.Append("(SELECT " & QS & " FROM " & Tables(c) & " WHERE " & filters(c) & ")" & vbCrLf & "UNION" & vbCrLf)
            Next
            Dim LastQS = "`usr`, `timeval`, `ip`, `port`, `protocolanddirection`, `trafsize`,`acc_index`"
            If Tables.Count > 0 Then StrB.Append("(SELECT " & LastQS & " FROM " & Tables(Tables.Count - 1) & " WHERE " & filters(Tables.Count - 1) & ")" & vbCrLf)
            Return StrB.ToString
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reloads the flow list. Both lists are replaced with new empty ones before the Processing2
    ''' guard, so a second click while loading still clears the lists and then returns. StopAll is
    ''' set during the load. It is cleared at the end only if NowResolving is False, and then host
    ''' resolving is restarted.
    ''' </summary>
    Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Try
            FlowList.VirtualListSize = 0
            If Not IsNothing(FlowDATA) Then FlowDATA.Clear()
            If Not IsNothing(FlowDATA2) Then FlowDATA2.Clear()
            FlowDATA = Nothing
            FlowDATA2 = Nothing
            FlowDATA = New List(Of FlowStruct2)
            FlowDATA2 = New List(Of FlowStruct2)
            System.GC.Collect(GC.MaxGeneration)
            StopAll = True
            Top10.Enabled = False
            SetFilter()
            StatusLabel1.Text = Strings(338)
            Cursor = Cursors.WaitCursor
            WaitPanel.Visible = True
            Application.DoEvents()
            EnableDoubleBuffer(FlowList)
            If Processing2 = True Then Exit Sub
            Processing2 = True
            ToolStripButton3.Enabled = False
            FlowList.VirtualListSize = 0

            ' `State = Open = False` is read as (State = Open) = False. A new connection is made
            ' when none exists, or when it is neither open nor connecting.
            If IsNothing(SQLObj) OrElse (SQLObj.con.State = ConnectionState.Open = False And SQLObj.con.State = ConnectionState.Connecting = False) Then
                Activity_Resize(Me, Nothing)
                SQLObj = GetNewSQLConnection(MyParams.UseOhterMySQL_NetFlow, WaitLBL)
            End If

            If IsNothing(SQLObj) Then
                MsgBox(Strings(770), MsgBoxStyle.Exclamation)
            ElseIf SQLObj.isConnected = False Then
                MsgBox(Strings(770), MsgBoxStyle.Exclamation)
            Else
                SQLObj.AddFreeColumn = True
                ' If the builder returns an empty query, FlowDATA stays Nothing. The ?. operator
                ' also leaves FlowDATA as Nothing when the background call returns Nothing.
                Dim qu As String = If(NEW_FLOW_ALGORITM, GetFlowQuery2(), GetFlowQuery())
                SQLObj.AddFreeColumn = True
                FlowDATA = Nothing
                If qu.Length > 0 Then FlowDATA = WaitBGsqlFlow2(New SQL_BG_FLOW(SQLObj, qu), False, Me, WaitLBL)?.ToList

            End If

            ' The filter is reread after the load and applied. The virtual list size is taken from
            ' FlowDATA2, which AcceptFilter and FillList2 must have rebuilt.
            SetFilter()
            AcceptFilter()
            FillList2()
            ' FirstFilter is set when no filter text is entered and the LAN filter is unchecked.
            If Filter.Host.Length = 0 And IPText.Text.Length = 0 And PortText.Text.Length = 0 And ProtocolText.Text.Length = 0 And Filter.Size = 0 And LanListFilter.Checked = False Then FirstFilter = True
            FlowList.VirtualListSize = FlowDATA2.Count


            If TabControl1.SelectedIndex = 1 Then Status0.Text = Strings(340) & " " & CStr(FlowDATA2.Count)

            StatusLabel1.Text = Strings(337)

            Processing2 = False
            ToolStripButton3.Enabled = True
            Cursor = Cursors.Default
            StatusLabel1.Text = ""
            Top10.Enabled = True
            WaitPanel.Visible = False
            FlowList.Focus()
            System.GC.Collect(GC.MaxGeneration)
            If NowResolving = False Then StopAll = False
            ResolveHosts2()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts by the clicked column. Sorting is refused with a message when FlowDATA holds more than
    ''' MAX_FILTERED_RECORDS rows. Clicking the same column again negates DirectionSort. A new
    ''' column keeps the current direction.
    ''' </summary>
    Private Sub FlowList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles FlowList.ColumnClick
        On Error Resume Next
        If IsNothing(FlowDATA) Then Exit Sub
        If FlowDATA.Count > MAX_FILTERED_RECORDS Then MsgBox(String.Format(Strings(343), MAX_FILTERED_RECORDS), MsgBoxStyle.Information) : Exit Sub
        Dim twice As Boolean = ColSort = e.Column
        ColSort = e.Column
        If twice Then DirectionSort = -DirectionSort
        FillList2()

    End Sub
End Class
#If Mikrotik Then
End Namespace
#End If
