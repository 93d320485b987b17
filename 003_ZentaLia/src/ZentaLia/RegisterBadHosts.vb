' A settings dialog for the bad-hosts list. When shown, it loads values from MyParams into its
' controls; SaveParams writes them back. OK saves and closes, and the manual load button saves and
' then calls BG_Worker.ReadBadHosts. The Auto and Manual radio buttons switch between two layouts
' by resizing the form and swapping which panels are visible. Before saving, the BadHosts folder
' next to the program is copied into the Windows folder.
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.IO
Imports System.ServiceProcess
Imports System.Xml
Imports System.Xml.Serialization

Namespace ZentaLia
Friend Class RegisterBadHosts

    ''' <summary>
    ''' GroupBox1 can only be edited while the registry import box is ticked.
    ''' </summary>
    Private Sub ImportBadHostsRegistry_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportBadHostsRegistry.CheckedChanged
        GroupBox1.Enabled = ImportBadHostsRegistry.Checked
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveParams()
        ' The error flag is cleared and the previous-check time is reset to Date.MinValue, the
        ' earliest representable date, so the worker's last bad-hosts check appears long past.
        MyParams.BadHostError = False
        BG_Worker.PrevCheckBadHosts = Date.MinValue
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RegisterBadHosts_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Checked again on every activation, so the form stays disabled for as long as Locked is
        ' True.
        Me.Enabled = Not Locked
    End Sub

    Private Sub RegisterBadHosts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The comment box takes the size of the auto-mode group because only one of the two is
        ' visible at a time and they share the same space.
        BadHostsComment.Size = AutoBadHostsGroup.Size
    End Sub

    Private Sub RegisterBadHosts_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' If one assignment fails, it is skipped and the remaining fields are still loaded.
        On Error Resume Next
        ImportBadHostsRegistry.Checked = MyParams.ImportBadHosts
        ' Setting either radio button raises its CheckedChanged handler, which sets the form
        ' height and which panels are visible.
        If MyParams.NewBadHostsAlgoritm Then
            AutoBadHosts.Checked = True
        Else
            ManualBadHosts.Checked = True
        End If
        BadHost_Operator.Text = MyParams.BadHost_Operator
        BadHost_INN.Text = MyParams.BadHost_INN
        BadHost_OGRN.Text = MyParams.BadHost_OGRN
        BadHost_Email.Text = MyParams.BadHost_Email
        SSLPath.Text = MyParams.OpenSSL_Path
        PEM_FilePath.Text = MyParams.PEM_FilePath
        ' Both check boxes show the inverse of the stored "Without" flags, so ticked means
        ' included. SaveParams inverts them back when saving.
        NewBadHostsWithoutDomains.Checked = Not MyParams.NewBadHostsWithoutDomains
        NewBadHostsWithoutIPs.Checked = Not MyParams.NewBadHostsWithoutIPs
        Dim FullPath As String = My.Application.Info.DirectoryPath & "\BadHosts"
        ' MkDir raises an error when the folder already exists, and On Error Resume Next swallows
        ' it.
        MkDir(FullPath)
    End Sub

    Sub SaveParams()
        Try
            ' The program's BadHosts folder is copied into windir\BadHosts, overwriting existing
            ' files. Any failure here is ignored, and the parameters below are saved anyway.
            Dim WinFolder As String = Environ("windir")
            If Directory.Exists(WinFolder & "\BadHosts") = False Then
                MkDir(WinFolder & "\BadHosts")
            End If
            My.Computer.FileSystem.CopyDirectory(My.Application.Info.DirectoryPath & "\BadHosts", WinFolder & "\BadHosts", True)
        Catch ex As Exception

        End Try

        ' The "BadHosts" entry is removed from LansList only when import changes from on to off.
        ' FindLanIndex returning -1 means there is no entry, so nothing is removed.
        If MyParams.ImportBadHosts <> ImportBadHostsRegistry.Checked Then
            If ImportBadHostsRegistry.Checked = False Then
                Dim index As Integer = FindLanIndex("BadHosts")
                If index > -1 Then
                    MyParams.LansList.RemoveAt(index)
                End If
            End If
        End If

        MyParams.ImportBadHosts = ImportBadHostsRegistry.Checked
        MyParams.NewBadHostsAlgoritm = AutoBadHosts.Checked
        MyParams.BadHost_Operator = BadHost_Operator.Text
        MyParams.BadHost_INN = BadHost_INN.Text
        MyParams.BadHost_OGRN = BadHost_OGRN.Text
        MyParams.BadHost_Email = BadHost_Email.Text
        MyParams.OpenSSL_Path = SSLPath.Text
        MyParams.PEM_FilePath = PEM_FilePath.Text
        MyParams.NewBadHostsWithoutDomains = Not NewBadHostsWithoutDomains.Checked
        MyParams.NewBadHostsWithoutIPs = Not NewBadHostsWithoutIPs.Checked

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        On Error Resume Next
        ' Settings are saved first so ReadBadHosts works with the values currently on the form.
        ' IgnoreBadHostsTime is set before that call.
        SaveParams()
        Dim FileName As String = ""
        MyParams.NewBadHostsAlgoritm = AutoBadHosts.Checked
        BG_Worker.IgnoreBadHostsTime = True
        FileName = My.Application.Info.DirectoryPath & "\BadHosts\dump.xml"
        BG_Worker.ReadBadHosts()
        ' In auto mode one information message is shown. In manual mode the message depends only
        ' on whether BadHosts\dump.xml exists after the read.
        If MyParams.NewBadHostsAlgoritm = True Then
            MsgBox(Strings(958), MsgBoxStyle.Information)
        Else
            If Not System.IO.File.Exists(FileName) Then
                MsgBox(Strings(649), MsgBoxStyle.Exclamation)
            Else
                MsgBox(Strings(650), MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Sub New()
        SLC.ReadTranslation(Me)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
    End Sub

    Private Sub AutoBadHosts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoBadHosts.CheckedChanged
        ' Auto mode uses a height of 500 and hides the folder link Label7. Manual mode reverses
        ' both and uses a height of 350.
        AutoBadHostsGroup.Enabled = AutoBadHosts.Checked
        BadHostsComment.Visible = Not AutoBadHosts.Checked
        Me.Height = 500
        AutoBadHostsGroup.Visible = True
        Label7.Visible = False
    End Sub

    Private Sub SelectDBFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectDBFolder.Click
        On Error Resume Next
        Dim Browser As New FolderBrowserDialog
        Browser.Description = Strings(955)
        Browser.SelectedPath = SSLPath.Text
        If Browser.ShowDialog = Windows.Forms.DialogResult.OK Then
            SSLPath.Text = Browser.SelectedPath
            Dim MyArgb As Color = SSLPath.ForeColor
            ' Setting Text has already run SSLPath_TextChanged, so the colour now shows whether
            ' openssl.exe was found in the chosen folder.
            If MyArgb.ToArgb = Bad_Data_Color.ToArgb Then
                MsgBox(Strings(956), MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub SSLPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SSLPath.TextChanged
        On Error Resume Next
        ' The doubled backslash is collapsed for paths that already end in one. For example,
        ' "C:\ssl\" + "\openssl.exe" becomes "C:\ssl\openssl.exe". Black means the file exists;
        ' Bad_Data_Color means it does not.
        SSLPath.ForeColor = If(File.Exists((SSLPath.Text & "\openssl.exe").Replace("\\", "\")), Color.Black, Bad_Data_Color)
    End Sub

    Private Sub BadHost_INN_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BadHost_INN.KeyPress
        ' The two numeric fields (INN and OGRN) both send their key presses through CheckMyInt.
        CheckMyInt(sender, e)
    End Sub

    Private Sub BadHost_INN_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BadHost_INN.TextChanged

    End Sub

    Private Sub BadHost_OGRN_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BadHost_OGRN.KeyPress
        CheckMyInt(sender, e)
    End Sub

    Private Sub BadHost_OGRN_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BadHost_OGRN.TextChanged

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        On Error Resume Next
        Dim Dialog As New OpenFileDialog
        Dialog.Filter = Strings(957)
        Dialog.Multiselect = False
        If MyParams.PEM_FilePath.Length > 0 Then
            ' InStrRev is 1-based. For "C:\keys\a.pem" it returns 8, and Mid takes characters 1 to
            ' 7, giving "C:\keys". A path with no backslash leaves the initial folder unset.
            Dim myPos As Integer = InStrRev(MyParams.PEM_FilePath, "\")
            If myPos > 0 Then Dialog.InitialDirectory = Mid$(MyParams.PEM_FilePath, 1, myPos - 1)
        End If
        If Dialog.ShowDialog() = DialogResult.OK Then
            ' The chosen file is written to MyParams at once, not only when the form is saved.
            MyParams.PEM_FilePath = Dialog.FileName
            PEM_FilePath.Text = Dialog.FileName
        End If
    End Sub


    Private Sub Label12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label12.Click
        On Error Resume Next
        Dim ff As New System.Diagnostics.Process()
        ' Starting a process with an address as its file name hands it to the system's default
        ' handler.
        ff.StartInfo.FileName = "https://web.archive.org/web/20150817114244/http://hostslist.example/blacklist/"
        ff.Start()
    End Sub

    Private Sub ManualBadHosts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualBadHosts.CheckedChanged
        BadHostsComment.Visible = ManualBadHosts.Checked
        Me.Height = 350
        AutoBadHostsGroup.Visible = False
        Label7.Visible = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next

        ' Runs only while this form is the foreground window. When Ctrl and Enter are both held,
        ' it acts like pressing OK. GlobalEnterDown is cleared first so a single press triggers
        ' only one save.
        If Me.IsDisposed Then Exit Sub

        Dim hWnd As IntPtr = GetForegroundWindow()

        If hWnd = Me.Handle Then
            If GlobalCtrlDown And GlobalEnterDown Then
                GlobalEnterDown = False
                Button1_Click(Me, Nothing)
            End If
        End If

    End Sub

    Private Sub Label6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.Click
        ' Opens the Static subfolder under the all-users profile in Explorer, creating the folder
        ' first. Errors from both steps are ignored.
        Dim CommandLine As String = "explorer " & Chr(34) & Environ$("allusersprofile") & "\MikroBILL\BadHosts\Static\" & Chr(34)
        Try
            If System.IO.Directory.Exists(Environ$("allusersprofile") & "\MikroBILL\BadHosts\Static\") = False Then
                MkDir(Environ$("allusersprofile") & "\MikroBILL\BadHosts\Static\")
            End If
        Catch ex As Exception
        End Try
        Try
            Shell(CommandLine, AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click
        ' Unlike Label6, this handler does not create the folder before opening it.
        Dim CommandLine As String = "explorer " & Chr(34) & Environ$("allusersprofile") & "\MikroBILL\BadHosts\" & Chr(34)
        Try
            Shell(CommandLine, AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BadHostsComment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BadHostsComment.TextChanged

    End Sub

    Private Sub BadHostsComment_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BadHostsComment.VisibleChanged

    End Sub
End Class
End Namespace
