' The tickets window's jobs as the remote console does them: through the server.
Partial Module Core

    ''' <summary>
    ''' Queues an SMS with this text to the technician on the server (ADD_SMS).
    ''' </summary>
    Friend Sub SendSMSToMaster(Master As Settings.MasterInfo, Text As String)
        ' The send time is server time shifted back by the configured hour
        ' difference.
        Dim SMS_Info As New Settings.SMS_SEND_INFO(0, Text, FindIndexCore.FindClientLinkedToMasterGUID(Master.GUID), 0, Master.Tel, True, MyParams.ServerTime.AddHours(-MyParams.ServerTimeHoursDiff), True, -1, MyParams.SMS_To_Master_OnlyToMessangers)
        QueueSMS(SMS_Info)
    End Sub

    ''' <summary>
    ''' CreateTicket of the tickets window: the technician by his name (FIO), the files of NewUsr
    ''' attached, a visible ticket without an alert time. Readed, Status and NeedRefresh are the
    ''' server's own (a new ticket is unread and open; the window reads its list again itself).
    ''' </summary>
    Friend Function CreateTicket(ClientName As String, Prichina As String, TicketTheme As String, MasterName As String, Creator As String, Address As String, Readed As Boolean, Status As Integer, NewUsr As User, NeedRefresh As Boolean) As String
        Dim Master As Settings.MasterInfo = MyParams.TicketsMasters.Find(Function(M) M.FIO = MasterName)
        Dim NowClosing As Boolean = False
        Return CreateTicket(ClientName, Prichina, TicketTheme, Master, Creator, Address, NewUsr, "", NowClosing, Nothing, False, Nothing, True)
    End Function

    ''' <summary>
    ''' The technicians the server keeps (MyParams.TicketsMasters): name, telephone and e-mail.
    ''' </summary>
    Friend Sub ShowMasters()
        ShowListWindow(Strings(519), MyParams.TicketsMasters.ConvertAll(Function(M) New String() {M.FIO, M.Tel, M.Email}))
    End Sub

    ''' <summary>
    ''' A window listing these rows, one column a value.
    ''' </summary>
    Friend Sub ShowListWindow(Title As String, Rows As List(Of String()))
        Using F As New Form With {.Text = Title, .StartPosition = FormStartPosition.CenterScreen, .Size = New Size(520, 360), .ShowInTaskbar = False}
            Dim L As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
            For i As Integer = 0 To If(Rows.Count > 0, Rows(0).Length, 1) - 1
                L.Columns.Add("", 160)
            Next
            For Each R In Rows
                L.Items.Add(New ListViewItem(R))
            Next
            F.Controls.Add(L)
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' A test message to Tel, which the server sends through its cards (ADD_SMS).
    ''' </summary>
    Friend Sub TestSMSCard(Card As AddSMSCard, Tel As String)
        Dim SMS_Info As New Settings.SMS_SEND_INFO(0, Strings(280), Nothing, 0, Tel, True, MyParams.ServerTime.AddHours(-MyParams.ServerTimeHoursDiff), True, -1, False)
        SVC_Connector.CMD_Stack.Add("ADD_SMS" & Chr(1) & GetRandomString(15, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9}) & Chr(1) & SLC3.Get_SMS_STACK_XMLstring(SMS_Info) & Chr(1) & True)
    End Sub

End Module
