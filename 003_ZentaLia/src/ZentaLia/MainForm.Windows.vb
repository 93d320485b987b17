' The local console's own part of the main window's jobs: what it does in process where the remote
' console goes through the server (006_MellaRio/src/MainForm.Windows.vb).
Partial Class MainForm

    ''' <summary>
    ''' The import of a configuration XML file (ImportFromXML: the parts ticked in the import
    ''' window are read into the running server).
    ''' </summary>
    Friend Sub ImportClientsXML()
        ImportFromXML()
    End Sub

    ''' <summary>
    ''' The console is locked: the window hides, and with a console password set it shows again
    ''' only once that password is typed (BillLogin).
    ''' </summary>
    Friend Sub LockConsole()
        Hide()
        If Not MyParams.UseBillPassword Then Exit Sub
        Locked = True
        Using F As New BillLogin
            Do While F.ShowDialog <> DialogResult.OK
            Loop
        End Using
        Locked = False
        Show()
    End Sub

    Friend Sub ShowSettings()
        Call New MyConfig().Show()
    End Sub

    Friend Sub ShowCashiers()
        Using F As New Kassirs
            F.ShowDialog()
        End Using
    End Sub

    Friend Sub ShowNews()
        Call New News().Show()
    End Sub

    Friend Sub ShowStatuses()
        Using F As New StatusesWindow
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The database's tables brought to this version's schema.
    ''' </summary>
    Friend Sub UpdateDatabase()
        Call New UpdateDB().ShowDialog()
    End Sub

    ''' <summary>
    ''' The load graph of the routers' lines.
    ''' </summary>
    Friend Sub ShowLineLoad()
        LineLoadVisible = True
        Call New LineLoad().Show()
    End Sub

    ''' <summary>
    ''' Each router's records checked against the billing (Diagnose, on its own thread).
    ''' </summary>
    Friend Sub DiagnoseRouters()
        For Each MTO As MikroTikObjects In MyParams.MTikObjects
            Dim D As New Diagnose With {.MTikObjects = MTO}
            Call New Threading.Thread(AddressOf D.Go).Start()
        Next
    End Sub

    ''' <summary>
    ''' The routers ticked in the router list rebooted.
    ''' </summary>
    Friend Sub RebootRouters()
        Using F As New SelectTik With {.RebootAction = True}
            F.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The remote console beside the program (MikroREMOTE\MikroREMOTE.exe), to this server's console
    ''' port as the administrator.
    ''' </summary>
    Friend Sub GetConsoleStart(ByRef Exe As String, ByRef Server As String, ByRef Login As String, ByRef Password As String)
        Exe = IO.Path.Combine(IO.Path.GetDirectoryName(Application.ExecutablePath), "MikroREMOTE", "MikroREMOTE.exe")
        Server = "127.0.0.1:" & MyParams.MikroREMOTE_Port
        Login = MyCashier.CashierLogin
        Password = MyCashier.CashierPassword
    End Sub

    ''' <summary>
    ''' The days the client's balance was positive in the last month.
    ''' </summary>
    Friend Function GetActiveDays(U As User) As List(Of Date)
        Return New List(Of Date)(U.Billing.DaysInLastMonthWithPositiveBallance2)
    End Function

    ''' <summary>
    ''' The log of the payments read from e-mail or from SMS (the same log window).
    ''' </summary>
    Private Sub PayLog_Click(sender As Object, e As EventArgs) Handles ЛогПополненийЧерезEmailToolStripMenuItem.Click, ЛогПополненийЧерезSMSToolStripMenuItem.Click
        Dim F As New EmailPayLog
        F.SMS_Log = sender Is ЛогПополненийЧерезSMSToolStripMenuItem
        F.Show()
    End Sub

    ''' <summary>
    ''' The payments window of these clients (all clients when there are none).
    ''' </summary>
    Friend Sub ShowPayments(Users As List(Of User))
        OpenWindow(Function()
                       Dim F As New MoneyBilling
                       F.ClientsList = Users
                       F.AllClients.Checked = Users.Count = 0
                       Return F
                   End Function, MoneysWindows)
    End Sub

End Class
