Namespace ZentaLia
''' <summary>
''' One SMS: the recipient (a client name or a phone number in ClientsBOX, or the clients in
''' UsersGuids), the text and the send time (the calendar day plus HH:MM). With IWillSend the window
''' queues the message itself on OK, sent through the SMS card SendWithCard (-1: the usual card);
''' otherwise the caller reads the boxes after OK.
''' </summary>
Friend Class AddSMS
    Friend IWillSend As Boolean = False
    Friend SendWithCard As Integer = -1
    Friend UsersGuids As New List(Of Long)

    Friend Property UserName As String
        Get
            Return ClientsBOX.Text
        End Get
        Set(value As String)
            ClientsBOX.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the day on the calendar and the time in HH:MM, the minutes rounded down to a multiple
    ''' of 5 (as in the calendar window).
    ''' </summary>
    Friend Sub SetTime(ByVal MyTime As Date)
        On Error Resume Next
        MonthCalendar1.SetDate(MyTime.Date)
        HH.Text = MyTime.Hour.ToString("00")
        MM.Text = ((MyTime.Minute \ 5) * 5).ToString("00")
    End Sub

    Private Function SendTime() As Date
        If HH.Text.Length = 0 Then HH.SelectedIndex = 0
        If MM.Text.Length = 0 Then MM.SelectedIndex = 0
        Return MonthCalendar1.SelectionRange.Start.AddHours(HH.Text).AddMinutes(MM.Text)
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If IWillSend Then
                If Not QueueSMS() Then Exit Sub
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the message in the SMS queue (QueueSMS: this process's, the server's for the remote
    ''' console), as the SMS scheduler does: for each client of
    ''' UsersGuids, else for the client named in ClientsBOX, else for the phone number typed there
    ''' (stored against its client when one has that number). A time outside the sending hours is
    ''' sent there only when confirmed (forced). Returns False when there is no valid recipient.
    ''' </summary>
    Private Function QueueSMS() As Boolean
        Dim Time As Date = SendTime()
        Dim Forced As Boolean = False
        If Not IsSMStime(Time) Then
            Forced = MsgBox(String.Format(Strings(971), MyParams.SMSInformer.SendStopHour, MyParams.SMSInformer.SendStartHour, Time.ToString("HH:mm")), MsgBoxStyle.OkCancel) = vbOK
        End If

        Dim Recipients As New List(Of User)
        Dim Tel As String = ""
        If UsersGuids.Count > 0 Then
            For Each G In UsersGuids
                Dim U As User = FindUSRindexFromShortGUID(G)
                If Not IsNothing(U) Then Recipients.Add(U)
            Next
        Else
            Dim U As User = FindUSRindex(ClientsBOX.Text, False, -1, False)
            If IsNothing(U) Then
                Dim NewTelBox As New TextBox
                NewTelBox.Text = ClientsBOX.Text
                CheckTel(NewTelBox, True)
                If NewTelBox.ForeColor = Good_Data_Color Then
                    U = FindUSRindexFromTel(ClientsBOX.Text)
                    If IsNothing(U) Then Tel = ClientsBOX.Text
                End If
            End If
            If Not IsNothing(U) Then Recipients.Add(U)
        End If

        If Recipients.Count = 0 And Tel.Length = 0 Then
            ClientsBOX.ForeColor = Bad_Data_Color
            Return False
        End If
        For Each U In Recipients
            Core.QueueSMS(New Settings.SMS_SEND_INFO(0, MessageTextBox.Text, U, 0, "0", True, Time, Forced, SendWithCard, MyParams.SMSOnlyToMessangers))
        Next
        If Tel.Length > 0 Then
            Core.QueueSMS(New Settings.SMS_SEND_INFO(0, MessageTextBox.Text, Nothing, 0, Tel, True, Time, Forced, SendWithCard, MyParams.SMSOnlyToMessangers))
        End If
        Return True
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ClientsBOX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClientsBOX.TextChanged
        ClientsBOX.ForeColor = SystemColors.WindowText
    End Sub

    Private Sub AddSMS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.NewICON
            Dim Names As New AutoCompleteStringCollection
            For Each U In UsersArray.ToArray
                Names.Add(U.Autorize.Client)
            Next
            ClientsBOX.AutoCompleteCustomSource = Names
            If HH.Text.Length = 0 Then SetTime(Now)
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
    End Sub

    Sub New()
        ' Runs before InitializeComponent, while the control fields are still Nothing.
        SLC.ReadTranslation(Me)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub AddSMS_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Me.Enabled = Not Locked
    End Sub
End Class
End Namespace
