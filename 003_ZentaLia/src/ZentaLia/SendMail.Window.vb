Namespace ZentaLia
''' <summary>
''' An e-mail to the addresses in Mails (";"-separated): the subject in MailSubject and the text in
''' MailText go out through the mail settings (class Mail) when Button1 is clicked.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Class SendMail
    Inherits System.Windows.Forms.Form

    Friend WithEvents MailSubject As System.Windows.Forms.TextBox
    Friend WithEvents MailText As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    ''' <summary>The addresses the mail goes to, ";"-separated.</summary>
    Friend Mails As String = ""

    Friend Sub New()
        InitializeComponent()
        SLC.ReadTranslation(Me)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MailSubject = New System.Windows.Forms.TextBox()
        Me.MailText = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.MailSubject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MailSubject.Location = New System.Drawing.Point(12, 12)
        Me.MailSubject.Size = New System.Drawing.Size(456, 20)
        Me.MailSubject.TabIndex = 0
        Me.MailSubject.Name = "MailSubject"
        Me.MailText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MailText.Location = New System.Drawing.Point(12, 40)
        Me.MailText.Multiline = True
        Me.MailText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.MailText.Size = New System.Drawing.Size(456, 250)
        Me.MailText.TabIndex = 1
        Me.MailText.Name = "MailText"
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.Image = Global.My.Resources.Resources.stock_calc_accept
        Me.Button1.Location = New System.Drawing.Point(356, 298)
        Me.Button1.Size = New System.Drawing.Size(54, 30)
        Me.Button1.TabIndex = 2
        Me.Button1.Name = "Button1"
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Image = Global.My.Resources.Resources.stock_calc_cancel
        Me.Button2.Location = New System.Drawing.Point(414, 298)
        Me.Button2.Size = New System.Drawing.Size(54, 30)
        Me.Button2.TabIndex = 3
        Me.Button2.Name = "Button2"
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(480, 340)
        Me.Controls.Add(Me.MailSubject)
        Me.Controls.Add(Me.MailText)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = "SendMail"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Sends the mail on a thread of its own, as SendEmail does, and closes the window; nothing
    ''' goes out when there is no address.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If Mails.Trim(";"c, " "c).Length > 0 Then
                Dim TMM As New Mail(Mails, MailText.Text, Nothing)
                TMM.Subject = MailSubject.Text
                TMM.Yell = False
                Dim th As New Threading.Thread(AddressOf TMM.SendMail)
                th.Start()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False, False)
        End Try
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

End Class
End Namespace
