' Collects a contact email, a name and bug text, then sends them as query parameters of an HTTP
' GET to MyParams.BugReportURL and shows the server's reply or the error text. Button1 instead
' mails the bug text, with the configuration file attached, through the Mail class once mail
' settings exist. AddBug_Layout refills the contact fields from MyParams once per showing. A 10 ms
' timer polls the shared GlobalCtrlDown and GlobalEnterDown flags so Ctrl+Enter submits while this
' form is in the foreground.
Namespace ZentaLia
Friend Class AddBug
    Private Sub CButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        On Error Resume Next
        ' Both values are stored before validation, so even a rejected submit is remembered and
        ' refilled by AddBug_Layout next time.
        MyParams.ClientEmail = Me.Email.Text.Trim(" "c)
        MyParams.ClientName = Me.FIO.Text.Trim(" "c)

        ' The check uses the untrimmed text, so "ab " with its trailing space has length 3 and
        ' passes.
        If Me.Email.Text.Length < 3 Then
            MsgBox(Strings(239), MsgBoxStyle.Information)
            Me.Email.Focus()
            Exit Sub
        End If
        Dim WC As New System.Net.WebClient, DownRes As String
        DownRes = ""
        Dim BuildAndVersion As String = ""
        ' A revision above zero yields "_R" plus revision+1, e.g. revision 4 gives "_R5"; revision
        ' 0 adds nothing.
        If My.Application.Info.Version.Revision > 0 Then
            BuildAndVersion = "_R" & (My.Application.Info.Version.Revision + 1)
        End If
        Dim TD As String = ""
        Dim fi As New System.IO.FileInfo(Application.ExecutablePath)
        TD = CStr(fi.LastWriteTime)
        If My.Application.Info.Version.Revision > 0 Then
            BuildAndVersion = "_R" & (My.Application.Info.Version.Revision + 1)
        End If
        ' This version line, ending with the executable's last write time, is prepended to the
        ' user's bug text in the request.
        Dim Mess As String = vbNewLine & Strings(26) & _
            My.Application.Info.Version.Major & "." & _
            My.Application.Info.Version.Minor & "." & _
            My.Application.Info.Version.Build & _
            BuildAndVersion & ", " & _
            MyParams.Suffix & _
            " сборка: " & _
            CStr(fi.LastWriteTime) & vbNewLine
        ' Under On Error Resume Next, clearing the description lets the check after the download
        ' detect a failed request; DownRes then stays empty and the error is shown instead.
        Err.Description = ""
        DownRes = WC.DownloadString(MyParams.BugReportURL & "?bugtext=" & Uri.EscapeDataString(Mess & _
                                    Me.BugText.Text) & _
                                    "&mail=" & Uri.EscapeDataString(Me.Email.Text) & _
                                    "&fio=" & Uri.EscapeDataString(Me.FIO.Text))
        If Err.Description.Length > 0 Then
            MsgBox(Err.Description, MsgBoxStyle.Exclamation)
        Else
            If DownRes.Length > 0 Then
                MsgBox(DownRes, MsgBoxStyle.Information)
            End If
        End If
        Me.Close()
    End Sub

    Private Sub AddBug_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The form is disabled while the shared Locked flag is set.
        Me.Enabled = Not Locked
    End Sub

    Private StoredValuesShown As Boolean

    Private Sub AddBug_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        If StoredValuesShown Then Exit Sub
        ' The flag becomes True only once the form is Visible, so layout passes before showing
        ' keep refilling; FormClosed resets it for the next showing.
        StoredValuesShown = Me.Visible
        Me.Email.Text = MyParams.ClientEmail
        Me.FIO.Text = MyParams.ClientName
        ' Focus skips to the bug text only when both contact fields are already filled.
        If Me.Email.Text.Length > 0 And Me.FIO.Text.Length > 0 Then
            Me.BugText.Select()
        End If
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Either setting shorter than 3 characters opens MailConfig and returns without sending;
        ' the user must click again afterwards.
        If MyParams.MailInfo.SrvAcc.Length < 3 Or MyParams.MailInfo.SrvAdr.Length < 3 Then
            MsgBox(Strings(240), MsgBoxStyle.Information)
            MailConfig.ShowDialog()
            Exit Sub
        Else
            If MsgBox(Strings(241), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Dim bugtext As String
                ' Line breaks become spaces so the default text fits the single-line InputBox.
                bugtext = InputBox(Strings(242), "", Me.BugText.Text.Replace(Chr(13) & Chr(10), " "), -1, -1)
                Dim AdmMail As New Mail(MyParams.MailInfo.SrvAcc, "EldaTor DEBUG. " & Strings(243), Nothing)
                AdmMail.Subject = "EldaTor DEBUG. " & Strings(243)
                AdmMail.ToAdr = "developer@mail.example"
                AdmMail.Text = bugtext
                ' The attachment is the configuration path with "_tmp" removed.
                AdmMail.AttachFile.Add(GetConfigName().Replace("_tmp", ""))
                AdmMail.SendMail()
                ' Success is judged only by an empty ErrorText after SendMail.
                If AdmMail.ErrorText.Length = 0 Then
                    MsgBox(Strings(244), MsgBoxStyle.Information)
                Else
                    MsgBox(AdmMail.ErrorText, MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub


    Private Sub AddBug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        ' Clearing the shared Enter flag stops a key press made before opening from submitting at
        ' once.
        GlobalEnterDown = False
        Timer1.Enabled = True
    End Sub

    Private Sub AddBug_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        StoredValuesShown = False
        Timer1.Stop()
    End Sub

    Private Sub AddBug_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        InitializeComponent()
    End Sub

    Friend WithEvents Timer1 As New System.Windows.Forms.Timer

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If IsDisposed Then Exit Sub

        If GetForegroundWindow() = Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                ' The flag is cleared before calling OKButton_Click, so one Ctrl+Enter submits
                ' only once.
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If
        End If
    End Sub

End Class
End Namespace
