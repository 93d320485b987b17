Imports System.IO

''' <summary>
''' Start form: takes the server address (host:port), the login and the password, and connects
''' through ServiceConnector. Once the server's cashier list has named this login's cashier (the
''' first MyCashier assignment calls LoadCommandStack), MainForm opens as MainFRM. The arguments
''' "/CONNECT hex /ASADMIN" that RestartMeAsAdmin passes bring the three values encrypted and
''' connect at once.
''' </summary>
Partial Friend Class MainLogin

    Private AutoConnect As Boolean

    Private Sub MainLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MainLoginForm = Me
        Try
            Dim Args = Command().Split(" "c)
            For i = 0 To Args.Length - 2
                If Args(i).ToUpper = "/CONNECT" Then
                    Dim Plain = New Crypto().DecryptBinary(New MemoryStream(GetByteArrayFromHEXstring(Args(i + 1))))
                    Dim P = Split(Plain, "||")
                    If P.Length >= 3 Then
                        CurrServiceSrvIP = P(0) : Service_Login = P(1) : Service_Password = P(2)
                        AutoConnect = True
                    End If
                End If
            Next
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
        End Try
        ServerText.Text = CurrServiceSrvIP
        LoginText.Text = Service_Login
        PassText.Text = Service_Password
    End Sub

    Private Sub MainLogin_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If AutoConnect Then ConnectButton.PerformClick()
    End Sub

    Private Sub ConnectButton_Click(sender As Object, e As EventArgs) Handles ConnectButton.Click
        CurrServiceSrvIP = ServerText.Text.Trim
        Service_Login = LoginText.Text
        Service_Password = PassText.Text
        Dim HostPort = CurrServiceSrvIP.Split(":"c)
        Dim Port As Integer
        If HostPort.Length <> 2 OrElse Not Integer.TryParse(HostPort(1), Port) Then
            StateLabel.Text = ServerLabel.Text
            ServerText.Focus()
            Return
        End If
        ConnectButton.Enabled = False
        StateLabel.Text = ""
        Try
            If Not IsNothing(SVC_Connector) Then
                SVC_Connector.Disposed = True
                SVC_Connector.Close()
            End If
            SVC_Connector = New ServiceConnector(HostPort(0), Port, Service_Login, Service_Password, GetType(ServiceConnector_Core))
            SVC_Connector.Connect()
            ' Waits at most 40 seconds for GOOD_LOGIN or a refusal, keeping the form alive.
            Dim Start = Now
            Do While Not SVC_Connector.GoodLogin AndAlso IsNothing(SVC_Connector.LoginResult) AndAlso (Now - Start).TotalSeconds < 40
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            If Not SVC_Connector.GoodLogin Then
                ShowRefusal(SVC_Connector.LoginResult)
                SVC_Connector.Disposed = True
                SVC_Connector.Close()
            End If
        Catch ex As Exception
            StateLabel.Text = ex.Message
            ErrorToLog(ex, "", False, False)
        End Try
        ConnectButton.Enabled = True
    End Sub

    ''' <summary>
    ''' A logon that did not go through names the box at fault and selects it, as a server text
    ''' that cannot be read does: the password for an unknown login and password (BAD_LOGIN -1),
    ''' the login for a cashier who is switched off or may not use this console (BAD_LOGIN 1, 2)
    ''' or may not connect now or from here (BAD_TIME_TO_CONNECT, BAD_LOGON_IP), the server when
    ''' it dropped the connection or did not answer.
    ''' </summary>
    Private Sub ShowRefusal(Result As String())
        Dim Box As TextBox = ServerText
        Dim Lbl As Label = ServerLabel
        If Not IsNothing(Result) Then
            Select Case Result(0)
                Case "BAD_LOGIN"
                    If Result.Length > 1 AndAlso Result(1) = "-1" Then
                        Box = PassText : Lbl = PassLabel
                    Else
                        Box = LoginText : Lbl = LoginLabel
                    End If
                Case "BAD_LOGON_IP", "BAD_TIME_TO_CONNECT"
                    Box = LoginText : Lbl = LoginLabel
            End Select
        End If
        StateLabel.Text = Lbl.Text
        Box.Focus()
        Box.SelectAll()
    End Sub

    Private Sub CButton_Click(sender As Object, e As EventArgs) Handles CButton.Click
        Close()
    End Sub

    ''' <summary>
    ''' Opens MainForm for the cashier the server named and hides the login; closing MainForm
    ''' closes the program. Called from the connector's thread, so it runs itself on the form's.
    ''' </summary>
    Friend Sub LoadCommandStack(Cashier As Settings.CashierInfo)
        If InvokeRequired Then
            Invoke(Sub() LoadCommandStack(Cashier))
            Return
        End If
        If IsNothing(MainFRM) OrElse MainFRM.IsDisposed Then
            MainFRM = New MainForm
            AddHandler MainFRM.FormClosed, Sub() Close()
        End If
        Hide()
        MainFRM.Show()
    End Sub

    ''' <summary>
    ''' Inverse of GetHEXstringFromByteArray: two hex digits per byte.
    ''' </summary>
    Private Shared Function GetByteArrayFromHEXstring(Hex As String) As Byte()
        Dim B(Hex.Length \ 2 - 1) As Byte
        For i = 0 To B.Length - 1
            B(i) = Convert.ToByte(Hex.Substring(i * 2, 2), 16)
        Next
        Return B
    End Function

End Class
