Partial Friend Class MainForm
    Inherits Form

    ''' <summary>
    ''' The tool strip's settings button.
    ''' </summary>
    Friend Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1_777.Click
        Show_ToolStripButton1_Click(MyConfig_new.WhatAutoOpenInfo.FirstTab)
    End Sub

    ''' <summary>
    ''' Opens the settings window (one at a time, ConfigFormObj) on the given part, or brings the
    ''' open one to the front.
    ''' </summary>
    Friend Sub Show_ToolStripButton1_Click(WhatAutoOpen As MyConfig_new.WhatAutoOpenInfo)
        Try
            If IsNothing(ConfigFormObj) OrElse ConfigFormObj.IsDisposed Then
                ConfigFormObj = New MyConfig_new
                ConfigFormObj.WhatAutoOpen = WhatAutoOpen
                ConfigFormObj.Show()
            Else
                ConfigFormObj.Activate()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the session with the server: the connection is closed, this window hidden and the
    ''' login window shown again. Runs itself on the window's thread.
    ''' </summary>
    Friend Sub Logout()
        If InvokeRequired Then
            Invoke(Sub() Logout())
            Return
        End If
        Try
            If Not IsNothing(SVC_Connector) Then
                SVC_Connector.Disposed = True
                SVC_Connector.Close()
            End If
            ' The next logon's cashier opens this window again (MyCashier's first assignment).
            MyCashier = Nothing
            Hide()
            If Not IsNothing(MainLoginForm) AndAlso Not MainLoginForm.IsDisposed Then MainLoginForm.Show()
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the client card with the next free name and login the server gives (the login with
    ''' the client's tariff's contract prefix when logins are contract and prefix) and a random
    ''' password of the configured length and characters.
    ''' </summary>
    Friend Sub GenNewCrendals(FRM As AddUsr, ByRef NumOfLogin As Integer, U As User)
        Try
            NumOfLogin += 1
            Dim Prefix As String = ""
            If Not IsNothing(U) AndAlso Not IsNothing(U.Billing.Tarif) Then Prefix = U.Billing.Tarif.ContractPreffix
            Dim Crendals() As String = GetFirstLogin(NumOfLogin, Prefix)
            FRM.NameText.Text = Crendals(0)
            FRM.LoginText.Text = Crendals(1)
            FRM.PassText.Text = GetRandomString(MyParams.PassLenght, MyParams.CharsToLogin)
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

End Class
