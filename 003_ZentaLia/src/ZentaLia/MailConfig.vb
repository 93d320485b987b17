' Edits the SMTP settings held in MyParams.MailInfo. INIT copies the stored values into the
' controls when the form is shown, and OK copies them back. Button1 saves the edited values first
' and then sends a test message with them. Choosing a preset in ComboBox1 overwrites the server,
' port and SSL fields. A 10 ms timer watches for Ctrl+Enter while this form is in the foreground
' and then runs the OK handler.
Namespace ZentaLia
Friend Class MailConfig
    ''' <summary>
    ''' When True, the next ComboBox1 index change is treated as a programmatic one: no confirmation
    ''' prompt, no field overwrite.
    ''' </summary>
    Private NoChangePreset As Boolean = False
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' A failing assignment is skipped and the rest still run, so the form always reaches
        ' Close.
        On Error Resume Next

        MyParams.MailInfo.SrvAdr = smtpText.Text
        MyParams.MailInfo.SrvPass = PassText.Text
        MyParams.MailInfo.SrvPort = PortText.Text
        MyParams.MailInfo.SrvAcc = NameText.Text
        MyParams.MailInfo.Theme = Theme.Text
        MyParams.MailInfo.SenderName = SenderName.Text
        MyParams.MailInfo.UseSSL = UseSSL.Checked

        Me.Close()

    End Sub

    Private Sub CButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CButton.Click
        Me.Close()
    End Sub

    Private Sub MailConfig_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Each activation disables the form while Locked is set and restarts the polling timer.
        Enabled = Not Locked
        Timer1.Enabled = True
    End Sub

    Private Sub MailConfig_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        INIT()
    End Sub

    Public Sub INIT()
        Try


            smtpText.Text = MyParams.MailInfo.SrvAdr
            PassText.Text = MyParams.MailInfo.SrvPass
            PortText.Text = MyParams.MailInfo.SrvPort
            NameText.Text = MyParams.MailInfo.SrvAcc
            Theme.Text = MyParams.MailInfo.Theme
            SenderName.Text = MyParams.MailInfo.SenderName
            UseSSL.Checked = MyParams.MailInfo.UseSSL

            ' Set before changing the index so that the handler swallows this change. It is
            ' cleared again below in case no index change fires.
            NoChangePreset = True

            ' The host is matched without regard to case, in the order shown. For example,
            ' "smtp.Gmail.com" selects index 3. If no host matches, the combo keeps its index.
            If smtpText.Text.ToUpper.Contains("MAIL.RU") Then
                ComboBox1.SelectedIndex = 1
            ElseIf smtpText.Text.ToUpper.Contains("YANDEX.RU") Then
                ComboBox1.SelectedIndex = 2
            ElseIf smtpText.Text.ToUpper.Contains("GMAIL.COM") Then
                ComboBox1.SelectedIndex = 3
            End If

            NoChangePreset = False


        Catch ex As Exception

            ErrorToLog(ex, "", False, False)

        End Try
    End Sub

    Private Sub PortText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles PortText.KeyPress
        CheckMyInt2(sender, e)

    End Sub

    Private Sub PortText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PortText.TextChanged
        CheckInt(sender, True, -32000.0F, 32000.0F)

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The fields are stored before sending so the test uses the edited values. They stay in
        ' MyParams even if the form is later cancelled. Theme is not copied here.
        MyParams.MailInfo.SrvAdr = smtpText.Text
        MyParams.MailInfo.SrvPass = PassText.Text
        MyParams.MailInfo.SrvPort = PortText.Text
        MyParams.MailInfo.SrvAcc = NameText.Text
        MyParams.MailInfo.SenderName = SenderName.Text
        MyParams.MailInfo.UseSSL = UseSSL.Checked
        Dim tmpMail As ZentaLia.Mail
        tmpMail = New ZentaLia.Mail(MyParams.MailInfo.SrvAcc, Strings(607), Nothing)
        tmpMail.Subject = Strings(607)
        tmpMail.Yell = True
        tmpMail.SendMail()
        ' The success box appears only when the mail object reports no error.
        If Not tmpMail.ErrDetected Then
            MsgBox(Strings(608), MsgBoxStyle.Information)
        End If
    End Sub

    Public Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

    End Sub


    Private Sub MailConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Timer1.Interval = 10
        GlobalEnterDown = False
        Timer1.Enabled = True

    End Sub


    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Only one change is consumed, because the flag is reset here.
        If (NoChangePreset) Then
            NoChangePreset = False
            Exit Sub
        End If

        If ComboBox1.SelectedIndex > 0 Then
        
            ' On Cancel the index returns to 0. That raises this handler again, which only
            ' re-enables the panel.
            If MsgBox(Core.Strings(965), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Select Case (ComboBox1.SelectedIndex)
                    Case 1
                        smtpText.Text = "smtp.mail.ru"
                        PortText.Text = 25

                        UseSSL.Checked = True
                    Case 2
                        smtpText.Text = "smtp.yandex.ru"
                        PortText.Text = 25

                        UseSSL.Checked = True
                    Case 3
                        smtpText.Text = "smtp.gmail.com"
                        PortText.Text = 587

                        UseSSL.Checked = True
                End Select
            Else
                ComboBox1.SelectedIndex = 0
            
            End If

        End If

        ' Manual fields are editable only with index 0, so preset values can't be altered by hand.
        PresetPanel.Enabled = ComboBox1.SelectedIndex = 0
    End Sub
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        If Me.IsDisposed Then Exit Sub
      
        ' GlobalEnterDown is cleared before calling OK so that one held Ctrl+Enter closes the form
        ' once, not on every tick.
        If Core.GetForegroundWindow = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                OKButton_Click(Me, Nothing)
            End If


        End If
     
    End Sub

    Private Sub MailConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The timer is stopped on close so it won't tick against a closed form. Disposal follows
        ' in the Disposed handler.
        Timer1.Enabled = False
    End Sub

    Private Sub MailConfig_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer1.Dispose()
    End Sub

    Private Sub ComboBox1_TextChanged(sender As Object, e As EventArgs) Handles ComboBox1.TextChanged
        PresetPanel.Enabled = ComboBox1.SelectedIndex = 0
    End Sub
End Class
End Namespace
