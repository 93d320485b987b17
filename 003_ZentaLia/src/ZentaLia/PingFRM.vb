' Pings the user's first IP address through a MikroTik router. On Shown it picks the first
' connection entry the user is linked to, logs in, and sends nine single-count ping commands. It
' parses each reply and appends a line with running received and loss totals to PingText. When
' AllTime is checked, Timer1 reruns the whole sequence after each completed run.
Imports ZentaLia.Core
Namespace ZentaLia
Friend Class PingFRM
    Friend U As User
    ''' <summary>
    ''' Received and Loss are form-level running totals. Nothing here resets them, so they keep
    ''' growing across timer repeats and AllTime clicks.
    ''' </summary>
    Private Received As Integer = 0
    Private Loss As Integer = 0
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        On Error Resume Next
        Close()
    End Sub
    Private Sub PingFRM_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Enabled = Not Locked
    End Sub

    Private Sub PingFRM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PingPacketSize.Text = MyParams.PingPacketSize
    End Sub

    Private Sub PingFRM_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            Try
                EnableDoubleBuffer(PingText)
            Catch ex As Exception
            End Try
            Application.DoEvents()
            ' With no user or an empty first IP address, the method returns silently without
            ' showing the failure message.
            If IsNothing(U) Then Exit Sub
            If U.Autorize.IP_MAC(0).IP.Length < 1 Then Exit Sub
            'сначала найдем подключение к микротику
            Dim ParamCnct As Integer = -1
            ' The first index for which LinkedToTik2 returns True wins. If none matches, ParamCnct
            ' stays -1 and control falls through to the failure message.
            For k As Integer = 0 To MyParams.ConnectParams.Count - 1
                If U.Billing.LinkedToTik2(k, False) Then
                    ParamCnct = k
                    Exit For
                End If
            Next
            If ParamCnct > -1 Then
                Dim TIK As Mikrotik = Nothing
                TIK = New Mikrotik(MyParams.ConnectParams(ParamCnct).GUID)
                TIK.ParentGUID = MyParams.ConnectParams(ParamCnct).GUID
                If Not IsNothing(TIK.ConnectToMikroTik(False)) Then
                    If Not TIK.Login(MyParams.ConnectParams(ParamCnct).Login, MyParams.ConnectParams(ParamCnct).Pass, False) Then
                        TIK.Close()
                    End If
                End If
                ' A failed connect, or a failed login (which closes the link), leaves TIK
                ' disconnected and jumps to the failure message.
                If Not TIK.Connected Then GoTo 2
                'а то мало ли успели закрыть
                Try
                Dim StrBuffer As System.Text.StringBuilder = New Text.StringBuilder
                ' Runs nine rounds, x from 0 to 8. Each round first yields to the UI and pauses
                ' 111 ms.
                For x As Integer = 0 To 8
                    Application.DoEvents()
                    Threading.Thread.Sleep(111)
                    ' Non-numeric input keeps the default of 1024. Otherwise the value is clamped,
                    ' so "10" becomes 28 and "70000" becomes 65535.
                    Dim Size As Integer = 1024
                    If IsNumeric(PingPacketSize.Text) Then
                        Size = PingPacketSize.Text
                        If Size < 28 Then Size = 28
                        If Size > 65535 Then Size = 65535
                    End If
                    ' The command is sent word by word; only the final word passes True.
                    TIK.Send("/ping", False)
                    TIK.Send("=address=" & U.Autorize.IP_MAC(0).IP, False)
                    TIK.Send("=interval=0.11", False)
                    TIK.Send("=size=" & Size, False)
                    TIK.Send("=count=1", True)
                    Dim TestValue As List(Of String) = TIK.ReadToEnd(False, 0L, False)
                    Text = "Ping - " & U.Autorize.Client & " (" & U.Autorize.IP_MAC(0).IP & ")"
                    Dim T As MTRI
                    For Each s As String In TestValue
                        T = MTstackF.FindParams(s)
                        If IsNumeric(T.received) Then
                            Received += T.received
                        End If
                        ' Leading zeros are stripped, so "050" becomes "50". A plain "0" becomes
                        ' empty, fails IsNumeric, and is reset to "0" before being added.
                        Dim MBS As String = T.packet_loss.TrimStart("0")
                        If Not IsNumeric(MBS) Then MBS = "0"
                        Loss += MBS
                        ' Str adds a leading space for positive numbers, so the round number
                        ' appears as " 1" to " 9".
                        StrBuffer.Append(String.Format(Strings(547), T.Time, T.size, Str(x + 1), Received, Loss) & vbCrLf)
                    Next
                    ' Text shorter than 10 characters is replaced rather than appended to.
                    If PingText.Text.Length < 10 Then PingText.Text = ""
                    PingText.Text &= StrBuffer.ToString
                    ' Clearing the buffer makes each round append only its own lines.
                    StrBuffer.Length = 0
                    Try
                        ' On empty text the start would be -1, which throws; the Try swallows
                        ' that.
                        PingText.SelectionStart = PingText.Text.Length - 1
                    Catch ex As Exception

                    End Try

                    PingText.SelectionLength = 0
                    PingText.ScrollToCaret()
                Next
                Finally
                    ' The connection is closed even if a round throws.
                    TIK.Close()
                End Try
                ' The timer is armed only after a completed run. Timer1_Tick disables it before
                ' rerunning, so runs never overlap.
                If AllTime.Checked Then Timer1.Enabled = True
                Exit Sub
            End If
2:
            MsgBox(Strings(548), MsgBoxStyle.Exclamation)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub
  
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        PingFRM_Shown(Me, Nothing)
    End Sub
    Private Sub AllTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllTime.CheckedChanged
    End Sub
    Private Sub AllTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllTime.Click
        ' A click reruns the sequence immediately, whether the box was just checked or unchecked.
        PingFRM_Shown(Me, Nothing)
    End Sub
    Public Sub New()
        ' Translations are read before the controls are created.
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Private Sub PingPacketSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PingPacketSize.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub PingPacketSize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PingPacketSize.TextChanged
        ' CheckInt bounds the text to 28 through 65535. The value is saved to MyParams only when
        ' the box shows Good_Data_Color, and any conversion error is ignored.
        InputCore.CheckInt(sender, True, 65535, 28)
        If PingPacketSize.ForeColor = Good_Data_Color Then
            Try : MyParams.PingPacketSize = PingPacketSize.Text : Catch ex As Exception : End Try
        End If
    End Sub
End Class
End Namespace
