Imports System.Windows.Forms
Imports Xunit
Imports ZentaLia

Partial Public Class LocalConsoleJobsTests

    ''' <summary>
    ''' The main window (WithMainWindow) with its list filled and the two clients of AddClients selected.
    ''' </summary>
    Private Shared Sub WithBothClientsSelected(Body As Action(Of MainForm))
        WithMainWindow(Sub(F)
                           F.ProcessColumns()
                           F.FillUsersList()
                           F.UsersList.SelectedIndices.Add(0)
                           F.UsersList.SelectedIndices.Add(1)
                           Body(F)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Reports: today's flow table holds three flows of the two clients selected in the list
    ''' (two of client1 to 10.1.1.1, one of client2 to 10.2.2.2); the activity window of the main
    ''' menu reads them and its report window ranks the addresses by traffic and by flows and
    ''' totals the traffic.
    ''' </summary>
    <Fact>
    Public Sub NetworkReportRanksTheActivityWindowsFlows()
        Dim Table As String = "trafflow2_" & Today.ToString("yyyy-MM-dd")
        Sql("CREATE TABLE IF NOT EXISTS `" & Table & "` (`usr` MEDIUMINT UNSIGNED not null, `timeval` INT not null, `ip` INT not null, `port` smallint not null, `protocolanddirection` tinyint UNSIGNED not null, `trafsize` BIGINT UNSIGNED not null, `acc_index` tinyint UNSIGNED not null, `host` tinytext NULL) ENGINE = MyISAM")
        Sql("DELETE FROM `" & Table & "`")
        AddClients()
        For Each U In Core.UsersArray
            U.Autorize.ShortGUID2 = 0
        Next
        Dim Time As Long = CLng((Now.AddMinutes(-10) - #1/1/1970#).TotalSeconds)
        For Each Flow In {(0, "10.1.1.1", 1000), (0, "10.1.1.1", 1000), (1, "10.2.2.2", 5000)}
            Sql("INSERT INTO `" & Table & "` VALUES (" & Core.UsersArray(Flow.Item1).Autorize.ShortGUID2 & "," & Time & "," & BitConverter.ToInt32(Net.IPAddress.Parse(Flow.Item2).GetAddressBytes, 0) & "," & (443 - 32768) & ",134," & Flow.Item3 & ",0,NULL)")
        Next
        Core.MyParams.NetReportSize1 = 10 : Core.MyParams.NetReportSize2 = 10
        WithBothClientsSelected(
            Sub(F)
                F.NetActivity.PerformClick()
                Dim Act = Opened(Of Activity)()
                Act.TabControl1.SelectedIndex = 1
                Assert.True(MyConfigTests.PumpUntil(Function() Act.FlowList.VirtualListSize = 3), "the activity window shows " & Act.FlowList.VirtualListSize & " flows")
                Dim Rows As String() = Nothing
                Answer(Of NetReport)(Sub(R)
                                         ' The report is built when the window is shown; its button is back once it is done.
                                         Dim Built As New Timer With {.Interval = 100}
                                         AddHandler Built.Tick, Sub()
                                                                    If Not R.Button1.Enabled Then Exit Sub
                                                                    Built.Stop()
                                                                    Rows = Enumerable.Range(0, R.ResultList.VirtualListSize).Select(Function(i) R.ResultList.Items(i).SubItems(1).Text & "=" & R.ResultList.Items(i).SubItems(2).Text).Where(Function(T) T <> "=").ToArray
                                                                    R.CButton.PerformClick()
                                                                End Sub
                                         Built.Start()
                                     End Sub)
                Act.Top10.PerformClick()
                Assert.Equal({"10.2.2.2=5 000", "10.1.1.1=2 000", "10.1.1.1=2", "10.2.2.2=1"}, Rows.Take(4).ToArray)
                Assert.StartsWith("7 000=", Rows.Last)
            End Sub)
    End Sub

End Class
