' Handles the server and setup side of a settings form: the autostart checkbox, integer and IP
' input checks, the database connection test, the background-service switch, the web-server and
' database installers, the web-capture dialog and the about text. The connection test is the
' heaviest path. It compares the edited fields with MyParams and resets the main connection if
' they differ, copies the fields into MyParams, and opens a temporary SQL object to run the create
' statements and a probe query. It then clears the cached row data held by users, tariffs, groups
' and client services. The service and installer paths first require the user to be an
' administrator.
Namespace ZentaLia
Partial Class MyConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The field initializers copy the saved connection settings from MyParams when the form is
    ''' constructed. They keep those values even after the test button writes new ones back into
    ''' MyParams.
    ''' </summary>
    Dim MySQLSrv_ As String = MyParams.MySQLSrv
    Dim MySQL_DB_Name_ As String = MyParams.MySQL_DB_Name
    Dim MySQL_Port_ As Int32 = MyParams.MySQL_Port
    Dim MySQL_Login_ As String = MyParams.MySQL_Login
    Dim MySQL_Pass_ As String = MyParams.MySQL_Pass
    ''' <summary>
    ''' Set to True at the start of every connection test, whether or not the connection later
    ''' succeeds.
    ''' </summary>
    Dim SQL_CONNECT_TESTED As Boolean = False


    ''' <summary>
    ''' Checking the box writes a "EldaTor" value under the current user's Run key pointing at
    ''' Update\EldaTor_Loader.exe. Unchecking deletes that value. If the key or value is missing,
    ''' the exception is logged and shown.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdBox.CheckedChanged
        Try
            If sender.checked Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Run\", "EldaTor", My.Application.Info.DirectoryPath & "\Update\EldaTor_Loader.exe")
            Else
                ' The second argument True opens the key writable, which DeleteValue needs. If the
                ' Run key is absent, rkApp is Nothing and the DeleteValue call throws into the
                ' Catch below.
                Using rkApp As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey( _
                        "SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                    rkApp.DeleteValue("EldaTor")
                End Using
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox3(ex)
        End Try
    End Sub

    Private Sub RxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyInt(sender, e)
    End Sub

    Private Sub RxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub TxText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        CheckMyInt(sender, e)
    End Sub

    Private Sub TxText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub RefreshText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RefreshText.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub RefreshText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshText.TextChanged
        CheckInt(sender, True, -32000, 5)
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        SpdBox.Enabled = CheckBox3.Checked
    End Sub

    Private Sub TimeContext_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TimeContext.Opening
        If TimeList.SelectedItems.Count = 0 Then
            ' The loop starts at index 1, so the first menu entry is never touched. Only items 1
            ' to Count-1 follow whether any row in TimeList is selected.
            For i As Integer = 1 To sender.Items.Count - 1
                sender.Items(i).Enabled = False
            Next
        Else
            For i As Integer = 1 To sender.Items.Count - 1
                sender.Items(i).Enabled = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' A double-click reuses the speed-limits menu item's Click handler and passes that menu item
    ''' as the sender.
    ''' </summary>
    Private Sub TimeList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeList.DoubleClick
        ОграниченияСкоростиToolStripMenuItem_Click(ОграниченияСкоростиToolStripMenuItem, Nothing)
    End Sub

    Private Sub TimeList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeList.SelectedIndexChanged

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The flag is set before any work, so a failed or aborted test still counts as tested.
        SQL_CONNECT_TESTED = True
        Dim MyTempSQL As SQL = Nothing
        Try
            Try
                ' If any edited field differs from the saved setting, the shared main connection
                ' is closed and dropped, the flow tables are emptied, and the background DB worker
                ' is told to reconnect. Any exception in this block is swallowed, so the remaining
                ' reset steps are skipped without a message.
                If Not (MySQL_Login.Text = MyParams.MySQL_Login) Or
                Not (MySQL_Pass.Text = MyParams.MySQL_Pass) Or
                Not (MySQLserver.Text = MyParams.MySQLSrv) Or
                Not (MySQL_Port.Text.Trim = MyParams.MySQL_Port) Or
                Not (MyParams.MySQL_DB_Name = MySQL_DB_Name.Text) Then
                    MyParams.BillParams.UseWEB = True
                    MyParams.MainDB_SQLobj2.ConnectionClose()
                    MyParams.MainDB_SQLobj2 = Nothing
                    MyParams.FlowTables.Clear()
                    DB_Background.Reconnect = True
                    GlobalStopDB = False
                End If
            Catch ex As Exception
            End Try

            ' The new settings are stored in MyParams before the connection is tried. They
            ' therefore stay in effect even when the test fails.
            MyParams.MySQLSrv = MySQLserver.Text
            MyParams.MySQL_DB_Name = MySQL_DB_Name.Text
            MyParams.MySQL_Port = MySQL_Port.Text
            MyParams.MySQL_Login = MySQL_Login.Text
            MyParams.MySQL_Pass = MySQL_Pass.Text
            MyParams.BillParams.UseWEB = True
            MyTempSQL = New SQL("", False, True, False, False, False, False, False)
            If MyTempSQL.isConnected Then
                ' Once connected, the method rebuilds the statement list and runs every entry of
                ' CREATE_DB_Q on the temporary connection, with NoWriteErrorsG set on that object.
                Make_Create_DB_Array(True)
                MyTempSQL.NoWriteErrorsG = True

                For Each s As String In CREATE_DB_Q
                    MyTempSQL.ExecuteSQL(s, True)
                Next
            Else
                MsgBox(Strings(611) & vbCrLf & vbCrLf & MyTempSQL.SQL_Status, MsgBoxStyle.Information)
                ' Leaving here still runs the Finally block, which closes the temporary connection
                ' if it is open.
                Exit Sub
            End If

            Dim stat As String
            MyTempSQL.ReadSQLQuery("SELECT * FROM stat;")
            stat = MyTempSQL.SQL_Status
            ' A status of four characters or fewer is taken as success. Anything longer is shown
            ' to the user as the error text and ends the test.
            If stat.Length > 4 Then
                MsgBox(stat, MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            If MyTempSQL.isConnected Then

                ' Sets every cached data reference to Nothing on each user's ActiveState and on
                ' each tariff, group and client service, covering both the plain and the "2"
                ' fields.
                For i = 0 To UsersArray.Count - 1
                    UsersArray(i).ActiveState.SQL_users_Data2 = Nothing
                    UsersArray(i).ActiveState.SQL_user_stat_Data2 = Nothing
                    UsersArray(i).ActiveState.SQL_trafofday_Data2 = Nothing

                    UsersArray(i).ActiveState.SQL_users_Data = Nothing
                    UsersArray(i).ActiveState.SQL_user_stat_Data = Nothing
                    UsersArray(i).ActiveState.SQL_trafofday_Data = Nothing
                Next

                For i = 0 To MyParams.Tarifs.Count - 1
                    MyParams.Tarifs(i).SQL_tarifs_list_Data = Nothing
                    MyParams.Tarifs(i).SQL_tarifs_list_Data2 = Nothing
                Next

                For i = 0 To MyParams.Groups.Count - 1
                    MyParams.Groups(i).SQL_groups_list_Data = Nothing
                    MyParams.Groups(i).SQL_groups_list_Data2 = Nothing
                Next

                For i = 0 To MyParams.ClientServices.Count - 1
                    MyParams.ClientServices(i).SQL_services_list_Data = Nothing
                    MyParams.ClientServices(i).SQL_services_list_Data2 = Nothing
                Next

                MsgBox(Strings(18), MsgBoxStyle.Information)
                ' The connection is closed explicitly here. The Finally block checks isConnected
                ' again, so it does not close it a second time.
                MyTempSQL.ConnectionClose()
            Else
                MsgBox(Strings(611), MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, False)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            If MyTempSQL IsNot Nothing AndAlso MyTempSQL.isConnected Then MyTempSQL.ConnectionClose()
        End Try
    End Sub

    Private Sub EnableWEB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableWEB.CheckedChanged
        WebBox.Enabled = EnableWEB.Checked
    End Sub

    Private Sub DBPath_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Private Sub TimeCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeCheck.Click
        If TimeCheck.Checked And TimeList.Items.Count = 0 Then
            ДобавитьИнтервалToolStripMenuItem_Click(Me, Nothing)
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        InputCore.CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub TextBox1_TextChanged_1(ByVal sender As Object, ByVal e As System.EventArgs)
        InputCore.CheckIP(sender, True, -1, -1, False, -1)
    End Sub

    Private Sub SVC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SVC.Click
        Try
            ' By the time this handler runs, the click has already toggled Checked. A
            ' non-administrator gets the toggle undone and leaves via Exit Sub, which also skips
            ' the QuiteInstallService reset and the AppActivate at the end.
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) = False Then
                SVC.Checked = Not SVC.Checked
                MsgBox(Strings(612), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            If SVC.Checked Then
                ' When ConfigPath index 1 is selected, a warning is shown and LocalConfig is set
                ' to False under the machine-wide registry key before the service is installed.
                If ConfigPath.SelectedIndex = 1 Then
                    MsgBox(Strings(613), MsgBoxStyle.Exclamation)
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\EldaTor", "LocalConfig", False)
                End If
                ' QuiteInstallService suppresses the confirmation prompt. If the user cancels, the
                ' checkbox is restored and Exit Try continues at the reset below.
                If Not QuiteInstallService Then
                    If MsgBox(Strings(20), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
                        SVC.Checked = False
                        Exit Try
                    End If
                End If
                ' Any running service process is killed before the new service is registered. If
                ' registration fails, the checkbox is cleared again.
                KillService()

                If AddNewService() = False Then
                    SVC.Checked = False
                    MsgBox(Strings(21), MsgBoxStyle.Exclamation)
                    Exit Try
                Else
                    MsgBox(Strings(22), MsgBoxStyle.Information)
                    ' Shell with Wait True blocks the form until the service start command exits.
                    Shell("NET START EldaTor", AppWinStyle.Hide, True)
                End If
            Else
                If Not QuiteInstallService Then
                    If MsgBox(Strings(23), MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
                        SVC.Checked = True
                        Exit Try
                    End If
                End If
                ' Removal runs in order: stop the service, delete its registration with sc, then
                ' kill any remaining process. Each Shell call waits for its command to finish.
                Shell("NET STOP EldaTor", AppWinStyle.Hide, True)

                Shell("sc delete EldaTor", AppWinStyle.MinimizedFocus, True)
                KillService()
                MsgBox(Strings(24), MsgBoxStyle.Information)
            End If

        Catch ex As Exception
            ErrorToLog(ex, "", False, True)

        End Try
        ' The quiet-install flag lasts for a single click and is cleared after both the install
        ' and the removal paths.
        QuiteInstallService = False
        Try
            ' Brings this form back to the foreground after the console commands and message
            ' boxes. A failure to activate the window is ignored.
            AppActivate(Me.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoginLenghts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub PassLenghts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        InputCore.CheckInt(sender, True, -32000, 32000)
    End Sub

    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        MsgBox(Strings(25), MsgBoxStyle.Information)
    End Sub

    <CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303")> _
    Public Sub AboutPrint()
        ' With Resume Next, a failing line, such as an unreadable executable timestamp, is skipped
        ' and the remaining labels are still filled.
        On Error Resume Next
        Dim title As String = "EldaTor"
        Me.LabelProductName.Text = "EldaTor"
        Dim m As String = ""
        If My.Application.Info.Version.Revision > 0 Then m = "_R" & My.Application.Info.Version.Revision + 1
        ' The full UTC offset is added. An offset of +5:30 shifts the timestamp by
        ' 5 hours 30 minutes.
        Me.LabelVersion.Text = Strings(26) & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & m & MyParams.Suffix & " (" & Strings(533) & " " & RetrieveLinkerTimestampUTC(Application.ExecutablePath).Add(TimeZone.CurrentTimeZone.GetUtcOffset(Now)) & ")"
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        Me.TextBoxDescription.Text = My.Application.Info.Description & vbNewLine & vbNewLine & If(TestMode, Strings(27), "")
        Me.LogoPictureBox.Image = My.Resources.EldaTorLogo
        ' Rotates the image that was just assigned to the picture box in place, by 270 degrees
        ' with no flip.
        Me.LogoPictureBox.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
    End Sub

    Friend Sub New()
        ' Resume Next lets construction continue past a failing line, including translation
        ' loading and the tooltip setup.
        On Error Resume Next
        SLC.ReadTranslation(Me)
        InitializeComponent()
        ' Keeps the designer's components container in components_ after InitializeComponent has
        ' created it.
        components_ = components
        ' AutoToolTip is turned off and the text emptied on these three toolbar buttons, so they
        ' show no tooltip.
        ToolStripButton4.AutoToolTip = False
        ToolStripButton4.ToolTipText = String.Empty
        ToolStripButton5.AutoToolTip = False
        ToolStripButton5.ToolTipText = String.Empty
        ToolStripButton6.AutoToolTip = False
        ToolStripButton6.ToolTipText = String.Empty
    End Sub


    Private Sub EnableWEB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableWEB.Click
        ' Checking the web option while WEBPath holds fewer than five characters runs both
        ' installers in quit mode. In that mode each installer shows its dialog only when its
        ' service is not found.
        If EnableWEB.Checked And WEBPath.Text.Length < 5 Then
            If WEBPath.Text.Length < 5 Then
                InstallApache(True)
                InstallMySLQ(True)
            End If
        End If
    End Sub

    <STAThread()> _
    Public Function FindApacheServer() As Boolean
        On Error Resume Next
        Dim services() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()
        For Each service As System.ServiceProcess.ServiceController In services
            ' The match is case-insensitive on the display name and stops at the first service
            ' containing the marker.
            If service.DisplayName.ToUpper().Contains("APACHE2.") Then
                Return True
            End If
        Next
        Return False
    End Function

    <STAThread()> _
    Public Function FindApacheHTdocsPath() As String
        ' Only the first service whose display name matches is examined, and an empty string means
        ' no match.
        On Error Resume Next
        Dim services() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()
        Dim servicesKey As Microsoft.Win32.RegistryKey
        Dim imagePath As String
        Dim quotePos As Integer
        For Each service As System.ServiceProcess.ServiceController In services
            If service.DisplayName.ToUpper().Contains("APACHE2.") Then
                servicesKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services")
                If Not IsNothing(services) Then
                    imagePath = CStr(servicesKey.OpenSubKey(service.ServiceName).GetValue("ImagePath"))
                    If Not IsNothing(imagePath) Then
                        ' For an ImagePath of "C:\Srv\bin\server.exe" -k start, the text is cut at
                        ' the last quote and the quotes are trimmed, giving the directory
                        ' C:\Srv\bin. Because that ends in \bin, the method returns C:\Srv\htdocs.
                        quotePos = InStrRev(imagePath, """")
                        If quotePos > 0 Then imagePath = Mid(imagePath, 1, quotePos)
                        imagePath = System.IO.Path.GetDirectoryName(imagePath.Trim(""""c))
                    Else
                        imagePath = ""
                    End If
                    If imagePath.ToUpper().EndsWith("\BIN") Then
                        ' Removes the three letters "bin" and keeps the trailing backslash before
                        ' appending "htdocs".
                        imagePath = Mid(imagePath, 1, imagePath.Length - 3) & "htdocs"
                    End If
                    Return imagePath
                End If
                Return ""
            End If
        Next
        Return ""
    End Function

    <STAThread()> _
    Public Function FindMySQLServer() As Boolean
        On Error Resume Next
        Dim services() As System.ServiceProcess.ServiceController = System.ServiceProcess.ServiceController.GetServices()
        For Each service As System.ServiceProcess.ServiceController In services
            If service.DisplayName.ToUpper().Contains("MYSQL") Then
                Return True
            End If
        Next
        Return False
    End Function

    <STAThread()> _
    Friend Sub InstallApache(ByVal Quit As Boolean, Optional ByVal Fast As Boolean = False)
        Try
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) = False Then
                MsgBox(Strings(612), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' The htdocs lookup runs even when no matching service exists, and then returns an
            ' empty string.
            Dim apacheFound As Boolean = FindApacheServer()
            Dim htdocsPath As String = FindApacheHTdocsPath()
            If apacheFound Then
                ' A found server fills WEBPath only when it holds fewer than three characters. The
                ' path is then revalidated, and a folder picker opens if the path is still short
                ' or has the bad-data colour.
                If WEBPath.Text.Length < 3 Then
                    WEBPath.Text = htdocsPath
                End If
                WEBPath_TextChanged(Me, Nothing)
                If WEBPath.Text.Length < 3 Or WEBPath.ForeColor.ToArgb() = Bad_Data_Color.ToArgb() Then
                    SelectWEBFolder_Click(Me, Nothing)
                End If
            End If
            ' The installer dialog opens when no service was found or when Quit is False.
            ' Afterwards WEBPath is overwritten with MyParams.WEBFolder.
            If Not apacheFound Or Not Quit Then
                Dim installer As New ApacheInstaller
                installer.Quit = Quit
                installer.FindedService = apacheFound
                installer.AutoStart = Fast
                installer.ShowDialog()
                WEBPath.Text = MyParams.WEBFolder
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    <STAThread()> _
    Friend Sub InstallMySLQ(ByVal Quit As Boolean, Optional ByVal Fast As Boolean = False)
        Try
            If My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) = False Then
                MsgBox(Strings(612), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            Dim mysqlFound As Boolean = FindMySQLServer()
            ' Mirrors InstallApache without the folder handling: the installer dialog opens when
            ' no database service is found or when Quit is False.
            If Not mysqlFound Or Not Quit Then
                Dim installer As New MySQLInstaller
                installer.FindedService = mysqlFound
                installer.AutoStart = Fast
                installer.Quit = Quit
                installer.ShowDialog()
            End If
        Catch ex As Exception
            ErrorToLog(ex, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' When True, SVC_Click skips its confirmation prompts. It is reset at the end of that handler.
    ''' </summary>
    Dim QuiteInstallService As Boolean = False
    Friend sortColumn As Integer = 0
    Friend FullShown As Boolean = False
    Private WithEvents ActivationTimer As New System.Windows.Forms.Timer
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    Private NoPathAlert As Boolean = False

    Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim wNew As New ZentaLia.AddWebCap
        wNew.Iptext.Text = MyParams.WEB_CapIP
        wNew.PortText.Text = MyParams.WEB_CapPort
        wNew.Iptext.Select()
        wNew.NewWebCap.Visible = True
        wNew.NewWebCap.Checked = MyParams.WebCapNew
        If (wNew.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' A port equal to WEB_CapPort2 is refused and nothing is saved.
            If (MyParams.WEB_CapPort2.ToString() = wNew.PortText.Text.Trim()) Then
                MsgBox(String.Format(Strings(1023), MyParams.WEB_CapPort2), MsgBoxStyle.Exclamation)
                wNew.Dispose()
                Exit Sub
            Else
                For i As Integer = 0 To MyParams.ConnectParams.Count - 1
                    ' This is computed before WebCapNew is overwritten, so every connection is
                    ' flagged to clean its web proxy exactly when the new-mode checkbox changed.
                    MyParams.ConnectParams(i).NeedToCleanWebProxy = MyParams.WebCapNew <> wNew.NewWebCap.Checked
                Next
                MyParams.WebCapNew = wNew.NewWebCap.Checked
                MyParams.WEB_CapIP = wNew.Iptext.Text()
                ' The IP and mode are saved whatever the port text holds. The port is updated only
                ' when it is numeric, and ChangeHTTPconf receives the old port first when the
                ' value changes.
                If (CheckNumeric(wNew.PortText.Text())) Then

                    If MyParams.WEB_CapPort <> CInt(wNew.PortText.Text) Then
                        ChangeHTTPconf(MyParams.WEB_CapPort, wNew.PortText.Text, "")
                    End If
                    MyParams.WEB_CapPort = CInt(wNew.PortText.Text)

                End If
            End If
        End If
        wNew.Dispose()
        wNew = Nothing
    End Sub


    Private Sub SaveSpeeds_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveSpeeds.Click
        On Error Resume Next
        ' Only checking the option prompts for a value. Unchecking leaves CleanSpeedDBInterval as
        ' it was.
        If SaveSpeeds.Checked = False Then Exit Sub
        Dim res As String
        Do
            res = InputBox(Strings(614), , MyParams.CleanSpeedDBInterval)
            ' Cancelling or clearing the input box returns an empty string and keeps the old
            ' interval. Non-numeric input or values below 1 show a message and ask again.
            If res.Length = 0 Then Exit Sub
            If Not IsNumeric(res) Then MsgBox(Strings(316), MsgBoxStyle.Exclamation) : Continue Do
            If CDbl(res) < 1 Then MsgBox(Strings(615), MsgBoxStyle.Exclamation) : Continue Do
            Exit Do
        Loop
        ' CInt rounds the accepted value: "2.6" becomes 3, and "2.5" becomes 2 under banker's
        ' rounding.
        MyParams.CleanSpeedDBInterval = CInt(res)
    End Sub

End Class
End Namespace
