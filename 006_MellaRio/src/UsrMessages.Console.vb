' The remote console's own items of the tickets window (its window has them, the server's does not).
Partial Friend Class UsrMessages
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The selected tickets' ids (the rows' Tag).
    ''' </summary>
    Private Function SelectedTicketIDs() As List(Of Long)
        Dim IDs As New List(Of Long)
        For Each i As Integer In MsgsList.SelectedIndices
            IDs.Add(CLng(MsgsList.Items(i).Tag))
        Next
        Return IDs
    End Function

    ''' <summary>
    ''' Runs the statement for each selected ticket (@p0 its id), then reads the list again.
    ''' </summary>
    Private Sub UpdateSelectedTickets(SQLtext As String, ParamArray Values() As Object)
        Try
            If MsgsList.SelectedIndices.Count = 0 Then Exit Sub
            If Not CheckDB(SQLobj2, NowClosing) Then Exit Sub
            For Each ID As Long In SelectedTicketIDs()
                SQLobj2.ExecuteSQLparams(SQLtext, False, {CObj(ID)}.Concat(Values).ToArray)
            Next
            ToolStripButton1_Click(Me, Nothing)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the selected tickets (status 1, closed now).
    ''' </summary>
    Private Sub ЗакрытьToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ЗакрытьToolStripMenuItem.Click
        If Not CheckPermission(CashierPermission.ProcessTickets) Then Exit Sub
        UpdateSelectedTickets("UPDATE `tickets` SET `ticketstatus` = 1, `closedate` = @p1 WHERE `id` = @p0;", Now.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    ''' <summary>
    ''' Marks the selected tickets read.
    ''' </summary>
    Private Sub ToolStripMenuItem8_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem8.Click
        UpdateSelectedTickets("UPDATE `tickets` SET `ticketreaded` = 1 WHERE `id` = @p0;")
    End Sub

    ''' <summary>
    ''' The overdue tickets: the open ones older than their type allows (the server's days of the
    ''' type, or of the three own types).
    ''' </summary>
    Private Sub ПросроченныеToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПросроченныеToolStripMenuItem.Click
        Try
            FilterState = 2
            ToolStripButton1_Click(Me, Nothing)
            TicketsLayoutList.RemoveAll(Function(i)
                                            Dim T As Settings.TicketsTypeInfo = FindIndexCore.FindTicketTypeByID(CLng(TicketsList(i)(5)), True)
                                            Return IsNothing(T) OrElse CDate(TicketsList(i)(2)).AddDays(T.DaysToExpired) > Now
                                        End Function)
            MsgsList.VirtualListSize = TicketsLayoutList.Count
            MsgsList.Refresh()
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the selected tickets' clients in the main window's list.
    ''' </summary>
    Private Sub ПерейтиКАбонентамToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ПерейтиКАбонентамToolStripMenuItem.Click
        Dim Names As New List(Of String)
        For Each i As Integer In MsgsList.SelectedIndices
            Dim Name As String = MsgsList.Items(i).SubItems(2).Text
            If Name.Length > 0 AndAlso Not Names.Contains(Name) Then Names.Add(Name)
        Next
        If Names.Count = 0 Then Exit Sub
        MainFRM.Filter_777.Text = Join(Names.ToArray, ";")
        ShowWorkDirs()
    End Sub

    ''' <summary>
    ''' Asks the server for the settings of the technicians' ticket messages.
    ''' </summary>
    Private Sub Conf_Click(sender As Object, e As EventArgs) Handles Conf.Click
        If Not CheckPermission(CashierPermission.Administration) Then Exit Sub
        SVC_Connector.CMD_Stack.Add("GET_MASTER_TICKET_SMS_PARAMS")
    End Sub

    ''' <summary>
    ''' Keeps where the list was clicked: the point and the column under it.
    ''' </summary>
    Private Sub MsgsList_MouseDown(sender As Object, e As MouseEventArgs) Handles MsgsList.MouseDown
        MouseClickX = e.X
        MouseClickY = e.Y
        Dim Hit As ListViewHitTestInfo = MsgsList.HitTest(e.Location)
        CurColumnIndex = If(IsNothing(Hit.SubItem), -1, Hit.Item.SubItems.IndexOf(Hit.SubItem))
    End Sub

    ''' <summary>
    ''' A changed search text (typed or pasted) is applied by the filter timer a moment later.
    ''' </summary>
    Private Sub SearchBox_TextChanged(sender As Object, e As EventArgs) Handles SearchBox.TextChanged
        If SearchBox.ForeColor = Color.Black Then FilterTime = Now
    End Sub

End Class
