' Shows receive (Rx) and transmit (Tx) speed graphs in ZedGraph for the clients held in this
' window. Each client is kept in ClientsList as an index into UsersArray, and SetCap keeps one Rx
' and one Tx curve per client, tagged with that index and in the same order as the list rows. In
' live mode (Mnow), Timer1 samples each client's current rate and scrolls the curves. In the hour
' and day views, the Mzoom slider and the calendar pick a period, and ReDrawValues queries
' trafstat and turns counter differences into speeds. Slider changes stamp RedrawTime, which
' Timer1 turns into one delayed redraw; WndProc and DrawButton add a caption button that toggles
' TopMost.
Imports System.ComponentModel
Imports System.Threading
Imports System.ServiceProcess
Imports ZedGraph
Imports TheCodeKing.ActiveButtons.Controls

Namespace ZentaLia
''' <summary>
''' Most handlers start with On Error Resume Next, so a failing step is skipped and the following
''' lines still run.
''' </summary>
Friend Class Speed

    ''' <summary>
    ''' SLC.ReadTranslation receives the form before InitializeComponent has created its controls.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        SLC.ReadTranslation(Me)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Midnight of the chosen day. The hour view adds Mzoom.Value hours to it, the day view moves
    ''' to day Mzoom.Value of the same month, and the calendar dialog replaces it.
    ''' </summary>
    Private MyData As Date = Today
    ''' <summary>
    ''' UsersArray indices of the shown clients, without duplicates. Row i of the virtual list, Rx
    ''' curve i and Tx curve i all belong to ClientsList(i), because SetCap appends new curves at
    ''' the end and removes curves in place.
    ''' </summary>
    Friend ClientsList As New List(Of Integer)


    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Re-evaluated on every activation, so the window stays disabled while Locked is set.
    ''' </summary>
    Private Sub Speed_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Enabled = Not Locked
    End Sub

    ''' <summary>
    ''' Keeps the Rx/Tx visibility choices for the next window, unregisters this window from MainFRM
    ''' and closes a connection left open.
    ''' </summary>
    Private Sub Speed_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        MyParams.Speed_ShowRx = ShowRx.Checked
        MyParams.Speed_ShowTx = ShowTx.Checked
        MainFRM.SpeedsWindows.Remove(Me)
        If Not IsNothing(SQLobj) Then
            If SQLobj.isConnected Then SQLobj.ConnectionClose()
        End If
    End Sub
    Private LastChangeSpdTime As DateTime = DateTime.MaxValue
    ''' <summary>
    ''' Putting the slider on the current hour runs Mzoom_ValueChanged; SetCap then builds the
    ''' caption and one curve pair per client.
    ''' </summary>
    Private Sub Speed_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        On Error Resume Next
        Mzoom.Value = Now.Hour
        SetCap()
        Application.DoEvents()
        EnableDoubleBuffer(UsrList2)
    End Sub

    Private Sub UsrList2_DoubleClick(sender As Object, e As System.EventArgs) Handles UsrList2.DoubleClick
        GjgjkybnmfkfycToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' The dropped string data is read as an array of client indices. Each index not already
    ''' present is appended, and SetCap adds its curves. History views are redrawn at once. In live
    ''' mode Mzoom is disabled, so the new curves are filled by Timer1 instead.
    ''' </summary>
    Private Sub UsrList2_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragDrop
        On Error Resume Next
        Dim UsersList() As String = e.Data.GetData(DataFormats.StringFormat), _
            todelLIST As String
        Dim forremove As New List(Of ListViewItem)
        For Each todelLIST In UsersList
            If ClientsList.IndexOf(todelLIST) < 0 Then ClientsList.Add(todelLIST)
        Next
        Cursor = Cursors.WaitCursor
        Application.DoEvents()
        SetCap()
        If Mzoom.Enabled Then
            ReDrawValues()
        End If
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Only string data can be dropped, which matches what UsrList2_DragDrop reads.
    ''' </summary>
    Private Sub UsrList2_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UsrList2.DragEnter
        If (e.Data.GetDataPresent(DataFormats.StringFormat)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Ignored until the form is visible. In live mode the slider and the calendar button are
    ''' disabled. Switching to live mode hides the X axes, sets the live titles and clears every
    ''' point so Timer1 starts from an empty graph. The following ReDrawValues clears the curves and
    ''' refreshes; when neither the hour nor the day view is checked it queries nothing.
    ''' </summary>
    Private Sub Mnow_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Mnow.CheckedChanged
        On Error Resume Next
        If Not Visible Then Return
        NoRedraw = True
        Mzoom.Enabled = Not Mnow.Checked
        ChoiseTime.Enabled = Mzoom.Enabled
        If Mnow.Checked Then
            myPaneRx.XAxis.IsVisible = False
            myPaneTx.XAxis.IsVisible = False
            Mzoom_ValueChanged(Me, Nothing)
            For z = 0 To myPaneRx.CurveList.Count - 1
                myPaneRx.CurveList(z).Clear()
            Next
            For z = 0 To myPaneTx.CurveList.Count - 1
                myPaneTx.CurveList(z).Clear()
            Next
            ReDrawValues()
        End If
        NoRedraw = False
    End Sub
    ''' <summary>
    ''' Restores the last viewed hour, or uses the current hour when PrevHour still holds -1, and
    ''' allows 0 to 24. Value 24 maps to midnight at the end of MyData. When speeds are not being
    ''' saved, the handler returns to live mode, shows a message and opens MyConfig on fixed tabs.
    ''' </summary>
    Private Sub Mhour_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Mhour.CheckedChanged
        On Error Resume Next
        If Mhour.Checked Then
            NoRedraw = True
            Mzoom.Value = If(PrevHour <> -1, PrevHour, Now.Hour)
            Mzoom.Minimum = 0
            Mzoom.Maximum = 24
            If Not MyParams.SaveSpeeds Then
                Mnow.Checked = True
                MsgBox(Strings(417), MsgBoxStyle.Information)
                Dim cnfgfrm As New MyConfig()
                cnfgfrm.Show()
                cnfgfrm.TabControl1.SelectTab(1)
                cnfgfrm.TabControl3.SelectTab(4)
                cnfgfrm.TabControl4.SelectTab(2)
                Exit Sub
            End If
            NoRedraw = False
        End If
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' True while ReDrawValues is filling curves.
    ''' </summary>
    Private NowCreateGraph As Boolean = False
    Private BreakCreationGraph As Boolean = False
    ''' <summary>
    ''' Set by Button1 while the progress box is shown, so a running redraw can stop instead of the
    ''' form closing; ReDrawValues clears it again.
    ''' </summary>
    Public NowClosing As Boolean = False
    ''' <summary>
    ''' -1 means no hour has been viewed yet.
    ''' </summary>
    Private PrevHour As Integer = -1
    ''' <summary>
    ''' Left at Nothing (Date's default) until a day is viewed, which Mday_CheckedChanged tests.
    ''' </summary>
    Private PrevDay As Date = Nothing
    ''' <summary>
    ''' Reused while connected, otherwise replaced in ReDrawValues, and closed at the end of every
    ''' redraw and on closing.
    ''' </summary>
    Friend SQLobj As SQL
    Private NoRedraw As Boolean
    ''' <summary>
    ''' Time of the last slider change. Timer1 redraws once the value has rested for more than a
    ''' second, then sets it to Date.MinValue.
    ''' </summary>
    Private RedrawTime As Date
    ''' <summary>
    ''' Rebuilds the Rx and Tx curves of all clients for the selected hour (60 minute buckets) or
    ''' day (24 hour buckets) from trafstat rows. Every exit path after connecting goes through
    ''' NotConnected.
    ''' </summary>
    Private Sub ReDrawValues()
        On Error Resume Next
        ' An open connection is reused, and any other state gets a new one. If that one does not
        ' connect, the user is told and the method returns before touching the curves.
        If Not IsNothing(SQLobj) Then
            If Not SQLobj.isConnected Then
            Else
                GoTo SQLok
            End If
        End If
        Cursor = Cursors.WaitCursor
        SQLobj = GetNewSQLConnection(False, LoadPanel)
        If Not SQLobj.isConnected Then
            Cursor = Cursors.Default
            MsgBox(Strings(770), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
SQLok:
        GC.Collect(GC.MaxGeneration)
        ' -1 in LastRxVal/LastTxVal means the current curve has no earlier sample yet.
        Dim LastRxVal As Single = -1, LastTxVal As Single = -1, CurRxSpeed As Single = 0, CurTxSpeed As Single = 0
        If Not MyParams.SaveSpeeds Then GoTo NotConnected
        Cursor = Cursors.WaitCursor
        ' The range controls stay disabled until NotConnected re-enables them, so the period
        ' cannot change during the build.
        ChoiseBox.Enabled = False
        Application.DoEvents()
        NowCreateGraph = True
        ' Rx and Tx lists are cleared by the same index, so both panes must hold the same number
        ' of curves, as SetCap keeps them.
        For ig = 0 To myPaneRx.CurveList.Count - 1
            myPaneRx.CurveList(ig).Clear()
            myPaneTx.CurveList(ig).Clear()
        Next
        If Mhour.Checked Then
            Mzoom.Maximum = 24
            Mzoom.Minimum = 0

            ProgressBox.Visible = True
            Dim zeroRX As Boolean = True, zeroTX As Boolean = True
            Dim LastvalDataTime As Date, LastTxValDataTime As Date

            Application.DoEvents()
            ' The query spans from one minute before the selected hour to the start of the next
            ' hour. For Mzoom.Value = 14 that is 13:59:00 to 15:00:00 of MyData.
            Dim mymydate As Date = MyData.AddHours(Mzoom.Value)
            Dim val1stDate As String = " '" & mymydate.AddMinutes(-1).Year & "-" & mymydate.AddMinutes(-1).Month & "-" & mymydate.AddMinutes(-1).Day & " " & mymydate.AddMinutes(-1).TimeOfDay.ToString & "' "
            Dim val2stDate As String = " '" & MyData.AddHours(Mzoom.Value + 1).Year & "-" & MyData.AddHours(Mzoom.Value + 1).Month & "-" & MyData.AddHours(Mzoom.Value + 1).Day & " " & MyData.AddHours(Mzoom.Value + 1).TimeOfDay.ToString & "' "
            Dim txt As String = "SELECT * FROM trafstat WHERE traftime BETWEEN " & val1stDate & " and " & val2stDate & ";"

            ' Runs the query in the background while WaitLBL waits. Nothing means failure and goes
            ' to cleanup. Row columns used: 0 is matched against ShortGUID, 1 and 2 are the Rx and
            ' Tx counters, 3 is the timestamp.
            Dim rz = WaitBGsql(New SQL_BG(SQLobj, txt), True, Me, WaitLBL)
            If IsNothing(rz) Then GoTo NotConnected

            ' For each curve, rows are matched through the curve's Tag (its UsersArray index), and
            ' genered keeps only the first row seen for each minute.
            For n = 0 To myPaneRx.CurveList.Count - 1
                myPaneRx.CurveList(n).Clear()
                myPaneTx.CurveList(n).Clear()
                Dim genered(59) As Boolean
                Dim RXValArray(59) As Single, TXValArray(59) As Single
                LastRxVal = -1
                LastTxVal = -1
                For z = 0 To rz.Count - 1
                    If UsersArray(myPaneRx.CurveList(n).Tag).Autorize.ShortGUID = rz.Item(z)(0) Then
                        Dim xdate As Date = CDate(rz.Item(z)(3)), mymin As Integer = xdate.Minute
                        If genered(mymin) = False Then
                            genered(mymin) = True
                            Dim CurRxVal As Single = rz.Item(z)(1), CurTxVal As Single = rz.Item(z)(2)
                            ' Speed is the counter difference times 8 divided by the seconds since
                            ' the previous kept sample, with the gap capped at 600. Example:
                            ' 1,000,000 at 14:05:00, then 1,600,000 at 14:06:00, gives 600,000 × 8
                            ' / 60 = 80,000. A drop in the counter gives a negative value, which
                            ' is clamped to 0.
                            If LastRxVal >= 0 Then
                                Dim tspn As TimeSpan = xdate - LastvalDataTime
                                Dim CurDiff As Long = tspn.TotalSeconds

                                If CurDiff >= 600 Then CurDiff = 600
                                CurRxSpeed = (CurRxVal - LastRxVal) * 8 / CurDiff
                                If CurRxSpeed < 0 Then CurRxSpeed = 0
                                If CurRxSpeed > 0 Then zeroRX = False
                                RXValArray(mymin) = (CurRxSpeed)

                                LastRxVal = CurRxVal
                                LastvalDataTime = rz.Item(z)(3)
                            Else
                                LastRxVal = CurRxVal
                                LastvalDataTime = rz.Item(z)(3)
                                RXValArray(mymin) = (0)
                            End If
                            If LastTxVal >= 0 Then
                                Dim tspn As TimeSpan = xdate - LastTxValDataTime
                                Dim CurTxDiff As Long = tspn.TotalSeconds

                                If CurTxDiff >= 600 Then CurTxDiff = 600
                                CurTxSpeed = (CurTxVal - LastTxVal) * 8 / CurTxDiff
                                If CurTxSpeed < 0 Then CurTxSpeed = 0
                                If CurTxSpeed > 0 Then zeroTX = False
                                TXValArray(mymin) = (CurTxSpeed)

                                LastTxVal = CurTxVal
                                LastTxValDataTime = rz.Item(z)(3)
                            Else
                                LastTxVal = CurTxVal
                                LastTxValDataTime = rz.Item(z)(3)
                                TXValArray(mymin) = (0)
                            End If
                        End If
                    End If
                Next


                myPaneRx.XAxis.IsVisible = True
                myPaneRx.XAxis.Title.Text = Strings(882)

                myPaneRx.XAxis.Scale.Max = 60
                myPaneRx.XAxis.Type = AxisType.Linear

                myPaneTx.XAxis.IsVisible = True
                myPaneTx.XAxis.Title.Text = Strings(882)

                myPaneTx.XAxis.Scale.Max = 60
                myPaneTx.XAxis.Type = AxisType.Linear

                ' All 60 minutes are plotted; minutes without a kept row keep the array default of
                ' 0.
                For z = 0 To 59
                    myPaneRx.CurveList(n).AddPoint((z), (RXValArray(z)))
                    myPaneTx.CurveList(n).AddPoint((z), (TXValArray(z)))
                Next
                ' A close request stops after the current curve. Curves not yet reached stay empty
                ' from the clearing above.
                If NowClosing Then
                    NowClosing = False
                    Exit For
                End If
            Next
        End If

        ' Day view: the slider runs from 1 to 31, and each hour bucket keeps the first row of that
        ' hour.
        If Mday.Checked Then

            Mzoom.Maximum = 31
            Mzoom.Minimum = 1

            ProgressBox.Visible = True
            Dim zeroRX As Boolean = True, zeroTX As Boolean = True
            Dim LastvalDataTime As Date, LastTxValDataTime As Date
            LastRxVal = -1
            LastTxVal = -1
            Application.DoEvents()
            ' The window spans from 23:00 of the previous day to 01:00 of the following day.
            ' Example: Mzoom.Value 5 with MyData at midnight gives 23:00 on day 4 to 01:00 on day
            ' 6.
            Dim mymydate As Date = MyData.AddDays(0 - MyData.Day + Mzoom.Value).AddHours(-1)
            Dim val1stDate As String = " '" & mymydate.ToString("yyyy-MM-dd HH:mm:ss") & "' "
            Dim val2stDate As String = " '" & mymydate.AddDays(1).AddHours(+1).ToString("yyyy-MM-dd HH:mm:ss") & "' "
            Dim txt As String = "SELECT * FROM trafstat WHERE traftime BETWEEN " & val1stDate & " and " & val2stDate & ";"
            Dim rz = WaitBGsql(New SQL_BG(SQLobj, txt), True, Me, WaitLBL)

            If IsNothing(rz) Then GoTo NotConnected

            For n = 0 To myPaneRx.CurveList.Count - 1
                myPaneRx.CurveList(n).Clear()
                myPaneTx.CurveList(n).Clear()
                LastRxVal = -1
                LastTxVal = -1
                Dim genered(23) As Boolean
                Dim RXValArray(23) As Single, TXValArray(23) As Single
                For z = 0 To rz.Count - 1
                    If UsersArray(myPaneRx.CurveList(n).Tag).Autorize.ShortGUID = rz.Item(z)(0) Then
                        Dim xdate As Date = CDate(rz.Item(z)(3)), myhour As Integer = xdate.Hour
                        If genered(myhour) = False Then
                            genered(myhour) = True
                            Dim CurRxVal As Single = rz.Item(z)(1), CurTxVal As Single = rz.Item(z)(2)
                            If LastRxVal >= 0 Then
                                Dim tspn As TimeSpan = xdate - LastvalDataTime
                                Dim CurDiff As Long = tspn.TotalSeconds
                                ' Same speed formula as the hour view, with gaps capped at 7200
                                ' seconds.
                                If CurDiff > (7200) Then CurDiff = (7200)
                                CurRxSpeed = (CurRxVal - LastRxVal) * 8 / CurDiff
                                If CurRxSpeed < 0 Then CurRxSpeed = 0
                                If CurRxSpeed > 0 Then zeroRX = False
                                RXValArray(myhour) = (CurRxSpeed)
                                LastRxVal = CurRxVal
                                LastvalDataTime = rz.Item(z)(3)
                            Else
                                LastRxVal = CurRxVal
                                RXValArray(myhour) = (0)
                                LastvalDataTime = rz.Item(z)(3)
                            End If
                            If LastTxVal >= 0 Then
                                Dim tspn As TimeSpan = xdate - LastTxValDataTime
                                Dim CurTxDiff As Long = tspn.TotalSeconds
                                If CurTxDiff > (7200) Then CurTxDiff = (7200)
                                CurTxSpeed = (CurTxVal - LastTxVal) * 8 / CurTxDiff
                                If CurTxSpeed < 0 Then CurTxSpeed = 0
                                If CurTxSpeed > 0 Then zeroTX = False
                                TXValArray(myhour) = (CurTxSpeed)
                                LastTxVal = CurTxVal
                                LastTxValDataTime = rz.Item(z)(3)
                            Else
                                LastTxVal = CurTxVal
                                LastTxValDataTime = rz.Item(z)(3)
                                TXValArray(myhour) = (0)
                            End If
                        End If
                    End If
                Next

                myPaneRx.XAxis.IsVisible = True
                myPaneRx.XAxis.Title.Text = Strings(385)
                myPaneRx.XAxis.MinSpace = 1
                myPaneRx.XAxis.AxisGap = 1
                myPaneRx.XAxis.Scale.Max = 24
                myPaneRx.XAxis.Type = AxisType.Linear

                myPaneTx.XAxis.IsVisible = True
                myPaneTx.XAxis.Title.Text = Strings(385)
                myPaneTx.XAxis.MinSpace = 1
                myPaneTx.XAxis.AxisGap = 1
                myPaneTx.XAxis.Scale.Max = 24
                myPaneTx.XAxis.Type = AxisType.Linear

                For z = 0 To 23

                    myPaneRx.CurveList(n).AddPoint((z), (RXValArray(z)))
                    myPaneTx.CurveList(n).AddPoint((z), (TXValArray(z)))

                Next

                ' Here the flag is only cleared, so the day view still draws every curve.
                If NowClosing Then
                    NowClosing = False
                End If

                ' A curve with no positive speed during the whole day is emptied, so it draws
                ' nothing.
                If zeroRX Then myPaneRx.CurveList(n).Clear()
                If zeroTX Then myPaneTx.CurveList(n).Clear()

                ' The Rx graph is refreshed after each curve; the Tx graph is refreshed only after
                ' the loop.
                zg_Rx.AxisChange()
                zg_Rx.Refresh()

            Next
        End If
' Reached after a finished redraw, after a failed query and when speeds are not kept. It closes
' the connection, restores the cursor, hides the progress box and re-enables the range controls.
NotConnected:
        If SQLobj.isConnected Then
            SQLobj.ConnectionClose()
        End If
        zg_Rx.AxisChange()
        zg_Rx.Refresh()
        zg_Tx.AxisChange()
        zg_Tx.Refresh()
        ProgressBox.Visible = False
        NowCreateGraph = False
        Cursor = Cursors.Default
        ChoiseBox.Enabled = True
        Application.DoEvents()

    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles ChoiseTime.Click
        On Error Resume Next
        Dim CeszFRM As New CelendarFRM()
        CeszFRM.Text = Strings(493)
        CeszFRM.MonthCalendar1.SetDate(MyData)
        ' Before the immediate ReDrawValues the day view sets Mzoom.Value to the picked day, and the
        ' hour view keeps its hour and runs the change handler for the picked day; the change also
        ' arms the delayed redraw from Timer1.
        If CeszFRM.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            CeszFRM.ShowTime = False
            MyData = CeszFRM.MonthCalendar1.SelectionRange.Start
            If Mday.Checked Then Mzoom.Value = MyData.Day
            If Mhour.Checked Then Mzoom_ValueChanged(Me, Nothing)
            ReDrawValues()
        End If
        CeszFRM.Dispose() : CeszFRM = Nothing
    End Sub

    Private Sub Mzoom_TabStopChanged(sender As Object, e As System.EventArgs) Handles Mzoom.TabStopChanged

    End Sub
    ''' <summary>
    ''' Called by the slider itself and directly by other handlers with Nothing. It updates the pane
    ''' titles and the tooltip for the current mode and stamps RedrawTime, which Timer1 uses to
    ''' redraw once the slider has rested. The redraw is not started here.
    ''' </summary>
    Private Sub Mzoom_ValueChanged(sender As Object, e As System.EventArgs) Handles Mzoom.ValueChanged
        On Error Resume Next
        LastChangeSpdTime = Now
        ' Before the form is shown, only the change time is recorded.
        If Not Visible Then Exit Sub
        Dim msg As String = ""
        If Mhour.Checked Then
            ProgressBox.Visible = True
            msg = MyData.AddHours(Mzoom.Value).ToString & ""
            ' Remembered so that returning to the hour view reopens this hour.
            PrevHour = Mzoom.Value
            myPaneRx.Title.Text = Strings(414) & " - " & MyData.AddHours(Mzoom.Value).ToString & " (" & Strings(494) & ")"
            myPaneTx.Title.Text = Strings(414) & " - " & MyData.AddHours(Mzoom.Value).ToString & " (" & Strings(495) & ")"
            RedrawTime = Now
            zg_Rx.Refresh()
            zg_Tx.Refresh()
        End If

        If Mday.Checked Then
            ProgressBox.Visible = True
            ' Example: with MyData on day 10 and Mzoom.Value 3, AddDays(-10 + 3) gives day 3 of
            ' the same month. The title keeps the text before the first space, which is the date
            ' part.
            msg = MyData.AddDays(0 - MyData.Day + Mzoom.Value).ToString & ""
            PrevDay = CDate(msg)
            myPaneRx.Title.Text = Strings(415) & " - " & Split(msg.ToString, " ")(0) & " (" & Strings(494) & ")"
            myPaneTx.Title.Text = Strings(415) & " - " & Split(msg.ToString, " ")(0) & " (" & Strings(495) & ")"
            RedrawTime = Now
            zg_Rx.Refresh()
            zg_Tx.Refresh()
        End If

        If Mnow.Checked Then
            myPaneRx.Title.Text = Strings(416) & " (" & Strings(494) & ")"
            myPaneTx.Title.Text = Strings(416) & " (" & Strings(495) & ")"
            RedrawTime = Now
            zg_Rx.Refresh()
            zg_Tx.Refresh()
        End If

        ' The same text is set as a hover tip and shown for 1.5 seconds a quarter of the way along
        ' the slider.
        ToolTip1.SetToolTip(Mzoom, msg)
        ToolTip1.IsBalloon = False
        ToolTip1.Show(msg, Mzoom, New System.Drawing.Point(Mzoom.Width \ 4, 20), 1500)
        If NowCreateGraph Then BreakCreationGraph = True
    End Sub

    ''' <summary>
    ''' The range is first widened to 1..31 and then narrowed to the length of the current month,
    ''' not MyData's month. The day comes from PrevDay when a day was viewed, otherwise from today.
    ''' When speeds are not saved, the handler falls back to live mode and opens MyConfig.
    ''' </summary>
    Private Sub Mday_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles Mday.CheckedChanged
        If Mday.Checked Then

            Mzoom.Maximum = 31
            Mzoom.Minimum = 1
            NoRedraw = True
            Mzoom.Maximum = DateTime.DaysInMonth(Now.Year, Now.Month)
            If PrevDay = Nothing Then
                Mzoom.Value = Now.Day
            Else
                Mzoom.Value = PrevDay.Day
            End If

            If Not MyParams.SaveSpeeds Then
                Mnow.Checked = True
                MsgBox(Strings(417), MsgBoxStyle.Information)
                Dim cnfgfrm As New MyConfig()
                cnfgfrm.Show()
                cnfgfrm.TabControl1.SelectTab(1)
                cnfgfrm.TabControl3.SelectTab(4)
                cnfgfrm.TabControl4.SelectTab(2)
            End If
            NoRedraw = False
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Removes the selected clients. Indices are removed from the highest down, so earlier removals
    ''' do not shift the ones still pending. Example: for selection {1, 3}, index 3 is removed
    ''' first, then index 1. SetCap then drops the curves whose Tag is no longer listed.
    ''' </summary>
    Private Sub УдалитьИзОтчётаToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles УдалитьИзОтчётаToolStripMenuItem.Click
        If UsrList2.SelectedIndices.Count > 0 Then
            UsrList2.BeginUpdate()
            Dim gostr(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(gostr, 0)
            For si = gostr.Length - 1 To 0 Step -1
                ClientsList.RemoveAt(gostr(si))
            Next
            UsrList2.VirtualListSize = ClientsList.Count
            UsrList2.SelectedIndices.Clear()
            SetCap()
            UsrList2.EndUpdate()
        End If
    End Sub

    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs)
        ReDrawValues()
    End Sub

    ''' <summary>
    ''' ProgressBox is visible during a redraw and also after a slider change, and then the click
    ''' only asks ReDrawValues to stop.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        If ProgressBox.Visible Then
            NowClosing = True
        Else
            Me.Close()
        End If


    End Sub

    Private Sub CloseButton_Click(sender As System.Object, e As System.EventArgs) Handles CloseButton.Click
        Button1_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Enter runs the same action as a double-click; Space runs the РедактироватьToolStripMenuItem
    ''' action.
    ''' </summary>
    Private Sub UsrList2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles UsrList2.KeyDown
        If e.KeyCode = Keys.Enter Then GjgjkybnmfkfycToolStripMenuItem_Click(Me, Nothing)
        If e.KeyCode = Keys.Space Then РедактироватьToolStripMenuItem_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' 9999 marks that no left press has been recorded. Btn1Down becomes true once the pointer
    ''' moves more than 10 pixels with the button held. DragOverList becomes true when the pointer
    ''' leaves the list.
    ''' </summary>
    Private DragStartedX As Single = 9999, DragStartedY As Single = 9999
    Private DragOverList As Boolean = False, Btn1Down As Boolean = False

    Private Sub UsrList2_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            DragStartedX = e.X : DragStartedY = e.Y
        End If
    End Sub

    Private Sub UsrList2_MouseHover(sender As Object, e As System.EventArgs) Handles UsrList2.MouseHover

        DragOverList = False
    End Sub

    Private Sub UsrList2_MouseLeave(sender As Object, e As System.EventArgs) Handles UsrList2.MouseLeave
        DragOverList = True
    End Sub

    ''' <summary>
    ''' Copy of the arrow cursor taken before the cursor is replaced. Non-Nothing means a
    ''' replacement is active and has to be put back.
    ''' </summary>
    Private SavedCursor As Icon

    ''' <summary>
    ''' A left drag of more than 10 pixels with rows selected replaces cursor id 32512 with the
    ''' remove_cur2 resource through SetSystemCursor. The arrow is saved only once per drag. Without
    ''' a selection, or once the button is up, the saved cursor is put back and cleared.
    ''' </summary>
    Private Sub UsrList2_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UsrList2.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If Math.Abs(DragStartedX - e.X) > 10 Or Math.Abs(DragStartedY - e.Y) > 10 Then
                Btn1Down = True
                If UsrList2.SelectedIndices.Count > 0 Then
                    If Not IsNothing(SavedCursor) Then Exit Sub
                    Dim hW As IntPtr = My.Resources.remove_cur2.GetHicon
                    SavedCursor = Icon.FromHandle(System.Windows.Forms.Cursors.Arrow.CopyHandle)
                    SetSystemCursor(hW, 32512)
                    Exit Sub
                Else
                    If Not IsNothing(SavedCursor) Then
                        SetSystemCursor(SavedCursor.Handle, 32512)
                        SavedCursor = Nothing
                        Exit Sub
                    End If
                End If
            End If
        End If
        If Not IsNothing(SavedCursor) Then
            SetSystemCursor(SavedCursor.Handle, 32512)
            SavedCursor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Finishes a drag-out. After the button is released (NowMB1Presssed false) following a drag,
    ''' the drag state is reset. If the pointer had left the list with rows still selected, the
    ''' cursor is restored and the selected clients are removed as with the menu item.
    ''' </summary>
    Private Sub RemoveTimer_Tick(sender As System.Object, e As System.EventArgs) Handles RemoveTimer.Tick
        If Not NowMB1Presssed And Btn1Down Then
            DragStartedX = 9999 : DragStartedY = 9999 : Btn1Down = False
            If DragOverList And UsrList2.SelectedIndices.Count > 0 Then
                SetSystemCursor(SavedCursor.Handle, 32512)
                SavedCursor = Nothing
                УдалитьИзОтчётаToolStripMenuItem_Click(Me, Nothing)
            End If
            DragOverList = False
        End If
    End Sub

    ''' <summary>
    ''' Applies gradient fills and the saved Rx/Tx visibility, then lays out the graphs for that
    ''' visibility.
    ''' </summary>
    Private Sub Speed_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        myPaneRx.Chart.Fill = New Fill(Color.White, Color.LightGoldenrodYellow, 45.0F)
        ' Установим фон панели графика
        myPaneRx.Fill = New Fill(Color.White, Color.FromArgb(220, 220, 255), 45.0F)
        zg_Rx.AxisChange()

        myPaneTx.Chart.Fill = New Fill(Color.White, Color.LightGoldenrodYellow, 45.0F)
        ' Установим фон панели графика
        myPaneTx.Fill = New Fill(Color.White, Color.FromArgb(220, 220, 255), 45.0F)
        zg_Tx.AxisChange()
        ShowRx.Checked = MyParams.Speed_ShowRx
        ShowTx.Checked = MyParams.Speed_ShowTx
        Speed_Resize(Me, Nothing)
    End Sub
    ''' <summary>
    ''' Builds the caption "Strings(496) - client, client" and trims the trailing ", ". With an
    ''' empty list, only the " - " is trimmed. The panes are taken from the graph controls on the
    ''' first call. Each call removes curves whose client is gone and appends curves for new
    ''' clients.
    ''' </summary>
    Friend Sub SetCap()
        Me.Text = Strings(496) & " - "
        Dim clientsitm As Integer
        For z = 0 To ClientsList.Count - 1
            clientsitm = ClientsList(z)
            Me.Text = Me.Text & UsersArray(clientsitm).Autorize.Client & ", "
        Next
        Me.Text = Mid(Me.Text, 1, Me.Text.Length - 2)

        If IsNothing(myPaneRx) Then
            myPaneRx = zg_Rx.GraphPane
            myPaneRx.XAxis.Title.Text = Strings(410)
            myPaneRx.YAxis.Title.Text = Strings(411)
            myPaneRx.XAxis.IsVisible = False
        End If
        If IsNothing(myPaneTx) Then
            myPaneTx = zg_Tx.GraphPane
            myPaneTx.XAxis.Title.Text = Strings(410)
            myPaneTx.YAxis.Title.Text = Strings(411)
            myPaneTx.XAxis.IsVisible = False
        End If

        ' Curves are removed walking backwards, so RemoveAt does not skip the curve after a
        ' removed one.
        For z = myPaneRx.CurveList.Count - 1 To 0 Step -1
            If Not IsNothing(myPaneRx.CurveList(z).Tag) Then
                If ClientsList.IndexOf(myPaneRx.CurveList(z).Tag) < 0 Then myPaneRx.CurveList.RemoveAt(z)
            End If
        Next
        For z = myPaneTx.CurveList.Count - 1 To 0 Step -1
            If Not IsNothing(myPaneTx.CurveList(z).Tag) Then
                If ClientsList.IndexOf(myPaneTx.CurveList(z).Tag) < 0 Then myPaneTx.CurveList.RemoveAt(z)
            End If
        Next


        ' For each client, the Rx and Tx searches jump past curve creation when a curve with that
        ' Tag already exists. A new curve gets the client's UsersArray index as its Tag.
        For n = 0 To ClientsList.Count - 1
            For z = myPaneRx.CurveList.Count - 1 To 0 Step -1
                If Not IsNothing(myPaneRx.CurveList(z).Tag) Then
                    If ClientsList(n) = myPaneRx.CurveList(z).Tag Then GoTo CurveExists
                End If
            Next
            Dim myList As New PointPairList()
            myPaneRx.AddCurve(UsersArray(ClientsList(n)).Autorize.Client & ", " & Strings(502), myList, GetRNDColor(n), SymbolType.None)
            myPaneRx.CurveList(myPaneRx.CurveList.Count - 1).Tag = ClientsList(n)
CurveExists:
            For z = myPaneTx.CurveList.Count - 1 To 0 Step -1
                If Not IsNothing(myPaneTx.CurveList(z).Tag) Then
                    If ClientsList(n) = myPaneTx.CurveList(z).Tag Then GoTo CurveExists2

                End If
            Next
            Dim myList2 As New PointPairList()
            myPaneTx.AddCurve(UsersArray(ClientsList(n)).Autorize.Client & ", " & Strings(503), myList2, GetRNDColor(n), SymbolType.None)
            myPaneTx.CurveList(myPaneTx.CurveList.Count - 1).Tag = ClientsList(n)
CurveExists2:
        Next
        ' Colours are reassigned by position, so they shift after a removal. The Tx curves are
        ' indexed with the Rx count, relying on both panes holding the same number of curves.
        For z = 0 To myPaneRx.CurveList.Count - 1
            myPaneTx.CurveList(z).Color = GetRNDColor(z)
            myPaneRx.CurveList(z).Color = GetRNDColor(z)
        Next
        ' The rows are read with the Rx curve of the same index, so the list is sized once the
        ' curves exist.
        UsrList2.VirtualListSize = ClientsList.Count

        zg_Rx.AxisChange()
        zg_Rx.Refresh()
        zg_Tx.AxisChange()
        zg_Tx.Refresh()
    End Sub
    Private myPaneRx As GraphPane
    Private myPaneTx As GraphPane
    ''' <summary>
    ''' X position for the next live point. It grows by one per tick up to 60 and then stays there.
    ''' </summary>
    Private DivX As Long = 0
    ''' <summary>
    ''' In live mode, each tick moves every point one unit left and appends the client's current
    ''' rate divided by 1024 at DivX. PointPair is a class, so changing CurrPoint moves the stored
    ''' point. Once DivX reaches 60, a curve holds 61 points from X 0 to 60: the oldest is dropped
    ''' at 61, and the new one brings it back to 61. In the history views, the tick only performs
    ''' the delayed redraw.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        Dim X As Integer, Z As Integer
        If Mnow.Checked Then
            For z = 0 To myPaneRx.CurveList.Count - 1
                If myPaneRx.CurveList(z).Points.Count > 60 Then myPaneRx.CurveList(z).RemovePoint(0)
                If myPaneTx.CurveList(z).Points.Count > 60 Then myPaneTx.CurveList(z).RemovePoint(0)
                For n = 0 To myPaneRx.CurveList(z).Points.Count - 1
                    Dim CurrPoint As PointPair = myPaneRx.CurveList(z).Points(n)
                    CurrPoint.X -= 1
                    CurrPoint = myPaneTx.CurveList(z).Points(n)
                    CurrPoint.X -= 1
                Next

                myPaneRx.CurveList(z).AddPoint((DivX), UsersArray(CInt(myPaneRx.CurveList(z).Tag)).ActiveState.CurRx / 1024)
                myPaneTx.CurveList(z).AddPoint((DivX), UsersArray(CInt(myPaneTx.CurveList(z).Tag)).ActiveState.CurTx / 1024)
            Next
            If DivX < 60 Then DivX += 1

            zg_Rx.AxisChange()
            zg_Rx.Refresh()
            zg_Tx.AxisChange()
            zg_Tx.Refresh()
        Else
            ' A pending change lies within 3333 days of now. Resetting RedrawTime to Date.MinValue
            ' pushes the difference past that, so each change causes exactly one redraw, and none
            ' happens before the first change.
            If (Now - RedrawTime).TotalDays < 3333 Then
                If (Now - RedrawTime).TotalSeconds > 1 Then
                    RedrawTime = Date.MinValue
                    ReDrawValues()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Centres LoadPanel and ChoisePanel. With both graphs shown, they are stacked in halves of the
    ''' space left of the list. With one shown, it fills that space. The last branch also runs when
    ''' neither is checked.
    ''' </summary>
    Private Sub Speed_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        On Error Resume Next
        LoadPanel.Location = New Drawing.Point((ProgressBox.Width - LoadPanel.Width) \ 2, (ProgressBox.Height - LoadPanel.Height) \ 2)
        ChoisePanel.Left = (ChoiseBox.Width - ChoisePanel.Width) \ 2
        If ShowRx.Checked And ShowTx.Checked Then
            zg_Rx.Top = 6
            zg_Rx.Size = New Drawing.Point(Width - UsrList2.Width - 34, (Height - ChoiseBox.Height - 54) \ 2)
            zg_Tx.Top = zg_Rx.Top + zg_Rx.Height + 6
            zg_Tx.Size = zg_Rx.Size
        ElseIf ShowRx.Checked Then
            zg_Rx.Top = 6
            zg_Rx.Size = New Drawing.Point(Width - UsrList2.Width - 34, (Height - ChoiseBox.Height) - 48)
        Else
            zg_Tx.Top = 6
            zg_Tx.Size = New Drawing.Point(Width - UsrList2.Width - 34, (Height - ChoiseBox.Height) - 48)
        End If
    End Sub

    ''' <summary>
    ''' Dropping clients on the Rx graph behaves like dropping them on the list.
    ''' </summary>
    Private Sub zg1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles zg_Rx.DragDrop
        UsrList2_DragDrop(sender, e)
    End Sub

    Private Sub zg1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles zg_Rx.DragEnter
        If (e.Data.GetDataPresent(DataFormats.StringFormat)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub ShowRx_CheckedChanged(sender As Object, e As System.EventArgs) Handles ShowRx.CheckedChanged
        zg_Rx.Visible = ShowRx.Checked
    End Sub

    ''' <summary>
    ''' Visibility is switched in CheckedChanged; the click then recomputes the layout for the new
    ''' combination.
    ''' </summary>
    Private Sub ShowRx_Click(sender As Object, e As System.EventArgs) Handles ShowRx.Click
        Speed_Resize(Me, Nothing)
    End Sub

    Private Sub ShowTx_CheckedChanged(sender As Object, e As System.EventArgs) Handles ShowTx.CheckedChanged
        zg_Tx.Visible = ShowTx.Checked
    End Sub

    Private Sub ShowTx_Click(sender As Object, e As System.EventArgs) Handles ShowTx.Click
        Speed_Resize(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Rows are virtual: the text comes from the client and the colour from the Rx curve at the
    ''' same index.
    ''' </summary>
    Private Sub UsrList2_RetrieveVirtualItem(sender As Object, e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles UsrList2.RetrieveVirtualItem
        Dim lvi As New ListViewItem(UsersArray(ClientsList(e.ItemIndex)).Autorize.Client, 0)
        lvi.ForeColor = myPaneRx.CurveList(e.ItemIndex).Color
        e.Item = lvi
    End Sub
    ''' <summary>
    ''' Pushed between a press on the caption button and its release. The button's rectangle is
    ''' placed by DrawButton and sized in Form1_Load.
    ''' </summary>
    Private _buttState As ButtonState = ButtonState.Normal
    Private _buttPosition As New Rectangle
    Private ToolTipTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Draws and hit-tests a TopMost toggle button in the title bar. Pointer positions come from
    ''' LParam: shifting left and back right by 16 sign-extends the low word for X, and shifting
    ''' right by 16 gives Y. Subtracting the window rectangle then makes them window-relative. A
    ''' press inside the button is not passed to the base handler, and a release inside it while
    ''' pushed toggles TopMost.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        On Error Resume Next
        Dim rc As New Rectangle
        GetWindowRect(m.HWnd, rc)
        Select Case m.Msg
            Case 133, 10
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
                m.Result = IntPtr.Zero
            Case 134
                MyBase.WndProc(m)
                DrawButton(m.HWnd)
            Case 160 'WM_NCMOUSEMOVE
                Dim X As Int32 = CInt(m.LParam) << 16 >> 16
                Dim Y As Int32 = CInt(m.LParam) >> 16
                X -= rc.Left
                Y -= rc.Top

                MyBase.WndProc(m)
                ' Err.Description is cleared so that a failure while reading the OS version skips
                ' the dwmapi call. That call is made only for a major version above 5.
                Dim enab As Boolean = False : Err.Description = ""
                If Int(Microsoft.VisualBasic.Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
                    If Err.Description.Length <= 0 Then DwmIsCompositionEnabled(enab)
                End If
                ' The tooltip is shown only when composition is off, and ToolTipTimer blocks
                ' showing it again for 3330 ms.
                If _buttPosition.Contains(New Point(X, Y)) And enab = False Then
                    If NeedToReShowToolTip Then
                        ToolTip1.Show(Strings(363), ButtonForCaptionTool, New Drawing.Point(X, 20), 3333)
                        ToolTipTimer.Interval = 3330
                        NeedToReShowToolTip = False
                        ToolTipTimer.Enabled = True
                    End If

                End If
                If Not _buttPosition.Contains(New Point(X, Y)) Then
                    If Me._buttState = ButtonState.Pushed Then
                        Me._buttState = ButtonState.Normal
                        Me.DrawButton(m.HWnd)
                    End If
                End If
            Case 161
                Dim X As Int32 = CInt(m.LParam) << 16 >> 16
                Dim Y As Int32 = CInt(m.LParam) >> 16
                X -= rc.Left
                Y -= rc.Top

                If Me._buttPosition.Contains(New Point(X, Y)) Then
                    Me._buttState = ButtonState.Pushed

                    DrawButton(m.HWnd)
                Else
                    MyBase.WndProc(m)
                End If

            Case 162
                Dim X As Int32 = CInt(m.LParam) << 16 >> 16
                Dim Y As Int32 = CInt(m.LParam) >> 16
                X -= rc.Left
                Y -= rc.Top

                If Me._buttPosition.Contains(New Point(X, Y)) AndAlso Me._buttState = ButtonState.Pushed Then
                    Me._buttState = ButtonState.Normal

                    Me.TopMost = Not Me.TopMost

                    DrawButton(m.HWnd)
                Else
                    MyBase.WndProc(m)
                End If
            Case 132
                Dim X As Int32 = CInt(m.LParam) << 16 >> 16
                Dim Y As Int32 = CInt(m.LParam) >> 16
                X -= rc.Left
                Y -= rc.Top

                If Me._buttPosition.Contains(New Point(X, Y)) Then
                    m.Result = CType(18, IntPtr)
                Else
                    MyBase.WndProc(m)
                End If

            Case Else
                DrawButton(m.HWnd)
                MyBase.WndProc(m)
        End Select
    End Sub


    ''' <summary>
    ''' Places the 16×16 button to the left of one caption button and centres it vertically in the
    ''' frame height. Example: bounds 800×600, client 784×561 and caption buttons 36 wide give x =
    ''' 800 - 36 - 16 + 8 - 10 = 746, and y2 = (39 - 16) / 2 = 11.5, stored as 12. With composition
    ''' on, the ActiveButtons menu is used and is filled only while it is empty, so handlers are
    ''' attached once. Otherwise one of four images is painted by pushed and TopMost state.
    ''' </summary>
    Private Sub DrawButton(ByVal hwnd As IntPtr)
        On Error Resume Next
        Dim hdc As IntPtr = GetWindowDC(hwnd)
        Dim i As Int32 = 1

        Using g As Graphics = Graphics.FromHdc(hdc)


            'Get the size of the title bar
            Dim y As Int32 = Me.Bounds.Height - Me.ClientRectangle.Height
            Dim xFrame As Int32 = (Me.Bounds.Width - Me.ClientRectangle.Width) \ 2


            Dim buttSize As New Size(16, 16)
            Dim x As Int32 = Me.Bounds.Width - i * SystemInformation.CaptionButtonSize.Width - buttSize.Width + xFrame - 10
            Dim y2 As Int32 = (y - buttSize.Height) / 2

            Me._buttPosition.Location = New Point(x, y2)

            Dim enab As Boolean = False
            If Int(Microsoft.VisualBasic.Split(My.Computer.Info.OSVersion, ".")(0)) > 5 Then
                DwmIsCompositionEnabled(enab)
            End If

            If enab Then
                If IsNothing(HeaderButton) Then
                    HeaderButton = New ActiveButton()

                    HeaderButton.FlatStyle = FlatStyle.Flat
                    HeaderButton.FlatAppearance.BorderSize = 0

                    HeaderButton.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton.FlatAppearance.MouseOverBackColor = Color.Transparent
                    HeaderButton2 = New ActiveButton()
                    HeaderButton2.FlatStyle = FlatStyle.Flat
                    HeaderButton2.FlatAppearance.BorderSize = 0
                    HeaderButton2.FlatAppearance.MouseDownBackColor = Color.Transparent
                    HeaderButton2.FlatAppearance.MouseOverBackColor = Color.Transparent
                    MenuButtons = ActiveMenu.GetInstance(Me)
                End If
                If Not IsNothing(MenuButtons) Then
                    If TopMost Then
                        HeaderButton.Image = My.Resources.top3
                    Else
                        HeaderButton.Image = My.Resources.top
                    End If
                    If MenuButtons.Items.Count = 0 Then
                        MenuButtons.ToolTip.SetToolTip(HeaderButton, Strings(363))
                        MenuButtons.Items.Add(HeaderButton)
                        MenuButtons.Items.Add(HeaderButton2)
                        AddHandler HeaderButton.Click, AddressOf TopMostButton_Click
                        AddHandler HeaderButton.MouseDown, AddressOf TopMostButton_MouseDown
                        AddHandler HeaderButton.MouseUp, AddressOf TopMostButton_MouseUp
                        HeaderButton2.Size = New Drawing.Point(5, 17)
                        HeaderButton.Size = New Drawing.Point(17, 17)
                        HeaderButton.Location = New Drawing.Point(14, 1)
                    End If
                End If

            Else
                If Me._buttState = ButtonState.Pushed Then
                    If TopMost Then
                        g.DrawImage(My.Resources.top4, x, y2, 16, 16)
                    Else

                        g.DrawImage(My.Resources.top2, x, y2, 16, 16)
                    End If

                Else
                    If TopMost Then
                        g.DrawImage(My.Resources.top3, x, y2, 16, 16)
                    Else
                        g.DrawImage(My.Resources.top, x, y2, 16, 16)

                    End If
                End If
            End If
        End Using
        ' The window DC is released after the Graphics made from it has been disposed.
        ReleaseDC(hwnd, hdc)
    End Sub
    Private NeedToReShowToolTip As Boolean = True
    ''' <summary>
    ''' Allows the caption tooltip to be shown again and stops the timer until the next showing.
    ''' </summary>
    Private Sub ToolTipTimer_Tick()
        NeedToReShowToolTip = True
        ToolTipTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' A second Load handler: it fixes the button size and wires the tooltip timer.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _buttPosition.Size = New Drawing.Point(16, 16)
        AddHandler ToolTipTimer.Tick, AddressOf ToolTipTimer_Tick 'Я для таймера  делаю Обрабатка события таймера()
    End Sub
    Private MenuButtons As TheCodeKing.ActiveButtons.Controls.IActiveMenu
    Private HeaderButton As TheCodeKing.ActiveButtons.Controls.ActiveButton
    Private HeaderButton2 As TheCodeKing.ActiveButtons.Controls.ActiveButton

    ''' <summary>
    ''' Reports through pfEnabled whether desktop composition is on, which decides between the
    ''' ActiveButtons menu and painting into the title bar.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmIsCompositionEnabled", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Boolean) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("dwmapi.dll", EntryPoint:="DwmEnableComposition")> _
    Protected Shared Function Win32DwmEnableComposition(ByVal uCompositionAction As UInteger) As UInteger
    End Function


    ''' <summary>
    ''' Handler for the composition-mode header button; it toggles the same TopMost state as the
    ''' painted button.
    ''' </summary>
    Private Sub TopMostButton_Click(sender As Object, e As System.EventArgs)
        TopMost = Not TopMost
    End Sub

    ''' <summary>
    ''' Shows the pressed image matching the TopMost state when the press starts.
    ''' </summary>
    Private Sub TopMostButton_MouseDown(sender As Object, e As MouseEventArgs)
        On Error Resume Next
        If TopMost Then
            sender.image = My.Resources.top4
        Else
            sender.image = My.Resources.top2
        End If
    End Sub
    ''' <summary>
    ''' Puts back the unpressed image for the TopMost state current at release.
    ''' </summary>
    Private Sub TopMostButton_MouseUp(sender As Object, e As MouseEventArgs)
        If TopMost Then
            HeaderButton.Image = My.Resources.top3
        Else
            HeaderButton.Image = My.Resources.top
        End If
    End Sub
    ''' <summary>
    ''' Translates the selected rows into UsersArray indices and passes them to
    ''' MainFRM.AddCashLocal. With nothing selected, an empty array is passed. Errors are logged
    ''' instead of being raised.
    ''' </summary>
    Private Sub GjgjkybnmfkfycToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles GjgjkybnmfkfycToolStripMenuItem.Click
        Try
            Dim xc(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(xc, 0)
            For z As Integer = 0 To xc.Length - 1
                xc(z) = ClientsList(xc(z))
            Next
            MainFRM.AddCashLocal(xc)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    Private Sub UsrList2_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles UsrList2.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Same row-to-client translation, passed to MainFRM.EditUSR.
    ''' </summary>
    Private Sub РедактироватьToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles РедактироватьToolStripMenuItem.Click
        Try
            Dim xc(UsrList2.SelectedIndices.Count - 1) As Integer
            UsrList2.SelectedIndices.CopyTo(xc, 0)
            For z As Integer = 0 To xc.Length - 1
                xc(z) = ClientsList(xc(z))
            Next
            MainFRM.EditUSR(xc, True, False)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' In the history views, the progress box is shown while the thumb moves. The value handler
    ''' then refreshes the titles and pushes the delayed redraw later.
    ''' </summary>
    Private Sub Mzoom_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles Mzoom.Scroll
        If Not Mnow.Checked Then ProgressBox.Visible = True
        Mzoom_ValueChanged(Me, Nothing)
    End Sub

End Class
End Namespace
