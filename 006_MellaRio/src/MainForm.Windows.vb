Imports System.Xml

' The remote console's own part of the main window's jobs: what it does through the server where
' the local console works in process (003_ZentaLia/src/ZentaLia/MainForm.Windows.vb).
Partial Friend Class MainForm

    ''' <summary>
    ''' The clients of a configuration XML file (/MikroBill_config/Users/UserItem, as the export
    ''' writes it), each sent to the server as a new client (ADD_USER).
    ''' </summary>
    Friend Sub ImportClientsXML()
        Try
            Using OFD As New OpenFileDialog With {.Filter = "XML|*.xml"}
                If OFD.ShowDialog <> DialogResult.OK Then Exit Sub
                Dim Doc As New XmlDocument
                Doc.Load(OFD.FileName)
                For Each N As XmlNode In Doc.SelectNodes("/MikroBill_config/Users/UserItem")
                    Dim G As Long = GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
                    SVC_Connector.CMD_Stack2.Add(New ServiceConnector.CMD_Stack_info(String.Join(ChrW(1), {"ADD_USER", CStr(G), N.OuterXml, "0"}), G))
                Next
            End Using
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The console is locked by ending the session: the login window asks again.
    ''' </summary>
    Friend Sub LockConsole()
        Logout()
    End Sub

    ''' <summary>
    ''' The settings window (the cashiers are one of its parts).
    ''' </summary>
    Friend Sub ShowSettings()
        Show_ToolStripButton1_Click(MyConfig_new.WhatAutoOpenInfo.FirstTab)
    End Sub

    Friend Sub ShowCashiers()
        ShowSettings()
    End Sub

    ''' <summary>
    ''' The news the server's clients see (the database's news), in the server's console's window.
    ''' </summary>
    Friend Sub ShowNews()
        Call New News().Show()
    End Sub

    ''' <summary>
    ''' The windows the server's own console has for these jobs (the clients' statuses, the
    ''' database's upgrade) edit the settings the server sends: here the settings window.
    ''' </summary>
    Friend Sub ShowStatuses()
        ShowSettings()
    End Sub

    Friend Sub UpdateDatabase()
        ShowSettings()
    End Sub

    ''' <summary>
    ''' The load graph: the routers' line load is the server's, so the selected clients' speed
    ''' graph.
    ''' </summary>
    Friend Sub ShowLineLoad()
        SpeedGraph_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The routers are the server's: their diagnosis and reboot are set in the settings window.
    ''' </summary>
    Friend Sub DiagnoseRouters()
        ShowSettings()
    End Sub

    Friend Sub RebootRouters()
        ShowSettings()
    End Sub

    ''' <summary>
    ''' This console with the session's server, login and password.
    ''' </summary>
    Friend Sub GetConsoleStart(ByRef Exe As String, ByRef Server As String, ByRef Login As String, ByRef Password As String)
        Exe = Application.ExecutablePath
        Server = CurrServiceSrvIP
        Login = Service_Login
        Password = Service_Password
    End Sub

    ''' <summary>
    ''' The days the client's balance was positive in the last month, as the server answers
    ''' GET_USER_DAYS (the days joined by ";").
    ''' </summary>
    Friend Function GetActiveDays(U As User) As List(Of Date)
        Dim Days As New List(Of Date)
        Dim G As Long = GetRandomString(15, {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        SVC_Connector.CMD_Stack.Add(String.Join(ChrW(1), {"GET_USER_DAYS", CStr(G), CStr(U.Autorize.ShortGUID)}))
        Dim W As ServiceConnector.WaiterInfo = GetWaiter(G)
        If Not IsNothing(W) AndAlso W.Res.Length > 2 Then
            For Each D As String In W.Res(2).Split(";"c)
                If IsDate(D) Then Days.Add(CDate(D))
            Next
        End If
        Return Days
    End Function

    ''' <summary>
    ''' The payments read from e-mail or SMS: the payments window (the log window that reads them
    ''' again is the server's).
    ''' </summary>
    Private Sub PayLog_Click(sender As Object, e As EventArgs) Handles ЛогПополненийЧерезEmailToolStripMenuItem.Click, ЛогПополненийЧерезSMSToolStripMenuItem.Click
        ShowPayments(New List(Of User))
    End Sub

    ''' <summary>
    ''' The wheel scrolls the menu's items.
    ''' </summary>
    Private Sub ContextMenuStrip2_MouseWheel(sender As Object, e As MouseEventArgs) Handles ContextMenuStrip2.MouseWheel
        ScroolStripMenu(ContextMenuStrip2, e)
    End Sub

    ''' <summary>
    ''' The payments window of these clients (all clients when there are none).
    ''' </summary>
    Friend Sub ShowPayments(Users As List(Of User))
        OpenWindow(Function()
                       Dim F As New MoneyBilling
                       F.ClientsList = Users.Cast(Of Object).ToList
                       F.AllClients.Checked = Users.Count = 0
                       Return F
                   End Function, MoneysWindows)
    End Sub

End Class
