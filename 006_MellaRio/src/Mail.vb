Imports System.Net.Mail

''' <summary>
''' An e-mail the console sends itself through the SMTP account of the settings
''' (MyParams.MailInfo): a ticket's notice to the addresses and masters the settings name.
''' </summary>
Friend Class Mail
    Friend ToAdr As String = ""
    Friend Text As String = ""
    Friend Subject As String = ""
    Friend Yell As Boolean = False
    Friend User As User
    Friend ErrDetected As Boolean
    Friend ErrorText As String = ""

    Public Sub New(ByVal ToAdr_ As String, ByVal Text_ As String, Optional ByVal User_ As User = Nothing)
        ToAdr = ToAdr_
        Text = Text_
        User = User_
    End Sub

    ''' <summary>
    ''' Sends the text to ToAdr (addresses split by ";"), or without it to the client's e-mail,
    ''' under Subject or else the account's theme. The sender is the account, with the server's
    ''' domain added when it has no "@". Errors are logged and kept in ErrorText.
    ''' </summary>
    Friend Sub SendMail()
        Try
            Dim MailInfo As Settings.MailAcc = MyParams.MailInfo
            If MailInfo.SrvAcc.Length = 0 Or MailInfo.SrvAdr.Length = 0 Then
                ErrorText = Strings(871)
                ErrDetected = True
                Exit Sub
            End If
            Dim Sender As String = MailInfo.SrvAcc
            If Not Sender.Contains("@") Then
                Dim tk() As String = MailInfo.SrvAdr.Split("."c)
                If tk.Length >= 2 Then Sender = Sender & "@" & tk(tk.Length - 2) & "." & tk(tk.Length - 1)
            End If
            Using eMail As New MailMessage
                eMail.From = New MailAddress(Sender, MailInfo.SenderName)
                Dim Adrs As String = If(ToAdr.Length > 0, ToAdr, If(IsNothing(User), "", User.PersonalInfo.Mail))
                For Each Adr As String In Adrs.Split(";"c)
                    If Adr.Trim.Length > 2 Then eMail.To.Add(Adr.Trim)
                Next
                If eMail.To.Count = 0 Then Exit Sub
                eMail.Subject = If(Subject.Length = 0, MailInfo.Theme, Subject)
                eMail.Body = Text
                Dim Port As Integer = 25
                Integer.TryParse(MailInfo.SrvPort, Port)
                Using SmtpServer As New SmtpClient(MailInfo.SrvAdr.Trim, If(Port > 0, Port, 25))
                    SmtpServer.UseDefaultCredentials = MailInfo.MailUseNTLM
                    SmtpServer.DeliveryMethod = SmtpDeliveryMethod.Network
                    If Not MailInfo.MailUseNTLM Then SmtpServer.Credentials = New Net.NetworkCredential(MailInfo.SrvAcc, MailInfo.SrvPass)
                    SmtpServer.EnableSsl = MailInfo.UseSSL
                    SmtpServer.Timeout = 300000
                    SmtpServer.Send(eMail)
                End Using
            End Using
        Catch ex As Exception
            ErrDetected = True
            ErrorText = ex.Message
            ErrorToLog(ex, "", False, False)
        End Try
    End Sub
End Class
